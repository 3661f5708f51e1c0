' Stand-in for DevExpress (header buttons, look and feel, tooltips, taskbar, animation, splash/overlay forms).
Imports System.ComponentModel
Imports DevExpress.Utils

Namespace DevExpress.XtraBars.Docking2010

    Public Enum ButtonStyle
        PushButton = 0
    End Enum

    Public Class BaseButtonEventArgs
        Inherits EventArgs
        Public Sub New(button As XtraEditors.ButtonPanel.IBaseButton)
            Me.Button = button
        End Sub
        Public ReadOnly Property Button As XtraEditors.ButtonPanel.IBaseButton
    End Class

    Public Delegate Sub BaseButtonEventHandler(sender As Object, e As BaseButtonEventArgs)

End Namespace

Namespace DevExpress.XtraEditors.ButtonPanel

    ''' <summary>A header button of a group.</summary>
    Public Interface IBaseButton
        Property Caption As String
        Property Visible As Boolean
        Property Enabled As Boolean
    End Interface

End Namespace

Namespace DevExpress.XtraEditors.ButtonsPanelControl

    Public Class ButtonImageOptions
        Inherits ImageOptions
    End Class

    ''' <summary>A button in a group header; changes are reported so the header shows them.</summary>
    Public Class GroupBoxButton
        Implements ButtonPanel.IBaseButton

        Friend Event Changed As EventHandler
        Private _caption As String = ""
        Private _visible As Boolean = True
        Private _enabled As Boolean = True
        Private _useCaption As Boolean = True
        Private _toolTip As String = ""

        Public Sub New()
            ImageOptions = New ButtonImageOptions
            AddHandler ImageOptions.Changed, Sub() OnChanged()
        End Sub

        ''' <summary>
        ''' The width, superTip, useImage, checked and groupIndex arguments are accepted but never
        ''' stored, so this stub's button has no width, super tip, checked state or group.
        ''' DevExpress's GroupBoxButton keeps these values and uses them when it lays out and draws
        ''' the header button.
        ''' </summary>
        Public Sub New(caption As String, useCaption As Boolean, imageOptions As ButtonImageOptions, style As XtraBars.Docking2010.ButtonStyle,
                       toolTip As String, width As Integer, enabled As Boolean, superTip As SuperToolTip, useImage As Boolean,
                       checked As Boolean, visible As Boolean, tag As Object, groupIndex As Integer)
            Me.ImageOptions = If(imageOptions, New ButtonImageOptions)
            AddHandler Me.ImageOptions.Changed, Sub() OnChanged()
            _caption = If(caption, "")
            _useCaption = useCaption
            _toolTip = If(toolTip, "")
            _enabled = enabled
            _visible = visible
            Me.Style = style
            Me.Tag = tag
        End Sub

        Public ReadOnly Property ImageOptions As ButtonImageOptions
        Public Property Style As XtraBars.Docking2010.ButtonStyle
        Public Property Tag As Object

        Private Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Property Caption As String Implements ButtonPanel.IBaseButton.Caption
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, "")
                OnChanged()
            End Set
        End Property

        Public Property Visible As Boolean Implements ButtonPanel.IBaseButton.Visible
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                OnChanged()
            End Set
        End Property

        Public Property Enabled As Boolean Implements ButtonPanel.IBaseButton.Enabled
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                OnChanged()
            End Set
        End Property

        Public Property UseCaption As Boolean
            Get
                Return _useCaption
            End Get
            Set(value As Boolean)
                _useCaption = value
                OnChanged()
            End Set
        End Property

        Public Property ToolTip As String
            Get
                Return _toolTip
            End Get
            Set(value As String)
                _toolTip = If(value, "")
                OnChanged()
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    ''' <summary>Raised when a group header button is shown: Bounds is its place in layout control coordinates.</summary>
    Public Class GroupBoxButtonCustomDrawEventArgs
        Inherits EventArgs
        Public Sub New(button As ButtonPanel.IBaseButton, bounds As Rectangle)
            Me.Button = button
            Me.Bounds = bounds
        End Sub
        Public ReadOnly Property Button As ButtonPanel.IBaseButton
        Public ReadOnly Property Bounds As Rectangle
        Public Property Handled As Boolean
    End Class

    Public Delegate Sub GroupBoxButtonCustomDrawEventHandler(sender As Object, e As GroupBoxButtonCustomDrawEventArgs)

End Namespace

Namespace DevExpress.LookAndFeel

    ''' <summary>Skin settings; the stand-in keeps the skin name only.</summary>
    Public Class UserLookAndFeel
        Public Shared ReadOnly Property [Default] As New UserLookAndFeel
        Public Property UseDefaultLookAndFeel As Boolean = True
        Friend Property SkinName As String = ""

        Public Property ActiveSvgPaletteName As String = ""

        Public Sub SetSkinStyle(skinName As String)
            Me.SkinName = If(skinName, "")
        End Sub

        Public Sub SetSkinStyle(skinName As String, paletteName As String)
            Me.SkinName = If(skinName, "")
            ActiveSvgPaletteName = If(paletteName, "")
        End Sub
    End Class

    Public NotInheritable Class LookAndFeelHelper
        Private Sub New()
        End Sub

        ''' <summary>The system colour (no skins in the stand-in).</summary>
        Public Shared Function GetSystemColor(lookAndFeel As UserLookAndFeel, color As Color) As Color
            ' The colour passed in is returned unchanged in this stub, whatever the look and feel.
            ' DevExpress looks the colour up in the active skin, so with a skin applied the real
            ' method can return a different colour.
            Return color
        End Function
    End Class

End Namespace

Namespace DevExpress.Utils

    Public Class ToolTipControlInfo
        Public Sub New(obj As Object, text As String, title As String)
            [Object] = obj
            Me.Text = text
            Me.Title = title
        End Sub
        Public Property [Object] As Object
        Public Property Text As String
        Public Property Title As String
    End Class

    Public Class ToolTipControllerGetActiveObjectInfoEventArgs
        Inherits EventArgs
        Public Sub New(control As Control, pos As Point)
            SelectedControl = control
            ControlMousePosition = pos
        End Sub
        Public ReadOnly Property SelectedControl As Control
        Public ReadOnly Property ControlMousePosition As Point
        Public Property Info As ToolTipControlInfo
    End Class

    Public Delegate Sub ToolTipControllerGetActiveObjectInfoEventHandler(sender As Object, e As ToolTipControllerGetActiveObjectInfoEventArgs)

    ''' <summary>Asks its owner for the tip of the object under the mouse of the controls it serves and shows it.</summary>
    Public Class ToolTipController
        Inherits Component

        Public Event GetActiveObjectInfo As ToolTipControllerGetActiveObjectInfoEventHandler
        Private ReadOnly _tip As New ToolTip
        Private _lastObject As Object

        ''' <summary>Starts serving a control (called by controls whose ToolTipController is set).</summary>
        Friend Sub Attach(c As Control)
            AddHandler c.MouseMove, Sub(s, e) OnMouseMove(c, e.Location)
            AddHandler c.MouseLeave, Sub()
                                         _tip.Hide(c)
                                         _lastObject = Nothing
                                     End Sub
        End Sub

        Private Sub OnMouseMove(c As Control, pos As Point)
            Dim e As New ToolTipControllerGetActiveObjectInfoEventArgs(c, pos)
            RaiseEvent GetActiveObjectInfo(Me, e)
            If e.Info Is Nothing Then
                If _lastObject IsNot Nothing Then _tip.Hide(c)
                _lastObject = Nothing
                Return
            End If
            If Object.Equals(e.Info.Object, _lastObject) Then Return
            _lastObject = e.Info.Object
            _tip.ToolTipTitle = If(e.Info.Title, "")
            ' The tip appears as soon as the object under the mouse changes, 12 pixels right of
            ' and 18 pixels below the cursor, and hides after a fixed 8000 ms. DevExpress's
            ' ToolTipController instead takes its delays from its own settings, such as
            ' InitialDelay and AutoPopDelay.
            _tip.Show(e.Info.Text, c, pos.X + 12, pos.Y + 18, 8000)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

Namespace DevExpress.Utils.Taskbar.Core

    Public Enum TaskbarButtonProgressMode
        NoProgress = 0
        Indeterminate = 1
        Normal = 2
        [Error] = 4
        Paused = 8
    End Enum

End Namespace

Namespace DevExpress.Utils.Animation

    Public Class WaitingIndicatorProperties
        Public Property Caption As String = ""
        Public Property Description As String = ""
        Public Property ShowCaption As Boolean = True
        Public Property ShowDescription As Boolean = True
        Public Property AnimationElementCount As Integer
        Public Property ContentAlignment As ContentAlignment
    End Class

    ''' <summary>A page-change animation of a control; the stand-in keeps its settings and animates nothing.</summary>
    Public Class Transition
        Public Property Control As Control
        Public ReadOnly Property LineWaitingIndicatorProperties As New WaitingIndicatorProperties
        Public ReadOnly Property RingWaitingIndicatorProperties As New WaitingIndicatorProperties
        Public ReadOnly Property WaitingIndicatorProperties As New WaitingIndicatorProperties
    End Class

    Public Class TransitionCollection
        Inherits System.Collections.ObjectModel.Collection(Of Transition)

        Default Public Overloads ReadOnly Property Item(control As Control) As Transition
            Get
                Return Me.FirstOrDefault(Function(t) t.Control Is control)
            End Get
        End Property
    End Class

    Public Class TransitionManager
        Inherits Component

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property Transitions As New TransitionCollection
    End Class

End Namespace

Namespace DevExpress.XtraSplashScreen

    ''' <summary>Draws the text of an overlay.</summary>
    Public Class OverlayTextPainter
        Private _text As String = ""
        Friend Event TextChanged As EventHandler

        Public Sub New()
        End Sub

        Public Sub New(text As String)
            _text = If(text, "")
        End Sub

        Public Property Color As Color = SystemColors.ControlText
        Public Property Font As Font

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = If(value, "")
                RaiseEvent TextChanged(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

    Public Interface IOverlaySplashScreenHandle
        Sub Close()
    End Interface

    ''' <summary>The overlay: a label with the text laid over the control (it does not block input handling).</summary>
    Friend Class OverlayHandle
        Implements IOverlaySplashScreenHandle

        Private ReadOnly _label As Label

        Friend Sub New(owner As Control, options As XtraEditors.XtraSplashScreen.OverlayWindowOptions)
            Dim p = If(options?.CustomPainter, New OverlayTextPainter("…"))
            _label = New Label With {.AutoSize = True, .Text = p.Text, .ForeColor = p.Color, .BackColor = SystemColors.Info, .Padding = New Padding(8), .BorderStyle = BorderStyle.FixedSingle}
            If p.Font IsNot Nothing Then _label.Font = p.Font
            AddHandler p.TextChanged, Sub() _label.Text = p.Text
            owner.Controls.Add(_label)
            _label.Location = New Point(Math.Max(0, (owner.ClientSize.Width - _label.PreferredWidth) \ 2), Math.Max(0, (owner.ClientSize.Height - _label.PreferredHeight) \ 2))
            _label.BringToFront()
            _label.Refresh()
        End Sub

        Public Sub Close() Implements IOverlaySplashScreenHandle.Close
            If _label.Parent IsNot Nothing Then _label.Parent.Controls.Remove(_label)
            _label.Dispose()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.XtraSplashScreen

    ''' <summary>The overlay text painter under the name the callers import (same type family as DevExpress.XtraSplashScreen's).</summary>
    Public Class OverlayTextPainter
        Inherits DevExpress.XtraSplashScreen.OverlayTextPainter

        Public Sub New()
        End Sub

        Public Sub New(text As String)
            MyBase.New(text)
        End Sub
    End Class

    Public Class OverlayWindowOptions
        Public Property CustomPainter As DevExpress.XtraSplashScreen.OverlayTextPainter
    End Class

    Public NotInheritable Class SplashScreenManager
        Private Sub New()
        End Sub

        Public Shared Function ShowOverlayForm(owner As Control, options As OverlayWindowOptions) As DevExpress.XtraSplashScreen.IOverlaySplashScreenHandle
            Return New DevExpress.XtraSplashScreen.OverlayHandle(owner, options)
        End Function

        Public Shared Sub CloseOverlayForm(handle As DevExpress.XtraSplashScreen.IOverlaySplashScreenHandle)
            If handle IsNot Nothing Then handle.Close()
        End Sub
    End Class

End Namespace
