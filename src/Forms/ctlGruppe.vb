' Module control of the main window: a group of observations (tblGruppen with its tblDaten rows)
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

Public Class ctlGruppe
    Inherits UserControl

    Public Event CloseWaitBar()
    Public Event GroupChanged()
    Public Event GroupStored()
    Public Event IsShowPropertiesChanged()
    Public Event IsShowZusatzfelderChanged()
    Public Event ShowAddIn(GUID_Daten As String, ID_AddIn As Integer)
    Public Event ShowDatensatz(GUID_Daten As String)
    Public Event ShowInMap(xWGS84 As Double, yWGS84 As Double, GUID_Ort As String, CanEdit As Boolean)
    Public Event ShowWaitBar(InfoText As String)
    Public Event SplitterMoved()
    Public Event VisibleFieldsChanged()

    Private ReadOnly txtBezeichnung As New TextBox With {.Width = 300}
    Private ReadOnly dtpDatum As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 120}
    Private ReadOnly txtBemerkung As New TextBox With {.Width = 300}
    Private WithEvents gridDaten As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False}
    Private WithEvents _Eingabe As New ctlEingabe With {.Dock = DockStyle.Fill, .InGruppenansicht = True}
    Private _Application As clsApplication
    Private _GUID_Group As String = ""
    Private _GUID_Ort As String = ""
    Private _IsNew As Boolean = True
    Private _Dirty As Boolean
    Private _Zeile As String ' the row chosen while input was not yet stored

    ' Switches of the detail panes: no detail pane is shown, the flags are kept for the ribbon.
    Public Property IsShowAdditionalFields As Boolean
    Public Property IsShowDetails As Boolean
    Public Property IsShowGeographischeElemente As Boolean
    Public Property IsShowMap As Boolean
    Public Property IsShowFiles As Boolean
    Public Property IsShowKorrekturElemente As Boolean
    Public Property IsShowInfoArt As Boolean
    Public Property IsShowInfoBeobachtung As Boolean
    Public Property IsShowInfoWetter As Boolean
    Private _IsShowZusatzfelder As Boolean

    Public Sub New()
        Dim head As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        head.Controls.AddRange({New Label With {.Text = "Gruppe", .AutoSize = True}, txtBezeichnung,
                                New Label With {.Text = "Datum", .AutoSize = True}, dtpDatum,
                                New Label With {.Text = "Bemerkung", .AutoSize = True}, txtBemerkung})
        Dim split As New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        split.Panel1.Controls.Add(gridDaten)
        split.Panel2.Controls.Add(_Eingabe)
        Controls.Add(split)
        Controls.Add(head)
        AddHandler split.SplitterMoved, Sub() RaiseEvent SplitterMoved()
        Dim Geaendert As EventHandler = Sub()
                                            _Dirty = True
                                            RaiseEvent GroupChanged()
                                        End Sub
        For Each c As Control In {txtBezeichnung, txtBemerkung, dtpDatum}
            AddHandler c.TextChanged, Geaendert
        Next
        AddHandler dtpDatum.ValueChanged, Geaendert ' under Mono a new date raises no TextChanged
    End Sub

    Public Property Application As clsApplication
        Get
            Return _Application
        End Get
        Set(value As clsApplication)
            _Application = value
            _Eingabe.Application = value
            RefreshDesign()
        End Set
    End Property

    Public ReadOnly Property Group_IsNew As Boolean
        Get
            Return _IsNew
        End Get
    End Property

    Public ReadOnly Property GUID_Ort As String
        Get
            Return _GUID_Ort
        End Get
    End Property

    Public Property IsWriteProtected As Boolean
        Get
            Return Not txtBezeichnung.Enabled
        End Get
        Set(value As Boolean)
            For Each c As Control In {txtBezeichnung, txtBemerkung, dtpDatum}
                c.Enabled = Not value
            Next
            _Eingabe.IsWriteProtected = value
        End Set
    End Property

    ''' <summary>Loads the group with this GUID and its observations.</summary>
    Public Property GUID_Group As String
        Get
            Return _GUID_Group
        End Get
        Set(value As String)
            If Application Is Nothing Then Return
            If Not String.Equals(value, _GUID_Group, StringComparison.OrdinalIgnoreCase) AndAlso Not StorePending() Then Return
            Dim dt = GetTable(Application, "SELECT * FROM tblGruppen WHERE GUID_Group = @p0", value)
            If dt.Rows.Count = 0 Then Return
            Dim r = dt.Rows(0)
            _GUID_Group = CStr(r("GUID_Group"))
            _GUID_Ort = r("GUID_Ort").ToString
            txtBezeichnung.Text = r("Bezeichnung").ToString
            Dim d As Date
            If Date.TryParse(r("Datum").ToString, d) Then dtpDatum.Value = d
            txtBemerkung.Text = r("Bemerkung").ToString
            _IsNew = False : _Dirty = False
            _Eingabe.GUID_Group = _GUID_Group
            RefreshData(False)
            ' a group without observations shows a new one of its own in the form, none of another group
            If DirectCast(gridDaten.DataSource, DataTable).Rows.Count = 0 Then Beobachtung_AddNew(_Eingabe.ID_Kategorie, 0, 0)
            RaiseEvent GroupChanged()
        End Set
    End Property

    Public Sub Group_AddNew()
        _GUID_Group = "" : _GUID_Ort = "" : _IsNew = True
        txtBezeichnung.Text = "" : txtBemerkung.Text = "" : dtpDatum.Value = Date.Today
        _Dirty = False
        ' input left in the observation form is dropped too, or the empty new group could not be left
        If _Eingabe.IsDirty Then _Eingabe.Beobachtung_Cancel()
        Neu_Anzeigen()
    End Sub

    ''' <summary>Shows the group not yet stored: an empty list and, in the form, a new observation of its own (none of another
    ''' group), all editable.</summary>
    Private Sub Neu_Anzeigen()
        Beobachtung_AddNew(_Eingabe.ID_Kategorie, 0, 0)
        gridDaten.DataSource = DirectCast(gridDaten.DataSource, DataTable)?.Clone() ' Mono's grid fails to paint once its columns are gone
        IsWriteProtected = False
        RaiseEvent GroupChanged()
    End Sub

    ''' <summary>New observation of the group (its place and date) in the embedded input form; the observation
    ''' entered before is stored first, with the group.</summary>
    Public Sub Beobachtung_AddNew(ID_Kategorie As Integer, ID_Gruppe As Integer, ID_SpezielleGruppe As Integer, Optional ID_Art As Integer = 0)
        If Not StorePending() Then Return
        _Eingabe.Beobachtung_AddNew(ID_Kategorie, ID_Gruppe, ID_SpezielleGruppe, ID_Art, _GUID_Ort, dtpDatum.Value.Date)
        _Eingabe.GUID_Group = _GUID_Group
        gridDaten.ClearSelection() ' no row shows the new observation
    End Sub

    ''' <summary>Stores the group (a new group needs a name) and the observation being edited.</summary>
    Public Function Group_Store(Silent As Boolean, Optional ByRef Meldung As String = "") As Boolean
        Meldung = ""
        If Application Is Nothing Then Return True
        If _Dirty OrElse (_IsNew AndAlso txtBezeichnung.Text.Trim <> "") Then
            If txtBezeichnung.Text.Trim = "" Then
                Meldung = "Pflichtfeld fehlt: Gruppe (Bezeichnung)"
                Return False
            End If
            Try
                If _IsNew Then
                    _GUID_Group = NewGUID()
                    ExecSQL(Application, "INSERT INTO tblGruppen (GUID_Group, Bezeichnung, Datum, GUID_Ort, Bemerkung) VALUES (@p0, @p1, @p2, @p3, @p4)",
                            _GUID_Group, txtBezeichnung.Text.Trim, dtpDatum.Value.Date, If(_GUID_Ort = "", Nothing, _GUID_Ort), txtBemerkung.Text)
                    _IsNew = False
                Else
                    ExecSQL(Application, "UPDATE tblGruppen SET Bezeichnung = @p0, Datum = @p1, Bemerkung = @p2 WHERE GUID_Group = @p3",
                            txtBezeichnung.Text.Trim, dtpDatum.Value.Date, txtBemerkung.Text, _GUID_Group)
                End If
            Catch ex As Exception
                Meldung = ex.Message
                Return False
            End Try
            _Dirty = False
            _Eingabe.GUID_Group = _GUID_Group
            RaiseEvent GroupStored()
        End If
        If _IsNew Then
            ' an observation entered in a group not yet named can't be stored
            If _Eingabe.IsDirty Then Meldung = "Pflichtfeld fehlt: Gruppe (Bezeichnung)"
            Return Not _Eingabe.IsDirty
        End If
        _Eingabe.GUID_Group = _GUID_Group
        Return _Eingabe.Beobachtung_Store(Silent, Meldung)
    End Function

    ''' <summary>Stores input not yet stored with the group it was entered in, before another group or row is loaded. A missing
    ''' mandatory field is asked about as in the input form; False = stay, the input is kept.</summary>
    Private Function StorePending() As Boolean
        Dim Meldung As String = ""
        If Not _Eingabe.IsDirty OrElse Group_Store(False, Meldung) Then Return True
        Const Titel = "Die Beobachtung konnte nicht gespeichert werden."
        If _IsNew OrElse _Eingabe.Beobachtung_IsNew Then
            Application.ShowTaskDialog(Me, "Gruppenansicht", Titel, Microsoft.Samples.TaskDialogIcon.Warning, Meldung)
            Return False
        End If
        If Application.ShowTaskDialog(Me, "Gruppenansicht", Titel, Microsoft.Samples.TaskDialogIcon.Warning, Meldung & vbCrLf & vbCrLf & "Möchten Sie trotzdem fortfahren?" & vbCrLf &
            "Achtung: In diesem Fall gehen Ihre Eingaben verloren.", Microsoft.Samples.TaskDialogCommonButtons.Yes Or Microsoft.Samples.TaskDialogCommonButtons.No) <>
            NORNERIO.Standard.Components.clsGlobalFunctions.AKTaskDialogCommonButtons.Yes Then Return False
        _Eingabe.Beobachtung_Cancel()
        Return True
    End Function

    ''' <summary>Loads the first, last, previous or next group (by date, then GUID).</summary>
    Public Sub Navigate(Richtung As eNavigation, Optional ExcludeAddInData As Boolean = False)
        If Application Is Nothing Then Return
        Dim Schritt = Richtung = eNavigation.Previous OrElse Richtung = eNavigation.Next
        Dim Absteigend = Richtung = eNavigation.Last OrElse Richtung = eNavigation.Previous
        Dim Op = If(Richtung = eNavigation.Previous, "<", ">")
        Dim g As Object
        If Schritt Then
            g = GetValue(Application, "SELECT g.GUID_Group FROM tblGruppen g, (SELECT COALESCE(Datum, '') AS D, GUID_Group FROM tblGruppen WHERE GUID_Group = @p0) a " &
                         "WHERE COALESCE(g.Datum, '') " & Op & " a.D OR (COALESCE(g.Datum, '') = a.D AND g.GUID_Group " & Op & " a.GUID_Group) " &
                         "ORDER BY COALESCE(g.Datum, '') " & If(Absteigend, "DESC", "ASC") & ", g.GUID_Group " & If(Absteigend, "DESC", "ASC") & " LIMIT 1", _GUID_Group)
            If g IsNot Nothing Then GUID_Group = CStr(g)
            Return
        End If
        g = GetValue(Application, "SELECT GUID_Group FROM tblGruppen ORDER BY COALESCE(Datum, '') " & If(Absteigend, "DESC", "ASC") & ", GUID_Group " & If(Absteigend, "DESC", "ASC") & " LIMIT 1")
        If g Is Nothing Then Group_AddNew() Else GUID_Group = CStr(g)
    End Sub

    ''' <summary>Reloads the observations of the group.</summary>
    Public Sub RefreshData(Force As Boolean)
        If Application Is Nothing OrElse _GUID_Group = "" Then Return
        gridDaten.DataSource = GetTable(Application, "SELECT tblDaten.GUID_Daten, tblDaten.Datum, COALESCE(tblArten.Art_Deutsch, tblArten.Art_Wissenschaftlich) AS Art, tblDaten.Anzahl " &
            "FROM tblDaten LEFT JOIN tblArten ON tblArten.ID_Art = tblDaten.ID_Art WHERE tblDaten.GUID_Group = @p0 AND COALESCE(tblDaten.Flag_Deleted, 0) = 0 ORDER BY tblDaten.Datum", _GUID_Group)
    End Sub

    ' The key is not shown (the grid makes its columns only once it is shown).
    Private Sub gridDaten_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles gridDaten.DataBindingComplete
        If gridDaten.Columns.Contains("GUID_Daten") Then gridDaten.Columns("GUID_Daten").Visible = False
    End Sub

    Private Sub gridDaten_SelectionChanged(sender As Object, e As EventArgs) Handles gridDaten.SelectionChanged
        If gridDaten.SelectedRows.Count <> 1 Then Return
        Dim g = CStr(gridDaten.SelectedRows(0).Cells("GUID_Daten").Value)
        If g = _Eingabe.GUID_Daten Then Return
        If Not _Eingabe.IsDirty Then
            _Eingabe.GUID_Daten = g
        Else
            ' input not yet stored is stored first, once the grid has handled the click (with a question in between it selects the row twice)
            If _Zeile Is Nothing Then BeginInvoke(New Action(AddressOf Zeile_Laden))
            _Zeile = g
        End If
    End Sub

    Private Sub Zeile_Laden()
        Dim g = _Zeile
        _Zeile = Nothing
        If StorePending() Then _Eingabe.GUID_Daten = g
        ' the row of the observation in the form is the one selected (storing has read the rows again; staying keeps the input)
        Dim z = gridDaten.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(r) CStr(r.Cells("GUID_Daten").Value) = _Eingabe.GUID_Daten)
        If z Is Nothing Then gridDaten.ClearSelection() Else gridDaten.CurrentCell = z.Cells("Art") : z.Selected = True
    End Sub

    Private Sub gridDaten_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles gridDaten.CellDoubleClick
        If e.RowIndex >= 0 Then RaiseEvent ShowDatensatz(CStr(gridDaten.Rows(e.RowIndex).Cells("GUID_Daten").Value))
    End Sub

    Private Sub _Eingabe_BeobachtungStored() Handles _Eingabe.BeobachtungStored
        RefreshData(False)
    End Sub

    Private Sub _Eingabe_ShowInMap(x As Double, y As Double, GUID_Ort As String, CanEdit As Boolean) Handles _Eingabe.ShowInMap
        RaiseEvent ShowInMap(x, y, GUID_Ort, CanEdit)
    End Sub

    Public Sub Set_Fundpunkt(X As Double, Y As Double, Toleranz As eToleranz, Nachkommastellen As Integer)
        _Eingabe.Set_Fundpunkt(X, Y, Toleranz, Nachkommastellen)
    End Sub

    ''' <summary>A new, not yet stored group with the values of the current one.</summary>
    Public Sub Group_Copy()
        If Not StorePending() Then Return ' input not yet stored stays with the group it was entered in
        _GUID_Group = "" : _IsNew = True : _Dirty = True
        Neu_Anzeigen()
    End Sub

    ''' <summary>Drops the changes of the group header: a stored group is reloaded, a new one emptied.</summary>
    Public Sub Group_Cancel()
        If _IsNew Then Group_AddNew() Else GUID_Group = _GUID_Group
    End Sub

    ''' <summary>Lets the user choose the place of the group.</summary>
    Public Sub SearchOrt()
        If Application Is Nothing Then Return
        Dim g = Auswahl(Me, "Ort der Gruppe", GetTable(Application, "SELECT GUID_Ort, Ortsbezeichnung FROM tblGeometrie WHERE COALESCE(Flag_Deleted, 0) = 0 ORDER BY Ortsbezeichnung"))
        If g Is Nothing Then Return
        _GUID_Ort = g.ToString : _Dirty = True
        If Not _IsNew Then ExecSQL(Application, "UPDATE tblGruppen SET GUID_Ort = @p0 WHERE GUID_Group = @p1", _GUID_Ort, _GUID_Group)
        RaiseEvent GroupChanged()
    End Sub

    Public Sub ShowSpaltenkonfiguration()
        ctlGridBase.ColumnDialog(gridDaten, Me)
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

    Public Sub CloseCombos()
        _Eingabe.CloseCombos()
    End Sub

    Public Sub RefreshDesign()
        _Eingabe.RefreshDesign()
    End Sub

    Public Sub AdditionalFields_RefreshDesign()
        RefreshDesign()
    End Sub

    Public Sub Daten_Details_RefreshDesign()
        RefreshDesign()
    End Sub

    Public Sub SetFocusEx(SelectFirst As Boolean)
        If SelectFirst Then txtBezeichnung.Focus() Else Focus()
    End Sub

End Class

End Namespace
