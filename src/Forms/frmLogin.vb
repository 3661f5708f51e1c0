Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

    ''' <summary>
    ''' Sign-in to the open database: user name and password are checked against the users of
    ''' the database (Application.User.LoginUser). OK only after a successful sign-in.
    ''' </summary>
    Public Class frmLogin
        Inherits Form

        Private ReadOnly txtUser As New TextBox With {.Name = "txtUser"}
        Private ReadOnly txtPassword As New TextBox With {.Name = "txtPassword", .UseSystemPasswordChar = True}
        Private ReadOnly lblFehler As New Label With {.AutoSize = True, .ForeColor = Color.DarkRed}
        ''' <summary>
        ''' The counter only numbers the failed attempts in the message; nothing stops further
        ''' tries.
        ''' </summary>
        Private _Versuche As Integer = 0

        Public Property Application As clsApplication

        Public Sub New()
            Dim Felder = InitDialog(Me, "Anmeldung", 340, 200, "Anmelden")
            AddField(Felder, "Benutzername:", txtUser)
            AddField(Felder, "Kennwort:", txtPassword)
            Felder.Controls.Add(lblFehler)
            ' The field is prefilled with the Windows user name.
            txtUser.Text = Environment.UserName
            AddHandler OkButton(Me).Click, AddressOf btnOK_Click
            ' When a name is already filled in, the cursor starts in the password field.
            AddHandler Shown, Sub() If txtUser.Text <> "" Then txtPassword.Focus()
        End Sub

        Private Sub btnOK_Click(sender As Object, e As EventArgs)
            lblFehler.Text = ""
            ' Without Application, OK does nothing and the dialog stays open.
            If Application Is Nothing Then Return
            If txtUser.Text.Trim = "" Then
                lblFehler.Text = "Bitte geben Sie Ihren Benutzernamen ein."
                Return
            End If
            ' The user name is trimmed but the password is passed exactly as typed.
            If Application.User.LoginUser(txtUser.Text.Trim, txtPassword.Text) Then
                DialogResult = DialogResult.OK
            Else
                _Versuche += 1
                lblFehler.Text = "Benutzername oder Kennwort ist falsch (Versuch " & _Versuche & ")."
                ' The password is selected so that typing again replaces it.
                txtPassword.SelectAll()
                txtPassword.Focus()
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Change of the password of the signed-in user (Application.User.ChangePassword).
    ''' </summary>
    Public Class frmEditLogin
        Inherits Form

        Private ReadOnly txtAlt As New TextBox With {.Name = "txtAlt", .UseSystemPasswordChar = True}
        Private ReadOnly txtNeu As New TextBox With {.Name = "txtNeu", .UseSystemPasswordChar = True}
        Private ReadOnly txtNeu2 As New TextBox With {.Name = "txtNeu2", .UseSystemPasswordChar = True}
        Private ReadOnly lblFehler As New Label With {.AutoSize = True, .ForeColor = Color.DarkRed}

        Public Property Application As clsApplication

        Public Sub New()
            Dim Felder = InitDialog(Me, "Kennwort ändern", 340, 260, "Ändern")
            AddField(Felder, "Bisheriges Kennwort:", txtAlt)
            AddField(Felder, "Neues Kennwort:", txtNeu)
            AddField(Felder, "Neues Kennwort (Wiederholung):", txtNeu2)
            Felder.Controls.Add(lblFehler)
            AddHandler OkButton(Me).Click, AddressOf btnOK_Click
        End Sub

        Private Sub btnOK_Click(sender As Object, e As EventArgs)
            lblFehler.Text = ""
            If Application Is Nothing Then Return
            ' The two new entries are compared exactly, with no trimming, before ChangePassword is
            ' called.
            If txtNeu.Text <> txtNeu2.Text Then
                lblFehler.Text = "Die beiden neuen Kennwörter stimmen nicht überein."
                Return
            End If
            ' Any false result from ChangePassword is reported as a wrong old password.
            If Application.User.ChangePassword(txtAlt.Text, txtNeu.Text) Then
                DialogResult = DialogResult.OK
            Else
                lblFehler.Text = "Das bisherige Kennwort ist falsch."
            End If
        End Sub

    End Class

End Namespace
