' Runs the main ribbon form's timer-driven start-up checks, the spatial filter wizard and the
' database backup. The start, connect and description timers act once: each handler stops its
' timer. While _App.IsBusy is set, the connect timer is re-armed, so its checks wait until no
' operation is running; DoDataBaseBackup sets that busy state itself through BusyStart and
' BusyEnd. After connecting, the connect timer checks reference data age, backup age, pending data
' maintenance and due follow-up dates, and asks the user about each one. DoSpatialQuery hands
' wizard geometries to clsSpatialQuery_Daten and filters the observation list to rows with
' Flag_Filter=1. It can then draw the results on the web tile map or build a grouped species list.
Imports System.IO
Imports NORNERIO.Data
Imports NORNERIO.Data.DatabaseFactory
Imports NORNERIO.Data.Natives
Imports NORNERIO.Logging
Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.Assistents.DevEx
Imports NORNERIO.MultiBaseCS.Assistents.UserControls
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Controls
Imports NORNERIO.Standard.Drawing
Imports NORNERIO.Standard.Files
Imports NORNERIO.Standard.GIS
Imports NORNERIO.Standard.GIS.Core
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.Standard.Threading
Imports DevExpress.Data
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.Utils
Imports DevExpress.XtraNavBar
Imports Microsoft.Data.SqlClient
Imports System.Data.Common
Imports System.Data.SqlClient
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NetTopologySuite.Geometries
Imports DevExpress.XtraEditors

Partial Public Class frmRibbon
	Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region " Declarations"

#End Region

#Region " Pruefen"

#End Region

#Region " Räumlicher Filter"

	''' <summary>
	''' Räumlichen Filter durchführen und visualisieren
	''' </summary>
	Private Sub DoSpatialQuery()
		Dim mSpatialQuery As clsSpatialQuery_Daten = Nothing
		Dim mFilterGeometries As List(Of Geometry)

		Dim mSQLWhere As String = ""
		Dim mSQLWhereFeatureList As String = ""
		Dim mGroupListFields As clsGroupList.udtGroupListFields = Nothing

		Dim mOK As Boolean = False

		' Holds a step marker ("10", "20", …) or the geometry count and is updated as the method
		' goes on, so the error log written in the Catch shows how far the query got.
		Dim mErrorMessage As String = ""

		Try
			mErrorMessage = "10"

			If _App Is Nothing Then Exit Sub

			'Assistenten starten
			Using mAssiSpatialQuery As New frmAssiSpatialQuery(_App)

				With mAssiSpatialQuery

					'aktuellen Filter bekannt geben
					.FilterList = _Liste.FilterText

					' Cancelling leaves the list filter untouched and also skips the module switch
					' at the end, because Exit Sub leaves the Using block and the rest of the
					' method.
					If .ShowDialog(Me) <> DialogResult.OK Then Exit Sub
				End With

				mErrorMessage = "12"

				' Geometrien abholen
				mFilterGeometries = mAssiSpatialQuery.FilterGeometries
				' The marker now records the count, for example "Anzahl Filtergeometrien: 3" when
				' three shapes were drawn.
				mErrorMessage = "Anzahl Filtergeometrien: " & mFilterGeometries.Count

				' With no geometries nothing is sent and no filter changes; the Finally block
				' still restores the cursor.
				If mFilterGeometries.Count = 0 Then Exit Sub

				mSpatialQuery = New clsSpatialQuery_Daten(_App)
				' Null entries from the wizard are skipped; the value 4326 matches the one passed
				' to Add_Geometry when the same geometries are drawn on the map further down.
				For Each mGeometry In mFilterGeometries
					If mGeometry IsNot Nothing Then
						'definierte Geometrien an DB übergeben
						mSpatialQuery.AddGeometry(mGeometry, 4326, 0)
					End If
				Next

				' The wait cursor is set only once the query work starts; the Finally block resets
				' it on every exit.
				Me.UseWaitCursor = True
				Me.Cursor = Cursors.WaitCursor

				mErrorMessage = "20"

				' Clearing first keeps results of an earlier spatial query out of this run's
				' filter.
				mSpatialQuery.ClearFilterTable()
				' The database mode filters over the whole database, while the two list modes
				' first turn list items into GUIDs for Filter_All_GUID_Daten. A DataSourceModus
				' outside these cases leaves mOK False, and the method leaves at the check below.
				Select Case mAssiSpatialQuery.DataSourceModus
					Case eDataSourceMode.Datenbank
						mErrorMessage = "30"
						'Aktuelle Selektion übermittelt

						mOK = mSpatialQuery.Filter_Database()

					Case eDataSourceMode.Liste_Alle_Eintraege
						mErrorMessage = "40"

						ShowWaitBar("Datensätze werden zusammengestellt... Bitte warten...")

						' Takes all items matching the list's current filter, whereas the
						' ausgewaehlteBeobachtungen case uses only the rows the user selected.
						mSpatialQuery.GUID_Daten = _App.NetObjects.Functions.BeobachtungDataToGUIDCollection(_App, _Liste.FilterItems, 0)

						CloseWaitBar()

						'Filter über List Daten def. Geometrien
						mOK = mSpatialQuery.Filter_All_GUID_Daten()

					Case eDataSourceMode.ausgewaehlteBeobachtungen
						mErrorMessage = "60"

						'GUIDs aller Beobachtungsdatendatensätze ermitteln
						mSpatialQuery.GUID_Daten = _App.NetObjects.Functions.BeobachtungDataToGUIDCollection(_App, _Liste.SelectedListItems, 0)

						'Filter über List Daten def. Geometrien
						mOK = mSpatialQuery.Filter_All_GUID_Daten()

				End Select

				' When the spatial step fails, the current list filter stays as it was.
				If mOK = False Then Exit Sub ' Übergabe nicht erfolgreich

				' The optional SQL statement is ANDed with the flag condition inside its own
				' parentheses, so an OR in it cannot widen the result: "A=1 OR B=2" becomes
				' "(Flag_Filter=1) AND (A=1 OR B=2)" for the feature list.
				If mAssiSpatialQuery.IsUseSQLStatement And mAssiSpatialQuery.SQLStatement.Trim <> "" Then
					mErrorMessage = "70"
					Select Case _App.Database.DBMS
						Case eDBMS.ADONETOledb, eDBMS.SQLServer, eDBMS.Access, eDBMS.ADONETSQLite
							' For these DBMS the flag column is qualified with the database's
							' FilterTable name, and for all others with tblDaten; the feature-list
							' condition stays unqualified in both cases.
							mSQLWhere = "(" & _App.Database.FilterTable & ".Flag_Filter=1)" & " AND (" & mAssiSpatialQuery.SQLStatement.Trim & ")"
							mSQLWhereFeatureList = "(Flag_Filter=1)" & " AND (" & mAssiSpatialQuery.SQLStatement.Trim & ")"
						Case Else
							mSQLWhere = "(tblDaten.Flag_Filter=1)" & " AND (" & mAssiSpatialQuery.SQLStatement.Trim & ")"
							mSQLWhereFeatureList = "(Flag_Filter=1)" & " AND (" & mAssiSpatialQuery.SQLStatement.Trim & ")"
					End Select

					' mSQLWhere is the condition for the list query, while mSQLWhereFeatureList is
					' kept as FilterText only when SetFilter succeeds.
					mOK = _Liste.SetFilter(clsBeobachtungenList.eFilterModus.Beobachtungliste, mSQLWhere, "", mSQLWhereFeatureList, False)
					If mOK = True Then
						_Liste.FilterText = mSQLWhereFeatureList
					End If
				Else
					mErrorMessage = "80"
					'Selektion über Join mit Query Tabelle durchführen
					mOK = _Liste.SetFilter(clsBeobachtungenList.eFilterModus.tblFilterFilterbedingung, "1", "", "", False)
					If mOK = True Then
						_Liste.FilterText = "Flag_Filter=1"
					End If
				End If

				mErrorMessage = "90"

				If mOK Then
					' Either map option on its own opens the web tile module; clearing all
					' overlays happens only on this path.
					If mAssiSpatialQuery.IsAddWebTileMapBeobachtungen Or mAssiSpatialQuery.IsAddWebTileMapGeometries Then
						' Daten auf WebTile visualisieren
						ShowWaitBar("Daten werden an die WebTile-Karte übertragen... Bitte warten...")

						' Init_Modul is called before _WebTileKarte is used for overlays below.
						Init_Modul(ShortcutBar.eModule.WebTileKarte, False, False)

						If mAssiSpatialQuery.IsClearWebTileMap Then _WebTileKarte.ClearOverlays()
						mErrorMessage = "100"

						If mAssiSpatialQuery.IsAddWebTileMapGeometries Then
							If _WebTileKarte IsNot Nothing Then
								' The named overlay is cleared before adding, so repeated runs do
								' not stack old filter geometries; caption and line color are set
								' once the layer holds the geometries.
								_WebTileKarte.ClearOverlay("Filter-Geometrien")
								For Each mGeometry In mAssiSpatialQuery.FilterGeometries
									_WebTileKarte.Add_Geometry("Filter-Geometrien", mGeometry, 4326, Nothing, "")
								Next
								_WebTileKarte.LayerProperties("Filter-Geometrien").Caption = "Filter-Geometrien"
								_WebTileKarte.LayerProperties("Filter-Geometrien").LineColor = Color.Blue

							End If
						End If

						' Plots the list entries, which at this point are the spatially filtered
						' ones.
						If mAssiSpatialQuery.IsAddWebTileMapBeobachtungen Then ShowFundPunkte("Beobachtungen", ShortcutBar.eModule.WebTileKarte, eDataSourceMode.Liste_Alle_Eintraege)

						mErrorMessage = "110"

						' One redraw after all overlays have been added.
						_WebTileKarte.RefreshMap(True, True, False)

						CloseWaitBar()

						'WebTilekarte nur anzeigen, wenn nicht Artenliste erstellt wird
						If mAssiSpatialQuery.IsCreateArtenliste = False Then
							' Exit Sub here skips the final switch to the records module, so the
							' map stays the visible module.
							Select_Modul(ShortcutBar.eModule.WebTileKarte, Nothing, "")
							Exit Sub
						End If

					End If

					' Also reached after the map step when both options are chosen; the map is
					' then prepared but not selected.
					If mAssiSpatialQuery.IsCreateArtenliste Then
						mErrorMessage = "120"

						ShowWaitBar("Gruppierte Artenliste wird erstellt... Bitte warten...")
						Init_Modul(ShortcutBar.eModule.Auswertungen, False, False)

						'Einstellungen der Gruppenlistenfelder setzen
						mGroupListFields.Artengruppe = True

						' Nine group-list fields are switched on; any field not set keeps the
						' value it had from the Nothing initialisation.
						mGroupListFields.Autor = True
						mGroupListFields.Beobachter = True

						mGroupListFields.Herkunft = True

						mGroupListFields.LetzterFund = True

						mGroupListFields.Nachweisjahre = True
						mGroupListFields.Reproduktion = True

						mGroupListFields.Schutzstatus = True
						mGroupListFields.SysCode = True

						mErrorMessage = "130"

						' The analysis runs only when both objects exist. It gets the GUIDs of all
						' list items under the new filter, and its own progress display is off
						' because the wait bar is already shown.
						If Not _Auswertungen Is Nothing And Not _Liste Is Nothing Then
							With _Auswertungen
								.DataSourceMode = eDataSourceMode.Liste_Alle_Eintraege
								.ShowProgress = False
								.GUIDs = _App.NetObjects.Functions.BeobachtungDataToGUIDCollection(_App, _Liste.FilterItems, 0)
								.GroupListFields = mGroupListFields
								.DoAnalysis(eAnalysisType.GruppierteArtenliste, 0)
							End With
						End If

						CloseWaitBar()

						mErrorMessage = "140"
					End If
				End If
			End Using

			' Reached when no early exit happened, including when SetFilter failed; every map-only
			' run has already left above.
			Select_Modul(ShortcutBar.eModule.Datensaetze_Kategorien, Nothing, "")

		Catch ex As Exception
			' The step marker goes into the log, and the exception is rethrown wrapped, so the
			' caller must handle it.
			_App.AddErrorLog(ex.Message, cErrorSource, cErrorModul, "DoSpatialQuery", 0, 0, mErrorMessage, False)
			Throw New Exception("Das Ausführen des Räumlichen Filters war nicht erfolgreich.", ex)

		Finally
			' Runs on every exit, including the early Exit Sub paths.
			Me.UseWaitCursor = False
			Me.Cursor = Cursors.Default

		End Try

	End Sub

#End Region

#Region " Start der Forms verzögern"

	''' <summary>
	''' One-shot start-up handler: it stops its own timer, and while the application is busy it
	''' restarts the database connect timer so that timer's full interval elapses again.
	''' </summary>
	Private Sub _Timer_Start_Tick(sender As Object, e As EventArgs) Handles _Timer_Start.Tick
		'Startroutine des Programms 
		Dim mi As Integer
		With _Timer_Start
			.Stop()
			.Enabled = False
		End With

		If _App.IsBusy Then
			With _Timer_Connect_Database
				.Stop()
				.Enabled = False
				' Stop and Start restart the countdown, and the interval is written back to its
				' saved value, so only the starting point moves.
				mi = .Interval
				.Interval = 100
				.Interval = mi
				.Enabled = True
				.Start()
			End With
		End If

		' At most one test runs, the first configured in this order: import, export, check, batch,
		' Ortetest scenario, Birdbase file, then the general test run.
		If Not _ImporttestDatei.Trim = "" Then
			Importtest()
		ElseIf Not _ExporttestDatei.Trim = "" Then
			Exporttest()
		ElseIf Not _ChecktestDatei.Trim = "" Then
			Checktest()
		ElseIf Not _BatchtestDatei.Trim = "" Then
			Batchtest()
		ElseIf Not _OrtetestSzenario = "" Then
			Ortetest()
		ElseIf Not _BirdbasetestDatei.Trim = "" Then
			Birdbasetest()
		ElseIf _StarteTestlauf Then
			Testlauf()
		End If

		' UpdatePruefen also runs on every background timer tick.
		UpdatePruefen()
	End Sub

	''' <summary>
	''' Runs the post-connection checks once; while the application is busy it re-arms itself and
	''' returns, so the checks wait until no operation is active.
	''' </summary>
	Private Sub _Timer_Connect_Database_Tick(sender As Object, e As EventArgs) Handles _Timer_Connect_Database.Tick

		Dim mLastUpdateTicks As String = ""
		Dim mCurrentUpdateTicks As Long = 0
		Dim mDoDataBaseUpdate As Boolean = False
		Dim mDataBasesCount As Integer = 0
		Dim mi As Integer

		If _App.IsBusy Then
			With _Timer_Connect_Database
				.Stop()
				.Enabled = False
				mi = .Interval
				.Interval = 100
				.Interval = mi
				.Enabled = True
				.Start()
			End With
			Exit Sub
		End If

		' Stopped before the checks, because the modal dialogs below keep processing window
		' messages and a running timer would tick again.
		With _Timer_Connect_Database
			.Stop()
			.Enabled = False
		End With

		' Datenbankupdate
		'********************

		Select Case _App.Database.DBMS

			Case eDBMS.ADONETSQLite, eDBMS.ADONETOledb
				' Reference data are refreshed when the last update is more than 10 days old.
				' TicksPerDay is 864,000,000,000, so the limit is 8,640,000,000,000 ticks; a
				' stored value from 11 days ago gives about 9,504,000,000,000 and triggers
				' ImportReferenzData. A missing or non-numeric value also triggers it.
				If _App.Database.Parameter.HasReferences Then
					mLastUpdateTicks = _App.Database.Parameter.GetParameter(eParameter.DatabaseReferenceUpdateTime)
					If IsNumber(mLastUpdateTicks) Then
						mCurrentUpdateTicks = Now.Ticks - CLng(mLastUpdateTicks)
						If mCurrentUpdateTicks > TimeSpan.TicksPerDay * 10 Then
							mDoDataBaseUpdate = True
						End If
					Else
						mDoDataBaseUpdate = True
					End If

					'Datenbank Update durchführen
					If mDoDataBaseUpdate Then ImportReferenzData(True)
				End If
		End Select

		' Datenbanksicherung ist erforderlich
		'************************************

		Select Case _App.Database.DBMS

			Case eDBMS.ADONETOledb

				' The backup reminder applies only to OLE DB databases on this machine, with
				' machine names compared trimmed and case-insensitive. The reminder option must be
				' on and no test run may be active.
				If _App.Database.DataBaseMachineName.Trim.ToLower = Environment.MachineName.Trim.ToLower AndAlso
					Optionen.Options.IsInfoBackupDataBase = True AndAlso
					_App.TestLauf = False Then

					'es kann sein, dass die Tabellen in der Datenbank zwar vorhanden, aber nicht mit
					' Feldern versehen sind.  Dann sind 0 Datensätze  vorhanden, daher wird nur nach 0 verglichen
					mDataBasesCount = CInt(_App.Database.ExecuteScalar("SELECT CASE WHEN EXISTS (SELECT 1 FROM tblDaten) OR EXISTS (SELECT 1 FROM tblGeometrie) THEN 1 ELSE 0 END"))

					' The query yields 1 when tblDaten or tblGeometrie has at least one row, so an
					' empty database gets no reminder.
					If mDataBasesCount > 0 Then
						If Optionen.Options.IsInfoBackupDataBase Then
							mLastUpdateTicks = _App.Database.Parameter.GetParameter(eParameter.DatabaseBackupTime)
							' Same 10-day rule as for reference data. An empty value means the
							' database was never backed up, while any other non-numeric value
							' produces no prompt.
							If IsNumber(mLastUpdateTicks) Then
								mCurrentUpdateTicks = Now.Ticks - CLng(mLastUpdateTicks)
								If mCurrentUpdateTicks > TimeSpan.TicksPerDay * 10 Then
									If ZeigeFrage("Datenbanksicherung empfohlen",
																"Die letzte Datenbanksicherung der aktuellen MultiBaseCS-Datenbank wurde vor mehr als 10 Tagen durchgeführt." & vbNewLine & vbNewLine &
																"Möchten Sie die Sicherung jetzt durchführen?", Microsoft.Samples.TaskDialogIcon.Information, False) Then
										DoDataBaseBackup()
									End If
								End If
							ElseIf mLastUpdateTicks = "" Then
								If ZeigeFrage("Datenbanksicherung empfohlen",
															"Die aktuelle MultiBaseCS-Datenbank wurde noch nicht gesichert." & vbNewLine & vbNewLine &
															"Möchten Sie die Sicherung jetzt durchführen?", Microsoft.Samples.TaskDialogIcon.Information, False) Then
									DoDataBaseBackup()
								End If
							End If
						End If
					End If
				End If

		End Select

		' Datenpflege ist erforderlich?
		'************************************
		If _App.Database.DataMaintenanceRequired = True Then
			' After the work list is cleared, only HydePublicKeys is enabled and IsDoAllWorkItems
			' is off, so the maintenance run performs just that item.
			If ZeigeFrage("Datenpflege notwendig", "Auf Ihrer Datenbank ist zunächst eine Datenpflege notwendig." & vbNewLine & vbNewLine &
						  "Möchten Sie die Datenpflege jetzt ausführen?", Microsoft.Samples.TaskDialogIcon.Warning, False) Then


				With New clsDataMaintenance(Application)
					.Eigentuemer = Me
					.ClearWorkItems()
					.IsDoAllWorkItems = False
					.IsShowProgress = True
					.IsShowResult = False

					.SetWorkItemEnabled(clsDataMaintenance.eWorkItems.HydePublicKeys, True)

					.DoWork()
				End With

			End If
		End If

		' Counts tblDatenZusatz rows whose follow-up date is set and not later than now;
		' FormatDate turns the current time into a literal for the OLE DB connection. The result
		' reuses mDataBasesCount.
		mDataBasesCount = _App.NetObjects.Access.DCount(_App.Database.OLEDBConnection,
													"*", "tblDatenZusatz",
													"NOT tblDatenZusatz.DatumWiedervorlage IS NULL AND " & "tblDatenZusatz.DatumWiedervorlage <= " & FormatDate(Now, _App.Database.OLEDBConnection, False),
													_App.Database.CommandTimeOut, _App.Database.OLEDBTransaction, True)

		If mDataBasesCount > 0 Then

			' One due row gets a singular message and more than one a plural message; the action
			' on Yes is the same.
			Select Case mDataBasesCount
				Case 0

				Case 1
					Dim mMessage As String = "Für 1 Beobachtung ist ein Wiedervorlagetermin erreicht." & vbNewLine & vbNewLine &
						"Möchten Sie diese Beobachtung jetzt anzeigen?"

					Dim mAKTaskDialogResult = _App.ShowTaskDialog(Me, _App.Version.AppTitle, "Wiedervorlagetermin erreicht",
																  Microsoft.Samples.TaskDialogIcon.Warning, mMessage,
																  Microsoft.Samples.TaskDialogCommonButtons.Yes Or Microsoft.Samples.TaskDialogCommonButtons.No,
																  "", 200UI, "", Microsoft.Samples.TaskDialogIcon.Information)

					' Yes switches to the records module and filters the list to entries whose
					' follow-up date has been reached.
					If mAKTaskDialogResult = NORNERIO.Standard.Components.clsGlobalFunctions.AKTaskDialogCommonButtons.Yes Then

						Select_Modul(ShortcutBar.eModule.Datensaetze_Kategorien, Nothing, "")
						If _Liste IsNot Nothing Then _Liste.SetFilter(clsBeobachtungenList.eFilterModus.Liste_WiedervorlageErreicht, "", "", "", False)
					End If
				Case Else
					Dim mMessage As String = "Für " & mDataBasesCount & " Beobachtungen sind Wiedervorlagetermine erreicht." & vbNewLine & vbNewLine &
						"Möchten Sie diese Beobachtungen jetzt anzeigen?"

					Dim mAKTaskDialogResult = _App.ShowTaskDialog(Me, _App.Version.AppTitle, "Wiedervorlagetermine erreicht",
																  Microsoft.Samples.TaskDialogIcon.Warning, mMessage,
																  Microsoft.Samples.TaskDialogCommonButtons.Yes Or Microsoft.Samples.TaskDialogCommonButtons.No,
																  "", 200UI, "", Microsoft.Samples.TaskDialogIcon.Information)
					If mAKTaskDialogResult = NORNERIO.Standard.Components.clsGlobalFunctions.AKTaskDialogCommonButtons.Yes Then
						Select_Modul(ShortcutBar.eModule.Datensaetze_Kategorien, Nothing, "")
						If _Liste IsNot Nothing Then _Liste.SetFilter(clsBeobachtungenList.eFilterModus.Liste_WiedervorlageErreicht, "", "", "", False)
					End If
			End Select
		End If
	End Sub

	''' <summary>
	''' Runs on every tick without stopping. With mouse simulation enabled and a busy item "IMPORT"
	''' or "EXPORT" registered in upper case, the cursor moves one pixel right and straight back, so
	''' its net position is unchanged.
	''' </summary>
	Private Sub _Timer_Background_Tick(sender As Object, e As EventArgs) Handles _Timer_Background.Tick
		If Optionen.UserManagementSettings.SimulateMouseCursor Then
			If _App.BusyItems.Contains("Import".ToUpper) Or _App.BusyItems.Contains("Export".ToUpper) Then
				Cursor.Position = New System.Drawing.Point(Control.MousePosition.X + 1, Control.MousePosition.Y)
				Cursor.Position = New System.Drawing.Point(Control.MousePosition.X - 1, Control.MousePosition.Y)
			End If
		End If

		UpdatePruefen()
	End Sub

	''' <summary>
	''' Backs up the current database to a file the user picks. Only OLE DB on the local server,
	''' PostgreSQL and SQLite get past the checks; other systems get a message.
	''' </summary>
	Private Sub DoDataBaseBackup()
		Dim mData As DataSet
		Dim mDataBasePath As String = ""
		Dim mDestPath As String = ""
		Dim mFinish As Boolean
		Dim mErrorString As String = ""


		' Refused when the user's group is user_ or lower, or when the Dataexport right is
		' missing.
		If _App.User.UserGroup <= eUserRights.user_ Or _App.User.HasRights(eUserRights.Dataexport, "", "", "") = False Then
			ZeigeMeldung("Keine Berechtigung", "Sie besitzen keine Rechte zur Sicherung (Export) von Daten.",
						 Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
			Exit Sub
		End If

		Select Case _App.Database.DBMS
			Case eDBMS.ADONETOledb
				' OLE DB backups are refused unless the database machine is this computer.
				If _App.Database.IsDataBaseMachineLocal = False Then
					ZeigeMeldung("Datenbanksicherung nicht möglich", "Eine Datenbanksicherung ist nur direkt auf dem Datenbankserver möglich.",
								 Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
					Exit Sub
				End If
			Case eDBMS.PostgreSQL, eDBMS.SQLite

			Case Else
				ZeigeMeldung("Datenbanksicherung nicht möglich", "Für dieses Datenbanksystem ist eine Datenbanksicherung derzeit nicht möglich.",
							 Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
				Exit Sub
		End Select

		' This Select relies on the checks above, which let only OLE DB on the local server,
		' PostgreSQL and SQLite reach this point.
		Select Case _App.Database.DBMS
			Case eDBMS.ADONETOledb

				' Reads the SQL Server default backup directory from the server registry through
				' xp_instance_regread. The value comes back in the "Data" column, and NZ turns a
				' null into an empty string.
				mData = _App.NetObjects.Access.GetDataSet(_App.Database.OLEDBConnection,
																"EXEC master.dbo.xp_instance_regread N'HKEY_LOCAL_MACHINE', N'Software\Microsoft\MSSQLServer\MSSQLServer', N'BackupDirectory'",
																_App.Database.CommandTimeOut, False, _App.Database.OLEDBTransaction, True, 0
																)

				If mData Is Nothing = False Then
					If mData.Tables.Count > 0 Then
						If mData.Tables(0).Rows.Count > 0 Then
							mDataBasePath = NZ((mData.Tables(0).Rows(0)("Data")), "")
						End If
					End If
					If mData IsNot Nothing Then
						mData.Dispose()
					End If
					mData = Nothing
				End If

				' An empty or non-existing directory falls back to My Documents.
				If Directory.Exists(mDataBasePath) = False Then
					mDataBasePath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
				End If


				Using mSaveFileDialog As New SaveFileDialog
					With mSaveFileDialog
						.Filter = "SQL-Sicherung|*.bak"
						.FilterIndex = 1
						.InitialDirectory = mDataBasePath
						' The suggested name follows yyyy-MM-dd_Sicherung_<database name>.bak, so
						' backups sort by date.
						.FileName = Now.ToString("yyyy-MM-dd") & "_Sicherung_" & _App.Database.DataBaseName & ".bak"
						.Title = "Sicherungsdatei festlegen"
						.CheckPathExists = True
						.RestoreDirectory = True

						If .ShowDialog(Me) <> DialogResult.OK Then
							Exit Sub
						End If

						mDestPath = .FileName
						If mDestPath = "" Then Exit Sub
					End With
				End Using

			Case eDBMS.PostgreSQL

				' Without PgDumpPfad set, the method returns without a message.
				If _App.Database.PgDumpPfad = "" Then Exit Sub

				' mDataBasePath is still empty in this branch, so the dialog starts in My
				' Documents.
				If Directory.Exists(mDataBasePath) = False Then
					mDataBasePath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
				End If

				Using mSaveFileDialog As New SaveFileDialog
					With mSaveFileDialog
						.Filter = "PostgreSQL-Sicherung|*.backup"
						.FilterIndex = 1
						.InitialDirectory = mDataBasePath
						.FileName = Now.ToString("yyyy-MM-dd") & "_Sicherung_" & _App.Database.DataBaseName & ".backup"
						.Title = "Sicherungsdatei festlegen"
						.CheckPathExists = True
						.RestoreDirectory = True

						If .ShowDialog(Me) <> DialogResult.OK Then
							Exit Sub
						End If

						mDestPath = .FileName
						If mDestPath = "" Then Exit Sub
					End With
				End Using
			Case eDBMS.SQLite
				' The SQLite branch writes a copy of the database file, by default beside it.
				Using mSaveFileDialog As New SaveFileDialog With {.Filter = "MultiBaseCS-Datenbank|*.mbs", .InitialDirectory = Path.GetDirectoryName(_App.Database.DataBasePath),
					.FileName = Now.ToString("yyyy-MM-dd") & "_Sicherung_" & Path.GetFileNameWithoutExtension(_App.Database.DataBasePath) & ".mbs", .Title = "Sicherungsdatei festlegen", .RestoreDirectory = True}
					' Cancel or an empty file name ends the method.
					If mSaveFileDialog.ShowDialog(Me) <> DialogResult.OK OrElse mSaveFileDialog.FileName = "" Then Exit Sub
					mDestPath = mSaveFileDialog.FileName
				End Using

		End Select

		' An existing target is deleted first; if it still exists afterwards the method stops, so
		' an old file is never reported as the new backup.
		If File.Exists(mDestPath) = True Then
			File.Delete(mDestPath)
		End If

		If File.Exists(mDestPath) = True Then
			ZeigeMeldung("Die Sicherung war nicht erfolgreich", "Die bereits vorhandene Sicherungsdatei konnte nicht ersetzt werden.",
						 Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
			Exit Sub
		End If

		mFinish = False
		mErrorString = ""

		' BusyStart makes _App.IsBusy true for the duration, which makes the connect timer
		' postpone its checks and blocks switching to a recent database.
		_App.BusyStart("DoDataBaseBackup")
		Try
			ShowWaitBar("Datensicherung wird ausgeführt... Bitte warten...")
			Me.UseWaitCursor = True
			Me.Cursor = Cursors.WaitCursor

			' BackupDataBase returns whether the backup succeeded; the per-DBMS work happens
			' there.
			mFinish = _App.Database.BackupDataBase(mDestPath, "", "")

		Catch ex As Exception
			' The message is kept so the user sees it below instead of the generic text.
			mErrorString = ex.Message
			_App.AddErrorLog(ex.Message, cErrorSource, cErrorModul, "DoDataBaseBackup", 0, 0, "", False)

		Finally
			Me.UseWaitCursor = False
			Me.Cursor = Cursors.Default
			CloseWaitBar()
			' Finally closes the wait bar and ends the busy state even when BackupDataBase throws.
			_App?.BusyEnd("DoDataBaseBackup")
		End Try

		If mFinish = False Then
			ZeigeMeldung("Die Sicherung war nicht erfolgreich", If(mErrorString.Trim <> "", mErrorString.Trim, "Die Datenbank konnte nicht gesichert werden."),
						 Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
			Exit Sub
		End If

		ZeigeMeldung("Datensicherung abgeschlossen", "Die Datensicherung wurde erfolgreich in die Datei »" & mDestPath & "« geschrieben.",
					 Microsoft.Samples.TaskDialogIcon.Information, Microsoft.Samples.TaskDialogCommonButtons.Ok)

	End Sub

#End Region

#Region " Umzug der Datenbasis vorbereiten"

	Private Sub DoDataBaseUmzug()
		StartUmzugsassistent(_App)
	End Sub

#End Region

#Region " Kopfdaten Laufzeitfeld"

	''' <summary>
	''' One-shot: clears the header description only while it still shows the waiting text, so a
	''' description set in the meantime is kept; _WarteBeschreibung is reset either way.
	''' </summary>
	Private Sub _Timer_Description_Tick(sender As Object, e As EventArgs) Handles _Timer_Description.Tick
		With _Timer_Description
			.Stop()
			.Enabled = False
		End With

		If HeaderDescription = _WarteBeschreibung Then HeaderDescription = ""
		_WarteBeschreibung = ""
	End Sub

#End Region

#Region " Statusbar"

	''' <summary>
	''' Forwards the analysis module's status text to this form's status bar.
	''' </summary>
	Private Sub _Auswertungen_RefreshStatusBar(sStatusText As String) Handles _Auswertungen.RefreshStatusBar
		RefreshStatusBar(sStatusText)
	End Sub

#End Region

#Region " MainRibbon"

	''' <summary>
	''' Fills the ribbon's recent-database list. Observer builds and the IsNoLastDataBaseList admin
	''' setting pass Nothing with False instead of a list.
	''' </summary>
	Private Sub RefreshLastDataBases()

		Dim mLastDataBases As Dictionary(Of String, String)
		Dim mToolTips As Dictionary(Of String, String)

		If _MainRibbon Is Nothing Then Exit Sub
		If _App Is Nothing Then Exit Sub

		If _App.Version.AppType = eAppType.Observer Then
			_MainRibbon.RefreshLastDataBases(Nothing, False, Nothing)
			Exit Sub
		End If

		If _App.Optionen.AdminSettings.IsNoLastDataBaseList Then
			_MainRibbon.RefreshLastDataBases(Nothing, False, Nothing)
		Else

			'Liste der zuletzt verwendeten MultiBaseCS-Datenbanken abholen
			mLastDataBases = _App.NetObjects.Functions.GetLastDataBases(_App)

			'Tooltips aufbauen
			mToolTips = New Dictionary(Of String, String)

			' One tooltip per database, stored under the same key as its list entry.
			For Each mKey As String In mLastDataBases.Keys
				mToolTips(mKey) = _App.NetObjects.Functions.GetLastDataBaseTip(_App, mKey)
			Next

			'Datenbankliste bekannt geben
			_MainRibbon.RefreshLastDataBases(mLastDataBases, True, mToolTips)
		End If

	End Sub

#End Region

	''' <summary>
	''' Switches to NewDataBasePath, saving the current connection string first. When the switch
	''' fails and was not canceled, it reconnects with that saved string; the wait bar is closed in
	''' Finally on every exit.
	''' </summary>
	Public Sub ChangeDataBasePath(Optional ByVal NewDataBasePath As String = "")

		ShowWaitBar("Datenbankverbindung wird gewechselt... Bitte warten...")
		Try
			Dim mConnectionString As String = GetAktuelleVerbindung()
			Dim mCanceled As Boolean = False

			If ChangeConnection(NewDataBasePath, mCanceled) = True Then
				Exit Sub
			End If


			If mCanceled Then
				Exit Sub
			End If
			' Restores the previous connection after a failed, non-canceled switch.
			ChangeConnection(mConnectionString, mCanceled)

		Finally
			CloseWaitBar()
		End Try

	End Sub

	''' <summary>
	''' Blank entries are ignored, and switching is refused while an operation such as a backup has
	''' marked the application busy.
	''' </summary>
	Private Sub _MainRibbon_LastDataBaseClicked(ByVal ConnectionString As String) Handles _MainRibbon.LastDataBaseClicked

		If ConnectionString.Trim = "" Then Exit Sub

		If _App.IsBusy Then
			ZeigeMeldung("Ein Vorgang läuft noch", "Bitte beenden Sie zuerst den laufenden Prozess.",
						 Microsoft.Samples.TaskDialogIcon.Information, Microsoft.Samples.TaskDialogCommonButtons.Ok)
			Exit Sub
		End If

		ChangeDataBasePath(ConnectionString)
	End Sub

	''' <summary>
	''' Handles two navigation filters, and other menu values leave the list unchanged; recently
	''' changed data are sorted by ID_Daten descending, highest ID first.
	''' </summary>
	Private Sub NavBarControlEx_ListeSetFilter(ByVal nFilter As eMenuConstants) Handles NavBarControlEx.ListeSetFilter
		If _Liste Is Nothing Then Exit Sub
		Select Case nFilter
			Case eMenuConstants.NeuGeaenderteDaten ' neu geänderte Daten
				_Liste.SetFilter(clsBeobachtungenList.eFilterModus.Liste_Datum_ID_Daten, "", "ORDER BY tblDaten.ID_Daten DESC", "", False)
			Case eMenuConstants.NeuDatenDieLetzten24Stunden ' neue Daten innerhalb der letzten 24 Stunden gerechnet ab jetzt
				_Liste.SetFilter(clsBeobachtungenList.eFilterModus.Liste_Today, "", "", "", False)
		End Select
	End Sub

End Class
