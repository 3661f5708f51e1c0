' Builds the controls of the evaluation ribbon page. Each Create_ method fills one ribbon group,
' passed in by the caller, with buttons and drop-down menus through the shared _Ribbon helper.
' Every clickable entry is wired to the same Menu_Clicked handler and carries its own caption and
' numeric code. Each drop-down parent is created first, so that its menu items can be attached to
' the object it returns. The FFH group generates its menu entries from two tool enums instead of
' fixed lists, and it keeps its two drop buttons in class fields. The save-and-print group adds
' its export and print controls only for application types ordered above FileArchiv.
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.UserControls.DevEx
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar

Partial Public Class clsMainRibbon

#Region "Ribbonseite Auswertung"

    ''' <summary>
    ''' Fills the diagram group with one large drop button whose menu lists the chart types. The
    ''' entries appear in the order of the calls below, so the three phenogram variants sit after
    ''' Orogramm.
    ''' </summary>
    Private Sub Create_Auswertung_Diagramme(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)


        Dim tmp As DevExpress.XtraBars.BarSubItem

        ' The caption contains vbNewLine so the big button's label spans two lines. The returned
        ' BarSubItem is the parent that the following AddDropMenuItem calls attach to.
        tmp = _Ribbon.AddBigDropButton(RibbonGroup, "Diagramm" & vbNewLine & "zeichnen",
                                       6007, 0, eIcons16.Diagramm_32, eIcons32.BarChart_32,
                                       beschreibung:="Erstellt ein Diagramm des gewählten Diagrammtyps.",
                                       ScreenTip:="Diagramm zeichnen", keytip:="D")
        ' Each diagram entry passes an empty description and key tip and shares Menu_Clicked, so
        ' only the caption and the code tell the entries apart.
        _Ribbon.AddDropMenuItem(tmp, "Funde pro Jahr", 6003, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)
        _Ribbon.AddDropMenuItem(tmp, "Funde pro MTB", 6004, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)
        _Ribbon.AddDropMenuItem(tmp, "Funde pro MTBQ", 6005, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)
        _Ribbon.AddDropMenuItem(tmp, "Orogramm", 6006, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)

        _Ribbon.AddDropMenuItem(tmp, "Phänogramm (Monat)", 6008, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)
        _Ribbon.AddDropMenuItem(tmp, "Phänogramm (Dekade)", 6009, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)
        _Ribbon.AddDropMenuItem(tmp, "Phänogramm (Pentade)", 6010, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)

    End Sub

    ''' <summary>
    ''' Fills the statistics group with one drop-down per area (standard, Biber, Wolf, BirdBase).
    ''' Each drop-down is immediately followed by its own menu entries.
    ''' </summary>
    Private Sub Create_Auswertung_Statistik(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        Dim tmp As DevExpress.XtraBars.BarButtonItem

        tmp = _Ribbon.AddSmallDropDownButton(RibbonGroup, "Standard", 6055, 0, eIcons16.ListeStandard_16, eIcons32.ListeStandard_32,
                                       beschreibung:="Erstellt Standard Auswertungen.",
                                       ScreenTip:="Standard", keytip:="S")

        ' The standard entries are added in alphabetical order of their captions, which fixes
        ' their menu order. Their codes are not in sequence, so menu position says nothing about
        ' the code.
        _Ribbon.AddDropMenuItem(tmp, "Anzahlliste", 6069, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)
        _Ribbon.AddDropMenuItem(tmp, "Benutzer", 6015, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)
        _Ribbon.AddDropMenuItem(tmp, "Bestände in Gebieten", 6072, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)
        _Ribbon.AddDropMenuItem(tmp, "Biotopfrequenz", 6012, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)
        _Ribbon.AddDropMenuItem(tmp, "Gebietsliste", 6066, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)
        _Ribbon.AddDropMenuItem(tmp, "Rasterfrequenz", 6011, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)

        Dim tmp2 As DevExpress.XtraBars.BarButtonItem

        tmp2 = _Ribbon.AddSmallDropDownButton(RibbonGroup, "Biber", 6056, 0, eIcons16.ListeStandard_16, eIcons32.ListeStandard_32,
                                        beschreibung:="Erstellt Auswertungen zum Modul Biber.",
                                        ScreenTip:="Biber", keytip:="I")

        _Ribbon.AddDropMenuItem(tmp2, "Biberbestandserfassung", 6013, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)
        _Ribbon.AddDropMenuItem(tmp2, "Biberrevierliste", 6014, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)


        Dim tmp3 As DevExpress.XtraBars.BarButtonItem

        tmp3 = _Ribbon.AddSmallDropDownButton(RibbonGroup, "Wolf", 6057, 0, eIcons16.ListeStandard_16, eIcons32.ListeStandard_32,
                                        beschreibung:="Erstellt Auswertungen zum Modul Wolf.",
                                        ScreenTip:="Wolf", keytip:="W")


        _Ribbon.AddDropMenuItem(tmp3, "Nachweisarten", 6058, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)
        _Ribbon.AddDropMenuItem(tmp3, "Nutztierrisse", 6059, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)
        _Ribbon.AddDropMenuItem(tmp3, "Rasterliste", 6060, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)


        ' BirdBase uses a big drop button, so its parent is a BarSubItem rather than the
        ' BarButtonItem returned for the small drop-down buttons above.
        Dim tmp4 As DevExpress.XtraBars.BarSubItem

        tmp4 = _Ribbon.AddBigDropButton(RibbonGroup, "BirdBase", 6070, 0, eIcons16.ListeStandard_16, eIcons32.Biber_32,
                                       beschreibung:="Erstellt Auswertungen zum Modul BirdBase.",
                                       ScreenTip:="BirdBase", keytip:="V")

        _Ribbon.AddDropMenuItem(tmp4, "Beringer-Statistik", 6071, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)


    End Sub

    ''' <summary>
    ''' Builds the FFH group: two big drop buttons whose menus are generated from the species and
    ''' habitat-type tool enums, then three small buttons for changing parameters and stepping
    ''' between study areas.
    ''' </summary>
    Private Sub Create_Auswertung_FFH(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        Dim tmp As DevExpress.XtraBars.BarSubItem
        Dim tmpLRT As DevExpress.XtraBars.BarSubItem

        ' The FFH items pass eModule.FFHMonitoring where the other groups pass 0, which ties the whole FFH
        ' group to that module.
        tmp = _Ribbon.AddBigDropButton(RibbonGroup, "FFH" & vbNewLine & "Arten", 6081, eModule.FFHMonitoring, eIcons16.Diagramm_X_32, eIcons32.DiagrammX_32,
                                       beschreibung:="Wertet das FFH-Monitoring der Arten aus.",
                                       ScreenTip:="FFH-Monitoring: Arten", keytip:="FA")

        ' FFH-Arten Tools als Dropdown-Menüeinträge anhängen
        For Each t As eFFHAnalysisTool In [Enum].GetValues(GetType(eFFHAnalysisTool)).Cast(Of eFFHAnalysisTool)().OrderBy(Function(o) FFH_Analysis_Selector.ToolName(o))
            ' The enum values are sorted by their display name, so the menu is alphabetical while
            ' each entry's code is still 6100 plus the enum value. For example, a tool with value
            ' 3 gets 6103 wherever it lands in the menu. These codes stay apart from the LRT range
            ' starting at 6130 only while the species enum values remain below 30.
            _Ribbon.AddDropMenuItem(tmp, FFH_Analysis_Selector.ToolName(t), 6100 + CInt(t), eModule.FFHMonitoring,
                                          beschreibung:=FFH_Analysis_Selector.ToolDescription(t),
                                          Item_Clicked:=Menu_Clicked)
        Next

        tmpLRT = _Ribbon.AddBigDropButton(RibbonGroup, "FFH" & vbNewLine & "LRT", 6082, eModule.FFHMonitoring, eIcons16.Diagramm_X_LRT_32, eIcons32.DiagrammX_LRT_32,
                                          beschreibung:="Wertet das FFH-Monitoring der Lebensraumtypen aus.",
                                          ScreenTip:="FFH-Monitoring: LRT", keytip:="FL")
        ' FFH-LRT Tools als Dropdown-Menüeinträge anhängen
        For Each t As eFFHLRTAnalysisTool In [Enum].GetValues(GetType(eFFHLRTAnalysisTool)).Cast(Of eFFHLRTAnalysisTool)().OrderBy(Function(o) FFHLRT_Analysis_Selector.ToolName(o))
            ' Uses the same scheme for habitat types with base 6130, so an enum value of 2 yields
            ' 6132. Captions and descriptions come from FFHLRT_Analysis_Selector, so adding an
            ' enum value adds a menu entry without further changes here.
            _Ribbon.AddDropMenuItem(tmpLRT, FFHLRT_Analysis_Selector.ToolName(t), 6130 + CInt(t), eModule.FFHMonitoring,
                                    beschreibung:=FFHLRT_Analysis_Selector.ToolDescription(t),
                                    Item_Clicked:=Menu_Clicked)
        Next

        ' Both drop buttons are kept in fields of the partial class, so other members can reach
        ' them after the group has been built.
        _Auswertung_FFHArten = tmp
        _Auswertung_FFHLRT = tmpLRT

        ' The parameter button and the two navigation buttons are plain small buttons tied to
        ' eModule.FFHMonitoring like the drop buttons. Each has a two-letter key tip starting with
        ' F, matching FA and FL above.
        _Ribbon.AddSmallButton(RibbonGroup, "Parameter ändern", 6083, eModule.FFHMonitoring,
                               eIcons16.Settings_16, eIcons32.Parameter_32,
                               beschreibung:="Öffnet die Einstellungen der angezeigten FFH-Auswertung erneut und wertet neu aus.",
                               ScreenTip:="Parameter ändern", keyTip:="FP",
                               Item_Clicked:=Menu_Clicked)

        _Ribbon.AddSmallButton(RibbonGroup, "Voriges UG", 6084, eModule.FFHMonitoring,
                               eIcons16.arrow_previous_16, eIcons32.AVTs_previous_32,
                               beschreibung:="Zeigt im Bewertungsverlauf das vorige Untersuchungsgebiet.",
                               ScreenTip:="Voriges Untersuchungsgebiet", keyTip:="FV",
                               Item_Clicked:=Menu_Clicked)

        _Ribbon.AddSmallButton(RibbonGroup, "Nächstes UG", 6085, eModule.FFHMonitoring,
                               eIcons16.arrow_forward_16, eIcons32.AVTs_forward_32,
                               beschreibung:="Zeigt im Bewertungsverlauf das nächste Untersuchungsgebiet.",
                               ScreenTip:="Nächstes Untersuchungsgebiet", keyTip:="FN",
                               Item_Clicked:=Menu_Clicked)


    End Sub

    ''' <summary>
    ''' Builds the save and print group. The save button is always added; the remaining controls
    ''' depend on the application type.
    ''' </summary>
    Private Sub Create_Auswertung_SpeichernDrucken(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Auswertung" & vbNewLine & "speichern", 6016, 0, eIcons16.DiagrammSpeichern_32, eIcons32.DiagrammSpeichern_32,
                             beschreibung:="Speichert die aktuelle Auswertung als Bilddatei (bei Diagrammen) bzw. als Microsoft Excel-Datei (bei tabellarischen Ergebnissen).",
                             ScreenTip:="Auswertung speichern", keytip:="S",
                             Item_Clicked:=Menu_Clicked)

        ' This check relies on the numeric order of eAppType. FileArchiv itself and any type with
        ' a lower value get only the save button, without the data-series export and the print
        ' menu.
        If cAppType > eAppType.FileArchiv Then
            _Ribbon.AddBigButton(RibbonGroup, "Datenreihen" & vbNewLine & "speichern", 6063, 0, eIcons16.Excel_32, eIcons32.liamtypes_32,
                                 beschreibung:="Speichert die aktuellen Datenreihen als Microsoft Excel-Datei.",
                                 ScreenTip:="Datenreihen speichern", keytip:="D",
                                 Item_Clicked:=Menu_Clicked)


            Dim tmp As DevExpress.XtraBars.BarSubItem
            ' The print menu lists printing, preview and printer settings in that order, while
            ' their codes run 6050, 6052, 6051, so menu position and code do not follow each
            ' other.
            tmp = _Ribbon.AddBigDropButton(RibbonGroup, "Drucken", 6049, 0, eIcons16.Drucken_32, eIcons32.Drucken_32,
                                           beschreibung:="Druckt das Diagramm auf einem Drucker aus.",
                                           ScreenTip:="Drucken", keytip:="R")

            _Ribbon.AddDropMenuItem(tmp, "Auswertung drucken", 6050, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)
            _Ribbon.AddDropMenuItem(tmp, "Druckvorschau", 6052, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)
            _Ribbon.AddDropMenuItem(tmp, "Druckereinstellungen", 6051, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)

        End If

    End Sub

    ''' <summary>
    ''' Builds the data-check group: a button for merging errors per record, a drop button for the
    ''' two report variants, and two buttons for the correction list.
    ''' </summary>
    Private Sub Create_Auswertung_Datenpruefung(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Fehler" & vbNewLine & "zusammenfassen", 6073, 0, eIcons16.unused_16, eIcons32.zusammenfassen_32,
                             beschreibung:="Fasst die Fehler je Datensatz in einer Zeile zusammen. Ausgeschaltet steht jeder Fehler in einer eigenen Zeile.",
                             ScreenTip:="Fehler zusammenfassen", keytip:="F",
                             Item_Clicked:=Menu_Clicked)


        Dim tmp As DevExpress.XtraBars.BarSubItem
        ' Unlike the other calls, this one passes description, screen tip, shortcut, key tip,
        ' visibility and a final flag positionally, so their order must match the helper's
        ' parameter list. Keys.None means no shortcut key is assigned.
        tmp = _Ribbon.AddBigDropButton(RibbonGroup, "Prüfbericht" & vbNewLine & "erstellen", 6074, 0, eIcons16.PDFBericht_16, eIcons32.Drucken_32,
                                       "Erstellt einen Prüfbericht für die aktuelle Datenprüfung.",
                                       "Prüfbericht erstellen", Keys.None, "B",
                                       DevExpress.XtraBars.BarItemVisibility.Always, False)

        ' Both report entries pass a module value of 0 and the PDF icon explicitly, unlike the
        ' plain menu entries elsewhere in this file.
        _Ribbon.AddDropMenuItem(tmp, "Prüfbericht (Kurz)", 6077, 0, eIcons16.PDFBericht_16, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)
        _Ribbon.AddDropMenuItem(tmp, "Prüfbericht (Details)", 6078, 0, eIcons16.PDFBericht_16, beschreibung:="", KeyTip:="", Item_Clicked:=Menu_Clicked)

        _Ribbon.AddSmallButton(RibbonGroup, "In Korrekturliste eintragen", 6075, 0, eIcons16.import_16, eIcons32.eintragen_32,
                               beschreibung:="In Korrekturliste eintragen",
                               ScreenTip:="In Korrekturliste eintragen", keyTip:="K",
                               Item_Clicked:=Menu_Clicked)

        ' The key tips K and C keep the two correction-list buttons distinct; F and B are already
        ' used in this group.
        _Ribbon.AddSmallButton(RibbonGroup, "Korrekturliste leeren", 6076, 0, eIcons16.clear_16, eIcons32.Korrekturliste_32,
                               beschreibung:="Korrekturliste leeren",
                               ScreenTip:="Korrekturliste leeren", keyTip:="C",
                               Item_Clicked:=Menu_Clicked)

    End Sub

#End Region

End Class
