Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Components
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' Named parameters of the open database, stored in tblParameter (Parameter = name, Wert =
    ''' text). The table version of the schema is the parameter "TableVersion".
    ''' </summary>
    Public Class clsApplication_DatabaseParameter

        Friend Const cTableVersion As String = "TableVersion"
        Friend Const cHasReferences As String = "HasReferences"
        Friend Const cHasIndexes As String = "HasIndexes"

        Private ReadOnly _Database As clsApplication_Database
        Private ReadOnly _App As clsApplication

        Public Sub New(Database As clsApplication_Database, App As clsApplication)
            _Database = Database
            _App = App
        End Sub

        ''' <summary>Forgets cached values (called when the connection changes).</summary>
        Friend Sub Reset()
        End Sub

        Private ReadOnly Property HatTabelle As Boolean
            Get
                Return _Database.OLEDBConnection IsNot Nothing AndAlso
                       _App.NetObjects.Access.ExistTable(_Database.OLEDBConnection, "tblParameter", _Database.OLEDBTransaction, False)
            End Get
        End Property

        ''' <summary>The value of a parameter by name; "" when it is not set (or there is no parameter table).</summary>
        Public Function GetValue(Name As String) As String
            If Not HatTabelle Then Return ""
            Dim o As Object = _App.NetObjects.Access.ExecuteScalar(_Database.OLEDBConnection, "SELECT Wert FROM tblParameter WHERE Parameter=@p0",
                                                                   New Dictionary(Of String, Object) From {{"@p0", Name}}, _Database.OLEDBTransaction)
            Return CStr(clsGlobalFunctions.NZ(o, ""))
        End Function

        ''' <summary>Writes a parameter by name (insert or update).</summary>
        Public Sub SetValue(Name As String, Value As String)
            If _Database.OLEDBConnection Is Nothing Then Throw New InvalidOperationException("Es besteht keine Datenbankverbindung.")
            Dim p As New Dictionary(Of String, Object) From {{"@p0", Name}, {"@p1", If(Value, "")}}
            If _App.NetObjects.Access.ExecuteNonQuery(_Database.OLEDBConnection, "UPDATE tblParameter SET Wert=@p1 WHERE Parameter=@p0", p, _Database.OLEDBTransaction) <= 0 Then
                _App.NetObjects.Access.ExecuteNonQuery(_Database.OLEDBConnection, "INSERT INTO tblParameter (Parameter, Wert) VALUES (@p0, @p1)", p, _Database.OLEDBTransaction)
            End If
        End Sub

        Public Function GetParameter(Parameter As eParameter) As String
            Return GetValue(Parameter.ToString)
        End Function

        Public Sub SetParameter(Parameter As eParameter, Value As String)
            SetValue(Parameter.ToString, Value)
        End Sub

        ''' <summary>Table version of the open database; 0 when it has no schema yet.</summary>
        Public Property TableVersion As Integer
            Get
                Dim n As Integer
                If Integer.TryParse(GetValue(cTableVersion), n) Then Return n
                Return 0
            End Get
            Set(value As Integer)
                SetValue(cTableVersion, CStr(value))
            End Set
        End Property

        ''' <summary>True when reference lists are present (species in tblArten), or marked as imported.</summary>
        Public Property HasReferences As Boolean
            Get
                If Not HatTabelle Then Return False
                If GetValue(cHasReferences) = "1" Then Return True
                Return _App.NetObjects.Access.DCount(_Database.OLEDBConnection, "*", "tblArten", "", _Database.CommandTimeOut, _Database.OLEDBTransaction, False) > 0
            End Get
            Set(value As Boolean)
                SetValue(cHasReferences, If(value, "1", "0"))
            End Set
        End Property

        ''' <summary>True once the indexes of the schema were created (Version.CheckIndexes).</summary>
        Public Property HasIndexes As Boolean
            Get
                Return GetValue(cHasIndexes) = "1"
            End Get
            Set(value As Boolean)
                SetValue(cHasIndexes, If(value, "1", "0"))
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Structure of the open database: whether it must and can be brought to the program's table
    ''' version, doing so from the schema shipped with the program (Database/Schema.sql), and the
    ''' indexes.
    ''' </summary>
    Public Class clsApplication_DatabaseVersion

        Private ReadOnly _Database As clsApplication_Database
        Private ReadOnly _App As clsApplication

        Public Sub New(Database As clsApplication_Database, App As clsApplication)
            _Database = Database
            _App = App
        End Sub

        ''' <summary>True when the database's table version is below the program's (0 = no schema yet).</summary>
        Public ReadOnly Property MustUpdateDataBase As Boolean
            Get
                If _Database.OLEDBConnection Is Nothing Then Return False
                Return _Database.Parameter.TableVersion < _Database.ApplicationTableVersion
            End Get
        End Property

        ''' <summary>
        ''' Whether the structure can be brought up to date: a database without schema or with a
        ''' table version between MinTableVersion and the program's can; a newer one cannot.
        ''' </summary>
        Public Function CanUpdateDataBase(ByRef ErrorMsg As String) As Boolean
            If _Database.OLEDBConnection Is Nothing Then
                ErrorMsg = "Es besteht keine Datenbankverbindung."
                Return False
            End If
            Select Case _Database.DBMS
                Case eDBMS.SQLite, eDBMS.PostgreSQL
                Case Else
                    ErrorMsg = "Die Datenbankstruktur kann für " & _Database.DBMSText & " nicht erstellt werden."
                    Return False
            End Select
            Dim nVersion As Integer = _Database.Parameter.TableVersion
            If nVersion > _Database.ApplicationTableVersion Then
                ErrorMsg = "Die Datenbank hat die Tabellenversion " & nVersion & " und ist neuer als dieses Programm (Tabellenversion " & _Database.ApplicationTableVersion & "). Bitte aktualisieren Sie das Programm."
                Return False
            End If
            If nVersion > 0 AndAlso nVersion < _Database.MinTableVersion Then
                ErrorMsg = "Die Datenbank hat die Tabellenversion " & nVersion & ". Datenbanken vor der Tabellenversion " & _Database.MinTableVersion & " können nicht aktualisiert werden."
                Return False
            End If
            If nVersion = 0 AndAlso Not IstOhneTabellen() Then
                ErrorMsg = "Die Datei enthält bereits Tabellen, aber keine MultiBaseCS-Datenbank (Tabelle tblParameter mit Tabellenversion fehlt)."
                Return False
            End If
            Return True
        End Function

        Private Function IstOhneTabellen() As Boolean
            Dim sSql As String = If(_Database.DBMS = eDBMS.SQLite,
                                    "SELECT COUNT(*) FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite_%'",
                                    "SELECT COUNT(*) FROM information_schema.tables WHERE table_schema=current_schema()")
            Return CInt(clsGlobalFunctions.NZ(_Database.ExecuteScalar(sSql), 0)) = 0
        End Function

        ''' <summary>
        ''' Creates the missing tables and indexes of the schema, fills the reference data into an
        ''' empty species table, and sets the table version to the program's. All in one
        ''' transaction. Raises DataBaseUpdated.
        ''' </summary>
        Public Function UpdateDataBase(IsShowProgress As Boolean, ByRef ErrorMsg As String, IsTest As Boolean) As Boolean
            If Not CanUpdateDataBase(ErrorMsg) Then Return False
            Dim oTrans As Common.DbTransaction = Nothing
            Try
                oTrans = _Database.OLEDBConnection.BeginTransaction()
                _Database.OLEDBTransaction = oTrans
                clsSchema.CreateSchema(_App, _Database.OLEDBConnection, oTrans, _Database.DBMS)
                _Database.Parameter.TableVersion = _Database.ApplicationTableVersion
                _Database.Parameter.HasIndexes = True
                oTrans.Commit()
                _Database.OLEDBTransaction = Nothing
                _App.AddApplicationLog("clsApplication_DatabaseVersion", "UpdateDataBase", "Tabellenversion " & _Database.ApplicationTableVersion, _Database.DataBaseNameWithInstance)
                _App.OnDataBaseUpdated()
                Return True
            Catch ex As Exception
                Try
                    oTrans?.Rollback()
                Catch
                End Try
                _Database.OLEDBTransaction = Nothing
                ErrorMsg = ex.Message
                _App.AddErrorLog(ex.Message, "clsApplication_DatabaseVersion", "Database", "UpdateDataBase", 0, 0, "", False)
                Return False
            End Try
        End Function

        ''' <summary>Creates the indexes of the schema that are missing; sets HasIndexes.</summary>
        Public Function CheckIndexes(IsShowProgress As Boolean, SchemaPrefix As String) As Boolean
            Try
                clsSchema.CreateIndexes(_App, _Database.OLEDBConnection, _Database.OLEDBTransaction, _Database.DBMS, If(SchemaPrefix, ""))
                _Database.Parameter.HasIndexes = True
                Return True
            Catch ex As Exception
                _App.AddErrorLog(ex.Message, "clsApplication_DatabaseVersion", "Database", "CheckIndexes", 0, 0, "", False)
                Return False
            End Try
        End Function

    End Class

End Namespace
