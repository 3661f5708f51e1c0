' Label printing: collects observations (GUID_Daten) and writes their labels to a printable HTML file.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.UserControls

    Public Class ctlEtiketten
        Inherits ctlModulListe

        Public Event RefreshButtons()

        Private ReadOnly _GUIDs As New List(Of String)

        ''' <summary>Layout settings panel shown in the navigation pane.</summary>
        Public Property Einstellungen As ctlEtikettenEinstellungen

        ''' <summary>Labels without an observation (to be filled in by hand).</summary>
        Private _Leere As Integer

        Public ReadOnly Property Count As Integer
            Get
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
            If Not Integer.TryParse(InputBox("ID der Art:", "Etiketten einer Art"), ID_Art) Then Return
            For Each R As DataRow In clsModulDaten.Tabelle(_App, 1000, "SELECT GUID_Daten FROM tblDaten WHERE ID_Art = @p0 ORDER BY Datum", ID_Art).Rows
                If Not _GUIDs.Contains(CStr(R(0))) Then _GUIDs.Add(CStr(R(0)))
            Next
            RefreshGrid()
        End Sub

        Public Sub ExportPDF()
            NichtVerfuegbar("Etiketten als PDF")
        End Sub

        ''' <summary>Adds the labels stored in a label file written by SaveLabels; "" asks for the file.</summary>
        Public Sub LoadLabels(FileName As String)
            If String.IsNullOrEmpty(FileName) Then FileName = Dateiwahl(False, "Etiketten|*.html", "")
            If FileName = "" Then Return
            Dim M = System.Text.RegularExpressions.Regex.Match(System.IO.File.ReadAllText(FileName), "<!--GUIDs:([^;]*);Leer:(\d+)-->")
            If Not M.Success Then Return
            For Each G In M.Groups(1).Value.Split(","c).Where(Function(x) x <> "" AndAlso Not _GUIDs.Contains(x))
                _GUIDs.Add(G)
            Next
            _Leere += CInt(M.Groups(2).Value)
            RefreshGrid()
        End Sub

        Public Sub InitControl()
            Grid.MultiSelect = True
        End Sub

        Public Sub Add_GUID_Daten(GUID_Daten As String)
            If String.IsNullOrWhiteSpace(GUID_Daten) OrElse _GUIDs.Contains(GUID_Daten) Then Return
            _GUIDs.Add(GUID_Daten)
            RefreshGrid()
        End Sub

        ''' <summary>Removes the selected labels, or all when Alle is True.</summary>
        Public Sub DeleteLabels(Alle As Boolean)
            Dim Weg As List(Of String) = If(Alle, New List(Of String)(_GUIDs), Auswahl("GUID_Daten"))
            _Leere = If(Alle, 0, _Leere - Grid.SelectedRows.Cast(Of DataGridViewRow).Count(Function(z) Convert.ToString(CType(z.DataBoundItem, DataRowView)("GUID_Daten")) = ""))
            _GUIDs.RemoveAll(Function(g) Weg.Contains(g))
            RefreshGrid()
        End Sub

        Public Sub RefreshGrid()
            Dim Dt As New DataTable
            If _GUIDs.Count > 0 Then
                Dt = clsModulDaten.Tabelle(_App, 0, "SELECT d.GUID_Daten, d.ID_Art, d.Datum, d.Anzahl, g.Ortsbezeichnung, d.Bemerkung FROM tblDaten d " &
                                           "LEFT JOIN tblGeometrie g ON g.GUID_Ort = d.GUID_Ort WHERE d.GUID_Daten IN (" &
                                           String.Join(", ", Enumerable.Range(0, _GUIDs.Count).Select(Function(i) "@p" & i)) & ")", _GUIDs.Cast(Of Object).ToArray())
            End If
            If Dt.Columns.Count = 0 AndAlso _Leere > 0 Then Dt.Columns.Add("GUID_Daten") : Dt.Columns.Add("Bemerkung")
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
                If i Mod Spalten = 0 Then Sb.Append("<tr>")
                Dim Zellen = Zeilen(i).Cells.Cast(Of DataGridViewCell).Where(Function(c) c.OwningColumn.Name <> "GUID_Daten" AndAlso
                                                                                Not (Einstellungen IsNot Nothing AndAlso Not Einstellungen.MitBemerkung AndAlso c.OwningColumn.Name = "Bemerkung"))
                Sb.Append("<td>").Append(String.Join("<br>", Zellen.Select(Function(c) System.Net.WebUtility.HtmlEncode(c.OwningColumn.Name & ": " & Convert.ToString(c.FormattedValue))))).Append("</td>")
                If i Mod Spalten = Spalten - 1 OrElse i = Zeilen.Count - 1 Then Sb.Append("</tr>")
            Next
            Sb.Append("</table><!--GUIDs:").Append(String.Join(",", _GUIDs)).Append(";Leer:").Append(_Leere).Append("--></body></html>")
            System.IO.File.WriteAllText(FileName, Sb.ToString())
            Return Zeilen.Count > 0
        End Function

        Protected Overrides Sub AuswahlGeaendert()
            RaiseEvent RefreshButtons()
        End Sub
    End Class

    ''' <summary>Label layout settings (columns per row, with or without remark).</summary>
    Public Class ctlEtikettenEinstellungen
        Inherits UserControl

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
