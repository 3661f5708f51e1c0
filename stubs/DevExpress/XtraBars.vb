' Stand-in for DevExpress (DevExpress.XtraBars): bar items, links, managers and popup menus on top of WinForms ToolStrips.
Imports System.ComponentModel
Imports DevExpress.Utils

Namespace DevExpress.XtraBars

    Public Enum BarItemVisibility
        Always = 0
        Never = 1
        ''' <summary>
        ''' DevExpress also defines OnlyInCustomizing, with the value 2, between Never and
        ''' OnlyInRuntime. This stub leaves it out, so IsShown only ever checks for Always and
        ''' OnlyInRuntime.
        ''' </summary>
        OnlyInRuntime = 3
    End Enum

    Public Enum BarButtonStyle
        [Default] = 0
        DropDown = 1
        Check = 2
        CheckDropDown = 3
    End Enum

    Public Enum MenuDrawMode
        SmallImagesText = 1
        LargeImagesText = 2
    End Enum

    Public Enum BarItemLinkAlignment
        [Default] = 0
        Left = 1
        Right = 2
    End Enum

    Public Enum BarStaticItemSize
        None = 0
        Content = 1
        Spring = 2
    End Enum

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    Public Class ItemClickEventArgs
        Inherits EventArgs
        Public Sub New(item As BarItem, link As BarItemLink)
            Me.Item = item
            Me.Link = link
        End Sub
        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property Link As BarItemLink
    End Class

    ''' <summary>A key combination of an item.</summary>
    Public Class BarShortcut
        Public Sub New(key As Keys)
            Me.Key = key
        End Sub
        Public ReadOnly Property Key As Keys
        Friend ReadOnly Property IsExist As Boolean
            Get
                Return Key <> Keys.None
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return If(IsExist, New KeysConverter().ConvertToString(Key), "")
        End Function
    End Class

    Public Class ShortcutItemClickEventArgs
        Inherits CancelEventArgs
        Public Sub New(item As BarItem, shortcut As BarShortcut)
            Me.Item = item
            Me.Shortcut = shortcut
        End Sub
        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property Shortcut As BarShortcut
    End Class

    Public Delegate Sub ShortcutItemClickEventHandler(sender As Object, e As ShortcutItemClickEventArgs)

    ''' <summary>Owns bar items, raises ItemClick for all of them and runs their key shortcuts.</summary>
    Public Class BarManager
        Inherits Component

        Public Event ItemClick As ItemClickEventHandler
        Public Event ShortcutItemClick As ShortcutItemClickEventHandler

        Public Sub New()
            Items = New BarItems(Me)
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property Items As BarItems
        Public Property ShowScreenTipsInMenus As Boolean
        Public Property Form As Control

        Friend Overridable Sub OnItemClick(e As ItemClickEventArgs)
            RaiseEvent ItemClick(Me, e)
        End Sub

        ''' <summary>Runs the first enabled, reachable item whose shortcut is the key; returns whether one was run.</summary>
        Friend Function ProcessShortcut(keyData As Keys) As Boolean
            If keyData = Keys.None Then Return False
            For Each it In Items.ToArray()
                If it.ItemShortcut Is Nothing OrElse it.ItemShortcut.Key <> keyData Then Continue For
                If Not it.Enabled OrElse Not it.IsReachable() Then Continue For
                Dim e As New ShortcutItemClickEventArgs(it, it.ItemShortcut)
                RaiseEvent ShortcutItemClick(Me, e)
                If e.Cancel Then Return False
                it.PerformClick()
                Return True
            Next
            Return False
        End Function
    End Class

    ''' <summary>The items of a manager; adding sets the item's manager, removing drops its links.</summary>
    Public Class BarItems
        Inherits System.Collections.ObjectModel.Collection(Of BarItem)

        Private ReadOnly _owner As BarManager

        Friend Sub New(owner As BarManager)
            _owner = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As BarItem)
            If item Is Nothing OrElse Contains(item) Then Return
            MyBase.InsertItem(index, item)
            item.Manager = _owner
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Dim it = Me(index)
            MyBase.RemoveItem(index)
            it.RemoveAllLinks()
        End Sub

        Public Sub AddRange(items As BarItem())
            For Each it In items
                Add(it)
            Next
        End Sub

        Public Function ToArray() As BarItem()
            Return Me.Cast(Of BarItem).ToArray()
        End Function
    End Class

    ''' <summary>Base of all bar items: caption, id, state; the ToolStrip views that show it follow every change.</summary>
    <ToolboxItem(False)>
    Public Class BarItem
        Inherits Component

        Public Event ItemClick As ItemClickEventHandler
        Public Event ItemDoubleClick As ItemClickEventHandler

        Private _caption As String = ""
        Private _enabled As Boolean = True
        Private _visibility As BarItemVisibility = BarItemVisibility.Always
        Private _superTip As SuperToolTip
        Friend ReadOnly Views As New List(Of ToolStripItem)
        Friend ReadOnly LinksInternal As New List(Of BarItemLink)

        Public Sub New()
            AddHandler ImageOptions.Changed, Sub() UpdateViews()
        End Sub

        Public Sub New(manager As BarManager, caption As String)
            Me.New()
            _caption = If(caption, "")
            If manager IsNot Nothing Then manager.Items.Add(Me)
        End Sub

        Public Property Id As Integer = -1
        Public Property Name As String = ""
        Public Property Tag As Object
        Public Property Manager As BarManager
        Public Property AccessibleName As String
        Public Property AccessibleDescription As String
        Public Property AccessibleRole As AccessibleRole = AccessibleRole.Default
        Public Property ItemShortcut As BarShortcut
        Public Property KeyTip As String = ""
        Public ReadOnly Property ImageOptions As New ImageOptions
        Public ReadOnly Property ItemAppearance As New AppearanceObject

        Public ReadOnly Property Links As IList(Of BarItemLink)
            Get
                Return LinksInternal.AsReadOnly()
            End Get
        End Property

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "")
                UpdateViews()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                UpdateViews()
            End Set
        End Property

        Public Property Visibility As BarItemVisibility
            Get
                Return _visibility
            End Get
            Set(value As BarItemVisibility)
                _visibility = value
                UpdateViews()
            End Set
        End Property

        Public Property SuperTip As SuperToolTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value
                UpdateViews()
            End Set
        End Property

        Friend ReadOnly Property IsShown As Boolean
            Get
                Return _visibility = BarItemVisibility.Always OrElse _visibility = BarItemVisibility.OnlyInRuntime
            End Get
        End Property

        ''' <summary>Raises ItemClick on the item and then on its manager (and ribbon).</summary>
        Public Sub PerformClick()
            PerformClick(If(LinksInternal.Count > 0, LinksInternal(0), Nothing))
        End Sub

        Friend Overridable Sub PerformClick(link As BarItemLink)
            Dim e As New ItemClickEventArgs(Me, link)
            RaiseEvent ItemClick(Me, e)
            If Manager IsNot Nothing Then Manager.OnItemClick(e)
        End Sub

        Friend Sub PerformDoubleClick(link As BarItemLink)
            RaiseEvent ItemDoubleClick(Me, New ItemClickEventArgs(Me, link))
        End Sub

        ''' <summary>
        ''' True when a user can reach the item, as DevExpress requires for its shortcut: the item is
        ''' shown and has a visible link in a visible group of a visible page, in a status bar or menu,
        ''' or in the sub menu or drop-down of a reachable item.
        ''' </summary>
        Friend Function IsReachable(Optional depth As Integer = 0) As Boolean
            If Not IsShown OrElse depth > 10 Then Return False
            For Each l In LinksInternal.ToArray()
                If Not l.Visible OrElse l.Holder Is Nothing Then Continue For
                Dim owner = l.Holder.Owner
                If TypeOf owner Is Ribbon.RibbonPageGroup Then
                    Dim g = DirectCast(owner, Ribbon.RibbonPageGroup)
                    If g.Visible AndAlso g.Page IsNot Nothing AndAlso g.Page.Visible Then Return True
                ElseIf TypeOf owner Is BarItem Then
                    If DirectCast(owner, BarItem).IsReachable(depth + 1) Then Return True
                ElseIf TypeOf owner Is PopupMenu AndAlso Manager IsNot Nothing Then
                    ' a drop-down counts through its buttons; a menu of no button (context or application menu) is reachable
                    Dim buttons = Manager.Items.OfType(Of BarButtonItem)().Where(Function(b) b.DropDownControl Is owner).ToList()
                    If buttons.Count = 0 OrElse buttons.Any(Function(b) b.IsReachable(depth + 1)) Then Return True
                Else
                    Return True
                End If
            Next
            Return False
        End Function

        Friend Sub RemoveAllLinks()
            For Each l In LinksInternal.ToArray()
                If l.Holder IsNot Nothing Then l.Holder.Remove(l)
            Next
        End Sub

        ''' <summary>Keeps a ToolStrip view of this item in step with the item.</summary>
        Friend Sub AttachView(t As ToolStripItem, link As BarItemLink)
            t.Tag = link
            Views.Add(t)
            AddHandler t.Disposed, Sub() Views.Remove(t)
            ApplyView(t, link)
        End Sub

        Friend Sub UpdateViews()
            For Each t In Views.ToArray()
                ApplyView(t, TryCast(t.Tag, BarItemLink))
            Next
        End Sub

        Friend Overridable Sub ApplyView(t As ToolStripItem, link As BarItemLink)
            Dim text = If(link IsNot Nothing AndAlso link.UserCaption <> "", link.UserCaption, _caption)
            ' "&&" of a caption is one shown "&", as in WinForms; a single "&" is shown too, not taken as a mnemonic
            If Not TypeOf t Is ToolStripControlHost Then t.Text = text.Replace("&&", "&").Replace("&", "&&")
            t.Enabled = _enabled
            t.Available = IsShown AndAlso (link Is Nothing OrElse link.Visible)
            Dim tip = If(_superTip IsNot Nothing, _superTip.ToPlainText(), "")
            If String.IsNullOrEmpty(tip) AndAlso ItemShortcut IsNot Nothing AndAlso ItemShortcut.IsExist Then tip = _caption
            If ItemShortcut IsNot Nothing AndAlso ItemShortcut.IsExist AndAlso Not String.IsNullOrEmpty(tip) Then tip &= " (" & ItemShortcut.ToString() & ")"
            t.ToolTipText = tip
            If Not TypeOf t Is ToolStripControlHost Then
                Dim large = TypeOf t.Owner Is ToolStrip AndAlso Not TypeOf t.Owner Is ToolStripDropDown AndAlso IsLarge()
                Dim img = If(large AndAlso ImageOptions.LargeImage IsNot Nothing, ImageOptions.LargeImage, ImageOptions.Image)
                If img Is Nothing Then img = ImageOptions.LargeImage
                t.Image = img
                If large Then
                    t.ImageScaling = ToolStripItemImageScaling.None
                    t.TextImageRelation = TextImageRelation.ImageAboveText
                End If
            End If
        End Sub

        Friend Overridable Function IsLarge() As Boolean
            Return False
        End Function
    End Class

    ''' <summary>A button; with ButtonStyle Check it keeps a Down state, with DropDown it opens its DropDownControl.</summary>
    Public Class BarButtonItem
        Inherits BarItem

        Private _down As Boolean
        Private _style As BarButtonStyle

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(manager As BarManager, caption As String)
            MyBase.New(manager, caption)
        End Sub

        Public Property ActAsDropDown As Boolean
        Public Property GroupIndex As Integer
        Public Property DropDownControl As Object
        Public Property RibbonStyle As Ribbon.RibbonItemStyles = Ribbon.RibbonItemStyles.All

        Public Property ButtonStyle As BarButtonStyle
            Get
                Return _style
            End Get
            Set(value As BarButtonStyle)
                _style = value
                UpdateViews()
            End Set
        End Property

        Public Property Down As Boolean
            Get
                Return _down
            End Get
            Set(value As Boolean)
                If _down = value Then Return
                _down = value
                If value AndAlso GroupIndex <> 0 AndAlso Manager IsNot Nothing Then
                    For Each other In Manager.Items.OfType(Of BarButtonItem)()
                        If other IsNot Me AndAlso other.GroupIndex = GroupIndex Then other.Down = False
                    Next
                End If
                UpdateViews()
            End Set
        End Property

        Friend Overrides Sub PerformClick(link As BarItemLink)
            If _style = BarButtonStyle.Check OrElse _style = BarButtonStyle.CheckDropDown Then
                If GroupIndex <> 0 Then
                    Down = True
                Else
                    Down = Not _down
                End If
            End If
            MyBase.PerformClick(link)
        End Sub

        Friend Overrides Function IsLarge() As Boolean
            Return (RibbonStyle And Ribbon.RibbonItemStyles.Large) = Ribbon.RibbonItemStyles.Large AndAlso RibbonStyle <> Ribbon.RibbonItemStyles.All OrElse
                (RibbonStyle = Ribbon.RibbonItemStyles.All AndAlso ImageOptions.LargeImage IsNot Nothing)
        End Function

        Friend Overrides Sub ApplyView(t As ToolStripItem, link As BarItemLink)
            MyBase.ApplyView(t, link)
            Dim b = TryCast(t, ToolStripButton)
            If b IsNot Nothing Then b.Checked = _down
            Dim m = TryCast(t, ToolStripMenuItem)
            If m IsNot Nothing Then m.Checked = _down
        End Sub
    End Class

    ''' <summary>A sub menu: its ItemLinks open as a drop-down.</summary>
    Public Class BarSubItem
        Inherits BarItem

        Public Event Popup As EventHandler
        Public Event GetItemData As EventHandler

        Public Sub New()
            MyBase.New()
            ItemLinks = New BarItemLinkCollection(Me)
        End Sub

        Public Sub New(manager As BarManager, caption As String)
            MyBase.New(manager, caption)
            ItemLinks = New BarItemLinkCollection(Me)
        End Sub

        Public ReadOnly Property ItemLinks As BarItemLinkCollection
        Public Property RibbonStyle As Ribbon.RibbonItemStyles = Ribbon.RibbonItemStyles.All

        Public Function AddItem(item As BarItem) As BarItemLink
            Return ItemLinks.Add(item)
        End Function

        ''' <summary>Raised before the sub menu opens: GetItemData (to fill it), then Popup.</summary>
        Friend Sub OnPopup()
            RaiseEvent GetItemData(Me, EventArgs.Empty)
            RaiseEvent Popup(Me, EventArgs.Empty)
        End Sub

        Friend Overrides Function IsLarge() As Boolean
            Return (RibbonStyle And Ribbon.RibbonItemStyles.Large) = Ribbon.RibbonItemStyles.Large AndAlso RibbonStyle <> Ribbon.RibbonItemStyles.All OrElse
                (RibbonStyle = Ribbon.RibbonItemStyles.All AndAlso ImageOptions.LargeImage IsNot Nothing)
        End Function
    End Class

    ''' <summary>A text-only item (status bar fields, captions).</summary>
    Public Class BarStaticItem
        Inherits BarItem

        Public Sub New()
            MyBase.New()
        End Sub

        Public Property Alignment As BarItemLinkAlignment
        Public Property MinWidth As Integer
        Public Property MaxWidth As Integer
        Public Property Width As Integer
        Public Property AutoSize As BarStaticItemSize = BarStaticItemSize.Content
        Public Property Border As XtraEditors.Controls.BorderStyles
        Public Property TextAlignment As StringAlignment = StringAlignment.Near

        Friend Overrides Sub ApplyView(t As ToolStripItem, link As BarItemLink)
            MyBase.ApplyView(t, link)
            Dim w = If(Width > 0, Width, MinWidth)
            If AutoSize = BarStaticItemSize.None AndAlso w > 0 Then
                t.AutoSize = False
                t.Width = w
                t.Height = 22
            Else
                t.AutoSize = True
            End If
            Dim sl = TryCast(t, ToolStripStatusLabel)
            If sl IsNot Nothing Then
                sl.Spring = AutoSize = BarStaticItemSize.Spring
                sl.BorderSides = If(Border = XtraEditors.Controls.BorderStyles.NoBorder, ToolStripStatusLabelBorderSides.None, ToolStripStatusLabelBorderSides.All)
                sl.TextAlign = If(TextAlignment = StringAlignment.Center, ContentAlignment.MiddleCenter, If(TextAlignment = StringAlignment.Far, ContentAlignment.MiddleRight, ContentAlignment.MiddleLeft))
            End If
        End Sub
    End Class

    ''' <summary>An item that hosts an editor made from its repository item (combo box, colour picker ...).</summary>
    Public Class BarEditItem
        Inherits BarItem

        Public Event EditValueChanged As EventHandler
        Private _value As Object
        Private _edit As XtraEditors.Repository.RepositoryItem
        Private ReadOnly _editors As New List(Of XtraEditors.BaseEdit)

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(manager As BarManager, caption As String)
            MyBase.New(manager, caption)
        End Sub

        Public Property EditWidth As Integer = 100

        ''' <summary>The editor width (same as EditWidth).</summary>
        Public Property Width As Integer
            Get
                Return EditWidth
            End Get
            Set(value As Integer)
                EditWidth = value
            End Set
        End Property

        Public Property Edit As XtraEditors.Repository.RepositoryItem
            Get
                Return _edit
            End Get
            Set(value As XtraEditors.Repository.RepositoryItem)
                _edit = value
            End Set
        End Property

        Public Property EditValue As Object
            Get
                Return _value
            End Get
            Set(value As Object)
                If Object.Equals(_value, value) Then Return
                _value = value
                For Each ed In _editors.ToArray()
                    If Not Object.Equals(ed.EditValue, value) Then ed.EditValue = value
                Next
                RaiseEvent EditValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>The editors currently shown for this item.</summary>
        Friend Function CreateEditorHost(link As BarItemLink) As ToolStripItem
            Dim ed As XtraEditors.BaseEdit = If(_edit IsNot Nothing, _edit.CreateEditor(), New XtraEditors.TextEdit())
            ed.Width = If(EditWidth > 0, EditWidth, 100)
            ed.EditValue = _value
            AddHandler ed.EditValueChanged, Sub() EditValue = ed.EditValue
            _editors.Add(ed)
            Dim pnl As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False, .Margin = New Padding(0), .BackColor = Color.Transparent}
            If Caption <> "" Then pnl.Controls.Add(New Label With {.Text = Caption, .AutoSize = True, .Anchor = AnchorStyles.Left, .Margin = New Padding(3, 6, 3, 0)})
            pnl.Controls.Add(ed)
            pnl.Size = pnl.PreferredSize
            Dim host As New ToolStripControlHost(pnl) With {.AutoSize = False, .Size = pnl.PreferredSize}
            AddHandler host.Disposed, Sub() _editors.Remove(ed)
            GC.SuppressFinalize(host) ' Mono's finalizer at exit disposes the shown editor, which measures text with fonts already freed and ends the process
            Return host
        End Function
    End Class

    ''' <summary>The place of an item in a group, sub menu, popup or status bar.</summary>
    Public Class BarItemLink
        Private _visible As Boolean = True
        Private _beginGroup As Boolean

        Friend Sub New(item As BarItem, holder As BarItemLinkCollection)
            Me.Item = item
            Me.Holder = holder
        End Sub

        Public ReadOnly Property Item As BarItem
        Friend Property Holder As BarItemLinkCollection
        Public Property KeyTip As String = ""
        Private _userCaption As String = ""

        ''' <summary>A caption for this link only (the item's caption when empty).</summary>
        Public Property UserCaption As String
            Get
                Return _userCaption
            End Get
            Set(value As String)
                _userCaption = If(value, "")
                Item.UpdateViews()
            End Set
        End Property

        Public ReadOnly Property Caption As String
            Get
                Return Item.Caption
            End Get
        End Property

        Public Property BeginGroup As Boolean
            Get
                Return _beginGroup
            End Get
            Set(value As Boolean)
                _beginGroup = value
                If Holder IsNot Nothing Then Holder.OnChanged()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                Item.UpdateViews()
            End Set
        End Property
    End Class

    ''' <summary>The links of a group, sub menu, popup or status bar, in order.</summary>
    Public Class BarItemLinkCollection
        Implements IEnumerable

        Private ReadOnly _links As New List(Of BarItemLink)
        Friend Event Changed As EventHandler

        Friend Sub New(owner As Object)
            Me.Owner = owner
        End Sub

        Friend ReadOnly Property Owner As Object

        Public ReadOnly Property Count As Integer
            Get
                Return _links.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As BarItemLink
            Get
                Return _links(index)
            End Get
        End Property

        Public Function Add(item As BarItem) As BarItemLink
            Dim l As New BarItemLink(item, Me)
            _links.Add(l)
            item.LinksInternal.Add(l)
            OnChanged()
            Return l
        End Function

        Public Function Add(item As BarItem, beginGroup As Boolean) As BarItemLink
            Dim l = Add(item)
            l.BeginGroup = beginGroup
            Return l
        End Function

        Public Sub AddRange(items As BarItem())
            For Each it In items
                Add(it)
            Next
        End Sub

        Public Sub Remove(link As BarItemLink)
            If _links.Remove(link) Then
                link.Item.LinksInternal.Remove(link)
                link.Holder = Nothing
                OnChanged()
            End If
        End Sub

        Public Sub Remove(item As BarItem)
            For Each l In _links.Where(Function(x) x.Item Is item).ToArray()
                Remove(l)
            Next
        End Sub

        Public Sub RemoveAt(index As Integer)
            Remove(_links(index))
        End Sub

        Public Sub Clear()
            For Each l In _links
                l.Item.LinksInternal.Remove(l)
                l.Holder = Nothing
            Next
            _links.Clear()
            OnChanged()
        End Sub

        Friend Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Friend Function ToArray() As BarItemLink()
            Return _links.ToArray()
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _links.ToArray().GetEnumerator()
        End Function
    End Class

    ''' <summary>A context menu of bar items, shown as a ContextMenuStrip.</summary>
    Public Class PopupMenu
        Inherits Component
        Implements ISupportInitialize

        Public Event BeforePopup As CancelEventHandler
        Public Event Popup As EventHandler
        Private _menu As ContextMenuStrip

        Public Sub New()
            ItemLinks = New BarItemLinkCollection(Me)
        End Sub

        Public Sub New(container As IContainer)
            Me.New()
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Sub New(manager As BarManager)
            Me.New()
            Me.Manager = manager
        End Sub

        Public ReadOnly Property ItemLinks As BarItemLinkCollection
        Public Property Manager As BarManager
        Public Property Ribbon As Ribbon.RibbonControl
        Public Property Name As String = ""
        ''' <summary>
        ''' This stub stores MenuDrawMode but never reads it, so the menu is built the same way
        ''' whatever its value. In DevExpress it chooses between small and large images in the menu.
        ''' </summary>
        Public Property MenuDrawMode As MenuDrawMode

        Public Function AddItem(item As BarItem) As BarItemLink
            Return ItemLinks.Add(item)
        End Function

        Friend Function OnBeforePopup() As Boolean
            Dim e As New CancelEventArgs
            RaiseEvent BeforePopup(Me, e)
            If Not e.Cancel Then RaiseEvent Popup(Me, EventArgs.Empty)
            Return Not e.Cancel
        End Function

        ''' <summary>Opens the menu at a screen point.</summary>
        Public Overridable Sub ShowPopup(screenPoint As Point)
            If Not OnBeforePopup() Then Return
            HidePopup()
            _menu = New ContextMenuStrip With {.ShowCheckMargin = True}
            BarViews.FillMenu(_menu.Items, ItemLinks)
            Dim m = _menu
            AddHandler m.Closed, Sub()
                                     m.BeginInvoke(New MethodInvoker(AddressOf m.Dispose))
                                 End Sub
            _menu.Show(screenPoint)
        End Sub

        ''' <summary>
        ''' This stub ignores the manager argument and leaves the menu's own Manager as it was.
        ''' DevExpress shows the menu through the manager it is given.
        ''' </summary>
        Public Sub ShowPopup(manager As BarManager, screenPoint As Point)
            ShowPopup(screenPoint)
        End Sub

        Public Overridable Sub HidePopup()
            If _menu IsNot Nothing AndAlso Not _menu.IsDisposed Then _menu.Close()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A panel that can be shown as a popup (e.g. the right pane of the application menu).</summary>
    Public Class PopupControlContainer
        Inherits XtraEditors.PanelControl

        Private _drop As ToolStripDropDown

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Property Ribbon As Ribbon.RibbonControl
        Public Property Manager As BarManager

        Public Sub ShowPopup(screenPoint As Point)
            HidePopup()
            Visible = True
            _drop = New ToolStripDropDown With {.Padding = Padding.Empty}
            _drop.Items.Add(New ToolStripControlHost(Me) With {.AutoSize = False, .Size = Size})
            _drop.Show(screenPoint)
        End Sub

        Public Sub HidePopup()
            If _drop IsNot Nothing AndAlso Not _drop.IsDisposed Then _drop.Close()
        End Sub
    End Class

    ''' <summary>Builds the WinForms views (tool strip and menu items) of bar item links.</summary>
    Friend Module BarViews

        ''' <summary>Fills a menu's items from links; sub items and drop-down buttons become sub menus.</summary>
        Friend Sub FillMenu(target As ToolStripItemCollection, links As BarItemLinkCollection)
            For Each t As ToolStripItem In target.Cast(Of ToolStripItem).ToArray()
                t.Dispose()
            Next
            target.Clear()
            For Each l As BarItemLink In links.ToArray()
                If l.BeginGroup AndAlso target.Count > 0 Then target.Add(New ToolStripSeparator)
                target.Add(CreateMenuItem(l))
            Next
        End Sub

        Friend Function CreateMenuItem(l As BarItemLink) As ToolStripItem
            Dim it = l.Item
            If TypeOf it Is BarEditItem Then
                Dim host = DirectCast(it, BarEditItem).CreateEditorHost(l)
                it.AttachView(host, l)
                Return host
            End If
            If TypeOf it Is BarStaticItem Then
                Dim lbl As New ToolStripLabel
                it.AttachView(lbl, l)
                Return lbl
            End If
            Dim mi As New ToolStripMenuItem
            Dim subItem = TryCast(it, BarSubItem)
            Dim popup = GetDropDownMenu(it)
            If subItem IsNot Nothing Then
                FillMenu(mi.DropDownItems, subItem.ItemLinks)
                AddHandler mi.DropDownOpening, Sub()
                                                   subItem.OnPopup()
                                                   FillMenu(mi.DropDownItems, subItem.ItemLinks)
                                               End Sub
            ElseIf popup IsNot Nothing Then
                FillMenu(mi.DropDownItems, popup.ItemLinks)
                AddHandler mi.DropDownOpening, Sub()
                                                   popup.OnBeforePopup()
                                                   FillMenu(mi.DropDownItems, popup.ItemLinks)
                                               End Sub
                AddHandler mi.Click, Sub() If Not DirectCast(it, BarButtonItem).ActAsDropDown Then it.PerformClick(l)
            Else
                AddHandler mi.Click, Sub() it.PerformClick(l)
            End If
            it.AttachView(mi, l)
            Return mi
        End Function

        ''' <summary>The popup menu a drop-down button opens, if any.</summary>
        Friend Function GetDropDownMenu(it As BarItem) As PopupMenu
            Dim b = TryCast(it, BarButtonItem)
            If b Is Nothing OrElse (b.ButtonStyle <> BarButtonStyle.DropDown AndAlso b.ButtonStyle <> BarButtonStyle.CheckDropDown) Then Return Nothing
            Return TryCast(b.DropDownControl, PopupMenu)
        End Function

        ''' <summary>A tool strip item for a link shown in a ribbon group or status bar.</summary>
        Friend Function CreateToolItem(l As BarItemLink, statusBar As Boolean) As ToolStripItem
            Dim it = l.Item
            Dim t As ToolStripItem
            If TypeOf it Is BarEditItem Then
                t = DirectCast(it, BarEditItem).CreateEditorHost(l)
            ElseIf TypeOf it Is BarStaticItem Then
                If statusBar Then
                    t = New ToolStripStatusLabel
                Else
                    t = New ToolStripLabel
                End If
                t.DoubleClickEnabled = True
                AddHandler t.DoubleClick, Sub() it.PerformDoubleClick(l)
                AddHandler t.Click, Sub() it.PerformClick(l)
            ElseIf TypeOf it Is BarSubItem Then
                Dim subItem = DirectCast(it, BarSubItem)
                Dim dd As New ToolStripDropDownButton
                FillMenu(dd.DropDownItems, subItem.ItemLinks)
                AddHandler dd.DropDownOpening, Sub()
                                                   subItem.OnPopup()
                                                   it.PerformClick(l)
                                                   FillMenu(dd.DropDownItems, subItem.ItemLinks)
                                               End Sub
                t = dd
            ElseIf GetDropDownMenu(it) IsNot Nothing Then
                Dim popup = GetDropDownMenu(it)
                Dim b = DirectCast(it, BarButtonItem)
                If b.ActAsDropDown Then
                    Dim dd As New ToolStripDropDownButton
                    FillMenu(dd.DropDownItems, popup.ItemLinks)
                    AddHandler dd.DropDownOpening, Sub()
                                                       popup.OnBeforePopup()
                                                       FillMenu(dd.DropDownItems, popup.ItemLinks)
                                                   End Sub
                    t = dd
                Else
                    Dim sb As New ToolStripSplitButton
                    FillMenu(sb.DropDownItems, popup.ItemLinks)
                    AddHandler sb.DropDownOpening, Sub()
                                                       popup.OnBeforePopup()
                                                       FillMenu(sb.DropDownItems, popup.ItemLinks)
                                                   End Sub
                    AddHandler sb.ButtonClick, Sub() it.PerformClick(l)
                    t = sb
                End If
            Else
                Dim btn As New ToolStripButton
                btn.DoubleClickEnabled = True
                AddHandler btn.Click, Sub() it.PerformClick(l)
                AddHandler btn.DoubleClick, Sub() it.PerformDoubleClick(l)
                t = btn
            End If
            Return t
        End Function

        ''' <summary>Adds a link's tool strip item to a strip and attaches it to its item.</summary>
        Friend Sub AddToolItem(strip As ToolStrip, l As BarItemLink, statusBar As Boolean)
            If l.BeginGroup AndAlso strip.Items.Count > 0 Then strip.Items.Add(New ToolStripSeparator)
            Dim t = CreateToolItem(l, statusBar)
            strip.Items.Add(t)
            l.Item.AttachView(t, l)
            Dim st = TryCast(l.Item, BarStaticItem)
            If st IsNot Nothing AndAlso st.Alignment = BarItemLinkAlignment.Right Then t.Alignment = ToolStripItemAlignment.Right
        End Sub
    End Module

End Namespace
