' Module control of the main window: reference lists (species of the reference database, copy to the program's database)
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

''' <summary>
''' Shows the species table of the reference database in a grid; edits and imports are written back
''' to that database with Speichern, and species missing in the program's own database are copied
''' into it with the second button.
''' </summary>
Public Class ctlReferenzEditor
    Inherits UserControl

    Public Enum eDisplayType
        WorkingArea
        Immer_Aufklappen
        SnapToGebiete
        SnapToListe
        Nur_Art
        Welche_Referenzlisten
        Welche_Arten
    End Enum

    Public Event CloseWaitBar()
    Public Event DataChanged()
    Public Event DisplayTypeChanged()
    Public Event EditModeChanged()
    Public Event ListChanged()
    Public Event DataSended()
    Public Event RefreshButtons()
    Public Event RefreshButtonsMinimum()

    ''' <summary>The selected species.</summary>
    Public Class clsArtNode
        Public Property ID_Art As Integer
    End Class

    Private ReadOnly _App As clsApplication
    Private WithEvents Grid As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = True, .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
    Private WithEvents btnSave As New Button With {.Text = "Speichern", .AutoSize = True}
    Private WithEvents btnSend As New Button With {.Text = "Fehlende Arten in die Datenbank übernehmen", .AutoSize = True}
    ''' <summary>
    ''' Species rows loaded by RefreshGrid and bound to the grid; their row states tell HasChanges
    ''' and btnSave_Click what is unsaved.
    ''' </summary>
    Private _Arten As DataTable
    Private _DisplayType As eDisplayType = eDisplayType.WorkingArea
    Private _EditMode As eReferenzArtEditMode
    Private _ID_Kategorie As Integer
    ''' <summary>
    ''' Count of species that DoCheckForSync found missing in the program's database;
    ''' HasMissingSpecies reads it.
    ''' </summary>
    Private _Missing As Integer

    Public ReadOnly Property ReferenzEditor As clsReferenzEditor
    Public Property ID_ArtenDetailGruppe As Integer
    Public Property ID_Bundesland As Integer
    Public ReadOnly Property ID_Biotop As Integer
    Public ReadOnly Property ID_UF As Integer
    Public ReadOnly Property Table As clsReferenzEditor.clsTable

    Public Sub New(app As clsApplication)
        _App = app
        _ReferenzEditor = New clsReferenzEditor(app)
        ResetOptionen()
        ' Grid is added before the bar because WinForms docks the last added control first, so the
        ' bar takes the top and the grid fills the space below it.
        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        bar.Controls.AddRange({btnSave, btnSend})
        Controls.Add(Grid)
        Controls.Add(bar)
    End Sub

    ''' <summary>Connects to the reference database chosen in the options (own database or a reference file).</summary>
    Public Sub ResetOptionen()
        If _App.Optionen.RefListPflege.UseConnectionStringDataBase Then
            ' The parameters are read again right before the reference connection string is taken
            ' from them.
            _App.Parameter.ReadParameters()
            ReferenzEditor.DataBase_SetDataBasePath(_App.Parameter.ConnectionStringReferenz.Value)
        Else
            ReferenzEditor.DataBase_SetDataBaseStandard()
        End If
    End Sub

    Public ReadOnly Property MustCheckDataBaseStructure As Boolean
        Get
            ' True for a reachable database that is not yet a reference database;
            ' CheckDataBaseStructure then creates tblArten.
            Return ReferenzEditor.DataBase.Connection IsNot Nothing AndAlso Not ReferenzEditor.DataBase_IsReferenzDB()
        End Get
    End Property

    ''' <summary>Creates the species table in an empty reference database.</summary>
    Public Sub CheckDataBaseStructure()
        ' IF NOT EXISTS leaves an existing tblArten and its rows untouched, so calling this twice
        ' does no harm.
        ReferenzEditor.GetTable("CREATE TABLE IF NOT EXISTS tblArten (ID_Art INTEGER PRIMARY KEY, ID_Kategorie INTEGER, Art_Deutsch TEXT, Art_Wissenschaftlich TEXT)")
    End Sub

    Public Sub Init()
        RefreshGrid(True, False)
    End Sub

    Public Property DisplayType As eDisplayType
        Get
            Return _DisplayType
        End Get
        Set(value As eDisplayType)
            _DisplayType = value
            RaiseEvent DisplayTypeChanged()
        End Set
    End Property

    Public Property EditMode As eReferenzArtEditMode
        Get
            Return _EditMode
        End Get
        Set(value As eReferenzArtEditMode)
            _EditMode = value
            RaiseEvent EditModeChanged()
        End Set
    End Property

    Public ReadOnly Property HasChanges As Boolean
        Get
            Return _Arten IsNot Nothing AndAlso _Arten.GetChanges() IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property HasMissingSpecies As Boolean
        Get
            Return _Missing > 0
        End Get
    End Property

    Public ReadOnly Property ArtNode As clsArtNode
        Get
            If Grid.CurrentRow Is Nothing OrElse Grid.CurrentRow.IsNewRow Then Return Nothing
            Dim v = Grid.CurrentRow.Cells("ID_Art").Value
            ' The new-row line, no current row and an empty ID_Art all give Nothing, which ID_Art
            ' turns into 0.
            Return If(v Is Nothing OrElse v Is DBNull.Value, Nothing, New clsArtNode With {.ID_Art = CInt(v)})
        End Get
    End Property

    ''' <summary>Shows the species of a category.</summary>
    Public Sub SearchArt(Kategorie As eKategorie)
        ' Only categories from Amphibien_Reptilien to Pilze by enum value are kept; any other
        ' value is stored as 0.
        _ID_Kategorie = If(Kategorie >= eKategorie.Amphibien_Reptilien AndAlso Kategorie <= eKategorie.Pilze, CInt(Kategorie), 0)
        RefreshGrid(True, False)
    End Sub

    ''' <summary>Chooses a reference table, a user list or a biotope list (0 = keep).</summary>
    Public Sub SetList(Tabelle As Integer, UserRef As Integer, Biotop As Integer)
        ' Tabelle 0 or below sets Table to Nothing; UserRef and Biotop are stored as given, 0
        ' included, in the backing fields of the read-only properties.
        _Table = If(Tabelle > 0, ReferenzEditor.DataBase_Tables.Table(CType(Tabelle, NORNERIO.MultiBaseCS.Tables.clsTables.eTables)), Nothing)
        _ID_UF = UserRef : _ID_Biotop = Biotop
        RaiseEvent ListChanged()
    End Sub

    ''' <summary>Counts the species of the reference database missing in the program's database.</summary>
    Public Sub DoCheckForSync()
        _Missing = 0
        ' When the reference database uses the very connection object of the program's database
        ' there is nothing to compare, so the count stays 0 and RefreshButtons is not raised.
        If _Arten Is Nothing OrElse ReferenzEditor.DataBase.Connection Is _App.Database.OLEDBConnection Then Return
        Dim vorhanden = GetTable(_App, "SELECT ID_Art FROM tblArten").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToHashSet
        ' IDs are compared as text, and deleted rows, whose values cannot be read, are skipped;
        ' with species 1, 2, 3 in the list and 1, 3 in the program's database the count is 1.
        _Missing = _Arten.Rows.Cast(Of DataRow).Count(Function(r) r.RowState <> DataRowState.Deleted AndAlso Not vorhanden.Contains(r("ID_Art").ToString))
        RaiseEvent RefreshButtons()
    End Sub

    Public Sub RefreshGrid(Reload As Boolean, KeepPosition As Boolean)
        If ReferenzEditor.DataBase.Connection Is Nothing Then Return
        If Reload OrElse _Arten Is Nothing Then
            _Arten = ReferenzEditor.Arten(_ID_Kategorie)
            ' A reload replaces the table, so edits not yet written by btnSave_Click are dropped;
            ' with Reload False and a table present only the events are raised.
            Grid.DataSource = _Arten
        End If
        RaiseEvent ListChanged()
        RaiseEvent CloseWaitBar()
    End Sub

    Public ReadOnly Property ID_Art As Integer
        Get
            Return If(ArtNode?.ID_Art, 0)
        End Get
    End Property

    Public Sub ShowSpaltenkonfiguration()
        ctlGridBase.ColumnDialog(Grid, Me)
    End Sub

    ''' <summary>New row for a species (stored with Veroeffentlichen / "Speichern").</summary>
    Public Sub AddArt()
        If Grid.Rows.Count = 0 Then Return
        ' The last row is the empty new row, so editing its first cell starts a new species.
        Grid.CurrentCell = Grid.Rows(Grid.Rows.Count - 1).Cells(0)
        Grid.BeginEdit(True)
    End Sub

    ''' <summary>Writes the changes to the reference database.</summary>
    Public Sub Veroeffentlichen()
        btnSave_Click(Nothing, EventArgs.Empty)
    End Sub

    Public Sub RefreshList()
        RefreshGrid(True, True)
    End Sub

    Public Sub ReloadArtdaten()
        RefreshGrid(True, True)
    End Sub

    Public Sub ReloadArtendetails()
        RefreshGrid(True, True)
    End Sub

    Public Sub ReloadAktuelleTabelle()
        RefreshGrid(True, True)
    End Sub

    Public Sub ReloadAlleReferenztabellen()
        RefreshGrid(True, True)
    End Sub

    ''' <summary>Copies the species missing in the program's database.</summary>
    Public Sub UebernehmeAlle()
        btnSend_Click(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>Updates the names of the species used in observations from the reference database.</summary>
    Public Sub UebernehmeVerwendete()
        If _Arten Is Nothing Then Return
        ' Only species already used in tblDaten are updated, with the values now in the grid,
        ' unsaved edits included; a species missing in the program's tblArten is not inserted by
        ' the UPDATE.
        Dim used = GetTable(_App, "SELECT DISTINCT ID_Art FROM tblDaten").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToHashSet
        For Each r As DataRow In _Arten.Rows
            If r.RowState = DataRowState.Deleted OrElse Not used.Contains(r("ID_Art").ToString) Then Continue For
            ExecSQL(_App, "UPDATE tblArten SET ID_Kategorie = @p0, Art_Deutsch = @p1, Art_Wissenschaftlich = @p2 WHERE ID_Art = @p3",
                    r("ID_Kategorie"), r("Art_Deutsch"), r("Art_Wissenschaftlich"), r("ID_Art"))
        Next
        RaiseEvent DataSended()
    End Sub

    ''' <summary>Adds the species of another SQLite database (file) that are missing in the reference database.</summary>
    Public Sub ImportDatabase()
        Using d As New OpenFileDialog With {.Filter = "Datenbank (*.mbs;*.db;*.sqlite)|*.mbs;*.db;*.sqlite|Alle Dateien|*.*"}
            If d.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim other As New clsReferenzEditor(_App)
            other.DataBase_SetDataBasePath(d.FileName)
            If Not other.DataBase_IsReferenzDB() Then _App.ShowTaskDialog(Me, "Import", "Die Datei enthält keine Artenliste.", Microsoft.Samples.TaskDialogIcon.None) : Return
            ' The other file's species are read with Arten(0) and merged; its connection is closed
            ' after the merge.
            MergeArten(other.Arten(0))
            other.DataBase.Connection.Dispose()
        End Using
    End Sub

    Private Sub MergeArten(dt As DataTable)
        ' Species already in the list by ID_Art, compared as text, are skipped and so never
        ' overwritten by the imported values.
        Dim vorhanden = _Arten.Rows.Cast(Of DataRow).Where(Function(r) r.RowState <> DataRowState.Deleted).Select(Function(r) r("ID_Art").ToString).ToHashSet
        For Each r As DataRow In dt.Rows
            ' Rows.Add fills columns by position, so _Arten must have ID_Art, ID_Kategorie,
            ' Art_Deutsch and Art_Wissenschaftlich as its first four columns in that order.
            If Not vorhanden.Contains(r("ID_Art").ToString) Then _Arten.Rows.Add(r("ID_Art"), r("ID_Kategorie"), r("Art_Deutsch"), r("Art_Wissenschaftlich"))
        Next
        ' The added rows are in state Added, so publishing writes them at once, together with any
        ' other pending edits of the grid.
        Veroeffentlichen()
    End Sub

    ''' <summary>Reads a species list ("" or "XML": XML file, "Excel": CSV file of Do_ExportData) and adds the missing species.</summary>
    Public Sub LoadKonfiguration(Format As String)
        Dim csv = Format = "Excel"
        Using d As New OpenFileDialog With {.Filter = If(csv, "CSV (*.csv)|*.csv", "XML (*.xml)|*.xml")}
            If d.ShowDialog(Me) <> DialogResult.OK OrElse _Arten Is Nothing Then Return
            ' The clone has the columns of _Arten and no rows, so the file's rows take the same
            ' schema before MergeArten.
            Dim dt = _Arten.Clone
            If csv Then
                For Each line In IO.File.ReadAllLines(d.FileName).Skip(1)
                    ' After the header line, fields are split at ";" and stripped of quotes; e.g.
                    ' "12";"3";"Uhu";"Bubo bubo" gives 12, 3, Uhu, Bubo bubo, a non-numeric
                    ' category gives 0, and a line with fewer than four fields or a non-numeric ID
                    ' is left out.
                    Dim p = line.Split(";"c).Select(Function(v) v.Trim(""""c)).ToArray
                    If p.Length >= 4 AndAlso IsNumeric(p(0)) Then dt.Rows.Add(CInt(p(0)), If(IsNumeric(p(1)), CInt(p(1)), 0), p(2), p(3))
                Next
            Else
                dt.ReadXml(d.FileName)
            End If
            MergeArten(dt)
        End Using
    End Sub

    ''' <summary>Writes the species list shown ("" or "XML": XML file, "Excel": CSV file).</summary>
    Public Sub SaveKonfiguration(Format As String)
        Dim csv = Format = "Excel"
        Using d As New SaveFileDialog With {.Filter = If(csv, "CSV (*.csv)|*.csv", "XML (*.xml)|*.xml")}
            If d.ShowDialog(Me) <> DialogResult.OK OrElse _Arten Is Nothing Then Return
            If csv Then
                WriteCsv(_Arten, d.FileName)
            Else
                ' The schema is written into the file along with the rows, under the table name
                ' tblArten.
                _Arten.TableName = "tblArten"
                _Arten.WriteXml(d.FileName, XmlWriteMode.WriteSchema)
            End If
        End Using
    End Sub

    Private Sub Grid_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellValueChanged
        RaiseEvent DataChanged()
        RaiseEvent RefreshButtonsMinimum()
    End Sub

    ''' <summary>Writes changed and new species to the reference database.</summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' A cell still being edited is committed first; otherwise its value would be missing from
        ' GetChanges.
        Grid.EndEdit()
        ' Rows in state Deleted are not part of these changes and are not written.
        Dim ch = _Arten?.GetChanges(DataRowState.Added Or DataRowState.Modified)
        If ch Is Nothing Then Return
        For Each r As DataRow In ch.Rows
            ' Deleting before inserting lets one path serve new and changed rows: the row with
            ' this ID_Art is replaced as a whole.
            ReferenzEditor.GetTable("DELETE FROM tblArten WHERE ID_Art = @p0", r("ID_Art"))
            ReferenzEditor.GetTable("INSERT INTO tblArten (ID_Art, ID_Kategorie, Art_Deutsch, Art_Wissenschaftlich) VALUES (@p0, @p1, @p2, @p3)",
                                    r("ID_Art"), r("ID_Kategorie"), r("Art_Deutsch"), r("Art_Wissenschaftlich"))
        Next
        ' Clearing the row states makes HasChanges False and keeps the same rows from being
        ' written twice.
        _Arten.AcceptChanges()
        RaiseEvent DataChanged()
        ' Saved species may be missing in the program's database, so the count is taken again.
        DoCheckForSync()
    End Sub

    ''' <summary>Copies the species missing in the program's database from the reference database.</summary>
    Private Sub btnSend_Click(sender As Object, e As EventArgs) Handles btnSend.Click
        If _Arten Is Nothing Then Return
        ' Species whose ID_Art already exists in the program's tblArten are skipped, not updated;
        ' UebernehmeVerwendete updates their names.
        Dim vorhanden = GetTable(_App, "SELECT ID_Art FROM tblArten").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToHashSet
        For Each r As DataRow In _Arten.Rows
            If r.RowState = DataRowState.Deleted OrElse vorhanden.Contains(r("ID_Art").ToString) Then Continue For
            ExecSQL(_App, "INSERT INTO tblArten (ID_Art, ID_Kategorie, Art_Deutsch, Art_Wissenschaftlich) VALUES (@p0, @p1, @p2, @p3)",
                    r("ID_Art"), r("ID_Kategorie"), r("Art_Deutsch"), r("Art_Wissenschaftlich"))
        Next
        RaiseEvent DataSended()
        DoCheckForSync()
    End Sub

End Class

End Namespace
