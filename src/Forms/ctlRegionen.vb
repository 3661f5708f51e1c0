' Module control of the main window: regions (tblRegionen)
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

Public Class ctlRegionen
    Inherits ctlGridBase

    Public Event CloseWaitBar()
    Public Event IsShowDetailsChanged()
    Public Event SearchBeobachtungen(GUID_Orte As String)
    Public Event SelectionChanged()
    Public Event ShowWaitBar(Caption As String)

    Private WithEvents _Menu As New ContextMenuStrip

    Public Sub New()
        MyBase.New()
        Grid.ContextMenuStrip = _Menu
        _Menu.Items.Add("Beobachtungen in dieser Region suchen")
    End Sub

    ''' <summary>Loads the regions (ShowDeleted: also those marked deleted).</summary>
    Public Sub Init_Tree(ShowDeleted As Boolean)
        If Application Is Nothing Then Return
        RaiseEvent ShowWaitBar("Regionen werden geladen...")
        Try
            ' The value 1 for ShowDeleted makes "@p0 = 1" true for every row; 0 leaves only rows
            ' whose Flag_Deleted is 0 or NULL. Rows come sorted by type first and then by name.
            ShowData(Query("SELECT GUID_Region, Region, ID_Regiontyp FROM tblRegionen WHERE @p0 = 1 OR COALESCE(Flag_Deleted, 0) = 0 ORDER BY ID_Regiontyp, Region", If(ShowDeleted, 1, 0)))
            ' The key stays in the bound data for SelectedValues but is never shown.
            Grid.Columns("GUID_Region").Visible = False
        Finally
            RaiseEvent CloseWaitBar()
        End Try
    End Sub

    Public ReadOnly Property List_NumFilteredRows As Integer
        Get
            Return NumFilteredRows
        End Get
    End Property

    Public ReadOnly Property List_NumSelected As Integer
        Get
            Return NumSelected
        End Get
    End Property

    ''' <summary>
    ''' The setter raises IsShowDetailsChanged on every assignment, even when the value does not
    ''' change.
    ''' </summary>
    Public Property IsShowDetails As Boolean
        Get
            Return _IsShowDetails
        End Get
        Set(value As Boolean)
            _IsShowDetails = value
            RaiseEvent IsShowDetailsChanged()
        End Set
    End Property
    Private _IsShowDetails As Boolean

    Public Sub RefreshList()
        ' A refresh always hides regions marked deleted, even if they were shown before.
        Init_Tree(False)
    End Sub

    ''' <summary>Creates a region with a name asked from the user.</summary>
    Public Sub AddNew()
        Dim name = InputBox("Name der neuen Region:", "Regionen")
        ' InputBox gives an empty string on Cancel, so Cancel and a blank name both end here.
        If name.Trim = "" Then Return
        ' A new region gets a fresh key, type 0 and is not marked deleted. The name is stored
        ' trimmed.
        ExecSQL(Application, "INSERT INTO tblRegionen (GUID_Region, Region, ID_Regiontyp, Flag_Deleted) VALUES (@p0, @p1, 0, 0)", NewGUID(), name.Trim)
        RefreshList()
    End Sub

    Public Sub EditSelected()
        Dim g = SelectedValues("GUID_Region")
        If g Is Nothing Then Return
        Dim name = InputBox("Name der Region:", "Regionen", CStr(SelectedValues("Region")))
        If name.Trim = "" Then Return
        ExecSQL(Application, "UPDATE tblRegionen SET Region = @p0 WHERE GUID_Region = @p1", name.Trim, g)
        RefreshList()
    End Sub

    ''' <summary>Marks the selected region as deleted after asking.</summary>
    Public Sub DeleteSelected()
        Dim g = SelectedValues("GUID_Region")
        ' OrElse skips the question when no region is selected.
        If g Is Nothing OrElse Not Frage(Me, "Region «" & CStr(SelectedValues("Region")) & "» löschen?", Application) Then Return
        ' The row stays in tblRegionen; only its flag is set, so the next load leaves it out.
        ExecSQL(Application, "UPDATE tblRegionen SET Flag_Deleted = 1 WHERE GUID_Region = @p0", g)
        RefreshList()
    End Sub

    ''' <summary>Shows the filter bar with a text asked from the user.</summary>
    Public Sub Search()
        Dim s = InputBox("Region suchen:", "Regionen")
        ' Cancel gives an empty string and shows no filter bar; any other input becomes the filter
        ' text.
        If s = "" Then Return
        IsShowFilterBar = True
        FilterBox.Text = s
    End Sub

    ''' <summary>The key column stays hidden also when the grid builds its columns again (first showing).</summary>
    Private Sub Grid_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles Grid.DataBindingComplete
        If Grid.Columns.Contains("GUID_Region") Then Grid.Columns("GUID_Region").Visible = False
    End Sub

    Protected Overrides Sub OnGridSelectionChanged()
        ' Passes the base grid's selection change on to listeners of this control.
        RaiseEvent SelectionChanged()
    End Sub

    ''' <summary>Searches the observations at the places of the selected region.</summary>
    Private Sub _Menu_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles _Menu.ItemClicked
        Dim g = SelectedValues("GUID_Region")
        If g Is Nothing Then Return
        ' Takes the places whose tblGeometrie row points to this region. Select runs lazily over
        ' rows that are already loaded.
        Dim orte = GetTable(Application, "SELECT GUID_Ort FROM tblGeometrie WHERE GUID_Region = @p0", g).Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)
        ' With places "A" and "B" the event gets "A|B". A region without places raises nothing.
        If orte.Any Then RaiseEvent SearchBeobachtungen(String.Join("|", orte))
    End Sub

End Class

End Namespace
