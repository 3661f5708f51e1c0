Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

    ''' <summary>
    ''' Options dialog: one page per section of Application.Optionen, each edited in a property
    ''' grid. OK stores every section; ShowDialogEx returns True when something was changed.
    ''' </summary>
    Public Class frmOptions
        Inherits Form

        Private ReadOnly tabs As New TabControl With {.Dock = DockStyle.Fill}
        Private _Geaendert As Boolean = False
        ''' <summary>The users of the database (User.GetUsers), edited on the page "Benutzerverwaltung".</summary>
        Private _Benutzer As DataTable
        ''' <summary>The user groups by their names, as the grid's column "Gruppe" shows them.</summary>
        Private ReadOnly _Gruppen As New Dictionary(Of String, Long)

        Public Property Application As clsApplication
        ''' <summary>Shows the server name of the connection in the title.</summary>
        Public Property ShowServerName As Boolean = False
        ''' <summary>The page shown first.</summary>
        Public Property Section As clsOptionen.eOptionSection
        ''' <summary>True after OK when a map setting was changed.</summary>
        Public ReadOnly Property ChangeMapSettings As Boolean
        ''' <summary>True after OK when the species display was changed.</summary>
        Public ReadOnly Property RefreshArtenliste As Boolean

        Public Sub New()
            Controls.Remove(InitDialog(Me, "Optionen", 560, 520, "OK"))
            Controls.Add(tabs)
            tabs.BringToFront()
            AddHandler OkButton(Me).Click, AddressOf btnOK_Click
        End Sub

        ''' <summary>Shows the dialog; True if the user confirmed a change.</summary>
        Public Function ShowDialogEx(oOwner As IWin32Window) As Boolean
            FillPages()
            Return ShowDialog(oOwner) = DialogResult.OK AndAlso _Geaendert
        End Function

        Private Sub FillPages()
            tabs.TabPages.Clear()
            If Application Is Nothing Then Return
            Dim Opt As Object = Application.Optionen
            If ShowServerName Then Text = "Optionen - " & Application.Database.DataBaseName
            AddPage("Allgemein", Opt.Options, clsOptionen.eOptionSection.ViewSettings, False)
            AddPage("Ansicht", Opt.ViewSettings, clsOptionen.eOptionSection.ViewSettings, True)
            AddPage("Karte", Opt.MapViewSettings, Nothing, False)
            AddPage("Anwendung", Opt.AppSettings, Nothing, False)
            AddPage("Module", Opt.AddInSettings, clsOptionen.eOptionSection.Modulauswahl, True)
            AddPage("Benutzerverwaltung", Opt.UserManagementSettings, clsOptionen.eOptionSection.UserManagement, True)
            ' Database administrators also keep the users of the database here.
            If Application.User.UserGroup = clsEnums.eUserGroup.DatabaseAdmin AndAlso Application.Database.OLEDBConnection IsNot Nothing Then
                _Benutzer = Application.User.GetUsers()
                Dim Grid As New DataGridView With {.Name = "gridBenutzer", .Dock = DockStyle.Bottom, .Height = 220, .AutoGenerateColumns = False, .DataSource = _Benutzer}
                For Each Spalte In {"Login", "UserName", "WindowsLogin"}
                    Grid.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = Spalte, .HeaderText = Spalte, .Name = Spalte})
                Next
                ' The group is shown and chosen by its name, a text column of the rows (Mono's combo cell maps no
                ' value to a display text); OK writes its number back to ID_UserGroup.
                For Each g As clsEnums.eUserGroup In [Enum].GetValues(GetType(clsEnums.eUserGroup))
                    _Gruppen(clsEnums.GetEnumDescription(g)) = g
                Next
                _Benutzer.Columns.Add("Gruppe", GetType(String))
                For Each r As DataRow In _Benutzer.Rows
                    r("Gruppe") = _Gruppen.FirstOrDefault(Function(k) k.Value = CLng(r("ID_UserGroup"))).Key
                Next
                _Benutzer.AcceptChanges()
                Dim Gruppe As New DataGridViewComboBoxColumn With {.DataPropertyName = "Gruppe", .HeaderText = "Gruppe", .Name = "Gruppe", .Width = 180}
                Gruppe.Items.AddRange(_Gruppen.Keys.ToArray)
                Grid.Columns.Add(Gruppe)
                ' each edited cell goes into its row at once: under Mono adding a new row cancels the pending edit of another
                AddHandler Grid.CellEndEdit, Sub() BindingContext(_Benutzer).EndCurrentEdit()
                tabs.TabPages(tabs.TabPages.Count - 1).Controls.Add(Grid)
            End If
        End Sub

        Private Sub AddPage(Titel As String, Einstellungen As Object, PageSection As Object, SelectIfSection As Boolean)
            If Einstellungen Is Nothing Then Return
            Dim Seite As New TabPage(Titel) With {.Tag = Einstellungen}
            Dim Grid As New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = Einstellungen, .ToolbarVisible = False}
            AddHandler Grid.PropertyValueChanged,
                Sub(s, e)
                    _Geaendert = True
                    If Titel = "Karte" Then _ChangeMapSettings = True
                    If e.ChangedItem IsNot Nothing AndAlso e.ChangedItem.Label = "ArtDisplayModus" Then _RefreshArtenliste = True
                End Sub
            Seite.Controls.Add(Grid)
            tabs.TabPages.Add(Seite)
            If SelectIfSection AndAlso PageSection IsNot Nothing AndAlso CInt(PageSection) = CInt(Section) Then tabs.SelectedTab = Seite
        End Sub

        Private Sub btnOK_Click(sender As Object, e As EventArgs)
            For Each Seite As TabPage In tabs.TabPages
                Dim Einstellungen As Object = Seite.Tag
                Einstellungen.Store()
            Next
            If _Benutzer IsNot Nothing Then
                ' the row being edited in the grid (a new one is no row of the table before) goes into the table
                BindingContext(_Benutzer).EndCurrentEdit()
                For Each r As DataRow In _Benutzer.Select("Gruppe IS NOT NULL")
                    If Not _Gruppen(r("Gruppe")).Equals(r("ID_UserGroup")) Then r("ID_UserGroup") = _Gruppen(r("Gruppe"))
                Next
                If _Benutzer.GetChanges() IsNot Nothing Then Application.User.StoreUsers(_Benutzer)
            End If
            DialogResult = DialogResult.OK
        End Sub

    End Class

End Namespace
