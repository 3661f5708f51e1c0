Imports System.IO
Imports System.Reflection
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports Xunit

''' <summary>Analyses, data check, FFH monitoring, Wolf monitoring, fish register and extensions.</summary>
Public Class AuswertungTests
    Implements IClassFixture(Of GestartetesProgramm)

    ''' <summary>
    ''' xUnit shares one fixture instance among all tests of this class, so one started program and
    ''' its database serve every test. The assertions therefore find their rows by a year, species
    ''' ID or GUID that the test itself created, or they compute the expected count from the
    ''' database, rather than counting whole tables.
    ''' </summary>
    Private ReadOnly P As GestartetesProgramm

    ''' <summary>
    ''' xUnit passes the class fixture in through this constructor, and the test class only keeps
    ''' it.
    ''' </summary>
    Public Sub New(Programm As GestartetesProgramm)
        P = Programm
    End Sub

    Private ReadOnly Property App As clsApplication
        Get
            ' Database access, options and the NetObjects helpers used below are all reached
            ' through the application object of the running main window.
            Return P.Hauptfenster.Application
        End Get
    End Property

    Private Sub Sql(Text As String, ParamArray Werte As Object())
        ' Value i is bound to the parameter "@p" & i, so the statement text must name its
        ' parameters @p0, @p1 and so on, in argument order. For example, Sql("… VALUES (@p0,
        ' @p1)", G, Name) binds @p0 to G and @p1 to Name. The values are passed as parameters and
        ' are not pasted into the SQL text.
        App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, Text,
            Werte.Select(Function(w, i) New KeyValuePair(Of String, Object)("@p" & i, w)).ToDictionary(Function(k) k.Key, Function(k) k.Value))
    End Sub

    Private Function Wert(Text As String, ParamArray Werte As Object()) As Object
        ' Unlike Sql, this method pastes the values into the text with String.Format, so the text
        ' uses {0}-style placeholders and string values must carry their own quotes, as in '{0}'.
        ' It returns the first column of the first row, or Nothing when the query returns no rows,
        ' and callers convert the result with CLng, CInt or CStr.
        Return App.Database.GetDataset(String.Format(Text, Werte)).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r(0)).FirstOrDefault()
    End Function

    Private Function Seite() As eModule
        ' Reads the ribbon form's non-public NavBarControlEx property by reflection and returns
        ' its SelectedPage. Tests compare this page with an eModule value to check that a click or
        ' a ShowAddIn call switched to the expected module.
        Return CType(GetType(Global.MultiBaseCS.frmRibbon).GetProperty("NavBarControlEx", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(P.Hauptfenster), Global.MultiBaseCS.DevEx.NavBar).SelectedPage
    End Function

    Private Function Beobachtung(ID_Art As Integer, Datum As Date, Anzahl As Integer, Optional ID_AddIn As Integer = 0, Optional GUID_Ort As String = Nothing, Optional Papierkorb As Integer = 0) As String
        ' Writes an observation straight into tblDaten without going through the user interface.
        ' Jahr is stored next to Datum and is taken from Datum.Year. ID_AddIn defaults to 0, and
        ' Papierkorb = 1 sets Flag_Deleted. The returned GUID lets the assertions find the row.
        Dim G = NeueGUID()
        ' If(GUID_Ort, CObj(DBNull.Value)) turns a missing place into DBNull, so the column gets
        ' NULL. The CObj gives both branches the type Object.
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Art, Datum, Jahr, Anzahl, ID_AddIn, GUID_Ort, Flag_Deleted) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)",
            G, ID_Art, Datum, Datum.Year, Anzahl, ID_AddIn, If(GUID_Ort, CObj(DBNull.Value)), Papierkorb)
        Return G
    End Function

    Private Function Ort(Name As String) As String
        ' Creates a place that has only a name. The returned GUID_Ort is what observations,
        ' ratings and the FFH tests refer to.
        Dim G = NeueGUID()
        Sql("INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung) VALUES (@p0, @p1)", G, Name)
        Return G
    End Function

    ''' <summary>The rows a module shows (its grid's table).</summary>
    Private Shared Function Tabelle(Modul As Object) As DataTable
        ' The runtime type is searched, so this works on any module object that has a non-public
        ' instance property named "Daten".
        Return CType(Modul.GetType().GetProperty("Daten", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Modul), DataTable)
    End Function

    ''' <summary>The record a record module shows.</summary>
    Private Shared Function Aktuell(Modul As Object) As DataRow
        Return CType(Modul.GetType().GetProperty("Aktuell", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Modul), DataRow)
    End Function

    ''' <summary>Enters values cell by cell into a row of a grid, as typed or chosen (a drop-down takes the name).</summary>
    Private Shared Sub Eintragen(Grid As DataGridView, Zeile As DataGridViewRow, ParamArray Zellen() As Tuple(Of String, String))
        For Each Zelle In Zellen
            ' BeginEdit and EditingControl act on the current cell, so each target cell must be
            ' made current before it can be edited.
            Grid.CurrentCell = Zeile.Cells(Zelle.Item1)
            Grid.BeginEdit(True)
            ' Writing the editing control's Text imitates typing. EndEdit then commits the value
            ' through the grid's own parsing, so a drop-down column receives a display name. For
            ' example, the fish-register test enters "Bachforelle" and later expects ID_Art 201 in
            ' the database.
            Grid.EditingControl.Text = Zelle.Item2
            Grid.EndEdit()
        Next
    End Sub

    Private Shared Function Feld(Of T)(Objekt As Object, Name As String) As T
        ' Reads a non-public instance field by name. The caller chooses T; with T = Object, the
        ' result can be used late-bound, as with WaehleID below.
        Return CType(Objekt.GetType().GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Objekt), T)
    End Function

    ''' <summary>The analysis assistant: data source "Ganze Datenbank", OK.</summary>
    Private Shared Sub GanzeDatenbank(Dialog As Form)
        ' The data-source list is found by its contents, not by a control name: it is the first
        ' ListBox whose items include "Ganze Datenbank".
        Dim Quelle = Alle(Of ListBox)(Dialog).First(Function(l) l.Items.Contains("Ganze Datenbank"))
        Quelle.SelectedItem = "Ganze Datenbank"
        ' Setting DialogResult on the modal assistant closes it with OK, so any other choice in
        ' the dialog must be made before this method runs.
        Dialog.DialogResult = DialogResult.OK
    End Sub

    Private Function Auswertung(Id As Integer) As DataTable
        ' The assistant is answered while the ribbon click with this ID is being handled.
        ' Afterwards the analysis module holds the result, and its grid table is returned.
        MitDialogen(Sub() P.Klicke(Id), AddressOf GanzeDatenbank)
        Return Tabelle(P.Rufe("get__Auswertungen"))
    End Function

    <Fact>
    Public Sub Auswertung_FundeProJahr_ZaehltBeobachtungenUndIndividuen()
        ' Three observations in 1971 with 2, 3 and 4 individuals on 2, 3 and 4 May. The expected
        ' row therefore has 3 observations, 2+3+4 = 9 individuals, a first find on 2 May and a
        ' last find on 4 May.
        For Each A In {2, 3, 4}
            Beobachtung(101, New Date(1971, 5, A), A)
        Next
        Dim Einzeln = Beobachtung(102, New Date(1972, 6, 1), 7)

        Dim Dt = Auswertung(6003) ' Funde pro Jahr
        Dim J1971 = Dt.Select("Jahr = '1971'").Single()
        Assert.Equal(3, CInt(J1971("Beobachtungen")))
        ' The count of individuals is compared as a Long.
        Assert.Equal(9L, CLng(J1971("Individuen")))
        Assert.Equal(New Date(1971, 5, 2), CDate(J1971("ErsterFund")))
        Assert.Equal(New Date(1971, 5, 4), CDate(J1971("LetzterFund")))
        Assert.Equal(Einzeln, CStr(Dt.Select("Jahr = '1972'").Single()("_Daten")))
        Assert.Equal(eModule.Auswertungen, Seite())
        ' HeaderText is looked up with both Public and NonPublic flags, so the property is found
        ' whatever its visibility. The header is expected to name the analysis.
        Assert.Contains("Funde_pro_Jahr", CStr(GetType(Global.MultiBaseCS.frmRibbon).GetProperty("HeaderText", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(P.Hauptfenster)))

        ' the observations behind a row, shown in the list
        Dim Analyse As Object = P.Rufe("get__Auswertungen")
        Dim Raster = CType(Analyse.GetType().GetProperty("Grid", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Analyse), DataGridView)
        ' Clearing the selection first makes the 1971 row the only selected row when the
        ' context-menu command runs.
        Raster.ClearSelection()
        Raster.Rows.Cast(Of DataGridViewRow).Single(Function(z) CStr(z.Cells("Jahr").Value) = "1971").Selected = True
        ' "Beobachtungen anzeigen" is expected to switch to the list page and to filter it to the
        ' observations behind the selected row.
        Raster.ContextMenuStrip.Items.Cast(Of ToolStripItem).Single(Function(i) i.Text = "Beobachtungen anzeigen").PerformClick()
        Assert.Equal(eModule.Datensaetze_Kategorien, Seite())
        ' The three filter items are the three 1971 observations from the start of this test.
        Assert.Equal(3, CInt(CType(P.Rufe("get__Liste"), Object).FilterItems.Count))
    End Sub

    <Fact>
    Public Sub Auswertung_GruppierteArtenliste_NenntDieArt_UndZaehltDenPapierkorbNicht()
        Beobachtung(104, New Date(1977, 4, 1), 2)
        ' Ten individuals in the recycle bin. The analysis must leave them out of both the count
        ' and the list of GUIDs.
        Dim Geloescht = Beobachtung(104, New Date(1977, 4, 2), 10, Papierkorb:=1)
        Dim Zauneidechse = Auswertung(6002).Select("Art = 'Zauneidechse'").Single() ' Gruppierte Artenliste
        ' The expected count comes from the database and not from a constant, because other tests
        ' in the shared fixture also store observations of species 104.
        Assert.Equal(CLng(Wert("SELECT COUNT(*) FROM tblDaten WHERE ID_Art = 104 AND Flag_Deleted = 0")), CLng(Zauneidechse("Beobachtungen")))
        Assert.DoesNotContain(Geloescht, CStr(Zauneidechse("_Daten")))
    End Sub

    <Fact>
    Public Sub Auswertung_Phaenogramm_TeiltNachMonatDekadeUndPentade()
        ' 5 March and 31 March fall into the same month but into different decades, while 1
        ' November is a different month.
        Dim Anfang = Beobachtung(103, New Date(1973, 3, 5), 1)
        Dim Ende = Beobachtung(103, New Date(1973, 3, 31), 1)
        Dim November = Beobachtung(103, New Date(1973, 11, 1), 1)
        ' Finds the one result row whose _Daten list contains the given GUID. Single fails if the
        ' GUID appears in no row or in more than one.
        Dim Zeile = Function(Dt As DataTable, Guid As String) Dt.Rows.Cast(Of DataRow).Single(Function(r) CStr(r("_Daten")).Contains(Guid))

        Dim Monate = Auswertung(6008)
        Assert.Equal("03", CStr(Zeile(Monate, Anfang)("Monat")))
        ' Assert.Same compares row references, so both March observations must be aggregated into
        ' the very same DataRow.
        Assert.Same(Zeile(Monate, Anfang), Zeile(Monate, Ende))
        Assert.Equal("11", CStr(Zeile(Monate, November)("Monat")))

        ' decades: day 1-10, 11-20, 21 to the month's end (the 31st is still the third)
        Dim Dekaden = Auswertung(6009)
        Assert.Equal("03/1", CStr(Zeile(Dekaden, Anfang)("Dekade")))
        Assert.Equal("03/3", CStr(Zeile(Dekaden, Ende)("Dekade")))

        ' pentads count 5-day steps from 1 January: 5 March 1973 is day 64, pentad 13
        Dim Pentaden = Auswertung(6010)
        ' 1973 is not a leap year: 31 days of January plus 28 days of February plus 5 gives day
        ' 64, and the fifth day of each 5-day step, counted from 1 January, closes a pentad.
        Assert.Equal("13", CStr(Zeile(Pentaden, Anfang)("Pentade")))
    End Sub

    <Fact>
    Public Sub BatBaseAuswertung_ZaehltNurDieFledermausdaten()
        ' Two bat records with 5 and 2 individuals, plus a third record with no add-in. The
        ' expected bat row shows 2 observations and 5+2 = 7 individuals.
        Dim Fledermaus = Beobachtung(101, New Date(1976, 8, 1), 5, CInt(eAddInType.BatBase))
        Beobachtung(101, New Date(1976, 8, 2), 2, CInt(eAddInType.BatBase))
        Beobachtung(101, New Date(1976, 8, 3), 9) ' no bat record

        ' In this assistant, an analysis is chosen from a second list as well as a data source.
        MitDialogen(Sub() P.Klicke(6001), ' BatBase-Auswertungen: the assistant offers the bat analyses
                    Sub(Dialog)
                        ' The analysis is selected before GanzeDatenbank runs, because setting
                        ' DialogResult there closes the dialog.
                        Alle(Of ListBox)(Dialog).First(Function(l) l.Items.Contains("Funde_pro_Jahr")).SelectedItem = "Funde_pro_Jahr"
                        GanzeDatenbank(Dialog)
                    End Sub)
        Dim J1976 = Tabelle(P.Rufe("get__Auswertungen")).Select("Jahr = '1976'").Single()
        Assert.Equal(2, CInt(J1976("Beobachtungen")))
        Assert.Equal(7L, CLng(J1976("Individuen")))
        Assert.Contains(Fledermaus, CStr(J1976("_Daten")))
    End Sub

    <Fact>
    Public Sub Datenpruefung_FindetFehlerInDerOffenenDatenbankUndInEinerDatei()
        ' The date lies 30 days in the future and the count is negative. The three expected
        ' findings are Anzahl, Art and Datum, sorted alphabetically for the comparison.
        Dim Fehlerhaft = Beobachtung(99999, Date.Today.AddDays(30), -2)
        Dim Gut = Beobachtung(101, New Date(2020, 1, 1), 1)

        P.Klicke(6061) ' Beobachtungen prüfen (unattended: the whole database)
        Dim Analyse As Object = P.Rufe("get__Auswertungen")
        ' ErrorsTable is reached late-bound. It holds one row per finding, and Pruefung names the
        ' check that failed.
        Dim Befunde = CType(Analyse.ErrorsTable, DataTable).Select("GUID_Daten = '" & Fehlerhaft & "'").Select(Function(r) CStr(r("Pruefung"))).OrderBy(Function(s) s).ToList()
        Assert.Equal({"Anzahl", "Art", "Datum"}, Befunde)
        Assert.Empty(CType(Analyse.ErrorsTable, DataTable).Select("GUID_Daten = '" & Gut & "'"))
        ' NumRows must agree with the number of finding rows.
        Assert.Equal(CType(Analyse.ErrorsTable, DataTable).Rows.Count, CInt(Analyse.NumRows))
        Assert.Equal("Beobachtungen prüfen: Gesamte Datenbank", CStr(Analyse.Title))

        ' another database file, chosen in the file dialog
        Dim Kopie = Path.Combine(Path.GetTempPath(), "MultiBaseCS_Pruefung_" & Guid.NewGuid.ToString("N") & ".mbs")
        File.Copy(P.Datei, Kopie)
        Sql("DELETE FROM tblDaten WHERE GUID_Daten = @p0", Fehlerhaft)
        Try
            ' With unattended mode off, the file dialog is shown and answered by Dateidialog. The
            ' Finally block turns the mode back on and deletes the copy, even if the click throws.
            App.TestLaufUnbeaufsichtigt = False
            MitDialogen(Sub() P.Klicke(9513), Dateidialog(Kopie))
        Finally
            App.TestLaufUnbeaufsichtigt = True
            File.Delete(Kopie)
        End Try
        ' Three findings, as in the open database at the start of the test, but now read from the
        ' file.
        Assert.Equal(3, CType(Analyse.ErrorsTable, DataTable).Select("GUID_Daten = '" & Fehlerhaft & "'").Length)
        Assert.Equal("Datenbank prüfen: Dateiname: " & Path.GetFileName(Kopie), CStr(Analyse.Title))
    End Sub

    <Fact>
    Public Sub Datenpruefung_PrueftDenPapierkorbNicht()
        ' The same faults as the record at the start of the previous test, but the record is in
        ' the recycle bin, so the check must report nothing for it.
        Dim Geloescht = Beobachtung(99998, Date.Today.AddDays(30), -2, Papierkorb:=1)
        P.Klicke(6061) ' Beobachtungen prüfen
        Assert.Empty(CType(CObj(P.Rufe("get__Auswertungen")).ErrorsTable, DataTable).Select("GUID_Daten = '" & Geloescht & "'"))
    End Sub

    <Fact>
    Public Sub FFH_Bewertung_WirdGespeichertUndWiederGezeigt_UndAusgewertet()
        Dim UG = Ort("FFH-Gebiet Moorwiese")
        ' Opens FFH monitoring, then the habitat-type view, then its ratings page.
        P.Klicke(eMenus.FFH_Monitoring)
        P.Klicke(9610) ' Lebensraumtypen (GA)
        P.Klicke(9621) ' Bewertungen
        Dim FFH As Object = P.Rufe("get__FFHMonitoring")
        Dim ID_LRT As Integer, Titel As String = "", IsLRT As Boolean
        ' Called late-bound with ByRef arguments. The call returns whether a rating context exists
        ' and fills in whether it concerns a habitat type, its ID and its title.
        Assert.True(FFH.BewertungsverlaufKontext(IsLRT, ID_LRT, Titel))
        Assert.True(IsLRT)

        Dim Dt = CType(Feld(Of DataGridView)(FFH, "_Bewertungen").DataSource, DataTable)
        Dim R = Dt.NewRow()
        R("GUID_Ort") = UG : R("Jahr") = 2019 : R("Bewertung") = 2
        Dt.Rows.Add(R)
        P.Klicke(9604) ' speichern
        Assert.Equal(2L, CLng(Wert("SELECT Bewertung FROM tblFFHBewertungen WHERE GUID_Ort = '{0}' AND ID_LRT = {1} AND Jahr = 2019", UG, ID_LRT)))

        P.Klicke(9620) : P.Klicke(9621) ' another page and back: loaded again from the database
        ' The grid's DataSource is read again after the reload instead of reusing Dt.
        Dt = CType(Feld(Of DataGridView)(FFH, "_Bewertungen").DataSource, DataTable)
        Assert.Equal(2, CInt(Dt.Select("GUID_Ort = '" & UG & "' AND Jahr = 2019").Single()("Bewertung")))

        ' the rating course of the habitat type in the analysis: grade 2 is "B"
        P.Klicke(6130)
        Dim Verlauf = Tabelle(P.Rufe("get__Auswertungen"))
        ' The course-of-ratings analysis has one column per year and one row per site (_Orte holds
        ' the site GUID). Grade 2 reads as "B" there.
        Assert.Equal("B", CStr(Verlauf.Select("_Orte = '" & UG & "'").Single()("2019")))

        ' the study areas on the web map, one layer per grade
        P.Klicke(eMenus.FFH_Monitoring)
        P.Klicke(9626)
        Assert.Equal(eModule.WebTileKarte, Seite())
        ' The web map keeps one item list per grade, named with the grade number. A site graded 2
        ' belongs in "FFH-UG-2", and GUIDs are compared without regard to case.
        Assert.Contains(UG, App.NetObjects.ListOfItems.GetItems("FFH-UG-2"), StringComparer.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub FFH_Arten_ErsteBewertungUndVerlaufMitABC()
        P.Klicke(eMenus.FFH_Monitoring)
        P.Klicke(9609) ' Arten (EHZ)
        P.Klicke(9621)
        Dim FFH As Object = P.Rufe("get__FFHMonitoring")
        ' a species of the FFH species groups is offered before it has any rating
        Feld(Of Object)(FFH, "_Arten").WaehleID(103)
        Dim ID_Art As Integer, Titel As String = "", IsLRT As Boolean
        Assert.True(FFH.BewertungsverlaufKontext(IsLRT, ID_Art, Titel))
        Assert.Equal(103, ID_Art)
        Assert.Equal("Kammmolch", Titel)

        Dim UG = Ort("Kammmolch-Teich")
        Dim Dt = CType(Feld(Of DataGridView)(FFH, "_Bewertungen").DataSource, DataTable)
        For Each Paar In {({2015, 1}), ({2016, 3}), ({2017, 5})}
            Dim R = Dt.NewRow()
            R("GUID_Ort") = UG : R("Jahr") = Paar(0) : R("Bewertung") = Paar(1)
            Dt.Rows.Add(R)
        Next
        P.Klicke(9604)

        ' the page's context menu mirrored into the ribbon: a new observation of the species at a rated site
        P.Rufe("Monitoring_AddBeobachtung_GetItemData", Nothing, EventArgs.Empty)
        Dim Menue = CType(P.Rufe("get__MainRibbon"), Global.MultiBaseCS.clsMainRibbon).Monitoring_AddBeobachtung
        ' The caption is "Beobachtung an " followed by the site name. Clicking it must store
        ' exactly one observation of species 103 at that site.
        Menue.ItemLinks.Cast(Of DevExpress.XtraBars.BarItemLink).Single(Function(l) l.Item.Caption = "Beobachtung an Kammmolch-Teich").Item.PerformClick()
        Assert.Equal(1L, CLng(Wert("SELECT COUNT(*) FROM tblDaten WHERE ID_Art = 103 AND GUID_Ort = '{0}'", UG)))
        ' the observations read the site by name, the summary the grade as A to C
        P.Klicke(eMenus.FFH_Monitoring)
        P.Klicke(9620)
        ' FormattedValue shows the site's name, while the cell's value is its GUID.
        Assert.Contains("Kammmolch-Teich", Feld(Of DataGridView)(FFH, "_Beobachtungen").Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("GUID_Ort").FormattedValue)))
        P.Klicke(9623)
        ' At least one cell of the summary must show the letter A.
        Assert.Contains("A", Feld(Of DataGridView)(FFH, "_Uebersicht").Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Bewertung").FormattedValue)))

        ' grades 1..3 are A..C; anything else is left blank
        P.Klicke(6100)
        Dim Verlauf = Tabelle(P.Rufe("get__Auswertungen")).Select("_Orte = '" & UG & "'").Single()
        Assert.Equal("Kammmolch", CStr(Verlauf("Art")))
        ' 1 → A, 3 → C, and 5 → empty.
        Assert.Equal({"A", "C", ""}, {"2015", "2016", "2017"}.Select(Function(j) CStr(Verlauf(j))).ToArray())
    End Sub

    <Fact>
    Public Sub FFH_ArtWiederGewaehlt_ZeigtJedeGespeicherteBewertung()
        P.Klicke(eMenus.FFH_Monitoring)
        P.Klicke(9609) ' Arten (EHZ)
        P.Klicke(9621)
        Dim FFH As Object = P.Rufe("get__FFHMonitoring")
        Dim Arten = Feld(Of Object)(FFH, "_Arten")
        Dim UG = Ort("Otterbach")
        ' Species 304 has no stored rating yet, so the ratings grid starts with only its row for a
        ' new entry.
        Arten.WaehleID(304) ' Fischotter, not yet rated
        Dim Grid = Feld(Of DataGridView)(FFH, "_Bewertungen")
        For Each Jahr In {2022, 2023}
            ' into the grid's last row, the one for a new rating
            Eintragen(Grid, Grid.Rows(Grid.Rows.Count - 1), Tuple.Create("GUID_Ort", "Otterbach"), Tuple.Create("Jahr", CStr(Jahr)), Tuple.Create("Bewertung", If(Jahr = 2022, "A", "B")))
        Next
        P.Klicke(9604) ' speichern
        ' The subquery sorts by year so the concatenation reads in year order. "2022:1 2023:2"
        ' shows that A was stored as 1 and B as 2.
        Assert.Equal("2022:1 2023:2", CStr(Wert("SELECT group_concat(Jahr || ':' || Bewertung, ' ') FROM (SELECT * FROM tblFFHBewertungen WHERE ID_Art = 304 ORDER BY Jahr)")))
        ' another species and back: both stored ratings are shown
        Arten.WaehleID(302) : Arten.WaehleID(304)
        Dim Gezeigt = Feld(Of DataGridView)(FFH, "_Bewertungen").Rows.Cast(Of DataGridViewRow).Where(Function(z) UG.Equals(z.Cells("GUID_Ort").Value))
        Assert.Equal({"Otterbach A", "Otterbach B"}, Gezeigt.Select(Function(z) z.Cells("GUID_Ort").FormattedValue & " " & z.Cells("Bewertung").FormattedValue).ToArray())
        ' the XML export holds the stored ratings, not the blank row for a new one
        Dim Xml = IO.Path.Combine(IO.Path.GetTempPath(), NeueGUID() & ".xml")
        ' The export writes to a temporary file chosen in the file dialog. The file is read back
        ' and deleted, and exactly two rows must remain.
        MitDialogen(Sub() P.Klicke(9613), Dateidialog(Xml))
        Dim Gelesen As New DataSet : Gelesen.ReadXml(Xml) : IO.File.Delete(Xml)
        Assert.Equal(2, Gelesen.Tables(0).Rows.Count)
    End Sub

    <Fact>
    Public Sub Diagramm_ReihenFarbeUndSichtbarkeitAusDemMenueband()
        ' Creates data for the Funde-pro-Jahr analysis, whose chart is expected to have two
        ' series.
        Beobachtung(105, New Date(1975, 8, 1), 40)
        Auswertung(6003)
        Dim Analyse As Object = P.Rufe("get__Auswertungen")
        Dim Menueband = CType(P.Rufe("get__MainRibbon"), Global.MultiBaseCS.clsMainRibbon)
        Assert.True(CBool(Analyse.HasChart))
        Assert.Equal({"Datenreihe 1", "Datenreihe 2"}, CType(Menueband.Auswertung_ChartSeriesCombo.Edit, DevExpress.XtraEditors.Repository.RepositoryItemComboBox).Items.Cast(Of Object).Select(Function(o) CStr(o)).ToArray())

        ' the bar colour goes to the series chosen (the last one, "Individuen") and the chart draws it
        Menueband.Auswertung_Balkenfarbe.EditValue = Color.FromArgb(255, 0, 0)
        Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb(), App.Optionen.ChartSettings.BarColor(1).ToArgb())
        Dim Diagramm = Feld(Of Panel)(Analyse, "_Diagramm")
        ' Renders the chart panel into a bitmap and scans every pixel for exact pure red. The
        ' Using block disposes of the bitmap.
        Dim Rot = Function()
                      Using Bild As New Bitmap(Diagramm.Width, Diagramm.Height)
                          Diagramm.DrawToBitmap(Bild, New Rectangle(0, 0, Bild.Width, Bild.Height))
                          Return Enumerable.Range(0, Bild.Width).Any(Function(x) Enumerable.Range(0, Bild.Height).Any(Function(y) Bild.GetPixel(x, y).ToArgb() = Color.FromArgb(255, 0, 0).ToArgb()))
                      End Using
                  End Function
        Assert.True(Rot())
        ' After series 1 is hidden, no pure red may remain in the drawing.
        P.Klicke(6053) ' Datenreihe ein-/ausblenden
        Assert.False(CBool(Analyse.ChartSeriesVisible(1)))
        Assert.False(Rot())
    End Sub

    <Fact>
    Public Sub FFH_BewertungOhneOrt_WirdNichtGespeichert_UndVerworfen()
        P.Klicke(eMenus.FFH_Monitoring)
        P.Klicke(9610)
        P.Klicke(9621)
        Dim FFH As Object = P.Rufe("get__FFHMonitoring")
        ' The number of ratings before the test is stored, so the assertion does not depend on
        ' rows from other tests.
        Dim Vorher = CLng(Wert("SELECT COUNT(*) FROM tblFFHBewertungen"))
        Dim Dt = CType(Feld(Of DataGridView)(FFH, "_Bewertungen").DataSource, DataTable)
        Dim R = Dt.NewRow()
        R("Jahr") = 2022 : R("Bewertung") = 1
        Dt.Rows.Add(R)

        ' A rating without GUID_Ort must make the store return False and write nothing.
        Assert.False(CBool(FFH.FFH_Bewertungen_Store()))
        Assert.Equal(Vorher, CLng(Wert("SELECT COUNT(*) FROM tblFFHBewertungen")))
        ' After the changes are discarded, the row without a site is gone, and storing succeeds
        ' again because nothing is pending.
        P.Klicke(9603) ' Änderungen verwerfen
        Assert.Empty(Dt.Select("Jahr = 2022"))
        Assert.True(CBool(FFH.FFH_Bewertungen_Store()))
    End Sub

    <Fact>
    Public Sub Auswertung_UeberDieListe_ZaehltNurDieGefiltertenBeobachtungen()
        Dim G = Beobachtung(104, New Date(1974, 7, 1), 5)
        P.Klicke(eMenus.Eingabe)
        ' The analysis is started from the input list, and the assistant is confirmed without
        ' choosing a data source.
        MitDialogen(Sub() P.Klicke(6003), Sub(Dialog) Dialog.DialogResult = DialogResult.OK) ' Alle Einträge der Liste
        ' Single together with an equality check means that the 1974 row holds only this test's
        ' observation.
        Assert.Equal(G, CStr(Tabelle(P.Rufe("get__Auswertungen")).Select("Jahr = '1974'").Single()("_Daten")))
    End Sub

    <Fact>
    Public Sub Wolf_NeueBeobachtung_WirdGespeichertUndWiederGezeigt()
        P.Klicke(eMenus.MonitoringWolf)
        P.Klicke(eMenuConstants.Beobachtung_Wolf_Eingabe)
        Dim Wolf As Object = P.Rufe("get__MonitoringWolf")
        ' Starting a wolf entry creates a record that exists only in memory (Added) but already
        ' has its GUID_Daten. That GUID is used to find the record after saving.
        Dim Neu = Aktuell(Wolf)
        Assert.Equal(DataRowState.Added, Neu.RowState)
        Neu("Bemerkung") = "Rüde am Waldrand"
        Dim G = CStr(Neu("GUID_Daten"))
        P.Klicke(9041) ' speichern
        ' Saving must tag the record as a wolf record in ID_AddIn.
        Assert.Equal(CLng(eAddInType.Wolf), CLng(Wert("SELECT ID_AddIn FROM tblDaten WHERE GUID_Daten = '{0}'", G)))

        P.Klicke(eMenus.Eingabe)
        ' ShowAddIn is passed a record GUID and an add-in type, and it is expected to switch to
        ' the matching module and show that record.
        P.Rufe("ShowAddIn", G, eAddInType.Wolf)
        Assert.Equal(eModule.MonitoringWolf, Seite())
        Assert.Equal("Rüde am Waldrand", CStr(Aktuell(Wolf)("Bemerkung")))
    End Sub

    <Fact>
    Public Sub Wolf_BeobachtungEinerZweitenArt_LaesstDieErsteInDerListe()
        ' Species 0 and type Fund_Riss, written directly to the database before the module is
        ' opened.
        Dim Erste = Beobachtung(0, Date.Today, 1, eAddInType.Fund_Riss) ' a "Fund Riss" stored in an earlier session
        P.Klicke(eMenus.MonitoringWolf)
        P.Klicke(eMenuConstants.Beobachtung_Lynx_Eingabe)
        Dim Wolf As Object = P.Rufe("get__MonitoringWolf")
        ' Starting an entry of another kind must not drop the earlier record from the module's
        ' table.
        Assert.Contains(Erste, Tabelle(Wolf).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("GUID_Daten"))))
    End Sub

    <Fact>
    Public Sub Fischkataster_NeuesFangprotokoll_WirdGespeichertUndWiederGezeigt()
        Dim Bach = Ort("Mühlbach")
        P.Klicke(eMenus.FischKataster)
        P.Klicke(9336) ' Neues Fangprotokoll
        Dim Fisch As Object = P.Rufe("get__Fischkataster")
        Dim Neu = Aktuell(Fisch)
        Neu("Anzahl") = 12 : Neu("Bemerkung") = "Elektrobefischung"
        Dim G = CStr(Neu("GUID_Daten"))
        ' species and place are chosen by name in the grid; the kind of record reads as its name
        Dim Grid = CType(Fisch.GetType().GetProperty("Grid", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Fisch), DataGridView)
        Eintragen(Grid, Grid.CurrentRow, Tuple.Create("ID_Art", "Bachforelle"), Tuple.Create("GUID_Ort", "Mühlbach"))
        ' The ID_AddIn cell must display the enum description of Fischkataster_DragonFly, not its
        ' number.
        Assert.Equal(GetEnumDescription(eAddInType.Fischkataster_DragonFly), CStr(Grid.CurrentRow.Cells("ID_AddIn").FormattedValue))
        P.Klicke(9323) ' speichern
        Dim Gespeichert = App.Database.GetDataset(String.Format("SELECT Anzahl, ID_Art, GUID_Ort FROM tblDaten WHERE GUID_Daten = '{0}'", G)).Tables(0).Rows(0)
        ' All values are compared as strings: 12 individuals, species 201 for "Bachforelle", and
        ' the GUID of the place "Mühlbach".
        Assert.Equal({"12", "201", Bach}, Gespeichert.ItemArray.Select(Function(v) Convert.ToString(v)).ToArray())

        ' opened from elsewhere it comes back in the fish register
        P.Klicke(eMenus.Eingabe)
        ' The add-in type is read back from the stored record, so the call uses whatever type
        ' saving wrote.
        P.Rufe("ShowAddIn", G, CType(CInt(Wert("SELECT ID_AddIn FROM tblDaten WHERE GUID_Daten = '{0}'", G)), eAddInType))
        Assert.Equal(eModule.Fischkataster, Seite())
        Assert.Equal("Elektrobefischung", CStr(Aktuell(Fisch)("Bemerkung")))
    End Sub

    <Fact>
    Public Sub Erweiterung_Aufnahme_WirdGespeichertUndWiederGezeigt()
        Dim Revier = Ort("Biberrevier Mühlgraben")
        Dim G = Beobachtung(0, New Date(2021, 2, 1), 1, CInt(eAddInType.Biberkartierung), Revier)
        P.Rufe("ShowAddIn", G, eAddInType.Biberkartierung)
        Dim Zusatz As Object = P.Rufe("get__Zusatzmodule")
        Assert.Equal(eModule.Erweiterungen, Seite())
        Assert.Equal(eAddInType.Biberkartierung, CType(Zusatz.AddInType, eAddInType))
        Dim Zeile = Tabelle(Zusatz).Select("GUID_Daten = '" & G & "'").Single()
        Zeile("Bemerkung") = "Damm erneuert"

        P.Klicke(eMenus.Eingabe) ' leaving the module stores the record
        Assert.Equal("Damm erneuert", CStr(Wert("SELECT Bemerkung FROM tblDaten WHERE GUID_Daten = '{0}'", G)))
        ' Opening the record again must show the stored remark.
        P.Rufe("ShowAddIn", G, eAddInType.Biberkartierung)
        Assert.Equal("Damm erneuert", CStr(Tabelle(Zusatz).Select("GUID_Daten = '" & G & "'").Single()("Bemerkung")))
    End Sub

    <Fact>
    Public Sub Erweiterung_QuartierbogenDesGezeigtenQuartiersWirdAlsPdfErstellt()
        Dim Quartier = Ort("Kirchturm Wendelstein")
        ' Two records at the same place in different years. Together with the header, they give
        ' the expected 1 and 3.
        Dim G = Beobachtung(0, New Date(2023, 6, 1), 40, CInt(eAddInType.Biberkartierung), Quartier)
        Beobachtung(0, New Date(2024, 6, 1), 55, CInt(eAddInType.Biberkartierung), Quartier)
        P.Rufe("ShowAddIn", G, eAddInType.Biberkartierung)
        ' The expected file name contains the place GUID without surrounding braces.
        Dim Datei = Path.Combine(Path.GetTempPath(), "Quartierbogen " & Quartier.Trim("{"c, "}"c) & ".pdf")
        Try
            P.Klicke(8613)
            Assert.Equal(Tuple.Create(1, 3), PdfKaesten(Datei)) ' head, then one line per record
        Finally
            File.Delete(Datei)
        End Try
    End Sub

    <Fact>
    Public Sub Biberrevierkarte_ZeigtRevierUndFundpunkte_AusErweiterungUndOrten()
        Dim Revier = Ort("Biberrevier Auenbach")
        ' The polygon ring is closed (its first and last points are equal), and the place also
        ' gets a WGS84 coordinate.
        Sql("UPDATE tblGeometrie SET Geometrie = @p0, xWGS84 = 11.5, yWGS84 = 50.5 WHERE GUID_Ort = @p1", "POLYGON ((11.4 50.4, 11.6 50.4, 11.6 50.6, 11.4 50.4))", Revier)
        Dim G = Beobachtung(0, New Date(2023, 5, 1), 1, CInt(eAddInType.AquaEis), Revier)
        Sql("UPDATE tblDaten SET xWGS84 = 11.5, yWGS84 = 50.45 WHERE GUID_Daten = @p0", G)
        ' The same check is used for both ways of opening the map: the "Orte" layer must hold one
        ' line for the territory and one point for the observation.
        Dim Karte As Action(Of Form) = Sub(Dialog)
                                           Dim Ebene = Alle(Of Global.NORNERIO.MultiBaseCS.Forms.DevEx.MapView)(Dialog).Single().LayerProperties("Orte")
                                           Assert.Equal(1, Ebene.Lines.Count)
                                           Assert.Equal(1, Ebene.Points.Count)
                                           Dialog.DialogResult = DialogResult.OK
                                       End Sub
        P.Rufe("ShowAddIn", G, eAddInType.AquaEis)
        MitDialogen(Sub() P.Klicke(8610), Karte)
        ' «Biberrevierkarte erstellen» of the places: the selected place
        P.Klicke(eMenus.GISCoordinator)
        ' The selected place is set late-bound, and RefreshButtons is called so the ribbon
        ' re-evaluates which buttons are enabled.
        P.Rufe("get__OrteUndGebiete").GUID_SelectedOrt = Revier
        P.Rufe("RefreshButtons") ' a place with a geometry enables the button
        Assert.True(P.Hauptfenster.RibbonControl.Items.First(Function(i) i.Id = 4018).Enabled)
        MitDialogen(Sub() P.Klicke(4018), Karte)
    End Sub

    <Fact>
    Public Sub FFH_ErfassungsbogenDerArtWirdAlsPdfErstellt()
        P.Klicke(eMenus.FFH_Monitoring)
        P.Klicke(9609) ' Arten (EHZ)
        P.Klicke(9621)
        Dim FFH As Object = P.Rufe("get__FFHMonitoring")
        Feld(Of Object)(FFH, "_Arten").WaehleID(103)
        ' The private method Jahr gives the page's year, where 0 means no year is chosen. Ratings
        ' are then written for that year and the year before it, or for 2018 and 2017.
        Dim Jahr = CInt(FFH.GetType().GetMethod("Jahr", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(FFH, Nothing))
        Dim UG = Ort("Molchtümpel")
        For Each J In {If(Jahr > 0, Jahr, 2018), If(Jahr > 0, Jahr, 2018) - 1}
            Sql("INSERT INTO tblFFHBewertungen (GUID_Bewertung, ID_Art, ID_LRT, GUID_Ort, Jahr, Bewertung) VALUES (@p0, 103, 0, @p1, @p2, 2)", NeueGUID(), UG, J)
        Next
        P.Klicke(9620) : P.Klicke(9621) ' loaded again
        ' The site count uses the same year filter as the form. For example, with Jahr = 2020,
        ' only the 2020 ratings count, while with 0, ratings from every year count.
        Dim Orte = CInt(Wert("SELECT COUNT(DISTINCT GUID_Ort) FROM tblFFHBewertungen WHERE ID_Art = 103 AND ID_LRT = 0 AND ({0} = 0 OR Jahr = {0})", Jahr))
        ' The year is part of the file name only when one is chosen.
        Dim Datei = Path.Combine(Path.GetTempPath(), "Erfassungsbogen Art 103" & If(Jahr > 0, " " & Jahr, "") & ".pdf")
        Try
            P.Klicke(9614)
            Assert.Equal(Tuple.Create(1, 1 + Orte), PdfKaesten(Datei)) ' title, then one block per site
        Finally
            File.Delete(Datei)
        End Try
    End Sub

    <Fact>
    Public Sub Erweiterung_KnopfBiber_ZeigtUndSpeichertDieBiberAufnahmen()
        Dim Biber = Beobachtung(0, New Date(2022, 3, 1), 2, CInt(eAddInType.Biber))
        Dim Otter = Beobachtung(0, New Date(2022, 3, 2), 1, CInt(eAddInType.Fischotter))
        P.Klicke(eMenus.Erweiterungen)
        ' The extensions panel is read from the private _NavBarErweiterungen property of the nav
        ' bar. Knopf then fetches its buttons by property name.
        Dim Panel As Object = GetType(Global.MultiBaseCS.DevEx.NavBar).GetProperty("_NavBarErweiterungen", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(P.Rufe("get_NavBarControlEx"))
        Dim Knopf = Function(Name As String) As Object
                        Return Panel.GetType().GetProperty(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Panel)
                    End Function
        ' Clicking the Biber button must show only Biber records, so the otter record must not
        ' appear.
        Knopf("cmdBiber").PerformClick() ' panel -> NavBarControlEx_ErweiterungenAction(cmdBiber)
        Dim Zusatz As Object = P.Rufe("get__Zusatzmodule")
        Assert.Equal(eAddInType.Biber, CType(Zusatz.AddInType, eAddInType))
        Assert.Equal({Biber}, Tabelle(Zusatz).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("GUID_Daten"))).ToArray())
        Tabelle(Zusatz).Rows(0)("Bemerkung") = "Burg besetzt"

        ' Switching to another type must first store the pending remark and then load only that
        ' type's records, moving the checked state to its button.
        P.Rufe("NavBarControlEx_ErweiterungenAction", eMenuConstants.cmdFischotter) ' another type: the change is stored first
        Assert.True(Knopf("cmdFischotter").Checked)
        Assert.Equal({Otter}, Tabelle(Zusatz).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("GUID_Daten"))).ToArray())
        Assert.Equal("Burg besetzt", CStr(Wert("SELECT Bemerkung FROM tblDaten WHERE GUID_Daten = '{0}'", Biber)))
        P.Rufe("NavBarControlEx_ErweiterungenAction", eMenuConstants.cmdBiber)
        Assert.True(Knopf("cmdBiber").Checked)
        ' Switching back to Biber reloads the records, and the stored remark appears again.
        Assert.Equal("Burg besetzt", CStr(Tabelle(Zusatz).Rows(0)("Bemerkung")))
    End Sub

End Class
