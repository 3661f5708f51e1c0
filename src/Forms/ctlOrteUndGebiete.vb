' Module control of the main window: places and areas (tblGeometrie) with filters
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

''' <summary>
''' Lists the places of tblGeometrie that are not marked as deleted, narrowed by a free SQL
''' condition and by place type and geometry type, and reports selection, double click and menu
''' choices to the host window only through its events.
''' </summary>
Public Class ctlOrteUndGebiete
    Inherits ctlGridBase

    Public Event CloseWaitBar()
    Public Event DatasetChanged()
    Public Event DisplayTypeChanged()
    Public Event OrtSelected(GUID_Ort As String)
    Public Event RefreshButtons()
    Public Event SearchBeobachtungen(GUID_Orte As String)
    Public Event SelectionChanged()
    Public Event ShowInMapView(ItemsKey As String, LayerCaption As String)
    Public Event ShowWaitBar(Caption As String)

    Private _DisplayType As eOrteDisplayType = eOrteDisplayType.List
    Private _ID_Ortstyp As Integer
    Private _ID_Geometrietyp As Integer
    ''' <summary>
    ''' Context menu of the grid; its items are told apart by their Tag in _Menu_ItemClicked.
    ''' </summary>
    Private WithEvents _Menu As New ContextMenuStrip

    ' Only the list is shown (every display type); the switches of detail panes and folders are kept for the ribbon.
    ''' <summary>A beaver territory map needs a selected place with a geometry.</summary>
    Public ReadOnly Property CanShowBiberrevierkarte As Boolean
        Get
            ' Application is checked before NetObjects is used; the geometry lookup runs on every
            ' read, so a place without a geometry keeps the map off.
            Return GUID_SelectedOrt <> "" AndAlso Application IsNot Nothing AndAlso
                Application.NetObjects.Functions.GetGeometryFromGUID_Ort(Application.Database, GUID_SelectedOrt) IsNot Nothing
        End Get
    End Property
    Public Property IsShowFiles As Boolean
    Public Property IsShowGeographischeElemente As Boolean
    Public Property IsShowKorrekturElemente As Boolean
    Public Property IsShowMap As Boolean
    Public Property IsShowOrtsdatenOrDetails As Boolean
    Public Property IsShowZusatzfelder As Boolean
    Public Property Tree_IsListShowFoldersTop As Boolean

    Public Sub New()
        MyBase.New()
        ' Multiple selection lets Ort_Delete and the menu act on several places at once, their
        ' GUIDs joined by "|".
        Grid.MultiSelect = True
        Grid.ContextMenuStrip = _Menu
        ' Tag "S" starts the observation search; any other tag, here "K", shows the places in the
        ' map.
        _Menu.Items.Add("Beobachtungen an diesen Orten suchen").Tag = "S"
        _Menu.Items.Add("In Webkarte zeigen").Tag = "K"
    End Sub

    ''' <summary>The main window sets the application once after creating the module; the places are loaded then.</summary>
    Public Overrides Property Application As clsApplication
        Get
            Return MyBase.Application
        End Get
        Set(value As clsApplication)
            ' The base is set first so LoadList sees the application; before this, LoadList
            ' returns False and loads nothing.
            MyBase.Application = value
            LoadList()
        End Set
    End Property

    Public ReadOnly Property Caption As String
        Get
            Return "Orte und Gebiete"
        End Get
    End Property

    Public Property DisplayType As eOrteDisplayType
        Get
            Return _DisplayType
        End Get
        Set(value As eOrteDisplayType)
            If _DisplayType = value Then Return
            _DisplayType = value
            RefreshList()
            RaiseEvent DisplayTypeChanged()
        End Set
    End Property

    Public Property List_Filter_ID_Ortstyp As Integer
        Get
            Return _ID_Ortstyp
        End Get
        Set(value As Integer)
            ' Unlike DisplayType, this reloads even when the value is unchanged; 0 removes the
            ' place type condition (see LoadList).
            _ID_Ortstyp = value
            RefreshList()
        End Set
    End Property

    Public Property List_Filter_ID_Geometrietyp As Integer
        Get
            Return _ID_Geometrietyp
        End Get
        Set(value As Integer)
            _ID_Geometrietyp = value
            RefreshList()
        End Set
    End Property

    Public ReadOnly Property HasFilter As Boolean
        Get
            ' True when any of the three conditions that LoadList adds is active; the Flag_Deleted
            ' condition is not counted.
            Return FilterText.Trim <> "" OrElse _ID_Ortstyp > 0 OrElse _ID_Geometrietyp > 0
        End Get
    End Property

    Public ReadOnly Property List_NumRows As Integer
        Get
            Return NumRows
        End Get
    End Property

    Public ReadOnly Property List_NumFilteredRows As Integer
        Get
            Return NumFilteredRows
        End Get
    End Property

    Public ReadOnly Property List_NumColumns As Integer
        Get
            Return NumColumns
        End Get
    End Property

    Public ReadOnly Property List_NumSelected As Integer
        Get
            Return NumSelected
        End Get
    End Property

    ''' <summary>GUID of the first selected place; setting it selects that row.</summary>
    Public Property GUID_SelectedOrt As String
        Get
            ' Nothing from SelectedValues becomes "", so callers test for "" to see that no place
            ' is selected.
            Return If(SelectedValues("GUID_Ort"), "").ToString
        End Get
        Set(value As String)
            For Each r As DataGridViewRow In Grid.Rows
                ' Each row is set, so rows of other places lose their selection and an unknown
                ' GUID leaves none selected; case is ignored.
                r.Selected = String.Equals(CStr(r.Cells("GUID_Ort").Value), value, StringComparison.OrdinalIgnoreCase)
            Next
        End Set
    End Property

    ''' <summary>Sets the SQL filter (WHERE expression on tblGeometrie) and reloads. False when it fails.</summary>
    Public Function SetFilter(Filter As String) As Boolean
        Dim old = FilterText
        FilterText = If(Filter, "")
        ' If the new filter fails, LoadList has already shown its warning; the old filter is put
        ' back and loaded so the grid matches FilterText again. Before Application is set LoadList
        ' fails too, so the filter is not kept.
        If LoadList() Then Return True
        FilterText = old
        LoadList()
        Return False
    End Function

    Public Sub RefreshList()
        LoadList()
    End Sub

    Public Sub RefreshTreeList()
        LoadList()
    End Sub

    Public Sub RefreshData()
        LoadList()
        RaiseEvent DatasetChanged()
    End Sub

    Private Function LoadList() As Boolean
        If Application Is Nothing Then Return False
        ' Deleted places are always left out; a NULL Flag_Deleted counts as not deleted.
        Dim w = "COALESCE(Flag_Deleted, 0) = 0"
        Dim f = FilterText.Trim
        ' A leading WHERE is cut off, e.g. "WHERE Ortsbezeichnung LIKE 'A%'" becomes
        ' "Ortsbezeichnung LIKE 'A%'", and the rest is put in brackets so an OR in it cannot
        ' escape the AND.
        If f.StartsWith("WHERE", StringComparison.OrdinalIgnoreCase) Then f = f.Substring(5).Trim
        If f <> "" Then w &= " AND (" & f & ")"
        ' A value of 0 turns its condition off: with ID_Ortstyp 3 and ID_Geometrietyp 0 only
        ' places of type 3 with any geometry type are listed.
        w &= " AND (@p0 = 0 OR ID_Ortstyp = @p0) AND (@p1 = 0 OR ID_Geometrietyp = @p1)"
        ' The early return above comes before this event, so the wait bar is only opened where
        ' Finally closes it again.
        RaiseEvent ShowWaitBar("Orte werden geladen...")
        Try
            ' _ID_Ortstyp and _ID_Geometrietyp are passed in this order as @p0 and @p1 of the
            ' condition built above.
            ShowData(Query("SELECT GUID_Ort, Ortsbezeichnung, ID_Ortstyp, ID_Geometrietyp, xWGS84, yWGS84, Bemerkung FROM tblGeometrie WHERE " & w &
                           " ORDER BY Ortsbezeichnung" & LimitClause(), _ID_Ortstyp, _ID_Geometrietyp))
            Grid.Columns("GUID_Ort").Visible = False
            ' The label shows the condition with the two numbers written in for reading; the query
            ' itself keeps the parameters.
            SQLFilterLabel.Text = "WHERE " & w.Replace("@p0", _ID_Ortstyp.ToString).Replace("@p1", _ID_Geometrietyp.ToString)
            RaiseEvent RefreshButtons()
            Return True
        Catch ex As Exception
            Application.ShowTaskDialog(Me, Caption, "Die Orte konnten nicht geladen werden.", Microsoft.Samples.TaskDialogIcon.Warning, ex.Message)
            Return False
        Finally
            RaiseEvent CloseWaitBar()
        End Try
    End Function

    ''' <summary>Creates a place with a name asked from the user and opens it for editing.</summary>
    Public Sub Ort_AddNew()
        ' InputBox gives "" on Cancel, so cancelling or entering a blank name creates nothing.
        Dim name = InputBox("Bezeichnung des neuen Ortes:", Caption)
        If name.Trim = "" Then Return
        Dim g = NewGUID()
        ' The row is inserted before the edit dialog opens, so frmEditOrt receives the GUID of a
        ' place that already exists in tblGeometrie.
        ExecSQL(Application, "INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung, Flag_Deleted) VALUES (@p0, @p1, 0)", g, name.Trim)
        EditOrt(g)
    End Sub

    Public Sub Ort_Edit()
        If GUID_SelectedOrt <> "" Then EditOrt(GUID_SelectedOrt)
    End Sub

    Private Sub EditOrt(g As String)
        Using f As New frmEditOrt(Application, g)
            f.ShowDialog(Me)
        End Using
        ' The reload rebuilds the grid rows, so the place is selected again afterwards by its
        ' GUID.
        RefreshData()
        GUID_SelectedOrt = g
    End Sub

    ''' <summary>Marks the selected places as deleted after asking.</summary>
    Public Sub Ort_Delete()
        Dim guids = SelectedValues("GUID_Ort", "|", False)
        If guids = "" OrElse Not Frage(Me, "Ausgewählte Orte löschen?", Application) Then Return
        ' Places are only marked deleted, one UPDATE per selected GUID; LoadList then leaves them
        ' out.
        For Each g In guids.Split("|"c)
            ExecSQL(Application, "UPDATE tblGeometrie SET Flag_Deleted = 1 WHERE GUID_Ort = @p0", g)
        Next
        RefreshData()
    End Sub

    ''' <summary>Shows the filter bar with a text asked from the user.</summary>
    Public Sub SearchOrt()
        Dim s = InputBox("Ort suchen:", Caption)
        If s = "" Then Return
        IsShowFilterBar = True
        FilterBox.Text = s
    End Sub

    Public Sub ResetFilter()
        ' The fields are cleared directly because each property setter would reload on its own;
        ' SetFilter then loads once.
        _ID_Ortstyp = 0 : _ID_Geometrietyp = 0
        SetFilter("")
    End Sub

    ''' <summary>The key column stays hidden also when the grid builds its columns again (first showing).</summary>
    Private Sub Grid_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles Grid.DataBindingComplete
        If Grid.Columns.Contains("GUID_Ort") Then Grid.Columns("GUID_Ort").Visible = False
    End Sub

    Protected Overrides Sub OnGridSelectionChanged()
        RaiseEvent SelectionChanged()
    End Sub

    Protected Overrides Sub OnGridDoubleClick()
        If GUID_SelectedOrt <> "" Then RaiseEvent OrtSelected(GUID_SelectedOrt)
    End Sub

    Private Sub _Menu_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles _Menu.ItemClicked
        Dim guids = SelectedValues("GUID_Ort", "|", False)
        If guids = "" Then Return
        If CStr(e.ClickedItem.Tag) = "S" Then RaiseEvent SearchBeobachtungen(guids) : Return
        Const key = "OrteUndGebiete"
        ' The list under this key is emptied first so only the places now selected are handed
        ' over; ShowInMapView passes the same key for the handler to read.
        Application.NetObjects.ListOfItems.ClearItems(key)
        For Each g In guids.Split("|"c)
            Application.NetObjects.ListOfItems.AddItem(key, g)
        Next
        RaiseEvent ShowInMapView(key, Caption)
    End Sub

End Class

End Namespace
