' Builds the ribbon groups for label (Etiketten) actions and for two parallel record areas: one
' set of methods named Erweiterungen and one named Fischkataster. Each Create_ method takes a
' RibbonPageGroup and fills it through the shared _Ribbon helper. It adds big buttons, small
' buttons or a drop button with sub-entries, each with a numeric code, a 16/32 icon pair, tooltip
' texts, a one-letter key and a visibility. Every clickable item gets the same Menu_Clicked
' handler, so the per-item arguments are all that separate one command from another. Within the
' file the numeric code differs for every item except the four navigation codes 2250–2253, which
' both areas reuse. The methods hold no state of their own; they only add items and, for
' navigation, set the group layout.
Imports NORNERIO.Standard
Imports NORNERIO.Standard.Controls
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.MultiBaseCS.Controls
Imports NORNERIO.MultiBaseCS.Controls.DevEx
Imports NORNERIO.MultiBaseCS.Interfaces
Imports DevExpress.XtraBars.Ribbon

Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.DevEx

Partial Public Class clsMainRibbon

#Region "Member"

    'Direktzugriff

    'Eventadressen:
#End Region

#Region "Create"

    ''' <summary>
    ''' Fills the label group with load, save and PDF export buttons. The argument before
    ''' Menu_Clicked is True only for the load button. Every other big or small button in this file
    ''' passes True there, so save and PDF are the only exceptions.
    ''' </summary>
    Private Sub Create_Etiketten_Aktionen(ByRef RibbonGroup As RibbonPageGroup)
        'Daten aufrufen und speichern
        _Ribbon.AddBigButton(RibbonGroup, "Etiketten" & vbCrLf & "laden", 7003, 0, RessourcenFiles.eIcons16.OpenFile_16, RessourcenFiles.eIcons32.OpenFile_32, "Lädt Etiketten zur Wiederverwendung aus einer Datei.", "Etiketten laden", Keys.None, "L", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        ' Save (7002) and PDF (7001) pass False in the position where load (7003) passes True. The
        ' codes descend in call order: 7003, 7002, 7001. Their single letters L, S and P are
        ' distinct within the group.
        _Ribbon.AddBigButton(RibbonGroup, "Etiketten" & vbCrLf & "speichern", 7002, 0, RessourcenFiles.eIcons16.save_16, RessourcenFiles.eIcons32.save_32, "Speichert die Etiketten zur Wiederverwendung in einer Datei.", "Etiketten speichern", Keys.None, "S", DevExpress.XtraBars.BarItemVisibility.Always, False, Menu_Clicked, False)
        'Druckaktionen
        _Ribbon.AddBigButton(RibbonGroup, "Adobe" & vbCrLf & "PDF-Datei", 7001, 0, RessourcenFiles.eIcons16.Pdf_16, RessourcenFiles.eIcons32.Pdf_32, "Speichert die Etiketten als Adobe PDF-Datei.", "Adobe PDF", Keys.None, "P", DevExpress.XtraBars.BarItemVisibility.Always, False, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Builds the Erweiterungen location group with one big search button followed by two small
    ''' buttons. This differs from Create_Fischkataster_Ort, where all three are big buttons.
    ''' RibbonGroup is passed ByRef but never reassigned, so the caller's reference is left as it
    ''' was.
    ''' </summary>
    Private Sub Create_Erweiterungen_Ort(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Ort" & vbCrLf & "suchen", 8602, 0, RessourcenFiles.eIcons16.Fernglas, RessourcenFiles.eIcons32.Fernglas, "Öffnet den Dialog zum Suchen eines Fundortes.", "Fundort suchen", Keys.None, "S", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        ' Display (8604) is added before edit (8603), so the call order does not follow the
        ' numeric order. Moving these calls changes the sequence of items but not the codes
        ' Menu_Clicked receives.
        _Ribbon.AddSmallButton(RibbonGroup, "Kartenanzeige", 8604, 0, RessourcenFiles.eIcons16.mapMarker, RessourcenFiles.eIcons32.mapMarker, "Zeigt den Fundort in der Karte an.", "Fundort anzeigen", Keys.None, "K", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Ort" & vbCrLf & "bearbeiten", 8603, 0, RessourcenFiles.eIcons16.files, RessourcenFiles.eIcons32.files, "Öffnet den Dialog zum Bearbeiten eines Fundortes.", "Fundort bearbeiten", Keys.None, "B", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Adds the Erweiterungen tool buttons: write protection, column configuration, column width
    ''' fitting, print area and the two PDF-producing reports. All six use distinct letters (S, K,
    ''' A, D, B, Q), so a new button here needs a letter not yet used in this group.
    ''' </summary>
    Private Sub Create_Erweiterungen_Tools(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Schreibschutz" & vbCrLf & "ein-/ausschalten", 8601, 0, RessourcenFiles.eIcons16.lock_16, RessourcenFiles.eIcons32.lock_32, "Schaltet den Schreibschutz an oder wieder aus.", "Schreibschutz", Keys.None, "S", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Spalten-" & vbCrLf & "konfiguration", 8611, 0, RessourcenFiles.eIcons16.Box_1, RessourcenFiles.eIcons32.box_32, "Öffnet die Spaltenkonfiguration.", "Spaltenkonfiguration", Keys.None, "K", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Spaltenbreiten" & vbCrLf & "anpassen", 8612, 0, RessourcenFiles.eIcons16.textAlignLeft, RessourcenFiles.eIcons32.textAlignLeft, "Passt die Spaltenbreiten automatisch an deren Inhalt an.", "Spaltenbreiten anpassen", Keys.None, "A", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        ' This print-area button (8640) is the only call in the file that passes True as the last
        ' argument. Every other big or small button passes False there.
        _Ribbon.AddBigButton(RibbonGroup, "Druckbereich" & vbCrLf & "festlegen", 8640, 0, RessourcenFiles.eIcons16.printerScan_16, RessourcenFiles.eIcons32.printerScan_32, "Legt den Druckbereich für die Druckausgabe fest.", "Druckbereich", Keys.None, "D", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, True)
        ' The beaver territory map (8610) and the roost sheet (8613) below share the same icon
        ' pair. They differ only in code, texts and letter.
        _Ribbon.AddBigButton(RibbonGroup, "Biberrevierkarte" & vbCrLf & "erstellen", 8610, 0, RessourcenFiles.eIcons16.Pdf_16, RessourcenFiles.eIcons32.AssistentGIS_32, "Erstellt eine Biberrevierkarte für das ausgewählte Biberrevier und zeigt diese an.", "Biberrevierkarte erstellen", Keys.None, "B", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Quartierbogen" & vbCrLf & "erstellen", 8613, 0, RessourcenFiles.eIcons16.Pdf_16, RessourcenFiles.eIcons32.AssistentGIS_32, "Erstellt einen Quartierbogen für das ausgewählte Fledermausquartier und zeigt diesen an.", "Quartierbogen erstellen", Keys.None, "Q", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Builds the additional-fields group: a plain toggle button, then a drop button whose
    ''' sub-entries each carry their own code. Create_Fischkataster_Zusatzfelder repeats the same
    ''' structure with codes from the 93xx range.
    ''' </summary>
    Private Sub Create_Erweiterungen_Zusatzfelder(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Sichtbarkeit" & vbCrLf & "Zusatzfelder", 8605, 0, RessourcenFiles.eIcons16.checkSquare, RessourcenFiles.eIcons32.check_32, "Zeigt die Zusatzfelder an oder blendet sie aus.", "Sichtbarkeit Zusatzfelder", Keys.None, "S", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)

        Dim Menu As DevExpress.XtraBars.BarSubItem
        ' The drop button receives Nothing in the handler position, so opening it is not routed to
        ' Menu_Clicked. Only the sub-entries added next reach the handler. The returned BarSubItem
        ' is kept in Menu so those entries can be attached to it.
        Menu = _Ribbon.AddBigDropButton(RibbonGroup, "Ansicht" & vbCrLf & "Zusatzfelder", 8606, 0, RessourcenFiles.eIcons16.textAlignLeft, RessourcenFiles.eIcons32.textAlignLeft, "Legt die Anzeigeoptionen der Zusatzfelder fest.", "Ansicht der Zusatzfelder", Keys.None, "A", DevExpress.XtraBars.BarItemVisibility.Always, True, Nothing, False)

        ' Each sub-entry passes Nothing as icon and empty strings for tooltip and letter. The
        ' codes are added out of numeric order: 30707, 30708, 30709, 30706, 30702, 30701, 30704,
        ' 30703, 30705. The Fischkataster menu uses the same label order with its own codes; for
        ' example, "Karte" is 30705 here and 9339 there.
        _Ribbon.AddDropMenuItem(Menu, "Informationen zur Art", 30707, 0, Nothing, "", Keys.None, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu, "Informationen zur Beobachtung", 30708, 0, Nothing, "", Keys.None, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu, "Wetterdaten", 30709, 0, Nothing, "", Keys.None, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu, "Geographische Elemente", 30706, 0, Nothing, "", Keys.None, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu, "Weitere Eingabefelder", 30702, 0, Nothing, "", Keys.None, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
        ' "Zusatzfelder" (30701) is the lowest code in this menu but sits sixth in the list. The
        ' visible order comes from the call sequence, not from the numbers.
        _Ribbon.AddDropMenuItem(Menu, "Zusatzfelder", 30701, 0, Nothing, "", Keys.None, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu, "Korrekturliste", 30704, 0, Nothing, "", Keys.None, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu, "Bilder und Dokumente", 30703, 0, Nothing, "", Keys.None, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu, "Karte", 30705, 0, Nothing, "", Keys.None, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
    End Sub

    ''' <summary>
    ''' Builds the Erweiterungen view group. Big buttons for maps, location data, details and
    ''' documentation come first, then beaver-territory buttons, then three small buttons. Every
    ''' item in the group has a distinct letter (K, O, B, F, G, V, M, D, I, E, H, N, T).
    ''' </summary>
    Private Sub Create_Erweiterungen_Ansicht(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Übersichts-" & vbCrLf & "karte", 8621, 0, RessourcenFiles.eIcons16.Mapwork, RessourcenFiles.eIcons32.mapwork, "Zeigt die Übersichtskarte an.", "Übersichtskarte", Keys.None, "K", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Ortsdaten", 8622, 0, RessourcenFiles.eIcons16.menueMapPoint, RessourcenFiles.eIcons32.menueMapPointt, "Zeigt weitere Informationen zum Fundort an.", "Ortsdaten", Keys.None, "O", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        ' Five buttons share the caption, tooltip and icons "Details". They differ only by code
        ' (8625, 8626, 8627, 8628, 8633), letter and visibility. Only 8625 starts visible.
        _Ribbon.AddBigButton(RibbonGroup, "Details", 8625, 0, RessourcenFiles.eIcons16.menueMagicPen, RessourcenFiles.eIcons32.color_32, "Zeigt weitere Details an.", "Details", Keys.None, "B", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        ' Codes 8626, 8627, 8628 and 8633 are created with BarItemVisibility.Never. They exist in
        ' the group and are wired to Menu_Clicked, but they stay hidden until their visibility is
        ' changed elsewhere.
        _Ribbon.AddBigButton(RibbonGroup, "Details", 8626, 0, RessourcenFiles.eIcons16.menueMagicPen, RessourcenFiles.eIcons32.color_32, "Zeigt weitere Details an.", "Details", Keys.None, "F", DevExpress.XtraBars.BarItemVisibility.Never, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Details", 8627, 0, RessourcenFiles.eIcons16.menueMagicPen, RessourcenFiles.eIcons32.color_32, "Zeigt weitere Details an.", "Details", Keys.None, "G", DevExpress.XtraBars.BarItemVisibility.Never, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Details", 8628, 0, RessourcenFiles.eIcons16.menueMagicPen, RessourcenFiles.eIcons32.color_32, "Zeigt weitere Details an.", "Details", Keys.None, "V", DevExpress.XtraBars.BarItemVisibility.Never, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Details", 8633, 0, RessourcenFiles.eIcons16.menueMagicPen, RessourcenFiles.eIcons32.color_32, "Zeigt weitere Details an.", "Details", Keys.None, "M", DevExpress.XtraBars.BarItemVisibility.Never, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Dokumentation", 8634, 0, RessourcenFiles.eIcons16.attention_16, RessourcenFiles.eIcons32.attention_32, "Zeigt die erfassten Einträge zur Dokumentation an.", "Dokumentation", Keys.None, "D", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        ' The two beaver-territory buttons use codes 8623 and 8624, which sit numerically below
        ' the Details codes but are added after them.
        _Ribbon.AddBigButton(RibbonGroup, "Biberrevier-" & vbCrLf & "karte", 8623, 0, RessourcenFiles.eIcons16.ansichtKarte_16, RessourcenFiles.eIcons32.mapCheck_32, "Zeigt die aktuelle Biberrevierkarte an.", "Biberrevierkarte", Keys.None, "I", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Biberrevier-" & vbCrLf & "details", 8624, 0, RessourcenFiles.eIcons16.attention_16, RessourcenFiles.eIcons32.attention_32, "Zeigt die Detailelemente des Biberrevieres an.", "Biberrevierdetails", Keys.None, "E", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        ' Hazards, conflicts and measures are small buttons. They share the attention icon pair
        ' with the documentation and territory-details buttons and differ from each other only in
        ' code, texts and letter.
        _Ribbon.AddSmallButton(RibbonGroup, "Gefährdungen", 8629, 0, RessourcenFiles.eIcons16.attention_16, RessourcenFiles.eIcons32.attention_32, "Zeigt die erfassten Gefährdungen an.", "Gefährdungen", Keys.None, "H", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Konflikte", 8630, 0, RessourcenFiles.eIcons16.attention_16, RessourcenFiles.eIcons32.attention_32, "Zeigt die erfassten Konflikte an.", "Konflikte", Keys.None, "N", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup, "Maßnahmen", 8631, 0, RessourcenFiles.eIcons16.attention_16, RessourcenFiles.eIcons32.attention_32, "Zeigt die erfassten Maßnahmen an.", "Maßnahmen", Keys.None, "T", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Builds the Erweiterungen navigation group. The layout is switched to two rows before any
    ''' button is added. The four codes 2250–2253 are the same ones used by
    ''' Create_Fischkataster_Navigation, so both groups reach Menu_Clicked with identical values.
    ''' </summary>
    Private Sub Create_Erweiterungen_Navigation(ByRef RibbonGroup As RibbonPageGroup)
        ' Setting ItemsLayout to TwoRows here lets the four small buttons stack into two rows
        ' instead of using the group's default arrangement.
        RibbonGroup.ItemsLayout = DevExpress.XtraBars.Ribbon.RibbonPageGroupItemsLayout.TwoRows
        'Buttons hinzufügen
        _Ribbon.AddSmallButton(RibbonGroup,
                             "Erste", 2250, 0, RessourcenFiles.eIcons16.NaviFirst_16, RessourcenFiles.eIcons32.NaviFirst_32, "Navigiert zur ersten Beobachtung.", "Erste Beobachtung", Keys.None, "A", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup,
                             "Vorher", 2251, 0, RessourcenFiles.eIcons16.NaviPrevious_16, RessourcenFiles.eIcons32.NaviPrevious_32, "Navigiert zur vorhergehenden Beobachtung.", "Vorhergehende Beobachtung", Keys.None, "B", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        ' "Letzte" (2253) is added before "Nächste" (2252). The call sequence is therefore 2250,
        ' 2251, 2253, 2252, and the letters A–D follow the call order rather than the codes.
        _Ribbon.AddSmallButton(RibbonGroup,
                             "Letzte", 2253, 0, RessourcenFiles.eIcons16.NaviLast_16, RessourcenFiles.eIcons32.NaviLast_32, "Navigiert zur letzten Beobachtung.", "Letzte Beobachtung", Keys.None, "C", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup,
                             "Nächste", 2252, 0, RessourcenFiles.eIcons16.NaviNext_16, RessourcenFiles.eIcons32.NaviNext_32, "Navigiert zur nächsten Beobachtung.", "Nächste Beobachtung", Keys.None, "D", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Fischkataster counterpart of the location group, using the 93xx range. Unlike the
    ''' Erweiterungen version, the map display is a big button with its own tooltip. The call order
    ''' is search 9303, display 9302, edit 9304.
    ''' </summary>
    Private Sub Create_Fischkataster_Ort(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Ort" & vbCrLf & "suchen", 9303, 0, RessourcenFiles.eIcons16.Fernglas, RessourcenFiles.eIcons32.Fernglas, "Öffnet den Dialog zum Suchen eines Fundortes.", "Fundort suchen", Keys.None, "S", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Kartenanzeige", 9302, 0, RessourcenFiles.eIcons16.mapMarker, RessourcenFiles.eIcons32.mapMarker, "Öffnet die Kartenanzeige.", "Kartenanzeige", Keys.None, "K", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Ort" & vbCrLf & "bearbeiten", 9304, 0, RessourcenFiles.eIcons16.files, RessourcenFiles.eIcons32.files, "Öffnet den Dialog zum Bearbeiten eines Fundortes.", "Fundort bearbeiten", Keys.None, "B", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Fischkataster tool group. It starts with a refresh button (9337) that has no counterpart in
    ''' Create_Erweiterungen_Tools. Write protection and column configuration use the same captions,
    ''' icons and letters as there, but with codes 9322 and 9325.
    ''' </summary>
    Private Sub Create_Fischkataster_Tools(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Aktualisieren", 9337, 0, RessourcenFiles.eIcons16.Earth_Exchange, RessourcenFiles.eIcons32.EarthExchange_32, "Aktualisiert die aktuelle Ansicht und die vorhandenen Listen.", "Ansicht aktualisieren", Keys.None, "A", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Schreibschutz" & vbCrLf & "ein-/ausschalten", 9322, 0, RessourcenFiles.eIcons16.lock_16, RessourcenFiles.eIcons32.lock_32, "Schaltet den Schreibschutz an oder wieder aus.", "Schreibschutz", Keys.None, "S", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Spalten-" & vbCrLf & "konfiguration", 9325, 0, RessourcenFiles.eIcons16.Box_1, RessourcenFiles.eIcons32.box_32, "Öffnet die Spaltenkonfiguration.", "Spaltenkonfiguration", Keys.None, "K", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Mirrors Create_Erweiterungen_Zusatzfelder with codes 9326 for the toggle and 9327 for the
    ''' drop button. Any change to one menu's entries leaves the other unchanged unless edited as
    ''' well.
    ''' </summary>
    Private Sub Create_Fischkataster_Zusatzfelder(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Sichtbarkeit" & vbCrLf & "Zusatzfelder", 9326, 0, RessourcenFiles.eIcons16.checkSquare, RessourcenFiles.eIcons32.check_32, "Zeigt die Zusatzfelder an oder blendet sie aus.", "Sichtbarkeit Zusatzfelder", Keys.None, "S", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)

        Dim Menu As DevExpress.XtraBars.BarSubItem
        ' As in the Erweiterungen version, the drop button itself gets Nothing as handler. Only
        ' the entries attached to Menu below are wired to Menu_Clicked.
        Menu = _Ribbon.AddBigDropButton(RibbonGroup, "Ansicht" & vbCrLf & "Zusatzfelder", 9327, 0, RessourcenFiles.eIcons16.textAlignLeft, RessourcenFiles.eIcons32.textAlignLeft, "Legt die Anzeigeoptionen der Zusatzfelder fest.", "Ansicht der Zusatzfelder", Keys.None, "A", DevExpress.XtraBars.BarItemVisibility.Always, True, Nothing, False)

        ' The entries follow the same label order as the Erweiterungen menu. Their codes run 9341,
        ' 9342, 9343, 9340, 9328, 9329, 9330, 9331, 9339, so the first three and the last one fall
        ' outside the contiguous 9328–9331 block.
        _Ribbon.AddDropMenuItem(Menu, "Informationen zur Art", 9341, 0, Nothing, "", Keys.None, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu, "Informationen zur Beobachtung", 9342, 0, Nothing, "", Keys.None, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu, "Wetterdaten", 9343, 0, Nothing, "", Keys.None, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu, "Geographische Elemente", 9340, 0, Nothing, "", Keys.None, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu, "Weitere Eingabefelder", 9328, 0, Nothing, "", Keys.None, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu, "Zusatzfelder", 9329, 0, Nothing, "", Keys.None, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu, "Korrekturliste", 9330, 0, Nothing, "", Keys.None, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu, "Bilder und Dokumente", 9331, 0, Nothing, "", Keys.None, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu, "Karte", 9339, 0, Nothing, "", Keys.None, "", DevExpress.XtraBars.BarItemVisibility.Always, True, False, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
    End Sub


    ''' <summary>
    ''' Identical to Create_Erweiterungen_Navigation, including the TwoRows layout, captions,
    ''' letters and the reused codes 2250–2253. "Letzte" is again added before "Nächste".
    ''' </summary>
    Private Sub Create_Fischkataster_Navigation(ByRef RibbonGroup As RibbonPageGroup)
        RibbonGroup.ItemsLayout = DevExpress.XtraBars.Ribbon.RibbonPageGroupItemsLayout.TwoRows
        'Buttons hinzufügen
        _Ribbon.AddSmallButton(RibbonGroup,
                             "Erste", 2250, 0, RessourcenFiles.eIcons16.NaviFirst_16, RessourcenFiles.eIcons32.NaviFirst_32, "Navigiert zur ersten Beobachtung.", "Erste Beobachtung", Keys.None, "A", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup,
                             "Vorher", 2251, 0, RessourcenFiles.eIcons16.NaviPrevious_16, RessourcenFiles.eIcons32.NaviPrevious_32, "Navigiert zur vorhergehenden Beobachtung.", "Vorhergehende Beobachtung", Keys.None, "B", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup,
                             "Letzte", 2253, 0, RessourcenFiles.eIcons16.NaviLast_16, RessourcenFiles.eIcons32.NaviLast_32, "Navigiert zur letzten Beobachtung.", "Letzte Beobachtung", Keys.None, "C", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddSmallButton(RibbonGroup,
                             "Nächste", 2252, 0, RessourcenFiles.eIcons16.NaviNext_16, RessourcenFiles.eIcons32.NaviNext_32, "Navigiert zur nächsten Beobachtung.", "Nächste Beobachtung", Keys.None, "D", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub


    ''' <summary>
    ''' The Fischkataster view group holds only two big buttons. They are the overview map (9332,
    ''' same captions, icons and letter as 8621) and the default values for new observations (9334),
    ''' which use letter S.
    ''' </summary>
    Private Sub Create_Fischkataster_Ansicht(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Übersichts-" & vbCrLf & "karte", 9332, 0, RessourcenFiles.eIcons16.Mapwork, RessourcenFiles.eIcons32.mapwork, "Zeigt die Übersichtskarte an.", "Übersichtskarte", Keys.None, "K", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Standard-" & vbCrLf & "werte", 9334, 0, RessourcenFiles.eIcons16.files, RessourcenFiles.eIcons32.edit_32, "Zeigt die Standardwerte für neue Beobachtungen an.", "Standardwerte", Keys.None, "S", DevExpress.XtraBars.BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

#End Region

End Class
