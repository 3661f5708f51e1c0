Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms
Imports NetTopologySuite.Geometries
Imports NORNERIO.Standard.Components

Namespace Global.NORNERIO.MultiBaseCS.Assistents.DevEx

    ''' <summary>Filter of the list by a date range (tblDaten.Datum).</summary>
    Public Class frmAssiQueryDatumsbereich
        Inherits Form

        ''' <summary>
        ''' The range starts on the first of January of the current year and ends today, so the list
        ''' opens filtered to the current year; the Short format shows only the date.
        ''' </summary>
        Private ReadOnly dtVon As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Value = New Date(Date.Today.Year, 1, 1)}
        Private ReadOnly dtBis As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Value = Date.Today}

        Public Sub New(oApp As clsApplication)
            ' InitDialog sets the dialog's title, size and OK caption, and returns the control
            ' that receives the fields, through AddField or Felder.Controls.Add.
            Dim Felder = InitDialog(Me, "Datumsbereich", 320, 190, "Filtern")
            AddField(Felder, "Von:", dtVon)
            AddField(Felder, "Bis:", dtBis)
            ' OK closes without any check, because FilterText puts the two dates in order itself.
            AddHandler OkButton(Me).Click, Sub() DialogResult = DialogResult.OK
        End Sub

        ''' <summary>
        ''' The value is always Query, so the caller treats FilterText as a query condition.
        ''' </summary>
        Public ReadOnly Property FilterModus As clsBeobachtungenList.eFilterModus
            Get
                Return clsBeobachtungenList.eFilterModus.Query
            End Get
        End Property

        ''' <summary>WHERE condition on tblDaten.Datum for the chosen days (both inclusive).</summary>
        Public ReadOnly Property FilterText As String
            Get
                ' The dates are swapped if Von is later than Bis, so the range is never empty. For
                ' example, Von on the 10th and Bis on the 1st of a month give the 1st to the 10th.
                Dim Von As Date = If(dtVon.Value.Date <= dtBis.Value.Date, dtVon.Value.Date, dtBis.Value.Date)
                Dim Bis As Date = If(dtVon.Value.Date <= dtBis.Value.Date, dtBis.Value.Date, dtVon.Value.Date)
                ' The upper bound is the day after Bis with a strict less-than, so records on Bis
                ' that carry a time of day are still included. The yyyy-MM-dd form keeps the
                ' literal the same in every culture.
                Return "tblDaten.Datum >= '" & Von.ToString("yyyy-MM-dd") & "' AND tblDaten.Datum < '" & Bis.AddDays(1).ToString("yyyy-MM-dd") & "'"
            End Get
        End Property

    End Class

    ''' <summary>Licence assistant: signs in to the MultiBaseCS account; OK when a valid licence was found.</summary>
    Public Class frmAssiLicense
        Inherits Form

        ''' <summary>
        ''' btnOK_Click uses this to check the licence.
        ''' </summary>
        Private ReadOnly _App As clsApplication
        Private ReadOnly txtUser As New TextBox With {.Name = "txtUser"}
        Private ReadOnly txtPassword As New TextBox With {.Name = "txtPassword", .UseSystemPasswordChar = True}
        Private ReadOnly lblInfo As New Label With {.AutoSize = True, .ForeColor = Color.DarkRed, .MaximumSize = New Size(360, 0)}

        Public Sub New(oApp As clsApplication)
            _App = oApp
            Dim Felder = InitDialog(Me, "Lizenz", 400, 230, "Anmelden")
            Felder.Controls.Add(New Label With {.Text = "Für diese Edition ist eine Lizenz im MultiBaseCS Benutzerkonto nötig.", .AutoSize = True, .MaximumSize = New Size(360, 0)})
            AddField(Felder, "Benutzerkonto:", txtUser)
            AddField(Felder, "Kennwort:", txtPassword)
            Felder.Controls.Add(lblInfo)
            AddHandler OkButton(Me).Click, AddressOf btnOK_Click
        End Sub

        Private Sub btnOK_Click(sender As Object, e As EventArgs)
            Try
                ' The account name is trimmed and the password is passed as typed. Only the Status
                ' of the result is used.
                Dim License = _App.License_Account.HasLicense(txtUser.Text.Trim, txtPassword.Text)
                ' Only Valid closes the dialog. For any other status the dialog stays open and
                ' shows the status name, so the user can correct the input and try again.
                If License.Status = clsUserLicense.eLicenseStatus.Valid Then
                    DialogResult = DialogResult.OK
                Else
                    lblInfo.Text = "Keine gültige Lizenz gefunden (" & License.Status.ToString & ")."
                End If
            Catch ex As Exception
                ' Any exception from the check is shown in the label instead of propagating, and
                ' the dialog stays open.
                lblInfo.Text = "Die Lizenz konnte nicht geprüft werden: " & ex.Message
            End Try
        End Sub

    End Class

    ''' <summary>Initialises the open (empty) server database with the MultiBaseCS tables.</summary>
    Public Class frmAssiInitDataBase
        Inherits Form

        Private ReadOnly _App As clsApplication
        Private ReadOnly lblInfo As New Label With {.AutoSize = True, .MaximumSize = New Size(380, 0)}

        Public Sub New(oApp As clsApplication)
            _App = oApp
            Dim Felder = InitDialog(Me, "Serverdatenbank initialisieren", 420, 180, "Initialisieren")
            ' The name of the open database is shown, so the user sees where the tables will be
            ' created.
            lblInfo.Text = "Die Tabellen von MultiBaseCS werden in der geöffneten Datenbank " & oApp.Database.DataBaseName & " angelegt."
            Felder.Controls.Add(lblInfo)
            AddHandler OkButton(Me).Click, AddressOf btnOK_Click
        End Sub

        Private Sub btnOK_Click(sender As Object, e As EventArgs)
            Dim Fehler As String = ""
            ' The wait cursor covers the initialisation call. Finally resets it even when the call
            ' throws; such an exception is not caught here.
            UseWaitCursor = True
            Try
                ' On False the dialog stays open and shows the text in Fehler as the reason.
                If _App.NetObjects.Functions.CreateAndInitDatabase_MultiBaseCS(Fehler) Then
                    DialogResult = DialogResult.OK
                Else
                    lblInfo.Text = "Die Datenbank konnte nicht initialisiert werden: " & Fehler
                End If
            Finally
                UseWaitCursor = False
            End Try
        End Sub

    End Class

    ''' <summary>Choice of the maintenance work items to run (clsDataMaintenance).</summary>
    Public Class frmDatenpflege
        Inherits Form

        Private ReadOnly lstItems As New CheckedListBox With {.Height = 200, .CheckOnClick = True}

        Public Sub New(oApp As clsApplication)
            Dim Felder = InitDialog(Me, "Datenpflege", 380, 300, "Ausführen")
            ' There is one entry per value of eWorkItems, added as the enum value itself. The list
            ' therefore shows the names, and WorkItems can cast the items back.
            For Each w As clsDataMaintenance.eWorkItems In [Enum].GetValues(GetType(clsDataMaintenance.eWorkItems))
                lstItems.Items.Add(w)
            Next
            AddField(Felder, "Auszuführende Arbeiten:", lstItems)
            ' OK closes only when at least one item is checked; otherwise the click does nothing.
            AddHandler OkButton(Me).Click, Sub() If lstItems.CheckedItems.Count > 0 Then DialogResult = DialogResult.OK
        End Sub

        ''' <summary>The checked work items.</summary>
        Public ReadOnly Property WorkItems As List(Of clsDataMaintenance.eWorkItems)
            Get
                ' The Cast works because every item was added as an eWorkItems value, not as a
                ' string.
                Return lstItems.CheckedItems.Cast(Of clsDataMaintenance.eWorkItems).ToList
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Spatial filter: a polygon given as WGS 84 corner points (one "longitude latitude" pair per
    ''' line, or WKT) and the records it applies to.
    ''' </summary>
    Public Class frmAssiSpatialQuery
        Inherits Form

        Private ReadOnly txtGeometrie As New TextBox With {.Multiline = True, .Height = 130, .ScrollBars = ScrollBars.Vertical}
        Private ReadOnly cboQuelle As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Private ReadOnly lblFilter As New Label With {.AutoSize = True, .MaximumSize = New Size(400, 0)}
        Private ReadOnly chkKarte As New CheckBox With {.Text = "Ergebnis in der Webkarte zeigen", .AutoSize = True}
        Private ReadOnly chkArtenliste As New CheckBox With {.Text = "Artenliste erstellen", .AutoSize = True}
        Private ReadOnly lblInfo As New Label With {.AutoSize = True, .ForeColor = Color.DarkRed}
        ''' <summary>
        ''' This maps the index of cboQuelle to a data source. Its order must match the three texts
        ''' added to cboQuelle in the constructor.
        ''' </summary>
        Private ReadOnly _Quellen As eDataSourceMode() = {eDataSourceMode.Datenbank, eDataSourceMode.Liste_Alle_Eintraege, eDataSourceMode.ausgewaehlteBeobachtungen}

        ''' <summary>
        ''' The caller sets this after construction. It is shown in lblFilter when the form loads.
        ''' </summary>
        Public Property FilterList As String = ""
        Public Property FilterGeometries As New List(Of Geometry)
        Public Property IsUseSQLStatement As Boolean = False
        Public Property SQLStatement As String = ""

        Public Sub New(oApp As clsApplication)
            Dim Felder = InitDialog(Me, "Räumlicher Filter", 440, 400, "Filtern")
            AddField(Felder, "Fläche (je Zeile: Länge Breite in WGS 84, oder WKT):", txtGeometrie)
            cboQuelle.Items.AddRange({"Alle Beobachtungen", "Beobachtungen des aktuellen Filters", "Ausgewählte Beobachtungen"})
            cboQuelle.SelectedIndex = 0
            AddField(Felder, "Datenquelle:", cboQuelle)
            Felder.Controls.Add(lblFilter)
            Felder.Controls.Add(chkKarte)
            Felder.Controls.Add(chkArtenliste)
            Felder.Controls.Add(lblInfo)
            ' The text is set on Load, not in the constructor, because FilterList is assigned only
            ' after the form is constructed.
            AddHandler Load, Sub() lblFilter.Text = If(FilterList <> "", "Aktueller Filter: " & FilterList, "")
            AddHandler OkButton(Me).Click, AddressOf btnOK_Click
        End Sub

        Public ReadOnly Property DataSourceModus As eDataSourceMode
            Get
                ' Math.Max turns SelectedIndex -1 (nothing selected) into the first source instead
                ' of an index error.
                Return _Quellen(Math.Max(0, cboQuelle.SelectedIndex))
            End Get
        End Property

        ''' <summary>
        ''' IsAddWebTileMapBeobachtungen, IsAddWebTileMapGeometries and IsClearWebTileMap all return
        ''' chkKarte.Checked, so the caller gets all three as True or all as False.
        ''' </summary>
        Public ReadOnly Property IsAddWebTileMapBeobachtungen As Boolean
            Get
                Return chkKarte.Checked
            End Get
        End Property

        Public ReadOnly Property IsAddWebTileMapGeometries As Boolean
            Get
                Return chkKarte.Checked
            End Get
        End Property

        Public ReadOnly Property IsClearWebTileMap As Boolean
            Get
                Return chkKarte.Checked
            End Get
        End Property

        Public ReadOnly Property IsCreateArtenliste As Boolean
            Get
                Return chkArtenliste.Checked
            End Get
        End Property

        Private Sub btnOK_Click(sender As Object, e As EventArgs)
            Try
                Dim Text As String = txtGeometrie.Text.Trim
                Dim g As Geometry
                ' Any parenthesis marks the text as WKT, for example POLYGON((...)). Any other
                ' text is read as one coordinate pair per line.
                If Text.Contains("(") Then
                    ' WKTReader accepts every WKT geometry type, not only polygons.
                    g = New NetTopologySuite.IO.WKTReader().Read(Text)
                Else
                    Dim Punkte As New List(Of Coordinate)
                    ' Splitting on both CR and LF with RemoveEmptyEntries handles either line
                    ' ending and skips blank lines.
                    For Each Zeile In Text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                        ' A comma always acts as a separator, never as a decimal mark. For
                        ' example, "7.1, 51.2", "7.1;51.2" and "7.1 51.2" all give the two tokens
                        ' 7.1 and 51.2.
                        Dim t = Zeile.Replace(",", " ").Split({" "c, ";"c, vbTab}, StringSplitOptions.RemoveEmptyEntries)
                        ' The first token is X (longitude) and the second is Y (latitude), read in
                        ' the invariant culture. A line with one token or a non-number throws and
                        ' ends in the Catch below.
                        Punkte.Add(New Coordinate(Double.Parse(t(0), Globalization.CultureInfo.InvariantCulture), Double.Parse(t(1), Globalization.CultureInfo.InvariantCulture)))
                    Next
                    ' The check counts the lines as given. Three corners plus the closing point
                    ' make the four coordinates a polygon ring needs.
                    If Punkte.Count < 3 Then
                        lblInfo.Text = "Bitte mindestens drei Eckpunkte angeben."
                        Return
                    End If
                    ' Polygon rings must be closed, so the first corner is appended when it is
                    ' missing. For example, corners A, B, C become A, B, C, A.
                    If Not Punkte(0).Equals2D(Punkte(Punkte.Count - 1)) Then Punkte.Add(Punkte(0).Copy)
                    ' 4326 is the EPSG code of WGS 84.
                    g = New GeometryFactory(New PrecisionModel(), 4326).CreatePolygon(Punkte.ToArray)
                End If
                ' The SRID is set in both branches, so the geometry read from WKT also carries WGS
                ' 84.
                g.SRID = 4326
                ' This replaces any earlier list with the single new geometry.
                FilterGeometries = New List(Of Geometry) From {g}
                DialogResult = DialogResult.OK
            Catch ex As Exception
                ' A parse or geometry error keeps the dialog open and shows the message.
                lblInfo.Text = "Die Fläche ist ungültig: " & ex.Message
            End Try
        End Sub

    End Class

    ''' <summary>Duplicate search: the fields of tblDaten that must be equal, an optional extra condition and coordinate rounding.</summary>
    Public Class frmAssiSearchDuplicate
        Inherits Form

        Private ReadOnly lstFelder As New CheckedListBox With {.Height = 200, .CheckOnClick = True}
        Private ReadOnly txtFilter As New TextBox
        ''' <summary>
        ''' -1 means no rounding; 0 to 10 give the number of decimal places.
        ''' </summary>
        Private ReadOnly numRunden As New NumericUpDown With {.Minimum = -1, .Maximum = 10, .Value = -1}

        Public Sub New(oApp As clsApplication)
            Dim Felder = InitDialog(Me, "Duplikate suchen", 420, 420, "Suchen")
            Try
                ' WHERE 1=0 returns no rows but the full schema, which lists the columns of
                ' tblDaten. Columns starting with GUID_ and ID_Daten are not offered. If the query
                ' fails, the list stays empty, and OK can then never close the dialog.
                For Each c As DataColumn In DbQuery(oApp, "SELECT * FROM tblDaten WHERE 1=0").Columns
                    If Not c.ColumnName.StartsWith("GUID_") AndAlso c.ColumnName <> "ID_Daten" Then lstFelder.Items.Add(c.ColumnName)
                Next
            Catch
            End Try
            AddField(Felder, "Gleiche Werte in den Feldern:", lstFelder)
            AddField(Felder, "Zusätzliche Bedingung (SQL, optional):", txtFilter)
            ' The value AddField returns is narrowed to 80 pixels.
            AddField(Felder, "Koordinaten runden auf Nachkommastellen (-1 = nicht runden):", numRunden).Width = 80
            AddHandler OkButton(Me).Click, Sub() If lstFelder.CheckedItems.Count > 0 Then DialogResult = DialogResult.OK
        End Sub

        ''' <summary>The chosen field names (1-based Collection).</summary>
        Public ReadOnly Property SearchFields As Collection
            Get
                ' The result is a VB Collection, so the first field is at index 1. The names are
                ' strings in the order of the checked items.
                Dim c As New Collection
                For Each f In lstFelder.CheckedItems
                    c.Add(f.ToString)
                Next
                Return c
            End Get
        End Property

        Public ReadOnly Property SQLFilter As String
            Get
                Return txtFilter.Text
            End Get
        End Property

        Public ReadOnly Property RoundCoords As Integer
            Get
                ' The value is converted to Integer, so -1 reaches the caller as -1.
                Return CInt(numRunden.Value)
            End Get
        End Property

    End Class

End Namespace
