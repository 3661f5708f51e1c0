' Stand-in for DevExpress (DevExpress.Utils): plain values for tooltips, appearances and image options.
Imports System.ComponentModel

Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [True] = 0
        [False] = 1
        [Default] = 2
    End Enum

    Public Enum HorzAlignment
        Center = 2
    End Enum

    Public Enum Locations
        [Default] = 0
        Top = 2
    End Enum

    Public Enum GroupStyle
        Title = 1
        Light = 2
        Card = 3
    End Enum

    Public Enum GroupElementLocation
        AfterText = 2
    End Enum

    ''' <summary>One line of a SuperToolTip.</summary>
    Public Class BaseToolTipItem
        Public Property Text As String = ""
        Public Property Image As Image
    End Class

    Public Class ToolTipItem
        Inherits BaseToolTipItem
    End Class

    Public Class ToolTipTitleItem
        Inherits BaseToolTipItem
    End Class

    Public Class ToolTipItemCollection
        Inherits List(Of BaseToolTipItem)

        Public Overloads Function Add(text As String) As ToolTipItem
            Dim it As New ToolTipItem With {.Text = text}
            MyBase.Add(it)
            Return it
        End Function

        Public Function AddTitle(text As String) As ToolTipTitleItem
            Dim it As New ToolTipTitleItem With {.Text = text}
            MyBase.Add(it)
            Return it
        End Function

    End Class

    ''' <summary>A tooltip made of lines; shown as plain ToolTip text by the stand-in controls.</summary>
    Public Class SuperToolTip
        Public ReadOnly Property Items As New ToolTipItemCollection

        ''' <summary>The lines joined by line breaks (separators are left out).</summary>
        Friend Function ToPlainText() As String
            Return String.Join(vbCrLf, Items.Where(Function(i) Not String.IsNullOrEmpty(i.Text)).Select(Function(i) i.Text))
        End Function
    End Class

    Public Class AppearanceOptions
        Public Property UseFont As Boolean
    End Class

    ''' <summary>Appearance values; the stand-in keeps them, the owning control applies Font/ForeColor/BackColor where it can.</summary>
    Public Class AppearanceObject
        Public Event Changed As EventHandler

        ''' <summary>The font used when none is set.</summary>
        Public Shared Property DefaultFont As Font = Control.DefaultFont
        Private _font As Font
        Private _fore As Color = Color.Empty
        Private _back As Color = Color.Empty
        Public ReadOnly Property Options As New AppearanceOptions
        Public Property BorderColor As Color
        Public Property Image As Image

        Public Property Font As Font
            Get
                Return If(_font, DefaultFont)
            End Get
            Set(value As Font)
                _font = value
                Options.UseFont = value IsNot Nothing
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return _fore
            End Get
            Set(value As Color)
                _fore = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return _back
            End Get
            Set(value As Color)
                _back = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        ''' <summary>Applies the set values to a WinForms control.</summary>
        Friend Sub ApplyTo(c As Control)
            If c Is Nothing Then Return
            If _font IsNot Nothing Then c.Font = _font
            If Not _fore.IsEmpty Then c.ForeColor = _fore
            If Not _back.IsEmpty Then c.BackColor = _back
        End Sub
    End Class

    ''' <summary>Image, large image and SVG image of an item; changes are reported to the owner.</summary>
    Public Class ImageOptions
        Friend Event Changed As EventHandler
        Private _image As Image
        Private _large As Image

        Public Property Image As Image
            Get
                Return _image
            End Get
            Set(value As Image)
                _image = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property LargeImage As Image
            Get
                Return _large
            End Get
            Set(value As Image)
                _large = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property SmallImage As Image
            Get
                Return _image
            End Get
            Set(value As Image)
                Image = value
            End Set
        End Property
    End Class

    ''' <summary>A list of images (like ImageList) that keeps the images at their own size.</summary>
    Public Class ImageCollection
        Inherits Component
        Implements ISupportInitialize

        Public ReadOnly Property Images As New List(Of Image)
        Public Property ImageSize As Size = New Size(16, 16)

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>A WinForms ImageList holding the same images.</summary>
        Friend Function ToImageList() As ImageList
            Dim il As New ImageList With {.ImageSize = ImageSize, .ColorDepth = ColorDepth.Depth32Bit}
            For Each i In Images
                If i IsNot Nothing Then il.Images.Add(i)
            Next
            Return il
        End Function
    End Class

End Namespace

Namespace DevExpress.Utils.Menu

    ''' <summary>An entry of a DXPopupMenu; Click is raised with the item as sender.</summary>
    Public Class DXMenuItem
        Public Event Click As EventHandler

        Public Sub New()
        End Sub

        Public Sub New(caption As String)
            Me.Caption = caption
        End Sub

        Public Sub New(caption As String, click As EventHandler)
            Me.Caption = caption
            If click IsNot Nothing Then AddHandler Me.Click, click
        End Sub

        Public Property Caption As String = ""
        Public Property Tag As Object
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True
        Public Property BeginGroup As Boolean
        Public Property SuperTip As SuperToolTip
        Public ReadOnly Property ImageOptions As New ImageOptions

        Public Sub GenerateClickEvent()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub

        ''' <summary>The WinForms menu item showing this entry.</summary>
        Friend Overridable Function CreateView() As ToolStripItem
            Dim mi As New ToolStripMenuItem(Caption.Replace("&", "&&"), ImageOptions.Image) With {.Enabled = Enabled, .Tag = Me}
            If SuperTip IsNot Nothing Then mi.ToolTipText = SuperTip.ToPlainText()
            AddHandler mi.Click, Sub() OnViewClick()
            Return mi
        End Function

        Friend Overridable Sub OnViewClick()
            GenerateClickEvent()
        End Sub
    End Class

    Public Class DXMenuItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of DXMenuItem)
    End Class

    ''' <summary>An entry with its own entries (a sub menu).</summary>
    Public Class DXSubMenuItem
        Inherits DXMenuItem

        Public Event BeforePopup As EventHandler

        Public Sub New()
        End Sub

        Public Sub New(caption As String)
            MyBase.New(caption)
        End Sub

        Public ReadOnly Property Items As New DXMenuItemCollection

        Friend Sub OnBeforePopup()
            RaiseEvent BeforePopup(Me, EventArgs.Empty)
        End Sub

        Friend Overrides Function CreateView() As ToolStripItem
            Dim mi = DirectCast(MyBase.CreateView(), ToolStripMenuItem)
            Fill(mi.DropDownItems, Items)
            AddHandler mi.DropDownOpening, Sub()
                                               OnBeforePopup()
                                               Fill(mi.DropDownItems, Items)
                                           End Sub
            Return mi
        End Function

        Friend Shared Sub Fill(target As ToolStripItemCollection, items As DXMenuItemCollection)
            target.Clear()
            For Each it In items
                If Not it.Visible Then Continue For
                If it.BeginGroup AndAlso target.Count > 0 Then target.Add(New ToolStripSeparator)
                target.Add(it.CreateView())
            Next
        End Sub
    End Class

    ''' <summary>A context menu of DXMenuItems, shown as a ContextMenuStrip.</summary>
    Public Class DXPopupMenu
        Inherits DXSubMenuItem

        Public Sub New()
        End Sub


        ''' <summary>Opens the menu at a point in the control's client coordinates.</summary>
        Public Sub ShowPopup(control As Control, pos As Point)
            OnBeforePopup()
            Dim cms As New ContextMenuStrip With {.ShowCheckMargin = True}
            Fill(cms.Items, Items)
            AddHandler cms.Closed, Sub()
                                       cms.BeginInvoke(New MethodInvoker(AddressOf cms.Dispose))
                                   End Sub
            cms.Show(control, pos)
        End Sub
    End Class

End Namespace
