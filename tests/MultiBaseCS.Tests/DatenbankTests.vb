Imports System.IO
Imports System.Reflection
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports Xunit

''' <summary>Database, users and options of the application menu: a second database, backup, a second user, options after a restart.</summary>
Public Class DatenbankTests
    Implements IClassFixture(Of GestartetesProgramm)

    Private ReadOnly P As GestartetesProgramm

    Public Sub New(Programm As GestartetesProgramm)
        P = Programm
    End Sub

#Region "Dialoge bedienen"

    ''' <summary>Fills the named text boxes of one of the program's dialogs and confirms it.</summary>
    Private Shared Function Fuelle(ParamArray NameUndText As String()) As Action(Of Form)
        Return Sub(f)
                   For i As Integer = 0 To NameUndText.Length - 1 Step 2
                       f.Controls.Find(NameUndText(i), True)(0).Text = NameUndText(i + 1)
                   Next
                   DirectCast(f.AcceptButton, Button).PerformClick()
                   ' a dialog that refuses the input is cancelled, so the test never waits on it
                   If f.DialogResult = DialogResult.None Then f.DialogResult = DialogResult.Cancel
               End Sub
    End Function

    Private Function Tabelle(Sql As String) As DataTable
        Dim App = P.Hauptfenster.Application
        Return App.NetObjects.Access.GetDataTable(App.Database.OLEDBConnection, Sql, Nothing)
    End Function

#End Region

    <Fact>
    Public Sub NeueDatenbank_AngelegtGewechseltUndUnterDenLetztenDatenbanken()
        Dim App = P.Hauptfenster.Application
        Dim Neu = Path.Combine(Path.GetTempPath(), "MultiBaseCS_Zweite_" & Guid.NewGuid.ToString("N") & ".mbs")
        Try
            ' «Datenbank wechseln» with a file name not used yet: a new database
            MitDialogen(Sub() P.Klicke(500), Fuelle("txtDatei", Neu))
            Assert.Equal(Neu, App.Database.DataBasePath)
            Assert.True(Tabelle("SELECT COUNT(*) AS n FROM tblArten").Rows(0)("n") > 0)
            ' both databases are in the application menu's list of recent databases, the new one first
            Dim Ribbon = P.Rufe("get__MainRibbon")
            Dim Liste = CType(Ribbon.GetType().GetField("_LastDataBasesPanel", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Ribbon), Control)
            Dim Eintraege = Liste.Controls.Cast(Of Control).Where(Function(c) c.Tag IsNot Nothing).OrderBy(Function(c) c.Top).Select(Function(c) CStr(c.Tag)).ToList
            Assert.Equal(Neu, Eintraege.First)
            Assert.Contains(P.Datei, Eintraege)
            ' a click on the entry of the first database switches back to it
            P.Rufe("_MainRibbon_LastDataBaseClicked", P.Datei)
            Assert.Equal(P.Datei, App.Database.DataBasePath)
        Finally
            If App.Database.DataBasePath <> P.Datei Then P.Rufe("ChangeDataBasePath", P.Datei)
            File.Delete(Neu)
        End Try
    End Sub

    <Fact>
    Public Sub DatenbankSichern_SchreibtEineKopieDerDatenbankdatei()
        Dim Kopie = Path.Combine(Path.GetTempPath(), "MultiBaseCS_Sicherung_" & Guid.NewGuid.ToString("N") & ".mbs")
        Try
            MitDialogen(Sub() P.Klicke(506), Dateidialog(Kopie))
            Assert.True(File.Exists(Kopie))
            Dim Zweite As New clsApplication()
            Assert.True(Zweite.Database.ConnectDataBase(Kopie, False))
            Assert.Equal(Tabelle("SELECT COUNT(*) AS n FROM tblArten").Rows(0)("n"), Zweite.NetObjects.Access.DCount(Zweite.Database.OLEDBConnection, "*", "tblArten", "", 0, Nothing, True))
            Zweite.Database.DisposeConnection()
        Finally
            File.Delete(Kopie)
        End Try
    End Sub

    <Fact>
    Public Sub ZweiterBenutzer_MeldetSichNachDemWechselAnUndAendertSeinKennwort()
        Dim App = P.Hauptfenster.Application
        Try
            ' the administrator types into the grid of the options page «Benutzerverwaltung»: his Windows account no longer
            ' signs him in, and a new user with the group chosen by its name
            MitDialogen(Sub() P.Klicke(505),
                        Sub(f)
                            Dim Grid = CType(f.Controls.Find("gridBenutzer", True)(0), DataGridView)
                            Dim Tippe = Sub(Zeile As Integer, Spalte As String, Text As String)
                                            Grid.CurrentCell = Grid.Rows(Zeile).Cells(Spalte)
                                            Grid.BeginEdit(True)
                                            Grid.EditingControl.Text = Text
                                            Grid.EndEdit()
                                        End Sub
                            Assert.Equal("Datenbank-Administrator", Grid.Rows(0).Cells("Gruppe").FormattedValue)
                            Tippe(0, "WindowsLogin", "")
                            Tippe(Grid.NewRowIndex, "Login", "Erika")
                            ' (Mono's grid may put an empty row before the one typed in)
                            Grid.Rows.Cast(Of DataGridViewRow).First(Function(z) "Erika".Equals(z.Cells("Login").Value)).Cells("Gruppe").Value = "Zentrale Hauptbearbeitung"
                            Alle(Of PropertyGrid)(f).Select(Function(g) g.SelectedObject).OfType(Of clsOptionenUserManagementSettings).First.UseLogin = True
                            DirectCast(f.AcceptButton, Button).PerformClick()
                        End Sub)
            ' after the switch the login asks; the new user signs in with the empty password and must change it
            MitDialogen(Sub() P.Rufe("ChangeDataBasePath", P.Datei),
                        Fuelle("txtUser", "Erika", "txtPassword", ""),
                        Fuelle("txtAlt", "", "txtNeu", "geheim", "txtNeu2", "geheim"))
            Assert.Equal("Erika", App.User.Login)
            Assert.Equal(eUserGroup.ZH, App.User.UserGroup)
            Assert.False(App.User.ChangePWD)
            Assert.False(App.User.LoginUser("Erika", ""))
            Assert.True(App.User.LoginUser("Erika", "geheim"))
            ' the navigation bar's «Benutzerverwaltung» refuses her, as the ribbon's does
            Dim Privat = Function(o As Object, Name As String) o.GetType().GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(o)
            Dim Panel = CType(Privat(P.Rufe("get_NavBarControlEx"), "_ModuleControls"), IDictionary)(NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Stammdaten)
            Dim Eintrag = CType(Privat(Panel, "_mnuWeitereStammdaten"), DevExpress.Utils.Menu.DXPopupMenu).Items.Cast(Of DevExpress.Utils.Menu.DXMenuItem).First(Function(i) i.Caption = "Benutzerverwaltung")
            Assert.Contains("Keine Berechtigung", Meldungen(Sub() Eintrag.GenerateClickEvent()))
        Finally
            App.Optionen.UserManagementSettings.UseLogin = False
            App.Optionen.Store()
            P.Rufe("ChangeDataBasePath", P.Datei)
        End Try
        Assert.Equal(eUserGroup.DatabaseAdmin, App.User.UserGroup)
    End Sub

    <Fact>
    Public Sub Option_ImDialogGeaendert_GiltNachDemNeustart()
        Dim App = P.Hauptfenster.Application
        Try
            MitDialogen(Sub() P.Klicke(902),
                        Sub(f)
                            Dim Ansicht = Alle(Of PropertyGrid)(f).Select(Function(g) g.SelectedObject).OfType(Of clsOptionenViewSettings).First
                            Ansicht.MaxColumnWidthResizeToFit = 345
                            DirectCast(f.AcceptButton, Button).PerformClick()
                        End Sub)
            Using Neustart As New GestartetesProgramm()
                Assert.Equal(345, Neustart.Hauptfenster.Application.Optionen.ViewSettings.MaxColumnWidthResizeToFit)
            End Using
        Finally
            App.Optionen.ViewSettings.MaxColumnWidthResizeToFit = 300
            App.Optionen.Store()
        End Try
    End Sub

    <Fact>
    Public Sub DatenbankVerkleinern_GibtDieFreienSeitenDerSQLiteDateiFrei()
        Dim App = P.Hauptfenster.Application
        Dim Sql = Sub(Text As String) App.NetObjects.Access.Execute(App.Database.OLEDBConnection, Text, 0, Nothing, True)
        Sql("CREATE TABLE tmpVerkleinern (x BLOB)")
        Sql("WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 2000) INSERT INTO tmpVerkleinern SELECT randomblob(1000) FROM n")
        Sql("DELETE FROM tmpVerkleinern")
        Sql("DROP TABLE tmpVerkleinern")
        Dim Vorher = New FileInfo(App.Database.DataBasePath).Length
        Assert.True(CLng(Tabelle("PRAGMA freelist_count").Rows(0)(0)) > 0)
        P.Klicke(508)
        Assert.Equal(0L, CLng(Tabelle("PRAGMA freelist_count").Rows(0)(0)))
        Assert.True(New FileInfo(App.Database.DataBasePath).Length < Vorher - 1000000)
    End Sub

End Class
