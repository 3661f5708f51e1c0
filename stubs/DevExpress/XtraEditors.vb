' Stand-in for DevExpress (DevExpress.XtraEditors): editors, buttons, labels and panels on top of plain WinForms controls.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors

    Friend Module SharedToolTip
        Private _tip As ToolTip

        Friend Sub SetTip(c As Control, text As String)
            If _tip Is Nothing Then _tip = New ToolTip
            _tip.SetToolTip(c, text)
        End Sub
    End Module

    ''' <summary>A form (DevExpress XtraForm) with its icon options.</summary>
    Public Class XtraForm
        Inherits Form

        Public Sub New()
            IconOptions = New FormIconOptions(Me)
        End Sub

        Public ReadOnly Property IconOptions As FormIconOptions
    End Class

    ''' <summary>Icon and images of a form; the icon is handed to the form.</summary>
    Public Class FormIconOptions
        Private ReadOnly _form As Form
        Private _icon As Icon

        Friend Sub New(form As Form)
            _form = form
        End Sub

        Public Property Image As Image
        Public Property LargeImage As Image

        Public Property ShowIcon As Boolean
            Get
                Return _form.ShowIcon
            End Get
            Set(value As Boolean)
                _form.ShowIcon = value
            End Set
        End Property

        Public Property Icon As Icon
            Get
                Return _icon
            End Get
            Set(value As Icon)
                _icon = value
                If value IsNot Nothing Then _form.Icon = value
            End Set
        End Property
    End Class

    Public Class XtraUserControl
        Inherits UserControl

        Public Property LookAndFeel As New LookAndFeel.UserLookAndFeel
    End Class

    Public Class XtraScrollableControl
        Inherits Panel

        Public Sub New()
            AutoScroll = True
        End Sub
    End Class

    ''' <summary>A panel with DevExpress border styles.</summary>
    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize

        Private _border As BorderStyles = BorderStyles.Default

        Public ReadOnly Property Appearance As New AppearanceObject
        Public ReadOnly Property LookAndFeel As New LookAndFeel.UserLookAndFeel

        Public Shadows Property BorderStyle As BorderStyles
            Get
                Return _border
            End Get
            Set(value As BorderStyles)
                _border = value
                MyBase.BorderStyle = If(value = BorderStyles.NoBorder, Windows.Forms.BorderStyle.None, Windows.Forms.BorderStyle.FixedSingle)
            End Set
        End Property

        Public Sub New()
            MyBase.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>The rounded card panel; the stand-in is a plain panel.</summary>
    Public Class RoundedSkinPanel
        Inherits Panel
        Implements ISupportInitialize

        Public Property AllowResize As DefaultBoolean = DefaultBoolean.Default

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A captioned panel (GroupBox underneath).</summary>
    Public Class GroupControl
        Inherits GroupBox
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Enum LabelAutoSizeMode
        [Default] = 0
        Horizontal = 2
        Vertical = 3
    End Enum

    ''' <summary>A label; Appearance font and colours are applied to it.</summary>
    Public Class LabelControl
        Inherits Label

        Public Sub New()
            AutoSize = True
            AddHandler Appearance.Changed, Sub() Appearance.ApplyTo(Me)
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject
        Public Property StyleController As Object
        Private _sizeMode As LabelAutoSizeMode

        ''' <summary>None: fixed size; Vertical: fixed width, wrapped text; otherwise the label sizes to its text.</summary>
        Public Property AutoSizeMode As LabelAutoSizeMode
            Get
                Return _sizeMode
            End Get
            Set(value As LabelAutoSizeMode)
                _sizeMode = value
                AutoSize = value = LabelAutoSizeMode.Default OrElse value = LabelAutoSizeMode.Horizontal
                If value = LabelAutoSizeMode.Vertical Then Height = GetPreferredSize(New Size(Width, 0)).Height
            End Set
        End Property

        Public Property ToolTip As String
            Get
                Return _toolTip
            End Get
            Set(value As String)
                _toolTip = value
                SetTip(Me, value)
            End Set
        End Property
        Private _toolTip As String = ""
    End Class

    ''' <summary>A label shown as a link (blue, hand cursor); a click raises Click.</summary>
    Public Class HyperlinkLabelControl
        Inherits LabelControl

        Public Sub New()
            ForeColor = Color.Blue
            Cursor = Cursors.Hand
        End Sub

    End Class

    ''' <summary>A push button with DevExpress image options and appearance.</summary>
    Public Class SimpleButton
        Inherits Button

        Private _toolTip As String = ""

        Public Sub New()
            AddHandler ImageOptions.Changed, Sub()
                                                 Image = ImageOptions.Image
                                                 If Image IsNot Nothing Then TextImageRelation = TextImageRelation.ImageBeforeText
                                             End Sub
            AddHandler Appearance.Changed, Sub() Appearance.ApplyTo(Me)
        End Sub

        Public ReadOnly Property ImageOptions As New ImageOptions
        Public ReadOnly Property Appearance As New AppearanceObject
        Public Property StyleController As Object

        Public Property ToolTip As String
            Get
                Return _toolTip
            End Get
            Set(value As String)
                _toolTip = value
                SetTip(Me, value)
            End Set
        End Property
    End Class

    ''' <summary>A toggle button: Checked switches on click; buttons with the same GroupIndex exclude each other.</summary>
    Public Class CheckButton
        Inherits SimpleButton

        Public Event CheckedChanged As EventHandler
        Private _checked As Boolean

        Public Property GroupIndex As Integer = -1
        Public Property AllowAllUnchecked As Boolean = True

        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(value As Boolean)
                If _checked = value Then Return
                _checked = value
                If value AndAlso GroupIndex >= 0 AndAlso Parent IsNot Nothing Then
                    For Each other In Parent.Controls.OfType(Of CheckButton)()
                        If other IsNot Me AndAlso other.GroupIndex = GroupIndex Then other.Checked = False
                    Next
                End If
                FlatStyle = If(value, FlatStyle.Flat, FlatStyle.Standard)
                BackColor = If(value, SystemColors.GradientInactiveCaption, SystemColors.Control)
                UseVisualStyleBackColor = Not value
                RaiseEvent CheckedChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Protected Overrides Sub OnClick(e As EventArgs)
            If _checked AndAlso GroupIndex >= 0 AndAlso Not AllowAllUnchecked Then
                ' stays checked
            Else
                Checked = Not _checked
            End If
            MyBase.OnClick(e)
        End Sub
    End Class

    Public Enum DropDownArrowStyle
        SplitButton = 1
        Show = 2
        Hide = 3
    End Enum

    ''' <summary>A button with a drop-down arrow; the arrow (or the whole button with ActAsDropDown) opens DropDownControl.</summary>
    Public Class DropDownButton
        Inherits SimpleButton

        Public Event ArrowButtonClick As EventHandler
        Private Const ArrowWidth As Integer = 18

        Public Property DropDownControl As Object
        Public Property DropDownArrowStyle As DropDownArrowStyle
        Public Property ActAsDropDown As Boolean

        Private ReadOnly Property HasArrow As Boolean
            Get
                Return DropDownArrowStyle <> DropDownArrowStyle.Hide
            End Get
        End Property

        Protected Overrides Sub OnPaint(pevent As PaintEventArgs)
            MyBase.OnPaint(pevent)
            If Not HasArrow Then Return
            Dim x = Width - ArrowWidth
            If Not ActAsDropDown AndAlso DropDownArrowStyle <> DropDownArrowStyle.Show Then
                pevent.Graphics.DrawLine(SystemPens.ControlDark, x, 4, x, Height - 5)
            End If
            Dim cx = x + ArrowWidth \ 2, cy = Height \ 2
            pevent.Graphics.FillPolygon(If(Enabled, SystemBrushes.ControlText, SystemBrushes.GrayText), New Point() {New Point(cx - 4, cy - 2), New Point(cx + 4, cy - 2), New Point(cx, cy + 2)})
        End Sub

        Protected Overrides Sub OnMouseUp(mevent As MouseEventArgs)
            If HasArrow AndAlso mevent.Button = MouseButtons.Left AndAlso (ActAsDropDown OrElse mevent.X >= Width - ArrowWidth) AndAlso ClientRectangle.Contains(mevent.Location) Then
                _arrowClick = True
            End If
            MyBase.OnMouseUp(mevent)
        End Sub
        Private _arrowClick As Boolean

        Protected Overrides Sub OnClick(e As EventArgs)
            If _arrowClick OrElse ActAsDropDown Then
                _arrowClick = False
                RaiseEvent ArrowButtonClick(Me, EventArgs.Empty)
                ShowDropDown()
                Return
            End If
            MyBase.OnClick(e)
        End Sub

        ''' <summary>Opens the drop-down control under the button.</summary>
        Private Sub ShowDropDown()
            Dim pt = PointToScreen(New Point(0, Height))
            If TypeOf DropDownControl Is XtraBars.PopupMenu Then
                DirectCast(DropDownControl, XtraBars.PopupMenu).ShowPopup(pt)
            ElseIf TypeOf DropDownControl Is Utils.Menu.DXPopupMenu Then
                DirectCast(DropDownControl, Utils.Menu.DXPopupMenu).ShowPopup(Me, New Point(0, Height))
            ElseIf TypeOf DropDownControl Is XtraBars.PopupControlContainer Then
                DirectCast(DropDownControl, XtraBars.PopupControlContainer).ShowPopup(pt)
            End If
        End Sub
    End Class

    ''' <summary>Base of the editors: a control hosting one WinForms control, with EditValue and Properties.</summary>
    Public MustInherit Class BaseEdit
        Inherits Control
        Implements ISupportInitialize

        Public Event EditValueChanged As EventHandler
        Private _toolTip As String = ""

        Protected Sub New()
        End Sub

        Public Property StyleController As Object

        Public Property ToolTip As String
            Get
                Return _toolTip
            End Get
            Set(value As String)
                _toolTip = value
                SetTip(Me, value)
                If Inner IsNot Nothing Then SetTip(Inner, value)
            End Set
        End Property

        ''' <summary>The hosted WinForms control.</summary>
        Protected MustOverride ReadOnly Property Inner As Control

        Public MustOverride Property EditValue As Object

        ''' <summary>Does the editor (or its inner control) have the focus?</summary>
        Public ReadOnly Property EditorContainsFocus As Boolean
            Get
                Return ContainsFocus
            End Get
        End Property

        ''' <summary>Where the editor's parts are (the buttons of a ButtonEdit).</summary>
        Public Overridable Function GetViewInfo() As ViewInfo.BaseEditViewInfo
            Return New ViewInfo.BaseEditViewInfo()
        End Function

        Protected Sub Host(c As Control)
            c.Dock = DockStyle.Fill
            Controls.Add(c)
            Height = c.PreferredSize.Height
        End Sub

        Protected Sub OnEditValueChanged()
            RaiseEvent EditValueChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            If Inner IsNot Nothing Then Inner.Focus()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A single-line text editor (TextBox underneath); EditValue is the text.</summary>
    Public Class TextEdit
        Inherits BaseEdit

        Protected ReadOnly Box As New TextBox
        Private _lastText As String = ""

        Public Sub New()
            Me.New(New RepositoryItemTextEdit)
        End Sub

        Friend Sub New(props As RepositoryItemTextEdit)
            _properties = props
            Host(Box)
            AddHandler props.PropertiesChanged, Sub() ApplyProperties()
            ApplyProperties()
            AddHandler Box.TextChanged, AddressOf Box_TextChanged
            AddHandler Box.KeyDown, Sub(s, e) OnKeyDown(e)
            AddHandler Box.KeyPress, Sub(s, e) OnKeyPress(e)
            AddHandler Box.KeyUp, Sub(s, e) OnKeyUp(e)
            AddHandler Box.DoubleClick, Sub(s, e) OnDoubleClick(e)
            AddHandler Box.MouseUp, Sub(s, e) OnMouseUp(e)
        End Sub

        Private ReadOnly _properties As RepositoryItemTextEdit

        Public ReadOnly Property Properties As RepositoryItemTextEdit
            Get
                Return _properties
            End Get
        End Property

        Protected Overrides ReadOnly Property Inner As Control
            Get
                Return Box
            End Get
        End Property

        Private Sub Box_TextChanged(sender As Object, e As EventArgs)
            If Box.Text = _lastText Then Return
            _lastText = Box.Text
            OnTextChanged(EventArgs.Empty)
            OnEditValueChanged()
        End Sub

        Public Overrides Property Text As String
            Get
                ' The base constructor reads Text before the inner control exists.
                If Box Is Nothing Then Return MyBase.Text
                Return Box.Text
            End Get
            Set(value As String)
                If Box Is Nothing Then
                    MyBase.Text = value
                    Return
                End If
                Box.Text = If(value, "")
            End Set
        End Property

        ''' <summary>
        ''' EditValue always comes back as the text box's string, and Nothing or DBNull is stored as
        ''' an empty string. In DevExpress, TextEdit keeps the assigned object, so a number set
        ''' there reads back as a number, while here it reads back as text.
        ''' </summary>
        Public Overrides Property EditValue As Object
            Get
                Return Box.Text
            End Get
            Set(value As Object)
                Box.Text = If(value Is Nothing OrElse IsDBNull(value), "", value.ToString())
            End Set
        End Property

        Public Sub SelectAll()
            Box.SelectAll()
        End Sub

        ''' <summary>Applies the repository settings to the text box.</summary>
        Friend Overridable Sub ApplyProperties()
            Box.CharacterCasing = Properties.CharacterCasing
            ' A MaxLength of 0 or below caps input at 32767 characters here, the plain TextBox
            ' default. In DevExpress, a MaxLength of 0 means no limit.
            Box.MaxLength = If(Properties.MaxLength > 0, Properties.MaxLength, 32767)
            Box.ReadOnly = Properties.ReadOnly
            Properties.Appearance.ApplyTo(Box)
        End Sub
    End Class

    ''' <summary>A multi-line text editor.</summary>
    Public Class MemoEdit
        Inherits TextEdit

        Public Sub New()
            MyBase.New(New RepositoryItemMemoEdit)
            Box.Multiline = True
            Box.AcceptsReturn = True
            Box.ScrollBars = ScrollBars.Vertical
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemMemoEdit
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemMemoEdit)
            End Get
        End Property

        Friend Overrides Sub ApplyProperties()
            MyBase.ApplyProperties()
            Box.ScrollBars = Properties.ScrollBars
            Box.WordWrap = Properties.WordWrap
        End Sub
    End Class

    ''' <summary>A text editor with buttons on the right; a click raises ButtonClick.</summary>
    Public Class ButtonEdit
        Inherits TextEdit

        Public Event ButtonClick As ButtonPressedEventHandler
        Private ReadOnly _buttons As New FlowLayoutPanel With {.Dock = DockStyle.Right, .AutoSize = True, .WrapContents = False, .Margin = Padding.Empty, .Padding = Padding.Empty}

        Public Sub New()
            MyBase.New(New RepositoryItemButtonEdit)
            Controls.Add(_buttons)
            AddHandler Properties.Buttons.Changed, Sub() RebuildButtons()
            RebuildButtons()
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemButtonEdit
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemButtonEdit)
            End Get
        End Property

        Public Overrides Function GetViewInfo() As ViewInfo.BaseEditViewInfo
            Return New ViewInfo.ButtonEditViewInfo(Me, _buttons)
        End Function

        Private Sub RebuildButtons()
            _buttons.Controls.Clear()
            For Each eb In Properties.Buttons
                Dim b = eb
                Dim btn As New Button With {.Text = b.DisplayText, .Width = 24, .Height = Box.PreferredHeight, .Margin = Padding.Empty, .Visible = b.Visible, .Enabled = b.Enabled}
                If b.ImageOptions.Image IsNot Nothing Then btn.Image = b.ImageOptions.Image
                If b.ToolTip <> "" Then SetTip(btn, b.ToolTip)
                btn.Tag = b
                AddHandler btn.Click, Sub() RaiseEvent ButtonClick(Me, New ButtonPressedEventArgs(b))
                _buttons.Controls.Add(btn)
            Next
        End Sub
    End Class

    ''' <summary>A check box; EditValue is the Checked state.</summary>
    Public Class CheckEdit
        Inherits BaseEdit

        Public Event CheckedChanged As EventHandler
        Private ReadOnly _box As New CheckBox
        Private ReadOnly _properties As New RepositoryItemCheckEdit

        Public Sub New()
            Host(_box)
            AddHandler _box.CheckedChanged, Sub()
                                                RaiseEvent CheckedChanged(Me, EventArgs.Empty)
                                                OnEditValueChanged()
                                            End Sub
        End Sub

        Public ReadOnly Property Properties As RepositoryItemCheckEdit
            Get
                Return _properties
            End Get
        End Property

        Protected Overrides ReadOnly Property Inner As Control
            Get
                Return _box
            End Get
        End Property

        Public Property Checked As Boolean
            Get
                Return _box.Checked
            End Get
            Set(value As Boolean)
                _box.Checked = value
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                ' The base constructor reads Text before the inner control exists.
                If _box Is Nothing Then Return MyBase.Text
                Return _box.Text
            End Get
            Set(value As String)
                If _box Is Nothing Then
                    MyBase.Text = value
                    Return
                End If
                _box.Text = value
            End Set
        End Property

        Public Overrides Property EditValue As Object
            Get
                Return _box.Checked
            End Get
            Set(value As Object)
                _box.Checked = value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso CBool(value)
            End Set
        End Property
    End Class

    ''' <summary>A combo box; EditValue is the selected item (or the typed text).</summary>
    Public Class ComboBoxEdit
        Inherits BaseEdit

        Public Event SelectedIndexChanged As EventHandler
        Protected ReadOnly Combo As New ComboBox
        Private ReadOnly _properties As RepositoryItemComboBox

        Public Sub New()
            Me.New(New RepositoryItemComboBox)
        End Sub

        Friend Sub New(props As RepositoryItemComboBox)
            _properties = props
            Host(Combo)
            AddHandler props.Items.Changed, Sub() SyncItems()
            SyncItems()
            AddHandler Combo.SelectedIndexChanged, Sub()
                                                       RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
                                                       OnEditValueChanged()
                                                   End Sub
            AddHandler Combo.TextUpdate, Sub() OnEditValueChanged()
        End Sub

        Public ReadOnly Property Properties As RepositoryItemComboBox
            Get
                Return _properties
            End Get
        End Property

        Protected Overrides ReadOnly Property Inner As Control
            Get
                Return Combo
            End Get
        End Property

        Private Sub SyncItems()
            Dim sel = Combo.SelectedItem
            Combo.Items.Clear()
            Combo.Items.AddRange(_properties.Items.ToArray())
            Combo.DropDownStyle = If(_properties.TextEditStyle = TextEditStyles.Standard, ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList)
            If sel IsNot Nothing AndAlso Combo.Items.Contains(sel) Then Combo.SelectedItem = sel
        End Sub

        Public Property SelectedIndex As Integer
            Get
                Return Combo.SelectedIndex
            End Get
            Set(value As Integer)
                Combo.SelectedIndex = value
            End Set
        End Property

        Public Property SelectedItem As Object
            Get
                Return Combo.SelectedItem
            End Get
            Set(value As Object)
                Combo.SelectedItem = value
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                ' The base constructor reads Text before the inner control exists.
                If Combo Is Nothing Then Return MyBase.Text
                Return Combo.Text
            End Get
            Set(value As String)
                If Combo Is Nothing Then
                    MyBase.Text = value
                    Return
                End If
                Combo.Text = value
            End Set
        End Property

        Public Overrides Property EditValue As Object
            Get
                If Combo.SelectedItem IsNot Nothing Then Return Combo.SelectedItem
                Return If(Combo.Text = "", Nothing, Combo.Text)
            End Get
            Set(value As Object)
                If value Is Nothing OrElse IsDBNull(value) Then
                    Combo.SelectedIndex = -1
                    If Combo.DropDownStyle <> ComboBoxStyle.DropDownList Then Combo.Text = ""
                ElseIf Combo.Items.Contains(value) Then
                    Combo.SelectedItem = value
                Else
                    Dim match = Combo.Items.Cast(Of Object).FirstOrDefault(Function(o) Object.Equals(o?.ToString(), value.ToString()))
                    If match IsNot Nothing Then
                        Combo.SelectedItem = match
                    ElseIf Combo.DropDownStyle <> ComboBoxStyle.DropDownList Then
                        Combo.Text = value.ToString()
                        OnEditValueChanged()
                    End If
                End If
            End Set
        End Property
    End Class

    ''' <summary>A colour editor: a button showing the colour that opens a ColorDialog; EditValue is the Color.</summary>
    Public Class ColorPickEdit
        Inherits BaseEdit

        Private ReadOnly _button As New Button With {.FlatStyle = FlatStyle.Flat, .TextAlign = ContentAlignment.MiddleRight}
        Private _color As Color = Color.Empty
        Private ReadOnly _properties As New RepositoryItemColorPickEdit

        Public Sub New()
            Host(_button)
            AddHandler _button.Click, Sub()
                                          Using dlg As New ColorDialog With {.Color = _color, .FullOpen = True}
                                              If dlg.ShowDialog(FindForm()) = DialogResult.OK Then Color = dlg.Color
                                          End Using
                                      End Sub
        End Sub

        Public ReadOnly Property Properties As RepositoryItemColorPickEdit
            Get
                Return _properties
            End Get
        End Property

        Protected Overrides ReadOnly Property Inner As Control
            Get
                Return _button
            End Get
        End Property

        Public Property Color As Color
            Get
                Return _color
            End Get
            Set(value As Color)
                If _color = value Then Return
                _color = value
                _button.BackColor = If(value.IsEmpty, SystemColors.Control, value)
                _button.Text = If(value.IsEmpty, "", If(value.IsNamedColor, value.Name, "#" & value.R.ToString("X2") & value.G.ToString("X2") & value.B.ToString("X2")))
                _button.ForeColor = If(value.GetBrightness() < 0.5F, Color.White, Color.Black)
                OnEditValueChanged()
            End Set
        End Property

        Public Overrides Property EditValue As Object
            Get
                Return _color
            End Get
            Set(value As Object)
                Color = If(TypeOf value Is Color, DirectCast(value, Color), Color.Empty)
            End Set
        End Property
    End Class

    ''' <summary>A picture box; EditValue is the Image.</summary>
    Public Class PictureEdit
        Inherits BaseEdit

        Private ReadOnly _box As New PictureBox With {.SizeMode = PictureBoxSizeMode.Zoom}

        Public Sub New()
            Host(_box)
        End Sub

        Protected Overrides ReadOnly Property Inner As Control
            Get
                Return _box
            End Get
        End Property

        Public Property Image As Image
            Get
                Return _box.Image
            End Get
            Set(value As Image)
                _box.Image = value
                OnEditValueChanged()
            End Set
        End Property

        Public Overrides Property EditValue As Object
            Get
                Return _box.Image
            End Get
            Set(value As Object)
                Image = TryCast(value, Image)
            End Set
        End Property
    End Class

    Public Enum SplitFixedPanel
        Panel2 = 2
    End Enum

    Public Enum SplitPanelVisibility
        Both = 0
        Panel1 = 1
        Panel2 = 2
    End Enum

    ''' <summary>A split container (SplitContainer underneath) with DevExpress names.</summary>
    Public Class SplitContainerControl
        Inherits SplitContainer

        Private _fixed As SplitFixedPanel
        Private _vis As SplitPanelVisibility

        ''' <summary>True: panels side by side; False: one above the other.</summary>
        Public Property Horizontal As Boolean
            Get
                Return Orientation = Orientation.Vertical
            End Get
            Set(value As Boolean)
                Orientation = If(value, Orientation.Vertical, Orientation.Horizontal)
            End Set
        End Property

        Public Shadows Property FixedPanel As SplitFixedPanel
            Get
                Return _fixed
            End Get
            Set(value As SplitFixedPanel)
                _fixed = value
                MyBase.FixedPanel = CType(value, FixedPanel)
            End Set
        End Property

        ''' <summary>The size of the fixed panel (Panel1 unless Panel2 is fixed).</summary>
        Public Property SplitterPosition As Integer
            Get
                If _fixed = SplitFixedPanel.Panel2 Then Return If(Horizontal, Width, Height) - SplitterDistance - SplitterWidth
                Return SplitterDistance
            End Get
            Set(value As Integer)
                Try
                    If _fixed = SplitFixedPanel.Panel2 Then
                        Dim total = If(Horizontal, Width, Height)
                        If total - value - SplitterWidth > 0 Then SplitterDistance = total - value - SplitterWidth
                    Else
                        SplitterDistance = value
                    End If
                Catch ex As InvalidOperationException
                Catch ex As ArgumentException
                End Try
            End Set
        End Property

        Public Property PanelVisibility As SplitPanelVisibility
            Get
                Return _vis
            End Get
            Set(value As SplitPanelVisibility)
                _vis = value
                Panel1Collapsed = value = SplitPanelVisibility.Panel2
                Panel2Collapsed = value = SplitPanelVisibility.Panel1
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.ViewInfo

    Public Class BaseEditViewInfo
    End Class

    Public Class EditorButtonObjectInfo
        Friend Sub New(button As Controls.EditorButton)
            Me.Button = button
        End Sub
        Public ReadOnly Property Button As Controls.EditorButton
    End Class

    ''' <summary>The places of a ButtonEdit's buttons.</summary>
    Public Class ButtonEditViewInfo
        Inherits BaseEditViewInfo

        Private ReadOnly _edit As Control
        Private ReadOnly _buttons As Control

        Friend Sub New(edit As Control, buttons As Control)
            _edit = edit
            _buttons = buttons
        End Sub

        ''' <summary>The button at a point in the editor's client coordinates, or Nothing.</summary>
        Public Function ButtonInfoByPoint(pt As Point) As EditorButtonObjectInfo
            For Each b As Control In _buttons.Controls
                Dim r = _edit.RectangleToClient(b.RectangleToScreen(b.ClientRectangle))
                If b.Visible AndAlso r.Contains(pt) Then Return New EditorButtonObjectInfo(TryCast(b.Tag, Controls.EditorButton))
            Next
            Return Nothing
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Controls

    Public Enum BorderStyles
        [Default] = 0
        NoBorder = 1
    End Enum

    Public Enum TextEditStyles
        Standard = 0
        DisableTextEditor = 1
        HideTextEditor = 2
    End Enum

    Public Enum ButtonPredefines
        Ellipsis = 1
        Combo = 2
        Search = 3
        Close = 4
        Clear = 5
        Delete = 6
        OK = 7
        Plus = 8
        Minus = 9
    End Enum

    ''' <summary>A button of a ButtonEdit.</summary>
    Public Class EditorButton
        Public Sub New()
        End Sub

        Public Sub New(kind As ButtonPredefines)
            Me.Kind = kind
        End Sub

        Public Property Kind As ButtonPredefines
        Public Property Caption As String = ""
        Public Property ToolTip As String = ""
        Public Property Tag As Object
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True
        Public ReadOnly Property ImageOptions As New Utils.ImageOptions

        Friend ReadOnly Property DisplayText As String
            Get
                If Caption <> "" Then Return Caption
                Select Case Kind
                    Case ButtonPredefines.Ellipsis : Return "…"
                    Case ButtonPredefines.Combo : Return "▾"
                    Case ButtonPredefines.Search : Return "🔍"
                    Case ButtonPredefines.Close, ButtonPredefines.Delete, ButtonPredefines.Clear : Return "×"
                    Case ButtonPredefines.OK : Return "✓"
                    Case ButtonPredefines.Plus : Return "+"
                    Case ButtonPredefines.Minus : Return "−"
                End Select
                Return ""
            End Get
        End Property
    End Class

    Public Class EditorButtonCollection
        Inherits System.Collections.ObjectModel.Collection(Of EditorButton)

        Friend Event Changed As EventHandler

        Protected Overrides Sub InsertItem(index As Integer, item As EditorButton)
            MyBase.InsertItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Sub AddRange(buttons As EditorButton())
            For Each b In buttons
                Add(b)
            Next
        End Sub
    End Class

    Public Class ButtonPressedEventArgs
        Inherits EventArgs
        Public Sub New(button As EditorButton)
            Me.Button = button
        End Sub
        Public ReadOnly Property Button As EditorButton
    End Class

    Public Delegate Sub ButtonPressedEventHandler(sender As Object, e As ButtonPressedEventArgs)

    ''' <summary>The item list of a combo box repository item.</summary>
    Public Class ComboBoxItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of Object)

        Friend Event Changed As EventHandler

        Protected Overrides Sub InsertItem(index As Integer, item As Object)
            MyBase.InsertItem(index, item)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Sub AddRange(items As Object())
            For Each o In items
                MyBase.InsertItem(Count, o)
            Next
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Function ToArray() As Object()
            Return Me.Cast(Of Object).ToArray()
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>The settings of an editor; CreateEditor makes an editor that uses them (for bar edit items).</summary>
    Public MustInherit Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Friend Event PropertiesChanged As EventHandler
        Private _readOnly As Boolean

        Public Sub New()
            AddHandler Appearance.Changed, Sub() OnPropertiesChanged()
        End Sub

        Public Property Name As String = ""
        Public ReadOnly Property Appearance As New AppearanceObject
        Public Property AutoHeight As Boolean = True

        Public Property [ReadOnly] As Boolean
            Get
                Return _readOnly
            End Get
            Set(value As Boolean)
                _readOnly = value
                OnPropertiesChanged()
            End Set
        End Property

        Protected Sub OnPropertiesChanged()
            RaiseEvent PropertiesChanged(Me, EventArgs.Empty)
        End Sub

        Friend MustOverride Function CreateEditor() As BaseEdit

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem

        Private _casing As CharacterCasing
        Private _maxLength As Integer
        Private _prompt As String = ""

        Public Property NullValuePromptShowForEmptyValue As Boolean

        Public Property CharacterCasing As CharacterCasing
            Get
                Return _casing
            End Get
            Set(value As CharacterCasing)
                _casing = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property MaxLength As Integer
            Get
                Return _maxLength
            End Get
            Set(value As Integer)
                _maxLength = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property NullValuePrompt As String
            Get
                Return _prompt
            End Get
            Set(value As String)
                ' The prompt is only stored in this stub: TextEdit never draws it, and
                ' NullValuePromptShowForEmptyValue is never read. In DevExpress, the prompt text
                ' is shown inside an empty editor.
                _prompt = If(value, "")
                OnPropertiesChanged()
            End Set
        End Property

        Friend Overrides Function CreateEditor() As BaseEdit
            Return New TextEdit(Me)
        End Function
    End Class

    Public Class RepositoryItemMemoEdit
        Inherits RepositoryItemTextEdit

        Private _scroll As ScrollBars = ScrollBars.Vertical
        Private _wrap As Boolean = True

        Public Property ScrollBars As ScrollBars
            Get
                Return _scroll
            End Get
            Set(value As ScrollBars)
                _scroll = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property WordWrap As Boolean
            Get
                Return _wrap
            End Get
            Set(value As Boolean)
                _wrap = value
                OnPropertiesChanged()
            End Set
        End Property

        Friend Overrides Function CreateEditor() As BaseEdit
            Return New MemoEdit()
        End Function
    End Class

    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItemTextEdit

        Public ReadOnly Property Buttons As New EditorButtonCollection
        ''' <summary>
        ''' ButtonEdit here ignores TextEditStyle and always shows its text box; only ComboBoxEdit
        ''' reads it, to choose between a typed and a list-only drop-down. In DevExpress,
        ''' HideTextEditor also hides a ButtonEdit's text area, leaving only its buttons.
        ''' </summary>
        Public Property TextEditStyle As TextEditStyles

        Friend Overrides Function CreateEditor() As BaseEdit
            Return New ButtonEdit()
        End Function
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItemButtonEdit

        Public ReadOnly Property Items As New ComboBoxItemCollection

        Friend Overrides Function CreateEditor() As BaseEdit
            Return New ComboBoxEdit(Me)
        End Function
    End Class

    ''' <summary>A combo box whose items may carry images; the stand-in shows their text.</summary>
    Public Class RepositoryItemImageComboBox
        Inherits RepositoryItemComboBox
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        ''' <summary>
        ''' CheckEdit in this stub never reads Caption; its label comes from its own Text. In
        ''' DevExpress, the check editor shows Properties.Caption as its text.
        ''' </summary>
        Public Property Caption As String = ""

        Friend Overrides Function CreateEditor() As BaseEdit
            Return New CheckEdit()
        End Function
    End Class

    Public Class RepositoryItemColorPickEdit
        Inherits RepositoryItemButtonEdit

        Friend Overrides Function CreateEditor() As BaseEdit
            Return New ColorPickEdit()
        End Function
    End Class

End Namespace
