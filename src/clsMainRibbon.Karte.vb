' Builds the ribbon controls for map export and evaluations. Each Create_ method takes one ribbon
' page group and fills it with buttons and drop-down menus through the shared _Ribbon helper.
' Every clickable entry passes Menu_Clicked together with a numeric id, while drop-down containers
' pass Nothing for the handler and only hold their entries. Part of the map-type group is added
' only when cAppType is greater than 200. The methods keep no state of their own and are private,
' so they must be called from elsewhere in clsMainRibbon.
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports DevExpress.XtraBars

Partial Public Class clsMainRibbon

#Region "Kartenexport"

    ''' <summary>
    ''' Fills the map-type group with a large drop button for the grid width of the find-point map.
    ''' When cAppType is above 200 it also adds three small drop-downs for count, period and
    ''' evidence maps. Example: with cAppType 150 the grid menu gets four entries (Punktgenau,
    ''' 1/4-MTB, Quadrant, MTB) and nothing else; with 250 it gets seven entries plus the three
    ''' drop-downs.
    ''' </summary>
    Private Sub Create_Karte_Kartentyp(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        ' Menu_Drop is a BarSubItem because AddBigDropButton returns that type, while
        ' AddSmallDropDownButton returns a BarButtonItem; AddDropMenuItem is called with both
        ' kinds of parent in this file.
        Dim Menu_Drop As BarSubItem
        Dim Anzahl_Drop As BarButtonItem
        Dim Zeitraum_Drop As BarButtonItem
        Dim Nachweis_Drop As BarButtonItem


        ' The container itself passes Nothing as handler and carries id 5501; only the entries
        ' added below are wired to Menu_Clicked. The vbNewLine splits the big caption over two
        ' lines, while the later single-line string repeats it without the break.
        Menu_Drop = _Ribbon.AddBigDropButton(RibbonGroup, "Fundpunktkarte" & vbNewLine & "Rasterweite", 5501, 0, eIcons16._NULL, eIcons32.Grid_System, "Wählt die Rasterweite für die Kartendarstellung.", "Rasterweite", Keys.None, "R", BarItemVisibility.Always, True, Nothing, False)

        ' Grid-width entry ids run from 5507 to 5513 in menu order. For cAppType of 200 or less,
        ' 5508 to 5510 are never created, so the ids present are 5507, 5511, 5512 and 5513.
        _Ribbon.AddDropMenuItem(Menu_Drop, "Punktgenau", 5507, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        ' Only adds the three finer grid widths; the coarser ones below are added in every case.
        If (cAppType > 200) Then
            _Ribbon.AddDropMenuItem(Menu_Drop, "1/256-MTB", 5508, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(Menu_Drop, "1/64-MTB", 5509, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(Menu_Drop, "1/16-MTB", 5510, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        End If
        _Ribbon.AddDropMenuItem(Menu_Drop, "1/4-MTB", 5511, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu_Drop, "Quadrant (MTB/4)", 5512, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu_Drop, "MTB", 5513, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        ' The condition is tested a second time instead of extending the first block. This keeps
        ' 1/4-MTB, Quadrant and MTB after the finer widths in the menu, in both the short and the
        ' long variant.
        If (cAppType > 200) Then
            ' Anzahl_Drop, Zeitraum_Drop and Nachweis_Drop are assigned and used only inside this
            ' branch. The one-letter strings passed by the controls of this method (R, N, Z, W)
            ' all differ; new controls here should keep them distinct.
            Anzahl_Drop = _Ribbon.AddSmallDropDownButton(RibbonGroup, "Anzahlkarten", 5002, 0, eIcons16._NULL, eIcons32._NULL, "Wählt den Typ der Anzahlkarte.", "Anzahlkarten", Keys.None, "N", BarItemVisibility.Always, True, Nothing)
            _Ribbon.AddDropMenuItem(Anzahl_Drop, "Arten pro MTB", 5514, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(Anzahl_Drop, "Arten pro MTBQ", 5515, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(Anzahl_Drop, "Beobachtungen pro MTB", 5516, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(Anzahl_Drop, "Beobachtungen pro MTBQ", 5517, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            ' Period-map entries continue the id series at 5518 to 5521, directly after the
            ' count-map entries 5514 to 5517.
            Zeitraum_Drop = _Ribbon.AddSmallDropDownButton(RibbonGroup, "Zeitraumkarten", 5003, 0, eIcons16._NULL, eIcons32._NULL, "Wählt den Typ der Zeitraumkarte.", "Zeitraumkarten", Keys.None, "Z", BarItemVisibility.Always, True, Nothing)
            _Ribbon.AddDropMenuItem(Zeitraum_Drop, "MTB", 5518, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(Zeitraum_Drop, "MTBQ", 5519, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(Zeitraum_Drop, "MTB farbig", 5520, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(Zeitraum_Drop, "MTBQ farbig", 5521, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            ' Evidence-map entries take 5522 to 5524, which closes the contiguous 5514 to 5524
            ' range used by the three cAppType-dependent drop-downs.
            Nachweis_Drop = _Ribbon.AddSmallDropDownButton(RibbonGroup, "Nachweissicherheit", 5006, 0, eIcons16._NULL, eIcons32._NULL, "Wählt den Typ der Nachweissicherheitskarte.", "Nachweissicherheit", Keys.None, "W", BarItemVisibility.Always, True, Nothing)
            _Ribbon.AddDropMenuItem(Nachweis_Drop, "Genau", 5522, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(Nachweis_Drop, "MTBQ", 5523, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(Nachweis_Drop, "MTB", 5524, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        End If
    End Sub

    ''' <summary>
    ''' Fills the design group with drop-downs for point size and point colour, then two buttons
    ''' that sit directly in the group and not in a menu: a small Farbverlauf button and a big
    ''' TK25-Gitter button. Nothing here depends on cAppType, so every call adds the same controls.
    ''' </summary>
    Private Sub Create_Karte_Gestaltung(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        Dim Menu_Drop As BarButtonItem
        Dim Color_Drop As BarButtonItem


        ' Here Menu_Drop is a BarButtonItem because the size menu comes from
        ' AddSmallDropDownButton, unlike the BarSubItem grid menu in Create_Karte_Kartentyp.
        Menu_Drop = _Ribbon.AddSmallDropDownButton(RibbonGroup, "Fundpunktgröße", 5004, 0, eIcons16._NULL, eIcons32._NULL, "Legt die Größe der Fundpunkte fest.", "Fundpunktgröße", Keys.None, "G", BarItemVisibility.Always, True, Nothing)
        ' Each size entry id is 5600 plus its pixel count, for example 8 Pixel gives 5608 and 50
        ' Pixel gives 5650. A new size that follows the pattern, such as 30 Pixel, would get 5630.
        _Ribbon.AddDropMenuItem(Menu_Drop, "8 Pixel", 5608, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu_Drop, "10 Pixel", 5610, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu_Drop, "12 Pixel", 5612, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu_Drop, "14 Pixel", 5614, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu_Drop, "16 Pixel", 5616, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu_Drop, "18 Pixel", 5618, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu_Drop, "20 Pixel", 5620, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu_Drop, "24 Pixel", 5624, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu_Drop, "28 Pixel", 5628, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu_Drop, "32 Pixel", 5632, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu_Drop, "36 Pixel", 5636, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu_Drop, "40 Pixel", 5640, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu_Drop, "44 Pixel", 5644, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu_Drop, "50 Pixel", 5650, 0, eIcons16._NULL, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

        Color_Drop = _Ribbon.AddSmallDropDownButton(RibbonGroup, "Fundpunktfarbe", 5005, 0, eIcons16._NULL, eIcons32._NULL, "Legt die Farbe der Fundpunkte fest.", "Fundpunktfarbe", Keys.None, "F", BarItemVisibility.Always, True, Nothing)
        ' Colour entries are listed in display order, not id order: Hellblau (5702) comes before
        ' Blau (5701), and 5706, 5708 and 5712 are not used. Each entry pairs its id with a
        ' palette icon, so reordering the menu means moving the whole call and not just the
        ' caption.
        _Ribbon.AddDropMenuItem(Color_Drop, "Hellblau", 5702, 0, eIcons16.ColorPalette1101, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Color_Drop, "Blau", 5701, 0, eIcons16.ColorPalette1001, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Color_Drop, "Sachsen-Grün", 5714, 0, eIcons16.ColorPalette2001, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Color_Drop, "Grün", 5709, 0, eIcons16.ColorPalette1401, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Color_Drop, "Orange", 5707, 0, eIcons16.ColorPalette1501, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Color_Drop, "Hellrot", 5704, 0, eIcons16.ColorPalette1901, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Color_Drop, "Rot", 5703, 0, eIcons16.ColorPalette1601, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Color_Drop, "Violett", 5705, 0, eIcons16.ColorPalette1701, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Color_Drop, "Grau", 5711, 0, eIcons16.ColorPalette1801, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Color_Drop, "Dunkelgrau", 5710, 0, eIcons16.ColorPalette1301, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Color_Drop, "Schwarz", 5713, 0, eIcons16.ColorPalette1201, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

        ' Farbverlauf (5751) and TK25-Gitter (5750) are wired straight to Menu_Clicked, with no
        ' container between them and the group.
        _Ribbon.AddSmallButton(RibbonGroup, "Farbverlauf", 5751, 0, eIcons16._NULL, eIcons32._NULL, "Fundpunkte mit Farbverlauf darstellen.", "Farbverlauf", Keys.None, "V", BarItemVisibility.Always, True, Menu_Clicked, False)

        _Ribbon.AddBigButton(RibbonGroup, "TK25-Gitter", 5750, 0, eIcons16.Tool7168, eIcons32.Grid_25, "Blendet das TK25-Gitter ein oder aus.", "TK25-Gitter", Keys.None, "T", BarItemVisibility.Always, True, Menu_Clicked, True)
    End Sub

    ''' <summary>
    ''' Adds a single save button. Its id 5752 differs from the save button in
    ''' Create_ExportMap_Tools (5910) even though caption, icons and description match, so the two
    ''' can still be told apart by id.
    ''' </summary>
    Private Sub Create_Karte_Tools(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Karte" & vbNewLine & "speichern", 5752, 0, eIcons16.Save7054, eIcons32.Save_32, "Speichert die aktuelle Karte als Bilddatei.", "Karte speichern", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

#End Region
#Region "Auswertung"
    ''' <summary>
    ''' Adds two big buttons that differ only in scope: 5901 works on the filtered observations and
    ''' 5902 on the whole database. Their one-letter strings F and D are distinct within this
    ''' method.
    ''' </summary>
    Private Sub Create_ExportMap_KarteErstellen(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Aus gefilterten" & vbNewLine & "Beobachtungen", 5901, 0, eIcons16.FindAndReplace7558, eIcons32.Printer_Page_32, "Erstellt eine Karte mit einer Kartenvorlage für den gefilterten Datenbestand.", "Aus gefilterten Beobachtungen", Keys.None, "F", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Aus gesamter" & vbNewLine & "Datenbank", 5902, 0, eIcons16.FindAndReplace7557, eIcons32.Printer_Page_1_32, "Erstellt eine Karte mit einer Kartenvorlage für die gesamte Datenbank.", "Aus gesamter Datenbank", Keys.None, "D", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub


    ''' <summary>
    ''' Adds the tool buttons for template-based maps in a fixed order: save, open the template
    ''' folder, add a template from an XML file, create one and edit one. Their ids are consecutive
    ''' from 5910 to 5914 in that same order.
    ''' </summary>
    Private Sub Create_ExportMap_Tools(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

        _Ribbon.AddBigButton(RibbonGroup, "Karte" & vbNewLine & "speichern", 5910, 0, eIcons16.Save7054, eIcons32.Save_32, "Speichert die aktuelle Karte als Bilddatei.", "Karte speichern", Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Kartenvorlagen" & vbNewLine & "öffnen", 5911, 0, eIcons16.Folder7217, eIcons32.Folder_Horizontal_32, "Öffnet den Ordner für die MultiBaseCS Kartenvorlagen.", "Kartenvorlagen öffnen", Keys.None, "O", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Kartenvorlage" & vbNewLine & "hinzufügen", 5912, 0, eIcons16.Add7285, eIcons32.Add_32, "Dialog um eine Kartenvorlage aus einer XML-Datei hinzuzufügen.", "Kartenvorlage hinzufügen", Keys.None, "H", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Kartenvorlage" & vbNewLine & "erstellen", 5913, 0, eIcons16.New7602, eIcons32.Page_32, "Assistent um eine neue Kartenvorlage zu erstellen.", "Kartenvorlage erstellen", Keys.None, "E", BarItemVisibility.Always, True, Menu_Clicked, False)
        _Ribbon.AddBigButton(RibbonGroup, "Kartenvorlage" & vbNewLine & "bearbeiten", 5914, 0, eIcons16.Document7601, eIcons32.Document_32, "Assistent um eine vorhandene Kartenvorlage zu bearbeiten.", "Kartenvorlage bearbeiten", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub
    ''' <summary>
    ''' Fills the evaluation group with a grouped species list, a Rasterliste drop button with two
    ''' entries, and three further big buttons. Menu_Drop is again a BarSubItem because it comes
    ''' from AddBigDropButton.
    ''' </summary>
    Private Sub Create_Auswertung_Auswertungen(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        Dim Menu_Drop As BarSubItem

        _Ribbon.AddBigButton(RibbonGroup, "Gruppierte" & vbNewLine & "Artenliste", 6002, 0, eIcons16._NULL, eIcons32.Selection_List_32, "Erstellt eine gruppierte Artenliste.", "Gruppierte Artenliste", Keys.None, "G", BarItemVisibility.Always, True, Menu_Clicked, False)
        ' The drop button has id 6054 and no handler of its own. Its two entries below are listed
        ' with 6080 before 6079, so the plain list shows above the per-year variant.
        Menu_Drop = _Ribbon.AddBigDropButton(RibbonGroup, "Rasterliste", 6054, 0, eIcons16._NULL, eIcons32.Selection_List_32, "Erstellt eine Rasterliste.", "Rasterliste", Keys.None, "R", BarItemVisibility.Always, True, Nothing, False)

        _Ribbon.AddDropMenuItem(Menu_Drop, "Rasterliste", 6080, 0, eIcons16.Form7085, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(Menu_Drop, "Rasterliste (pro Jahr)", 6079, 0, eIcons16.Form7085, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

        ' Stands apart from the 6002 list button by id 6001, although it is added after it.
        _Ribbon.AddBigButton(RibbonGroup, "BatBase" & vbNewLine & "Auswertungen", 6001, 0, eIcons16._NULL, eIcons32.Queries_Sticky_Note_32, "Erstellt verschiedene BatBase-Auswertungen.", "BatBase-Auswertungen", Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked, False)

        ' The displayed caption says Beobachtungen prüfen, while the single-line string passed
        ' later is Daten prüfen; the two texts are not kept in sync by this code.
        _Ribbon.AddBigButton(RibbonGroup, "Beobachtungen" & vbNewLine & "prüfen", 6061, 0, eIcons16.CheckBox7146, eIcons32.Validate_32, "Prüft den ausgewählten Datenbestand nach definierten Kriterien.", "Daten prüfen", Keys.None, "P", BarItemVisibility.Always, True, Menu_Clicked, False)

        ' Uses id 6062, directly after the check button's 6061, and T as its one-letter string,
        ' which stays distinct from G, R, B and P within this method.
        _Ribbon.AddBigButton(RibbonGroup, "Spaltenbreiten" & vbNewLine & "anpassen", 6062, 0, eIcons16._NULL, eIcons32.Square__32, "Passt die Spaltenbreiten automatisch an deren Inhalt an.", "Spaltenbreiten anpassen", Keys.None, "T", BarItemVisibility.Always, True, Menu_Clicked, False)

    End Sub

#End Region

End Class
