Imports System.Reflection
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports Xunit

''' <summary>
''' The observation list as a user drives it: opened from the ribbon, filtered from the navigation bar,
''' the ribbon, the filter dialogs and other modules, and handing its selection on. The database holds
''' 150 observations: Anzahl 1..150, dates from 2 Jan 2026 on, odd ones Erdkröte (101), even ones
''' Zauneidechse (104); the first ten lie at 10.5/52.5, the others at 9.7/52.3; the first three are
''' bookmarked; the first one was entered three days ago, the second 20 hours ago, the others now.
''' </summary>
Public Class ListeTests
    Implements IClassFixture(Of GestartetesProgramm)

    Private ReadOnly P As GestartetesProgramm

    Public Sub New(Programm As GestartetesProgramm)
        P = Programm
        Dim App = P.Hauptfenster.Application
        If CInt(App.NetObjects.Access.DCount(App.Database.OLEDBConnection, "*", "tblDaten", "", 0, Nothing, True)) > 0 Then Exit Sub
        For i As Integer = 1 To 150
            App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection,
                "INSERT INTO tblDaten (GUID_Daten, ID_Art, Datum, Jahr, Anzahl, xWGS84, yWGS84, Flag_Deleted, Flag_Lesezeichen, Erstellt_Am) VALUES (@p0, @p1, @p2, 2026, @p3, @p4, @p5, 0, @p6, @p7)",
                New Dictionary(Of String, Object) From {{"@p0", "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"}, {"@p1", If(i Mod 2 = 1, 101, 104)},
                                                        {"@p2", New Date(2026, 1, 1).AddDays(i)}, {"@p3", i}, {"@p4", If(i <= 10, 10.5, 9.7)}, {"@p5", If(i <= 10, 52.5, 52.3)},
                                                        {"@p6", If(i <= 3, 1, 0)}, {"@p7", If(i = 1, Date.Now.AddDays(-3), If(i = 2, Date.Now.AddHours(-20), Date.Now))}})
        Next
    End Sub

    Private ReadOnly Property Liste As Object
        Get
            Return P.Rufe("get__Liste")
        End Get
    End Property

    Private ReadOnly Property Treffer As String
        Get
            Return CStr(Liste.TrefferText)
        End Get
    End Property

    Private Sub Zeilengrenze(Wert As Integer)
        Dim Grenze = CType(P.Rufe("get__MainRibbon"), Global.MultiBaseCS.clsMainRibbon).Liste_MaxListDropButton
        Grenze.ItemLinks.Cast(Of DevExpress.XtraBars.BarItemLink).First(Function(l) Equals(l.Item.Tag, Wert)).Item.PerformClick()
    End Sub

    ''' <summary>The list opened with no filter and room for all rows.</summary>
    Private Sub OeffneListe()
        Zeilengrenze(1000)
        P.Klicke(clsEnums.eMenus.Liste)
        P.Klicke(5120) ' Filter entfernen
    End Sub

    Private Function Grid() As DataGridView
        Return DirectCast(GetType(NORNERIO.MultiBaseCS.Forms.DevEx.ctlGridBase).GetProperty("Grid", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Liste), DataGridView)
    End Function

    Private Function Zeilenwerte(Spalte As String) As List(Of Integer)
        Return Grid().Rows.Cast(Of DataGridViewRow).Select(Function(r) CInt(r.Cells(Spalte).Value)).ToList
    End Function

    Private Function Anzahl(Tabelle As String, Bedingung As String) As Integer
        Dim App = P.Hauptfenster.Application
        Return CInt(App.NetObjects.Access.DCount(App.Database.OLEDBConnection, "*", Tabelle, Bedingung, 0, Nothing, True))
    End Function

    Private Sub Ausfuehren(Sql As String, ParamArray Werte As Object())
        Dim App = P.Hauptfenster.Application
        Dim d As New Dictionary(Of String, Object)
        For i = 0 To Werte.Length - 1
            d.Add("@p" & i, Werte(i))
        Next
        App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, Sql, d)
    End Sub

    ''' <summary>Clicks the entry of the list's context menu with this tag, as the menu reports a click.</summary>
    Private Sub Kontextmenue(Tag As String)
        Dim Menue = Grid().ContextMenuStrip
        GetType(ToolStrip).GetMethod("OnItemClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Menue,
            {New ToolStripItemClickedEventArgs(Menue.Items.Cast(Of ToolStripItem).First(Function(i) CStr(i.Tag) = Tag))})
    End Sub

#Region "Dialoge bedienen"

    ''' <summary>Runs the call; each dialog that opens meanwhile is served by the next handler, one without a handler left is cancelled.</summary>
    Private Sub MitDialogen(Aufruf As Action, ParamArray Bedienungen As Action(Of Form)())
        Dim Offen As New Queue(Of Action(Of Form))(Bedienungen)
        Dim Bedient As New Dictionary(Of Form, Date)
        Dim Fehler As New List(Of String)
        Using Uhr As New Timer With {.Interval = 150}
            AddHandler Uhr.Tick,
                Sub()
                    ' a served dialog that stays open (it refused the input) is cancelled
                    For Each Offener In Bedient.Where(Function(b) b.Key.Visible AndAlso b.Key.DialogResult = DialogResult.None AndAlso Date.Now > b.Value.AddSeconds(3)).Select(Function(b) b.Key).ToList
                        Fehler.Add("Dialog blieb offen: " & Offener.Text)
                        Offener.DialogResult = DialogResult.Cancel
                    Next
                    Dim Dialog As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not Bedient.ContainsKey(f))
                    If Dialog Is Nothing Then Return
                    Bedient.Add(Dialog, Date.Now)
                    Try
                        If Offen.Count = 0 Then Throw New InvalidOperationException("Unerwarteter Dialog: " & Dialog.Text)
                        Offen.Dequeue()(Dialog)
                    Catch ex As Exception
                        Fehler.Add(ex.Message)
                        Dialog.DialogResult = DialogResult.Cancel
                    End Try
                End Sub
            Uhr.Start()
            Aufruf()
            Uhr.Stop()
        End Using
        Assert.Empty(Fehler)
        Assert.Empty(Offen)
    End Sub

    ''' <summary>Types the text into the dialog's first multi-line text box and confirms.</summary>
    Private Shared Function Eintippen(Text As String, Knopftext As String) As Action(Of Form)
        Return Sub(f)
                   Alle(Of TextBox)(f).First(Function(t) t.Multiline).Text = Text
                   Knopf(f, Knopftext)
               End Sub
    End Function

#End Region

    <Fact>
    Public Sub Liste_ZeigtDieBeobachtungenBisZurGewaehltenZeilengrenze()
        ' a limit chosen before the list is opened holds when it opens
        Zeilengrenze(1000)
        P.Klicke(clsEnums.eMenus.Liste)
        P.Klicke(5120)
        Assert.Equal("150 von 150 Beobachtungen", Treffer)

        Zeilengrenze(100)
        Assert.Equal("100 von 150 Beobachtungen", Treffer)
        ' count and selection reach the status bar
        Grid().ClearSelection()
        Grid().Rows(0).Selected = True
        Assert.Equal("Anzahl Einträge: 100 (1)", CType(P.Rufe("get__MainRibbon"), Global.MultiBaseCS.clsMainRibbon).StatusBar_RowNums_Bundesland.Caption)
    End Sub

    <Fact>
    Public Sub Schnellfilter_ZeigenDieNeuestenUndDieDerLetzten24Stunden()
        OeffneListe()
        Dim Nav = GetType(Global.MultiBaseCS.frmRibbon).GetProperty("NavBarControlEx", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(P.Hauptfenster)
        Dim Leiste = DirectCast(GetType(Global.MultiBaseCS.DevEx.NavBar).GetProperty("_NavBarListe", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Nav), Control)

        ' the last one entered comes first even with the oldest date
        Ausfuehren("UPDATE tblDaten SET Datum = @p0 WHERE Anzahl = 150", New Date(2020, 1, 1))
        DirectCast(Leiste.Controls.Find("cmdZuletztErfasste", True)(0), Object).PerformClick()
        Ausfuehren("UPDATE tblDaten SET Datum = @p0 WHERE Anzahl = 150", New Date(2026, 1, 1).AddDays(150))
        Dim IDs = Zeilenwerte("ID_Daten")
        Assert.Equal(150, IDs.Count)
        Assert.Equal(150, Zeilenwerte("Anzahl").First)
        Assert.Equal(IDs.OrderByDescending(Function(i) i).ToList, IDs)

        ' the one entered three days ago is left out, the one of 20 hours ago is in
        DirectCast(Leiste.Controls.Find("cmdZuletztImportierte", True)(0), Object).PerformClick()
        Assert.Equal("149 von 149 Beobachtungen", Treffer)
        Assert.DoesNotContain(1, Zeilenwerte("Anzahl"))

        P.Klicke(5116) ' Nach Lesezeichen
        Assert.Equal({1, 2, 3}, Zeilenwerte("Anzahl").OrderBy(Function(i) i))

        ' Wiedervorlage erreicht: a date up to now, not one still to come
        For Each Wiedervorlage In {(100, Date.Now.AddMinutes(-1)), (101, Date.Now.AddDays(1))}
            Ausfuehren("INSERT INTO tblDatenZusatz (GUID_Daten, DatumWiedervorlage) SELECT GUID_Daten, @p0 FROM tblDaten WHERE Anzahl = @p1", Wiedervorlage.Item2, Wiedervorlage.Item1)
        Next
        P.Klicke(5190)
        Assert.Equal({100}, Zeilenwerte("Anzahl"))
        Ausfuehren("DELETE FROM tblDatenZusatz")
    End Sub

    <Fact>
    Public Sub Sonderfilter_AusIhrenDialogen_EngenDieListeEin()
        OeffneListe()
        ' Nach Datumsbereich: 2 to 5 January, both included
        MitDialogen(Sub() P.Klicke(5198), Sub(f)
                                               Dim Felder = Alle(Of DateTimePicker)(f).ToList
                                               Felder(0).Value = New Date(2026, 1, 2) : Felder(1).Value = New Date(2026, 1, 5)
                                               Knopf(f, "Filtern")
                                           End Sub)
        Assert.Equal({1, 2, 3, 4}, Zeilenwerte("Anzahl").OrderBy(Function(i) i))

        ' Nach Art: the Zauneidechse
        MitDialogen(Sub() P.Klicke(5132), Sub(f)
                                               f.Controls.Find("txtSuche", True)(0).Text = "Zauneidechse"
                                               Alle(Of ListView)(f).First.Items(0).Selected = True
                                               Knopf(f, "Auswählen")
                                           End Sub)
        Assert.Equal("75 von 75 Beobachtungen", Treffer)

        ' Nach Artengruppe: the reptiles
        MitDialogen(Sub() P.Klicke(5133), Sub(f)
                                               Dim Tabelle = DirectCast(f.Controls.Find("grdListe", True)(0), DataGridView)
                                               Tabelle.CurrentCell = Tabelle.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("Gruppe").Value) = "Reptilien").Cells("Gruppe")
                                               Knopf(f, "OK")
                                           End Sub)
        Assert.Equal("75 von 75 Beobachtungen", Treffer)

        ' Nach Besitzer: a user of the database owns two
        Dim App = P.Hauptfenster.Application
        Dim Benutzer = CStr(App.NetObjects.Access.ExecuteScalar(App.Database.OLEDBConnection, "SELECT MIN(GUID_User) FROM tblUser WHERE Flag_Deleted = 0", New Dictionary(Of String, Object)))
        Ausfuehren("UPDATE tblDaten SET GUID_Besitzer = @p0 WHERE Anzahl IN (90, 91)", Benutzer)
        MitDialogen(Sub() P.Klicke(5137), Sub(f)
                                               Dim Tabelle = DirectCast(f.Controls.Find("grdListe", True)(0), DataGridView)
                                               Dim Zeile = Tabelle.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("GUID_User").Value) = Benutzer)
                                               Tabelle.CurrentCell = Zeile.Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
                                               Knopf(f, "OK")
                                           End Sub)
        Assert.Equal({90, 91}, Zeilenwerte("Anzahl").OrderBy(Function(i) i))

        ' Nach Zusatzfeldern: a condition over the find spots in the query dialog
        Dim Ort = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
        Ausfuehren("INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung) VALUES (@p0, 'Weiher')", Ort)
        Ausfuehren("UPDATE tblDaten SET GUID_Ort = @p0 WHERE Anzahl IN (7, 8, 9)", Ort)
        MitDialogen(Sub() P.Klicke(5152), Eintippen("tblGeometrie.Ortsbezeichnung = 'Weiher'", "Übernehmen"))
        Assert.Equal({7, 8, 9}, Zeilenwerte("Anzahl").OrderBy(Function(i) i))

        ' Duplikatsuche: equal Merkmal, where "_" matches itself only and a record marked as no duplicate stays out
        Ausfuehren("UPDATE tblDaten SET Merkmal = CASE Anzahl WHEN 22 THEN 'NestX1' ELSE 'Nest_1' END WHERE Anzahl BETWEEN 20 AND 23")
        Ausfuehren("INSERT INTO tblDetails (GUID_Daten, ID_UF, Wert) SELECT GUID_Daten, 128, '1' FROM tblDaten WHERE Anzahl = 23")
        MitDialogen(Sub() P.Klicke(5124), Sub(f)
                                               Dim Felder = Alle(Of CheckedListBox)(f).First
                                               Felder.SetItemChecked(Felder.Items.IndexOf("Merkmal"), True)
                                               Alle(Of TextBox)(f).First.Text = "tblDaten.Anzahl BETWEEN 20 AND 23"
                                               Knopf(f, "Suchen")
                                           End Sub)
        Assert.Equal({20, 21}, Zeilenwerte("Anzahl").OrderBy(Function(i) i))

        ' Filter-Assistent: a condition over tblDaten
        MitDialogen(Sub() P.Klicke(5128), Eintippen("tblDaten.Anzahl > 140", "Übernehmen"))
        Assert.Equal(Enumerable.Range(141, 10), Zeilenwerte("Anzahl").OrderBy(Function(i) i))
    End Sub

    <Fact>
    Public Sub RaeumlicherFilter_ZeigtDieBeobachtungenInDerFlaeche()
        OeffneListe()
        Dim Flaeche = "10 52" & vbLf & "11 52" & vbLf & "11 53" & vbLf & "10 53"
        MitDialogen(Sub() P.Klicke(5129), Eintippen(Flaeche, "Filtern"))
        Assert.Equal(Enumerable.Range(1, 10), Zeilenwerte("Anzahl").OrderBy(Function(i) i))

        ' only the observations of the current filter are tested
        P.Rufe("_Stammdaten_SearchBeobachtungen", "tblDaten.Anzahl BETWEEN 5 AND 50")
        MitDialogen(Sub() P.Klicke(5129), Sub(f)
                                               Alle(Of ComboBox)(f).First.SelectedIndex = 1 ' Beobachtungen des aktuellen Filters
                                               Eintippen(Flaeche, "Filtern")(f)
                                           End Sub)
        Assert.Equal(Enumerable.Range(5, 6), Zeilenwerte("Anzahl").OrderBy(Function(i) i))

        ' the result shown in the web map: the map stays the shown module
        MitDialogen(Sub() P.Klicke(5129), Sub(f)
                                               Alle(Of CheckBox)(f).First.Checked = True ' Ergebnis in der Webkarte zeigen
                                               Eintippen(Flaeche, "Filtern")(f)
                                           End Sub)
        Assert.Equal(NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.WebTileKarte, CObj(P.Rufe("get_NavBarControlEx")).SelectedPage)
    End Sub

    <Fact>
    Public Sub FilterAssistentFuerFledermaeuse_FiltertDieListeNachBeobachtungsfeldern()
        OeffneListe()
        MitDialogen(Sub() P.Klicke(5174), Eintippen("tblDaten.Anzahl > 146", "Übernehmen"))
        Assert.Equal(Enumerable.Range(147, 4), Zeilenwerte("Anzahl").OrderBy(Function(i) i))
    End Sub

    <Fact>
    Public Sub AndereModule_ZeigenIhreBeobachtungenInDerListe()
        OeffneListe()
        ' master data: a WHERE clause
        P.Rufe("_Stammdaten_SearchBeobachtungen", "tblDaten.Anzahl <= 5")
        Assert.Equal("5 von 5 Beobachtungen", Treffer)

        ' places: the observations at the chosen places
        Dim Ort = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
        Ausfuehren("INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung) VALUES (@p0, 'Teich')", Ort)
        Ausfuehren("UPDATE tblDaten SET GUID_Ort = @p0 WHERE Anzahl IN (20, 21)", Ort)
        P.Rufe("_OrteUndGebiete_SearchBeobachtungen", Ort)
        Assert.Equal({20, 21}, Zeilenwerte("Anzahl").OrderBy(Function(i) i))

        ' imports: the observations of an import
        Dim Import = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
        Ausfuehren("UPDATE tblDaten SET GUID_Import = @p0 WHERE Anzahl IN (30, 31, 32)", Import)
        P.Rufe("_Importe_SearchBeobachtungen", New List(Of String) From {Import})
        Assert.Equal({30, 31, 32}, Zeilenwerte("Anzahl").OrderBy(Function(i) i))

        ' analysis and correction results: the observations by GUID
        Dim App = P.Hauptfenster.Application
        Dim GUIDs = App.NetObjects.Access.GetDataTable(App.Database.OLEDBConnection, "SELECT GUID_Daten FROM tblDaten WHERE Anzahl IN (70, 71)", New Dictionary(Of String, Object)).
            Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToList
        P.Rufe("_Auswertungen_SearchBeobachtungen", GUIDs)
        Assert.Equal({70, 71}, Zeilenwerte("Anzahl").OrderBy(Function(i) i))

        ' files: the observations the files are attached to
        Dim Datei = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
        Ausfuehren("INSERT INTO tblFilesMapping (GUID_File, GUID_Parent, Dateiname) VALUES (@p0, @p1, 'a.jpg'), (@p0, @p2, 'a.jpg')", Datei, GUIDs(0), GUIDs(1))
        P.Rufe("_FileManager_SearchBeobachtungen", New List(Of String) From {Datei})
        Assert.Equal({70, 71}, Zeilenwerte("Anzahl").OrderBy(Function(i) i))
    End Sub

    <Fact>
    Public Sub Werkzeuge_PassenSpaltenAnUndGebenDieAuswahlWeiter()
        OeffneListe()
        P.Rufe("_Stammdaten_SearchBeobachtungen", "tblDaten.Anzahl <= 120")
        Zeilengrenze(100)
        ' Spaltenbreiten anpassen, and the list's visible-fields event (Weitere Eingabefelder) fits them too
        Dim Spalte = Grid().Columns("Art")
        Spalte.Width = 5
        P.Klicke(2017)
        Assert.True(Spalte.Width > 5)
        Spalte.Width = 5
        P.Klicke(30602)
        Assert.True(Spalte.Width > 5)

        Grid().ClearSelection()
        Grid().Rows(0).Selected = True
        Grid().Rows(1).Selected = True
        ' what ExportData reads: all of the filter beyond the row limit, the selection, the WHERE clause
        Assert.Equal(120, CType(Liste.FilterItems, List(Of clsBeobachtungData)).Count)
        Assert.Equal(2, CType(Liste.SelectedListItems, List(Of clsBeobachtungData)).Count)
        Assert.Contains("tblDaten.Anzahl <= 120", CStr(Liste.WhereClause))

        ' user code: the procedure named in the dialog runs and reports
        Dim Importe = Anzahl("tblImporte", "")
        MitDialogen(Sub() Kontextmenue("C"), Sub(f)
                                                   f.Controls.Find("cboItems", True)(0).Text = "createbeobachtungen"
                                                   Knopf(f, "OK")
                                               End Sub,
                    Sub(f) Knopf(f, "OK"))
        Assert.Equal(Importe + 1, Anzahl("tblImporte", ""))

        ' the context menu's "Zum Etikettendruck" opens the labels with the two observations
        Kontextmenue("D")
        Assert.Equal(2, CInt(P.Rufe("get__Etiketten").Count))
    End Sub

    <Fact>
    Public Sub MenueDerListe_SetztUndEntferntFilterUndMarkierungen()
        OeffneListe()
        Ausfuehren("UPDATE tblDaten SET Flag_Export = 1 WHERE Anzahl IN (40, 41)")
        Ausfuehren("UPDATE tblDaten SET Flag_Geschuetzt = 1 WHERE Anzahl IN (50, 51, 52)")

        P.Klicke(5157) ' Nach Exportmarkierung
        Assert.Equal({40, 41}, Zeilenwerte("Anzahl").OrderBy(Function(i) i))
        P.Klicke(5158) ' Exportmarkierung zurücksetzen
        Assert.Equal("0 von 0 Beobachtungen", Treffer)
        P.Klicke(5120) ' Filter entfernen
        Assert.Equal("150 von 150 Beobachtungen", Treffer)

        P.Klicke(5149) ' Nur geschützte Daten
        Assert.Equal({50, 51, 52}, Zeilenwerte("Anzahl").OrderBy(Function(i) i))
        P.Klicke(5149)
        Assert.Equal("150 von 150 Beobachtungen", Treffer)
        Ausfuehren("UPDATE tblDaten SET Flag_Geschuetzt = 0")

        ' Papierkorb: only the deleted observations
        Ausfuehren("INSERT INTO tblDaten (GUID_Daten, ID_Art, Anzahl, Flag_Deleted) VALUES (@p0, 101, 999, 1)", "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}")
        P.Klicke(5161)
        Assert.Equal({999}, Zeilenwerte("Anzahl"))
    End Sub

    <Fact>
    Public Sub Papierkorb_WirdMitDemZurueckknopfDesKopfesVerlassen()
        OeffneListe()
        P.Klicke(5161) ' Papierkorb
        Dim Zurueck = P.Feld("_BackButton")
        Assert.True(Zurueck.Visible)
        P.Rufe("layoutControlGroupModule_CustomButtonClick", Nothing, New DevExpress.XtraBars.Docking2010.BaseButtonEventArgs(Zurueck))
        Assert.Equal(clsBeobachtungenList.eFilterModus.None, Liste.FilterModus)
        Assert.False(Zurueck.Visible)
    End Sub

    <Fact>
    Public Sub Kopf_ZeigtDieGefilterteAnzahl_SchluesselspaltenSchonBeimErstenLadenVerborgen()
        OeffneListe()
        P.Klicke(5116) ' Nach Lesezeichen
        Assert.StartsWith("3 von ", CStr(P.Rufe("get_HeaderDescription")))
        ' closed with the header's button and opened again: a new list, loaded for the first time
        P.Rufe("layoutControlGroupModule_CustomButtonClick", Nothing, New DevExpress.XtraBars.Docking2010.BaseButtonEventArgs(P.Feld("_CloseButton")))
        P.Klicke(clsEnums.eMenus.Liste)
        Assert.False(Grid().Columns("GUID_Daten").Visible OrElse Grid().Columns("ID_Art").Visible)
    End Sub

    <Fact>
    Public Sub Filterregeln_Datumsbereich_GUIDListen_UndFehlerhafteBedingung()
        OeffneListe()
        ' a date range includes its last day
        Assert.True(CBool(Liste.SetFilter(clsBeobachtungenList.eFilterModus.fm_Datum_Bis_Bis, "2026-01-10|2026-01-12", "", "")))
        Assert.Equal({9, 10, 11}, Zeilenwerte("Anzahl").OrderBy(Function(i) i))

        ' imports come as a quoted comma list of GUIDs
        Dim Import1 = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}", Import2 = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
        Ausfuehren("UPDATE tblDaten SET GUID_Import = @p0 WHERE Anzahl = 60", Import1)
        Ausfuehren("UPDATE tblDaten SET GUID_Import = @p0 WHERE Anzahl = 61", Import2)
        Assert.True(CBool(Liste.SetFilter(clsBeobachtungenList.eFilterModus.ImportsSearchKey, "'" & Import1 & "','" & Import2 & "'", "", "")))
        Assert.Equal({60, 61}, Zeilenwerte("Anzahl").OrderBy(Function(i) i))

        ' a SQL filter may start with WHERE; a faulty one fails and the filter before it stays
        Assert.True(CBool(Liste.SetFilter(clsBeobachtungenList.eFilterModus.eSQL, "WHERE tblDaten.Anzahl < 3", "", "")))
        Assert.False(CBool(Liste.SetFilter(clsBeobachtungenList.eFilterModus.eSQL, "tblDaten.KeineSpalte = 1", "", "", True)))
        Assert.Equal({1, 2}, Zeilenwerte("Anzahl").OrderBy(Function(i) i))
        Assert.Equal(clsBeobachtungenList.eFilterModus.eSQL, CType(Liste.FilterModus, clsBeobachtungenList.eFilterModus))
    End Sub

End Class
