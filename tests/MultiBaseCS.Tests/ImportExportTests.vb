Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports Xunit

''' <summary>
''' Imports and exports as a user runs them from the ribbon: an Excel file of observations through
''' the universal import, listed under "Importe"; the imported observations of the list written as
''' Excel, Shape, CSV, JSON, XML and exchange file; export jobs for the MultiBaseCS service; the
''' release wizard; text blocks and BirdBase_Brief.ini. The program's own dialogs are answered by a
''' timer as each one opens.
''' </summary>
Public Class ImportExportTests
    Implements IClassFixture(Of GestartetesProgramm)
    Implements IDisposable

    ''' <summary>
    ''' The class fixture's program, with one database for all tests here. Rows imported by one test
    ''' stay for the next, which is why each test filters by its own marker.
    ''' </summary>
    Private ReadOnly P As GestartetesProgramm
    ''' <summary>
    ''' Folder for this test's files. xUnit builds a new instance for each test, so each test gets
    ''' its own folder.
    ''' </summary>
    Private ReadOnly _Ordner As String = Path.Combine(Path.GetTempPath(), "MultiBaseCS_ImEx_" & Guid.NewGuid.ToString("N"))

    Public Sub New(Programm As GestartetesProgramm)
        P = Programm
        Directory.CreateDirectory(_Ordner)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Deleted recursively. Errors are swallowed, so a file a dialog still holds does not
            ' fail the test.
            Directory.Delete(_Ordner, True)
        Catch
        End Try
    End Sub

    Private ReadOnly Property App As clsApplication
        Get
            Return P.Hauptfenster.Application
        End Get
    End Property

    Private Function Anzahl(Tabelle As String, Optional Bedingung As String = "", Optional Wert As Object = Nothing) As Integer
        ' Counts rows, optionally with a condition. When a value is given it is bound as @p0,
        ' which the condition must use.
        Return CInt(App.NetObjects.Access.ExecuteScalar(App.Database.OLEDBConnection, "SELECT COUNT(*) FROM " & Tabelle & If(Bedingung = "", "", " WHERE " & Bedingung),
                                                        If(Wert Is Nothing, New Dictionary(Of String, Object), New Dictionary(Of String, Object) From {{"@p0", Wert}})))
    End Function

    Private Function Tabelle(Sql As String, Optional Wert As Object = Nothing) As DataTable
        ' Same parameter scheme as Anzahl: a non-empty Wert becomes @p0, otherwise no parameters
        ' are passed.
        Return App.NetObjects.Access.GetDataTable(App.Database.OLEDBConnection, Sql, If(Wert Is Nothing, New Dictionary(Of String, Object), New Dictionary(Of String, Object) From {{"@p0", Wert}}))
    End Function

#Region "Dialoge bedienen"

    ''' <summary>Runs the call with the program's messages as dialogs; each dialog that opens is served by the next
    ''' handler. A dialog without a handler left is cancelled, so the test never waits on one.</summary>
    Private Sub MitDialogen(Aufruf As Action, ParamArray Bedienungen As Action(Of Form)())
        ' Handlers are used in the order given, one for each dialog that opens.
        Dim Offen As New Queue(Of Action(Of Form))(Bedienungen)
        ' forms already open before the call are not its dialogs
        Dim Bedient As New HashSet(Of Form)(System.Windows.Forms.Application.OpenForms.Cast(Of Form))
        ' Failures are collected rather than thrown inside the tick, then asserted once the call
        ' has returned.
        Dim Fehler As New List(Of String)
        ' a dialog still being built under Mono (its fields not there yet) gets its handler again for a few ticks
        Dim Erstmals As New Dictionary(Of Form, Date)
        ' The handler to retry, and the dialog it is retried on, kept from one tick to the next.
        Dim Wartend As Action(Of Form) = Nothing, WartendFuer As Form = Nothing
        ' Switches off unattended mode so the program's messages open as dialogs the timer can
        ' serve.
        App.TestLaufUnbeaufsichtigt = False
        Try
            ' A Windows Forms timer ticks on the UI thread. Its ticks are handled inside the modal
            ' loop of each dialog that Aufruf opens, so the handlers run while the call is
            ' blocked.
            Using Uhr As New Timer With {.Interval = 150}
                AddHandler Uhr.Tick,
                    Sub()
                        ' The last modal, visible form not yet served is taken. A dialog opened
                        ' from another dialog comes after it in OpenForms.
                        Dim Dialog As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not Bedient.Contains(f))
                        If Dialog Is Nothing Then Return
                        Bedient.Add(Dialog)
                        ' A dialog that is being retried gets its remembered handler again instead
                        ' of taking the next one from the queue.
                        Dim Bedienung As Action(Of Form) = If(Dialog Is WartendFuer, Wartend, Nothing)
                        WartendFuer = Nothing
                        ' The first time is recorded only when a handler is dequeued, so retries
                        ' are limited to three seconds after the first attempt.
                        If Bedienung Is Nothing AndAlso Offen.Count > 0 Then Bedienung = Offen.Dequeue() : Erstmals(Dialog) = Date.Now
                        Try
                            If Bedienung Is Nothing Then Throw New InvalidOperationException("Unerwarteter Dialog: " & Dialog.Text & " " & Texte(Dialog))
                            Bedienung(Dialog)
                        Catch ex As Exception
                            ' While the dialog is still open and under three seconds old, it is
                            ' unmarked and retried on the next tick, about twenty times at 150 ms.
                            ' A failing Assert in Meldung is retried the same way.
                            If Bedienung IsNot Nothing AndAlso Dialog.Visible AndAlso Date.Now < Erstmals(Dialog).AddSeconds(3) Then
                                Bedient.Remove(Dialog) : Wartend = Bedienung : WartendFuer = Dialog
                                Return
                            End If
                            Fehler.Add(Dialog.Text & ": " & ex.Message & " | " & Texte(Dialog))
                            ' Cancelling closes the modal dialog, so the call can go on and the
                            ' failure is reported afterwards.
                            Dialog.DialogResult = DialogResult.Cancel
                        End Try
                    End Sub
                Uhr.Start()
                Aufruf()
                ' Stopped as soon as the call returns. Until then every modal form the call opens
                ' is served or cancelled.
                Uhr.Stop()
            End Using
        Finally
            ' Restored in Finally, so a failing call still leaves the program logging to text for
            ' the next test.
            App.TestLaufUnbeaufsichtigt = True
        End Try
        For Each f In Fehler
            Console.WriteLine("[Dialog] " & f)
        Next
        Assert.Empty(Fehler)
        ' Every handler must have been used. A dialog that was expected but never opened fails
        ' here.
        Assert.Empty(Offen)
    End Sub

    Private Shared Function Texte(f As Form) As String
        ' Joins the texts of the labels and text boxes among Alle's controls of the form. It is
        ' used for matching messages and for failure reports.
        Return String.Join(" ", Alle(Of Control)(f).Where(Function(c) TypeOf c Is Label OrElse TypeOf c Is TextBox).Select(Function(c) c.Text))
    End Function

    ''' <summary>The program's own file field (first text box): the path, then the OK button.</summary>
    Private Shared Function Datei(Pfad As String, Optional Schaltflaeche As String = "Weiter", Optional Dienst As Boolean = False) As Action(Of Form)
        Return Sub(f)
                   ' The first text box takes the path.
                   Alle(Of TextBox)(f).First.Text = Pfad
                   ' For the service export, the check box whose text contains "Service" is ticked
                   ' before the button is pressed.
                   If Dienst Then Alle(Of CheckBox)(f).First(Function(c) c.Text.Contains("Service")).Checked = True
                   Knopf(f, Schaltflaeche)
               End Sub
    End Function

    ''' <summary>A message of the program; its text must hold Erwartet.</summary>
    Private Shared Function Meldung(Erwartet As String) As Action(Of Form)
        Return Sub(f)
                   ' On mismatch this throws, and MitDialogen retries it, then records it in
                   ' Fehler and cancels the dialog.
                   Assert.Contains(Erwartet, Texte(f) & " " & f.Text)
                   ' Setting DialogResult on a modal form closes it.
                   f.DialogResult = DialogResult.OK
               End Sub
    End Function

    ''' <summary>The open or save file dialog of the framework: the path into its name field, then its button.</summary>
    Private Shared Function Dateidialog(Pfad As String) As Action(Of Form)
        Return Sub(f)
                   ' The file name field is the editable combo box, the one with DropDown style.
                   Alle(Of ComboBox)(f).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = Pfad
                   ' The accelerator '&' is removed so the button text matches in English or
                   ' German.
                   Alle(Of Button)(f).First(Function(b) {"Open", "Save", "Öffnen", "Speichern"}.Contains(b.Text.Replace("&", ""))).PerformClick()
               End Sub
    End Function

#End Region

    ''' <summary>Writes an Excel file of three observations (one column the database doesn't know) and imports it
    ''' through the ribbon's universal import; returns the marker of their remarks.</summary>
    Private Function ImportiereExcel() As String
        ' "Excel-" followed by eight hex digits. It marks these three rows apart from rows left by
        ' other tests.
        Dim Marke = "Excel-" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim Pfad = Path.Combine(_Ordner, Marke & ".xlsx")
        Using wb As New ClosedXML.Excel.XLWorkbook
            Dim ws = wb.Worksheets.Add("Beobachtungen")
            Dim Kopf = {"ID_Art", "Datum", "Anzahl", "Bemerkung", "xWGS84", "yWGS84", "Unbekannt"}
            For c = 0 To Kopf.Length - 1
                ws.Cell(1, c + 1).Value = Kopf(c)
            Next
            For r = 1 To 3
                ' Rows 1 to 3 give ID_Art 101 to 103, dates 1 to 3 May 2025, Anzahl 1 to 3, and
                ' xWGS84 9.71, 9.72 and 9.73.
                ws.Cell(r + 1, 1).Value = 100 + r
                ws.Cell(r + 1, 2).Value = New Date(2025, 5, r)
                ws.Cell(r + 1, 3).Value = r
                ws.Cell(r + 1, 4).Value = Marke
                ws.Cell(r + 1, 5).Value = 9.7 + r / 100
                ' Latitude is written as text with a decimal comma, so the import has to parse it
                ' as 52.3.
                ws.Cell(r + 1, 6).Value = "52,3"
                ws.Cell(r + 1, 7).Value = "x"
            Next
            ' Expects three dialogs in order: the file field, the column overview that names the
            ' unknown column, and the count message.
            wb.SaveAs(Pfad)
        End Using
        ' Import tab, "Universal Import"
        MitDialogen(Sub() P.Klicke(9532), Datei(Pfad),
                    Sub(f)
                        ' the overview of the columns taken over
                        Assert.Contains("nicht zugeordnet: Unbekannt", Texte(f))
                        Knopf(f, "Importieren")
                    End Sub,
                    Meldung("3 Beobachtungen wurden importiert"))
        Return Marke
    End Function

    Private ReadOnly Property Importe As Global.NORNERIO.MultiBaseCS.UserControls.DevEx.Importe_List
        Get
            ' The Importe module, fetched through a private getter of the main window.
            Return CType(P.Rufe("get__Importe"), Global.NORNERIO.MultiBaseCS.UserControls.DevEx.Importe_List)
        End Get
    End Property

    ''' <summary>The rows the module "Importe" shows.</summary>
    Private Function ImporteZeilen() As IEnumerable(Of DataRow)
        ' Reads the module's private Daten table through reflection on ctlModulListe.
        Dim Dt = CType(GetType(Global.NORNERIO.MultiBaseCS.Forms.ctlModulListe).GetProperty("Daten", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Importe), DataTable)
        Return Dt.Rows.Cast(Of DataRow).ToList
    End Function

    <Fact>
    Public Sub Import_ExcelDatei_WirdGelesenUndUnterImportenNachTypUndJahrGelistet()
        ' Count before the import, so exactly one new import record can be asserted.
        Dim Vorher = Anzahl("tblImporte")
        Dim Marke = ImportiereExcel()

        Dim Zeilen = Tabelle("SELECT ID_Art, Anzahl, yWGS84, GUID_Import, Flag_LastImport FROM tblDaten WHERE Bemerkung = @p0 ORDER BY ID_Art", Marke)
        Assert.Equal(3, Zeilen.Rows.Count)
        ' The text "52,3" from the sheet arrived as 52.3, compared to three decimals.
        Assert.Equal(52.3, CDbl(Zeilen.Rows(0)("yWGS84")), 3)
        Assert.All(Zeilen.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(1L, CLng(r("Flag_LastImport"))))
        ' Looks up the import record through the GUID stored on the first imported row.
        Dim Import = Tabelle("SELECT ID_Importtyp, FileName, Flag_Commit FROM tblImporte WHERE GUID_Import = @p0", CStr(Zeilen.Rows(0)("GUID_Import")))
        Assert.Equal(Vorher + 1, Anzahl("tblImporte"))
        Assert.Equal(CInt(eImportTypes.eImportTypeXLData), CInt(Import.Rows(0)("ID_Importtyp")))
        ' Only the file name is stored, not its folder.
        Assert.Equal(Marke & ".xlsx", CStr(Import.Rows(0)("FileName")))

        ' an older import of another type beside it
        App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "INSERT INTO tblImporte (GUID_Import, ID_Importtyp, DateImport, FileName, Flag_Commit) VALUES (@p0, @p1, @p2, 'alt.mbs', 1)",
            New Dictionary(Of String, Object) From {{"@p0", "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"}, {"@p1", CInt(eImportTypes.eImportTypeMultiBaseCS)}, {"@p2", New Date(Now.Year - 2, 3, 1)}})

        ' the module "Importe" lists both; the year and type filters of the ribbon narrow the list
        P.Hauptfenster.Select_Modul(eModule.Importe, Nothing, "")
        ' Reloads from the database so the inserted import shows up.
        Importe.RefreshData(True)
        Assert.Contains(ImporteZeilen(), Function(r) CStr(r("FileName")) = Marke & ".xlsx")
        Assert.Contains(ImporteZeilen(), Function(r) CStr(r("FileName")) = "alt.mbs")
        ' the type column reads as the import's ribbon item
        Assert.Equal("Universal Import", CStr(ImporteZeilen().First(Function(r) CStr(r("FileName")) = Marke & ".xlsx")("Importtyp")))
        Dim Ribbon = P.Feld("_Ribbon")
        Dim Haupt = CType(P.Rufe("get__MainRibbon"), Global.MultiBaseCS.clsMainRibbon)
        ' CallByName with Let sets the ribbon's ComboBoxValue property indexed by the year combo.
        ' Two years back, only the inserted row is left.
        CallByName(Ribbon, "ComboBoxValue", CallType.Let, Haupt.Importe_JahrCombo, Now.Year - 2)
        Assert.Equal({"alt.mbs"}, ImporteZeilen().Select(Function(r) CStr(r("FileName"))).ToArray)
        ' 0 clears the year filter before the type filter is tried alone.
        CallByName(Ribbon, "ComboBoxValue", CallType.Let, Haupt.Importe_JahrCombo, 0)
        CallByName(Ribbon, "ComboBoxValue", CallType.Let, Haupt.Importe_ImporttypCombo, CInt(eImportTypes.eImportTypeXLData))
        Assert.Contains(ImporteZeilen(), Function(r) CStr(r("FileName")) = Marke & ".xlsx")
        Assert.All(ImporteZeilen(), Sub(r) Assert.Equal(CInt(eImportTypes.eImportTypeXLData), CInt(r("ID_Importtyp"))))
        CallByName(Ribbon, "ComboBoxValue", CallType.Let, Haupt.Importe_ImporttypCombo, 0)

        ' its observations in the list, its files in the file manager
        Dim GUID_Import = CStr(Zeilen.Rows(0)("GUID_Import"))
        ' Filtering the list by this one import GUID leaves its three observations.
        P.Rufe("_Importe_SearchBeobachtungen", New List(Of String) From {GUID_Import})
        Assert.Equal(3, CType(P.Rufe("get__Liste"), Object).FilterItems.Count)
        ' A file row under the same import GUID.
        App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "INSERT INTO tblFilesMapping (GUID_File, GUID_Import, Dateiname) VALUES (@p0, @p1, 'foto.jpg')",
            New Dictionary(Of String, Object) From {{"@p0", "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"}, {"@p1", GUID_Import}})
        P.Rufe("_Importe_SearchFiles", New List(Of String) From {GUID_Import})
        ' The GUID is new, so the file manager shows just this one file.
        Assert.Equal(1, CType(P.Rufe("get__FileManager"), Object).NumRows)
    End Sub

    <Fact>
    Public Sub Export_DieBeobachtungenDerListe_AlsExcelShapeXmlUndAustauschdatei()
        Dim Marke = ImportiereExcel()
        ' the import left the list filtered to its three observations; each export writes "all entries of the list"
        Dim Xlsx = Path.Combine(_Ordner, "export.xlsx")
        ' Item 5203 is the Excel export. Only the export dialog opens, with no message after it.
        MitDialogen(Sub() P.Klicke(5203), Datei(Xlsx, "Exportieren"))
        Using wb As New ClosedXML.Excel.XLWorkbook(Xlsx)
            Dim ws = wb.Worksheets.First
            Dim Spalte = ws.Row(1).CellsUsed.First(Function(c) c.GetString = "Bemerkung").Address.ColumnNumber
            ' Row 1 is the header, so the used rows minus one are the data rows.
            Assert.Equal(3, ws.RowsUsed.Count - 1)
            Assert.All(ws.RowsUsed.Skip(1), Sub(r) Assert.Equal(Marke, r.Cell(Spalte).GetString))
        End Using

        Dim Shp = Path.Combine(_Ordner, "export.shp")
        MitDialogen(Sub() P.Klicke(5220), Datei(Shp, "Exportieren"))
        Dim Punkte = NetTopologySuite.IO.Esri.Shapefile.ReadAllFeatures(Shp)
        Assert.Equal(3, Punkte.Length)
        ' The first point's Y is the 52.3 parsed from the sheet.
        Assert.Equal(52.3, Punkte(0).Geometry.Coordinate.Y, 3)
        Assert.Equal(Marke, CStr(Punkte(0).Attributes("Bemerkung")))

        Dim Xml = Path.Combine(_Ordner, "export.xml")
        MitDialogen(Sub() P.Klicke(5250), Datei(Xml, "Exportieren"))
        Dim ds As New DataSet
        ' ReadXml builds tables from the file. Its first table must hold the three rows.
        ds.ReadXml(Xml)
        Assert.Equal(3, ds.Tables(0).Rows.Count)

        Dim Mbs = Path.Combine(_Ordner, "export.mbs")
        MitDialogen(Sub() P.Klicke(5201), Datei(Mbs, "Exportieren"))
        ' The exchange file is an SQLite database and is opened directly.
        Using con As New System.Data.SQLite.SQLiteConnection("Data Source=" & Mbs)
            con.Open()
            Using cmd = con.CreateCommand
                ' The marker contains no quote characters, so it is written straight into the SQL
                ' literal.
                cmd.CommandText = "SELECT COUNT(*) FROM tblDaten WHERE Bemerkung = '" & Marke & "'"
                Assert.Equal(3L, CLng(cmd.ExecuteScalar))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Export_AlsAuftragFuerDenService_SchreibtArbeitsauftraegeInTeilen()
        ImportiereExcel()
        ' The GUIDs of the list, taken before the export, are checked against the jobs' keys
        ' below.
        Dim Guids = CType(P.Rufe("get__Liste"), Object).FilterItems_List
        Dim Ziel = Path.Combine(_Ordner, "dienst.xlsx")
        ' Two rows per part, so the three observations split into parts of 2 and 1.
        App.Optionen.Options.WorkerItem_SplitterRows = 2
        Try
            MitDialogen(Sub() P.Klicke(5203), Datei(Ziel, "Exportieren", Dienst:=True), Meldung("Export eingeplant"))
        Finally
            ' The shared option is set back even if the export fails.
            App.Optionen.Options.WorkerItem_SplitterRows = 50000
        End Try
        ' The service export only queues jobs. No file is written at the target path.
        Assert.False(File.Exists(Ziel))
        ' three observations in parts of two: two jobs, numbered
        Dim Auftraege = Tabelle("SELECT ID_WorkerTyp, FileName, Properties, Keys, ID_Status FROM tblWorkerItems WHERE FileName LIKE @p0 ORDER BY FileName", "%dienst%")
        Assert.Equal(2, Auftraege.Rows.Count)
        ' The parts are numbered _01 and _02 after the target's name.
        Assert.Equal(Path.Combine(_Ordner, "dienst_01.xlsx"), CStr(Auftraege.Rows(0)("FileName")))
        Assert.Equal(Path.Combine(_Ordner, "dienst_02.xlsx"), CStr(Auftraege.Rows(1)("FileName")))
        Assert.All(Auftraege.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(CInt(eWorkerItemType.Excel), CInt(r("ID_WorkerTyp"))))
        Assert.Contains("ExcelFieldList", CStr(Auftraege.Rows(0)("Properties")))
        Dim Schluessel = String.Concat(Auftraege.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Keys"))))
        ' The Keys of both jobs, joined together, must contain every GUID of the list.
        Assert.All(CType(Guids, List(Of String)), Sub(g) Assert.Contains(g, Schluessel))
    End Sub

    <Fact>
    Public Sub Herausgabeassistent_EmpfaengerUndDateiFuehrenZumExportAllerBeobachtungen()
        ImportiereExcel()
        Dim Ziel = Path.Combine(_Ordner, "herausgabe.xlsx")
        ' The release wizard is called directly. It opens a recipient step, the file field and a
        ' closing message.
        MitDialogen(Sub() P.Rufe("ExportHerausgabeassistent"),
                    Sub(f)
                        Alle(Of TextBox)(f).First.Text = "Untere Naturschutzbehörde"
                        Knopf(f, "Weiter")
                    End Sub,
                    Datei(Ziel, "Exportieren"),
                    Meldung("Herausgabe abgeschlossen"))
        Using wb As New ClosedXML.Excel.XLWorkbook(Ziel)
            ' The sheet holds every row of tblDaten, including those of earlier tests, not just
            ' the list's rows.
            Assert.Equal(Anzahl("tblDaten"), wb.Worksheets.First.RowsUsed.Count - 1)
        End Using
    End Sub

    <Fact>
    Public Sub Textbausteine_UndBriefIni_WerdenInIhrenEditionenExportiertUndImportiert()
        Dim Edition = App.Version.AppEdition
        ' Edition and program folder are shared settings, restored in Finally.
        Dim Programmordner = App.Version.AppPath
        Try
            Dim Guid1 = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
            App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection,
                "INSERT INTO tblTextbausteine (GUID_Textbaustein, ID_Brieftyp, ID_Sort, Bezeichnung, Content_German, Flag_Bold) VALUES (@p0, 91, 1, 'Anrede', '<b>Hallo</b>', 1)",
                New Dictionary(Of String, Object) From {{"@p0", Guid1}})
            ' the text blocks: export in the green edition, import in MultiBase BirdBase
            App.Version.AppEdition = eAppEdition.green
            Dim Xml = Path.Combine(_Ordner, "textbausteine.xml")
            MitDialogen(Sub() P.Hauptfenster.ExportTextbausteine(), Dateidialog(Xml))
            Assert.Contains("<Bezeichnung>Anrede</Bezeichnung>", File.ReadAllText(Xml))
            ' The name is changed so the import below has to write back "Anrede".
            App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "UPDATE tblTextbausteine SET Bezeichnung = 'geändert' WHERE ID_Brieftyp = 91", New Dictionary(Of String, Object))
            App.Version.AppEdition = eAppEdition.MultiBaseBirdBase
            MitDialogen(Sub() P.Hauptfenster.ImportTextbausteine(), Dateidialog(Xml))
            Dim Zeilen = Tabelle("SELECT Bezeichnung, Content_German, Flag_Bold FROM tblTextbausteine WHERE ID_Brieftyp = @p0", 91)
            ' Still one row, so the import replaced the row rather than adding another.
            Assert.Equal(1, Zeilen.Rows.Count)
            Assert.Equal("Anrede", CStr(Zeilen.Rows(0)("Bezeichnung")))
            Assert.Equal("<b>Hallo</b>", CStr(Zeilen.Rows(0)("Content_German")))

            ' BirdBase_Brief.ini: export in the standard edition, import in MultiBase BirdBase
            App.Version.AppPath = _Ordner
            File.WriteAllText(Path.Combine(_Ordner, "BirdBase_Brief.ini"), "[Brief]" & vbCrLf & "Absender=Alt" & vbCrLf)
            App.Version.AppEdition = eAppEdition.eStandard
            Dim Kopie = Path.Combine(_Ordner, "kopie.ini")
            MitDialogen(Sub() P.Hauptfenster.ExportBriefIni(), Dateidialog(Kopie))
            Assert.Contains("Absender=Alt", File.ReadAllText(Kopie))
            ' The copy now says "Neu". Importing it must overwrite the program folder's file.
            File.WriteAllText(Kopie, "[Brief]" & vbCrLf & "Absender=Neu" & vbCrLf)
            App.Version.AppEdition = eAppEdition.MultiBaseBirdBase
            MitDialogen(Sub() P.Hauptfenster.ImportBriefIni(), Dateidialog(Kopie))
            Assert.Contains("Absender=Neu", File.ReadAllText(Path.Combine(_Ordner, "BirdBase_Brief.ini")))
        Finally
            App.Version.AppEdition = Edition
            App.Version.AppPath = Programmordner
        End Try
    End Sub

    <Fact>
    Public Sub Import_UnlesbareDateien_SpeichernNichts()
        Dim Vorher = Anzahl("tblImporte")
        Dim Kaputt = Path.Combine(_Ordner, "kaputt.xlsx")
        File.WriteAllText(Kaputt, "keine Excel-Datei")
        ' Text under an .xlsx name: the universal import reports the file as unreadable.
        MitDialogen(Sub() P.Klicke(9532), Datei(Kaputt), Meldung("Die Datei kann nicht gelesen werden"))
        ' an exchange file that is no database: the program says so before the import starts
        Dim KeineDb = Path.Combine(_Ordner, "kaputt.mbs")
        File.WriteAllText(KeineDb, "keine Datenbank")
        ' ImportData returns False for a non-database .mbs file.
        Assert.False(CBool(P.Rufe("ImportData", eImportTypes.eImportTypeMultiBaseCS, KeineDb, Nothing, False)))
        ' Neither failed import left an import record.
        Assert.Equal(Vorher, Anzahl("tblImporte"))
    End Sub

    <Fact>
    Public Sub Import_FehlerhafteZeileWirdImUniversalimportUebersprungen_ZahlenUndDatenDeutschGeschrieben()
        Dim Csv = Path.Combine(_Ordner, "beob.csv")
        ' The second row has no valid date. The first row's German date and "52,5" must still come
        ' through.
        File.WriteAllText(Csv, "ID_Art;Datum;Anzahl;yWGS84;Bemerkung" & vbLf & "101;01.05.2025;3;52,5;CSV-Zeile" & vbLf & "102;kein Datum;4;52,6;CSV-Zeile" & vbLf)
        ' Dialogs in order: the file field, the column overview, the field error, and the count of
        ' skipped rows.
        MitDialogen(Sub() P.Klicke(9532), Datei(Csv), Sub(f) Knopf(f, "Importieren"),
                    Meldung("passt nicht in das Feld Datum"),
                    Meldung("1 Zeilen wurden wegen Fehlern übersprungen"))
        Dim Zeilen = Tabelle("SELECT Datum, yWGS84 FROM tblDaten WHERE Bemerkung = @p0", "CSV-Zeile")
        Assert.Equal(1, Zeilen.Rows.Count)
        ' "01.05.2025" is read day first, giving 1 May 2025.
        Assert.Equal(New Date(2025, 5, 1), CDate(Zeilen.Rows(0)("Datum")).Date)
        Assert.Equal(52.5, CDbl(Zeilen.Rows(0)("yWGS84")), 3)
    End Sub

    <Fact>
    Public Sub Import_Austauschdatei_UebergehtVorhandeneBeobachtungen()
        Dim Marke = ImportiereExcel()
        Dim Mbs = Path.Combine(_Ordner, "austausch.mbs")
        ' The exchange export writes the three new observations to an .mbs file.
        MitDialogen(Sub() P.Klicke(5201), Datei(Mbs, "Exportieren"))
        ' the same observations again: all three are already there
        Assert.True(CBool(P.Rufe("ImportData", eImportTypes.eImportTypeMultiBaseCS, Mbs, Nothing, False)))
        Assert.Equal(3, Anzahl("tblDaten", "Bemerkung = @p0", Marke))
        ' once removed, the file brings them back under a new import of its type
        App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "DELETE FROM tblDaten WHERE Bemerkung = @p0", New Dictionary(Of String, Object) From {{"@p0", Marke}})
        Assert.True(CBool(P.Rufe("ImportData", eImportTypes.eImportTypeMultiBaseCS, Mbs, Nothing, False)))
        Dim Import = Tabelle("SELECT i.ID_Importtyp FROM tblDaten d JOIN tblImporte i ON i.GUID_Import = d.GUID_Import WHERE d.Bemerkung = @p0", Marke)
        ' After deletion the same file brings the rows back, each joined to an import of the
        ' exchange type.
        Assert.Equal(3, Import.Rows.Count)
        Assert.All(Import.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(CInt(eImportTypes.eImportTypeMultiBaseCS), CInt(r("ID_Importtyp"))))
    End Sub

    <Fact>
    Public Sub Portale_HochladenUndEinlesenUeberDenPortalServerDerEinstellungen()
        Dim Marke = ImportiereExcel()
        ' LaufenderServer is disposed after the environment variable has been cleared in Finally.
        Using Server As New LaufenderServer()
            ' The program reads the portal server's address from this environment variable.
            Environment.SetEnvironmentVariable("MULTIBASECS_PORTALSERVER", Server.Adresse)
            Try
                ' Export tab, Online-Portale, naturgucker.de: the observations of the list go up
                MitDialogen(Sub() P.Klicke(5262), Sub(f) Knopf(f, "Exportieren"))
                App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "DELETE FROM tblDaten WHERE Bemerkung = @p0", New Dictionary(Of String, Object) From {{"@p0", Marke}})
                ' Import tab, Online-Portale, naturgucker.de: they come back
                MitDialogen(Sub() P.Klicke(9522), Sub(f) Knopf(f, "Importieren"), Meldung("3 Beobachtungen wurden importiert"))
            Finally
                Environment.SetEnvironmentVariable("MULTIBASECS_PORTALSERVER", Nothing)
            End Try
        End Using
        Dim Import = Tabelle("SELECT i.ID_Importtyp, i.FileName FROM tblDaten d JOIN tblImporte i ON i.GUID_Import = d.GUID_Import WHERE d.Bemerkung = @p0", Marke)
        Assert.Equal(3, Import.Rows.Count)
        Assert.Equal(CInt(eImportTypes.eImportTypeNaturgucker), CInt(Import.Rows(0)("ID_Importtyp")))
        ' The portal import records "naturgucker" as its file name.
        Assert.Equal("naturgucker", CStr(Import.Rows(0)("FileName")))
    End Sub

    <Fact>
    Public Sub Export_GpxSchreibtWegpunkte_AccessMeldetDenFehlendenTreiber()
        ImportiereExcel()
        Dim Gpx = Path.Combine(_Ordner, "export.gpx")
        MitDialogen(Sub() P.Klicke(5242), Datei(Gpx, "Exportieren"))
        Dim Wegpunkte = XDocument.Load(Gpx).Descendants.Where(Function(e) e.Name.LocalName = "wpt").ToList
        Assert.Equal(3, Wegpunkte.Count)
        ' The latitude is written with a decimal point: "52.3".
        Assert.Equal("52.3", Wegpunkte(0).Attribute("lat").Value)
        ' The Access export opens only a message that names the missing Access driver.
        MitDialogen(Sub() P.Klicke(5206), Meldung("Access-Datenbanktreiber"))
    End Sub

    <Fact>
    Public Sub Import_VorlageFuerOrte_UndShapeDatei_LiestDerUniversalimport()
        ' the place template of the Import tab, one place entered, read back into the places
        Dim Vorlage = Path.Combine(_Ordner, "orte.xlsx")
        ' Item 9509 writes the place template, containing the header row only.
        MitDialogen(Sub() P.Klicke(9509), Datei(Vorlage, "Exportieren"))
        Using wb As New ClosedXML.Excel.XLWorkbook(Vorlage)
            Dim ws = wb.Worksheets.First
            Assert.Equal(1, ws.RowsUsed.Count)
            ' Maps header text to column number, so the cells are filled by name.
            Dim Kopf = ws.Row(1).CellsUsed.ToDictionary(Function(c) c.GetString, Function(c) c.Address.ColumnNumber)
            ws.Cell(2, Kopf("Ortsbezeichnung")).Value = "Teich am Waldrand"
            ws.Cell(2, Kopf("xWGS84")).Value = 13.5
            ws.Cell(2, Kopf("yWGS84")).Value = 52.4
            wb.Save()
        End Using
        MitDialogen(Sub() P.Klicke(9532), Datei(Vorlage), Sub(f) Knopf(f, "Importieren"), Meldung("1 Beobachtungen wurden importiert"))
        ' The place is read into tblGeometrie. yWGS84 > 52.3 shows that 52.4 arrived.
        Assert.Equal(1, Anzahl("tblGeometrie", "Ortsbezeichnung = @p0 AND yWGS84 > 52.3", "Teich am Waldrand"))

        ' a Shape file of observations: its points come back with their coordinates
        Dim Marke = ImportiereExcel()
        Dim Shp = Path.Combine(_Ordner, "punkte.shp")
        MitDialogen(Sub() P.Klicke(5220), Datei(Shp, "Exportieren"))
        ' The observations are deleted so the shape import has to bring them back.
        App.NetObjects.Access.ExecuteNonQuery(App.Database.OLEDBConnection, "DELETE FROM tblDaten WHERE Bemerkung = @p0", New Dictionary(Of String, Object) From {{"@p0", Marke}})
        MitDialogen(Sub() P.Klicke(9532), Datei(Shp), Sub(f) Knopf(f, "Importieren"), Meldung("3 Beobachtungen wurden importiert"))
        ' All three return, each with latitude within 0.001 of 52.3.
        Assert.Equal(3, Anzahl("tblDaten", "Bemerkung = @p0 AND ABS(yWGS84 - 52.3) < 0.001", Marke))
    End Sub

    <Fact>
    Public Sub Export_GeoPackage_SchreibtDieBeobachtungenDerListeAlsPunkte()
        Dim Marke = ImportiereExcel()
        ' Export tab, Geodaten, "Geo-Package"
        Dim Gpkg = Path.Combine(_Ordner, "export.gpkg")
        MitDialogen(Sub() P.Klicke(5217), Datei(Gpkg, "Exportieren"))
        Using con As New System.Data.SQLite.SQLiteConnection("Data Source=" & Gpkg)
            con.Open()
            Using cmd = con.CreateCommand
                ' The feature layer is found through gpkg_contents joined to its geometry column
                ' entry.
                cmd.CommandText = "SELECT c.table_name, g.srs_id FROM gpkg_contents c JOIN gpkg_geometry_columns g ON g.table_name = c.table_name WHERE c.data_type = 'features'"
                Dim Ebene As String
                Using r = cmd.ExecuteReader
                    Assert.True(r.Read)
                    Ebene = r.GetString(0)
                    ' SRS 4326 is WGS84, matching the xWGS84 and yWGS84 fields.
                    Assert.Equal(4326L, r.GetInt64(1))
                End Using
                ' The layer name is bracketed because it comes from the file.
                cmd.CommandText = "SELECT geom, Bemerkung FROM [" & Ebene & "] ORDER BY ID_Art"
                Dim Punkte As New List(Of NetTopologySuite.Geometries.Geometry)
                Using r = cmd.ExecuteReader
                    While r.Read
                        Assert.Equal(Marke, r.GetString(1))
                        ' GeoPackageGeoReader decodes the GeoPackage geometry blob.
                        Punkte.Add(New NetTopologySuite.IO.GeoPackageGeoReader().Read(CType(r(0), Byte())))
                    End While
                End Using
                Assert.Equal(3, Punkte.Count)
                ' Ordered by ID_Art, the first point is 101, so X is 9.7 + 1/100 = 9.71.
                Assert.Equal(9.71, Punkte(0).Coordinate.X, 3)
                Assert.Equal(52.3, Punkte(0).Coordinate.Y, 3)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Export_Insectis_WirdAufDenFtpServerDerEinstellungenHochgeladen()
        Dim Marke = ImportiereExcel()
        Dim Frei As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Frei.Start()
        ' Port 0 lets the system pick a free port. The listener is stopped to free it for the
        ' server.
        Dim FtpPort = CType(Frei.LocalEndpoint, Net.IPEndPoint).Port
        Frei.Stop()
        Dim Ablage = Path.Combine(_Ordner, "ftp")
        ' The storage folder is quoted in the arguments in case its path contains spaces.
        Using Server As New LaufenderServer("--ftpport", CStr(FtpPort), "--ftpdir", """" & Ablage & """")
            Environment.SetEnvironmentVariable("MULTIBASECS_FTPSERVER", "ftp://127.0.0.1:" & FtpPort)
            Try
                ' the shortcut of the Insectis upload, Alt+L (its ribbon item 5269 is only in the Profi edition)
                MitDialogen(Sub() P.Rufe("KeyDownExt", Keys.L, False, Keys.Alt Or Keys.L), Sub(f) Knopf(f, "Exportieren"))
            Finally
                Environment.SetEnvironmentVariable("MULTIBASECS_FTPSERVER", Nothing)
            End Try
        End Using
        ' Single requires exactly one uploaded file matching Insectis_*.xlsx.
        Using wb As New ClosedXML.Excel.XLWorkbook(Directory.GetFiles(Ablage, "Insectis_*.xlsx").Single)
            Dim ws = wb.Worksheets.First
            Dim Spalte = ws.Row(1).CellsUsed.First(Function(c) c.GetString = "Bemerkung").Address.ColumnNumber
            Assert.Equal(3, ws.RowsUsed.Count - 1)
            Assert.All(ws.RowsUsed.Skip(1), Sub(r) Assert.Equal(Marke, r.Cell(Spalte).GetString))
        End Using
    End Sub

End Class
