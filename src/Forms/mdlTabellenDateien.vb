Imports System.IO
Imports System.Text
Imports ClosedXML.Excel
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri

Namespace Global.NORNERIO.MultiBaseCS.Forms

    ''' <summary>Reads and writes tables as files: Excel (.xlsx), CSV (also from and to a web address), SQLite (.mbs), JSON, XML, Shape, KML, GPX and GML.</summary>
    Friend Module mdlTabellenDateien

        ''' <summary>First worksheet of an .xlsx file; the first row holds the column names.</summary>
        Friend Function ReadExcel(Datei As String) As DataTable
            ' Every column is typed Object so that numbers, dates, booleans and text from the same
            ' sheet column can stand side by side without conversion.
            Dim dt As New DataTable("Tabelle")
            Using wb As New XLWorkbook(Datei)
                Dim ws = wb.Worksheets.First
                ' RangeUsed covers only the used block of the first worksheet, so the first row of
                ' that block supplies the names even when it is not row 1 of the sheet; a sheet
                ' with no used cells yields the empty table.
                Dim Bereich = ws.RangeUsed()
                If Bereich Is Nothing Then Return dt
                Dim Spalten = Bereich.ColumnCount
                For c = 1 To Spalten
                    Dim Name = Bereich.Cell(1, c).GetString.Trim
                    ' A blank or repeated header gets a name from its position, e.g. headers "A",
                    ' "", "A" become A, Spalte2 and Spalte3.
                    If Name = "" OrElse dt.Columns.Contains(Name) Then Name = "Spalte" & c
                    dt.Columns.Add(Name, GetType(Object))
                Next
                ' Row and column indices are relative to the used range, so r = 2 is the first
                ' line below the header row.
                For r = 2 To Bereich.RowCount
                    Dim Zeile = dt.NewRow
                    Dim Leer As Boolean = True
                    For c = 1 To Spalten
                        ' Each cell is mapped by its value type; any other kind of value, such as
                        ' an error or a blank cell, stays DBNull, and an empty text counts as
                        ' missing too.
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
                    ' A row whose cells all stayed DBNull is dropped, so blank lines inside the
                    ' used range produce no empty rows.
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
                ' The decoder is built to throw on invalid byte sequences instead of substituting
                ' characters, and that exception is what switches to a second read with code page
                ' 1252; without it, ANSI umlauts would silently turn into replacement characters.
                Zeilen = File.ReadAllLines(Datei, New UTF8Encoding(False, True))
            Catch ex As DecoderFallbackException
                Zeilen = File.ReadAllLines(Datei, Encoding.GetEncoding(1252))
            End Try
            If Zeilen.Length = 0 Then Return dt
            ' Only the header line decides the separator: a tab wins, a comma is used only when
            ' the line has no semicolon, otherwise the semicolon stays, e.g. "Art,Anzahl" gives a
            ' comma, "Art;An,zahl" a semicolon.
            Dim Trenner As Char = ";"c
            If Zeilen(0).Contains(vbTab) Then
                Trenner = CChar(vbTab)
            ElseIf Not Zeilen(0).Contains(";") AndAlso Zeilen(0).Contains(",") Then
                Trenner = ","c
            End If
            For Each Name In SplitCsv(Zeilen(0), Trenner)
                ' An empty or duplicate name becomes Spalte plus the next column position, e.g.
                ' the header ";x;x" gives Spalte1, x and Spalte3.
                If Name = "" OrElse dt.Columns.Contains(Name) Then Name = "Spalte" & (dt.Columns.Count + 1)
                dt.Columns.Add(Name, GetType(Object))
            Next
            For i = 1 To Zeilen.Length - 1
                If Zeilen(i).Trim = "" Then Continue For
                Dim Werte = SplitCsv(Zeilen(i), Trenner)
                Dim Zeile = dt.NewRow
                ' Values beyond the header's column count are dropped, and columns for which a
                ' short line has no value keep the new row's DBNull.
                For c = 0 To Math.Min(Werte.Count, dt.Columns.Count) - 1
                    ' Empty fields become DBNull; all other values stay strings, with no number or
                    ' date conversion.
                    Zeile(c) = If(Werte(c) = "", CObj(DBNull.Value), Werte(c))
                Next
                dt.Rows.Add(Zeile)
            Next
            Return dt
        End Function

        ''' <summary>
        ''' Splits one line at the separator while honouring double quotes: inside quotes the
        ''' separator is literal and a doubled quote stands for one quote character. Each field is
        ''' trimmed.
        ''' </summary>
        Private Function SplitCsv(Zeile As String, Trenner As Char) As List(Of String)
            Dim Werte As New List(Of String)
            Dim sb As New StringBuilder
            Dim InAnf As Boolean = False
            Dim i As Integer = 0
            While i < Zeile.Length
                Dim ch = Zeile(i)
                If InAnf Then
                    If ch = """"c Then
                        ' A quote followed by another quote inside a quoted section is an escaped
                        ' quote; the index skips the second one so it does not close the section.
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
            ' The last field is added after the loop, so a line with n separators yields n + 1
            ' fields and a line without any yields one field.
            Werte.Add(sb.ToString.Trim)
            Return Werte
        End Function

        ''' <summary>A CSV file of a web address (an online portal).</summary>
        Friend Function ReadCsvUrl(Adresse As String) As DataTable
            ' A GUID in "N" format makes the temporary name unique, so parallel downloads do not
            ' overwrite each other.
            Dim Datei = Path.Combine(Path.GetTempPath(), "MultiBaseCS_Portal_" & Guid.NewGuid.ToString("N") & ".csv")
            Try
                Using c As New System.Net.WebClient
                    c.DownloadFile(Adresse, Datei)
                End Using
                ' The download goes through ReadCsv, so the same encoding fallback and separator
                ' detection apply; the Finally block deletes the temporary file after reading, and
                ' also when the download or parsing throws.
                Return ReadCsv(Datei)
            Finally
                If File.Exists(Datei) Then File.Delete(Datei)
            End Try
        End Function

        ''' <summary>Sends the table as CSV to a web address (an online portal); returns the portal's answer.</summary>
        Friend Function UploadCsv(dt As DataTable, Adresse As String) As String
            Dim Datei = Path.Combine(Path.GetTempPath(), "MultiBaseCS_Portal_" & Guid.NewGuid.ToString("N") & ".csv")
            Try
                ' The table is first written with WriteCsv (semicolon, UTF-8 with byte order mark)
                ' and then sent as raw bytes, which is why the content type declares UTF-8.
                WriteCsv(dt, Datei)
                Using c As New System.Net.WebClient
                    c.Headers(System.Net.HttpRequestHeader.ContentType) = "text/csv; charset=utf-8"
                    ' The portal's answer is decoded as UTF-8 whatever encoding the server
                    ' declares.
                    Return Encoding.UTF8.GetString(c.UploadData(Adresse, "POST", File.ReadAllBytes(Datei)))
                End Using
            Finally
                If File.Exists(Datei) Then File.Delete(Datei)
            End Try
        End Function

        ''' <summary>Writes the rows as an Excel file and uploads it to the address (ftp://server/name.xlsx).</summary>
        Friend Sub UploadExcel(dt As DataTable, Adresse As String)
            Dim Datei = Path.Combine(Path.GetTempPath(), "MultiBaseCS_Upload_" & Guid.NewGuid.ToString("N") & ".xlsx")
            Try
                ' The Excel file goes through WriteExcel into a temporary file first, since
                ' UploadFile sends a file from disk; the Finally block removes it whether the
                ' upload succeeds or throws.
                WriteExcel(dt, Datei)
                Using c As New System.Net.WebClient
                    c.UploadFile(Adresse, Datei)
                End Using
            Finally
                If File.Exists(Datei) Then File.Delete(Datei)
            End Try
        End Sub

        ''' <summary>Opens a SQLite database file read-only.</summary>
        Friend Function OpenSQLite(Datei As String, Optional NurLesen As Boolean = True) As System.Data.SQLite.SQLiteConnection
            ' "Read Only=True" is added only when NurLesen is True, its default; WriteSQLite and
            ' WriteGeoPackage pass False to write. The caller owns the open connection and must
            ' dispose it.
            Dim con As New System.Data.SQLite.SQLiteConnection("Data Source=" & Datei & ";" & If(NurLesen, "Read Only=True;", ""))
            con.Open()
            Return con
        End Function

        ''' <summary>All rows of a table of a SQLite database file (an empty table when it is missing).</summary>
        Friend Function ReadSQLiteTable(Datei As String, Tabelle As String) As DataTable
            Dim dt As New DataTable(Tabelle)
            Using con = OpenSQLite(Datei)
                Using cmd = con.CreateCommand()
                    ' The parameterised lookup in sqlite_master comes first, so a missing table
                    ' returns the empty DataTable named after it instead of raising an error.
                    cmd.CommandText = "SELECT name FROM sqlite_master WHERE type='table' AND name=@t"
                    cmd.Parameters.AddWithValue("@t", Tabelle)
                    If cmd.ExecuteScalar() Is Nothing Then Return dt
                    ' A table name cannot be bound as a parameter, so it is joined into the SQL
                    ' text; at this point it has matched an existing table name exactly.
                    cmd.CommandText = "SELECT * FROM " & Tabelle
                    Using r = cmd.ExecuteReader()
                        ' Load takes the column names and types from the reader, so the DataTable
                        ' mirrors the SQLite table.
                        dt.Load(r)
                    End Using
                End Using
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' Turns a cell into text for CSV, KML, GPX, GML and shape attributes: null and DBNull give
        ''' "", dates a fixed year-first form, and Double, Single and Decimal use the invariant
        ''' culture so 3.5 is written "3.5" even under a culture with a decimal comma. Other types
        ''' use their own ToString.
        ''' </summary>
        Private Function Text(v As Object) As String
            If v Is Nothing OrElse v Is DBNull.Value Then Return ""
            If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss")
            If TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal Then Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
            Return v.ToString
        End Function

        Friend Sub WriteExcel(dt As DataTable, Datei As String)
            Using wb As New XLWorkbook()
                ' The worksheet is named after the table, or Daten when the table has no name.
                Dim ws = wb.Worksheets.Add(If(dt.TableName = "", "Daten", dt.TableName))
                For c = 0 To dt.Columns.Count - 1
                    ws.Cell(1, c + 1).Value = dt.Columns(c).ColumnName
                    ws.Cell(1, c + 1).Style.Font.Bold = True
                Next
                For r = 0 To dt.Rows.Count - 1
                    For c = 0 To dt.Columns.Count - 1
                        Dim v = dt.Rows(r)(c)
                        Dim Zelle = ws.Cell(r + 2, c + 1)
                        ' Null cells are skipped and stay empty in the sheet.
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
            ' A field is quoted only when it contains a semicolon, a quote, CR or LF, and inner
            ' quotes are doubled, e.g. a"b becomes "a""b". The separator is always the semicolon,
            ' which ReadCsv uses by default.
            Dim Feld = Function(s As String) If(s.IndexOfAny({";"c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0, """" & s.Replace("""", """""") & """", s)
            sb.AppendLine(String.Join(";", dt.Columns.Cast(Of DataColumn).Select(Function(c) Feld(c.ColumnName))))
            For Each r As DataRow In dt.Rows
                sb.AppendLine(String.Join(";", r.ItemArray.Select(Function(v) Feld(Text(v)))))
            Next
            ' UTF8Encoding(True) writes a byte order mark so that spreadsheet programs recognise
            ' the file as UTF-8.
            File.WriteAllText(Datei, sb.ToString, New UTF8Encoding(True))
        End Sub

        Friend Sub WriteJson(dt As DataTable, Datei As String)
            Dim Liste As New List(Of Dictionary(Of String, Object))
            For Each r As DataRow In dt.Rows
                Dim d As New Dictionary(Of String, Object)
                For Each c As DataColumn In dt.Columns
                    ' DBNull is replaced by Nothing so the serializer writes JSON null instead of
                    ' serialising the DBNull object.
                    d(c.ColumnName) = If(r.IsNull(c), Nothing, r(c))
                Next
                Liste.Add(d)
            Next
            File.WriteAllText(Datei, System.Text.Json.JsonSerializer.Serialize(Liste, New System.Text.Json.JsonSerializerOptions With {.WriteIndented = True}), New UTF8Encoding(False))
        End Sub

        Friend Sub WriteXml(dt As DataTable, Datei As String)
            ' DataTable.WriteXml needs a table name, so an unnamed table gets Beobachtung; this
            ' renames the caller's table as a side effect.
            If dt.TableName = "" Then dt.TableName = "Beobachtung"
            ' The schema is written along so that ReadXml can restore the column types and not
            ' only strings.
            dt.WriteXml(Datei, XmlWriteMode.WriteSchema)
        End Sub

        ''' <summary>The first table of an XML file as WriteXml writes it (with or without schema).</summary>
        Friend Function ReadXml(Datei As String) As DataTable
            Dim ds As New DataSet
            ds.ReadXml(Datei)
            ' An XML file without any table gives an empty table instead of an index error.
            If ds.Tables.Count = 0 Then Return New DataTable("Tabelle")
            Return ds.Tables(0)
        End Function

        ''' <summary>The features of a Shape file: their attributes, and the coordinates of each geometry (its centre
        ''' for lines and areas) as xWGS84/yWGS84 (the file is taken to be in WGS 84, as WriteShape writes it).</summary>
        Friend Function ReadShape(Datei As String) As DataTable
            Dim dt As New DataTable("Tabelle")
            Dim Features = Shapefile.ReadAllFeatures(Datei)
            ' The columns are the union of the attribute names of all features plus the two
            ' coordinate columns; the Contains check keeps each name once, also when a feature
            ' already carries an attribute xWGS84 or yWGS84.
            For Each n In Features.SelectMany(Function(f) f.Attributes.GetNames).Concat({"xWGS84", "yWGS84"})
                If Not dt.Columns.Contains(n) Then dt.Columns.Add(n, GetType(Object))
            Next
            For Each f In Features
                Dim Zeile = dt.NewRow
                For Each n In f.Attributes.GetNames
                    Dim v = f.Attributes(n)
                    ' Null and whitespace-only strings become DBNull, so blank text counts as
                    ' missing as in ReadExcel and ReadCsv.
                    Zeile(n) = If(v Is Nothing OrElse (TypeOf v Is String AndAlso CStr(v).Trim = ""), DBNull.Value, v)
                Next
                If f.Geometry IsNot Nothing AndAlso Not f.Geometry.IsEmpty Then
                    ' For a point the centroid is the point itself; for lines and areas it is the
                    ' centre of mass, which can lie outside a concave area. The coordinates are
                    ' taken as stored, without reprojection.
                    Dim c = f.Geometry.Centroid.Coordinate
                    Zeile("xWGS84") = c.X
                    Zeile("yWGS84") = c.Y
                End If
                dt.Rows.Add(Zeile)
            Next
            Return dt
        End Function

        ''' <summary>A MultiBaseCS exchange file: a new SQLite database with the rows in a table of the given name.</summary>
        Friend Sub WriteSQLite(dt As DataTable, Datei As String, Tabelle As String)
            ' An existing file is removed so that CREATE TABLE always starts on an empty database.
            If File.Exists(Datei) Then File.Delete(Datei)
            System.Data.SQLite.SQLiteConnection.CreateFile(Datei)
            Using con = OpenSQLite(Datei, False)
                ' One transaction holds the CREATE and all INSERTs, so SQLite does not commit each
                ' row separately; if a statement throws, the transaction is disposed without
                ' Commit and rolled back.
                Using tr = con.BeginTransaction()
                    Using cmd = con.CreateCommand()
                        ' Column names are bracketed so that spaces and SQL keywords are allowed;
                        ' the declared types come from SQLiteTyp.
                        cmd.CommandText = "CREATE TABLE " & Tabelle & " (" & String.Join(", ", dt.Columns.Cast(Of DataColumn).Select(Function(c) "[" & c.ColumnName & "] " & SQLiteTyp(c.DataType))) & ")"
                        cmd.ExecuteNonQuery()
                    End Using
                    Using cmd = con.CreateCommand()
                        ' One command with positional parameters @p0 to @pn-1 in column order is
                        ' built once, and only the parameter values change from row to row.
                        cmd.CommandText = "INSERT INTO " & Tabelle & " VALUES (" & String.Join(", ", Enumerable.Range(0, dt.Columns.Count).Select(Function(i) "@p" & i)) & ")"
                        For i = 0 To dt.Columns.Count - 1
                            cmd.Parameters.Add(New System.Data.SQLite.SQLiteParameter("@p" & i))
                        Next
                        For Each r As DataRow In dt.Rows
                            For i = 0 To dt.Columns.Count - 1
                                ' DBNull values are passed through and stored as SQL NULL.
                                cmd.Parameters(i).Value = r(i)
                            Next
                            cmd.ExecuteNonQuery()
                        Next
                    End Using
                    tr.Commit()
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Date gives DATETIME, String TEXT, and Double, Single and Decimal REAL; every other type,
        ''' including Object, Integer, Boolean and Guid, gives INTEGER.
        ''' </summary>
        Private Function SQLiteTyp(t As Type) As String
            Return If(t Is GetType(Date), "DATETIME", If(t Is GetType(String), "TEXT",
                      If(t Is GetType(Double) OrElse t Is GetType(Single) OrElse t Is GetType(Decimal), "REAL", "INTEGER")))
        End Function

        ''' <summary>A GeoPackage (OGC, a SQLite file) with the rows as point features (WGS 84) of the table Ebene, every
        ''' column along as a field; rows without coordinates are left out. Returns the number of points written.</summary>
        Friend Function WriteGeoPackage(dt As DataTable, Datei As String, Ebene As String, SpalteX As String, SpalteY As String) As Integer
            ' A row qualifies when both coordinates are present and not both zero, since (0, 0)
            ' stands for no coordinates: (7.1, 0) is kept, (0, 0) is dropped.
            Dim Zeilen = dt.Rows.Cast(Of DataRow).Where(Function(r) Not r.IsNull(SpalteX) AndAlso Not r.IsNull(SpalteY) AndAlso
                                                            (Convert.ToDouble(r(SpalteX)) <> 0 OrElse Convert.ToDouble(r(SpalteY)) <> 0)).ToList
            ' When no row qualifies, nothing is created and an existing file is left untouched.
            If Zeilen.Count = 0 Then Return 0
            If File.Exists(Datei) Then File.Delete(Datei)
            System.Data.SQLite.SQLiteConnection.CreateFile(Datei)
            ' The points carry SRID 4326, the srs_id registered for the layer below.
            Dim Fabrik As New GeometryFactory(New PrecisionModel(), 4326)
            ' Only X and Y go into the geometry blobs, which matches z = 0 and m = 0 in
            ' gpkg_geometry_columns.
            Dim Geometrie As New NetTopologySuite.IO.GeoPackageGeoWriter With {.HandleOrdinates = Ordinates.XY}
            Using con = OpenSQLite(Datei, False)
                ' Runs one statement on this connection and binds the given values to @p0, @p1 and
                ' so on in order.
                Dim Ausfuehren = Sub(Sql As String, Werte As Object())
                                     Using cmd = con.CreateCommand()
                                         cmd.CommandText = Sql
                                         For i = 0 To Werte.Length - 1
                                             cmd.Parameters.AddWithValue("@p" & i, Werte(i))
                                         Next
                                         cmd.ExecuteNonQuery()
                                     End Using
                                 End Sub
                Ausfuehren("PRAGMA application_id = 1196444487; PRAGMA user_version = 10200", {})
                Using tr = con.BeginTransaction()
                    ' Besides WGS 84, the reference system table holds the two undefined entries
                    ' with the ids -1 and 0; the WKT definition is passed as a parameter, so its
                    ' quotes need no escaping in SQL.
                    Ausfuehren("CREATE TABLE gpkg_spatial_ref_sys (srs_name TEXT NOT NULL, srs_id INTEGER PRIMARY KEY, organization TEXT NOT NULL, " &
                               "organization_coordsys_id INTEGER NOT NULL, definition TEXT NOT NULL, description TEXT)", {})
                    Ausfuehren("INSERT INTO gpkg_spatial_ref_sys VALUES ('Undefined cartesian SRS', -1, 'NONE', -1, 'undefined', NULL), " &
                               "('Undefined geographic SRS', 0, 'NONE', 0, 'undefined', NULL), ('WGS 84', 4326, 'EPSG', 4326, @p0, NULL)",
                               {"GEOGCS[""WGS 84"",DATUM[""WGS_1984"",SPHEROID[""WGS 84"",6378137,298.257223563]],PRIMEM[""Greenwich"",0],UNIT[""degree"",0.0174532925199433],AUTHORITY[""EPSG"",""4326""]]"})
                    Ausfuehren("CREATE TABLE gpkg_contents (table_name TEXT NOT NULL PRIMARY KEY, data_type TEXT NOT NULL, identifier TEXT UNIQUE, " &
                               "description TEXT DEFAULT '', last_change DATETIME NOT NULL DEFAULT (strftime('%Y-%m-%dT%H:%M:%fZ','now')), " &
                               "min_x DOUBLE, min_y DOUBLE, max_x DOUBLE, max_y DOUBLE, srs_id INTEGER)", {})
                    ' @p0 appears twice and both times takes the layer name, as table_name and
                    ' identifier; the bounding box columns stay NULL.
                    Ausfuehren("INSERT INTO gpkg_contents (table_name, data_type, identifier, srs_id) VALUES (@p0, 'features', @p0, 4326)", {Ebene})
                    Ausfuehren("CREATE TABLE gpkg_geometry_columns (table_name TEXT NOT NULL, column_name TEXT NOT NULL, geometry_type_name TEXT NOT NULL, " &
                               "srs_id INTEGER NOT NULL, z TINYINT NOT NULL, m TINYINT NOT NULL, PRIMARY KEY (table_name, column_name))", {})
                    Ausfuehren("INSERT INTO gpkg_geometry_columns VALUES (@p0, 'geom', 'POINT', 4326, 0, 0)", {Ebene})
                    ' The feature table gets an autoincrement fid, the geom column and every
                    ' column of the table with the same type mapping as WriteSQLite.
                    Ausfuehren("CREATE TABLE [" & Ebene & "] (fid INTEGER PRIMARY KEY AUTOINCREMENT, geom POINT, " &
                               String.Join(", ", dt.Columns.Cast(Of DataColumn).Select(Function(c) "[" & c.ColumnName & "] " & SQLiteTyp(c.DataType))) & ")", {})
                    ' fid is given as NULL so SQLite assigns it, @p0 takes the geometry, and the n
                    ' table columns follow, e.g. three columns give VALUES (NULL, @p0, @p1, @p2,
                    ' @p3).
                    Dim Einfuegen = "INSERT INTO [" & Ebene & "] VALUES (NULL, " & String.Join(", ", Enumerable.Range(0, dt.Columns.Count + 1).Select(Function(i) "@p" & i)) & ")"
                    For Each r In Zeilen
                        ' SpalteX becomes the point's X and SpalteY its Y.
                        Dim Punkt = Fabrik.CreatePoint(New Coordinate(Convert.ToDouble(r(SpalteX)), Convert.ToDouble(r(SpalteY))))
                        ' The geometry blob is put before the row's values so that the array order
                        ' matches the parameter order @p0, @p1 and so on.
                        Ausfuehren(Einfuegen, New Object() {Geometrie.Write(Punkt)}.Concat(r.ItemArray).ToArray)
                    Next
                    tr.Commit()
                End Using
            End Using
            Return Zeilen.Count
        End Function

        ''' <summary>The rows with coordinates (xWGS84/yWGS84) as points of a KML, GPX or GML file (Art "kml", "gpx", "gml");
        ''' every column goes along as a value. Returns the number of points written.</summary>
        Friend Function WriteGeoXml(dt As DataTable, Datei As String, Art As String) As Integer
            ' Without both coordinate columns nothing is written and no file is created.
            If Not dt.Columns.Contains("xWGS84") OrElse Not dt.Columns.Contains("yWGS84") Then Return 0
            Dim Zeilen = dt.Rows.Cast(Of DataRow).Where(Function(r) Not r.IsNull("xWGS84") AndAlso Not r.IsNull("yWGS84") AndAlso
                                                            (Convert.ToDouble(r("xWGS84")) <> 0 OrElse Convert.ToDouble(r("yWGS84")) <> 0)).ToList
            If Zeilen.Count = 0 Then Return 0
            ' Formats coordinates with a point as decimal mark, at least one and up to eight
            ' decimals: 7 gives "7.0", 7.5 gives "7.5", 7.123456789 gives "7.12345679".
            Dim Zahl = Function(v As Object) Convert.ToDouble(v).ToString("0.0#######", Globalization.CultureInfo.InvariantCulture)
            ' The name is the GUID_Daten value when that column exists, otherwise the 1-based
            ' position of the row in the whole table, so the third row stays "3" even when earlier
            ' rows were left out.
            Dim Name = Function(r As DataRow) If(dt.Columns.Contains("GUID_Daten"), Text(r("GUID_Daten")), CStr(dt.Rows.IndexOf(r) + 1))
            ' Closing the writer at the end of Using flushes the file; the encoding writes no byte
            ' order mark.
            Using w = Xml.XmlWriter.Create(Datei, New Xml.XmlWriterSettings With {.Indent = True, .Encoding = New UTF8Encoding(False)})
                w.WriteStartDocument()
                ' Only "kml" and "gpx" are tested; any other value of Art writes GML.
                Select Case Art
                    Case "kml"
                        w.WriteStartElement("kml", "http://www.opengis.net/kml/2.2")
                        w.WriteStartElement("Document")
                        For Each r In Zeilen
                            w.WriteStartElement("Placemark")
                            w.WriteElementString("name", Name(r))
                            w.WriteStartElement("ExtendedData")
                            For Each c As DataColumn In dt.Columns
                                ' Every column goes along as a Data element, including the
                                ' coordinate columns, with null values written as empty text.
                                w.WriteStartElement("Data") : w.WriteAttributeString("name", c.ColumnName)
                                w.WriteElementString("value", Text(r(c))) : w.WriteEndElement()
                            Next
                            w.WriteEndElement()
                            ' KML expects longitude first, so X comes before Y.
                            w.WriteStartElement("Point") : w.WriteElementString("coordinates", Zahl(r("xWGS84")) & "," & Zahl(r("yWGS84"))) : w.WriteEndElement()
                            w.WriteEndElement()
                        Next
                    Case "gpx"
                        w.WriteStartElement("gpx", "http://www.topografix.com/GPX/1/1")
                        w.WriteAttributeString("version", "1.1") : w.WriteAttributeString("creator", "MultiBaseCS")
                        For Each r In Zeilen
                            w.WriteStartElement("wpt")
                            ' GPX takes latitude and longitude as attributes, so Y goes to lat and
                            ' X to lon.
                            w.WriteAttributeString("lat", Zahl(r("yWGS84"))) : w.WriteAttributeString("lon", Zahl(r("xWGS84")))
                            ' A time is written only when a Datum column exists and holds a Date
                            ' in this row; the clock time is used unchanged with a literal Z,
                            ' without any time zone conversion.
                            If dt.Columns.Contains("Datum") AndAlso TypeOf r("Datum") Is Date Then w.WriteElementString("time", CDate(r("Datum")).ToString("yyyy-MM-dd\THH:mm:ss\Z"))
                            w.WriteElementString("name", Name(r))
                            ' The description lists the non-null columns as name=value pairs,
                            ' separated by "; ".
                            w.WriteElementString("desc", String.Join("; ", dt.Columns.Cast(Of DataColumn).Where(Function(c) Not r.IsNull(c)).Select(Function(c) c.ColumnName & "=" & Text(r(c)))))
                            w.WriteEndElement()
                        Next
                    Case Else
                        Const cGml As String = "http://www.opengis.net/gml"
                        w.WriteStartElement("gml", "FeatureCollection", cGml)
                        For Each r In Zeilen
                            w.WriteStartElement("gml", "featureMember", cGml)
                            w.WriteStartElement(If(dt.TableName = "", "Beobachtung", dt.TableName))
                            For Each c As DataColumn In dt.Columns
                                ' EncodeLocalName turns column names into valid XML element names,
                                ' e.g. a space becomes _x0020_; null values are left out.
                                If Not r.IsNull(c) Then w.WriteElementString(Xml.XmlConvert.EncodeLocalName(c.ColumnName), Text(r(c)))
                            Next
                            w.WriteStartElement("geometry")
                            w.WriteStartElement("gml", "Point", cGml) : w.WriteAttributeString("srsName", "EPSG:4326")
                            w.WriteElementString("gml", "coordinates", cGml, Zahl(r("xWGS84")) & "," & Zahl(r("yWGS84")))
                            ' Closes Point and geometry; the next line closes the feature element
                            ' and featureMember.
                            w.WriteEndElement() : w.WriteEndElement()
                            w.WriteEndElement() : w.WriteEndElement()
                        Next
                End Select
                ' WriteEndDocument also closes the root element left open by each branch.
                w.WriteEndDocument()
            End Using
            Return Zeilen.Count
        End Function

        ''' <summary>Point shape file (WGS 84) from the columns X/Y of the table; rows without coordinates are left out.
        ''' Returns the number of points written.</summary>
        Friend Function WriteShape(dt As DataTable, Datei As String, SpalteX As String, SpalteY As String) As Integer
            Dim Features As New List(Of NetTopologySuite.Features.Feature)
            Dim Fabrik As New GeometryFactory(New PrecisionModel(), 4326)
            ' dBase field names have at most 10 characters and must be unique.
            Dim Namen As New Dictionary(Of String, String)
            For Each c As DataColumn In dt.Columns
                Dim n = c.ColumnName
                ' Names longer than 10 characters are cut to their first 10.
                If n.Length > 10 Then n = n.Substring(0, 10)
                Dim i = 1
                ' A name already taken is cut to 8 characters and given a counter: Beobachter1 and
                ' Beobachter2 both become Beobachter, and the second is renamed Beobacht1.
                While Namen.ContainsValue(n)
                    n = n.Substring(0, Math.Min(n.Length, 8)) & i : i += 1
                End While
                ' The map is keyed by the original column name and used below to name each
                ' attribute.
                Namen(c.ColumnName) = n
            Next
            For Each r As DataRow In dt.Rows
                ' Rows are skipped on the same rule as in the other writers: a coordinate is
                ' missing, or both are zero.
                If r.IsNull(SpalteX) OrElse r.IsNull(SpalteY) Then Continue For
                Dim x = Convert.ToDouble(r(SpalteX)), y = Convert.ToDouble(r(SpalteY))
                If x = 0 AndAlso y = 0 Then Continue For
                Dim Attribute As New NetTopologySuite.Features.AttributesTable
                For Each c As DataColumn In dt.Columns
                    ' Every attribute goes through Text, so all values are written as strings, and
                    ' decimal numbers keep the point as decimal mark.
                    Attribute.Add(Namen(c.ColumnName), Text(r(c)))
                Next
                Features.Add(New NetTopologySuite.Features.Feature(Fabrik.CreatePoint(New Coordinate(x, y)), Attribute))
            Next
            ' Without any point, no shape file is written.
            If Features.Count = 0 Then Return 0
            ' With the .prj file GIS programs place the points.
            Shapefile.WriteAllFeatures(Features, Datei,
                "GEOGCS[""GCS_WGS_1984"",DATUM[""D_WGS_1984"",SPHEROID[""WGS_1984"",6378137.0,298.257223563]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]]",
                Encoding.UTF8)
            ' The count is the number of features written, which can be smaller than the row
            ' count.
            Return Features.Count
        End Function

    End Module

End Namespace
