' Builds the contents of the ribbon groups for the import page and the observation list page. Each
' Create_ method receives an existing RibbonPageGroup and fills it through the shared _Ribbon
' helper with big buttons, small buttons and drop-down menus. Every item passes Me.Menu_Clicked as
' its handler except two drop-down parents, Benutzerschemas and Ansicht, which pass Nothing. Each
' item carries its own numeric value, and all values in this file are distinct. Which items appear
' depends on cAppType and, in the filter group, on cAppEdition. Both fields must hold their final
' values before these methods run, because the choice is made only once, when each item is added.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports DevExpress.XtraBars

Partial Public Class clsMainRibbon


#Region "Import"

    ''' <summary>
    ''' Fills the general import group with two file-based import buttons, then the Online-Portale
    ''' and Fremdformate drop-downs, and, for app types ranked above Sammler, an XML-Importe
    ''' drop-down. The local barSub is reused for each drop-down, so every AddDropMenuItem call
    ''' attaches to whichever drop-down was created most recently. Moving a menu-item line past the
    ''' next AddBigDropButton call would put that item into the wrong menu.
    ''' </summary>
    Private Sub Create_Import_Importe(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        Me._Ribbon.AddBigButton(RibbonGroup, "Universal" & vbCrLf & "Import", 9532, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.Durchsuchen, NORNERIO.Standard.RessourcenFiles.eIcons32.UniImport, "Importiert Beobachtungen aus einer Datei (*.shp, *.xlsx, *.ods, *.mdb, *.accdb).", "Universalimport", Keys.None, "U", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        ' Unlike its neighbours, this button passes an empty key tip.
        Me._Ribbon.AddBigButton(RibbonGroup, "Excel-Import" & vbCrLf & "BatBase", 9512, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.Importieren, NORNERIO.Standard.RessourcenFiles.eIcons32.ExcelImage, _
            "Startet den Import von Beringungen und Wiederfunden aus einer Microsoft Excel Import-Vorlage.", "BatBase-Import", Keys.None, "", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        ' The drop-down button itself is also given Menu_Clicked. The six portal entries below
        ' attach to the BarSubItem it returns.
        Dim barSub As BarSubItem = Me._Ribbon.AddBigDropButton(RibbonGroup, "Online" & vbCrLf & "Portale", 9560, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.Onlinesuche, NORNERIO.Standard.RessourcenFiles.eIcons32.Onlinesuche, _
            "Importieren Sie aus Online-Portalen.", "Online-Portale", Keys.None, "O", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        Me._Ribbon.AddDropMenuItem(barSub, "Artenfinder", 9538, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.Artenfinder, "Import aus dem Portal Artenfinder.", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        Me._Ribbon.AddDropMenuItem(barSub, "MultiBaseCS Cloud", 9533, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.Cloud, "Import aus der MultiBaseCS Cloud.", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        Me._Ribbon.AddDropMenuItem(barSub, "Insekten-Portale", 9524, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.Insekten, "Import aus einem der KBS Insekten-Portale.", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        Me._Ribbon.AddDropMenuItem(barSub, "naturgucker.de", 9522, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.Naturgucker, "Import aus dem Portal naturgucker.de.", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        Me._Ribbon.AddDropMenuItem(barSub, "ornitho.de", 9523, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.Ornitho, "Import aus dem Portal ornitho.de.", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        ' WerBeo is the only portal entry that passes eIcons16.None instead of a portal icon.
        Me._Ribbon.AddDropMenuItem(barSub, "WerBeo", 9534, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None, "Import aus dem Portal WerBeo.", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)

        ' Reassigning barSub here closes the portal menu, so every AddDropMenuItem call from now
        ' on goes into Fremdformate.
        barSub = Me._Ribbon.AddBigDropButton(RibbonGroup, "Fremdformate", 9562, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.ImportFremdformate, NORNERIO.Standard.RessourcenFiles.eIcons32.ImportPane, "Importieren Sie Fremdformate.",
                                    "Fremdformate", Keys.None, "F", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        Me._Ribbon.AddDropMenuItem(barSub, "Bilder", 9516, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.Bild, "Bilder mit Geo-Tags importieren.", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)

        ' Biofliege needs an exact match with Fledermausarten, unlike the ranking test a few lines
        ' below.
        If Me.cAppType = clsEnums.eAppType.Fledermausarten Then
            Me._Ribbon.AddDropMenuItem(barSub, "Biofliege", 9536, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None, "Daten aus der Datenbank Biofliege importieren.", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        End If
        ' The > test relies on the numeric order of the eAppType members. Any type whose value
        ' exceeds Sammler gets the Darwin Core entry, while Sammler itself and any lower value do
        ' not.
        If Me.cAppType > clsEnums.eAppType.Sammler Then
            Me._Ribbon.AddDropMenuItem(barSub, "Darwin Core-Archiv", 9537, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.FolderOpen, "Daten aus einem Darwin Core-Archiv importieren.", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        End If
        ' The single-line If works the same as the block form used for Biofliege and adds
        ' Fischarten-Kataster only for Fledermausarten.
        If Me.cAppType = clsEnums.eAppType.Fledermausarten Then Me._Ribbon.AddDropMenuItem(barSub, "Fischarten-Kataster", 9517, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None, "Daten des Fischarten-Katasters importieren.", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        ' InsectIS and WinArt pass True as the third boolean argument, where every other menu item
        ' in this file passes False. Keep that value when copying either line.
        Me._Ribbon.AddDropMenuItem(barSub, "InsectIS-Datenbank (Austauschformat)", 9518, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.Datenbank, "Daten aus dem InsectIS-Austauschformat importieren.", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Me.Menu_Clicked)
        Me._Ribbon.AddDropMenuItem(barSub, "MykIS-Datenbank (Austauschformat)", 9519, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.Datenbank, "Daten aus dem MykIS-Austauschformat importieren.", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        ' Worked case: with cAppType = Sammler, the Darwin Core test fails and neither
        ' Fledermausarten entry is added. The Fremdformate menu then ends up with exactly four
        ' entries: Bilder, InsectIS, MykIS and WinArt.
        Me._Ribbon.AddDropMenuItem(barSub, "WinArt-Datenbank", 9521, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.SQLserver, "WinArt-Datenbank importieren.", Keys.None, "", BarItemVisibility.Always, True, False, True, BarButtonStyle.Default, Me.Menu_Clicked)

        ' This is the same rank test as for Darwin Core. When it fails, the XML-Importe drop-down
        ' is never created and barSub keeps pointing at Fremdformate, which has no effect because
        ' no further items follow.
        If Me.cAppType > clsEnums.eAppType.Sammler Then
            barSub = Me._Ribbon.AddBigDropButton(RibbonGroup, "XML-Importe", 9561, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.XMLeditor, NORNERIO.Standard.RessourcenFiles.eIcons32.XMLEditor, "Öffnet das Menü mit weiteren XML-Importen.",
                                        "XML-Formate", Keys.None, "X", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
            ' Because this sits inside the rank test, XML-FFH-Monitoring needs cAppType both above
            ' Sammler and equal to Fledermausarten. If Fledermausarten did not rank above Sammler,
            ' this entry would never be added.
            If Me.cAppType = clsEnums.eAppType.Fledermausarten Then Me._Ribbon.AddDropMenuItem(barSub, "XML-FFH-Monitoring", 9535, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.XMLeditor, "FFH-Monitoring-Daten aus einer XML-Datei importieren.", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
            ' Unlike the Fremdformate items, these XML entries all share the XMLeditor icon.
            Me._Ribbon.AddDropMenuItem(barSub, "XML-FloraMV", 9526, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.XMLeditor, "FloraMV-Daten aus einer XML-Datei importieren.", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
            Me._Ribbon.AddDropMenuItem(barSub, "XML-FlorWin", 9527, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.XMLeditor, "FlorWin-Daten aus einer XML-Datei importieren.", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
            Me._Ribbon.AddDropMenuItem(barSub, "XML-Ornitho.de", 9528, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.XMLeditor, "Beobachtungen aus einer XML-Datei von ornitho.de importieren.", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        End If

    End Sub
    ''' <summary>
    ''' Fills the BirdBase import group with three standalone big buttons and no drop-downs or
    ''' app-type conditions. According to their tooltips, the Textbausteine and Brief.Ini imports
    ''' replace existing entries rather than merging with them.
    ''' </summary>
    Private Sub Create_Import_BirdBase(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        Me._Ribbon.AddBigButton(RibbonGroup, "Bewegungsdaten", 9514, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.ImportFremdformate, NORNERIO.Standard.RessourcenFiles.eIcons32.CSproImport, "Startet den Assistenten zum Import von SDF- und Euring-Dateien.", "Import von Bewegungsdaten", Keys.None, "B", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        Me._Ribbon.AddBigButton(RibbonGroup, "Textbausteine", 9539, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.XMLeditor, NORNERIO.Standard.RessourcenFiles.eIcons32.XMLEditor, "Importiert Textbausteine aus einer XML-Datei und ersetzt die vorhandenen Einträge der betroffenen Brieftypen.", "Import von Textbausteinen", Keys.None, "", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        Me._Ribbon.AddBigButton(RibbonGroup, "Brief.Ini", 9540, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.txt, NORNERIO.Standard.RessourcenFiles.eIcons32.Text, "Importiert eine BirdBase_Brief.ini-Datei und ersetzt damit die vorhandene Briefkonfiguration.", "Import der Brief.Ini", Keys.None, "", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
    End Sub
    ''' <summary>
    ''' Adds the folder views of the import workflow: Ungeprüft, Fehlerfrei, Fehlerhaft and
    ''' Importiert, bound to F5 through F8 in that order. Each tooltip title repeats its key in
    ''' brackets, so changing a Keys argument also means updating the matching title text.
    ''' </summary>
    Private Sub Create_Import_Verzeichnisse(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        ' Each folder button passes eIcons16.None and relies on its 32-pixel icon alone.
        Me._Ribbon.AddBigButton(RibbonGroup, "Ungeprüfte" & vbCrLf & "Dateien", 9541, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None,
                                NORNERIO.Standard.RessourcenFiles.eIcons32.UngeprueftDatei, "Zeigt Dateien im Ordner «Ungeprüft» an.", "Ungeprüfte Dateien (F5)", Keys.F5, "", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        Me._Ribbon.AddBigButton(RibbonGroup, "Geprüfte Dateien" & vbCrLf & "fehlerfrei", 9542, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None,
                                NORNERIO.Standard.RessourcenFiles.eIcons32.ImportUebernehmen, "Zeigt Dateien im Ordner «Fehlerfrei» an.", "Geprüfte Dateien, fehlerfrei (F6)", Keys.F6, "", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        Me._Ribbon.AddBigButton(RibbonGroup, "Geprüfte Dateien" & vbCrLf & "fehlerhaft", 9543, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None,
                                NORNERIO.Standard.RessourcenFiles.eIcons32.ImportAbbrechen, "Zeigt Dateien im Ordner «Fehlerhaft» an.", "Geprüfte Dateien, fehlerhaft (F7)", Keys.F7, "", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        Me._Ribbon.AddBigButton(RibbonGroup, "Importierte" & vbCrLf & "Dateien", 9544, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None,
                                NORNERIO.Standard.RessourcenFiles.eIcons32.ImportAbschluss, "Zeigt Dateien im Ordner «Importiert» an.", "Importierte Dateien (F8)", Keys.F8, "", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Adds the actions on files selected in the folder views: check, import and open the file
    ''' path. All three are added unconditionally, with no shortcut key and no key tip.
    ''' </summary>
    Private Sub Create_Import_Aktionen(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        Me._Ribbon.AddBigButton(RibbonGroup, "Ausgewählte Dateien" & vbCrLf & "prüfen", 9545, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.DateiPruefen, NORNERIO.Standard.RessourcenFiles.eIcons32.DateiPruefen, "Führt für die ausgewählten Dateien eine Fehlerprüfung durch.", "Ausgewählte Dateien prüfen", Keys.None, "", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        Me._Ribbon.AddBigButton(RibbonGroup, "Importieren", 9546, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.ImportabschlussSpeichern, NORNERIO.Standard.RessourcenFiles.eIcons32.Importieren, "Importiert die ausgewählten Dateien.", "Importieren", Keys.None, "", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        Me._Ribbon.AddBigButton(RibbonGroup, "Dateipfad" & vbCrLf & "öffnen", 9547, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.ExploreOrdner, NORNERIO.Standard.RessourcenFiles.eIcons32.ExploreFolder, "Öffnet den Dateipfad der ausgewählten Datei.", "Dateipfad öffnen", Keys.None, "", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
    End Sub
#End Region


#Region "Liste"
    ''' <summary>
    ''' Adds the edit, delete and refresh buttons for the observation list, with key tips B, L and
    ''' A. None of them depends on app type or edition.
    ''' </summary>
    Private Sub Create_Liste_Aktionen(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        Me._Ribbon.AddBigButton(RibbonGroup, "Beobachtung" & vbCrLf & "bearbeiten", 5011, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.ObjektBearbeiten, NORNERIO.Standard.RessourcenFiles.eIcons32.Buchbearbeiten, "Öffnet die ausgewählte Beobachtung zur Bearbeitung.", "Beobachtung bearbeiten", Keys.None, "B", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        Me._Ribbon.AddBigButton(RibbonGroup, "Beobachtung" & vbCrLf & "löschen", 5012, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.Objektloeschen, NORNERIO.Standard.RessourcenFiles.eIcons32.ObjektLoeschen, "Löscht die ausgewählte Beobachtung.", "Beobachtung löschen", Keys.None, "L", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        Me._Ribbon.AddBigButton(RibbonGroup, "Aktualisieren", 5013, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None, NORNERIO.Standard.RessourcenFiles.eIcons32.Refresh, "Aktualisiert die Liste.", "Aktualisieren", Keys.None, "A", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
    End Sub

    ''' <summary>
    ''' Fills the tool group of the list page. Only the grouped species list is restricted by app
    ''' type; the other items are added for every type. The key tips G, S, F, U, K and W are all
    ''' distinct within this group.
    ''' </summary>
    Private Sub Create_Liste_Tools(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        If Me.cAppType > clsEnums.eAppType.Sammler Then
            Me._Ribbon.AddBigButton(RibbonGroup, "Gruppierte" & vbCrLf & "Artenliste", 5018, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None, NORNERIO.Standard.RessourcenFiles.eIcons32.GruppierteArtenliste, "Erstellt eine gruppierte Artenliste.", "Gruppierte Artenliste", Keys.None, "G", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        End If
        ' Artensteckbrief and Fundort anzeigen use AddSmallButton, but they still pass both a 16-
        ' and a 32-pixel icon like the big buttons.
        Me._Ribbon.AddSmallButton(RibbonGroup, "Artensteckbrief", 5014, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.Artsteckbrief, NORNERIO.Standard.RessourcenFiles.eIcons32.Artsteckbrief, "Zeigt für die ausgewählte Art den Artensteckbrief an.", "Artensteckbrief", Keys.None, "S", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        Me._Ribbon.AddSmallButton(RibbonGroup, "Fundort anzeigen", 5015, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.Fundortanzeigen, NORNERIO.Standard.RessourcenFiles.eIcons32.FundortAnzeigen, "Zeigt den Fundort der aktuellen Beobachtung in der Karte an.", "Fundort anzeigen", Keys.None, "F", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        ' AddSmallDropDownButton returns a BarButtonItem rather than a BarSubItem and is passed
        ' Nothing as its handler, so the button itself is not wired to Menu_Clicked. Only the
        ' three schema entries below, 5186 to 5188, are wired, and all of them have empty tooltip
        ' text.
        Dim barButton As BarButtonItem = Me._Ribbon.AddSmallDropDownButton(RibbonGroup, "Benutzerschemas", 5185, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.Spalten, NORNERIO.Standard.RessourcenFiles.eIcons32.Spalten, "Benutzerdefinierte Spaltenkonfigurationen verwalten.", "Benutzerschemas", Keys.None, "U", BarItemVisibility.Always, True, Nothing)
        Me._Ribbon.AddDropMenuItem(barButton, "Schema laden", 5186, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        Me._Ribbon.AddDropMenuItem(barButton, "Schema speichern", 5187, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        Me._Ribbon.AddDropMenuItem(barButton, "Schema löschen", 5188, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        Me._Ribbon.AddBigButton(RibbonGroup, "Spalten-" & vbCrLf & "konfiguration", 5016, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.Spalten, NORNERIO.Standard.RessourcenFiles.eIcons32.Spalten, "Öffnet die Spaltenkonfiguration.", "Spaltenkonfiguration", Keys.None, "K", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        ' The value 2017 lies outside the 50xx and 51xx ranges used by the other list buttons.
        ' Keep it unchanged when moving this line.
        Me._Ribbon.AddBigButton(RibbonGroup, "Spaltenbreiten" & vbCrLf & "anpassen", 2017, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None, NORNERIO.Standard.RessourcenFiles.eIcons32.SpaltenbreitenAnpassen, "Passt die Spaltenbreiten automatisch an deren Inhalt an.", "Spaltenbreiten anpassen", Keys.None, "W", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
    End Sub
    ''' <summary>
    ''' Fills the additional-field group with a visibility toggle and an Ansicht drop-down that
    ''' chooses which panel the additional-field area shows.
    ''' </summary>
    Private Sub Create_Liste_Zusatzfelder(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        ' barSub starts as Nothing and is assigned by AddBigDropButton two lines below, before any
        ' menu item uses it.
        Dim barSub As BarSubItem = Nothing
        Me._Ribbon.AddBigButton(RibbonGroup, "Sichtbarkeit", 5183, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.Zusatzfeld, NORNERIO.Standard.RessourcenFiles.eIcons32.Zusatzfelder, "Blendet den Bereich für Zusatzfelder ein oder aus.", "Zusatzfelder Sichtbarkeit", Keys.None, "S", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        ' Like Benutzerschemas, this drop-down passes Nothing instead of Me.Menu_Clicked, so only
        ' its nine view entries are wired to the handler. Their values run from 30601 to 30609 but
        ' are not added in numeric order: 30607 comes first and 30605 last. Keep this in mind when
        ' inserting a new entry.
        barSub = Me._Ribbon.AddBigDropButton(RibbonGroup, "Ansicht", 5195, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.Zentrierung, NORNERIO.Standard.RessourcenFiles.eIcons32.Platzierung, "Wählt die anzuzeigende Ansicht im Zusatzfelderbereich.", "Ansicht Zusatzfelder", Keys.None, "A", BarItemVisibility.Always, True, Nothing, False)
        Me._Ribbon.AddDropMenuItem(barSub, "Informationen zur Art", 30607, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        Me._Ribbon.AddDropMenuItem(barSub, "Informationen zur Beobachtung", 30608, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        Me._Ribbon.AddDropMenuItem(barSub, "Wetterdaten", 30609, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        Me._Ribbon.AddDropMenuItem(barSub, "Geographische Elemente", 30606, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        Me._Ribbon.AddDropMenuItem(barSub, "Weitere Eingabefelder", 30602, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        ' The Zusatzfelder entry shares its caption with the group topic, but it is an ordinary
        ' view entry like the others.
        Me._Ribbon.AddDropMenuItem(barSub, "Zusatzfelder", 30601, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        Me._Ribbon.AddDropMenuItem(barSub, "Korrekturliste", 30604, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        Me._Ribbon.AddDropMenuItem(barSub, "Bilder und Dokumente", 30603, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
        Me._Ribbon.AddDropMenuItem(barSub, "Karte", 30605, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.None, "", Keys.None, "", BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Me.Menu_Clicked)
    End Sub
    ''' <summary>
    ''' Fills the filter group. The two filter-row buttons are always added, while SQL-Filter and
    ''' Filter-Bereich depend on app type and edition.
    ''' </summary>
    Private Sub Create_Liste_Filteransicht(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        Me._Ribbon.AddSmallButton(RibbonGroup, "Filterzeile anzeigen", 5118, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.FilterView, NORNERIO.Standard.RessourcenFiles.eIcons32.Filterzeile, "Filterzeile der Liste anzeigen/ausblenden.", "Filterzeile anzeigen", Keys.None, "F", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        Me._Ribbon.AddSmallButton(RibbonGroup, "Filterzeile löschen", 5119, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.filterclear, NORNERIO.Standard.RessourcenFiles.eIcons32.FilterzeileLoeschen, "Löscht alle Einträge aus der Filterzeile und aktualisiert die Liste.", "Filterzeile löschen", Keys.None, "Z", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        ' The SQL-Filter toggle uses the same rank test as the import menus, so Sammler and
        ' lower-valued types never get it.
        If Me.cAppType > clsEnums.eAppType.Sammler Then Me._Ribbon.AddSmallButton(RibbonGroup, "SQL-Filter", 5121, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.sqlFilter, NORNERIO.Standard.RessourcenFiles.eIcons32.sqlfilter, "Eingabefeld zum Erstellen von benutzerdefinierten SQL-Statements anzeigen/ausblenden.", "SQL-Filter", Keys.None, "S", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        ' The edition check takes precedence over the app-type check. NaturschutzProBasic always
        ' gets Filter-Bereich as 5184. Any other edition gets the same caption as 5189 only when
        ' cAppType ranks above Sammler, and otherwise no Filter-Bereich button is added. For
        ' example, a NaturschutzProBasic installation with app type Sammler still gets the button
        ' as 5184.
        If Me.cAppEdition = clsEnums.eAppEdition.NaturschutzProBasic Then
            Me._Ribbon.AddBigButton(RibbonGroup, "Filter-Bereich", 5184, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.FilterBereich, NORNERIO.Standard.RessourcenFiles.eIcons32.FilterBereich, "Filter-Bereich anzeigen/ausblenden.", "Filter-Bereich", Keys.None, "B", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        ElseIf Me.cAppType > clsEnums.eAppType.Sammler Then
            ' This uses the same caption, icons, tooltip and key tip as the 5184 branch; only the
            ' numeric value differs between the two branches.
            Me._Ribbon.AddBigButton(RibbonGroup, "Filter-Bereich", 5189, 0, NORNERIO.Standard.RessourcenFiles.eIcons16.FilterBereich, NORNERIO.Standard.RessourcenFiles.eIcons32.FilterBereich, "Filter-Bereich anzeigen/ausblenden.", "Filter-Bereich", Keys.None, "B", BarItemVisibility.Always, True, Me.Menu_Clicked, False)
        End If

    End Sub

#End Region

End Class
