Imports System.IO
Imports System.Reflection
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports Xunit

Public Class StammdatenTests
    Implements IClassFixture(Of GestartetesProgramm)

    Private ReadOnly P As GestartetesProgramm

    Public Sub New(Programm As GestartetesProgramm)
        P = Programm
    End Sub

#Region "Helpers"

    ''' <summary>
    ''' Type.GetField with DeclaredOnly finds only fields declared on that exact type, and private
    ''' fields of base classes are never returned for a derived type. The loop therefore climbs
    ''' BaseType until a match is found, and throws MissingFieldException when none is.
    ''' </summary>
    Private Shared Function Feld(Objekt As Object, Name As String) As Object
        Dim t = Objekt.GetType()
        While t IsNot Nothing
            Dim f = t.GetField(Name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return f.GetValue(Objekt)
            t = t.BaseType
        End While
        Throw New MissingFieldException(Name)
    End Function

    ''' <summary>Exports the reference list of the birds (Export tab, Referenzlisten, «Vögel») into this file.</summary>
    Private Function ExportiereVoegel(Endung As String) As String
        ' A GUID keeps each export file unique, and the extension chooses the format the tests
        ' check (.xlsx, .ods or .mdb).
        Dim Pfad = Path.Combine(Path.GetTempPath(), "Referenzliste_" & Guid.NewGuid.ToString("N") & Endung)
        ' MitDialogen clicks button 5294 and answers the file dialog with Pfad, while Meldungen
        ' gathers the messages shown meanwhile.
        Dim Log = Meldungen(Sub() MitDialogen(Sub() P.Klicke(5294), Dateidialog(Pfad)))
        ' Callers split the result at "|": element 0 is the message log and element 1 is the path.
        Return Log & "|" & Pfad
    End Function

    Private Function Voegel() As List(Of String)
        Dim App = P.Hauptfenster.Application
        ' Category 4 holds the birds; only the German names are returned, in database order.
        Return App.NetObjects.Access.GetDataTable(App.Database.OLEDBConnection, "SELECT Art_Deutsch FROM tblArten WHERE ID_Kategorie = 4", Nothing).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToList
    End Function

    ''' <summary>«Neuer Eintrag» in the master data shown, the values (column=value) typed in, stored with «Änderungen speichern».</summary>
    Private Sub NeuerEintrag(ParamArray Werte As String())
        Dim Stammdaten = P.Rufe("get__Stammdaten")
        Dim Grid = CType(Feld(Stammdaten, "_Grid"), DataGridView)
        P.Klicke(3102) ' Neuer Eintrag: an empty row to type in
        For Each Wert In Werte
            ' Each value has the form "Spalte=Wert" and is split at "=": part 0 names the grid
            ' column and part 1 is the text. For example, "Art_Deutsch=Testsänger" puts Testsänger
            ' into the Art_Deutsch cell, while "a=b=c" would enter only b.
            Grid.CurrentCell = Grid.CurrentRow.Cells(Wert.Split("="c)(0))
            Grid.BeginEdit(True)
            Grid.EditingControl.Text = Wert.Split("="c)(1)
            ' Marking the cell dirty makes EndEdit commit the typed text to the row; setting the
            ' editing control's text by itself does not.
            Grid.NotifyCurrentCellDirty(True)
            Grid.EndEdit()
        Next
        ' context menu «Änderungen speichern»
        Dim Menue = CType(Feld(Stammdaten, "__Menu"), ContextMenuStrip)
        ' (Mono's PerformClick raises only the item's Click: the strip's click event is raised as a mouse click does)
        GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Menue, {New ToolStripItemClickedEventArgs(Menue.Items(0))})
    End Sub

#End Region

    <Fact>
    Public Sub NeueArtInDenStammdaten_StehtInDerArtenauswahlDerEingabe()
        ' The bird master data is shown so that the new entry lands in tblArten.
        P.Hauptfenster.ShowStammdaten(eMasterData.Species_Voegel, 0, "")
        NeuerEintrag("ID_Kategorie=4", "Art_Deutsch=Testsänger", "Art_Wissenschaftlich=Sylvia probatoria")

        ' A new entry form is opened for the bird category.
        P.Rufe("Eingabe_New", CInt(eKategorie.Voegel), 0, 0)
        Dim Eingabe As Object = P.Rufe("get__Eingabe")
        ' ReLoadCombos makes the species box reread tblArten, so the species saved a moment
        ' earlier appears in it.
        Eingabe.ReLoadCombos()
        Dim Arten = CType(Feld(Eingabe, "cboArt"), ComboBox)
        Assert.Contains("Testsänger", Arten.Items.Cast(Of Object).Select(Function(i) Arten.GetItemText(i)))
    End Sub

    <Fact>
    Public Sub Referenzliste_Voegel_AlsXlsxExportiert()
        ' The ribbon is reached through its private field and called late-bound.
        Assert.True(CBool(CObj(P.Feld("_Ribbon")).ButtonIsVisible(5284))) ' Export tab, «Referenzlisten»
        Dim Ergebnis = ExportiereVoegel(".xlsx").Split("|"c)
        Dim Pfad = Ergebnis(1)
        Assert.Contains("Export abgeschlossen", Ergebnis(0))
        Using Mappe As New ClosedXML.Excel.XLWorkbook(Pfad)
            Dim Blatt = Mappe.Worksheets.First
            ' The column is found by its header text, so the check does not depend on the order of
            ' the columns.
            Dim Spalte = Blatt.Row(1).CellsUsed().First(Function(c) c.GetString = "Art_Deutsch").Address.ColumnNumber
            ' Skip(1) leaves out the header row.
            Dim Namen = Blatt.RowsUsed().Skip(1).Select(Function(r) r.Cell(Spalte).GetString).ToList
            ' Both lists are sorted before comparing, so only their contents count, duplicates
            ' included.
            Assert.Equal(Voegel().OrderBy(Function(s) s), Namen.OrderBy(Function(s) s))
        End Using
        File.Delete(Pfad)
    End Sub

    <Fact>
    Public Sub Referenzliste_AlsOdsGeschrieben_MdbGemeldet()
        Dim Ergebnis = ExportiereVoegel(".ods").Split("|"c)
        ' the zip reader of the framework, bound late (the test project has no reference to it)
        Using Strom = File.OpenRead(Ergebnis(1)), Zip = CType(Activator.CreateInstance(Type.GetType("System.IO.Compression.ZipArchive, System.IO.Compression, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089", True), Strom), IDisposable)
            Dim Z As Object = Zip
            ' ODF packages store the "mimetype" entry first, so this checks that the file is a
            ' valid ODF spreadsheet.
            Assert.Equal("mimetype", CStr(Z.Entries(0).FullName))
            Dim Inhalt = Xml.Linq.XDocument.Load(CType(Z.GetEntry("content.xml").Open(), Stream))
            ' Paragraphs are matched by local name "p", ignoring the namespace prefix; each cell's
            ' text sits in one.
            Dim Texte = Inhalt.Descendants().Where(Function(e) e.Name.LocalName = "p").Select(Function(e) e.Value).ToList
            ' Every bird name must appear as the text of some paragraph.
            Assert.True(Voegel().All(Function(v) Texte.Contains(v)))
        End Using
        File.Delete(Ergebnis(1))

        Ergebnis = ExportiereVoegel(".mdb").Split("|"c)
        Assert.Contains("Access-Datenbanken können hier nicht erstellt werden", Ergebnis(0))
        ' The refusal must leave no file behind.
        Assert.False(File.Exists(Ergebnis(1)))
    End Sub

    <Fact>
    Public Sub Artensteckbrief_BerechnetDieAdresseDerArt()
        ' eBrowserType is a private nested enum, so its value 1 is built with Enum.ToObject rather
        ' than named.
        Dim Typ = GetType(Global.MultiBaseCS.frmRibbon).GetNestedType("eBrowserType", BindingFlags.NonPublic)
        P.Rufe("ShowArtensteckbrief", [Enum].ToObject(Typ, 1), 405)
        Dim Browser As Object = P.Rufe("get__Browser")
        Assert.Equal(405, CInt(Browser.Tag))
        ' The address is built from the species id, 405 here, followed by the species name.
        Assert.StartsWith("https://www.artensteckbrief.de/405/artname/", CType(Browser.Source, Uri).AbsoluteUri)
    End Sub

    <Fact>
    Public Sub Referenzpflege_OhneAnmeldungAmBenutzerkontoNichtZugaenglich()
        ' the sign-in server can't be had here: the module is refused with the licence message, and its search does nothing
        Dim Log = Meldungen(Sub() P.Rufe("StoreAndSelect_Modul", NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Referenzlistenpflege))
        Assert.Contains("Anmeldung", Log)
        ' With the module refused, the control is never created, so the getter returns Nothing.
        Assert.Null(P.Rufe("get__Referenzpflege"))
        P.Rufe("ArtensucheReferenz", eKategorie.Voegel)
        ' The species search must not switch the navigation to the refused module.
        Assert.NotEqual(NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Referenzlistenpflege, CObj(P.Rufe("get_NavBarControlEx")).SelectedPage)
    End Sub

    <Fact>
    Public Sub Zeilenlimit_UndSQLFilter_BegrenzenDieListe()
        P.Hauptfenster.ShowStammdaten(eMasterData.Species_AlleArten, 0, "")
        Dim Stammdaten As Object = P.Rufe("get__Stammdaten")
        ' A throwaway ribbon button whose Tag holds the limit is passed to the handler, as if it
        ' had been chosen from the drop button.
        Dim Limit = Sub(n As Integer) P.Rufe("MaxStammdaten_Clicked", Nothing, New DevExpress.XtraBars.ItemClickEventArgs(New DevExpress.XtraBars.BarButtonItem With {.Tag = n}, Nothing))
        ' The current limit is saved and restored in Finally, so the other tests sharing the
        ' fixture keep their row limit.
        Dim Vorher = CInt(P.Feld("_Max_Count_Stammdaten"))
        Try
            Limit(2) ' row limit of the ribbon's drop button
            ' The limit of 2 caps the species list, which holds more than two rows, at exactly 2.
            Assert.Equal(2, CInt(Stammdaten.NumRows))
            ' Raising the limit to 1000 lets the filter, not the cap, decide the row count.
            Limit(1000)
            Assert.True(CBool(Stammdaten.SetFilter("WHERE ID_Kategorie = 4")))
            Assert.Equal(Voegel().Count, CInt(Stammdaten.NumRows))
            ' a filter the database refuses: False, and the list keeps the filter it had
            Assert.False(CBool(Stammdaten.SetFilter("ID_Kategorie = = 4")))
            Assert.Equal("WHERE ID_Kategorie = 4", CStr(Stammdaten.FilterText))
            Assert.Equal(Voegel().Count, CInt(Stammdaten.NumRows))
        Finally
            Limit(Vorher)
        End Try
    End Sub

    <Fact>
    Public Sub BeobachtungenEinerArt_WerdenInDerListeGezeigt()
        Dim App = P.Hauptfenster.Application
        ' Two rows for 401 and one for 402: the extra species shows that the list filters by
        ' species.
        For Each Art In {401, 401, 402}
            App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "INSERT INTO tblDaten (GUID_Daten, ID_Art, Datum, Anzahl, Flag_Deleted) VALUES (@p0, @p1, @p2, 1, 0)",
                                                  clsAccess.Parameter("{" & Guid.NewGuid.ToString.ToUpperInvariant & "}", Art, New Date(2026, 5, 1)))
        Next
        ' The count covers every 401 row, including rows added by earlier tests, so the list must
        ' show all of them.
        Dim nAmsel = CInt(App.NetObjects.Access.DCount(App.Database.OLEDBConnection, "*", "tblDaten", "ID_Art = 401", 0, Nothing, True))
        P.Hauptfenster.ShowStammdaten(eMasterData.Species_Voegel, 0, "")
        Dim Stammdaten As Object = P.Rufe("get__Stammdaten")
        Stammdaten.ArtenTree_GotoArt("", 401) ' the Amsel selected
        ' context menu «Beobachtungen suchen»
        Dim Menue = CType(Feld(Stammdaten, "__Menu"), ContextMenuStrip)
        ' Item 1 of the context menu is «Beobachtungen suchen»; it is raised the same way
        ' NeuerEintrag raises item 0.
        GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Menue, {New ToolStripItemClickedEventArgs(Menue.Items(1))})
        Dim Liste As Object = P.Rufe("get__Liste")
        Assert.Equal(NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Datensaetze_Kategorien, CObj(P.Rufe("get_NavBarControlEx")).SelectedPage)
        Assert.Equal(nAmsel, CInt(Liste.NumFilteredRows))
    End Sub

    <Fact>
    Public Sub FehlendeTaxa_WerdenAusDenBeobachtungenAngelegt()
        Dim App = P.Hauptfenster.Application
        ' No species 98765 exists, so this observation refers to a missing taxon.
        App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "INSERT INTO tblDaten (GUID_Daten, ID_Art, Datum, Anzahl, Flag_Deleted) VALUES (@p0, 98765, @p1, 1, 0)",
                                              clsAccess.Parameter("{" & Guid.NewGuid.ToString.ToUpperInvariant & "}", New Date(2026, 5, 2)))
        Dim Taxon = Function() CInt(App.NetObjects.Access.DCount(App.Database.OLEDBConnection, "*", "tblArten", "ID_Art = 98765", 0, Nothing, True))
        Assert.Equal(0, Taxon())
        ' reference-list tab, «Fehlende Taxa anlegen»: the dialog lists the species id, «Anlegen» creates it
        MitDialogen(Sub() P.Klicke(10513), Sub(f)
                                                Assert.Contains(98765, Alle(Of ListBox)(f).First.Items.Cast(Of Integer))
                                                DirectCast(f.AcceptButton, Button).PerformClick()
                                            End Sub)
        Assert.Equal(1, Taxon())
    End Sub

    <Fact>
    Public Sub Literaturzitate_ZeigenDieLiteraturDerDatenbank()
        Dim App = P.Hauptfenster.Application
        ' A citation is stored so its text can be found in the generated list.
        App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "INSERT INTO tblQuellen (GUID_Quelle, Quelle) VALUES (@p0, @p1)",
                                              clsAccess.Parameter("{" & Guid.NewGuid.ToString.ToUpperInvariant & "}", "Dietz (2007): Handbuch der Fledermäuse"))
        ' master-data tab, «Literaturzitate»: the literature list
        P.Hauptfenster.ShowStammdaten(eMasterData.Beobachter, 0, "")
        P.Klicke(3113)
        ' The master data must now show the literature type.
        Assert.Equal(eMasterData.Literature, CType(CObj(P.Rufe("get__Stammdaten")).Type, eMasterData))
        ' BatBase panel, «Literaturzitate»: the citations as text
        P.Klicke(eMenus.BatBase)
        Dim Text = ""
        ' The callback copies the text of the first TextBox and closes the form, so MitDialogen
        ' can return.
        MitDialogen(Sub() P.Rufe("NavBarControlEx_BatBaseAction", eMenuConstants.BatBase_Literaturzitate), Sub(f)
                                                                                                             Text = Alle(Of TextBox)(f).First.Text
                                                                                                             f.Close()
                                                                                                         End Sub)
        Assert.Contains("Dietz (2007): Handbuch der Fledermäuse", Text)
    End Sub

    <Fact>
    Public Sub StammdatenDerNavigation_ZeigenIhreZeilen_NeueEintraegeWerdenGespeichert()
        Dim App = P.Hauptfenster.Application
        Dim Anzahl = Function(Tabelle As String) CInt(App.NetObjects.Access.DCount(App.Database.OLEDBConnection, "*", Tabelle, "", 0, Nothing, True))
        ' The private dictionary _ModuleControls maps each module to its panel; the Stammdaten
        ' panel holds both popup menus.
        Dim Panel = CType(Feld(P.Rufe("get_NavBarControlEx"), "_ModuleControls"), IDictionary)(NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Stammdaten)
        ' each entry of the navigation bar's «Weitere Stammdaten» and «Stammdaten BatBase» lists the rows of its table
        For Each Eintrag As DevExpress.Utils.Menu.DXMenuItem In CType(Feld(Panel, "_mnuWeitereStammdaten"), DevExpress.Utils.Menu.DXPopupMenu).Items.Concat(CType(Feld(Panel, "_mnuBatBase"), DevExpress.Utils.Menu.DXPopupMenu).Items)
            ' DoEvents lets the UI finish the work the click queued before the shown master data
            ' is read.
            Eintrag.GenerateClickEvent()
            System.Windows.Forms.Application.DoEvents()
            Dim Stammdaten As Object = P.Rufe("get__Stammdaten")
            If CType(Stammdaten.Type, eMasterData) = eMasterData.CustomSql Then Continue For ' the SQL editor, no table
            Assert.True(CBool(Stammdaten.IsGridVisible), Eintrag.Caption)
            ' The shown row count must equal the table's full row count.
            Assert.Equal(Anzahl(CStr(Stammdaten.Data.TableName)), CInt(Stammdaten.NumRows))
        Next
        For Each Typ In {eMasterData.Nachweistypen, eMasterData.Units}
            P.Hauptfenster.ShowStammdaten(Typ, 0, "")
            Dim Daten As Object = CObj(P.Rufe("get__Stammdaten")).Data
            Dim Tabelle = CStr(Daten.TableName), Vorher = Anzahl(Tabelle)
            ' Data.Columns is a comma-separated column list whose second entry is the name column.
            ' For example, "ID, Name" gives "Name=Testeintrag".
            NeuerEintrag(CStr(Daten.Columns).Split(","c)(1).Trim & "=Testeintrag") ' the name column
            Assert.Equal(Vorher + 1, Anzahl(Tabelle))
        Next
    End Sub

    <Fact>
    Public Sub SQLEditor_AnweisungFiltertDieBeobachtungsliste()
        Dim App = P.Hauptfenster.Application
        Dim Guids As New List(Of String)
        ' Two observations with counts 3 and 77 are inserted; their GUIDs are kept in insertion
        ' order.
        For Each Anzahl In {3, 77}
            Guids.Add("{" & Guid.NewGuid.ToString.ToUpperInvariant & "}")
            App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "INSERT INTO tblDaten (GUID_Daten, ID_Art, Datum, Jahr, Anzahl, Flag_Deleted) VALUES (@p0, 1, @p1, 2026, @p2, 0)",
                New Dictionary(Of String, Object) From {{"@p0", Guids.Last}, {"@p1", New Date(2026, 5, 1)}, {"@p2", Anzahl}})
        Next
        ' the list's context menu opens the SQL editor of the master data
        P.Klicke(clsEnums.eMenus.Liste)
        Dim Liste As Object = P.Rufe("get__Liste")
        Dim Menue = CType(Feld(Liste, "__Menu"), ContextMenuStrip)
        ' The SQL editor item is found by its Tag "Q" instead of its position.
        Dim Eintrag = Menue.Items.Cast(Of ToolStripItem).First(Function(i) CStr(i.Tag) = "Q")
        ' (a menu that was never shown has no parent under Mono, so its handler is called as a click on it calls it)
        Liste.GetType().GetMethod("_Menu_ItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Liste, {Menue, New ToolStripItemClickedEventArgs(Eintrag)})
        Dim Stammdaten = P.Rufe("get__Stammdaten")
        ' The statement is typed into the editor and run with its button, as a user would.
        CType(Feld(Stammdaten, "_SQLText"), TextBox).Text = "WHERE tblDaten.Anzahl = 77"
        CType(Feld(Stammdaten, "__SQLRun"), Button).PerformClick()
        ' Only the second observation, the one with count 77, may remain in the filtered list.
        Assert.Equal({Guids(1)}, CType(Liste.FilterItems, List(Of clsBeobachtungData)).Select(Function(d) d.GUID_Daten))
    End Sub

End Class
