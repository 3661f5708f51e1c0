' Decides which database connection the ribbon form opens, and provides database maintenance and
' import actions. ErmittleHomeVerbindung looks for the local named SQL Server service and uses
' FrageDienstStarten and the two IstDienstGestartet overloads to check it and optionally start it.
' It then creates the home database for the current edition, or falls back to a LocalDB database
' that CheckAndCreateStandardDataBase sets up through SMO. An empty return string means no usable
' connection, and the ByRef flag separates a user refusal from a technical dead end. ShrinkDBLog
' compacts the current database according to its DBMS. The two import routines run only in the
' BirdBase edition and replace letter text blocks from XML or replace the letter INI file.
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports Microsoft.Samples
Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Member"

#End Region

#Region "Properties"

#End Region

#Region "Standarddatenbank"

    ''' <summary>
    ''' Returns an OLE DB connection string: the local named instance when its service runs and its
    ''' home database can be created, otherwise the LocalDB standard database. It returns "" when
    ''' neither is available or the user declines the fallback, and sets VomAnwenderAbgebrochen to
    ''' True only in the declined case.
    ''' </summary>
    Private Function ErmittleHomeVerbindung(Optional ByVal MitRueckfrage As Boolean = False,
                                            Optional ByRef VomAnwenderAbgebrochen As Boolean = False) As String

        ' Sucht zunächst auf dem lokalen Rechner nach dem SQL Server (MultiBaseCS) als Home-Datenbank des
        ' Anwenders.
        ' Wenn der SQL Server eingerichtet ist, der Dienst dort jedoch nicht läuft, wird - wahlweise - auf
        ' Anfrage angeboten, den Dienst zu starten. Wird dies vom Nutzer abgelehnt, wird ggf., nach Prüfung der Existenz,
        ' auf die Standard-Datenbank zurückgegriffen.
        ' Gleiches gilt, wenn Probleme mit der Datenbank bestehen.

        Dim ServiceGestartet As Boolean = False
        ' Later decides whether the user is asked about the fallback. A machine that never had the
        ' service falls back to LocalDB without any question.
        Dim DienstVorhanden As Boolean = False
        Dim ServiceName As String = ""
        Dim MeldungDienstDB As String = ""

        ' Resets the ByRef flag so a reused caller variable never keeps a stale True; only the
        ' declined-dialog path sets it again.
        VomAnwenderAbgebrochen = False

        ' Without Windows services (Mono on Linux) there is neither the local SQL Server nor
        ' LocalDB: the test run uses the SQLite test database of clsTestKonfiguration.
        If Environment.OSVersion.Platform = PlatformID.Unix Then Return ErmittleZielverbindung("sqlite")

        Dim DienstController() As ServiceProcess.ServiceController
        ' Matches the display name trimmed and case-insensitively. It then keeps the service key
        ' name, because starting the service and re-reading its status need that name, not the
        ' display name.
        DienstController = ServiceProcess.ServiceController.GetServices()
        For Each DienstSingle As ServiceProcess.ServiceController In DienstController
            If DienstSingle.DisplayName.Trim.ToUpper = "SQL Server (MultiBaseCS)".Trim.ToUpper Then
                DienstVorhanden = True
                ServiceName = DienstSingle.ServiceName
                ServiceGestartet = IstDienstGestartet(DienstSingle.Status)
                ' The first matching service wins. If none matches, ServiceGestartet stays False
                ' and MeldungDienstDB stays empty, so the fallback log line carries no cause.
                Exit For
            End If
        Next
        If DienstVorhanden = True And ServiceGestartet = False Then
            MeldungDienstDB = "Der Dienst «SQL Server (MultiBaseCS)» wird derzeit nicht ausgeführt."
            _App.AddTextLog("Testlauf",
                           "Der Dienst «" & ServiceName & "» ist eingerichtet, laeuft aber nicht.",
                           "")
            If MitRueckfrage = True Then
                ' The start is attempted only after the user agrees. A start exception is only
                ' logged, so the status read afterwards decides the outcome, not the exception.
                If FrageDienstStarten() = True Then
                    Try
                        StartService(ServiceName)
                    Catch ex As Exception
                        _App.AddTextLog("Testlauf",
                                        "Der Dienst «" & ServiceName & "» konnte nicht gestartet werden: " & ex.Message,
                                        "")
                    End Try
                    ' Re-reads the status by name through a fresh controller. A StartPending state
                    ' already counts as started here.
                    ServiceGestartet = IstDienstGestartet(ServiceName)
                    If ServiceGestartet = True Then
                        MeldungDienstDB = ""
                    Else
                        MeldungDienstDB = "Der Dienst «SQL Server (MultiBaseCS)» ließ sich nicht starten."
                    End If
                End If
            End If
        End If

        If ServiceGestartet = True Then
            Dim ErrorMessage As String

            ' ------- Datenbank anlegen, falls noch nicht vorhanden
            ErrorMessage = ""
            ' The home database is created for the running edition. A False result turns the flow
            ' back to the LocalDB fallback below, exactly as if the service were down.
            Select Case _App.Version.AppEdition
                Case clsEnums.eAppEdition.MultiBaseBirdBase
                    If _App.NetObjects.Functions.CreateAndInitDatabase_MultiBaseCS_BirdBase(ErrorMessage) = False Then
                        ServiceGestartet = False
                    End If

                Case Else
                    If _App.NetObjects.Functions.CreateAndInitDatabase_MultiBaseCS(ErrorMessage) = False Then
                        ServiceGestartet = False
                    End If

            End Select
            If ServiceGestartet = False Then
                MeldungDienstDB = "Die Verbindung zum lokalen SQL-Server konnte nicht hergestellt werden."
                ' For example, a cause text "Login failed" produces "...hergestellt werden."
                ' followed by two line breaks, "Fehlerursache:", a line break and "Login failed".
                If ErrorMessage.Trim <> "" Then
                    MeldungDienstDB &= vbCrLf & vbCrLf & "Fehlerursache:" & vbCrLf & ErrorMessage.Trim
                End If
            End If
        End If

        If ServiceGestartet = True Then

            ' The map-data database is initialised only on the local-server path, and its result
            ' is not checked.
            _App.NetObjects.Functions.CreateAndInitDatabase_MapData()

            ' Uses the same edition switch as the creation step, so the string points to the
            ' catalog just created. The data source is the machine name plus the named instance,
            ' e.g. PC01\MULTIBASECS.
            Select Case _App.Version.AppEdition
                Case clsEnums.eAppEdition.MultiBaseBirdBase
                    Return "Provider=SQLOLEDB.1;Password=YOUR_PASSWORD;User ID=MultiBaseCS_HomeUser;Initial Catalog=MultiBaseCS_BirdBaseBeringer;Data Source=" & Environment.MachineName & "\MULTIBASECS"
                Case Else
                    Return "Provider=SQLOLEDB.1;Password=YOUR_PASSWORD;User ID=MultiBaseCS_HomeUser;Initial Catalog=MultiBaseCS_Home;Data Source=" & Environment.MachineName & "\MULTIBASECS"
            End Select
        Else

            ' Line breaks in the cause are replaced by spaces so the whole entry stays on one log
            ' line.
            _App.AddTextLog("Testlauf",
                         "Home-DB auf lokalem SQL-Server nicht verfuegbar" &
                             ", weiche auf LocalDB aus." &
                             If(MeldungDienstDB.Trim() <> "", " Ursache: " & MeldungDienstDB.Trim().Replace(vbCrLf, " "), ""),
                         "")

            ' Only a user who has the local service installed is warned that the standard database
            ' lacks their data, and only when the caller allows questions.
            If MitRueckfrage = True AndAlso DienstVorhanden = True Then
                Dim sbMeldung As New System.Text.StringBuilder
                sbMeldung.AppendLine(MeldungDienstDB)
                sbMeldung.AppendLine()
                sbMeldung.AppendLine("Die Standard-Datenbank enthält Ihre bisherigen Beobachtungen nicht.")
                sbMeldung.AppendLine()
                sbMeldung.Append("Möchten Sie stattdessen die Standard-Datenbank (LocalDB) verwenden?")

                ' Resets the wait cursor and hides the splash while the modal dialog is open.
                Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                SplashSetVisible(False)

                Dim Antwort As AKTaskDialogCommonButtons
                Antwort = _App.ShowTaskDialog(_App.System.MainWindow,
                                           _App.Version.AppTypeTextWithVersion,
                                           "SQL-Server-Verbindung fehlgeschlagen",
                                           TaskDialogIcon.Warning,
                                           sbMeldung.ToString,
                                           TaskDialogCommonButtons.Yes Or TaskDialogCommonButtons.No,
                                           "",
                                           250,
                                           "",
                                           TaskDialogIcon.Information)
                ' Any answer other than Yes, including closing the dialog, counts as a refusal.
                ' The splash then stays hidden and "" is returned with the cancel flag set.
                If Antwort <> AKTaskDialogCommonButtons.Yes Then
                    VomAnwenderAbgebrochen = True
                    Return ""
                End If

                SplashSetVisible(True)
            End If

            ' Without LocalDB there is nothing left to try. The return is "" with the cancel flag
            ' still False, so callers can tell this from a user refusal.
            If IsLocalDBInstalled() = False Then
                _App.AddTextLog("Testlauf",
                            "ABBRUCH: Weder lokaler SQL-Server (MultiBaseCS) noch SQL-Server (LocalDB) ist verfuegbar.",
                            "")
                Return ""
            End If

            If CheckAndCreateStandardDataBase() = True Then
                Dim LocalDBPath As String = _App.Version.LocalDBPath
                ' The trailing backslash is stripped, e.g. "C:\Data\" becomes "C:\Data", so the
                ' joined file path is "C:\Data\MultiBaseCS_Standard.mdf".
                ' CheckAndCreateStandardDataBase trims the same way, so both refer to the same
                ' file.
                If LocalDBPath.EndsWith("\") = True Then
                    LocalDBPath = LocalDBPath.Substring(0, LocalDBPath.Length - 1)
                End If
                Return "Provider=SQLNCLI11.1;Data Source=(LocalDb)\MSSQLLocalDB;Integrated Security=SSPI;Initial Catalog=MultiBaseCS_Standard;AttachDBFilename=" & LocalDBPath & "\MultiBaseCS_Standard.mdf"
            Else
                _App.AddTextLog("Testlauf",
                             "ABBRUCH: Die LocalDB-Standarddatenbank (MultiBaseCS_Standard) konnte nicht bereitgestellt werden.",
                             "")
                Return ""
            End If
        End If

    End Function

    ''' <summary>
    ''' Shows a Yes/No question with the default cursor and the splash hidden. The splash is
    ''' restored whatever the answer, and the result is True only for Yes.
    ''' </summary>
    Private Function FrageDienstStarten() As Boolean

        Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        SplashSetVisible(False)

        Dim Antwort As AKTaskDialogCommonButtons
        Antwort = _App.ShowTaskDialog(_App.System.MainWindow,
                                    _App.Version.AppTypeTextWithVersion,
                                    "Der Datenbankdienst wird nicht ausgeführt",
                                    TaskDialogIcon.Warning,
                                    "Der Dienst «SQL Server (MultiBaseCS)» wird derzeit nicht ausgeführt. Ihre Beobachtungen sind dadurch nicht erreichbar." & vbCrLf & vbCrLf & "Möchten Sie, dass MultiBaseCS versucht, den Dienst zu starten?",
                                    TaskDialogCommonButtons.Yes Or TaskDialogCommonButtons.No,
                                    "",
                                    250,
                                    "",
                                    TaskDialogIcon.Information)

        SplashSetVisible(True)
        Return Antwort = AKTaskDialogCommonButtons.Yes
    End Function

    ''' <summary>
    ''' Opens a fresh controller to read the current status. Any failure, such as an unknown service
    ''' name, returns False, so callers treat the service as not running.
    ''' </summary>
    Private Function IstDienstGestartet(ByVal DienstName As String) As Boolean
        Try
            Using BackgroundServiceController As New ServiceProcess.ServiceController(DienstName)
                Return IstDienstGestartet(BackgroundServiceController.Status)
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only Stopped, StopPending, Paused and PausePending count as not started. Running,
    ''' StartPending and ContinuePending all count as started.
    ''' </summary>
    Private Function IstDienstGestartet(ByVal Status As ServiceProcess.ServiceControllerStatus) As Boolean
        Select Case Status
            Case ServiceProcess.ServiceControllerStatus.Stopped
                Return False
            Case ServiceProcess.ServiceControllerStatus.StopPending
                Return False
            Case ServiceProcess.ServiceControllerStatus.Paused
                Return False
            Case ServiceProcess.ServiceControllerStatus.PausePending
                Return False
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Ensures that the LocalDB database MultiBaseCS_Standard exists, backed by the mdf file in
    ''' LocalDBPath, and that it contains a marker table named cAppTitle. It returns True only when
    ''' both are confirmed. Any exception is shown to the user, even when the caller asked no
    ''' questions, and gives False. The wait bar is always closed in Finally.
    ''' </summary>
    Private Function CheckAndCreateStandardDataBase() As Boolean

        Try

            ShowWaitBar("Verbindung mit der MultiBaseCS Datenbank wird hergestellt...")

            Dim Server As New Microsoft.SqlServer.Management.Smo.Server("(LocalDB)\MSSQLLocalDB")

            For ServerLoginCounter As Integer = 0 To Server.Logins.Count - 1
                ' Sets the default language of the login for the current Windows identity to
                ' german. Alter writes that change to the server.
                If Server.Logins(ServerLoginCounter).Name.Trim.ToLower = Security.Principal.WindowsIdentity.GetCurrent.Name.ToString.Trim.ToLower Then
                    Server.Logins(ServerLoginCounter).Language = "german"
                    Server.Logins(ServerLoginCounter).Alter()
                End If
            Next

            Dim DataBasePath As String = _App.Version.LocalDBPath
            If DataBasePath.EndsWith("\") = True Then
                DataBasePath = DataBasePath.Substring(0, DataBasePath.Length - 1)
            End If

            ' A catalog entry whose mdf file is gone is dropped first, so a fresh database can be
            ' created at the expected path. Refresh reloads the collection so the Contains check
            ' below sees the drop.
            If Server.Databases.Contains("MultiBaseCS_Standard") Then
                If IO.File.Exists(DataBasePath & "\MultiBaseCS_Standard.mdf") = False Then
                    Server.Databases("MultiBaseCS_Standard").Drop()
                    Server.Alter()
                    Server.Databases.Refresh()
                End If
            End If

            ' Database instanzieren
            Dim DataBase As Microsoft.SqlServer.Management.Smo.Database
            ' This is only a local SMO description; nothing exists on the server until Create
            ' runs.
            DataBase = New Microsoft.SqlServer.Management.Smo.Database(Server, "MultiBaseCS_Standard")

            If Server.Databases.Contains("MultiBaseCS_Standard") = False Then

                With DataBase
                    ' Sets simple recovery and no auto-shrink, with one PRIMARY filegroup holding
                    ' one data file at the fixed path. The file grows in steps of 10240 KB, i.e.
                    ' 10 MB.
                    .DatabaseOptions.AutoShrink = False
                    .DatabaseOptions.RecoveryModel = Microsoft.SqlServer.Management.Smo.RecoveryModel.Simple
                    .FileGroups.Add(New Microsoft.SqlServer.Management.Smo.FileGroup(DataBase, "PRIMARY"))
                    .FileGroups(0).Files.Add(New Microsoft.SqlServer.Management.Smo.DataFile(DataBase.FileGroups(0), "MultiBaseCS_Standard", DataBasePath & "\MultiBaseCS_Standard.mdf"))
                    .FileGroups(0).Files(0).GrowthType = Microsoft.SqlServer.Management.Smo.FileGrowthType.KB
                    .FileGroups(0).Files(0).Growth = 10240
                    .Create()
                End With

                ' Polls until the catalog lists the new database. Each round checks, waits 11 ×
                ' 400 ms = 4.4 s while pumping messages, then checks again. Round 21 exceeds 20
                ' and returns False, after roughly 21 × 4.4 s ≈ 92 s of waiting.
                Dim DBLoopCounter As Integer = 0
                Do
                    DBLoopCounter += 1
                    If Server.Databases.Contains("MultiBaseCS_Standard") = True Then Exit Do
                    For i As Integer = 0 To 10
                        ' DoEvents keeps the wait bar and UI responsive while the thread sleeps.
                        System.Windows.Forms.Application.DoEvents()
                        Threading.Thread.Sleep(400)
                    Next
                    If Server.Databases.Contains("MultiBaseCS_Standard") = True Then Exit Do
                    If DBLoopCounter > 20 Then
                        Return False
                    End If
                Loop

            End If

            If Server.Databases.Contains("MultiBaseCS_Standard") = True Then
                ' Tables is reloaded from the server so a marker table from an earlier run is
                ' found. The existence of that table is what counts as an initialised database.
                DataBase.Tables.Refresh()
                If DataBase.Tables.Contains(cAppTitle) Then
                    Return True
                Else
                    ' Tabelle kreieren
                    Dim AppTable As Microsoft.SqlServer.Management.Smo.Table
                    ' The marker table has a single Int column ID and is named after cAppTitle.
                    AppTable = New Microsoft.SqlServer.Management.Smo.Table(DataBase, cAppTitle)

                    ' ------------------- ID
                    Dim IDColumn As Microsoft.SqlServer.Management.Smo.Column
                    IDColumn = New Microsoft.SqlServer.Management.Smo.Column(AppTable, "ID", Microsoft.SqlServer.Management.Smo.DataType.Int)

                    ' Spalte hinzufügen
                    AppTable.Columns.Add(IDColumn)

                    ' Table verwirklichen
                    AppTable.Create()

                    ' Uses the same 21-round, 4.4 s-per-round polling as for the database. Alter
                    ' and Refresh run before each check so the new table becomes visible.
                    Dim ProductLoopCounter As Integer = 0
                    Do
                        ProductLoopCounter += 1
                        DataBase.Alter()
                        DataBase.Tables.Refresh()
                        If DataBase.Tables.Contains(cAppTitle) = True Then Exit Do
                        For i As Integer = 0 To 10
                            System.Windows.Forms.Application.DoEvents()
                            Threading.Thread.Sleep(400)
                        Next
                        DataBase.Alter()
                        DataBase.Tables.Refresh()
                        If DataBase.Tables.Contains(cAppTitle) = True Then Exit Do
                        If ProductLoopCounter > 20 Then
                            Return False
                        End If
                    Loop

                End If

                ' Reached when the table has been created and seen, or when a round found it
                ' before the limit.
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ShowErrorMessage(ex, "")
            Return False
        Finally
            CloseWaitBar()
        End Try

    End Function

    ''' <summary>
    ''' On SQLite the file is rebuilt by VACUUM. Otherwise works only when the current database is on SQL Server. It looks up the log file of the
    ''' current database through db_id(). TRUNCATEONLY releases only unused space at the end of the
    ''' log file and ignores the target size 0.
    ''' </summary>
    Private Sub ShrinkDBLog()

        ' FileID stays "" on the SQLite path and when _App is Nothing, so no DBCC runs then.
        ' Result starts at 0, which leads to the failure message unless a later step sets it to 1.
        Dim FileID As String = ""
        Dim Result As Integer = 0

        If _App IsNot Nothing Then
            ' The VACUUM result is normalised to 1 or 0 so the success check below serves both
            ' DBMS paths.
            If _App.Database.DBMS = Enums.eDBMS.SQLite Then
                ' SQLite has no transaction log: VACUUM rebuilds the file without its free pages (-1 = failed).
                Result = If(_App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "VACUUM", _App.Database.CommandTimeOut, _App.Database.OLEDBTransaction, False) >= 0, 1, 0)
            ElseIf _App.Database.DBMS <> Enums.eDBMS.SQLServer Then
                ZeigeMeldung("Funktion nicht verfügbar",
                             "Diese Funktion steht für die aktuelle MultiBaseCS-Datenbank nicht zur Verfügung.",
                             TaskDialogIcon.Information,
                             TaskDialogCommonButtons.Ok)
                Exit Sub
            Else
            ' NZ turns a missing scalar into "", so a database without a log file gets no DBCC and
            ' ends with the failure message.
            FileID = NZ(_App.NetObjects.Access.ExecuteScalar(_App.Database.OLEDBConnection,
                                                                   "SELECT file_id FROM sys.master_files WHERE database_id=db_id() AND type_desc='LOG'",
                                                                   _App.Database.CommandTimeOut,
                                                                   _App.Database.OLEDBTransaction,
                                                                   True),
                               "")
            End If
        End If

        If FileID <> "" Then
            ' The file id from the query is inserted into the DBCC text as the file to shrink.
            Result = _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection,
                                                          "DBCC Shrinkfile (" & FileID & ", 0, TRUNCATEONLY)",
                                                          _App.Database.CommandTimeOut,
                                                          _App.Database.OLEDBTransaction,
                                                          True)
        End If

        ' Only a Result of exactly 1 counts as success; any other value shows the warning.
        If Result = 1 Then
            ZeigeMeldung("Transaktionsprotokoll verkleinert",
                         "Das Transaktionsprotokoll der Datenbank wurde verkleinert.",
                         TaskDialogIcon.Information,
                         TaskDialogCommonButtons.Ok)
        Else
            ZeigeMeldung("Verkleinern nicht möglich",
                         "Das Transaktionsprotokoll der Datenbank konnte nicht verkleinert werden.",
                         TaskDialogIcon.Warning,
                         TaskDialogCommonButtons.Ok)
        End If

    End Sub

#End Region

#Region "Spezial"

    ''' <summary>
    ''' Imports letter text blocks from an XML file, and only in the BirdBase edition. A first pass
    ''' over all Textbaustein elements collects the distinct numeric ID_Brieftyp values and deletes
    ''' every stored block of those letter types. A second pass builds and stores one
    ''' clsTextbaustein per valid element. Letter types that do not appear in the file are left
    ''' untouched.
    ''' </summary>
    Public Sub ImportTextbausteine()

        Dim FileNames As List(Of String)
        Dim BrieftypenGefunden As New List(Of Integer)

        If _App.Version.AppEdition <> clsEnums.eAppEdition.MultiBaseBirdBase Then Exit Sub

        FileNames = _App.ShowOpenFileDialog("Textbausteine importieren",
                                              cRegistryName,
                                              "LastImportTextbausteine",
                                              "XML-Dateien (*.xml)|*.xml",
                                              1,
                                              False)

        ' Returns when the dialog is cancelled or does not yield exactly one file.
        If FileNames.Count <> 1 Then Exit Sub

        If IO.File.Exists(FileNames(0)) = False Then
            ZeigeMeldung("Datei nicht gefunden",
                         "Die angegebene Datei ist nicht vorhanden.",
                         TaskDialogIcon.Warning,
                         TaskDialogCommonButtons.Ok)
            Exit Sub
        End If

        Dim xml As String = ""

        ' Prüfen, bei welchen Brieftypen Textbausteine vorhanden sind
        Using myFile As New IO.StreamReader(FileNames(0), clsTextKodierung.Ansi)
            xml = myFile.ReadToEnd()
        End Using

        Dim schiXmlDocument As New System.Xml.XPath.XPathDocument(New IO.StringReader(xml))
        Dim schiNavigator As System.Xml.XPath.XPathNavigator = schiXmlDocument.CreateNavigator
        schiNavigator.MoveToRoot()
        Dim schiDescendants As System.Xml.XPath.XPathNodeIterator

        ' The "//" path matches Textbaustein elements at any depth of the document.
        schiDescendants = schiNavigator.Select("//Textbaustein")
        Do While schiDescendants.MoveNext
            If schiDescendants.Current.SelectSingleNode("ID_Brieftyp") IsNot Nothing Then
                If IsNumber(schiDescendants.Current.SelectSingleNode("ID_Brieftyp").InnerXml) = True Then
                    ' Duplicates are skipped so each letter type is deleted only once, e.g. IDs 3,
                    ' 3, 5 give the list {3, 5}.
                    If BrieftypenGefunden.Contains(CInt(schiDescendants.Current.SelectSingleNode("ID_Brieftyp").InnerXml)) Then
                        Continue Do
                    Else
                        BrieftypenGefunden.Add(CInt(schiDescendants.Current.SelectSingleNode("ID_Brieftyp").InnerXml))
                    End If
                End If
            End If
        Loop

        Dim intIDBrieftyp As Integer = 0
        For Each intIDBrieftyp In BrieftypenGefunden
            ' The id is an Integer, so the concatenated SQL is purely numeric, e.g. "DELETE FROM
            ' tblTextbausteine WHERE ID_Brieftyp=3".
            _App.Database.Execute("DELETE FROM tblTextbausteine WHERE ID_Brieftyp=" & intIDBrieftyp)
        Next

        schiNavigator.MoveToRoot()
        ' The first pass exhausted the iterator, so the node set is selected again from the root.
        schiDescendants = schiNavigator.Select("//Textbaustein")

        Dim Textbaustein As clsTextbaustein
        Dim strGUID As String

        Do While schiDescendants.MoveNext

            ' Elements without a type or GUID node, with a non-numeric type, or with an empty GUID
            ' are skipped. A numeric type from such an element was still counted in the first
            ' pass, so its old blocks are deleted anyway.
            If schiDescendants.Current.SelectSingleNode("ID_Brieftyp") Is Nothing Then Continue Do
            If schiDescendants.Current.SelectSingleNode("GUID_Textbaustein") Is Nothing Then Continue Do

            If IsNumber(schiDescendants.Current.SelectSingleNode("ID_Brieftyp").InnerXml) = False Then Continue Do

            intIDBrieftyp = CInt(schiDescendants.Current.SelectSingleNode("ID_Brieftyp").InnerXml)

            strGUID = NZ(schiDescendants.Current.SelectSingleNode("GUID_Textbaustein").InnerXml, "").ToString()
            If GUID_Empty(strGUID) = True Then Continue Do

            ' Fields missing from the XML keep whatever value the constructor gives them, because
            ' each property below is set only when its node exists.
            Textbaustein = New clsTextbaustein(_App, strGUID)
            Textbaustein.ID_Brieftyp = intIDBrieftyp

            If schiDescendants.Current.SelectSingleNode("Bezeichnung") IsNot Nothing Then Textbaustein.Bezeichnung = NZ(schiDescendants.Current.SelectSingleNode("Bezeichnung").InnerXml, "").ToString()

            If schiDescendants.Current.SelectSingleNode("ID_Sort") IsNot Nothing Then
                ' A non-numeric ID_Sort leaves the sort value unchanged instead of raising an
                ' error.
                If IsNumber(NZ(schiDescendants.Current.SelectSingleNode("ID_Sort").InnerXml, "")) = True Then
                    Textbaustein.ID_Sort = CInt(NZ(schiDescendants.Current.SelectSingleNode("ID_Sort").InnerXml, ""))
                End If
            End If

            If schiDescendants.Current.SelectSingleNode("Content_German") IsNot Nothing Then
                ' InnerXml returns the text with markup escaped. Only &lt; and &gt; are turned
                ' back, so "&lt;b&gt;Text&lt;/b&gt;" becomes "<b>Text</b>", while &amp; and other
                ' entities stay escaped.
                xml = NZ(schiDescendants.Current.SelectSingleNode("Content_German").InnerXml, "").ToString()
                xml = xml.Replace("&lt;", "<")
                xml = xml.Replace("&gt;", ">")
                Textbaustein.Content_German = xml
            End If

            If schiDescendants.Current.SelectSingleNode("Content_English") IsNot Nothing Then
                ' Uses the same &lt;/&gt; unescaping as the German content.
                xml = NZ(schiDescendants.Current.SelectSingleNode("Content_English").InnerXml, "").ToString()
                xml = xml.Replace("&lt;", "<")
                xml = xml.Replace("&gt;", ">")
                Textbaustein.Content_English = xml
            End If

            If schiDescendants.Current.SelectSingleNode("Content_French") IsNot Nothing Then
                xml = NZ(schiDescendants.Current.SelectSingleNode("Content_French").InnerXml, "").ToString()
                xml = xml.Replace("&lt;", "<")
                xml = xml.Replace("&gt;", ">")
                Textbaustein.Content_French = xml
            End If

            If schiDescendants.Current.SelectSingleNode("Content_Spanish") IsNot Nothing Then
                xml = NZ(schiDescendants.Current.SelectSingleNode("Content_Spanish").InnerXml, "").ToString()
                xml = xml.Replace("&lt;", "<")
                xml = xml.Replace("&gt;", ">")
                Textbaustein.Content_Spanish = xml
            End If

            If schiDescendants.Current.SelectSingleNode("Flag_Visible") IsNot Nothing Then
                ' The value is trimmed, uppercased and compared with "1", "JA", "WAHR" and "TRUE".
                ' For example " ja " gives True, while "0" or an empty value gives False. A
                ' missing node leaves the flag unchanged; the same rule applies to the bold,
                ' italic and underline flags below.
                Dim strVisible As String = NZ(schiDescendants.Current.SelectSingleNode("Flag_Visible").InnerXml, "").ToString().Trim().ToUpper()
                If strVisible = "1" OrElse strVisible = "Ja".ToUpper OrElse strVisible = "Wahr".ToUpper OrElse strVisible = "true".ToUpper Then
                    Textbaustein.Flag_Visible = True
                Else
                    Textbaustein.Flag_Visible = False
                End If
            End If

            If schiDescendants.Current.SelectSingleNode("Flag_Bold") IsNot Nothing Then
                Dim strVisible As String = NZ(schiDescendants.Current.SelectSingleNode("Flag_Bold").InnerXml, "").ToString().Trim().ToUpper()
                If strVisible = "1" OrElse strVisible = "Ja".ToUpper OrElse strVisible = "Wahr".ToUpper OrElse strVisible = "true".ToUpper Then
                    Textbaustein.Flag_Bold = True
                Else
                    Textbaustein.Flag_Bold = False
                End If
            End If

            If schiDescendants.Current.SelectSingleNode("Flag_Italic") IsNot Nothing Then
                Dim strVisible As String = NZ(schiDescendants.Current.SelectSingleNode("Flag_Italic").InnerXml, "").ToString().Trim().ToUpper()
                If strVisible = "1" OrElse strVisible = "Ja".ToUpper OrElse strVisible = "Wahr".ToUpper OrElse strVisible = "true".ToUpper Then
                    Textbaustein.Flag_Italic = True
                Else
                    Textbaustein.Flag_Italic = False
                End If
            End If

            If schiDescendants.Current.SelectSingleNode("Flag_Underline") IsNot Nothing Then
                Dim strVisible As String = NZ(schiDescendants.Current.SelectSingleNode("Flag_Underline").InnerXml, "").ToString().Trim().ToUpper()
                If strVisible = "1" OrElse strVisible = "Ja".ToUpper OrElse strVisible = "Wahr".ToUpper OrElse strVisible = "true".ToUpper Then
                    Textbaustein.Flag_Underline = True
                Else
                    Textbaustein.Flag_Underline = False
                End If
            End If

            ' Each valid element is stored on its own, after all deletions of the first pass have
            ' already run.
            Textbaustein.Store()

        Loop

    End Sub

    ''' <summary>
    ''' Replaces the letter INI file with one the user selects, and only in the BirdBase edition.
    ''' The existing target is deleted first, because File.Copy without the overwrite argument fails
    ''' on an existing target.
    ''' </summary>
    Public Sub ImportBriefIni()


        If _App.Version.AppEdition <> clsEnums.eAppEdition.MultiBaseBirdBase Then Exit Sub

        Dim FileNames As List(Of String)
        FileNames = _App.ShowOpenFileDialog("BirdBase_Brief.ini importieren",
                                              cRegistryName,
                                              "LastImportBriefIni",
                                              "Ini-Dateien (*.ini)|*.ini",
                                              1,
                                              False)

        If FileNames.Count <> 1 Then Exit Sub

        If IO.File.Exists(FileNames(0)) = False Then
            ZeigeMeldung("Datei nicht gefunden",
                         "Die angegebene Datei ist nicht vorhanden.",
                         TaskDialogIcon.Warning,
                         TaskDialogCommonButtons.Ok)
            Exit Sub
        End If

        If IO.File.Exists(_App.Version.INIFile_BirdBase_Brief_Filename) = True Then IO.File.Delete(_App.Version.INIFile_BirdBase_Brief_Filename)

        ' If the file is still there after the delete, the import stops with a warning instead of
        ' letting the copy fail.
        If IO.File.Exists(_App.Version.INIFile_BirdBase_Brief_Filename) = True Then
            ZeigeMeldung("Import nicht möglich",
                         "Eine bereits vorhandene BirdBase_Brief.ini konnte nicht gelöscht werden.",
                         TaskDialogIcon.Warning,
                         TaskDialogCommonButtons.Ok)
            Exit Sub
        End If

        IO.File.Copy(FileNames(0), _App.Version.INIFile_BirdBase_Brief_Filename)

    End Sub

    ''' <summary>
    ''' Only delegates to DatenSammeln.
    ''' </summary>
    Private Sub SubTest()
        DatenSammeln()
    End Sub

#End Region

End Class
