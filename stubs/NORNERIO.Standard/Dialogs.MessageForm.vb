' Stand-in for the maker's general library: the WinForms form behind task dialogs and message dialogs.
Namespace NORNERIO.Standard.Controls.Dialogs

    ''' <summary>
    ''' A plain modal dialog: title, heading, text, icon, optional details and footer, and one button per
    ''' answer. ShowDialog returns the result value of the button pressed (the value given in AddButton).
    ''' </summary>
    Friend Class frmMeldung
        Inherits Form

        Private ReadOnly _Buttons As New FlowLayoutPanel
        Private ReadOnly _Details As New TextBox
        Private ReadOnly _DetailsButton As New Button
        Private _Result As Integer
        Private _CancelResult As Integer = -1

        Public Sub New(Titel As String, Ueberschrift As String, Text As String, Symbol As Icon,
                       Details As String, Fusszeile As String, Breite As Integer)
            Me.Text = Titel
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            AutoSize = True
            AutoSizeMode = AutoSizeMode.GrowAndShrink
            Dim w As Integer = If(Breite > 0, Math.Max(Breite, 250), 360)

            Dim table As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Dock = DockStyle.Fill, .Padding = New Padding(10)}
            table.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            table.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            If Symbol IsNot Nothing Then
                table.Controls.Add(New PictureBox With {.Image = Symbol.ToBitmap, .SizeMode = PictureBoxSizeMode.AutoSize, .Margin = New Padding(0, 0, 10, 0)}, 0, 0)
            End If
            Dim texte As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True, .WrapContents = False}
            If Not String.IsNullOrEmpty(Ueberschrift) Then
                texte.Controls.Add(New Label With {.Text = Ueberschrift, .AutoSize = True, .MaximumSize = New Size(w, 0),
                                                   .Font = New Font(SystemFonts.MessageBoxFont.FontFamily, 11, FontStyle.Bold), .Name = "lblUeberschrift"})
            End If
            If Not String.IsNullOrEmpty(Text) Then
                texte.Controls.Add(New Label With {.Text = Text, .AutoSize = True, .MaximumSize = New Size(w, 0), .Name = "lblText"})
            End If
            If Not String.IsNullOrEmpty(Details) Then
                _DetailsButton.Text = "Details einblenden"
                _DetailsButton.AutoSize = True
                AddHandler _DetailsButton.Click, Sub()
                                                     _Details.Visible = Not _Details.Visible
                                                     _DetailsButton.Text = If(_Details.Visible, "Details ausblenden", "Details einblenden")
                                                 End Sub
                _Details.Multiline = True
                _Details.ReadOnly = True
                _Details.ScrollBars = ScrollBars.Both
                _Details.Text = Details
                _Details.Size = New Size(w, 120)
                _Details.Visible = False
                texte.Controls.Add(_DetailsButton)
                texte.Controls.Add(_Details)
            End If
            If Not String.IsNullOrEmpty(Fusszeile) Then
                texte.Controls.Add(New Label With {.Text = Fusszeile, .AutoSize = True, .MaximumSize = New Size(w, 0), .ForeColor = SystemColors.GrayText, .Name = "lblFusszeile"})
            End If
            table.Controls.Add(texte, 1, 0)
            _Buttons.FlowDirection = FlowDirection.RightToLeft
            _Buttons.AutoSize = True
            _Buttons.Dock = DockStyle.Fill
            table.Controls.Add(_Buttons, 0, 1)
            table.SetColumnSpan(_Buttons, 2)
            Controls.Add(table)
        End Sub

        ''' <summary>Adds a button; buttons appear left to right in the order added.</summary>
        Public Sub AddButton(Caption As String, Result As Integer, Optional IsDefault As Boolean = False, Optional IsCancel As Boolean = False)
            Dim b As New Button With {.Text = Caption, .Tag = Result, .AutoSize = True}
            AddHandler b.Click, Sub()
                                    _Result = Result
                                    DialogResult = DialogResult.OK
                                End Sub
            _Buttons.Controls.Add(b)
            _Buttons.Controls.SetChildIndex(b, 0)
            If IsDefault Then AcceptButton = b : ActiveControl = b
            If IsCancel Then _CancelResult = Result
        End Sub

        ''' <summary>Shows the dialog modally and returns the result of the button pressed (closing the window counts as the cancel button).</summary>
        Public Function Zeigen(Owner As IWin32Window, DefaultResult As Integer) As Integer
            _Result = If(_CancelResult >= 0, _CancelResult, DefaultResult)
            Dim ownerForm As IWin32Window = If(TypeOf Owner Is Control AndAlso CType(Owner, Control).IsDisposed, Nothing, Owner)
            If ownerForm Is Nothing Then StartPosition = FormStartPosition.CenterScreen
            Dim r As DialogResult = ShowDialog(ownerForm)
            If r <> DialogResult.OK Then Return If(_CancelResult >= 0, _CancelResult, DefaultResult)
            Return _Result
        End Function

        ''' <summary>The icon shown for a task-dialog icon.</summary>
        Public Shared Function IconFor(Symbol As Microsoft.Samples.TaskDialogIcon) As Icon
            Select Case Symbol
                Case Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogIcon.WarningGlyph : Return SystemIcons.Warning
                Case Microsoft.Samples.TaskDialogIcon.Error : Return SystemIcons.Error
                Case Microsoft.Samples.TaskDialogIcon.Information, Microsoft.Samples.TaskDialogIcon.InformationGlyph : Return SystemIcons.Information
                Case Microsoft.Samples.TaskDialogIcon.Shield : Return SystemIcons.Shield
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>The icon shown for a message-box icon.</summary>
        Public Shared Function IconFor(Symbol As MessageBoxIcon) As Icon
            Select Case Symbol
                Case MessageBoxIcon.Warning : Return SystemIcons.Warning
                Case MessageBoxIcon.Error : Return SystemIcons.Error
                Case MessageBoxIcon.Information : Return SystemIcons.Information
                Case MessageBoxIcon.Question : Return SystemIcons.Question
                Case Else : Return Nothing
            End Select
        End Function

    End Class

End Namespace
