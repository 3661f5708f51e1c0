' Enumerations of the program (nested in clsEnums, imported as NORNERIO.MultiBaseCS.BaseClasses.clsEnums).
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' A container only: it holds the shared GetEnumDescription and the nested enums and classes,
    ''' and its private constructor keeps it from being instantiated.
    ''' </summary>
    Public NotInheritable Class clsEnums

        Private Sub New()
        End Sub

        ''' <summary>The Description attribute of an enum member; without one, the member's name with blanks for underscores;
        ''' for a number that names no member, the number.</summary>
        Public Shared Function GetEnumDescription(Value As [Enum]) As String
            ' An unset [Enum] variable, or the extension called on Nothing, gives "" instead of
            ' failing.
            If Value Is Nothing Then Return ""
            ' Enum.GetName looks for the member with this value and gives Nothing when there is
            ' none. For example, CType(0, eUserGroup) has no member, since eUserGroup starts at
            ' Gast = 1.
            Dim sName As String = [Enum].GetName(Value.GetType(), Value)
            ' For a value without a member, ToString gives its digits: CType(0, eUserGroup) gives
            ' "0" and CType(999, eAddInType) gives "999".
            If sName Is Nothing Then Return Value.ToString()
            ' The name comes from GetName on the same type, so the field exists. The attributes
            ' sit on that field, not on the value.
            Dim oField = Value.GetType().GetField(sName)
            ' GetCustomAttribute gives Nothing when the member has no Description, which leads to
            ' the fallback below.
            Dim oAttr = CType(Attribute.GetCustomAttribute(oField, GetType(DescriptionAttribute)), DescriptionAttribute)
            ' Example: eAddInType.Bear gives "Monitoring Wolf: Bär" rather than "Bear".
            If oAttr IsNot Nothing Then Return oAttr.Description
            ' Example: eAddInType.BirdLife_International gives "BirdLife International". A name
            ' without an underscore, such as Biber, comes back unchanged.
            Return sName.Replace("_", " ")
        End Function

        ' Add-in (extension module) ids; stored as ID_AddIn. None = 0 = no add-in.
        Public Enum eAddInType As Integer
            [None] = 0
            ''' <summary>
            ''' Members without a Description, such as Abschussplan, DSFZ or Eurosolar_alt, show
            ''' through GetEnumDescription as their name with blanks for underscores, e.g.
            ''' "Eurosolar alt".
            ''' </summary>
            Abschussplan = 1
            AquaEis = 2
            <Description("BatBase")>
            BatBase = 3
            ''' <summary>
            ''' The wolf-monitoring add-ins carry English member names but German descriptions
            ''' sharing the prefix «Monitoring Wolf: », so their display texts differ from their
            ''' names.
            ''' </summary>
            <Description("Monitoring Wolf: Bär")>
            Bear = 4
            <Description("Monitoring Wolf: Bärenhöhle")>
            BearCave = 5
            <Description("Monitoring Wolf: Bär Genetik")>
            BearGenetik = 6
            <Description("Monitoring Wolf: Befunde")>
            Befunde = 7
            Biber = 8
            Biberkartierung = 9
            <Description("BirdBase")>
            BirdBase = 10
            BirdLife_International = 11
            BirdLife_Kartierung = 12
            Breeding_Bird_Atlas = 13
            <Description("Monitoring Wolf: Trittsiegel")>
            ClawTracks = 14
            <Description("Monitoring Wolf: DNA-Probe")>
            DNA_Probe = 15
            DSFZ = 16
            EGISORAddins = 17
            <Description("Monitoring Wolf: Einmessung")>
            Einmessung = 18
            Eurosolar = 19
            Eurosolar_alt = 20
            <Description("Monitoring Wolf: Fährtensuche DNA")>
            Faehrtensuche_DNA = 21
            <Description("Monitoring Wolf: Fehler LM")>
            FEHLER_LM = 22
            <Description("FFH-Monitoring")>
            FFHMonitoring = 23
            FFT_Spektrum = 24
            FFT_Spektrum_Monitoring = 25
            <Description("Fischkataster")>
            Fischkataster = 26
            Fischkataster_DragonFly = 27
            Fischkataster_EV = 28
            Fischkataster_Vorkommen = 29
            <Description("Monitoring Wolf: Fotos")>
            Fotos = 30
            <Description("Monitoring Wolf: Fund Riss")>
            Fund_Riss = 31
            <Description("Monitoring Wolf: Fund Sonstiges")>
            Fund_Sonstiges = 32
            Im_Export_Fremddaten = 33
            Initialwert = 34
            <Description("Monitoring Wolf: Luchs")>
            Lynx = 35
            <Description("Monitoring Wolf: Luchs Genetik")>
            LynxGenetik = 36
            <Description("Monitoring Wolf: Referenz 1./2. Stufe")>
            MonitoringRef_1_2_Stufe = 37
            ''' <summary>
            ''' Numbers follow the declaration except WolfMonitoring = 38, declared further down.
            ''' Only the number is stored, so the position of a member in the list has no effect.
            ''' </summary>
            <Description("Monitoring Wolf: BfS")>
            MonitoringWolfBFS = 39
            Nabu = 40
            Neobiota = 41
            <Description("Monitoring Wolf: Fischotter")>
            Otter = 42
            ''' <summary>
            ''' Otter (42) and Fischotter (71, further down) are separate ids, although Otter's
            ''' description reads «Monitoring Wolf: Fischotter».
            ''' </summary>
            <Description("Monitoring Wolf: Fischotter Losung")>
            Otter_Losung = 43
            Raster_Umrechnen = 44
            <Description("Monitoring Wolf: Restriktionsanalyse")>
            Restriktionsanalyse = 45
            Schwarzwild = 46
            <Description("Monitoring Wolf: Sonstige Information")>
            Sonstige_Information = 47
            Splitten_TK_Q = 48
            Statistik_Karte_Erstellen = 49
            StopppBirdStrike = 50
            SäeMoor = 51
            TK25 = 52
            <Description("Monitoring Wolf: Todesfallmeldung")>
            Todesfallmeldung = 53
            <Description("Monitoring Wolf: Todesfallmeldung zurücknehmen")>
            Todesfallmeldung_zuruecknehmen = 54
            VLL_Uebertragen = 55
            WFS = 56
            <Description("Monitoring Wolf: Wildunfall")>
            Wildunfall = 57
            <Description("Monitoring Wolf: Wolf")>
            Wolf = 58
            <Description("Monitoring Wolf: Reproduktionskarte")>
            WolfBrutBerichtKarte = 59
            <Description("Monitoring Wolf: Fehler")>
            WolFEHLER = 60
            <Description("Monitoring Wolf: Merkmale")>
            WolfFeature = 61
            <Description("Monitoring Wolf: Wolf Genetik")>
            WolfGenetik = 62
            <Description("Monitoring Wolf: Linienkarte")>
            WolfKarteLine = 63
            ''' <summary>
            ''' Declared out of numeric order. With it, the values 0 to 76 are each used exactly
            ''' once.
            ''' </summary>
            <Description("Monitoring Wolf")>
            WolfMonitoring = 38
            <Description("Monitoring Wolf: Rudel")>
            WolfPack = 64
            <Description("Monitoring Wolf: Population")>
            WolfPopulation = 65
            <Description("Monitoring Wolf: Wolfsrudel")>
            Wolfrudel = 66
            ''' <summary>
            ''' WolfTK25 has no Description, so its display text is "WolfTK25", without the prefix
            ''' its neighbours show.
            ''' </summary>
            WolfTK25 = 67
            <Description("Monitoring Wolf: Literatur")>
            WolmonitoringLitteratur = 68
            WolsmonitoringData = 69
            Zugvögel = 70
            ' Further types chosen on the extensions panel (NavBarErweiterungen).
            Fischotter = 71
            ''' <summary>
            ''' These members continue the numbering from 71 to 76. A new member needs a number not
            ''' yet used, because ID_AddIn values already stored keep their number.
            ''' </summary>
            Fledermaeuse = 72
            Gewoelle = 73
            Grossvoegel = 74
            Haselmaeuse = 75
            AlleArten = 76
        End Enum

        ''' <summary>
        ''' Declared alphabetically but numbered in two runs: 0 to 11 for one group of members and
        ''' 12 to 32 for the rest. Each number from 0 to 32 is used once, and the next free value is
        ''' 33.
        ''' </summary>
        Public Enum eAnalysisType As Integer
            Anzahlliste = 12
            Benutzer = 13
            BeobachtungenLandesweitFFH_VergleichLand = 0
            BeobachtungenLandesweitFFH_VergleichRaumart = 1
            Beringer_Statistik = 14
            Bestaende_in_Gebieten = 15
            Biberbestandserfassung = 16
            Biberrevierliste = 17
            Biotopfrequenz = 18
            ExportArtenliste_pro_UG_WebExcel = 2
            ExportQuerungsliste_pro_TK25_WebExcel = 3
            ExportQuerungsliste_pro_UG_WebExcel = 4
            External_CheckData = 5
            Flaeche = 6
            Funde_pro_Jahr = 19
            Funde_pro_MTB = 20
            Funde_pro_MTBQ = 21
            Gebietsliste = 22
            Gesamtdeutschland = 7
            GruppierteArtenliste = 8
            Internal_CheckData = 9
            Orogramm = 23
            Phaenogramm_Dekade = 24
            Phaenogramm_Monat = 25
            Phaenogramm_Pentade = 26
            Queryexport_eigene_Abfrage = 10
            Rasterfrequenz = 27
            Rasterliste = 28
            Rasterliste_pro_Jahr = 29
            RegionGebiet = 11
            Wolf_Nachweisarten = 30
            Wolf_Nutztierrisse = 31
            Wolf_Rasterliste = 32
        End Enum

        ' The bat analyses of the BatBase assistant: each counts the BatBase records like the analysis of its name.
        Public Enum eAnalysisTypeBatBase As Integer
            ''' <summary>
            ''' Undefiniert = 0 is what a field of this type holds before it is set.
            ''' </summary>
            Undefiniert = 0
            Artenliste = 1
            ''' <summary>
            ''' Same-named members of eAnalysisType differ in number (Funde_pro_Jahr is 19 there, 2
            ''' here), so converting between the two enums has to go by name, not by number.
            ''' </summary>
            Funde_pro_Jahr = 2
            Phaenogramm_Monat = 3
            Gebietsliste = 4
        End Enum

        ' Product editions (no order is implied).
        Public Enum eAppEdition As Integer
            ''' <summary>
            ''' Numbered 0 to 14 in alphabetical order. aeAT = 0 is also the value of an unset
            ''' field, so 0 cannot tell "not set" from aeAT.
            ''' </summary>
            aeAT = 0
            BatBase = 1
            Bayern = 2
            BirdBase = 3
            BirdBaseFuerBeringer_Home = 4
            eStandard = 5
            Free = 6
            green = 7
            IKARUS = 8
            miniMUB = 9
            MultiBase = 10
            MultiBaseBirdBase = 11
            MultiBaseCSProX64 = 12
            NaturschutzProBasic = 13
            Vollversion = 14
        End Enum

        ' Ordered: callers compare with > (e.g. AppType > FrontendOberste = the full product, > 200 in the map panels).
        ' The program itself runs as MultiBaseCS = 300 (frmRibbon.vb cAppType), above every threshold and apart from
        ' Server/Enterprise/Terminal (the types whose licence frmRibbon.7 checks).
        Public Enum eAppType As Integer
            Öffentlich = 10
            ''' <summary>
            ''' The lowest member is Öffentlich = 10, so an unset field (0) lies below every member
            ''' and passes no &gt; test against any of them.
            ''' </summary>
            Viewer = 20
            Observer = 30
            Watch = 40
            Sammler = 50
            Arten = 60
            Fledermausarten = 70
            Home = 80
            Basis = 90
            Plugin = 100
            Auswertung = 110
            HauptBenutzer = 120
            Professional = 130
            Sysadmin = 140
            ''' <summary>
            ''' Example: AppType &gt; FrontendOberste is true for MultiBaseZentral (160) and every
            ''' higher member, and false for Sysadmin (140) and below.
            ''' </summary>
            FrontendOberste = 150
            MultiBaseZentral = 160
            MultiBase = 170
            ''' <summary>
            ''' Values rise in steps of 10 up to 170, then jump to 200. A test &gt; 200 therefore
            ''' excludes EditBase200 itself and includes BatBase (220) upward.
            ''' </summary>
            EditBase200 = 200
            BatBase = 220
            BirdBase = 230
            FileArchiv = 240
            Kernapp = 250
            MultiBaseCS = 300
            Server = 310
            Enterprise = 320
            Terminal = 330
            ActiveDirectory = 340
            Bayern = 350
            LU = 360
            ''' <summary>
            ''' Entwicklung = 900 is the highest value, above every other member in any &gt; or &lt;
            ''' comparison.
            ''' </summary>
            Entwicklung = 900
        End Enum

        ' How species are shown (ribbon ids 30301-30307 pick one).
        Public Enum eArtDisplayModus As Integer
            ''' <summary>
            ''' The first five members have no Description, so they display as "Art Deutsch", "Art
            ''' Subgenus", "Art Subgenus Autor", "Art wissenschaftlich" and "Art wissenschaftlich
            ''' Autor".
            ''' </summary>
            Art_Deutsch = 0
            Art_Subgenus = 1
            Art_Subgenus_Autor = 2
            Art_wissenschaftlich = 3
            Art_wissenschaftlich_Autor = 4
            <Description("Artenliste")>
            Artenliste = 5
            <Description("Artenliste Deutsch")>
            ArtenlisteDeutsch = 6
            <Description("Artenliste Deutsch/Lateinisch")>
            ArtenlisteDeutschLatein = 7
            <Description("Artenliste Deutsch/Lateinisch/Nummer")>
            ArtenlisteDeutschLateinNummer = 8
            <Description("Artenliste Indizierung")>
            ArtenlisteIndzierung = 9
            <Description("Artenliste Lateinisch")>
            ArtenlisteLatein = 10
            <Description("Artenliste Nummer")>
            ArtenlisteNummer = 11
            <Description("Deutsch")>
            Deutsch = 12
            <Description("Deutsch (Lateinisch)")>
            Deutsch_Lateinisch = 13
            ''' <summary>
            ''' "Deutscher Name" is also the description of eKategorie.Deutsch (202), and
            ''' "Wissenschaftlicher Name" below also that of eKategorie.Wissenschaftl_Name (201).
            ''' Looking a value up by its text therefore needs to know which enum is meant.
            ''' </summary>
            <Description("Deutscher Name")>
            Dtsch_Name = 14
            <Description("EU-Nummer")>
            EU_Nummer = 15
            <Description("Gruppiert")>
            Gruppiert = 16
            <Description("ID")>
            ID = 17
            <Description("ID und Deutsch")>
            IDDeutsch = 18
            <Description("Kurzform")>
            Kurzform = 19
            <Description("Kurzform Deutsch")>
            Kurzform_Dtsch = 20
            <Description("Lateinisch")>
            Lateinisch = 21
            <Description("Lateinisch (Deutsch)")>
            Lateinisch_Deutsch = 22
            <Description("Nur ID")>
            NurID = 23
            <Description("Standard")>
            Standard = 24
            <Description("Wissenschaftlicher Name")>
            Wiss_Name = 25
        End Enum

        Public Enum eBioGeogrRegion As Integer
            ''' <summary>
            ''' The only member is 0, so an unset field already reads as Kontinental.
            ''' </summary>
            Kontinental = 0
        End Enum

        ' Answer of clsApplication.Session_CanLogIn; CanLogin = 0 = login allowed.
        Public Enum eCanLoginStatus As Integer
            CanLogin = 0
            CurrentPendingImport = 1
            Exclusive = 2
        End Enum

        ' How frmConnection names the database: a database file, a back-end file, or a connection string.
        Public Enum eConnectionType As Integer
            ''' <summary>
            ''' DataBaseFile = 0 is the value of an unset connection type.
            ''' </summary>
            DataBaseFile = 0
            BackendFile = 1
            ConnectionString = 2
        End Enum

        Public Enum eCreateDataBaseType As Integer
            LocalDB = 0
            MSSQLServerDB = 1
        End Enum

        ' Which records an action works on: all entries of the list (its current filter), the selected ones,
        ' the whole database, or a map layer.
        Public Enum eDataSourceMode As Integer
            ''' <summary>
            ''' Liste_Alle_Eintraege = 0 is what an unset field of this type holds.
            ''' </summary>
            Liste_Alle_Eintraege = 0
            ausgewaehlteBeobachtungen = 1
            Datenbank = 2
            Layer = 3
        End Enum

        Public Enum eDataStatus As Integer
            ''' <summary>
            ''' Declaration order differs from the numbers: Deleted 0, Hidden 1, Missing 2, Exists
            ''' 3. A field that was never set therefore reads as Deleted, not Exists.
            ''' </summary>
            Deleted = 0
            Exists = 3
            Hidden = 1
            Missing = 2
        End Enum

        Public Enum eDiagrammTyp As Integer
            ebt2dWithLinesPoints = 0
            ebtBar3D = 1
            ebtLinesPoints = 2
            ebtStackedBar = 3
            ebtSteps = 4
            ebtStepsArea = 5
        End Enum

        Public Enum eExport_XML_Beobachtungen_Type As Integer
            ''' <summary>
            ''' Standard = 0 is declared last but is the value of an unset field.
            ''' </summary>
            FFH_Arten_Bulk = 1
            FFH_LRT_Bulk = 2
            FloraMV = 3
            FlorWin = 4
            HabidesPlus = 5
            Standard = 0
        End Enum

        Public Enum eExportTypes As Integer
            ''' <summary>
            ''' Declared alphabetically and numbered in two runs: 0 to 32 for the first set of
            ''' members, 33 to 68 for the others. Each number is used once, and the next free value
            ''' is 69.
            ''' </summary>
            Access_Observations = 33
            Auswertungsdatenbank_BatBase = 34
            Batlas = 35
            BilderUndDokumente = 36
            Bundeslandvorkommen = 37
            Coleokat = 38
            CSV_BatBase = 0
            CSV_BatBase_Stammdaten = 1
            CSV_BBNest = 2
            CSV_BirdBase = 3
            CSV_BirdBase_abhDaten = 4
            CSV_BirdBase_Eier = 5
            CSV_BirdBase_Stammdaten = 6
            CSV_Nest_Observations = 7
            CSV_WerbeoBBS = 8
            DarwinCore = 39
            eBirdBase_Stammdaten = 9
            Excel = 10
            Excel_BatBase_Observations = 11
            Excel_BirdBase_Observations = 12
            Excel_Insectis_Observations = 13
            Excel_Nest_Observations = 14
            Excel_Nest_Observations_New = 15
            Excel_Observations = 16
            ExcelTable = 17
            FELDORNI_Observations = 18
            FFH_Bewertungsdaten_Arten_Excel = 40
            FFH_Bewertungsdaten_LRT_Excel = 41
            FFH_Bewertungsmerkmale_Arten_CSV = 42
            FFH_Bewertungsmerkmale_LRT_CSV = 43
            FFH_PDF_Arten = 44
            FFH_PDF_LRT = 45
            FFH_Untersuchungsgebiete_Arten = 46
            FFH_Untersuchungsgebiete_LRT = 47
            FFH_Verbreitungsdaten_Arten_Excel = 48
            FTP_Insectis = 19
            GeoPackage = 49
            GML = 50
            GPX = 51
            Importvorlage_Access_Beobachtungen = 52
            Importvorlage_Excel_BatBase = 53
            Importvorlage_Excel_Beobachtungen = 54
            Importvorlage_Excel_Orte = 55
            InsectisObservationExcel = 20
            JSON_Bats_FS = 21
            JSON_Nest_Observations = 22
            JSON_Observations = 23
            KML = 56
            Korrekturliste = 57
            MariaDB_Nest_Observations = 24
            MariaDB_Observations = 25
            Mark_BatBase = 58
            MultiBaseCS = 26
            MultiBaseCS_Online = 59
            MultiBaseCSCloud = 60
            Naturgucker = 61
            Ornitho = 62
            Raster_Shape = 63
            Shape_BatBase = 64
            Shape_Observations = 27
            ShapeGIS = 28
            Sorter = 29
            Stammdaten_Datei = 65
            Stammdaten_Online = 66
            Transponierte_Liste = 67
            Verbreitungsgebiet = 68
            Werbeo = 30
            XML_Observations = 31
            XMLTable = 32
        End Enum

        ' Analysis tools of the FFH species ratings; ribbon id = 6100 + value (values below 30).
        Public Enum eFFHAnalysisTool As Integer
            ''' <summary>
            ''' Example: Bewertungsverlauf (0) belongs to ribbon id 6100 + 0 = 6100.
            ''' </summary>
            <Description("Bewertungsverlauf")>
            Bewertungsverlauf = 0
        End Enum

        Public Enum eFFHDataType As Integer
            KBSLRTDoubleDropDown = 0
            KBSLRTDoubleSlider = 1
            KBSLRTIntegerDropDown = 2
            KBSLRTIntegerSlider = 3
            KBSLRTMultiIDDropDown = 4
            KBSLRTMultiSelectEdit = 5
            KBSLRTTinyIntDropDown = 6
            KBSLRTTinyIntSlider = 7
            TDouble = 8
            TLong = 9
            TTinyInt = 10
        End Enum

        ' Analysis tools of the FFH habitat-type ratings; ribbon id = 6130 + value.
        Public Enum eFFHLRTAnalysisTool As Integer
            ''' <summary>
            ''' Example: Bewertungsverlauf (0) belongs to ribbon id 6130 + 0 = 6130, so it does not
            ''' collide with the species tool's 6100.
            ''' </summary>
            <Description("Bewertungsverlauf")>
            Bewertungsverlauf = 0
        End Enum

        Public Enum eFFHMode As Integer
            ''' <summary>
            ''' The single member is 0, so an unset mode already reads as Bewertung.
            ''' </summary>
            Bewertung = 0
        End Enum

        Public Enum eFilterEntity As Integer
            ''' <summary>
            ''' Member names with umlauts, such as Fledermäuse and Vögel, come back unchanged from
            ''' GetEnumDescription because they have no Description.
            ''' </summary>
            Beobachtungen = 0
            Fledermäuse = 1
            Fundpunkte = 2
            LS_Befahrung = 3
            Orte = 4
            Stammdaten = 5
            Vögel = 6
        End Enum

        ' Help topics of the online help.
        Public Enum eHelpContext As Integer
            ''' <summary>
            ''' Numbered 0 to 16 in alphabetical order. Without Descriptions, GetEnumDescription
            ''' gives e.g. "Briefe Module" or "Daten Importieren".
            ''' </summary>
            Briefe_Module = 0
            Daten_Importieren = 1
            Eingabe_Modul = 2
            FFHMonitoringPhysalis_Modul = 3
            FileManager_Modul = 4
            Gruppenansicht_Modul = 5
            Import_Modul = 6
            Import_Modul_BirdBase = 7
            Karten_Modul_MultiBaseCS = 8
            Kartenmodul_BatBase = 9
            Korrekturliste_Modul = 10
            Stammdaten_Modul = 11
            Start_Modul = 12
            WebTileKarten_Modul = 13
            XmlMetadaten_Tab = 14
            Zeilenbegrenzung = 15
            Zusatzmodule_Modul = 16
        End Enum

        Public Enum eImportResult As Integer
            ''' <summary>
            ''' eImportFailed = 0 is the value of an unset result, so a result that was never
            ''' assigned reads as failed.
            ''' </summary>
            eImportFailed = 0
            eImportNone = 1
            eImportSucceed = 2
        End Enum

        ' Import types (ID_Importtyp of tblImporte).
        Public Enum eImportTypes As Integer
            ''' <summary>
            ''' Numbered in two runs: 0 to 32 for the older members and 33 to 50 for those added
            ''' alphabetically among them. Each number is used once, and the next free value is 51.
            ''' </summary>
            Beobachtungen_erstellen = 0
            eImportTableToMultiBaseCS = 1
            eImportTypeARTeFACT_ARTeFACT_2018 = 2
            eImportTypeARTeFACTBW = 3
            eImportTypeARTeFACTNI = 4
            <Description("Artenfinder")>
            eImportTypeArtenfinder = 33
            eImportTypeArtenlisteSB = 5
            <Description("Bilder")>
            eImportTypeBilder = 34
            <Description("Bilder und Dokumente")>
            eImportTypeBilderUndDokumente = 35
            <Description("Biofliege")>
            eImportTypeBiofliege = 36
            <Description("Darwin Core-Archiv")>
            eImportTypeDarwinCore = 37
            eImportTypeDatei_MultiBaseCS = 6
            <Description("Excel-Import BatBase")>
            eImportTypeExcelBatBase = 38
            eImportTypeFadaTNL = 7
            eImportTypeFauna_BBodo = 8
            eImportTypeFauna_BW_1 = 9
            eImportTypeFaunaBB_EfE = 10
            eImportTypeFaunaBB_RL = 11
            eImportTypeFaunaMV_RL = 12
            eImportTypeFediOBSBB = 13
            eImportTypeFediOBSBB_MBDB = 14
            eImportTypeFFHMonitoringBB = 15
            eImportTypeFFHMonitoringBW = 16
            eImportTypeFFHMonitoringBY = 17
            eImportTypeFFHMonitoringNI = 18
            eImportTypeFFHMonitoringST = 19
            <Description("Fischarten-Kataster")>
            eImportTypeFischartenkataster = 39
            <Description("XML-FloraMV")>
            eImportTypeFloraMV = 20
            <Description("XML-FlorWin")>
            eImportTypeFlorWin = 21
            eImportTypeGeoDB = 22
            <Description("InsectIS-Datenbank (Austauschformat)")>
            eImportTypeInsectis = 23
            <Description("Insekten-Portale")>
            eImportTypeInsektenPortale = 40
            <Description("Korrekturliste")>
            eImportTypeKorrekturliste = 41
            <Description("MultiBaseCS Datenbank")>
            eImportTypeMBCS = 24
            eImportTypeMessdaten = 25
            ''' <summary>
            ''' Same description as eImportTypeMBCS (24), so GetEnumDescription gives "MultiBaseCS
            ''' Datenbank" for both 24 and 26, and the text alone cannot tell them apart.
            ''' </summary>
            <Description("MultiBaseCS Datenbank")>
            eImportTypeMultiBaseCS = 26
            <Description("Batch Import")>
            eImportTypeMultiBaseCS_list = 27
            <Description("MultiBaseCS Online-Speicher")>
            eImportTypeMultiBaseCS_Online = 42
            <Description("MultiBaseCS Cloud")>
            eImportTypeMultiBaseCSCloud = 43
            <Description("MykIS-Datenbank (Austauschformat)")>
            eImportTypeMykis = 44
            <Description("naturgucker.de")>
            eImportTypeNaturgucker = 45
            <Description("ornitho.de")>
            eImportTypeOrnitho = 46
            eImportTypePAST = 28
            <Description("Referenzlisten-Update")>
            eImportTypeReferenceListUpdate = 29
            <Description("WerBeo")>
            eImportTypeWerBeo = 47
            <Description("WinArt-Datenbank")>
            eImportTypeWinArt = 48
            <Description("Universal Import")>
            eImportTypeXLData = 30
            <Description("XML-FFH-Monitoring")>
            eImportTypeXMLFFHMonitoring = 49
            <Description("XML-Ornitho.de")>
            eImportTypeXMLOrnitho = 50
            eTest = 31
            <Description("Referenzlisten aktualisieren")>
            Referenzlisten = 32
        End Enum

        Public Enum eInterfaceTableType As Integer
            T_Beob = 0
        End Enum

        ' Species categories 1-7 (ids of tblKategorien; Strg+1..7 and the ids 2001-2007 / 2101-2107 follow them);
        ' 0 = all / none (a new group). Values from 101 and 201 are the captions of the species-search menus, not categories.
        Public Enum eKategorie As Integer
            ''' <summary>
            ''' Alle = 0 is also the value of an unset field. GetEnumDescription gives the German
            ''' texts, e.g. Voegel gives "Vögel".
            ''' </summary>
            <Description("Alle Kategorien")>
            Alle = 0
            <Description("Amphibien/Reptilien")>
            Amphibien_Reptilien = 1
            <Description("Fische")>
            Fische = 2
            <Description("Säugetiere")>
            Saeugetiere = 3
            <Description("Vögel")>
            Voegel = 4
            <Description("Wirbellose")>
            Wirbellose = 5
            <Description("Pflanzen")>
            Pflanzen = 6
            <Description("Pilze")>
            Pilze = 7
            <Description("Fledermäuse")>
            Fledermäuse = 101
            <Description("Biber")>
            Biber = 102
            <Description("Reptilien")>
            Reptilien = 103
            <Description("Amphibien")>
            Amphibien = 104
            <Description("Gefäßpflanzen/Moose")>
            GefäßpflanzenMoose = 105
            ''' <summary>
            ''' Shares its description with eArtDisplayModus.Wiss_Name, although the values differ
            ''' (201 here, 25 there).
            ''' </summary>
            <Description("Wissenschaftlicher Name")>
            Wissenschaftl_Name = 201
            <Description("Deutscher Name")>
            Deutsch = 202
            <Description("Nummer")>
            Nummer = 203
            <Description("Gruppe oder über Familie")>
            GruppeOderUeberFamilie = 204
            <Description("Familie")>
            Familie = 205
            <Description("Ordnung")>
            Ordnung = 206
            <Description("Klasse")>
            Klasse = 207
        End Enum

        Public Enum eKBSLRTGruppe As Integer
            Bemerkungen = 0
            LetzteKartierungAllgemein = 1
            LRTFläche = 2
        End Enum

        ' Status of a correction item (-1 in a filter = all), as the ribbon's filters 9251-9253 name them: «Offen» (0, the
        ' status a new item gets), «Bearbeitet», «Abgeschlossen».
        Public Enum eKorrekturElementStatus As Integer
            ''' <summary>
            ''' The -1 that a filter uses for "all" has no member here, so
            ''' GetEnumDescription(CType(-1, eKorrekturElementStatus)) gives "-1".
            ''' </summary>
            AbgelehntVomHauptbearbeiter = 0
            AbgelehntVomBearbeiter = 1
            Ueberarbeitet = 2
        End Enum

        Public Enum eLegendenPosition As Integer
            ''' <summary>
            ''' keine = 0 is the value of an unset position.
            ''' </summary>
            keine = 0
            links = 1
            oben = 2
            rechts = 3
            unten = 4
        End Enum

        Public Enum eLogEntryType As Integer
            Fehler = 0
        End Enum

        ' Map display of a point layer; every member > 0 (0 = Nothing = not set, frmRibbon.32).
        Public Enum eMapType As Integer
            ''' <summary>
            ''' 0 has no member, so GetEnumDescription of an unset map type gives "0".
            ''' </summary>
            Karteneditor = 1
            Katastermaps = 2
            MultiPoints = 3
            Rasterkarte = 4
            SpeciesPerSquare = 5
            StreetView = 6
            TimeSpanPerSquare = 7
            TimeSpanPerSquare_1 = 8
            TK25 = 9
            TK25_Kreise = 10
            ValuesPerSquare = 11
        End Enum

        ' Master-data tables the master-data module edits; boxed as the payload of NavBar actions.
        Public Enum eMasterData As Integer
            ''' <summary>
            ''' Numbered 0 to 112 in alphabetical order, with one gap noted at Verifikation.
            ''' </summary>
            ABD_Pirsch = 0
            Age = 1
            Aktionsgruppe = 2
            AliasTypes = 3
            Annotation_Referenz = 4
            Annotations = 5
            Art = 6
            Arten = 7
            Artenbaum = 8
            ArtListe = 9
            Atlas = 10
            BehaviourState = 11
            Benutzer = 12
            Beobachter = 13
            Bereich_Landkreis = 14
            BeringerStatus = 15
            BeringungsStatus_Einfach = 16
            BeringungsStatus_Mehrfach = 17
            BeringungsStatus_Ringserie_Mehrfach = 18
            Beringungszentralen = 19
            BeringungszentralenBatBase = 20
            Biotope = 21
            BiotopTypen = 22
            BiotopTypenRingserien = 23
            Brieftypen = 24
            BrutStatus_Mehrfach = 25
            CityOrLand = 26
            CustomSql = 27
            DatenbankHerkunft = 28
            EditGroup = 29
            FaunaFloraTree = 30
            FFH_BewertungsKriterienArt = 31
            FFH_BewertungsKriterienLrt = 32
            FFH_Lrt = 33
            FFH_Monitoring_Gebiete = 34
            FFH_Monitoring_Zustand = 35
            Fundquellen = 36
            FundStatus = 37
            FundUrsache = 38
            Fundzustand = 39
            Gattung = 40
            GebieteMecklenburgVorpommern = 41
            GeoEntity = 42
            Geometrietyp = 43
            Gewaesser = 44
            Habitate = 45
            Herkunft = 46
            Laichhabitat = 47
            Land = 48
            Literature = 49
            MapService = 50
            MapServiceWMTS = 51
            Museum = 52
            Nachbeobachter = 53
            Nachweistypen = 54
            Nistkasten = 55
            Ort = 56
            Ortsdetail = 57
            Ortsdetail_Referenz = 58
            Ortstyp = 59
            Ortstypen = 60
            Parameter = 61
            Qualitaet = 62
            QuartierTypen = 63
            Quelle = 64
            Rastertreffer = 65
            RefTabellen = 66
            RefTreffer = 67
            Regions = 68
            RegionType = 69
            Reproduction = 70
            RingerMaterial = 71
            Ringfarben = 72
            RingfarbenBatBase = 73
            Ringserien = 74
            RL_Gewässer = 75
            Rote_Liste = 76
            Sammlungen = 77
            Schutzstatus = 78
            Schwarzwild_Sprechmuster = 79
            Schwarzwild_Wildart = 80
            Sitecode_TKT = 81
            SitecodeFFH = 82
            SonderKennzeichen_Inhalt = 83
            SonderKennzeichen_Species = 84
            Sources = 85
            Species_AlleArten = 86
            Species_AmphibienReptilien = 87
            Species_Fische = 88
            Species_Pflanzen = 89
            Species_Pilze = 90
            Species_Saeugetiere = 91
            Species_Voegel = 92
            Species_Wirbellose = 93
            SpeciesGroups = 94
            SpeciesGroupsSpecial = 95
            SpeciesTree = 96
            Spezielle_Arten_Gruppen = 97
            SQLEditor = 98
            STAArten = 99
            STAUnterArtDerStammdaten = 100
            Suchfelder = 101
            TK25 = 102
            Toleranz = 103
            Typ_Mitarbeiter = 104
            Units = 105
            ''' <summary>
            ''' 106 has no member (Units is 105), so CType(106, eMasterData) names nothing and
            ''' displays as "106".
            ''' </summary>
            Verifikation = 107
            VerweisType_RingTo = 108
            Vorkommen_A_R = 109
            WorkTask = 110
            Zusatzdaten = 111
            Zustand = 112
        End Enum

        ' Ribbon item ids and navigation-bar actions (Integer: they travel in Tag and Id).
        ' NavBar_Aufgeklappt = 550 (the navigation-bar toggle), Kopieren_Beobachtung = 2203 («Beobachtung duplizieren»);
        ' the module view buttons lie from Ansichten = 39000 to Abfragegenerator = 39099 (clsMainRibbon.8 clears that range),
        ' the others from 40001 on; clsMainRibbon writes no literal id in 39000-41999.
        Public Enum eMenuConstants As Integer
            Abfrage_NachrichtEigenschaften = 40001
            Abfrage_NachrichtFreigabeAendern = 40002
            Abfrage_NachrichtLoeschen = 40003
            Abfrage_NachrichtOeffnen = 40004
            ''' <summary>
            ''' Abfragegenerator = 39099 is the top of the module-view range. Ansichten = 39000 is
            ''' its bottom.
            ''' </summary>
            Abfragegenerator = 39099
            Analyse_Erweiterungen_FrequenzspektrumAnalyse = 40006
            Analyse_Erweiterungen_Monitoring = 40007
            Ansichten = 39000
            Artensteckbrief = 40009
            Auswertungen = 39001
            BaseData_Autoren = 40011
            BaseData_Shapes_Bundeslaender = 40012
            BatBase = 39002
            BatBase_Eingabe_New_Beringung = 40014
            BatBase_Eingabe_New_Wiederfund = 40015
            BatBase_Literaturzitate = 40016
            Beobachtung_Bear_Eingabe = 40017
            Beobachtung_Bear_Hinzufuegen = 40018
            Beobachtung_BearCave_Eingabe = 40019
            Beobachtung_BearCave_Hinzufuegen = 40020
            Beobachtung_BearGenetik_Eingabe = 40021
            Beobachtung_BearGenetik_Hinzufuegen = 40022
            Beobachtung_JBA_Eingabe = 40023
            Beobachtung_JBA_Hinzufuegen = 40024
            Beobachtung_Lynx_Eingabe = 40025
            Beobachtung_Lynx_Genetik_Eingabe = 40026
            Beobachtung_Lynx_Genetik_Hinzufuegen = 40027
            Beobachtung_Lynx_Hinzufuegen = 40028
            Beobachtung_Otter_Eingabe = 40029
            Beobachtung_Otter_Hinzufuegen = 40030
            Beobachtung_Otter_Losung_Eingabe = 40031
            Beobachtung_Otter_Losung_Hinzufuegen = 40032
            Beobachtung_Wolf_Eingabe = 40033
            Beobachtung_Wolf_Hinzufuegen = 40034
            Beobachtung_WolfGenetik_Eingabe = 40035
            Beobachtung_WolfGenetik_Hinzufuegen = 40036
            Beobachtung_WolfPack_Eingabe = 40037
            Beobachtung_WolfPack_Hinzufuegen = 40038
            BeringungszentraleHiddensee = 40039
            BirdBase = 39003
            BriefeAnsicht = 39023
            BrowserAnsicht = 39004
            cmdAlleArten = 40047
            cmdBiber = 40048
            cmdFische = 40049
            cmdFischotter = 40050
            cmdFledermaeuse = 40051
            cmdGewoelle = 40052
            cmdGrossvoegel = 40053
            cmdHaselmaeuse = 40054
            EingabeAnsicht = 39005
            ErweiterungenkatalogAnsicht = 39006
            Etiketten = 39007
            ExplorerAnsicht = 39008
            FileManagerAnsicht = 39022
            Fischkataster = 39014
            Fischkataster_NeueAufnahme = 40061
            GebieteUndOrteAnsicht = 39016
            GruppeAnsicht = 39010
            ImporteAnsicht = 39024
            ImWebsiteBenutzerkonto = 40065
            ImWebsiteServicesUndExtras = 40066
            ImWebsiteUeberMultiBaseCS = 40067
            KarteAnsicht = 39011
            Kartenexport = 39019
            Kartieren_Erweiterungen_Auswertung_BreedingBirdAtlasUebertragen = 40070
            Kartieren_Erweiterungen_Auswertung_KilometerqudratTrennen = 40071
            Kartieren_Erweiterungen_Auswertung_RasterUmrechnen = 40072
            Kartieren_Erweiterungen_Auswertung_StatistikKarteErstellen = 40073
            Kartieren_Erweiterungen_Auswertung_VLLuebertragen = 40074
            Kopieren_Beobachtung = 2203
            Korrekturliste = 39015
            ''' <summary>
            ''' LetzteDatenbank1_ and LetzteDatenbank2_ (39025, 39026) also lie inside 39000 to
            ''' 39099, so any test on that range includes them.
            ''' </summary>
            LetzteDatenbank1_ = 39025
            LetzteDatenbank2_ = 39026
            ListeAnsicht = 39012
            MANAGE_Age = 40079
            MANAGE_AliasType = 40080
            MANAGE_AllSpeciesInAllGroups = 40081
            MANAGE_AmphibiaReptilia = 40082
            MANAGE_Annotations = 40083
            MANAGE_AnnotationsReferences = 40084
            MANAGE_Atlas = 40085
            MANAGE_BehaviourState = 40086
            MANAGE_BeringerStatus = 40087
            MANAGE_BeringungsseriesType = 40088
            MANAGE_Beringungszentrale_KV = 40089
            MANAGE_BeringungszentraleType = 40090
            MANAGE_BiotopType_KV = 40091
            MANAGE_BiotopTypes = 40092
            MANAGE_BirdCondition = 40093
            MANAGE_BirdDataHerkunft = 40094
            MANAGE_Birds = 40095
            MANAGE_Cause = 40096
            MANAGE_CollectionTypes = 40097
            MANAGE_Condition = 40098
            MANAGE_CustomSql = 40099
            MANAGE_FFH_LRT_OBJECT_CRITERIA = 40100
            MANAGE_FFH_SPECIES_CRITERIA = 40101
            MANAGE_Fish = 40102
            MANAGE_Fungi = 40103
            MANAGE_GeoEntity = 40104
            MANAGE_Gewaesser = 40105
            MANAGE_Habitats = 40106
            MANAGE_Herkunft = 40107
            MANAGE_HerkunftFarbe = 40108
            MANAGE_Invertebrates = 40109
            MANAGE_LetterTypes = 40110
            MANAGE_Literature = 40111
            MANAGE_LocationDetails = 40112
            MANAGE_Locations = 40113
            MANAGE_LocationTypes = 40114
            MANAGE_LrtObject = 40115
            MANAGE_Mammals = 40116
            MANAGE_MapServices = 40117
            MANAGE_MapServicesWMTS = 40118
            MANAGE_Material = 40119
            MANAGE_Nachbeobachter = 40120
            MANAGE_ObservationTypes = 40121
            MANAGE_Observers = 40122
            MANAGE_OrtsdetailReferences = 40123
            MANAGE_Plantae = 40124
            MANAGE_Qualitaet = 40125
            MANAGE_QuartierType = 40126
            MANAGE_Quelle = 40127
            MANAGE_ReferenceValues = 40128
            MANAGE_Region = 40129
            MANAGE_Reproduktion = 40130
            MANAGE_RingBirdStatus = 40131
            MANAGE_RingBirdStatusSpecific = 40132
            MANAGE_Ringfarbe_KV = 40133
            MANAGE_RingobservationBirdStatus = 40134
            MANAGE_RingserieBirdStatus = 40135
            MANAGE_SonderkennzeichenType = 40136
            MANAGE_SonderkennzString = 40137
            MANAGE_SpeciesGroups = 40138
            MANAGE_SpeciesGroupsSpecial = 40139
            MANAGE_SpeciesTree = 40140
            MANAGE_Toleranz = 40141
            MANAGE_Units = 40142
            MANAGE_User = 40143
            MANAGE_Verifikation = 40144
            MANAGE_VerweisType = 40145
            MANAGE_WorkTask = 40146
            Menu_Artinfo = 40147
            Menu_BirdBase = 40148
            Menu_HilfeOnline = 40149
            Menu_OeffentlicheNeuigkeiten = 40150
            Menu_WasIstMBK = 40151
            Monitoring_FFH = 39009
            Monitoring_Wolf = 39013
            MonitoringWolf_Sichtbarkeit_Aktenzeichen = 40154
            MonitoringWolf_Sichtbarkeit_Bemerkung = 40188
            MonitoringWolf_Sichtbarkeit_Beobachter = 40189
            MonitoringWolf_Sichtbarkeit_Bestimmer = 40155
            MonitoringWolf_Sichtbarkeit_Gebiet = 40190
            MonitoringWolf_Sichtbarkeit_Genauigkeit = 40191
            MonitoringWolf_Sichtbarkeit_Herausgabe = 40156
            MonitoringWolf_Sichtbarkeit_Herkunft = 40157
            MonitoringWolf_Sichtbarkeit_Koordinaten = 40158
            MonitoringWolf_Sichtbarkeit_Qualitaet = 40159
            MonitoringWolf_Sichtbarkeit_Quelle = 40160
            MonitoringWolf_Sichtbarkeit_Sammlung = 40161
            MonitoringWolf_Sichtbarkeit_ShapeInformationen = 40162
            MonitoringWolf_Sichtbarkeit_Territorium = 40163
            MonitoringWolf_Sichtbarkeit_Verwendung = 40164
            MonitoringWolf_Sichtbarkeit_WeitereBeobachter = 40165
            ''' <summary>
            ''' Same number as eMenus.ShowHideSidebar (550), so both enums name the same ribbon id.
            ''' </summary>
            NavBar_Aufgeklappt = 550
            NeuDatenDieLetzten24Stunden = 40167
            NeuGeaenderteDaten = 40166
            OnlineHilfeAnfordern = 40168
            OnlineHilfeAnwenderhandbuch = 40169
            OnlineHilfeMultiBaseCSUebersicht = 40170
            Permissions = 40171
            RefereznPflege = 39020
            Region_Details = 40173
            RegionsAnsicht = 39021
            SchreibSchutz_Wechseln = 40175
            Shortcuts_PopupBar_BatBase = 40176
            Shortcuts_PopupBar_BirdBase = 40177
            Shortcuts_PopupBar_EGISORAddins = 40178
            Shortcuts_PopupBar_FFHMonitoring = 40179
            Shortcuts_PopupBar_Fischkataster = 40180
            Shortcuts_PopupBar_MonitoringWolf = 40181
            Shortcuts_PopupBar_UserAddIns = 40182
            Shortcuts_PopupBar_WFSClient = 40183
            Stammdaten = 39017
            Startseite = 40185
            Verwaltung_Erweiterungen_Schnittstellen = 40186
            ''' <summary>
            ''' The VoegelBase ids (40041 to 40044) are declared here, out of alphabetical and
            ''' numeric order. Only the number matters.
            ''' </summary>
            VoegelBase_Eingabe_New_Beringung_Kontrolle = 40042
            VoegelBase_Eingabe_New_Beringung_Vogel = 40041
            VoegelBase_Eingabe_New_Wiederfund_Kontrolle = 40044
            VoegelBase_Eingabe_New_Wiederfund_Vogel = 40043
            Webtile_Karte_Ansicht = 39018
        End Enum

        ' Ribbon ids of the module menu and the federal-state menu, as frmRibbon.10 checks them:
        ' module buttons 550-581, federal states 20000 + the number of eBundeslaender (20000 = the menu itself).
        Public Enum eMenus As Integer
            ''' <summary>
            ''' Shares 550 with eMenuConstants.NavBar_Aufgeklappt.
            ''' </summary>
            ShowHideSidebar = 550
            Browser = 551
            Explorer = 552
            Eingabe = 553
            GISCoordinator = 554
            Container = 555
            Kartenexport = 556
            Gruppen = 557
            Liste = 558
            Karte = 559
            Auswertung = 560
            Etiketten = 561
            WebTile = 562
            Abfragegenerator = 563
            BatBase = 564
            BirdBase = 565
            Erweiterungen = 566
            MonitoringWolf = 567
            FFH_Monitoring = 568
            Referenzlisten = 569
            Import = 570
            RE = 572
            Korrekturliste = 573
            BilderUndDokumente = 575
            Briefe = 576
            FischKataster = 577
            Modulauswahl = 580
            ModulauswahlAnpassen = 581
            ''' <summary>
            ''' BrowserComboBox = 582 lies just above the module-button range 550 to 581. The
            ''' numbers 571, 574, 578 and 579 have no member.
            ''' </summary>
            BrowserComboBox = 582
            ''' <summary>
            ''' A state id minus 20000 gives the state number, e.g. Bayern 20007 gives 7. The ids
            ''' 20011, 20017 and 20018 have no member.
            ''' </summary>
            ChangeBundesland = 20000
            Brandenburg = 20001
            MecklenburgVorpommern = 20002
            Sachsen = 20003
            SachsenAnhalt = 20004
            Hamburg = 20005
            BadenWürtemberg = 20006
            Bayern = 20007
            Berlin = 20008
            Bremen = 20009
            Hessen = 20010
            NordrheinWestfalen = 20012
            RheinlandPfalz = 20013
            Saarland = 20014
            Thueringen = 20015
            Niedersachsen = 20016
            Deutschland = 20019
            SchleswigHolstein = 20020
        End Enum

        Public Enum eNavigation As Integer
            ''' <summary>
            ''' Next is a Visual Basic keyword, hence the brackets at the declaration; qualified use
            ''' as eNavigation.Next needs none.
            ''' </summary>
            First = 0
            Last = 1
            LoadFirst = 2
            [Next] = 3
            Previous = 4
        End Enum

        Public Enum eOrteDisplayType As Integer
            AlleOrteListe = 0
            Grid = 1
            LerneEinzelnenOrt = 2
            LernenMehrereOrte = 3
            List = 4
            MitOrtKategorie = 5
            SQL = 6
            Tree = 7
        End Enum

        ' Keys of the database's parameter table.
        Public Enum eParameter As Integer
            ''' <summary>
            ''' GetParameter and SetParameter use Parameter.ToString as the key in tblParameter, so
            ''' the row for Bundesland is keyed "Bundesland". The member names are what is stored,
            ''' not the numbers; a renamed member no longer finds its saved value.
            ''' </summary>
            Bundesland = 0
            DatabaseBackupTime = 1
            DatabaseReferenceUpdateTime = 2
            LastImportReferenzListen = 3
            LastWartungDataBase = 4
        End Enum

        Public Enum eRasterType As Integer
            eESRI_PRJ = 0
            eUTM = 1
            Gray = 2
            Transparented = 3
        End Enum

        Public Enum eReferenzArtEditMode As Integer
            Mein_Verhaeltnis_FFH_Vorrang_FFHVerträglichkeit = 0
        End Enum

        Public Enum eSprache As Integer
            Deutsch = 0
            GER = 1
        End Enum

        Public Enum eTableTypes As Integer
            Beobachtungen = 0
        End Enum

        Public Enum eToleranz As Integer
            Tolerant = 0
        End Enum

        ' Accuracy of a point map (ribbon 5507-5513 in this order); every member > 0 (0 = not set, frmRibbon.32).
        Public Enum eToleranz_Fundpunktkarte As Integer
            ''' <summary>
            ''' Values 1 to 6 and 8: 7 has no member, so Kacheln's value is not its position in the
            ''' list.
            ''' </summary>
            ZweiMeter = 1
            FuenfzigMeter = 2
            HundertMeter = 3
            FuenfhundertMeter = 4
            EinKilometer = 5
            Kacheln_I = 6
            Kacheln = 8
        End Enum

        ' Ordered by rights: Gast < User < ZH < DatabaseAdmin (callers test < User and > Gast). Stored as a number in the user table;
        ' 0 is no member: no user logged in yet (AllowSelectModul refuses modules to a Gast only).
        Public Enum eUserGroup As Integer
            ''' <summary>
            ''' Example: a test &lt; User is true only for Gast (1) and for 0, the unset value.
            ''' CreateSchema stores DatabaseAdmin as 4 in ID_UserGroup for the first administrator.
            ''' </summary>
            <Description("Gast")>
            Gast = 1
            <Description("Benutzer")>
            User = 2
            <Description("Zentrale Hauptbearbeitung")>
            ZH = 3
            <Description("Datenbank-Administrator")>
            DatabaseAdmin = 4
        End Enum

        ' Single rights of a user (tblUserRights).
        Public Enum eUserRights As Integer
            Beobachtung_Herausgabe = 0
            Dataexport = 1
            ''' <summary>
            ''' Has the same value 2 as user_ below, so a stored or compared 2 cannot tell this
            ''' right from the group level.
            ''' </summary>
            eRightDatenImportieren = 2
            Export_Data_Nest = 3
            Export_Data_Observations = 4
            Import_Referenzlisten = 5
            ' Not a right: the level of the group User (eUserGroup.User), compared with the user's group (DoDataBaseBackup).
            user_ = 2
        End Enum

        Public Enum eWorkerItemType As Integer
            Excel = 0
            MultiBaseCS = 1
            Shape = 2
        End Enum

        ''' <summary>Detail views of the fish-register module (ctlFischkataster.DetailModus).</summary>
        Public NotInheritable Class Fischkataster
            ''' <summary>
            ''' Private constructors keep these nested classes as plain holders of their
            ''' eDetailModus enums.
            ''' </summary>
            Private Sub New()
            End Sub
            Public Enum eDetailModus As Integer
                uo_weg_im_navigator = 0
                uo_weg_im_detailbereich = 1
            End Enum
        End Class

        ''' <summary>Detail views of the extension module (ctlZusatzmodule.DetailModus).</summary>
        Public NotInheritable Class Zusatzmodule
            Private Sub New()
            End Sub
            Public Enum eDetailModus As Integer
                AddInAuswahl = 0
                Informationen = 1
                FischMittelAnzeigen = 2
                FischLaichzeitAnzeigen = 3
                FischGrundnetzAnzeigen = 4
                Userdaten = 5
                infos_dtk_biber = 6
                ''' <summary>
                ''' Zusatzmodule.eDetailModus.wolfMessbilder is 7, while
                ''' Monitoring.eDetailModus.wolfMessbilder is 3. Same-named members of these enums
                ''' do not share numbers.
                ''' </summary>
                wolfMessbilder = 7
                fehler = 8
                infos_ausschnitt = 9
                infos_fischWandert = 10
                infos_umfrage = 11
                infos_biberrevier = 12
            End Enum
        End Class

        ''' <summary>Detail views of the wolf-monitoring module (ctlMonitoring.DetailModusInt).</summary>
        Public NotInheritable Class Monitoring
            Private Sub New()
            End Sub
            Public Enum eDetailModus As Integer
                wolfDokumente = 0
                wolfProtokoll = 1
                wolfGenetik = 2
                wolfMessbilder = 3
                wolfVorlagen = 4
            End Enum
        End Class

    End Class

    ''' <summary>GetEnumDescription as an extension: <c>eAddInType.Fischkataster.GetEnumDescription</c>.</summary>
    Public Module modEnumDescription
        ''' <summary>
        ''' Taking [Enum] makes the extension callable on a value of any enum type.
        ''' </summary>
        <Extension()>
        Public Function GetEnumDescription(Value As [Enum]) As String
            ' Delegates to clsEnums.GetEnumDescription, so both spellings give the same text,
            ' including "" for Nothing and the digits for an unnamed number.
            Return clsEnums.GetEnumDescription(Value)
        End Function
    End Module

    ''' <summary>Colours of the pie chart (ChartSettings).</summary>
    Public Enum eTortendiagrammColor As Integer
        ''' <summary>
        ''' Declared directly in the namespace rather than inside clsEnums, so it is written without
        ''' the clsEnums prefix.
        ''' </summary>
        Farbe_Kreis = 0
        VariantenFarbe = 1
    End Enum

End Namespace
