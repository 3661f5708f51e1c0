Imports System.Reflection
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports Xunit

Public Class EingabeTests
    Implements IClassFixture(Of GestartetesProgramm)

    Private ReadOnly P As GestartetesProgramm

    Public Sub New(Programm As GestartetesProgramm)
        P = Programm
    End Sub

    Private Function Anzahl() As Integer
        Dim App = P.Hauptfenster.Application
        Return CInt(App.NetObjects.Access.DCount(App.Database.OLEDBConnection, "*", "tblDaten", "", 0, Nothing, True))
    End Function

    ''' <summary>Fills a field of the input form as the user does.</summary>
    Private Sub Eingeben(Eingabe As Object, Feld As String, Wert As Object)
        Dim f = Eingabe.GetType().GetField(Feld, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Eingabe)
        If TypeOf f Is ComboBox Then
            CType(f, ComboBox).SelectedIndex = CType(f, ComboBox).Items.Count - 1
        Else
            CType(f, Control).Text = CStr(Wert)
        End If
    End Sub

    <Fact>
    Public Sub NeueVogelbeobachtung_WirdGespeichertUndDupliziert()
        Dim App = P.Hauptfenster.Application
        App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "INSERT INTO tblBeobachter (GUID_Beobachter, Beobachter) VALUES (@p0, @p1)",
                                              New Dictionary(Of String, Object) From {{"@p0", "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"}, {"@p1", "Erika Muster"}})
        Dim nVorher As Integer = Anzahl()

        ' Ctrl+3 / the «Vögel» button of the navigation bar
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        Dim Eingabe = P.Rufe("get__Eingabe")
        CType(Eingabe, Object).ReLoadCombos()
        For Each Feld In {"cboArt", "cboBeobachter"}
            Eingeben(Eingabe, Feld, Nothing)
        Next
        Eingeben(Eingabe, "txtX", "9.73")
        Eingeben(Eingabe, "txtY", "52.37")

        P.Klicke(2201) ' Beobachtung speichern
        Assert.Equal(nVorher + 1, Anzahl())

        P.Klicke(2203) ' Beobachtung duplizieren: the form holds the copy as a new observation
        Assert.Equal(nVorher + 1, Anzahl())
        P.Klicke(2201)
        Assert.Equal(nVorher + 2, Anzahl())
    End Sub

    <Fact>
    Public Sub Suchfeld_FindetEineBeobachtungNachIDUndGUID()
        Dim App = P.Hauptfenster.Application
        Dim sGUID As String = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
        App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "INSERT INTO tblDaten (GUID_Daten, ID_Art, Datum, Anzahl, Flag_Deleted) VALUES (@p0, 1, @p1, 1, 0)",
                                              New Dictionary(Of String, Object) From {{"@p0", sGUID}, {"@p1", New Date(2026, 4, 1)}})
        Dim nID As Integer = CInt(App.Database.DLookup("ID_Daten", "tblDaten", "GUID_Daten = '" & sGUID & "'"))
        P.Klicke(clsEnums.eMenus.Eingabe)
        Dim Eingabe As Object = P.Rufe("get__Eingabe")

        Assert.True(CBool(P.Rufe("SearchData", " " & nID & " ")))
        Assert.Equal(nID, CInt(Eingabe.ID_Daten))
        ' a GUID is found in any spelling: lower case and without braces
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        Assert.True(CBool(P.Rufe("SearchData", sGUID.Trim("{"c, "}"c).ToLowerInvariant)))
        Assert.Equal(nID, CInt(Eingabe.ID_Daten))
    End Sub

    <Fact>
    Public Sub FehlendePflichtfelder_WerdenNichtGespeichert()
        Dim nVorher As Integer = Anzahl()
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)
        Eingeben(P.Rufe("get__Eingabe"), "txtX", "9.73")
        Dim Meldung As String = ""
        Assert.False(CType(P.Rufe("get__Eingabe"), Object).Beobachtung_Store(True, Meldung))
        Assert.Contains("Art", Meldung)
        Assert.Equal(nVorher, Anzahl())
    End Sub

End Class
