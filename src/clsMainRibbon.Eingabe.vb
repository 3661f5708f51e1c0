' Builds the contents of several ribbon groups in the main ribbon. For observation entry these are
' tools, extra fields, bookmarks and record navigation; for master-data lists they are actions and
' tools. Each builder receives an existing RibbonPageGroup and fills it through the shared _Ribbon
' helper with big buttons, small buttons and drop buttons holding check-style menu items. Every
' clickable button and menu item is given the same Menu_Clicked handler plus its own number, and
' no two items in this file share a number. Within a group, items are added in call order, which
' is why several numbers run out of sequence.
Imports NORNERIO.Standard
Imports NORNERIO.Standard.Controls
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.Standard.STRUCTURES
Imports NORNERIO.MultiBaseCS.BaseClasses

Partial Public Class clsMainRibbon

    ''' <summary>
    ''' Fills the entry-tools group with a write-protection toggle, a drop button choosing how
    ''' species are shown in the species picker, three small module buttons and a drop button of
    ''' field-visibility switches. It then hands the same group to Create_ErhaltenEingabefelder. The
    ''' group arrives ByRef but is never reassigned here; only its contents change.
    ''' </summary>
    Private Sub Create_Eingabe_Tools(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Schreibschutz", 2226, 0, eIcons16.unlock_16, eIcons32.unlock_32, "Schaltet den Schreibschutz an oder wieder aus.", "Schreibschutz", 0, "S", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)

        ' The drop button passes Nothing where other buttons pass Menu_Clicked, so no handler is
        ' attached to it here. Its return value is kept in MenuItem so that the following items
        ' can be added beneath it.
        Dim MenuItem As DevExpress.XtraBars.BarSubItem = _Ribbon.AddBigDropButton(RibbonGroup, "Ansicht" & vbNewLine & "Artenauswahl", 2228, 0,
          eIcons16.none, eIcons32.auswahl_32,
          "Legt die Anzeige der Arten in der Artenauswahl fest.",
          "Ansicht der Artenauswahl", 0, "A", DevExpress.XtraBars.BarItemVisibility.Always, True, Nothing, False)

        ' These are seven check-style items, one per eArtDisplayModus value, numbered 30301 to
        ' 30307 in call order, with ID first and IDDeutsch last. Captions come from
        ' clsEnums.GetEnumDescription, so editing an enum description renames its item. Their
        ' one-letter arguments run from B to H, following the A of the parent drop button.
        _Ribbon.AddDropMenuItem(MenuItem, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.ID), 30301, 0, eIcons16.none, "", 0, "B", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.Deutsch), 30302, 0, eIcons16.none, "", 0, "C", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.Lateinisch), 30303, 0, eIcons16.none, "", 0, "D", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.Deutsch_Lateinisch), 30304, 0, eIcons16.none, "", 0, "E", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.Lateinisch_Deutsch), 30305, 0, eIcons16.none, "", 0, "F", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.NurID), 30306, 0, eIcons16.none, "", 0, "G", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, clsEnums.GetEnumDescription(clsEnums.eArtDisplayModus.IDDeutsch), 30307, 0, eIcons16.none, "", 0, "H", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)

        ' This is the only button in the file with a shortcut. Keys.Control Or Keys.O merges
        ' modifier and key into one value, and CType keeps the result typed as Keys. The tooltip
        ' title spells out "(Strg+O)", so the text and the keys must be changed together.
        _Ribbon.AddSmallButton(RibbonGroup, "Orte und" & vbNewLine & "Gebiete", 2207, 0, eIcons16.koord_punkt_16, eIcons32.pin_32, "Öffnet das Modul «Orte und Gebiete».", "Orte und Gebiete (Strg+O)", CType(Keys.Control Or Keys.O, Keys), "O", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Fundort" & vbNewLine & "anzeigen", 2208, 0, eIcons16.map_ot_16, eIcons32.map_32, "Zeigt den Fundort der aktuellen Beobachtung in der Karte an.", "Fundort anzeigen", 0, "F", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Artensteckbrief", 2210, 0, eIcons16.alliance_16, eIcons32.Steckbrief_32, "Zeigt für die Art der aktuellen Beobachtung den Artensteckbrief an.", "Artensteckbrief", 0, "B", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)

        MenuItem = _Ribbon.AddBigDropButton(RibbonGroup, "Sichtbarkeit von" & vbNewLine & "Eingabefeldern", 2229, 0,
          eIcons16.no_vis_16,
          eIcons32.format_32,
          "Legt die Sichtbarkeit für Eingabefelder fest.",
          "Sichtbarkeit von Eingabefeldern", 0, "I", DevExpress.XtraBars.BarItemVisibility.Always, True, Nothing, False)

        ' Twenty-four check items switch individual entry fields. Their menu order follows the
        ' call order, not the numbers: for example, 30019 comes first and 30011 second. Unlike the
        ' display-mode items, they pass an empty string for the one-letter argument.
        _Ribbon.AddDropMenuItem(MenuItem, "Genauigkeit (Datum)", 30019, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Bestimmer", 30011, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Weitere Beobachter", 30018, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Quelle", 30013, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Sammlung", 30012, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Herkunft", 30014, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Synchronisation", 30015, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Herausgabegenauigkeit", 30016, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Verwendung", 30017, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Literatur", 30020, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Synonyme/Nummer", 30047, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, True, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Koordinaten", 30048, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Region", 30021, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Shape-Informationen", 30024, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Höhe", 30022, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Biotop", 30023, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Alter", 30032, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, True, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Qualität", 30025, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Allochthonie/Quartier", 30026, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Einheit", 30027, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Nachweissicherheit", 30031, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Anzahl männlich/weiblich", 30028, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Anzahl blühend/nicht blühend (Pflanzen, Pilze)", 30029, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Details zur Anzahl", 30030, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        ' The last entry uses BarButtonStyle.Default and carries an icon instead of Check, so it
        ' is a plain command with no checked state, unlike the field switches above it.
        _Ribbon.AddDropMenuItem(MenuItem, "Sichtbarkeit anpassen", 30033, 0, eIcons16.systemsettings_16, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, True, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)

        ' Runs last, after both drop buttons have been added, and receives the same group.
        Create_ErhaltenEingabefelder(RibbonGroup)
    End Sub


    ''' <summary>
    ''' Fills the extra-fields group with one big button and a drop button of nine check items. The
    ''' items are numbered 30401 to 30409 but added in a different order, 30407 first and 30405
    ''' last, and that call order is the menu order.
    ''' </summary>
    Private Sub Create_Eingabe_Zusatzfelder(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Sichtbarkeit" & vbNewLine & "Zusatzfelder", 2209, 0, eIcons16.display_order_16, eIcons32.Grid_in_Out_32, "Zeigt die Zusatzfelder an oder blendet sie aus.", "Sichtbarkeit Zusatzfelder", 0, "S", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)

        Dim MenuItem As DevExpress.XtraBars.BarSubItem = _Ribbon.AddBigDropButton(RibbonGroup, "Ansicht" & vbNewLine & "Zusatzfelder", 2230, 0,
          eIcons16.point_tool_16,
          eIcons32.auswahl_32,
          "Legt die Anzeigeoptionen der Zusatzfelder fest.",
          "Ansicht der Zusatzfelder", 0, "A", DevExpress.XtraBars.BarItemVisibility.Always, True, Nothing, False)
        _Ribbon.AddDropMenuItem(MenuItem, "Informationen zur Art", 30407, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Informationen zur Beobachtung", 30408, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Wetterdaten", 30409, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Geographische Elemente", 30406, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Weitere Eingabefelder", 30402, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Zusatzfelder", 30401, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Korrekturliste", 30404, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Bilder und Dokumente", 30403, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(MenuItem, "Karte", 30405, 0, eIcons16.none, "", 0, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Check, Menu_Clicked)
    End Sub

    ''' <summary>
    ''' Builds the bookmark group from one big button and three small ones. Numbers 2211 to 2214 do
    ''' not follow call order: Nächstes (2214) is added before Vorheriges (2213) and Alle löschen
    ''' (2212).
    ''' </summary>
    Private Sub Create_Eingabe_Lesezeichen(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        ' Per its tooltip, this one button both sets and removes the bookmark on the current
        ' observation, rather than having separate set and clear buttons.
        _Ribbon.AddBigButton(RibbonGroup, "Lesezeichen" & vbNewLine & "Ein/Aus", 2211, 0, eIcons16.bookmark_set_16, eIcons32.bookmark_set_32, "Setzt ein Lesezeichen auf die aktuelle Beobachtung oder löscht dieses Lesezeichen.", "Lesezeichen setzen / löschen", 0, "L", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Nächstes", 2214, 0, eIcons16.bookmark_next_16, eIcons32.nächstes_Lesezeichen_32, "Zum nächsten Lesezeichen navigieren.", "Nächstes Lesezeichen", 0, "N", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Vorheriges", 2213, 0, eIcons16.bookmark_previous_16, eIcons32.vorheriges_Lesezeichen_32, "Zum vorherigen Lesezeichen navigieren.", "Vorheriges Lesezeichen", 0, "V", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Alle löschen", 2212, 0, eIcons16.bookmark_clear_16, eIcons32.Lesezeichen_löschen_32, "Löscht alle vorhandenen Lesezeichen.", "Alle Lesezeichen löschen", 0, "A", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Builds the navigation group with four small buttons for the first, previous, last and next
    ''' observation.
    ''' </summary>
    Private Sub Create_Eingabe_Navigation(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        ' The layout is set to TwoRows before any button is added, so the group stacks its small
        ' items in two rows and the call order decides which buttons end up side by side.
        RibbonGroup.ItemsLayout = DevExpress.XtraBars.Ribbon.RibbonPageGroupItemsLayout.TwoRows
        _Ribbon.AddSmallButton(RibbonGroup, "Erste", 2250, 0, eIcons16.px16_shape_nav_first, eIcons32.pl_shape_erste_32, "Navigiert zur ersten Beobachtung.", "Erste Beobachtung", 0, "A", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Vorher", 2251, 0, eIcons16.px16_shape_nav_previous, eIcons32.pl_shape_vorige_32, "Navigiert zur vorhergehenden Beobachtung.", "Vorhergehende Beobachtung", 0, "B", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        ' Letzte (2253) is added before Nächste (2252). Swapping these calls would move the
        ' buttons on screen but would not change their numbers.
        _Ribbon.AddSmallButton(RibbonGroup, "Letzte", 2253, 0, eIcons16.px16_shape_nav_last, eIcons32.pl_shape_letzte_32, "Navigiert zur letzten Beobachtung.", "Letzte Beobachtung", 0, "C", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Nächste", 2252, 0, eIcons16.px16_shape_nav_next, eIcons32.pl_shape_nächste_32, "Navigiert zur nächsten Beobachtung.", "Nächste Beobachtung", 0, "D", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Builds the master-data actions: three big buttons for new, edit and delete, numbered 3102 to
    ''' 3104 in call order. These use a 31xx range, separate from the 22xx and 30xxx numbers of the
    ''' entry groups.
    ''' </summary>
    Private Sub Create_Stammdaten_Aktionen(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Neuer" & vbNewLine & "Eintrag", 3102, 0, eIcons16.PlusGrün2_16, eIcons32.Neu_32, "Legt einen neuen Eintrag an.", "Neuer Eintrag", 0, "N", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Eintrag" & vbNewLine & "bearbeiten", 3103, 0, eIcons16.Edit_16, eIcons32.Bearbeiten_32, "Den ausgewählten Eintrag bearbeiten.", "Eintrag bearbeiten", 0, "B", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Eintrag" & vbNewLine & "löschen", 3104, 0, eIcons16.delete_16, eIcons32.Löschen_32, "Löscht den ausgewählten Eintrag.", "Eintrag löschen", 0, "L", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Builds the master-data tools: show and hide entry, fit column widths, literature citations,
    ''' species profile, species tree, and finally the column configuration. The numbers are not
    ''' consecutive; for example, 3219 is added between 3111 and 3107.
    ''' </summary>
    Private Sub Create_Stammdaten_Tools(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        ' Per their tooltips, 3105 and 3106 form a pair that shows or hides the selected entry in
        ' all selection lists. They are two separate buttons, not one check-style toggle.
        _Ribbon.AddSmallButton(RibbonGroup, "Eintrag anzeigen", 3105, 0, eIcons16.Unhide_16, eIcons32.Unhide_32, "Durch Aktivieren wird der Eintrag in allen Auswahllisten angezeigt.", "Eintrag anzeigen", 0, "A", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Eintrag ausblenden", 3106, 0, eIcons16.Hide_16, eIcons32.Hide_32, "Durch Deaktivieren wird der Eintrag in allen Auswahllisten ausgeblendet.", "Eintrag ausblenden", 0, "U", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        ' The vbNewLine splits only the tooltip body onto two lines; the title in the next
        ' argument stays on one line.
        _Ribbon.AddSmallButton(RibbonGroup, "Spaltenbreiten anpassen", 3108, 0, eIcons16.GridLinesHorizontal_16, eIcons32.GridLinesHorizontal_32, "Passt die Spaltenbreiten automatisch" & vbNewLine & "an deren Inhalt an.", "Spaltenbreiten anpassen", 0, "W", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        ' Passes eIcons32.none, making this the only button in the file without a 32-pixel image;
        ' it is added as a small button with a 16-pixel image.
        _Ribbon.AddSmallButton(RibbonGroup, "Literaturzitate", 3113, 0, eIcons16.BIB_16, eIcons32.none, "Zeigt für die ausgewählte Art die Literaturzitate an.", "Literaturzitate", 0, "Z", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Artensteckbrief", 3111, 0, eIcons16.alliance_16, eIcons32.Steckbrief_32, "Zeigt für die ausgewählte Art den Artensteckbrief an.", "Artensteckbrief", 0, "S", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Im Artenbaum anzeigen", 3219, 0, eIcons16.trees_16, eIcons32.Baum_32, "Zeigt die ausgewählte Art im Artenbaum an.", "Im Artenbaum anzeigen", 0, "T", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        ' Added last and as a big button, after the six small buttons, so it closes the group.
        _Ribbon.AddBigButton(RibbonGroup, "Spalten-" & vbNewLine & "konfiguration", 3107, 0, eIcons16.PropertiesGrid_16, eIcons32.grid_properties_32, "Öffnet die Spaltenkonfiguration.", "Spaltenkonfiguration", 0, "K", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

End Class
