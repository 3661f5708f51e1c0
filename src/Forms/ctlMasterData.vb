' Module control of the main window: master data (species, observers, places, regions, species groups)
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

''' <summary>
''' Shows one master-data table in an editable grid and lets the user search, edit, delete, import
''' and export its rows. SetType looks the chosen type up in the Tabellen map, parses the entry into
''' _Data, and takes the species category from Kategorien. RefreshGrid then builds a WHERE clause
''' from the category, the type's extra clause and the user's filter, and loads the rows. Edits,
''' deletions, visibility changes and XML imports first change the shown DataTable; StoreChanges
''' then writes every pending change with DELETE, INSERT or UPDATE and reloads. The rest of the
''' program hears about selections, stored items and searches through the raised events, for example
''' a tblDaten WHERE fragment passed with SearchBeobachtungen.
''' </summary>
Public Class ctlMasterData
    Inherits ctlGridBase

    ''' <summary>
    ''' The back command is "masterdata:spezielleartengruppen" when the type clause refers to
    ''' tblSpezielleArtengruppenArten, otherwise "".
    ''' </summary>
    Public Event DataSetChanged(BackCommand As String)
    ''' <summary>
    ''' Raised by the «Ausführen» button with the trimmed editor text, always with
    ''' eTableTypes.Beobachtungen as the table type.
    ''' </summary>
    Public Event ExecuteSQLStatement(SQLStatement As String, ID_TableType As Integer)
    Public Event FilterChanged()
    ''' <summary>
    ''' A GUID key arrives as text with IDItem 0, and a numeric key as "" with its integer,
    ''' depending on whether the key column name starts with "GUID_".
    ''' </summary>
    Public Event ItemChanged(GUIDItem As String, IDItem As Integer)
    Public Event ItemDeleted(GUIDItem As String, IDItem As Integer)
    ''' <summary>
    ''' The clause is a fragment on tblDaten in which each key is quoted and its single quotes are
    ''' doubled.
    ''' </summary>
    Public Event SearchBeobachtungen(WhereClause As String)
    Public Event SearchFiles(GUIDs_Import As List(Of String))
    Public Event SelectionChanged()
    Public Event ShowArtensteckbrief(ID_Art As Integer)
    Public Event ShowInArtenbaum(ID_Art As Integer)
    Public Event ShowInMapView(IDs_GeographicItems As List(Of String))

    ''' <summary>The master-data table shown: name, table, key column (first column of the SELECT) and the tblDaten column it links.</summary>
    Public Class clsMasterDataInfo
        ''' <summary>
        ''' The display name; it is "" for the placeholder that Data returns when no table is
        ''' chosen.
        ''' </summary>
        Public Property MasterDataNameEx As String
        Public Property TableName As String
        ''' <summary>
        ''' Holds the first entry of Columns, taken up to the first comma: "ID_Art" for cArt.
        ''' </summary>
        Public Property KeyColumn As String
        Public Property Columns As String
        ''' <summary>
        ''' May be "", in which case the "Beobachtungen suchen" menu item does nothing. Its value is
        ''' taken as written in the map and is not derived from KeyColumn.
        ''' </summary>
        Public Property DatenColumn As String
    End Class

    ''' <summary>
    ''' Starts as Art, but _Data stays Nothing until SetType runs, so nothing is shown before then.
    ''' </summary>
    Private _Type As eMasterData = eMasterData.Art
    ''' <summary>
    ''' Nothing means the current type has no table. IsGridVisible, CanEditData, the XML properties
    ''' and the menu handler all test this field.
    ''' </summary>
    Private _Data As clsMasterDataInfo
    ''' <summary>
    ''' Never Nothing, because SetType turns Nothing into "". When not blank it is ANDed into the
    ''' WHERE clause.
    ''' </summary>
    Private _TypeWhere As String = ""
    Private _ID_Kategorie As Integer
    Private WithEvents _Menu As New ContextMenuStrip
    ' The SQL editor (eMasterData.SQLEditor from the list, CustomSql from the navigation bar): a WHERE clause on the observations, sent to the list with «Ausführen».
    Private _SQLText As New TextBox With {.Dock = DockStyle.Top, .Multiline = True, .Height = 80, .Visible = False}
    ''' <summary>
    ''' Shown and hidden together with _SQLText by SetType.
    ''' </summary>
    Private WithEvents _SQLRun As New Button With {.Dock = DockStyle.Top, .Text = "Ausführen", .Visible = False}

    Public Property IsContextMenuEnabled As Boolean = True
    Public Property IsShowArtenAsTree As Boolean ' no tree: the species are always listed
    ''' <summary>True when the table shown has a Flag_Visible column.</summary>
    Public ReadOnly Property HasVisibleFlag As Boolean
        Get
            ' Tests the loaded table rather than the type, so the result follows whatever columns
            ' the last SELECT returned.
            Return ShownTable IsNot Nothing AndAlso ShownTable.Columns.Contains("Flag_Visible")
        End Get
    End Property
    Public ReadOnly Property IsMaxListCountSupported As Boolean = True
    Public ReadOnly Property MaxRowsFilterBar As Integer = 100000

    Public Sub New()
        MyBase.New()
        ' Cells are editable. Edits stay in the DataTable until StoreChanges writes them.
        Grid.ReadOnly = False
        ' New items come from AddNew: the grid's own empty last row fails under Mono once a typed row is committed.
        Grid.AllowUserToAddRows = False
        Grid.AllowUserToDeleteRows = True
        ' The tags, not the texts, are what _Menu_ItemClicked switches on, so each tag must match
        ' a Case there.
        _Menu.Items.Add("Änderungen speichern").Tag = "W"
        _Menu.Items.Add("Beobachtungen suchen").Tag = "S"
        _Menu.Items.Add("Artensteckbrief").Tag = "A"
        _Menu.Items.Add("In Webkarte zeigen").Tag = "K"
        Controls.Add(_SQLRun)
        Controls.Add(_SQLText)
    End Sub

    Public Sub Init()
        ' The constructor does not attach the menu, so IsContextMenuEnabled must be set before
        ' Init is called.
        Grid.ContextMenuStrip = If(IsContextMenuEnabled, _Menu, Nothing)
    End Sub

    Public Property AllowMultiSelect As Boolean
        Get
            Return Grid.MultiSelect
        End Get
        Set(value As Boolean)
            Grid.MultiSelect = value
        End Set
    End Property

    ''' <summary>The master data shown; without a table (e.g. the overview of the types) an empty one, whose name is "".</summary>
    Public ReadOnly Property Data As clsMasterDataInfo
        Get
            ' Returns a new empty object on each call when no table is chosen, so callers can read
            ' MasterDataNameEx without a null check. Changes made to that object are not kept.
            Return If(_Data, New clsMasterDataInfo With {.MasterDataNameEx = ""})
        End Get
    End Property

    ''' <summary>The kind of master data shown (Node is not used: there is no tree).</summary>
    Public ReadOnly Property Type(Optional Node As Object = Nothing) As eMasterData
        Get
            Return _Type
        End Get
    End Property

    Public ReadOnly Property IsGridVisible As Boolean
        Get
            ' This and the next three properties all reduce to whether SetType found a table
            ' entry.
            Return _Data IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property CanExportXMLStammdaten As Boolean
        Get
            Return _Data IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property CanImportXMLStammdaten As Boolean
        Get
            Return _Data IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property CanEditData As Boolean
        Get
            Return _Data IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property HasFilter As Boolean
        Get
            ' A filter made only of whitespace counts as no filter.
            Return FilterText.Trim <> ""
        End Get
    End Property

    ''' <summary>
    ''' Entry format: name|table|comma-separated SELECT columns|tblDaten column. Each entry needs
    ''' all three separators because SetType reads field 3; a trailing "|" gives an empty
    ''' DatenColumn.
    ''' </summary>
    Private Const cArt = "Arten|tblArten|ID_Art, ID_Kategorie, Art_Deutsch, Art_Wissenschaftlich|ID_Art"
    Private Const cOrt = "Orte|tblGeometrie|GUID_Ort, Ortsbezeichnung, ID_Ortstyp, ID_Geometrietyp, xWGS84, yWGS84, Bemerkung|GUID_Ort"
    Private Const cQuellen = "Literatur|tblQuellen|GUID_Quelle, Quelle|"
    Private Const cSpezielle = "Spezielle Artengruppen|tblSpezielleArtengruppen|ID_SpezielleGruppe, Artengruppe, ID_Kategorie|"
    Private Const cBenutzer = "Benutzer|tblUser|GUID_User, Login, UserName, ID_UserGroup, WindowsLogin|"
    Private Const cBiotope = "Biotoptypen|tblBiotoptypen|ID_Biotoptyp, Biotoptyp|"
    ''' <summary>
    ''' Only the species-list types appear here, and they all map to cArt. Any other type keeps
    ''' _ID_Kategorie at 0.
    ''' </summary>
    Private Shared ReadOnly Kategorien As New Dictionary(Of eMasterData, eKategorie) From {
        {eMasterData.Species_AmphibienReptilien, eKategorie.Amphibien_Reptilien}, {eMasterData.Species_Fische, eKategorie.Fische},
        {eMasterData.Species_Pflanzen, eKategorie.Pflanzen}, {eMasterData.Species_Pilze, eKategorie.Pilze},
        {eMasterData.Species_Saeugetiere, eKategorie.Saeugetiere}, {eMasterData.Species_Voegel, eKategorie.Voegel},
        {eMasterData.Species_Wirbellose, eKategorie.Wirbellose}}
    ''' <summary>Type → "name|table|columns|tblDaten column"; the key is the first column. A type not listed shows no table.</summary>
    Private Shared ReadOnly Tabellen As New Dictionary(Of eMasterData, String) From {
        {eMasterData.Art, cArt}, {eMasterData.Arten, cArt}, {eMasterData.ArtListe, cArt}, {eMasterData.Gattung, cArt}, {eMasterData.Artenbaum, cArt},
        {eMasterData.SpeciesTree, cArt}, {eMasterData.FaunaFloraTree, cArt}, {eMasterData.Species_AlleArten, cArt}, {eMasterData.STAArten, cArt},
        {eMasterData.Species_AmphibienReptilien, cArt}, {eMasterData.Species_Fische, cArt}, {eMasterData.Species_Pflanzen, cArt}, {eMasterData.Species_Pilze, cArt},
        {eMasterData.Species_Saeugetiere, cArt}, {eMasterData.Species_Voegel, cArt}, {eMasterData.Species_Wirbellose, cArt},
        {eMasterData.Beobachter, "Beobachter|tblBeobachter|GUID_Beobachter, Beobachter, Bemerkung, GUID_Region|GUID_Beobachter"},
        {eMasterData.Ort, cOrt}, {eMasterData.CityOrLand, cOrt}, {eMasterData.GeoEntity, cOrt},
        {eMasterData.Regions, "Regionen|tblRegionen|GUID_Region, Region, ID_Regiontyp|"},
        {eMasterData.Spezielle_Arten_Gruppen, cSpezielle}, {eMasterData.SpeciesGroupsSpecial, cSpezielle},
        {eMasterData.SpeciesGroups, "Artengruppen|tblArtengruppen|ID_Gruppe, Artengruppe, ID_Kategorie|"},
        {eMasterData.Ortstypen, "Ortstypen|tblOrtstypen|ID_Ortstyp, Ortstyp|"},
        {eMasterData.Literature, cQuellen}, {eMasterData.Sources, cQuellen},
        {eMasterData.Herkunft, "Herkunft|tblHerkunft|GUID_Herkunft, Herkunft|GUID_Herkunft"},
        {eMasterData.Atlas, "Atlanten|tblAtlas|GUID_Atlas, Atlas|"},
        {eMasterData.Sammlungen, "Sammlungen|tblSammlungen|GUID_Sammlung, Sammlung|"},
        {eMasterData.Age, "Alter|tblStadien|ID_Stadium, Stadium, ID_Kategorie|ID_Stadium"},
        {eMasterData.BiotopTypen, cBiotope}, {eMasterData.BiotopTypenRingserien, cBiotope},
        {eMasterData.DatenbankHerkunft, "Datenbankherkunft|tblDBHerkunft|ID_DBHerkunft, DBHerkunft|ID_DB_Herkunft"},
        {eMasterData.Units, "Einheiten|tblEinheiten|ID_Einheit, Einheit|"},
        {eMasterData.FFH_BewertungsKriterienArt, "FFH-Bewertungsmerkmale (Arten)|tblFFHKBSArt|ID_KBSArt, ID_Art, Bezeichnung|"},
        {eMasterData.FFH_BewertungsKriterienLrt, "FFH-Bewertungsmerkmale (LRT)|tblFFHKBSLRT|ID_KBSLRT, ID_LRT, KBSLRTGruppe, Bezeichnung|"},
        {eMasterData.FFH_Lrt, "FFH-LRT|tblFFHLRT|ID_LRT, CodeFFH, Bezeichnung, Titel|"},
        {eMasterData.Gewaesser, "Gewässer|tblGewaesser|ID_Gewaesser, Gewaesser|"},
        {eMasterData.Habitate, "Habitate|tblHabitate|ID_Habitat, Habitat|"},
        {eMasterData.MapService, "Kartendienste (WMS)|tblKartendiensteWMS|ID_Kartendienst, Kartendienst, URL|"},
        {eMasterData.MapServiceWMTS, "Kartendienste (WMTS)|tblKartendiensteWMTS|ID_Kartendienst, Kartendienst, URL|"},
        {eMasterData.Nachweistypen, "Nachweistypen|tblNachweistypen|ID_Nachweistyp, Nachweistyp, ID_Kategorie|ID_Nachweis"},
        {eMasterData.Ortsdetail, "Ortsdetails|tblOrtsdetails|ID_UF, Ortsdetail|"},
        {eMasterData.Ortsdetail_Referenz, "Ortsdetail-Referenzen|tblOrtsdetailReferenzen|ID_Referenz, ID_UF, Wert|"},
        {eMasterData.Qualitaet, "Qualität|tblQualitaeten|ID_Qualitaet, Qualitaet|"},
        {eMasterData.QuartierTypen, "Quartiertypen|tblQuartiertypen|ID_Quartiertyp, Quartiertyp|ID_Quartiertyp"},
        {eMasterData.Reproduction, "Reproduktion|tblReproduktion|ID_Reproduktion, Reproduktion, ID_Kategorie|ID_Reproduktion"},
        {eMasterData.Toleranz, "Toleranz|tblToleranzen|ID_Toleranz, Toleranz|"},
        {eMasterData.BehaviourState, "Verhalten/Zustand|tblVerhalten|ID_Verhalten, Verhalten, ID_Kategorie|ID_Verhalten"},
        {eMasterData.Annotations, "Zusatzfelder|tblZusatzfelder|ID_UF, Zusatzfeld|"},
        {eMasterData.Annotation_Referenz, "Zusatzfeld-Referenzen|tblUserRefList|ID_URef, ItemValue|"},
        {eMasterData.Benutzer, cBenutzer},
        {eMasterData.WorkTask, "Arbeitsaufträge|tblWorkerItems|GUID_WorkerItem, ID_WorkerTyp, FileName, DateCreated, ID_Status|"},
        {eMasterData.BeringungszentralenBatBase, "Beringungszentralen|tblBeringungszentralen|ID_Beringungszentrale, Beringungszentrale|"},
        {eMasterData.RingfarbenBatBase, "Ringfarben|tblRingfarben|ID_Ringfarbe, Ringfarbe|"}}

    ''' <summary>Chooses the master data (ID: a species category for species lists; TypeWhereClause limits the rows).</summary>
    Public Sub SetType(nType As eMasterData, ID As Integer, TypeWhereClause As String, Reload As Boolean)
        _Type = nType
        _TypeWhere = If(TypeWhereClause, "")
        ' Reset so that the category of the previous type does not carry over.
        _ID_Kategorie = 0
        FilterText = ""
        ' Neither editor type has a Tabellen entry, so _Data stays Nothing for them and no table
        ' is loaded.
        _SQLText.Visible = nType = eMasterData.SQLEditor OrElse nType = eMasterData.CustomSql
        _SQLRun.Visible = _SQLText.Visible
        Dim t As String = Nothing
        _Data = Nothing
        If Tabellen.TryGetValue(nType, t) Then
            Dim f = t.Split("|"c)
            ' Traced for cArt: name "Arten", table "tblArten", key "ID_Art", Columns the whole
            ' list, DatenColumn "ID_Art". For cQuellen the last field is "", so DatenColumn is "".
            _Data = New clsMasterDataInfo With {.MasterDataNameEx = f(0), .TableName = f(1), .KeyColumn = f(2).Split(","c)(0), .Columns = f(2), .DatenColumn = f(3)}
        End If
        Dim k As eKategorie
        If Kategorien.TryGetValue(nType, k) Then _ID_Kategorie = k
        ' Passing Reload False lets a caller adjust state before a single load, as SearchArt does.
        If Reload Then RefreshGrid(True, False)
    End Sub

    ''' <summary>Reloads the rows of the current master data (Notify: raise DataSetChanged).</summary>
    Public Sub RefreshGrid(Reload As Boolean, Notify As Boolean)
        ' Without Application nothing is loaded and no events are raised.
        If Application Is Nothing Then Return
        If _Data Is Nothing Then
            ' With no table the grid is emptied; the events below are still raised.
            ShowData(Nothing)
        Else
            ' Only tblArten gets a real category test. For category k this gives "(k = 0 OR
            ' ID_Kategorie = k)". Other tables get "(@p0 = 0 OR 0 = @p0)", which is true while
            ' _ID_Kategorie is 0.
            Dim w = "(@p0 = 0 OR " & If(_Data.TableName = "tblArten", "ID_Kategorie", "0") & " = @p0)"
            If _TypeWhere.Trim <> "" Then w &= " AND (" & _TypeWhere & ")"
            Dim f = FilterText.Trim
            ' Lets the user type the filter with or without a leading WHERE: "WHERE Art_Deutsch
            ' LIKE 'A%'" becomes "Art_Deutsch LIKE 'A%'".
            If f.StartsWith("WHERE", StringComparison.OrdinalIgnoreCase) Then f = f.Substring(5).Trim
            If f <> "" Then w &= " AND (" & f & ")"
            Try
                ' ORDER BY 2 sorts by the second SELECT column, for example ID_Kategorie for
                ' species and Ortsbezeichnung for places.
                ShowData(Query("SELECT " & _Data.Columns & " FROM " & _Data.TableName & " WHERE " & w & " ORDER BY 2" & LimitClause(), _ID_Kategorie))
                ' The first column is the key. It is never written by UPDATE, and StoreChanges
                ' creates it for new rows, so it is locked here.
                Grid.Columns(0).ReadOnly = True
                ' The label shows the clause with the category number in place of @p0; it is only
                ' displayed and never executed.
                SQLFilterLabel.Text = "WHERE " & w.Replace("@p0", _ID_Kategorie.ToString)
            Catch ex As Exception
                Application.ShowTaskDialog(Me, "Stammdaten", "Die Stammdaten konnten nicht geladen werden.", Microsoft.Samples.TaskDialogIcon.Warning, ex.Message)
                ' Rethrown after the dialog so that SetFilter can restore the old filter. On
                ' failure the events below are not raised.
                Throw
            End Try
        End If
        ' the species of a special species group lead back to those groups
        RaiseEvent DataSetChanged(If(_TypeWhere.Contains("tblSpezielleArtengruppenArten"), "masterdata:spezielleartengruppen", ""))
        ' Raised after every load because the rows, and with them the selection, have been
        ' replaced.
        RaiseEvent SelectionChanged()
    End Sub

    Public Sub ClearGrid()
        ShowData(Nothing)
    End Sub

    ''' <summary>Sets the SQL filter (WHERE expression on the table) and reloads. False when it fails.</summary>
    Public Function SetFilter(Filter As String) As Boolean
        ' Kept so that a filter which makes the query fail can be undone.
        Dim old = FilterText
        FilterText = If(Filter, "")
        Try
            RefreshGrid(True, False)
            RaiseEvent FilterChanged()
            Return True
        Catch ex As Exception
            ' The second RefreshGrid is outside any Try, so if the old filter also fails, that
            ' exception reaches the caller.
            FilterText = old
            RefreshGrid(True, False)
            Return False
        End Try
    End Function

    ''' <summary>Shows the species with this ID (the list has no tree; Pfad is not used).</summary>
    Public Sub ArtenTree_GotoArt(Pfad As String, ID_Art As Integer)
        ' Compares as text because the cell value's type is not fixed. Each row is selected or
        ' deselected by whether its ID matches.
        If Grid.Columns.Contains("ID_Art") Then
            For Each r As DataGridViewRow In Grid.Rows
                r.Selected = Not r.IsNewRow AndAlso CStr(r.Cells("ID_Art").Value) = ID_Art.ToString
            Next
        End If
    End Sub

    ''' <summary>Writes added, changed and deleted rows to the table (new GUID keys are created).</summary>
    Private Sub StoreChanges()
        Dim dt = ShownTable
        If dt Is Nothing OrElse _Data Is Nothing Then Return
        ' Commits the cell being edited into the DataTable, so GetChanges includes that edit.
        Grid.EndEdit()
        Dim key = _Data.KeyColumn
        Dim isGuid = key.StartsWith("GUID_")
        ' The rows come from the copy that GetChanges returns. The shown table's row states are
        ' left as they are, and the reload at the end replaces that table.
        For Each r As DataRow In dt.GetChanges()?.Rows.Cast(Of DataRow).ToList
            If r.RowState = DataRowState.Deleted Then
                ' A deleted row holds only its Original version, so the key must be read from it.
                Dim k = r(key, DataRowVersion.Original)
                ExecSQL(Application, "DELETE FROM " & _Data.TableName & " WHERE " & key & " = @p0", k)
                RaiseEvent ItemDeleted(If(isGuid, k.ToString, ""), If(isGuid, 0, CInt(k)))
                Continue For
            End If
            ' a new row leaves its empty cells to the table's defaults
            Dim cols = dt.Columns.Cast(Of DataColumn).Where(Function(c) c.ColumnName <> key AndAlso Not (r.RowState = DataRowState.Added AndAlso IsDBNull(r(c.ColumnName)))).ToList
            Dim args = cols.Select(Function(c) r(c.ColumnName)).ToList
            If r.RowState = DataRowState.Added Then
                ' GUID keys get NewGUID(). Numeric keys get MAX + 1: if the current maximum is 41,
                ' the new key is 42.
                Dim k As Object = If(isGuid, CObj(NewGUID()), CObj(CInt(If(GetValue(Application, "SELECT MAX(" & key & ") FROM " & _Data.TableName), 0)) + 1))
                ' The key goes first, so it binds to @p0 and the columns in cols order bind to @p1
                ' onward.
                args.Insert(0, k)
                ' For tblHerkunft with one changed column this gives: INSERT INTO tblHerkunft
                ' (GUID_Herkunft, Herkunft) VALUES (@p0, @p1).
                ExecSQL(Application, "INSERT INTO " & _Data.TableName & " (" & key & ", " & String.Join(", ", cols.Select(Function(c) c.ColumnName)) &
                        ") VALUES (" & String.Join(", ", args.Select(Function(a, i) "@p" & i)) & ")", args.ToArray)
                RaiseEvent ItemChanged(If(isGuid, k.ToString, ""), If(isGuid, 0, CInt(k)))
            Else
                ' The key goes last, so its parameter number is cols.Count. With two columns: SET
                ' a = @p0, b = @p1 WHERE key = @p2.
                args.Add(r(key))
                ExecSQL(Application, "UPDATE " & _Data.TableName & " SET " & String.Join(", ", cols.Select(Function(c, i) c.ColumnName & " = @p" & i)) &
                        " WHERE " & key & " = @p" & cols.Count, args.ToArray)
                RaiseEvent ItemChanged(If(isGuid, r(key).ToString, ""), If(isGuid, 0, CInt(r(key))))
            End If
        Next
        ' Reloads so that the grid shows the stored keys and no longer holds the written changes
        ' as pending.
        RefreshGrid(True, False)
    End Sub

    ''' <summary>Adds an empty row for a new item and edits it (stored with "Änderungen speichern").</summary>
    Public Sub AddNew()
        ' The new row exists only in the DataTable until StoreChanges runs.
        If ShownTable Is Nothing OrElse Not CanEditData Then Return
        Dim Neu = ShownTable.NewRow
        ShownTable.Rows.Add(Neu)
        Dim Zeile = Grid.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(r) TypeOf r.DataBoundItem Is DataRowView AndAlso CType(r.DataBoundItem, DataRowView).Row Is Neu)
        If Zeile Is Nothing Then Return ' hidden by the filter bar
        ' Starts in column 1 to skip the read-only key. Math.Min keeps the index valid for a
        ' single-column grid.
        Grid.CurrentCell = Zeile.Cells(Math.Min(1, Grid.Columns.Count - 1))
        Grid.BeginEdit(True)
    End Sub

    Public Sub EditSelected()
        If Grid.CurrentCell IsNot Nothing AndAlso CanEditData Then Grid.BeginEdit(True)
    End Sub

    ''' <summary>Deletes the selected items from the table after asking.</summary>
    Public Sub DeleteSelected()
        ' The rows are deleted in the DataTable first and then all written at once. StoreChanges
        ' also writes any other pending edits at the same time.
        Dim rows = SelectedRows()
        If rows.Count = 0 OrElse Not Frage(Me, rows.Count.ToString & " Einträge löschen?", Application) Then Return
        For Each r In rows
            r.Delete()
        Next
        StoreChanges()
    End Sub

    ''' <summary>Sets Flag_Visible of the selected items (tables with that column only).</summary>
    Public Sub SetVisibleFlag(Visible As Boolean)
        If Not HasVisibleFlag Then Return
        For Each r In SelectedRows()
            ' Stored as 1 or 0 rather than as a Boolean. As with deletion, all pending changes are
            ' written together.
            r("Flag_Visible") = If(Visible, 1, 0)
        Next
        StoreChanges()
    End Sub

    ''' <summary>Searches the ringed observations (tblDaten.Ringnummer) of the selected species.</summary>
    Public Sub RinglisteAnzeigen()
        SearchRinged("ID_Art")
    End Sub

    ''' <summary>Searches the ringed observations (tblDaten.Ringnummer) at the selected places.</summary>
    Public Sub RingbestandAnzeigen()
        SearchRinged("GUID_Ort")
    End Sub

    Private Sub SearchRinged(Spalte As String)
        ' With no selection nothing is raised. Keys 5 and 7 give "tblDaten.ID_Art IN ('5','7') AND
        ' COALESCE(tblDaten.Ringnummer, '') <> ''".
        Dim keys = SelectedValues(Spalte, ",", False)
        If keys = "" Then Return
        RaiseEvent SearchBeobachtungen("tblDaten." & Spalte & " IN (" & String.Join(",", keys.Split(","c).Select(Function(k) "'" & k.Replace("'", "''") & "'")) &
                                       ") AND COALESCE(tblDaten.Ringnummer, '') <> ''")
    End Sub

    Public Sub ExportExcel()
        ' False selects the Excel format and True the XML format in ExportRows.
        ExportRows(False)
    End Sub

    Public Sub ExportXML()
        ExportRows(True)
    End Sub

    Public Sub ExportXMLStammdaten()
        ' Writes the same XML as ExportXML, which is the format ImportXMLStammdaten reads back.
        ExportRows(True)
    End Sub

    ''' <summary>Reads items from an XML file written by ExportXML and stores them as new or changed items.</summary>
    Public Sub ImportXMLStammdaten()
        If ShownTable Is Nothing Then Return
        Using d As New OpenFileDialog With {.Filter = "XML (*.xml)|*.xml"}
            If d.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim ds As New DataSet
            ' ReadXml infers the structure from the file, and only the first table found is used.
            ds.ReadXml(d.FileName)
            Dim key = _Data.KeyColumn
            For Each r As DataRow In ds.Tables(0).Rows
                ' Rows are matched by the key's text, skipping rows already deleted. A matched row
                ' is updated in place; otherwise a new row is added.
                Dim found = ShownTable.Rows.Cast(Of DataRow).FirstOrDefault(Function(x) x.RowState <> DataRowState.Deleted AndAlso x(key).ToString = r(key).ToString)
                Dim target = If(found, ShownTable.NewRow)
                For Each c As DataColumn In ShownTable.Columns
                    ' The key is never copied, so an imported item that is new gets a fresh key
                    ' from StoreChanges. Columns missing from the file keep their current values,
                    ' or DBNull in a new row.
                    If ds.Tables(0).Columns.Contains(c.ColumnName) AndAlso c.ColumnName <> key Then target(c.ColumnName) = r(c.ColumnName)
                Next
                If found Is Nothing Then ShownTable.Rows.Add(target)
            Next
        End Using
        ' Writes the imported rows together with any edits already pending in the grid.
        StoreChanges()
    End Sub

    ''' <summary>Key of the first selected item when it is a number (e.g. ID_Art), else 0.</summary>
    Public ReadOnly Property SelectedID As Integer
        Get
            ' A GUID key is not numeric, so for GUID tables the result is 0.
            Dim v = If(_Data Is Nothing, Nothing, SelectedValues(_Data.KeyColumn))
            Return If(v IsNot Nothing AndAlso IsNumeric(v), CInt(v), 0)
        End Get
    End Property

    Public Sub ResetFilter()
        SetFilter("")
    End Sub

    ''' <summary>Lists the species of a category.</summary>
    Public Sub SearchArt(Kategorie As eKategorie)
        ' SetType resets the category to 0, so the category is set afterwards and the grid is
        ' loaded once.
        SetType(eMasterData.Art, 0, "", False)
        _ID_Kategorie = CInt(Kategorie)
        RefreshGrid(True, False)
    End Sub

    Private Sub _SQLRun_Click(sender As Object, e As EventArgs) Handles _SQLRun.Click
        ' The trimmed text is raised even when it is empty.
        RaiseEvent ExecuteSQLStatement(_SQLText.Text.Trim, eTableTypes.Beobachtungen)
    End Sub

    Protected Overrides Sub OnGridSelectionChanged()
        RaiseEvent SelectionChanged()
    End Sub

    Private Sub _Menu_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles _Menu.ItemClicked
        ' With no table shown, every menu item does nothing.
        If _Data Is Nothing Then Return
        Try
            Select Case CStr(e.ClickedItem.Tag)
                Case "W" : StoreChanges()
                Case "S"
                    Dim keys = SelectedValues(_Data.KeyColumn, ",", False)
                    ' The search needs both a selection and a tblDaten column. Herkunft keys, for
                    ' example, search tblDaten.GUID_Herkunft.
                    If keys = "" OrElse _Data.DatenColumn = "" Then Return
                    RaiseEvent SearchBeobachtungen("tblDaten." & _Data.DatenColumn & " IN (" &
                        String.Join(",", keys.Split(","c).Select(Function(k) "'" & k.Replace("'", "''") & "'")) & ")")
                Case "A"
                    Dim id = SelectedValues("ID_Art")
                    ' Raises the event with the selected ID_Art converted to an integer, when a
                    ' value is present.
                    If id IsNot Nothing Then RaiseEvent ShowArtensteckbrief(CInt(id))
                Case "K"
                    ' Only for the places table: the selected GUIDs are joined with "|" and split
                    ' back into a list.
                    If _Data.TableName = "tblGeometrie" Then RaiseEvent ShowInMapView(SelectedValues("GUID_Ort", "|", False).Split("|"c).ToList)
            End Select
        Catch ex As Exception
            ' Errors from storing or searching are shown as a warning instead of being passed on.
            ' When the reload inside StoreChanges fails, RefreshGrid's own dialog appears first.
            Application.ShowTaskDialog(Me, "Stammdaten", ex.Message, Microsoft.Samples.TaskDialogIcon.Warning)
        End Try
    End Sub

End Class

End Namespace
