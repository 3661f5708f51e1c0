Imports System.IO
Imports System.Data.Common
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Components
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' The open database of the application. A file path opens a SQLite file (.mbs); a connection
    ''' string "Provider=Npgsql;Host=…;Database=…" opens PostgreSQL (through Npgsql). The open
    ''' connection is OLEDBConnection (a DbConnection), the running transaction OLEDBTransaction.
    ''' </summary>
    Partial Public Class clsApplication_Database

        Private ReadOnly _App As clsApplication
        Private _Connection As DbConnection
        Private _DBMS As eDBMS = eDBMS.SQLite

        ''' <summary>
        ''' Parameter and Version receive this instance and the application, so both exist from
        ''' construction on, before any connection is opened.
        ''' </summary>
        Public Sub New(App As clsApplication)
            _App = App
            Parameter = New clsApplication_DatabaseParameter(Me, App)
            Version = New clsApplication_DatabaseVersion(Me, App)
        End Sub

        Public ReadOnly Property Parameter As clsApplication_DatabaseParameter
        Public ReadOnly Property Version As clsApplication_DatabaseVersion

        ''' <summary>Table version the program expects (clsTables.TableVersion).</summary>
        Public Property ApplicationTableVersion As Integer
        ''' <summary>Oldest table version the program can still open.</summary>
        Public Property MinTableVersion As Integer
        Public Property DoDataBaseChecks As Boolean = True
        Public Property CommandTimeOut As Integer
        ''' <summary>
        ''' Number of attempts when opening a database; the connect loops use Math.Max(1, …), so 0
        ''' or a negative value still gives one attempt, and 3 gives up to three attempts with a 200
        ''' ms (file) or 300 ms (PostgreSQL) pause after each failure.
        ''' </summary>
        Public Property MaxTryConnectDataBase As Integer = 1
        ''' <summary>
        ''' Executable started by BackupDataBase for PostgreSQL; the bare default name relies on
        ''' Process.Start finding pg_dump on the search path.
        ''' </summary>
        Public Property PgDumpPfad As String = "pg_dump"

        Public ReadOnly Property OLEDBConnection As DbConnection
            Get
                ' The connection stored by SetzeVerbindung, SQLite or Npgsql alike; Nothing while
                ' no database is open.
                Return _Connection
            End Get
        End Property

        ''' <summary>
        ''' Every query method passes this transaction along, so commands run inside it while it is
        ''' set; SchliesseVerbindung and CloseOpenTransaction roll it back and clear it.
        ''' </summary>
        Public Property OLEDBTransaction As DbTransaction

        Public ReadOnly Property DBMS As eDBMS
            Get
                Return _DBMS
            End Get
        End Property

        Public ReadOnly Property DBMSText As String
            Get
                Return _App.NetObjects.Access.DBMSShortText(_DBMS)
            End Get
        End Property

        ''' <summary>The connection string given to connect (may be "encrypted|…"); "" for a file.</summary>
        Public Property ConnectionString As String = ""
        ''' <summary>The database file; "" for a server database.</summary>
        Public Property DataBasePath As String = ""
        ''' <summary>
        ''' Set by the connect methods: the file name without extension for SQLite, or the Database
        ''' of the opened connection for PostgreSQL.
        ''' </summary>
        Public Property DataBaseName As String = ""
        ''' <summary>
        ''' For SQLite this is set to Environment.MachineName; for PostgreSQL it is the Host key,
        ''' else the Server key, else "".
        ''' </summary>
        Public Property DataBaseMachineName As String = ""

        ''' <summary>Machine\Database for servers, the full file path for files.</summary>
        Public ReadOnly Property DataBaseNameWithInstance As String
            Get
                ' A file path wins, e.g. "C:\d\a.mbs" is returned as is; otherwise machine "srv"
                ' with name "mb" gives "srv\mb", and an empty machine gives just "mb".
                If DataBasePath.Trim <> "" Then Return DataBasePath
                If DataBaseMachineName.Trim = "" Then Return DataBaseName
                Return DataBaseMachineName & "\" & DataBaseName
            End Get
        End Property

        Public ReadOnly Property IsDataBaseMachineLocal As Boolean
            Get
                ' Trimmed and lower-cased, so "LOCALHOST " counts as local; SQLite connections
                ' always pass because their machine name is set to this machine.
                Dim s As String = DataBaseMachineName.Trim.ToLowerInvariant
                Return s = "" OrElse s = "localhost" OrElse s = "127.0.0.1" OrElse s = "::1" OrElse s = Environment.MachineName.ToLowerInvariant
            End Get
        End Property

        ''' <summary>The schema of the program's tables ("" for SQLite).</summary>
        Public ReadOnly Property Schema As String
            Get
                ' Without a connection "" is returned and no lookup is made.
                If _Connection Is Nothing Then Return ""
                ' The application title and the current transaction go to the lookup, and NZ turns
                ' a null result into "".
                Return CStr(clsGlobalFunctions.NZ(_App.NetObjects.Access.GetSchemaName(_Connection, _App.Version.AppTitle, OLEDBTransaction), ""))
            End Get
        End Property

        ''' <summary>Longest SQL text the program builds (e.g. for IN lists).</summary>
        Public ReadOnly Property MaxQueryLength As Integer
            Get
                Return 900000
            End Get
        End Property

        ''' <summary>Temporary filter table of the observations (GUID_Daten, Flag_Filter).</summary>
        Public ReadOnly Property FilterTable As String
            Get
                Return "tmpFilterDaten"
            End Get
        End Property

        ''' <summary>Temporary filter table of the places (GUID_Ort, Flag_Filter).</summary>
        Public ReadOnly Property FilterTableOrte As String
            Get
                Return "tmpFilterOrte"
            End Get
        End Property

        ''' <summary>True when the database holds neither observations nor places.</summary>
        Public ReadOnly Property IsEmptyDataBase As Boolean
            Get
                If _Connection Is Nothing Then Return True
                ' One scalar query: EXISTS stops at the first row found, giving 1 when either
                ' table holds a row; a null result is mapped to 0 by NZ and so counts as empty.
                Return CInt(clsGlobalFunctions.NZ(ExecuteScalar("SELECT CASE WHEN EXISTS (SELECT 1 FROM tblDaten) OR EXISTS (SELECT 1 FROM tblGeometrie) THEN 1 ELSE 0 END"), 0)) = 0
            End Get
        End Property

        ''' <summary>True when the last data maintenance (parameter LastWartungDataBase) is more than 30 days ago or never ran.</summary>
        Public ReadOnly Property DataMaintenanceRequired As Boolean
            Get
                ' Without a connection no maintenance is requested.
                If _Connection Is Nothing Then Return False
                Dim d As Date
                ' The parameter must be exactly "dd.MM.yyyy" in the invariant culture; because the
                ' test is strict, a date 31 days before today gives True and one exactly 30 days
                ' back gives False.
                If Date.TryParseExact(Parameter.GetParameter(eParameter.LastWartungDataBase), "dd.MM.yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then
                    Return d < Today.AddDays(-30)
                End If
                ' An empty or unparseable parameter counts as maintenance never run.
                Return True
            End Get
        End Property

#Region "Connect"

        ''' <summary>
        ''' FailIfMissing makes opening a missing file fail instead of creating an empty database.
        ''' </summary>
        Friend Shared Function SQLiteConnectionString(FileName As String, Optional IsReadOnly As Boolean = False) As String
            Dim b As New Global.System.Data.SQLite.SQLiteConnectionStringBuilder()
            b.DataSource = FileName
            b.FailIfMissing = True
            b.ReadOnly = IsReadOnly
            Return b.ConnectionString
        End Function

        ''' <summary>
        ''' Connects to a database file (SQLite; a .udl/.txt file holding a connection string is
        ''' followed). On failure ErrorMsg is set, the previous connection stays and False is returned.
        ''' </summary>
        Public Function ConnectDataBase(DataBasePath As String, Optional IsShowMessages As Boolean = True, Optional IsReadOnly As Boolean = False,
                                        Optional ByRef ErrorMsg As String = "", Optional SetOracleToCI As Boolean = True) As Boolean
            ' Null becomes "", then whitespace and surrounding double quotes are stripped, so a
            ' pasted "\"C:\x.mbs\"" becomes C:\x.mbs.
            Dim sPfad As String = If(DataBasePath, "").Trim.Trim(""""c)
            Try
                If sPfad = "" Then Throw New ArgumentException("Es wurde keine Datenbank angegeben.")
                ' When the text holds a "|" and is not itself an existing file, only the part
                ' before the first "|" is used, e.g. "a.mbs|x" becomes "a.mbs".
                If sPfad.Contains("|") AndAlso Not File.Exists(sPfad) Then sPfad = sPfad.Split("|"c)(0).Trim
                If Path.GetExtension(sPfad).ToLowerInvariant = ".udl" AndAlso File.Exists(sPfad) Then
                    ' The first line that contains "=" and is neither a "[" section header nor a
                    ' ";" comment is the connection string; with no such line "" is passed on,
                    ' which has no provider and no Data Source and is rejected there as
                    ' unsupported.
                    Dim sCS As String = File.ReadAllLines(sPfad).Where(Function(z) z.Contains("=") AndAlso Not z.StartsWith("[") AndAlso Not z.StartsWith(";")).FirstOrDefault
                    Return ConnectDataBaseConnectionString(If(sCS, ""), ErrorMsg, IsShowMessages, True, SetOracleToCI)
                End If
                Dim oNeu As DbConnection = Nothing
                Dim oFehler As Exception = Nothing
                ' FileNotFoundException and NotSupportedException end the attempts at once, since
                ' a retry cannot change them; any other error is remembered and retried after 200
                ' ms.
                For nVersuch As Integer = 1 To Math.Max(1, MaxTryConnectDataBase)
                    Try
                        oNeu = CType(_App.NetObjects.Access.ConnectDataBase_File(sPfad, "", IsReadOnly, False), DbConnection)
                        Exit For
                    Catch ex As IO.FileNotFoundException
                        oFehler = ex : Exit For
                    Catch ex As NotSupportedException
                        oFehler = ex : Exit For
                    Catch ex As Exception
                        oFehler = ex
                        Threading.Thread.Sleep(200)
                    End Try
                Next
                ' On failure the last recorded error is thrown and reaches the outer Catch.
                If oNeu Is Nothing Then Throw If(oFehler, New Exception("Die Datenbank konnte nicht geöffnet werden."))
                ' The new connection has not yet replaced the old one, so a failure here disposes
                ' only the new one and the previous database stays open.
                Try
                    ' Also proves that the file is a SQLite database (else "file is not a database").
                    For Each sSql As String In {"SELECT COUNT(*) FROM sqlite_master", "PRAGMA busy_timeout=5000"}
                        Using cmd = oNeu.CreateCommand()
                            cmd.CommandText = sSql
                            cmd.ExecuteScalar()
                        End Using
                    Next
                Catch
                    oNeu.Dispose()
                    Throw
                End Try
                ' Only now is the old connection closed and the new one installed, after every
                ' check has passed.
                SetzeVerbindung(oNeu, eDBMS.SQLite)
                Me.DataBasePath = Path.GetFullPath(sPfad)
                ' Cleared here; ConnectDataBaseConnectionString sets it again after this call
                ' returns when it routed here.
                ConnectionString = ""
                DataBaseName = Path.GetFileNameWithoutExtension(sPfad)
                DataBaseMachineName = Environment.MachineName
                _App.AddApplicationLog("clsApplication_Database", "ConnectDataBase", "Verbunden", Me.DataBasePath)
                ' Raised last, so listeners see path, name and machine already updated.
                _App.OnDataBaseChanged()
                Return True
            Catch ex As Exception
                ' Every failure ends here: ErrorMsg gets the message, the error is logged with the
                ' path, and False is returned.
                ErrorMsg = ex.Message
                _App.AddErrorLog(ex.Message, "clsApplication_Database", "Database", "ConnectDataBase", 0, 0, sPfad, False)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Connects with a connection string ("encrypted|…" is decrypted first). Provider=Npgsql (or
        ''' PostgreSQL) opens PostgreSQL; Provider=SQLite or a Data Source ending in a file opens
        ''' SQLite. On failure ErrorMsg is set, the previous connection stays and False is returned.
        ''' </summary>
        Public Function ConnectDataBaseConnectionString(ConnectionString As String, Optional ByRef ErrorMsg As String = "", Optional IsShowMessages As Boolean = False,
                                                        Optional IsCheck As Boolean = True, Optional SetOracleToCI As Boolean = True) As Boolean
            Try
                ' Decrypted first, so an "encrypted|…" string and a plain one are parsed alike.
                Dim sKlar As String = _App.NetObjects.Access.ConnectionString_Decrypt(If(ConnectionString, ""))
                Dim b As New DbConnectionStringBuilder With {.ConnectionString = sKlar}
                Dim sProvider As String = If(b.ContainsKey("Provider"), CStr(b("Provider")), "").Trim.ToLowerInvariant
                ' Removing Provider leaves only keys that are handed to the Npgsql constructor
                ' unchanged.
                b.Remove("Provider")

                ' Example: "Provider=SQLite;Data Source=C:\a.mbs" or just "Data Source=C:\a.mbs"
                ' for an existing file both open the file through ConnectDataBase, read-only off.
                If sProvider.StartsWith("sqlite") OrElse (sProvider = "" AndAlso b.ContainsKey("Data Source") AndAlso File.Exists(CStr(b("Data Source")))) Then
                    If Not ConnectDataBase(CStr(b("Data Source")), IsShowMessages, False, ErrorMsg, SetOracleToCI) Then Return False
                    ' ConnectDataBase cleared ConnectionString, so the original (possibly
                    ' encrypted) text is stored again.
                    Me.ConnectionString = ConnectionString
                    Return True
                End If

                ' Only a provider containing "npgsql" or "postgres" gets past here, e.g.
                ' "Provider=Npgsql" does and "Provider=SqlOleDb" throws.
                If Not (sProvider.Contains("npgsql") OrElse sProvider.Contains("postgres")) Then
                    Throw New NotSupportedException("Das Datenbanksystem «" & If(sProvider = "", "(ohne Provider)", sProvider) & "» wird hier nicht unterstützt. Unterstützt werden SQLite-Dateien und PostgreSQL (Provider=Npgsql).")
                End If

                ' Npgsql is loaded by name at run time; when the assembly is absent GetType
                ' returns Nothing (throwOnError False) and a NotSupportedException follows.
                Dim tNpgsql As Type = Type.GetType("Npgsql.NpgsqlConnection, Npgsql", False)
                If tNpgsql Is Nothing Then Throw New NotSupportedException("Der PostgreSQL-Treiber (Npgsql) ist nicht vorhanden.")
                Dim oNeu As DbConnection = Nothing
                Dim oFehler As Exception = Nothing
                For nVersuch As Integer = 1 To Math.Max(1, MaxTryConnectDataBase)
                    Try
                        oNeu = CType(Activator.CreateInstance(tNpgsql, b.ConnectionString), DbConnection)
                        oNeu.Open()
                        Exit For
                    Catch ex As Exception
                        ' Activator wraps constructor errors in TargetInvocationException; the
                        ' inner exception is kept so ErrorMsg shows the driver's own message.
                        oFehler = If(TypeOf ex Is Reflection.TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
                        ' A half-made connection is disposed before the next attempt, so none is
                        ' left open.
                        oNeu?.Dispose()
                        oNeu = Nothing
                        Threading.Thread.Sleep(300)
                    End Try
                Next
                ' oFehler is set on each failed attempt, so it is never Nothing when no connection
                ' was made.
                If oNeu Is Nothing Then Throw oFehler
                SetzeVerbindung(oNeu, eDBMS.PostgreSQL)
                Me.ConnectionString = ConnectionString
                DataBasePath = ""
                DataBaseName = oNeu.Database
                ' Host is preferred over Server; with neither, the name has no machine part and
                ' IsDataBaseMachineLocal treats it as local.
                DataBaseMachineName = If(b.ContainsKey("Host"), CStr(b("Host")), If(b.ContainsKey("Server"), CStr(b("Server")), ""))
                _App.AddApplicationLog("clsApplication_Database", "ConnectDataBaseConnectionString", "Verbunden", DataBaseNameWithInstance)
                _App.OnDataBaseChanged()
                Return True
            Catch ex As Exception
                ErrorMsg = ex.Message
                _App.AddErrorLog(ex.Message, "clsApplication_Database", "Database", "ConnectDataBaseConnectionString", 0, 0, "", False)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The order matters: the old connection is shut first, so its transaction rollback and
        ''' session log-off run against the old database, and then Parameter is reset for the new
        ''' one.
        ''' </summary>
        Private Sub SetzeVerbindung(Neu As DbConnection, Art As eDBMS)
            SchliesseVerbindung()
            _Connection = Neu
            _DBMS = Art
            Parameter.Reset()
        End Sub

        ''' <summary>
        ''' Each step swallows its own errors, so closing always finishes with no transaction and
        ''' _Connection set to Nothing, even after a failed rollback.
        ''' </summary>
        Private Sub SchliesseVerbindung()
            Try
                OLEDBTransaction?.Rollback()
            Catch
            End Try
            OLEDBTransaction = Nothing
            If _Connection IsNot Nothing Then
                Try
                    ' Called while _Connection still points at the old database, before it is
                    ' closed.
                    _App.Session_LogOff()
                Catch
                End Try
                Try
                    _Connection.Close()
                    _Connection.Dispose()
                Catch
                End Try
            End If
            _Connection = Nothing
        End Sub

        ''' <summary>Closes the connection and forgets the database.</summary>
        Public Sub ClearConnection()
            ' Unlike DisposeConnection, this also blanks the database identity and raises
            ' OnDataBaseChanged.
            SchliesseVerbindung()
            ConnectionString = ""
            DataBasePath = ""
            DataBaseName = ""
            DataBaseMachineName = ""
            Parameter.Reset()
            _App.OnDataBaseChanged()
        End Sub

        ''' <summary>Closes the connection when the program or a temporary application ends.</summary>
        Public Sub DisposeConnection()
            ' Leaves path, name and connection string in place and raises no change event.
            SchliesseVerbindung()
            Parameter.Reset()
        End Sub

        ''' <summary>Rolls back a transaction left open (e.g. by a module that is left).</summary>
        Public Sub CloseOpenTransaction(Reason As String)
            ' Does nothing when no transaction is open; rollback errors are ignored and only the
            ' Reason is logged.
            If OLEDBTransaction Is Nothing Then Return
            Try
                OLEDBTransaction.Rollback()
            Catch
            End Try
            OLEDBTransaction = Nothing
            _App.AddApplicationLog("clsApplication_Database", "CloseOpenTransaction", "Offene Transaktion zurückgesetzt", Reason)
        End Sub

#End Region

#Region "Queries"

        Private Sub PruefeVerbindung()
            ' Each query method calls this first, so a missing connection surfaces as this
            ' InvalidOperationException rather than failing inside the access helper.
            If _Connection Is Nothing Then Throw New InvalidOperationException("Es besteht keine Datenbankverbindung.")
        End Sub

        Public Function GetDataset(Sql As String) As DataSet
            PruefeVerbindung()
            ' Like the other query methods, this passes CommandTimeOut and the current
            ' transaction, so reads see uncommitted changes of that transaction.
            Return _App.NetObjects.Access.GetDataSet(_Connection, Sql, CommandTimeOut, False, OLEDBTransaction, True, 0)
        End Function

        ''' <summary>Runs a command; returns the rows affected.</summary>
        Public Function Execute(Sql As String) As Integer
            PruefeVerbindung()
            Return _App.NetObjects.Access.Execute(_Connection, Sql, CommandTimeOut, OLEDBTransaction, True)
        End Function

        Public Function ExecuteScalar(Sql As String) As Object
            PruefeVerbindung()
            Return _App.NetObjects.Access.ExecuteScalar(_Connection, Sql, CommandTimeOut, OLEDBTransaction, True)
        End Function

        Public Function DLookup(Expression As String, Table As String, Criteria As String) As Object
            PruefeVerbindung()
            Return _App.NetObjects.Access.DLookup(_Connection, Expression, Table, Criteria, CommandTimeOut, OLEDBTransaction, True)
        End Function

        ''' <summary>
        ''' Copies the database to DestinationPath: SQLite by VACUUM INTO, PostgreSQL by pg_dump
        ''' (PgDumpPfad). Returns False (and logs why) when it fails.
        ''' </summary>
        Public Function BackupDataBase(DestinationPath As String, UserName As String, Password As String) As Boolean
            PruefeVerbindung()
            Try
                ' VACUUM INTO requires the target not to exist, and pg_dump would overwrite it
                ' anyway, so an old file is deleted first.
                If File.Exists(DestinationPath) Then File.Delete(DestinationPath)
                Select Case _DBMS
                    Case eDBMS.SQLite
                        ' The target path goes in as parameter @p0, and no transaction is passed
                        ' here.
                        _App.NetObjects.Access.ExecuteNonQuery(_Connection, "VACUUM INTO @p0", New Dictionary(Of String, Object) From {{"@p0", DestinationPath}}, Nothing)
                    Case eDBMS.PostgreSQL
                        ' User and password come from the stored connection string, decrypted,
                        ' unless the caller supplies them.
                        Dim b As New DbConnectionStringBuilder With {.ConnectionString = _App.NetObjects.Access.ConnectionString_Decrypt(ConnectionString)}
                        ' pg_dump gets the host, the user, -F c for its custom archive format, -f
                        ' for the target file and the database name as the last argument.
                        Dim psi As New ProcessStartInfo(PgDumpPfad) With {.UseShellExecute = False, .RedirectStandardError = True, .CreateNoWindow = True,
                            .Arguments = "-h """ & DataBaseMachineName & """ -U """ & If(UserName <> "", UserName, If(b.ContainsKey("Username"), CStr(b("Username")), "")) & """ -F c -f """ & DestinationPath & """ """ & DataBaseName & """"}
                        Dim sPwd As String = If(Password <> "", Password, If(b.ContainsKey("Password"), CStr(b("Password")), ""))
                        ' The password reaches pg_dump through the PGPASSWORD environment
                        ' variable, and only when one is known.
                        If sPwd <> "" Then psi.EnvironmentVariables("PGPASSWORD") = sPwd
                        Using p As Process = Process.Start(psi)
                            ' Standard error is read to the end before waiting, so a full error
                            ' pipe cannot stall pg_dump; a non-zero exit code turns that text into
                            ' the error.
                            Dim sErr As String = p.StandardError.ReadToEnd
                            p.WaitForExit()
                            If p.ExitCode <> 0 Then Throw New Exception(sErr)
                        End Using
                    Case Else
                        Throw New NotSupportedException("Sicherung für " & DBMSText & " wird nicht unterstützt.")
                End Select
                ' The backup time is stored as DateTime ticks in text form, written before the
                ' target file is checked.
                Parameter.SetParameter(eParameter.DatabaseBackupTime, CStr(Now.Ticks))
                ' The result rests on the file being there, so a command that reports no error but
                ' writes nothing still yields False.
                Return File.Exists(DestinationPath)
            Catch ex As Exception
                _App.AddErrorLog(ex.Message, "clsApplication_Database", "Database", "BackupDataBase", 0, 0, DestinationPath, False)
                Return False
            End Try
        End Function

#End Region

    End Class

End Namespace
