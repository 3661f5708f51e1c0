' Stand-in for DevExpress (DevExpress.XtraBars.Ribbon): a ribbon made of a row of page buttons and a tool strip per page.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraBars

Namespace DevExpress.XtraBars.Ribbon

    <Flags>
    Public Enum RibbonItemStyles
        Large = 1
        SmallWithText = 2
        All = 7
    End Enum

    Public Enum RibbonPageGroupItemsLayout
        TwoRows = 2
        ThreeRows = 3
    End Enum

    Public Enum RibbonQuickAccessToolbarLocation
        Hidden = 3
    End Enum

    ''' <summary>A form that hosts a ribbon and a ribbon status bar.</summary>
    Public Class RibbonForm
        Inherits XtraEditors.XtraForm

        Public Property Ribbon As RibbonControl
        Public Property StatusBar As RibbonStatusBar
        ''' <summary>
        ''' AllowFormGlass is stored and has no effect on how this stub's form is drawn.
        ''' </summary>
        Public Property AllowFormGlass As DefaultBoolean = DefaultBoolean.Default
    End Class

    ''' <summary>The bar manager behind a ribbon: its ItemClick is forwarded to the ribbon.</summary>
    Public Class RibbonBarManager
        Inherits BarManager

        Friend Sub New(ribbon As RibbonControl)
            Me.Ribbon = ribbon
        End Sub

        Public ReadOnly Property Ribbon As RibbonControl

        Friend Overrides Sub OnItemClick(e As ItemClickEventArgs)
            MyBase.OnItemClick(e)
            Ribbon.OnItemClick(e)
        End Sub
    End Class

    ''' <summary>The arguments of RibbonControl.ShowMessage.</summary>
    Public Class RibbonMessageArgs
        Public Property Caption As String = ""
        Public Property Text As String = ""
        Public Property Icon As MessageBoxIcon
        Public Property Buttons As DialogResult()
    End Class

    ''' <summary>
    ''' The ribbon: a row with the application button and one button per visible page, a message line,
    ''' and a tool strip with the groups and items of the selected page.
    ''' </summary>
    Public Class RibbonControl
        Inherits Control
        Implements ISupportInitialize

        Public Event ItemClick As ItemClickEventHandler

        Private ReadOnly _header As New ToolStrip With {.GripStyle = ToolStripGripStyle.Hidden, .Dock = DockStyle.Top, .Stretch = True}
        Private ReadOnly _pageStrip As New ToolStrip With {.GripStyle = ToolStripGripStyle.Hidden, .Dock = DockStyle.Top, .Stretch = True, .ImageScalingSize = New Size(16, 16), .LayoutStyle = ToolStripLayoutStyle.Flow, .AutoSize = False}
        Private ReadOnly _message As New Panel With {.Dock = DockStyle.Top, .Height = 26, .Visible = False, .BackColor = SystemColors.Info}
        Private ReadOnly _messageLabel As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft, .AutoEllipsis = True}
        Private ReadOnly _messageButtons As New FlowLayoutPanel With {.Dock = DockStyle.Right, .AutoSize = True, .WrapContents = False}
        ' One font for every group caption: the captions are rebuilt on each ribbon refresh, and fonts left to the
        ' finalizer race libgdiplus/fontconfig under Mono (a double free that ends the process).
        Private Shared ReadOnly _groupFont As New Font(SystemFonts.DefaultFont.FontFamily, 7.0F)
        Private ReadOnly _appButton As New ToolStripDropDownButton With {.ShowDropDownArrow = False, .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)}
        Private _currentMessage As RibbonMessageArgs
        Private _selected As RibbonPage
        Private _rebuildPending As Boolean
        Private _hookedForm As Form

        Public Sub New()
            Manager = New RibbonBarManager(Me)
            Pages = New RibbonPageCollection(Me)
            ' The expand/collapse button exists but is never shown. This stub has no minimized
            ' ribbon state, while DevExpress uses this item to collapse and expand the ribbon.
            ExpandCollapseItem = New BarButtonItem With {.Name = "ExpandCollapseItem", .Visibility = BarItemVisibility.Never}
            Dock = DockStyle.Top
            _message.Controls.Add(_messageLabel)
            _message.Controls.Add(_messageButtons)
            Controls.Add(_pageStrip)
            Controls.Add(_message)
            Controls.Add(_header)
            _header.Items.Add(_appButton)
            AddHandler _appButton.Click, AddressOf ShowApplicationMenu
            AddHandler _pageStrip.SizeChanged, Sub() UpdateHeight()
            AddHandler _pageStrip.LayoutCompleted, Sub() UpdateHeight()
            AddHandler _header.SizeChanged, Sub() UpdateHeight()
            UpdateHeight()
        End Sub

        Public ReadOnly Property Manager As RibbonBarManager
        Public ReadOnly Property Pages As RibbonPageCollection
        Public ReadOnly Property ExpandCollapseItem As BarButtonItem
        Public ReadOnly Property RepositoryItems As New List(Of XtraEditors.Repository.RepositoryItem)
        Public Property MaxItemId As Integer
        Public Property StatusBar As RibbonStatusBar
        Public Property ApplicationButtonDropDownControl As Object
        Public Property ApplicationCaption As String = ""
        ''' <summary>
        ''' ApplicationButtonKeyTip, like the KeyTip properties of pages and groups, is stored and
        ''' never read. This stub shows no key tips, which DevExpress displays when Alt is pressed.
        ''' </summary>
        Public Property ApplicationButtonKeyTip As String = ""
        ''' <summary>
        ''' ShowToolbarCustomizeItem, ToolbarLocation, AllowCustomization and
        ''' ShowDisplayOptionsMenuButton are only stored. This stub draws no quick access toolbar
        ''' and has no customization or display options menu, which DevExpress builds from these
        ''' settings.
        ''' </summary>
        Public Property ShowToolbarCustomizeItem As Boolean = True
        Public Property ToolbarLocation As RibbonQuickAccessToolbarLocation
        Public Property AllowCustomization As Boolean
        Public Property ShowDisplayOptionsMenuButton As DefaultBoolean

        Public ReadOnly Property Items As BarItems
            Get
                Return Manager.Items
            End Get
        End Property

        Public Property ShowApplicationButton As DefaultBoolean
            Get
                ' The getter gives only True or False: a value of DefaultBoolean.Default set here
                ' reads back as True. The DevExpress property keeps the DefaultBoolean value that
                ' was assigned.
                Return If(_appButton.Available, DefaultBoolean.True, DefaultBoolean.False)
            End Get
            Set(value As DefaultBoolean)
                _appButton.Available = value <> DefaultBoolean.False
            End Set
        End Property

        Public Property ApplicationButtonText As String
            Get
                Return _appButton.Text
            End Get
            Set(value As String)
                _appButton.Text = value
            End Set
        End Property

        Public Property SelectedPage As RibbonPage
            Get
                Return _selected
            End Get
            Set(value As RibbonPage)
                If value Is _selected Then Return
                _selected = value
                RequestRebuild()
            End Set
        End Property

        Friend Sub OnItemClick(e As ItemClickEventArgs)
            RaiseEvent ItemClick(Me, e)
        End Sub

        Private Sub ShowApplicationMenu(sender As Object, e As EventArgs)
            Dim m = TryCast(ApplicationButtonDropDownControl, ApplicationMenu)
            If m IsNot Nothing Then
                m.ShowPopup(PointToScreen(New Point(_appButton.Bounds.Left, _header.Bottom)))
            Else
                Dim p = TryCast(ApplicationButtonDropDownControl, PopupMenu)
                If p IsNot Nothing Then p.ShowPopup(PointToScreen(New Point(_appButton.Bounds.Left, _header.Bottom)))
            End If
        End Sub

        ''' <summary>Shows a message line under the page row with one button per result.</summary>
        Public Sub ShowMessage(args As RibbonMessageArgs)
            _currentMessage = args
            _messageLabel.Text = If(String.IsNullOrEmpty(args.Caption), "", args.Caption & ": ") & args.Text
            _messageButtons.Controls.Clear()
            For Each r In If(args.Buttons, New DialogResult() {})
                Dim res = r
                Dim b As New Button With {.Text = r.ToString(), .AutoSize = True}
                AddHandler b.Click, Sub() CloseMessage(args, res)
                _messageButtons.Controls.Add(b)
            Next
            _message.Visible = True
            UpdateHeight()
        End Sub

        Public Sub CloseMessage(args As RibbonMessageArgs, result As DialogResult)
            If args IsNot _currentMessage Then Return
            _currentMessage = Nothing
            _message.Visible = False
            UpdateHeight()
        End Sub

        ''' <summary>Rebuilds the page row and the selected page's strip soon (at once if there is no handle yet to post to).</summary>
        Friend Sub RequestRebuild()
            If _rebuildPending Then Return
            If IsHandleCreated Then
                _rebuildPending = True
                BeginInvoke(New MethodInvoker(AddressOf Rebuild))
            End If
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            Rebuild()
        End Sub

        Protected Overrides Sub OnParentChanged(e As EventArgs)
            MyBase.OnParentChanged(e)
            If _hookedForm IsNot Nothing Then RemoveHandler _hookedForm.KeyDown, AddressOf Form_KeyDown
            _hookedForm = FindForm()
            If _hookedForm IsNot Nothing Then AddHandler _hookedForm.KeyDown, AddressOf Form_KeyDown
        End Sub

        Private Sub Form_KeyDown(sender As Object, e As KeyEventArgs)
            If e.Handled Then Return
            If Manager.ProcessShortcut(e.KeyData) Then
                e.Handled = True
                e.SuppressKeyPress = True
            End If
        End Sub

        ''' <summary>Builds the page buttons and the selected page's groups.</summary>
        Friend Sub Rebuild()
            _rebuildPending = False
            _header.SuspendLayout()
            For Each t In _header.Items.Cast(Of ToolStripItem).Where(Function(x) x IsNot _appButton).ToArray()
                _header.Items.Remove(t)
                t.Dispose()
            Next
            Dim visiblePages = Pages.Where(Function(p) p.Visible).ToList()
            If _selected Is Nothing OrElse Not visiblePages.Contains(_selected) Then
                If visiblePages.Count > 0 AndAlso (_selected Is Nothing OrElse Not Pages.Contains(_selected) OrElse Not _selected.Visible) Then
                    _selected = visiblePages(0)
                    End If
            End If
            For Each p In visiblePages
                Dim page = p
                Dim b As New ToolStripButton(p.Text) With {.Checked = p Is _selected, .Tag = p}
                AddHandler b.Click, Sub() SelectedPage = page
                _header.Items.Add(b)
            Next
            _header.ResumeLayout()

            _pageStrip.SuspendLayout()
            For Each t As ToolStripItem In _pageStrip.Items.Cast(Of ToolStripItem).ToArray()
                t.Dispose()
            Next
            _pageStrip.Items.Clear()
            If _selected IsNot Nothing Then
                For Each g In _selected.Groups
                    If Not g.Visible Then Continue For
                    If _pageStrip.Items.Count > 0 Then _pageStrip.Items.Add(New ToolStripSeparator)
                    _pageStrip.Items.Add(New ToolStripLabel(g.Text) With {.ForeColor = SystemColors.GrayText, .Font = _groupFont})
                    For Each l As BarItemLink In g.ItemLinks.ToArray()
                        BarViews.AddToolItem(_pageStrip, l, False)
                    Next
                Next
            End If
            _pageStrip.ResumeLayout()
            _pageStrip.PerformLayout() ' Mono's first pass leaves the images of small buttons out of their width
        End Sub

        ' The page's items flow into as many rows as the width needs (Mono's overflow menu is one column, taller than
        ' the screen); the strip grows to the bottom of its last row.
        Private Sub UpdateHeight()
            Dim bottom = _pageStrip.Items.Cast(Of ToolStripItem).Where(Function(t) t.Available).Select(Function(t) t.Bounds.Bottom + t.Margin.Bottom).DefaultIfEmpty(0).Max()
            _pageStrip.Height = Math.Max(25, bottom + _pageStrip.Padding.Bottom + 2)
            Height = _header.Height + _pageStrip.Height + If(_message.Visible, _message.Height, 0)
        End Sub

        ''' <summary>
        ''' BeginInit and EndInit do nothing in this stub. In DevExpress they bracket initialization
        ''' so the ribbon defers its layout until EndInit. Here the ribbon instead rebuilds when its
        ''' handle is created, and after that on each posted RequestRebuild.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>The pages of a ribbon; adding or removing rebuilds the ribbon.</summary>
    Public Class RibbonPageCollection
        Inherits System.Collections.ObjectModel.Collection(Of RibbonPage)

        Private ReadOnly _ribbon As RibbonControl

        Friend Sub New(ribbon As RibbonControl)
            _ribbon = ribbon
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As RibbonPage)
            MyBase.InsertItem(index, item)
            item.Ribbon = _ribbon
            _ribbon.RequestRebuild()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Ribbon = Nothing
            MyBase.RemoveItem(index)
            _ribbon.RequestRebuild()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            _ribbon.RequestRebuild()
        End Sub

        Public Sub AddRange(pages As RibbonPage())
            For Each p In pages
                Add(p)
            Next
        End Sub
    End Class

    ''' <summary>A ribbon tab with its groups.</summary>
    Public Class RibbonPage
        Inherits Component

        Private _text As String = ""
        Private _visible As Boolean = True

        Public Sub New()
            Groups = New RibbonPageGroupCollection(Me)
        End Sub

        Public Sub New(text As String)
            Me.New()
            _text = If(text, "")
        End Sub

        Public ReadOnly Property Groups As RibbonPageGroupCollection
        Public Property Ribbon As RibbonControl
        Public Property Name As String = ""
        Public Property Tag As Object
        Public Property KeyTip As String = ""
        Public ReadOnly Property ImageOptions As New ImageOptions

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = If(value, "")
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

        Friend Sub Changed()
            If Ribbon IsNot Nothing Then Ribbon.RequestRebuild()
        End Sub
    End Class

    Public Class RibbonPageGroupCollection
        Inherits System.Collections.ObjectModel.Collection(Of RibbonPageGroup)

        Private ReadOnly _page As RibbonPage

        Friend Sub New(page As RibbonPage)
            _page = page
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As RibbonPageGroup)
            MyBase.InsertItem(index, item)
            item.Page = _page
            _page.Changed()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Page = Nothing
            MyBase.RemoveItem(index)
            _page.Changed()
        End Sub

        Public Sub AddRange(groups As RibbonPageGroup())
            For Each g In groups
                Add(g)
            Next
        End Sub
    End Class

    ''' <summary>A group of item links on a ribbon page.</summary>
    Public Class RibbonPageGroup
        Inherits Component

        Private _text As String = ""
        Private _visible As Boolean = True

        Public Sub New()
            ItemLinks = New BarItemLinkCollection(Me)
            AddHandler ItemLinks.Changed, Sub() Changed()
        End Sub

        Public Sub New(text As String)
            Me.New()
            _text = If(text, "")
        End Sub

        Public ReadOnly Property ItemLinks As BarItemLinkCollection
        Public Property Page As RibbonPage
        Public Property Name As String = ""
        Public Property Tag As Object
        ''' <summary>
        ''' ItemsLayout is stored but ignored. Rebuild flows every group's items into one strip,
        ''' while DevExpress arranges a group's small items in the given number of rows.
        ''' </summary>
        Public Property ItemsLayout As RibbonPageGroupItemsLayout
        Public Property KeyTip As String = ""
        Public ReadOnly Property ImageOptions As New ImageOptions

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = If(value, "")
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
            If Page IsNot Nothing Then Page.Changed()
        End Sub
    End Class

    ''' <summary>The menu of the application button: its item links, and an optional right pane.</summary>
    Public Class ApplicationMenu
        Inherits PopupMenu

        Private _drop As ToolStripDropDownMenu

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        Public Property RightPaneControlContainer As PopupControlContainer
        Public Property RightPaneWidth As Integer = 200
        Public Property ShowRightPane As Boolean

        ''' <summary>Opens the menu; the right pane, when shown, is placed after the items.</summary>
        Public Overrides Sub ShowPopup(screenPoint As Point)
            If Not OnBeforePopup() Then Return
            HidePopup()
            _drop = New ToolStripDropDownMenu With {.ShowCheckMargin = True}
            BarViews.FillMenu(_drop.Items, ItemLinks)
            Dim pane = RightPaneControlContainer
            If ShowRightPane AndAlso pane IsNot Nothing Then
                _drop.Items.Add(New ToolStripSeparator)
                pane.Visible = True
                Dim h = Math.Max(100, pane.Controls.Cast(Of Control).Sum(Function(c) If(c.Visible, c.Height, 0)) + 8)
                _drop.Items.Add(New FesterHost(pane) With {.AutoSize = False, .Size = New Size(RightPaneWidth, Math.Min(h, 400))})
            End If
            Dim d = _drop
            AddHandler d.Closed, Sub()
                                     If pane IsNot Nothing AndAlso d.Items.Count > 0 Then
                                         For Each h In d.Items.OfType(Of ToolStripControlHost)().Where(Function(x) x.Control Is pane).ToArray()
                                             d.Items.Remove(h)
                                         Next
                                         pane.Visible = False
                                     End If
                                 End Sub
            _drop.Show(screenPoint)
        End Sub

        Public Overrides Sub HidePopup()
            If _drop IsNot Nothing AndAlso Not _drop.IsDisposed Then _drop.Close()
        End Sub

        ''' <summary>Keeps the size given to it: Mono's menu asks the hosted pane, whose docked children report almost no height.</summary>
        Private Class FesterHost
            Inherits ToolStripControlHost
            Public Sub New(c As Control)
                MyBase.New(c)
            End Sub
            Public Overrides Function GetPreferredSize(constrainingSize As Size) As Size
                Return Size
            End Function
        End Class
    End Class

    ''' <summary>An entry of the application menu's file list: a label that raises LabelClick when clicked.</summary>
    Public Class AppMenuFileLabel
        Inherits Label

        Public Event LabelClick As EventHandler
        Private _autoHeight As Boolean
        Private _superTip As SuperToolTip

        Public Sub New()
            Cursor = Cursors.Hand
            Padding = New Padding(4)
        End Sub

        ''' <summary>The height follows the text.</summary>
        Public Property AutoHeight As Boolean
            Get
                Return _autoHeight
            End Get
            Set(value As Boolean)
                _autoHeight = value
                FitHeight()
            End Set
        End Property

        Public Property SuperTip As SuperToolTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value
                XtraEditors.SharedToolTip.SetTip(Me, If(value?.ToPlainText(), ""))
            End Set
        End Property

        Private Sub FitHeight()
            If _autoHeight Then Height = GetPreferredSize(New Size(Math.Max(Width, 1), 0)).Height
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            FitHeight()
        End Sub

        ''' <summary>The menu that hosts the list gives it its own (larger) font: the height follows, or Mono draws no line of text.</summary>
        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            FitHeight()
        End Sub

        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            MyBase.OnMouseEnter(e)
            BackColor = SystemColors.GradientInactiveCaption
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MyBase.OnMouseLeave(e)
            BackColor = Color.Transparent
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            RaiseEvent LabelClick(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>The status bar under the form: a StatusStrip with its item links.</summary>
    Public Class RibbonStatusBar
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly _strip As New StatusStrip With {.Dock = DockStyle.Fill, .SizingGrip = False, .LayoutStyle = ToolStripLayoutStyle.HorizontalStackWithOverflow}
        Private _pending As Boolean

        Public Sub New()
            ItemLinks = New BarItemLinkCollection(Me)
            AddHandler ItemLinks.Changed, Sub() RequestRebuild()
            Dock = DockStyle.Bottom
            Height = 24
            Controls.Add(_strip)
        End Sub

        Public ReadOnly Property ItemLinks As BarItemLinkCollection
        Public Property Ribbon As RibbonControl

        Private Sub RequestRebuild()
            If _pending OrElse Not IsHandleCreated Then Return
            _pending = True
            BeginInvoke(New MethodInvoker(AddressOf Rebuild))
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            Rebuild()
        End Sub

        Private Sub Rebuild()
            _pending = False
            _strip.SuspendLayout()
            For Each t As ToolStripItem In _strip.Items.Cast(Of ToolStripItem).ToArray()
                t.Dispose()
            Next
            _strip.Items.Clear()
            For Each l As BarItemLink In ItemLinks.ToArray()
                BarViews.AddToolItem(_strip, l, True)
            Next
            _strip.ResumeLayout()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
