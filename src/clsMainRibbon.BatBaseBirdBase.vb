' Builds the ribbon button groups for the web tile map, the BatBase and BirdBase modules and the
' label editor. Each Create_ routine receives a RibbonPageGroup that already exists and fills it
' through the _Ribbon helper's AddBigButton, AddSmallButton, AddBigDropButton and AddDropMenuItem
' calls. Every button and menu item except the two drop buttons is wired to the one shared
' Menu_Clicked handler. Each item gets its own number, grouped by area: 11xxx for the map, 8xxx
' for BatBase, 10xxx for BirdBase, 7xxx for labels and 2250 to 2253 for record navigation. None of
' the routines returns anything. The only local kept is a drop button, which its menu items need
' as their parent.
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.RessourcenFiles
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon

Partial Public Class clsMainRibbon

    ''' <summary>
    ''' RibbonGroup is passed ByRef but never reassigned, so only the group object is changed. All
    ''' eight map tools pass True in the slot after BarItemVisibility, the value most groups use.
    ''' Their key tip letters (S, R, A, G, T, C, K, P) are distinct within this group, so a new item
    ''' should take an unused letter.
    ''' </summary>
    Private Sub Create_WebTileKarte_Tools(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Ortssuche", 11013, 0, eIcons16.Search, eIcons32.Search22, "Öffnet die Ortssuche.", "Ortssuche", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' vbNewLine splits the caption of a big button over two lines. This item supplies
        ' eIcons16.None and only a large icon.
        _Ribbon.AddBigButton(RibbonGroup, "Karte neu" & vbNewLine & "laden", 11006, 0, eIcons16.None, eIcons32.Aktualisieren, "Lädt die Karte neu.", "Karte neu laden", Keys.None, "R", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Volle" & vbNewLine & "Ausdehnung", 11014, 0, eIcons16.Zoom_off, eIcons32.Zoom, "Zoomt auf die volle Ausdehnung.", "Volle Ausdehnung", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Zoom auf" & vbNewLine & "Geometriedaten", 11005, 0, eIcons16.Geometrie_zoom, eIcons32.Geometrie_zoom, "Zoomt auf die Ausdehnung der Geometriedaten.", "Zoom auf Geometriedaten", Keys.None, "G", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' Raster and Kachelgrenzen are separate toggles with their own numbers (11008 and 11016),
        ' although both tooltips describe showing or hiding a grid-like overlay.
        _Ribbon.AddSmallButton(RibbonGroup, "Raster anzeigen", 11008, 0, eIcons16.Gitter, eIcons32.None, "Blendet das Raster ein oder aus.", "Raster anzeigen", Keys.None, "T", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Kachelgrenzen", 11016, 0, eIcons16.Gitter_fein, eIcons32.Gitter_fein, "Blendet Kachelgrenzen ein oder aus.", "Kachelgrenzen anzeigen", Keys.None, "C", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Kartenbild speichern", 11007, 0, eIcons16.Saveas, eIcons32.Saveas, "Speichert den sichtbaren Kartenausschnitt als Bild.", "Kartenbild speichern", Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Koordinate" & vbNewLine & "anzeigen", 11018, 0, eIcons16.Zielkreuz, eIcons32.Zielkreuz, "Fragt eine Koordinate ab, setzt dort einen Punkt und zeigt ihn in allen unterstützten Koordinatensystemen.", "Koordinate anzeigen", Keys.None, "P", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' All five selected-layer items pass False in the slot where the map tools pass True, so the
    ''' value is uniform across 11009 to 11012 and 11020. A new layer item should follow the same
    ''' setting to behave like its neighbours.
    ''' </summary>
    Private Sub Create_WebTileKarte_SelectedLayer(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Eigenschaften", 11012, 0, eIcons16.Selected_Layer, eIcons32.Selected_Layer32, "Zeigt die Eigenschaften des ausgewählten Kartenlayers an.", "Eigenschaften", Keys.None, "E", BarItemVisibility.Always, False, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Sichtbarkeit", 11009, 0, eIcons16.Eye, eIcons32.Eye32, "Blendet den ausgewählten Kartenlayer ein oder aus.", "Sichtbarkeit", Keys.None, "U", BarItemVisibility.Always, False, Menu_Clicked, False)
        ' Beschriftung and Beschriftung einstellen share the small icon R7173 and supply no large
        ' icon. Only their numbers (11010 and 11020) and captions tell them apart.
        _Ribbon.AddSmallButton(RibbonGroup, "Beschriftung", 11010, 0, eIcons16.R7173, eIcons32.None, "Blendet die Beschriftung des ausgewählten Kartenlayers ein oder aus.", "Beschriftung", Keys.None, "B", BarItemVisibility.Always, False, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Beschriftung einstellen", 11020, 0, eIcons16.R7173, eIcons32.None, "Legt Feld, Schrift und Farbe der Beschriftung des ausgewählten Kartenlayers fest.", "Beschriftungseigenschaften", Keys.None, "F", BarItemVisibility.Always, False, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Zentrumspunkte", 11011, 0, eIcons16.R7573, eIcons32.R7573, "Blendet Zentrumspunkte des ausgewählten Kartenlayers ein oder aus.", "Zentrumspunkte", Keys.None, "Z", BarItemVisibility.Always, False, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' This BatBase action group uses key tip C for Löschen, whereas the BirdBase group uses L for
    ''' its Löschen.
    ''' </summary>
    Private Sub Create_BatBase_Aktionen(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Aktualisieren", 8007, 0, eIcons16.Aktualisieren, eIcons32.Aktualisieren, "Die Ansicht aktualisieren, Auswahllisten neu laden.", "Ansicht aktualisieren", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Löschen", 8008, 0, eIcons16.BeringungDelete, eIcons32.Delete, "Die aktuelle Beringung in den Papierkorb verschieben.", "Beringung löschen", Keys.None, "C", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' Neuer Wiederfund reuses the NeueBeringung icons, so only the caption, the tooltip and
        ' the number 8003 separate it visually and logically from other items.
        _Ribbon.AddBigButton(RibbonGroup, "Neuer" & vbNewLine & "Wiederfund", 8003, 0, eIcons16.NeueBeringung, eIcons32.NeueBeringung, "Fügt einen neuen Wiederfund hinzu (ohne Beringung).", "Neuer Wiederfund", Keys.None, "W", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' This is the only item in this group that passes True as the final argument. Elsewhere in
        ' the file, only 10015 and 10016 do the same.
        _Ribbon.AddBigButton(RibbonGroup, "Filter" & vbNewLine & "entfernen", 8016, 0, eIcons16.FilterZurucksetzen, eIcons32.FilterZurucksetzen, "Entfernt den aktuellen Filter und zeigt alle Beringungen an.", "Filter entfernen", Keys.None, "F", BarItemVisibility.Always, True, Menu_Clicked, True)
        _Ribbon.AddBigButton(RibbonGroup, "Umberingung" & vbNewLine & "erfassen", 8017, 0, eIcons16.FileNew, eIcons32.Datei_add_new, "Legt eine Umberingung für das aktuelle Tier an.", "Umberingung erfassen", Keys.None, "U", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' The tools group mixes big buttons, small buttons and one drop button. Items added after the
    ''' drop button still go to RibbonGroup, not into its menu.
    ''' </summary>
    Private Sub Create_BatBase_Tools(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Schreibschutz" & vbNewLine & "ein-/ausschalten", 8013, 0, eIcons16.ZahnradSchreibschutz, eIcons32.ZahnradSchreibschutz, "Schaltet den Schreibschutz an oder wieder aus.", "Schreibschutz", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Details zur" & vbNewLine & "Beringung", 8009, 0, eIcons16.Ringstamm_anzeigen, eIcons32.Ringstamm_anzeigen, "Zeigt Details zur aktuellen Beringung an.", "Informationen zur Beringung", Keys.None, "D", BarItemVisibility.Always, True, Menu_Clicked, False)

        ' The drop button is kept in mnu because AddDropMenuItem needs it as the parent, so it
        ' must be created before the four items below. It passes Nothing as handler, leaving
        ' Menu_Clicked to its menu items only.
        Dim mnu As DevExpress.XtraBars.BarSubItem = _Ribbon.AddBigDropButton(RibbonGroup, "Detailbereich" & vbNewLine & "einstellen", 8020, 0, eIcons16.Ansichten, eIcons32.Monocle22, "Legt fest, welche Bereiche der Detailanzeige sichtbar sind.", "Detailbereich einstellen", Keys.None, "R", BarItemVisibility.Always, True, Nothing, False)

        ' Menu items take fewer arguments than buttons: no large icon and no second tooltip
        ' caption. BarButtonStyle.Check makes each one an on/off toggle rather than a one-shot
        ' command. Numbers 8021 to 8024 follow the menu order.
        _Ribbon.AddDropMenuItem(mnu, "Filter anzeigen", 8021, 0, eIcons16.None, "Zeigt Sortierung und Filter der BatBase-Daten.", Keys.None, "F", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(mnu, "Details anzeigen", 8022, 0, eIcons16.None, "Zeigt die Angaben zur gewählten Beringung oder zum Wiederfund.", Keys.None, "D", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(mnu, "Fehlerprotokoll anzeigen", 8023, 0, eIcons16.None, "Zeigt die Fehler und Korrekturhinweise zum gewählten Datensatz.", Keys.None, "P", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(mnu, "Karte anzeigen", 8024, 0, eIcons16.None, "Zeigt Beringungsort, Fundort und Flugstrecke in der Karte.", Keys.None, "K", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        ' From here on, items go back into RibbonGroup. The key tips K and P used below recur
        ' inside mnu, which holds its own letters.
        _Ribbon.AddSmallButton(RibbonGroup, "Orte und" & vbNewLine & "Gebiete", 8010, 0, eIcons16.Ortsliste, eIcons32.Netzwerk22, "Öffnet das Modul «Orte und Gebiete».", "Orte und Gebiete (Strg+O)", Keys.None, "O", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Beringungsort" & vbNewLine & "anzeigen", 8011, 0, eIcons16.BeringungOrt, eIcons32.BeringungsOrt, "Zeigt den Beringungsort der aktuellen Beringung in der Karte an.", "Beringungsort in Karte anzeigen", Keys.None, "Z", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Flugstrecke" & vbNewLine & "anzeigen", 8012, 0, eIcons16.Route, eIcons32.None, "Zeigt die Flugstrecke der aktuellen Beringung in der Karte an.", "Flugstrecke in Karte anzeigen", Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Spaltenbreiten" & vbNewLine & "anpassen", 8019, 0, eIcons16.Verschieben, eIcons32.Autofilter, "Passt die Spaltenbreiten automatisch an deren Inhalt an.", "Spaltenbreiten anpassen", Keys.None, "P", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    Private Sub Create_BatBase_Navigation(ByRef RibbonGroup As RibbonPageGroup)
        ' TwoRows is set before any button is added, so the four small navigation buttons are laid
        ' out in two rows. Letzte (2253) is added before Nächste (2252), so the adding order, not
        ' the number, decides where each button sits.
        RibbonGroup.ItemsLayout = RibbonPageGroupItemsLayout.TwoRows
        _Ribbon.AddSmallButton(RibbonGroup, "Erste", 2250, 0, eIcons16.Nav_ErsterDatensatz, eIcons32.Nav_ersterDatensatz22, "Navigiert zur ersten Beringung.", "Erste Beringung", Keys.None, "E", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Vorher", 2251, 0, eIcons16.Nav_VorherigerDatensatz, eIcons32.Nav_vorherigerDatensatz22, "Navigiert zur vorhergehenden Beringung.", "Vorhergehende Beringung", Keys.None, "V", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Letzte", 2253, 0, eIcons16.Nav_LetzterDatensatz, eIcons32.Nav_letzterDatensatz22, "Navigiert zur letzten Beringung.", "Letzte Beringung", Keys.None, "L", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Nächste", 2252, 0, eIcons16.Nav_NachsterDatensatz, eIcons32.Nav_nachsterDatensatz22, "Navigiert zur nächsten Beringung.", "Nächste Beringung", Keys.None, "N", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Abbrechen and Speichern pass False in the slot where most items pass True, matching the
    ''' selected-layer and label-removal items.
    ''' </summary>
    Private Sub Create_BatBase_NeueBeringung(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Abbrechen", 8014, 0, eIcons16.Abbrechen, eIcons32.Abbrechen, "Verwirft die aktuelle Beringung.", "Eingabe abbrechen", Keys.None, "B", BarItemVisibility.Always, False, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Speichern", 8015, 0, eIcons16.Saveas, eIcons32.Saveas, "Speichert die aktuelle Beringung.", "Beringung speichern", Keys.None, "S", BarItemVisibility.Always, False, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' The BirdBase actions repeat the BatBase captions and tooltips for Aktualisieren and Löschen.
    ''' The number (10007 versus 8007, 10008 versus 8008) is the argument that differs, which lets
    ''' Menu_Clicked tell the two modules apart.
    ''' </summary>
    Private Sub Create_BirdBase_Aktionen(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Aktualisieren", 10007, 0, eIcons16.Aktualisieren, eIcons32.Aktualisieren, "Die Ansicht aktualisieren, Auswahllisten neu laden.", "Ansicht aktualisieren", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Löschen", 10008, 0, eIcons16.BeringungDelete, eIcons32.Delete, "Die aktuelle Beringung in den Papierkorb verschieben.", "Beringung löschen", Keys.None, "L", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Datenpflege", 10020, 0, eIcons16.Environment, eIcons32.Environment32, "Führt die Datenpflege und Fehlerprüfung für die aktuelle Ringnummer durch.", "Datenpflege durchführen", Keys.None, "D", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' The BirdBase tools follow the same pattern as the BatBase tools, but with 10xxx numbers and
    ''' no drop button.
    ''' </summary>
    Private Sub Create_BirdBase_Tools(ByRef RibbonGroup As RibbonPageGroup)
        ' Beringung bearbeiten reuses the Selected_Layer icons that the map's layer properties
        ' button also uses.
        _Ribbon.AddBigButton(RibbonGroup, "Beringung" & vbNewLine & "bearbeiten", 10013, 0, eIcons16.Selected_Layer, eIcons32.Selected_Layer32, "Öffnet den Dialog zum Bearbeiten der Beringungsdaten.", "Beringung bearbeiten", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Details zur" & vbNewLine & "Beobachtung", 10009, 0, eIcons16.Ringstamm_anzeigen, eIcons32.Ringstamm_anzeigen, "Zeigt Details zur aktuellen Beringung an.", "Informationen zur Beringung", Keys.None, "D", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' The Euring import item is numbered 9515, outside the 10xxx range of the rest of this
        ' group. A handler that matches BirdBase items by range would not see it.
        _Ribbon.AddBigButton(RibbonGroup, "Beobachtung aus" & vbNewLine & "Euring 2000+ Code", 9515, 0, eIcons16.Code, eIcons32.Code22, "Erstellt eine Beobachtung aus einem Euring 2000+ Code.", "Euring 2000+ Import", Keys.None, "E", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' This is the only call in the file with a real keyboard shortcut. Keys is a flags enum,
        ' so Keys.Control Or Keys.F combines the modifier and the key into one value. It also
        ' passes True as the final argument.
        _Ribbon.AddBigButton(RibbonGroup, "Ringnummer" & vbNewLine & "suchen", 10015, 0, eIcons16.Search, eIcons32.Search22, "Öffnet den Dialog zum Suchen einer Ringnummer.", "Ringnummer suchen (Strg+F)", Keys.Control Or Keys.F, "R", BarItemVisibility.Always, True, Menu_Clicked, True)
        _Ribbon.AddSmallButton(RibbonGroup, "Orte und" & vbNewLine & "Gebiete", 10010, 0, eIcons16.Ortsliste, eIcons32.Netzwerk22, "Öffnet das Modul «Orte und Gebiete».", "Orte und Gebiete (Strg+O)", Keys.None, "O", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Beringungsort" & vbNewLine & "anzeigen", 10011, 0, eIcons16.BeringungOrt, eIcons32.BeringungsOrt, "Zeigt den Beringungsort der aktuellen Beringung in der Karte an.", "Beringungsort in Karte anzeigen", Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Flugstrecke" & vbNewLine & "anzeigen", 10012, 0, eIcons16.Route, eIcons32.None, "Zeigt die Flugstrecke der aktuellen Beringung in der Karte an.", "Flugstrecke in Karte anzeigen", Keys.None, "F", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Spaltenbreiten" & vbNewLine & "anpassen", 10021, 0, eIcons16.Verschieben, eIcons32.Autofilter, "Passt die Spaltenbreiten automatisch an deren Inhalt an.", "Spaltenbreiten anpassen", Keys.None, "P", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' The print group holds one big button followed by three small ones. All three share the
    ''' Lebensgeschichte icons and differ only in caption, tooltip and number (10016 to 10018).
    ''' </summary>
    Private Sub Create_BirdBase_Druck(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Briefdruck", 10019, 0, eIcons16.Briefdruck, eIcons32.Druckausgabe, "Öffnet den Briefdruck für die ausgewählte Beobachtung.", "Druckausgabe öffnen", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' This item is the one in this group that passes True as the final argument.
        _Ribbon.AddSmallButton(RibbonGroup, "Zusammenfassung:" & vbNewLine & "Beringung", 10016, 0, eIcons16.Lebensgeschichte, eIcons32.Lebensgeschichte, "Öffnet die Zusammenfassung für die Beringung.", "Zusammenfassung öffnen (Beringung)", Keys.None, "Z", BarItemVisibility.Always, True, Menu_Clicked, True)
        _Ribbon.AddSmallButton(RibbonGroup, "Zusammenfassung:" & vbNewLine & "Wiederfund", 10017, 0, eIcons16.Lebensgeschichte, eIcons32.Lebensgeschichte, "Öffnet die Zusammenfassung für den ausgewählten Wiederfund.", "Zusammenfassung öffnen (Wiederfund)", Keys.None, "W", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Lebensgeschichte", 10018, 0, eIcons16.Lebensgeschichte, eIcons32.Lebensgeschichte, "Öffnet die Lebensgeschichte für den aktuellen Vogel.", "Lebensgeschichte öffnen", Keys.None, "L", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' The BirdBase settings group holds just one drop button with five toggle items. It follows
    ''' the same order as the BatBase variant: the drop button is created first, then its items.
    ''' </summary>
    Private Sub Create_BirdBase_Einstellungen(ByRef RibbonGroup As RibbonPageGroup)
        ' The drop button uses key tip E and passes Nothing as handler. Its menu items, numbered
        ' 10023 to 10027 in menu order, carry Menu_Clicked.
        Dim mnu As DevExpress.XtraBars.BarSubItem = _Ribbon.AddBigDropButton(RibbonGroup, "Detailbereich" & vbNewLine & "einstellen", 10022, 0, eIcons16.Ringstamm_anzeigen, eIcons32.Ringstamm_anzeigen, "Legt fest, welche Bereiche der Detailanzeige sichtbar sind.", "Detailbereich einstellen", Keys.None, "E", BarItemVisibility.Always, True, Nothing, False)

        _Ribbon.AddDropMenuItem(mnu, "Details anzeigen", 10023, 0, eIcons16.None, "Zeigt die Angaben zu Ringnummer, Beringung und Wiederfund.", Keys.None, "D", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(mnu, "Fehlerprotokoll anzeigen", 10024, 0, eIcons16.None, "Zeigt die Fehler und Korrekturhinweise zum gewählten Datensatz.", Keys.None, "F", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        ' This is the only menu item in the file that passes True as the third-to-last boolean
        ' argument. Every other AddDropMenuItem call passes False there.
        _Ribbon.AddDropMenuItem(mnu, "Änderungsprotokoll anzeigen", 10025, 0, eIcons16.None, "Zeigt die Änderungen am gewählten Datensatz.", Keys.None, "A", BarItemVisibility.Always, True, False, True, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(mnu, "Briefe anzeigen", 10026, 0, eIcons16.None, "Zeigt die Briefe zum gewählten Datensatz.", Keys.None, "B", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(mnu, "Karte anzeigen", 10027, 0, eIcons16.None, "Zeigt Beringungsort, Fundort und Flugstrecke in der Karte.", Keys.None, "K", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
    End Sub

    ''' <summary>
    ''' The label editor's buttons are added in the order 7006, 7004, 7005, so Art hinzufügen comes
    ''' first even though it has the highest number.
    ''' </summary>
    Private Sub Create_Etiketten_Bearbeiten(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Art" & vbNewLine & "hinzufügen", 7006, 0, eIcons16.Neu__Geometriedaten_zuweisen, eIcons32.Search22, "Sucht eine Art aus der Referenzliste und legt ein Etikett mit ihrem Namen und Autor an.", "Art hinzufügen", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Leeres" & vbNewLine & "Etikett", 7004, 0, eIcons16.Datensatz, eIcons32.DatensatzNeu, "Fügt der Liste ein leeres Etikett an, das direkt in der Liste ausgefüllt wird.", "Leeres Etikett", Keys.None, "N", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' Etiketten entfernen passes False in the slot where the two adding buttons pass True.
        _Ribbon.AddBigButton(RibbonGroup, "Etiketten" & vbNewLine & "entfernen", 7005, 0, eIcons16.BeringungDelete, eIcons32.Delete, "Entfernt die ausgewählten Etiketten aus der Liste.", "Etiketten entfernen", Keys.None, "E", BarItemVisibility.Always, False, Menu_Clicked, False)
    End Sub

End Class
