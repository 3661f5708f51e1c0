Imports System.Data.Common
Imports System.Security.Cryptography
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Components

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' Database access on an open ADO.NET connection (SQLite or PostgreSQL here): lookups, counts,
    ''' data sets, commands, schema questions. The connection is passed in as Object and must be a
    ''' DbConnection; the transaction may be Nothing.
    ''' Parameterised forms take a dictionary of "@name" → value.
    ''' </summary>
    Public Class clsAccess

        ''' <summary>
        ''' Every command goes through here. The connection must be a DbConnection, otherwise an
        ''' InvalidOperationException is thrown. A closed connection is opened and left open,
        ''' because this class never closes it.
        ''' </summary>
        Private Shared Function Conn(Connection As Object) As DbConnection
            Dim c As DbConnection = TryCast(Connection, DbConnection)
            If c Is Nothing Then Throw New InvalidOperationException("Es besteht keine Datenbankverbindung.")
            If c.State <> ConnectionState.Open Then c.Open()
            Return c
        End Function

        ''' <summary>
        ''' Builds the command for every query below. A timeout of 0 or less keeps the provider's
        ''' default.
        ''' </summary>
        Private Shared Function NeuerBefehl(Connection As Object, Sql As String, Timeout As Integer, Transaction As Object,
                                            Optional Parameter As Dictionary(Of String, Object) = Nothing) As DbCommand
            Dim cmd As DbCommand = Conn(Connection).CreateCommand()
            cmd.CommandText = Sql
            If Timeout > 0 Then cmd.CommandTimeout = Timeout
            Dim t As DbTransaction = TryCast(Transaction, DbTransaction)
            ' The transaction is attached only when it belongs to this very connection object;
            ' otherwise the command runs without one.
            If t IsNot Nothing AndAlso t.Connection Is cmd.Connection Then cmd.Transaction = t
            If Parameter IsNot Nothing Then
                For Each kv In Parameter
                    Dim p As DbParameter = cmd.CreateParameter()
                    p.ParameterName = kv.Key
                    ' Nothing becomes DBNull, so a missing value is sent as SQL NULL.
                    p.Value = If(kv.Value, DBNull.Value)
                    cmd.Parameters.Add(p)
                Next
            End If
            Return cmd
        End Function

        ''' <summary>
        ''' Appends a condition. For example, "ID=1" gives " WHERE ID=1", text that already starts
        ''' with "where " is kept with a leading space, and blank criteria give "".
        ''' </summary>
        Private Shared Function Where(Criteria As String) As String
            If String.IsNullOrWhiteSpace(Criteria) Then Return ""
            Dim s As String = Criteria.Trim
            If s.StartsWith("WHERE ", StringComparison.OrdinalIgnoreCase) Then Return " " & s
            Return " WHERE " & s
        End Function

#Region "Queries with SQL text"

        ''' <summary>The first value of Expression in Table for the rows matching Criteria; Nothing when none.</summary>
        Public Function DLookup(Connection As Object, Expression As String, Table As String, Criteria As String,
                                Optional Timeout As Integer = 0, Optional Transaction As Object = Nothing, Optional IsThrowError As Boolean = True) As Object
            Try
                Using cmd = NeuerBefehl(Connection, "SELECT " & Expression & " FROM " & Table & Where(Criteria), Timeout, Transaction)
                    Dim o As Object = cmd.ExecuteScalar()
                    ' NULL and no row both come back as Nothing, so a caller cannot tell them
                    ' apart.
                    If o Is DBNull.Value Then Return Nothing
                    Return o
                End Using
            Catch
                ' The bare Throw passes the original exception on unchanged.
                If IsThrowError Then Throw
                Return Nothing
            End Try
        End Function

        ''' <summary>COUNT(Expression) over Table for the rows matching Criteria; -1 on error when errors are not thrown.</summary>
        Public Function DCount(Connection As Object, Expression As String, Table As String, Criteria As String,
                               Optional Timeout As Integer = 0, Optional Transaction As Object = Nothing, Optional IsThrowError As Boolean = True) As Integer
            Try
                Using cmd = NeuerBefehl(Connection, "SELECT COUNT(" & Expression & ") FROM " & Table & Where(Criteria), Timeout, Transaction)
                    ' COUNT comes back as a provider integer type, and CInt narrows it. A count
                    ' above Integer.MaxValue overflows, which gives -1 when errors are not thrown.
                    Return CInt(cmd.ExecuteScalar())
                End Using
            Catch
                If IsThrowError Then Throw
                Return -1
            End Try
        End Function

        ''' <summary>The result of a query as a data set (one table). With IsThrowError False an error gives Nothing.</summary>
        Public Function GetDataSet(Connection As Object, Sql As String, Optional Timeout As Integer = 0, Optional IsWithSchema As Boolean = False,
                                   Optional Transaction As Object = Nothing, Optional IsThrowError As Boolean = True, Optional MaxRecords As Integer = 0) As DataSet
            Try
                Dim ds As New DataSet
                ' The data set always holds exactly one table, the one LeseTabelle names "Table".
                ds.Tables.Add(LeseTabelle(NeuerBefehl(Connection, Sql, Timeout, Transaction), MaxRecords))
                Return ds
            Catch
                If IsThrowError Then Throw
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Reads the whole result into a DataTable. It disposes the command it is given, so callers
        ''' must not reuse that command.
        ''' </summary>
        Private Shared Function LeseTabelle(cmd As DbCommand, MaxRecords As Integer) As DataTable
            Using cmd
                Using r As DbDataReader = cmd.ExecuteReader()
                    Dim dt As New DataTable("Table")
                    For i As Integer = 0 To r.FieldCount - 1
                        Dim sName As String = r.GetName(i)
                        Dim n As Integer = 1
                        ' Repeated column names are numbered: two "ID" columns become "ID" and
                        ' "ID2", and a third becomes "ID3".
                        Do While dt.Columns.Contains(sName)
                            n += 1 : sName = r.GetName(i) & n
                        Loop
                        Dim t As Type = GetType(Object)
                        Try
                            t = r.GetFieldType(i)
                        Catch
                        End Try
                        ' If the provider cannot report a column's type, the column is typed
                        ' Object and accepts any value.
                        dt.Columns.Add(sName, If(t, GetType(Object)))
                    Next
                    ' One buffer serves every row; its values are handed to Rows.Add each time.
                    Dim werte(r.FieldCount - 1) As Object
                    Dim nZeilen As Integer = 0
                    Do While r.Read()
                        For i As Integer = 0 To r.FieldCount - 1
                            Try
                                werte(i) = r.GetValue(i)
                            Catch
                                werte(i) = DBNull.Value
                            End Try
                            ' Values that do not fit the column type are converted in invariant
                            ' culture. For example, text "12" in an Int64 column becomes 12, while
                            ' "abc" becomes DBNull instead of failing the whole read.
                            If werte(i) IsNot DBNull.Value AndAlso dt.Columns(i).DataType IsNot GetType(Object) AndAlso Not dt.Columns(i).DataType.IsInstanceOfType(werte(i)) Then
                                ' SQLite columns may hold values of another type than declared.
                                Try
                                    werte(i) = Convert.ChangeType(werte(i), dt.Columns(i).DataType, Globalization.CultureInfo.InvariantCulture)
                                Catch
                                    werte(i) = DBNull.Value
                                End Try
                            End If
                        Next
                        dt.Rows.Add(werte)
                        nZeilen += 1
                        ' With MaxRecords 5, reading stops after the fifth row. 0 or less reads
                        ' every row.
                        If MaxRecords > 0 AndAlso nZeilen >= MaxRecords Then Exit Do
                    Loop
                    ' Marks the loaded rows as Unchanged, so they do not count as new rows.
                    dt.AcceptChanges()
                    Return dt
                End Using
            End Using
        End Function

        ''' <summary>Runs a command; returns the number of rows affected (0 for DDL), -1 on error when errors are not thrown.</summary>
        Public Function Execute(Connection As Object, Sql As String, Optional Timeout As Integer = 0, Optional Transaction As Object = Nothing, Optional IsThrowError As Boolean = True) As Integer
            Try
                Using cmd = NeuerBefehl(Connection, Sql, Timeout, Transaction)
                    ' ExecuteNonQuery may report -1 for statements without a row count, which this
                    ' turns into 0. A result of -1 therefore only ever means an error.
                    Return Math.Max(cmd.ExecuteNonQuery(), 0)
                End Using
            Catch
                If IsThrowError Then Throw
                Return -1
            End Try
        End Function

        ''' <summary>The first column of the first row; Nothing when none (or on error when errors are not thrown).</summary>
        Public Function ExecuteScalar(Connection As Object, Sql As String, Optional Timeout As Integer = 0, Optional Transaction As Object = Nothing, Optional IsThrowError As Boolean = True) As Object
            Try
                Using cmd = NeuerBefehl(Connection, Sql, Timeout, Transaction)
                    Dim o As Object = cmd.ExecuteScalar()
                    If o Is DBNull.Value Then Return Nothing
                    Return o
                End Using
            Catch
                If IsThrowError Then Throw
                Return Nothing
            End Try
        End Function

        ''' <summary>Deletes the rows matching Criteria, in portions of BlockSize rows (rowid/ctid based); returns the rows deleted.</summary>
        Public Function DeleteRows(Connection As Object, Table As String, Criteria As String, Optional BlockSize As Integer = 1000, Optional Timeout As Integer = 0,
                                   Optional Transaction As Object = Nothing, Optional Progress As Object = Nothing,
                                   Optional IsShowProgress As Boolean = False, Optional IsThrowError As Boolean = True, Optional IsVacuum As Boolean = False) As Integer
            Try
                Dim nGesamt As Integer = 0
                Dim bSQLite As Boolean = clsGlobalFunctions.DBMSOf(Connection) = eDBMS.SQLite
                Dim sSql As String
                If BlockSize > 0 AndAlso bSQLite Then
                    ' On SQLite, each pass deletes at most BlockSize rows picked by rowid. Every
                    ' other database system takes the ctid form below.
                    sSql = "DELETE FROM " & Table & " WHERE rowid IN (SELECT rowid FROM " & Table & Where(Criteria) & " LIMIT " & BlockSize & ")"
                ElseIf BlockSize > 0 Then
                    sSql = "DELETE FROM " & Table & " WHERE ctid IN (SELECT ctid FROM " & Table & Where(Criteria) & " LIMIT " & BlockSize & ")"
                Else
                    ' A BlockSize of 0 or less deletes everything in one statement.
                    Return Execute(Connection, "DELETE FROM " & Table & Where(Criteria), Timeout, Transaction, True)
                End If
                Do
                    Dim n As Integer = Execute(Connection, sSql, Timeout, Transaction, True)
                    nGesamt += n
                    ' The loop ends on the first pass that deletes fewer rows than BlockSize. For
                    ' example, 2500 rows at 1000 give 1000, 1000 and 500, for a total of 2500.
                    ' Exactly 2000 rows need a third pass that deletes 0.
                    If n < BlockSize Then Exit Do
                Loop
                ' VACUUM runs only on SQLite without a transaction, because SQLite cannot vacuum
                ' inside one. Its errors are ignored.
                If IsVacuum AndAlso bSQLite AndAlso Transaction Is Nothing Then Execute(Connection, "VACUUM", Timeout, Nothing, False)
                Return nGesamt
            Catch
                If IsThrowError Then Throw
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Sets Field = Value (SQL text, e.g. "0") on the rows matching Criteria, in portions of
        ''' BlockSize rows; returns the rows changed.
        ''' </summary>
        Public Function UpdateFieldValue(Connection As Object, Table As String, Field As String, Value As String, Criteria As String,
                                         Optional BlockSize As Integer = 5000, Optional Timeout As Integer = 0, Optional Transaction As Object = Nothing,
                                         Optional Progress As Object = Nothing, Optional IsThrowError As Boolean = True) As Integer
            Try
                Dim bSQLite As Boolean = clsGlobalFunctions.DBMSOf(Connection) = eDBMS.SQLite
                Dim sKey As String = If(bSQLite, "rowid", "ctid")
                ' With no criteria every row would keep matching the subquery, so all rows are
                ' updated in one statement.
                If BlockSize <= 0 OrElse String.IsNullOrWhiteSpace(Criteria) Then
                    Return Execute(Connection, "UPDATE " & Table & " SET " & Field & "=" & Value & Where(Criteria), Timeout, Transaction, True)
                End If
                Dim nGesamt As Integer = 0
                Do
                    ' Value is inserted as SQL text, so a string needs its own quotes, e.g. "'x'".
                    ' The loop ends only when a pass changes fewer rows than BlockSize, so
                    ' Criteria must stop matching a row once Field has been set.
                    Dim n As Integer = Execute(Connection, "UPDATE " & Table & " SET " & Field & "=" & Value & " WHERE " & sKey & " IN (SELECT " & sKey & " FROM " & Table & Where(Criteria) & " LIMIT " & BlockSize & ")", Timeout, Transaction, True)
                    nGesamt += n
                    If n < BlockSize Then Exit Do
                Loop
                Return nGesamt
            Catch
                If IsThrowError Then Throw
                Return -1
            End Try
        End Function

        ''' <summary>Writes a long text into Column of the rows matching Criteria (as a parameter, so any length and content).</summary>
        Public Function UpdateTableCLOBItem(Connection As Object, Table As String, Column As String, Value As String, Criteria As String,
                                            Optional Timeout As Integer = 0, Optional Transaction As Object = Nothing, Optional Info As String = "") As Boolean
            ' The text travels as the @clob parameter, so quotes and length need no escaping.
            ' Nothing is written as "". Errors are not caught.
            Using cmd = NeuerBefehl(Connection, "UPDATE " & Table & " SET " & Column & "=@clob" & Where(Criteria), Timeout, Transaction,
                                    New Dictionary(Of String, Object) From {{"@clob", If(Value, "")}})
                ' True also when no row matched, since 0 is not below 0.
                Return cmd.ExecuteNonQuery() >= 0
            End Using
        End Function

#End Region

#Region "Parameterised queries"

        ''' <summary>The values as the parameters @p0, @p1, ... of a parameterised query.</summary>
        Public Shared Function Parameter(ParamArray Werte() As Object) As Dictionary(Of String, Object)
            Dim d As New Dictionary(Of String, Object)
            For i As Integer = 0 To Werte.Length - 1
                ' Names follow argument order: Parameter(5, "a") gives @p0 = 5 and @p1 = "a".
                d.Add("@p" & i, Werte(i))
            Next
            Return d
        End Function

        ''' <summary>The result of a parameterised query ("@name" parameters); at most MaxRecords rows when MaxRecords &gt; 0.</summary>
        Public Function GetDataTable(Connection As Object, Sql As String, Parameters As Dictionary(Of String, Object), Optional Transaction As Object = Nothing,
                                     Optional MaxRecords As Integer = 0, Optional Timeout As Integer = 0) As DataTable
            ' Unlike GetDataSet, errors are thrown and the bare table is returned.
            Return LeseTabelle(NeuerBefehl(Connection, Sql, Timeout, Transaction, Parameters), MaxRecords)
        End Function

        ''' <summary>Runs a parameterised command; returns the rows affected.</summary>
        Public Function ExecuteNonQuery(Connection As Object, Sql As String, Parameters As Dictionary(Of String, Object), Optional Transaction As Object = Nothing,
                                        Optional Timeout As Integer = 0) As Integer
            Using cmd = NeuerBefehl(Connection, Sql, Timeout, Transaction, Parameters)
                ' The provider's count is returned unadjusted; it is not clamped at 0 as in
                ' Execute.
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>The first value of a parameterised query; Nothing when none.</summary>
        Public Function ExecuteScalar(Connection As Object, Sql As String, Parameters As Dictionary(Of String, Object), Optional Transaction As Object = Nothing,
                                      Optional Timeout As Integer = 0) As Object
            Using cmd = NeuerBefehl(Connection, Sql, Timeout, Transaction, Parameters)
                Dim o As Object = cmd.ExecuteScalar()
                If o Is DBNull.Value Then Return Nothing
                Return o
            End Using
        End Function

#End Region

#Region "Schema"

        ''' <summary>Whether a table (or view) of that name exists.</summary>
        Public Function ExistTable(Connection As Object, Table As String, Optional Transaction As Object = Nothing, Optional IsThrowError As Boolean = False) As Boolean
            Try
                Dim o As Object
                If clsGlobalFunctions.DBMSOf(Connection) = eDBMS.SQLite Then
                    ' Compared in lower case on both sides, so "TBLARTEN" finds tblArten. Views
                    ' count as well.
                    o = ExecuteScalar(Connection, "SELECT COUNT(*) FROM sqlite_master WHERE type IN ('table','view') AND lower(name)=lower(@p0)",
                                      New Dictionary(Of String, Object) From {{"@p0", Table}}, Transaction)
                Else
                    ' Only the current schema is searched, so a table of the same name in another
                    ' schema is not found.
                    o = ExecuteScalar(Connection, "SELECT COUNT(*) FROM information_schema.tables WHERE lower(table_name)=lower(@p0) AND table_schema=current_schema()",
                                      New Dictionary(Of String, Object) From {{"@p0", Table}}, Transaction)
                End If
                Return CInt(clsGlobalFunctions.NZ(o, 0)) > 0
            Catch
                If IsThrowError Then Throw
                Return False
            End Try
        End Function

        ''' <summary>Whether Table has a column named Field.</summary>
        Public Function ExistField(Connection As Object, Table As String, Field As String, Optional Transaction As Object = Nothing) As Boolean
            Try
                ' The condition 1=0 returns no rows but still exposes the column names. A missing
                ' table ends in the empty Catch and gives False.
                Using cmd = NeuerBefehl(Connection, "SELECT * FROM " & Table & " WHERE 1=0", 0, Transaction)
                    Using r = cmd.ExecuteReader()
                        For i As Integer = 0 To r.FieldCount - 1
                            ' Brackets and double quotes around Field are ignored, so
                            ' "[Bemerkung]" matches the column Bemerkung, in any case.
                            If String.Equals(r.GetName(i), Field.Trim("["c, "]"c, """"c), StringComparison.OrdinalIgnoreCase) Then Return True
                        Next
                    End Using
                End Using
            Catch
            End Try
            Return False
        End Function

        ''' <summary>The schema that holds the program's tables ("" for SQLite, where there are none).</summary>
        Public Function GetSchemaName(Connection As Object, AppTitle As String, Optional Transaction As Object = Nothing) As Object
            If clsGlobalFunctions.DBMSOf(Connection) = eDBMS.SQLite Then Return ""
            ' Errors are not thrown here, so a failed query gives Nothing.
            Return ExecuteScalar(Connection, "SELECT current_schema()", 0, Transaction, False)
        End Function

        ''' <summary>Short name of a database system for the status bar.</summary>
        Public Function DBMSShortText(DBMS As eDBMS) As String
            Select Case DBMS
                ' Groups the SQLite and server variants under one short name. Values not listed
                ' return their enum name.
                Case eDBMS.SQLite, eDBMS.SQLite_Client, eDBMS.SQLite_Server, eDBMS.SQLite_Netzwerk, eDBMS.SQLite_Portable : Return "SQLite"
                Case eDBMS.PostgreSQL : Return "PostgreSQL"
                Case eDBMS.SQLServer, eDBMS.SqlangSqlServer : Return "SQL Server"
                Case eDBMS.LocalDB : Return "LocalDB"
                Case eDBMS.Oracle, eDBMS.SqlangOracle, eDBMS.SqlangOracleManaged, eDBMS.OLEDB_OracleDirekt : Return "Oracle"
                Case eDBMS.Access : Return "Access"
                Case eDBMS.MariaDB : Return "MariaDB"
                Case Else : Return DBMS.ToString
            End Select
        End Function

        ''' <summary>Turns an Oracle error text ("ORA-nnnnn: ...") into its message; other texts stay.</summary>
        Public Function TranslateOracleError(Message As String) As String
            Dim s As String = If(Message, "")
            ' For example, "ORA-00942: table or view does not exist" gives "table or view does not
            ' exist". Text before the code is dropped, and Singleline keeps any later lines.
            Dim m = Text.RegularExpressions.Regex.Match(s, "ORA-\d{5}:\s*(.*)", Text.RegularExpressions.RegexOptions.Singleline)
            If m.Success Then Return m.Groups(1).Value.Trim
            Return s
        End Function

#End Region

#Region "Files and connection strings"

        ''' <summary>
        ''' Opens a database file: SQLite files (.mbs, .sqlite, .db, …) are opened; Microsoft Access
        ''' files need the ACE OLE DB driver, which is not available here.
        ''' </summary>
        Public Function ConnectDataBase_File(FileName As String, Password As String, IsReadOnly As Boolean, IsExclusive As Boolean) As Object
            ' The extension is checked before the file's existence, so a missing .mdb still gives
            ' NotSupportedException.
            Select Case IO.Path.GetExtension(FileName).ToLowerInvariant
                Case ".mdb", ".accdb"
                    Throw New NotSupportedException("Microsoft Access-Dateien («" & FileName & "») können hier nicht geöffnet werden: der Microsoft Access-Datenbanktreiber (ACE OLE DB) ist nicht vorhanden.")
            End Select
            If Not IO.File.Exists(FileName) Then Throw New IO.FileNotFoundException("Die Datei «" & FileName & "» existiert nicht.", FileName)
            ' Every other extension is opened as SQLite, whatever it is.
            Dim c As New Global.System.Data.SQLite.SQLiteConnection(clsApplication_Database.SQLiteConnectionString(FileName, IsReadOnly))
            c.Open()
            Return c
        End Function

        ''' <summary>
        ''' Marks stored connection strings that are encrypted. The match ignores case.
        ''' </summary>
        Private Const cVerschluesselt As String = "encrypted|"

        Private Shared Function Schluessel() As Byte()
            Using sha As SHA256 = SHA256.Create()
                ' The key is the SHA-256 hash of a fixed text, so it is 32 bytes and the same on
                ' every call, which lets Encrypt and Decrypt agree.
                Return sha.ComputeHash(Text.Encoding.UTF8.GetBytes("MultiBaseCS|ConnectionString"))
            End Using
        End Function

        ''' <summary>A connection string stored as "encrypted|…" in plain text (others are returned as they are).</summary>
        Public Function ConnectionString_Decrypt(Value As String) As String
            Dim s As String = If(Value, "").Trim
            ' Values without the prefix are returned trimmed but otherwise unchanged.
            If Not s.StartsWith(cVerschluesselt, StringComparison.OrdinalIgnoreCase) Then Return s
            Dim daten As Byte() = Convert.FromBase64String(s.Substring(cVerschluesselt.Length))
            Using aes As Aes = Aes.Create()
                aes.Key = Schluessel()
                Dim iv(15) As Byte
                ' The layout matches ConnectionString_Encrypt: the first 16 bytes are the IV, and
                ' the rest is the ciphertext. Base64 that is not valid, or that decodes to fewer
                ' than 16 bytes, throws.
                Array.Copy(daten, iv, 16)
                aes.IV = iv
                Using dec = aes.CreateDecryptor()
                    Return Text.Encoding.UTF8.GetString(dec.TransformFinalBlock(daten, 16, daten.Length - 16))
                End Using
            End Using
        End Function

        ''' <summary>A connection string as "encrypted|…" (AES, random IV), for storing it.</summary>
        Public Function ConnectionString_Encrypt(Value As String) As String
            Dim s As String = If(Value, "")
            ' A value that is already encrypted is returned as it is, so encrypting twice changes
            ' nothing.
            If s.StartsWith(cVerschluesselt, StringComparison.OrdinalIgnoreCase) Then Return s
            Using aes As Aes = Aes.Create()
                aes.Key = Schluessel()
                ' A fresh IV on each call means the same text gives a different stored string
                ' every time, and ConnectionString_Decrypt still returns the original.
                aes.GenerateIV()
                Using enc = aes.CreateEncryptor()
                    Dim daten As Byte() = enc.TransformFinalBlock(Text.Encoding.UTF8.GetBytes(s), 0, Text.Encoding.UTF8.GetByteCount(s))
                    ' The IV is stored in front of the ciphertext, and the whole is Base64 after
                    ' the prefix, which is what ConnectionString_Decrypt expects.
                    Return cVerschluesselt & Convert.ToBase64String(aes.IV.Concat(daten).ToArray)
                End Using
            End Using
        End Function

#End Region

    End Class

End Namespace
