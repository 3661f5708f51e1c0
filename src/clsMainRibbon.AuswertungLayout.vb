' Builds the ribbon groups for the evaluation chart pages (data series, chart layout, labels) and
' for the web tile map page (map choice, map mode, map project); each control gets a numeric
' command number, and clickable items get the Menu_Clicked handler. Which optional controls appear
' depends on how cAppType compares with eAppType.Basis. Controls the class needs after creation
' are kept in fields: the series combo, the colour pickers and the map choice drop button. The map
' choice button is created empty. RefreshWebTileKartenTypen fills it from a clsWebTileDienste and
' then calls UpdateWebTileKartenChecks, which can also be called alone to move the check mark.
' Both do nothing until Create_WebTileKarte_Kartenauswahl has run.
Imports DevExpress.XtraBars

Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.GIS
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.Standard.Controls

Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils
Imports DevExpress.XtraBars.Localization


Partial Public Class clsMainRibbon


#Region "Ribbonseiten der Auswertung"

#Region "Ribbonseite Layout"
#Region "Gruppe Datenreihe"

    ''' <summary>
    ''' Datengruppe anzeigen
    ''' Farbe Balken
    ''' Farbe Umrandung
    ''' Stärke Umrandung
    ''' </summary>
    Private Sub Create_Auswertung_LayoutDatenreihe(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        ' The series selector is a combo whose text box is hidden, so a series can only be picked
        ' from its list, not typed; no entries are added here, so the list starts empty.
        Dim RepCombo As New RepositoryItemComboBox
        Dim CommandTag As clsRibbonTag
        RepCombo.TextEditStyle = TextEditStyles.HideTextEditor

        CommandTag = New clsRibbonTag
        ' The tag carries command number 6053, the same number as the "Datenreihe anzeigen" button
        ' added further down.
        CommandTag.MenuConstants = 6053
        Auswertung_ChartSeriesCombo = New BarEditItem
        Auswertung_ChartSeriesCombo.Edit = RepCombo
        Auswertung_ChartSeriesCombo.Width = 130
        Auswertung_ChartSeriesCombo.Name = "Auswertung_ChartSeriesCombo"
        Auswertung_ChartSeriesCombo.Tag = CommandTag
        ' The editor is registered in the ribbon control's repository and the item in its Items
        ' collection before the link goes into the group, so the group holds only a link to an
        ' item the control owns.
        _RibbonControl.RepositoryItems.Add(RepCombo)

        _RibbonControl.Items.Add(Auswertung_ChartSeriesCombo)

        RibbonGroup.ItemLinks.Add(Auswertung_ChartSeriesCombo)

        ' Legendentext sits in this group only for application types above Basis; for Basis,
        ' Create_Auswertung_Beschriftung adds the same command 6022 instead, so the two never add
        ' it together.
        If cAppType > eAppType.Basis Then
            _Ribbon.AddSmallButton(RibbonGroup, "Legendentext", 6022, 0,
           eIcons16.Bearbeiten, eIcons32.Liste, "Öffnet einen Dialog zum Bearbeiten des Legendentextes.", "Legendentext bearbeiten",
           Nothing, "L", BarItemVisibility.Always, True, Menu_Clicked, False)
        End If

        _Ribbon.AddSmallButton(RibbonGroup, "Datenreihe anzeigen", 6053, 0,
                               eIcons16.Datenreihe_anzeigen, Nothing, "Ändert die Sichtbarkeit der aktuellen Datenreihe.", "Datenreihe anzeigen",
                               Nothing, "A", BarItemVisibility.Always, True, Menu_Clicked, False)

        ' The parent drop-down gets no click handler; only its entries call Menu_Clicked, with
        ' numbers running from 6039 for no outline up to 6043 for 4 pixels, one number per pixel
        ' step, so 6041 is 2 pixels.
        Dim myButton As DevExpress.XtraBars.BarButtonItem = _Ribbon.AddSmallDropDownButton(RibbonGroup,
            "Umrandungsstärke", 6038, 0, eIcons16.Linienstärke, eIcons32.Rahmen, "Legt die Umrandungsstärke der Diagrammbalken fest.",
            "Umrandungsstärke", Nothing, "S", BarItemVisibility.Always, True, Nothing)
        _Ribbon.AddDropMenuItem(myButton, "Keine Umrandung", 6039, 0, eIcons16.Keine, "",
                                Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(myButton, "1 Pixel", 6040, 0, eIcons16.Keine, "",
                                Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(myButton, "2 Pixel", 6041, 0, eIcons16.Keine, "",
                                Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(myButton, "3 Pixel", 6042, 0, eIcons16.Keine, "",
                                Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(myButton, "4 Pixel", 6043, 0, eIcons16.Keine, "",
                                Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)


        ' Both colour pickers are kept in fields, each 140 wide, with black as the starting
        ' outline colour and SteelBlue as the starting bar colour.
        Auswertung_Umrandungsfarbe = _Ribbon.AddColorButtonCombo(RibbonGroup, "Umrandungsfarbe",
                                                        6037, 0, Color.Black, eIcons32.Bearbeiten, "Legt die Farbe der Umrandung der Diagrammbalken fest.",
                                                        "U", Nothing, "", BarItemVisibility.Always, True, 140)
        Auswertung_Balkenfarbe = _Ribbon.AddColorButtonCombo(RibbonGroup, "Balkenfarbe",
                                                                6017, 0, Color.SteelBlue, eIcons32.Diagramm, "Legt die Farbe der Diagrammbalken fest.",
                                                                "F", Nothing, "", BarItemVisibility.Always, True, 140)

    End Sub
#End Region

#Region "Gruppe Layout Diagramm"
    ''' <summary>
    ''' Diagrammtyp
    ''' Farbe Hintergrund
    ''' Farbverlauf 
    ''' Legende
    ''' </summary>
    Private Sub Create_Auswertung_LayoutDiagramm(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        Dim myButton As BarButtonItem
        Dim myMenuButton As BarSubItem

        ' The chart type button has no handler of its own; its six entries, 6031 to 6036, each
        ' route through Menu_Clicked, and vbNewLine splits the big caption over two lines.
        myMenuButton = _Ribbon.AddBigDropButton(RibbonGroup, "Diagrammtyp" & vbNewLine & "festlegen", 6030, 0,
           Nothing, eIcons32.Balkendiagramm, "Legt den Diagrammtyp fest.",
           "Diagrammtyp", Nothing, "T", BarItemVisibility.Always, True, Nothing, False)

        _Ribbon.AddDropMenuItem(myMenuButton, "Balkendiagramm", 6031, 0, eIcons16.Keine, "",
        Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(myMenuButton, "Säulendiagramm", 6032, 0, eIcons16.Keine, "",
       Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(myMenuButton, "Liniendiagramm", 6033, 0, eIcons16.Keine, "",
       Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(myMenuButton, "Kurvendiagramm", 6034, 0, eIcons16.Keine, "",
       Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(myMenuButton, "Gestapelte Balken", 6035, 0, eIcons16.Keine, "",
       Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(myMenuButton, "Gestapelte Säulen", 6036, 0, eIcons16.Keine, "",
       Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)


        ' Create_Auswertung_LayoutDatenreihe also assigns Auswertung_Balkenfarbe, but its group is
        ' built only above HauptBenutzer, so for Basis the field is set here alone.
        If cAppType = eAppType.Basis Then
            ' For Basis this is a plain colour button without the 140 width, in place of the combo
            ' picker the other colour fields use; if both builders run, the field keeps whichever
            ' was created last.
            Auswertung_Balkenfarbe = _Ribbon.AddColorButton(RibbonGroup, "Balkenfarbe",
                                                                6017, 0, Color.SteelBlue, eIcons32.Diagramm, "Legt die Farbe der Diagrammbalken fest.",
                                                                "F", Nothing, "", BarItemVisibility.Always, True)
        End If

        Auswertung_Hintergrundfarbe = _Ribbon.AddColorButtonCombo(RibbonGroup, "Hintergrundfarbe",
                                                        6018, 0, Color.White, eIcons32.Diagramm, "Legt die Hintergrundfarbe des Diagramms fest.",
                                                        "H", Nothing, "", BarItemVisibility.Always, True, 140)
        _Ribbon.AddSmallButton(RibbonGroup, "Farbverlauf", 6019, 0,
           eIcons16.Farbverlauf, Nothing, "Legt fest, ob der Hintergrund mit Farbverlauf dargestellt wird.", "Farbverlauf Hintergrund",
           Nothing, "V", BarItemVisibility.Always, True, Menu_Clicked, False)

        ' Legend entries appear in call order, not number order: "außen rechts" (6027) comes
        ' before "außen unten" (6026), so menu position and command number do not run together.
        myButton = _Ribbon.AddSmallDropDownButton(RibbonGroup, "Legende", 6020, 0,
           eIcons16.Beschriftung, Nothing, "Legt fest, ob bzw. wo die Legende auf dem Diagramm angezeigt wird.", "Legende",
           Nothing, "L", BarItemVisibility.Always, True, Nothing)
        _Ribbon.AddDropMenuItem(myButton, "Keine Legende", 6023, 0, eIcons16.Keine, "",
        Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(myButton, "Legende innen oben links", 6024, 0, eIcons16.Keine, "",
        Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(myButton, "Legende innen oben rechts", 6025, 0, eIcons16.Keine, "",
        Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(myButton, "Legende außen rechts", 6027, 0, eIcons16.Keine, "",
        Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(myButton, "Legende außen unten", 6026, 0, eIcons16.Keine, "",
        Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

        ' The grid lines menu holds two entries, horizontal (6045) and vertical (6047); like the
        ' other drop buttons, it has no handler of its own.
        myMenuButton = _Ribbon.AddBigDropButton(RibbonGroup, "Gitterlinien", 6044, 0,
                                            eIcons16.Spaltenbreite, eIcons32.Anordnung, "Legt fest, ob bzw. welche Gitterlinien auf dem Diagramm angezeigt werden.",
                                            "Gitterlinien", Nothing, "G", BarItemVisibility.Always, True, Nothing, False)


        _Ribbon.AddDropMenuItem(myMenuButton, "Gitterlinien horizontal", 6045, 0, eIcons16.Keine, "",
        Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(myMenuButton, "Gitterlinien vertikal", 6047, 0, eIcons16.Keine, "",
        Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

    End Sub

#End Region
#End Region

#Region "Ribbonseite Beschriftung"

    ''' <summary>
    ''' Adds the controls of the Beschriftung page; apart from Legendentext, which only Basis gets
    ''' here, every button is added for all application types and routes through Menu_Clicked.
    ''' </summary>
    Private Sub Create_Auswertung_Beschriftung(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        _Ribbon.AddSmallButton(RibbonGroup, "Diagrammtitel", 6028, 0,
           eIcons16.Bearbeiten, eIcons32.Liste, "Legt den Diagrammtitel fest.", "Diagrammtitel",
           Nothing, "T", BarItemVisibility.Always, True, Menu_Clicked, False)

        If cAppType = eAppType.Basis Then
            _Ribbon.AddSmallButton(RibbonGroup, "Legendentext", 6022, 0,
           eIcons16.Bearbeiten, eIcons32.Liste, "Öffnet einen Dialog zum Bearbeiten des Legendentextes.", "Legendentext bearbeiten",
           Nothing, "L", BarItemVisibility.Always, True, Menu_Clicked, False)
        End If

        _Ribbon.AddSmallButton(RibbonGroup, "Beschriftung", 6029, 0,
           eIcons16.Bearbeiten, eIcons32.Liste, "Legt die Beschriftung für das Diagramm fest.", "Beschriftung",
           Nothing, "B", BarItemVisibility.Always, True, Menu_Clicked, False)

        _Ribbon.AddSmallButton(RibbonGroup, "X-Achse", 6067, 0,
           eIcons16.Bearbeiten, eIcons32.Liste, "Legt die Beschriftung der X-Achse fest.", "X-Achse",
           Nothing, "X", BarItemVisibility.Always, True, Menu_Clicked, True)

        _Ribbon.AddSmallButton(RibbonGroup, "Y-Achse", 6068, 0,
           eIcons16.Bearbeiten, eIcons32.Liste, "Legt die Beschriftung der Y-Achse fest.", "Y-Achse",
           Nothing, "Y", BarItemVisibility.Always, True, Menu_Clicked, False)

        ' The two big buttons 6064 and 6065 enlarge and shrink the axis labels; vbNewLine splits
        ' each caption over two lines.
        _Ribbon.AddBigButton(RibbonGroup, "Beschriftung" & vbNewLine & "größer", 6064, 0,
           eIcons16.Schriftgrößeerh, eIcons32.Plus, "Vergrößert die Beschriftung der Diagrammachsen.", "Achsenbeschriftung größer",
           Nothing, "G", BarItemVisibility.Always, True, Menu_Clicked, True)

        _Ribbon.AddBigButton(RibbonGroup, "Beschriftung" & vbNewLine & "kleiner", 6065, 0,
           eIcons16.Schriftgrößeverr, eIcons32.Minus, "Verkleinert die Beschriftung der Diagrammachsen.", "Achsenbeschriftung kleiner",
           Nothing, "K", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub
#End Region

#Region "Ribbon WebTile_Karte"

#Region "Ribbon WebTile_Karte Kartenauswahl"
    ''' <summary>
    ''' Creates the map choice drop button with no entries and stores it in
    ''' WebTileKarte_Kartenauswahl; its entries come only from RefreshWebTileKartenTypen, which does
    ''' nothing until this has run.
    ''' </summary>
    Private Sub Create_WebTileKarte_Kartenauswahl(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        WebTileKarte_Kartenauswahl = _Ribbon.AddBigDropButton(RibbonGroup, "Kartenauswahl", 11004, 0,
        eIcons16.Access_view_map, eIcons32.Karte, "Wählt den Kartentyp des WebTile-Servers.",
        "Kartenauswahl", Nothing, "K", BarItemVisibility.Always, True, Nothing, False)

        _Ribbon.AddBigButton(RibbonGroup, "Datenlayer", 11023, 0,
                      eIcons16.Layer, eIcons32.Layer, "Zusätzliche Datenlayer anzeigen.",
                      "Datenlayer", Nothing, "D", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Rebuilds the map choice menu from oMaps, with one submenu per group and one entry per
    ''' provider; ExcludeMaps is passed to both the group query and the provider query. Entries call
    ''' the supplied ClickHandler, not Menu_Clicked.
    ''' </summary>
    Public Sub RefreshWebTileKartenTypen(ByVal oMaps As NORNERIO.Standard.GIS.clsWebTileDienste,
                                         ByVal ExcludeMaps As List(Of String), ByVal ActiveProviderId As String, ByRef ClickHandler As ItemClickEventHandler)
        ' Without the button (Create_WebTileKarte_Kartenauswahl not yet run) or without services,
        ' the menu is left as it is, old entries included.
        If WebTileKarte_Kartenauswahl Is Nothing OrElse oMaps Is Nothing Then
            Exit Sub
        End If

        ' Existing entries are cleared first, so calling this again rebuilds the menu instead of
        ' appending duplicate groups.
        _Ribbon.ClearDropMenuItems(WebTileKarte_Kartenauswahl)

        For Each GroupName As String In oMaps.GruppenInAnzeigeReihenfolge(ExcludeMaps)

            ' Each group becomes a submenu with no image, because WebTileIconGruppe is Nothing;
            ' whether the group is a WMS group is passed as the last argument.
            Dim GroupMenu As BarSubItem = _Ribbon.AddDropSubMenu(
                WebTileKarte_Kartenauswahl,
                GroupName,
                WebTileIconGruppe,
                clsWebTileDienste.IstWmsGruppe(GroupName))
            ' The group name is kept in the submenu's Tag.
            GroupMenu.Tag = GroupName

            ' Each entry takes the dictionary key as caption and the provider object as its fourth
            ' argument; UpdateWebTileKartenChecks later looks for that provider in the button's
            ' Tag to compare identifiers.
            For Each kvp As KeyValuePair(Of String, NORNERIO.Standard.WebTile.Provider.WebTileProvider) In oMaps.DiensteSortiert(GroupName, ExcludeMaps)
                _Ribbon.AddDropButtonItem(
                    GroupMenu,
                    kvp.Key,
                    Nothing,
                    kvp.Value,
                    False,
                    ClickHandler,
                    False)
            Next
        Next

        ' Checks are applied right after the rebuild, so the new entries show ActiveProviderId as
        ' the chosen map.
        UpdateWebTileKartenChecks(ActiveProviderId)
    End Sub

    ''' <summary>
    ''' The icon is loaded on first use and cached in _WebTileIconAktiv; every active group then
    ''' receives this same image instance.
    ''' </summary>
    Private ReadOnly Property WebTileIconAktiv As Drawing.Image
        Get
            If _WebTileIconAktiv Is Nothing Then
                _WebTileIconAktiv = (New clsRessourcen).GetImage(eIcons16.UndoTopTopToBottom)
            End If
            Return _WebTileIconAktiv
        End Get
    End Property


    ''' <summary>
    ''' Always Nothing, so submenus start without an image and only UpdateWebTileKartenChecks gives
    ''' one to the active group.
    ''' </summary>
    Private ReadOnly Property WebTileIconGruppe As Image
        Get
            Return Nothing
        End Get
    End Property


    '-------------------------------------------------------------------------------
    ' UpdateWebTileKartenChecks
    '
    ' Beschreibung:
    ' Hakt die aktive Karte an und kennzeichnet ihre Gruppe mit einem Symbol.
    '
    '-------------------------------------------------------------------------------
    Public Sub UpdateWebTileKartenChecks(ActiveProviderId As String)

        ' Before the map choice button exists, there is nothing to mark.
        If WebTileKarte_Kartenauswahl Is Nothing Then
            Exit Sub
        End If

        ' Only top-level links whose item is a BarSubItem are treated as groups; any other item is
        ' skipped.
        For Each group As Object In WebTileKarte_Kartenauswahl.ItemLinks

            Dim GroupMenu As BarSubItem = TryCast(CType(group, BarItemLink).Item, BarSubItem)

            If GroupMenu Is Nothing Then
                Continue For
            End If

            ' Reset for each group, so a group is marked only when one of its own entries matches.
            Dim isActiveGroup As Boolean = False

            For Each item As Object In GroupMenu.ItemLinks

                Dim Maptype As Object = CType(item, BarItemLink).Item

                ' Entries that are not plain buttons are skipped and keep their state.
                Dim bi As DevExpress.XtraBars.BarButtonItem = TryCast(Maptype, DevExpress.XtraBars.BarButtonItem)
                If bi Is Nothing Then
                    Continue For
                End If

                Dim Provider As NORNERIO.Standard.WebTile.Provider.WebTileProvider = TryCast(bi.Tag, NORNERIO.Standard.WebTile.Provider.WebTileProvider)

                ' The comparison is ordinal and ignores case, so an id "MAP1" matches a provider
                ' whose Kennung prints as "map1". A button without a provider in its Tag never
                ' matches, and a Nothing id matches no non-null identifier text.
                Dim isActiveMap As Boolean =
                    Provider IsNot Nothing AndAlso
                    String.Equals(Provider.Kennung.ToString(), ActiveProviderId, StringComparison.OrdinalIgnoreCase)

                ' Down is written for every button, not only the match, so the previously active
                ' entry is released; if two providers share the id, both end up pressed.
                bi.Down = isActiveMap

                If isActiveMap Then
                    isActiveGroup = True
                End If

            Next

            ' Setting Nothing for groups without a match removes the marker from the group that
            ' held the previous active map.
            If isActiveGroup Then
                GroupMenu.ImageOptions.Image = WebTileIconAktiv
            Else
                GroupMenu.ImageOptions.Image = Nothing
            End If

        Next


    End Sub
#End Region

#Region "Ribbon WebTile_Karte Kartenmodus"
    ''' <summary>
    ''' Adds the map mode buttons: zoom in, zoom out, measure, pan, info and coordinate query. Their
    ''' command numbers, in button order, are 11001, 11002, 11021, 11003, 11017 and 11019; all route
    ''' through Menu_Clicked and none is kept in a field.
    ''' </summary>
    Private Sub Create_WebTileKarte_Kartenmodus(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        _Ribbon.AddSmallButton(RibbonGroup, "Hineinzoomen", 11001, 0,
        eIcons16.Lupe_plus, eIcons32.Lupe_plus, "Vergrößert den Kartenausschnitt.",
        "Hineinzoomen", Nothing, "I", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Herauszoomen", 11002, 0,
        eIcons16.Lupe_minus, eIcons32.Lupe_minus, "Verkleinert den Kartenausschnitt.",
        "Herauszoomen", Nothing, "O", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Messen", 11021, 0,
        eIcons16.Messwerkzeug, eIcons32.Messen, "Misst Abstände in der Karte.",
        "Messen", Nothing, "M", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Karte verschieben", 11003, 0,
        eIcons16.Karte_verschieben, eIcons32.Karte_verschieben, "Verschiebt den Kartenausschnitt.",
        "Karte verschieben", Nothing, "V", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Info", 11017, 0,
        eIcons16.Dreibuchstaben, eIcons32.Buchstaben, "Zeigt Informationen zum angeklickten Objekt des ausgewählten Layers an; bei einem WMS-Datenlayer die Auskunft des Dienstes.",
        "Info", Nothing, "N", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Koordinate abfragen", 11019, 0,
        eIcons16.Bleistift, eIcons32.Stift, "Zeigt die Koordinaten eines Punktes, den Sie in der Karte anklicken, in allen unterstützten Koordinatensystemen.",
        "Koordinate abfragen", Nothing, "Q", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub
#End Region

#Region "Ribbon WebTile_Karte Projekt"
    ''' <summary>
    ''' Adds the project buttons, open (11024) and save (11025), which route through Menu_Clicked;
    ''' like the map mode buttons, they are not kept in fields.
    ''' </summary>
    Private Sub Create_WebTileKarte_Projekt(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Öffnen", 11024, 0,
                          eIcons16.Kartenprojekt, eIcons32.Kartenprojekt, "Ersetzt den Inhalt der Karte durch ein gespeichertes Kartenprojekt: Ebenen, Darstellung, Hintergrund und Ausschnitt.",
                          "Kartenprojekt öffnen", Nothing, "L", BarItemVisibility.Always, True, Menu_Clicked, False)

        _Ribbon.AddBigButton(RibbonGroup, "Speichern", 11025, 0,
                  eIcons16.Diskette, eIcons32.Diskette, "Speichert Ebenen, Darstellung, Hintergrund und Ausschnitt der Karte als Kartenprojekt.",
                  "Kartenprojekt speichern", Nothing, "J", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub

#End Region

#End Region

#End Region

End Class
