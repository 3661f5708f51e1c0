' Prepares a DevExpress NavBarControl as a navigation pane and maps ShortcutBar.eModule values to
' German captions and 16x16 icons. The constructor only stores the control and the application
' type, and CreateNavBar restyles the stored control and empties it. Get_ModulName and
' Get_ModulImage are parallel Select Case tables over the same 26 module values; the second
' fetches each icon through the shared resource object _Res. A module listed in only one table
' would get an empty caption or the fallback icon, so both tables need the same cases.
Imports System.Runtime.CompilerServices
Imports NORNERIO.MultiBaseCS.UserControls

Public Class clsMainNavBar

    ''' <summary>
    ''' The control passed to the constructor. Only the reference is kept, so CreateNavBar changes
    ''' the caller's own control rather than a copy.
    ''' </summary>
    Private _NavBarControl As DevExpress.XtraNavBar.NavBarControl
    ''' <summary>
    ''' Resource object created together with the class. Only Get_ModulImage uses it, to fetch icons
    ''' by their eIcons16 value.
    ''' </summary>
    Private _Res As New NORNERIO.Standard.RessourcenFiles.clsRessourcen
    Private _App As NORNERIO.MultiBaseCS.BaseClasses.clsApplication
    Private cAppType As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eAppType

    ''' <summary>
    ''' Stores the target control and the application type without touching the control. Styling and
    ''' clearing happen only when CreateNavBar is called.
    ''' </summary>
    Public Sub New(ByRef NavBarControl As DevExpress.XtraNavBar.NavBarControl, AppType As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eAppType)

        _NavBarControl = NavBarControl
        Me.cAppType = AppType

    End Sub

    ''' <summary>
    ''' Restyles the stored control and leaves it empty. Calling it again after groups have been
    ''' added discards them, because Groups and Items are cleared after the styling.
    ''' </summary>
    Public Sub CreateNavBar()

        With _NavBarControl
            ' The OptionsNavPane settings below take effect in this navigation-pane view.
            .PaintStyleKind = DevExpress.XtraNavBar.NavBarViewKind.NavigationPane

            ' Weitere Optionen des NavBarControl anpassen
            .OptionsNavPane.ExpandedWidth = 200      ' Breite des NavBar im expandierten Zustand
            .OptionsNavPane.ShowOverflowButton = False ' Die Pfeile nach oben/unten für die übergroßen Gruppen anzeigen
            .NavigationPaneOverflowPanelUseSmallImages = True ' Kleinere Bilder im Overflow-Panel verwenden
            ' Clearing comes last, so the control ends the call with no groups or items, whatever
            ' it held before.
            .Groups.Clear()
            .Items.Clear()
        End With

    End Sub

    ''' <summary>
    ''' Looks up the German caption for a module. Many captions are the enum name with spaces,
    ''' hyphens or umlauts restored, but some are shorter: EingabeRapidfeuer gives "Eingabe",
    ''' Datensaetze_Kategorien gives "Liste" and Auswertungen gives "Auswertung".
    ''' </summary>
    Private Function Get_ModulName(Modul As ShortcutBar.eModule) As String

        Select Case Modul
            Case ShortcutBar.eModule.Browser : Return "Browser"
            Case ShortcutBar.eModule.Explorer : Return "Explorer"
            Case ShortcutBar.eModule.EingabeRapidfeuer : Return "Eingabe"
            Case ShortcutBar.eModule.Gruppenansicht : Return "Gruppenansicht"
            Case ShortcutBar.eModule.Datensaetze_Kategorien : Return "Liste"
            Case ShortcutBar.eModule.Karte : Return "Karte"
            Case ShortcutBar.eModule.BatBase : Return "BatBase"
            Case ShortcutBar.eModule.BirdBase : Return "BirdBase"
            Case ShortcutBar.eModule.Stammdaten : Return "Stammdaten"
            Case ShortcutBar.eModule.OrteUndGebiete : Return "Orte und Gebiete"
            Case ShortcutBar.eModule.FFHMonitoring : Return "FFH-Monitoring"
            Case ShortcutBar.eModule.WebTileKarte : Return "WebTile-Karte"
            Case ShortcutBar.eModule.Erweiterungen : Return "Erweiterungen"
            Case ShortcutBar.eModule.Etikettendruck : Return "Etikettendruck"
            Case ShortcutBar.eModule.Auswertungen : Return "Auswertung"
            Case ShortcutBar.eModule.MonitoringWolf : Return "Monitoring Wolf"
            Case ShortcutBar.eModule.Fischkataster : Return "Fischkataster"
            Case ShortcutBar.eModule.Referenzlistenpflege : Return "Referenzlistenpflege"
            Case ShortcutBar.eModule.RaeumlicheEinheiten : Return "Räumliche Einheiten"
            Case ShortcutBar.eModule.BilderUndDokumente : Return "Bilder und Dokumente"
            Case ShortcutBar.eModule.Briefe : Return "Briefe"
            Case ShortcutBar.eModule.Importe : Return "Importe"
            Case ShortcutBar.eModule.ImportBewegungsdaten : Return "Import Bewegungsdaten"
            Case ShortcutBar.eModule.Kartenexport : Return "Kartenexport"
            Case ShortcutBar.eModule.Korrekturliste : Return "Korrekturliste"
            Case ShortcutBar.eModule.Fortschritt : Return "Fortschritt"
            ' Any value that is not listed yields an empty string rather than an exception, so an
            ' unknown module gets a blank caption.
            Case Else : Return ""
        End Select

    End Function

    ''' <summary>
    ''' Returns the 16x16 icon for a module. Each case picks one eIcons16 entry and passes it to
    ''' _Res.GetImage, so the image comes from the shared resource object.
    ''' </summary>
    Private Function Get_ModulImage(Modul As ShortcutBar.eModule) As Image

        Select Case Modul
            Case ShortcutBar.eModule.Browser : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7097_Home_1_Tree_16x16_72)
            Case ShortcutBar.eModule.Explorer : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7119_ZFaser_Folder_Blue_16x16_72)
            Case ShortcutBar.eModule.EingabeRapidfeuer : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7103_Form_5_16x16_72)
            Case ShortcutBar.eModule.Gruppenansicht : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7117_View_Extract_16x16_72)
            Case ShortcutBar.eModule.Datensaetze_Kategorien : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7085_art_list_view_16x16_72)
            Case ShortcutBar.eModule.Karte : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7102_Map_1_16x16_72)
            Case ShortcutBar.eModule.BatBase : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7118_Unit_16x16_72)
            Case ShortcutBar.eModule.BirdBase : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7114_Mouse_16x16_72)
            Case ShortcutBar.eModule.OrteUndGebiete : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7125_Earth_Orbit_16x16_72)
            Case ShortcutBar.eModule.Stammdaten : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7098_3_Gears_16x16_72)
            Case ShortcutBar.eModule.Erweiterungen : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7109_Tool_Bars_16x16_72)
            Case ShortcutBar.eModule.WebTileKarte : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7100_Globe_16x16_72)
            Case ShortcutBar.eModule.MonitoringWolf : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7106_Kit_2_16x16_72)
            Case ShortcutBar.eModule.Fischkataster : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7586_Fish_Vintage_16x16_72)
            Case ShortcutBar.eModule.FFHMonitoring : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7507_Bird_2_16x16_72)
            Case ShortcutBar.eModule.Auswertungen : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7062_rating_satisfaction_six_smiley_16x16_72)
            Case ShortcutBar.eModule.Kartenexport : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7556_Picture_Export_16x16_72)
            Case ShortcutBar.eModule.Etikettendruck : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7112_Records_16x16_72)
            Case ShortcutBar.eModule.Referenzlistenpflege : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7008_List_16x16_72)
            Case ShortcutBar.eModule.RaeumlicheEinheiten : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7110_Puzzle_16x16_72)
            Case ShortcutBar.eModule.BilderUndDokumente : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7012_Graph_16x16_72)
            Case ShortcutBar.eModule.Importe : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7150_export_16x16_72)
            Case ShortcutBar.eModule.Briefe : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7205_edit_mail_16x16_72)
            Case ShortcutBar.eModule.ImportBewegungsdaten : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7163_2_Folders_16x16_72)
            Case ShortcutBar.eModule.Korrekturliste : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7576_Pipette_16x16_72)
            Case ShortcutBar.eModule.Fortschritt : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7050_Sphere_16x16_72)
            ' Unlisted values fall back to the same icon as Erweiterungen. An unknown module
            ' therefore still shows an image, while Get_ModulName gives it an empty caption.
            Case Else : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16._7109_Tool_Bars_16x16_72)
        End Select

    End Function

End Class
