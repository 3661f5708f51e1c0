' Stand-in for DevExpress (DevExpress.XtraTreeList): a TreeView with DevExpress names, check boxes and a multi-selection.
Imports System.ComponentModel
Imports DevExpress.Utils

Namespace DevExpress.XtraTreeList.Columns

    Public Class TreeListColumn
        Public Property Name As String = ""
        Public Property FieldName As String = ""
        Public Property Caption As String = ""
        Public Property Visible As Boolean
        Public Property VisibleIndex As Integer = -1
    End Class

    Public Class TreeListColumnCollection
        Inherits System.Collections.ObjectModel.Collection(Of TreeListColumn)

        Public Sub AddRange(columns As TreeListColumn())
            For Each c In columns
                Add(c)
            Next
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.Nodes

    ''' <summary>A node: its column values (the first is shown), check state and images.</summary>
    Public Class TreeListNode
        Inherits TreeNode

        Friend Sub New(values As Object())
            Me.Values = If(values, New Object() {})
            Text = If(Me.Values.Length > 0, Convert.ToString(Me.Values(0)), "")
        End Sub

        Friend ReadOnly Values As Object()

        Public ReadOnly Property CheckState As CheckState
            Get
                ' This is never Indeterminate here, because a TreeView node is only checked or
                ' unchecked. A DevExpress node can also be Indeterminate.
                Return If(Checked, CheckState.Checked, CheckState.Unchecked)
            End Get
        End Property

        Public Property SelectImageIndex As Integer
            Get
                Return SelectedImageIndex
            End Get
            Set(value As Integer)
                SelectedImageIndex = value
            End Set
        End Property

        Public Function GetDisplayText(columnIndex As Integer) As String
            Return If(columnIndex >= 0 AndAlso columnIndex < Values.Length, Convert.ToString(Values(columnIndex)), "")
        End Function
    End Class

    ''' <summary>The top-level nodes of a tree.</summary>
    Public Class TreeListNodes
        Implements IEnumerable

        Private ReadOnly _tree As TreeView

        Friend Sub New(tree As TreeView)
            _tree = tree
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _tree.Nodes.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As TreeListNode
            Get
                Return DirectCast(_tree.Nodes(index), TreeListNode)
            End Get
        End Property

        Public Function IndexOf(node As TreeListNode) As Integer
            Return _tree.Nodes.IndexOf(node)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _tree.Nodes.Cast(Of TreeListNode).ToList().GetEnumerator()
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraTreeList

    Public Enum DrawFocusRectStyle
        None = 0
        RowFullFocus = 3
    End Enum

    Public Class NodeEventArgs
        Inherits EventArgs
        Public Sub New(node As Nodes.TreeListNode)
            Me.Node = node
        End Sub
        Public ReadOnly Property Node As Nodes.TreeListNode
    End Class

    Public Delegate Sub NodeEventHandler(sender As Object, e As NodeEventArgs)

    Public Class CheckBoxInfo
        Public Property GlyphAlignment As HorzAlignment
    End Class

    Public Class CustomDrawNodeCheckBoxEventArgs
        Inherits EventArgs
        Public Sub New(node As Nodes.TreeListNode)
            Me.Node = node
        End Sub
        Public ReadOnly Property Node As Nodes.TreeListNode
        Public ReadOnly Property Info As New CheckBoxInfo
        Public Property Handled As Boolean
    End Class

    Public Delegate Sub CustomDrawNodeCheckBoxEventHandler(sender As Object, e As CustomDrawNodeCheckBoxEventArgs)

    Public Class TreeListHitInfo
        Friend Sub New(node As Nodes.TreeListNode)
            Me.Node = node
        End Sub
        Public ReadOnly Property Node As Nodes.TreeListNode
    End Class

    Public Class TreeListOptionsBehavior
        ''' <summary>
        ''' Editable is read by nothing in this stub, and nodes are never edited in place.
        ''' DevExpress opens cell editors when it is True.
        ''' </summary>
        Public Property Editable As Boolean = True
    End Class

    Public Class TreeListOptionsSelection
        Public Property MultiSelect As Boolean
        Public Property EnableAppearanceFocusedCell As Boolean = True
    End Class

    Public Class TreeListOptionsView
        Private ReadOnly _tree As TreeList

        Friend Sub New(tree As TreeList)
            _tree = tree
        End Sub

        ''' <summary>
        ''' These flags are only stored. This stub draws no column headers, grid lines, indicator or
        ''' focus rectangle, whatever they hold. DevExpress shows each one when its flag is True.
        ''' </summary>
        Public Property ShowColumns As Boolean = True
        Public Property ShowHorzLines As Boolean = True
        Public Property ShowVertLines As Boolean = True
        Public Property ShowIndicator As Boolean = True
        Public Property FocusRectStyle As DrawFocusRectStyle

        Public Property ShowRoot As Boolean
            Get
                Return _tree.ShowRootLines
            End Get
            Set(value As Boolean)
                _tree.ShowRootLines = value
                _tree.ShowLines = value
            End Set
        End Property

        Public Property ShowCheckBoxes As Boolean
            Get
                Return _tree.CheckBoxes
            End Get
            Set(value As Boolean)
                _tree.CheckBoxes = value
            End Set
        End Property
    End Class

    ''' <summary>The selected nodes; changes are shown and raise the tree's SelectionChanged.</summary>
    Public Class TreeListMultiSelection
        Implements IEnumerable

        Private ReadOnly _tree As TreeList
        Private ReadOnly _nodes As New List(Of Nodes.TreeListNode)

        Friend Sub New(tree As TreeList)
            _tree = tree
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _nodes.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Nodes.TreeListNode
            Get
                Return _nodes(index)
            End Get
        End Property

        Public Function Contains(node As Nodes.TreeListNode) As Boolean
            Return _nodes.Contains(node)
        End Function

        Public Sub Add(node As Nodes.TreeListNode)
            If node Is Nothing OrElse _nodes.Contains(node) Then Return
            _nodes.Add(node)
            Changed()
        End Sub

        Public Sub Remove(node As Nodes.TreeListNode)
            If _nodes.Remove(node) Then Changed()
        End Sub

        Public Sub Clear()
            If _nodes.Count = 0 Then Return
            _nodes.Clear()
            Changed()
        End Sub

        Friend Sub ClearSilently()
            _nodes.Clear()
        End Sub

        Private Sub Changed()
            _tree.ShowSelection()
            _tree.OnSelectionChanged()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _nodes.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>The tree list: a TreeView whose nodes are TreeListNodes; Ctrl/Shift-click selects several nodes.</summary>
    Public Class TreeList
        Inherits TreeView
        Implements ISupportInitialize

        Public Event AfterCheckNode As NodeEventHandler
        ''' <summary>
        ''' CustomDrawNodeCheckBox is declared but never raised in this stub. DevExpress raises it
        ''' while painting each node's check box.
        ''' </summary>
        Public Event CustomDrawNodeCheckBox As CustomDrawNodeCheckBoxEventHandler
        Public Event SelectionChanged As EventHandler

        Private _images As ImageCollection
        Private _loading As Integer

        Public Sub New()
            HideSelection = False
            FullRowSelect = True
            ShowLines = False
            ShowRootLines = False
            OptionsView = New TreeListOptionsView(Me)
            Nodes = New Nodes.TreeListNodes(Me)
            Selection = New TreeListMultiSelection(Me)
        End Sub

        Public ReadOnly Property Columns As New Columns.TreeListColumnCollection
        Public ReadOnly Property OptionsBehavior As New TreeListOptionsBehavior
        Public ReadOnly Property OptionsSelection As New TreeListOptionsSelection
        Public ReadOnly Property OptionsView As TreeListOptionsView
        Public Shadows ReadOnly Property Nodes As Nodes.TreeListNodes
        Public ReadOnly Property Selection As TreeListMultiSelection

        Public Property SelectImageList As Object
            Get
                Return _images
            End Get
            Set(value As Object)
                ' Any value that is not an ImageCollection, such as a WinForms ImageList, sets
                ' _images to Nothing. RefreshImages then returns early, so the old images stay.
                ' DevExpress also accepts an ImageList here.
                _images = TryCast(value, ImageCollection)
                RefreshImages()
            End Set
        End Property

        Public Property FocusedNode As Nodes.TreeListNode
            Get
                Return TryCast(SelectedNode, Nodes.TreeListNode)
            End Get
            Set(value As Nodes.TreeListNode)
                SelectedNode = value
            End Set
        End Property

        Public Sub BeginUnboundLoad()
            _loading += 1
            BeginUpdate()
        End Sub

        Public Sub EndUnboundLoad()
            _loading = Math.Max(0, _loading - 1)
            RefreshImages()
            EndUpdate()
        End Sub

        Public Sub ClearNodes()
            Selection.ClearSilently()
            MyBase.Nodes.Clear()
            OnSelectionChanged()
        End Sub

        ''' <summary>Adds a node with its column values under the parent (or at the top level).</summary>
        Public Function AppendNode(values As Object(), parent As Nodes.TreeListNode) As Nodes.TreeListNode
            Dim n As New Nodes.TreeListNode(values)
            If parent Is Nothing Then
                MyBase.Nodes.Add(n)
            Else
                parent.Nodes.Add(n)
            End If
            Return n
        End Function

        Public Function CalcHitInfo(pt As Point) As TreeListHitInfo
            Return New TreeListHitInfo(TryCast(GetNodeAt(pt), Nodes.TreeListNode))
        End Function

        Private Sub RefreshImages()
            If _images Is Nothing Then Return
            Dim old = ImageList
            ImageList = _images.ToImageList()
            If old IsNot Nothing Then old.Dispose()
        End Sub

        Friend Sub OnSelectionChanged()
            If _loading = 0 Then RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Marks the selected nodes. The TreeView draws its own selected node itself (out of focus on
        ''' the control colour), so that one keeps the list's text colour.</summary>
        Friend Sub ShowSelection()
            For Each n As Nodes.TreeListNode In AllNodes(MyBase.Nodes)
                Dim sel = Selection.Contains(n)
                n.BackColor = If(sel, SystemColors.Highlight, Color.Empty)
                n.ForeColor = If(sel AndAlso n IsNot SelectedNode, SystemColors.HighlightText, Color.Empty)
            Next
        End Sub

        Private Shared Iterator Function AllNodes(col As TreeNodeCollection) As IEnumerable(Of TreeNode)
            For Each n As TreeNode In col
                Yield n
                For Each c In AllNodes(n.Nodes)
                    Yield c
                Next
            Next
        End Function

        Protected Overrides Sub OnNodeMouseClick(e As TreeNodeMouseClickEventArgs)
            MyBase.OnNodeMouseClick(e)
            Dim n = TryCast(e.Node, Nodes.TreeListNode)
            If n Is Nothing OrElse e.Button <> MouseButtons.Left Then Return
            If CheckBoxes AndAlso e.X < n.Bounds.Left Then Return
            If OptionsSelection.MultiSelect AndAlso (ModifierKeys And Keys.Control) = Keys.Control Then
                If Selection.Contains(n) Then Selection.Remove(n) Else Selection.Add(n)
            ElseIf OptionsSelection.MultiSelect AndAlso (ModifierKeys And Keys.Shift) = Keys.Shift AndAlso FocusedNode IsNot Nothing Then
                ' Only top-level nodes are looked up here. If either end of a Shift-click is a
                ' child node, IndexOf gives -1 and the selection stays as it was. DevExpress
                ' selects the range of visible rows across levels.
                Dim a = MyBase.Nodes.IndexOf(FocusedNode), b = MyBase.Nodes.IndexOf(n)
                If a >= 0 AndAlso b >= 0 Then
                    Selection.ClearSilently()
                    For i = Math.Min(a, b) To Math.Max(a, b)
                        Selection.Add(DirectCast(MyBase.Nodes(i), Nodes.TreeListNode))
                    Next
                End If
            Else
                Selection.ClearSilently()
                Selection.Add(n)
            End If
            SelectedNode = n
        End Sub

        Protected Overrides Sub OnAfterSelect(e As TreeViewEventArgs)
            MyBase.OnAfterSelect(e)
            Dim n = TryCast(e.Node, Nodes.TreeListNode)
            If n IsNot Nothing AndAlso e.Action = TreeViewAction.ByKeyboard Then
                Selection.ClearSilently()
                Selection.Add(n)
            End If
            ShowSelection()
        End Sub

        Protected Overrides Sub OnAfterCheck(e As TreeViewEventArgs)
            MyBase.OnAfterCheck(e)
            Dim n = TryCast(e.Node, Nodes.TreeListNode)
            If n IsNot Nothing AndAlso _loading = 0 AndAlso e.Action <> TreeViewAction.Unknown Then RaiseEvent AfterCheckNode(Me, New NodeEventArgs(n))
        End Sub

        ''' <summary>
        ''' BeginInit and EndInit do nothing in this stub. Only BeginUnboundLoad and EndUnboundLoad
        ''' suppress events and batch updates.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
