' Sends observation records from the list module to one of three map targets, opens the
' master-data module with permission checks, and decides whether a module may be selected. A
' ShowInMap request from the navigation bar first switches to the target module. ShowFundPunkte
' then draws only if that switch actually made the target the selected page. ShowFundPunkte reads
' the shared list (_Liste) and writes to whichever map control is targeted (_Karte, _WebTileKarte
' or _ExportMap), styling layers from the Optionen settings. The master-data control (_Stammdaten)
' is created on first use, and ShowStammdaten selects the module before configuring it.
Imports System.Data.Common
Imports NORNERIO.Standard
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.MultiBaseCS.UserControls.DevEx
Imports DevExpress.Skins
Imports DevExpress.XtraBars
Imports DevExpress.XtraNavBar
Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout
Imports DevExpress.Utils
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraBars.Navigation
Imports Microsoft.Samples
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms


Partial Public Class frmRibbon
    Inherits RibbonForm


    ' Verwaltung der Module (Modulobjekte, Verlauf)


    Private Sub NavBarControlEx_ShowInMap(ExportModus As clsEnums.eDataSourceMode, ZielModul As ShortcutBar.eModule, LayerName As String, Color As eFundpunkte, GisColor As Drawing.Color, nSize As Integer) Handles NavBarControlEx.ShowInMap
        ' Holds the record count of the whole list, used only for the confirmation prompt below.
        Dim nDS_Count As Int32

        ' Only the all-entries mode is checked, so showing selected observations never prompts.
        ' Above 50,000 records, for example 60,000, the user sees the formatted count and can
        ' cancel before any module switch happens.
        Select Case ExportModus
            Case clsEnums.eDataSourceMode.Liste_Alle_Eintraege
                If _Liste IsNot Nothing Then
                    nDS_Count = _Liste.NumRecordsAll
                    If nDS_Count > 50000 Then
                        If Not ZeigeFrage("Sehr viele Beobachtungen", "Sie beabsichtigen " & nDS_Count.ToString("#,##0") & " Beobachtungen zu visualisieren." & vbNewLine & "Dies kann eine gewisse Zeit in Anspruch nehmen." & vbNewLine & vbNewLine & "Möchten Sie die Bearbeitung wirklich fortsetzen?", TaskDialogIcon.Warning, False) Then
                            Exit Sub
                        End If
                    End If
                End If
        End Select

        ' Drawing follows only if the selected page afterwards equals the target. If the switch
        ' did not take effect, the current map is left untouched.
        Call StoreAndSelect_Modul(ZielModul)

        ' An empty layer name falls back to "Beobachtungen". On the Karte target, ShowFundPunkte
        ' appends the scientific species name to that default layer's label.
        If LayerName = "" Then
            LayerName = "Beobachtungen"
        End If

        If NavBarControlEx.SelectedPage = ZielModul Then
            Call ShowFundPunkte(LayerName, ZielModul, ExportModus, Color, GisColor, nSize)
        End If

    End Sub


    ''' <summary>
    ''' Collects records from the list and clears the old data on the target. It then adds the
    ''' records, sets caption, file name and layer styling from the options, and finally refreshes
    ''' the target. Loading happens only while _RefreshFundpunkte is True; otherwise only the
    ''' refresh step runs. The Finally block runs on every exit path, including the early Exit Sub
    ''' statements, so the wait and progress bars are always closed.
    ''' </summary>
    Private Sub ShowFundPunkte(sLayer As String, _
                               ZielModul As ShortcutBar.eModule, _
                               Optional nDataSourceMode As clsEnums.eDataSourceMode = clsEnums.eDataSourceMode.Liste_Alle_Eintraege, _
                               Optional Color As eFundpunkte = eFundpunkte.Viele, _
                               Optional GisColor As Drawing.Color = Nothing, _
                               Optional nSize As Int32 = 10, _
                               Optional IsShowWaitBar As Boolean = True)

        Dim nRecCount As Int32
        Dim DS_List As List(Of clsBeobachtungData) = Nothing
        Dim Art As clsArt = Nothing
        Dim sTitel As String = ""
        Dim nStep As String = ""

        Try
            nStep = "10"
            ' With no layer name or no list there is nothing to load. The Finally block still
            ' closes any open bars.
            If sLayer = "" Then Exit Sub
            If _Liste Is Nothing Then Exit Sub

            ' Nothing for a Color structure is the empty color, so an omitted GisColor becomes
            ' red.
            If GisColor = Nothing Then GisColor = Drawing.Color.Red

            nStep = "20"
            ' When the flag is False, no layer is cleared or filled, and execution goes straight
            ' to the refresh step.
            If _RefreshFundpunkte = True Then
                ' A target control that has not been created stops the whole method, including the
                ' refresh step.
                Select Case ZielModul
                    Case ShortcutBar.eModule.Karte
                        If _Karte Is Nothing Then Exit Sub
                    Case ShortcutBar.eModule.WebTileKarte
                        If _WebTileKarte Is Nothing Then Exit Sub
                    Case ShortcutBar.eModule.Kartenexport
                        If _ExportMap Is Nothing Then Exit Sub
                End Select

                nStep = "30"
                ' All-entries mode takes the filtered items and shows a wait bar; selection mode
                ' takes only the selected items, without a wait bar. Any other mode leaves DS_List
                ' as Nothing, so the target is cleared and nothing is added.
                Select Case nDataSourceMode
                    Case clsEnums.eDataSourceMode.Liste_Alle_Eintraege
                        If IsShowWaitBar = True Then
                            Call ShowWaitBar("Datensätze werden zusammengestellt... Bitte warten...")
                        End If
                        DS_List = _Liste.FilterItems
                    Case clsEnums.eDataSourceMode.ausgewaehlteBeobachtungen
                        DS_List = _Liste.SelectedListItems
                End Select

                nStep = "40"
                ' Clearing happens before the empty check below. An empty or missing record list
                ' therefore still removes the layer's previous contents.
                Select Case ZielModul
                    Case ShortcutBar.eModule.Karte
                        Call _Karte.Clear_Layer(sLayer)
                        ' When clearing leaves no layers and automatic captions are on, the
                        ' caption is blanked so it does not keep the title of the removed data.
                        If _Karte.LayerCount = 0 Then
                            If Optionen.MapViewSettings.IsAutoMapCaption = True Then
                                _Karte.Caption_Text = ""
                            End If
                        End If
                    Case ShortcutBar.eModule.WebTileKarte
                        Call _WebTileKarte.ClearOverlay(sLayer)
                    Case ShortcutBar.eModule.Kartenexport
                        Call _ExportMap.ClearData()
                End Select

                nStep = "50"
                If DS_List IsNot Nothing Then
                    If DS_List.Count > 0 Then
                        Select Case ZielModul
                            Case ShortcutBar.eModule.Kartenexport
                                With _ExportMap
                                    ' The wait bar is closed before adding the records; the
                                    ' Finally block closes it again, which covers the other paths.
                                    Call CloseWaitBar()
                                    ' The code reads nRecCount after this call as the number of
                                    ' records it reports. On failure the export data is cleared
                                    ' and the method returns without the refresh step.
                                    If .Add_Beobachtungen(DS_List, nRecCount) = False Then
                                        _ExportMap.ClearData()
                                        Exit Sub
                                    End If

                                    If nRecCount > 0 Then
                                        ' The clsArt instance is built from _App and the reported
                                        ' count; its name properties supply the caption title.
                                        Art = New clsArt(_App, nRecCount)

                                        ' The species display option picks which name variant
                                        ' becomes the caption. A mode not listed here leaves
                                        ' sTitel empty.
                                        Select Case Optionen.Options.ArtDisplayModus
                                            Case clsEnums.eArtDisplayModus.Art_wissenschaftlich
                                                sTitel = Art.Art_Wissenschaftlich
                                            Case clsEnums.eArtDisplayModus.Art_Subgenus
                                                sTitel = Art.Art_Subgenus
                                            Case clsEnums.eArtDisplayModus.Art_Subgenus_Autor
                                                sTitel = Art.Art_Subgenus_Autor
                                            Case clsEnums.eArtDisplayModus.Art_wissenschaftlich_Autor
                                                sTitel = Art.Art_Wissenschaftlich_Autor
                                            Case clsEnums.eArtDisplayModus.Art_Deutsch
                                                sTitel = Art.Art_Deutsch
                                        End Select

                                        If Optionen.MapViewSettings.IsAutoMapCaption = True Then
                                            .Caption_Text = sTitel
                                        End If
                                    End If
                                End With

                            Case ShortcutBar.eModule.Karte
                                ' sTitel starts as the layer name, so that name remains the
                                ' caption value when no species title is chosen below.
                                sTitel = sLayer
                                With _Karte
                                    Call CloseWaitBar()
                                    ' On failure only this layer is cleared, other layers stay,
                                    ' and the refresh step is skipped.
                                    If .Add_Beobachtungen(sLayer, DS_List, nRecCount) = False Then
                                        _Karte.Clear_Layer(sLayer)
                                        Exit Sub
                                    End If

                                    ' A species title and file name are used only when records
                                    ' were added and the map holds at least one layer. Otherwise
                                    ' the file name falls back to "Verbreitungskarte".
                                    If nRecCount > 0 And .LayerCount >= 1 Then
                                        Art = New clsArt(_App, nRecCount)

                                        Select Case Optionen.Options.ArtDisplayModus
                                            Case clsEnums.eArtDisplayModus.Art_wissenschaftlich
                                                sTitel = Art.Art_Wissenschaftlich
                                            Case clsEnums.eArtDisplayModus.Art_Subgenus
                                                sTitel = Art.Art_Subgenus
                                            Case clsEnums.eArtDisplayModus.Art_Subgenus_Autor
                                                sTitel = Art.Art_Subgenus_Autor
                                            Case clsEnums.eArtDisplayModus.Art_wissenschaftlich_Autor
                                                sTitel = Art.Art_Wissenschaftlich_Autor
                                            Case clsEnums.eArtDisplayModus.Art_Deutsch
                                                sTitel = Art.Art_Deutsch
                                        End Select

                                        ' The file name always uses the scientific name, whatever
                                        ' display mode the caption uses.
                                        .FileName = Art.Art_Wissenschaftlich

                                        If Optionen.MapViewSettings.IsAutoMapCaption = True Then
                                            .Caption_Text = sTitel
                                        End If
                                    Else
                                        .FileName = "Verbreitungskarte"
                                    End If

                                    Dim bCount_Beobachtungen As Boolean = False
                                    ' Only the default layer gets the scientific name in brackets,
                                    ' for example "Beobachtungen (name)". Any other layer is
                                    ' labelled with its own name.
                                    If sLayer = "Beobachtungen" And nRecCount > 0 Then
                                        .LayerProperties(sLayer).Bezeichnung = sLayer & " (" & Art.Art_Wissenschaftlich & ")"
                                    Else
                                        .LayerProperties(sLayer).Bezeichnung = sLayer
                                    End If

                                    ' The Color argument sets the point icon here. The pie-chart
                                    ' colour below comes from the options instead.
                                    .LayerProperties(sLayer).Icon_Farbe = Color
                                    .LayerProperties(sLayer).Icon_Verlauf = True

                                    ' The period list is emptied first so repeated calls do not
                                    ' pile up entries. The three year thresholds from the options
                                    ' are each added with the year as both key and value.
                                    .LayerProperties(sLayer).ZeitraumList.Clear()
                                    .LayerProperties(sLayer).ZeitraumList.Add(Optionen.MapViewSettings.Zeitraum_Jahr_1, Optionen.MapViewSettings.Zeitraum_Jahr_1)
                                    .LayerProperties(sLayer).ZeitraumList.Add(Optionen.MapViewSettings.Zeitraum_Jahr_2, Optionen.MapViewSettings.Zeitraum_Jahr_2)
                                    .LayerProperties(sLayer).ZeitraumList.Add(Optionen.MapViewSettings.Zeitraum_Jahr_3, Optionen.MapViewSettings.Zeitraum_Jahr_3)


                                    ' Only the two listed option values change the diagram colour;
                                    ' any other value leaves the layer's current setting
                                    ' unchanged.
                                    Select Case Optionen.MapViewSettings.MapDiagramColor
                                        Case eFundpunkte.Viele
                                            .LayerProperties(sLayer).Diagramm_Farbe = eTortendiagrammColor.Farbe_Kreis
                                        Case eFundpunkte.Farbverlauf_0159
                                            .LayerProperties(sLayer).Diagramm_Farbe = eTortendiagrammColor.VariantenFarbe
                                    End Select


                                    ' Colours and point sizes for periods 0 to 4 are copied from
                                    ' the map view options onto this layer on every call.
                                    .LayerProperties(sLayer).Zeitraum_1_Icon = Optionen.MapViewSettings.Zeitraum_Color_1
                                    .LayerProperties(sLayer).Zeitraum_2_Icon = Optionen.MapViewSettings.Zeitraum_Color_2
                                    .LayerProperties(sLayer).Zeitraum_3_Icon = Optionen.MapViewSettings.Zeitraum_Color_3
                                    .LayerProperties(sLayer).Zeitraum_4_Icon = Optionen.MapViewSettings.Zeitraum_Color_4
                                    .LayerProperties(sLayer).Zeitraum_0_Icon = Optionen.MapViewSettings.Zeitraum_Color_0

                                    .LayerProperties(sLayer).Zeitraum_1_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_1
                                    .LayerProperties(sLayer).Zeitraum_2_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_2
                                    .LayerProperties(sLayer).Zeitraum_3_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_3
                                    .LayerProperties(sLayer).Zeitraum_4_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_4
                                    .LayerProperties(sLayer).Zeitraum_0_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_0

                                End With

                            Case ShortcutBar.eModule.WebTileKarte
                                ' The web tile overlay is always captioned with the layer name.
                                sTitel = sLayer
                                With _WebTileKarte
                                    ' On failure only this overlay is removed, and the method
                                    ' returns before the map is refreshed or zoomed.
                                    If .Add_Beobachtungen(sLayer, DS_List, nRecCount) = False Then
                                        _WebTileKarte.ClearOverlay(sLayer)
                                        Exit Sub
                                    End If

                                    If nRecCount > 0 And False Then
                                        Art = New clsArt(_App, nRecCount)

                                        Select Case Optionen.Options.ArtDisplayModus
                                            Case clsEnums.eArtDisplayModus.Art_wissenschaftlich
                                                sTitel = Art.Art_Wissenschaftlich
                                            Case clsEnums.eArtDisplayModus.Art_Subgenus
                                                sTitel = Art.Art_Subgenus
                                            Case clsEnums.eArtDisplayModus.Art_Subgenus_Autor
                                                sTitel = Art.Art_Subgenus_Autor
                                            Case clsEnums.eArtDisplayModus.Art_wissenschaftlich_Autor
                                                sTitel = Art.Art_Wissenschaftlich_Autor
                                            Case clsEnums.eArtDisplayModus.Art_Deutsch
                                                sTitel = Art.Art_Deutsch
                                        End Select
                                    End If


                                    Dim bCount_Beobachtungen As Boolean = False
                                    .LayerProperties(sLayer).Caption = sLayer

                                    ' Only this target uses the nSize argument, as the icon size.
                                    .LayerProperties(sLayer).IconFundpunkt = Color
                                    .LayerProperties(sLayer).IconSize = nSize
                                    .LayerProperties(sLayer).IconVerlauf = True
                                End With

                        End Select
                    End If
                End If
            End If

            nStep = "180"
            ' The refresh runs even when _RefreshFundpunkte is False. Each target is refreshed
            ' only if its control exists. The web tile map also zooms to its geometries so the
            ' view fits the drawn points, and the export target builds its map.
            Select Case ZielModul
                Case ShortcutBar.eModule.Karte
                    If _Karte IsNot Nothing Then
                        _Karte.RefreshMap(False)
                    End If
                Case ShortcutBar.eModule.WebTileKarte
                    If _WebTileKarte IsNot Nothing Then
                        _WebTileKarte.RefreshMap(True, True, False)
                        _WebTileKarte.ZoomToGeometries()
                    End If
                Case ShortcutBar.eModule.Kartenexport
                    If _ExportMap IsNot Nothing Then
                        _ExportMap.CreateMap(True)
                    End If
            End Select
        Catch ex As Exception
            ' Errors are shown to the user and not rethrown; the Finally block still runs.
            Call ShowErrorMessage(ex, "")

        Finally
            ' The null-conditional call handles paths that exit before DS_List was filled.
            Call DS_List?.Clear()
            DS_List = Nothing

            Call CloseProgressBar()
            Call CloseWaitBar()

        End Try
    End Sub

    ''' <summary>
    ''' Creates the master-data control once; any later call returns at the first check. The host
    ''' panel is found by a name built from "Panel_Modul_" and the module value, searching nested
    ''' controls too.
    ''' </summary>
    Private Sub EnsureStammdatenLoaded()
        ' Tab noch nicht geladen -> lazy initialisieren
        If Me._Stammdaten IsNot Nothing Then Exit Sub

        Dim aPanels() As Control = Me.PanelModule.Controls.Find("Panel_Modul_" & ShortcutBar.eModule.Stammdaten, True)
        ' Without the host panel, _Stammdaten stays Nothing. ShowStammdaten checks for that and
        ' stops.
        If aPanels.Length = 0 Then Exit Sub

        Call ShowWaitBar("Stammdaten werden geladen... Bitte warten...")

        ' Removes any placeholder content so the new control is the panel's only child and fills
        ' it.
        aPanels(0).Controls.Clear()

        ' Application and MaxListCount are assigned before Init, so Init runs with them already
        ' set.
        Me._Stammdaten = New ctlMasterData()
        With Me._Stammdaten
            .Application = Me._App
            .Dock = DockStyle.Fill
            .MaxListCount = Me._Max_Count_Stammdaten

            .Init()
        End With

        aPanels(0).Controls.Add(Me._Stammdaten)
    End Sub

    ''' <summary>
    ''' Opens the master-data module on the requested reference list. It checks permission for the
    ''' user list first, switches module, loads the control if needed, then sets the list type and
    ''' refreshes the grid.
    ''' </summary>
    Public Sub ShowStammdaten(nReferenz As clsEnums.eMasterData,
                              Optional nID As Integer = 0,
                              Optional TypeWhereClause As String = "")

        ' The user list is open only to the DatabaseAdmin and Gast groups. Any other group gets a
        ' message and the method stops.
        If nReferenz = clsEnums.eMasterData.Benutzer Then
            Select Case Me._App.User.UserGroup
                Case clsEnums.eUserGroup.DatabaseAdmin, clsEnums.eUserGroup.Gast
                Case Else
                    Call ZeigeMeldung("Keine Berechtigung", "Sie besitzen keine Berechtigung für die Benutzerverwaltung.", TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
                    Exit Sub
            End Select

            ' Outside test runs, a disabled login prompts the user to enable it. Declining aborts;
            ' accepting turns login on and stores the setting.
            If Me._App.TestLauf = False Then
                If Optionen.UserManagementSettings.UseLogin = False Then
                    If Not ZeigeFrage("Benutzerverwaltung aktivieren?", "Die Benutzerverwaltung ist derzeit nicht aktiviert." & vbNewLine & vbNewLine &
                                                                 "Möchten Sie die Benutzerverwaltung jetzt aktivieren?",
                                                                 TaskDialogIcon.Information, False) Then
                        Exit Sub
                    End If
                    Optionen.UserManagementSettings.UseLogin = True
                    If Optionen.UserManagementSettings.UseLogin = False Then Exit Sub
                    Optionen.UserManagementSettings.Store()
                End If
            End If
        End If


        'Selection erforderlich? 
        If Me.NavBarControlEx.SelectedPage <> ShortcutBar.eModule.Stammdaten Then
            ' The module is switched only when it is not already selected.
            Call Me.StoreAndSelect_Modul(ShortcutBar.eModule.Stammdaten)
        End If

        ' Tab noch nicht geladen -> lazy initialisieren
        Call Me.EnsureStammdatenLoaded()
        ' The control may still be missing if its host panel was not found; then there is nothing
        ' to configure.
        If Me._Stammdaten Is Nothing Then Exit Sub

        Cursor.Current = Cursors.WaitCursor

        With Me._Stammdaten
            .IsContextMenuEnabled = True
            .AllowMultiSelect = True

            ' The species list opens as a tree of type Gattung and jumps to species nID.
            ' Fundquellen passes nID with the last flag True. Every other type ignores nID and
            ' filters with TypeWhereClause.
            Select Case nReferenz
                Case clsEnums.eMasterData.ArtListe
                    Call .SetType(clsEnums.eMasterData.Gattung, nID, "", False)
                    .IsShowArtenAsTree = True
                    Call .ArtenTree_GotoArt("", nID)

                Case clsEnums.eMasterData.Fundquellen
                    Call .SetType(nReferenz, nID, "", True)
                    .IsShowArtenAsTree = False
                Case Else
                    Call .SetType(nReferenz, Nothing, TypeWhereClause, False)
                    .IsShowArtenAsTree = False
            End Select

            ' The grid is refreshed only after the type and tree mode are set, so it loads with
            ' the new settings.
            Call .RefreshGrid(True, False)
        End With

        Call Me.ModulBeschriftungStammdaten("")

        Call Me.RefreshButtons()

        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Runs three checks in order. Guests may open only Stammdaten and get a message otherwise. The
    ''' website module needs the Arten application type. Admin exclusion flags block their modules.
    ''' The last two checks return False without any message. For example, a guest asking for Karte
    ''' is refused with a message before the exclusion flags are read.
    ''' </summary>
    Private Function AllowSelectModul(ZielModul As ShortcutBar.eModule) As Boolean
        Select Case Me._App.User.UserGroup
            Case clsEnums.eUserGroup.Gast
                Select Case ZielModul
                    Case ShortcutBar.eModule.Stammdaten, ShortcutBar.eModule.Stammdaten
                    Case Else
                        Call ZeigeMeldung("Keine Berechtigung", "Sie besitzen keine Berechtigung, dieses Modul zu öffnen.", TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
                        Return False
                End Select
        End Select

        If ZielModul = ShortcutBar.eModule.clsArtenmodul_Webseite Then
            If Me._App.Version.AppType <> clsEnums.eAppType.Arten Then Return False
        End If

        ' Each listed module has its own exclusion flag; Eigenschaften is governed by the Explorer
        ' flag. Modules not listed are allowed once the earlier checks pass.
        Select Case ZielModul
            Case ShortcutBar.eModule.Eigenschaften
                If Optionen.AdminSettings.ExcludeModul_Explorer = True Then Return False
            Case ShortcutBar.eModule.RaeumlicheEinheiten
                If Optionen.AdminSettings.ExcludeModul_RaeumlicheEinheiten = True Then Return False
            Case ShortcutBar.eModule.BilderUndDokumente
                If Optionen.AdminSettings.ExcludeModul_BilderUndDokumente = True Then Return False
            Case ShortcutBar.eModule.Korrekturliste
                If Optionen.AdminSettings.ExcludeModul_Korrekturliste = True Then Return False
            Case ShortcutBar.eModule.BatBase
                If Optionen.AdminSettings.ExcludeModul_BatBase = True Then Return False
            Case ShortcutBar.eModule.Karte
                If Optionen.AdminSettings.ExcludeModul_Karte = True Then Return False
            Case ShortcutBar.eModule.Kartenexport
                If Optionen.AdminSettings.ExcludeModul_Kartenexport = True Then Return False
            Case ShortcutBar.eModule.Etikettendruck
                If Optionen.AdminSettings.ExcludeModul_Etikettendruck = True Then Return False
            Case ShortcutBar.eModule.Erweiterungen
                If Optionen.AdminSettings.ExcludeModul_Erweiterungen = True Then Return False
            Case ShortcutBar.eModule.Fischkataster
                If Optionen.AdminSettings.ExcludeModul_Fischkataster = True Then Return False
            Case ShortcutBar.eModule.MonitoringWolf
                If Optionen.AdminSettings.ExcludeModul_MonitoringWolf = True Then Return False
            Case ShortcutBar.eModule.FFHMonitoring
                If Optionen.AdminSettings.ExcludeModul_FFHMonitoring = True Then Return False
            Case ShortcutBar.eModule.Referenzlistenpflege
                If Optionen.AdminSettings.ExcludeModul_Referenzlistenpflege = True Then Return False
        End Select

        Return True

    End Function

    ''' <summary>
    ''' Only two static status bar items react. The system-error item shows the collected error
    ''' text, and the user-account item opens the options at the user management section. Any other
    ''' item is ignored.
    ''' </summary>
    Private Sub _MainRibbon_StatusBar_DoubleClick(sender As Object, e As ItemClickEventArgs) Handles _MainRibbon.StatusBar_DoubleClick

        If TypeOf e.Item Is BarStaticItem Then
            If e.Item Is _MainRibbon.StatusBar_SystemErrors Then
                Call ZeigeMeldung("System-Fehlerdetails", _App.System.SystemErrors, TaskDialogIcon.Error, TaskDialogCommonButtons.Ok)
            End If

            If e.Item Is _MainRibbon.StatusBar_UserAccount Then
                Call ShowOptionen(clsOptionen.eOptionSection.UserManagement, False)
            End If

        End If

    End Sub


End Class
