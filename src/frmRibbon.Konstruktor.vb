' Builds the main ribbon window: it creates the application object, fills in edition, version,
' table-version and licence settings, and reads the command line for a database file or an
' unattended test mode. A first pass over the arguments acts on at most one database path or test
' switch and stops at the first match. A second pass runs only when a test file or scenario was
' set, and reads options whose prefix is the chosen mode name. After the splash screen it builds
' the ribbon, navigation bar, module panels and header buttons, picks the connection and applies
' the options; any exception is shown and ends the process.
Imports System.ComponentModel
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports DevExpress.XtraBars
Imports DevExpress.XtraLayout
Imports NORNERIO.MultiBaseCS.Interfaces

Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Declared WithEvents so that handlers bound with Handles attach as soon as an instance is
    ''' assigned; each field stays Nothing until then.
    ''' </summary>
    Private WithEvents _KorrekturElemente As NORNERIO.MultiBaseCS.UserControls.DevEx.KorrekturElemente_List = Nothing
    Private WithEvents _Fischkataster As NORNERIO.MultiBaseCS.Forms.DevEx.ctlFischkataster = Nothing
    Private WithEvents _Import As NORNERIO.MultiBaseCS.Interfaces.clsImport = Nothing
    Private WithEvents _Export As NORNERIO.MultiBaseCS.Interfaces.clsExport = Nothing
    Private WithEvents _EditDataFile As NORNERIO.MultiBaseCS.Forms.DevEx.frmEditDataFile = Nothing

    ''' <summary>
    ''' Reads through _App, so it can only be used after the constructor has assigned _App.
    ''' </summary>
    Private ReadOnly Property Optionen As clsOptionen
        Get
            Return _App.Optionen
        End Get
    End Property
    Public ReadOnly Property Application As clsApplication
        Get
            Return _App
        End Get
    End Property
    ''' <summary>
    ''' InitializeComponent has to run first because the later steps use designer-created controls
    ''' such as RibbonControl and layoutControlModule.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        InitTransitionManager()

        ' Fügen Sie Initialisierungen nach dem Aufruf InitializeComponent() hinzu.
        RibbonControl.Manager.ShowScreenTipsInMenus = True

        Dim sAppDataValue As String
        ' Stays empty unless an argument names an existing file or the INI default is taken
        ' further down; while empty, _ConnectionDataBase is left unchanged.
        Dim sDatabase As String = ""
        Dim sProtokoll As String = ""

        Try
            ' Lets the form receive key events before the focused control does.
            KeyPreview = True

            ' Set at process level before any database connection is created, so an Oracle client
            ' loaded later in this process sees it.
            Environment.SetEnvironmentVariable("ORA_NCHAR_LITERAL_REPLACE", "TRUE")

            sAppDataValue = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            ' Guarantees the separator, so the concatenated config path below is well-formed
            ' whether or not the folder path ends in a backslash.
            If Not (sAppDataValue.EndsWith("\")) Then sAppDataValue &= "\"


            ' A saved MenuBarHeaderControl.config in the user's roaming application data is
            ' deleted on every start, so no header settings from an earlier session are loaded.
            If IO.File.Exists(sAppDataValue & "MultiBaseCS\MenuBarHeaderControl.config") Then
                IO.File.Delete(sAppDataValue & "MultiBaseCS\MenuBarHeaderControl.config")
            End If

            _App = New clsApplication()
            _App.Version.AppType = cAppType
            ' The edition set here decides the branches further down: IKARUS allows changing the
            ' edition and later hides the web tile map pane, while the miniMUB branches store
            ' logging and coordinate settings.
            _App.Version.AppEdition = clsEnums.eAppEdition.IKARUS
            _App.Version.AppPath = System.IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath)
            _App.System.MainWindow = Me

            Select Case _App.Version.AppEdition
                Case clsEnums.eAppEdition.IKARUS
                    _App.Version.CanChangeAppEdition = True
                Case clsEnums.eAppEdition.miniMUB
                    _App.Version.CanChangeAppEdition = False
            End Select

            _App.System.HelpPathWeb = cHelpPathWeb

            _App.InitTimers()

            _App.Version.Version_Major = NORNERIO.Standard.BaseClasses.clsProduktVersion.Aktuell.Major
            _App.Version.Version_Minor = NORNERIO.Standard.BaseClasses.clsProduktVersion.Aktuell.Minor
            _App.Version.Version_Build = NORNERIO.Standard.BaseClasses.clsProduktVersion.Aktuell.Build

            Dim oTables As New clsTables()
            _App.Database.ApplicationTableVersion = oTables.TableVersion
            _App.Database.MinTableVersion = 205

            _App.Database.DoDataBaseChecks = True

            ' Select Case takes the first matching case, so if cAppType equals ActiveDirectory the
            ' ID is 18; any other app type leaves LicenseServerID unchanged.
            Select Case _App.Version.AppType
                Case clsEnums.eAppType.ActiveDirectory
                    _App.Version.LicenseServerID = 18
                Case cAppType
                    _App.Version.LicenseServerID = 19
            End Select

            Dim startTestAusfuehren As Boolean = True

            ' First pass: the first argument that is an existing file or a recognised test switch
            ' ends the loop, so later test switches are ignored.
            If My.Application.CommandLineArgs.Count > 0 Then
                For i As Integer = 0 To My.Application.CommandLineArgs.Count - 1
                    sProtokoll = My.Application.CommandLineArgs(i).ToString

                    ' Anything from the first "|" on is cut off before the file check, e.g.
                    ' "C:\d\x.mdb|ro" is checked as "C:\d\x.mdb".
                    If sProtokoll.Contains("|") Then sProtokoll = sProtokoll.Substring(0, sProtokoll.IndexOf("|")).Replace("|", "").Trim

                    ' A database file wins and ends the loop, so a test switch placed after it is
                    ' never read.
                    If IO.File.Exists(sProtokoll) Then
                        sDatabase = sProtokoll
                        Exit For
                    End If

                    ' Restores the raw argument, because the "|" cut above would otherwise shorten
                    ' test switches that contain "|".
                    sProtokoll = My.Application.CommandLineArgs(i).ToString

                    ' Switches match case-insensitively with either "-" or "/"; the value is
                    ' everything after the first "=", stripped of quotes and spaces.
                    If sProtokoll.ToLower.StartsWith("-importtest=") OrElse sProtokoll.ToLower.StartsWith("/importtest=") Then
                        ' Bei Leerzeichen in der Datei sind mehr als ein Element in der Liste der Commandline-Parameter
                        _ImporttestDatei = sProtokoll.Substring(sProtokoll.IndexOf("=") + 1).Trim(""""c).Trim

                        ' The shell splits a path with spaces, so following arguments are appended
                        ' one at a time until an existing file results, e.g. "-importtest=C:\Test"
                        ' plus "Daten\a.xml" gives "C:\Test Daten\a.xml"; if none exists, all
                        ' remaining arguments end up joined.
                        If Not IO.File.Exists(_ImporttestDatei) Then
                            For ii As Integer = i + 1 To My.Application.CommandLineArgs.Count - 1
                                _ImporttestDatei = (_ImporttestDatei & " " & My.Application.CommandLineArgs(ii).ToString()).Trim(""""c).Trim

                                If IO.File.Exists(_ImporttestDatei) Then
                                    Exit For
                                End If
                            Next
                        End If

                        ' Every test switch sets both flags; the mode-specific fields decide later
                        ' which test runs.
                        _StarteTestlauf = True
                        _App.TestLaufUnbeaufsichtigt = True

                        Exit For

                    ElseIf sProtokoll.ToLower.StartsWith("-checktest=") OrElse sProtokoll.ToLower.StartsWith("/checktest=") Then
                        ' Bei Leerzeichen in der Datei sind mehr als ein Element in der Liste der Commandline-Parameter
                        _ChecktestDatei = sProtokoll.Substring(sProtokoll.IndexOf("=") + 1).Trim(""""c).Trim

                        ' Same rejoining of split arguments as for importtest.
                        If Not IO.File.Exists(_ChecktestDatei) Then
                            For ii As Integer = i + 1 To My.Application.CommandLineArgs.Count - 1
                                _ChecktestDatei = (_ChecktestDatei & " " & My.Application.CommandLineArgs(ii).ToString()).Trim(""""c).Trim

                                If IO.File.Exists(_ChecktestDatei) Then
                                    Exit For
                                End If
                            Next
                        End If

                        _StarteTestlauf = True
                        _App.TestLaufUnbeaufsichtigt = True

                        Exit For

                    ElseIf sProtokoll.ToLower.StartsWith("-batchtest=") OrElse sProtokoll.ToLower.StartsWith("/batchtest=") Then
                        ' Bei Leerzeichen in der Datei sind mehr als ein Element in der Liste der Commandline-Parameter
                        _BatchtestDatei = sProtokoll.Substring(sProtokoll.IndexOf("=") + 1).Trim(""""c).Trim

                        ' Same rejoining of split arguments as for importtest.
                        If Not IO.File.Exists(_BatchtestDatei) Then
                            For ii As Integer = i + 1 To My.Application.CommandLineArgs.Count - 1
                                _BatchtestDatei = (_BatchtestDatei & " " & My.Application.CommandLineArgs(ii).ToString()).Trim(""""c).Trim

                                If IO.File.Exists(_BatchtestDatei) Then
                                    Exit For
                                End If
                            Next
                        End If

                        _StarteTestlauf = True
                        _App.TestLaufUnbeaufsichtigt = True

                        Exit For


                    ElseIf sProtokoll.ToLower.StartsWith("-birdbasetest=") OrElse sProtokoll.ToLower.StartsWith("/birdbasetest=") Then
                        ' Bei Leerzeichen in der Datei sind mehr als ein Element in der Liste der Commandline-Parameter
                        _BirdbasetestDatei = sProtokoll.Substring(sProtokoll.IndexOf("=") + 1).Trim(""""c).Trim

                        ' Same rejoining of split arguments as for importtest.
                        If Not IO.File.Exists(_BirdbasetestDatei) Then
                            For ii As Integer = i + 1 To My.Application.CommandLineArgs.Count - 1
                                _BirdbasetestDatei = (_BirdbasetestDatei & " " & My.Application.CommandLineArgs(ii).ToString()).Trim(""""c).Trim

                                If IO.File.Exists(_BirdbasetestDatei) Then
                                    Exit For
                                End If
                            Next
                        End If

                        _StarteTestlauf = True
                        _App.TestLaufUnbeaufsichtigt = True

                        Exit For

                    ElseIf sProtokoll.ToLower.StartsWith("-exporttest=") OrElse sProtokoll.ToLower.StartsWith("/exporttest=") Then
                        ' Bei Leerzeichen in der Datei sind mehr als ein Element in der Liste der Commandline-Parameter
                        _ExporttestDatei = sProtokoll.Substring(sProtokoll.IndexOf("=") + 1).Trim(""""c).Trim

                        ' The export target need not exist yet, so joining stops at the next
                        ' argument starting with "-" or "/" instead of at an existing file, e.g.
                        ' "-exporttest=C:\Out" "Dir\x.csv" "-exporttest-typ=csv" gives "C:\Out
                        ' Dir\x.csv".
                        For ii As Integer = i + 1 To My.Application.CommandLineArgs.Count - 1
                            Dim arg As String = My.Application.CommandLineArgs(ii).ToString()
                            If arg.StartsWith("-") OrElse arg.StartsWith("/") Then Exit For
                            _ExporttestDatei = (_ExporttestDatei & " " & arg).Trim(""""c).Trim
                        Next

                        _StarteTestlauf = True
                        _App.TestLaufUnbeaufsichtigt = True

                        Exit For

                    ElseIf sProtokoll.ToLower.StartsWith("-ortetest=") OrElse sProtokoll.ToLower.StartsWith("/ortetest=") Then
                        _OrtetestSzenario = sProtokoll.Substring(sProtokoll.IndexOf("=") + 1).Trim(""""c).Trim
                        ' An empty scenario becomes "alle", which also keeps _OrtetestSzenario
                        ' non-empty so the second pass still runs.
                        If _OrtetestSzenario = "" Then _OrtetestSzenario = "alle"

                        _StarteTestlauf = True
                        _App.TestLaufUnbeaufsichtigt = True

                        Exit For

                    ElseIf sProtokoll.ToLower.Contains("testlauf") Then
                        _StarteTestlauf = True
                        _App.TestLaufUnbeaufsichtigt = True
                        Exit For

                    End If
                Next
            End If

            ' Second pass, entered only when a test file or an Orte scenario was set; a bare
            ' "testlauf" argument skips it.
            If _ImporttestDatei.Trim <> "" OrElse _ExporttestDatei.Trim <> "" OrElse _ChecktestDatei.Trim <> "" OrElse _BatchtestDatei.Trim <> "" OrElse _OrtetestSzenario <> "" OrElse _BirdbasetestDatei.Trim <> "" Then
                ' Priority when several are set: importtest, exporttest, batchtest, ortetest,
                ' birdbasetest, else checktest; the result is the prefix for the generic options,
                ' e.g. batchtest accepts "-batchtest-minuten=".
                Dim sToTestModus = If(_ImporttestDatei.Trim <> "", "importtest", If(_ExporttestDatei.Trim <> "", "exporttest", If(_BatchtestDatei.Trim <> "", "batchtest", If(_OrtetestSzenario <> "", "ortetest", If(_BirdbasetestDatei.Trim <> "", "birdbasetest", "checktest")))))

                For i As Integer = 0 To My.Application.CommandLineArgs.Count - 1
                    sProtokoll = My.Application.CommandLineArgs(i).ToString.Trim

                    If sProtokoll.ToLower.StartsWith("-" & sToTestModus & "-minuten=") OrElse sProtokoll.ToLower.StartsWith("/" & sToTestModus & "-minuten=") Then
                        ' The minutes go into _ImporttestMinuten whatever the mode, e.g.
                        ' "-checktest-minuten=30" gives 30; an unparsable value leaves 0, as
                        ' TryParse writes 0 on failure.
                        Int32.TryParse(sProtokoll.Substring(sProtokoll.IndexOf("=") + 1).Trim, _ImporttestMinuten)
                    End If

                    If sProtokoll.ToLower = "-" & sToTestModus & "-ohnefortschritt" OrElse sProtokoll.ToLower = "/" & sToTestModus & "-ohnefortschritt" Then
                        _ImporttestOhneFortschritt = True
                    End If

                    ' These two switches and the type, count and Orte flags below use fixed names
                    ' and are read whichever mode was chosen.
                    If sProtokoll.ToLower = "-importtest-geaendert" OrElse sProtokoll.ToLower = "/importtest-geaendert" Then
                        _ImporttestGeaendert = True
                    End If

                    If sProtokoll.ToLower = "-importtest-ohnebulk" OrElse sProtokoll.ToLower = "/importtest-ohnebulk" Then
                        _ImporttestOhneBulk = True
                    End If

                    ' The target is stored in _ImporttestZiel for every mode.
                    If sProtokoll.ToLower.StartsWith("-" & sToTestModus & "-ziel=") OrElse sProtokoll.ToLower.StartsWith("/" & sToTestModus & "-ziel=") Then
                        _ImporttestZiel = sProtokoll.Substring(sProtokoll.IndexOf("=") + 1).Trim(""""c).Trim
                    End If

                    If sProtokoll.ToLower.StartsWith("-exporttest-typ=") OrElse sProtokoll.ToLower.StartsWith("/exporttest-typ=") Then
                        _ExporttestTyp = sProtokoll.Substring(sProtokoll.IndexOf("=") + 1).Trim(""""c).Trim
                    End If

                    If sProtokoll.ToLower.StartsWith("-ortetest-anzahl=") OrElse sProtokoll.ToLower.StartsWith("/ortetest-anzahl=") Then
                        Int32.TryParse(sProtokoll.Substring(sProtokoll.IndexOf("=") + 1).Trim, _OrtetestAnzahl)
                    End If

                    If sProtokoll.ToLower = "-ortetest-schreiben" OrElse sProtokoll.ToLower = "/ortetest-schreiben" Then
                        _OrtetestSchreiben = True
                    End If

                    If sProtokoll.ToLower = "-ortetest-herkunft" OrElse sProtokoll.ToLower = "/ortetest-herkunft" Then
                        _OrtetestHerkunft = True
                    End If

                    If sProtokoll.ToLower.StartsWith("-birdbasetest-modus=") OrElse sProtokoll.ToLower.StartsWith("/birdbasetest-modus=") Then
                        ' avifauna-3, avifauna-4, avinet...
                        _BirdbasetestModus = sProtokoll.Substring(sProtokoll.IndexOf("=") + 1).Trim(""""c).Trim
                    End If

                    If sProtokoll.ToLower.StartsWith("-birdbasetest-name=") OrElse sProtokoll.ToLower.StartsWith("/birdbasetest-name=") Then
                        ' Sauerland, Ihlow...
                        _BirdbasetestName = sProtokoll.Substring(sProtokoll.IndexOf("=") + 1).Trim(""""c).Trim
                    End If

                Next
            End If

            ' Shown only after argument parsing, so a failure above happens before any splash
            ' appears.
            SplashShow()

            ' miniMUB turns on data logging and stores the options at once.
            Select Case _App.Version.AppEdition
                Case clsEnums.eAppEdition.miniMUB
                    _App.Optionen.Options.IsLogForDaten = True
                    _App.Optionen.Options.Store()

            End Select

            ' _Ribbon wraps the designer's RibbonControl and is created before the ribbon and
            ' navigation bar are built.
            Ribbon = RibbonControl
            _Ribbon = New clsRibbon(RibbonControl)

            CreateRibbon()
            CreateNavBar()

            AddHandler RibbonControl.Manager.ShortcutItemClick, AddressOf RibbonControl_ShortcutItemClick
            Create_ModulPanels()

            layoutControlGroupModule.TextVisible = True
            layoutControlModule.OptionsView.RoundedPanelIntegrationMode = RoundedPanelIntegrationMode.MultiControl

            InitLayoutIndents()

            CreateBackButton()
            SuchfeldAnlegen()
            CreateOrtsfehlerButton()
            CreateCloseButton()

            InitImporteCombos()
            ' The appearance comes from the options and is applied after all ribbon items exist.
            SetRibbonStyle(CInt(ErscheinungsbildAusOptionen), True)

            Select Case _App.Version.AppEdition
                Case clsEnums.eAppEdition.miniMUB
                    ' miniMUB forces WGS 84 and stores it; every other edition hides the web tile
                    ' map pane instead.
                    _App.Optionen.ViewSettings.EPSG = NORNERIO.Standard.GIS.clsCoordinateSystems.eKnownEPSGSystems.WGS_84
                    _App.Optionen.ViewSettings.Store()

                Case Else
                    NavBarControlEx.HidePane(ShortcutBar.eModule.WebTileKarte)

            End Select

            ' With no database file from the command line and the connection dialog disabled in
            ' the admin settings, the INI default connection string is used.
            If sDatabase.Trim = "" AndAlso Optionen.AdminSettings.IsNoDataBaseConnectionDialog Then
                sDatabase = _App.Version.INIFileData.Default_ConnectionString_DataBase
            End If

            ' _ConnectionDataBase is only overwritten by a non-empty value, so an empty result
            ' keeps whatever it held before.
            If sDatabase.Trim <> "" Then
                _ConnectionDataBase = sDatabase
            End If

            ' Options are handed to the application before the buttons are refreshed, so the
            ' buttons reflect the applied settings.
            SetOptionenToApplication(False)

            RefreshButtons()

        Catch ex As Exception
            ' Any failure during construction is reported here, after which the process stops.
            ShowErrorMessage(ex, "")
            ' An unattended start ends with exit code 1; otherwise End terminates the program at
            ' once.
            If IstUnbeaufsichtigterStart Then Environment.Exit(1) Else End
        End Try

    End Sub

End Class
