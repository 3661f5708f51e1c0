Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

    ''' <summary>
    ''' Creates the species that observations refer to (tblDaten.ID_Art) but that are missing in
    ''' tblArten; each gets a placeholder name "Art &lt;ID&gt;" to be completed later.
    ''' </summary>
    Public Class frmCreateMissingSpecies
        Inherits Form

        Private ReadOnly lstFehlend As New ListBox With {.Height = 220}
        Private ReadOnly lblInfo As New Label With {.AutoSize = True}

        Public Property Application As clsApplication

        Public Sub New()
            Dim Felder = InitDialog(Me, "Fehlende Taxa anlegen", 420, 360, "Anlegen")
            AddField(Felder, "Arten-IDs in Beobachtungen ohne Eintrag in der Artenliste:", lstFehlend)
            Felder.Controls.Add(lblInfo)
            ' Loading waits for Load, so an Application assigned after construction is used.
            AddHandler Load, Sub() LoadMissing()
            AddHandler OkButton(Me).Click, AddressOf btnOK_Click
        End Sub

        Private Sub LoadMissing()
            lstFehlend.Items.Clear()
            ' Without Application the list stays empty and the OK button keeps its previous state.
            If Application Is Nothing Then Return
            ' DISTINCT lists each ID once, and 0 and NULL are skipped. For example, IDs 5, 5, 7
            ' and 0 in tblDaten, with only 7 in tblArten, show just 5.
            For Each r As DataRow In DbQuery(Application, "SELECT DISTINCT ID_Art FROM tblDaten WHERE ID_Art IS NOT NULL AND ID_Art <> 0 AND ID_Art NOT IN (SELECT ID_Art FROM tblArten) ORDER BY ID_Art").Rows
                lstFehlend.Items.Add(CInt(r(0)))
            Next
            lblInfo.Text = lstFehlend.Items.Count & " fehlende Taxa"
            ' The OK button is enabled only when there is something to create.
            OkButton(Me).Enabled = lstFehlend.Items.Count > 0
        End Sub

        Private Sub btnOK_Click(sender As Object, e As EventArgs)
            For Each Id As Integer In lstFehlend.Items
                ' DbExecute takes alternating names and values. ID 5 becomes category 0, with both
                ' names set to "Art 5".
                DbExecute(Application, "INSERT INTO tblArten (ID_Art, ID_Kategorie, Art_Deutsch, Art_Wissenschaftlich) VALUES (@id, 0, @d, @w)",
                          "@id", Id, "@d", "Art " & Id, "@w", "Art " & Id)
            Next
            DialogResult = DialogResult.OK
        End Sub

    End Class

    ''' <summary>
    ''' Creates a new, empty MultiBaseCS database on the local SQL Server instance or on LocalDB
    ''' (DataBaseType) with the name entered.
    ''' </summary>
    Public Class frmCreateDataBase
        Inherits Form

        Private ReadOnly _App As clsApplication
        Private ReadOnly txtName As New TextBox With {.Name = "txtName"}
        Private ReadOnly lblInfo As New Label With {.AutoSize = True, .ForeColor = Color.DarkRed, .MaximumSize = New Size(380, 0)}

        Public Property DataBaseType As eCreateDataBaseType

        Public Sub New(oApp As clsApplication)
            _App = oApp
            Dim Felder = InitDialog(Me, "Neue Datenbank anlegen", 420, 200, "Anlegen")
            AddField(Felder, "Name der neuen Datenbank:", txtName)
            Felder.Controls.Add(lblInfo)
            AddHandler OkButton(Me).Click, AddressOf btnOK_Click
        End Sub

        Private Sub btnOK_Click(sender As Object, e As EventArgs)
            Dim Name As String = txtName.Text.Trim
            ' Only letters, digits and "_" are accepted. "Test_1" passes and "Test 1" fails, so
            ' the bracketed name in CREATE DATABASE holds nothing else.
            If Name = "" OrElse Not Name.All(Function(c) Char.IsLetterOrDigit(c) OrElse c = "_"c) Then
                lblInfo.Text = "Bitte einen Namen aus Buchstaben, Ziffern und _ angeben."
                Return
            End If
            ' LocalDB uses its default instance. Every other type uses the named instance
            ' MultiBaseCS on this machine, for example "PC1\MultiBaseCS".
            Dim Server As String = If(DataBaseType = eCreateDataBaseType.LocalDB, "(LocalDB)\MSSQLLocalDB", Environment.MachineName & "\MultiBaseCS")
            Try
                ' The connection goes to master with Windows sign-in, since CREATE DATABASE runs
                ' outside the new database.
                Using con As New Microsoft.Data.SqlClient.SqlConnection("Data Source=" & Server & ";Initial Catalog=master;Integrated Security=True;TrustServerCertificate=True")
                    con.Open()
                    Using cmd = con.CreateCommand()
                        cmd.CommandText = "CREATE DATABASE [" & Name & "]"
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
                ' The dialog closes with OK only after the statement succeeds.
                DialogResult = DialogResult.OK
            Catch ex As Exception
                ' On failure the dialog stays open and shows the server's message.
                lblInfo.Text = "Die Datenbank konnte nicht angelegt werden: " & ex.Message
            End Try
        End Sub

    End Class

    ''' <summary>Text editor for the configuration (INI) file of the program.</summary>
    Public Class frmEditIniFile
        Inherits Form

        Private ReadOnly _Datei As String
        Private ReadOnly txtInhalt As New TextBox With {.Multiline = True, .AcceptsReturn = True, .ScrollBars = ScrollBars.Both, .WordWrap = False,
                                                         .Dock = DockStyle.Fill, .Font = New Font(FontFamily.GenericMonospace, 9)}

        Public Sub New(oApp As clsApplication)
            ' The field panel returned by InitDialog is removed so that the text box can fill the
            ' form.
            Controls.Remove(InitDialog(Me, "Konfigurationsdatei bearbeiten", 640, 480, "Speichern"))
            Controls.Add(txtInhalt)
            ' BringToFront makes WinForms dock this control last, so Fill takes only the space the
            ' other docked controls leave.
            txtInhalt.BringToFront()
            _Datei = oApp.Version.INIFileName
            Text &= " - " & _Datei
            ' A missing file opens an empty editor. Saving then creates the file with
            ' WriteAllText.
            If IO.File.Exists(_Datei) Then txtInhalt.Text = IO.File.ReadAllText(_Datei)
            AddHandler OkButton(Me).Click,
                Sub()
                    ' The whole text replaces the file as it stands, with no check of the INI
                    ' syntax.
                    IO.File.WriteAllText(_Datei, txtInhalt.Text)
                    DialogResult = DialogResult.OK
                End Sub
        End Sub

    End Class

End Namespace
