' Builds parts of the main ribbon: filter drop buttons for places and areas, the groups of the
' wolf monitoring module, and three popup context menus. Every command is created with a numeric
' ID and, in most cases, the shared Menu_Clicked handler, so clicks are told apart by ID elsewhere
' in the class. The Item property and GetRibbonPageByTag show or hide whole ribbon pages by the
' eRibbonTabs value kept in each page's Tag. CreateContextMenus fills _ContextMenus once, keyed by
' shortcut bar menu type, and does nothing while _Ribbon is still Nothing.
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.MultiBaseCS.UserControls
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports NORNERIO.MultiBaseCS.BaseClasses

Partial Public Class clsMainRibbon

#Region "Orte und Gebiete"

    ''' <summary>
    ''' Adds the two place filter drop buttons to the given group and keeps them in fields so other
    ''' code of the class can reach them. The group is passed ByRef but is never reassigned here.
    ''' </summary>
    Private Sub Create_OrteUndGebiete_Filter(ByRef RibbonGroup As RibbonPageGroup)
        ' The caption's second line, "- Keine Auswahl -", shows that no filter is chosen yet. Only
        ' the geometry type button receives menu items in this method; the place type button
        ' (4026) gets none here.
        OrteUndGebiete_OrtstypDropButton = _Ribbon.AddBigDropButton(RibbonGroup, "Filter Ortstyp" & vbNewLine & "- Keine Auswahl -", 4026, 0, eIcons16.Filter, eIcons32.OrtsVerwaltung, "Filtert die Liste nach einem Ortstyp.", "Filter nach Ortstyp", Keys.None, "O", BarItemVisibility.Always, True, Menu_Clicked, False)
        OrteUndGebiete_GeometrietypDropButton = _Ribbon.AddBigDropButton(RibbonGroup, "Filter Geometrietyp" & vbNewLine & "- Keine Auswahl -", 4021, 0, eIcons16.Filter, eIcons32.OrtsVerwaltung, "Filtert die Liste nach einem Geometrietyp.", "Filter nach Geometrietyp", Keys.None, "G", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' The four geometry choices use IDs 4022 to 4025, with 4022 meaning no choice. They appear
        ' in the order of these calls, not by ID.
        _Ribbon.AddDropMenuItem(OrteUndGebiete_GeometrietypDropButton, "- Keine Auswahl -", 4022, 0, eIcons16.Blank_Icon, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(OrteUndGebiete_GeometrietypDropButton, "Punkt", 4023, 0, eIcons16.ST_Location, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(OrteUndGebiete_GeometrietypDropButton, "Linie", 4024, 0, eIcons16.ST_Route, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(OrteUndGebiete_GeometrietypDropButton, "Fläche", 4025, 0, eIcons16.ST_Area, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
    End Sub

#End Region

    ''' <summary>
    ''' Default property, so ribbon(eRibbonTabs.X) = True shows the page tagged X. Reading it gives
    ''' False both when the page is hidden and when it cannot be found.
    ''' </summary>
    Default Public Property Item(ByVal Tab As eRibbonTabs) As Boolean
        Get
            ' Guards against reading before the ribbon control exists, because GetRibbonPageByTag
            ' would otherwise use a Nothing control.
            If _RibbonControl Is Nothing Then Return False
            Dim page As RibbonPage = GetRibbonPageByTag(Tab)
            If page Is Nothing Then Return False
            Return page.Visible
        End Get
        Set(ByVal Value As Boolean)
            ' Setting before the ribbon control exists, or for a tab with no page, is silently
            ' ignored rather than raising an error.
            If _RibbonControl Is Nothing Then Exit Property
            Dim page As RibbonPage = GetRibbonPageByTag(Tab)
            If page IsNot Nothing Then
                page.Visible = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the first page whose Tag equals this enum value, or Nothing. _RibbonControl must be
    ''' set, because unlike Item this method does not check it.
    ''' </summary>
    Public Function GetRibbonPageByTag(ByVal tag As eRibbonTabs) As RibbonPage
        ' Scans the pages in collection order, so if two pages carry the same tag, only the first
        ' one is ever found.
        For Each p As RibbonPage In _RibbonControl.Pages
            If p.Tag IsNot Nothing Then
                ' Pages whose Tag is Nothing or of another type are skipped, so a page tagged with
                ' a plain Integer never matches, even when the number is equal.
                If TypeOf p.Tag Is eRibbonTabs Then
                    ' Compares the numeric values of the two enum values; the string comparison
                    ' below is a second test on the same tag.
                    If CInt(p.Tag) = tag Then Return p
                    If p.Tag.ToString = tag.ToString Then Return p
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds the three popup menus in a fixed order. The item calls name no menu, so each block of
    ''' items relies on following its own AddDropDownMenu call, and each menu is stored only after
    ''' all of its items are added.
    ''' </summary>
    Private Sub CreateContextMenus()
        Dim cm As PopupMenu

        ' Makes the method idempotent: once any menu is stored, later calls return at once instead
        ' of creating duplicate menus.
        If _ContextMenus.Count > 0 Then Exit Sub

        ' Without the ribbon helper nothing can be built. _ContextMenus stays empty, so a later
        ' call will try again.
        If _Ribbon Is Nothing Then Exit Sub

        'Orte und Gebiete
        cm = _Ribbon.AddDropDownMenu
        ' Menu items appear in call order, not ID order: here 400006, 400008, 400007, and then the
        ' 40000x card actions.
        _Ribbon.AddDropDownMenuItem("In Karte anzeigen", 400006, 0, eIcons16.WebviewClient, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Flugstrecke anzeigen", 400008, 0, eIcons16.Language_ca, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Literaturzitate", 400007, 0, eIcons16.Edoc_ContentBrowser, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Beringungskarte als PDF versenden", 400001, 0, eIcons16.Save_as, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Beringungskarte zum Drucken markieren", 400002, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Markierte Karten löschen", 400004, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Markierte Karten als PDF speichern", 400005, 0, eIcons16.image_export, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Markierte Karten zum Drucken öffnen", 400003, 0, eIcons16.show_all_print_pages, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        ' Although the block is headed as places and areas, the menu is stored under the banding
        ' actions key of the shortcut bar.
        _ContextMenus(ShortcutBar.eShortcutBarContextMenu.BatBaseAktionenBeringung) = cm


        'Ring 
        cm = _Ribbon.AddDropDownMenu
        ' Recovery menu IDs run from 200001 to 200015 but are listed in display order. The card
        ' actions again come as a send, mark, delete, save and print sequence, as in the first
        ' menu.
        _Ribbon.AddDropDownMenuItem("Neuer Wiederfund", 200001, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Wiederfund bearbeiten", 200002, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Wiederfund(e) löschen", 200003, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Wiederfund duplizieren", 200013, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("In Karte anzeigen", 200004, 0, eIcons16.WebviewClient, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Literaturzitate", 200010, 0, eIcons16.Edoc_ContentBrowser, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Wiederfundkarte als PDF versenden (an Beringer)", 200005, 0, eIcons16.Save_as, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Wiederfundkarte als PDF versenden (an Finder)", 200012, 0, eIcons16.Save_as, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Wiederfundkarte zum Drucken markieren", 200006, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Markierte Karten löschen", 200014, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Markierte Karten als PDF speichern", 200015, 0, eIcons16.image_export, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Markierte Karten zum Drucken öffnen", 200007, 0, eIcons16.show_all_print_pages, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Ringnummer ändern", 200009, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Datenpflege für diese Ringnummer", 200011, 0, eIcons16.DottyGrid_OptionPanel_SmallLargeImages, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem("Spaltenkonfiguration", 200008, 0, eIcons16.column_edit, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)
        ' This key is the one the shortcut bar uses to find the recovery actions menu.
        _ContextMenus(ShortcutBar.eShortcutBarContextMenu.BatBaseAktionenWiederfund) = cm

        'Monitoring Wolf
        cm = _Ribbon.AddDropDownMenu
        ' Each caption comes from the add-in type's description via WolfTypLabel, so changing an
        ' enum description renames the menu item.
        _Ribbon.AddDropDownMenuItem(WolfTypLabel(eAddInType.Befunde), 9007, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem(WolfTypLabel(eAddInType.Fotos), 9008, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem(WolfTypLabel(eAddInType.Fund_Riss), 9002, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem(WolfTypLabel(eAddInType.Fund_Sonstiges), 9009, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem(WolfTypLabel(eAddInType.Todesfallmeldung), 9003, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem(WolfTypLabel(eAddInType.Todesfallmeldung_zuruecknehmen), 9010, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem(WolfTypLabel(eAddInType.Einmessung), 9004, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem(WolfTypLabel(eAddInType.Faehrtensuche_DNA), 9005, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem(WolfTypLabel(eAddInType.DNA_Probe), 9006, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem(WolfTypLabel(eAddInType.Restriktionsanalyse), 9011, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropDownMenuItem(WolfTypLabel(eAddInType.Sonstige_Information), 9012, 0, eIcons16.ST_create, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        ' The item IDs 9002 to 9012 are the same values any other code must use to create an
        ' observation of the matching type.
        _ContextMenus(ShortcutBar.eShortcutBarContextMenu.MonitoringWolfNeueBeobachtung) = cm
    End Sub

    ''' <summary>
    ''' Turns an enum description into a short menu caption. For example, "Monitoring Wolf: Fotos"
    ''' becomes "Fotos", and a description without that text is returned unchanged.
    ''' </summary>
    Private Function WolfTypLabel(typ As eAddInType) As String
        ' Replace removes the text wherever it occurs in the description, not only at its start.
        Return clsEnums.GetEnumDescription(typ).Replace("Monitoring Wolf: ", "")
    End Function

#Region "Monitoring Wolf"

    ''' <summary>
    ''' Fills the observation group: a drop button for choosing the type of new observation, then
    ''' discard, cancel and save buttons.
    ''' </summary>
    Private Sub Create_Wolf_Beobachtung(ByRef RibbonGroup As RibbonPageGroup)
        ' Nothing is passed as the handler, so clicking the drop button itself goes to no click
        ' handler here. Its items are added by AddWolfTypItems.
        Dim root As DevExpress.XtraBars.BarSubItem = _Ribbon.AddBigDropButton(RibbonGroup, "Neue" & vbNewLine & "Beobachtung", 9001, 0, eIcons16.ST_Add, eIcons32.Wolf, "Erstellt eine neue Beobachtung mit dem ausgewählten Monitoring-Typ.", "Neue Beobachtung", Keys.None, "N", BarItemVisibility.Always, True, Nothing, False)
        ' The True argument is the only difference from the call in Create_Wolf_Ansicht, which
        ' fills the module type button with False.
        AddWolfTypItems(root, True)

        ' Discard (9046) and cancel (9042) carry the same description but separate IDs, so the
        ' click handler can treat them differently.
        _Ribbon.AddBigButton(RibbonGroup, "Änderungen" & vbNewLine & "verwerfen", 9046, 0, eIcons16.undo, eIcons32.Undo, "Verwirft die aktuellen Eingaben.", "Änderungen verwerfen", Keys.None, "V", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Abbrechen", 9042, 0, eIcons16.Delete, eIcons32.Unloaded_Shares, "Verwirft die aktuellen Eingaben.", "Eingabe abbrechen", Keys.None, "W", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' Keys.Control Or Keys.S combines the flags into the Ctrl+S shortcut named in the tooltip
        ' title. "P" is the key tip.
        _Ribbon.AddBigButton(RibbonGroup, "Speichern", 9041, 0, eIcons16.Data_Save, eIcons32.Data_Save, "Speichert die eingegebenen Daten in der Datenbank.", "Beobachtung speichern (Strg+S)", Keys.Control Or Keys.S, "P", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Adds the find place, map and edit place buttons. IDs 9043, 9045 and 9044 are listed in
    ''' display order.
    ''' </summary>
    Private Sub Create_Wolf_Fundort(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Ort" & vbNewLine & "suchen", 9043, 0, eIcons16.search, eIcons32.Ort_suchen, "Öffnet den Dialog zum Suchen eines Fundortes.", "Fundort suchen", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Kartenanzeige", 9045, 0, eIcons16.WebviewClient, eIcons32.Kartenanzeige, "Öffnet die Kartenanzeige.", "Kartenanzeige", Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Ort" & vbNewLine & "bearbeiten", 9044, 0, eIcons16.Change_Name, eIcons32.Ort_bearbeiten, "Öffnet den Dialog zum Bearbeiten eines Fundortes.", "Fundort bearbeiten", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Fills the view group: a module type drop button, followed by view buttons added in falling
    ''' ID order from 9064 to 9061.
    ''' </summary>
    Private Sub Create_Wolf_Ansicht(ByRef RibbonGroup As RibbonPageGroup)
        ' As with the new observation button, no handler is passed for the drop button itself.
        Dim root As DevExpress.XtraBars.BarSubItem = _Ribbon.AddBigDropButton(RibbonGroup, "Modultyp", 9020, 0, eIcons16.Blank_Icon, eIcons32.SwitchElements, "Ändert den Modultyp des Moduls Monitoring Wolf.", "Modultyp", Keys.None, "T", BarItemVisibility.Always, True, Nothing, False)
        AddWolfTypItems(root, False)

        ' These view buttons pass an empty key tip, unlike the other Wolf groups, which give each
        ' button a letter.
        _Ribbon.AddBigButton(RibbonGroup, "Bilder und" & vbNewLine & "Dokumente", 9064, 0, eIcons16.Bilder_Dokumente, eIcons32.Tierbilder, "Zeigt Bilder und Dokumente an.", "Bilder und Dokumente", Keys.None, "", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Anzahl", 9065, 0, eIcons16.Anzahl, eIcons32.Tier_Tiere_Anzahl, "Zeigt die Ansicht «Anzahl» an.", "Anzahl", Keys.None, "", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Genetik", 9063, 0, eIcons16.GeneMappp, eIcons32.DNA, "Zeigt die Ansicht «Genetik» an.", "Genetik", Keys.None, "", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Geographische" & vbNewLine & "Elemente", 9062, 0, eIcons16.Data, eIcons32.Mailings_32x32, "Zeigt die Ansicht «Geographische Elemente» an.", "Geographische Elemente", Keys.None, "", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Übersichtskarte", 9061, 0, eIcons16.NavigationBar, eIcons32.WebView, "Zeigt die Übersichtskarte an.", "Übersichtskarte", Keys.None, "", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Builds the record navigation group: four small arrow buttons and one large button.
    ''' </summary>
    Private Sub Create_Wolf_Navigation(ByRef RibbonGroup As RibbonPageGroup)
        ' Switching to two rows must happen before the buttons are added so the small buttons
        ' stack in pairs instead of one column.
        RibbonGroup.ItemsLayout = RibbonPageGroupItemsLayout.TwoRows

        ' The add order, first, previous, last, next, sets where each small button lands in the
        ' two-row layout. IDs 2250 to 2253 still follow first, previous, next, last, so reordering
        ' these calls moves buttons without changing their IDs.
        _Ribbon.AddSmallButton(RibbonGroup, "Erste", 2250, 0, eIcons16.Nav_First, eIcons32.Nav_First, "Navigiert zur ersten Beobachtung.", "Erste Beobachtung", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Vorher", 2251, 0, eIcons16.Nav_Previous, eIcons32.Nav_Previous, "Navigiert zur vorhergehenden Beobachtung.", "Vorhergehende Beobachtung", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Letzte", 2253, 0, eIcons16.Nav_Last, eIcons32.Nav_Last, "Navigiert zur letzten Beobachtung.", "Letzte Beobachtung", Keys.None, "C", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Nächste", 2252, 0, eIcons16.Nav_Next, eIcons32.Nav_Next, "Navigiert zur nächsten Beobachtung.", "Nächste Beobachtung", Keys.None, "D", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' Big button 9066 sits beside the small arrows. By its description, it makes navigation
        ' keep the current place selection.
        _Ribbon.AddBigButton(RibbonGroup, "Ort" & vbNewLine & "beibehalten", 9066, 0, eIcons16.Maintain_Aspect_Ratio, eIcons32.Maintain_Aspect_Ratio, "Navigiert zwischen den Beobachtungen bei Erhalt der aktuellen Ortsauswahl.", "Ort beibehalten", Keys.None, "E", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub


#End Region

End Class
