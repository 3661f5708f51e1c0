' Builds the buttons and drop menus for the master-data and places-and-areas ribbon groups of
' clsMainRibbon. Each Create_ method receives a page group and fills it through the shared _Ribbon
' helper. Each item gets a caption, a numeric command id, 16 and 32 pixel icons, a tooltip and a
' key tip letter. Every item except the two row-limit drop buttons is wired to the same
' Menu_Clicked handler, so the numeric id is what tells those items apart. The filter groups vary
' their layout by cAppType, and the row-limit buttons are kept in class fields instead of locals.
Imports NORNERIO.Standard
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.MultiBaseCS
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports DevExpress.XtraBars

Partial Public Class clsMainRibbon

#Region "Stammdaten"
    ''' <summary>
    ''' Fills the master-data filter group. Command 3116 (remove filter) appears as a small button
    ''' only when cAppType equals Arten, and as a big button only when cAppType is ordered after
    ''' Arten. When cAppType equals Arten the small column is show filter row, clear filter row and
    ''' remove filter (3114, 3115, 3116). Otherwise the third small button is the SQL filter (3117).
    ''' RibbonGroup is passed ByRef but is only read here.
    ''' </summary>
    Private Sub Create_Stammdaten_Filteransicht(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        ' The first two small buttons are identical in both branches; only the third one differs.
        If cAppType = eAppType.Arten Then
            _Ribbon.AddSmallButton(RibbonGroup, "Filterzeile anzeigen", 3114, , eIcons16.Filterzeile, eIcons32.Filterzeile, "Filterzeile der Liste anzeigen/ausblenden", "Filterzeile anzeigen", , "F", , True, Menu_Clicked)
            _Ribbon.AddSmallButton(RibbonGroup, "Filterzeile löschen", 3115, , eIcons16.Filterzeile_löschen, eIcons32.Filterzeile_löschen, "Löscht alle Einträge aus der Filterzeile und aktualisiert die Liste.", "Filterzeile löschen", , "Z", , True, Menu_Clicked)
            _Ribbon.AddSmallButton(RibbonGroup, "Filter entfernen", 3116, , eIcons16.Filter_Entfernen, eIcons32.Filter_Entfernen, "Entfernt den aktuellen Filter und zeigt die Liste ungefiltert an.", "Filter entfernen", , "E", , True, Menu_Clicked)
        Else
            _Ribbon.AddSmallButton(RibbonGroup, "Filterzeile anzeigen", 3114, , eIcons16.Filterzeile, eIcons32.Filterzeile, "Filterzeile der Liste anzeigen/ausblenden", "Filterzeile anzeigen", , "F", , True, Menu_Clicked)
            _Ribbon.AddSmallButton(RibbonGroup, "Filterzeile löschen", 3115, , eIcons16.Filterzeile_löschen, eIcons32.Filterzeile_löschen, "Löscht alle Einträge aus der Filterzeile und aktualisiert die Liste.", "Filterzeile löschen", , "Z", , True, Menu_Clicked)
            ' The SQL filter toggle exists only outside the Arten layout, so SQL filtering is
            ' never offered when cAppType is Arten.
            _Ribbon.AddSmallButton(RibbonGroup, "SQL-Filter", 3117, , eIcons16.Geändert, eIcons32.SQL_Filter, "Eingabefeld zum Erstellen von benutzerdefinierten SQL-Statements anzeigen/ausblenden", "SQL-Filter", , "S", , True, Menu_Clicked)
        End If

        ' Added in every layout. The 16 pixel icon argument is left empty, so only the 32 pixel
        ' image is supplied.
        _Ribbon.AddBigButton(RibbonGroup, "Filter-Assistent", 3118, , , eIcons32.Filter_erstellen, "Startet den Filter-Assistenten.", "Filter-Assistent", , "A", , True, Menu_Clicked)

        ' Relies on the numeric ordering of eAppType values, not on equality. For example, any
        ' value declared after Arten takes this branch.
        If cAppType > eAppType.Arten Then
            Dim bFilterEntfernen As BarButtonItem = _Ribbon.AddBigButton(RibbonGroup, "Filter" & ControlChars.NewLine & "entfernen", 3116, , eIcons16.Filter_Entfernen, eIcons32.Filter_Entfernen, "Entfernt den aktuellen Filter und zeigt die Liste ungefiltert an.", "Filter entfernen", , "E", , True, Menu_Clicked)
            ' Starts disabled. The reference lives only in this local, so this method never
            ' re-enables the button.
            bFilterEntfernen.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Two big export buttons, Excel (3109) and XML (3110). The embedded NewLine splits a caption
    ''' over two lines on a big button.
    ''' </summary>
    Private Sub Create_Stammdaten_Exportieren(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Microsoft" & ControlChars.NewLine & "Excel-Datei", 3109, , eIcons16.Exporter_XLS, eIcons32.Exporter_XLS, "Exportiert die aktuelle Liste als Microsoft Excel-Datei.", "Microsoft Excel-Export", , "X", , True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "XML-Datei", 3110, , eIcons16.Exporter_XML, eIcons32.Exporter_XML, "Exportiert die aktuelle Liste als XML-Datei.", "XML-Export", , "M", , True, Menu_Clicked)

    End Sub

    Private Sub Create_Stammdaten_Weitergabe(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Daten" & ControlChars.NewLine & "exportieren", 3125, , eIcons16.XML_exportieren, eIcons32.Daten_importieren_exportieren, "Exportiert die Elemente der aktuellen Liste als XML-Weitergabedatei. Diese Datei kann in einer anderen MultiBaseCS Datenbank wieder importiert werden.", "XML-Weitergabedatei exportieren", , "E", , True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Daten" & ControlChars.NewLine & "importieren", 3126, , eIcons16.XML_importieren, eIcons32.XML_importieren, "Importiert neue Elemente aus einer XML-Weitergabedatei.", "XML-Weitergabedatei importieren", , "I", , True, Menu_Clicked)

    End Sub

    ''' <summary>
    ''' Three small buttons for ring stock. Their ids are 3119, 3122 and 3123; the ids in between
    ''' (3120 and 3121) belong to the ring issue group below.
    ''' </summary>
    Private Sub Create_Stammdaten_Ringbestand(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        _Ribbon.AddSmallButton(RibbonGroup, "Ringe anlegen", 3119, , eIcons16.Ringanlage, eIcons32.Ringanlage, "Öffnet den Dialog, um neue Ringe anzulegen.", "Ringe anlegen", , "A", , True, Menu_Clicked)
        _Ribbon.AddSmallButton(RibbonGroup, "Ringbestand öffnen", 3122, , eIcons16.Ringverwaltung_Ring_Verkauf, eIcons32.Ringverwaltung_Bestand_Verkauf, "Öffnet den Ringbestand.", "Ringbestand öffnen", , "R", , True, Menu_Clicked)
        _Ribbon.AddSmallButton(RibbonGroup, "Ringbestand anzeigen", 3123, , eIcons16.Druckvorschau2, eIcons32.In_Vorschau_anzeigen, "Zeigt den Ringbestand der Beringungszentrale an.", "Ringbestand anzeigen", , "Z", , True, Menu_Clicked)

    End Sub

    ''' <summary>
    ''' Ring issue group. Only the first two buttons (3120 and 3121) are visible and usable. The
    ''' third is created but kept out of view.
    ''' </summary>
    Private Sub Create_Stammdaten_Ringausgabe(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Ringausgabe" & ControlChars.NewLine & "öffnen", 3120, , eIcons16.Ringverwaltung_Dialog, eIcons32.Ringausgabe, "Öffnet die Ringausgabe für BirdBase.", "Ringausgabe (BirdBase)", , "R", , True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Ringliste" & ControlChars.NewLine & "anzeigen", 3121, , eIcons16.Druckvorschau2, eIcons32.In_Vorschau_anzeigen, "Öffnet die Druckvorschau für die Ausgabe einer Ringliste.", "Ringliste anzeigen", , "L", , True, Menu_Clicked)

        ' Has the same caption and icons as 3120 but a separate id (3124) and an empty key tip, so
        ' it does not compete for a key tip letter.
        Dim _Bat_Ringausgabe_NE As BarButtonItem = _Ribbon.AddBigButton(RibbonGroup, "Ringausgabe" & ControlChars.NewLine & "öffnen", 3124, , eIcons16.Ringverwaltung_Dialog, eIcons32.Ringausgabe, "Öffnet die Ringausgabe für BatBase.", "Ringausgabe (BatBase)", , "", , True, Menu_Clicked)
        _Bat_Ringausgabe_NE.Enabled = False
        ' With Visibility set to Never and Enabled false, the ribbon shows a single "Ringausgabe
        ' öffnen" button even though two items with that caption exist.
        _Bat_Ringausgabe_NE.Visibility = BarItemVisibility.Never

    End Sub

    ''' <summary>
    ''' Adds the species search drop button (3210) and one menu entry per eKategorie value, using
    ''' consecutive ids 3211 to 3217 in declaration order here.
    ''' </summary>
    Private Sub Create_Stammdaten_Artensuche(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        Dim ArtenSuche_DropButton As BarSubItem

        ' The drop button itself is also wired to Menu_Clicked with its own id. Clicking the
        ' button and choosing one of its entries therefore reach the handler with different ids.
        ArtenSuche_DropButton = _Ribbon.AddBigDropButton(RibbonGroup, "Artensuche", 3210, , eIcons16.Fernglas, eIcons32.Artensuche, "Öffnet die Artensuche.", "Artensuche", , "A", , True, Menu_Clicked)

        ' Menu text comes from GetEnumDescription, so changing an enum description changes the
        ' visible caption. The ids stay fixed.
        _Ribbon.AddDropMenuItem(ArtenSuche_DropButton, GetEnumDescription(eKategorie.Voegel), 3211, , , , , , , True, , , , Menu_Clicked)
        _Ribbon.AddDropMenuItem(ArtenSuche_DropButton, GetEnumDescription(eKategorie.Fledermäuse), 3212, , , , , , , True, , , , Menu_Clicked)
        _Ribbon.AddDropMenuItem(ArtenSuche_DropButton, GetEnumDescription(eKategorie.Biber), 3213, , , , , , , True, , , , Menu_Clicked)
        _Ribbon.AddDropMenuItem(ArtenSuche_DropButton, GetEnumDescription(eKategorie.Reptilien), 3214, , , , , , , True, , , , Menu_Clicked)
        _Ribbon.AddDropMenuItem(ArtenSuche_DropButton, GetEnumDescription(eKategorie.Amphibien), 3215, , , , , , , True, , , , Menu_Clicked)
        _Ribbon.AddDropMenuItem(ArtenSuche_DropButton, GetEnumDescription(eKategorie.Fische), 3216, , , , , , , True, , , , Menu_Clicked)
        ' To add a category, append another AddDropMenuItem with the next free id (3218 is already
        ' taken by the row-limit button).
        _Ribbon.AddDropMenuItem(ArtenSuche_DropButton, GetEnumDescription(eKategorie.GefäßpflanzenMoose), 3217, , , , , , , True, , , , Menu_Clicked)

    End Sub

    ''' <summary>
    ''' Row-limit drop button for master data (3218). The caption hard-codes "100", no click handler
    ''' is passed (Nothing), and no menu entries are added here. The item is stored in
    ''' Stammdaten_MaxListDropButton rather than a local variable.
    ''' </summary>
    Private Sub Create_Stammdaten_Einstellungen(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        Stammdaten_MaxListDropButton = _Ribbon.AddBigDropButton(RibbonGroup, "Zeilenbegrenzung" & ControlChars.NewLine & "100", 3218, , eIcons16.Zeilenbegrenzung, eIcons32.Zeilenbegrenzung, "Begrenzt die Anzahl der angezeigten Stammdaten-Einträge.", "Zeilenbegrenzung", , "Z", , True, Nothing)

    End Sub
#End Region

#Region "Orte und Gebiete"
    ''' <summary>
    ''' View switches for places: tree (4011), list (4010) and folders first (4019). The ids are not
    ''' in caption order, so look a command up by id, not by position.
    ''' </summary>
    Private Sub Create_OrteUndGebiete_Ansicht(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Ansicht" & ControlChars.NewLine & "als Baum", 4011, , eIcons16.Baumansicht, eIcons32.Baumansicht, "Zeigt die Orte in der Baumstruktur an.", "Ansicht als Baumstruktur", , "B", , True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Ansicht" & ControlChars.NewLine & "als Liste", 4010, , eIcons16.Listenansicht, eIcons32.Listenansicht, "Zeigt die Orte als Liste an.", "Ansicht als Liste", , "L", , True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Ordner" & ControlChars.NewLine & "zuerst", 4019, , eIcons16.Ordner_zuerst, eIcons32.Übert_Ordner_zu_oberst, "Zeigt Ordner in der Liste der Baumansicht oben an.", "Ordner zuerst anzeigen", , "O", , True, Menu_Clicked)

    End Sub

    ''' <summary>
    ''' Create, edit and delete a place (4001 to 4003), plus refresh (4008), all as big buttons.
    ''' </summary>
    Private Sub Create_OrteUndGebiete_Aktionen(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Neuer" & ControlChars.NewLine & "Ort", 4001, , eIcons16.Neuer_Ort, eIcons32.Neuer_Ort, "Fügt einen neuen Ort der Liste hinzu.", "Neuer Ort", , "N", , True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Ort" & ControlChars.NewLine & "bearbeiten", 4002, , eIcons16.Neuer_Ort_bearbeiten, eIcons32.Neuer_Ort_bearbeiten, "Öffnet den Dialog zum Bearbeiten des Ortes.", "Ort bearbeiten", , "B", , True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Ort" & ControlChars.NewLine & "löschen", 4003, , eIcons16.Ort_löschen, eIcons32.Ort_löschen, "Löscht den ausgewählten Ort.", "Ort löschen", , "L", , True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Aktualisieren", 4008, , eIcons16.Aktualisieren, eIcons32.Aktualisieren, "Aktualisiert die Liste.", "Liste aktualisieren", , "A", , True, Menu_Clicked)

    End Sub

    Private Sub Create_OrteUndGebiete_Tools(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        ' Map and beaver-territory map buttons (4004 and 4018) act on the place currently
        ' selected, as their tooltips describe.
        _Ribbon.AddBigButton(RibbonGroup, "Ort in Karte" & ControlChars.NewLine & "anzeigen", 4004, , eIcons16.GIS_export, eIcons32.Ort_in_Karte_anzeigen, "Zeigt den ausgewählten Ort in der Karte an.", "Ort in Karte anzeigen", , "K", , True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Biberrevierkarte" & ControlChars.NewLine & "erstellen", 4018, , eIcons16.Biberrevierkarte_anzeigen, eIcons32.Biberrevierkarte_anzeigen, "Erstellt eine Biberrevierkarte für das ausgewählte Biberrevier und zeigt diese an.", "Biberrevierkarte anzeigen", , "V", , True, Menu_Clicked)
        ' The only item in this file with a keyboard shortcut (Ctrl+F). The tooltip title repeats
        ' it as "Strg+F", so a change to the shortcut should update that text as well.
        _Ribbon.AddBigButton(RibbonGroup, "Ort" & ControlChars.NewLine & "suchen", 4005, , eIcons16.Suchen, eIcons32.Suchen, "Öffnet den Dialog zum Suchen eines Ortes.", "Ort suchen (Strg+F)", Keys.Control Or Keys.F, "S", , True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Spalten-" & ControlChars.NewLine & "konfiguration", 4016, , eIcons16.Layoutkonfiguration, eIcons32.Layoutkonfiguration, "Öffnet die Spaltenkonfiguration.", "Spaltenkonfiguration", , "P", , True, Menu_Clicked)
        ' Like the filter assistant, no 16 pixel icon is given. The tooltip text contains a
        ' NewLine, so it is shown on two lines.
        _Ribbon.AddBigButton(RibbonGroup, "Spaltenbreiten" & ControlChars.NewLine & "anpassen", 4017, , , eIcons32.Spaltenbreiten_anpassen, "Passt die Spaltenbreiten automatisch" & ControlChars.NewLine & "an deren Inhalt an.", "Spaltenbreiten anpassen", , "W", , True, Menu_Clicked)

    End Sub

    ''' <summary>
    ''' Extra-fields group: a visibility toggle (4006) and a view drop button (4020) with five
    ''' entries.
    ''' </summary>
    Private Sub Create_OrteUndGebiete_Zusatzfelder(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Sichtbarkeit" & ControlChars.NewLine & "Zusatzfelder", 4006, , eIcons16.Zusatzfelder_anzeigen, eIcons32.Zusatzfelder_sichtbar, "Zeigt die Zusatzfelder an oder blendet sie aus.", "Sichtbarkeit Zusatzfelder", , "Z", , True, Menu_Clicked)

        Dim _Ort_Zusatzfelder_Ansicht_DropButton As BarSubItem
        _Ort_Zusatzfelder_Ansicht_DropButton = _Ribbon.AddBigDropButton(RibbonGroup, "Ansicht" & ControlChars.NewLine & "Zusatzfelder", 4020, , eIcons16.Zusatzfelder_Ansicht, eIcons32.Zusatzfelder_Ansicht, "Legt die Anzeigeoptionen der Zusatzfelder fest.", "Ansicht der Zusatzfelder", , "A", , True, Menu_Clicked)

        ' Entry ids are not in menu order: 30902, 30906, 30904, 30903, 30905. Reordering the
        ' entries does not change which command each one sends.
        _Ribbon.AddDropMenuItem(_Ort_Zusatzfelder_Ansicht_DropButton, "Ortsdaten / Ortsdetails", 30902, , , , , , , True, , , , Menu_Clicked)
        _Ribbon.AddDropMenuItem(_Ort_Zusatzfelder_Ansicht_DropButton, "Geographische Elemente", 30906, , , , , , , True, , , , Menu_Clicked)
        _Ribbon.AddDropMenuItem(_Ort_Zusatzfelder_Ansicht_DropButton, "Korrekturliste", 30904, , , , , , , True, , , , Menu_Clicked)
        _Ribbon.AddDropMenuItem(_Ort_Zusatzfelder_Ansicht_DropButton, "Bilder und Dokumente", 30903, , , , , , , True, , , , Menu_Clicked)
        _Ribbon.AddDropMenuItem(_Ort_Zusatzfelder_Ansicht_DropButton, "Karte", 30905, , , , , , , True, , , , Menu_Clicked)

    End Sub

    ''' <summary>
    ''' Same layout rules as the master-data filter group, with place ids: 4013, 4014, then 4007 for
    ''' Arten or 4015 (SQL) otherwise, and 4009 for the assistant.
    ''' </summary>
    Private Sub Create_OrteUndGebiete_Filteransicht(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        If cAppType = eAppType.Arten Then
            _Ribbon.AddSmallButton(RibbonGroup, "Filterzeile anzeigen", 4013, , eIcons16.Filterzeile, eIcons32.Filterzeile, "Filterzeile der Liste anzeigen/ausblenden", "Filterzeile anzeigen", , "F", , True, Menu_Clicked)
            _Ribbon.AddSmallButton(RibbonGroup, "Filterzeile löschen", 4014, , eIcons16.Filterzeile_löschen, eIcons32.Filterzeile_löschen, "Löscht alle Einträge aus der Filterzeile und aktualisiert die Liste.", "Filterzeile löschen", , "Z", , True, Menu_Clicked)
            _Ribbon.AddSmallButton(RibbonGroup, "Filter entfernen", 4007, , eIcons16.Filter_Entfernen, eIcons32.Filter_Entfernen, "Entfernt den aktuellen Filter und zeigt die Liste ungefiltert an.", "Filter entfernen", , "E", , True, Menu_Clicked)
        Else
            _Ribbon.AddSmallButton(RibbonGroup, "Filterzeile anzeigen", 4013, , eIcons16.Filterzeile, eIcons32.Filterzeile, "Filterzeile der Liste anzeigen/ausblenden", "Filterzeile anzeigen", , "F", , True, Menu_Clicked)
            _Ribbon.AddSmallButton(RibbonGroup, "Filterzeile löschen", 4014, , eIcons16.Filterzeile_löschen, eIcons32.Filterzeile_löschen, "Löscht alle Einträge aus der Filterzeile und aktualisiert die Liste.", "Filterzeile löschen", , "Z", , True, Menu_Clicked)
            _Ribbon.AddSmallButton(RibbonGroup, "SQL-Filter", 4015, , eIcons16.Geändert, eIcons32.SQL_Filter, "Eingabefeld zum Erstellen von benutzerdefinierten SQL-Statements anzeigen/ausblenden", "SQL-Filter", , "S", , True, Menu_Clicked)
        End If

        _Ribbon.AddBigButton(RibbonGroup, "Filter-Assistent", 4009, , , eIcons32.Filter_erstellen, "Öffnet den Filter-Assistenten.", "Filter-Assistent", , "A", , True, Menu_Clicked)

        ' Unlike the master-data version, the big remove-filter button (4007) here is not
        ' disabled, and the created item is not kept in a variable.
        If cAppType > eAppType.Arten Then
            _Ribbon.AddBigButton(RibbonGroup, "Filter" & ControlChars.NewLine & "entfernen", 4007, , eIcons16.Filter_Entfernen, eIcons32.Filter_Entfernen, "Entfernt den aktuellen Filter und zeigt die Liste ungefiltert an.", "Filter entfernen", , "E", , True, Menu_Clicked)
        End If

    End Sub

    ''' <summary>
    ''' Row-limit drop button for places (30907), set up the same way as the master-data one. The
    ''' caption starts at "100", no click handler is passed, and the item is stored in
    ''' OrteUndGebiete_MaxOrteDropButton.
    ''' </summary>
    Private Sub Create_OrteUndGebiete_Einstellungen(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        OrteUndGebiete_MaxOrteDropButton = _Ribbon.AddBigDropButton(RibbonGroup, "Zeilenbegrenzung" & ControlChars.NewLine & "100", 30907, , eIcons16.Zeilenbegrenzung, eIcons32.Zeilenbegrenzung, "Begrenzt die Anzahl der angezeigten Orte.", "Zeilenbegrenzung", , "Z", , True, Nothing)

    End Sub
#End Region

End Class
