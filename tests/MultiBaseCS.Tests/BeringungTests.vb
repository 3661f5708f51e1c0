Imports System.IO
Imports System.Reflection
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports Xunit

''' <summary>
''' Every fact gets the same GestartetesProgramm instance through IClassFixture, so database rows
''' and the open module carry over from one test to the next. For that reason each test uses its own
''' ring numbers, and some compare against live counts instead of fixed totals.
''' </summary>
Public Class BeringungTests
    Implements IClassFixture(Of GestartetesProgramm)

    Private ReadOnly P As GestartetesProgramm

    Public Sub New(Programm As GestartetesProgramm)
        P = Programm
    End Sub

    ''' <summary>
    ''' Takes the smallest ID_Art in tblArten as the species for every record these tests create.
    ''' The result goes through CInt, so an empty table would not yield a usable number.
    ''' </summary>
    Private Function Art() As Integer
        Dim App = P.Hauptfenster.Application
        Return CInt(App.NetObjects.Access.DLookup(App.Database.OLEDBConnection, "MIN(ID_Art)", "tblArten", "", 0, Nothing, True))
    End Function

    ''' <summary>The grid of a module control, as the user sees it.</summary>
    Private Shared Function Tabelle(Modul As Object) As DataGridView
        ' The nonpublic "Grid" property is looked up on the module's runtime type. A module
        ' without it makes GetProperty return Nothing, and the call then fails.
        Return CType(Modul.GetType().GetProperty("Grid", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Modul), DataGridView)
    End Function

    ''' <summary>Types ring number and species into the record being entered.</summary>
    Private Sub Eintragen(Modul As Object, Ringnummer As String)
        ' Writes into the grid's current row, which the preceding «new» action has just made
        ' current.
        Dim Zeile = Tabelle(Modul).CurrentRow
        ' With Nothing, the ring cell keeps whatever the new row already holds. The BirdBase
        ' recapture relies on this and is still found under the first ring.
        If Ringnummer IsNot Nothing Then Zeile.Cells("Ringnummer").Value = Ringnummer
        Zeile.Cells("ID_Art").Value = Art()
    End Sub

    Private Function Zaehle(Sql As String, ParamArray Werte() As Object) As Integer
        Dim App = P.Hauptfenster.Application
        Return CInt(App.NetObjects.Access.ExecuteScalar(App.Database.OLEDBConnection, Sql, clsAccess.Parameter(Werte), Nothing, 0))
    End Function

    ''' <summary>A stored record of tblDaten (ring "" = a plain observation); returns its GUID.</summary>
    Private Function Datensatz(ID_AddIn As Integer, Ringnummer As String, Wiederfund As Integer, Datum As Date, Optional Papierkorb As Integer = 0) As String
        Dim App = P.Hauptfenster.Application
        ' Braces and upper case give the GUID the form that later assertions compare with plain
        ' string equality, for example against the GUID_Daten cell.
        Dim sGUID As String = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
        ' The array order must match @p0…@p6 in the VALUES list; the species in @p2 always comes
        ' from Art().
        App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection,
            "INSERT INTO tblDaten (GUID_Daten, ID_AddIn, ID_Art, Datum, Jahr, Anzahl, Ringnummer, Flag_Wiederfund, Flag_Deleted) VALUES (@p0, @p1, @p2, @p3, 2026, 1, @p4, @p5, @p6)",
            clsAccess.Parameter({sGUID, ID_AddIn, Art(), Datum, Ringnummer, Wiederfund, Papierkorb}), Nothing, 0)
        Return sGUID
    End Function

    Private Shared Function TempDatei(Endung As String) As String
        ' The "N" format gives 32 hex digits without hyphens, so parallel runs get distinct names.
        ' Callers delete the file in Finally.
        Return Path.Combine(Path.GetTempPath(), "MultiBaseCS_Beringung_" & Guid.NewGuid.ToString("N") & Endung)
    End Function

    <Fact>
    Public Sub BatBase_BeringungWirdGespeichertUndNachRingnummerGefunden()
        P.Klicke(clsEnums.eMenus.BatBase)
        Dim Bat As Object = P.Rufe("get__BatBase")
        P.Rufe("NavBarControlEx_BatBaseAction", clsEnums.eMenuConstants.BatBase_Eingabe_New_Beringung) ' «Neue Beringung»
        Eintragen(Bat, "FMB 4711")
        P.Klicke(8015) ' Speichern
        ' Exactly one row is expected, so the ring "FMB 4711" must not already exist for BatBase
        ' in the shared database.
        Assert.Equal(1, Zaehle("SELECT COUNT(*) FROM tblDaten WHERE Ringnummer = @p0 AND ID_AddIn = @p1", "FMB 4711", CInt(clsEnums.eAddInType.BatBase)))

        ' The filter is removed first so that the search covers all records, not just a filtered
        ' view.
        P.Klicke(8016) ' Filter entfernen
        ' The lower-case query "fmb 4711" still finds the ring stored in upper case; the next line
        ' checks that the shown ring is the stored one.
        Assert.True(CBool(P.Rufe("SearchData", "fmb 4711")))
        Assert.Equal("FMB 4711", CStr(Bat.Ringnummer))
        Assert.Equal(1, CInt(Bat.NumRows))
    End Sub

    <Fact>
    Public Sub BirdBase_BeringungUndWiederfundWerdenUnterIhrerRingnummerGefunden()
        P.Klicke(clsEnums.eMenus.BirdBase) ' the module button of the BirdBase edition
        Dim Bird As Object = P.Rufe("get__BirdBase")
        P.Rufe("NavBarControlEx_BirdBaseAction", clsEnums.eMenuConstants.VoegelBase_Eingabe_New_Beringung_Vogel) ' F3
        Eintragen(Bird, "VW 90001")
        ' The ring is searched right after it is typed, before any save or refresh.
        Assert.True(CBool(P.Rufe("SearchData", "VW 90001")))
        P.Rufe("NavBarControlEx_BirdBaseAction", clsEnums.eMenuConstants.VoegelBase_Eingabe_New_Wiederfund_Vogel) ' F4
        Eintragen(Bird, Nothing)
        P.Klicke(10007) ' Aktualisieren

        Assert.True(CBool(P.Rufe("SearchData", "VW 90001")))
        ' Two rows: the ringing and the recapture entered without a ring of its own.
        Assert.Equal(2, CInt(Bird.NumRows))
        Assert.True(CBool(Bird.HasBeringung))
        Assert.True(CBool(Bird.HasWiederfunde))
    End Sub

    <Fact>
    Public Sub Briefe_DerBriefZumWiederfundWirdGelistetUndAlsDateiGedruckt()
        ' A ringing in 2025 and a recapture in 2026 under the same ring; only the recapture's GUID
        ' is needed later.
        Datensatz(clsEnums.eAddInType.BirdBase, "HEL 777", 0, New Date(2025, 6, 1))
        Dim sWiederfund = Datensatz(clsEnums.eAddInType.BirdBase, "HEL 777", 1, New Date(2026, 3, 1))
        ' the recapture opened from the list shows its ring in BirdBase
        P.Rufe("ShowAddIn", sWiederfund, clsEnums.eAddInType.BirdBase)
        Assert.Equal("HEL 777", CStr(P.Rufe("get__BirdBase").Ringnummer))
        P.Klicke(10019) ' Briefdruck

        ' Showing only unprinted letters keeps the letter created by Briefdruck in the grid.
        P.Klicke(clsEnums.eMenus.Briefe)
        P.Klicke(Global.MultiBaseCS.clsMainRibbon.eMainFormMenues.BriefeFilterNichtGedruckte)
        Dim Briefe As Object = P.Rufe("get__Briefe")
        ' Single throws if there is no letter with this subject or more than one, so Briefdruck
        ' must have created exactly one.
        Dim Zeile = Tabelle(Briefe).Rows.Cast(Of DataGridViewRow).Single(Function(z) CStr(z.Cells("Betreff").Value) = "Ring HEL 777")
        ' Clearing the selection first leaves this letter as the only selected row when Drucken
        ' runs.
        Tabelle(Briefe).ClearSelection()
        Zeile.Selected = True
        Dim Datei = TempDatei(".html")
        Try
            Assert.True(CBool(Briefe.Drucken(Datei)))
            Dim Text = File.ReadAllText(Datei)
            Assert.Contains("Ring HEL 777", Text)
            ' The file must hold both the subject and the recapture text for the same ring.
            Assert.Contains("Wiederfund HEL 777", Text)
        Finally
            File.Delete(Datei)
        End Try
    End Sub

    <Fact>
    Public Sub Etiketten_ZweiBeobachtungenDerListeWerdenAlsDruckdateiAusgegeben()
        ' Two plain observations with ID_AddIn 0, on 1 and 2 May 2026.
        Dim GUIDs As New List(Of String) From {Datensatz(0, "", 0, New Date(2026, 5, 1)), Datensatz(0, "", 0, New Date(2026, 5, 2))}
        P.Klicke(clsEnums.eMenus.Liste)
        P.Rufe("_Liste_AddToEtikettendruck", GUIDs) ' «Zum Etikettendruck» of the list's context menu
        Dim Etiketten As Object = P.Rufe("get__Etiketten")
        ' The label list must hold exactly these two.
        Assert.Equal(2, CInt(Etiketten.Count))
        Dim Datei = TempDatei(".html")
        Try
            Assert.True(CBool(Etiketten.SaveLabels(Datei)))
            Dim Text = File.ReadAllText(Datei)
            ' one cell per observation, holding its data; the species by name
            Assert.Equal(2, Text.Split({"<td>"}, StringSplitOptions.None).Length - 1)
            ' The species name is looked up by the same ID_Art that Art() gave Datensatz.
            Dim Name = CStr(P.Hauptfenster.Application.NetObjects.Access.DLookup(P.Hauptfenster.Application.Database.OLEDBConnection, "Art_Deutsch", "tblArten", "ID_Art = " & Art(), 0, Nothing, True))
            ' The prefix "2026-05-0" matches both dates, 2026-05-01 and 2026-05-02. The name is
            ' HTML-encoded so that characters such as umlauts match the encoded file text.
            Assert.Equal(2, Text.Split({"<td>Art: " & Net.WebUtility.HtmlEncode(Name) & "<br>Datum: 2026-05-0"}, StringSplitOptions.None).Length - 1)
        Finally
            File.Delete(Datei)
        End Try
    End Sub

    <Fact>
    Public Sub Etiketten_ArtHinzufuegen_LaesstDenPapierkorbAus()
        ' A record of the species with Flag_Deleted = 1, which must not become a label.
        Dim Geloescht = Datensatz(0, "", 0, New Date(2026, 6, 2), Papierkorb:=1)
        P.Klicke(clsEnums.eMenus.Etiketten)
        Dim Etiketten As Object = P.Rufe("get__Etiketten")
        ' Emptying the list first means Count afterwards reflects only what «Art hinzufügen»
        ' added.
        Etiketten.DeleteLabels(True)
        MitDialogen(Sub() P.Klicke(7006), Sub(f) ' «Art hinzufügen»: the species id asked for
                                                Alle(Of TextBox)(f).First.Text = CStr(Art())
                                                DirectCast(f.AcceptButton, Button).PerformClick()
                                            End Sub)
        ' The expected value is the live count of non-deleted rows of the species, because other
        ' tests also add rows of it. The deleted record from above is excluded by Flag_Deleted =
        ' 0.
        Assert.Equal(Zaehle("SELECT COUNT(*) FROM tblDaten WHERE ID_Art = @p0 AND Flag_Deleted = 0", Art()), CInt(Etiketten.Count))
    End Sub

    <Fact>
    Public Sub Ringnummernsuche_UnbekannterRingBleibtBeimGezeigtenIDUndGUIDFuehrenZumRing()
        ' BatBase gets a ringing under FMA 100 and a recapture under FMA 200. BirdBase gets a
        ' recapture under RAD 55.
        Datensatz(clsEnums.eAddInType.BatBase, "FMA 100", 0, New Date(2025, 8, 1))
        Dim sWiederfund = Datensatz(clsEnums.eAddInType.BatBase, "FMA 200", 1, New Date(2026, 2, 1))
        Dim sVogel = Datensatz(clsEnums.eAddInType.BirdBase, "RAD 55", 1, New Date(2026, 2, 2))
        Dim App = P.Hauptfenster.Application

        P.Klicke(clsEnums.eMenus.BatBase)
        Dim Bat As Object = P.Rufe("get__BatBase")
        Assert.True(CBool(P.Rufe("SearchData", "FMA 100")))
        ' an unknown ring number leaves the ring shown
        Assert.False(CBool(P.Rufe("SearchData", "FMA 999")))
        Assert.Equal("FMA 100", CStr(Bat.Ringnummer))
        ' the id of a recapture shows its ring
        Dim nID = CInt(App.Database.DLookup("ID_Daten", "tblDaten", "GUID_Daten = '" & sWiederfund & "'"))
        Assert.True(CBool(P.Rufe("SearchData", nID.ToString)))
        Assert.Equal("FMA 200", CStr(Bat.Ringnummer))

        ' BirdBase: the GUID of a record shows its ring with the record selected
        P.Klicke(clsEnums.eMenus.BirdBase)
        Dim Bird As Object = P.Rufe("get__BirdBase")
        Assert.True(CBool(P.Rufe("SearchData", sVogel)))
        Assert.Equal("RAD 55", CStr(Bird.Ringnummer))
        ' Checks not only the ring but also that the searched record is the current row.
        Assert.Equal(sVogel, CStr(Tabelle(Bird).CurrentRow.Cells("GUID_Daten").Value))
    End Sub

    <Fact>
    Public Sub BatBase_MitSchreibschutzWirdKeineBeringungAngelegt()
        P.Klicke(clsEnums.eMenus.BatBase)
        Dim Bat As Object = P.Rufe("get__BatBase")
        ' The If makes sure protection is on whatever state an earlier test left, since 8013
        ' toggles it.
        If Not CBool(Bat.IsWriteProtected) Then P.Klicke(8013) ' Schreibschutz ein
        Try
            Dim nZeilen = CInt(Bat.NumRows)
            P.Rufe("NavBarControlEx_BatBaseAction", clsEnums.eMenuConstants.BatBase_Eingabe_New_Beringung)
            ' Neither the row count nor the «new» flag changes while protected.
            Assert.Equal(nZeilen, CInt(Bat.NumRows))
            Assert.False(CBool(Bat.Beringung_IsNew))
        Finally
            ' Clicking 8013 again turns protection off, so later tests in the shared fixture can
            ' still edit; the line after the block confirms this.
            P.Klicke(8013)
        End Try
        Assert.False(CBool(Bat.IsWriteProtected))
    End Sub

    <Fact>
    Public Sub Briefe_GedruckteUndNichtGedruckteWerdenGetrenntGezeigt()
        Dim App = P.Hauptfenster.Application
        ' Item1 becomes the subject and Item2 Flag_Gedruckt: A is unprinted and B printed.
        For Each Brief In {Tuple.Create("Ring Filter-A", 0), Tuple.Create("Ring Filter-B", 1)}
            App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "INSERT INTO tblBriefe (GUID_Brief, Datum, Empfaenger, Betreff, Inhalt, Flag_Gedruckt) VALUES (@p0, @p1, 'Beringer', @p2, 'x', @p3)",
                                                  clsAccess.Parameter({"{" & Guid.NewGuid.ToString.ToUpperInvariant & "}", Date.Now, Brief.Item1, Brief.Item2}), Nothing, 0)
        Next
        P.Klicke(clsEnums.eMenus.Briefe)
        Dim Briefe As Object = P.Rufe("get__Briefe")
        ' A lambda, so each call reads the grid afresh after a filter or print has changed it.
        Dim Betreffe = Function() Tabelle(Briefe).Rows.Cast(Of DataGridViewRow).Select(Function(z) CStr(z.Cells("Betreff").Value)).ToList()

        P.Klicke(Global.MultiBaseCS.clsMainRibbon.eMainFormMenues.BriefeFilterNichtGedruckte)
        Assert.Contains("Ring Filter-A", Betreffe())
        Assert.DoesNotContain("Ring Filter-B", Betreffe())
        ' a letter printed to a file counts as printed
        Tabelle(Briefe).ClearSelection()
        Tabelle(Briefe).Rows.Cast(Of DataGridViewRow).Single(Function(z) CStr(z.Cells("Betreff").Value) = "Ring Filter-A").Selected = True
        Dim Datei = TempDatei(".html")
        Assert.True(CBool(Briefe.Drucken(Datei)))
        File.Delete(Datei)
        ' After printing to a file, the unprinted filter no longer lists A.
        Assert.DoesNotContain("Ring Filter-A", Betreffe())

        P.Klicke(Global.MultiBaseCS.clsMainRibbon.eMainFormMenues.BriefeFilterGedruckte)
        Assert.Contains("Ring Filter-A", Betreffe())
        ' The printed filter now shows the just-printed A beside the already printed B.
        Assert.Contains("Ring Filter-B", Betreffe())
    End Sub

    <Fact>
    Public Sub Etiketten_WerdenAlsPdfGespeichert()
        ' Four observations dated 1 to 4 April 2026.
        Dim GUIDs = Enumerable.Range(1, 4).Select(Function(i) Datensatz(0, "", 0, New Date(2026, 4, i))).ToList()
        P.Klicke(clsEnums.eMenus.Liste)
        P.Rufe("_Liste_AddToEtikettendruck", GUIDs)
        Dim Etiketten As Object = P.Rufe("get__Etiketten")
        ' Clearing and adding again leaves exactly these four labels, whatever earlier tests left
        ' in the list.
        Etiketten.DeleteLabels(True)
        P.Rufe("_Liste_AddToEtikettendruck", GUIDs)
        Etiketten.AddEmptyLabel()
        Dim Datei = TempDatei(".pdf")
        Try
            Assert.True(CBool(Etiketten.ExportPDF(Datei))) ' what «Adobe PDF-Datei» (7001) writes after asking for the file
            ' Five matches the four observation labels plus the empty label.
            Assert.Equal(Tuple.Create(1, 5), PdfKaesten(Datei))
        Finally
            File.Delete(Datei)
        End Try
    End Sub

    <Fact>
    Public Sub BatBase_MarkierteKartenWerdenAlsPdfGespeichert()
        Datensatz(clsEnums.eAddInType.BatBase, "FMK 31", 0, New Date(2025, 7, 1))
        Datensatz(clsEnums.eAddInType.BatBase, "FMK 31", 1, New Date(2026, 1, 10))
        P.Klicke(clsEnums.eMenus.BatBase)
        Dim Bat As Object = P.Rufe("get__BatBase")
        ' Removing earlier marks leaves only the cards marked below.
        Kontextmenue(400004) ' alte Markierungen löschen
        Assert.True(CBool(P.Rufe("SearchData", "FMK 31")))
        For Each Zeile As DataGridViewRow In Tabelle(Bat).Rows
            ' Each row is made current in turn, and both entries are clicked for it. Since each
            ' applies to one kind only, two cards end up marked in total.
            Tabelle(Bat).CurrentCell = Zeile.Cells("Ringnummer")
            Kontextmenue(400002) ' Beringungskarte markieren (only for the ringing)
            Kontextmenue(200006) ' Wiederfundkarte markieren (only for the recapture)
        Next
        Dim Datei = TempDatei(".pdf")
        Try
            Assert.True(CBool(Bat.SaveMarkedKartenAsPDF(Datei))) ' what 400005 writes after asking for the file
            ' The second value 2 matches the one ringing card and the one recapture card.
            Assert.Equal(Tuple.Create(1, 2), PdfKaesten(Datei))
        Finally
            File.Delete(Datei)
        End Try
        Kontextmenue(400004)
        ' With all marks removed, nothing is saved and the call returns False.
        Assert.False(CBool(Bat.SaveMarkedKartenAsPDF(Datei)))
    End Sub

    ''' <summary>Clicks the item with this id in the BatBase context menus of the navigation pane.</summary>
    Private Sub Kontextmenue(Id As Integer)
        Dim Ribbon = P.Rufe("get__MainRibbon")
        ' Builds the menus through reflection, as ShowContextMenu does first.
        GetType(Global.MultiBaseCS.clsMainRibbon).GetMethod("CreateContextMenus", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Ribbon, Nothing) ' as ShowContextMenu does first
        Dim Menues = CType(GetType(Global.MultiBaseCS.clsMainRibbon).GetField("_ContextMenus", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Ribbon), System.Collections.IDictionary)
        ' Searches every popup menu in _ContextMenus for a link whose item has this Id. First
        ' throws if none matches.
        Menues.Values.Cast(Of DevExpress.XtraBars.PopupMenu).SelectMany(Function(m) m.ItemLinks.Cast(Of DevExpress.XtraBars.BarItemLink)).First(Function(l) l.Item.Id = Id).Item.PerformClick()
    End Sub

    ''' <summary>Clicks the ribbon item and types Code into the EURING dialog that opens.</summary>
    Private Sub EuringCode(Code As String)
        Dim Bedient As Boolean
        ' A Windows Forms timer ticks on the UI thread. It can therefore act while the modal
        ' dialog opened by 9515 is pumping messages.
        Using Uhr As New Timer With {.Interval = 150}
            AddHandler Uhr.Tick, Sub()
                                     ' Only a visible dialog is filled in; Bedient makes sure this
                                     ' happens only once even if the timer ticks again.
                                     Dim F = Application.OpenForms.OfType(Of Global.MultiBaseCS.frmBBaseXCode).FirstOrDefault(Function(x) x.Visible)
                                     If F Is Nothing OrElse Bedient Then Return
                                     Bedient = True
                                     F.Controls.OfType(Of TextBox).Single().Text = Code
                                     ' Setting DialogResult closes the modal dialog with OK, and
                                     ' the click that opened it then returns.
                                     F.DialogResult = DialogResult.OK
                                 End Sub
            Uhr.Start()
            P.Klicke(9515)
            Uhr.Stop()
        End Using
        ' Fails if the dialog never appeared while the click ran.
        Assert.True(Bedient)
    End Sub

    <Fact>
    Public Sub BirdBase_EuringCodeErgibtBeringungOderWiederfund()
        P.Klicke(clsEnums.eMenus.BirdBase)
        Dim Bird As Object = P.Rufe("get__BirdBase")
        Try
            ' field 3 ring (dots are padding), field 5 metal ring information (2 = ring added), field 21 date
            EuringCode("DEH|A0|KA....1234|0|2|ZZ|15490|15490|N|0|M|U|U|U|3|3|U|--|--|-|12062025|0|----|DE42|+534900+0082600|0|1|20|00|0|-|-|-|-|-|-|-|-|-|-|-|-|-|-|")
            Dim Zeile = Tabelle(Bird).CurrentRow
            ' The ring comes out without the dots.
            Assert.Equal("KA1234", CStr(Zeile.Cells("Ringnummer").Value))
            Assert.Equal(0, CInt(Zeile.Cells("Flag_Wiederfund").Value))
            Assert.Equal(New Date(2025, 6, 12), CDate(Zeile.Cells("Datum").Value))
            ' 4 = ring already present: a recapture
            EuringCode("DEH|A0|KA....1234|0|4|ZZ|15490|15490|N|0|M|U|U|U|4|4|U|--|--|-|03032026|0|----|DE42|+534900+0082600|0|1|20|00|0|-|")
            Zeile = Tabelle(Bird).CurrentRow
            Assert.Equal(1, CInt(Zeile.Cells("Flag_Wiederfund").Value))
            Assert.Equal(New Date(2026, 3, 3), CDate(Zeile.Cells("Datum").Value))
            ' no date: nothing is added
            Dim Zeilen = Tabelle(Bird).Rows.Count
            EuringCode("DEH|A0|KA....1234|0|4")
            Assert.Equal(Zeilen, Tabelle(Bird).Rows.Count)
        Finally
            ' Discards the rows entered here so they stay unsaved and do not reach later tests.
            Bird.CancelChanges()
        End Try
    End Sub

    <Fact>
    Public Sub Etiketten_DasEinstellungsfeldBestimmtSpaltenUndBemerkung()
        Dim GUIDs = Enumerable.Range(1, 3).Select(Function(i) Datensatz(0, "", 0, New Date(2026, 7, i))).ToList()
        P.Klicke(clsEnums.eMenus.Liste)
        P.Rufe("_Liste_AddToEtikettendruck", GUIDs)
        Dim Etiketten As Object = P.Rufe("get__Etiketten")
        Etiketten.DeleteLabels(True)
        P.Rufe("_Liste_AddToEtikettendruck", GUIDs)
        ' the panel of the navigation bar: two labels a row, without remark
        Dim Einstellungen As Object = Etiketten.Einstellungen
        ' Sets the private spin box and check box of the settings panel, as a user would in the
        ' navigation bar.
        CType(Einstellungen.GetType().GetField("_Spalten", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Einstellungen), NumericUpDown).Value = 2
        CType(Einstellungen.GetType().GetField("_MitBemerkung", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Einstellungen), CheckBox).Checked = False
        Dim Datei = TempDatei(".html")
        Try
            Assert.True(CBool(Etiketten.SaveLabels(Datei)))
            Dim Text = File.ReadAllText(Datei)
            ' Three labels at two per row give two rows.
            Assert.Equal(2, Text.Split({"<tr>"}, StringSplitOptions.None).Length - 1)
            ' Three cells, so the second row holds one cell and is not filled up.
            Assert.Equal(3, Text.Split({"<td>"}, StringSplitOptions.None).Length - 1)
            Assert.DoesNotContain("Bemerkung:", Text)
        Finally
            File.Delete(Datei)
        End Try
    End Sub

End Class
