Imports System.IO
Imports System.Text
Imports ClosedXML.Excel
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri

Namespace Global.NORNERIO.MultiBaseCS.Forms

    ''' <summary>Reads and writes tables as files: Excel (.xlsx), CSV, SQLite (.mbs), JSON, XML and Shape.</summary>
    Friend Module mdlTabellenDateien

        ''' <summary>First worksheet of an .xlsx file; the first row holds the column names.</summary>
        Friend Function ReadExcel(Datei As String) As DataTable
            Dim dt As New DataTable("Tabelle")
            Using wb As New XLWorkbook(Datei)
                Dim ws = wb.Worksheets.First
                Dim Bereich = ws.RangeUsed()
                If Bereich Is Nothing Then Return dt
                Dim Spalten = Bereich.ColumnCount
                For c = 1 To Spalten
                    Dim Name = Bereich.Cell(1, c).GetString.Trim
                    If Name = "" OrElse dt.Columns.Contains(Name) Then Name = "Spalte" & c
                    dt.Columns.Add(Name, GetType(Object))
                Next
                For r = 2 To Bereich.RowCount
                    Dim Zeile = dt.NewRow
                    Dim Leer As Boolean = True
                    For c = 1 To Spalten
                        Dim v = Bereich.Cell(r, c).Value
                        Dim o As Object = DBNull.Value
                        If v.IsNumber Then
                            o = v.GetNumber
                        ElseIf v.IsDateTime Then
                            o = v.GetDateTime
                        ElseIf v.IsBoolean Then
                            o = v.GetBoolean
                        ElseIf v.IsText Then
                            If v.GetText <> "" Then o = v.GetText
                        End If
                        If o IsNot DBNull.Value Then Leer = False
                        Zeile(c - 1) = o
                    Next
                    If Not Leer Then dt.Rows.Add(Zeile)
                Next
            End Using
            Return dt
        End Function

        ''' <summary>CSV file (UTF-8 or ANSI); the separator (; , or tab) is taken from the header line.</summary>
        Friend Function ReadCsv(Datei As String) As DataTable
            Dim dt As New DataTable("Tabelle")
            Dim Zeilen As String()
            Try
                Zeilen = File.ReadAllLines(Datei, New UTF8Encoding(False, True))
            Catch ex As DecoderFallbackException
                Zeilen = File.ReadAllLines(Datei, Encoding.GetEncoding(1252))
            End Try
            If Zeilen.Length = 0 Then Return dt
            Dim Trenner As Char = ";"c
            If Zeilen(0).Contains(vbTab) Then
                Trenner = CChar(vbTab)
            ElseIf Not Zeilen(0).Contains(";") AndAlso Zeilen(0).Contains(",") Then
                Trenner = ","c
            End If
            For Each Name In SplitCsv(Zeilen(0), Trenner)
                If Name = "" OrElse dt.Columns.Contains(Name) Then Name = "Spalte" & (dt.Columns.Count + 1)
                dt.Columns.Add(Name, GetType(Object))
            Next
            For i = 1 To Zeilen.Length - 1
                If Zeilen(i).Trim = "" Then Continue For
                Dim Werte = SplitCsv(Zeilen(i), Trenner)
                Dim Zeile = dt.NewRow
                For c = 0 To Math.Min(Werte.Count, dt.Columns.Count) - 1
                    Zeile(c) = If(Werte(c) = "", CObj(DBNull.Value), Werte(c))
                Next
                dt.Rows.Add(Zeile)
            Next
            Return dt
        End Function

        Private Function SplitCsv(Zeile As String, Trenner As Char) As List(Of String)
            Dim Werte As New List(Of String)
            Dim sb As New StringBuilder
            Dim InAnf As Boolean = False
            Dim i As Integer = 0
            While i < Zeile.Length
                Dim ch = Zeile(i)
                If InAnf Then
                    If ch = """"c Then
                        If i + 1 < Zeile.Length AndAlso Zeile(i + 1) = """"c Then
                            sb.Append(""""c) : i += 1
                        Else
                            InAnf = False
                        End If
                    Else
                        sb.Append(ch)
                    End If
                ElseIf ch = """"c Then
                    InAnf = True
                ElseIf ch = Trenner Then
                    Werte.Add(sb.ToString.Trim) : sb.Clear()
                Else
                    sb.Append(ch)
                End If
                i += 1
            End While
            Werte.Add(sb.ToString.Trim)
            Return Werte
        End Function

        ''' <summary>Opens a SQLite database file read-only.</summary>
        Friend Function OpenSQLite(Datei As String, Optional NurLesen As Boolean = True) As System.Data.SQLite.SQLiteConnection
            Dim con As New System.Data.SQLite.SQLiteConnection("Data Source=" & Datei & ";" & If(NurLesen, "Read Only=True;", ""))
            con.Open()
            Return con
        End Function

        ''' <summary>All rows of a table of a SQLite database file (an empty table when it is missing).</summary>
        Friend Function ReadSQLiteTable(Datei As String, Tabelle As String) As DataTable
            Dim dt As New DataTable(Tabelle)
            Using con = OpenSQLite(Datei)
                Using cmd = con.CreateCommand()
                    cmd.CommandText = "SELECT name FROM sqlite_master WHERE type='table' AND name=@t"
                    cmd.Parameters.AddWithValue("@t", Tabelle)
                    If cmd.ExecuteScalar() Is Nothing Then Return dt
                    cmd.CommandText = "SELECT * FROM " & Tabelle
                    Using r = cmd.ExecuteReader()
                        dt.Load(r)
                    End Using
                End Using
            End Using
            Return dt
        End Function

        Private Function Text(v As Object) As String
            If v Is Nothing OrElse v Is DBNull.Value Then Return ""
            If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss")
            If TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal Then Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
            Return v.ToString
        End Function

        Friend Sub WriteExcel(dt As DataTable, Datei As String)
            Using wb As New XLWorkbook()
                Dim ws = wb.Worksheets.Add(If(dt.TableName = "", "Daten", dt.TableName))
                For c = 0 To dt.Columns.Count - 1
                    ws.Cell(1, c + 1).Value = dt.Columns(c).ColumnName
                    ws.Cell(1, c + 1).Style.Font.Bold = True
                Next
                For r = 0 To dt.Rows.Count - 1
                    For c = 0 To dt.Columns.Count - 1
                        Dim v = dt.Rows(r)(c)
                        Dim Zelle = ws.Cell(r + 2, c + 1)
                        If v Is DBNull.Value OrElse v Is Nothing Then Continue For
                        If TypeOf v Is Date Then
                            Zelle.Value = CDate(v)
                        ElseIf TypeOf v Is Boolean Then
                            Zelle.Value = CBool(v)
                        ElseIf IsNumeric(v) AndAlso Not TypeOf v Is String Then
                            Zelle.Value = Convert.ToDouble(v)
                        Else
                            Zelle.Value = v.ToString
                        End If
                    Next
                Next
                wb.SaveAs(Datei)
            End Using
        End Sub

        Friend Sub WriteCsv(dt As DataTable, Datei As String)
            Dim sb As New StringBuilder
            Dim Feld = Function(s As String) If(s.IndexOfAny({";"c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0, """" & s.Replace("""", """""") & """", s)
            sb.AppendLine(String.Join(";", dt.Columns.Cast(Of DataColumn).Select(Function(c) Feld(c.ColumnName))))
            For Each r As DataRow In dt.Rows
                sb.AppendLine(String.Join(";", r.ItemArray.Select(Function(v) Feld(Text(v)))))
            Next
            File.WriteAllText(Datei, sb.ToString, New UTF8Encoding(True))
        End Sub

        Friend Sub WriteJson(dt As DataTable, Datei As String)
            Dim Liste As New List(Of Dictionary(Of String, Object))
            For Each r As DataRow In dt.Rows
                Dim d As New Dictionary(Of String, Object)
                For Each c As DataColumn In dt.Columns
                    d(c.ColumnName) = If(r.IsNull(c), Nothing, r(c))
                Next
                Liste.Add(d)
            Next
            File.WriteAllText(Datei, System.Text.Json.JsonSerializer.Serialize(Liste, New System.Text.Json.JsonSerializerOptions With {.WriteIndented = True}), New UTF8Encoding(False))
        End Sub

        Friend Sub WriteXml(dt As DataTable, Datei As String)
            If dt.TableName = "" Then dt.TableName = "Beobachtung"
            dt.WriteXml(Datei, XmlWriteMode.WriteSchema)
        End Sub

        ''' <summary>Point shape file (WGS 84) from the columns X/Y of the table; rows without coordinates are left out.
        ''' Returns the number of points written.</summary>
        Friend Function WriteShape(dt As DataTable, Datei As String, SpalteX As String, SpalteY As String) As Integer
            Dim Features As New List(Of NetTopologySuite.Features.Feature)
            Dim Fabrik As New GeometryFactory(New PrecisionModel(), 4326)
            ' dBase field names have at most 10 characters and must be unique.
            Dim Namen As New Dictionary(Of String, String)
            For Each c As DataColumn In dt.Columns
                Dim n = c.ColumnName
                If n.Length > 10 Then n = n.Substring(0, 10)
                Dim i = 1
                While Namen.ContainsValue(n)
                    n = n.Substring(0, Math.Min(n.Length, 8)) & i : i += 1
                End While
                Namen(c.ColumnName) = n
            Next
            For Each r As DataRow In dt.Rows
                If r.IsNull(SpalteX) OrElse r.IsNull(SpalteY) Then Continue For
                Dim x = Convert.ToDouble(r(SpalteX)), y = Convert.ToDouble(r(SpalteY))
                If x = 0 AndAlso y = 0 Then Continue For
                Dim Attribute As New NetTopologySuite.Features.AttributesTable
                For Each c As DataColumn In dt.Columns
                    Attribute.Add(Namen(c.ColumnName), Text(r(c)))
                Next
                Features.Add(New NetTopologySuite.Features.Feature(Fabrik.CreatePoint(New Coordinate(x, y)), Attribute))
            Next
            If Features.Count = 0 Then Return 0
            ' With the .prj file GIS programs place the points.
            Shapefile.WriteAllFeatures(Features, Datei,
                "GEOGCS[""GCS_WGS_1984"",DATUM[""D_WGS_1984"",SPHEROID[""WGS_1984"",6378137.0,298.257223563]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]]",
                Encoding.UTF8)
            Return Features.Count
        End Function

    End Module

End Namespace
