Namespace Global.NORNERIO.MultiBaseCS.Forms

    ''' <summary>Small layout helpers shared by the plain dialogs of src/Forms.</summary>
    Friend Module mdlDialogLayout

        ''' <summary>Makes f a fixed dialog with a vertical field area and an OK/Cancel row at the bottom.
        ''' Returns the field area (a FlowLayoutPanel, top-down); the OK button is stored in f.AcceptButton.</summary>
        Friend Function InitDialog(f As Form, Title As String, Width As Integer, Height As Integer, OkText As String) As FlowLayoutPanel
            f.Text = Title
            f.FormBorderStyle = FormBorderStyle.FixedDialog
            f.MaximizeBox = False
            f.MinimizeBox = False
            f.ShowInTaskbar = False
            f.StartPosition = FormStartPosition.CenterParent
            f.ClientSize = New Size(Width, Height)

            Dim Felder As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown,
                                                    .WrapContents = False, .AutoScroll = True, .Padding = New Padding(8)}
            Dim Knoepfe As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft,
                                                     .Height = 40, .Padding = New Padding(6)}
            Dim btnCancel As New Button With {.Text = "Abbrechen", .DialogResult = DialogResult.Cancel, .Name = "btnCancel"}
            Dim btnOK As New Button With {.Text = OkText, .Name = "btnOK"}
            Knoepfe.Controls.Add(btnCancel)
            Knoepfe.Controls.Add(btnOK)
            f.Controls.Add(Felder)
            f.Controls.Add(Knoepfe)
            f.AcceptButton = btnOK
            f.CancelButton = btnCancel
            Return Felder
        End Function

        ''' <summary>Adds a caption label and the control below it to the field area.</summary>
        Friend Function AddField(Of T As Control)(Felder As FlowLayoutPanel, Caption As String, c As T) As T
            If Caption <> "" Then Felder.Controls.Add(New Label With {.Text = Caption, .AutoSize = True, .Margin = New Padding(3, 8, 3, 0)})
            If c.Width < Felder.ClientSize.Width - 30 Then c.Width = Felder.ClientSize.Width - 30
            Felder.Controls.Add(c)
            Return c
        End Function

        ''' <summary>The OK button made by InitDialog.</summary>
        Friend Function OkButton(f As Form) As Button
            Return CType(f.AcceptButton, Button)
        End Function

    End Module

End Namespace
