Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports NORNERIO.Standard.BaseClasses.Enums
Imports Xunit

Public Class StartTests
    Implements IClassFixture(Of GestartetesProgramm)

    Private ReadOnly P As GestartetesProgramm

    Public Sub New(Programm As GestartetesProgramm)
        P = Programm
    End Sub

    <Fact>
    Public Sub Start_LegtDieLeereDateiAlsDatenbankAnUndMeldetDenAdministratorAn()
        Dim App = P.Hauptfenster.Application
        Assert.True(P.Gestartet)
        Assert.Equal(eDBMS.SQLiteDB, App.Database.DBMS)
        Assert.Equal(clsEnums.eUserGroup.DatabaseAdmin, App.User.UserGroup)
        ' The new database must already contain the shipped species list.
        Assert.True(CInt(App.NetObjects.Access.DCount(App.Database.OLEDBConnection, "*", "tblArten", "", 0, Nothing, True)) > 0)
        ' the shipped schema carries the table version the program expects: no structure update
        Assert.Equal(New NORNERIO.MultiBaseCS.Tables.clsTables().TableVersion, App.Database.Parameter.TableVersion)
        Assert.False(App.Database.Version.MustUpdateDataBase)
    End Sub

    <Fact>
    Public Sub Datenbank_BeobachtungSchreibenZaehlenLesenAendern()
        Dim App = P.Hauptfenster.Application
        Dim Verbindung = App.Database.OLEDBConnection
        Dim sGUID As String = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
        ' The smallest existing species id gives the observation a species that exists.
        Dim nArt As Integer = CInt(App.NetObjects.Access.DLookup(Verbindung, "MIN(ID_Art)", "tblArten", "", 0, Nothing, True))

        ' The count starts at 3 so the later UPDATE to 4 can be seen.
        App.NetObjects.Access.ExecuteNonQuery(Verbindung, "INSERT INTO tblDaten (GUID_Daten, ID_Art, Datum, Anzahl) VALUES (@p0, @p1, @p2, 3)",
                                              New Dictionary(Of String, Object) From {{"@p0", sGUID}, {"@p1", nArt}, {"@p2", New Date(2026, 5, 1)}})

        Assert.Equal(1, CInt(App.NetObjects.Access.DCount(Verbindung, "*", "tblDaten", "GUID_Daten = '" & sGUID & "'", 0, Nothing, True)))
        Assert.Equal(nArt, CInt(App.Database.DLookup("ID_Art", "tblDaten", "GUID_Daten = '" & sGUID & "'")))
        ' Execute returns the affected row count; exactly one row matches the GUID.
        Assert.Equal(1, App.Database.Execute("UPDATE tblDaten SET Anzahl = 4 WHERE GUID_Daten = '" & sGUID & "'"))
        Dim Tabelle = App.Database.GetDataset("SELECT Anzahl FROM tblDaten WHERE GUID_Daten = '" & sGUID & "'").Tables(0)
        Assert.Equal(4, CInt(Tabelle.Rows(0)("Anzahl")))
    End Sub

    <Fact>
    Public Sub Parameter_GespeichertUndAusEinerNeuenVerbindungGelesen()
        P.Hauptfenster.Application.Database.Parameter.SetValue("Testparameter", "42")

        ' A separate clsApplication opens its own connection, so the value has to be read back
        ' from the file.
        Dim Zweite As New clsApplication()
        Assert.True(Zweite.Database.ConnectDataBase(P.Datei, False))
        Assert.Equal("42", Zweite.Database.Parameter.GetValue("Testparameter"))
        ' The second connection is closed so it does not stay open alongside the fixture's.
        Zweite.Database.DisposeConnection()
    End Sub

    <Fact>
    Public Sub Ribbon_ErscheinungsbildBundeslandUndModulWerdenUebernommen()
        ' a skin item (negative id) applies the style and stores it in the options file
        P.Rufe("Menu_Clicked", Nothing, New DevExpress.XtraBars.ItemClickEventArgs(New DevExpress.XtraBars.BarButtonItem With {.Id = -10004}, Nothing))
        Assert.Equal(-10004, CInt(P.Rufe("ErscheinungsbildAusOptionen")))
        ' A new clsOptionen reads the options file afresh, so matching themes show the choice was
        ' stored.
        Assert.Equal(P.Hauptfenster.Application.Optionen.ViewSettings.VisualTheme, New clsOptionen().ViewSettings.VisualTheme)
        ' a Bundesland item of the Bundesland menu
        P.Klicke(clsEnums.eMenus.Bayern)
        Assert.Equal(eBundeslaender.Bayern, P.Hauptfenster.Application.System.Bundesland)
        ' a module item of the module menu
        P.Klicke(clsEnums.eMenus.Eingabe)
        Assert.Equal(eModule.EingabeRapidfeuer, CType(P.Rufe("get_NavBarControlEx"), Global.MultiBaseCS.DevEx.NavBar).SelectedPage)
    End Sub

    <Fact>
    Public Sub Bundesland_BleibtNachDemWiederoeffnenDerDatenbank()
        P.Klicke(clsEnums.eMenus.Hessen)
        ' Reopening the same file checks that the Bundesland is read back from the database.
        P.Hauptfenster.ChangeDataBasePath(P.Datei)
        Assert.Equal(eBundeslaender.Hessen, P.Hauptfenster.Application.System.Bundesland)
    End Sub

    <Fact>
    Public Sub Zielmodul_DerListeBleibtAlsEinstellungGespeichert()
        ' Each NavBarListe created here reads ZielModul from the stored setting, so a second
        ' instance sees what the first one wrote.
        Dim Navigation As New Global.MultiBaseCS.NavBarListe With {.Application = P.Hauptfenster.Application}
        ' the overview map last: the setting stays for the later tests
        Navigation.ZielModul = eModule.Kartenexport
        Assert.Equal(eModule.Kartenexport, New Global.MultiBaseCS.NavBarListe With {.Application = P.Hauptfenster.Application}.ZielModul)
        Navigation.ZielModul = eModule.Karte
        Assert.Equal(eModule.Karte, New Global.MultiBaseCS.NavBarListe With {.Application = P.Hauptfenster.Application}.ZielModul)
    End Sub

End Class
