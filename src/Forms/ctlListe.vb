' Module control of the main window: the observation list (tblDaten with species, place and observer)
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

''' <summary>
''' Observation list of the main window. The filter state (_Modus, _Value, _OrderBy plus the base
''' FilterText) is turned into SQL by clsBeobachtungenList in LoadList, WhereClause and FilterItems,
''' so all three see the same filter. Commands from the context menu are passed on as events, and
''' the window hosting the list acts on them.
''' </summary>
Public Class ctlListe
    Inherits ctlGridBase

    ''' <summary>
    ''' Only stored and reported through DetailModeChanged; nothing in the list lays itself out by
    ''' this value.
    ''' </summary>
    Public Enum eDetailMode
        DetailbereichRechts
        DetailbereichLinks
        DetailbereichBottom
    End Enum

    Public Event AddToEtikettendruck(GUIDs_Daten As List(Of String))
    Public Event CloseWaitBar()
    Public Event DBFFileLoaded()
    Public Event DetailModeChanged()
    Public Event IsShowPropertiesChanged()
    Public Event ListLoaded(Title As String, BackCommand As String)
    Public Event RunUserCode(Prozedur As String)
    Public Event SearchBeobachtungen(GUID_Orte As String)
    Public Event SelectionChanged()
    Public Event SetDescription(Description As String)
    Public Event ShowAddIn(GUID_Daten As String, ID_AddIn As Integer)
    Public Event ShowEingabe(GUID_Daten As String)
    Public Event ShowGroup(GUID_Group As String)
    Public Event ShowInMap(GUID_Daten As String, GUID_Ort As String)
    Public Event ShowInMapView(ItemsKey As String)
    Public Event ShowInOverViewMap(Beobachtungen As List(Of clsBeobachtungData))
    Public Event ShowMasterDataSQL()
    Public Event ShowOrt(GUID_Ort As String)
    Public Event ShowWaitBar(InfoText As String)
    Public Event SplitterMoved()
    Public Event VisibleFieldsChanged()

    ''' <summary>
    ''' Created on first use by the List property, with the Application set at that moment.
    ''' </summary>
    Private _List As clsBeobachtungenList
    ''' <summary>
    ''' Together with _Value and _OrderBy this is the filter state; SetFilter puts the old triple
    ''' back when a new filter fails to load.
    ''' </summary>
    Private _Modus As clsBeobachtungenList.eFilterModus = clsBeobachtungenList.eFilterModus.None
    Private _Value As String = ""
    Private _OrderBy As String = ""
    ''' <summary>
    ''' Count of all observations matching the filter, not limited by MaxListCount; TrefferText sets
    ''' it against the rows shown.
    ''' </summary>
    Private _NumAll As Integer
    Private WithEvents _Menu As New ContextMenuStrip

    ''' <summary>
    ''' These four flags are passed to UserWhereClause, so they take effect only with the next load.
    ''' </summary>
    Public Property NoFalse As Boolean = True
    Public Property NoIntern As Boolean = True
    Public Property OnlyProtected As Boolean
    Public Property DisableUserSQL As Boolean
    ''' <summary>
    ''' Cleared by every successful LoadList.
    ''' </summary>
    Public Property MustReload As Boolean
    Private _DetailMode As eDetailMode = eDetailMode.DetailbereichRechts

    ''' <summary>Side of the detail area (kept for the ribbon; the list shows no detail pane).</summary>
    Public Property DetailMode As eDetailMode
        Get
            Return _DetailMode
        End Get
        Set(value As eDetailMode)
            _DetailMode = value
            RaiseEvent DetailModeChanged()
        End Set
    End Property
    ' Switches of the detail panes: the list itself shows no detail pane, the flags are kept for the ribbon.
    Private _IsShowAdditionalFields As Boolean
    Private _IsShowDetails As Boolean

    ''' <summary>Additional input fields shown; a change raises VisibleFieldsChanged.</summary>
    Public Property IsShowAdditionalFields As Boolean
        Get
            Return _IsShowAdditionalFields
        End Get
        Set(value As Boolean)
            _IsShowAdditionalFields = value
            RaiseEvent VisibleFieldsChanged()
        End Set
    End Property

    ''' <summary>Details shown; a change raises IsShowPropertiesChanged.</summary>
    Public Property IsShowDetails As Boolean
        Get
            Return _IsShowDetails
        End Get
        Set(value As Boolean)
            _IsShowDetails = value
            RaiseEvent IsShowPropertiesChanged()
        End Set
    End Property
    Public Property IsShowGeographischeElemente As Boolean
    Public Property IsShowMap As Boolean
    Public Property IsShowFiles As Boolean
    Public Property IsShowKorrekturElemente As Boolean
    Public Property IsShowInfoArt As Boolean
    Public Property IsShowInfoBeobachtung As Boolean
    Public Property IsShowInfoWetter As Boolean

    ''' <summary>
    ''' The Tag letters set here are the keys that _Menu_ItemClicked switches on, so a new entry
    ''' needs a matching Case there.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Grid.MultiSelect = True
        Grid.ContextMenuStrip = _Menu
        _Menu.Items.Add("Beobachtung öffnen").Tag = "E"
        _Menu.Items.Add("Gruppe öffnen").Tag = "G"
        _Menu.Items.Add("Ort öffnen").Tag = "O"
        _Menu.Items.Add("In Karte zeigen").Tag = "K"
        _Menu.Items.Add("Orte in Webkarte zeigen").Tag = "W"
        _Menu.Items.Add("In Übersichtskarte zeigen").Tag = "U"
        _Menu.Items.Add("Zum Etikettendruck").Tag = "D"
        _Menu.Items.Add("Beobachtungen an diesen Orten suchen").Tag = "S"
        _Menu.Items.Add("Benutzercode ausführen...").Tag = "C"
        _Menu.Items.Add("SQL-Editor...").Tag = "Q"
    End Sub

    ''' <summary>Text of the current filter; kept in the settings, so the list opens with it next time.</summary>
    Public Shadows Property FilterText As String
        Get
            Return MyBase.FilterText
        End Get
        Set(value As String)
            MyBase.FilterText = value
            ' Without an Application only the base filter text changes and nothing is written to
            ' the settings.
            Application?.NetObjects.Registry.Save34uFormSetting(Application.Version.AppTitle, "UserControls.Beobachtungen_List", "FilterText", value)
        End Set
    End Property

    Public Property CanShowFilterBar As Boolean
        Get
            Return IsShowFilterBar
        End Get
        Set(value As Boolean)
            IsShowFilterBar = value
        End Set
    End Property

    Public ReadOnly Property HasFilterBarValues As Boolean
        Get
            Return HasFilterBarFilters
        End Get
    End Property

    Public ReadOnly Property FilterModus As clsBeobachtungenList.eFilterModus
        Get
            Return _Modus
        End Get
    End Property

    Private ReadOnly Property List As clsBeobachtungenList
        Get
            If _List Is Nothing Then _List = New clsBeobachtungenList(Application)
            Return _List
        End Get
    End Property

    Private Function UserWhere() As String
        ' A Nothing clause becomes an empty string, so the SQL builders always receive a string.
        Return If(Application.User.UserWhereClause(DisableUserSQL, OnlyProtected, NoIntern, NoFalse, Application.System.Bundesland), "")
    End Function

    ''' <summary>Sets the filter and reloads the list. False (previous filter kept) when the query fails.</summary>
    Public Function SetFilter(Modus As clsBeobachtungenList.eFilterModus, Value As String, OrderBy As String, FeatureListWhere As String, Optional NoMessage As Boolean = False) As Boolean
        ' Snapshot of the filter triple; if the new filter fails, it is restored and loaded again
        ' with errors suppressed, so the grid goes back to the previous rows and the caller gets
        ' False.
        Dim old = (_Modus, _Value, _OrderBy)
        _Modus = Modus : _Value = If(Value, "") : _OrderBy = If(OrderBy, "")
        If LoadList(True, NoMessage) Then Return True
        _Modus = old.Item1 : _Value = old.Item2 : _OrderBy = old.Item3
        ' This reload passes ShowError False and NoMessage True, so a second failure shows no
        ' second dialog.
        LoadList(False, True)
        Return False
    End Function

    Public Sub RefreshList()
        ' Shows the wait bar and makes up to five attempts without keeping the selection.
        RefreshList(True, 5, False)
    End Sub

    ''' <summary>Reloads the rows (ShowWait: raise ShowWaitBar; Retries: attempts while the database is busy).</summary>
    Public Sub RefreshList(ShowWait As Boolean, Retries As Integer, KeepSelection As Boolean)
        ' The key is read before the reload replaces the rows; afterwards the rows whose
        ' GUID_Daten equals it are selected again.
        Dim sel = If(KeepSelection, SelectedValues("GUID_Daten"), Nothing)
        If ShowWait Then RaiseEvent ShowWaitBar("Liste wird geladen... Bitte warten...")
        Try
            ' At least one attempt is made, even for Retries 0 or less. Only the last attempt may
            ' show an error. With Retries 5, attempts 1 to 4 fail silently and the fifth shows the
            ' dialog. Each failed attempt is followed by a 200 ms pause.
            For i = 1 To Math.Max(1, Retries)
                If LoadList(i = Math.Max(1, Retries), False) Then Exit For
                Threading.Thread.Sleep(200)
            Next
        Finally
            ' Inside Finally, so the wait bar closes even if an exception leaves the loop.
            If ShowWait Then RaiseEvent CloseWaitBar()
        End Try
        If sel IsNot Nothing Then
            For Each r As DataGridViewRow In Grid.Rows
                r.Selected = CStr(r.Cells("GUID_Daten").Value) = CStr(sel)
            Next
        End If
    End Sub

    Private Function LoadList(ShowError As Boolean, NoMessage As Boolean) As Boolean
        If Application Is Nothing Then Return False
        Try
            ' The filter is rebuilt from the current state first, so List.Args matches both the
            ' page query and the count query.
            List.BuildFilter(_Modus, _Value, _OrderBy, FilterText)
            ' The shown rows are capped by MaxListCount; the count below uses the same user clause
            ' and arguments without the cap.
            Dim dt = Query(List.SelectSQL(UserWhere, MaxListCount), List.Args.ToArray)
            _NumAll = CInt(GetValue(Application, List.CountSQL(UserWhere), List.Args.ToArray))
            ShowData(dt)
            ' WhereClause builds the filter once more to show it with the values written in.
            SQLFilterLabel.Text = WhereClause
            MustReload = False
            ' the recycle bin is left by the header's back button
            RaiseEvent ListLoaded("Beobachtungen", If(List.Papierkorb, "closepapierkorb", ""))
            RaiseEvent SetDescription(TrefferText)
            ' Raised after every load, because the previous selection is gone.
            RaiseEvent SelectionChanged()
            Return True
        Catch ex As Exception
            ' Either way the caller gets False; RefreshList relies on this to retry.
            If ShowError AndAlso Not NoMessage Then
                Application.ShowTaskDialog(Me, "Beobachtungen", "Die Liste konnte nicht geladen werden.", Microsoft.Samples.TaskDialogIcon.Warning, ex.Message)
            End If
            Return False
        End Try
    End Function

    ''' <summary>Shows the tables of the database with their row counts (back command "showdata").</summary>
    Public Sub ShowTables()
        ' Replaces the observation rows with one row per table, so SelectedListItems returns
        ' Nothing while this view is shown.
        Dim dt As New DataTable
        dt.Columns.Add("Tabelle") : dt.Columns.Add("Datensätze", GetType(Integer))
        For Each t In {"tblDaten", "tblArten", "tblGeometrie", "tblBeobachter", "tblRegionen"}
            Try
                ' A table that cannot be counted gets an empty count instead of stopping the whole
                ' list.
                dt.Rows.Add(t, CInt(GetValue(Application, "SELECT COUNT(*) FROM " & t)))
            Catch ex As Exception
                dt.Rows.Add(t, DBNull.Value)
            End Try
        Next
        ShowData(dt)
        ' The back command "showdata" lets the header lead back from this view.
        RaiseEvent ListLoaded("Tabellen", "showdata")
    End Sub

    ''' <summary>WHERE clause of the list with the values written in (for exports and the status bar).</summary>
    Public ReadOnly Property WhereClause As String
        Get
            If Application Is Nothing Then Return ""
            List.BuildFilter(_Modus, _Value, _OrderBy, FilterText)
            Dim w = List.WhereClause(UserWhere)
            ' Parameters are replaced from the highest index down, so "@p1" does not eat the start
            ' of "@p10". Replacing upward would turn "@p10" into the first value followed by "0".
            ' Single quotes inside a value are doubled to keep the literal intact.
            For i = List.Args.Count - 1 To 0 Step -1
                w = w.Replace("@p" & i, "'" & CStr(List.Args(i)).Replace("'", "''") & "'")
            Next
            Return w
        End Get
    End Property

    Public ReadOnly Property NumRecordsAll As Integer
        Get
            Return _NumAll
        End Get
    End Property

    Public ReadOnly Property TrefferText As String
        Get
            ' Uses the group separator of the current culture; for example 1234 shown of 56789
            ' gives "1,234 von 56,789 Beobachtungen" in English formatting.
            Return NumFilteredRows.ToString("#,##0") & " von " & _NumAll.ToString("#,##0") & " Beobachtungen"
        End Get
    End Property

    Public ReadOnly Property FilterDescription As String
        Get
            ' Names only the mode, not the value filtered on.
            Return If(_Modus = clsBeobachtungenList.eFilterModus.None, "Kein Filter", "Filter: " & _Modus.ToString)
        End Get
    End Property

    ''' <summary>All observations of the current filter (not limited by MaxListCount).</summary>
    Public ReadOnly Property FilterItems As List(Of clsBeobachtungData)
        Get
            Dim l As New List(Of clsBeobachtungData)
            If Application Is Nothing Then Return l
            List.BuildFilter(_Modus, _Value, _OrderBy, FilterText)
            ' KeysSQL has no MaxListCount cap, so this can return more items than the grid shows.
            For Each r As DataRow In GetTable(Application, List.KeysSQL(UserWhere), List.Args.ToArray).Rows
                l.Add(New clsBeobachtungData(CStr(r("GUID_Daten")), CInt(r("ID_Daten"))))
            Next
            Return l
        End Get
    End Property

    ''' <summary>GUIDs of all observations of the current filter.</summary>
    Public ReadOnly Property FilterItems_List As List(Of String)
        Get
            ' Each item is turned into text with ToString, which DeleteSelected also uses as the
            ' GUID in its SQL.
            Return FilterItems.Select(Function(b) b.ToString).ToList
        End Get
    End Property

    ''' <summary>The selected observations; Nothing when none is selected.</summary>
    Public ReadOnly Property SelectedListItems As List(Of clsBeobachtungData)
        Get
            Dim rows = SelectedRows()
            ' Nothing also covers a grid showing something other than observations, such as the
            ' table counts of ShowTables.
            If rows.Count = 0 OrElse Not rows(0).Table.Columns.Contains("GUID_Daten") Then Return Nothing
            Return rows.Select(Function(r) New clsBeobachtungData(CStr(r("GUID_Daten")), CInt(r("ID_Daten")))).ToList
        End Get
    End Property

    Public Function AdditionalFields_Store() As Boolean
        ' Always True, so callers that store before leaving never stop here.
        Return True ' the list edits no additional fields
    End Function

    Public Sub AdditionalFields_RefreshDesign()
        RefreshDesign()
    End Sub

    Public Sub Daten_Details_RefreshDesign()
        RefreshDesign()
    End Sub

    Public Sub RefreshDesign()
        ' Fits the columns only to the rows currently visible.
        Grid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.DisplayedCells)
    End Sub

    Public Sub RefreshWindow()
        Grid.Refresh()
    End Sub

    Public Sub RemoveFilter()
        ' Clears mode, value and order; the base FilterText is not touched here.
        SetFilter(clsBeobachtungenList.eFilterModus.None, "", "", "", False)
    End Sub

    Public Sub EditSelected()
        ' Same path as a double click: the first selected observation opens in the input form.
        OnGridDoubleClick()
    End Sub

    ''' <summary>Moves the selected observations to the recycle bin (Flag_Deleted = 1) after asking.</summary>
    Public Sub DeleteSelected()
        Dim items = SelectedListItems
        ' Returns before asking when nothing is selected; the question states how many rows are
        ' affected.
        If items Is Nothing OrElse Not Frage(Me, items.Count.ToString & " Beobachtung(en) löschen?", Application) Then Return
        For Each b In items
            ' A soft delete: each row is updated on its own and stays in the table, flagged for
            ' the recycle bin.
            ExecSQL(Application, "UPDATE tblDaten SET Flag_Deleted = 1 WHERE GUID_Daten = @p0", b.ToString)
        Next
        ' Reloads once and without the wait bar.
        RefreshList(False, 1, False)
    End Sub

    Private Sub ResetFlag(Column As String)
        ' Clears the flag on every observation in the table, not only on the filtered ones; the
        ' column name is concatenated into the SQL, so only the fixed names below are passed.
        ExecSQL(Application, "UPDATE tblDaten SET " & Column & " = 0 WHERE " & Column & " <> 0")
        ' Keeps the selection, because the rows themselves stay in the list.
        RefreshList(False, 1, True)
    End Sub

    Public Sub DeleteAllBookmarks()
        ResetFlag("Flag_Lesezeichen")
    End Sub

    Public Sub ResetExportMarkierung()
        ResetFlag("Flag_Export")
    End Sub

    Public Sub ResetFilterMarkierung()
        ' Empties the whole filter table of the database, then reloads keeping the selection.
        ExecSQL(Application, "DELETE FROM " & Application.Database.FilterTable)
        RefreshList(False, 1, True)
    End Sub

    Private ReadOnly Property SchemaFile As String
        Get
            ' One file per Windows user profile, shared by every database opened.
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "MultiBaseCS", "Liste.schema")
        End Get
    End Property

    ''' <summary>Stores the column layout (name, visible, width) of the list.</summary>
    Public Sub SaveSchema()
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(SchemaFile))
        ' One line per column in the form "Name;Visible;Width", for example "Art;True;120".
        IO.File.WriteAllLines(SchemaFile, Grid.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Name & ";" & c.Visible.ToString & ";" & c.Width.ToString))
    End Sub

    Public Sub LoadSchema()
        If Not IO.File.Exists(SchemaFile) Then Return
        For Each l In IO.File.ReadAllLines(SchemaFile)
            Dim p = l.Split(";"c)
            ' Lines that do not split into three parts, and columns the current grid lacks, are
            ' skipped, so a layout saved for other columns applies only where the names match.
            If p.Length = 3 AndAlso Grid.Columns.Contains(p(0)) Then
                Grid.Columns(p(0)).Visible = CBool(p(1)) : Grid.Columns(p(0)).Width = CInt(p(2))
            End If
        Next
    End Sub

    Public Sub DeleteSchema()
        ' After this, LoadSchema leaves the grid as it is.
        If IO.File.Exists(SchemaFile) Then IO.File.Delete(SchemaFile)
    End Sub

    ''' <summary>The key columns stay hidden, also when the grid makes its columns only once it is shown (the first load).</summary>
    Private Sub Grid_ColumnAdded(sender As Object, e As DataGridViewColumnEventArgs) Handles Grid.ColumnAdded
        ' Runs for each column as it is created, so the keys are hidden whichever query filled the
        ' grid.
        If {"GUID_Daten", "ID_Art", "GUID_Ort", "GUID_Group", "ID_AddIn"}.Contains(e.Column.Name) Then e.Column.Visible = False
    End Sub

    Protected Overrides Sub OnGridSelectionChanged()
        RaiseEvent SelectionChanged()
    End Sub

    Protected Overrides Sub OnGridDoubleClick()
        ' Nothing happens when no row is selected or the grid has no GUID_Daten column.
        Dim g = SelectedValues("GUID_Daten")
        If g IsNot Nothing Then RaiseEvent ShowEingabe(CStr(g))
    End Sub

    Private Sub _Menu_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles _Menu.ItemClicked
        ' the SQL editor of the master data needs no selected row
        If CStr(e.ClickedItem.Tag) = "Q" Then RaiseEvent ShowMasterDataSQL() : Return
        ' CStr(Nothing) stays Nothing, so every other command needs a selected row.
        Dim g = CStr(SelectedValues("GUID_Daten"))
        If g Is Nothing Then Return
        Select Case CStr(e.ClickedItem.Tag)
            Case "E" : RaiseEvent ShowEingabe(g)
            ' Only raised when the selected observation belongs to a group.
            Case "G" : If SelectedValues("GUID_Group") IsNot Nothing Then RaiseEvent ShowGroup(CStr(SelectedValues("GUID_Group")))
            Case "O" : If SelectedValues("GUID_Ort") IsNot Nothing Then RaiseEvent ShowOrt(CStr(SelectedValues("GUID_Ort")))
            Case "K" : RaiseEvent ShowInMap(g, CStr(SelectedValues("GUID_Ort")))
            Case "U" : RaiseEvent ShowInOverViewMap(SelectedListItems)
            Case "W"
                Const key = "Liste"
                Application.NetObjects.ListOfItems.ClearItems(key)
                ' The places of all selected rows arrive joined by "|"; empty parts are dropped
                ' and duplicates removed, so each place is added to the shared item list once.
                For Each o In SelectedValues("GUID_Ort", "|", False).Split("|"c).Where(Function(x) x <> "").Distinct
                    Application.NetObjects.ListOfItems.AddItem(key, o)
                Next
                ' The map view reads its places from the shared item list under this key.
                RaiseEvent ShowInMapView(key)
            Case "D" : RaiseEvent AddToEtikettendruck(SelectedListItems.Select(Function(b) b.ToString).ToList)
            ' Passes the joined string unchanged, separators included.
            Case "S" : RaiseEvent SearchBeobachtungen(SelectedValues("GUID_Ort", "|", False))
            Case "C"
                Using f As New frmInputItem With {.Title = "Benutzercode", .HeaderText = "Benutzercode ausführen", .Caption = "Name der Prozedur:"}
                    ' The check trims the name, but the name is raised untrimmed.
                    If f.ShowDialog(Me) = DialogResult.OK AndAlso CStr(f.SelectedTag).Trim <> "" Then RaiseEvent RunUserCode(CStr(f.SelectedTag))
                End Using
        End Select
    End Sub

End Class

End Namespace
