' Stand-in for DevExpress (DevExpress.XtraLayout): a simple row/column layout of items, groups, empty space and splitters.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraLayout.Utils

Namespace DevExpress.XtraLayout.Utils

    ''' <summary>Inner spacing of a layout item (left, right, top, bottom as in DevExpress).</summary>
    Public Structure Padding
        Public Sub New(left As Integer, right As Integer, top As Integer, bottom As Integer)
            Me.Left = left
            Me.Right = right
            Me.Top = top
            Me.Bottom = bottom
        End Sub

        Public Sub New(all As Integer)
            Me.New(all, all, all, all)
        End Sub

        Public Property Left As Integer
        Public Property Right As Integer
        Public Property Top As Integer
        Public Property Bottom As Integer

        Public ReadOnly Property Width As Integer
            Get
                Return Left + Right
            End Get
        End Property

        Public ReadOnly Property Height As Integer
            Get
                Return Top + Bottom
            End Get
        End Property
    End Structure

    Public Enum LayoutVisibility
        Always = 0
        Never = 1
        OnlyInRuntime = 3
    End Enum

    Public Enum InsertType
        Left = 0
        Right = 1
        Top = 2
        Bottom = 3
    End Enum

End Namespace

Namespace DevExpress.XtraLayout

    Public Enum SizeConstraintsType
        Custom = 2
    End Enum

    Public Enum SplitterItemFixedStyles
        LeftTop = 1
        RightBottom = 2
    End Enum

    Public Enum RoundedPanelIntegrationMode
        RoundedStyle = 2
        MultiControl = 3
    End Enum

    Public Class OptionsView
        Public Property RoundedPanelIntegrationMode As RoundedPanelIntegrationMode
    End Class

    Public Class OptionsCustomizationForm
        Public Property DesignTimeCustomizationFormPositionAndSize As Rectangle
    End Class

    ''' <summary>Base of layout items: place (row by Location.Y, order by Location.X), size, padding, visibility, caption.</summary>
    Public MustInherit Class BaseLayoutItem
        Inherits Component
        Implements ISupportInitialize

        Private _visibility As LayoutVisibility = LayoutVisibility.Always
        Private _text As String = ""
        Private _textVisible As Boolean = True

        Public Property Name As String = ""
        Public Property Tag As Object
        Public Property Location As Point
        Public Property Size As Size
        Public Property Padding As Utils.Padding = New Utils.Padding(2)
        ''' <summary>
        ''' Never read in this stub, so it adds no space around the item, whereas DevExpress places
        ''' this outer spacing around the item's padded area.
        ''' </summary>
        Public Property Spacing As Utils.Padding
        Public Property CustomizationFormText As String = ""
        ''' <summary>
        ''' Only stored: this stub never highlights an item under the mouse, unlike DevExpress,
        ''' where true makes the item hot-track.
        ''' </summary>
        Public Property AllowHotTrack As Boolean
        ''' <summary>
        ''' Arrange puts the caption above the control only for Locations.Top and to its left for
        ''' every other value, while DevExpress also draws captions to the right of or below the
        ''' control for Right and Bottom.
        ''' </summary>
        Public Property TextLocation As Locations = Locations.Default
        ''' <summary>
        ''' This and AppearanceItemCaption are only kept and never read. The caption label uses the
        ''' default label look and shows no image, whereas DevExpress draws the caption with these
        ''' image and appearance settings.
        ''' </summary>
        Public ReadOnly Property ImageOptions As New ImageOptions
        Public ReadOnly Property AppearanceItemCaption As New AppearanceObject
        Friend Property ParentGroup As LayoutControlGroup
        ''' <summary>The bounds given by the last layout pass (layout control coordinates).</summary>
        Friend Property Bounds As Rectangle

        Public ReadOnly Property Owner As LayoutControl
            Get
                Dim g As BaseLayoutItem = Me
                While g.ParentGroup IsNot Nothing
                    g = g.ParentGroup
                End While
                Return TryCast(g, LayoutControlGroup)?.RootOwner
            End Get
        End Property

        Public ReadOnly Property Width As Integer
            Get
                Return If(Bounds.Width > 0, Bounds.Width, Size.Width)
            End Get
        End Property

        Public ReadOnly Property Height As Integer
            Get
                Return If(Bounds.Height > 0, Bounds.Height, Size.Height)
            End Get
        End Property

        Public Property Visibility As LayoutVisibility
            Get
                Return _visibility
            End Get
            Set(value As LayoutVisibility)
                _visibility = value
                Changed()
            End Set
        End Property

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = If(value, "")
                Changed()
            End Set
        End Property

        Public Property TextVisible As Boolean
            Get
                Return _textVisible
            End Get
            Set(value As Boolean)
                _textVisible = value
                Changed()
            End Set
        End Property

        Friend ReadOnly Property IsShown As Boolean
            Get
                Return _visibility = LayoutVisibility.Always OrElse _visibility = LayoutVisibility.OnlyInRuntime
            End Get
        End Property

        ''' <summary>Moves the item next to another item (into that item's group).</summary>
        Public Sub Move(baseItem As BaseLayoutItem, insertType As InsertType)
            If baseItem Is Nothing OrElse baseItem Is Me OrElse baseItem.ParentGroup Is Nothing Then Return
            If ParentGroup IsNot Nothing Then ParentGroup.Items.Remove(Me)
            baseItem.ParentGroup.InsertNextTo(Me, baseItem, insertType)
        End Sub

        ''' <summary>Asks the owning layout control for a new layout pass.</summary>
        Protected Sub Changed()
            Dim o = Owner
            If o IsNot Nothing Then o.RequestLayout()
        End Sub

        ''' <summary>Does the item take the spare height of its column?</summary>
        Friend Overridable Function StretchesVertically() As Boolean
            Return False
        End Function

        ''' <summary>The height the item wants.</summary>
        Friend Overridable Function PreferredHeight() As Integer
            Return Math.Max(Size.Height, 0)
        End Function

        ''' <summary>Places the item (and its control) in the rectangle.</summary>
        Friend Overridable Sub Arrange(r As Rectangle, lc As LayoutControl)
            Bounds = r
        End Sub

        ''' <summary>Hides what the item shows (its item is hidden or its group is).</summary>
        Friend Overridable Sub HideAll(lc As LayoutControl)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>An item holding one control, with an optional caption label on its left or top.</summary>
    Public Class LayoutControlItem
        Inherits BaseLayoutItem

        Private _control As Control

        ''' <summary>
        ''' Never read here, so it has no effect on row widths, which come from Size.Width alone.
        ''' DevExpress uses it to share width during best fit.
        ''' </summary>
        Public Property BestFitWeight As Integer = 100
        Public Property SizeConstraintsType As SizeConstraintsType
        ''' <summary>
        ''' Only MinSize.Height and MaxSize.Height with a Custom constraint type are used, and only
        ''' to decide stretching and the minimum height. Widths are never clamped, whereas
        ''' DevExpress keeps the item within both limits in both directions.
        ''' </summary>
        Public Property MinSize As Size
        Public Property MaxSize As Size
        Friend CaptionLabel As Label

        Public Property Control As Control
            Get
                Return _control
            End Get
            Set(value As Control)
                _control = value
                Changed()
            End Set
        End Property

        Private ReadOnly Property ShowsCaption As Boolean
            Get
                Return TextVisible AndAlso Text <> ""
            End Get
        End Property

        Friend Overrides Function StretchesVertically() As Boolean
            If SizeConstraintsType = SizeConstraintsType.Custom AndAlso MaxSize.Height = 0 AndAlso MinSize.Height > 0 Then Return True
            If _control Is Nothing Then Return False
            If TypeOf _control Is XtraEditors.MemoEdit Then Return True
            If TypeOf _control Is XtraEditors.BaseEdit OrElse TypeOf _control Is ButtonBase OrElse TypeOf _control Is Label OrElse
               TypeOf _control Is TextBoxBase OrElse TypeOf _control Is ComboBox Then Return False
            Return True
        End Function

        Friend Overrides Function PreferredHeight() As Integer
            Dim h As Integer
            If _control IsNot Nothing AndAlso Not StretchesVertically() Then
                h = Math.Max(_control.Height, 20)
            Else
                ' A stretching item asks only for its minimum; the spare height of the group is shared out later.
                h = If(SizeConstraintsType = SizeConstraintsType.Custom AndAlso MinSize.Height > 0, MinSize.Height, 20)
            End If
            If ShowsCaption AndAlso TextLocation = Locations.Top Then h += 16
            Return h + Padding.Height
        End Function

        Friend Overrides Sub Arrange(r As Rectangle, lc As LayoutControl)
            MyBase.Arrange(r, lc)
            Dim inner As New Rectangle(r.X + Padding.Left, r.Y + Padding.Top, Math.Max(0, r.Width - Padding.Width), Math.Max(0, r.Height - Padding.Height))
            If ShowsCaption Then
                If CaptionLabel Is Nothing Then
                    CaptionLabel = New Label With {.AutoSize = False, .TextAlign = ContentAlignment.MiddleLeft}
                    lc.Controls.Add(CaptionLabel)
                End If
                CaptionLabel.Text = Text
                CaptionLabel.Visible = True
                If TextLocation = Locations.Top Then
                    CaptionLabel.Bounds = New Rectangle(inner.X, inner.Y, inner.Width, 16)
                    inner = New Rectangle(inner.X, inner.Y + 16, inner.Width, Math.Max(0, inner.Height - 16))
                Else
                    Dim w = TextRenderer.MeasureText(Text, CaptionLabel.Font).Width + 6
                    CaptionLabel.Bounds = New Rectangle(inner.X, inner.Y, w, Math.Min(inner.Height, 22))
                    inner = New Rectangle(inner.X + w, inner.Y, Math.Max(0, inner.Width - w), inner.Height)
                End If
            ElseIf CaptionLabel IsNot Nothing Then
                CaptionLabel.Visible = False
            End If
            If _control IsNot Nothing Then
                If _control.Parent IsNot lc Then lc.Controls.Add(_control)
                _control.Dock = DockStyle.None
                If StretchesVertically() Then
                    _control.Bounds = inner
                Else
                    _control.Bounds = New Rectangle(inner.X, inner.Y, inner.Width, Math.Min(_control.Height, Math.Max(inner.Height, 1)))
                End If
                _control.Visible = True
            End If
        End Sub

        Friend Overrides Sub HideAll(lc As LayoutControl)
            If _control IsNot Nothing Then _control.Visible = False
            If CaptionLabel IsNot Nothing Then CaptionLabel.Visible = False
        End Sub
    End Class

    ''' <summary>Free space that takes the spare height of its column.</summary>
    Public Class EmptySpaceItem
        Inherits BaseLayoutItem

        Public Sub New()
            TextVisible = False
        End Sub

        Friend Overrides Function StretchesVertically() As Boolean
            Return True
        End Function

        Friend Overrides Function PreferredHeight() As Integer
            Return 0
        End Function
    End Class

    ''' <summary>A draggable bar between items of a row; Position is the width of the items on its left.</summary>
    Public Class SplitterItem
        Inherits BaseLayoutItem

        Public Event PositionChanged As EventHandler
        Private _position As Integer = -1
        Private _view As Control
        Private _dragStart As Integer = -1

        Public Property FixedStyle As SplitterItemFixedStyles
        Public Property ShowSplitGlyph As DefaultBoolean

        Public Property Position As Integer
            Get
                Return _position
            End Get
            Set(value As Integer)
                If _position = value Then Return
                _position = value
                Changed()
                RaiseEvent PositionChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Friend Overrides Function StretchesVertically() As Boolean
            Return True
        End Function

        Friend Overrides Function PreferredHeight() As Integer
            Return 0
        End Function

        ''' <summary>
        ''' The bar is always a vertical strip with a sideways cursor, dragged to change widths
        ''' within one row. DevExpress also lets a splitter lie between rows and resize heights.
        ''' </summary>
        Friend Overrides Sub Arrange(r As Rectangle, lc As LayoutControl)
            MyBase.Arrange(r, lc)
            If _view Is Nothing Then
                _view = New Panel With {.Cursor = Cursors.VSplit}
                AddHandler _view.MouseDown, Sub(s, e) _dragStart = e.X
                AddHandler _view.MouseMove, Sub(s, e)
                                                If _dragStart < 0 OrElse e.Button <> MouseButtons.Left Then Return
                                                Dim newPos = Math.Max(0, Bounds.X + e.X - _dragStart - If(ParentGroup IsNot Nothing, ParentGroup.ContentBounds.X, 0))
                                                Position = newPos
                                            End Sub
                AddHandler _view.MouseUp, Sub(s, e)
                                              _dragStart = -1
                                              lc.ForwardMouseUp(New MouseEventArgs(e.Button, e.Clicks, e.X + _view.Left, e.Y + _view.Top, e.Delta))
                                          End Sub
                lc.Controls.Add(_view)
            End If
            _view.Bounds = r
            _view.Visible = True
        End Sub

        Friend Overrides Sub HideAll(lc As LayoutControl)
            If _view IsNot Nothing Then _view.Visible = False
        End Sub
    End Class

    Public Class LayoutGroupItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of BaseLayoutItem)

        Private ReadOnly _group As LayoutControlGroup

        Friend Sub New(group As LayoutControlGroup)
            _group = group
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As BaseLayoutItem)
            MyBase.InsertItem(index, item)
            item.ParentGroup = _group
            _group.ItemsChanged()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).ParentGroup = Nothing
            MyBase.RemoveItem(index)
            _group.ItemsChanged()
        End Sub

        Public Sub AddRange(items As BaseLayoutItem())
            For Each it In items
                Add(it)
            Next
        End Sub
    End Class

    ''' <summary>The header buttons of a group.</summary>
    Public Class HeaderButtonCollection
        Inherits System.Collections.ObjectModel.Collection(Of XtraEditors.ButtonPanel.IBaseButton)

        Friend Event Changed As EventHandler

        Protected Overrides Sub InsertItem(index As Integer, item As XtraEditors.ButtonPanel.IBaseButton)
            MyBase.InsertItem(index, item)
            Dim b = TryCast(item, XtraEditors.ButtonsPanelControl.GroupBoxButton)
            If b IsNot Nothing Then AddHandler b.Changed, Sub() RaiseEvent Changed(Me, EventArgs.Empty)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Sub AddRange(buttons As XtraEditors.ButtonPanel.IBaseButton())
            For Each b In buttons
                Add(b)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A group of items: items with the same Location.Y form a row (ordered by X); rows are stacked and
    ''' the rows with stretching items share the spare height. With a caption, a header line shows the
    ''' text and the header buttons.
    ''' </summary>
    Public Class LayoutControlGroup
        Inherits BaseLayoutItem

        Public Event CustomButtonClick As XtraBars.Docking2010.BaseButtonEventHandler
        Public Event CustomDrawHeaderButton As XtraEditors.GroupBoxButtonCustomDrawEventHandler
        Private _header As Panel
        Private _headerButtons As FlowLayoutPanel
        Private _headerLabel As Label
        Private _border As Panel
        Private _groupBordersVisible As Boolean = True

        Public Sub New()
            Items = New LayoutGroupItemCollection(Me)
            AddHandler CustomHeaderButtons.Changed, Sub() Changed()
            Padding = New Utils.Padding(5)
        End Sub

        Public ReadOnly Property Items As LayoutGroupItemCollection
        Public ReadOnly Property CustomHeaderButtons As New HeaderButtonCollection
        ''' <summary>
        ''' Only stored: the header is always a plain panel with a bold label, whatever this is set
        ''' to, whereas DevExpress draws the group frame and header in the chosen style.
        ''' </summary>
        Public Property GroupStyle As GroupStyle
        Public Property HeaderButtonsLocation As GroupElementLocation
        Public Property EnableIndentsWithoutBorders As DefaultBoolean = DefaultBoolean.Default
        Friend Property RootOwner As LayoutControl
        Friend Property ContentBounds As Rectangle

        Public Property GroupBordersVisible As Boolean
            Get
                Return _groupBordersVisible
            End Get
            Set(value As Boolean)
                _groupBordersVisible = value
                Changed()
            End Set
        End Property

        Friend Sub ItemsChanged()
            Changed()
        End Sub

        ''' <summary>Puts the item in a new row above/below the base item's row, or beside it in its row; rows and places are renumbered.</summary>
        Friend Sub InsertNextTo(item As BaseLayoutItem, baseItem As BaseLayoutItem, insertType As InsertType)
            Dim rws = Items.GroupBy(Function(i) i.Location.Y).OrderBy(Function(g) g.Key).Select(Function(g) g.OrderBy(Function(i) i.Location.X).ToList()).ToList()
            Dim r = rws.FindIndex(Function(row) row.Contains(baseItem))
            Select Case insertType
                Case InsertType.Top : rws.Insert(r, New List(Of BaseLayoutItem) From {item})
                Case InsertType.Bottom : rws.Insert(r + 1, New List(Of BaseLayoutItem) From {item})
                Case InsertType.Left : rws(r).Insert(rws(r).IndexOf(baseItem), item)
                Case Else : rws(r).Insert(rws(r).IndexOf(baseItem) + 1, item)
            End Select
            For i = 0 To rws.Count - 1
                For j = 0 To rws(i).Count - 1
                    rws(i)(j).Location = New Point(j * 100, i * 100)
                Next
            Next
            Items.Add(item)
        End Sub

        ''' <summary>Adds a control with a caption as a new last row.</summary>
        Public Function AddItem(text As String, control As Control) As LayoutControlItem
            Dim y = If(Items.Count = 0, 0, Items.Max(Function(i) i.Location.Y + Math.Max(i.Size.Height, 1)))
            Dim it As New LayoutControlItem With {.Text = text, .Control = control, .Location = New Point(0, y), .Size = New Size(0, 0)}
            If text = "" Then it.TextVisible = False
            Items.Add(it)
            Return it
        End Function

        Private ReadOnly Property ShowsHeader As Boolean
            Get
                Return _groupBordersVisible AndAlso TextVisible
            End Get
        End Property

        Friend Overrides Function StretchesVertically() As Boolean
            Return Items.Any(Function(i) i.IsShown AndAlso i.StretchesVertically())
        End Function

        Friend Overrides Function PreferredHeight() As Integer
            Dim h = Rows().Sum(Function(row) row.Max(Function(i) i.PreferredHeight()))
            Return h + If(ShowsHeader, 24, 0) + If(_groupBordersVisible, Padding.Height, 0)
        End Function

        ''' <summary>The shown items grouped into rows (by Location.Y), each ordered by Location.X.</summary>
        Private Function Rows() As List(Of List(Of BaseLayoutItem))
            Return Items.Where(Function(i) i.IsShown).GroupBy(Function(i) i.Location.Y).OrderBy(Function(g) g.Key).
                Select(Function(g) g.OrderBy(Function(i) i.Location.X).ToList()).ToList()
        End Function

        Friend Overrides Sub HideAll(lc As LayoutControl)
            If _header IsNot Nothing Then _header.Visible = False
            If _border IsNot Nothing Then _border.Visible = False
            For Each it In Items
                it.HideAll(lc)
            Next
        End Sub

        Friend Overrides Sub Arrange(r As Rectangle, lc As LayoutControl)
            MyBase.Arrange(r, lc)
            Dim content = r
            If ShowsHeader Then
                EnsureHeader(lc)
                _header.Bounds = New Rectangle(r.X, r.Y, r.Width, 24)
                _header.Visible = True
                _headerLabel.Text = Text
                content = New Rectangle(r.X, r.Y + 24, r.Width, Math.Max(0, r.Height - 24))
            ElseIf _header IsNot Nothing Then
                _header.Visible = False
            End If
            If _groupBordersVisible OrElse EnableIndentsWithoutBorders = DefaultBoolean.True Then
                content = New Rectangle(content.X + Padding.Left, content.Y + Padding.Top, Math.Max(0, content.Width - Padding.Width), Math.Max(0, content.Height - Padding.Height))
            End If
            ContentBounds = content

            For Each it In Items.Where(Function(i) Not i.IsShown)
                it.HideAll(lc)
            Next
            Dim rws = Rows()
            Dim heights = rws.Select(Function(row) row.Max(Function(i) i.PreferredHeight())).ToList()
            Dim stretch = rws.Select(Function(row) row.Any(Function(i) i.StretchesVertically())).ToList()
            Dim spare = content.Height - heights.Sum()
            Dim nStretch = stretch.Where(Function(s) s).Count()
            If spare <> 0 AndAlso nStretch > 0 Then
                Dim k = 0
                For i = 0 To rws.Count - 1
                    If Not stretch(i) Then Continue For
                    k += 1
                    Dim add = If(k = nStretch, spare - (spare \ nStretch) * (nStretch - 1), spare \ nStretch)
                    heights(i) = Math.Max(0, heights(i) + add)
                Next
            End If
            Dim y = content.Y
            For i = 0 To rws.Count - 1
                ArrangeRow(rws(i), New Rectangle(content.X, y, content.Width, heights(i)), lc)
                y += heights(i)
            Next
        End Sub

        ''' <summary>Shares the row's width: items left of a splitter keep the splitter position (or their width), the others share the rest by their widths.</summary>
        Private Sub ArrangeRow(row As List(Of BaseLayoutItem), r As Rectangle, lc As LayoutControl)
            Dim widths = row.Select(Function(i) Math.Max(i.Size.Width, 1)).ToList()
            Dim splitIndex = row.FindIndex(Function(i) TypeOf i Is SplitterItem)
            Dim fixedCount = 0
            If splitIndex >= 0 Then
                Dim sp = DirectCast(row(splitIndex), SplitterItem)
                widths(splitIndex) = 6
                If sp.FixedStyle = SplitterItemFixedStyles.RightBottom Then
                    fixedCount = 0
                    For i = splitIndex To row.Count - 1
                        widths(i) = If(i = splitIndex, 6, widths(i))
                    Next
                Else
                    If sp.Position >= 0 AndAlso splitIndex > 0 Then
                        Dim before = widths.Take(splitIndex).Sum()
                        For i = 0 To splitIndex - 1
                            widths(i) = Math.Max(1, CInt(widths(i) * sp.Position / Math.Max(before, 1)))
                        Next
                    End If
                    fixedCount = splitIndex + 1
                End If
            End If
            Dim fixedWidth = widths.Take(fixedCount).Sum()
            Dim flexTotal = widths.Skip(fixedCount).Sum()
            Dim flexSpace = Math.Max(0, r.Width - fixedWidth)
            Dim x = r.X
            For i = 0 To row.Count - 1
                Dim w As Integer
                If i < fixedCount Then
                    w = widths(i)
                ElseIf i = row.Count - 1 Then
                    w = Math.Max(0, r.Right - x)
                Else
                    w = CInt(CLng(flexSpace) * widths(i) / Math.Max(flexTotal, 1))
                End If
                Dim it = row(i)
                Dim h = If(it.StretchesVertically(), r.Height, Math.Min(r.Height, it.PreferredHeight()))
                it.Arrange(New Rectangle(x, r.Y, w, h), lc)
                x += w
            Next
        End Sub

        ' One shared font: fonts left to the finalizer race libgdiplus/fontconfig under Mono.
        Private Shared ReadOnly _HeaderFont As New Font(Control.DefaultFont, FontStyle.Bold)
        Private Sub EnsureHeader(lc As LayoutControl)
            If _header IsNot Nothing Then Return
            _header = New Panel With {.BackColor = SystemColors.ControlLight}
            _headerLabel = New Label With {.Dock = DockStyle.Left, .AutoSize = True, .TextAlign = ContentAlignment.MiddleLeft, .Padding = New Windows.Forms.Padding(4, 5, 4, 0), .Font = _HeaderFont}
            _headerButtons = New FlowLayoutPanel With {.Dock = DockStyle.Fill, .WrapContents = False, .FlowDirection = If(HeaderButtonsLocation = GroupElementLocation.AfterText, FlowDirection.LeftToRight, FlowDirection.RightToLeft)}
            _header.Controls.Add(_headerButtons)
            _header.Controls.Add(_headerLabel)
            AddHandler CustomHeaderButtons.Changed, Sub() RebuildHeaderButtons()
            AddHandler _headerButtons.Paint, Sub() RaiseHeaderDraw(lc)
            AddHandler _headerButtons.Layout, Sub() RaiseHeaderDraw(lc)
            lc.Controls.Add(_header)
            RebuildHeaderButtons()
        End Sub

        Private ReadOnly _buttonViews As New Dictionary(Of XtraEditors.ButtonPanel.IBaseButton, Control)

        ''' <summary>One WinForms button per header button; a click raises CustomButtonClick.</summary>
        Private Sub RebuildHeaderButtons()
            If _headerButtons Is Nothing Then Return
            _headerButtons.Controls.Clear()
            _buttonViews.Clear()
            For Each ib In CustomHeaderButtons
                Dim gb = TryCast(ib, XtraEditors.ButtonsPanelControl.GroupBoxButton)
                If gb Is Nothing Then Continue For
                Dim b As New Button With {.AutoSize = True, .Height = 20, .Margin = New Windows.Forms.Padding(2, 1, 2, 0), .FlatStyle = FlatStyle.Flat, .Visible = gb.Visible, .Enabled = gb.Enabled}
                b.FlatAppearance.BorderSize = 0
                ' A blank picture (the placeholders of the resources) shows nothing: a button with a tooltip then shows its
                ' caption (or tooltip) as text; one without (the search field's place holder) keeps the picture's size.
                Dim leer = gb.ToolTip <> "" AndAlso IstLeer(gb.ImageOptions.Image)
                If gb.UseCaption OrElse gb.ImageOptions.Image Is Nothing OrElse leer Then b.Text = If(gb.Caption <> "", gb.Caption, gb.ToolTip)
                If gb.ImageOptions.Image IsNot Nothing AndAlso Not leer Then
                    b.Image = gb.ImageOptions.Image
                    b.TextImageRelation = TextImageRelation.ImageBeforeText
                End If
                If gb.ToolTip <> "" Then XtraEditors.SharedToolTip.SetTip(b, gb.ToolTip)
                Dim btn = ib
                AddHandler b.Click, Sub() RaiseEvent CustomButtonClick(Me, New XtraBars.Docking2010.BaseButtonEventArgs(btn))
                _headerButtons.Controls.Add(b)
                _buttonViews(ib) = b
            Next
            _header?.Invalidate()
        End Sub

        Private Shared Function IstLeer(Bild As Image) As Boolean
            Dim bmp = TryCast(Bild, Bitmap)
            If bmp Is Nothing Then Return False
            For x = 0 To bmp.Width - 1
                For y = 0 To bmp.Height - 1
                    If bmp.GetPixel(x, y).A <> 0 Then Return False
                Next
            Next
            Return True
        End Function

        ''' <summary>Lets the owner draw a header button (CustomDrawHeaderButton); a handled button is not shown, its place stays.</summary>
        Private Sub RaiseHeaderDraw(lc As LayoutControl)
            If Not lc.IsHandleCreated OrElse Not _header.Visible Then Return
            For Each kv In _buttonViews
                Dim c = kv.Value
                If Not c.Visible AndAlso Not DirectCast(kv.Key, XtraEditors.ButtonsPanelControl.GroupBoxButton).Visible Then Continue For
                Dim bounds = lc.RectangleToClient(c.RectangleToScreen(c.ClientRectangle))
                Dim e As New XtraEditors.GroupBoxButtonCustomDrawEventArgs(kv.Key, bounds)
                RaiseEvent CustomDrawHeaderButton(Me, e)
                If e.Handled AndAlso TypeOf c Is ButtonBase Then
                    Dim b = DirectCast(c, ButtonBase)
                    b.AutoSize = False
                    b.Text = ""
                    b.Image = Nothing
                End If
            Next
        End Sub
    End Class

    ''' <summary>The layout control: arranges its Root group over its client area.</summary>
    Public Class LayoutControl
        Inherits Panel
        Implements ISupportInitialize

        Private _root As LayoutControlGroup
        Private _updating As Integer
        Private _pending As Boolean

        Public Sub New()
            Root = New LayoutControlGroup With {.Name = "Root", .TextVisible = False, .GroupBordersVisible = False}
        End Sub

        ''' <summary>
        ''' Only stored: this stub offers no customization menu or form, unlike DevExpress, where
        ''' true lets the user rearrange the layout at run time.
        ''' </summary>
        Public Property AllowCustomization As Boolean = True
        Public ReadOnly Property OptionsView As New OptionsView
        Public ReadOnly Property OptionsCustomizationForm As New OptionsCustomizationForm

        Public Property Root As LayoutControlGroup
            Get
                Return _root
            End Get
            Set(value As LayoutControlGroup)
                If _root IsNot Nothing Then _root.RootOwner = Nothing
                _root = value
                If value IsNot Nothing Then value.RootOwner = Me
                RequestLayout()
            End Set
        End Property

        ''' <summary>A mouse release on a splitter counts as one on the layout control.</summary>
        Friend Sub ForwardMouseUp(e As MouseEventArgs)
            OnMouseUp(e)
        End Sub

        Public Sub BeginUpdate()
            _updating += 1
        End Sub

        Public Sub EndUpdate()
            _updating = Math.Max(0, _updating - 1)
            If _updating = 0 Then DoLayout()
        End Sub

        Friend Sub RequestLayout()
            If _updating > 0 OrElse _pending Then Return
            If IsHandleCreated Then
                _pending = True
                BeginInvoke(New MethodInvoker(AddressOf DoLayout))
            End If
        End Sub

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            If levent.AffectedControl Is Me OrElse levent.AffectedControl Is Nothing Then DoLayout()
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            DoLayout()
        End Sub

        Protected Overrides Sub OnSizeChanged(e As EventArgs)
            MyBase.OnSizeChanged(e)
            DoLayout()
        End Sub

        ''' <summary>Places every item's control.</summary>
        Friend Sub DoLayout()
            _pending = False
            If _root Is Nothing OrElse _updating > 0 Then Return
            _root.RootOwner = Me
            _root.Arrange(ClientRectangle, Me)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
