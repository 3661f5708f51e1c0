Imports System.Reflection
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports Xunit

''' <summary>
''' Drives the running program's observation input and group view as a user would, then checks the
''' database behind them. Ribbon commands go through P.Klicke by menu enum or ribbon id, members of
''' the main form are called by name through P.Rufe, and controls inside the modules are reached
''' through Teil. The helpers set up common starting points: NeueGruppe stores a named group,
''' Ausfuellen fills the mandatory fields, and GespeicherteBeobachtung stores a bird observation.
''' With xUnit's class fixture every test shares one program and one database. Results are therefore
''' checked as differences from counts taken beforehand or by GUIDs made in the test, and ribbon
''' toggles are clicked back.
''' </summary>
Public Class EingabeTests
    Implements IClassFixture(Of GestartetesProgramm)

    ''' <summary>
    ''' The started program, one instance for all tests of this class; rows written by one test stay
    ''' for the next.
    ''' </summary>
    Private ReadOnly P As GestartetesProgramm

    ''' <summary>
    ''' xUnit passes in the class fixture.
    ''' </summary>
    Public Sub New(Programm As GestartetesProgramm)
        P = Programm
    End Sub

    ''' <summary>
    ''' Counts every row of tblDaten (empty criteria). Tests take it before and after an action, so
    ''' one stored observation shows as a difference of one.
    ''' </summary>
    Private Function Anzahl() As Integer
        Dim App = P.Hauptfenster.Application
        Return CInt(App.NetObjects.Access.DCount(App.Database.OLEDBConnection, "*", "tblDaten", "", 0, Nothing, True))
    End Function

    Private Function Zahl(Sql As String, ParamArray Werte() As Object) As Integer
        Dim App = P.Hauptfenster.Application
        Return CInt(App.NetObjects.Access.ExecuteScalar(App.Database.OLEDBConnection, Sql, clsAccess.Parameter(Werte), Nothing))
    End Function

    ''' <summary>A control of a module, by its field name (WithEvents fields by their property).</summary>
    Private Shared Function Teil(Modul As Object, Name As String) As Control
        ' Looks first for a non-public instance field of that name, then for a non-public
        ' property, and last for any nested control with that Name. If none matches, First throws
        ' and the test fails at once.
        Dim f = Modul.GetType().GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance)
        If f IsNot Nothing Then Return CType(f.GetValue(Modul), Control)
        Dim p = Modul.GetType().GetProperty(Name, BindingFlags.NonPublic Or BindingFlags.Instance)
        If p IsNot Nothing Then Return CType(p.GetValue(Modul), Control)
        Return Alle(Of Control)(CType(Modul, Control)).First(Function(c) c.Name = Name) ' a further field, by its column
    End Function

    ''' <summary>A new group stored under this name, on the page Gruppenansicht.</summary>
    Private Function NeueGruppe(Name As String) As Object
        ' Switches to the group module and starts a new group there.
        P.Klicke(clsEnums.eMenus.Gruppen)
        P.Rufe("NavBarControlEx_GruppeAddNew")
        ' get__Gruppe gives the module's group view. A later call of this helper returns that same
        ' view showing the next group, so callers read GUID_Group straight after each call.
        Dim Gruppe As Object = P.Rufe("get__Gruppe")
        Teil(Gruppe, "txtBezeichnung").Text = Name
        ' The fixed date of 1 June 2025 is what Gruppe_BeobachtungTraegtDasDatumDerGruppe later
        ' finds as Jahr = 2025 in the group's observation.
        CType(Teil(Gruppe, "dtpDatum"), DateTimePicker).Value = New Date(2025, 6, 1)
        ' Ribbon command 4503 stores the group, as in the tests below.
        P.Klicke(4503)
        Return Gruppe
    End Function

    ''' <summary>
    ''' The navigation bar's selected page, read late-bound and compared with the eModule values to
    ''' tell which module is showing.
    ''' </summary>
    Private Function Seite() As Integer
        Return CInt(CType(P.Rufe("get_NavBarControlEx"), Object).SelectedPage)
    End Function

    ''' <summary>Species, observer (the last ones listed) and coordinates, as a user enters them.</summary>
    Private Sub Ausfuellen(Eingabe As Object)
        Dim App = P.Hauptfenster.Application
        ' The observer combo needs at least one entry. With none, Eingeben would set SelectedIndex
        ' to -1 and leave the observer empty.
        If Zahl("SELECT COUNT(*) FROM tblBeobachter") = 0 Then
            App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "INSERT INTO tblBeobachter (GUID_Beobachter, Beobachter) VALUES (@p0, @p1)",
                                                  New Dictionary(Of String, Object) From {{"@p0", "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"}, {"@p1", "Max Muster"}})
        End If
        ' Reloads the combos so that rows inserted by SQL, such as the observer above, appear
        ' among their items.
        Eingabe.ReLoadCombos()
        ' For a combo, Eingeben ignores the value passed and takes the last item.
        Eingeben(Eingabe, "cboArt", Nothing)
        Eingeben(Eingabe, "cboBeobachter", Nothing)
        Eingeben(Eingabe, "txtX", "9.73")
        Eingeben(Eingabe, "txtY", "52.37")
    End Sub

    ''' <summary>A new bird observation entered in the input module and stored (2201); returns the input form.</summary>
    Private Function GespeicherteBeobachtung() As Object
        ' Opens the input module and starts a new bird observation, which is then filled and
        ' stored with ribbon command 2201.
        P.Klicke(clsEnums.eMenus.Eingabe)
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        Dim Eingabe As Object = P.Rufe("get__Eingabe")
        Ausfuellen(Eingabe)
        P.Klicke(2201)
        ' A stored observation is no longer new. If storing was refused, the helper fails here
        ' rather than later in the caller.
        Assert.False(CBool(Eingabe.Beobachtung_IsNew))
        Return Eingabe
    End Function

    ''' <summary>Fills a field of the input form as the user does.</summary>
    Private Sub Eingeben(Eingabe As Object, Feld As String, Wert As Object)
        ' A combo box gets its last item selected, whatever Wert holds; an empty combo gets index
        ' -1, that is, no selection. Every other control, numeric ones included, gets CStr(Wert)
        ' as its Text.
        Dim f = Teil(Eingabe, Feld)
        If TypeOf f Is ComboBox Then
            CType(f, ComboBox).SelectedIndex = CType(f, ComboBox).Items.Count - 1
        Else
            CType(f, Control).Text = CStr(Wert)
        End If
    End Sub

    <Fact>
    Public Sub NeueVogelbeobachtung_WirdGespeichertUndDupliziert()
        Dim App = P.Hauptfenster.Application
        ' An extra observer, so the observer combo has an entry at its end for Eingeben to pick.
        App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "INSERT INTO tblBeobachter (GUID_Beobachter, Beobachter) VALUES (@p0, @p1)",
                                              New Dictionary(Of String, Object) From {{"@p0", "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"}, {"@p1", "Erika Muster"}})
        Dim nVorher As Integer = Anzahl()
        P.Klicke(clsEnums.eMenus.Eingabe)

        ' Ctrl+3 / the «Vögel» button of the navigation bar
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        Dim Eingabe = P.Rufe("get__Eingabe")
        ' Reloads the combos so the observer just inserted is listed.
        CType(Eingabe, Object).ReLoadCombos()
        For Each Feld In {"cboArt", "cboBeobachter"}
            Eingeben(Eingabe, Feld, Nothing)
        Next
        Eingeben(Eingabe, "txtX", "9.73")
        Eingeben(Eingabe, "txtY", "52.37")

        P.Klicke(2201) ' Beobachtung speichern
        ' Storing the new observation adds exactly one row.
        Assert.Equal(nVorher + 1, Anzahl())

        P.Klicke(2203) ' Beobachtung duplizieren: the form holds the copy as a new observation
        ' The duplicate exists only in the form, so the count stays the same until 2201 stores it
        ' as a second row.
        Assert.Equal(nVorher + 1, Anzahl())
        P.Klicke(2201)
        Assert.Equal(nVorher + 2, Anzahl())
    End Sub

    <Fact>
    Public Sub Suchfeld_FindetEineBeobachtungNachIDUndGUID()
        Dim App = P.Hauptfenster.Application
        Dim sGUID As String = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
        ' Written directly with SQL, bypassing the input form. Only the GUID is known, so the new
        ' ID_Daten is looked up by it.
        App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "INSERT INTO tblDaten (GUID_Daten, ID_Art, Datum, Anzahl, Flag_Deleted) VALUES (@p0, 1, @p1, 1, 0)",
                                              New Dictionary(Of String, Object) From {{"@p0", sGUID}, {"@p1", New Date(2026, 4, 1)}})
        Dim nID As Integer = CInt(App.Database.DLookup("ID_Daten", "tblDaten", "GUID_Daten = '" & sGUID & "'"))
        P.Klicke(clsEnums.eMenus.Eingabe)
        Dim Eingabe As Object = P.Rufe("get__Eingabe")

        ' The ID is padded with spaces; the search still finds it and loads that observation into
        ' the input form.
        Assert.True(CBool(P.Rufe("SearchData", " " & nID & " ")))
        Assert.Equal(nID, CInt(Eingabe.ID_Daten))
        ' a GUID is found in any spelling: lower case and without braces
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        ' The form holds a new observation before this search, so the next assert passes only if
        ' the GUID search loads the row again.
        Assert.True(CBool(P.Rufe("SearchData", sGUID.Trim("{"c, "}"c).ToLowerInvariant)))
        Assert.Equal(nID, CInt(Eingabe.ID_Daten))
    End Sub

    <Fact>
    Public Sub FehlendePflichtfelder_WerdenNichtGespeichert()
        Dim nVorher As Integer = Anzahl()
        P.Klicke(clsEnums.eMenus.Eingabe)
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        Eingeben(P.Rufe("get__Eingabe"), "txtX", "9.7") ' other than the kept coordinates
        Dim Meldung As String = ""
        ' Storing is refused, and the message names the missing species field «Art».
        Assert.False(CType(P.Rufe("get__Eingabe"), Object).Beobachtung_Store(True, Meldung))
        Assert.Contains("Art", Meldung)
        Assert.Equal(nVorher, Anzahl())
        P.Klicke(2202) ' the input is dropped
    End Sub

    <Fact>
    Public Sub Gruppe_NeueGruppeMitBeobachtungWirdGespeichert()
        P.Klicke(clsEnums.eMenus.Gruppen)
        P.Rufe("NavBarControlEx_GruppeAddNew") ' «Neue Gruppe» of NavBarGruppe, Ctrl+8
        Dim Gruppe As Object = P.Rufe("get__Gruppe")
        Teil(Gruppe, "txtBezeichnung").Text = "Exkursion Moor"
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0) ' an observation inside the group
        ' The observation belongs to the group view's own input form, reached through its _Eingabe
        ' field.
        Ausfuellen(Teil(Gruppe, "_Eingabe"))

        P.Klicke(4503) ' Gruppe speichern
        ' Once stored, the group carries the GUID by which its rows are counted.
        Dim sGruppe As String = CStr(Gruppe.GUID_Group)
        Assert.Equal(1, Zahl("SELECT COUNT(*) FROM tblGruppen WHERE GUID_Group = @p0 AND Bezeichnung = 'Exkursion Moor'", sGruppe))
        Assert.Equal(1, Zahl("SELECT COUNT(*) FROM tblDaten WHERE GUID_Group = @p0", sGruppe))
        ' The group's grid lists the one observation stored with it.
        Assert.Equal(1, CType(Teil(Gruppe, "gridDaten"), DataGridView).Rows.Count)
    End Sub

    <Fact>
    Public Sub Gruppe_OhneBezeichnungWirdIhreBeobachtungNichtVerworfen()
        P.Klicke(clsEnums.eMenus.Gruppen)
        P.Rufe("NavBarControlEx_GruppeAddNew")
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        Dim Gruppe As Object = P.Rufe("get__Gruppe")
        ' The observation is complete; only the group's name is missing.
        Ausfuellen(Teil(Gruppe, "_Eingabe"))
        Dim nVorher As Integer = Anzahl()
        Dim Meldung As String = ""
        ' A group without a name is refused, and the message mentions «Gruppe».
        Assert.False(CBool(Gruppe.Group_Store(False, Meldung)))
        Assert.Contains("Gruppe", Meldung)
        ' leaving the group view is refused, nothing is written
        Assert.False(CBool(P.Rufe("StoreAndSelect_Modul", NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Datensaetze_Kategorien)))
        ' The navigation bar stays on the group view.
        Assert.Equal(CInt(NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Gruppenansicht), Seite())
        Assert.Equal(nVorher, Anzahl())
        ' Once the group is named, storing it also writes the observation kept in its form, adding
        ' one row.
        Teil(Gruppe, "txtBezeichnung").Text = "Nachtrag"
        P.Klicke(4503)
        Assert.Equal(nVorher + 1, Anzahl())
    End Sub

    <Fact>
    Public Sub Gruppe_NeueLeereGruppeWirdOhneRueckfrageVerlassen()
        P.Klicke(clsEnums.eMenus.Gruppen)
        P.Rufe("NavBarControlEx_GruppeAddNew")
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        Dim Gruppe As Object = P.Rufe("get__Gruppe")
        Eingeben(Teil(Gruppe, "_Eingabe"), "txtX", "9.7") ' begun in a group without a name: refused, then started over
        Assert.False(CBool(Gruppe.Group_Store(False, "")))
        P.Rufe("NavBarControlEx_GruppeAddNew") ' a new, empty group
        ' The counts are taken after the refused start, so the checks below show that leaving
        ' writes neither a group nor an observation.
        Dim nGruppen As Integer = Zahl("SELECT COUNT(*) FROM tblGruppen"), nDaten As Integer = Anzahl()
        ' Leaving the new, empty group succeeds without a question and switches to the list
        ' module.
        Assert.True(CBool(P.Rufe("StoreAndSelect_Modul", NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Datensaetze_Kategorien)))
        Assert.Equal(CInt(NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Datensaetze_Kategorien), Seite())
        Assert.Equal(nGruppen, Zahl("SELECT COUNT(*) FROM tblGruppen"))
        Assert.Equal(nDaten, Anzahl())
    End Sub

    <Fact>
    Public Sub Gruppe_NavigationGehtVonGruppeZuGruppe()
        Dim App = P.Hauptfenster.Application
        Dim a = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}", b = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
        ' Two groups with the same name on consecutive days, so that navigating forward from a is
        ' expected to reach b next.
        For Each g In {({a, "1990-01-01"}), ({b, "1990-01-02"})}
            App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "INSERT INTO tblGruppen (GUID_Group, Bezeichnung, Datum) VALUES (@p0, 'Zug', @p1)",
                                                  New Dictionary(Of String, Object) From {{"@p0", g(0)}, {"@p1", Date.Parse(g(1), Globalization.CultureInfo.InvariantCulture)}})
        Next
        P.Klicke(clsEnums.eMenus.Gruppen)
        Dim Gruppe As Object = P.Rufe("get__Gruppe")
        ' Shows group a directly by its GUID before navigating.
        P.Rufe("ShowGroup", a)
        P.Klicke(2252) ' nächste
        Assert.Equal(b, CStr(Gruppe.GUID_Group))
        P.Klicke(2251) ' vorige
        Assert.Equal(a, CStr(Gruppe.GUID_Group))
        P.Klicke(2250) ' erste
        ' The first group need not be a, because earlier tests leave their own groups in the
        ' shared database, so its GUID is read here.
        Dim Erste As String = CStr(Gruppe.GUID_Group)
        P.Klicke(2251) ' before the first: stays
        Assert.Equal(Erste, CStr(Gruppe.GUID_Group))
    End Sub

    <Fact>
    Public Sub Gruppe_UngespeicherteBeobachtungBleibtBeimWechselInIhrerGruppe()
        Dim App = P.Hauptfenster.Application
        Dim Erste = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}", Zweite = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
        ' The two groups are a month apart in 2999, so Zweite is expected as the next group after
        ' Erste.
        For Each g In {({Erste, "Exkursion Teich", "2999-06-01"}), ({Zweite, "Zweite Gruppe", "2999-07-01"})}
            App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "INSERT INTO tblGruppen (GUID_Group, Bezeichnung, Datum) VALUES (@p0, @p1, @p2)",
                                                  New Dictionary(Of String, Object) From {{"@p0", g(0)}, {"@p1", g(1)}, {"@p2", Date.Parse(g(2), Globalization.CultureInfo.InvariantCulture)}})
        Next
        P.Klicke(clsEnums.eMenus.Gruppen)
        Dim Gruppe As Object = P.Rufe("get__Gruppe")
        P.Rufe("ShowGroup", Erste)
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Amphibien_Reptilien), 0, 0) ' a category button
        Dim Eingabe As Object = Teil(Gruppe, "_Eingabe")
        Eingeben(Eingabe, "txtBemerkung", "Laich")
        ' Emptying X leaves a mandatory coordinate missing.
        Eingeben(Eingabe, "txtX", "")
        P.Klicke(2252) ' nächste, with the coordinates missing: asked, the group and the input stay
        Assert.Equal(Erste, CStr(Gruppe.GUID_Group))
        ' The typed remark survives the refused move.
        Assert.Equal("Laich", Teil(Eingabe, "txtBemerkung").Text)
        ' Ausfuellen fills species, observer and coordinates; the remark stays as typed.
        Ausfuellen(Eingabe)
        ' This time the move stores the observation in Erste first and then shows Zweite.
        P.Klicke(2252)
        Assert.Equal(Zweite, CStr(Gruppe.GUID_Group))
        Assert.Equal(1, Zahl("SELECT COUNT(*) FROM tblDaten WHERE GUID_Group = @p0", Erste))
        Assert.Equal(0, Zahl("SELECT COUNT(*) FROM tblDaten WHERE GUID_Group = @p0", Zweite))
        ' another row of the group chosen: the input is stored first, then that row is shown
        P.Klicke(2251)
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Amphibien_Reptilien), 0, 0)
        ' A second observation is begun and filled but not stored.
        Ausfuellen(Eingabe)
        Dim Zeilen = CType(Teil(Gruppe, "gridDaten"), DataGridView)
        Dim Gewaehlt = CStr(Zeilen.Rows(0).Cells("GUID_Daten").Value)
        ' Moving the grid's current cell to row 0 is the user's choice of another row.
        Zeilen.CurrentCell = Zeilen.Rows(0).Cells("Art")
        ' Lets the grid's selection events run before the checks.
        Application.DoEvents()
        ' The pending input was stored by the change of row, giving Erste its second row.
        Assert.Equal(2, Zahl("SELECT COUNT(*) FROM tblDaten WHERE GUID_Group = @p0", Erste))
        Assert.Equal(Gewaehlt, CStr(Eingabe.GUID_Daten))
        ' Exactly one row is selected, and it is the chosen one; Single throws otherwise.
        Assert.Equal(Gewaehlt, CStr(Zeilen.SelectedRows.Cast(Of DataGridViewRow).Single().Cells("GUID_Daten").Value))
    End Sub

    <Fact>
    Public Sub Gruppe_LeereNeueUndDuplizierteGruppeZeigenEineNeueBeobachtungIhrerSelbst()
        Dim Gruppe = NeueGruppe("Mit Beobachtung")
        Dim Erste = CStr(Gruppe.GUID_Group)
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        Dim Eingabe As Object = Teil(Gruppe, "_Eingabe")
        Ausfuellen(Eingabe)
        ' Stores the first group together with its observation.
        P.Klicke(4503)
        ' The second group gets no observation. Leer is the same view, now showing this group.
        Dim Leer = NeueGruppe("Ohne Beobachtung")
        Dim Zweite = CStr(Leer.GUID_Group)
        ' Gruppe is that view as well, so this date change and the store apply to the second
        ' group, «Ohne Beobachtung».
        CType(Teil(Gruppe, "dtpDatum"), DateTimePicker).Value = New Date(2025, 7, 1)
        P.Klicke(4503)
        P.Rufe("ShowGroup", Erste)
        ' Back in the first group, its stored observation is loaded rather than a new one.
        Assert.False(CBool(Eingabe.Beobachtung_IsNew))
        P.Rufe("ShowGroup", Zweite) ' the empty group: a new observation of its own, on its date
        Assert.True(CBool(Eingabe.Beobachtung_IsNew))
        ' The new observation takes the group's date, 1 July 2025, as set above.
        Assert.Equal(New Date(2025, 7, 1), CType(Teil(Eingabe, "dtpDatum"), DateTimePicker).Value.Date)
        Ausfuellen(Eingabe)
        P.Klicke(4503)
        P.Rufe("NavBarControlEx_GruppeAddNew") ' a new group and a copy show no observation of the group before either
        Assert.True(CBool(Eingabe.Beobachtung_IsNew))
        Teil(Gruppe, "txtBezeichnung").Text = "Dritte Gruppe"
        Ausfuellen(Eingabe)
        P.Klicke(4503)
        Dim Dritte = CStr(Gruppe.GUID_Group)
        ' Duplicates the third group, which is shown at this point.
        P.Klicke(Global.MultiBaseCS.clsMainRibbon.eMainFormMenues.GAGruppeDupilizieren)
        Assert.True(CBool(Eingabe.Beobachtung_IsNew))
        Teil(Gruppe, "txtBezeichnung").Text = "Vierte Gruppe"
        Ausfuellen(Eingabe)
        P.Klicke(4503)
        ' Each of the four groups has exactly one observation. Neither the new group nor the
        ' duplicated one took over the third group's row.
        For Each g In {Erste, Zweite, Dritte, CStr(Gruppe.GUID_Group)}
            Assert.Equal(1, Zahl("SELECT COUNT(*) FROM tblDaten WHERE GUID_Group = @p0", g))
        Next
    End Sub

    <Fact>
    Public Sub Datum_EinNeuesDatumWirdGespeichert()
        Dim Gruppe = NeueGruppe("Datumswechsel")
        CType(Teil(Gruppe, "dtpDatum"), DateTimePicker).Value = New Date(2024, 5, 4)
        P.Klicke(4503)
        ' Datum is matched by LIKE on its leading text, so the stored value must begin with the
        ' date written as 2024-05-04.
        Assert.Equal(1, Zahl("SELECT COUNT(*) FROM tblGruppen WHERE GUID_Group = @p0 AND Datum LIKE '2024-05-04%'", CStr(Gruppe.GUID_Group)))
        Dim Eingabe = GespeicherteBeobachtung()
        CType(Teil(Eingabe, "dtpDatum"), DateTimePicker).Value = New Date(2024, 5, 5)
        P.Klicke(2201)
        ' The observation's own change of date is stored too, here to 5 May 2024.
        Assert.Equal(1, Zahl("SELECT COUNT(*) FROM tblDaten WHERE ID_Daten = @p0 AND Datum LIKE '2024-05-05%'", CInt(Eingabe.ID_Daten)))
    End Sub

    <Fact>
    Public Sub Gruppe_FeldAnzahlWirdUeberDasMenuebandAusUndEingeblendet()
        P.Klicke(clsEnums.eMenus.Gruppen)
        ' numAnzahl of the group view's input form, two levels of Teil deep.
        Dim Feld = Teil(Teil(P.Rufe("get__Gruppe"), "_Eingabe"), "numAnzahl")
        ' The click is compared with the option's state before it, so the test holds whichever way
        ' the option starts.
        Dim Vorher As Boolean = P.Hauptfenster.Application.Optionen.ViewControlSettingsGroup.IsAnzahl
        P.Klicke(30128) ' Sichtbarkeit: Anzahl
        Assert.Equal(Not Vorher, Feld.Visible)
        ' The second click restores the option for later tests.
        P.Klicke(30128)
        Assert.Equal(Vorher, Feld.Visible)
    End Sub

    <Fact>
    Public Sub Rueckgaengig_StelltDieGespeichertenWerteWiederHer()
        Dim Eingabe = GespeicherteBeobachtung()
        Dim nID As Integer = CInt(Eingabe.ID_Daten)
        Eingeben(Eingabe, "txtBemerkung", "vertippt")
        P.Klicke(2204) ' Rückgängig
        ' Undo puts back the stored empty remark and keeps the same observation loaded.
        Assert.Equal("", Teil(Eingabe, "txtBemerkung").Text)
        Assert.Equal(nID, CInt(Eingabe.ID_Daten))
        P.Klicke(2201)
        ' The typo never reaches the table, even after storing again.
        Assert.Equal(0, Zahl("SELECT COUNT(*) FROM tblDaten WHERE Bemerkung = 'vertippt'"))
    End Sub

    <Fact>
    Public Sub Schreibschutz_SperrtDieEingabeBisErAufgehobenIst()
        Dim Eingabe = GespeicherteBeobachtung()
        P.Klicke(2226) ' Schreibschutz an
        Assert.True(CBool(Eingabe.IsWriteProtected))
        ' The lock disables the remark box.
        Assert.False(Teil(Eingabe, "txtBemerkung").Enabled)
        Assert.True(Teil(Eingabe, "btnArtFilter").Enabled) ' showing its species stays possible
        ' Text set in code still changes the disabled box; storing must not write it.
        Eingeben(Eingabe, "txtBemerkung", "gesperrt")
        P.Klicke(2201)
        Assert.Equal(0, Zahl("SELECT COUNT(*) FROM tblDaten WHERE Bemerkung = 'gesperrt'"))

        P.Klicke(2226) ' Schreibschutz aus
        Eingeben(Eingabe, "txtBemerkung", "frei")
        P.Klicke(2201)
        ' After unlocking, the same observation stores its new remark.
        Assert.Equal(1, Zahl("SELECT COUNT(*) FROM tblDaten WHERE ID_Daten = @p0 AND Bemerkung = 'frei'", CInt(Eingabe.ID_Daten)))
    End Sub

    <Fact>
    Public Sub ModulWechsel_MitFehlendemPflichtfeldFragtUndBleibt()
        Dim Eingabe = GespeicherteBeobachtung()
        ' Emptying X removes a mandatory coordinate from the stored observation.
        Eingeben(Eingabe, "txtX", "")
        ' «trotzdem fortfahren?» is answered without Yes (unattended): the module stays, the input is kept
        Assert.False(CBool(P.Rufe("StoreAndSelect_Modul", NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Datensaetze_Kategorien)))
        ' The navigation bar stays on the input module.
        Assert.Equal(CInt(NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.EingabeRapidfeuer), Seite())
        ' The emptied coordinate is still in the form.
        Assert.Equal("", Teil(Eingabe, "txtX").Text)
        Eingeben(Eingabe, "txtX", "9.74")
        ' With X filled, the switch succeeds and stores the observation with the new coordinate
        ' 9.74.
        Assert.True(CBool(P.Rufe("StoreAndSelect_Modul", NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Datensaetze_Kategorien)))
        Assert.Equal(1, Zahl("SELECT COUNT(*) FROM tblDaten WHERE ID_Daten = @p0 AND xWGS84 = 9.74", CInt(Eingabe.ID_Daten)))
    End Sub

    <Fact>
    Public Sub Beobachtung_FiltertDieListeNachIhrerArtUndZeigtIhrenFundpunkt()
        Dim Eingabe = GespeicherteBeobachtung()
        Dim nArt As Integer = CInt(Eingabe.ID_Art)
        ' MitDialog counts the modal dialogs the map button opens and cancels each one; exactly
        ' one is expected.
        Assert.Equal(1, MitDialog(Sub() CType(Teil(Eingabe, "btnKarte"), Button).PerformClick()))
        ' The map's find point has the X coordinate written by Ausfuellen, compared to five
        ' decimal places.
        Assert.Equal(9.73, CDbl(CType(P.Rufe("get__MapGlobal"), Object).Fundpunkt_X), 5)

        CType(Teil(Eingabe, "btnArtFilter"), Button).PerformClick()
        ' The species filter switches to the list module.
        Assert.Equal(CInt(NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Datensaetze_Kategorien), Seite())
        Dim Liste As Object = P.Rufe("get__Liste")
        ' The list is in species-filter mode, and its WHERE clause contains the observation's
        ' species ID.
        Assert.Equal(clsBeobachtungenList.eFilterModus.ArtFilter, CType(Liste.FilterModus, clsBeobachtungenList.eFilterModus))
        Assert.Contains(nArt.ToString, CStr(Liste.WhereClause))
    End Sub

    <Fact>
    Public Sub Beobachtung_ZeigtIhreGruppeUndIhrenArtensteckbrief()
        Dim Eingabe = GespeicherteBeobachtung()
        Dim sGruppe As String = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
        Dim App = P.Hauptfenster.Application
        ' The observation is moved into a new group by SQL, behind the input form's back.
        App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "INSERT INTO tblGruppen (GUID_Group, Bezeichnung) VALUES (@p0, 'Zählung')", New Dictionary(Of String, Object) From {{"@p0", sGruppe}})
        App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "UPDATE tblDaten SET GUID_Group = @p0 WHERE ID_Daten = @p1", New Dictionary(Of String, Object) From {{"@p0", sGruppe}, {"@p1", CInt(Eingabe.ID_Daten)}})
        ' After the SQL change, the form is given its own ID again and its buttons are refreshed
        ' before btnGruppe is clicked.
        Eingabe.ID_Daten = CInt(Eingabe.ID_Daten)
        Eingabe.Daten_Details_RefreshButtons()

        CType(Teil(Eingabe, "btnGruppe"), Button).PerformClick()
        ' The group button opens the group view showing that group.
        Assert.Equal(CInt(NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Gruppenansicht), Seite())
        Assert.Equal(sGruppe, CStr(CType(P.Rufe("get__Gruppe"), Object).GUID_Group))

        ' Returns to the input module, which still shows the observation.
        P.Klicke(clsEnums.eMenus.Eingabe)
        CType(Teil(Eingabe, "btnSteckbrief"), Button).PerformClick()
        Assert.Equal(CInt(NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Browser), Seite())
        Dim Browser As Object = P.Rufe("get__Browser")
        ' The browser's address begins with the species-profile site followed by the species ID.
        Assert.StartsWith("https://www.artensteckbrief.de/" & CInt(Eingabe.ID_Art) & "/", CStr(Browser.Source.AbsoluteUri))
    End Sub

    <Fact>
    Public Sub Navigation_VorUndZurueckGehenZurNachbarbeobachtung()
        ' The first stored observation's ID; a second one is stored right after it.
        Dim Erste As Integer = CInt(GespeicherteBeobachtung().ID_Daten)
        Dim Eingabe = GespeicherteBeobachtung()
        Dim Zweite As Integer = CInt(Eingabe.ID_Daten)
        P.Klicke(2251) ' zurück
        Assert.Equal(Erste, CInt(Eingabe.ID_Daten))
        P.Klicke(2252) ' vor
        Assert.Equal(Zweite, CInt(Eingabe.ID_Daten))
        Assert.StartsWith("ID " & Zweite & ",", CType(P.Rufe("get__MainRibbon"), Global.MultiBaseCS.clsMainRibbon).StatusBar_FilterMode.Caption) ' the status bar follows

        ' pending input with a missing mandatory field: ShowMessageSaveError asks, without Yes the observation stays
        P.Klicke(2226) ' a loaded observation is locked: unlock it
        Eingeben(Eingabe, "txtX", "")
        ' Going back is refused because X is missing.
        P.Klicke(2251)
        ' The second observation is still loaded, and its empty X is kept.
        Assert.Equal(Zweite, CInt(Eingabe.ID_Daten))
        Assert.Equal("", Teil(Eingabe, "txtX").Text)
        ' Undo brings back the stored coordinate, so the observation is left complete.
        P.Klicke(2204) ' Rückgängig
    End Sub

    ''' <summary>A pane of «Ansicht Zusatzfelder» on the input form, by its title.</summary>
    Private Shared Function Bereich(Eingabe As Object, Titel As String) As GroupBox
        ' Single throws if no pane, or more than one pane, has that title.
        Return Alle(Of GroupBox)(CType(Eingabe, Control)).Single(Function(g) g.Text = Titel)
    End Function

    <Fact>
    Public Sub Zusatzfelder_JederBereichWirdUeberDasMenuebandEinUndAusgeblendet()
        Dim Eingabe = GespeicherteBeobachtung()
        ' Each pair is a ribbon id and the title of the pane it toggles, for example 30404 and
        ' «Korrekturliste».
        For Each b In {(30401, "Zusatzfelder"), (30402, "Weitere Eingabefelder"), (30403, "Bilder und Dokumente"), (30404, "Korrekturliste"),
                       (30405, "Karte"), (30406, "Geographische Elemente"), (30407, "Informationen zur Art"), (30408, "Informationen zur Beobachtung")}
            ' The first click shows the pane and the second hides it, so each pane is expected to
            ' be hidden at the start and is left hidden.
            P.Klicke(b.Item1)
            Assert.True(Bereich(Eingabe, b.Item2).Visible, b.Item2)
            P.Klicke(b.Item1)
            Assert.False(Bereich(Eingabe, b.Item2).Visible, b.Item2)
        Next
    End Sub

    <Fact>
    Public Sub Zusatzfelder_KorrekturlisteZeigtDieKorrekturenDerBeobachtung()
        Dim Eingabe = GespeicherteBeobachtung()
        Dim App = P.Hauptfenster.Application
        ' A correction linked to the observation through GUID_Parent.
        App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "INSERT INTO tblKorrekturElemente (GUID_KorrekturElement, GUID_Parent, Bemerkung, Datum) VALUES (@p0, @p1, 'Art prüfen', @p2)",
                                              clsAccess.Parameter(NeueGUID(), CStr(Eingabe.GUID_Daten), Date.Now))
        P.Klicke(30404) ' Ansicht Zusatzfelder: Korrekturliste
        ' The pane holds a single list.
        Dim Liste = Alle(Of ListView)(Bereich(Eingabe, "Korrekturliste")).Single()
        ' Sub-items 1 and 2 are joined with a space; the row inserted above reads «Offen Art
        ' prüfen».
        Assert.Equal({"Offen Art prüfen"}, Liste.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text & " " & i.SubItems(2).Text).ToArray())
        ' Hides the pane again.
        P.Klicke(30404)
    End Sub

    <Fact>
    Public Sub Gruppe_JedeBeobachtungWirdBeimNaechstenKategorieknopfGespeichert()
        Dim Gruppe = NeueGruppe("Exkursion Teich")
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        Ausfuellen(Teil(Gruppe, "_Eingabe"))
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Amphibien_Reptilien), 0, 0) ' the next category button stores the first
        Ausfuellen(Teil(Gruppe, "_Eingabe"))
        ' The third button stores the second observation. The group then has two rows, and the new
        ' third observation is not stored.
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        Assert.Equal(2, Zahl("SELECT COUNT(*) FROM tblDaten WHERE GUID_Group = @p0", CStr(Gruppe.GUID_Group)))
    End Sub

    <Fact>
    Public Sub Gruppe_BeobachtungTraegtDasDatumDerGruppe()
        Dim Gruppe = NeueGruppe("Exkursion Wiese")
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        Ausfuellen(Teil(Gruppe, "_Eingabe"))
        P.Klicke(clsEnums.eMenus.Liste) ' leaving the group view stores it
        ' The group's date from NeueGruppe, 1 June 2025, gives the observation the Jahr 2025.
        Assert.Equal(1, Zahl("SELECT COUNT(*) FROM tblDaten WHERE GUID_Group = @p0 AND Jahr = 2025", CStr(Gruppe.GUID_Group)))
    End Sub

    <Fact>
    Public Sub Kategorieknopf_SpeichertDieEingegebeneBeobachtung()
        P.Klicke(clsEnums.eMenus.Eingabe)
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        Ausfuellen(P.Rufe("get__Eingabe"))
        ' Counted after filling but before the next button, so the difference of one is the store
        ' done by that button.
        Dim nVorher As Integer = Anzahl()
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Amphibien_Reptilien), 0, 0)
        Assert.Equal(nVorher + 1, Anzahl())
    End Sub

    <Fact>
    Public Sub Duplikat_SpeichertDieNeuEingetippteAnzahl()
        P.Klicke(clsEnums.eMenus.Eingabe)
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        Dim Eingabe As Object = P.Rufe("get__Eingabe")
        Ausfuellen(Eingabe)
        ' Sets the count field through its Text; 12 is stored with the first observation.
        Eingeben(Eingabe, "numAnzahl", "12")
        P.Klicke(2201)
        P.Klicke(2203) ' duplicate, then retype the count
        Eingeben(Eingabe, "numAnzahl", "7")
        P.Klicke(2201)
        ' After duplicating and storing, ID_Daten belongs to the copy, which holds 7, not 12.
        Assert.Equal(7, Zahl("SELECT Anzahl FROM tblDaten WHERE ID_Daten = @p0", CInt(Eingabe.ID_Daten)))
    End Sub

    <Fact>
    Public Sub KategorieAendern_NurOhneSchreibschutz()
        GespeicherteBeobachtung()
        ' Ribbon item 2227, found among the ribbon's items by its Id.
        Dim Knopf = P.Hauptfenster.RibbonControl.Items.First(Function(i) i.Id = 2227)
        Assert.True(Knopf.Enabled)
        P.Klicke(2226) ' Schreibschutz an
        ' With the lock on, the item is disabled.
        Assert.False(Knopf.Enabled)
        ' The second click unlocks again for later tests.
        P.Klicke(2226)
    End Sub

    <Fact>
    Public Sub WeitereFelder_WerdenGespeichertUndGeladen()
        P.Klicke(clsEnums.eMenus.Eingabe)
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        Dim Eingabe As Object = P.Rufe("get__Eingabe")
        Ausfuellen(Eingabe)
        ' For a combo, Eingeben picks the last entry; the query below only asks for an ID_Nachweis
        ' above 0.
        Eingeben(Eingabe, "ID_Nachweis", Nothing)
        Eingeben(Eingabe, "WeitereBeobachter", "Erika")
        Eingeben(Eingabe, "Hoehe", "120")
        P.Klicke(2201)
        Assert.Equal(1, Zahl("SELECT COUNT(*) FROM tblDaten WHERE ID_Daten = @p0 AND ID_Nachweis > 0 AND WeitereBeobachter = 'Erika' AND Hoehe = 120", CInt(Eingabe.ID_Daten)))
        ' the signed-in user creates and owns it (the list's owner and creator filters)
        Assert.Equal(1, Zahl("SELECT COUNT(*) FROM tblDaten WHERE ID_Daten = @p0 AND GUID_Besitzer = @p1 AND GUID_Ersteller = @p1", CInt(Eingabe.ID_Daten), P.Hauptfenster.Application.User.GUID_User))
        ' Starts a new observation, so returning to the last one reloads its fields from the
        ' database.
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        P.Klicke(2253) ' back to it, the last one
        Assert.Equal("Erika", Teil(Eingabe, "WeitereBeobachter").Text)
    End Sub

    <Fact>
    Public Sub Sichtbarkeit_BlendetKoordinatenUndEinheitAus()
        P.Klicke(clsEnums.eMenus.Eingabe)
        Dim Eingabe As Object = P.Rufe("get__Eingabe")
        ' Each id toggles one field; both are clicked again below to restore them.
        P.Klicke(30048) : P.Klicke(30027) ' Koordinaten, Einheit
        Assert.False(Teil(Eingabe, "txtY").Visible)
        Assert.False(Teil(Eingabe, "Einheit").Visible)
        P.Klicke(30048) : P.Klicke(30027)
        Assert.True(Teil(Eingabe, "txtY").Visible)
    End Sub

    <Fact>
    Public Sub Erhalten_EinGewaehlterOrtBringtSeinenFundpunkt()
        GespeicherteBeobachtung() ' 9.73 / 52.37, kept as Ortsdaten
        Dim Teich = NeueGUID()
        P.Hauptfenster.Application.NetObjects.Access.ExecuteNonQuery(P.Hauptfenster.Application.Database.OLEDBConnection,
            "INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung, xWGS84, yWGS84) VALUES (@p0, 'Teich am Waldrand', 9.7312, 52.3745)", clsAccess.Parameter(Teich), Nothing)
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Pflanzen), 0, 0)
        Dim Eingabe As Object = P.Rufe("get__Eingabe")
        Eingabe.ReLoadCombos()
        Eingeben(Eingabe, "cboArt", Nothing)
        Eingeben(Eingabe, "cboBeobachter", Nothing)
        ' The new plant observation already carries the kept X coordinate before a place is
        ' chosen.
        Assert.Equal("9.73", Teil(Eingabe, "txtX").Text)
        ' Choosing the place by its GUID replaces the coordinates with the place's own.
        CType(Teil(Eingabe, "cboOrt"), ComboBox).SelectedValue = Teich
        P.Klicke(2201)
        ' The stored row holds the place and its coordinates, not the kept 9.73 / 52.37.
        Assert.Equal(1, Zahl("SELECT COUNT(*) FROM tblDaten WHERE ID_Daten = @p0 AND GUID_Ort = @p1 AND xWGS84 = 9.7312 AND yWGS84 = 52.3745", CInt(Eingabe.ID_Daten), Teich))
    End Sub

    <Fact>
    Public Sub Erhalten_BemerkungGehtInDieNaechsteBeobachtung()
        P.Klicke(30814) ' Bemerkung erhalten
        P.Klicke(clsEnums.eMenus.Eingabe)
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        Dim Eingabe As Object = P.Rufe("get__Eingabe")
        Ausfuellen(Eingabe)
        Eingeben(Eingabe, "txtBemerkung", "am Teich")
        P.Klicke(2201)
        ' The next new observation takes over the kept remark.
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        ' The option is switched off again before the check, so later tests start without it; the
        ' remark already taken over stays in the field.
        P.Klicke(30814)
        Assert.Equal("am Teich", Teil(Eingabe, "txtBemerkung").Text)
    End Sub

End Class
