' Builds the ribbon groups for several secondary modules of the main form: region list actions,
' file manager and import list tools, the query builder, letter filters, help and the group view.
' Each method takes an existing RibbonPageGroup and fills it, mostly through _Ribbon.AddBigButton
' or AddSmallButton. Each call passes a caption, a menu id cast from eMainFormMenues, a 16- and a
' 32-pixel icon, tooltip text and title, a shortcut, a key tip letter, the visibility and the
' Menu_Clicked handler. All these buttons share that one handler and differ by the menu id passed
' with them. The import filter group is the exception: it builds two combo box edit items by hand
' and keeps them in class fields.
Imports MultiBaseCS.ModApp
Imports MultiBaseCS.ModDB
Imports AKCore = NORNERIO.Standard.clsAKCore
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.RessourcenFiles
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon

Partial Public Class clsMainRibbon

#Region "Attribute"

#End Region 'Attribute

#Region "Regionen"

    ''' <summary>
    ''' Fills the action group of the region list with four big buttons for adding, editing,
    ''' deleting and refreshing entries. The caller's group is only filled, never reassigned, so
    ''' passing it ByRef changes nothing for the caller. The key tips N, B, L and A differ within
    ''' the group, so each button can be reached by its own letter.
    ''' </summary>
    Private Sub Create_Regionen_Aktionen(ByRef RibbonGroup As RibbonPageGroup)

        ' vbNewLine splits the caption into two lines under the large icon; single-word captions
        ' such as "Aktualisieren" are passed without it and stay on one line.
        _Ribbon.AddBigButton(RibbonGroup, "Neuer" & vbNewLine & "Eintrag", CInt(eMainFormMenues.RegionNeuNeuerEintrag), 0, eIcons16.Insert_Add, eIcons32.List_Add, "Fügt eine neue räumliche Einheit der Liste hinzu.", "Neuer Eintrag", Keys.None, "N", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Eintrag" & vbNewLine & "bearbeiten", CInt(eMainFormMenues.RegionNeuEintragBearbeiten), 0, eIcons16.Edit, eIcons32.Edit, "Öffnet den Dialog zum Bearbeiten der räumlichen Einheit.", "Eintrag bearbeiten", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Eintrag" & vbNewLine & "löschen", CInt(eMainFormMenues.RegionNeuEintragLoeschen), 0, eIcons16.Delete, eIcons32.Print_Delete, "Löscht die ausgewählte räumliche Einheit.", "Eintrag löschen", Keys.None, "L", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Aktualisieren", CInt(eMainFormMenues.RegionNeuAktualisieren), 0, eIcons16.Refresh, eIcons32.Refresh, "Aktualisiert die Liste.", "Aktualisieren", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub

    ''' <summary>
    ''' Adds the single region search button, the only button of the region groups that also gets a
    ''' keyboard shortcut.
    ''' </summary>
    Private Sub Create_Regionen_Tools(ByRef RibbonGroup As RibbonPageGroup)

        ' Keys.Control Or Keys.F combines the modifier flag and the key into one Keys value,
        ' giving the Ctrl+F shortcut for the search dialog.
        _Ribbon.AddBigButton(RibbonGroup, "Räumliche" & vbNewLine & "Einheit suchen", CInt(eMainFormMenues.RegionNeuEintragSuchen), 0, eIcons16.Search, eIcons32.Search, "Öffnet den Dialog zum Suchen einer räumlichen Einheit.", "Räumliche Einheit suchen", Keys.Control Or Keys.F, "S", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub

#End Region 'Regionen

#Region "FileManager"

    ''' <summary>
    ''' Fills the file manager tool group with five big buttons: refresh, column configuration,
    ''' automatic column widths, removing the filter and creating a spreadsheet list of the file
    ''' information. Key tips A, S, B, F and E are all distinct within the group.
    ''' </summary>
    Private Sub Create_FileManager_Tools(ByRef RibbonGroup As RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Aktualisieren", CInt(eMainFormMenues.FileManagerAktualisieren), 0, eIcons16.Refresh, eIcons32.Refresh, "Aktualisiert die Liste.", "Liste aktualisieren", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Spalten-" & vbNewLine & "konfiguration", CInt(eMainFormMenues.FileManagerSpaltenKonfiguration), 0, eIcons16.SpaltenKonfiguration, eIcons32.SpaltenKonfiguration, "Öffnet die Spaltenkonfiguration.", "Spaltenkonfiguration", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Spaltenbreiten" & vbNewLine & "anpassen", CInt(eMainFormMenues.FileManagerAutofitColumnView), 0, eIcons16.AutoFitColumnView, eIcons32.AutoFitColumnView, "Passt die Spaltenbreiten automatisch an deren Inhalt an.", "Spaltenbreiten anpassen", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Filter" & vbNewLine & "entfernen", CInt(eMainFormMenues.FileManagerFilterloeschen), 0, eIcons16.RemoveFilter, eIcons32.RemoveFilter, "Entfernt einen vorhandenen Filter.", "Filter entfernen", Keys.None, "F", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Dateiliste" & vbNewLine & "erstellen", CInt(eMainFormMenues.FileManagerDateiAliste), 0, eIcons16.Excel, eIcons32.Excel, "Erstellt eine Microsoft Excel-Liste mit den Dateiinformationen.", "Dateiliste erstellen", Keys.None, "E", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub

#End Region 'FileManager

#Region "Importe"

    ''' <summary>
    ''' Repeats the first three file manager buttons with the same captions, icons and key tips but
    ''' passes the Importe menu ids, so Menu_Clicked receives a different value for the same action
    ''' in each module.
    ''' </summary>
    Private Sub Create_Importe_Tools(ByRef RibbonGroup As RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Aktualisieren", CInt(eMainFormMenues.ImporteAktualisieren), 0, eIcons16.Refresh, eIcons32.Refresh, "Aktualisiert die Liste.", "Liste aktualisieren", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Spalten-" & vbNewLine & "konfiguration", CInt(eMainFormMenues.ImporteSpaltenKonfiguration), 0, eIcons16.SpaltenKonfiguration, eIcons32.SpaltenKonfiguration, "Öffnet die Spaltenkonfiguration.", "Spaltenkonfiguration", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Spaltenbreiten" & vbNewLine & "anpassen", CInt(eMainFormMenues.ImporteAutoFitColumnView), 0, eIcons16.AutoFitColumnView, eIcons32.AutoFitColumnView, "Passt die Spaltenbreiten automatisch an deren Inhalt an.", "Spaltenbreiten anpassen", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub

    ''' <summary>
    ''' Builds the filter group of the import list from two captions and two image combo boxes for
    ''' import type and import year. Unlike the button groups, the combo items are created,
    ''' registered with the ribbon control and linked into the group here, step by step, and are
    ''' kept in the fields Importe_ImporttypCombo and Importe_JahrCombo so they stay reachable after
    ''' this method returns. The combos are created empty; this method adds no entries to either
    ''' one.
    ''' </summary>
    Private Sub Create_Importe_Filter(ByRef RibbonGroup As RibbonPageGroup)

        With RibbonGroup

            ' The two-row layout arranges the group's items in pairs of rows, so the order in
            ' which the two captions and then the two combos are added decides where each item
            ' sits.
            .ItemsLayout = RibbonPageGroupItemsLayout.TwoRows
            ' The captions take the literal ids 11106 and 11107 rather than values from
            ' eMainFormMenues, and a fixed width of 60.
            _Ribbon.AddCaption(RibbonGroup, "Importtyp", 11106, 0, eIcons32.Filter, 60, "Wählen Sie hier den Importtyp aus, um die Liste der Importe zu filtern.", "", Keys.None, "", BarItemVisibility.Always, True)
            _Ribbon.AddCaption(RibbonGroup, "Importjahr", 11107, 0, eIcons32.Filter, 60, "Wählen Sie hier das Importjahr aus, um die Liste der Importe zu filtern.", "", Keys.None, "", BarItemVisibility.Always, True)

            ' HideTextEditor hides the text box of the combo, so the user can only pick from the
            ' listed entries and cannot type a value.
            Dim ImporttypRepositoryItem = New RepositoryItemImageComboBox With {
                    .TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
                }

            ' Id and the tag's MenuConstants are both set to 11108, matching the way button ids
            ' travel in their tags; the two values are kept equal by hand here.
            Importe_ImporttypCombo = New BarEditItem() With {
                    .Edit = ImporttypRepositoryItem,
                    .Width = 180,
                    .Name = "Importe_ImporttypCombo",
                    .Id = 11108,
                    .Tag = New clsRibbonTag With {.MenuConstants = 11108}
                }

            ' The tooltip is attached separately because the item is built directly instead of
            ' through an _Ribbon.Add helper.
            _Ribbon.AddToolTip(Importe_ImporttypCombo, "Importtyp", 0, eIcons32.Filter, "Wählen Sie hier den Importtyp aus, um die Liste der Importe zu filtern.", "", Keys.None)
            ' The repository item is registered with the ribbon control before the edit item that
            ' uses it is added to the control's Items.
            _RibbonControl.RepositoryItems.Add(ImporttypRepositoryItem)
            _RibbonControl.Items.Add(Importe_ImporttypCombo)
            ' Adding the link to ItemLinks is what places the combo inside this group; the Items
            ' entry alone does not show it in any group.
            .ItemLinks.Add(Importe_ImporttypCombo)

            ' The year combo follows the same create, register, add and link order as the type
            ' combo, with id 11109 for Id and tag.
            Dim JahrRepositoryItem = New RepositoryItemImageComboBox With {
                    .TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
                }

            Importe_JahrCombo = New BarEditItem() With {
                    .Edit = JahrRepositoryItem,
                    .Width = 180,
                    .Name = "Importe_JahrCombo",
                    .Id = 11109,
                    .Tag = New clsRibbonTag With {.MenuConstants = 11109}
                }

            _Ribbon.AddToolTip(Importe_JahrCombo, "Importjahr", 0, eIcons32.Filter, "Wählen Sie hier das Importjahr aus, um die Liste der Importe zu filtern.", "", Keys.None)
            _RibbonControl.RepositoryItems.Add(JahrRepositoryItem)
            _RibbonControl.Items.Add(Importe_JahrCombo)
            .ItemLinks.Add(Importe_JahrCombo)

        End With

    End Sub

#End Region 'Importe

#Region "Abfragegenerator"

    ''' <summary>
    ''' Fills the query group of the query builder with buttons for a new query, editing, running
    ''' and saving the current query in the database.
    ''' </summary>
    Private Sub Create_Abfragegenerator_Abfrage(ByRef RibbonGroup As RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Neue" & vbNewLine & "Abfrage", CInt(eMainFormMenues.AbfrageGeneratorNeueAbfrage), 0, eIcons16.ADD, eIcons32.Abfragegenerator, "Öffnet den Abfragegenerator mit einer leeren Abfrage. Tabellen und Sichten der Datenbank lassen sich dort verknüpfen, Felder auswählen, filtern und sortieren.", "Neue Abfrage", Keys.None, "N", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Abfrage" & vbNewLine & "bearbeiten", CInt(eMainFormMenues.AbfrageGeneratorAbfrageBearbeiten), 0, eIcons16.Abfrage_bearbeiten, eIcons32.Abfrage_bearbeiten, "Öffnet die aktuelle Abfrage im Abfragegenerator.", "Abfrage bearbeiten", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Abfrage" & vbNewLine & "ausführen", CInt(eMainFormMenues.AbfrageGeneratorAbfrageAusfuehren), 0, eIcons16.Ausfuehren, eIcons32.Ausfuehren, "Führt die aktuelle Abfrage erneut aus und zeigt das Ergebnis.", "Abfrage ausführen", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' This is the only button in this code whose last argument to AddBigButton is True; every
        ' other call passes False.
        _Ribbon.AddBigButton(RibbonGroup, "Abfrage" & vbNewLine & "speichern", CInt(eMainFormMenues.AbfrageGeneratorAbfrageSpeichern), 0, eIcons16.Speichern, eIcons32.Speichern, "Speichert die aktuelle Abfrage mit Titel und Beschreibung in der Datenbank. Gespeicherte Abfragen stehen im Werkzeugbereich der Modulauswahl.", "Abfrage speichern", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked, True)

    End Sub

    ''' <summary>
    ''' Adds the file buttons of the query builder for loading a query from, and saving it to, a
    ''' *.mbsquery file; key tips O and D avoid the letters of the query group.
    ''' </summary>
    Private Sub Create_Abfragegenerator_Datei(ByRef RibbonGroup As RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Aus Datei" & vbNewLine & "öffnen", CInt(eMainFormMenues.AbfrageGeneratorAusDateiOeffnen), 0, eIcons16.Open, eIcons32.Open, "Lädt eine Abfrage aus einer Datei (*.mbsquery).", "Abfrage aus Datei öffnen", Keys.None, "O", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Als Datei" & vbNewLine & "speichern", CInt(eMainFormMenues.AbfrageGeneratorAbfrageAlsDateiSpeichern), 0, eIcons16.SaveAs, eIcons32.SaveAs, "Speichert die aktuelle Abfrage mit Titel und Beschreibung in einer Datei (*.mbsquery), ohne Verbindungsdaten.", "Abfrage als Datei speichern", Keys.None, "D", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub

    ''' <summary>
    ''' Adds the result group with a toggle for showing the SQL statement under the result and a
    ''' spreadsheet export, with key tips Q and X.
    ''' </summary>
    Private Sub Create_Abfragegenerator_Ergebnis(ByRef RibbonGroup As RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "SQL" & vbNewLine & "anzeigen", CInt(eMainFormMenues.AbfrageGeneratorAbfrageSQLanzeigen), 0, eIcons16.Datenoptionen, eIcons32.Datenoptionen, "Zeigt unter dem Ergebnis die SQL-Anweisung der aktuellen Abfrage an oder blendet sie aus.", "SQL anzeigen", Keys.None, "Q", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Microsoft" & vbNewLine & "Excel-Datei", CInt(eMainFormMenues.AbfrageGeneratorAbfrageExcelExport), 0, eIcons16.Excel, eIcons32.Excel, "Exportiert das Ergebnis der Abfrage als Microsoft Excel-Datei.", "Microsoft Excel-Export", Keys.None, "X", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub

#End Region 'Abfragegenerator

#Region "Briefe"

    ''' <summary>
    ''' Fills the letter filter group with three big buttons for all, printed and not yet printed
    ''' letters, with key tips A, G and N.
    ''' </summary>
    Private Sub Create_Briefe_Filter(ByRef RibbonGroup As RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Alle" & vbNewLine & "Briefe", CInt(eMainFormMenues.BriefeFilterAlle), 0, eIcons16.KeinFilter, eIcons32.KeinFilter, "Alle Briefe anzeigen.", "Zeigt alle Briefe an.", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Gedruckte" & vbNewLine & "Briefe", CInt(eMainFormMenues.BriefeFilterGedruckte), 0, eIcons16.Filter_BriefeGedruckt, eIcons32.Filter_BriefeGedruckt, "Zeigt alle bereits gedruckten Briefe an.", "Gedruckte Briefe anzeigen.", Keys.None, "G", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Nicht gedruckte" & vbNewLine & "Briefe", CInt(eMainFormMenues.BriefeFilterNichtGedruckte), 0, eIcons16.Filter_BriefeNichtGedruckt, eIcons32.Filter_BriefeNichtGedruckt, "Zeigt alle noch druckpflichtigen Briefe an.", "Nicht gedruckte Briefe anzeigen.", Keys.None, "N", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub

#End Region 'Briefe

#Region "Hilfe"

    ''' <summary>
    ''' Fills the help group with the help button and a button for reporting a species missing from
    ''' the reference list.
    ''' </summary>
    Private Sub Create_Hilfe_HilfeUndUnterstuetzung(ByRef RibbonGroup As RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Hilfe", CInt(eMainFormMenues.MenueHilfeHilfe), 0, eIcons16.Help, eIcons32.Help, "Öffnet die Hilfe.", "Hilfe (F1)", Keys.None, "H", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Fehlende Art" & vbNewLine & "melden", CInt(eMainFormMenues.MenueHilfeFehlendeArtMelden), 0, eIcons16.Artmeldung, eIcons32.Artmeldung, "Erstellt eine Artmeldung für eine fehlende Art in der MultiBaseCS Referenzliste.", "Fehlende Art melden", Keys.None, "F", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub

    ''' <summary>
    ''' Fills the information group with three big and two small buttons, added in display order,
    ''' with key tips D, E, A, S and I. The small buttons go through AddSmallButton with the same
    ''' argument list as the big ones.
    ''' </summary>
    Private Sub Create_Hilfe_Informationen(ByRef RibbonGroup As RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Datenbank-" & vbNewLine & "informationen", CInt(eMainFormMenues.MenueHilfeDatenbankInfo), 0, eIcons16.Datenbank, eIcons32.Datenbank, "Zeigt Informationen zur aktuellen Datenbank an.", "Datenbankinformationen anzeigen", Keys.None, "D", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Fehlerprotokoll" & vbNewLine & "anzeigen", CInt(eMainFormMenues.MenueHilfeFehlerprotokollAnzeigen), 0, eIcons16.Fehlerprotokoll, eIcons32.Fehlerprotokoll, "Zeigt das Fehlerprotokoll an.", "Fehlerprotokoll anzeigen", Keys.None, "E", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Aktionsprotokoll" & vbNewLine & "anzeigen", CInt(eMainFormMenues.MenueHilfeAktionsprotokollAnzeigen), 0, eIcons16.Table_34, eIcons32.Aktionsprotokoll, "Zeigt ein Protokoll mit durchgeführten Aktionen an.", "Aktionsprotokoll anzeigen", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' The export button's tooltip lists the outputs: a spreadsheet list, an HTML report and an
        ' SBOM of the installed software components with manufacturer, version and checksum.
        _Ribbon.AddBigButton(RibbonGroup, "Software-" & vbNewLine & "komponenten", CInt(eMainFormMenues.MenueHilfeSoftwareKomponenten), 0, eIcons16.Keine, eIcons32.Artenlisten, "Exportiert die Softwarekomponenten dieser Installation mit Hersteller, Version und Prüfsumme als Excel-Liste, HTML-Bericht und CycloneDX-SBOM, etwa für das Schwachstellenmanagement.", "Softwarekomponenten exportieren", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Info zu" & vbNewLine & "MultiBaseCS", CInt(eMainFormMenues.MenueHilfeInfo), 0, eIcons16.Keine, eIcons32.Info, "Zeigt Informationen zur aktuellen MultiBaseCS-Installation an.", "Informationen zu MultiBaseCS", Keys.None, "I", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub

#End Region 'Hilfe

#Region "Gruppenansicht"

    ''' <summary>
    ''' Adds the duplicate-group button of the group view, which carries the Ctrl+D shortcut built
    ''' from Keys.Control Or Keys.D, matching the "(Strg+D)" shown in its tooltip title.
    ''' </summary>
    Private Sub Create_Gruppenansicht_Aktionen(ByRef RibbonGroup As RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Gruppe" & vbNewLine & "duplizieren", CInt(eMainFormMenues.GAGruppeDupilizieren), 0, eIcons16.Keine, eIcons32.Kopieren, "Dupliziert die gesamte Gruppenbeobachtung.", "Gruppenbeobachtung duplizieren (Strg+D)", Keys.Control Or Keys.D, "D", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub

    ''' <summary>
    ''' Fills the location group of the group view with buttons for searching and editing the
    ''' location, with key tips S and B.
    ''' </summary>
    Private Sub Create_Gruppenansicht_Fundort(ByRef RibbonGroup As RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Ort" & vbNewLine & "suchen", CInt(eMainFormMenues.GAFindeOrt), 0, eIcons16.Search, eIcons32.Search, "Öffnet den Dialog zum Suchen eines Fundortes.", "Fundort suchen", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Ort" & vbNewLine & "bearbeiten", CInt(eMainFormMenues.GABearbeiteOrt), 0, eIcons16.Edit, eIcons32.Edit, "Öffnet den Dialog zum Bearbeiten des Fundortes.", "Fundort bearbeiten", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub

#End Region 'Gruppenansicht

End Class
