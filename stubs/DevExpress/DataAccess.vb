' Stand-in for DevExpress (DevExpress.DataAccess): a query definition (table, columns, one filter) saved as XML,
' a plain query-builder dialog, and Fill() running the generated SELECT through an ADO.NET connection.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Xml.Linq

Namespace DevExpress.DataAccess.ConnectionParameters

    Public MustInherit Class DataConnectionParametersBase
    End Class

    ''' <summary>A connection string with an "XpoProvider" key naming the database system.</summary>
    Public Class CustomStringConnectionParameters
        Inherits DataConnectionParametersBase

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Property ConnectionString As String = ""
    End Class

End Namespace

Namespace DevExpress.DataAccess.Sql

    ''' <summary>The tables (and views) of a database with their columns.</summary>
    Public Class DBSchema
        ''' <summary>
        ''' Tables and views share this one dictionary here, keyed by name alone and listing only
        ''' column names; the DevExpress DBSchema keeps tables and views apart, and its entries
        ''' carry more than the column names.
        ''' </summary>
        Public ReadOnly Property Tables As New SortedDictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
    End Class

    ''' <summary>The connection of a data source: opens an ADO.NET connection for the XpoProvider of the connection string.</summary>
    Public Class SqlDataConnection
        Friend Sub New(parameters As ConnectionParameters.DataConnectionParametersBase)
            Me.Parameters = parameters
        End Sub

        Public Property Name As String = "Connection"
        Public ReadOnly Property Parameters As ConnectionParameters.DataConnectionParametersBase

        ''' <summary>The XpoProvider value (SQLite, Postgres, MSSqlServer, MSAccess, ODPManaged).</summary>
        Friend ReadOnly Property Provider As String
            Get
                Dim b = Builder()
                Return If(b.ContainsKey("XpoProvider"), CStr(b("XpoProvider")), "")
            End Get
        End Property

        Private Function Builder() As DbConnectionStringBuilder
            Dim cs = TryCast(Parameters, ConnectionParameters.CustomStringConnectionParameters)?.ConnectionString
            Return New DbConnectionStringBuilder With {.ConnectionString = If(cs, "")}
        End Function

        ''' <summary>Opens a connection of the provider's ADO.NET type (loaded from the program's assemblies).</summary>
        Friend Function Open() As DbConnection
            Dim b = Builder()
            Dim provider = Me.Provider
            b.Remove("XpoProvider")
            Dim typeName As String
            Select Case provider.ToLowerInvariant()
                Case "sqlite" : typeName = "System.Data.SQLite.SQLiteConnection, System.Data.SQLite"
                Case "postgres" : typeName = "Npgsql.NpgsqlConnection, Npgsql"
                Case "mssqlserver" : typeName = "Microsoft.Data.SqlClient.SqlConnection, Microsoft.Data.SqlClient"
                Case "msaccess" : typeName = "System.Data.OleDb.OleDbConnection, System.Data, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"
                Case "odpmanaged" : typeName = "Oracle.ManagedDataAccess.Client.OracleConnection, Oracle.ManagedDataAccess"
                Case Else : Throw New NotSupportedException("Unbekannter Datenbanktyp: " & provider)
            End Select
            ' The driver the program has already loaded is taken first, else it is loaded by name.
            Dim fullName = typeName.Split(","c)(0)
            Dim t = AppDomain.CurrentDomain.GetAssemblies().Select(Function(a) a.GetType(fullName, False)).FirstOrDefault(Function(x) x IsNot Nothing)
            If t Is Nothing Then t = Type.GetType(typeName, False)
            If t Is Nothing Then Throw New NotSupportedException("Der Datenbanktreiber für " & provider & " ist nicht vorhanden.")
            Dim con = DirectCast(Activator.CreateInstance(t), DbConnection)
            con.ConnectionString = b.ConnectionString
            con.Open()
            Return con
        End Function

        ''' <summary>Quotes a table or column name for the provider.</summary>
        Friend Function Quote(name As String) As String
            Select Case Provider.ToLowerInvariant()
                Case "mssqlserver", "msaccess" : Return "[" & name.Replace("]", "]]") & "]"
                Case Else : Return """" & name.Replace("""", """""") & """"
            End Select
        End Function

        ''' <summary>The placeholder of the n-th parameter.</summary>
        Friend Function ParameterName(n As Integer) As String
            Select Case Provider.ToLowerInvariant()
                Case "msaccess" : Return "?"
                Case "odpmanaged" : Return ":p" & n
                Case Else : Return "@p" & n
            End Select
        End Function

        ''' <summary>Reads the tables and views and their columns.</summary>
        Public Function GetDBSchema() As DBSchema
            Dim s As New DBSchema
            Using con = Open()
                For Each collection In {"Tables", "Views"}
                    Dim dt As DataTable
                    Try
                        dt = con.GetSchema(collection)
                    Catch ex As Exception
                        Continue For
                    End Try
                    If Not dt.Columns.Contains("TABLE_NAME") Then Continue For
                    For Each r As DataRow In dt.Rows
                        Dim tbl = CStr(r("TABLE_NAME"))
                        Dim kind = If(dt.Columns.Contains("TABLE_TYPE"), Convert.ToString(r("TABLE_TYPE")).ToUpperInvariant(), "")
                        If kind.Contains("SYSTEM") OrElse tbl.StartsWith("sqlite_", StringComparison.OrdinalIgnoreCase) Then Continue For
                        If dt.Columns.Contains("TABLE_SCHEMA") Then
                            Dim schema = Convert.ToString(r("TABLE_SCHEMA")).ToLowerInvariant()
                            If schema = "information_schema" OrElse schema = "pg_catalog" OrElse schema = "sys" Then Continue For
                        End If
                        If Not s.Tables.ContainsKey(tbl) Then s.Tables(tbl) = New List(Of String)
                    Next
                Next
                For Each tbl In s.Tables.Keys.ToList()
                    Try
                        Using cmd = con.CreateCommand()
                            cmd.CommandText = "SELECT * FROM " & Quote(tbl) & " WHERE 1=0"
                            Using rd = cmd.ExecuteReader(CommandBehavior.SchemaOnly)
                                For i = 0 To rd.FieldCount - 1
                                    s.Tables(tbl).Add(rd.GetName(i))
                                Next
                            End Using
                        End Using
                    Catch ex As DbException
                        s.Tables.Remove(tbl)
                    End Try
                Next
            End Using
            Return s
        End Function
    End Class

    ''' <summary>A query of a data source.</summary>
    Public MustInherit Class SqlQuery
        Public Property Name As String = ""
        Friend Property Owner As SqlDataSource
    End Class

    ''' <summary>A query in SQL text (only read from definitions; the stand-in's builder never makes one).</summary>
    Friend Class CustomSqlQuery
        Inherits SqlQuery
        Friend Property Sql As String = ""
    End Class

    Friend Enum FilterOperator
        Equal = 0
        NotEqual = 1
        Less = 2
        LessOrEqual = 3
        Greater = 4
        GreaterOrEqual = 5
        [Like] = 6
        IsNull = 7
        IsNotNull = 8
    End Enum

    ''' <summary>A visually built query: one table, its chosen columns (all when none) and an optional filter on one column.</summary>
    Public Class SelectQuery
        Inherits SqlQuery

        Friend Property Table As String = ""
        Friend ReadOnly Property Columns As New List(Of String)
        Friend Property FilterColumn As String = ""
        Friend Property FilterOperator As FilterOperator
        Friend Property FilterValue As String = ""

        Private Shared ReadOnly OperatorText As String() = {"=", "<>", "<", "<=", ">", ">=", "LIKE", "IS NULL", "IS NOT NULL"}

        ''' <summary>The SELECT with its parameter placeholder, and the parameter values.</summary>
        Friend Function BuildSql(con As SqlDataConnection, parameters As List(Of Object)) As String
            Dim cols = If(Columns.Count = 0, "*", String.Join(", ", Columns.Select(Function(c) con.Quote(c))))
            Dim sql = "SELECT " & cols & " FROM " & con.Quote(Table)
            If FilterColumn <> "" Then
                sql &= " WHERE " & con.Quote(FilterColumn) & " " & OperatorText(CInt(FilterOperator))
                If FilterOperator <> FilterOperator.IsNull AndAlso FilterOperator <> FilterOperator.IsNotNull Then
                    sql &= " " & con.ParameterName(0)
                    parameters.Add(FilterValue)
                End If
            End If
            Return sql
        End Function

        ''' <summary>The SQL text; a filter value is shown as a comment under the statement.</summary>
        Public Function GetSql(schema As DBSchema) As String
            Return GetSql(schema, Nothing)
        End Function

        Friend Function GetSql(schema As DBSchema, con As SqlDataConnection) As String
            If con Is Nothing Then con = New SqlDataConnection(Nothing)
            Dim p As New List(Of Object)
            Dim sql = BuildSql(con, p)
            If p.Count > 0 Then sql &= vbCrLf & "-- " & con.ParameterName(0) & " = '" & CStr(p(0)).Replace("'", "''") & "'"
            Return sql
        End Function

        Friend Function ToXml() As XElement
            Dim x As New XElement("Query", New XAttribute("Type", "SelectQuery"), New XAttribute("Name", Name),
                                  New XElement("Table", New XAttribute("Name", Table)),
                                  New XElement("Columns", Columns.Select(Function(c) New XElement("Column", New XAttribute("Name", c)))))
            If FilterColumn <> "" Then
                x.Add(New XElement("Filter", New XAttribute("Column", FilterColumn), New XAttribute("Operator", FilterOperator.ToString()), New XAttribute("Value", FilterValue)))
            End If
            Return x
        End Function

        Friend Shared Function FromXml(x As XElement) As SelectQuery
            Dim q As New SelectQuery With {.Name = CStr(x.Attribute("Name")), .Table = CStr(x.Element("Table")?.Attribute("Name"))}
            If q.Table Is Nothing OrElse q.Table = "" Then Throw New FormatException("Die Abfrage nennt keine Tabelle.")
            For Each c In x.Element("Columns")?.Elements("Column")
                q.Columns.Add(CStr(c.Attribute("Name")))
            Next
            Dim f = x.Element("Filter")
            If f IsNot Nothing Then
                q.FilterColumn = CStr(f.Attribute("Column"))
                q.FilterOperator = CType([Enum].Parse(GetType(FilterOperator), CStr(f.Attribute("Operator"))), FilterOperator)
                q.FilterValue = If(CStr(f.Attribute("Value")), "")
            End If
            Return q
        End Function
    End Class

    Public Class SqlQueryCollection
        Inherits System.Collections.ObjectModel.Collection(Of SqlQuery)

        Private ReadOnly _owner As SqlDataSource

        Friend Sub New(owner As SqlDataSource)
            _owner = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As SqlQuery)
            MyBase.InsertItem(index, item)
            item.Owner = _owner
        End Sub
    End Class

    ''' <summary>Queries over a connection; Fill puts each query's rows into a table of Result named like the query.</summary>
    Public Class SqlDataSource
        Inherits Component

        Private _parameters As ConnectionParameters.DataConnectionParametersBase

        Public Sub New(parameters As ConnectionParameters.DataConnectionParametersBase)
            Queries = New SqlQueryCollection(Me)
            ConnectionParameters = parameters
        End Sub

        Public ReadOnly Property Queries As SqlQueryCollection
        Public Property Connection As SqlDataConnection
        ''' <summary>The rows of the last Fill.</summary>
        Friend ReadOnly Property Result As New DataSet("Result")

        Public Property ConnectionParameters As ConnectionParameters.DataConnectionParametersBase
            Get
                Return _parameters
            End Get
            Set(value As ConnectionParameters.DataConnectionParametersBase)
                _parameters = value
                Connection = New SqlDataConnection(value)
            End Set
        End Property

        ''' <summary>Runs every query and keeps its rows.</summary>
        Public Sub Fill()
            Result.Tables.Clear()
            Using con = Connection.Open()
                For Each q In Queries
                    Dim sq = TryCast(q, SelectQuery)
                    ' Here Fill throws as soon as it reaches a query that is not a SelectQuery, so
                    ' a CustomSqlQuery read from a definition can be saved again but never run;
                    ' DevExpress also runs custom SQL queries in Fill.
                    If sq Is Nothing Then Throw New NotSupportedException("Nur Abfragen des Abfragegenerators lassen sich ausführen.")
                    Dim values As New List(Of Object)
                    Using cmd = con.CreateCommand()
                        cmd.CommandText = sq.BuildSql(Connection, values)
                        For i = 0 To values.Count - 1
                            Dim p = cmd.CreateParameter()
                            p.ParameterName = Connection.ParameterName(i)
                            p.Value = values(i)
                            cmd.Parameters.Add(p)
                        Next
                        Dim t As New DataTable(sq.Name)
                        Using rd = cmd.ExecuteReader()
                            t.Load(rd)
                        End Using
                        Result.Tables.Add(t)
                    End Using
                Next
            End Using
        End Sub

        Public Function SaveToXml() As XElement
            Dim x As New XElement("SqlDataSource", New XAttribute("Name", "sqlDataSource"))
            Dim cs = TryCast(_parameters, ConnectionParameters.CustomStringConnectionParameters)
            If cs IsNot Nothing Then x.Add(New XElement("Connection", New XAttribute("Name", Connection.Name), New XAttribute("ConnectionString", cs.ConnectionString)))
            For Each q In Queries
                Dim sq = TryCast(q, SelectQuery)
                If sq IsNot Nothing Then
                    x.Add(sq.ToXml())
                Else
                    x.Add(New XElement("Query", New XAttribute("Type", "CustomSqlQuery"), New XAttribute("Name", q.Name), New XElement("Sql", DirectCast(q, CustomSqlQuery).Sql)))
                End If
            Next
            Return x
        End Function

        Public Sub LoadFromXml(x As XElement)
            Queries.Clear()
            Dim con = x.Element("Connection")
            If con IsNot Nothing Then ConnectionParameters = New ConnectionParameters.CustomStringConnectionParameters(CStr(con.Attribute("ConnectionString")))
            For Each q In x.Elements("Query")
                If CStr(q.Attribute("Type")) = "SelectQuery" Then
                    Queries.Add(SelectQuery.FromXml(q))
                Else
                    Queries.Add(New CustomSqlQuery With {.Name = CStr(q.Attribute("Name")), .Sql = CStr(q.Element("Sql"))})
                End If
            Next
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Result.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

Namespace DevExpress.DataAccess.UI.Sql

    ''' <summary>Settings of the query builder dialog.</summary>
    Public Class QueryBuilderEditQueryContext
        ''' <summary>
        ''' The query builder here never reads EnableCustomSql, so no custom SQL can be typed in it;
        ''' in DevExpress this setting lets the user switch the builder to writing the SQL text by
        ''' hand.
        ''' </summary>
        Public Property EnableCustomSql As Boolean
        Public Property Owner As IWin32Window
        ''' <summary>
        ''' LookAndFeel is never read here, and the builder is a plain Windows Forms dialog;
        ''' DevExpress draws its query builder in the skin given by this setting.
        ''' </summary>
        Public Property LookAndFeel As LookAndFeel.UserLookAndFeel
    End Class

    Public NotInheritable Class SqlDataSourceUIHelper
        Private Sub New()
        End Sub

        ''' <summary>Lets the user build a new query and adds it to the source; False when cancelled.</summary>
        Public Shared Function AddQueryWithQueryBuilder(source As DataAccess.Sql.SqlDataSource, context As QueryBuilderEditQueryContext) As Boolean
            Dim q As New DataAccess.Sql.SelectQuery With {.Name = "Abfrage"}
            If Not QueryBuilderForm.Edit(q, source.Connection, context) Then Return False
            source.Queries.Add(q)
            Return True
        End Function

        ''' <summary>Lets the user change a query of the builder; False when cancelled or not a builder query.</summary>
        Public Shared Function EditQueryWithQueryBuilder(query As DataAccess.Sql.SqlQuery, context As QueryBuilderEditQueryContext) As Boolean
            Dim sq = TryCast(query, DataAccess.Sql.SelectQuery)
            If sq Is Nothing OrElse sq.Owner Is Nothing Then Return False
            Return QueryBuilderForm.Edit(sq, sq.Owner.Connection, context)
        End Function
    End Class

    ''' <summary>The query builder: a table list, the table's columns to tick, and an optional filter.</summary>
    Friend Class QueryBuilderForm
        Inherits Form

        Private ReadOnly _tables As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
        Private ReadOnly _columns As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True, .IntegralHeight = False}
        Private ReadOnly _filterColumn As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 160}
        Private ReadOnly _filterOp As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 110}
        Private ReadOnly _filterValue As New TextBox With {.Width = 160}
        Private ReadOnly _schema As DataAccess.Sql.DBSchema

        Private Sub New(schema As DataAccess.Sql.DBSchema)
            _schema = schema
            Text = "Abfragegenerator"
            StartPosition = FormStartPosition.CenterParent
            Size = New Size(640, 460)
            MinimizeBox = False
            ShowInTaskbar = False

            Dim split As New SplitContainer With {.Dock = DockStyle.Fill}
            split.Panel1.Controls.Add(_tables)
            split.Panel1.Controls.Add(New Label With {.Text = "Tabelle oder Sicht:", .Dock = DockStyle.Top, .Height = 18})
            split.Panel2.Controls.Add(_columns)
            split.Panel2.Controls.Add(New Label With {.Text = "Felder (keines gewählt = alle):", .Dock = DockStyle.Top, .Height = 18})

            Dim filter As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 34, .WrapContents = False}
            filter.Controls.Add(New Label With {.Text = "Filter:", .AutoSize = True, .Margin = New Padding(3, 7, 3, 0)})
            filter.Controls.Add(_filterColumn)
            filter.Controls.Add(_filterOp)
            filter.Controls.Add(_filterValue)
            _filterOp.Items.AddRange({"=", "<>", "<", "<=", ">", ">=", "enthält (LIKE)", "ist leer", "ist nicht leer"})
            _filterOp.SelectedIndex = 0

            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
            Dim cancel As New Button With {.Text = "Abbrechen", .DialogResult = DialogResult.Cancel}
            Dim ok As New Button With {.Text = "OK"}
            AddHandler ok.Click, Sub()
                                     If _tables.SelectedItem Is Nothing Then
                                         MessageBox.Show(Me, "Bitte eine Tabelle wählen.", Text)
                                     Else
                                         DialogResult = DialogResult.OK
                                     End If
                                 End Sub
            buttons.Controls.Add(cancel)
            buttons.Controls.Add(ok)
            AcceptButton = ok
            CancelButton = cancel

            Controls.Add(split)
            Controls.Add(filter)
            Controls.Add(buttons)
            AddHandler Load, Sub() split.SplitterDistance = split.Width \ 2

            _tables.Items.AddRange(schema.Tables.Keys.ToArray())
            AddHandler _tables.SelectedIndexChanged, Sub() ShowColumns()
        End Sub

        Private Sub ShowColumns()
            _columns.Items.Clear()
            _filterColumn.Items.Clear()
            _filterColumn.Items.Add("")
            Dim t = TryCast(_tables.SelectedItem, String)
            If t Is Nothing Then Return
            For Each c In _schema.Tables(t)
                _columns.Items.Add(c)
                _filterColumn.Items.Add(c)
            Next
            _filterColumn.SelectedIndex = 0
        End Sub

        ''' <summary>Shows the builder for the query and writes the choice back into it.</summary>
        Friend Shared Function Edit(q As DataAccess.Sql.SelectQuery, con As DataAccess.Sql.SqlDataConnection, context As QueryBuilderEditQueryContext) As Boolean
            Dim schema = con.GetDBSchema()
            Using f As New QueryBuilderForm(schema)
                If q.Table <> "" AndAlso f._tables.Items.Contains(q.Table) Then
                    f._tables.SelectedItem = q.Table
                    For i = 0 To f._columns.Items.Count - 1
                        f._columns.SetItemChecked(i, q.Columns.Contains(CStr(f._columns.Items(i))))
                    Next
                    If q.FilterColumn <> "" AndAlso f._filterColumn.Items.Contains(q.FilterColumn) Then
                        f._filterColumn.SelectedItem = q.FilterColumn
                        f._filterOp.SelectedIndex = CInt(q.FilterOperator)
                        f._filterValue.Text = q.FilterValue
                    End If
                End If
                If f.ShowDialog(context?.Owner) <> DialogResult.OK Then Return False
                q.Table = CStr(f._tables.SelectedItem)
                q.Columns.Clear()
                q.Columns.AddRange(f._columns.CheckedItems.Cast(Of String))
                q.FilterColumn = If(CStr(f._filterColumn.SelectedItem), "")
                q.FilterOperator = CType(Math.Max(0, f._filterOp.SelectedIndex), DataAccess.Sql.FilterOperator)
                q.FilterValue = f._filterValue.Text
                If q.Name = "" OrElse q.Name = "Abfrage" Then q.Name = q.Table
                Return True
            End Using
        End Function
    End Class

End Namespace
