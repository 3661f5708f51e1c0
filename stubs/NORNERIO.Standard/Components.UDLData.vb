' Stand-in for the maker's general library: NORNERIO.Standard.Components.clsUDLData (the parts of a database connection string).
Imports System.Data.Common
Imports NORNERIO.Standard.BaseClasses

Namespace NORNERIO.Standard.Components

    ''' <summary>
    ''' Splits a connection string (OLE DB style with Provider=, ADO.NET style, or the text of a .udl file) into
    ''' its parts. Every text property is "" rather than Nothing when the part is missing.
    ''' </summary>
    Public Class clsUDLData

        Public Property Provider As String = ""
        Public Property DataSource As String = ""
        Public Property InitialCatalog As String = ""
        Public Property UserID As String = ""
        Public Property Password As String = ""
        Public Property IntegratedSecurity As Boolean
        Public Property Encrypt As String = ""
        Public Property TrustServerCertificate As String = ""
        Public Property DBMS As eDBMS = eDBMS.SQLite

        ''' <summary>The server part of DataSource without a port ("host,1433" or "host:5432" gives "host").</summary>
        Public ReadOnly Property DataSourceWithoutPort As String
            Get
                Dim i As Integer = PortPos()
                Return If(i < 0, DataSource, DataSource.Substring(0, i))
            End Get
        End Property

        ''' <summary>The port given in DataSource or as Port= ("" if none).</summary>
        Public Property Port As String
            Get
                If _Port <> "" Then Return _Port
                Dim i As Integer = PortPos()
                Return If(i < 0, "", DataSource.Substring(i + 1).Trim)
            End Get
            Set(value As String)
                _Port = If(value, "")
            End Set
        End Property
        Private _Port As String = ""

        Private Function PortPos() As Integer
            Dim i As Integer = DataSource.LastIndexOf(","c)
            If i < 0 AndAlso DataSource.Count(Function(c) c = ":"c) = 1 Then i = DataSource.IndexOf(":"c)
            If i >= 0 AndAlso Not IsNumeric(DataSource.Substring(i + 1).Trim) Then Return -1
            Return i
        End Function

        ''' <summary>Reads an OLE DB / ADO.NET connection string.</summary>
        Public Sub FromConnectionString(ConnectionString As String)
            Dim b As New DbConnectionStringBuilder()
            Try
                b.ConnectionString = If(ConnectionString, "").Trim.TrimEnd(";"c)
            Catch ex As ArgumentException
                Throw New ArgumentException("Die Verbindungszeichenfolge ist ungültig: " & ex.Message, ex)
            End Try
            Provider = Wert(b, "Provider")
            DataSource = Wert(b, "Data Source", "Server", "Host", "DataSource", "Address")
            InitialCatalog = Wert(b, "Initial Catalog", "Database")
            UserID = Wert(b, "User ID", "UID", "User", "Username", "User Name")
            Password = Wert(b, "Password", "PWD")
            Dim isec As String = Wert(b, "Integrated Security", "Trusted_Connection").ToLowerInvariant
            IntegratedSecurity = isec = "sspi" OrElse isec = "true" OrElse isec = "yes"
            Encrypt = Wert(b, "Encrypt")
            TrustServerCertificate = Wert(b, "TrustServerCertificate", "Trust Server Certificate")
            _Port = Wert(b, "Port")
            DBMS = DBMSAusProvider(Provider, DataSource, b)
        End Sub

        Private Shared Function Wert(b As DbConnectionStringBuilder, ParamArray Keys As String()) As String
            For Each k In Keys
                Dim v As Object = Nothing
                If b.TryGetValue(k, v) AndAlso v IsNot Nothing Then Return CStr(v).Trim
            Next
            Return ""
        End Function

        ''' <summary>Reads the text of a .udl file (or the path of one; lines starting with [ or ; are skipped, the rest is the connection string), or the plain path of a file database (then DBMS = SQLite, DataSource = the path).</summary>
        Public Sub FromData(Data As String)
            Dim text As String = If(Data, "")
            Try
                If text.Length < 260 AndAlso text.EndsWith(".udl", StringComparison.OrdinalIgnoreCase) AndAlso IO.File.Exists(text) Then text = IO.File.ReadAllText(text)
            Catch
            End Try
            If Not text.Contains("=") Then
                ' A plain file path: a file database (SQLite).
                FromConnectionString("")
                DataSource = text.Trim
                DBMS = eDBMS.SQLite
                Exit Sub
            End If
            Dim zeilen = text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(z) Not z.TrimStart.StartsWith("[") AndAlso Not z.TrimStart.StartsWith(";"))
            FromConnectionString(String.Join(";", zeilen))
        End Sub

        ''' <summary>Reads the connection string of an ADO.NET connection; the DBMS follows the connection type.</summary>
        Public Sub FromConnection(Connection As Object)
            If Connection Is Nothing Then Exit Sub
            Dim cs As String = If(TryCast(Connection, DbConnection)?.ConnectionString, CStr(CallByName(Connection, "ConnectionString", CallType.Get)))
            FromConnectionString(cs)
            If Provider = "" Then DBMS = clsGlobalFunctions.DBMSOf(Connection)
        End Sub

        Private Shared Function DBMSAusProvider(Provider As String, DataSource As String, b As DbConnectionStringBuilder) As eDBMS
            Dim p As String = Provider.ToUpperInvariant
            If p.StartsWith("SQLOLEDB") OrElse p.StartsWith("MSOLEDBSQL") OrElse p.StartsWith("SQLNCLI") Then Return eDBMS.SQLServer
            If p.StartsWith("ORAOLEDB") OrElse p.StartsWith("MSDAORA") Then Return eDBMS.Oracle
            If p.StartsWith("MICROSOFT.ACE") OrElse p.StartsWith("MICROSOFT.JET") Then Return eDBMS.Access
            If p.Contains("PGNP") OrElse p.Contains("POSTGRES") OrElse p.Contains("NPGSQL") Then Return eDBMS.PostgreSQL
            If p.Contains("SQLITE") Then Return eDBMS.SQLite
            If p <> "" Then Return eDBMS.OLEDB
            If b.ContainsKey("Host") OrElse b.ContainsKey("Port") Then Return eDBMS.PostgreSQL
            If b.ContainsKey("Initial Catalog") OrElse b.ContainsKey("Server") Then Return eDBMS.SQLServer
            Return eDBMS.SQLite
        End Function

    End Class

End Namespace
