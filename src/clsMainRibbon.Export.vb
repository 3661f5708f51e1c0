' Builds the export groups of the main ribbon by filling RibbonPageGroup objects, handed in by the
' caller, with buttons and drop-down menus through the shared _Ribbon helper. Every clickable
' entry is wired to the same Menu_Clicked handler. The entries are told apart only by the caption,
' numeric argument, icons, texts and letter passed when each is created. The class-level cAppType
' decides which entries exist: some only for Basis, some for any value ordered above Basis, and
' some only for Professional. Apart from reading cAppType and calling _Ribbon, the methods keep no
' state of their own.
Imports NORNERIO.Standard
Imports NORNERIO.Standard.GIS
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports NORNERIO.MultiBaseCS.DAO
Imports NORNERIO.Standard.Forms
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.RessourcenFiles
Imports DevExpress.XtraBars

Partial Public Class clsMainRibbon
#Region " Namensaufbau-Verwaltung "
#Region " Fischkataster Fangprotokoll "

    ''' <summary>
    ''' Fills a group with five big buttons for catch records: search, new, discard changes, cancel
    ''' and save. All five are added regardless of cAppType, and their letters S, N, V, B and P are
    ''' distinct within the group. RibbonGroup is taken ByRef, but only items are added to it; the
    ''' reference itself is never replaced.
    ''' </summary>
    Private Sub Create_Fischkataster_Fangprotokoll(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "Fangprotokoll" & vbCrLf & "suchen", 9338, 0,
                                     eIcons16.Suchen, eIcons32.Suchen,
                                     "Sucht ein vorhandenes Fangprotokoll.",
                                     "Fangprotokoll suchen",
                                     Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked, False)

        _Ribbon.AddBigButton(RibbonGroup, "Neues" & vbCrLf & "Fangprotokoll", 9336, 0,
                                     eIcons16.NeuerDatensatz, eIcons32.NeuerDatensatz,
                                     "Erstellt ein neues Fangprotokoll.",
                                     "Neues Fangprotokoll erstellen",
                                     Keys.None, "N", BarItemVisibility.Always, True, Menu_Clicked, False)

        ' This button and the Abbrechen button below carry identical description text. Only the
        ' captions, titles, numbers (9335 and 9324), icons and letters distinguish the two.
        _Ribbon.AddBigButton(RibbonGroup, "Änderungen" & vbCrLf & "verwerfen", 9335, 0,
                                             eIcons16.AenderungenVerwerfen, eIcons32.AenderungenVerwerfen,
                                             "Verwirft die aktuellen Eingaben.",
                                             "Änderungen verwerfen",
                                             Keys.None, "V", BarItemVisibility.Always, True, Menu_Clicked, False)

        _Ribbon.AddBigButton(RibbonGroup, "Abbrechen", 9324, 0,
                                     eIcons16.Abbrechen, eIcons32.Abbrechen,
                                     "Verwirft die aktuellen Eingaben.",
                                     "Eingabe abbrechen",
                                     Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked, False)

        _Ribbon.AddBigButton(RibbonGroup, "Speichern", 9323, 0,
                                         eIcons16.Speichern, eIcons32.Speichern,
                                         "Speichert die eingegebenen Daten in der Datenbank.",
                                         "Beobachtung speichern",
                                         Keys.None, "P", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

#End Region

#Region " Export - Standard "

    ''' <summary>
    ''' Fills the standard export group. Two entries are always present, and the rest depend on
    ''' cAppType. Example: with Basis, the group holds MultiBaseCS Datenbank, Online-Speicher and
    ''' Bilder und Dokumente as three big buttons. With a value above Basis that is not
    ''' Professional, it holds the same first two big buttons, Excel and Access as big buttons, and
    ''' Bilder und Dokumente and Korrekturliste as small buttons, six entries in all.
    ''' </summary>
    Private Sub Create_Export_Standard(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        _Ribbon.AddBigButton(RibbonGroup, "MultiBaseCS" & vbCrLf & "Datenbank", 5201, 0,
                                     eIcons16.MultiBaseCS, eIcons32.MultiBaseCS,
                                     "Exportiert eine MultiBaseCS-Datenbank in das MultiBaseCS-Austauschformat.",
                                     "MultiBaseCS-Datenbank",
                                     Keys.None, "M", BarItemVisibility.Always, True, Menu_Clicked, False)

        ' The two MultiBaseCS entries are added before any edition check, so every value of
        ' cAppType gets them, and they come first in the call order.
        _Ribbon.AddBigButton(RibbonGroup, "MultiBaseCS" & vbCrLf & "Online-Speicher", 5202, 0,
                                     eIcons16.OnlineSpeicher, eIcons32.OnlineSpeicher,
                                     "Exportiert in den MultiBaseCS Online-Speicher.",
                                     "MultiBaseCS Online-Speicher",
                                     Keys.None, "O", BarItemVisibility.Always, True, Menu_Clicked, False)

        ' The Excel and Access exports exist only for values ordered above Basis; with Basis the
        ' whole block is skipped. Excel is the only button in this group that passes True as the
        ' last argument.
        If cAppType > clsEnums.eAppType.Basis Then
            _Ribbon.AddBigButton(RibbonGroup, "Excel-Datei", 5203, 0,
                                         eIcons16.Excel, eIcons32.Excel,
                                         "Exportiert eine Excel-Datei im XLSX-Format.",
                                         "Excel-Datei",
                                         Keys.None, "X", BarItemVisibility.Always, True, Menu_Clicked, True)

            _Ribbon.AddBigButton(RibbonGroup, "Access" & vbCrLf & "Datenbank", 5206, 0,
                                             eIcons16.AccessDB, eIcons32.AccessDB,
                                             "Exportiert eine Access-Datenbank im MDB-Format.",
                                             "Access-Datenbank",
                                             Keys.None, "A", BarItemVisibility.Always, True, Menu_Clicked, False)
        End If

        ' This single-line If adds the Herausgabe-Assistent small button only when cAppType equals
        ' Professional exactly, not for every value above Basis.
        If cAppType = clsEnums.eAppType.Professional Then _Ribbon.AddSmallButton(RibbonGroup, "Herausgabe-Assistent", 5204, 0,
                                     eIcons16.DokumenteExport, eIcons32.DokumenteExport,
                                     "Startet den Herausgabeassistent zum dialoggestützten Export von Beobachtungsdaten.",
                                     "Herausgabeassistent starten",
                                     Keys.None, "H", BarItemVisibility.Always, True, Menu_Clicked, False)


        ' Bilder und Dokumente is added in both branches with the same number 5205, texts and
        ' letter B; only the button size differs. Exactly one of the two calls runs: a big button
        ' for Basis, a small one otherwise.
        If cAppType = clsEnums.eAppType.Basis Then
            _Ribbon.AddBigButton(RibbonGroup, "Bilder und Dokumente", 5205, 0,
                                             eIcons16.DokumenteExport, eIcons32.DokumenteExport,
                                             "Exportiert vorhandene Bilder und Dokumente.",
                                             "Bilder und Dokumente",
                                             Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked, False)
        Else
            _Ribbon.AddSmallButton(RibbonGroup, "Bilder und Dokumente", 5205, 0,
                                             eIcons16.DokumenteExport, eIcons32.DokumenteExport,
                                             "Exportiert vorhandene Bilder und Dokumente.",
                                             "Bilder und Dokumente",
                                             Keys.None, "B", BarItemVisibility.Always, True, Menu_Clicked, False)
        End If

        ' Korrekturliste follows the same above-Basis rule as Excel and Access, but it is added
        ' last, after Bilder und Dokumente, and as a small button.
        If cAppType > clsEnums.eAppType.Basis Then _Ribbon.AddSmallButton(RibbonGroup, "Korrekturliste", 5207, 0,
                                                                          eIcons16.Korrekturliste, eIcons32.Korrekturliste,
                                                                          "Exportiert die nicht abgeschlossenen Korrektureinträge aus der aktuellen Datenbank.",
                                                                          "Korrekturliste",
                                                                          Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

#End Region

#Region " Export - BatBase "

    ''' <summary>
    ''' Builds one big drop-down button and attaches four menu entries to it. Nothing in this method
    ''' depends on cAppType.
    ''' </summary>
    Private Sub Create_Export_BatBase(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        ' The parent passes 0 and Nothing where clickable entries pass a number and Menu_Clicked,
        ' so the parent gets no click handler here. Only its child items, which receive the
        ' returned BarSubItem, are wired to Menu_Clicked, which means the parent must exist before
        ' they are added.
        Dim ParentItem As DevExpress.XtraBars.BarSubItem = _Ribbon.AddBigDropButton(RibbonGroup, "BatBase" & vbCrLf & "Exporte", 0, 0,
                                                                                    eIcons16.DokumenteExport, eIcons32.DokumenteExport,
                                                                                    "Exportieren Sie BatBase Daten.", "BatBase-Exporte",
                                                                                    Keys.None, "B", BarItemVisibility.Always, True, Nothing, False)

        ' Child items pass empty strings in both text positions and for the letter, unlike the big
        ' buttons, which carry descriptions. The parent holds the only description for the whole
        ' menu.
        _Ribbon.AddDropMenuItem(ParentItem, "Shape-Datei", 5230, 0, eIcons16.SATZ, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(ParentItem, "Mark-Datei", 5231, 0, eIcons16.Datei, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(ParentItem, "CSV-Datei", 5233, 0, eIcons16.Datei, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        ' The entries are added in this order, so Auswertungsdatenbank (5232) follows CSV-Datei
        ' (5233) even though its number is lower. The numbers do not follow menu position.
        _Ribbon.AddDropMenuItem(ParentItem, "Auswertungsdatenbank", 5232, 0, eIcons16.AccessDB, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
    End Sub

#End Region

#Region " Export - Geodaten "

    ''' <summary>
    ''' Adds three small buttons and two big buttons for shape and GeoPackage exports, none of them
    ''' dependent on cAppType.
    ''' </summary>
    Private Sub Create_Export_Geodaten(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        ' The small buttons here pass Nothing where the big buttons pass an eIcons32 value. All
        ' three reuse the SATZ icon and differ only in caption, number, texts and letter.
        _Ribbon.AddSmallButton(RibbonGroup, "Transponierte Liste", 5221, 0,
                                     eIcons16.SATZ, Nothing,
                                     "Exportiert eine ESRI Shape-Datei als transponierte Liste für Beobachtungsorte und jahresbezogene Fundinformationen.",
                                     "Shape-Datei",
                                     Keys.None, "T", BarItemVisibility.Always, True, Menu_Clicked, False)

        _Ribbon.AddSmallButton(RibbonGroup, "Raster-Shape-Datei", 5222, 0,
                                     eIcons16.SATZ, Nothing,
                                     "Exportiert eine Raster-Shape-Datei als ESRI Shape-Datei nach bestimmten Kriterien.",
                                     "Raster-Shape-Datei",
                                     Keys.None, "R", BarItemVisibility.Always, True, Menu_Clicked, False)

        _Ribbon.AddSmallButton(RibbonGroup, "Verbreitungsgebiet", 5223, 0,
                                     eIcons16.SATZ, Nothing,
                                     "Exportiert ein Verbreitungsgebiet als ESRI Shape-Datei vom Typ «Polygon».",
                                     "Verbreitungsgebiet",
                                     Keys.None, "V", BarItemVisibility.Always, True, Menu_Clicked, False)

        ' The two big buttons are added after the three small ones, and their numbers (5220 and
        ' 5217) are lower than those of the small ones.
        _Ribbon.AddBigButton(RibbonGroup, "Shape-" & vbCrLf & "Datei", 5220, 0,
                                     eIcons16.SATZ, eIcons32.SATZ,
                                     "Exportiert eine ESRI Shape-Datei vom Typ «Punkt».",
                                     "Shape-Datei",
                                     Keys.None, "S", BarItemVisibility.Always, True, Menu_Clicked, False)

        _Ribbon.AddBigButton(RibbonGroup, "Geo-" & vbCrLf & "Package", 5217, 0,
                                     eIcons16.GeoPackage, eIcons32.GeoPackage,
                                     "Exportiert Beobachtungen in einen Punkt-Layer einer GeoPackage-Datei.",
                                     "Geo-Package",
                                     Keys.None, "G", BarItemVisibility.Always, True, Menu_Clicked, False)
    End Sub

#End Region

#Region " Export - GeoXML "

    ''' <summary>
    ''' Adds the geodata XML exports. KML is offered for Basis and for every value above it, but its
    ''' button size depends on cAppType; GML and GPX exist only above Basis. The two If blocks
    ''' exclude each other because one tests equality with Basis and the other tests greater than
    ''' Basis. A value ordered below Basis would match neither and leave the group empty.
    ''' </summary>
    Private Sub Create_Export_GeoXML(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        If cAppType = clsEnums.eAppType.Basis Then
            ' With Basis, the KML button is the only entry in this group and is added as a big
            ' button.
            _Ribbon.AddBigButton(RibbonGroup, "KML-Datei", 5240, 0,
                                                eIcons16.MapExport, eIcons32.MapExport,
                                                "Startet den Export als KML-Datei. Dieses Format kann mit dem Programm Google Earth geöffnet werden.",
                                                "Export als KML-Datei",
                                                Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked, True)
        End If

        If cAppType > clsEnums.eAppType.Basis Then
            ' Uses the same number 5240, texts, letter K and trailing True as the Basis variant
            ' above; only the button size differs.
            _Ribbon.AddSmallButton(RibbonGroup, "KML-Datei", 5240, 0,
                                             eIcons16.MapExport, eIcons32.MapExport,
                                             "Startet den Export als KML-Datei. Dieses Format kann mit dem Programm Google Earth geöffnet werden.",
                                             "Export als KML-Datei",
                                             Keys.None, "K", BarItemVisibility.Always, True, Menu_Clicked, True)

            ' GML and GPX share the generic Export icon pair and differ in caption, number, texts
            ' and letter (G and X).
            _Ribbon.AddSmallButton(RibbonGroup, "GML-Datei", 5241, 0,
                                             eIcons16.Export, eIcons32.Export,
                                             "Startet den Export als GML-Datei.",
                                             "Export als GML-Datei",
                                             Keys.None, "G", BarItemVisibility.Always, True, Menu_Clicked, False)

            _Ribbon.AddSmallButton(RibbonGroup, "GPX-Datei", 5242, 0,
                                             eIcons16.Export, eIcons32.Export,
                                             "Startet den Export als GPX-Datei.",
                                             "Export als GPX-Datei",
                                             Keys.None, "X", BarItemVisibility.Always, True, Menu_Clicked, False)
        End If
    End Sub

#End Region

#Region " Export - Exporte "

    ''' <summary>
    ''' Builds up to four drop-down buttons. Online Portale is always added; Fremdformate, XML
    ''' Exporte and FFH Exporte are added only above Basis, and six extra FFH entries are reserved
    ''' for Professional. Each drop-down parent passes Nothing as its handler, and its children are
    ''' attached through the BarSubItem it returns, so each parent is created before its items.
    ''' </summary>
    Private Sub Create_Export_Exporte(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        ' The parent's small icon is the WerBeo logo, the same one the WerBeo entry below uses,
        ' while its big icon is OnlinePortale.
        Dim ParentItem As DevExpress.XtraBars.BarSubItem = _Ribbon.AddBigDropButton(RibbonGroup, "Online" & vbCrLf & "Portale", 5280, 0,
                                                                                    eIcons16.werbeo_logo, eIcons32.OnlinePortale,
                                                                                    "Exportieren Sie zu Online-Portalen.", "Online-Portale",
                                                                                    Keys.None, "O", BarItemVisibility.Always, True, Nothing, False)
        ' The portal entries are listed alphabetically by caption, ignoring case, not by number.
        ' The coleokat.de entry passes Nothing instead of an icon.
        _Ribbon.AddDropMenuItem(ParentItem, "batlas.info", 5274, 0, eIcons16.batlas_logo, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(ParentItem, "coleokat.de (Eurocarabidae)", 5264, 0, Nothing, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(ParentItem, "Insekten-Portale", 5257, 0, eIcons16.InsektenPortale, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(ParentItem, "MultiBaseCS Cloud", 5267, 0, eIcons16.Cloud, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(ParentItem, "naturgucker.de", 5262, 0, eIcons16.naturgucker_logo, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(ParentItem, "ornitho.de", 5266, 0, eIcons16.ornitho_de_logo, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
        _Ribbon.AddDropMenuItem(ParentItem, "WerBeo", 5268, 0, eIcons16.werbeo_logo, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

        ' Everything from here to the end of the method, including the nested checks below, runs
        ' only for a value ordered above Basis. With Basis, the method ends after the Online
        ' Portale menu.
        If cAppType > clsEnums.eAppType.Basis Then
            Dim FremdformateItem As DevExpress.XtraBars.BarSubItem = _Ribbon.AddBigDropButton(RibbonGroup, "Fremd-" & vbCrLf & "formate", 5281, 0,
                                                                                              eIcons16.Datei, eIcons32.Datei,
                                                                                              "Exportieren Sie Fremdformate.", "Fremdformate",
                                                                                              Keys.None, "F", BarItemVisibility.Always, True, Nothing, False)
            ' Fremdformate receives four entries in this order: Bundeslandvorkommen, Darwin Core,
            ' InsectIS and MykIS. The three database formats use the AccessDB icon.
            _Ribbon.AddDropMenuItem(FremdformateItem, "Bundeslandvorkommen-Datenbank", 5212, 0, eIcons16.AccessDB, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

            If cAppType > clsEnums.eAppType.Basis Then
                _Ribbon.AddDropMenuItem(FremdformateItem, "Darwin Core-Archiv", 5224, 0, eIcons16.beh_Daten, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            End If

            _Ribbon.AddDropMenuItem(FremdformateItem, "InsectIS-Datenbank (Austauschformat)", 5210, 0, eIcons16.AccessDB, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
            _Ribbon.AddDropMenuItem(FremdformateItem, "MykIS-Datenbank (Austauschformat)", 5211, 0, eIcons16.AccessDB, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

            ' XML Exporte and FFH Exporte are created only here, after Fremdformate has been
            ' filled.
            If cAppType > clsEnums.eAppType.Basis Then
                Dim XMLItem As DevExpress.XtraBars.BarSubItem = _Ribbon.AddBigDropButton(RibbonGroup, "XML-" & vbCrLf &
                                                                                              "Exporte", 5282, 0,
                                                                                              eIcons16.Export, eIcons32.Export,
                                                                                              "Exportieren Sie weitere XML-Formate.", "XML-Formate",
                                                                                              Keys.None, "X", BarItemVisibility.Always, True, Nothing, False)
                ' All four XML entries reuse the Export icon and differ only in caption and
                ' number.
                _Ribbon.AddDropMenuItem(XMLItem, "XML-Datei", 5250, 0, eIcons16.Export, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
                _Ribbon.AddDropMenuItem(XMLItem, "XML-FloraMV", 5254, 0, eIcons16.Export, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
                _Ribbon.AddDropMenuItem(XMLItem, "XML-FlorWin", 5255, 0, eIcons16.Export, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
                _Ribbon.AddDropMenuItem(XMLItem, "XML-Habides-Plus", 5265, 0, eIcons16.Export, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

                ' FFH Exporte gets seven entries for every value above Basis and six more under
                ' the Professional check. That makes 13 entries with Professional and 7 for any
                ' other value above Basis.
                Dim FFHItem As DevExpress.XtraBars.BarSubItem = _Ribbon.AddBigDropButton(RibbonGroup, "FFH-" & vbCrLf &
                                                                                          "Exporte", 5283, 0,
                                                                                          eIcons16.FFHMonitoring, eIcons32.FFHMonitoring,
                                                                                          "Exportieren Sie FFH-Monitoring Daten in verschiedene Exportformate.", "FFH-Formate",
                                                                                          Keys.None, "H", BarItemVisibility.Always, True, Nothing, False)

                ' The Excel and CSV entries come first: Bewertungsdaten, Bewertungsmerkmale and
                ' Verbreitungsdaten, with the Arten and LRT variants side by side.
                _Ribbon.AddDropMenuItem(FFHItem, "Bewertungsdaten (Arten, Excel)", 5218, 0, eIcons16.Excel, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
                _Ribbon.AddDropMenuItem(FFHItem, "Bewertungsdaten (LRT, Excel)", 5219, 0, eIcons16.Excel, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
                _Ribbon.AddDropMenuItem(FFHItem, "Bewertungsmerkmale (Arten, CSV)", 5214, 0, eIcons16.csv_import, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
                _Ribbon.AddDropMenuItem(FFHItem, "Bewertungsmerkmale (LRT, CSV)", 5215, 0, eIcons16.csv_import, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
                _Ribbon.AddDropMenuItem(FFHItem, "FFH-Verbreitungsdaten (Arten, Excel)", 5216, 0, eIcons16.Excel, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
                ' PDF-Dateien (Arten) passes True as the third Boolean after the visibility
                ' argument, where its neighbours pass False. The same holds for 5275 and 5253,
                ' each the first entry of an Arten/LRT pair.
                _Ribbon.AddDropMenuItem(FFHItem, "PDF-Dateien (Arten)", 5225, 0, eIcons16.AdobeReader, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)
                _Ribbon.AddDropMenuItem(FFHItem, "PDF-Dateien (LRT)", 5226, 0, eIcons16.AdobeReader, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

                ' Only Professional reaches these six entries. For any other value above Basis,
                ' the FFH menu ends at PDF-Dateien (LRT).
                If cAppType = clsEnums.eAppType.Professional Then
                    _Ribbon.AddDropMenuItem(FFHItem, "Untersuchungsgebiete (Arten)", 5275, 0, eIcons16.Parameter, "", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)
                    _Ribbon.AddDropMenuItem(FFHItem, "Untersuchungsgebiete (LRT)", 5276, 0, eIcons16.Parameter, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
                    ' These two are the only entries in the file given a key combination. Keys.Alt
                    ' Or Keys.A merges the modifier flag and the key into one Keys value, giving
                    ' Alt+A here and Alt+L on the next line. Because they sit under the
                    ' Professional check, the combinations exist only for Professional.
                    _Ribbon.AddDropMenuItem(FFHItem, "XML-FFH-Monitoring (Arten)", 5253, 0, eIcons16.Export, "", Keys.Alt Or Keys.A, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Menu_Clicked)
                    _Ribbon.AddDropMenuItem(FFHItem, "XML-FFH-Monitoring (LRT)", 5269, 0, eIcons16.Export, "", Keys.Alt Or Keys.L, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
                    ' The Bulk variants follow the plain XML-FFH-Monitoring pair, again as an
                    ' Arten/LRT pair numbered 5272 and 5273.
                    _Ribbon.AddDropMenuItem(FFHItem, "XML-FFH-Monitoring (Arten, Bulk)", 5272, 0, eIcons16.Export, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)
                    _Ribbon.AddDropMenuItem(FFHItem, "XML-FFH-Monitoring (LRT, Bulk)", 5273, 0, eIcons16.Export, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

                End If
            End If
        End If

    End Sub

#End Region
#End Region
End Class
