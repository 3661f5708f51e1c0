' Data access and grid helpers shared by the module controls
Imports System.Data.Common
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

''' <summary>Parameterised SQL on the open database of the application (parameters @p0, @p1, ...).</summary>
Friend Module mdlModData

    ''' <summary>
    ''' Unlike DbQuery in mdlFormsDb, this always passes the application's own transaction and gives
    ''' no command timeout.
    ''' </summary>
    Public Function GetTable(app As clsApplication, sql As String, ParamArray args() As Object) As DataTable
        Return app.NetObjects.Access.GetDataTable(app.Database.OLEDBConnection, sql, clsAccess.Parameter(args), app.Database.OLEDBTransaction)
    End Function

    Public Function ExecSQL(app As clsApplication, sql As String, ParamArray args() As Object) As Integer
        Return app.NetObjects.Access.ExecuteNonQuery(app.Database.OLEDBConnection, sql, clsAccess.Parameter(args), app.Database.OLEDBTransaction)
    End Function

    Public Function GetValue(app As clsApplication, sql As String, ParamArray args() As Object) As Object
        Return app.NetObjects.Access.ExecuteScalar(app.Database.OLEDBConnection, sql, clsAccess.Parameter(args), app.Database.OLEDBTransaction)
    End Function

    ''' <summary>Writes a table as semicolon-separated text (UTF-8, header line, values in quotes).</summary>
    Public Sub WriteCsv(dt As DataTable, FileName As String)
        ' Each value is quoted and inner quotes are doubled, so a"b is written as "a""b". A
        ' database null becomes an empty quoted value, because DBNull's ToString is empty.
        Dim q = Function(v As Object) """" & v.ToString.Replace("""", """""") & """"
        ' Header names are written unquoted, in the table's column order.
        Dim lines As New List(Of String) From {String.Join(";", dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))}
        For Each r As DataRow In dt.Rows
            lines.Add(String.Join(";", r.ItemArray.Select(q)))
        Next
        ' Encoding.UTF8 writes a byte order mark, which lets spreadsheet programs detect the
        ' encoding.
        IO.File.WriteAllLines(FileName, lines, Text.Encoding.UTF8)
    End Sub

    ''' <summary>Asks a yes/no question.</summary>
    Public Function Frage(owner As Control, text As String, App As clsApplication) As Boolean
        ' Returns True only when Yes is chosen; closing the dialog any other way counts as No.
        Return App.ShowTaskDialog(owner, "MultiBaseCS", text, Microsoft.Samples.TaskDialogIcon.Information, "", Microsoft.Samples.TaskDialogCommonButtons.Yes Or Microsoft.Samples.TaskDialogCommonButtons.No) = NORNERIO.Standard.Components.clsGlobalFunctions.AKTaskDialogCommonButtons.Yes
    End Function

    ''' <summary>Lets the user pick a row of a table (Nothing when cancelled); the first column is the value.</summary>
    Public Function Auswahl(owner As Control, title As String, dt As DataTable) As Object
        ' Using disposes the form and its grid after the choice is read.
        Using f As New Form With {.Text = title, .Width = 450, .Height = 450, .StartPosition = FormStartPosition.CenterParent}
            Dim g As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .DataSource = dt, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False, .AllowUserToAddRows = False}
            Dim ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
            f.Controls.AddRange({g, ok})
            ' A double click on a cell confirms the choice just like the OK button.
            AddHandler g.CellDoubleClick, Sub() f.DialogResult = DialogResult.OK
            ' Cancelling, or having no current row, returns Nothing.
            If f.ShowDialog(owner) <> DialogResult.OK OrElse g.CurrentRow Is Nothing Then Return Nothing
            ' The grid is bound to a DataTable, so each row's item is a DataRowView. Row(0) is the
            ' table's first column, whatever order the grid displays.
            Return CType(g.CurrentRow.DataBoundItem, DataRowView).Row(0)
        End Using
    End Function

    Public Function NewGUID() As String
        ' Produces the braced, uppercase form of a new GUID, 38 characters long.
        Return "{" & Guid.NewGuid().ToString().ToUpper() & "}"
    End Function

End Module

''' <summary>A read-only grid with an optional quick filter box, used by the list modules.</summary>
Public Class ctlGridBase
    Inherits UserControl

    ''' <summary>
    ''' AutoGenerateColumns lets the columns follow whatever table ShowData binds.
    ''' </summary>
    Protected WithEvents Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoGenerateColumns = True}
    ''' <summary>
    ''' Hidden until IsShowFilterBar is set.
    ''' </summary>
    Protected WithEvents FilterBox As New TextBox With {.Dock = DockStyle.Top, .Visible = False}
    Protected SQLFilterLabel As New Label With {.Dock = DockStyle.Top, .Visible = False, .AutoEllipsis = True, .Height = 18}
    ''' <summary>
    ''' The bound view, whose RowFilter the filter bar sets. NumFilteredRows, FilteredRows and
    ''' ExportRows all read the filtered rows from here.
    ''' </summary>
    Private _View As DataView

    Public Overridable Property Application As clsApplication
    Public Property MaxListCount As Integer = 100
    Public Property FilterText As String = ""
    Public Property LastServerResponseTime As Double

    Public Sub New()
        Controls.Add(Grid)
        Controls.Add(FilterBox)
        Controls.Add(SQLFilterLabel)
    End Sub

    ''' <summary>Shows a table in the grid; the quick filter of the filter bar applies to it.</summary>
    Protected Sub ShowData(dt As DataTable)
        ' DefaultView is shared by every binding to dt, so the filter bar's RowFilter also applies
        ' wherever else this table's default view is used.
        _View = If(dt Is Nothing, Nothing, dt.DefaultView)
        Grid.DataSource = _View
        ' Any text already in the filter bar is applied to the new table at once.
        ApplyFilterBar()
    End Sub

    Protected ReadOnly Property ShownTable As DataTable
        Get
            Return _View?.Table
        End Get
    End Property

    Public Property IsShowFilterBar As Boolean
        Get
            Return FilterBox.Visible
        End Get
        Set(value As Boolean)
            FilterBox.Visible = value
            ' Clearing the text when hiding raises TextChanged, which removes the filter, so no
            ' hidden filter stays active.
            If Not value Then FilterBox.Text = ""
        End Set
    End Property

    Public Property IsShowSQLFilter As Boolean
        Get
            Return SQLFilterLabel.Visible
        End Get
        Set(value As Boolean)
            SQLFilterLabel.Visible = value
        End Set
    End Property

    Public ReadOnly Property HasFilterBarFilters As Boolean
        Get
            Return FilterBox.Text.Trim <> ""
        End Get
    End Property

    Private Sub FilterBox_TextChanged(sender As Object, e As EventArgs) Handles FilterBox.TextChanged
        ApplyFilterBar()
    End Sub

    ''' <summary>The filter bar text matches any text column (LIKE %text%).</summary>
    Private Sub ApplyFilterBar()
        If _View Is Nothing Then Return
        ' Quotes are doubled for the string literal, and the LIKE wildcards and "[" are bracketed
        ' so they match literally. For example, "50%" becomes "50[%]", giving [Name] LIKE
        ' '%50[%]%'.
        Dim s = FilterBox.Text.Trim.Replace("'", "''").Replace("[", "[[]").Replace("%", "[%]").Replace("*", "[*]")
        If s = "" Then
            _View.RowFilter = ""
        Else
            Dim parts As New List(Of String)
            For Each c As DataColumn In _View.Table.Columns
                ' Only String columns are searched; numeric and date columns never match the
                ' filter text.
                If c.DataType Is GetType(String) Then parts.Add("[" & c.ColumnName & "] LIKE '%" & s & "%'")
            Next
            ' A table without String columns gets an empty filter, so every row stays visible.
            _View.RowFilter = If(parts.Count = 0, "", String.Join(" OR ", parts))
        End If
        ' Filtering can change which rows are selected, so subclasses are told to refresh their
        ' selection-dependent state.
        OnGridSelectionChanged()
    End Sub

    Public ReadOnly Property NumRows As Integer
        Get
            ' Counts every row of the table regardless of the filter; NumFilteredRows counts only
            ' the rows passing it.
            Return If(_View Is Nothing, 0, _View.Table.Rows.Count)
        End Get
    End Property

    Public ReadOnly Property NumFilteredRows As Integer
        Get
            Return If(_View Is Nothing, 0, _View.Count)
        End Get
    End Property

    Public ReadOnly Property NumColumns As Integer
        Get
            Return Grid.Columns.Count
        End Get
    End Property

    Public ReadOnly Property NumSelected As Integer
        Get
            Return Grid.SelectedRows.Count
        End Get
    End Property

    ''' <summary>Rows of the current selection (in grid order).</summary>
    Protected Function SelectedRows() As List(Of DataRow)
        Dim l As New List(Of DataRow)
        For Each r As DataGridViewRow In Grid.SelectedRows
            Dim drv = TryCast(r.DataBoundItem, DataRowView)
            ' Inserting at the front reverses the order of Grid.SelectedRows. Rows with no bound
            ' data row are skipped.
            If drv IsNot Nothing Then l.Insert(0, drv.Row)
        Next
        Return l
    End Function

    ''' <summary>Rows passing the filter bar.</summary>
    Protected Function FilteredRows() As List(Of DataRow)
        Dim l As New List(Of DataRow)
        If _View IsNot Nothing Then
            For Each drv As DataRowView In _View
                l.Add(drv.Row)
            Next
        End If
        Return l
    End Function

    ''' <summary>Value of a column in the first selected row (Nothing when none is selected).</summary>
    Public Function SelectedValues(Spalte As String) As Object
        Dim rows = SelectedRows()
        ' "First" means the front of SelectedRows' list. No selection, or a column the table
        ' lacks, gives Nothing, and a database null is also returned as Nothing.
        If rows.Count = 0 OrElse Not rows(0).Table.Columns.Contains(Spalte) Then Return Nothing
        Return If(rows(0)(Spalte) Is DBNull.Value, Nothing, rows(0)(Spalte))
    End Function

    ''' <summary>Values of a column in all selected rows joined with Separator.</summary>
    Public Function SelectedValues(Spalte As String, Separator As String, Quoted As Boolean) As String
        Dim l As New List(Of String)
        For Each r In SelectedRows()
            If r.Table.Columns.Contains(Spalte) AndAlso r(Spalte) IsNot DBNull.Value Then
                ' Nulls and rows without the column are skipped. For example, values 3 and 7 with
                ' separator ", " and Quoted give "'3', '7'".
                l.Add(If(Quoted, "'" & r(Spalte).ToString & "'", r(Spalte).ToString))
            End If
        Next
        Return String.Join(Separator, l)
    End Function

    Public Sub SetColumnWidthsResizeToFit(MaxWidth As Integer, Fast As Boolean)
        ' Fast measures only the displayed cells, while the other mode measures every row.
        ' Afterwards a MaxWidth above 0 caps each column's width.
        Grid.AutoResizeColumns(If(Fast, DataGridViewAutoSizeColumnsMode.DisplayedCells, DataGridViewAutoSizeColumnsMode.AllCells))
        If MaxWidth > 0 Then
            For Each c As DataGridViewColumn In Grid.Columns
                If c.Width > MaxWidth Then c.Width = MaxWidth
            Next
        End If
    End Sub

    Private Sub Grid_SelectionChanged(sender As Object, e As EventArgs) Handles Grid.SelectionChanged
        OnGridSelectionChanged()
    End Sub

    Private Sub Grid_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellDoubleClick
        ' Row index -1 is the header row, so double clicks on the headers are ignored.
        If e.RowIndex >= 0 Then OnGridDoubleClick()
    End Sub

    ''' <summary>
    ''' Hooks for subclasses; both are empty here.
    ''' </summary>
    Protected Overridable Sub OnGridSelectionChanged()
    End Sub

    Protected Overridable Sub OnGridDoubleClick()
    End Sub

    Public Sub ResetFilterBar()
        FilterBox.Text = ""
    End Sub

    ''' <summary>Lets the user choose the visible columns.</summary>
    Public Sub ShowSpaltenkonfiguration()
        ColumnDialog(Grid, Me)
    End Sub

    Friend Shared Sub ColumnDialog(g As DataGridView, owner As Control)
        Using f As New Form With {.Text = "Spalten", .Width = 300, .Height = 400, .StartPosition = FormStartPosition.CenterParent}
            Dim lst As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
            For Each c As DataGridViewColumn In g.Columns
                ' Columns are listed by Name, and the loop below looks them up again by that name.
                lst.Items.Add(c.Name, c.Visible)
            Next
            Dim ok As New Button With {.Text = "OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
            f.Controls.AddRange({lst, ok})
            ' Cancelling leaves the column visibility unchanged.
            If f.ShowDialog(owner) <> DialogResult.OK Then Return
            For i = 0 To lst.Items.Count - 1
                g.Columns(CStr(lst.Items(i))).Visible = lst.GetItemChecked(i)
            Next
        End Using
    End Sub

    ''' <summary>Writes the rows passing the filter bar to a file chosen by the user: CSV (semicolons, UTF-8, opens in Excel) or XML.</summary>
    Public Sub ExportRows(AsXml As Boolean)
        If ShownTable Is Nothing Then Return
        Using d As New SaveFileDialog With {.Filter = If(AsXml, "XML (*.xml)|*.xml", "CSV für Excel (*.csv)|*.csv")}
            If d.ShowDialog(Me) <> DialogResult.OK Then Return
            ' Clone copies only the schema; ImportRow then copies just the rows that pass the
            ' filter bar, with their values.
            Dim dt = ShownTable.Clone
            For Each r In FilteredRows()
                dt.ImportRow(r)
            Next
            If AsXml Then
                ' WriteXml needs a table name, so an unnamed table is written as "Daten".
                dt.TableName = If(dt.TableName = "", "Daten", dt.TableName)
                dt.WriteXml(d.FileName, XmlWriteMode.WriteSchema)
            Else
                WriteCsv(dt, d.FileName)
            End If
        End Using
    End Sub

    ''' <summary>Runs a query and measures the server time (LastServerResponseTime, seconds).</summary>
    Protected Function Query(sql As String, ParamArray args() As Object) As DataTable
        ' The measured time covers the whole GetTable call, including filling the DataTable, not
        ' only the server's work.
        Dim sw = Stopwatch.StartNew()
        Dim dt = GetTable(Application, sql, args)
        LastServerResponseTime = sw.Elapsed.TotalSeconds
        Return dt
    End Function

    ''' <summary>" LIMIT n" for the row limit (0 = no limit).</summary>
    Protected Function LimitClause() As String
        ' For example, MaxListCount 100 gives " LIMIT 100", and 0 or a negative value gives "".
        ' The caller appends it to the end of its SQL.
        Return If(MaxListCount > 0, " LIMIT " & MaxListCount.ToString, "")
    End Function

End Class

End Namespace
