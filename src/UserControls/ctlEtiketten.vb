' Label printing: collects observations (GUID_Daten) and writes their labels to a printable HTML or PDF file.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.UserControls

    ''' <summary>
    ''' Keeps the collected GUID_Daten plus a count of blank labels. Every change runs RefreshGrid,
    ''' which reloads the observations from tblDaten and appends the blank rows. The HTML and PDF
    ''' exports both read the grid rows that result.
    ''' </summary>
    Public Class ctlEtiketten
        Inherits ctlModulListe

        Public Event RefreshButtons()

        ''' <summary>
        ''' In the order added, without duplicates: each add checks Contains.
        ''' </summary>
        Private ReadOnly _GUIDs As New List(Of String)

        ''' <summary>Layout settings panel shown in the navigation pane.</summary>
        Public Property Einstellungen As ctlEtikettenEinstellungen

        ''' <summary>Labels without an observation (to be filled in by hand).</summary>
        Private _Leere As Integer

        Public ReadOnly Property Count As Integer
            Get
                ' Also counts GUIDs that RefreshGrid finds no undeleted row for, so it can exceed
                ' the grid's row count.
                Return _GUIDs.Count + _Leere
            End Get
        End Property

        Public Sub AddEmptyLabel()
            _Leere += 1
            RefreshGrid()
        End Sub

        ''' <summary>Asks for a species id and adds its observations (at most 1000).</summary>
        Public Sub AddArt()
            Dim ID_Art As Integer
            ' Cancelling or entering a non-integer leaves the labels unchanged.
            If Not Integer.TryParse(InputBox("ID der Art:", "Etiketten einer Art"), ID_Art) Then Return
            ' At most 1000 undeleted observations, oldest first. GUIDs already collected are
            ' skipped.
            For Each R As DataRow In clsModulDaten.Tabelle(_App, 1000, "SELECT GUID_Daten FROM tblDaten WHERE ID_Art = @p0 AND Flag_Deleted = 0 ORDER BY Datum", ID_Art).Rows
                If Not _GUIDs.Contains(CStr(R(0))) Then _GUIDs.Add(CStr(R(0)))
            Next
            RefreshGrid()
        End Sub

        ''' <summary>Writes the labels as on the grid to an Adobe PDF file ("" asks for the file), in the columns of the settings panel.</summary>
        Public Function ExportPDF(Optional FileName As String = "") As Boolean
            If String.IsNullOrEmpty(FileName) Then FileName = Dateiwahl(True, "Adobe PDF|*.pdf", "Etiketten.pdf")
            If FileName = "" Then Return False
            ' One text block per grid row. Without a settings panel there are 3 columns.
            clsPdfText.Schreibe(FileName, "Etiketten", Grid.Rows.Cast(Of DataGridViewRow).Select(Function(z) Zellen(z).ToArray()), If(Einstellungen Is Nothing, 3, Einstellungen.Spalten))
            ' An empty grid returns False even though the PDF was written (with one blank page).
            Return Grid.Rows.Count > 0
        End Function

        ''' <summary>The lines of one label: "column: value" of its shown columns.</summary>
        Private Function Zellen(Zeile As DataGridViewRow) As IEnumerable(Of String)
            ' GUID_Daten is never printed. Bemerkung is left out only when a settings panel exists
            ' and its check box is off. Values use the grid's formatting.
            Return Zeile.Cells.Cast(Of DataGridViewCell).Where(Function(c) c.OwningColumn.Name <> "GUID_Daten" AndAlso
                                                              Not (Einstellungen IsNot Nothing AndAlso Not Einstellungen.MitBemerkung AndAlso c.OwningColumn.Name = "Bemerkung")).
                                                              Select(Function(c) c.OwningColumn.Name & ": " & Convert.ToString(c.FormattedValue))
        End Function

        ''' <summary>Adds the labels stored in a label file written by SaveLabels; "" asks for the file.</summary>
        Public Sub LoadLabels(FileName As String)
            If String.IsNullOrEmpty(FileName) Then FileName = Dateiwahl(False, "Etiketten|*.html", "")
            If FileName = "" Then Return
            ' Reads the marker that SaveLabels appends, for example "<!--GUIDs:a,b;Leer:2-->".
            ' Without the marker nothing is added.
            Dim M = System.Text.RegularExpressions.Regex.Match(System.IO.File.ReadAllText(FileName), "<!--GUIDs:([^;]*);Leer:(\d+)-->")
            If Not M.Success Then Return
            ' Skips empty entries (an empty list splits to "") and GUIDs already collected.
            For Each G In M.Groups(1).Value.Split(","c).Where(Function(x) x <> "" AndAlso Not _GUIDs.Contains(x))
                _GUIDs.Add(G)
            Next
            ' The file's blank labels are added to the current ones, not put in their place.
            _Leere += CInt(M.Groups(2).Value)
            RefreshGrid()
        End Sub

        Public Sub InitControl()
            Grid.MultiSelect = True
        End Sub

        Public Sub Add_GUID_Daten(GUID_Daten As String)
            ' Blank or already collected GUIDs are ignored and cause no refresh.
            If String.IsNullOrWhiteSpace(GUID_Daten) OrElse _GUIDs.Contains(GUID_Daten) Then Return
            _GUIDs.Add(GUID_Daten)
            RefreshGrid()
        End Sub

        ''' <summary>Removes the selected labels, or all when Alle is True.</summary>
        Public Sub DeleteLabels(Alle As Boolean)
            ' With Alle, a copy is taken so that RemoveAll does not test against the list it is
            ' changing.
            Dim Weg As List(Of String) = If(Alle, New List(Of String)(_GUIDs), Auswahl("GUID_Daten"))
            ' Selected blank rows have an empty GUID_Daten (DBNull converts to ""), and each one
            ' lowers the count. With 3 blanks and 2 of them selected, 1 is left.
            _Leere = If(Alle, 0, _Leere - Grid.SelectedRows.Cast(Of DataGridViewRow).Count(Function(z) Convert.ToString(CType(z.DataBoundItem, DataRowView)("GUID_Daten")) = ""))
            _GUIDs.RemoveAll(Function(g) Weg.Contains(g))
            RefreshGrid()
        End Sub

        Public Sub RefreshGrid()
            Dim Dt As New DataTable
            ' With no GUIDs there is no query, since "IN ()" would be invalid SQL.
            If _GUIDs.Count > 0 Then
                Dt = clsModulDaten.Tabelle(_App, 0, "SELECT d.GUID_Daten, a.Art_Deutsch AS Art, d.Datum, d.Anzahl, g.Ortsbezeichnung, d.Bemerkung FROM tblDaten d " &
                                           "LEFT JOIN tblGeometrie g ON g.GUID_Ort = d.GUID_Ort LEFT JOIN tblArten a ON a.ID_Art = d.ID_Art WHERE d.Flag_Deleted = 0 AND d.GUID_Daten IN (" &
                                           String.Join(", ", Enumerable.Range(0, _GUIDs.Count).Select(Function(i) "@p" & i)) & ")", _GUIDs.Cast(Of Object).ToArray())
            End If
            ' When only blank labels exist, two columns are made so that rows can be added and
            ' Zellen yields a Bemerkung line.
            If Dt.Columns.Count = 0 AndAlso _Leere > 0 Then Dt.Columns.Add("GUID_Daten") : Dt.Columns.Add("Bemerkung")
            ' Blank labels always come after the observations.
            For i As Integer = 1 To _Leere
                Dt.Rows.Add(Dt.NewRow())
            Next
            Zeige(Dt)
            RaiseEvent RefreshButtons()
        End Sub

        ''' <summary>Writes one label per collected observation as an HTML table (printable from a browser) to FileName ("" asks for the file).</summary>
        Public Function SaveLabels(FileName As String) As Boolean
            If String.IsNullOrEmpty(FileName) Then FileName = Dateiwahl(True, "Etiketten|*.html", "Etiketten.html")
            If FileName = "" Then Return False
            Dim Spalten As Integer = If(Einstellungen Is Nothing, 3, Einstellungen.Spalten)
            Dim Sb As New System.Text.StringBuilder("<html><head><meta charset=""utf-8""><style>td{border:1px dotted #999;padding:6px;vertical-align:top;font:10pt sans-serif}</style></head><body><table>")
            Dim Zeilen = Grid.Rows.Cast(Of DataGridViewRow).ToList()
            For i As Integer = 0 To Zeilen.Count - 1
                ' A row is opened every Spalten cells. It is closed after its last column or after
                ' the last label, so 7 labels in 3 columns give rows of 3, 3 and 1.
                If i Mod Spalten = 0 Then Sb.Append("<tr>")
                ' Each "column: value" line is HTML-encoded, and the lines are joined with <br>.
                Sb.Append("<td>").Append(String.Join("<br>", Zellen(Zeilen(i)).Select(AddressOf System.Net.WebUtility.HtmlEncode))).Append("</td>")
                If i Mod Spalten = Spalten - 1 OrElse i = Zeilen.Count - 1 Then Sb.Append("</tr>")
            Next
            ' Writes all collected GUIDs, not just the ones shown, plus the blank count, as the
            ' marker LoadLabels reads back.
            Sb.Append("</table><!--GUIDs:").Append(String.Join(",", _GUIDs)).Append(";Leer:").Append(_Leere).Append("--></body></html>")
            System.IO.File.WriteAllText(FileName, Sb.ToString())
            ' The file is written even when the grid is empty, but False is returned then.
            Return Zeilen.Count > 0
        End Function

        Protected Overrides Sub AuswahlGeaendert()
            RaiseEvent RefreshButtons()
        End Sub
    End Class

    ''' <summary>Text blocks (labels, cards, sheets) in columns on A4 pages of a PDF file, drawn with PDFsharp.</summary>
    Public NotInheritable Class clsPdfText
        Implements PdfSharp.Fonts.IFontResolver

        ''' <summary>
        ''' Bloecke are drawn in rows of Spalten blocks, each row as high as its longest block. A
        ''' new page starts when a row would reach the bottom margin.
        ''' </summary>
        Public Shared Sub Schreibe(FileName As String, Titel As String, Bloecke As IEnumerable(Of String()), Spalten As Integer)
            ' The first call makes this class the global font resolver. Later calls keep whatever
            ' resolver is already set.
            If PdfSharp.Fonts.GlobalFontSettings.FontResolver Is Nothing Then PdfSharp.Fonts.GlobalFontSettings.FontResolver = New clsPdfText
            ' Sizes are in PDF points (1/72 inch): a 36 pt margin is half an inch, and each line
            ' is 12 pt high.
            Dim Schrift As New PdfSharp.Drawing.XFont("Arial", 9), Rand As Double = 36, Zeile As Double = 12
            Using Doc As New PdfSharp.Pdf.PdfDocument
                Doc.Info.Title = Titel
                Doc.Options.NoCompression = True
                Dim G As PdfSharp.Drawing.XGraphics = Nothing, Y As Double = 0
                Dim Liste = Bloecke.ToList()
                For i As Integer = 0 To Liste.Count - 1 Step Spalten
                    Dim Reihe = Liste.Skip(i).Take(Spalten).ToList()
                    ' A row's height is the longest block's line count plus one, times 12. A
                    ' 5-line block gives 72 pt.
                    Dim Hoehe = (Reihe.Max(Function(b) b.Length) + 1) * Zeile
                    ' A new page starts at the first row, and whenever the row would pass the
                    ' bottom margin.
                    If G Is Nothing OrElse Y + Hoehe > G.PageSize.Height - Rand Then
                        ' The previous page's graphics are released before the next page is drawn
                        ' on.
                        G?.Dispose()
                        G = PdfSharp.Drawing.XGraphics.FromPdfPage(Doc.AddPage())
                        Y = Rand
                    End If
                    ' The width between the margins is split evenly. On an A4 page (about 595 pt
                    ' wide) with 3 columns, each gets about 174 pt.
                    Dim Breite = (G.PageSize.Width - 2 * Rand) / Spalten
                    For s As Integer = 0 To Reihe.Count - 1
                        G.DrawRectangle(PdfSharp.Drawing.XPens.Gray, Rand + s * Breite, Y, Breite, Hoehe)
                        For z As Integer = 0 To Reihe(s).Length - 1
                            ' Line z sits (z+1)·12 pt below the box top and 4 pt in from its left
                            ' edge.
                            G.DrawString(Reihe(s)(z), Schrift, PdfSharp.Drawing.XBrushes.Black, Rand + s * Breite + 4, Y + (z + 1) * Zeile)
                        Next
                    Next
                    Y += Hoehe
                Next
                ' An empty input still gets one blank page, because PDFsharp will not save a
                ' document without pages.
                If G Is Nothing Then Doc.AddPage()
                G?.Dispose()
                Doc.Save(FileName)
            End Using
        End Sub

        ''' <summary>Opens a written file with the program the system has for it; tells where it is when there is none.</summary>
        Public Shared Sub Zeige(App As clsApplication, Owner As IWin32Window, FileName As String)
            Try
                ' UseShellExecute lets the system open the document with its associated program.
                Process.Start(New ProcessStartInfo(FileName) With {.UseShellExecute = True})
            Catch ex As Exception
                ' If starting fails for any reason, the user is told where the file was saved.
                App.ShowTaskDialog(Owner, IO.Path.GetFileNameWithoutExtension(FileName), "Die Datei wurde unter " & FileName & " gespeichert.", Microsoft.Samples.TaskDialogIcon.Information)
            End Try
        End Sub

        ' One system font for all text: Arial, DejaVu Sans or Liberation Sans, else the first TrueType font found.
        Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As PdfSharp.Fonts.FontResolverInfo Implements PdfSharp.Fonts.IFontResolver.ResolveTypeface
            ' Every family and style maps to the single face "Standard", so bold and italic
            ' requests get the same font.
            Return New PdfSharp.Fonts.FontResolverInfo("Standard")
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements PdfSharp.Fonts.IFontResolver.GetFont
            ' The rank is the position in the preferred list; GetFont sorts any other file as 99.
            Dim Rang = Function(f As String) Array.IndexOf({"arial.ttf", "dejavusans.ttf", "liberationsans-regular.ttf"}, IO.Path.GetFileName(f).ToLowerInvariant())
            ' Searches the system fonts folder and the Linux and macOS font folders that exist,
            ' including subfolders. First throws if none of them holds a .ttf file.
            Dim Datei = {Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "/usr/share/fonts", "/Library/Fonts"}.Where(AddressOf IO.Directory.Exists).
                SelectMany(Function(d) IO.Directory.EnumerateFiles(d, "*.ttf", IO.SearchOption.AllDirectories)).
                OrderBy(Function(f) If(Rang(f) < 0, 99, Rang(f))).First()
            ' The same font bytes are returned for every face name.
            Return IO.File.ReadAllBytes(Datei)
        End Function
    End Class

    ''' <summary>Label layout settings (columns per row, with or without remark).</summary>
    Public Class ctlEtikettenEinstellungen
        Inherits UserControl

        ''' <summary>
        ''' 1 to 6 labels per row, starting at 3, the same count the exports use when there is no
        ''' panel.
        ''' </summary>
        Private ReadOnly _Spalten As New NumericUpDown With {.Minimum = 1, .Maximum = 6, .Value = 3, .Left = 120, .Top = 8, .Width = 60}
        Private ReadOnly _MitBemerkung As New CheckBox With {.Text = "Bemerkung drucken", .Checked = True, .Left = 8, .Top = 40, .Width = 200}

        Public Property Application As clsApplication

        Public Sub New()
            Controls.Add(New Label With {.Text = "Etiketten je Zeile:", .Left = 8, .Top = 10, .Width = 110})
            Controls.Add(_Spalten)
            Controls.Add(_MitBemerkung)
        End Sub

        Public ReadOnly Property Spalten As Integer
            Get
                ' The control's Decimal value converted to an Integer.
                Return CInt(_Spalten.Value)
            End Get
        End Property

        Public ReadOnly Property MitBemerkung As Boolean
            Get
                Return _MitBemerkung.Checked
            End Get
        End Property
    End Class

End Namespace
