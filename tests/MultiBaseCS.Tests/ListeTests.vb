Imports NORNERIO.MultiBaseCS.BaseClasses
Imports Xunit

Public Class ListeTests
    Implements IClassFixture(Of GestartetesProgramm)

    Private ReadOnly P As GestartetesProgramm

    Public Sub New(Programm As GestartetesProgramm)
        P = Programm
        Dim App = P.Hauptfenster.Application
        If CInt(App.NetObjects.Access.DCount(App.Database.OLEDBConnection, "*", "tblDaten", "", 0, Nothing, True)) > 0 Then Exit Sub
        Dim nArt As Integer = CInt(App.NetObjects.Access.DLookup(App.Database.OLEDBConnection, "MIN(ID_Art)", "tblArten", "", 0, Nothing, True))
        For i As Integer = 1 To 150
            App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection,
                "INSERT INTO tblDaten (GUID_Daten, ID_Art, Datum, Jahr, Anzahl, xWGS84, yWGS84, Flag_Deleted, Erstellt_Am) VALUES (@p0, @p1, @p2, 2026, @p3, 9.7, 52.3, 0, @p4)",
                New Dictionary(Of String, Object) From {{"@p0", "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"}, {"@p1", nArt},
                                                        {"@p2", New Date(2026, 1, 1).AddDays(i)}, {"@p3", i}, {"@p4", Date.Now}})
        Next
    End Sub

    Private ReadOnly Property Liste As Object
        Get
            Return P.Rufe("get__Liste")
        End Get
    End Property

    Private Sub Zeilengrenze(Wert As Integer)
        Dim Grenze = CType(P.Rufe("get__MainRibbon"), Global.MultiBaseCS.clsMainRibbon).Liste_MaxListDropButton
        Grenze.ItemLinks.Cast(Of DevExpress.XtraBars.BarItemLink).First(Function(l) Equals(l.Item.Tag, Wert)).Item.PerformClick()
    End Sub

    <Fact>
    Public Sub Liste_ZeigtDieBeobachtungenBisZurGewaehltenZeilengrenze()
        ' a limit chosen before the list is opened holds when it opens
        Zeilengrenze(1000)
        P.Klicke(clsEnums.eMenus.Liste)
        Assert.Equal("150 von 150 Beobachtungen", CStr(Liste.TrefferText))

        Zeilengrenze(100)
        Assert.Equal("100 von 150 Beobachtungen", CStr(Liste.TrefferText))
    End Sub

End Class
