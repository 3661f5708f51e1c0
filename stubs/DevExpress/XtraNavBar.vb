' Stand-in for DevExpress (DevExpress.XtraNavBar): a navigation pane showing the active group's panel and one button per group.
Imports System.ComponentModel
Imports DevExpress.Utils

Namespace DevExpress.XtraNavBar

    Public Enum NavBarGroupStyle
        ControlContainer = 5
    End Enum

    Public Enum NavPaneState
        Expanded = 0
        Collapsed = 1
    End Enum

    Public Enum NavBarViewKind
        NavigationPane = 3
    End Enum

    Public Enum LinkSelectionModeType
        OneInControl = 2
    End Enum

    Public Class NavBarGroupEventArgs
        Inherits EventArgs
        Public Sub New(group As NavBarGroup)
            Me.Group = group
        End Sub
        Public ReadOnly Property Group As NavBarGroup
    End Class

    Public Class NavBarGroupCancelEventArgs
        Inherits NavBarGroupEventArgs
        Public Sub New(group As NavBarGroup)
            MyBase.New(group)
        End Sub
        Public Property Cancel As Boolean
    End Class

    Public Delegate Sub NavBarGroupEventHandler(sender As Object, e As NavBarGroupEventArgs)
    Public Delegate Sub NavBarGroupCancelEventHandler(sender As Object, e As NavBarGroupCancelEventArgs)

    ''' <summary>A link item of a group (the stand-in's panes use control containers only).</summary>
    Public Class NavBarItem
        Inherits Component
        Public Property Caption As String = ""
    End Class

    ''' <summary>The panel of a ControlContainer group.</summary>
    Public Class NavBarGroupControlContainer
        Inherits Panel
    End Class

    ''' <summary>A group (module) of the navigation pane.</summary>
    Public Class NavBarGroup
        Inherits Component

        Private _caption As String = ""
        Private _visible As Boolean = True

        Public Sub New()
            AddHandler ImageOptions.Changed, Sub() Changed()
        End Sub

        Public Sub New(caption As String)
            Me.New()
            _caption = If(caption, "")
        End Sub

        Public Property Name As String = ""
        Public Property Tag As Object
        Public Property Expanded As Boolean
        Public Property GroupStyle As NavBarGroupStyle
        Public ReadOnly Property ControlContainer As New NavBarGroupControlContainer With {.Dock = DockStyle.Fill}
        Public ReadOnly Property ImageOptions As New ImageOptions
        Friend Property NavBar As NavBarControl

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "")
                Changed()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                If _visible = value Then Return
                _visible = value
                Changed()
            End Set
        End Property

        Private Sub Changed()
            If NavBar IsNot Nothing Then NavBar.RefreshView()
        End Sub
    End Class

    Public Class NavBarGroupCollection
        Inherits System.Collections.ObjectModel.Collection(Of NavBarGroup)

        Private ReadOnly _owner As NavBarControl

        Friend Sub New(owner As NavBarControl)
            _owner = owner
        End Sub

        ''' <summary>The group with this name, or Nothing.</summary>
        Default Public Overloads ReadOnly Property Item(name As String) As NavBarGroup
            Get
                Return Me.FirstOrDefault(Function(g) g.Name = name)
            End Get
        End Property

        Protected Overrides Sub InsertItem(index As Integer, item As NavBarGroup)
            MyBase.InsertItem(index, item)
            item.NavBar = _owner
            _owner.RefreshView()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Dim g = Me(index)
            g.NavBar = Nothing
            MyBase.RemoveItem(index)
            If _owner.ActiveGroup Is g Then _owner.ActiveGroup = Nothing
            _owner.RefreshView()
        End Sub

        Protected Overrides Sub ClearItems()
            For Each g In Me
                g.NavBar = Nothing
            Next
            MyBase.ClearItems()
            _owner.ActiveGroup = Nothing
            _owner.RefreshView()
        End Sub
    End Class

    Public Class OptionsNavPane
        Private ReadOnly _owner As NavBarControl
        Private _state As NavPaneState = NavPaneState.Expanded

        Friend Sub New(owner As NavBarControl)
            _owner = owner
        End Sub

        ''' <summary>
        ''' ExpandedWidth, ShowOverflowButton, ShowHeaderText and ShowExpandButton are stored but
        ''' never read in this stub. Collapsing here only blanks the captions and hides the active
        ''' group's panel, and the control keeps its width. DevExpress instead narrows the collapsed
        ''' pane to a strip of group icons.
        ''' </summary>
        Public Property ExpandedWidth As Integer = 200
        Public Property ShowOverflowButton As Boolean = True
        Public Property ShowHeaderText As Boolean = True
        Public Property ShowExpandButton As Boolean = True

        ''' <summary>The stand-in never animates.</summary>
        Public ReadOnly Property IsAnimationInProgress As Boolean
            Get
                Return False
            End Get
        End Property

        Public Property NavPaneState As NavPaneState
            Get
                Return _state
            End Get
            Set(value As NavPaneState)
                If _state = value Then Return
                _state = value
                _owner.OnNavPaneStateChanged()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The navigation pane: a header with the active group's caption and a collapse button, the active
    ''' group's panel, and one button per visible group at the bottom. A button click expands its group.
    ''' </summary>
    Public Class NavBarControl
        Inherits Control
        Implements ISupportInitialize

        Public Event GroupExpanding As NavBarGroupCancelEventHandler
        Public Event ActiveGroupChanged As NavBarGroupEventHandler
        Public Event NavPaneStateChanged As EventHandler

        Private ReadOnly _header As New Panel With {.Dock = DockStyle.Top, .Height = 26, .BackColor = SystemColors.ControlLight}
        ' One shared font: fonts left to the finalizer race libgdiplus/fontconfig under Mono.
        Private Shared ReadOnly _CaptionFont As New Font(Control.DefaultFont, FontStyle.Bold)
        Private ReadOnly _caption As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft, .Font = _CaptionFont, .AutoEllipsis = True}
        Private ReadOnly _collapse As New Button With {.Dock = DockStyle.Right, .Width = 26, .FlatStyle = FlatStyle.Flat, .Text = "«"}
        Private ReadOnly _content As New Panel With {.Dock = DockStyle.Fill}
        Private ReadOnly _buttons As New Panel With {.Dock = DockStyle.Bottom}
        Private _active As NavBarGroup
        Private _clientHeight As Integer = 160

        Public Sub New()
            Groups = New NavBarGroupCollection(Me)
            OptionsNavPane = New OptionsNavPane(Me)
            _collapse.FlatAppearance.BorderSize = 0
            _header.Controls.Add(_caption)
            _header.Controls.Add(_collapse)
            Controls.Add(_content)
            Controls.Add(_buttons)
            Controls.Add(_header)
            AddHandler _collapse.Click, Sub() OptionsNavPane.NavPaneState = If(OptionsNavPane.NavPaneState = NavPaneState.Expanded, NavPaneState.Collapsed, NavPaneState.Expanded)
        End Sub

        Public ReadOnly Property Groups As NavBarGroupCollection
        Public ReadOnly Property Items As New System.Collections.ObjectModel.Collection(Of NavBarItem)
        Public ReadOnly Property OptionsNavPane As OptionsNavPane
        Public Property AllowHorizontalResizing As DefaultBoolean
        Public Property LinkSelectionMode As LinkSelectionModeType
        Public Property NavigationPaneMaxVisibleGroups As Integer = -1
        Public Property PaintStyleKind As NavBarViewKind
        Public Property StoreDefaultPaintStyleName As Boolean
        Public Property NavigationPaneOverflowPanelUseSmallImages As Boolean
        Public Property BorderStyle As XtraEditors.Controls.BorderStyles

        Public Property NavigationPaneGroupClientHeight As Integer
            Get
                Return _clientHeight
            End Get
            Set(value As Integer)
                _clientHeight = value
                PerformLayout()
            End Set
        End Property

        ''' <summary>The expanded group; setting it raises GroupExpanding (cancelable) and ActiveGroupChanged.</summary>
        Public Property ActiveGroup As NavBarGroup
            Get
                Return _active
            End Get
            Set(value As NavBarGroup)
                If value Is _active Then Return
                If value IsNot Nothing Then
                    Dim e As New NavBarGroupCancelEventArgs(value)
                    RaiseEvent GroupExpanding(Me, e)
                    If e.Cancel Then Return
                End If
                If _active IsNot Nothing Then _active.Expanded = False
                _active = value
                If value IsNot Nothing Then value.Expanded = True
                RefreshView()
                RaiseEvent ActiveGroupChanged(Me, New NavBarGroupEventArgs(value))
            End Set
        End Property

        Friend Sub OnNavPaneStateChanged()
            RefreshView()
            RaiseEvent NavPaneStateChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Shows the active group's panel and one button per visible group.</summary>
        Friend Sub RefreshView()
            Dim expanded = OptionsNavPane.NavPaneState = NavPaneState.Expanded
            _caption.Text = If(expanded AndAlso _active IsNot Nothing, _active.Caption, "")
            _collapse.Text = If(expanded, "«", "»")
            Dim wanted = If(expanded AndAlso _active IsNot Nothing, _active.ControlContainer, Nothing)
            For Each c In _content.Controls.Cast(Of Control).ToArray()
                If c IsNot wanted Then _content.Controls.Remove(c)
            Next
            If wanted IsNot Nothing AndAlso wanted.Parent IsNot _content Then
                wanted.Dock = DockStyle.Fill
                _content.Controls.Add(wanted)
            End If

            _buttons.SuspendLayout()
            For Each c In _buttons.Controls.Cast(Of Control).ToArray()
                c.Dispose()
            Next
            Dim shown = Groups.Where(Function(g) g.Visible).ToList()
            ' As many buttons as fit under the group client area (at most NavigationPaneMaxVisibleGroups);
            ' the other groups are offered by a drop-down in an overflow row.
            Dim fit = Math.Max(0, (Height - _header.Height - _clientHeight - 26) \ 26)
            Dim n = Math.Min(shown.Count, If(NavigationPaneMaxVisibleGroups > 0, Math.Min(NavigationPaneMaxVisibleGroups, fit), fit))
            If n < shown.Count Then
                ' Groups that don't fit are listed in a drop-down menu in this stub, so
                ' NavigationPaneOverflowPanelUseSmallImages has no effect. DevExpress shows them
                ' as small icons in an overflow panel below the group buttons.
                Dim overflow As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden, .RenderMode = ToolStripRenderMode.System}
                Dim more As New ToolStripDropDownButton("Weitere Module") With {.Alignment = ToolStripItemAlignment.Right}
                For Each g In shown.Skip(n)
                    Dim grp = g
                    Dim mi As New ToolStripMenuItem(g.Caption, g.ImageOptions.Image) With {.Checked = g Is _active}
                    AddHandler mi.Click, Sub() ActiveGroup = grp
                    more.DropDownItems.Add(mi)
                Next
                overflow.Items.Add(more)
                _buttons.Controls.Add(overflow)
            End If
            shown = shown.Take(n).ToList()
            For Each g In Enumerable.Reverse(shown)
                Dim grp = g
                Dim b As New Button With {.Dock = DockStyle.Top, .Height = 26, .TextAlign = ContentAlignment.MiddleLeft, .FlatStyle = FlatStyle.Flat,
                    .Text = If(expanded, g.Caption, ""), .Image = g.ImageOptions.Image, .ImageAlign = ContentAlignment.MiddleLeft,
                    .TextImageRelation = TextImageRelation.ImageBeforeText, .BackColor = If(g Is _active, SystemColors.GradientInactiveCaption, SystemColors.Control)}
                b.FlatAppearance.BorderColor = SystemColors.ControlDark
                If Not expanded Then XtraEditors.SharedToolTip.SetTip(b, g.Caption)
                AddHandler b.Click, Sub() ActiveGroup = grp
                _buttons.Controls.Add(b)
            Next
            _buttons.Height = shown.Count * 26 + If(_buttons.Controls.OfType(Of ToolStrip).Any(), 26, 0)
            _buttons.ResumeLayout()
        End Sub

        Protected Overrides Sub OnSizeChanged(e As EventArgs)
            MyBase.OnSizeChanged(e)
            If Groups IsNot Nothing Then RefreshView()
        End Sub

        ''' <summary>
        ''' BeginInit and EndInit are empty in this stub, so nothing is held back between them and
        ''' every change refreshes the view at once. DevExpress controls use this pair to defer
        ''' updates until EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
