Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports Xunit
Imports Menues = MultiBaseCS.clsMainRibbon.eMainFormMenues

''' <summary>
''' The query generator as a user drives it: the module from the ribbon, a query over tblDaten built
''' in the builder dialog, saved in the database and listed in the panel, opened, shared and deleted
''' from the panel, written to and read from a .mbsquery file, exported to .xlsx. The program's own
''' dialogs are answered by a timer that fills and confirms each one as it opens.
''' </summary>
Public Class AbfragegeneratorTests
    Implements IClassFixture(Of GestartetesProgramm)

    ''' <summary>
    ''' The shared fixture. xUnit creates one GestartetesProgramm for all tests of this class and
    ''' hands it to the constructor, so the started program, its database and its windows carry over
    ''' from test to test.
    ''' </summary>
    Private ReadOnly P As GestartetesProgramm

    ''' <summary>
    ''' xUnit builds a new instance of this class for every test, so this runs before each one. It
    ''' reopens the module and makes sure tblDaten has at least two rows, so the row-count asserts
    ''' compare more than an empty result.
    ''' </summary>
    Public Sub New(Programm As GestartetesProgramm)
        P = Programm
        ' the module from the ribbon's module menu, as a user opens it
        P.Klicke(CInt(eMenus.Abfragegenerator))
        ' The loop always adds two rows, not up to two. With 0 rows there are then 2; with 1 row
        ' there are 3. The tests read the count back through AnzahlDaten rather than assuming a
        ' number.
        If CInt(P.Hauptfenster.Application.NetObjects.Access.DCount(P.Hauptfenster.Application.Database.OLEDBConnection, "*", "tblDaten", "", 0, Nothing, True)) < 2 Then
            For i = 1 To 2
                ' Each row gets a fresh braced, upper-case GUID and Anzahl 1 or 2.
                P.Hauptfenster.Application.NetObjects.Access.ExecuteNonQuery(P.Hauptfenster.Application.Database.OLEDBConnection, "INSERT INTO tblDaten (GUID_Daten, Anzahl) VALUES (@p0, @p1)",
                    New Dictionary(Of String, Object) From {{"@p0", "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"}, {"@p1", i}})
            Next
        End If
    End Sub

    ''' <summary>A WithEvents member of the main window (a property over its field).</summary>
    Private Function Mitglied(Name As String) As Object
        ' Reads a non-public instance property by name. If the name matches none, GetProperty
        ' gives Nothing and the call fails with a NullReferenceException, so a renamed member of
        ' frmRibbon breaks every test that uses it.
        Return GetType(Global.MultiBaseCS.frmRibbon).GetProperty(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(P.Hauptfenster)
    End Function

    Private ReadOnly Property Generator As Global.MultiBaseCS.DevEx.ctlAbfragegenerator
        Get
            ' DirectCast throws if the member holds another type, so a wrong control fails loudly
            ' instead of giving Nothing.
            Return DirectCast(Mitglied("_Abfragegenerator"), Global.MultiBaseCS.DevEx.ctlAbfragegenerator)
        End Get
    End Property

    Private ReadOnly Property Panel As Global.MultiBaseCS.NavBarAbfragegenerator
        Get
            ' Asks the navigation bar for the control of the query-generator page and casts it to
            ' the panel type.
            Return DirectCast(DirectCast(Mitglied("NavBarControlEx"), Global.MultiBaseCS.DevEx.NavBar).GetModuleControl(eModule.Abfragegenerator), Global.MultiBaseCS.NavBarAbfragegenerator)
        End Get
    End Property

    Private ReadOnly Property AnzahlDaten As Integer
        Get
            ' Counted afresh on every read, so it includes rows added by the constructor or by
            ' earlier tests.
            Return CInt(P.Hauptfenster.Application.NetObjects.Access.DCount(P.Hauptfenster.Application.Database.OLEDBConnection, "*", "tblDaten", "", 0, Nothing, True))
        End Get
    End Property

#Region "Dialoge bedienen"

    ''' <summary>Clicks the ribbon item; each dialog that opens meanwhile is served by the next handler. A dialog
    ''' without a handler left is cancelled, so the test never waits on one.</summary>
    Private Sub KlickeMitDialogen(Id As Integer, ParamArray Bedienungen As Action(Of Form)())
        ' The handlers are used in the order given. For example, the file export passes the file
        ' dialog first and the confirmation second.
        MitDialogen(Sub() P.Klicke(Id), Bedienungen)
    End Sub

    ''' <summary>The builder dialog: the table tblDaten, all fields, no filter.</summary>
    Private Shared Sub WaehleTblDaten(f As Form)
        ' CheckedListBox derives from ListBox, so the type check excludes it and the table list is
        ' the first plain ListBox. Setting SelectedItem only takes effect if "tblDaten" is among
        ' its items.
        Alle(Of ListBox)(f).First(Function(l) TypeOf l IsNot CheckedListBox).SelectedItem = "tblDaten"
        Knopf(f, "OK")
    End Sub

    ''' <summary>The dialog frmAbfrageSpeichern: title and description.</summary>
    Private Shared Function Benenne(Titel As String, Optional Beschreibung As String = "") As Action(Of Form)
        Return Sub(f)
                   ' Searches all nested controls. Indexing (0) throws if the dialog has no
                   ' control of that name.
                   f.Controls.Find("txtTitel", True)(0).Text = Titel
                   f.Controls.Find("txtBeschreibung", True)(0).Text = Beschreibung
                   ' PerformClick raises the button's Click, so the dialog handles confirmation
                   ' through its own code.
                   DirectCast(f.Controls.Find("btnOK", True)(0), Button).PerformClick()
               End Sub
    End Function

    Private Shared Function Antworte(Text As String) As Action(Of Form)
        ' Knopf receives the caption as given, for example "Ja" for the delete confirmation or
        ' "OK" after the export.
        Return Sub(f) Knopf(f, Text)
    End Function

#End Region

    Private Sub NeueAbfrageUeberTblDaten()
        ' Menues is the alias for clsMainRibbon.eMainFormMenues, a different enum from eMenus used
        ' in the constructor. P.Klicke takes the plain Integer value.
        KlickeMitDialogen(CInt(Menues.AbfrageGeneratorNeueAbfrage), AddressOf WaehleTblDaten)
    End Sub

    Private Function GespeicherteZeilen(Titel As String) As DataTable
        ' Returns every row with that name, so the tests can tell saved (1 row) from renamed or
        ' deleted (0 rows).
        Return P.Hauptfenster.Application.Database.GetDataset("SELECT GUID_Query, Flag_Shared, QueryDefinition FROM tblUserQuerys WHERE QueryName = '" & Titel & "'").Tables(0)
    End Function

    Private Function PanelListe() As List(Of Global.MultiBaseCS.DevEx.clsGespeicherteAbfrage)
        ' Refreshing before reading _Liste makes the list reflect rows written straight into
        ' tblUserQuerys, such as the other user's queries inserted in
        ' Panel_ListetEigeneUndFreigegebeneAbfragen.
        Panel.Aktualisieren()
        Return DirectCast(GetType(Global.MultiBaseCS.NavBarAbfragegenerator).GetField("_Liste", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Panel), List(Of Global.MultiBaseCS.DevEx.clsGespeicherteAbfrage))
    End Function

    ''' <summary>An action of the panel's context menu on the listed query with this title.</summary>
    Private Sub PanelAktion(Aktion As eMenuConstants, Titel As String, ParamArray Bedienungen As Action(Of Form)())
        ' First throws if no listed query has this title, so a query missing from the panel fails
        ' the test here.
        Dim Eintrag = PanelListe().First(Function(a) a.Titel = Titel)
        ' The private Melde method is invoked inside MitDialogen with the action and the entry, so
        ' any dialog the action opens is served or cancelled.
        MitDialogen(Sub() GetType(Global.MultiBaseCS.NavBarAbfragegenerator).GetMethod("Melde", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Panel, {Aktion, Eintrag}), Bedienungen)
    End Sub

    <Fact>
    Public Sub Modul_WirdUeberDasMenuebandGewaehltUndZeigtSeineListe()
        ' Only the constructor's click has happened at this point, so this checks what that click
        ' alone selects.
        Assert.Equal(eModule.Abfragegenerator, CType(Mitglied("NavBarControlEx"), Global.MultiBaseCS.DevEx.NavBar).SelectedPage)
        Assert.NotNull(Generator)
        Assert.NotNull(Panel)
        Assert.StartsWith("Abfragegenerator", CStr(Mitglied("HeaderText")))
    End Sub

    <Fact>
    Public Sub NeueAbfrage_UeberTblDatenZeigtDieZeilenUndIhrSql()
        NeueAbfrageUeberTblDaten()
        Assert.True(Generator.HatErgebnis)
        Assert.Equal(AnzahlDaten, Generator.NumFilteredRows)
        ' The status bar caption starts with "Anzahl Einträge: " and the row count. With 2 rows
        ' that is "Anzahl Einträge: 2".
        Assert.StartsWith("Anzahl Einträge: " & AnzahlDaten, DirectCast(Mitglied("_MainRibbon"), Global.MultiBaseCS.clsMainRibbon).StatusBar_RowNums_Bundesland.Caption)

        ' The SQL view is a toggle: the first click shows it and the second hides it again.
        P.Klicke(CInt(Menues.AbfrageGeneratorAbfrageSQLanzeigen))
        Assert.True(Generator.IsShowSql)
        P.Klicke(CInt(Menues.AbfrageGeneratorAbfrageSQLanzeigen))
        Assert.False(Generator.IsShowSql)
    End Sub

    <Fact>
    Public Sub Speichern_LegtDieAbfrageAnUndDasPanelOeffnetSieWieder()
        NeueAbfrageUeberTblDaten()
        ' The save dialog receives the title and description. The row is then checked in the
        ' database, not in the generator.
        KlickeMitDialogen(CInt(Menues.AbfrageGeneratorAbfrageSpeichern), Benenne("Alle Daten", "Jede Beobachtung"))
        Dim Zeilen = GespeicherteZeilen("Alle Daten")
        Assert.Equal(1, Zeilen.Rows.Count)
        Assert.Contains("tblDaten", CStr(Zeilen.Rows(0)("QueryDefinition")))

        ' a fresh query, then the saved one from the panel
        NeueAbfrageUeberTblDaten()
        ' A fresh query has an empty title. Only opening from the panel can bring "Alle Daten"
        ' back.
        Assert.Equal("", Generator.Titel)
        PanelAktion(eMenuConstants.Abfrage_NachrichtOeffnen, "Alle Daten")
        Assert.Equal("Alle Daten", Generator.Titel)
        ' The GUIDs are compared ignoring case, since the stored value and the generator's value
        ' may differ in letter case.
        Assert.Equal(CStr(Zeilen.Rows(0)("GUID_Query")), Generator.GUID_Query, StringComparer.OrdinalIgnoreCase)
        Assert.Equal(AnzahlDaten, Generator.NumFilteredRows)
    End Sub

    <Fact>
    Public Sub Panel_ListetEigeneUndFreigegebeneAbfragen()
        NeueAbfrageUeberTblDaten()
        KlickeMitDialogen(CInt(Menues.AbfrageGeneratorAbfrageSpeichern), Benenne("Meine eigene"))
        ' two queries of another user: one shared, one private
        For Each Fremde In {New With {.Titel = "Fremd geteilt", .Geteilt = 1}, New With {.Titel = "Fremd privat", .Geteilt = 0}}
            ' Copies the definition of "Meine eigene" under a new query GUID and a new random
            ' GUID_User, so both rows belong to a user other than the one signed in.
            P.Hauptfenster.Application.NetObjects.Access.ExecuteNonQuery(P.Hauptfenster.Application.Database.OLEDBConnection,
                "INSERT INTO tblUserQuerys (GUID_Query, GUID_User, QueryName, QueryDefinition, Flag_Shared) SELECT @p0, @p1, @p2, QueryDefinition, @p3 FROM tblUserQuerys WHERE QueryName = 'Meine eigene'",
                New Dictionary(Of String, Object) From {{"@p0", "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"}, {"@p1", "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"}, {"@p2", Fremde.Titel}, {"@p3", Fremde.Geteilt}})
        Next

        Dim Liste = PanelListe()
        ' Own queries and other users' shared queries land in different panel groups, named by
        ' these captions.
        Assert.Equal("Meine Abfragen", Liste.Single(Function(a) a.Titel = "Meine eigene").Gruppe)
        Assert.Equal("Für alle freigegeben", Liste.Single(Function(a) a.Titel = "Fremd geteilt").Gruppe)
        ' An unshared query of another user must not appear at all.
        Assert.DoesNotContain(Liste, Function(a) a.Titel = "Fremd privat")
        ' a shared query of another user opens too
        PanelAktion(eMenuConstants.Abfrage_NachrichtOeffnen, "Fremd geteilt")
        Assert.Equal("Fremd geteilt", Generator.Titel)
        Assert.Equal(AnzahlDaten, Generator.NumFilteredRows)
    End Sub

    <Fact>
    Public Sub Eigenschaften_Freigabe_Loeschen_AusDemPanel()
        NeueAbfrageUeberTblDaten()
        KlickeMitDialogen(CInt(Menues.AbfrageGeneratorAbfrageSpeichern), Benenne("Vorläufig"))
        ' The properties dialog both renames and re-describes. After confirming, no row keeps the
        ' old name and the open generator shows the new title.
        PanelAktion(eMenuConstants.Abfrage_NachrichtEigenschaften, "Vorläufig", Benenne("Zum Teilen", "umbenannt"))
        Assert.Equal(0, GespeicherteZeilen("Vorläufig").Rows.Count)
        Assert.Equal("Zum Teilen", Generator.Titel)

        PanelAktion(eMenuConstants.Abfrage_NachrichtFreigabeAendern, "Zum Teilen")
        ' Only "nonzero" is asserted, so any true value the database stores for Flag_Shared
        ' passes.
        Assert.NotEqual(0, CInt(GespeicherteZeilen("Zum Teilen").Rows(0)("Flag_Shared")))

        ' Deleting asks for confirmation first; answering "Ja" lets the row be removed.
        PanelAktion(eMenuConstants.Abfrage_NachrichtLoeschen, "Zum Teilen", Antworte("Ja"))
        Assert.Equal(0, GespeicherteZeilen("Zum Teilen").Rows.Count)
    End Sub

    <Fact>
    Public Sub Datei_WirdGeschriebenUndWiederGelesen()
        ' A new GUID per run keeps the file name unique in the temp folder.
        Dim Pfad = Path.Combine(Path.GetTempPath(), "Abfrage_" & Guid.NewGuid.ToString("N") & ".mbsquery")
        NeueAbfrageUeberTblDaten()
        ' Saving to a file opens two dialogs in turn: the naming dialog and then the file dialog.
        KlickeMitDialogen(CInt(Menues.AbfrageGeneratorAbfrageAlsDateiSpeichern), Benenne("Aus der Datei"), Dateidialog(Pfad))
        ' Checks only the XML root element's local name, so namespaces on it do not matter.
        Assert.Equal("MultiBaseCSAbfrage", XElement.Load(Pfad).Name.LocalName)

        NeueAbfrageUeberTblDaten()
        ' Opening from a file needs just the file dialog. The title and row count then show the
        ' query was rebuilt from the file.
        KlickeMitDialogen(CInt(Menues.AbfrageGeneratorAusDateiOeffnen), Dateidialog(Pfad))
        Assert.Equal("Aus der Datei", Generator.Titel)
        Assert.Equal(AnzahlDaten, Generator.NumFilteredRows)
        ' File.Delete runs only if every assert passed; a failed assert leaves the file in the
        ' temp folder.
        File.Delete(Pfad)
    End Sub

    <Fact>
    Public Sub ExportExcel_SchreibtDieZeilenInEineXlsxDatei()
        Dim Pfad = Path.Combine(Path.GetTempPath(), "Abfrage_" & Guid.NewGuid.ToString("N") & ".xlsx")
        NeueAbfrageUeberTblDaten()
        ' The export opens the file dialog first and then a message answered with "OK".
        KlickeMitDialogen(CInt(Menues.AbfrageGeneratorAbfrageExcelExport), Dateidialog(Pfad), Antworte("OK"))
        Using Mappe As New ClosedXML.Excel.XLWorkbook(Pfad)
            ' the header row and one row a record
            Assert.Equal(AnzahlDaten + 1, Mappe.Worksheet(1).LastRowUsed().RowNumber())
        End Using
        ' As with the query file, the workbook is deleted only after the assert passes.
        File.Delete(Pfad)
    End Sub

End Class
