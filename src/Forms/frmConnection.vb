Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

    ''' <summary>
    ''' Connection dialog shown at start without a database (and for "open another database"):
    ''' either a SQLite database file (.mbs; a new name creates a new database) or a connection string of a database server
    ''' (PostgreSQL). OK returns the choice in ConnectionType and Filename or ConnectionString;
    ''' Cancel leaves them unchanged.
    ''' </summary>
    Public Class frmConnection
        Inherits Form

        Private ReadOnly _App As clsApplication
        Private ReadOnly rbDatei As New RadioButton With {.Text = "MultiBaseCS-Datenbankdatei (SQLite, *.mbs)", .AutoSize = True, .Checked = True}
        Private ReadOnly txtDatei As New TextBox With {.Name = "txtDatei", .Width = 380}
        Private ReadOnly btnDatei As New Button With {.Text = "Durchsuchen...", .AutoSize = True}
        Private ReadOnly rbServer As New RadioButton With {.Text = "Datenbankserver (PostgreSQL-Verbindungszeichenfolge)", .AutoSize = True}
        Private ReadOnly txtServer As New TextBox With {.Name = "txtServer", .Width = 460}
        Private ReadOnly numTimeOut As New NumericUpDown With {.Minimum = 0, .Maximum = 100000, .Value = 300, .Width = 100}
        Private ReadOnly chkTrace As New CheckBox With {.Text = "SQL-Ablaufprotokoll aufzeichnen", .AutoSize = True}
        Private ReadOnly lblFehler As New Label With {.AutoSize = True, .ForeColor = Color.DarkRed}

        ''' <summary>DataBaseFile for a file, ConnectionString for a server connection.</summary>
        Public Property ConnectionType As eConnectionType = eConnectionType.DataBaseFile
        ''' <summary>Full path of the chosen database file (file types only).</summary>
        Public Property Filename As String = ""
        ''' <summary>The entered connection string (server types only; "Provider=Npgsql;" is put in front when it names no provider).</summary>
        Public Property ConnectionString As String = ""
        ''' <summary>Command time-out in seconds; 0 lets the caller use its default.</summary>
        Public Property CommandTimeOut As Integer = 300
        Public Property IsEnableTraceLog As Boolean = False

        Public Sub New(oApp As clsApplication)
            _App = oApp
            Dim Felder = InitDialog(Me, "Datenbank öffnen", 520, 330, "Verbinden")
            Dim Zeile As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False}
            Zeile.Controls.Add(txtDatei)
            Zeile.Controls.Add(btnDatei)
            Felder.Controls.Add(rbDatei)
            Felder.Controls.Add(Zeile)
            Felder.Controls.Add(rbServer)
            AddField(Felder, "z. B. Host=server;Database=multibasecs;Username=name;Password=kennwort", txtServer)
            AddField(Felder, "Zeitüberschreitung für Befehle (Sekunden):", numTimeOut).Width = 100
            Felder.Controls.Add(chkTrace)
            Felder.Controls.Add(lblFehler)

            ' The last database used is offered again.
            Try
                If oApp IsNot Nothing AndAlso oApp.Database IsNot Nothing Then
                    Dim Bisher As String = CStr(If(oApp.Database.DataBasePath, ""))
                    If Bisher <> "" AndAlso IO.File.Exists(Bisher) Then txtDatei.Text = Bisher
                End If
            Catch
            End Try

            AddHandler btnDatei.Click, AddressOf btnDatei_Click
            AddHandler OkButton(Me).Click, AddressOf btnOK_Click
            AddHandler rbDatei.CheckedChanged, Sub() RefreshEnabled()
            AddHandler rbServer.CheckedChanged, Sub() RefreshEnabled()
            AddHandler txtServer.TextChanged, Sub() If txtServer.Text <> "" Then rbServer.Checked = True
            RefreshEnabled()
        End Sub

        Private Sub RefreshEnabled()
            txtDatei.Enabled = rbDatei.Checked
            btnDatei.Enabled = rbDatei.Checked
        End Sub

        Private Sub btnDatei_Click(sender As Object, e As EventArgs)
            Using dlg As New OpenFileDialog
                dlg.Title = "MultiBaseCS-Datenbank öffnen"
                dlg.Filter = "MultiBaseCS-Datenbanken (*.mbs)|*.mbs|Alle Dateien (*.*)|*.*"
                dlg.CheckFileExists = True
                If txtDatei.Text <> "" Then
                    Try
                        dlg.InitialDirectory = IO.Path.GetDirectoryName(txtDatei.Text)
                    Catch
                    End Try
                End If
                If dlg.ShowDialog(Me) = DialogResult.OK Then
                    txtDatei.Text = dlg.FileName
                    rbDatei.Checked = True
                End If
            End Using
        End Sub

        Private Sub btnOK_Click(sender As Object, e As EventArgs)
            lblFehler.Text = ""
            If rbDatei.Checked Then
                Dim Pfad As String = txtDatei.Text.Trim
                ' A new file name (.mbs in an existing folder) is a new database: the program creates its structure in the empty file.
                If Pfad <> "" AndAlso Not IO.File.Exists(Pfad) AndAlso IO.Path.GetExtension(Pfad).ToLowerInvariant = ".mbs" AndAlso
                   IO.Directory.Exists(IO.Path.GetDirectoryName(IO.Path.GetFullPath(Pfad))) Then IO.File.WriteAllBytes(Pfad, {})
                If Pfad = "" OrElse Not IO.File.Exists(Pfad) Then
                    lblFehler.Text = "Die Datenbankdatei wurde nicht gefunden."
                    Return
                End If
                ConnectionType = eConnectionType.DataBaseFile
                Filename = IO.Path.GetFullPath(Pfad)
            Else
                If txtServer.Text.Trim = "" Then
                    lblFehler.Text = "Bitte geben Sie eine Verbindungszeichenfolge ein."
                    Return
                End If
                ConnectionType = eConnectionType.ConnectionString
                ConnectionString = txtServer.Text.Trim
                ' The program recognises a server connection by its provider.
                If Not ConnectionString.ToLowerInvariant.Contains("provider=") AndAlso Not ConnectionString.ToLowerInvariant.StartsWith("encrypted|") Then
                    ConnectionString = "Provider=Npgsql;" & ConnectionString
                End If
            End If
            CommandTimeOut = CInt(numTimeOut.Value)
            IsEnableTraceLog = chkTrace.Checked
            DialogResult = DialogResult.OK
        End Sub

    End Class

End Namespace
