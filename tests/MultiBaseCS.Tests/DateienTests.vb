Imports System.IO
Imports System.Reflection
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports Xunit

''' <summary>
''' Pictures and documents, the file explorer, the correction list and the browser page, driven as a user
''' does from the ribbon, the modules' context menus and the navigation bar.
''' </summary>
Public Class DateienTests
    Implements IClassFixture(Of GestartetesProgramm)

    ''' <summary>
    ''' Set by xUnit through the constructor; shared with the other test classes that use the same
    ''' fixture type.
    ''' </summary>
    Private ReadOnly P As GestartetesProgramm

    Public Sub New(Programm As GestartetesProgramm)
        P = Programm
    End Sub

    Private Sub Sql(Text As String, ParamArray Werte() As Object)
        Dim App = P.Hauptfenster.Application
        App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, Text, clsAccess.Parameter(Werte))
    End Sub

    ''' <summary>A stored observation (as the input module writes it); returns its GUID.</summary>
    Private Function Beobachtung() As String
        ' Species 101, fixed coordinates and date, and no ID_AddIn, so it is a plain observation.
        Dim g = NeueGUID()
        Sql("INSERT INTO tblDaten (GUID_Daten, ID_Art, Datum, Jahr, Anzahl, xWGS84, yWGS84, Flag_Deleted) VALUES (@p0, 101, @p1, 2026, 1, 9.7, 52.3, 0)", g, New Date(2026, 5, 1))
        Return g
    End Function

    ''' <summary>A picture linked to a parent (observation or place), as an import links it; returns its GUID.</summary>
    Private Function Datei(GUID_Parent As String, Name As String) As String
        ' Links by GUID_Parent alone; the file named need not exist on disk.
        Dim g = NeueGUID()
        Sql("INSERT INTO tblFilesMapping (GUID_File, GUID_Parent, Dateiname) VALUES (@p0, @p1, @p2)", g, GUID_Parent, Name)
        Return g
    End Function

    Private Function Seite() As eModule
        ' The selected page of the navigation bar, read as the module it stands for.
        Return CType(CType(P.Rufe("get_NavBarControlEx"), Object).SelectedPage, eModule)
    End Function

    Private Shared Function Grid(Modul As Object) As DataGridView
        ' The property is looked up on ctlModulListe, not on the runtime type, so this works for
        ' any module derived from it.
        Return CType(GetType(NORNERIO.MultiBaseCS.Forms.ctlModulListe).GetProperty("Grid", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Modul), DataGridView)
    End Function

    ''' <summary>Selects the rows whose Spalte holds one of the values and clicks the context menu entry.</summary>
    Private Shared Sub Kontextmenue(Modul As Object, Spalte As String, Werte As String(), Eintrag As String)
        Dim G = Grid(Modul)
        ' Clearing first, and then setting every row's Selected to true or false, leaves exactly
        ' the matching rows selected.
        G.ClearSelection()
        For Each Zeile As DataGridViewRow In G.Rows
            Zeile.Selected = Werte.Contains(CStr(Zeile.Cells(Spalte).Value))
        Next
        ' Clicks the first entry whose text matches exactly; First throws if there is none.
        G.ContextMenuStrip.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = Eintrag).PerformClick()
    End Sub

    <Fact>
    Public Sub Dateien_ZeigenIhreBeobachtungInDerEingabeUndInDerListe()
        Dim d1 = Beobachtung(), d2 = Beobachtung()
        Dim f1 = Datei(d1, "Kiebitz.jpg"), f2 = Datei(d2, "Nest.jpg")
        P.Klicke(clsEnums.eMenus.BilderUndDokumente)
        Dim Dateien As Object = P.Rufe("get__FileManager")
        ' Refreshes so that the files just inserted appear in the grid.
        P.Klicke(CInt(Global.MultiBaseCS.clsMainRibbon.eMainFormMenues.FileManagerAktualisieren))
        Assert.Contains(f1, Grid(Dateien).Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("GUID_File").Value)))

        ' one picture: its observation opens in the input module
        Kontextmenue(Dateien, "GUID_File", {f1}, "Beobachtungen anzeigen")
        ' With one picture selected, the input module opens on its observation.
        Assert.Equal(eModule.EingabeRapidfeuer, Seite())
        Assert.Equal(d1, CStr(CType(P.Rufe("get__Eingabe"), Object).GUID_Daten))

        ' two pictures: the list shows their observations
        P.Klicke(clsEnums.eMenus.BilderUndDokumente)
        Kontextmenue(Dateien, "GUID_File", {f1, f2}, "Beobachtungen anzeigen")
        Assert.Equal(eModule.Datensaetze_Kategorien, Seite())
        Dim Liste As Object = P.Rufe("get__Liste")
        ' Two files with two different parents give two records in the list.
        Assert.Equal(2, CInt(Liste.NumRecordsAll))
    End Sub

    <Fact>
    Public Sub Dateien_EinesOrtesZeigenDenOrt()
        Dim Ort = NeueGUID()
        ' A place in tblGeometrie, which becomes the parent of the picture.
        Sql("INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung, xWGS84, yWGS84) VALUES (@p0, 'Dümmer Ostufer', 8.35, 52.5)", Ort)
        Dim f = Datei(Ort, "Ufer.jpg")
        P.Klicke(clsEnums.eMenus.BilderUndDokumente)
        Dim Dateien As Object = P.Rufe("get__FileManager")
        ' Reloads the grid so the new link is listed.
        Dateien.RefreshData(True)
        Kontextmenue(Dateien, "GUID_File", {f}, "Orte anzeigen")
        Assert.Equal(eModule.OrteUndGebiete, Seite())
        ' The GUID only has to match ignoring upper and lower case.
        Assert.Equal(Ort, CStr(CType(P.Rufe("get__OrteUndGebiete"), Object).GUID_SelectedOrt), StringComparer.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub Dateien_BearbeitenSpeichertDieBemerkungUndFrischtDieListeAuf()
        Dim f = Datei(Beobachtung(), "Gelege.jpg")
        P.Klicke(clsEnums.eMenus.BilderUndDokumente)
        Dim Dateien As Object = P.Rufe("get__FileManager")
        Dateien.RefreshData(True)
        Dim Dialoge = MitDialog(Sub() Kontextmenue(Dateien, "GUID_File", {f}, "Dateien bearbeiten"),
                                Sub(Dialog)
                                    Dim G = Dialog.Controls.OfType(Of DataGridView).Single()
                                    ' Going through BeginEdit and the editing control puts the
                                    ' value in as typed text, not set directly on the cell.
                                    G.CurrentCell = G.Rows(0).Cells("Bemerkung")
                                    G.BeginEdit(True)
                                    G.EditingControl.Text = "vier Eier" ' typed, then «Speichern»
                                    Dialog.Controls.OfType(Of FlowLayoutPanel).Single().Controls.OfType(Of Button).First(Function(b) b.Text = "Speichern").PerformClick()
                                End Sub)
        ' Exactly one dialog must have been handled.
        Assert.Equal(1, Dialoge)
        Dim App = P.Hauptfenster.Application
        Assert.Equal("vier Eier", CStr(App.NetObjects.Access.ExecuteScalar(App.Database.OLEDBConnection, "SELECT Bemerkung FROM tblFilesMapping WHERE GUID_File = @p0", clsAccess.Parameter(f), Nothing)))
        ' DataSaved reloaded the module's list
        Assert.Equal("vier Eier", CStr(Grid(Dateien).Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("GUID_File").Value) = f).Cells("Bemerkung").Value))
    End Sub

    <Fact>
    Public Sub Explorer_BlaettertAktualisiertUndGehtZurueck()
        ' A fresh folder containing only "Fotos", so the list content is known exactly.
        Dim Ordner = Path.Combine(Path.GetTempPath(), "MBCS_Explorer_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(Ordner, "Fotos"))
        Try
            P.Klicke(clsEnums.eMenus.Explorer)
            Dim Explorer As Object = P.Rufe("get__Explorer")
            Explorer.Navigiere(Ordner)
            ' 3503 is the «zurück» item; it is enabled only after a navigation.
            Dim Zurueck = P.Hauptfenster.RibbonControl.Items.First(Function(i) i.Id = 3503)
            Assert.True(Zurueck.Enabled) ' NavigationGeaendert refreshed the ribbon
            Dim Liste = CType(Explorer.GetType().GetField("_Liste", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Explorer), ListView)
            Assert.Equal({"Fotos"}, Liste.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())

            File.WriteAllText(Path.Combine(Ordner, "Liste.txt"), "Kiebitz")
            P.Klicke(3506) ' Aktualisieren
            ' After the refresh, the folder is listed before the new file.
            Assert.Equal({"Fotos", "Liste.txt"}, Liste.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())

            P.Klicke(3505) ' eine Ebene höher
            ' 3505 moves to the parent folder, and 3503 then returns to the one before.
            Assert.Equal(Path.GetDirectoryName(Ordner), CStr(Explorer.Ordner))
            P.Klicke(3503) ' zurück
            Assert.Equal(Ordner, CStr(Explorer.Ordner))
        Finally
            ' Deletes recursively, since the folder holds a subfolder and a file.
            Directory.Delete(Ordner, True)
        End Try
    End Sub

    <Fact>
    Public Sub Korrekturliste_ZeigtFiltertUndSpringtZurBeobachtung()
        Dim d1 = Beobachtung(), d2 = Beobachtung()
        ' One item with status 0 and one with status 2, each pointing to its own observation.
        Sql("INSERT INTO tblKorrekturElemente (GUID_KorrekturElement, GUID_Parent, ID_Entity, ID_Status, Bemerkung, Datum) VALUES (@p0, @p1, 1, 0, 'Art prüfen', @p2)", NeueGUID(), d1, Date.Now)
        Sql("INSERT INTO tblKorrekturElemente (GUID_KorrekturElement, GUID_Parent, ID_Entity, ID_Status, Bemerkung, Datum) VALUES (@p0, @p1, 1, 2, 'Anzahl', @p2)", NeueGUID(), d2, Date.Now)
        P.Klicke(clsEnums.eMenus.Korrekturliste)
        Dim Korrekturen As Object = P.Rufe("get__KorrekturElemente")
        ' The total is taken before filtering; it may exceed 2 because other tests share the
        ' database.
        Dim Alle As Integer = CInt(Korrekturen.NumRows)
        Assert.True(Alle >= 2)

        Dim Gezeigt = Function() Grid(Korrekturen).Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("GUID_Parent").Value)).ToArray()
        P.Klicke(9253) ' nur überarbeitete
        ' The status-2 filter must show only d2.
        Assert.Equal({d2}, Gezeigt())
        P.Klicke(9251) ' «Status: Offen»: status 0, as the data check enters them
        Assert.Equal({d1}, Gezeigt())
        Dim Zeile = Grid(Korrekturen).Rows(0) ' the kind and the status read as names, the keys are not shown
        Assert.Equal({"Beobachtung", "Offen"}, {CStr(Zeile.Cells("ID_Entity").FormattedValue), CStr(Zeile.Cells("ID_Status").FormattedValue)})
        ' GUID_Parent stays hidden, even though the context menu reads it.
        Assert.False(Zeile.Cells("GUID_Parent").OwningColumn.Visible)
        P.Klicke(9250) ' Filter entfernen
        ' Removing the filter brings back the full count.
        Assert.Equal(Alle, CInt(Korrekturen.NumRows))

        Kontextmenue(Korrekturen, "GUID_Parent", {d1}, "Beobachtungen anzeigen")
        Assert.Equal(eModule.EingabeRapidfeuer, Seite())
        Assert.Equal(d1, CStr(CType(P.Rufe("get__Eingabe"), Object).GUID_Daten))
    End Sub

    <Fact>
    Public Sub Browser_StartseiteNavBarLinkUndAdressfeldSetzenDieAdresse()
        P.Klicke(clsEnums.eMenus.Browser)
        Assert.Equal(eModule.Browser, Seite())
        Dim Browser As Object = P.Rufe("get__Browser")
        ' A new browser starts on the welcome page.
        Assert.Equal(Global.MultiBaseCS.DevEx.NavBar.cDefaultURL, CStr(Browser.Source.AbsoluteUri)) ' welcome page
        ' the page shown instead when the administrator blocks web addresses is shipped beside the program
        Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(GetType(Global.MultiBaseCS.frmRibbon).Assembly.Location), "NoWebConnection.html")))

        ' a ribbon favourite from another module shows the same page: its control, its tab, the favourite's address
        P.Hauptfenster.Select_Modul(eModule.Stammdaten, Nothing, "")
        P.Klicke(1007) ' «MultiBaseCS Cloud»
        Assert.Equal(eModule.Browser, Seite())
        Assert.True(CType(Browser, Control).Parent.Visible)
        Assert.Equal("Browser", P.Hauptfenster.RibbonControl.SelectedPage.Text)
        Assert.Equal(Global.MultiBaseCS.DevEx.NavBar.cBrowserLink_Cloud & "/", CStr(Browser.Source.AbsoluteUri))

        ' the «MultiBaseCS» favourite of NavBarBrowser
        Dim NavBar As Object = P.Rufe("get_NavBarControlEx")
        ' The favourites panel and its link are private, so they are reached through reflection,
        ' and the click handler is invoked directly.
        Dim Favoriten As Object = NavBar.GetType().GetProperty("_NavBarBrowser", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(NavBar)
        Dim Link As Object = Favoriten.GetType().GetProperty("HyperlinkLabelControl2", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(Favoriten)
        Favoriten.GetType().GetMethod("Browser_LinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Favoriten, {Link, EventArgs.Empty})
        Assert.Equal(Global.MultiBaseCS.DevEx.NavBar.cBrowserLink_MultiBaseCS & "/", CStr(Browser.Source.AbsoluteUri))

        ' an address typed into the ribbon's address box gets https://
        CType(P.Rufe("get__MainRibbon"), Global.MultiBaseCS.clsMainRibbon).Browser_URLCombo.EditValue = "example.org/karte"
        Assert.Equal("https://example.org/karte", CStr(Browser.Source.AbsoluteUri))
    End Sub

    <Fact>
    Public Sub Bilderordner_AusTblParameterGehtAnDenOeffner()
        Dim Ordner = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "MultiBaseCS_Bilder_" & Guid.NewGuid.ToString("N"))).FullName
        ' a stand-in for the desktop's opener notes the folder it is handed
        File.WriteAllText(Path.Combine(Ordner, "xdg-open"), "#!/bin/sh" & vbLf & "printf %s ""$1"" > ""$0.txt""" & vbLf)
        ' The script must be executable to be found and run through PATH.
        Process.Start("chmod", "+x " & Path.Combine(Ordner, "xdg-open")).WaitForExit()
        Dim Pfad = Environment.GetEnvironmentVariable("PATH"), Notiz = Path.Combine(Ordner, "xdg-open.txt"), Gesehen = ""
        ' PicturePath in tblParameter names the temporary folder as the picture folder.
        Sql("INSERT INTO tblParameter (Parameter, Wert) VALUES ('PicturePath', @p0)", Ordner)
        Try
            P.Rufe("ChangeDataBasePath", P.Datei) ' the parameters are read when the database connects
            ' Putting the folder first in the colon-separated PATH makes this xdg-open the one
            ' that is found.
            Environment.SetEnvironmentVariable("PATH", Ordner & ":" & Pfad)
            P.Klicke(910)
            ' The opener runs as a separate process, so the note is polled up to 50 times every
            ' 100 ms, about five seconds in total.
            For i = 1 To 50
                If File.Exists(Notiz) Then Gesehen = File.ReadAllText(Notiz)
                If Gesehen <> "" Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Equal(Ordner, Gesehen)
        Finally
            ' PATH, the parameter row and the folder are restored or removed, even if the test
            ' failed.
            Environment.SetEnvironmentVariable("PATH", Pfad)
            Sql("DELETE FROM tblParameter WHERE Parameter = 'PicturePath'")
            Directory.Delete(Ordner, True)
        End Try
    End Sub

    <Fact>
    Public Sub Eingabe_DateiAusIhremBereichStehtBeiBildernUndDokumentenUndZeigtDieBeobachtung()
        Dim d = Beobachtung()
        P.Klicke(clsEnums.eMenus.Eingabe)
        Dim Eingabe As Object = P.Rufe("get__Eingabe")
        ' Setting GUID_Daten loads the observation into the input module.
        Eingabe.GUID_Daten = d
        P.Klicke(2226) ' a loaded observation is locked: unlock it
        P.Klicke(30403) ' Ansicht Zusatzfelder: Bilder und Dokumente
        Dim Bereich = Alle(Of GroupBox)(CType(Eingabe, Control)).Single(Function(g) g.Text = "Bilder und Dokumente")
        Dim Felder = Alle(Of TextBox)(Bereich).ToArray()
        ' The first text box takes the file name and the second the remark.
        Felder(0).Text = "Rotmilan.jpg" : Felder(1).Text = "Horst"
        Alle(Of Button)(Bereich).First(Function(b) b.Text = "Hinzufügen").PerformClick()
        ' Clicking 30403 again switches the additional-fields view back.
        P.Klicke(30403)
        ' Starting a new Vögel record moves the module away from d.
        P.Rufe("Eingabe_New", CInt(clsEnums.eKategorie.Voegel), 0, 0)

        P.Klicke(clsEnums.eMenus.BilderUndDokumente)
        Dim Dateien As Object = P.Rufe("get__FileManager")
        P.Klicke(CInt(Global.MultiBaseCS.clsMainRibbon.eMainFormMenues.FileManagerAktualisieren))
        ' Single requires exactly one file linked to d.
        Dim Zeile = Grid(Dateien).Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells("GUID_Parent").Value) = d)
        Assert.Equal({"Rotmilan.jpg", "Horst"}, {CStr(Zeile.Cells("Dateiname").Value), CStr(Zeile.Cells("Bemerkung").Value)})
        Kontextmenue(Dateien, "GUID_Parent", {d}, "Beobachtungen anzeigen")
        ' The same input module shows d again.
        Assert.Equal(d, CStr(Eingabe.GUID_Daten))
    End Sub

End Class
