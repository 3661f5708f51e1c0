' Module control of the main window: input form of one observation (tblDaten)
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

Partial Public Class ctlEingabe
    Inherits UserControl

    ''' <summary>
    ''' Events this control raises for its host. BeobachtungChanged follows a load, a new or copied
    ''' observation, each user edit and each bookmark change. BeobachtungStored follows a write or a
    ''' delete, and RefreshStatusBar follows a load, a new observation or a write.
    ''' </summary>
    Public Event BeobachtungChanged()
    Public Event BeobachtungStored()
    Public Event CloseWaitBar()
    Public Event FilterArt(ID_Art As Integer)
    Public Event IsShowPropertiesChanged()
    Public Event IsShowZusatzfelderChanged()
    Public Event LockStatusChanged()
    Public Event MapTypeChanged()
    Public Event RefreshStatusBar()
    Public Event SetWaitDescription(Description As String)
    Public Event ShowAddIn(ID_AddIn As Integer, GUID_Daten As String)
    Public Event ShowArtensteckbrief(ID_Art As Integer)
    Public Event ShowGroup(GUID_Group As String)
    Public Event ShowInMap(xWGS84 As Double, yWGS84 As Double, GUID_Ort As String, CanEdit As Boolean)
    ''' <summary>
    ''' StorePending passes DoContinue as False. A handler sets it to True to go on and drop the
    ''' input that could not be stored.
    ''' </summary>
    Public Event ShowMessageSaveError(ErrorMsg As String, ByRef DoContinue As Boolean)
    Public Event ShowWaitBar(InfoText As String)
    Public Event SplitterMoved()
    Public Event TestButtonClick()
    Public Event UndoChanged()
    Public Event VisibleFieldsChanged()

    ''' <summary>
    ''' The key of this list is ID_Art. The empty first row that Bind inserts has a DBNull key,
    ''' which ID_Art reports as 0.
    ''' </summary>
    Private ReadOnly cboArt As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 320}
    Private ReadOnly dtpDatum As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 120}
    Private ReadOnly cboOrt As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 320}
    Private ReadOnly txtX As New TextBox With {.Width = 120}
    Private ReadOnly txtY As New TextBox With {.Width = 120}
    ''' <summary>
    ''' Minimum stays at the default 0, so AnzahlWert clamps typed counts into 0..1000000.
    ''' </summary>
    Private ReadOnly numAnzahl As New NumericUpDown With {.Maximum = 1000000, .Width = 120}
    Private ReadOnly cboBeobachter As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 320}
    Private ReadOnly txtBemerkung As New TextBox With {.Width = 320, .Height = 60, .Multiline = True}
    Private ReadOnly lblHeader As New Label With {.AutoSize = True, .Font = New Font(SystemFonts.DefaultFont.FontFamily, 11, FontStyle.Bold)}
    Private WithEvents btnKarte As New Button With {.Text = "Fundpunkt in Karte...", .AutoSize = True}
    Private WithEvents btnArtFilter As New Button With {.Text = "Beobachtungen dieser Art", .AutoSize = True}
    Private WithEvents btnSteckbrief As New Button With {.Text = "Artensteckbrief", .AutoSize = True}
    Private WithEvents btnGruppe As New Button With {.Text = "Gruppe anzeigen", .AutoSize = True}
    ''' <summary>
    ''' Column 0 holds the captions and column 1 holds the fields. Row 0 is the header, and AddRow
    ''' places each pair after it.
    ''' </summary>
    Private ReadOnly _Panel As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True, .Padding = New Padding(8)}
    ' The further fields, each named by its tblDaten column; their selection list (table: key and text are its first
    ' two columns; "#" = number; "" = free text).
    Private ReadOnly _Listen As New Dictionary(Of Control, String)
    ' Fields shown by an option Is… of Optionen.ViewControlSettings (group view: ViewControlSettingsGroup; none there = shown)
    Private ReadOnly _Sicht As New Dictionary(Of Control, String) From {{txtX, "Koordinaten"}, {txtY, "Koordinaten"}, {numAnzahl, "Anzahl"}}
    ' Fields kept for the next new observation by an option IsPreserve… of Optionen.NewDataPreserveFields
    Private ReadOnly _Erhalt As New Dictionary(Of Control, String) From {{cboArt, "Art"}, {dtpDatum, "Datum"}, {cboOrt, "Ortsdaten"}, {txtX, "Ortsdaten"},
        {txtY, "Ortsdaten"}, {numAnzahl, "Anzahl"}, {cboBeobachter, "Beobachter"}, {txtBemerkung, "Bemerkung"}}
    ' Values of these fields when the last observation was stored
    Private _Erhalten As New Dictionary(Of Control, Object)

    ''' <summary>
    ''' Only the Application property assigns this field, so every assignment also reloads the lists
    ''' and the visibility.
    ''' </summary>
    Private _Application As clsApplication
    ''' <summary>
    ''' 0 means a new observation that has not been stored. Beobachtung_Store uses this to choose
    ''' between INSERT and UPDATE.
    ''' </summary>
    Private _ID_Daten As Integer
    Private _GUID_Daten As String = ""
    Private _ID_Kategorie As Integer
    ''' <summary>
    ''' True while the program fills fields. Field_Changed and Ort_Changed return at once then, so
    ''' loading neither marks the input dirty nor replaces stored coordinates with those of the
    ''' place.
    ''' </summary>
    Private _Loading As Boolean
    ''' <summary>
    ''' Set by each user edit and by Beobachtung_Copy, cleared after a load, a reset or a successful
    ''' store. Beobachtung_Store writes nothing while it is False.
    ''' </summary>
    Private _Dirty As Boolean
    ''' <summary>
    ''' Set to True after each load and to False for a new or copied observation. While it is True,
    ''' Beobachtung_Store returns True without writing.
    ''' </summary>
    Private _IsWriteProtected As Boolean
    ''' <summary>Group the observation belongs to (set by ctlGruppe).</summary>
    Friend Property GUID_Group As String = ""
    ''' <summary>True for the form inside the group view (field visibility of Optionen.ViewControlSettingsGroup).</summary>
    Friend Property InGruppenansicht As Boolean
    ''' <summary>Input not yet stored.</summary>
    Friend ReadOnly Property IsDirty As Boolean
        Get
            Return _Dirty
        End Get
    End Property

    ' The other pane switches are in ctlEingabe.Zusatz.vb; weather data (development edition only) has no pane.
    Public Property IsShowInfoWetter As Boolean
    ''' <summary>
    ''' Backing field only; setting the property does nothing but raise IsShowZusatzfelderChanged.
    ''' </summary>
    Private _IsShowZusatzfelder As Boolean

    Public Sub New()
        ' Both columns size to their widest caption or field.
        _Panel.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        _Panel.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        _Panel.Controls.Add(lblHeader, 0, 0) : _Panel.SetColumnSpan(lblHeader, 2)
        AddRow("Art *", cboArt) : AddRow("Datum *", dtpDatum) : AddRow("Ort", cboOrt)
        AddRow("X (WGS84) *", txtX) : AddRow("Y (WGS84) *", txtY) : AddRow("Anzahl", numAnzahl)
        AddRow("Beobachter *", cboBeobachter) : AddRow("Bemerkung", txtBemerkung)
        ' caption, column, list, visibility option, keep option
        For Each f In {("Bestimmer", "GUID_Bestimmer", "tblBeobachter", "Bestimmer", "Bestimmer"), ("Weitere Beobachter", "WeitereBeobachter", "", "WeitereBeobachter", "WeitereBeobachter"),
                       ("Sammlung", "ID_Sammlung", "tblSammlungen", "Sammlung", "Sammlung"), ("Quelle", "ID_Quelle", "tblQuellen", "Quelle", "Quelle"),
                       ("Herkunft", "GUID_Herkunft", "tblHerkunft", "Herkunft", "Herkunft"), ("Literatur", "GUID_Literatur", "tblQuellen", "Literatur", ""),
                       ("Ortsbezeichnung", "Ortsbezeichnung", "", "", "Ortsbezeichnung"), ("Region", "GUID_Region", "tblRegionen", "Region", "Region"),
                       ("Höhe (m)", "Hoehe", "#", "Hoehe", ""), ("Biotop", "Biotop", "", "Biotop", "Biotop"),
                       ("Nachweistyp", "ID_Nachweis", "tblNachweistypen", "Nachweistyp", "Nachweistyp"), ("Verhalten", "ID_Verhalten", "tblVerhalten", "Verhalten", "Verhalten"),
                       ("Reproduktion", "ID_Reproduktion", "tblReproduktion", "Reproduktion", "Reproduktion"), ("Nachweissicherheit", "Nachweissicherheit", "", "Nachweissicherheit", ""),
                       ("Qualität", "Qualitaet", "", "Qualitaet", ""), ("Allochthonie", "Allochthonie", "", "Allochthonie", ""),
                       ("Quartiertyp", "ID_Quartiertyp", "tblQuartiertypen", "Allochthonie", "Quartiertyp"), ("Einheit", "Einheit", "", "Einheit", "Einheit"),
                       ("Anzahl männlich", "Anzahl_Maennlich", "#", "AnzahlMaennlichWeiblich", ""), ("Anzahl weiblich", "Anzahl_Weiblich", "#", "AnzahlMaennlichWeiblich", ""),
                       ("Anzahl blühend", "Anzahl_Bluehend", "#", "AnzahlBluehend", ""), ("Anzahl nicht blühend", "Anzahl_NichtBluehend", "#", "AnzahlBluehend", ""),
                       ("Geschlecht", "ID_Geschlecht", "tblGeschlechter", "AnzahlDetails", ""), ("Alter (Stadium)", "ID_Stadium", "tblStadien", "Alter", ""),
                       ("Substrat", "ID_Substrat", "tblSubstrate", "", "Substrat"), ("Substratzustand", "ID_Substratzustand", "tblSubstratZustaende", "", "Substratzustand"),
                       ("Trägerbaum", "Traegerbaum", "", "", "Traegerbaum"), ("Deckungsgrad", "Deckungsgrad", "", "", "Deckungsgrad"),
                       ("Shape-Informationen", "ShapeInformationen", "", "ShapeInformationen", "")}
            ' An entry whose third item is "" (free text) or "#" (number) gets a TextBox; a table
            ' name gets a list. For example "Hoehe" with "#" becomes a TextBox parsed as a number
            ' when stored, and "ID_Sammlung" with "tblSammlungen" becomes a ComboBox filled by
            ' ReLoadCombos.
            Dim c As Control = If(f.Item3 = "" OrElse f.Item3 = "#", New TextBox With {.Width = 320}, New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 320})
            ' The control's Name is its tblDaten column. LoadRecord reads r(c.Name) and
            ' Beobachtung_Store writes to c.Name, so the name must match the column exactly.
            c.Name = f.Item2 : AddRow(f.Item1, c) : _Listen(c) = f.Item3
            ' An empty visibility option leaves the field out of _Sicht, so RefreshDesign always
            ' shows it. An empty keep option leaves it out of _Erhalt, so it is never kept for the
            ' next observation.
            If f.Item4 <> "" Then _Sicht(c) = f.Item4
            If f.Item5 <> "" Then _Erhalt(c) = f.Item5
            AddHandler c.TextChanged, AddressOf Field_Changed
        Next
        ' The buttons share one flow panel in an unlabelled last row. IsWriteProtected skips
        ' FlowLayoutPanel, so locking leaves their state to Daten_Details_RefreshButtons.
        Dim fl As New FlowLayoutPanel With {.AutoSize = True}
        fl.Controls.AddRange({btnKarte, btnArtFilter, btnSteckbrief, btnGruppe})
        AddRow("", fl)
        Controls.Add(_Panel)
        For Each c As Control In {cboArt, cboOrt, cboBeobachter, txtX, txtY, txtBemerkung, dtpDatum, numAnzahl}
            AddHandler c.TextChanged, AddressOf Field_Changed
        Next
        ' These extra handlers can make Field_Changed run twice for one change. That does no harm,
        ' because it only sets the flag, refreshes the buttons and raises an event.
        AddHandler numAnzahl.ValueChanged, AddressOf Field_Changed
        AddHandler dtpDatum.ValueChanged, AddressOf Field_Changed ' under Mono a new date raises no TextChanged
        AddHandler cboArt.SelectedIndexChanged, AddressOf Field_Changed ' its TextChanged can come before SelectedValue is set (species buttons)
        ' Picking a place fills in its coordinates. Its TextChanged handler, added above, still
        ' marks the input dirty.
        AddHandler cboOrt.SelectedIndexChanged, AddressOf Ort_Changed
    End Sub

    ''' <summary>
    ''' Each call takes the row after the current RowCount and grows RowCount past it. The first
    ''' call uses row 1 and sets RowCount to 2; the next uses row 3. A caption and its field always
    ''' share a row, which RefreshDesign relies on to find the caption.
    ''' </summary>
    Private Sub AddRow(caption As String, c As Control)
        Dim r = _Panel.RowCount + 1
        _Panel.RowCount = r + 1
        _Panel.Controls.Add(New Label With {.Text = caption, .AutoSize = True, .Anchor = AnchorStyles.Left}, 0, r)
        _Panel.Controls.Add(c, 1, r)
    End Sub

    ''' <summary>
    ''' Setting the application rebinds every list and reapplies field visibility. LoadRecord and
    ''' RefreshDesign return early while it is Nothing, so set it before ID_Daten or GUID_Daten.
    ''' </summary>
    Public Property Application As clsApplication
        Get
            Return _Application
        End Get
        Set(value As clsApplication)
            _Application = value
            ReLoadCombos()
            RefreshDesign()
        End Set
    End Property

    ''' <summary>
    ''' Every user edit of any field passes through here. It only marks the input dirty and
    ''' refreshes the buttons; storing happens elsewhere.
    ''' </summary>
    Private Sub Field_Changed(sender As Object, e As EventArgs)
        If _Loading Then Return
        _Dirty = True
        Daten_Details_RefreshButtons()
        RaiseEvent BeobachtungChanged()
    End Sub

    ''' <summary>Takes the coordinates of the chosen place (kept or loaded ones stay until the place is changed).</summary>
    Private Sub Ort_Changed(sender As Object, e As EventArgs)
        ' SelectedValue is Nothing before the list is bound. Beobachtung_AddNew calls this method
        ' itself after clearing _Loading when a place was given.
        If _Loading OrElse cboOrt.SelectedValue Is Nothing OrElse Application Is Nothing Then Return
        Dim dt = GetTable(Application, "SELECT xWGS84, yWGS84 FROM tblGeometrie WHERE GUID_Ort = @p0", cboOrt.SelectedValue)
        ' Only the first geometry row of the place is used. A missing row or a DBNull X leaves the
        ' coordinates already shown.
        If dt.Rows.Count > 0 AndAlso dt.Rows(0)(0) IsNot DBNull.Value Then
            ' Written with the invariant culture (a dot as decimal separator); ParseD reads a dot
            ' or a comma back.
            txtX.Text = CDbl(dt.Rows(0)(0)).ToString(Globalization.CultureInfo.InvariantCulture)
            txtY.Text = CDbl(dt.Rows(0)(1)).ToString(Globalization.CultureInfo.InvariantCulture)
        End If
    End Sub

    ''' <summary>
    ''' With withEmpty, a row whose text is "" and whose key column is left DBNull is inserted at
    ''' index 0 as the "no choice" item. The passed table itself gets this row. Every query bound
    ''' here must select the key first and the display text second.
    ''' </summary>
    Private Shared Sub Bind(cbo As ComboBox, dt As DataTable, withEmpty As Boolean)
        If withEmpty Then
            Dim r = dt.NewRow : r(1) = "" : dt.Rows.InsertAt(r, 0)
        End If
        cbo.DisplayMember = dt.Columns(1).ColumnName
        cbo.ValueMember = dt.Columns(0).ColumnName
        ' DisplayMember and ValueMember are set before the data source, so binding uses the right
        ' columns from the start.
        cbo.DataSource = dt
    End Sub

    ''' <summary>Selects the item whose value has the same text (the key type depends on the database driver).</summary>
    Private Shared Sub SelectValue(cbo As ComboBox, value As Object)
        ' Keys are compared as text, so an Integer 5, a Long 5 and the string "5" all match the
        ' same item. Nothing or DBNull becomes "", which matches the empty row, whose DBNull key
        ' also prints as "".
        Dim key = If(value Is Nothing OrElse value Is DBNull.Value, "", value.ToString)
        Dim dt = TryCast(cbo.DataSource, DataTable)
        If dt Is Nothing Then Return
        For i = 0 To dt.Rows.Count - 1
            ' The first row with matching key text wins.
            If dt.Rows(i)(0).ToString = key Then cbo.SelectedIndex = i : Return
        Next
        ' An unknown key falls back to row 0, the empty row when Bind added one. An empty table
        ' gives -1.
        cbo.SelectedIndex = If(dt.Rows.Count > 0, 0, -1)
    End Sub

    ''' <summary>
    ''' No lists are filled without an open database connection. _Loading hides the rebinding from
    ''' Field_Changed, and Finally resets it even when a query throws.
    ''' </summary>
    Public Sub ReLoadCombos()
        If Application Is Nothing OrElse Application.Database.OLEDBConnection Is Nothing Then Return
        _Loading = True
        Try
            RefreshCombo_Arten()
            Bind(cboOrt, GetTable(Application, "SELECT GUID_Ort, Ortsbezeichnung FROM tblGeometrie WHERE COALESCE(Flag_Deleted, 0) = 0 ORDER BY Ortsbezeichnung"), True)
            Bind(cboBeobachter, GetTable(Application, "SELECT GUID_Beobachter, Beobachter FROM tblBeobachter ORDER BY Beobachter"), True)
            ' Only entries naming a table ("tbl…") were created as ComboBoxes in the constructor,
            ' so this cast holds. SELECT * with ORDER BY 2 requires each such table to have its
            ' key and text as its first two columns.
            For Each kv In _Listen.Where(Function(l) l.Value.StartsWith("tbl"))
                Bind(CType(kv.Key, ComboBox), GetTable(Application, "SELECT * FROM " & kv.Value & " ORDER BY 2"), True)
            Next
        Finally
            _Loading = False
        End Try
    End Sub

    ''' <summary>Species of the current category (all species for category 0).</summary>
    Public Sub RefreshCombo_Arten()
        If Application Is Nothing Then Return
        ' The current species key is taken before the rebind, so the selection survives when the
        ' species is still in the new list.
        Dim keep = cboArt.SelectedValue
        ' @p0 appears twice with the same category. For 0 the first test passes and all species
        ' are listed, by German name, or by scientific name where the German one is NULL.
        Bind(cboArt, GetTable(Application, "SELECT ID_Art, COALESCE(Art_Deutsch, Art_Wissenschaftlich) AS Art FROM tblArten " &
             "WHERE @p0 = 0 OR ID_Kategorie = @p0 ORDER BY 2", _ID_Kategorie), True)
        ' keep is Nothing before the first binding. The list then shows its first row, which is
        ' the empty row.
        If keep IsNot Nothing Then SelectValue(cboArt, keep)
    End Sub

    Public Sub CloseCombos()
        For Each c In _Panel.Controls.OfType(Of ComboBox)
            c.DroppedDown = False
        Next
    End Sub

    Public Property IsWriteProtected As Boolean
        Get
            Return _IsWriteProtected
        End Get
        Set(value As Boolean)
            _IsWriteProtected = value
            ' Only direct children of the panel are changed; the buttons inside the flow panel
            ' keep their own Enabled state.
            For Each c As Control In _Panel.Controls
                If Not TypeOf c Is Label AndAlso Not TypeOf c Is FlowLayoutPanel Then c.Enabled = Not value
            Next
            ' The button states depend on the lock, so they are refreshed here for every form,
            ' including the one inside the group view.
            Daten_Details_RefreshButtons() ' also for the form inside the group view, whose lock change nobody handles
            RaiseEvent LockStatusChanged()
        End Set
    End Property

    Public ReadOnly Property Beobachtung_IsNew As Boolean
        Get
            ' A new observation has ID 0 until Beobachtung_Store reads back the ID of the inserted
            ' row.
            Return _ID_Daten = 0
        End Get
    End Property

    Public ReadOnly Property CanEditBeobachtung As Boolean
        Get
            ' Editing and deleting need the same thing: a stored observation that is not locked.
            Return Not Beobachtung_IsNew AndAlso Not IsWriteProtected
        End Get
    End Property

    Public ReadOnly Property CanDeleteBeobachtung As Boolean
        Get
            Return Not Beobachtung_IsNew AndAlso Not IsWriteProtected
        End Get
    End Property

    Public ReadOnly Property CanCopy As Boolean
        Get
            ' Copying needs a stored observation but ignores the lock, because Beobachtung_Copy
            ' unlocks the copy.
            Return Not Beobachtung_IsNew
        End Get
    End Property

    ''' <summary>The species category of the form (its species list).</summary>
    Public ReadOnly Property ID_Kategorie As Integer
        Get
            Return _ID_Kategorie
        End Get
    End Property

    Public ReadOnly Property ID_Art As Integer
        Get
            ' The empty row's DBNull key and a missing selection both give 0. MissingFields takes
            ' 0 as "no species".
            Dim v = cboArt.SelectedValue
            Return If(v Is Nothing OrElse v Is DBNull.Value, 0, CInt(v))
        End Get
    End Property

    Public ReadOnly Property HeaderText As String
        Get
            ' For example, "Beobachtung 42" for ID 42.
            Return If(Beobachtung_IsNew, "neue Beobachtung", "Beobachtung " & _ID_Daten.ToString)
        End Get
    End Property

    Public ReadOnly Property DescriptionText As String
        Get
            ' For example, ID 42 gives "ID 42, " followed by the species text and the date in the
            ' short date format of the current culture.
            Return If(Beobachtung_IsNew, "Neue Beobachtung", "ID " & _ID_Daten.ToString & ", " & cboArt.Text & ", " & dtpDatum.Value.ToShortDateString)
        End Get
    End Property

    ''' <summary>Loads the observation with this GUID (empty = new observation).</summary>
    Public Property GUID_Daten As String
        Get
            Return _GUID_Daten
        End Get
        Set(value As String)
            ' LoadRecord's result is dropped. A key with no row leaves the form, and this
            ' property, as they were.
            LoadRecord("tblDaten.GUID_Daten = @p0", value)
        End Set
    End Property

    Public Property ID_Daten As Integer
        Get
            Return _ID_Daten
        End Get
        Set(value As Integer)
            ' Same as GUID_Daten, but the key is the numeric ID. Navigation, bookmarks,
            ' RefreshData and Beobachtung_Cancel all load through this setter.
            LoadRecord("tblDaten.ID_Daten = @p0", value)
        End Set
    End Property

    Private Function LoadRecord(where As String, key As Object) As Boolean
        If Application Is Nothing Then Return False
        ' The WHERE fragment is fixed by the two setters, and only the key is passed as @p0. The
        ' LEFT JOIN still loads an observation whose species is unknown; its category is then
        ' DBNull and becomes 0, meaning all species.
        Dim dt = GetTable(Application, "SELECT tblDaten.*, tblArten.ID_Kategorie FROM tblDaten LEFT JOIN tblArten ON tblArten.ID_Art = tblDaten.ID_Art WHERE " & where, key)
        ' Returns before any field is touched, so an unknown key changes nothing.
        If dt.Rows.Count = 0 Then Return False
        Dim r = dt.Rows(0)
        ' Fields are filled under _Loading, so the stored coordinates stay rather than those of
        ' the place, and the input does not become dirty.
        _Loading = True
        Try
            _ID_Daten = CInt(r("ID_Daten"))
            _GUID_Daten = CStr(r("GUID_Daten"))
            GUID_Group = If(r("GUID_Group") Is DBNull.Value, "", CStr(r("GUID_Group")))
            _ID_Kategorie = If(r("ID_Kategorie") Is DBNull.Value, 0, CInt(r("ID_Kategorie")))
            ' The species list is rebuilt for the record's category before selecting its species.
            ' Otherwise a species of another category would fall back to the empty row.
            RefreshCombo_Arten()
            SelectValue(cboArt, r("ID_Art"))
            Dim d As Date
            ' The date goes through text. A DBNull or unparsable date leaves the picker at its
            ' previous value.
            If Date.TryParse(r("Datum").ToString, d) Then dtpDatum.Value = d
            SelectValue(cboOrt, r("GUID_Ort"))
            txtX.Text = If(r("xWGS84") Is DBNull.Value, "", CDbl(r("xWGS84")).ToString(Globalization.CultureInfo.InvariantCulture))
            txtY.Text = If(r("yWGS84") Is DBNull.Value, "", CDbl(r("yWGS84")).ToString(Globalization.CultureInfo.InvariantCulture))
            numAnzahl.Value = If(r("Anzahl") Is DBNull.Value, 0, CDec(r("Anzahl")))
            SelectValue(cboBeobachter, r("GUID_Beobachter"))
            txtBemerkung.Text = r("Bemerkung").ToString
            ' Extra fields are read by their control name, which is their tblDaten column.
            For Each c In _Listen.Keys
                SetzeWert(c, r(c.Name))
            Next
            _Dirty = False
        Finally
            _Loading = False
        End Try
        lblHeader.Text = HeaderText
        ' Every loaded observation starts locked. The setter refreshes the buttons and raises
        ' LockStatusChanged.
        IsWriteProtected = True
        RaiseEvent BeobachtungChanged()
        RaiseEvent RefreshStatusBar()
        Return True
    End Function

    ''' <summary>Empties the form for a new observation of a species category (species group, species, place and date preset;
    ''' the kept fields take the values of the observation stored last). Input not yet stored is stored first, as before navigating.</summary>
    Public Sub Beobachtung_AddNew(ID_Kategorie As Integer, ID_Gruppe As Integer, ID_SpezielleGruppe As Integer, Optional ID_Art As Integer = 0, Optional GUID_Ort As String = "", Optional Datum As Date = Nothing)
        ' If pending input cannot be stored and the user does not choose to drop it, the form
        ' stays as it is.
        If Not StorePending() Then Return
        _Loading = True
        Try
            ' ID 0 makes Beobachtung_IsNew true, so the next store INSERTs a row with a new GUID.
            ' GUID_Group is not reset here.
            _ID_Daten = 0 : _GUID_Daten = "" : _ID_Kategorie = ID_Kategorie
            RefreshCombo_Arten()
            ' A species group, or else a special group, narrows the species list to its members.
            ' With ID_Gruppe 3 and ID_SpezielleGruppe 7, only group 3 is used.
            If Application IsNot Nothing AndAlso (ID_Gruppe > 0 OrElse ID_SpezielleGruppe > 0) Then
                Dim sql = If(ID_Gruppe > 0, "SELECT ID_Art, COALESCE(Art_Deutsch, Art_Wissenschaftlich) AS Art FROM tblArten WHERE ID_Gruppe = @p0 ORDER BY 2",
                    "SELECT ID_Art, COALESCE(Art_Deutsch, Art_Wissenschaftlich) AS Art FROM tblArten WHERE ID_Art IN (SELECT ID_Art FROM tblSpezielleArtengruppenArten WHERE ID_SpezielleGruppe = @p0) ORDER BY 2")
                Bind(cboArt, GetTable(Application, sql, If(ID_Gruppe > 0, ID_Gruppe, ID_SpezielleGruppe)), True)
            End If
            ' Nothing selects the empty row, so no species is preset unless ID_Art or a kept value
            ' sets one below.
            SelectValue(cboArt, Nothing)
            dtpDatum.Value = Date.Today
            SelectValue(cboOrt, "")
            ' A new observation counts 1 by default.
            txtX.Text = "" : txtY.Text = "" : numAnzahl.Value = 1 : txtBemerkung.Text = ""
            ' Extra fields are cleared first: lists fall back to their empty row and text fields
            ' become empty.
            For Each c In _Listen.Keys
                SetzeWert(c, Nothing)
            Next
            ' _Erhalten is filled only after a successful store, which needs Application, so
            ' Optionen is reached only when there is something to keep. The option name is
            ' "IsPreserve" plus the keep name; for txtX that is "IsPreserveOrtsdaten". A name the
            ' settings object lacks counts as False.
            For Each kv In _Erhalten.Where(Function(e) Opt(Application.Optionen.NewDataPreserveFields, "IsPreserve" & _Erhalt(e.Key), False))
                SetzeWert(kv.Key, kv.Value)
            Next
            ' Explicit arguments come last, so they override kept values.
            If ID_Art > 0 Then SelectValue(cboArt, ID_Art)
            ' Datum defaults to Nothing, the default Date. Only an explicit date replaces today or
            ' the kept date.
            If Datum <> Nothing Then dtpDatum.Value = Datum
            If GUID_Ort <> "" Then SelectValue(cboOrt, GUID_Ort)
            _Dirty = False
        Finally
            _Loading = False
        End Try
        ' Called after _Loading is cleared because it returns while loading. A given place
        ' overwrites the coordinates; otherwise kept coordinates stay.
        If GUID_Ort <> "" Then Ort_Changed(Nothing, EventArgs.Empty)
        lblHeader.Text = HeaderText
        ' A new observation is editable at once.
        IsWriteProtected = False
        RaiseEvent BeobachtungChanged()
        RaiseEvent RefreshStatusBar()
    End Sub

    ''' <summary>Keeps the entered values as a new, not yet stored observation.</summary>
    Public Sub Beobachtung_Copy()
        ' The fields keep their values. Clearing the ID makes the next store INSERT a new row, and
        ' _Dirty forces that store even without another edit. The group GUID is kept as well.
        _ID_Daten = 0 : _GUID_Daten = "" : _Dirty = True
        lblHeader.Text = HeaderText
        IsWriteProtected = False
        RaiseEvent BeobachtungChanged()
        RaiseEvent RefreshStatusBar()
    End Sub

    ''' <summary>The value a field shows (list: its key).</summary>
    Private Shared Function Wert(c As Control) As Object
        ' A list's key is returned here and may be DBNull for the empty row.
        If TypeOf c Is ComboBox Then Return CType(c, ComboBox).SelectedValue
        If TypeOf c Is DateTimePicker Then Return CType(c, DateTimePicker).Value
        If TypeOf c Is NumericUpDown Then Return CType(c, NumericUpDown).Value
        Return c.Text
    End Function

    ''' <summary>
    ''' The counterpart of Wert. It takes database values and values saved by Wert, so each control
    ''' gets back the type it gave.
    ''' </summary>
    Private Shared Sub SetzeWert(c As Control, v As Object)
        If TypeOf c Is ComboBox Then
            SelectValue(CType(c, ComboBox), v)
        ElseIf TypeOf c Is DateTimePicker Then
            CType(c, DateTimePicker).Value = CDate(v)
        ElseIf TypeOf c Is NumericUpDown Then
            CType(c, NumericUpDown).Value = CDec(v)
        Else
            ' DBNull becomes empty text.
            c.Text = If(v Is DBNull.Value, "", CStr(v))
        End If
    End Sub

    ''' <summary>An option of a settings section by name (Standard when the section has none).</summary>
    Private Shared Function Opt(Abschnitt As Object, Name As String, Standard As Boolean) As Boolean
        ' Options are looked up by property name through reflection, so names built from strings,
        ' like "Is" & "Anzahl", need no code per option. A missing property gives Standard.
        Dim p = Abschnitt.GetType.GetProperty(Name)
        Return If(p Is Nothing, Standard, CBool(p.GetValue(Abschnitt)))
    End Function

    ''' <summary>The count shown: under Mono Value can miss a typed change (after Value was set to the number it had, the next typed text counts as set by the program).</summary>
    Private Function AnzahlWert() As Integer
        Dim a As Decimal
        ' The typed text is parsed, clamped into Minimum..Maximum and written back before it is
        ' read. For example, a typed 2000000 is stored as 1000000.
        If Decimal.TryParse(numAnzahl.Text, a) Then numAnzahl.Value = Math.Max(numAnzahl.Minimum, Math.Min(numAnzahl.Maximum, a))
        Return CInt(numAnzahl.Value)
    End Function

    Private Shared Function ParseD(s As String, ByRef d As Double) As Boolean
        ' A comma becomes a dot before invariant parsing, so "8,5" and "8.5" both give 8.5.
        ' "1.234,5" fails, because it becomes "1.234.5".
        Return Double.TryParse(s.Replace(","c, "."c), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d)
    End Function

    ''' <summary>Missing mandatory fields (species, date, coordinates or place, observer), "" when complete.</summary>
    Private Function MissingFields() As String
        ' The list is built in a fixed order; an observation with no species and no observer gives
        ' "Pflichtfelder fehlen: Art, Beobachter". The date is not checked because the picker
        ' always has a value.
        Dim l As New List(Of String)
        Dim d As Double
        If ID_Art = 0 Then l.Add("Art")
        ' Both coordinates must parse; an empty X or Y fails. d only receives the result and is
        ' thrown away.
        If Not ParseD(txtX.Text, d) OrElse Not ParseD(txtY.Text, d) Then l.Add("Koordinaten (X/Y)")
        ' The empty row's DBNull key prints as "", so it counts as missing like no selection.
        If cboBeobachter.SelectedValue Is Nothing OrElse cboBeobachter.SelectedValue.ToString = "" Then l.Add("Beobachter")
        Return If(l.Count = 0, "", "Pflichtfelder fehlen: " & String.Join(", ", l))
    End Function

    ''' <summary>Writes the observation to tblDaten. False with the missing mandatory fields or the error in Meldung
    ''' when it cannot be stored (the caller asks or tells).</summary>
    Public Function Beobachtung_Store(Silent As Boolean, Optional ByRef Meldung As String = "") As Boolean
        Meldung = ""
        ' True here means "nothing to write". Callers take it as leave to go on, for example a
        ' locked or unchanged observation.
        If Application Is Nothing OrElse IsWriteProtected OrElse Not _Dirty Then Return True
        Dim missing = MissingFields()
        If missing <> "" Then
            ' the callers ask with this text (StoreModulData, save, duplicate); StorePending asks through ShowMessageSaveError
            Meldung = missing
            Return False
        End If
        Dim x, y, z As Double
        ' MissingFields has already checked that both coordinates parse.
        ParseD(txtX.Text, x) : ParseD(txtY.Text, y)
        ' An empty place is written as NULL; so is an empty group GUID on the next line.
        Dim ort = If(cboOrt.SelectedValue Is Nothing OrElse cboOrt.SelectedValue.ToString = "", Nothing, cboOrt.SelectedValue)
        Dim grp = If(GUID_Group = "", Nothing, GUID_Group)
        ' The ten fixed columns come first, then the extra fields in the enumeration order of
        ' _Listen. Werte enumerates the same unchanged dictionary, so column i and value i always
        ' belong together.
        Dim Spalten = {"ID_Art", "Datum", "Jahr", "Anzahl", "GUID_Ort", "GUID_Beobachter", "GUID_Group", "xWGS84", "yWGS84", "Bemerkung"}.Concat(_Listen.Keys.Select(Function(c) c.Name)).ToList
        ' "#" fields are stored as a Double, or NULL when the text does not parse: "450" gives
        ' 450.0, "abc" gives NULL. Other fields store their key or text, or NULL when it is empty.
        ' The date is stored without its time, and Jahr is derived from it.
        Dim Werte = {ID_Art, dtpDatum.Value.Date, dtpDatum.Value.Year, AnzahlWert(), ort, cboBeobachter.SelectedValue, grp, x, y, txtBemerkung.Text}.Concat(
            _Listen.Select(Function(kv) If(kv.Value = "#", If(ParseD(kv.Key.Text, z), CObj(z), Nothing), If(If(Wert(kv.Key), "").ToString = "", Nothing, Wert(kv.Key))))).ToList
        Try
            ' With 39 columns (10 fixed plus 29 extra), the values are @p0..@p38. The GUID is @p39
            ' and Erstellt_Am is @p40. @p41, the user, is used twice, for owner and for creator,
            ' while only 42 values are passed.
            If Beobachtung_IsNew Then
                Dim g = NewGUID()
                ' the signed-in user creates and owns it (the list's owner and creator filters)
                ExecSQL(Application, "INSERT INTO tblDaten (" & String.Join(", ", Spalten) & ", GUID_Daten, Flag_Deleted, Erstellt_Am, GUID_Besitzer, GUID_Ersteller) VALUES (" &
                        String.Join(", ", Spalten.Select(Function(sp, i) "@p" & i)) & ", @p" & Spalten.Count & ", 0, @p" & (Spalten.Count + 1) & ", @p" & (Spalten.Count + 2) & ", @p" & (Spalten.Count + 2) & ")",
                        Werte.Concat({g, Date.Now, Application.User.GUID_User}).ToArray)
                _GUID_Daten = g
                ' The new ID is read back by the GUID, so the form now counts as stored and the
                ' next store UPDATEs.
                _ID_Daten = CInt(GetValue(Application, "SELECT ID_Daten FROM tblDaten WHERE GUID_Daten = @p0", g))
            Else
                ' Here @p0..@p38 are the columns, @p39 is the WHERE key _ID_Daten and @p40 is
                ' Geaendert_Am, matching the order of the two appended values.
                ExecSQL(Application, "UPDATE tblDaten SET " & String.Join(", ", Spalten.Select(Function(sp, i) sp & " = @p" & i)) & ", Geaendert_Am = @p" & (Spalten.Count + 1) & " WHERE ID_Daten = @p" & Spalten.Count, Werte.Concat({_ID_Daten, Date.Now}).ToArray)
            End If
        Catch ex As Exception
            ' The database message goes back to the caller. The input stays dirty and the IDs are
            ' unchanged, so the store can be retried.
            Meldung = ex.Message
            Return False
        End Try
        _Dirty = False
        ' Every keepable field is saved, whatever the options. The IsPreserve options are checked
        ' only in Beobachtung_AddNew, so an option changed in between still takes effect.
        _Erhalten = _Erhalt.Keys.ToDictionary(Function(c) c, Function(c) Wert(c))
        lblHeader.Text = HeaderText
        RaiseEvent BeobachtungStored()
        RaiseEvent RefreshStatusBar()
        Return True
    End Function

    ''' <summary>Stores pending input before another observation is loaded. With missing mandatory fields
    ''' ShowMessageSaveError asks whether to go on (the input is then dropped).</summary>
    Private Function StorePending() As Boolean
        Dim m As String = ""
        ' m is filled only by a failing store, with the missing fields or the database message.
        If Beobachtung_Store(False, m) Then Return True
        ' Defaults to not going on, so without a handler setting DoContinue the input is never
        ' dropped.
        Dim goOn As Boolean = False
        If m <> "" Then RaiseEvent ShowMessageSaveError(m, goOn)
        Return goOn
    End Function

    ''' <summary>Loads the first, last, previous or next stored observation (by ID_Daten).</summary>
    Public Sub Navigate(Richtung As eNavigation, Optional ExcludeAddInData As Boolean = False)
        If Application Is Nothing OrElse Not StorePending() Then Return
        ' Previous and Next are relative to the current ID and pass it as @p0; First and Last
        ' query without a parameter.
        Dim Schritt = Richtung = eNavigation.Previous OrElse Richtung = eNavigation.Next
        ' Deleted rows are skipped. Previous gives "ID_Daten < id … DESC" and Next gives "> id …
        ' ASC", each with LIMIT 1. From ID 42, Previous loads the highest ID below 42. A new
        ' observation has ID 0, so Next loads the lowest ID and Previous finds none.
        Dim sql = "SELECT ID_Daten FROM tblDaten WHERE COALESCE(Flag_Deleted, 0) = 0" & If(ExcludeAddInData, " AND COALESCE(ID_AddIn, 0) = 0", "") &
                  If(Richtung = eNavigation.Previous, " AND ID_Daten < @p0", If(Richtung = eNavigation.Next, " AND ID_Daten > @p0", "")) &
                  " ORDER BY ID_Daten " & If(Richtung = eNavigation.Last OrElse Richtung = eNavigation.Previous, "DESC", "ASC") & " LIMIT 1"
        Dim id = If(Schritt, GetValue(Application, sql, _ID_Daten), GetValue(Application, sql))
        ' No row when stepping leaves the form as it is. No row for First or Last means no stored
        ' observation is left, so a new one is started.
        If id IsNot Nothing Then
            ID_Daten = CInt(id)
        ElseIf Not Schritt Then
            Beobachtung_AddNew(_ID_Kategorie, 0, 0)
        End If
    End Sub

    ''' <summary>Sets the find point (WGS84) from the map dialog.</summary>
    Public Sub Set_Fundpunkt(X As Double, Y As Double, Toleranz As eToleranz, Nachkommastellen As Integer)
        ' Rounded and written as invariant text outside _Loading, so the change marks the input
        ' dirty. For example, 8.1234567 with 6 decimals gives "8.123457". Toleranz is not used
        ' here.
        txtX.Text = Math.Round(X, Nachkommastellen).ToString(Globalization.CultureInfo.InvariantCulture)
        txtY.Text = Math.Round(Y, Nachkommastellen).ToString(Globalization.CultureInfo.InvariantCulture)
    End Sub

    Public Sub RefreshDataFundpunkt(X As Double, Y As Double)
        ' The point (0, 0) is taken as "no point" and leaves the coordinates alone.
        If X <> 0 OrElse Y <> 0 Then Set_Fundpunkt(X, Y, eToleranz.Tolerant, 6)
    End Sub

    ''' <summary>Reloads the stored values of the current observation (Force: also with unsaved changes).</summary>
    Public Sub RefreshData(Force As Boolean)
        ' Reloading assigns the current ID to itself, which also locks the form again. A new
        ' observation is never reloaded, and dirty input is reloaded only with Force.
        If Not Beobachtung_IsNew AndAlso (Force OrElse Not _Dirty) Then ID_Daten = _ID_Daten
    End Sub

    Public Sub ReloadData(Force As Boolean)
        RefreshData(Force)
    End Sub

    ''' <summary>Shows or hides the input fields as chosen on the ribbon ("Sichtbarkeit von Eingabefeldern"; group view: its own options).</summary>
    Public Sub RefreshDesign()
        If Application Is Nothing Then Return
        ' The group view has its own options object, and both are read through Opt by name.
        Dim Optionen As Object = If(InGruppenansicht, CObj(Application.Optionen.ViewControlSettingsGroup), Application.Optionen.ViewControlSettings)
        For Each kv In _Sicht
            ' The option name is "Is" plus the visibility name, such as IsAnzahl for numAnzahl.
            ' txtX and txtY share IsKoordinaten, and a missing option shows the field.
            Dim Zeigen = Opt(Optionen, "Is" & kv.Value, True)
            kv.Key.Visible = Zeigen
            ' The caption is the control in column 0 of the field's row, so it hides with the
            ' field.
            _Panel.GetControlFromPosition(0, _Panel.GetRow(kv.Key)).Visible = Zeigen
        Next
        _Panel.PerformLayout()
    End Sub

    Public Sub AdditionalFields_RefreshDesign()
        RefreshDesign()
    End Sub

    Public Sub Daten_Details_RefreshDesign()
        RefreshDesign() : Bereiche_Aktualisieren()
    End Sub

    Public Sub Daten_Details_RefreshButtons()
        ' The map can be opened to set a point while the form is editable, or to show one when a
        ' coordinate is entered.
        btnKarte.Enabled = Not IsWriteProtected OrElse txtX.Text <> ""
        btnArtFilter.Enabled = ID_Art > 0
        btnSteckbrief.Enabled = ID_Art > 0
        ' GUID_Group is not watched for changes, so this reflects it only when the buttons are
        ' refreshed.
        btnGruppe.Enabled = GUID_Group <> ""
    End Sub

    Public Sub RefreshDetailInfos()
        lblHeader.Text = HeaderText
    End Sub

    Public Sub RefreshMap()
        Daten_Details_RefreshButtons()
    End Sub

    Public Sub SetFocusEx(SelectFirst As Boolean)
        If SelectFirst Then cboArt.Focus() Else Focus()
    End Sub

    Public Property IsShowZusatzfelder As Boolean
        Get
            Return _IsShowZusatzfelder
        End Get
        Set(value As Boolean)
            _IsShowZusatzfelder = value
            RaiseEvent IsShowZusatzfelderChanged()
        End Set
    End Property

    ''' <summary>Drops the changes: a stored observation is reloaded, a new one emptied.</summary>
    Public Sub Beobachtung_Cancel()
        ' Cleared first, so the StorePending inside Beobachtung_AddNew finds nothing to store, and
        ' the reload does not keep the edits.
        _Dirty = False
        If Beobachtung_IsNew Then Beobachtung_AddNew(_ID_Kategorie, 0, 0) Else ID_Daten = _ID_Daten
        RaiseEvent UndoChanged()
    End Sub

    ''' <summary>Restores the stored values of the observation (same as Beobachtung_Cancel).</summary>
    Public Sub Undo()
        Beobachtung_Cancel()
    End Sub

    ''' <summary>Moves the observation to the recycle bin (Flag_Deleted = 1) after asking, then shows the last one.</summary>
    Public Sub Beobachtung_Delete()
        ' New observations cannot be deleted. Frage asks the user, and deletion only sets
        ' Flag_Deleted, which Navigate skips.
        If Beobachtung_IsNew OrElse Not Frage(Me, "Beobachtung " & _ID_Daten.ToString & " löschen?", Application) Then Return
        ExecSQL(Application, "UPDATE tblDaten SET Flag_Deleted = 1 WHERE ID_Daten = @p0", _ID_Daten)
        ' The deleted ID leaves the bookmarks so that BookmarkNext and BookmarkPrevious cannot
        ' land on it.
        _Bookmarks.Remove(_ID_Daten)
        RaiseEvent BeobachtungStored()
        Navigate(eNavigation.Last)
    End Sub

    ''' <summary>Lets the user choose another species category for the species list.</summary>
    Public Sub Beobachtung_ChangeKategorie()
        Dim dt As New DataTable
        ' Choices are the category values, with the enum descriptions as text. Auswahl returns the
        ' chosen ID, and Nothing is taken as cancel.
        dt.Columns.Add("ID", GetType(Integer)) : dt.Columns.Add("Kategorie")
        For Each k In {eKategorie.Alle, eKategorie.Amphibien_Reptilien, eKategorie.Fische, eKategorie.Saeugetiere, eKategorie.Voegel, eKategorie.Wirbellose, eKategorie.Pflanzen, eKategorie.Pilze}
            dt.Rows.Add(CInt(k), clsEnums.GetEnumDescription(k))
        Next
        Dim v = Auswahl(Me, "Kategorie", dt)
        If v Is Nothing Then Return
        ' Only the species list changes. A species that is still listed stays selected, through
        ' RefreshCombo_Arten.
        _ID_Kategorie = CInt(v)
        RefreshCombo_Arten()
    End Sub

    ''' <summary>Starts a new observation that keeps date, place, coordinates and observer of the current one.</summary>
    Public Sub PreserveFieldsFromCurrent()
        ' Every field is kept except the species, which falls back to the empty row.
        Beobachtung_Copy()
        SelectValue(cboArt, Nothing)
    End Sub

    ' Bookmarks of this session (ID_Daten).
    Private ReadOnly _Bookmarks As New List(Of Integer)

    Public ReadOnly Property BookmarkCountBookmarks As Integer
        Get
            Return _Bookmarks.Count
        End Get
    End Property

    Public ReadOnly Property BookmarkHasBookmark As Boolean
        Get
            Return _Bookmarks.Contains(_ID_Daten)
        End Get
    End Property

    Public Sub BookmarkToggle()
        If Beobachtung_IsNew Then Return
        ' Remove returns False when the ID was not bookmarked, and only then is it added; so each
        ' call toggles the bookmark.
        If Not _Bookmarks.Remove(_ID_Daten) Then _Bookmarks.Add(_ID_Daten) : _Bookmarks.Sort()
        RaiseEvent BeobachtungChanged()
    End Sub

    Public Sub BookmarkDeleteAll()
        _Bookmarks.Clear()
        RaiseEvent BeobachtungChanged()
    End Sub

    Public Sub BookmarkNext()
        If Not StorePending() Then Return
        ' 0 means no larger ID, so the search wraps to the first bookmark. With {5, 12, 30} and
        ' current 30, the next is 5.
        Dim n = _Bookmarks.FirstOrDefault(Function(i) i > _ID_Daten)
        If n = 0 AndAlso _Bookmarks.Count > 0 Then n = _Bookmarks(0)
        If n > 0 Then ID_Daten = n
    End Sub

    Public Sub BookmarkPrevious()
        If Not StorePending() Then Return
        ' With {5, 12, 30} and current 5, no smaller ID exists, so the search wraps to 30.
        Dim n = _Bookmarks.LastOrDefault(Function(i) i < _ID_Daten)
        If n = 0 AndAlso _Bookmarks.Count > 0 Then n = _Bookmarks.Last
        If n > 0 Then ID_Daten = n
    End Sub

    Private Sub btnKarte_Click(sender As Object, e As EventArgs) Handles btnKarte.Click
        Dim x, y As Double
        ParseD(txtX.Text, x) : ParseD(txtY.Text, y)
        ' Unparsable coordinates are sent as 0. The place key is sent, or "" when there is none,
        ' and the map may edit only while the form is unlocked.
        RaiseEvent ShowInMap(x, y, If(cboOrt.SelectedValue, "").ToString, Not IsWriteProtected)
    End Sub

    Private Sub btnArtFilter_Click(sender As Object, e As EventArgs) Handles btnArtFilter.Click
        If ID_Art > 0 Then RaiseEvent FilterArt(ID_Art)
    End Sub

    Private Sub btnSteckbrief_Click(sender As Object, e As EventArgs) Handles btnSteckbrief.Click
        If ID_Art > 0 Then RaiseEvent ShowArtensteckbrief(ID_Art)
    End Sub

    Private Sub btnGruppe_Click(sender As Object, e As EventArgs) Handles btnGruppe.Click
        If GUID_Group <> "" Then RaiseEvent ShowGroup(GUID_Group)
    End Sub

End Class

End Namespace
