Imports System.IO
Imports System.Reflection
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports Xunit

''' <summary>The main window beyond its modules: an import from the start page, shortcut keys, its end.</summary>
Public Class HauptfensterTests
    Implements IClassFixture(Of GestartetesProgramm)

    ''' <summary>
    ''' The class fixture's started program, shared by every test of this class: the selected
    ''' module, the list filter and the rows one test leaves are what the next one finds. The
    ''' assembly attribute keeps tests from running in parallel, but their order is not fixed.
    ''' </summary>
    Private ReadOnly P As GestartetesProgramm

    Public Sub New(Programm As GestartetesProgramm)
        P = Programm
    End Sub

    <Fact>
    Public Sub Import_VonDerStartseite_FiltertDieListeAufDenImport()
        ' The list is asserted to be absent first, so the NotNull at the end shows that this
        ' import is what created it.
        Assert.Null(P.Rufe("get__Liste"))
        Dim sCsv = Path.Combine(Path.GetTempPath(), "MultiBaseCS_Import_" & Guid.NewGuid.ToString("N") & ".csv")
        ' One observation in semicolon form with a German date. The file is passed to ImportData
        ' as an exchange-type import, as the start page does.
        File.WriteAllText(sCsv, "ID_Art;Datum;Anzahl" & vbLf & "101;01.05.2025;3" & vbLf)
        Try
            ' True means the import ran. Finally deletes the temporary file even when ImportData
            ' throws.
            Assert.True(P.Hauptfenster.ImportData(eImportTypes.eImportTypeMultiBaseCS, sCsv, Nothing, False))
        Finally
            File.Delete(sCsv)
        End Try
        Assert.NotNull(P.Rufe("get__Liste"))
    End Sub

    <Fact>
    Public Sub Tastenkuerzel_NurVonElementenSichtbarerSeiten()
        ' Showing the query generator leaves the BirdBase page hidden, so item 9541 is on a page
        ' that is not shown.
        P.Hauptfenster.Select_Modul(eModule.Abfragegenerator, Nothing, "")
        ' F5 belongs to "Ungeprüfte Dateien" (9541) on the BirdBase page, which is hidden here
        Dim Element = P.Hauptfenster.RibbonControl.Items.First(Function(i) i.Id = 9541)
        Dim bGeklickt As Boolean = False
        AddHandler Element.ItemClick, Sub() bGeklickt = True
        ' OnKeyDown is protected on Control, so it is invoked through reflection to feed F5 to the
        ' window as a key press would.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(P.Hauptfenster, {New KeyEventArgs(Keys.F5)})
        ' The handler never ran, so the window ignored the shortcut of an element on a hidden
        ' page.
        Assert.False(bGeklickt)
    End Sub

    <Fact>
    Public Sub Ribbonklick_DieGezeigteSeiteEntscheidetBeiEinerIdAufMehrerenSeiten()
        Dim App = P.Hauptfenster.Application
        For i As Integer = 1 To 2
            App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "INSERT INTO tblDaten (GUID_Daten, ID_Art, Datum, Anzahl, Flag_Deleted) VALUES (@p0, 1, @p1, 1, 0)",
                                                  New Dictionary(Of String, Object) From {{"@p0", "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"}, {"@p1", New Date(2026, 4, i)}})
        Next
        ' MIN and MAX run over every non-deleted row, including rows earlier tests left in the
        ' shared database, so they give the records that first and last go to.
        Dim nErste As Integer = CInt(App.Database.ExecuteScalar("SELECT MIN(ID_Daten) FROM tblDaten WHERE Flag_Deleted = 0"))
        Dim nLetzte As Integer = CInt(App.Database.ExecuteScalar("SELECT MAX(ID_Daten) FROM tblDaten WHERE Flag_Deleted = 0"))
        ' «Letzter»/«Erster Datensatz» (2253/2250) stand on six tabs; on the input page they move the input form
        P.Klicke(CInt(eMenus.Eingabe))
        ' Fetched once and read late-bound. The same input form object is checked after each
        ' click.
        Dim Eingabe = P.Rufe("get__Eingabe")
        P.Klicke(2253)
        Assert.Equal(nLetzte, CInt(Eingabe.ID_Daten))
        P.Klicke(2250)
        Assert.Equal(nErste, CInt(Eingabe.ID_Daten))
        ' on the browser page the same id leaves the input form where it is
        P.Klicke(CInt(eMenus.Browser))
        P.Klicke(2253)
        ' It still shows nErste, where the click on 2250 left it, so on this page 2253 did not
        ' move it.
        Assert.Equal(nErste, CInt(Eingabe.ID_Daten))
    End Sub

    <Fact>
    Public Sub Hauptfenster_BeendetBeimFreigebenSeineZeitgeber()
        ' a disposed window must not go on checking its closed database (its timer fired in later tests)
        Dim Zweites As New GestartetesProgramm()
        ' A second program is used so that disposing it leaves the class fixture running. The
        ' timer is a private property read through reflection.
        Dim Uhr = DirectCast(GetType(Global.MultiBaseCS.frmRibbon).GetProperty("_Timer_Connect_Database", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Zweites.Hauptfenster), Timer)
        Assert.True(Uhr.Enabled)
        Zweites.Dispose()
        ' Dispose closes the connection and disposes the window. The timer reference taken before
        ' must now report Enabled as False.
        Assert.False(Uhr.Enabled)
    End Sub

    <Fact>
    Public Sub Modulauswahl_EinAusgeschlossenesModulVerliertNurSeinenKnopf()
        ' The ribbon is read from a private field and called late-bound.
        Dim Ribbon As Object = P.Feld("_Ribbon")
        Dim Admin = P.Hauptfenster.Application.Optionen.AdminSettings
        ' Briefe is the control button: it must stay visible while the other two modules are
        ' excluded.
        Assert.True(CBool(Ribbon.ButtonIsVisible(eMenus.Briefe)))
        Admin.ExcludeModul_BilderUndDokumente = True
        Admin.ExcludeModul_Korrekturliste = True
        Try
            P.Rufe("RefreshButtons")
            Assert.False(CBool(Ribbon.ButtonIsVisible(eMenus.BilderUndDokumente)))
            Assert.False(CBool(Ribbon.ButtonIsVisible(eMenus.Korrekturliste)))
            Assert.True(CBool(Ribbon.ButtonIsVisible(eMenus.Briefe)))
        Finally
            ' The admin settings belong to the shared program, so Finally restores them and
            ' refreshes the buttons for the tests that follow.
            Admin.ExcludeModul_BilderUndDokumente = False
            Admin.ExcludeModul_Korrekturliste = False
            P.Rufe("RefreshButtons")
        End Try
    End Sub

End Class
