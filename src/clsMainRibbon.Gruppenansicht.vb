' Fills ribbon page groups with the buttons and drop-down menus for the group observation view,
' its extra fields, the correction list and the import page. Each Create_ method receives an
' existing RibbonPageGroup and adds items to it through the shared _Ribbon helpers (AddBigButton,
' AddSmallButton, AddBigDropButton, AddDropMenuItem). Every clickable item is wired to the same
' Menu_Clicked handler and carries its own numeric code. Items appear in the order the calls are
' made, so reordering the calls reorders the ribbon. Some import buttons depend on cAppType: some
' appear only when it is above 200, some only when it is exactly 200.
Imports DevExpress.XtraBars
Imports DevExpress.Utils.Controls
Imports DevExpress.XtraLayout
Imports DevExpress.XtraBars.Docking
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.Standard.RessourcenFiles
Imports DevExpress.XtraEditors
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Interfaces
Imports DevExpress.XtraBars.Ribbon
Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.Forms
Imports System.Timers

Partial Public Class clsMainRibbon

#Region "Declares"

#End Region

    ''' <summary>
    ''' Builds the tools group of the group observation view: a write-protection button, a
    ''' column-configuration button, a drop button holding check items for input-field visibility,
    ''' whatever RibbonGroupAddErhaltenEingabefelder adds, and finally the auto column-width button.
    ''' The group is only filled here, never replaced, so the ByRef is not needed for the result.
    ''' The one-letter arguments (S, K, I, P) differ from each other within this group.
    ''' </summary>
    Private Sub Create_Gruppenansicht_Tools(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Schreibschutz" & vbNewLine & "ein-/ausschalten", 4501, 0, eIcons16.Schloss_2, eIcons32.Schloss, "Schaltet den Schreibschutz an oder wieder aus.", "Schreibschutz", Nothing, "S", BarItemVisibility.Always, True, Menu_Clicked)

        _Ribbon.AddBigButton(RibbonGroup, "Spalten-" & vbNewLine & "konfiguration", 4507, 0, eIcons16.Spaltenkonfiguration, eIcons32.Masse, "Öffnet die Spaltenkonfiguration.", "Spaltenkonfiguration", Nothing, "K", BarItemVisibility.Always, True, Menu_Clicked)

        ' The drop button gets Nothing instead of Menu_Clicked, so opening it triggers no command
        ' of its own. Only the check items added to miFields below pass Menu_Clicked.
        Dim miFields As DevExpress.XtraBars.BarSubItem = _Ribbon.AddBigDropButton(RibbonGroup, "Sichtbarkeit von" & vbNewLine & "Eingabefeldern", 4509, 0, eIcons16.Sichtbarkeit, eIcons32.Howto, "Legt die Sichtbarkeit für Eingabefelder fest.", "Sichtbarkeit von Eingabefeldern", Nothing, "I", BarItemVisibility.Always, True, Nothing, False)

        ' Every visibility entry uses BarButtonStyle.Check, so each one shows its own on/off
        ' state. The menu order follows the order of these calls, not the codes: 30117 comes first
        ' and 30111 third, so sorting the lines would reorder the menu. Synonyme/Nummer (30136),
        ' Bestimmer (30133) and Nachweistyp (30125) pass True in the flag just before the style,
        ' while every other entry passes False there.
        _Ribbon.AddDropMenuItem(miFields, "Genauigkeit (Datum)", 30117, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Weitere Beobachter", 30113, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Quelle", 30111, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Herkunft", 30112, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Synchronisation", 30116, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Herausgabegenauigkeit", 30114, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Verwendung", 30115, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Synonyme/Nummer", 30136, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Region", 30130, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Shape-Informationen", 30134, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Höhe", 30131, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Biotop", 30132, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Bestimmer", 30133, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Sammlung", 30135, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Nachweistyp", 30125, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Verhalten", 30126, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Qualität", 30118, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Reproduktion", 30127, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Allochthonie/Quartier", 30119, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Anzahl", 30128, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Einheit", 30120, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Nachweissicherheit", 30129, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Anzahl männlich/weiblich", 30121, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Anzahl blühend/nicht blühend", 30122, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miFields, "Details zur Anzahl", 30123, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)

        ' Called between the visibility drop button and the column-width button, so any items it
        ' adds to RibbonGroup appear between those two. Moving the call moves them.
        RibbonGroupAddErhaltenEingabefelder(RibbonGroup)

        ' Added last, so it sits at the right end of the tools group after the items from
        ' RibbonGroupAddErhaltenEingabefelder.
        _Ribbon.AddBigButton(RibbonGroup, "Spaltenbreiten" & vbNewLine & "anpassen", 4511, 0, eIcons16.Spaltenbreiten_anpassen, eIcons32.Tabelle, "Passt die Spaltenbreiten automatisch an deren Inhalt an.", "Spaltenbreiten anpassen", Nothing, "P", BarItemVisibility.Always, True, Menu_Clicked)
    End Sub

    ''' <summary>
    ''' Builds the extra-fields group: a plain button to show or hide the extra fields (4508) and a
    ''' drop button (4510) whose check items choose which areas are shown. As in the tools group,
    ''' the drop button itself has no handler, and each check item goes to Menu_Clicked.
    ''' </summary>
    Private Sub Create_Gruppenansicht_Zusatzfelder(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Sichtbarkeit" & vbNewLine & "Zusatzfelder", 4508, 0, eIcons16.Datensatz_anzeigen, eIcons32.Datensatz_anzeigen1, "Zeigt die Zusatzfelder an oder blendet sie aus.", "Sichtbarkeit Zusatzfelder", Nothing, "S", BarItemVisibility.Always, True, Menu_Clicked)
        Dim miAreasFields As DevExpress.XtraBars.BarSubItem = _Ribbon.AddBigDropButton(RibbonGroup, "Ansicht" & vbNewLine & "Zusatzfelder", 4510, 0, eIcons16.Ansicht, eIcons32.Ansicht_32, "Legt die Anzeigeoptionen der Zusatzfelder fest.", "Ansicht der Zusatzfelder", Nothing, "A", BarItemVisibility.Always, True, Nothing, False)

        ' The areas are listed in display order while their codes run 30507, 30508, 30509, 30506,
        ' 30502, 30501, 30504, 30503, 30505. All nine codes from 30501 to 30509 are used once,
        ' each as a check-style item.
        _Ribbon.AddDropMenuItem(miAreasFields, "Informationen zur Art", 30507, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miAreasFields, "Informationen zur Beobachtung", 30508, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miAreasFields, "Wetterdaten", 30509, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miAreasFields, "Geographische Elemente", 30506, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miAreasFields, "Weitere Eingabefelder", 30502, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miAreasFields, "Zusatzfelder", 30501, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miAreasFields, "Korrekturliste", 30504, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miAreasFields, "Bilder und Dokumente", 30503, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)
        _Ribbon.AddDropMenuItem(miAreasFields, "Karte", 30505, 0, Nothing, "", Nothing, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)

    End Sub

    ''' <summary>
    ''' Builds the record navigation group with four small buttons for first, previous, last and
    ''' next group observation.
    ''' </summary>
    Private Sub Create_Gruppenansicht_Navigation(ByRef RibbonGroup As RibbonPageGroup)
        ' The layout is set before any button is added, so the four small buttons fill two rows.
        ' Placement follows the call order: Erste and Vorher, then Letzte and Nächste.
        RibbonGroup.ItemsLayout = RibbonPageGroupItemsLayout.TwoRows

        _Ribbon.AddSmallButton(RibbonGroup, "Erste", 2250, 0, eIcons16.ErstesElement, eIcons32.ErstesElement_32, "Navigiert zur ersten Gruppenbeobachtung.", "Erste Gruppenbeobachtung", Nothing, "A", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddSmallButton(RibbonGroup, "Vorher", 2251, 0, eIcons16.VorherigesElement, eIcons32.VorherigesElement_32, "Navigiert zur vorhergehenden Gruppenbeobachtung.", "Vorhergehende Gruppenbeobachtung", Nothing, "B", BarItemVisibility.Always, True, Menu_Clicked)
        ' Letzte (2253) is added before Nächste (2252). The codes are not in call order, so
        ' reading the codes does not give the on-screen sequence.
        _Ribbon.AddSmallButton(RibbonGroup, "Letzte", 2253, 0, eIcons16.LetztesElement, eIcons32.LetztesElement_32, "Navigiert zur letzten Gruppenbeobachtung.", "Letzte Gruppenbeobachtung", Nothing, "C", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddSmallButton(RibbonGroup, "Nächste", 2252, 0, eIcons16.NaechstesElement, eIcons32.NaechstesElement_32, "Navigiert zur nächsten Gruppenbeobachtung.", "Nächste Gruppenbeobachtung", Nothing, "D", BarItemVisibility.Always, True, Menu_Clicked)

    End Sub

    ''' <summary>
    ''' Builds the correction list filter group: three small status buttons with codes 9251 to 9253
    ''' and one big button with code 9250 to remove the status filter. Each button's description
    ''' names the status it shows.
    ''' </summary>
    Private Sub Create_Korrekturliste_Filter(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddSmallButton(RibbonGroup, "Status: Offen", 9251, 0, eIcons16.Status_offen, eIcons32.Status_offen_24, "Zeigt alle Elemente der Korrekturliste mit dem Status «Offen» an.", "Status: Offen", Nothing, "O", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddSmallButton(RibbonGroup, "Status:" & vbNewLine & "Bearbeitet", 9252, 0, eIcons16.Status_bearbeitet, eIcons32.Status_bearbeitet_24, "Zeigt alle Elemente der Korrekturliste mit dem Status «Bearbeitet» an.", "Status: Bearbeitet", Nothing, "B", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddSmallButton(RibbonGroup, "Status:" & vbNewLine & "Abgeschlossen", 9253, 0, eIcons16.Status_abgeschlossen, eIcons32.Status_abgeschlossen_24, "Zeigt alle Elemente der Korrekturliste mit dem Status «Abgeschlossen» an.", "Status: Abgeschlossen", Nothing, "A", BarItemVisibility.Always, True, Menu_Clicked)
        ' This is the only call in the file that passes an extra argument (True) after
        ' Menu_Clicked. The other AddBigButton calls stop at the handler.
        _Ribbon.AddBigButton(RibbonGroup, "Filter" & vbNewLine & "entfernen", 9250, 0, eIcons16.Filter_entfernen, eIcons32.FilterZuruecksetzen_24, "Entfernt den Filter auf einen bestimmten Bearbeitungsstatus.", "Filter entfernen", Nothing, "F", BarItemVisibility.Always, True, Menu_Clicked, True)
    End Sub

    ''' <summary>
    ''' Builds the correction list tools group. Its column-configuration and column-width buttons
    ''' repeat the captions of the group view buttons but carry their own codes, 9260 and 9261,
    ''' instead of reusing 4507 and 4511.
    ''' </summary>
    Private Sub Create_Korrekturliste_Tools(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Spalten-" & vbNewLine & "konfiguration", 9260, 0, eIcons16.Spaltenkonfiguration, eIcons32.Masse, "Öffnet die Spaltenkonfiguration.", "Spaltenkonfiguration", Nothing, "S", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Spaltenbreiten" & vbNewLine & "anpassen", 9261, 0, eIcons16.Spaltenbreiten_anpassen, eIcons32.Tabelle, "Passt die Spaltenbreiten automatisch an deren Inhalt an.", "Spaltenbreiten anpassen", Nothing, "B", BarItemVisibility.Always, True, Menu_Clicked)
    End Sub

    ''' <summary>
    ''' Builds the MultiBaseCS import group. The set of buttons depends on cAppType. Example: at 200
    ''' the group gets Datenbank, Online-Speicher, Batch Import, a big Bilder und Dokumente button
    ''' and Referenzlisten aktualisieren. At 201 the big Bilder button is left out; Datenbank prüfen
    ''' and Korrekturliste are added, and after them the small buttons Referenzlisten-Update and
    ''' Bilder und Dokumente. Below 200 only the four unconditional buttons are added.
    ''' </summary>
    Private Sub Create_Import_MultiBaseCS(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "MultiBaseCS" & vbNewLine & "Datenbank", 9501, 0, eIcons16.Datei_importieren, eIcons32.MultiBaseCS_32, "Startet den Import aus einer MultiBaseCS Datenbank.", "MultiBaseCS-Datenbank importieren", Nothing, "D", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "MultiBaseCS" & vbNewLine & "Online-Speicher", 9502, 0, eIcons16.OnlineSpeicher_Import, eIcons32.OnlineSpeicher, "Startet den Import von Beobachtungsdaten aus dem MultiBaseCS Online-Speicher.", "Import aus dem MultiBaseCS Online-Speicher", Nothing, "O", BarItemVisibility.Always, True, Menu_Clicked)
        _Ribbon.AddBigButton(RibbonGroup, "Batch" & vbNewLine & "Import", 9529, 0, eIcons16.Dateien_importieren, eIcons32.Dateien_importieren_24, "Konfiguriert den Import von mehreren MultiBaseCS Datenbanken über den MultiBaseCS Service (Batch Import).", "MultiBaseCS-Datenbanken importieren", Nothing, "B", BarItemVisibility.Always, True, Menu_Clicked)
        ' Because this check comes between the unconditional buttons, Datenbank prüfen appears
        ' right after Batch Import when cAppType is above 200.
        If cAppType > 200 Then
            _Ribbon.AddBigButton(RibbonGroup, "Datenbank" & vbNewLine & "prüfen", 9513, 0, eIcons16.Datei_pruefen, eIcons32.Datei_pruefen_24, "Startet den Assistenten zum Prüfen von MultiBaseCS Datenbanken.", "MultiBaseCS-Datenbank prüfen", Nothing, "P", BarItemVisibility.Always, True, Menu_Clicked)
        End If
        If cAppType = 200 Then
            ' Code 9504 is also used for the small Bilder und Dokumente button in the block for
            ' values above 200. The two conditions exclude each other, so at most one button with
            ' that code is added per group.
            _Ribbon.AddBigButton(RibbonGroup, "Bilder und" & vbNewLine & "Dokumente", 9504, 0, eIcons16.Bilder_abspeichern1, eIcons32.Bilder_abspeichern_24, "Startet den Import für Bilder und Dokumente aus dem Format *.mbfilesx.", "Bilder und Dokumente", Nothing, "I", BarItemVisibility.Always, True, Menu_Clicked)
        End If
        _Ribbon.AddBigButton(RibbonGroup, "Referenzlisten" & vbNewLine & "aktualisieren", 9530, 0, eIcons16.Aktualisieren_2, eIcons32.Aktualisieren_24, "Lädt aktualisierte Referenzlisten vom Server.", "Referenzlisten aktualisieren", Nothing, "R", BarItemVisibility.Always, True, Menu_Clicked)
        If cAppType > 200 Then
            _Ribbon.AddBigButton(RibbonGroup, "Korrekturliste", 9531, 0, eIcons16.Korrekturliste, eIcons32.Korrekturliste_24, "Importiert Korrektureinträge über einen Zugriffscode.", "Korrekturliste", Nothing, "K", BarItemVisibility.Always, True, Menu_Clicked)
        End If

        ' These two small buttons are added after all the big ones, so they sit at the end of the
        ' group. The second one passes an empty one-letter argument, unlike every other button in
        ' this method.
        If cAppType > 200 Then
            _Ribbon.AddSmallButton(RibbonGroup, "Referenzlisten-Update", 9505, 0, eIcons16.Datei_importieren, eIcons32.MultiBaseCS_32, "Startet den Import des Referenzlisten-Updates aus einer *.mbrefx-Datei.", "Referenzlisten-Update", Nothing, "U", BarItemVisibility.Always, True, Menu_Clicked)
            _Ribbon.AddSmallButton(RibbonGroup, "Bilder und Dokumente", 9504, 0, eIcons16.Bilder_abspeichern1, eIcons32.Bilder_abspeichern_24, "Startet den Import für Bilder und Dokumente aus dem Format *.mbfilesx.", "Bilder und Dokumente", Nothing, "", BarItemVisibility.Always, True, Menu_Clicked)
        End If
    End Sub

    ''' <summary>
    ''' Builds the import template group: a big Access template button first, then small Excel
    ''' template buttons chosen by cAppType.
    ''' </summary>
    Private Sub Create_Import_Importvorlagen(ByRef RibbonGroup As RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Access-Vorlage" & vbNewLine & "Beobachtungen", 9506, 0, Nothing, eIcons32.ErzeugeImportvorlage, "Speichert eine Microsoft Access-Importvorlage für Beobachtungen.", "Access-Vorlage Beobachtungen", Nothing, "A", BarItemVisibility.Always, True, Menu_Clicked)
        ' When cAppType is exactly 200, only the observation and places/areas Excel templates are
        ' added. Any other value, above or below 200, takes the Else branch and also gets the
        ' BatBase template (9510). Both branches add the first two buttons with identical
        ' arguments.
        If cAppType = 200 Then
            _Ribbon.AddSmallButton(RibbonGroup, "Excel-Vorlage Beobachtungen", 9508, 0, eIcons16.Excel, eIcons32.Excel_24, "Erstellt eine Microsoft Excel-Importvorlage für Beobachtungen.", "Excel-Vorlage Beobachtungen", Nothing, "", BarItemVisibility.Always, True, Menu_Clicked)
            ' The doubled ampersand is written the same way in the caption, description and title.
            _Ribbon.AddSmallButton(RibbonGroup, "Excel-Vorlage Orte && Gebiete", 9509, 0, eIcons16.Excel, eIcons32.Excel_24, "Erstellt eine Microsoft Excel-Importvorlage für Orte && Gebiete.", "Excel-Vorlage Orte && Gebiete", Nothing, "", BarItemVisibility.Always, True, Menu_Clicked)
        Else
            _Ribbon.AddSmallButton(RibbonGroup, "Excel-Vorlage Beobachtungen", 9508, 0, eIcons16.Excel, eIcons32.Excel_24, "Erstellt eine Microsoft Excel-Importvorlage für Beobachtungen.", "Excel-Vorlage Beobachtungen", Nothing, "", BarItemVisibility.Always, True, Menu_Clicked)
            _Ribbon.AddSmallButton(RibbonGroup, "Excel-Vorlage Orte && Gebiete", 9509, 0, eIcons16.Excel, eIcons32.Excel_24, "Erstellt eine Microsoft Excel-Importvorlage für Orte && Gebiete.", "Excel-Vorlage Orte && Gebiete", Nothing, "", BarItemVisibility.Always, True, Menu_Clicked)
            _Ribbon.AddSmallButton(RibbonGroup, "Excel-Vorlage BatBase", 9510, 0, eIcons16.Excel, eIcons32.Excel_24, "Erstellt eine Microsoft Excel-Importvorlage für BatBase Beringungen und Wiederfunde.", "Excel-Vorlage BatBase", Nothing, "", BarItemVisibility.Always, True, Menu_Clicked)
        End If
    End Sub

End Class
