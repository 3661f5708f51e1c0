' Stand-in for DevExpress (DevExpress.XtraGrid): a grid view over a DataGridView filled from the bound rows.
Imports System.ComponentModel
Imports DevExpress.Utils

Namespace DevExpress.Data

    ''' <summary>
    ''' DevExpress also defines Ascending (1) between these two members; this stub has only None and
    ''' Descending, so any sort column that is not Descending sorts ascending.
    ''' </summary>
    Public Enum ColumnSortOrder
        None = 0
        Descending = 2
    End Enum

End Namespace

Namespace DevExpress.Utils

    ''' <summary>Drawing helpers over a Graphics.</summary>
    Public Class GraphicsCache
        Public Sub New(g As Graphics)
            Graphics = g
        End Sub

        Public ReadOnly Property Graphics As Graphics

        ''' <summary>
        ''' Each call makes a new brush that nobody disposes here, whereas the DevExpress
        ''' GraphicsCache hands out cached brushes that it owns and frees itself.
        ''' </summary>
        Public Function GetSolidBrush(color As Color) As Brush
            Return New SolidBrush(color)
        End Function

        Public Sub DrawString(text As String, font As Font, brush As Brush, bounds As Rectangle, format As StringFormat)
            Graphics.DrawString(text, font, brush, bounds, format)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Columns

    ''' <summary>A column: field, caption, visibility, grouping and sorting.</summary>
    Public Class GridColumn
        Inherits Component

        Public Property Name As String = ""
        Public Property FieldName As String = ""
        Public Property Caption As String = ""
        Public Property Visible As Boolean
        Public Property VisibleIndex As Integer = -1
        Public Property GroupIndex As Integer = -1
        Public Property SortOrder As Data.ColumnSortOrder
    End Class

    Public Class GridColumnCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridColumn)

        Public Sub AddRange(columns As GridColumn())
            For Each c In columns
                Add(c)
            Next
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Base

    Public Class CustomColumnDisplayTextEventArgs
        Inherits EventArgs
        Public Sub New(column As Columns.GridColumn, listSourceRowIndex As Integer, value As Object, displayText As String)
            Me.Column = column
            Me.ListSourceRowIndex = listSourceRowIndex
            Me.Value = value
            Me.DisplayText = displayText
        End Sub
        Public ReadOnly Property Column As Columns.GridColumn
        Public ReadOnly Property ListSourceRowIndex As Integer
        Public ReadOnly Property Value As Object
        Public Property DisplayText As String
    End Class

    Public Delegate Sub CustomColumnDisplayTextEventHandler(sender As Object, e As CustomColumnDisplayTextEventArgs)

    Public Class CustomDrawEventArgs
        Inherits EventArgs
        Public Sub New(cache As Utils.GraphicsCache, bounds As Rectangle, appearance As AppearanceObject)
            Me.Cache = cache
            Me.Bounds = bounds
            Me.Appearance = appearance
        End Sub
        Public ReadOnly Property Cache As Utils.GraphicsCache
        Public ReadOnly Property Bounds As Rectangle
        Public ReadOnly Property Appearance As AppearanceObject
        Public Property Handled As Boolean
    End Class

    Public Delegate Sub CustomDrawEventHandler(sender As Object, e As CustomDrawEventArgs)

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid.ViewInfo

    Public Class GridHitInfo
        Friend Sub New(rowHandle As Integer)
            Me.RowHandle = rowHandle
        End Sub
        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property InRow As Boolean
            Get
                Return RowHandle >= 0
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    Public Enum DrawFocusRectStyle
        None = 0
        RowFullFocus = 3
    End Enum

    Public Class RowHeightEventArgs
        Inherits EventArgs
        Public Sub New(rowHandle As Integer, rowHeight As Integer)
            Me.RowHandle = rowHandle
            Me.RowHeight = rowHeight
        End Sub
        Public ReadOnly Property RowHandle As Integer
        Public Property RowHeight As Integer
    End Class

    Public Delegate Sub RowHeightEventHandler(sender As Object, e As RowHeightEventArgs)

    Public Class GridOptionsBehavior
        ''' <summary>
        ''' The stub ignores Editable, ReadOnly and AutoExpandAllGroups: cells are always read-only.
        ''' DevExpress allows in-place editing while Editable is True.
        ''' </summary>
        Public Property Editable As Boolean = True
        Public Property [ReadOnly] As Boolean
        Public Property AutoExpandAllGroups As Boolean
    End Class

    Public Class GridOptionsCustomization
        Public Property AllowGroup As Boolean = True
        ''' <summary>
        ''' The stub ignores AllowGroup, AllowSort and AllowFilter: its columns are built
        ''' NotSortable, and there is no header sorting, group panel or filter UI as DevExpress
        ''' gives.
        ''' </summary>
        Public Property AllowSort As Boolean = True
        Public Property AllowFilter As Boolean = True
    End Class

    Public Class GridOptionsMenu
        Public Property EnableColumnMenu As Boolean = True
        Public Property EnableGroupPanelMenu As Boolean = True
        Public Property EnableGroupRowMenu As Boolean = True
    End Class

    Public Class GridOptionsSelection
        Public Property EnableAppearanceFocusedCell As Boolean = True
        Public Property MultiSelect As Boolean
    End Class

    ''' <summary>
    ''' RefreshData reads only ShowColumnHeaders, ShowIndicator, ShowVerticalLines, ColumnAutoWidth
    ''' and ShowPreview. Unlike DevExpress, the stub draws no group panel, auto-filter row or
    ''' even-row appearance.
    ''' </summary>
    Public Class GridOptionsView
        Public Property ShowColumnHeaders As Boolean = True
        Public Property ShowIndicator As Boolean = True
        Public Property ShowGroupPanel As Boolean = True
        Public Property ShowVerticalLines As DefaultBoolean = DefaultBoolean.Default
        Public Property ColumnAutoWidth As Boolean = True
        Public Property ShowPreview As Boolean
        Public Property AutoCalcPreviewLineCount As Boolean
        Public Property ShowAutoFilterRow As Boolean
        Public Property EnableAppearanceEvenRow As Boolean
    End Class

    ''' <summary>
    ''' The grid view: row handles are the displayed rows (0 .. DataRowCount-1). The rows are read from the
    ''' grid's data source (DataTable/DataView, an SqlDataSource result, or a list of objects), sorted by the
    ''' group/sort columns, and shown in the grid's DataGridView with the optional preview line.
    ''' </summary>
    Public Class GridView
        Inherits Component

        Public Event DoubleClick As EventHandler
        Public Event KeyDown As KeyEventHandler
        Public Event MeasurePreviewHeight As RowHeightEventHandler
        Public Event CustomColumnDisplayText As Base.CustomColumnDisplayTextEventHandler
        Public Event CustomDrawEmptyForeground As Base.CustomDrawEventHandler
        ''' <summary>
        ''' The stub declares this event but never raises it, since it has no filtering. DevExpress
        ''' raises it when a column filter changes.
        ''' </summary>
        Public Event ColumnFilterChanged As EventHandler
        Public Event SelectionChanged As EventHandler

        Private _grid As GridControl
        Private ReadOnly _rows As New List(Of Object)
        Private ReadOnly _sourceIndex As New List(Of Integer)
        Private _filling As Boolean

        Public ReadOnly Property Columns As New Columns.GridColumnCollection
        Public ReadOnly Property OptionsBehavior As New GridOptionsBehavior
        Public ReadOnly Property OptionsCustomization As New GridOptionsCustomization
        Public ReadOnly Property OptionsMenu As New GridOptionsMenu
        Public ReadOnly Property OptionsSelection As New GridOptionsSelection
        Public ReadOnly Property OptionsView As New GridOptionsView
        Public Property PreviewLineCount As Integer = 1
        Public Property PreviewFieldName As String = ""
        Public Property FocusRectStyle As DrawFocusRectStyle
        Public Property BestFitMaxRowCount As Integer = -1

        Public Property GridControl As GridControl
            Get
                Return _grid
            End Get
            Set(value As GridControl)
                _grid = value
                If value IsNot Nothing Then value.AttachView(Me)
            End Set
        End Property

        Private ReadOnly Property Dgv As DataGridView
            Get
                Return _grid?.Table
            End Get
        End Property

        ''' <summary>The number of data rows shown.</summary>
        Public ReadOnly Property DataRowCount As Integer
            Get
                Return _rows.Count
            End Get
        End Property

        Public ReadOnly Property SelectedRowsCount As Integer
            Get
                Return If(Dgv Is Nothing, 0, Dgv.SelectedRows.Count)
            End Get
        End Property

        Private _pendingFocus As Integer = -1

        ''' <summary>
        ''' When no row is focused, the stub answers -1. DevExpress uses
        ''' GridControl.InvalidRowHandle (Integer.MinValue), and negative handles there can also
        ''' denote group rows.
        ''' </summary>
        Public Property FocusedRowHandle As Integer
            Get
                If Dgv Is Nothing Then Return -1
                If Not Dgv.IsHandleCreated Then Return If(_pendingFocus < Dgv.Rows.Count, _pendingFocus, -1)
                If Dgv.CurrentRow Is Nothing Then Return -1
                Return Dgv.CurrentRow.Index
            End Get
            Set(value As Integer)
                If Dgv Is Nothing OrElse value < 0 OrElse value >= Dgv.Rows.Count Then Return
                If Not Dgv.IsHandleCreated Then
                    ' The grid takes a current cell only once it exists on screen; it is set then.
                    _pendingFocus = value
                    Return
                End If
                _pendingFocus = -1
                Dim col = Dgv.Columns.Cast(Of DataGridViewColumn).FirstOrDefault(Function(c) c.Visible)
                If col Is Nothing Then Return
                Dgv.CurrentCell = Dgv.Rows(value).Cells(col.Index)
                Dgv.ClearSelection()
                Dgv.Rows(value).Selected = True
            End Set
        End Property

        Friend Sub OnGridHandleCreated()
            If _pendingFocus >= 0 Then
                Dim v = _pendingFocus
                Dgv.BeginInvoke(New MethodInvoker(Sub() FocusedRowHandle = v))
            End If
        End Sub

        Public Function IsDataRow(rowHandle As Integer) As Boolean
            Return rowHandle >= 0 AndAlso rowHandle < _rows.Count
        End Function

        ''' <summary>The source row (list item or DataRowView) shown at the handle, or Nothing.</summary>
        Public Function GetRow(rowHandle As Integer) As Object
            Return If(IsDataRow(rowHandle), _rows(rowHandle), Nothing)
        End Function

        Public Function CalcHitInfo(pt As Point) As ViewInfo.GridHitInfo
            If Dgv Is Nothing Then Return New ViewInfo.GridHitInfo(-1)
            Dim p = Dgv.PointToClient(_grid.PointToScreen(pt))
            Dim h = Dgv.HitTest(p.X, p.Y)
            Return New ViewInfo.GridHitInfo(If(h.Type = DataGridViewHitTestType.Cell OrElse h.Type = DataGridViewHitTestType.RowHeader, h.RowIndex, -1))
        End Function

        ''' <summary>
        ''' Empty here. The stub builds no group rows at all, whereas DevExpress expands every group
        ''' row.
        ''' </summary>
        Public Sub ExpandAllGroups()
        End Sub

        ''' <summary>Creates one visible column per field of the data source.</summary>
        Public Sub PopulateColumns()
            Columns.Clear()
            Dim i = 0
            For Each f In _grid.FieldNames()
                Columns.Add(New Columns.GridColumn With {.Name = "col" & f, .FieldName = f, .Caption = f, .Visible = True, .VisibleIndex = i})
                i += 1
            Next
            RefreshData()
        End Sub

        Public Sub BestFitColumns()
            If Dgv Is Nothing Then Return
            ' Measures the header and at most BestFitMaxRowCount rows (Mono's GetPreferredWidth answers 0).
            Dim n = If(BestFitMaxRowCount < 0, Dgv.Rows.Count, Math.Min(BestFitMaxRowCount, Dgv.Rows.Count))
            For Each c As DataGridViewColumn In Dgv.Columns
                If Not c.Visible OrElse c.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill Then Continue For
                Dim w = TextRenderer.MeasureText(c.HeaderText, Dgv.Font).Width
                For r = 0 To n - 1
                    w = Math.Max(w, TextRenderer.MeasureText(Convert.ToString(Dgv.Rows(r).Cells(c.Index).Value), Dgv.Font).Width)
                Next
                c.Width = Math.Min(400, w + 12)
            Next
        End Sub

        ''' <summary>Writes the shown rows and visible columns (display texts) to an .xlsx file (ClosedXML).</summary>
        Public Sub ExportToXlsx(file As String)
            Dim cols = VisibleColumns()
            Using wb As New ClosedXML.Excel.XLWorkbook()
                Dim ws = wb.Worksheets.Add("Daten")
                For c = 0 To cols.Count - 1
                    ws.Cell(1, c + 1).Value = If(cols(c).Caption <> "", cols(c).Caption, cols(c).FieldName)
                    ws.Cell(1, c + 1).Style.Font.Bold = True
                Next
                For r = 0 To _rows.Count - 1
                    For c = 0 To cols.Count - 1
                        Dim v = _grid.GetValue(_rows(r), cols(c).FieldName)
                        Dim cell = ws.Cell(r + 2, c + 1)
                        If v Is Nothing OrElse IsDBNull(v) Then Continue For
                        If TypeOf v Is Date Then
                            cell.Value = CDate(v)
                        ElseIf TypeOf v Is Boolean Then
                            cell.Value = CBool(v)
                        ElseIf IsNumeric(v) AndAlso Not TypeOf v Is String Then
                            cell.Value = Convert.ToDouble(v)
                        Else
                            cell.Value = DisplayText(cols(c), r, v)
                        End If
                    Next
                Next
                ws.Columns().AdjustToContents()
                wb.SaveAs(file)
            End Using
        End Sub

        Private Function VisibleColumns() As List(Of Columns.GridColumn)
            Return Columns.Where(Function(c) c.Visible AndAlso c.GroupIndex < 0).OrderBy(Function(c) If(c.VisibleIndex < 0, Integer.MaxValue, c.VisibleIndex)).ToList()
        End Function

        ''' <summary>
        ''' The stub raises CustomColumnDisplayText only while filling rows in RefreshData and
        ''' during ExportToXlsx, and the text stays fixed until the next refresh. DevExpress asks
        ''' for it whenever a cell is drawn.
        ''' </summary>
        Private Function DisplayText(col As Columns.GridColumn, rowHandle As Integer, value As Object) As String
            Dim text = If(value Is Nothing OrElse IsDBNull(value), "", Convert.ToString(value))
            Dim e As New Base.CustomColumnDisplayTextEventArgs(col, _sourceIndex(rowHandle), value, text)
            RaiseEvent CustomColumnDisplayText(Me, e)
            Return e.DisplayText
        End Function

        ''' <summary>Reads the rows from the data source and shows them.</summary>
        Friend Sub RefreshData()
            If Dgv Is Nothing Then Return
            _filling = True
            Try
                _rows.Clear()
                _sourceIndex.Clear()
                _pendingFocus = -1
                Dim items = _grid.SourceRows()
                Dim order = Enumerable.Range(0, items.Count).ToList()
                ' Columns with a GroupIndex are only hidden and sorted first. DevExpress shows
                ' them as collapsible group rows with their own row handles.
                Dim sortCols = Columns.Where(Function(c) c.GroupIndex >= 0).OrderBy(Function(c) c.GroupIndex).
                    Concat(Columns.Where(Function(c) c.GroupIndex < 0 AndAlso c.SortOrder <> Data.ColumnSortOrder.None)).ToList()
                If sortCols.Count > 0 Then
                    order.Sort(Function(a, b)
                                   For Each sc In sortCols
                                       Dim r = Comparer.Default.Compare(NullToNothing(_grid.GetValue(items(a), sc.FieldName)), NullToNothing(_grid.GetValue(items(b), sc.FieldName)))
                                       If sc.SortOrder = Data.ColumnSortOrder.Descending Then r = -r
                                       If r <> 0 Then Return r
                                   Next
                                   Return a.CompareTo(b)
                               End Function)
                End If
                For Each i In order
                    _rows.Add(items(i))
                    _sourceIndex.Add(i)
                Next

                Dgv.SuspendLayout()
                Dgv.Rows.Clear()
                Dgv.Columns.Clear()
                Dim cols = VisibleColumns()
                For Each c In cols
                    Dim dc As New DataGridViewTextBoxColumn With {.HeaderText = If(c.Caption <> "", c.Caption, c.FieldName), .Name = c.FieldName, .SortMode = DataGridViewColumnSortMode.NotSortable, .ReadOnly = True}
                    If OptionsView.ColumnAutoWidth Then dc.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    Dgv.Columns.Add(dc)
                Next
                Dim showPreview = OptionsView.ShowPreview AndAlso PreviewFieldName <> ""
                Dgv.ColumnHeadersVisible = OptionsView.ShowColumnHeaders
                Dgv.RowHeadersVisible = OptionsView.ShowIndicator
                Dgv.MultiSelect = OptionsSelection.MultiSelect
                Dgv.CellBorderStyle = If(OptionsView.ShowVerticalLines = DefaultBoolean.False, DataGridViewCellBorderStyle.SingleHorizontal, DataGridViewCellBorderStyle.Single)
                Dgv.DefaultCellStyle.WrapMode = If(showPreview, DataGridViewTriState.True, DataGridViewTriState.False)
                If cols.Count > 0 Then
                    For r = 0 To _rows.Count - 1
                        Dim values(cols.Count - 1) As Object
                        For c = 0 To cols.Count - 1
                            values(c) = DisplayText(cols(c), r, _grid.GetValue(_rows(r), cols(c).FieldName))
                        Next
                        If showPreview Then
                            Dim preview = Convert.ToString(NullToNothing(_grid.GetValue(_rows(r), PreviewFieldName)))
                            ' RowHeight starts at PreviewLineCount and is only tested against
                            ' zero. DevExpress reads it as the preview height in pixels.
                            Dim he As New RowHeightEventArgs(r, PreviewLineCount)
                            RaiseEvent MeasurePreviewHeight(Me, he)
                            If he.RowHeight > 0 AndAlso preview <> "" Then values(0) = CStr(values(0)) & vbCrLf & preview
                        End If
                        Dim idx = Dgv.Rows.Add(values)
                        Dgv.Rows(idx).Tag = _rows(r)
                    Next
                End If
                Dgv.AutoSizeRowsMode = If(showPreview, DataGridViewAutoSizeRowsMode.AllCells, DataGridViewAutoSizeRowsMode.None)
                Dgv.ResumeLayout()
            Finally
                _filling = False
            End Try
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub

        Private Shared Function NullToNothing(v As Object) As Object
            Return If(IsDBNull(v), Nothing, v)
        End Function

        Friend Sub OnGridSelectionChanged()
            If Not _filling Then RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub

        Friend Sub OnGridDoubleClick(e As EventArgs)
            RaiseEvent DoubleClick(Me, e)
        End Sub

        Friend Sub OnGridKeyDown(e As KeyEventArgs)
            RaiseEvent KeyDown(Me, e)
        End Sub

        ''' <summary>Lets the owner draw over an empty grid.</summary>
        Friend Sub OnPaintEmpty(g As Graphics, bounds As Rectangle, font As Font)
            If _rows.Count > 0 Then Return
            Dim appearance As New AppearanceObject With {.Font = font}
            RaiseEvent CustomDrawEmptyForeground(Me, New Base.CustomDrawEventArgs(New Utils.GraphicsCache(g), bounds, appearance))
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraGrid

    ''' <summary>The grid control: a DataGridView shown by its main view, bound to DataSource/DataMember.</summary>
    Public Class GridControl
        Inherits Control
        Implements ISupportInitialize

        Friend ReadOnly Table As New DataGridView With {
            .Dock = DockStyle.Fill, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .ReadOnly = True,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .BackgroundColor = SystemColors.Window,
            .AllowUserToResizeRows = False, .BorderStyle = BorderStyle.None}
        Private _dataSource As Object
        Private _dataMember As String = ""
        Private _mainView As Views.Grid.GridView
        Private _toolTips As ToolTipController

        Public Sub New()
            Controls.Add(Table)
            AddHandler Table.SelectionChanged, Sub() _mainView?.OnGridSelectionChanged()
            AddHandler Table.HandleCreated, Sub() _mainView?.OnGridHandleCreated()
            AddHandler Table.DoubleClick, Sub(s, e) _mainView?.OnGridDoubleClick(e)
            AddHandler Table.KeyDown, Sub(s, e) _mainView?.OnGridKeyDown(e)
            AddHandler Table.MouseUp, Sub(s, e) OnMouseUp(New MouseEventArgs(e.Button, e.Clicks, e.X + Table.Left, e.Y + Table.Top, e.Delta))
            AddHandler Table.MouseDown, Sub(s, e) OnMouseDown(New MouseEventArgs(e.Button, e.Clicks, e.X + Table.Left, e.Y + Table.Top, e.Delta))
            AddHandler Table.Paint, Sub(s, e) _mainView?.OnPaintEmpty(e.Graphics, Table.DisplayRectangle, Table.Font)
        End Sub

        Public ReadOnly Property ViewCollection As New List(Of Views.Grid.GridView)

        Public Property MainView As Views.Grid.GridView
            Get
                Return _mainView
            End Get
            Set(value As Views.Grid.GridView)
                _mainView = value
                If value IsNot Nothing AndAlso value.GridControl IsNot Me Then value.GridControl = Me
            End Set
        End Property

        Friend Sub AttachView(view As Views.Grid.GridView)
            If _mainView Is Nothing Then _mainView = view
        End Sub

        Public Property ToolTipController As ToolTipController
            Get
                Return _toolTips
            End Get
            Set(value As ToolTipController)
                _toolTips = value
                If value IsNot Nothing Then value.Attach(Table)
            End Set
        End Property

        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                _mainView?.RefreshData()
            End Set
        End Property

        Public Property DataMember As String
            Get
                Return _dataMember
            End Get
            Set(value As String)
                ' In the stub, changing DataMember alone does not reload the rows; only the
                ' DataSource setter calls RefreshData. DevExpress rebinds when DataMember changes.
                _dataMember = If(value, "")
            End Set
        End Property

        ''' <summary>The list the rows come from (a DataView for tables).</summary>
        Private Function ResolveList() As IList
            Dim src = _dataSource
            If TypeOf src Is DataAccess.Sql.SqlDataSource Then src = DirectCast(src, DataAccess.Sql.SqlDataSource).Result
            If TypeOf src Is DataSet Then
                Dim ds = DirectCast(src, DataSet)
                src = If(_dataMember <> "" AndAlso ds.Tables.Contains(_dataMember), ds.Tables(_dataMember), If(ds.Tables.Count > 0, ds.Tables(0), Nothing))
            End If
            If TypeOf src Is DataTable Then src = DirectCast(src, DataTable).DefaultView
            If TypeOf src Is IListSource Then src = DirectCast(src, IListSource).GetList()
            Return TryCast(src, IList)
        End Function

        Friend Function SourceRows() As List(Of Object)
            Dim l = ResolveList()
            Return If(l Is Nothing, New List(Of Object), l.Cast(Of Object).ToList())
        End Function

        Friend Function FieldNames() As List(Of String)
            Dim l = ResolveList()
            If TypeOf l Is DataView Then Return DirectCast(l, DataView).Table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToList()
            If l Is Nothing Then Return New List(Of String)
            Dim t = l.GetType().GetInterfaces().Concat({l.GetType()}).Where(Function(i) i.IsGenericType AndAlso i.GetGenericArguments().Length = 1).Select(Function(i) i.GetGenericArguments()(0)).FirstOrDefault()
            If t Is Nothing AndAlso l.Count > 0 Then t = l(0).GetType()
            If t Is Nothing Then Return New List(Of String)
            Return TypeDescriptor.GetProperties(t).Cast(Of PropertyDescriptor).Select(Function(p) p.Name).ToList()
        End Function

        ''' <summary>The value of a field of a source row (DataRowView column or property).</summary>
        Friend Function GetValue(row As Object, field As String) As Object
            If row Is Nothing OrElse field = "" Then Return Nothing
            Dim drv = TryCast(row, DataRowView)
            If drv IsNot Nothing Then Return If(drv.Row.Table.Columns.Contains(field), drv(field), Nothing)
            Dim p = TypeDescriptor.GetProperties(row).Find(field, True)
            Return p?.GetValue(row)
        End Function

        ''' <summary>
        ''' BeginInit and EndInit do nothing here. DevExpress defers layout and data loading between
        ''' these two calls.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
