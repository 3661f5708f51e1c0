Imports System.IO
Imports System.Reflection
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports NORNERIO.Standard.RessourcenFiles
Imports Xunit

''' <summary>Places, regions and maps: the places list with its filters, the place editor, regions, the overview map, the web map, the map dialog and the map export.</summary>
Public Class KartenTests
    Implements IClassFixture(Of GestartetesProgramm)

    ''' <summary>
    ''' The one started program that xUnit hands to every test of this class through IClassFixture.
    ''' The database and the open modules are therefore shared, and rows one test changes stay
    ''' changed for the others.
    ''' </summary>
    Private ReadOnly P As GestartetesProgramm

    ' three places in an L: Alpha (9/52), Beta 1° east of it, Gamma 1° north of it; one more observation at 11/51 with no place
    Private Const Alpha As String = "{0A000000-0000-0000-0000-00000000000A}"
    Private Const Beta As String = "{0A000000-0000-0000-0000-00000000000B}"
    Private Const Gamma As String = "{0A000000-0000-0000-0000-00000000000C}"
    ''' <summary>
    ''' Delta has no observation of its own. The fourth observation at 11/51 belongs to no place.
    ''' </summary>
    Private Const Delta As String = "{0A000000-0000-0000-0000-00000000000D}"
    ''' <summary>
    ''' Region GUID given only to Alpha, so searching the Bayern region finds Alpha's observation
    ''' alone.
    ''' </summary>
    Private Const Bayern As String = "{F039856A-AFAD-516F-817E-D0A008BB632F}"

    ''' <summary>
    ''' xUnit builds a new instance for each test but passes the same program every time, so the
    ''' constructor seeds the shared database only once.
    ''' </summary>
    Public Sub New(Programm As GestartetesProgramm)
        P = Programm
        ' If Alpha is already stored, the seeding ran before. Skipping it keeps the place count at
        ' 104 instead of growing with every test.
        If Tabelle("SELECT GUID_Ort FROM tblGeometrie WHERE GUID_Ort = @p0", Alpha).Rows.Count > 0 Then Exit Sub
        ' Every observation gets the smallest species id in the table. The table must hold at
        ' least one species, or CInt fails on the null that MIN returns.
        Dim nArt = CInt(Tabelle("SELECT MIN(ID_Art) FROM tblArten").Rows(0)(0))
        ' Each tuple holds GUID, name, place type, geometry type, longitude, latitude and region.
        ' Type 1 occurs twice (Alpha, Delta), and the filter test relies on that.
        For Each o In {(Alpha, "Alpha Fundort", 1, 1, 9.0, 52.0, Bayern), (Beta, "Beta Gebiet", 2, 3, 10.0, 52.0, CStr(Nothing)),
                       (Gamma, "Gamma Quartier", 3, 1, 9.0, 53.0, CStr(Nothing)), (Delta, "Delta Fundort", 1, 5, 12.0, 50.0, CStr(Nothing))}
            ' If() turns a missing region into DBNull.Value, so the parameter carries a database
            ' null and not Nothing.
            Sql("INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung, ID_Ortstyp, ID_Geometrietyp, xWGS84, yWGS84, GUID_Region) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                o.Item1, o.Item2, o.Item3, o.Item4, o.Item5, o.Item6, If(o.Item7, CObj(DBNull.Value)))
        Next
        ' Adds 100 places of type 2 and geometry type 1. This brings the total to 104, above the
        ' row limit of 100, and makes the type 2 filter yield 101 together with Beta.
        For i = 1 To 100
            Sql("INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung, ID_Ortstyp, ID_Geometrietyp) VALUES (@p0, @p1, 2, 1)", "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}", "Zusatzort " & i.ToString("000"))
        Next
        ' Each tuple holds a number 1 to 4, a place, longitude and latitude. The number sets the
        ' observation's GUID ending, its day in May 2026 and its count.
        For Each d In {(1, Alpha, 9.0, 52.0), (2, Beta, 10.0, 52.0), (3, Gamma, 9.0, 53.0), (4, CStr(Nothing), 11.0, 51.0)}
            ' Erstellt_Am is given the same value as Datum, because the statement uses @p3 for
            ' both columns.
            Sql("INSERT INTO tblDaten (GUID_Daten, ID_Art, GUID_Ort, Datum, Jahr, Anzahl, xWGS84, yWGS84, Flag_Deleted, Erstellt_Am) VALUES (@p0, @p1, @p2, @p3, 2026, @p4, @p5, @p6, 0, @p3)",
                "{1B000000-0000-0000-0000-00000000000" & d.Item1 & "}", nArt, If(d.Item2, CObj(DBNull.Value)), New Date(2026, 5, d.Item1), d.Item1, d.Item3, d.Item4)
        Next
    End Sub

    Private Function Tabelle(Abfrage As String, ParamArray Werte As Object()) As DataTable
        Dim App = P.Hauptfenster.Application
        Return App.NetObjects.Access.GetDataTable(App.Database.OLEDBConnection, Abfrage, clsAccess.Parameter(Werte), Nothing)
    End Function

    ''' <summary>
    ''' Same as Tabelle, but for statements that return no rows.
    ''' </summary>
    Private Sub Sql(Abfrage As String, ParamArray Werte As Object())
        Dim App = P.Hauptfenster.Application
        App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, Abfrage, clsAccess.Parameter(Werte), Nothing)
    End Sub

    ''' <summary>
    ''' Reads an instance field by name, whether public or private, walking up the base types. If no
    ''' type in the chain declares the name, t becomes Nothing and the next GetField call throws.
    ''' </summary>
    Private Function Feld(Objekt As Object, Name As String) As Object
        Dim t = Objekt.GetType
        Do
            ' GetField on a derived type does not return the private fields of its base classes,
            ' which is why the loop climbs BaseType.
            Dim f = t.GetField(Name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance)
            If f IsNot Nothing Then Return f.GetValue(Objekt)
            t = t.BaseType
        Loop
    End Function

    ''' <summary>
    ''' Fetched from the program on every access, so it always reflects the ribbon as it is now.
    ''' </summary>
    Private ReadOnly Property Ribbon As Global.MultiBaseCS.clsMainRibbon
        Get
            Return CType(P.Rufe("get__MainRibbon"), Global.MultiBaseCS.clsMainRibbon)
        End Get
    End Property

    ''' <summary>Clicks the item with this Tag in a drop button of the ribbon.</summary>
    Private Shared Sub Waehle(Knopf As DevExpress.XtraBars.BarSubItem, Wert As Integer)
        ' Equals compares the boxed Tag with the Integer by value. First throws if no item carries
        ' that tag.
        Knopf.ItemLinks.Cast(Of DevExpress.XtraBars.BarItemLink).First(Function(l) Equals(l.Item.Tag, Wert)).Item.PerformClick()
    End Sub

    ''' <summary>
    ''' The menu click opens the places module first, so the control that the getter returns exists.
    ''' </summary>
    Private Function Orte() As Global.NORNERIO.MultiBaseCS.Forms.DevEx.ctlOrteUndGebiete
        P.Klicke(clsEnums.eMenus.GISCoordinator)
        Return CType(P.Rufe("get__OrteUndGebiete"), Global.NORNERIO.MultiBaseCS.Forms.DevEx.ctlOrteUndGebiete)
    End Function

    ''' <summary>The list as the user has it, then «show in map» of the list's navigation pane with this target.</summary>
    Private Sub ListeInKarte(Ziel As eModule)
        ' The list must be active for its navigation pane to offer «show in map».
        P.Klicke(clsEnums.eMenus.Liste)
        P.Klicke(5120) ' Filter entfernen
        ' Sends every entry of the list to the target module as a layer named "Beobachtungen". The
        ' tests later look up exactly that name in LayerProperties.
        P.Rufe("NavBarControlEx_ShowInMap", clsEnums.eDataSourceMode.Liste_Alle_Eintraege, Ziel, "Beobachtungen", eFundpunkte.Rot_hell, Color.Red, 10)
    End Sub

    ''' <summary>Centres of the filled dots of this colour in the map as drawn at its size on the screen (pixels).</summary>
    Private Shared Function Punkte(Karte As Global.NORNERIO.MultiBaseCS.Forms.DevEx.MapViewer, Farbe As Color) As List(Of PointF)
        ' Each inner list is one dot, held as the pixels that belong to it.
        Dim Flecken As New List(Of List(Of Point))
        ' Drawing at the control's client size makes bitmap pixels match control coordinates, so
        ' the centres found here can be passed on to Klick.
        Using b As New Bitmap(Karte.ClientSize.Width, Karte.ClientSize.Height), g = Graphics.FromImage(b)
            Karte.DrawMap(g, b.Width, b.Height)
            For y = 0 To b.Height - 1
                For x = 0 To b.Width - 1
                    ' Only pixels of exactly this ARGB value count, so smoothed edges in blended
                    ' colours are left out.
                    If b.GetPixel(x, y).ToArgb <> Farbe.ToArgb Then Continue For
                    ' a pixel joins the dots it touches into one (at some map sizes a dot's first rows lie apart)
                    Dim Nah = Flecken.Where(Function(l) l.Any(Function(q) Math.Abs(q.X - x) <= 1 AndAlso Math.Abs(q.Y - y) <= 1)).ToList
                    ' The dots touched by this pixel are removed and re-added as one merged list
                    ' with the pixel. For example, two separate runs at the top of a dot join once
                    ' a pixel in the row below touches both.
                    Flecken.RemoveAll(AddressOf Nah.Contains)
                    Flecken.Add(Nah.SelectMany(Function(l) l).Append(New Point(x, y)).ToList)
                Next
            Next
        End Using
        ' A dot's centre is the mean of its pixels. A 3x3 dot covering x 10 to 12 gives x = 11.
        Return Flecken.Select(Function(l) New PointF(CSng(l.Average(Function(q) q.X)), CSng(l.Average(Function(q) q.Y)))).ToList
    End Function

    <Fact>
    Public Sub OrteUndGebiete_ZeigenFilternUndSpeichernOrte()
        Dim Ctl = Orte()
        ' Sets the row limit of the list to 100.
        Waehle(Ribbon.OrteUndGebiete_MaxOrteDropButton, 100)
        Assert.Equal(100, Ctl.List_NumRows) ' 104 places, row limit 100
        Waehle(Ribbon.OrteUndGebiete_MaxOrteDropButton, 0) ' «Alle Orte»
        Assert.Equal(104, Ctl.List_NumRows)

        Waehle(Ribbon.OrteUndGebiete_OrtstypDropButton, 1) ' Fundort
        ' Only Alpha and Delta have place type 1.
        Assert.Equal(2, Ctl.List_NumRows)
        P.Klicke(4025) ' Geometrietyp «Fläche»
        ' The geometry filter is applied on top of the type filter, which leaves one of the two.
        Assert.Equal(1, Ctl.List_NumRows)
        Ctl.GUID_SelectedOrt = Delta

        ' The handler receives the editor form. Its first text box holds the place name.
        MitDialogen(Sub() P.Rufe("EditOrtIntern", Delta),
                    Sub(f)
                        Alle(Of TextBox)(f).First.Text = "Delta Teich"
                        Alle(Of Button)(f).First(Function(b) b.Text = "Speichern").PerformClick()
                    End Sub)
        ' The new name is checked in the table itself, not only in the list.
        Assert.Equal("Delta Teich", CStr(Tabelle("SELECT Ortsbezeichnung FROM tblGeometrie WHERE GUID_Ort = @p0", Delta).Rows(0)(0)))

        ' Both filters are reset so the list shows all 104 places again.
        P.Klicke(4022) ' Geometrietyp: keine Auswahl
        Waehle(Ribbon.OrteUndGebiete_OrtstypDropButton, 0)
        Assert.Equal(104, Ctl.List_NumRows)

        ' a new place: its name, then the editor
        P.Klicke(4011)
        ' Two handlers run: the first fills in the name prompt, the second fills in the editor
        ' that follows it.
        MitDialogen(Sub() P.Klicke(4001),
                    Sub(f)
                        Alle(Of TextBox)(f).First.Text = "Neuer Teich"
                        Alle(Of Button)(f).First(Function(b) b.Text = "OK").PerformClick()
                    End Sub,
                    Sub(f)
                        Dim Felder = Alle(Of TextBox)(f).ToList
                        ' The longitude and latitude boxes are picked by their position counted
                        ' from the end of the editor's text boxes.
                        Felder(Felder.Count - 3).Text = "9.5" : Felder(Felder.Count - 2).Text = "52.5"
                        Alle(Of Button)(f).First(Function(b) b.Text = "Speichern").PerformClick()
                    End Sub)
        Try
            ' The list gains one row, and the new place becomes the selection, so GUID_SelectedOrt
            ' reads its coordinates.
            Assert.Equal(105, Ctl.List_NumRows)
            Assert.Equal(9.5, CDbl(Tabelle("SELECT xWGS84 FROM tblGeometrie WHERE GUID_Ort = @p0", Ctl.GUID_SelectedOrt).Rows(0)(0)))
        Finally
            ' The place is removed by name even when an assert fails, so the other tests still
            ' count 104 places.
            Sql("DELETE FROM tblGeometrie WHERE Ortsbezeichnung = 'Neuer Teich'")
            P.Klicke(4008)
        End Try
    End Sub

    <Fact>
    Public Sub Regionen_ListeAuswahlUndBeobachtungenEinerRegion()
        Dim Reg = Region("Bayern")
        ' The status bar shows the number of filtered rows of the regions list, followed by "(1)".
        Assert.Equal("Anzahl Einträge: " & Reg.List_NumFilteredRows & " (1)", Ribbon.StatusBar_RowNums_Bundesland.Caption)

        Menuepunkt(Reg, 0) ' Beobachtungen in dieser Region suchen
        Dim Liste As Object = P.Rufe("get__Liste")
        ' Only Alpha's observation lies in Bayern.
        Assert.Equal("1 von 1 Beobachtungen", CStr(Liste.TrefferText))
    End Sub

    ''' <summary>The regions module with the region of this name selected.</summary>
    Private Function Region(Name As String) As Global.NORNERIO.MultiBaseCS.Forms.DevEx.ctlRegionen
        ' Opens the regions module before its control is fetched.
        P.Klicke(clsEnums.eMenus.RE)
        Dim Reg = CType(P.Rufe("get__Regionen"), Global.NORNERIO.MultiBaseCS.Forms.DevEx.ctlRegionen)
        Dim Grid = CType(Feld(Reg, "_Grid"), DataGridView)
        ' Clears the selection first so only the named region stays selected. First throws if no
        ' row has that name.
        Grid.ClearSelection()
        Grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("Region").Value) = Name).Selected = True
        Return Reg
    End Function

    <Fact>
    Public Sub Ortseditor_GibtDemOrtSeineRegion()
        Orte()
        MitDialogen(Sub() P.Rufe("EditOrtIntern", Beta),
                    Sub(f)
                        ' Single requires the editor to have exactly one combo box, the region
                        ' choice. FindStringExact gives -1 if Hessen is missing.
                        Dim c = Alle(Of ComboBox)(f).Single
                        c.SelectedIndex = c.FindStringExact("Hessen")
                        Knopf(f, "Speichern")
                    End Sub)
        ' After saving, Beta's observation is expected to be the only one found in Hessen.
        Menuepunkt(Region("Hessen"), 0) ' Beobachtungen in dieser Region suchen
        Assert.Equal("1 von 1 Beobachtungen", CStr(CType(P.Rufe("get__Liste"), Object).TrefferText))
    End Sub

    <Fact>
    Public Sub Ortseditor_MachtEinenOrtMitKoordinatenZumPunkt()
        Dim Ctl = Orte()
        Sql("UPDATE tblGeometrie SET ID_Geometrietyp = 0 WHERE GUID_Ort = @p0", Gamma) ' as the editor left it before
        ' The editor is only saved, unchanged. Because Gamma has coordinates, the save is expected
        ' to store a point geometry.
        MitDialogen(Sub() P.Rufe("EditOrtIntern", Gamma), Sub(f) Knopf(f, "Speichern"))
        P.Klicke(4023) ' Geometrietyp «Punkt»
        Ctl.GUID_SelectedOrt = Gamma
        ' The selection is read while the Punkt filter is still on, so it only holds Gamma if
        ' Gamma passes that filter.
        Dim Gefunden = Ctl.GUID_SelectedOrt
        ' Clears the geometry filter for the tests that follow.
        P.Klicke(4022)
        Assert.Equal(Gamma, Gefunden)
    End Sub

    <Fact>
    Public Sub Liste_ZeigtIhreMarkiertenBeobachtungenInDerUebersichtskarte()
        P.Klicke(clsEnums.eMenus.Liste)
        P.Klicke(5120)
        ' Empties any earlier "Beobachtungen" layer so only this test's dot is counted. The ?.
        ' skips this when no map exists yet.
        CType(P.Rufe("get__Karte"), Global.NORNERIO.MultiBaseCS.Forms.DevEx.OverViewMap)?.Clear_Layer("Beobachtungen")
        Dim Liste = CType(P.Rufe("get__Liste"), Control), Grid = CType(Feld(Liste, "_Grid"), DataGridView)
        Grid.ClearSelection()
        ' Selects exactly one row, the list's second.
        Grid.Rows(1).Selected = True
        Menuepunkt(Liste, 5) ' In Übersichtskarte zeigen
        Dim Karte = CType(P.Rufe("get__Karte"), Global.NORNERIO.MultiBaseCS.Forms.DevEx.OverViewMap)
        ' a single point, drawn in the middle of its grid cell away from where it lies, is still in the map's view
        Assert.Equal(1, Punkte(Karte, Karte.LayerProperties("Beobachtungen").PointStyle(2026).Farbe).Count)
    End Sub

    <Fact>
    Public Sub Navigationsleiste_InKarteAnzeigenOeffnetSeinMenue()
        P.Klicke(clsEnums.eMenus.Liste)
        P.Klicke(5120)
        CType(P.Rufe("get__Karte"), Global.NORNERIO.MultiBaseCS.Forms.DevEx.OverViewMap)?.Clear_Layer("Beobachtungen")
        ' The button is reached through private fields: the navigation control, then its list
        ' pane, then the button.
        Dim Knopf = CType(Feld(Feld(P.Feld("_NavBarControlEx"), "__NavBarListe"), "_cmdShowInMap"), DevExpress.XtraEditors.DropDownButton)
        Dim Menue = CType(Knopf.DropDownControl, DevExpress.Utils.Menu.DXPopupMenu)
        ' Clicking the item when the menu is about to open lets PerformClick finish without a user
        ' choosing anything.
        AddHandler Menue.BeforePopup, Sub() Menue.Items(1).GenerateClickEvent() ' «Aktueller Filter» of the opened menu
        Knopf.PerformClick()
        Dim Karte = CType(P.Rufe("get__Karte"), Global.NORNERIO.MultiBaseCS.Forms.DevEx.OverViewMap)
        ' With the filter removed, the current filter covers all four seeded observations.
        Assert.Equal(4, Punkte(Karte, Karte.LayerProperties("Beobachtungen").PointStyle(2026).Farbe).Count)
    End Sub

    <Fact>
    Public Sub Karte_ZeigtDieBeobachtungenDerListeLagerichtig()
        ListeInKarte(eModule.Karte)
        Dim Karte = CType(P.Rufe("get__Karte"), Global.NORNERIO.MultiBaseCS.Forms.DevEx.OverViewMap)
        Dim Lage = Punkte(Karte, Karte.LayerProperties("Beobachtungen").PointStyle(2026).Farbe)
        Assert.Equal(4, Lage.Count)
        ' Gamma lies 1° north of Alpha, Beta 1° east of it, the fourth 2° east and 1° south
        Dim Gamma = Lage.OrderBy(Function(q) q.Y).First, Vierte = Lage.OrderBy(Function(q) q.Y).Last
        ' The other two both lie at 52°N. The one further west, with the smaller X, is Alpha.
        Dim Alpha = Lage.Except({Gamma, Vierte}).OrderBy(Function(q) q.X).First, Beta = Lage.Except({Gamma, Vierte}).OrderBy(Function(q) q.X).Last
        ' Pixels per degree. If Alpha is at x 300 and Beta at x 340, Grad is 40, and the fourth
        ' observation is expected near x 380 and 40 pixels below Alpha.
        Dim Grad = Beta.X - Alpha.X
        ' A spread of more than 20 pixels per degree keeps the 1.5 pixel tolerance meaningful.
        Assert.True(Grad > 20)
        Assert.InRange(Beta.Y - Alpha.Y, -1.5, 1.5)
        Assert.InRange(Gamma.X - Alpha.X, -1.5, 1.5)
        ' The same pixel scale is expected on both axes: Gamma sits one Grad above Alpha.
        Assert.InRange(Alpha.Y - Gamma.Y - Grad, -1.5, 1.5)
        Assert.InRange(Vierte.X - Alpha.X - 2 * Grad, -1.5, 1.5)
        Assert.InRange(Vierte.Y - Alpha.Y - Grad, -1.5, 1.5)

        ' the layer chosen in the navigation pane: colour gradient off, then green
        Darstellung(5751)
        Darstellung(5709)
        ' The exact colour Green is expected for all four dots.
        Assert.Equal(4, Punkte(Karte, Color.Green).Count)
    End Sub

    <Fact>
    Public Sub WebKarte_ZeigtBeobachtungenUndOrteUndBearbeitetEinenOrt()
        ListeInKarte(eModule.WebTileKarte)
        Dim Web = CType(P.Rufe("get__WebTileKarte"), Global.NORNERIO.MultiBaseCS.Forms.DevEx.MapView)
        Assert.Equal(4, Punkte(Web, Web.LayerProperties("Beobachtungen").PointStyle(2026).Farbe).Count)

        ' a provider of the map choice
        Dim Dienste = Ribbon.WebTileKarte_Kartenauswahl.ItemLinks.Cast(Of DevExpress.XtraBars.BarItemLink).Select(Function(l) l.Item).OfType(Of DevExpress.XtraBars.BarSubItem).
            SelectMany(Function(g) g.ItemLinks.Cast(Of DevExpress.XtraBars.BarItemLink).Select(Function(l) l.Item))
        ' The provider is found by the identifier of the WebTileProvider stored in the item's Tag.
        Dienste.First(Function(i) TypeOf i.Tag Is NORNERIO.Standard.WebTile.Provider.WebTileProvider AndAlso CType(i.Tag, NORNERIO.Standard.WebTile.Provider.WebTileProvider).Kennung = "OpenTopoMap").PerformClick()
        Assert.Equal("OpenTopoMap", Web.MapProvider.Kennung)

        ' places chosen in «Orte und Gebiete» go to the web map as their own layer
        Web.ClearOverlay("Orte und Gebiete")
        Dim Ctl = Orte()
        Ctl.GUID_SelectedOrt = Gamma
        Menuepunkt(Ctl, 1) ' In Webkarte zeigen
        ' The places layer draws its dots with style key 0.
        Dim Ort = Punkte(Web, Web.LayerProperties("Orte und Gebiete").PointStyle(0).Farbe)
        Assert.Equal(1, Ort.Count)

        ' a click on the place opens the place editor
        MitDialogen(Sub() Klick(Web, Ort(0), MouseButtons.Left),
                    Sub(f)
                        Assert.Equal("Gamma Quartier", Alle(Of TextBox)(f).First.Text)
                        f.DialogResult = DialogResult.Cancel
                    End Sub)
    End Sub

    ''' <summary>Clicks an item of the context menu of a module's list, as the mouse does (the menu's ItemClicked).</summary>
    Private Sub Menuepunkt(Modul As Control, Nummer As Integer)
        ' The list's context menu is reached through a private field. Nummer indexes Items, so
        ' separators count as items too.
        Dim m = CType(Feld(Modul, "__Menu"), ContextMenuStrip)
        ' Calling the protected OnItemClicked raises the strip's ItemClicked, so its handlers run
        ' without the menu being shown.
        GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(m, {New ToolStripItemClickedEventArgs(m.Items(Nummer))})
    End Sub

    ''' <summary>A mouse click at a point of the map control.</summary>
    Private Shared Sub Klick(Karte As Control, Stelle As PointF, Taste As MouseButtons)
        ' Click count 1. The point is rounded to whole pixels.
        Dim e As New MouseEventArgs(Taste, 1, CInt(Stelle.X), CInt(Stelle.Y), 0)
        ' Down, then up, on the protected handlers, in the order a real click arrives.
        For Each m In {"OnMouseDown", "OnMouseUp"}
            Karte.GetType.GetMethod(m, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Karte, {e})
        Next
    End Sub

    <Fact>
    Public Sub OrtInKarte_ZeigtDenOrtImKartendialog()
        Dim Ctl = Orte()
        Ctl.GUID_SelectedOrt = Beta
        MitDialogen(Sub() P.Klicke(4004),
                    Sub(f)
                        Dim Karte = Alle(Of Global.NORNERIO.MultiBaseCS.Forms.DevEx.MapView)(f).First
                        ' The dialog's map has an "Orte" layer holding one dot, for the selected
                        ' Beta.
                        Assert.Equal(1, Punkte(Karte, Karte.LayerProperties("Orte").PointStyle(0).Farbe).Count)
                        f.DialogResult = DialogResult.OK
                    End Sub)
    End Sub

    <Fact>
    Public Sub Kartenexport_SchreibtDieKarteAlsBild()
        ' Opening the export module first makes it available as the target of ListeInKarte.
        P.Klicke(clsEnums.eMenus.Kartenexport)
        ListeInKarte(eModule.Kartenexport)
        Dim Export = CType(P.Rufe("get__ExportMap"), Global.NORNERIO.MultiBaseCS.Forms.DevEx.ctlExportMap)
        ' All four seeded observations reach the export.
        Assert.Equal(4, Export.GUIDs_Daten_Count)
        ' A unique name in the temp folder keeps runs from overwriting each other's files.
        Dim Datei = Path.Combine(Path.GetTempPath(), "Karte_" & Guid.NewGuid.ToString("N") & ".png")
        Try
            MitDialogen(Sub() P.Klicke(5910),
                        Sub(f)
                            ' The file name box is found by its preset text "Karte.png".
                            Alle(Of ComboBox)(f).First(Function(c) c.Text = "Karte.png").Text = Datei ' the file name box
                            ' Both captions are accepted because the dialog's button text depends
                            ' on the system language.
                            Alle(Of Button)(f).First(Function(b) b.Text.Contains("Save") OrElse b.Text.Contains("Speichern")).PerformClick()
                        End Sub)
            Using b As New Bitmap(Datei)
                ' The export is expected to be written at 1600 x 1200 pixels.
                Assert.Equal(New Size(1600, 1200), b.Size)
            End Using
        Finally
            ' File.Delete does not throw when the file was never written.
            File.Delete(Datei)
        End Try
    End Sub

    <Fact>
    Public Sub Kartenexport_AusGesamterDatenbankZeigtAlleBeobachtungen()
        P.Klicke(clsEnums.eMenus.Kartenexport)
        Dim Export = CType(P.Rufe("get__ExportMap"), Global.NORNERIO.MultiBaseCS.Forms.DevEx.ctlExportMap)
        ' Clears the data first, so every dot drawn comes from the whole-database choice.
        Export.ClearData()
        P.Klicke(5902) ' Aus gesamter Datenbank
        Assert.Equal(4, Punkte(Export, Color.Red).Count)
    End Sub

    <Fact>
    Public Sub Kartenvorlage_ErstellenUndBearbeitenStelltDieEinstellungenWiederHer()
        P.Klicke(clsEnums.eMenus.Kartenexport)
        Dim Export = CType(P.Rufe("get__ExportMap"), Global.NORNERIO.MultiBaseCS.Forms.DevEx.ctlExportMap)
        ' A uniquely named template in the export's own template folder.
        Dim Datei = Path.Combine(Export.VorlagenOrdner, "Test_" & Guid.NewGuid.ToString("N") & ".xml")
        ' Builds a dialog handler for the given button caption. The editable combo box is the file
        ' name field, and & is stripped because it marks a mnemonic in the caption.
        Dim Dateiwahl = Function(Knopf As String) CType(Sub(f As Form)
                                                            Alle(Of ComboBox)(f).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = Datei
                                                            Alle(Of Button)(f).First(Function(b) b.Text.Replace("&", "") = Knopf).PerformClick()
                                                        End Sub, Action(Of Form))
        Try
            Export.Caption_Text = "Fledermäuse 2026"
            MitDialogen(Sub() P.Klicke(5913), Dateiwahl("Save")) ' Kartenvorlage erstellen
            Assert.True(File.Exists(Datei))
            ' Changes the caption and a layer's visibility after saving, so the reload must
            ' restore both.
            Export.Caption_Text = "anders"
            Export.LayerVisible("Beobachtungen") = False
            MitDialogen(Sub() P.Klicke(5914), Dateiwahl("Open")) ' Kartenvorlage bearbeiten
            Assert.Equal("Fledermäuse 2026", Export.Caption_Text)
            Assert.True(Export.LayerVisible("Beobachtungen"))
        Finally
            File.Delete(Datei)
        End Try
    End Sub

    <Fact>
    Public Sub Ortsfilter_TypUndGeometrietypGeltenZusammen()
        Dim Ctl = Orte()
        Waehle(Ribbon.OrteUndGebiete_MaxOrteDropButton, 0)
        Waehle(Ribbon.OrteUndGebiete_OrtstypDropButton, 2) ' Gebiet: Beta and the 100 extra places
        ' Beta and the 100 extra places are type 2.
        Assert.Equal(101, Ctl.List_NumRows)
        P.Klicke(4023) ' Punkt: Beta is an area
        Assert.Equal(100, Ctl.List_NumRows)
        ' A geometry filter alone still counts as a filter.
        Assert.True(Ctl.HasFilter)
        Waehle(Ribbon.OrteUndGebiete_OrtstypDropButton, 0)
        ' The 100 extra places plus Alpha and Gamma, which all have the geometry type this filter
        ' shows.
        Assert.Equal(102, Ctl.List_NumRows) ' all point places
        P.Klicke(4022)
        Assert.False(Ctl.HasFilter)
    End Sub

    <Fact>
    Public Sub Ortseditor_NimmtDezimalkommaUndVerlangtEineBezeichnung()
        Orte()
        MitDialogen(Sub() P.Rufe("EditOrtIntern", Delta),
                    Sub(f)
                        Dim Felder = Alle(Of TextBox)(f).ToList, Speichern = Alle(Of Button)(f).First(Function(b) b.Text = "Speichern")
                        ' A name made only of a blank counts as missing.
                        Felder(0).Text = " "
                        Speichern.PerformClick()
                        Assert.True(f.Visible) ' no name: the dialog stays open and nothing is saved
                        ' The longitude is still the seeded 12.
                        Assert.Equal(12.0, CDbl(Tabelle("SELECT xWGS84 FROM tblGeometrie WHERE GUID_Ort = @p0", Delta).Rows(0)(0)))
                        Felder(0).Text = "Delta Teich"
                        ' The longitude box is found by its shown value "12". The decimal comma in
                        ' "12,5" must be stored as 12.5.
                        Felder.First(Function(t) t.Text = "12").Text = "12,5"
                        Speichern.PerformClick()
                    End Sub)
        Assert.Equal(12.5, CDbl(Tabelle("SELECT xWGS84 FROM tblGeometrie WHERE GUID_Ort = @p0", Delta).Rows(0)(0)))
        ' Restores the seed value so other tests find Delta at 12.
        Sql("UPDATE tblGeometrie SET xWGS84 = 12 WHERE GUID_Ort = @p0", Delta)
    End Sub

    <Fact>
    Public Sub Karte_KlickAufEinenPunktOeffnetSeineBeobachtung()
        ListeInKarte(eModule.Karte)
        Dim Karte = CType(P.Rufe("get__Karte"), Global.NORNERIO.MultiBaseCS.Forms.DevEx.OverViewMap)
        Dim Lage = Punkte(Karte, Karte.LayerProperties("Beobachtungen").PointStyle(2026).Farbe)
        Klick(Karte, Lage.OrderBy(Function(q) q.Y).First, MouseButtons.Left) ' the northernmost: Gamma's observation
        Dim Eingabe As Object = P.Rufe("get__Eingabe")
        ' The observation GUID ending in 3 belongs to Gamma's observation.
        Assert.Equal("{1B000000-0000-0000-0000-000000000003}", CStr(Eingabe.GUID_Daten))
    End Sub

    <Fact>
    Public Sub WebKarte_RechtsklickAufEinenBewertetenOrtZeigtSeineFFHDaten()
        ' INSERT OR IGNORE lets the statement run again without failing once the assessment row
        ' exists. It gives Alpha an assessment.
        Sql("INSERT OR IGNORE INTO tblFFHBewertungen (GUID_Bewertung, ID_Art, ID_LRT, GUID_Ort, Jahr, Bewertung) VALUES ('{0B000000-0000-0000-0000-000000000001}', 0, 0, @p0, 2025, 1)", Alpha)
        Dim Ctl = Orte()
        ' Removes every overlay from the web map, if one exists, so only Alpha's dot is drawn.
        CType(P.Rufe("get__WebTileKarte"), Global.NORNERIO.MultiBaseCS.Forms.DevEx.MapView)?.ClearOverlays()
        Ctl.GUID_SelectedOrt = Alpha
        Menuepunkt(Ctl, 1) ' In Webkarte zeigen
        Dim Web = CType(P.Rufe("get__WebTileKarte"), Global.NORNERIO.MultiBaseCS.Forms.DevEx.MapView)
        Dim Ort = Punkte(Web, Web.LayerProperties("Orte und Gebiete").PointStyle(0).Farbe)
        ' Single throws unless exactly one dot is found.
        Klick(Web, Ort.Single, MouseButtons.Right)
        Dim Menue = CType(Feld(Web, "_PunktMenu"), ContextMenuStrip)
        ' The second item of the point menu, FFH data, is expected to be enabled for an assessed
        ' place.
        Assert.True(Menue.Items(1).Enabled)
        ' The popup is closed before its item is clicked, so it does not stay open.
        Menue.Close()
        Menue.Items(1).PerformClick() ' FFH-Daten anzeigen
        ' The click switches the navigation pane to the FFH monitoring page.
        Assert.Equal(eModule.FFHMonitoring, CType(P.Feld("_NavBarControlEx"), Object).SelectedPage)
    End Sub

    <Fact>
    Public Sub Kartendialog_RechnetUTMKoordinatenNachWGS84Um()
        P.Klicke(clsEnums.eMenus.Eingabe)
        Dim Text As String = ""
        ' ETRS89 / UTM 32N: 500000 m east is the zone's central meridian 9°E; 5761038 m north is 52°N
        MitDialogen(Sub() P.Rufe("ShowPointInMap", "", "", "", 500000.0, 5761038.0, 25832L, False),
                    Sub(f)
                        Text = Alle(Of Label)(f).First.Text
                        f.DialogResult = DialogResult.OK
                    End Sub)
        ' The dialog's first label is split at spaces. Longitude is expected as the second word
        ' and latitude as the fourth.
        Dim Werte = Text.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        ' The comparison uses 4 decimal places.
        Assert.Equal(9.0, Double.Parse(Werte(1), Globalization.CultureInfo.InvariantCulture), 4)
        Assert.Equal(52.0, Double.Parse(Werte(3), Globalization.CultureInfo.InvariantCulture), 4)
    End Sub

    <Fact>
    Public Sub EigeneKarte_LiegtNachIhrerWorldFileUnterDenPunkten()
        Dim Bild = BlaueKarte()
        Try
            ListeInKarte(eModule.Karte)
            Dim Karte = CType(P.Rufe("get__Karte"), Global.NORNERIO.MultiBaseCS.Forms.DevEx.OverViewMap)
            Darstellung(5507) ' Punktgenau
            ' LoadMyMaps reports with True that the picture was loaded.
            Assert.True(CBool(P.Rufe("LoadMyMaps", Bild)))
            Dim Lage = Punkte(Karte, Karte.LayerProperties("Beobachtungen").PointStyle(2026).Farbe)
            Dim Gamma = Lage.OrderBy(Function(q) q.Y).First, Vierte = Lage.OrderBy(Function(q) q.Y).Last
            Dim Alpha = Lage.Except({Gamma, Vierte}).OrderBy(Function(q) q.X).First, Beta = Lage.Except({Gamma, Vierte}).OrderBy(Function(q) q.X).Last
            Dim Grad = Beta.X - Alpha.X
            Using b As New Bitmap(Karte.ClientSize.Width, Karte.ClientSize.Height), g = Graphics.FromImage(b)
                Karte.DrawMap(g, b.Width, b.Height)
                ' Turns a longitude and latitude into a pixel, using Alpha as 9°/52° and Grad per
                ' degree. For example, 8.2/53.8 gives x = Alpha.X − 0.8·Grad and y = Alpha.Y −
                ' 1.8·Grad.
                Dim Farbe = Function(Laenge As Double, Breite As Double) b.GetPixel(CInt(Alpha.X + (Laenge - 9) * Grad), CInt(Alpha.Y - (Breite - 52) * Grad)).ToArgb
                ' Two points 0.2° inside opposite corners of the picture must be blue.
                Assert.Equal(Color.Blue.ToArgb, Farbe(8.2, 53.8))
                Assert.Equal(Color.Blue.ToArgb, Farbe(11.8, 50.2))
                ' Points just outside the picture's edges must stay white.
                Assert.Equal(Color.White.ToArgb, Farbe(12.3, 52))
                Assert.Equal(Color.White.ToArgb, Farbe(10, 54.3))
            End Using
        Finally
            KarteEntfernen(Bild)
        End Try
    End Sub

    ''' <summary>A blue picture of 100 x 100 pixels covering 8°-12°E, 50°-54°N (its world file beside it).</summary>
    Private Shared Function BlaueKarte() As String
        Dim Bild = Path.Combine(Path.GetTempPath(), "Karte_" & Guid.NewGuid.ToString("N") & ".png")
        Using b As New Bitmap(100, 100), g = Graphics.FromImage(b)
            g.Clear(Color.Blue)
            b.Save(Bild, Imaging.ImageFormat.Png)
        End Using
        ' The world file gives 0.04° per pixel east, no rotation, −0.04° per pixel in y because
        ' rows run south, and 8.02/53.98 as the centre of the top-left pixel. 100 pixels × 0.04
        ' covers 8° to 12° and 50° to 54°.
        File.WriteAllLines(Path.ChangeExtension(Bild, ".pgw"), {"0.04", "0", "0", "-0.04", "8.02", "53.98"})
        Return Bild
    End Function

    Private Sub KarteEntfernen(Bild As String)
        ' The map is unloaded with an empty path before its files are deleted.
        P.Rufe("LoadMyMaps", "")
        File.Delete(Path.ChangeExtension(Bild, ".pgw"))
        File.Delete(Bild)
    End Sub

    <Fact>
    Public Sub EigeneKarte_StehtInDerEbenenlisteDerNavigationsleiste()
        Dim Bild = BlaueKarte()
        Try
            ListeInKarte(eModule.Karte)
            P.Rufe("LoadUserMaps", Bild) ' Kartenauswahl -> Karte hinzufügen, the file chosen
            Dim Ebenen As Object = Feld(P.Feld("_NavBarControlEx"), "__MapLayersKarte")
            ' The first layer of the navigation pane's layer list carries the picture's file name
            ' as its caption.
            Assert.Equal(Path.GetFileName(Bild), CStr(Ebenen.MapLayers.Layer(0).Caption))
        Finally
            KarteEntfernen(Bild)
        End Try
    End Sub

    <Fact>
    Public Sub Karte_MTBRasterZeichnetDiePunkteInDieMitteIhresBlatts()
        ListeInKarte(eModule.Karte)
        Dim Karte = CType(P.Rufe("get__Karte"), Global.NORNERIO.MultiBaseCS.Forms.DevEx.OverViewMap)
        Darstellung(5513) ' MTB: Alpha (9°E, 52°N) is drawn in the middle of its sheet of 10' x 6', at 9°05' E, 52°03' N
        ' Alpha: the southern one of the two western points
        Dim Alpha = Punkte(Karte, Karte.LayerProperties("Beobachtungen").PointStyle(2026).Farbe).OrderBy(Function(q) Math.Round(q.X / 5)).ThenByDescending(Function(q) q.Y).First
        ' The map's private ToWGS84 turns the dot's pixel back into longitude and latitude.
        Dim Lage = CType(GetType(Global.NORNERIO.MultiBaseCS.Forms.DevEx.MapViewer).GetMethod("ToWGS84", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Karte, {New Point(CInt(Alpha.X), CInt(Alpha.Y))}), PointF)
        ' 9°05' is about 9.083°.
        Assert.InRange(Lage.X, 9.07F, 9.1F)
        ' 52°03' is 52.05°.
        Assert.InRange(Lage.Y, 52.04F, 52.06F)
    End Sub

    ''' <summary>A display item of the Karte tab for the layer chosen in the navigation pane.</summary>
    Private Sub Darstellung(Id As Integer)
        Dim Nav As Object = P.Feld("_NavBarControlEx")
        ' The display items act on the layer selected in the navigation pane, so "Beobachtungen"
        ' is chosen before the click.
        Nav.SelectedLayerKey(eModule.Karte) = "Beobachtungen"
        P.Klicke(Id)
    End Sub

End Class
