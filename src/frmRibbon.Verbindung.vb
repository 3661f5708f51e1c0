' Handles the startup of the main ribbon window and every later change of its database connection.
' PrepareStart runs an environment check on a pool thread while the license is initialised, stores
' any problems as system errors and then opens the first connection through ChangeConnection.
' ChangeConnection loops through these steps: get a path (from the argument, the test target or
' the connection dialog), let CanConnectDataBase vet it, close the modules, connect, check DBMS
' rights, update the schema, log in, record the connection in the history, run maintenance and
' reference imports, and finally check the indexes. Every exit from ChangeConnection must pair
' _App.BusyStart with BusyEnd, and its Finally block undoes the start progress sink that it may
' push.
Imports System.Text
Imports System.Windows.Forms
Imports DevExpress.XtraNavBar
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums

Partial Public Class frmRibbon

   Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Konstanten"

#End Region 'Konstanten

#Region "Private Eigenschaften"

#End Region 'Private Eigenschaften

#Region "eigene Variable"

#End Region 'eigene Variable

#Region "Start/Ende"

   ''' <summary>
   ''' Returns True only when the license, the first connection and the switch to the start screen
   ''' all succeed. Every failure path goes through FailStart, so a False result always means the
   ''' application is being ended.
   ''' </summary>
   Public Function PrepareStart() As Boolean
      Dim lRückgabe As String = ""

      Try
         ' The culture and the Functions object are captured before Task.Run so that the lambda
         ' applies the caller's culture on the pool thread and does not reach into _App from
         ' there.
         Dim lCulture = System.Threading.Thread.CurrentThread.CurrentCulture
         Dim lFunctions = _App.NetObjects.Functions
         Dim tfFunctions = Task.Run(Of List(Of String))(Function()
                                                           System.Threading.Thread.CurrentThread.CurrentCulture = lCulture
                                                           Return eigenschaftenpruefung.Pruefe(lFunctions)
                                                        End Function)
         _App.StarteInternetpruefung()

         ' If license initialisation fails, the start is aborted without waiting for the
         ' background check, and its result is never read.
         If Not InitLicense() Then
            FailStart()

            Return False
         End If

         ' Result blocks until the background check finishes. If the task threw, its exception
         ' arrives here wrapped in an AggregateException and is handled by the Catch below. The
         ' returned list is then extended in place.
         Dim lErrorList As List(Of String) = tfFunctions.Result
         If clsGlobalFunctions.GUID_Empty(_App.GUID_Application) Then
            lErrorList.Add("Die Kennung für die Anwendung (GUID_Application) kann nicht ermittelt werden. Bitte starten Sie die Anwendung mit Administrator-Rechten.")
         End If
         ' The internet state is read only after license initialisation, which leaves
         ' StarteInternetpruefung the whole license step to run first.
         If Application.IsConnectedToInternet = eInternetConnectState.No_Connection Then
            lErrorList.Add("Es ist keine Internet-Verbindung vorhanden.")
         End If
         ' The collected problems are warnings only and the start continues. With no problems,
         ' SystemErrors is set to an empty string, so an earlier value is reset.
         If lErrorList.Count > 0 Then
            lRückgabe = clsGlobalFunctions.StringListToString(lErrorList, "MultiBaseCS kann auf Ihrem System unter Umständen nicht fehlerfrei ausgeführt werden:", "", True, "", vbCrLf)
         End If
         _App.System.SystemErrors = lRückgabe

         '-----------------------------------------------------------------------------------------------------------------------------------------
         '           Öffnen von letzter oder vorgegebener Verbindung
         '-----------------------------------------------------------------------------------------------------------------------------------------

         If Not ChangeConnection(_ConnectionDataBase, False) Then
            FailStart()

            Return False
         End If

         HauptfensterAufStartbildschirm()
         Return True
      Catch ex As Exception
         ' Any unexpected exception is shown and then ends the start like every other failure.
         ShowErrorMessage(ex, "")

         FailStart()
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Closes the splash and sets _NoQueryEndApplication before EndApplication runs. Exceptions from
   ''' ending are swallowed so the callers can still return False.
   ''' </summary>
   Private Sub FailStart()
      SplashClose()
      _NoQueryEndApplication = True
      Try
         EndApplication()
      Catch
      End Try
   End Sub

#End Region 'Start/Ende

#Region "Laden"

   Private Sub frmRibbon_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
      ' The setup order matters: layout and search-field sizing come first, then the progress sink
      ' is pushed before SplashClose, so later waits are routed to this form's wait bar.
      NORNERIO.Standard.Controls.DevEx.clsLayoutZeilen.ApplyGruppenkopfAlle(Me, Font)

      SuchfeldPlatzhalterBemessen()

      ' The sink goes onto the ProgressService stack with ShowWaitBar and CloseWaitBar as
      ' callbacks, and its watchdog is switched on right after.
      _ProgressSink = New clsProgressSinkRibbon(Me, _App, AddressOf ShowWaitBar, AddressOf CloseWaitBar)
      ProgressService.Push(_ProgressSink)
      _ProgressSink.WachhundAktiv(True)

      SetMaxCombos()

      SplashClose()

      '--- Timer zum Start der History-Routine ---
      _Timer_Start = New Timer
      ' Interval is in milliseconds, so this timer ticks every 5 seconds.
      With _Timer_Start
         .Interval = 5000
         .Enabled = True
         .Start()
      End With

      '--- Timer für Background-Arbeiten ---
      _Timer_Background = New Timer
      ' Ticks every 60 seconds.
      With _Timer_Background
         .Interval = 60000
         .Enabled = True
         .Start()
      End With

      RibbonControl.Focus()

      ' Status-bar refreshes are allowed again only after all controls and timers exist.
      _DisableRefreshStatusbar = False
      RefreshLastDataBases()
      ShowRibbonMessage()
   End Sub

#End Region 'Laden

#Region "Verbindungsauf- und -abbau, Verbindung ändern"

   ''' <summary>
   ''' Case-insensitive test on the trimmed value: it is True when "provider=" appears anywhere or
   ''' the text starts with "encrypted|". For example, "Provider=SQLOLEDB;Data Source=srv" gives
   ''' True, while a plain file path gives False and is treated as a database file.
   ''' </summary>
   Private Function IsConnectionString(DataBasePath As String) As Boolean
      Dim lDB = DataBasePath.Trim.ToLower
      Return (lDB.Contains("provider=")) OrElse (lDB.StartsWith("encrypted|"))
   End Function

   ''' <summary>
   ''' Returns True only after a connection has been established, the user has logged in and
   ''' CheckDataBaseIndexes has passed. VerbindungUnveraendert reports whether the previous
   ''' connection was left untouched.
   ''' </summary>
   Private Function ChangeConnection(Optional DataBasePath As String = "", Optional ByRef VerbindungUnveraendert As Boolean = False) As Boolean
      ' Starts as True so that every early exit reports an unchanged connection. It turns False
      ' only once the old connection is about to be replaced.
      VerbindungUnveraendert = True
      Dim lErrMsg As String = ""
      Dim lConnect As NORNERIO.MultiBaseCS.Forms.DevEx.frmConnection = Nothing
      Dim lUpdateDB As Boolean = False
      Dim lConnectionOld As String = ""
      ' lZeigeDialog controls whether the user is asked before a reference import. In either test
      ' mode the import runs without asking.
      Dim lZeigeDialog As Boolean = (Not _App.TestLauf AndAlso Not _StarteTestlauf)
      ' When lExecInBackground is True, a failed attempt clears DataBasePath and loops back to the
      ' connection dialog instead of returning False. It is always False during a _StarteTestlauf.
      Dim lExecInBackground As Boolean = (Not Optionen.AdminSettings.IsNoDataBaseConnectionDialog AndAlso Not _StarteTestlauf)

      Dim lProgressSinkStart As clsProgressSinkStart = Nothing
      Dim lErneutVersuchen As Boolean = False
      Try
         _App.BusyStart("ChangeConnection")

         ' During startup the form is not yet visible, so a separate start sink takes the progress
         ' output. The Finally block resets and pops it.
         If Not [Visible] AndAlso Not _StarteTestlauf Then
            lProgressSinkStart = New clsProgressSinkStart
            ProgressService.Push(lProgressSinkStart)
         End If
         '----------------------------------------------------------------------------------------------------
         '   Daten von aktuell geöffnetem Modul ggf. speichern
         '----------------------------------------------------------------------------------------------------
         If Not StoreModulData(NavBarControlEx.SelectedPage) Then
            _App.BusyEnd("ChangeConnection")

            Return False
         End If

         ' A test run without a path connects to the import-test target when one is set, and
         ' otherwise to the home connection.
         If (DataBasePath.Trim = "") AndAlso _StarteTestlauf Then
            If (_ImporttestZiel.Trim <> "") Then
               DataBasePath = ErmittleZielverbindung(_ImporttestZiel)
            Else
               DataBasePath = ErmittleHomeVerbindung(False, False)
            End If
         End If

         ' The loop is left only through Exit Do after a successful index check, or through a
         ' Return.
         Do
            '-----------------------------------------------------------------------------------------------------------------------------------------
            '           Dialog "Öffnen einer weiteren Datenbank" ausgeben
            '-----------------------------------------------------------------------------------------------------------------------------------------

            If (DataBasePath.Trim = "") AndAlso Not (_StarteTestlauf) Then
               ' A dialog from an earlier pass is disposed before a new one is created. The last
               ' one is disposed in Finally.
               lConnect?.Dispose()
               lConnect = New NORNERIO.MultiBaseCS.Forms.DevEx.frmConnection(_App)

               CloseWaitBar()

               ' Cancel ends the change. If the window is not yet visible this happens during
               ' startup, so the flag is set before returning.
               If ZeigeStartdialog(lConnect, False) = DialogResult.Cancel Then
                  If Not Visible Then
                     _NoQueryEndApplication = True
                  End If
                  _App.BusyEnd("ChangeConnection")

                  Return False
               Else
                  SplashSetVisible(True)

                  ' File-based connection types take the chosen file name. All others take the
                  ' connection string built in the dialog.
                  Select Case lConnect.ConnectionType
                     Case eConnectionType.BackendFile, eConnectionType.DataBaseFile
                        DataBasePath = lConnect.Filename
                     Case Else
                        DataBasePath = lConnect.ConnectionString
                  End Select

                  _App.Database.CommandTimeOut = lConnect.CommandTimeOut
                  _App.System.IsEnableTraceLog = lConnect.IsEnableTraceLog
               End If
            End If

            ' A timeout of zero or less, including one taken over from an earlier setting when no
            ' dialog was shown, is replaced by cCommandTimeOutVorgabe.
            If _App.Database.CommandTimeOut <= 0 Then
               _App.Database.CommandTimeOut = cCommandTimeOutVorgabe
            End If

            '-----------------------------------------------------------------------------------------------------------------------------------------
            '           Vorherige Verbindung ggf. schließen
            '-----------------------------------------------------------------------------------------------------------------------------------------

            If Not CanConnectDataBase(DataBasePath) Then
               If Not lExecInBackground Then
                  _App.BusyEnd("ChangeConnection")

                  Return False
               End If

               DataBasePath = ""
            Else
               ' The current connection is remembered so that a rights failure or a failed index
               ' check can return to it. From here on the modules are closed, so the connection no
               ' longer counts as unchanged.
               lConnectionOld = GetAktuelleVerbindung()
               VerbindungUnveraendert = False

               CloseAllModule()

               '-----------------------------------------------------------------------------------------------------------------------------------------
               '           Datenbank-Verbindung herstellen
               '-----------------------------------------------------------------------------------------------------------------------------------------

               Dim lOldConnection As Object = _App.Database.OLEDBConnection

               ' With an empty path neither branch runs, so the check below treats the attempt as
               ' failed.
               If IsConnectionString(DataBasePath) Then
                  Application_ConnectDataBase_ConnectionString(DataBasePath, lErrMsg, False)
               ElseIf DataBasePath.Trim <> "" Then
                  Application_ConnectDataBase(DataBasePath, lErrMsg, False)
               End If

               ' The attempt counts as failed if there is no connection at all, or if the
               ' connection object is still the very same instance as before. For example, if A is
               ' open and connecting to B leaves A's object in place, this is a failure.
               If _App.Database.OLEDBConnection Is Nothing OrElse
                  (lOldConnection IsNot Nothing AndAlso lOldConnection Is _App.Database.OLEDBConnection) Then

                  Cursor.Current = Cursors.Default

                  ' In a test run the reason goes to the text log. If there is no error text, the
                  ' log says that no home or default connection is configured.
                  If _StarteTestlauf Then
                     _App.AddTextLog("Testlauf", "ABBRUCH: Keine Datenbankverbindung." &
                                     If(lErrMsg.Trim <> "", " " & lErrMsg.Trim, " Es ist keine Home-/Default-Verbindung konfiguriert (Default_ConnectionString_DataBase)."), "")
                  Else
                     ZeigeMeldung("Keine Verbindung zur Datenbank",
                                  cMsgKeineVerbindung &
                                  If(lErrMsg.Trim <> "", vbNewLine & vbNewLine & lErrMsg, ""),
                                  Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
                  End If

                  If lExecInBackground Then
                     DataBasePath = ""
                     Continue Do
                  End If

                  _App.BusyEnd("ChangeConnection")
                  Return False
               End If

               ' The import state is reset first, then the user's rights for the connected DBMS
               ' are checked.
               _App.AddApplicationLog(cRegistryName, "ChangeConnection", "Zurücksetzen des Import-Status auf der Lizenzdatenbank", "")
               _App.Import_ResetState()

               _App.AddApplicationLog(cRegistryName, "ChangeConnection", "Prüfen der Benutzerberechtigungen für das neue DBMS", "")
               ' When the user lacks the rights, lErrMsg carries the reason and the previous
               ' connection is restored, so the application stays on the database it had before.
               If Not AllowSQLConnectionForDBMS(lErrMsg) Then
                  _App.AddApplicationLog(cRegistryName, "ChangeConnection", "Keine Benutzerberechtigungen für das neue DBMS vorhanden", "")
                  If _StarteTestlauf Then
                     _App.AddTextLog("Testlauf", "ABBRUCH: " & lErrMsg, "")
                  Else
                     Cursor.Current = Cursors.Default
                     SplashSetVisible(False)

                     ZeigeMeldung("Keine Berechtigung für dieses Datenbanksystem",
                                  lErrMsg,
                                  Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
                  End If

                  ReconnectVorherigeVerbindung(lConnectionOld)

                  If lExecInBackground Then
                     DataBasePath = ""
                     Continue Do
                  End If

                  _App.BusyEnd("ChangeConnection")

                  Return False
               End If

               ' Schema work runs only when the version requires it. lUpdateDB makes the standard
               ' data maintenance run after login.
               If _App.Database.Version.MustUpdateDataBase Then
                  lUpdateDB = True

                  _App.AddApplicationLog(cRegistryName, "ChangeConnection", "Prüfen, ob die Datenbankstruktur aktualisiert werden kann", "")
                  ' If the schema cannot be updated, the connection is cleared and the previous
                  ' one is not restored, unlike the rights failure above.
                  If Not _App.Database.Version.CanUpdateDataBase(lErrMsg) Then
                     If _StarteTestlauf Then
                        _App.AddTextLog("Testlauf", "ABBRUCH: Die Datenbankstruktur kann nicht aktualisiert werden." &
                                        If(lErrMsg.Trim <> "", " " & lErrMsg.Trim, ""), "")
                     Else
                        Cursor.Current = Cursors.Default
                        SplashSetVisible(False)
                        SplashClose()

                        ZeigeMeldung("Datenbankstruktur kann nicht aktualisiert werden",
                                     "Es konnte keine Verbindung mit der angegebenen MultiBaseCS-Datenbank hergestellt werden." &
                                     vbNewLine & vbNewLine &
                                     lErrMsg,
                                     Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
                     End If

                     _App.Database.ClearConnection()

                     If lExecInBackground Then
                        DataBasePath = ""
                        Continue Do
                     End If

                     _App.BusyEnd("ChangeConnection")
                     Return False
                  End If

                  '------------------------------------------------------------------------------------------------------
                  '              Prüfen, ob Datenbank aktualisiert werden muss
                  '------------------------------------------------------------------------------------------------------
                  _App.DisableTimer = True

                  _App.AddApplicationLog(cRegistryName, "ChangeConnection", "Ausblenden des Splash-Screens", "")
                  SplashSetVisible(False)
                  SplashClose()

                  _App.AddApplicationLog(cRegistryName, "ChangeConnection", "Prüfen und ggf. aktualisieren der Datenbankversion", "")
                  ' The third argument is True in either test mode.
                  Dim lFinished As Boolean = _App.Database.Version.UpdateDataBase(True, lErrMsg, _App.TestLauf OrElse _StarteTestlauf)

                  _App.DisableTimer = False

                  If Not lFinished Then
                     If _StarteTestlauf Then
                        _App.AddTextLog("Testlauf", "ABBRUCH: Die notwendige Tabellenstruktur konnte nicht erstellt werden." &
                                        If(lErrMsg.Trim <> "", " " & lErrMsg.Trim, ""), "")
                     Else
                        Cursor.Current = Cursors.Default
                        SplashSetVisible(False)
                        SplashClose()

                        ZeigeMeldung("Tabellenstruktur konnte nicht erstellt werden",
                                     cMsgKeineVerbindung &
                                     If(lErrMsg.Trim <> "", vbNewLine & vbNewLine & lErrMsg, ""),
                                     Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
                     End If

                     _App.Database.ClearConnection()

                     If lExecInBackground Then
                        DataBasePath = ""
                        Continue Do
                     End If

                     _App.BusyEnd("ChangeConnection")
                     Return False
                  End If

                  ' This branch lies inside the update path, so the one-off correction runs only
                  ' when an update has just happened and the resulting table version is 318.
                  Select Case _App.Database.Parameter.TableVersion

                     Case 318

                        '------------ Daten-Bereinigung zur einmaligen MTB-Raster-Korrektur -----------------
                        _App.AddApplicationLog(cRegistryName, "ChangeConnection", "Datenpflege für MTB Raster wird ausgeführt", "")
                        ' Clears MTB, MTBQ and Raster on rows that have no MTB but have a non-zero
                        ' WGS84 coordinate, skipping rows listed in tblLockStatus with ID_Entity 1
                        ' and ID_Locktype above 0. Only then does the maintenance run, with just
                        ' the MTBRaster work item enabled.
                        _App.Database.Execute("UPDATE tblDaten SET MTB=NULL, MTBQ=NULL, Raster=NULL WHERE MTB IS NULL AND (xWGS84 <> 0 OR yWGS84 <> 0) AND NOT GUID_Daten IN (SELECT GUID_Item FROM tblLockStatus WHERE ID_Entity=1 AND ID_Locktype>0)")

                        With New clsDataMaintenance(_App)
                           .Eigentuemer = Me
                           .IsShowProgress = True
                           .IsShowResult = False
                           .IsDoAllWorkItems = False

                           .SetWorkItemEnabled(clsDataMaintenance.eWorkItems.MTBRaster, True)

                           .DoWork()
                        End With

                  End Select

               End If
               '-----------------------------------------------------------------------------------------------------------------------------------------
               '           Anmeldung
               '-----------------------------------------------------------------------------------------------------------------------------------------

               If Not CheckUserLogin(True) Then
                  If Not Visible Then
                     _NoQueryEndApplication = True
                  End If

                  _App.BusyEnd("ChangeConnection")

                  Return False
               End If

               '-----------------------------------------------------------------------------------------------------------------------------------------
               '           Hinzufügen der DB-Verbindung zur History
               '-----------------------------------------------------------------------------------------------------------------------------------------

               If _App.Database.ConnectionString.Trim <> "" Then
                  _App.NetObjects.Functions.AddDataBaseToLastDataBases(_App, _App.Database.DataBaseName, _App.Database.ConnectionString)
               ElseIf _App.Database.DataBasePath.Trim <> "" Then
                  _App.NetObjects.Functions.AddDataBaseToLastDataBases(_App, _App.Database.DataBaseName, _App.Database.DataBasePath)
               End If

               ' After a schema update, exactly three standard work items run, with progress shown
               ' and no result shown.
               If lUpdateDB Then
                  _App.AddApplicationLog(cRegistryName, "ChangeConnection", "Ausführen der Datenpflege (Standard-Datenpflege)", "")
                  SplashSetVisible(False)
                  SplashClose()

                  With New clsDataMaintenance(_App)
                     .Eigentuemer = Me
                     .ClearWorkItems()

                     .SetWorkItemEnabled(clsDataMaintenance.eWorkItems.Uhrzeit_DS, True)
                     .SetWorkItemEnabled(clsDataMaintenance.eWorkItems.IndexTabellen, True)
                     .SetWorkItemEnabled(clsDataMaintenance.eWorkItems.Listen_AlsoOrdnerInfo, True)

                     .IsShowProgress = True
                     .IsShowResult = False
                     .IsDoAllWorkItems = False

                     .DoWork()
                  End With
                  SplashSetVisible(True)
               End If

               ' Runs on every successful connect and sets ID_TaxaStatus to "0" in tblArten
               ' wherever it is NULL.
               _App.NetObjects.Access.UpdateFieldValue(_App.Database.OLEDBConnection, "tblArten",
                                                       "ID_TaxaStatus",
                                                       "0",
                                                       "ID_TaxaStatus IS NULL",
                                                       5000, 0, _App.Database.OLEDBTransaction, Nothing, True)

               ' Reference import, stage 1: when the local reference file is valid, it is imported
               ' without asking.
               If Not _App.Database.Parameter.HasReferences Then
                  _App.AddApplicationLog(cRegistryName, "ChangeConnection", "Importieren von Referenzlisten (1)", "")
                  If _App.System.LocalRefXFileValid Then
                     SplashClose()
                     ImportData(eImportTypes.Referenzlisten, _App.System.LocalRefXFileName, Nothing, False)
                  End If
               End If

               ' Stage 2: if there are still no references, the user is asked, or in a test run
               ' the import simply happens. The local file is refreshed first when it is not
               ' valid.
               If Not _App.Database.Parameter.HasReferences Then
                  _App.AddApplicationLog(cRegistryName, "ChangeConnection", "Importieren von Referenzlisten (2)", "")
                  SplashSetVisible(False)
                  SplashClose()

                  If lZeigeDialog Then
                     If ZeigeFrage("Die Datenbank enthält keine Referenzlisten",
                                   "Um die Datenbank mit MultiBaseCS zu öffnen, ist zunächst der Import einer aktuellen Referenzliste notwendig." &
                                   vbNewLine &
                                   vbNewLine &
                                   "Möchten Sie nun einen Referenzlisten-Import durchführen?",
                                   Microsoft.Samples.TaskDialogIcon.Information, False) Then
                        If Not _App.System.LocalRefXFileValid Then
                           _App.NetObjects.Referenz.UpdateLocalRefXFile(True)
                        End If
                        ImportData(eImportTypes.Referenzlisten, _App.System.LocalRefXFileName, Nothing, False)
                     End If

                  Else
                     ' beim Testlauf immer einen Referenzlistenimport ausführen
                     If Not _App.System.LocalRefXFileValid Then
                        _App.NetObjects.Referenz.UpdateLocalRefXFile(True)
                     End If
                     ImportData(eImportTypes.Referenzlisten, _App.System.LocalRefXFileName, Nothing, False)

                  End If
               End If

               ' Stage 3 applies only to DBMS other than Access and LocalDB. If references are
               ' still missing, they are imported from the reference server.
               Select Case _App.Database.DBMS

                  Case eDBMS.Access, eDBMS.LocalDB

                  Case Else

                     If Not _App.Database.Parameter.HasReferences Then
                        _App.AddApplicationLog(cRegistryName, "ChangeConnection", "Importieren von Referenzlisten (3)", "")
                        SplashSetVisible(False)
                        SplashClose()

                        If lZeigeDialog Then
                           If ZeigeFrage("Die Datenbank enthält keine Referenzlisten",
                                         "Um die Datenbank mit MultiBaseCS zu öffnen, ist zunächst der Import einer aktuellen Referenzliste notwendig." &
                                         vbNewLine &
                                         vbNewLine &
                                         "Möchten Sie nun Referenzlisten vom Referenzlisten-Server importieren?",
                                         Microsoft.Samples.TaskDialogIcon.Information, False) Then
                              ImportReferenzData(True)
                           End If

                        Else
                           ImportReferenzData(True)

                        End If
                     End If

               End Select

               ' The index check decides the outcome. On failure, background mode clears the path
               ' and asks for a new connection; otherwise the method aborts.
               If CheckDataBaseIndexes(DataBasePath, lConnectionOld) Then Exit Do
               If Not lExecInBackground Then
                  _App.BusyEnd("ChangeConnection")
                  Return False
               End If

               DataBasePath = ""
            End If
         Loop
         '------------------------------------------------------------------------------------------------------
         '              Datenbank/Server ist geöffnet, alle DB-Jobs laufen
         '------------------------------------------------------------------------------------------------------

         RefreshLastDataBases()

         RefreshStatusBar("")
         If [Visible] Then
            ShowRibbonMessage()
         End If

         If Not _App.TestLauf Then Select_Modul(NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Browser, Nothing, "")

         '-----------------------------------------------------------------------------------------------------------------------------------------
         '           Aktualisieren der Anwendungs-GUIDs
         '-----------------------------------------------------------------------------------------------------------------------------------------
         _App.AddApplicationLog(cRegistryName, "ChangeConnection", "Aktualisieren der Datenbank-Verbindungsdaten", "")
         Application_UpdateConnectionData()

         '-----------------------------------------------------------------------------------------------------------------------------------------
         '           Timer zum Prüfen, ob Datenbank noch vorhanden ist, starten
         '-----------------------------------------------------------------------------------------------------------------------------------------
         _App.AddApplicationLog(cRegistryName, "ChangeConnection", "Starten des Timers _Timer_Connect_Database", "")
         ' The connection-check timer is rebuilt on every successful change. The old one is
         ' stopped and disposed first, so only one instance ticks, every 15 seconds.
         If _Timer_Connect_Database IsNot Nothing Then
            _Timer_Connect_Database.Stop()
            _Timer_Connect_Database.Dispose()
         End If

         _Timer_Connect_Database = New Timer
         With _Timer_Connect_Database
            .Stop()
            .Interval = 15000
            .Enabled = True
            .Start()
         End With

         _App.BusyEnd("ChangeConnection")

         Return True
      Catch ex As Exception

         ' BusyEnd is called here because a retry calls BusyStart again.
         _App.BusyEnd("ChangeConnection")

         ' In an unattended test run the error is logged. In other runs it is shown and may lead
         ' to a retry.
         If _App.TestLaufUnbeaufsichtigt Then
            _App.AddTextLog("Testlauf", "ABBRUCH beim Verbindungsaufbau:", "")
            _App.ShowErrorMessage(ex, "", True)
         Else
            ZeigeMeldung("Fehler beim Verbindungsaufbau",
                         _App.MeldungMitUrsachen(ex),
                         Microsoft.Samples.TaskDialogIcon.Error, Microsoft.Samples.TaskDialogCommonButtons.Ok)

            ' A retry is allowed only in background mode and only when the exception came before
            ' the old connection was touched, that is, while VerbindungUnveraendert is still True.
            lErneutVersuchen = lExecInBackground AndAlso VerbindungUnveraendert
         End If

         ' Returning from inside the Catch still runs the Finally block below.
         If Not lErneutVersuchen Then Return False
      Finally
         ' Finally runs on every exit, including the early Returns: it restores the cursor,
         ' disposes the dialog and pops the start sink.
         Cursor.Current = Cursors.Default

         lConnect?.Dispose()

         If lProgressSinkStart IsNot Nothing Then
            ProgressService.Reset()
            ProgressService.Pop(lProgressSinkStart)
            lProgressSinkStart = Nothing
         End If
      End Try

      ' Reached only when a retry was chosen. The recursive call with an empty path shows the
      ' connection dialog again and passes the ByRef flag through.
      Return ChangeConnection("", VerbindungUnveraendert)
   End Function

   ''' <summary>
   ''' Builds the name used for session and import checks. Encrypted strings are decrypted before
   ''' parsing, and file paths go through FromData. For Oracle the result is the data source with
   ''' "/" turned into "\" followed by the user, so data source "srv/xe" with user "MB" gives
   ''' "srv\xe\MB". Other DBMS give DataSource\InitialCatalog.
   ''' </summary>
   Private Function GetDataBaseNameWithInstance(DataBasePath As String) As String
      Dim lUDL As New clsUDLData()

      If DataBasePath.Trim = "" Then Return ""

      If IsConnectionString(DataBasePath) Then
         lUDL.FromConnectionString(_App.NetObjects.Access.ConnectionString_Decrypt(DataBasePath))
      Else
         lUDL.FromData(DataBasePath)
      End If

      Select Case lUDL.DBMS
         Case eDBMS.Oracle_DB
            Return lUDL.DataSource.Replace("/", "\") & "\" & lUDL.UserID
         Case Else
            Return lUDL.DataSource & "\" & lUDL.InitialCatalog
      End Select
   End Function

   ''' <summary>
   ''' Returns False for an unsupported format, for an exclusive lock, or when the user declines to
   ''' connect during a running import. Any other session status, and an empty database name, gives
   ''' True.
   ''' </summary>
   Private Function CanConnectDataBase(DataBasePath As String) As Boolean
      Dim lDataBaseName As String
      Dim lText As String
      Dim lMsg As New Text.StringBuilder

      _App.AddApplicationLog(cRegistryName, "ChangeConnection", "Prüfe, ob Datenbankverbindung möglich ist", "")
      ' Only values starting with "encrypted|" (in any letter case) are decrypted before the
      ' format check. A non-empty message means the format is not supported.
      Dim lErrorMsgConvert As String = clsFunctions.MeldungNichtUnterstuetztesFormat(
                                       If(DataBasePath.Trim.ToLower.StartsWith("encrypted|"),
                                          _App.NetObjects.Access.ConnectionString_Decrypt(DataBasePath),
                                          DataBasePath))

      If lErrorMsgConvert <> "" Then
         _App.AddApplicationLog(cRegistryName, "ChangeConnection", lErrorMsgConvert.Replace(vbNewLine, " "), "")

         If _StarteTestlauf Then
            Return False
         Else
            SplashSetVisible(False)
            SplashClose()
            Cursor.Current = Cursors.Default

            _App.ShowTaskDialog(_App.System.MainWindow,
                                _App.Version.AppTypeTextWithVersion, "Dateiformat wird nicht unterstützt",
                                Microsoft.Samples.TaskDialogIcon.Warning,
                                lErrorMsgConvert,
                                Microsoft.Samples.TaskDialogCommonButtons.Ok,
                                "", 250UI, "", Microsoft.Samples.TaskDialogIcon.Information)
            Return False
         End If
      End If

      lDataBaseName = GetDataBaseNameWithInstance(DataBasePath)
      ' When no server name can be derived, the session check is skipped and the connection is
      ' allowed.
      If lDataBaseName.Trim = "" Then Return True
      Select Case _App.Session_CanLogIn(lDataBaseName)
         Case eCanLoginStatus.CurrentPendingImport
            lMsg.Append("Auf der angeforderten Server-Datenbank wird momentan ein Import durchgeführt." & vbNewLine &
                        "Eine Verbindung mit dieser Datenbank ist daher ggf. nicht möglich.")
            lText = _App.Import_GetStateText(lDataBaseName)
            If lText.Trim <> "" Then lMsg.Append(vbNewLine & vbNewLine & lText)

            ' Stored messages for this database are appended to the text and marked as shown.
            AppendMessages(lMsg, _App.Messages_Get(lDataBaseName))

            ' A test run connects despite the running import and only logs the fact.
            If _StarteTestlauf Then
               _App.AddTextLog("Testlauf", "Auf der Datenbank läuft ein Import. Die Verbindung wird dennoch hergestellt.", "")
               Return True
            End If

            lMsg.Append(vbNewLine & vbNewLine & "Möchten Sie dennoch versuchen eine Datenbankverbindung herzustellen?")
            SplashSetVisible(False)
            SplashClose()
            Cursor.Current = Cursors.Default

            ' Only an explicit Yes lets the connection go ahead. Anything else refuses it.
            If _App.ShowTaskDialog(_App.System.MainWindow,
                                   _App.Version.AppTypeTextWithVersion, "Auf der Datenbank läuft gerade ein Import",
                                   Microsoft.Samples.TaskDialogIcon.Information,
                                   lMsg.ToString,
                                   Microsoft.Samples.TaskDialogCommonButtons.Yes Or Microsoft.Samples.TaskDialogCommonButtons.No,
                                   "", 250UI, "", Microsoft.Samples.TaskDialogIcon.Information) <> clsGlobalFunctions.AKTaskDialogCommonButtons.Yes Then
               _App.AddApplicationLog(cRegistryName, "ChangeConnection", "Datenbankverbindung nicht möglich, da ein Import auf der Datenbank läuft.", "")
               Return False
            End If

         ' An exclusive connection is always refused. A test run only logs it, while an
         ' interactive run shows a warning.
         Case eCanLoginStatus.Exclusive
            lMsg.Append("Auf der angeforderten Server-Datenbank besteht derzeit eine Exklusive Datenbankverbindung." & vbNewLine &
                        "Eine Verbindung mit dieser Datenbank ist daher nicht möglich.")
            AppendMessages(lMsg, _App.Messages_Get(lDataBaseName))

            _App.AddApplicationLog(cRegistryName, "ChangeConnection", "Datenbankverbindung nicht möglich, da Exklusive Datenbankverbindung vorhanden ist.", "")

            If _StarteTestlauf Then
               _App.AddTextLog("Testlauf", "ABBRUCH: Auf der Datenbank besteht eine exklusive Datenbankverbindung.", "")
               Return False
            End If

            SplashSetVisible(False)
            SplashClose()
            Cursor.Current = Cursors.Default

            _App.ShowTaskDialog(_App.System.MainWindow,
                                _App.Version.AppTypeTextWithVersion, "Die Datenbank ist exklusiv belegt",
                                Microsoft.Samples.TaskDialogIcon.Warning,
                                lMsg.ToString,
                                Microsoft.Samples.TaskDialogCommonButtons.Ok,
                                "", 250UI, "", Microsoft.Samples.TaskDialogIcon.Information)
            Return False
      End Select

      Return True
   End Function

   ''' <summary>
   ''' A blank line is placed before a message only when the text already has content. Each message
   ''' key is added to Messages_HasShown at most once.
   ''' </summary>
   Private Sub AppendMessages(ByRef Text As StringBuilder, Messages As Dictionary(Of Integer, String))
      If Messages Is Nothing Then Return

      For Each lMessageKVP As KeyValuePair(Of Integer, String) In Messages
         If Text.Length > 0 Then
            Text.Append(vbNewLine & vbNewLine)
         End If
         Text.Append(lMessageKVP.Value)

         If Not _App.Messages_HasShown.Contains(lMessageKVP.Key) Then
            _App.Messages_HasShown.Add(lMessageKVP.Key)
         End If
      Next
   End Sub

   ''' <summary>
   ''' Returns an empty string when there is no open connection. Otherwise a file path is preferred
   ''' over a connection string, the reverse of the history order used in ChangeConnection.
   ''' </summary>
   Private Function GetAktuelleVerbindung() As String
      If _App.Database.OLEDBConnection Is Nothing Then Return ""

      If _App.Database.DataBasePath.Trim <> "" Then
         Return _App.Database.DataBasePath
      Else
         Return _App.Database.ConnectionString
      End If
   End Function

   ''' <summary>
   ''' An empty value just clears the connection. Otherwise the connection is reopened by the same
   ''' dispatch that ChangeConnection uses, and any error text is discarded.
   ''' </summary>
   Private Sub ReconnectVorherigeVerbindung(ConnectionOld As String)
      Dim lErrMsg As String = ""

      If ConnectionOld.Trim = "" Then
         _App.Database.ClearConnection()
      ElseIf IsConnectionString(ConnectionOld) Then
         Application_ConnectDataBase_ConnectionString(ConnectionOld, lErrMsg, False)
      Else
         Application_ConnectDataBase(ConnectionOld, lErrMsg, False)
      End If

   End Sub

   ''' <summary>
   ''' Users with AllowOtherSQLConnection may connect to any DBMS. Everyone else is refused only for
   ''' Oracle and PostgreSQL and gets a reason in ErrorMsg.
   ''' </summary>
   Private Function AllowSQLConnectionForDBMS(ByRef ErrorMsg As String) As Boolean
      If _App.UserRights.AllowOtherSQLConnection Then Return True

      Select Case _App.Database.DBMS
         Case eDBMS.Oracle_DB
            ErrorMsg = "Sie besitzen keine Berechtigung zum Herstellen einer Datenbank-Verbindung mit einer Oracle-Datenbank."
            Return False
         Case eDBMS.PostgreSQL
            ErrorMsg = "Sie besitzen keine Berechtigung zum Herstellen einer Datenbank-Verbindung mit einer PostgreSQL-Datenbank."
            Return False
      End Select

      Return True
   End Function

#End Region 'Verbindungsauf- und -abbau, Verbindung ändern

End Class
