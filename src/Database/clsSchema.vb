Imports System.IO
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports NORNERIO.Standard.BaseClasses.Enums

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' The database schema shipped with the program: Database/Schema.sql (tables and indexes,
    ''' written for SQLite; turned into PostgreSQL types when needed) and Database/RefData.sql (the
    ''' small reference data), both embedded in the program.
    ''' </summary>
    Public NotInheritable Class clsSchema

        ''' <summary>
        ''' The private constructor keeps the class from being instantiated, so it is used only
        ''' through its shared members.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Names of the manifest resources embedded in the assembly; each must match the resource
        ''' name exactly, because LeseSkript looks it up by this string and throws when it is
        ''' absent.
        ''' </summary>
        Friend Const cSchemaResource As String = "MultiBaseCS.Database.Schema.sql"
        Friend Const cRefDataResource As String = "MultiBaseCS.Database.RefData.sql"

        ''' <summary>
        ''' Reads a whole embedded script on every call. CreateSchema reads the schema script twice
        ''' (once itself and once through CreateIndexes) and the reference-data script once.
        ''' </summary>
        Private Shared Function LeseSkript(Resource As String) As String
            Using s As Stream = GetType(clsSchema).Assembly.GetManifestResourceStream(Resource)
                ' GetManifestResourceStream gives Nothing for an unknown name, so a renamed or
                ' unembedded script fails here with a German message instead of a null error
                ' later.
                If s Is Nothing Then Throw New FileNotFoundException("Das Datenbankschema «" & Resource & "» ist im Programm nicht vorhanden.")
                ' This StreamReader overload also detects byte order marks, so a UTF-8 BOM at the
                ' start of the script does not end up in the first statement.
                Using r As New StreamReader(s, Text.Encoding.UTF8)
                    Return r.ReadToEnd
                End Using
            End Using
        End Function

        ''' <summary>The statements of a script: split at ";" ending a line; "--" comment lines dropped.</summary>
        Friend Shared Function Anweisungen(Skript As String) As List(Of String)
            ' Statements build up line by line in sb. A statement ends only when a line's trimmed
            ' text ends with ";", so a ";" in the middle of a line, or one followed by a trailing
            ' comment, does not split it.
            Dim lListe As New List(Of String)
            Dim sb As New Text.StringBuilder
            ' Removing CR first lets CRLF and LF scripts split the same way.
            For Each sZeile As String In Skript.Replace(vbCr, "").Split(ControlChars.Lf)
                Dim s As String = sZeile.TrimEnd
                ' Only whole comment lines are dropped; "--" after code on the same line stays in
                ' the statement. Example: "CREATE TABLE a (x INT);", "-- note", "CREATE INDEX i ON
                ' a (x);" gives two statements without the note.
                If s.TrimStart.StartsWith("--") Then Continue For
                sb.AppendLine(s)
                If s.EndsWith(";") Then
                    ' TrimEnd(";"c) removes every trailing semicolon, so a line of only ";" yields
                    ' an empty statement, which is skipped.
                    Dim sAnw As String = sb.ToString.Trim.TrimEnd(";"c).Trim
                    If sAnw <> "" Then lListe.Add(sAnw)
                    sb.Clear()
                End If
            Next
            ' A last statement without a closing ";" is still returned.
            If sb.ToString.Trim <> "" Then lListe.Add(sb.ToString.Trim)
            Return lListe
        End Function

        ''' <summary>
        ''' Only PostgreSQL is rewritten; SQLite text passes unchanged. Example: "ID INTEGER PRIMARY
        ''' KEY AUTOINCREMENT, Datum DATETIME" becomes "ID SERIAL PRIMARY KEY, Datum TIMESTAMP". The
        ''' \b bounds keep longer words such as DATETIME2 untouched.
        ''' </summary>
        Private Shared Function FuerDBMS(Sql As String, DBMS As eDBMS) As String
            If DBMS <> eDBMS.PostgreSQL Then Return Sql
            Dim s As String = Regex.Replace(Sql, "INTEGER\s+PRIMARY\s+KEY\s+AUTOINCREMENT", "SERIAL PRIMARY KEY", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bDATETIME\b", "TIMESTAMP", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bREAL\b", "DOUBLE PRECISION", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bBLOB\b", "BYTEA", RegexOptions.IgnoreCase)
            Return s
        End Function

        Private Shared Sub Ausfuehren(App As clsApplication, Connection As DbConnection, Transaction As DbTransaction, Sql As String)
            App.NetObjects.Access.Execute(Connection, Sql, 0, Transaction, True)
        End Sub

        ''' <summary>Creates the missing tables and indexes; fills the reference data when tblArten is empty.</summary>
        Public Shared Sub CreateSchema(App As clsApplication, Connection As DbConnection, Transaction As DbTransaction, DBMS As eDBMS)
            ' Statements run in script order, so a table must come after the tables it refers to.
            ' Index statements are held back until every table and added column exists.
            For Each sAnw As String In Anweisungen(LeseSkript(cSchemaResource))
                If sAnw.StartsWith("CREATE INDEX", StringComparison.OrdinalIgnoreCase) Then Continue For
                Ausfuehren(App, Connection, Transaction, FuerDBMS(sAnw, DBMS))
                ' Gets the unconverted SQLite text; ErgaenzeSpalten parses it and converts its own
                ' ALTER statements.
                ErgaenzeSpalten(App, Connection, Transaction, DBMS, sAnw)
            Next
            CreateIndexes(App, Connection, Transaction, DBMS, "")
            ' Reference data is loaded only into an empty tblArten, so a database that already has
            ' species keeps them. These statements are not passed through FuerDBMS.
            If App.NetObjects.Access.DCount(Connection, "*", "tblArten", "", 0, Transaction, True) = 0 Then
                For Each sAnw As String In Anweisungen(LeseSkript(cRefDataResource))
                    Ausfuehren(App, Connection, Transaction, sAnw)
                Next
            End If
            ' A new database gets its administrator: login "Admin" with an empty password, to be
            ' changed at the first login; the Windows account that created the database signs in as
            ' this administrator (CheckUserLogin tries the Windows login first).
            If App.NetObjects.Access.DCount(Connection, "*", "tblUser", "", 0, Transaction, True) = 0 Then
                ' The "B" format gives the GUID in braces, upper-cased. The same GUID is the user
                ' key and, together with the empty password, the input of the stored hash.
                Dim sGUID As String = Guid.NewGuid.ToString("B").ToUpperInvariant
                App.NetObjects.Access.ExecuteNonQuery(Connection,
                    "INSERT INTO tblUser (GUID_User, Login, UserName, Password, ID_UserGroup, MaxListe, ChangePWD, WindowsLogin, UserSQL, Flag_Deleted) VALUES (@p0, @p1, @p2, @p3, @p4, 0, 1, @p5, '', 0)",
                    New Dictionary(Of String, Object) From {{"@p0", sGUID}, {"@p1", "Admin"}, {"@p2", "Administrator"},
                                                            {"@p3", clsApplication_User.PasswortHash(sGUID, "")}, {"@p4", CInt(clsEnums.eUserGroup.DatabaseAdmin)},
                                                            {"@p5", Environment.UserName}}, Transaction)
            End If
        End Sub

        ''' <summary>
        ''' Adds the columns of a CREATE TABLE statement that an existing (older) table lacks, as
        ''' plain nullable columns with their default (keys and constraints are not added later).
        ''' </summary>
        Private Shared Sub ErgaenzeSpalten(App As clsApplication, Connection As DbConnection, Transaction As DbTransaction, DBMS As eDBMS, CreateTable As String)
            ' Only a whole "CREATE TABLE IF NOT EXISTS name (...)" statement matches; other
            ' statements return at once. Singleline lets the column list span lines, and the
            ' greedy .* runs to the last ")".
            Dim m As Match = Regex.Match(CreateTable, "^CREATE TABLE IF NOT EXISTS\s+(\w+)\s*\((.*)\)\s*$", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            If Not m.Success Then Return
            Dim sTabelle As String = m.Groups(1).Value
            Dim hVorhanden As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Using cmd = Connection.CreateCommand()
                cmd.Transaction = Transaction
                ' WHERE 1=0 returns no rows, but the reader still reports every column name of the
                ' existing table.
                cmd.CommandText = "SELECT * FROM " & sTabelle & " WHERE 1=0"
                Using r = cmd.ExecuteReader()
                    For i As Integer = 0 To r.FieldCount - 1
                        hVorhanden.Add(r.GetName(i))
                    Next
                End Using
            End Using
            ' Each comma-separated piece is taken as one column definition, and its first word as
            ' the column name.
            For Each sDef As String In m.Groups(2).Value.Split(","c)
                Dim sSpalte As String = sDef.Trim
                If sSpalte = "" Then Continue For
                Dim sName As String = sSpalte.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)(0)
                ' The comparison ignores case, so a column "wert" counts as present for a
                ' definition "Wert".
                If hVorhanden.Contains(sName) Then Continue For
                sSpalte = Regex.Replace(sSpalte, "\b(PRIMARY\s+KEY|AUTOINCREMENT|UNIQUE)\b", "", RegexOptions.IgnoreCase)
                ' Example: "Aktiv INTEGER NOT NULL DEFAULT 0" is added as is, while "Name TEXT NOT
                ' NULL" is added as "Name TEXT", because existing rows would have no value for it.
                If Not Regex.IsMatch(sSpalte, "\bDEFAULT\b", RegexOptions.IgnoreCase) Then sSpalte = Regex.Replace(sSpalte, "\bNOT\s+NULL\b", "", RegexOptions.IgnoreCase)
                Ausfuehren(App, Connection, Transaction, FuerDBMS("ALTER TABLE " & sTabelle & " ADD COLUMN " & sSpalte.Trim, DBMS))
            Next
        End Sub

        ''' <summary>Creates the indexes of the schema that are missing (SchemaPrefix e.g. "public.").</summary>
        Public Shared Sub CreateIndexes(App As clsApplication, Connection As DbConnection, Transaction As DbTransaction, DBMS As eDBMS, SchemaPrefix As String)
            For Each sAnw As String In Anweisungen(LeseSkript(cSchemaResource))
                If Not sAnw.StartsWith("CREATE INDEX", StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim s As String = sAnw
                ' Inserts the schema before the table name. Example: "CREATE INDEX ix ON tblArten
                ' (Name)" with prefix "public." becomes "... ON public.tblArten (Name)". SQLite
                ' ignores the prefix.
                If SchemaPrefix <> "" AndAlso DBMS = eDBMS.PostgreSQL Then s = Regex.Replace(s, "\bON\s+", "ON " & SchemaPrefix, RegexOptions.IgnoreCase)
                Ausfuehren(App, Connection, Transaction, s)
            Next
        End Sub

    End Class

End Namespace
