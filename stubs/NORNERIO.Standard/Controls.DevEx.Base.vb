' Stand-in for the maker's general library: base controls of NORNERIO.Standard.Controls.DevEx (ctlBase, frmBase, FormFooter).
Namespace NORNERIO.Standard.Controls.DevEx

    ''' <summary>Base of the program's user controls (panels, modules).</summary>
    Public Class ctlBase
        Inherits DevExpress.XtraEditors.XtraUserControl

        ''' <summary>
        ''' Logical units (96 DPI) in pixels of the screen. Mono's Control has no LogicalToDeviceUnits,
        ''' so this one (reckoned from the screen's DPI) is the one the panels call.
        ''' </summary>
        Public Shadows Function LogicalToDeviceUnits(value As Integer) As Integer
            Try
                Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                    Return CInt(Math.Round(value * g.DpiY / 96.0F))
                End Using
            Catch
                Return value
            End Try
        End Function
    End Class

    ''' <summary>Base of the program's dialogs.</summary>
    Public Class frmBase
        Inherits DevExpress.XtraEditors.XtraForm
    End Class

    ''' <summary>
    ''' The button row at the bottom of a dialog: OK, Cancel, Apply and Help buttons, a status label and a
    ''' progress bar, each of which can be hidden. Clicking OK or Cancel raises OKButtonClick / CancelButtonClick.
    ''' </summary>
    Public Class FormFooter
        Inherits UserControl

        Public Event OKButtonClick()
        Public Event CancelButtonClick()
        Public Event ApplyButtonClick()
        Public Event HelpButtonClick()

        Private ReadOnly _OK As New Button With {.Text = "OK", .AutoSize = True, .Name = "btnOK"}
        Private ReadOnly _Cancel As New Button With {.Text = "Abbrechen", .AutoSize = True, .Name = "btnCancel"}
        Private ReadOnly _Apply As New Button With {.Text = "Übernehmen", .AutoSize = True, .Name = "btnApply"}
        Private ReadOnly _Help As New Button With {.Text = "Hilfe", .AutoSize = True, .Name = "btnHelp"}
        Private ReadOnly _Label As New Label With {.AutoSize = True, .Name = "lblStatus", .Anchor = AnchorStyles.Left}
        Private ReadOnly _Progress As New ProgressBar With {.Width = 120, .Name = "prgFortschritt"}

        Public Sub New()
            Height = 44
            Dim rechts As New FlowLayoutPanel With {.Dock = DockStyle.Right, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True, .Padding = New Padding(6)}
            rechts.Controls.AddRange(New Control() {_Cancel, _OK, _Apply, _Help})
            Dim links As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .Padding = New Padding(6)}
            links.Controls.AddRange(New Control() {_Label, _Progress})
            Controls.Add(links)
            Controls.Add(rechts)
            AddHandler _OK.Click, Sub() RaiseEvent OKButtonClick()
            AddHandler _Cancel.Click, Sub() RaiseEvent CancelButtonClick()
            AddHandler _Apply.Click, Sub() RaiseEvent ApplyButtonClick()
            AddHandler _Help.Click, Sub() RaiseEvent HelpButtonClick()
        End Sub

        Public Property OKButtonText As String
            Get
                Return _OK.Text
            End Get
            Set(value As String)
                _OK.Text = value
            End Set
        End Property

        Public Property CancelButtonText As String
            Get
                Return _Cancel.Text
            End Get
            Set(value As String)
                _Cancel.Text = value
            End Set
        End Property

        Public Property HelpButtonVisible As Boolean
            Get
                Return _Help.Visible
            End Get
            Set(value As Boolean)
                _Help.Visible = value
            End Set
        End Property

        Public Property ApplyButtonVisible As Boolean
            Get
                Return _Apply.Visible
            End Get
            Set(value As Boolean)
                _Apply.Visible = value
            End Set
        End Property

        Public Property LabelVisible As Boolean
            Get
                Return _Label.Visible
            End Get
            Set(value As Boolean)
                _Label.Visible = value
            End Set
        End Property

        Public Property ProgressVisible As Boolean
            Get
                Return _Progress.Visible
            End Get
            Set(value As Boolean)
                _Progress.Visible = value
            End Set
        End Property

    End Class

End Namespace
