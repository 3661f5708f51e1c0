' Fills several ribbon groups with their buttons: export, extras, FFH monitoring and reference
' maintenance. Each Create_* routine receives an existing RibbonPageGroup and adds items through
' the shared _Ribbon helper. For each item it passes a numeric id, a caption, 16 and 32 pixel
' icons and tooltip text, and clickable items also get the common Menu_Clicked handler. Items
' appear in a group in the order the calls are made, not in id order. Some routines keep the items
' or links they create in Monitoring_* fields, and the Extras routines check cAppType, so that
' group differs between application types.
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Alerter
Imports DevExpress.XtraBars.Ribbon
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.DevEx.clsRibbon
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.MultiBaseCS.BaseClasses

Partial Public Class clsMainRibbon

    '---------------------------------------------------------------------------------------------------------------------
    ' Export ---------------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------------------------

    Private Sub Create_Export_Referenzlisten(ByRef RibbonGroup As RibbonPageGroup)
        'Referenzlisten
        Dim x As BarSubItem
        ' The drop button gets Nothing as its handler, so the top-level button has no click action
        ' of its own and only the seven category entries below carry Menu_Clicked. The vbCrLf
        ' breaks the big-button caption onto two lines.
        x = _Ribbon.AddBigDropButton(RibbonGroup, "Referenz-" & vbCrLf & "listen", 5284, 0, eIcons16.document_excel_csv, eIcons32.document_excel_csv, "Exportiert die Referenzliste einer Kategorie als Microsoft Access-Datenbank, Excel- oder OpenDocument-Tabelle.", "Referenzlisten", Keys.None, "L", BarItemVisibility.Always, True, Nothing, False)
        ' The categories use the consecutive ids 5291 to 5297, one per category, all wired to the
        ' same Menu_Clicked handler. Adding a category means adding another AddDropMenuItem on x
        ' with an id that does not collide with existing ones.
        _Ribbon.AddDropMenuItem(x, "Amphibien/Reptilien", 5291, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(x, "Fische", 5292, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(x, "Säugetiere", 5293, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(x, "Vögel", 5294, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(x, "Wirbellose", 5295, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(x, "Pflanzen", 5296, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(x, "Pilze", 5297, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
    End Sub

    ''' <summary>
    ''' Adds four independent big buttons (5259, 5261, 5270, 5271) to the given group, all handled
    ''' by Menu_Clicked. They are not linked to one another.
    ''' </summary>
    Private Sub Create_Export_BirdBase(ByRef RibbonGroup As RibbonPageGroup)
        'Bewegungsdaten
        _Ribbon.AddBigButton(RibbonGroup, "Bewegungs-" & vbCrLf & "daten", 5259, 0, eIcons16.report_calendar, eIcons32.report_calendar, "Exportiert die Bewegungsdaten (SDF).", "Bewegungsdaten", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked, False)
        'Stammdaten für BeriHidd
        _Ribbon.AddBigButton(RibbonGroup, "Stammdaten" & vbCrLf & "für BeriHidd", 5261, 0, eIcons16.report_calendar, eIcons32.table, "Exportiert die Stammdaten für BeriHidd.", "Stammdaten für BeriHidd", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked, False)
        'Textbausteine
        _Ribbon.AddBigButton(RibbonGroup, "Textbausteine", 5270, 0, eIcons16.text_document_export, eIcons32.text_document_export, "Exportiert die Textbausteine.", "Textbausteine", Keys.None, "T", BarItemVisibility.Always, True, Menu_Clicked, False)
        'Brief.Ini
        _Ribbon.AddBigButton(RibbonGroup, "Brief.Ini", 5271, 0, eIcons16.text_document_attributes, eIcons32.text_document_attributes, "Exportiert die Brief.Ini.", "Brief.Ini", Keys.None, "I", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Adds the two master-data export targets: a file (5208) and the online store (5209). The
    ''' buttons sit side by side in this call order.
    ''' </summary>
    Private Sub Create_Export_MasterData(ByRef RibbonGroup As RibbonPageGroup)
        'Stammdaten in eine MultiBaseCS-Datei
        _Ribbon.AddBigButton(RibbonGroup, "Stammdaten" & vbCrLf & "Datei", 5208, 0, eIcons16.database_export, eIcons32.database_export, "Exportiert Stammdaten in eine MultiBaseCS-Datei.", "MultiBaseCS-Datenbank", Keys.None, "M", BarItemVisibility.Always, True, Menu_Clicked, False)
        'Stammdaten in den Online-Speicher
        _Ribbon.AddBigButton(RibbonGroup, "Stammdaten" & vbCrLf & "Online-Speicher", 5209, 0, eIcons16.database_export_online, eIcons32.database_export_online, "Exportiert Stammdaten in den MultiBaseCS Online-Speicher.", "MultiBaseCS Online-Speicher", Keys.None, "O", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    '--------------------------------------------------------------------------------------------------------------------
    ' Extras ------------------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------------------------

#Region "Extras"
    ''' <summary>
    ''' Builds the Extras group. The option buttons and the style menu are added for every
    ''' application type. The configuration buttons and the Ini editor depend on cAppType, so the
    ''' resulting set of controls varies with the application type.
    ''' </summary>
    Private Sub Create_Extras_Extras(ByRef RibbonGroup As RibbonPageGroup)
        ' Id 901 opens the maintenance/utilities dialog. The next call (902) is the options entry
        ' whose tooltip mentions Ctrl+Comma, but its shortcut argument is Keys.None, so no
        ' shortcut is registered by this call.
        _Ribbon.AddBigButton(RibbonGroup, "Datenpflege/" & vbCrLf & "Dienstprogramme", 901, 0, eIcons16.tools, eIcons32.tools, "Öffnet den Dialog für Datenpflegeroutinen und Dienstprogramme.", "Datenpflege/Dienstprogramme", Keys.None, "D", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Optionen", 902, 0, eIcons16.settings, eIcons32.settings, "Öffnet den Optionen-Dialog (Strg + Komma). Hier können Sie die Anwendung anpassen.", "Optionen", Keys.None, "O", BarItemVisibility.Always, True, Menu_Clicked, False)

        'hier kommen Dropmenüitems der Formatvorlagen hin
        _Ribbon.AddStyleMenu(RibbonGroup, True, Menu_Clicked)

        ' Id 906 is added right after the style menu, so it follows the style items in the group's
        ' layout.
        _Ribbon.AddBigButton(RibbonGroup, "Weniger" & vbCrLf & "Bedienelemente", 906, 0, eIcons16.view_preview, eIcons32.view_preview, "Blendet selten benötigte Bedienelemente aus.", "Weniger Bedienelemente", Keys.None, "W", BarItemVisibility.Always, True, Menu_Clicked, False)

        ' This is an equality test against Öffentlich. With that type, only the single large "load
        ' configuration" button (905) is shown. Every other value takes the Else branch and gets
        ' three small buttons instead: load (905), save (908) and load from XML (907).
        If cAppType = clsEnums.eAppType.Öffentlich Then
            _Ribbon.AddBigButton(RibbonGroup, "Anwendungs-" & vbCrLf & "konfiguration laden", 905, 0, eIcons16.application_dock, eIcons32.application_dock, "Öffnet den Dialog zum Laden einer öffentlichen Anwendungskonfiguration.", "Anwendungskonfiguration laden", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked, False)
        Else
            ' The same id 905 is used here as in the big-button branch. Both branches therefore
            ' lead to the same Menu_Clicked case, and only the button size differs.
            _Ribbon.AddSmallButton(RibbonGroup, "Anwendungskonfiguration laden", 905, 0, eIcons16.application_dock, eIcons32.application_dock, "Öffnet den Dialog zum Laden einer öffentlichen Anwendungskonfiguration.", "Anwendungskonfiguration laden", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked, False)
            ' The save (908) and load-from-XML (907) buttons exist only in this branch, so
            ' application type Öffentlich has no way to save or load an XML configuration from
            ' this group.
            _Ribbon.AddSmallButton(RibbonGroup, "Anwendungskonfiguration speichern", 908, 0, eIcons16.disk, eIcons32.disk, "Speichert die aktuelle Anwendungskonfiguration in eine XML-Datei.", "Anwendungskonfiguration speichern", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked, False)
            _Ribbon.AddSmallButton(RibbonGroup, "Anwendungskonfiguration aus XML laden", 907, 0, eIcons16.explorer_folder_user, eIcons32.explorer_folder_user, "Eine Anwendungskonfiguration aus einer XML-Datei laden.", "Anwendungskonfiguration laden", Keys.None, "L", BarItemVisibility.Always, True, Menu_Clicked, False)
        End If

        ' Ids 909 and 910 both open folders in Windows Explorer and use the same folder icon, so
        ' they are told apart by id and caption.
        _Ribbon.AddBigButton(RibbonGroup, "MultiBaseCS" & vbCrLf & "Benutzerdaten", 909, 0, eIcons16.explorer_folder_user, eIcons32.explorer_folder_user, "Öffnet das Verzeichnis der MultiBaseCS Benutzerdaten im Windows-Explorer.", "MultiBaseCS Benutzerdaten", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' The caption doubles the ampersand so the ribbon shows one literal "&" rather than
        ' treating it as a mnemonic marker. The tooltip is not a caption, so it uses a single
        ' ampersand.
        _Ribbon.AddBigButton(RibbonGroup, "MultiBaseCS" & vbCrLf & "Bilder && Dokumente", 910, 0, eIcons16.explorer_folder_user, eIcons32.explorer_folder_user, "Öffnet das Verzeichnis der MultiBaseCS Bilder & Dokumente im Windows-Explorer.", "MultiBaseCS Bilder & Dokumente", Keys.None, "I", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' This uses greater-than, not inequality, so the Ini editor (911) depends on the numeric
        ' order of eAppType. For example, Öffentlich gets no 911 button, while a type whose value
        ' is higher than Öffentlich gets it.
        If cAppType > clsEnums.eAppType.Öffentlich Then _
            _Ribbon.AddBigButton(RibbonGroup, "Ini-Datei" & vbCrLf & "bearbeiten", 911, 0, eIcons16.text_document_attributes, eIcons32.text_document_attributes, "Öffnet einen Dialog zum Bearbeiten der Einstellungen in der Ini-Datei.", "MultiBaseCS Ini-Datei bearbeiten", Keys.None, "E", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Adds the fixed-window-size button (903) only when cAppType is greater than Öffentlich. For
    ''' other types the group stays empty.
    ''' </summary>
    Private Sub Create_Extras_Weiteres(ByRef RibbonGroup As RibbonPageGroup)

        If cAppType > clsEnums.eAppType.Öffentlich Then _
            _Ribbon.AddBigButton(RibbonGroup, "Feste" & vbCrLf & "Fenstergröße", 903, 0, eIcons16.ruler_and_pencil, eIcons32.ruler_and_pencil, "Öffnet den Dialog zum Einstellen einer konkreten Fenstergröße.", "Feste Fenstergröße", Keys.None, "F", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub
#End Region

    '--------------------------------------------------------------------------------------------------------------------
    ' FFH-Monitoring ------------------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------------------------

#Region "FFH-Monitoring"

    ''' <summary>
    ''' Adds the two monitoring modes, species (9609) and habitat types (9610), as big buttons. The
    ''' local variable id only makes the value readable at each call and is passed straight through.
    ''' </summary>
    Private Sub Create_FFHMonitoring_Modus(ByRef RibbonGroup As RibbonPageGroup)
        Dim id As Integer
        id = 9609 'Arten
        _Ribbon.AddBigButton(RibbonGroup, "Arten", id, 0, eIcons16.outline_butterfly, eIcons32.outline_butterfly, "Zeigt das Modul für das Monitoring der Arten an.", "FFH-Monitoring: Arten", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked, False)
        id = 9610 'LRT
        _Ribbon.AddBigButton(RibbonGroup, "LRT", id, 0, eIcons16.overview_flowers, eIcons32.overview_flowers, "Zeigt das Modul für das Monitoring der LRT-Typen an.", "FFH-Monitoring: LRT", Keys.None, "L", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub
    ''' <summary>
    ''' The ids are added in the order 9621, 9620, 9623. The buttons therefore appear as
    ''' Bewertungen, Beobachtungen, Zusammenfassung, regardless of numeric order.
    ''' </summary>
    Private Sub Create_FFHMonitoring_Bereich(ByRef RibbonGroup As RibbonPageGroup)
        Dim id As Integer

        id = 9621 'Bewertungen
        _Ribbon.AddSmallButton(RibbonGroup, "Bewertungen", id, 0, eIcons16.tag, eIcons32.tag, "Zeigt die Bewertungen des ausgewählten Untersuchungsgebietes.", "Bereich: Bewertungen", Keys.None, "C", BarItemVisibility.Always, True, Menu_Clicked, False)
        id = 9620 'Beobachtungen
        _Ribbon.AddSmallButton(RibbonGroup, "Beobachtungen", id, 0, eIcons16.view_binocular, eIcons32.view_binocular, "Zeigt die Beobachtungen des ausgewählten Untersuchungsgebietes. Im LRT-Monitoring gibt es diesen Bereich nicht.", "Bereich: Beobachtungen", Keys.None, "D", BarItemVisibility.Always, True, Menu_Clicked, False)
        id = 9623 'zusammenfassung
        _Ribbon.AddSmallButton(RibbonGroup, "Zusammenfassung", id, 0, eIcons16.overview_tags, eIcons32.overview_tags, "Zeigt die Zusammenfassung über mehrere Untersuchungsgebiete.", "Bereich: Zusammenfassung", Keys.None, "H", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub
    ''' <summary>
    ''' Adds links to two bar items that already exist, rather than creating new items, so the same
    ''' item can appear in several places. If either item is Nothing, nothing is added at all, not
    ''' even the one that does exist.
    ''' </summary>
    Private Sub Create_FFHMonitoring_Auswertung(ByRef RibbonGroup As RibbonPageGroup)
        If _Auswertung_FFHArten Is Nothing OrElse _Auswertung_FFHLRT Is Nothing Then Exit Sub

        ' ItemLinks.Add returns the link, and the link is kept in a field so its visibility and
        ' caption can be changed from outside this method. UserCaption overrides the caption for
        ' this link only.
        Monitoring_AuswertungArten = RibbonGroup.ItemLinks.Add(_Auswertung_FFHArten)
        Monitoring_AuswertungArten.UserCaption = "Auswertung"
        ' Both links get the caption "Auswertung", so the two links look the same in the group.
        Monitoring_AuswertungLRT = RibbonGroup.ItemLinks.Add(_Auswertung_FFHLRT)
        Monitoring_AuswertungLRT.UserCaption = "Auswertung"
        ' The LRT link starts hidden, so after creation only the species evaluation link is
        ' visible.
        Monitoring_AuswertungLRT.Visible = False

    End Sub

    ''' <summary>
    ''' Builds the location group, which has two drop-down buttons (show 9600 and edit 9601) and a
    ''' plain button (9626) between them.
    ''' </summary>
    Private Sub Create_FFHMonitoring_Ort(ByRef RibbonGroup As RibbonPageGroup)
        Dim id As Integer, cItem As DevExpress.XtraBars.BarButtonItem

        id = 9600 'Ort anzeigen
        Dim c1 As DevExpress.XtraBars.BarButtonItem

        ' AddBigDropDownButton returns a BarButtonItem. Its handler is Menu_Clicked, so clicking
        ' the main part of the button runs the handler and the arrow opens the drop-down.
        c1 = _Ribbon.AddBigDropDownButton(RibbonGroup, "Ort" & vbCrLf & "anzeigen", id, 0, eIcons16.map_marker, eIcons32.map_marker, "Zeigt den Monitoring-Ort auf der Karte an. Das Dropdown wählt zwischen Untersuchungs- und Teilgebiet.", "Ort in Karte anzeigen", Keys.None, "Z", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' The PopupMenu needs the ribbon's bar manager as its Manager so it can host bar items. It
        ' starts with no items, and the field keeps a reference to it beyond this method.
        Monitoring_ShowOrtMenue = New PopupMenu With {.Manager = _RibbonControl.Manager}
        c1.DropDownControl = Monitoring_ShowOrtMenue

        id = 9626 'Alle UG in Karte
        ' Unlike the other calls in this file, the fourth argument here is 176 instead of 0.
        _Ribbon.AddBigButton(RibbonGroup, "Alle UG" & vbCrLf & "in Karte", id, 176, eIcons16.map_markers, eIcons32.map_markers, "Zeigt alle Untersuchungsgebiete der Art bzw. des Lebensraumtyps in der WebTile-Karte, eingefärbt nach der letzten Gesamtbewertung. Mit dem Info-Werkzeug öffnet ein Klick die Bewertungen des Gebietes.", "Alle Untersuchungsgebiete in Karte", Keys.None, "P", BarItemVisibility.Always, True, Menu_Clicked, False)

        id = 9601 'Ort bearbeiten
        cItem = _Ribbon.AddBigDropDownButton(RibbonGroup, "Ort" & vbCrLf & "bearbeiten", id, 0, eIcons16.map_pencilmarker, eIcons32.map_pencilmarker, "Öffnet den Dialog zum Bearbeiten des Monitoring-Ortes. Das Dropdown wählt zwischen Untersuchungs- und Teilgebiet.", "Ort bearbeiten", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' This is the same pattern as the show-location button: a new, empty popup bound to the
        ' ribbon's manager, stored in Monitoring_EditOrtMenue and attached as the drop-down of the
        ' edit button.
        Monitoring_EditOrtMenue = New DevExpress.XtraBars.PopupMenu With {.Manager = _RibbonControl.Manager}
        cItem.DropDownControl = Monitoring_EditOrtMenue

    End Sub

    ''' <summary>
    ''' Adds previous (9616) and next (9617) location buttons. Both use Menu_Clicked and differ only
    ''' by id, caption and icon.
    ''' </summary>
    Private Sub Create_FFHMonitoring_Navigation(ByRef RibbonGroup As RibbonPageGroup)
        Dim id As Integer

        id = 9616 'vorheriger Ort
        _Ribbon.AddBigButton(RibbonGroup, "Vorheriger" & vbCrLf & "Ort", id, 0, eIcons16.arrow_left, eIcons32.arrow_left, "Navigiert zum vorherigen Ort.", "Vorheriger Ort", Keys.None, "V", BarItemVisibility.Always, True, Menu_Clicked, False)
        id = 9617 'nächster Ort
        _Ribbon.AddBigButton(RibbonGroup, "Nächster" & vbCrLf & "Ort", id, 0, eIcons16.arrow_right, eIcons32.arrow_right, "Navigiert zum nächsten Ort.", "Nächster Ort", Keys.None, "N", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub

    ''' <summary>
    ''' Builds the tools group. It mixes big and small buttons, and the layout follows the call
    ''' order.
    ''' </summary>
    Private Sub Create_FFHMonitoring_Tools(ByRef RibbonGroup As RibbonPageGroup)
        Dim id As Integer

        id = 9612 'Schreibschutz ein-/ausschalten
        _Ribbon.AddBigButton(RibbonGroup, "Schreibschutz" & vbCrLf & "ein-/ausschalten", id, 0, eIcons16.lock, eIcons32.lock, "Schaltet den Schreibschutz an oder wieder aus.", "Schreibschutz", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked, False)

        id = 9624 'Beobachtung hinzufügen
        ' The returned drop button is stored in Monitoring_AddBeobachtung. Its handler is Nothing
        ' and no menu entries are added here, so the button holds no entries when this method
        ' returns. Its 16 pixel icon (map) also differs from its 32 pixel icon (map_add).
        Monitoring_AddBeobachtung = _Ribbon.AddBigDropButton(RibbonGroup, "Beobachtung" & vbCrLf & "hinzufügen", id, 0, eIcons16.map, eIcons32.map_add, "Erfasst eine Beobachtung, einen Negativnachweis oder eine Beibeobachtung zum Untersuchungs- oder Teilgebiet.", "Beobachtung hinzufügen", Keys.None, "R", BarItemVisibility.Always, True, Nothing, False)

        id = 9614 'Erfassungsbogen
        ' Ids 9614 and 9602 use the same icon and differ only in caption and tooltip.
        _Ribbon.AddSmallButton(RibbonGroup, "Erfassungsbogen", id, 0, eIcons16.document_excel_csv_var3, eIcons32.document_excel_csv_var3, "Zeigt einen Erfassungsbogen für die Daten des FFH-Untersuchungsgebietes für die ausgewählte Art bzw. LRT und das ausgewählte Jahr an.", "Erfassungsbogen öffnen", Keys.None, "E", BarItemVisibility.Always, True, Menu_Clicked, False)
        id = 9602 'Zusammenfassung
        _Ribbon.AddSmallButton(RibbonGroup, "Zusammenfassung", id, 0, eIcons16.document_excel_csv_var3, eIcons32.document_excel_csv_var3, "Zeigt eine Zusammenfassung für die Daten des FFH-Untersuchungsgebietes für die ausgewählte Art bzw. LRT und das ausgewählte Jahr an.", "Zusammenfassung öffnen", Keys.None, "U", BarItemVisibility.Always, True, Menu_Clicked, False)
        id = 9615 'Kartentyp für PDF-Export festlegen
        _Ribbon.AddSmallButton(RibbonGroup, "Kartentyp festlegen", id, 0, eIcons16.map_markers, eIcons32.map_markers, "Legt den Kartentyp für die Hintergrundkarte für den PDF-Export fest.", "Kartentyp festlegen", Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' Id 9613 is added last, after the small buttons, so it sits at the end of the tools
        ' group.
        id = 9613 'Daten exportieren
        _Ribbon.AddBigButton(RibbonGroup, "Daten" & vbCrLf & "exportieren", id, 0, eIcons16.text_document_export, eIcons32.text_document_export, "Exportiert die Bewertungsdaten des FFH-Untersuchungsgebietes für die ausgewählte Art bzw. LRT und den ausgewählten Berichtszeitraum als XML-Datei für das BfN.", "Daten als XML-Datei exportieren", Keys.None, "X", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub

    ''' <summary>
    ''' Builds the assessment group. Save (9604) is the only button in this file that passes a
    ''' keyboard shortcut, Keys.Control Or Keys.S. Every other call passes Keys.None.
    ''' </summary>
    Private Sub Create_FFHMonitoring_Bewertung(ByRef RibbonGroup As RibbonPageGroup)
        Dim id As Integer

        id = 9604 'Alle Daten speichern
        _Ribbon.AddBigButton(RibbonGroup, "Alle Daten" & vbCrLf & "speichern", id, 0, eIcons16.disk, eIcons32.disk, "Speichert alle Bewertungen und Zusatzinformationen.", "Alle Daten speichern (Strg+S)", Keys.Control Or Keys.S, "S", BarItemVisibility.Always, True, Menu_Clicked, False)
        id = 9603 'Alle Daten zurücksetzen
        ' Id 9603 shares the "Z" argument with the Ortsinformationen group's Zusatzinformationen
        ' button (9611), but the two are in different groups.
        _Ribbon.AddSmallButton(RibbonGroup, "Alle Daten zurücksetzen", id, 0, eIcons16.arrow_return, eIcons32.arrow_return, "Setzt alle Bewertungen und Zusatzinformationen auf den Datenbankstand zurück.", "Alle Daten zurücksetzen", Keys.None, "Z", BarItemVisibility.Always, True, Menu_Clicked, False)
        id = 9605 'Bewertungen kopieren
        _Ribbon.AddSmallButton(RibbonGroup, "Bewertungen kopieren", id, 0, eIcons16.document_copy, eIcons32.document_copy, "Kopiert alle Bewertungen des aktuellen Jahres in ein anderes Jahr innerhalb des selben Berichtszeitraum.", "Bewertungen kopieren", Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked, False)
        id = 9606 'Weitere Daten anzeigen
        _Ribbon.AddSmallButton(RibbonGroup, "Weitere Daten anzeigen", id, 0, eIcons16.navigation_position, eIcons32.navigation_position, "Zeigt Bewertungen aus vorangegangenen Jahren und anderen Bewertungsschemata an.", "Weitere Daten anzeigen", Keys.None, "W", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub

    ''' <summary>
    ''' Builds the view group, with two big buttons (9618, 9619) followed by three small ones (9611,
    ''' 9607, 9608). Layout follows this call order.
    ''' </summary>
    Private Sub Create_FFHMonitoring_Ansicht(ByRef RibbonGroup As RibbonPageGroup)
        Dim id As Integer

        id = 9618 'Ortsinformationen
        _Ribbon.AddBigButton(RibbonGroup, "Ortsinfor-" & vbCrLf & "mationen", id, 0, eIcons16.view_info, eIcons32.view_info, "Zeigt Informationen zum Untersuchungsgebiet an.", "Ortsinformationen anzeigen", Keys.None, "O", BarItemVisibility.Always, True, Menu_Clicked, False)
        id = 9619 'leere Merkmale anzeigen
        _Ribbon.AddBigButton(RibbonGroup, "Leere" & vbCrLf & "Merkmale", id, 0, eIcons16.view_filter, eIcons32.view_filter, "Zeigt leere Bewertungsmerkmale in der Liste an.", "Leere Merkmale anzeigen", Keys.None, "L", BarItemVisibility.Always, True, Menu_Clicked, False)
        id = 9611 'Zusatzinformationen
        _Ribbon.AddSmallButton(RibbonGroup, "Zusatzinformationen", id, 0, eIcons16.view_detail, eIcons32.view_detail, "Zeigt weitere Zusatzinformationen zu Untersuchungsgebieten in der Liste an.", "Zusatzinformationen anzeigen", Keys.None, "Z", BarItemVisibility.Always, True, Menu_Clicked, False)
        id = 9607 'Gesamtbewertungen
        _Ribbon.AddSmallButton(RibbonGroup, "Gesamtbewertungen", id, 0, eIcons16.ruler_and_pencil, eIcons32.ruler_and_pencil, "Zeigt die aggregierten Gesamtbewertungen für die einzelnen Bewertungskategorien an.", "Aggregierte Gesamtbewertungen anzeigen", Keys.None, "G", BarItemVisibility.Always, True, Menu_Clicked, False)
        id = 9608 'Merkmalsinformationen
        _Ribbon.AddSmallButton(RibbonGroup, "Merkmalsinformationen", id, 0, eIcons16.view_details_column, eIcons32.view_details_column, "Zeigt die Merkmalsinformationen einschließlich der erweiterten Beschreibungstexte an.", "Merkmalsinformationen anzeigen", Keys.None, "M", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub

#End Region

    '--------------------------------------------------------------------------------------------------------------------
    ' Referenzpflege -------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------------------------

#Region "Referenzpflege"
    ''' <summary>
    ''' Adds the reference-maintenance modes: browser (10580), species list (10502), reference lists
    ''' (10501) and application configuration (10540).
    ''' </summary>
    Private Sub Create_Referenzpflege_Modus(ByRef RibbonGroup As RibbonPageGroup)
        Dim id As Integer

        id = 10580 'Browser
        ' Every button in this routine passes Nothing as the 16 pixel icon and only supplies a 32
        ' pixel image. This matches their use as big buttons.
        _Ribbon.AddBigButton(RibbonGroup, "Browser", id, 0, Nothing, eIcons32.folder_explorer, "Zeigt die Referenzdaten im Browser an.", "Browser", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked, False)
        id = 10502 'Artenliste
        _Ribbon.AddBigButton(RibbonGroup, "Artenliste", id, 0, Nothing, eIcons32.map_add, "Bearbeitet die Artenreferenz.", "Artenliste", Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked, False)
        id = 10501 'Referenzlisten
        _Ribbon.AddBigButton(RibbonGroup, "Referenzlisten", id, 0, Nothing, eIcons32.table, "Bearbeitet die Referenzlisten.", "Referenzlisten", Keys.None, "R", BarItemVisibility.Always, True, Menu_Clicked, False)
        id = 10540 'Anwendungskonfiguration
        _Ribbon.AddBigButton(RibbonGroup, "Anwendungs-" & vbCrLf & "konfiguration", id, 0, Nothing, eIcons32.application_dock, "Bearbeitet die Anwendungskonfiguration.", "Anwendungskonfiguration", Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub
#End Region

End Class
