' A WinForms user control for building SQL select queries against the application's connected
' database in the DevExpress query builder. It runs each query and shows the rows in a read-only
' grid, with an optional read-only SQL preview below. The current query is one SqlDataSource in
' _Quelle, kept together with its title, description, stored-query id and file path. A new query,
' one opened from the database and one opened from a file all go first through Uebernehmen, which
' disposes the previous source, and then through Ausfuehren, which fills the source and rebinds
' the grid. Definitions are stored as XML without their connection, either in a database table
' through clsAbfrageSpeicher or in a .mbsquery file. On loading, the connection is rebuilt from
' the application's own database settings by XpoVerbindung, and the host hears of changes through
' Geaendert and GespeicherteGeaendert.
Imports System.Data.Common
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Controls.DevEx
Imports DevExpress.DataAccess.ConnectionParameters
Imports DevExpress.DataAccess.Sql
Imports DevExpress.DataAccess.UI.Sql
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace DevEx

''' <summary>
''' Der Abfragegenerator in MultiBaseCS-Anwendungen: Eine Tabellen- und Sichten-übergreifende Auswahl der Daten angebundener
''' Datenbanken per Tabellen- und Feldauswahl (ohne programmieren) in grafischer Benutzeroberfläche. Möglich ist auch eine
''' Verbindung aller Tabellen und Sichten (JOIN) mit Feldauswahl, großer Auswahloptionen, Filtern und Sortieren.
''' </summary>
Public Class ctlAbfragegenerator : Inherits XtraUserControl
#Region "Fester Text"
    ''' <summary>
    ''' Section name under which LetzterOrdner and MerkeOrdner keep the last used folder, shared by
    ''' query files and Excel exports.
    ''' </summary>
    Private Const cRegistryName As String = "MultiBaseCS.Abfragegenerator"
    Private Const cDateiendung As String = "mbsquery"
    Private Const cDateifilter As String = "MultiBaseCS-Abfragen (*.mbsquery)|*.mbsquery"
    ''' <summary>
    ''' Root element of query files written by DateiSpeichern; Oeffnen unwraps Titel, Beschreibung
    ''' and Definition only when a loaded file has this root name.
    ''' </summary>
    Private Const cDateiWurzel As String = "MultiBaseCSAbfrage"
    Private Const cTitel As String = "Abfragegenerator"
    ''' <summary>
    ''' Caps how many rows BestFitColumns measures after each run, so column widths on a large
    ''' result are computed from the first 200 rows.
    ''' </summary>
    Private Const cBestFitZeilen As Integer = 200
#End Region

#Region "Zugriff"
    ''' <summary>
    ''' Supplies the database settings for the connection, the registry for the last folder and the
    ''' application title shown in every message box.
    ''' </summary>
    Private ReadOnly _App As clsApplication
#End Region

#Region "Sichten"
    ''' <summary>
    ''' The split container stacks the result grid in Panel1 over the SQL memo in Panel2.
    ''' </summary>
    Private ReadOnly _Split As SplitContainerControl
    Private ReadOnly _Grid As DevExpress.XtraGrid.GridControl
    Private ReadOnly _View As GridView
    Private ReadOnly _Sql As MemoEdit
#End Region

    ''' <summary>
    ''' Die Definition der aktuellen, noch bearbeitbaren Abfrage.
    ''' </summary>
    Private _Quelle As SqlDataSource
    ''' <summary>
    ''' These four fields describe where the current query came from and are all replaced together
    ''' by Uebernehmen; a new, unsaved query has all four empty.
    ''' </summary>
    Private _Titel As String = ""
    Private _Beschreibung As String = ""
    ''' <summary>
    ''' Set only when the query was opened from or saved to the database; Speichern,
    ''' GespeicherteEigenschaften and GespeicherteLoeschen compare it with stored ids.
    ''' </summary>
    Private _GUID_Query As String = ""
    ''' <summary>
    ''' Set only when the query was opened from or saved to a file; a database save clears it again.
    ''' </summary>
    Private _Datei As String = ""

#Region "Ereignisse"
    ''' <summary>
    ''' Die Abfrage oder das Ergebnis hat sich geändert.
    ''' </summary>
    Public Event Geaendert As EventHandler

    ''' <summary>
    ''' Die Liste der gespeicherten Abfragen oder eine gespeicherte Abfrage hat sich geändert.
    ''' </summary>
    Public Event GespeicherteGeaendert As EventHandler
#End Region

    ''' <param name="App">Zugriffspunkt auf alle Informationen und Dienste der aktuellen Anwendung.</param>
    Public Sub New(App As clsApplication)
        Me._App = App

        Me._View = New GridView
        Me._Grid = New Global.DevExpress.XtraGrid.GridControl
        Me._Sql = New MemoEdit
        Me._Split = New SplitContainerControl
        ' Layout is suspended while the child controls are built and docked, so it runs once at
        ' ResumeLayout.
        Me.SuspendLayout()

        With Me._Grid
            .Name = "GridErgebnis"
            .AccessibleName = "Ergebnis der Abfrage"
            .AccessibleDescription = "Zeigt die Zeilen, die die aktuelle Abfrage liefert."
            .Dock = DockStyle.Fill
            ' The view must be both the main view and part of the view collection for the grid to
            ' display through it.
            .MainView = Me._View
            .ViewCollection.Add(Me._View)
        End With

        With Me._View
            .GridControl = Me._Grid
            ' The result is for viewing only; rows cannot be edited, so nothing is written back to
            ' the database.
            .OptionsBehavior.Editable = False
            .OptionsBehavior.ReadOnly = True
            .OptionsView.ColumnAutoWidth = False
            .OptionsView.ShowAutoFilterRow = True
            .OptionsView.ShowGroupPanel = True
            .OptionsView.EnableAppearanceEvenRow = True
            ' Multi-selection lets NumSelected count several marked rows.
            .OptionsSelection.MultiSelect = True
            .BestFitMaxRowCount = cBestFitZeilen
        End With

        With Me._Sql
            .Name = "MemoSql"
            .AccessibleName = "SQL-Anweisung"
            .AccessibleDescription = "Die SQL-Anweisung der aktuellen Abfrage, nur zum Lesen und Kopieren."
            .Dock = DockStyle.Fill
            .Properties.ReadOnly = True
            .Properties.ScrollBars = ScrollBars.Both
            .Properties.WordWrap = False
            .Properties.Appearance.Font = New Font("Consolas", 9.75!)
        End With

        With Me._Split
            .Name = "SplitErgebnis"
            .Dock = DockStyle.Fill
            .Horizontal = False
            ' With Horizontal off, the panels are stacked vertically; Panel2 keeps a fixed
            ' 140-pixel height, so resizing the control only resizes the grid.
            .FixedPanel = SplitFixedPanel.Panel2
            .SplitterPosition = 140
            ' The control starts with only the grid visible; IsShowSql switches the preview on.
            .PanelVisibility = SplitPanelVisibility.Panel1
            .Panel1.Controls.Add(Me._Grid)
            .Panel2.Controls.Add(Me._Sql)
        End With
        Me.Controls.Add(Me._Split)

        Me.Dock = DockStyle.Fill
        Me.ResumeLayout(False)

        ' Filter and selection changes raise Geaendert so the host can refresh the counts from
        ' NumFilteredRows and NumSelected.
        AddHandler Me._View.CustomDrawEmptyForeground, AddressOf Me.View_CustomDrawEmptyForeground
        AddHandler Me._View.ColumnFilterChanged, AddressOf Me.View_Geaendert
        AddHandler Me._View.SelectionChanged, AddressOf Me.View_Geaendert
    End Sub

#Region "Zustand"
    ''' <summary>
    ''' Ist ein Abfrageprogramm geladen?
    ''' </summary>
    Public ReadOnly Property HatAbfrage() As Boolean
        Get
            ' At least one query is required, because the rest of the class works only with
            ' Queries(0).
            Return Me._Quelle IsNot Nothing AndAlso Me._Quelle.Queries.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Ist ein Abfrageergebnis geladen?
    ''' </summary>
    Public ReadOnly Property HatErgebnis() As Boolean
        Get
            ' The data source is set only after a successful Fill in Ausfuehren and is reset by
            ' Uebernehmen, so after a failed run this is False.
            Return Me._Grid.DataSource IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Wieviele Zeilen zeigt das derzeitige Ergebnis?
    ''' </summary>
    Public ReadOnly Property NumFilteredRows() As Integer
        Get
            ' DataRowCount counts the rows left after the auto-filter row; for example, 500
            ' fetched rows filtered down to 12 give 12.
            Return If(Me.HatErgebnis, Me._View.DataRowCount, 0)
        End Get
    End Property

    ''' <summary>
    ''' Wieviele Zeilen, unterhalb der gezeigten, sind markiert?
    ''' </summary>
    Public ReadOnly Property NumSelected() As Integer
        Get
            Return If(Me.HatErgebnis, Me._View.SelectedRowsCount, 0)
        End Get
    End Property

    ''' <summary>
    ''' Der Titel der gespeichert geladenen Abfrage; sonst «».
    ''' </summary>
    Public ReadOnly Property Titel() As String
        Get
            Return Me._Titel
        End Get
    End Property

    ''' <summary>
    ''' Die Kennung der gespeichert geladenen Abfrage; sonst «».
    ''' </summary>
    Public ReadOnly Property GUID_Query() As String
        Get
            Return Me._GUID_Query
        End Get
    End Property

    ''' <summary>
    ''' Zeigt oder versteckt die SQL-Vorschau.
    ''' </summary>
    Public Property IsShowSql() As Boolean
        Get
            ' The preview counts as shown only while both panels are visible.
            Return Me._Split.PanelVisibility = SplitPanelVisibility.Both
        End Get
        Set(value As Boolean)
            If value Then
                ' The memo is refreshed on showing, because Ausfuehren updates it only while the
                ' preview is visible, so a hidden preview may hold an older statement.
                Me._Sql.Text = Me.SqlText
                Me._Split.PanelVisibility = SplitPanelVisibility.Both
            Else
                Me._Split.PanelVisibility = SplitPanelVisibility.Panel1
            End If
            ' Raised on every assignment, even when the visibility does not change.
            RaiseEvent Geaendert(Me, EventArgs.Empty)
        End Set
    End Property
#End Region

#Region "Abfrage"
    ''' <summary>
    ''' Lässt eine neue Abfrage erstellen und führt sie aus.
    ''' </summary>
    Public Sub NeueAbfrage()
        ' Verbindung throws NotSupportedException for database kinds without a provider mapping,
        ' and this method does not catch it.
        Dim Quelle As New SqlDataSource(Me.Verbindung)
        ' A cancelled builder, or one that produced no query, leaves the new source unused; it is
        ' disposed and the current query stays as it was.
        If Not SqlDataSourceUIHelper.AddQueryWithQueryBuilder(Quelle, Me.Kontext) OrElse Quelle.Queries.Count = 0 Then
            Quelle.Dispose()
        Else
            ' The new query starts with empty title, description, id and file, so it counts as
            ' unsaved.
            Me.Uebernehmen(Quelle, "", "", "", "")
            Me.Ausfuehren()
        End If
    End Sub

    ''' <summary>
    ''' Bearbeitet die bestehende Abfrage und führt sie danach aus; ohne Abfrage wird eine neue erstellt.
    ''' </summary>
    Public Sub Bearbeiten()
        If Not Me.HatAbfrage Then
            Me.NeueAbfrage()
            Exit Sub
        End If
        ' The first query is edited in place, and the query runs only when the builder reports OK.
        If SqlDataSourceUIHelper.EditQueryWithQueryBuilder(Me._Quelle.Queries(0), Me.Kontext) Then
            Me.Ausfuehren()
        End If
    End Sub

    ''' <summary>
    ''' Führt die bestehende Abfrage aus und zeigt das Ergebnis an.
    ''' </summary>
    Public Sub Ausfuehren()
        If Not Me.HatAbfrage Then Exit Sub

        Dim CursorVorher As Cursor = Me.Cursor
        Try
            Me.Cursor = Cursors.WaitCursor
            ' The grid is unbound and its columns are cleared before Fill, so columns from a
            ' previous result with another shape do not survive; PopulateColumns then builds them
            ' from the new result.
            Me._Grid.DataSource = Nothing
            Me._View.Columns.Clear()
            Me._Quelle.Fill()
            ' The grid shows the result of the first query, addressed by that query's name as the
            ' data member.
            Me._Grid.DataMember = Me._Quelle.Queries(0).Name
            Me._Grid.DataSource = Me._Quelle
            Me._View.PopulateColumns()
            Me._View.BestFitColumns()
            If Me.IsShowSql Then Me._Sql.Text = Me.SqlText
        Catch ex As Exception
            Me.Cursor = CursorVorher
            Me.ZeigeHinweis("Abfrage nicht ausgeführt", "Die Abfrage konnte nicht ausgeführt werden." & vbCrLf & vbCrLf & ex.Message)
        Finally
            Me.Cursor = CursorVorher
        End Try

        ' Raised after both a successful and a failed run.
        RaiseEvent Geaendert(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Die SQL-Anweisung zur aktuellen Abfrage.
    ''' </summary>
    Private Function SqlText() As String
        If Not Me.HatAbfrage Then
            Return ""
        End If

        ' Only a SelectQuery can produce the SQL shown here; any other query kind gives an empty
        ' preview.
        Dim AbfrageSql As SelectQuery = TryCast(Me._Quelle.Queries(0), SelectQuery)
        If AbfrageSql Is Nothing Then
            Return ""
        End If
        Try
            ' Producing the statement needs the database schema, taken from the source's
            ' connection.
            Return AbfrageSql.GetSql(Me._Quelle.Connection.GetDBSchema())
        Catch ex As Exception
            ' An error is returned as an SQL comment line, so the preview shows the reason instead
            ' of the call throwing.
            Return "-- Die SQL-Anweisung ließ sich nicht ermitteln: " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Alle aktuellen Daten werden entfernt und ersetzt, das Ergebnis aber nicht ausgerechnet und angezeigt.
    ''' </summary>
    Private Sub Uebernehmen(Quelle As SqlDataSource, Titel As String, Beschreibung As String, GUID_Query As String, Datei As String)
        ' The grid is unbound before the old source is disposed, so it never holds a disposed
        ' source; on the first call there is no old source, hence the null-conditional call.
        Me._Grid.DataSource = Nothing
        Me._View.Columns.Clear()
        Me._Sql.Text = ""
        Me._Quelle?.Dispose()

        ' The control takes ownership of Quelle; it is disposed at the next Uebernehmen or in
        ' Dispose.
        Me._Quelle = Quelle
        Me._Titel = Titel
        Me._Beschreibung = Beschreibung
        Me._GUID_Query = GUID_Query
        Me._Datei = Datei
    End Sub

    ''' <summary>
    ''' Die unterbe Methode zu «NeueAbfrage» und «Bearbeiten».
    ''' </summary>
    Private Function Kontext() As QueryBuilderEditQueryContext
        Dim Ergebnis As New QueryBuilderEditQueryContext
        ' Hand-written SQL is turned off, matching QuelleAusXml, which refuses any query that is
        ' not a SelectQuery.
        Ergebnis.EnableCustomSql = False
        ' The owner makes the builder dialog modal to the form that hosts this control.
        Ergebnis.Owner = Me.FindForm
        Ergebnis.LookAndFeel = Me.LookAndFeel
        Return Ergebnis
    End Function
#End Region

#Region "Speicher"
    ''' <summary>
    ''' Speichert die Abfrage in der Datenbank (Titel, Beschreibung).
    ''' </summary>
    Public Sub Speichern()
        If Not Me.HatAbfrage Then Exit Sub

        Dim Speicher As New clsAbfrageSpeicher(Me._App)
        ' Without the storage table, nothing is saved and the user is pointed to saving as a file.
        If Not Speicher.IstVerfuegbar Then
            Me.ZeigeHinweis("Tabelle für Abfragen fehlt",
                "Die angebundene Datenbank hat noch keine Tabelle für gespeicherte Abfragen (tblUserQuerys)." & vbCrLf & vbCrLf &
                "Sie entsteht beim Aktualisieren der Tabellenstruktur. Bis dahin lässt sich die Abfrage als Datei speichern.")
            Exit Sub
        End If

        ' This is the entry the current query came from. When the current user may not change it,
        ' it is dropped, so the save below creates a separate entry instead of overwriting it.
        Dim LadeAbfrage As clsGespeicherteAbfrage = Speicher.Laden(Me._GUID_Query)
        If Not Speicher.KannAendern(LadeAbfrage) Then
            LadeAbfrage = Nothing
        End If

        Dim Titel As String
        Dim Beschreibung As String
        Dim Freigegeben As Boolean
        Dim NeueNummer As Boolean
        ' The dialog is prefilled from the current query; the release flag comes from the existing
        ' entry, and the last argument is true only when such a changeable entry exists.
        Using Fenster As New frmAbfrageSpeichern("Abfrage speichern", "In der Datenbank speichern", Me._Titel, Me._Beschreibung,
            (LadeAbfrage IsNot Nothing) AndAlso LadeAbfrage.Freigegeben, Speicher.IstDatenbankadmin, LadeAbfrage IsNot Nothing)
            If Not Fenster.ShowDialog(Me.FindForm) = Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
            Titel = Fenster.Titel
            Beschreibung = Fenster.Beschreibung
            Freigegeben = Fenster.Freigegeben
            NeueNummer = Fenster.AlsNeue
        End Using

        ' Choosing to save as new discards the existing entry, so a fresh one is created below.
        Dim Eintrag As clsGespeicherteAbfrage = If(NeueNummer, Nothing, LadeAbfrage)
        ' Titles are checked only for a new entry or a changed title; renaming "Kunden" to
        ' "kunden" keeps the same entry, because the comparison ignores case.
        If Eintrag Is Nothing OrElse Not String.Equals(Eintrag.Titel, Titel, StringComparison.CurrentCultureIgnoreCase) Then
            Dim Vorhanden As clsGespeicherteAbfrage = Speicher.EigeneMitTitel(Titel)
            ' A clash is another of the user's own queries with this title and a different id;
            ' confirming makes that entry the target, so it takes this definition while the entry
            ' the query came from keeps its old title.
            If Vorhanden IsNot Nothing AndAlso (Eintrag Is Nothing OrElse Not clsGlobalFunctions.GUID_Equal(Vorhanden.GUID_Query, Eintrag.GUID_Query)) Then
                Select Case clsTaskDialog.ZeigeMeldung(Me.FindForm,
                    "Abfrage ersetzen?",
                    "Es gibt bereits eine Abfrage mit dem Titel „" & Titel & ChrW(&H201C) & "." & vbCrLf & vbCrLf &
                    "Soll sie ersetzt werden?", Me._App.Version.AppTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    Case DialogResult.Yes
                        Eintrag = Vorhanden
                        'Akzeptiere, und ersetze den Titel und die anderen Angaben.

                    Case Else
                        Exit Sub
                End Select
            End If
        End If

        If Eintrag Is Nothing Then
            Eintrag = New clsGespeicherteAbfrage
        End If
        Eintrag.Titel = Titel
        Eintrag.Beschreibung = Beschreibung
        Eintrag.Freigegeben = Freigegeben
        ' The definition is stored unformatted and, through DefinitionXml, without connection
        ' details.
        Eintrag.Definition = Me.DefinitionXml.ToString(System.Xml.Linq.SaveOptions.DisableFormatting)
        If Not Speicher.Speichern(Eintrag, True) Then
            Me.ZeigeHinweis("Abfrage nicht gespeichert", "Die Abfrage konnte nicht in der Datenbank gespeichert werden.")
        Else
            ' From here on, the current query is the saved database entry; the file path is
            ' cleared, so a later file save proposes the title as the name.
            Me._GUID_Query = Eintrag.GUID_Query
            Me._Titel = Eintrag.Titel
            Me._Beschreibung = Eintrag.Beschreibung
            Me._Datei = ""
            RaiseEvent GespeicherteGeaendert(Me, EventArgs.Empty)
            RaiseEvent Geaendert(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Lädt die Abfrage aus der Datenbank; <paramref name="GUID_Query"/> ist die Kennung innerhalb der Datenbank.
    ''' Führt die Abfrage noch aus.
    ''' </summary>
    Public Sub OeffneGespeicherte(GUID_Query As String)
        ' A missing entry, or one no longer released to this user, comes back as Nothing.
        Dim Eintrag As clsGespeicherteAbfrage = New clsAbfrageSpeicher(Me._App).Laden(GUID_Query)
        If Eintrag Is Nothing Then
            Me.ZeigeHinweis("Abfrage nicht mehr verfügbar", "Die Abfrage gibt es nicht mehr, oder sie ist nicht mehr freigegeben.")
            ' The list event still fires, so the host can drop the stale entry from its list.
            RaiseEvent GespeicherteGeaendert(Me, EventArgs.Empty)
            Exit Sub
        End If

        Dim Xml As System.Xml.Linq.XElement
        Try
            ' Stored definitions are parsed here; invalid XML is reported, and the current query
            ' stays loaded.
            Xml = System.Xml.Linq.XElement.Parse(Eintrag.Definition)
        Catch ex As Exception
            Me.ZeigeHinweis("Abfrage nicht lesbar", "Die gespeicherte Abfrage ist nicht lesbar." & vbCrLf & vbCrLf & ex.Message)
            Exit Sub
        End Try

        Dim Quelle As SqlDataSource = Me.QuelleAusXml(Xml)
        If Quelle Is Nothing Then
            Exit Sub
            'Die Meldung kam aus «QuelleAusXml».
        End If

        ' A query from the database keeps its id and has no file path.
        Me.Uebernehmen(Quelle, Eintrag.Titel, Eintrag.Beschreibung, Eintrag.GUID_Query, "")
        Me.Ausfuehren()
    End Sub

    ''' <summary>
    ''' Ändert Titel, Beschreibung und Freigabe einer Abfrage.
    ''' </summary>
    Public Sub GespeicherteEigenschaften(GUID_Query As String)
        Dim Speicher As New clsAbfrageSpeicher(Me._App)
        Dim Abfrage As clsGespeicherteAbfrage = Speicher.Laden(GUID_Query)
        ' The method returns silently when the user may not change this entry.
        If Not Speicher.KannAendern(Abfrage) Then
            Exit Sub
        End If

        ' The last argument is False here, so only title, description and release are edited, not
        ' the definition.
        Using Fenster As New frmAbfrageSpeichern("Eigenschaften der Abfrage", "Gespeicherte Abfrage", Abfrage.Titel, Abfrage.Beschreibung, Abfrage.Freigegeben,
            Speicher.IstDatenbankadmin, False)
            If Not Fenster.ShowDialog(Me.FindForm) = Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
            Abfrage.Titel = Fenster.Titel
            Abfrage.Beschreibung = Fenster.Beschreibung
            Abfrage.Freigegeben = Fenster.Freigegeben
        End Using

        If Not Speicher.Speichern(Abfrage, False) Then
            Me.ZeigeHinweis("Eigenschaften nicht gespeichert", "Die Eigenschaften der Abfrage konnten nicht gespeichert werden.")
            Exit Sub
        End If

        ' Title and description of the loaded query are refreshed only when the edited entry is
        ' the one currently shown; the release flag is not kept in this control.
        If clsGlobalFunctions.GUID_Equal(Me._GUID_Query, Abfrage.GUID_Query) Then
            Me._Titel = Abfrage.Titel
            Me._Beschreibung = Abfrage.Beschreibung
            RaiseEvent Geaendert(Me, EventArgs.Empty)
        End If
        RaiseEvent GespeicherteGeaendert(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Ändert die Freigabe für alle anderen Benutzer der Anwendung.
    ''' </summary>
    Public Sub GespeicherteFreigabeUmschalten(GUID_Query As String)
        Dim Speicher As New clsAbfrageSpeicher(Me._App)
        Dim Abfrage As clsGespeicherteAbfrage = Speicher.Laden(GUID_Query)
        ' Only database administrators can toggle the release; for others, and for missing
        ' entries, nothing happens.
        If Abfrage Is Nothing OrElse Not Speicher.IstDatenbankadmin Then
            Exit Sub
        End If
        ' The new state is the opposite of the one just loaded.
        If Not Speicher.SetzeFreigabe(GUID_Query, Not Abfrage.Freigegeben) Then
            Me.ZeigeHinweis("Freigabe nicht geändert", "Die Freigabe der Abfrage konnte nicht geändert werden.")
        End If
        ' Raised even when the change failed, so the host reloads the list either way.
        RaiseEvent GespeicherteGeaendert(Me, EventArgs.Empty)
    End Sub

    '''<summary>
    ''' Löscht die gespeicherte Abfrage.
    '''</summary>
    Public Sub GespeicherteLoeschen(GUID_Query As String)
        Dim Speicher As New clsAbfrageSpeicher(Me._App)
        Dim Abfrage As clsGespeicherteAbfrage = Speicher.Laden(GUID_Query)
        If Not Speicher.KannAendern(Abfrage) Then
            Exit Sub
        End If

        ' ChrW(&H201C) is the closing quotation mark that pairs with the opening „ in German text.
        Dim Text As String = "Soll die Abfrage „" & Abfrage.Titel & ChrW(&H201C) & " gelöscht werden?"
        If Abfrage.Freigegeben Then
            Text &= vbCrLf & vbCrLf & "Sie ist für alle Benutzer freigegeben und verschwindet auch bei ihnen."
        End If
        If clsTaskDialog.ZeigeMeldung(Me.FindForm, "Abfrage löschen?", Text,
            Me._App.Version.AppTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) <> DialogResult.Yes Then
            Exit Sub
        End If

        If Not Speicher.Loeschen(GUID_Query) Then
            Me.ZeigeHinweis("Abfrage nicht gelöscht", "Die Abfrage konnte nicht gelöscht werden.")
        Else
            ' When the deleted entry is the one shown, the query and its result stay on screen,
            ' but it counts as unsaved from now on.
            If clsGlobalFunctions.GUID_Equal(Me._GUID_Query, GUID_Query) Then
                Me._GUID_Query = ""
                RaiseEvent Geaendert(Me, EventArgs.Empty)
            End If
            RaiseEvent GespeicherteGeaendert(Me, EventArgs.Empty)
        End If
    End Sub
#End Region

#Region "Abfragedatei"
    ''' <summary>
    ''' Speichert die Abfrage in einer MultiBaseCS-Abfragedatei (Titel, Beschreibung).
    ''' </summary>
    Public Sub DateiSpeichern()
        If Not Me.HatAbfrage Then
            Exit Sub
        End If

        Dim Titel As String
        Dim Beschreibung As String
        ' All three flags are False, because a file carries no release or administrator status.
        Using Fenster As New frmAbfrageSpeichern("Abfrage als Datei speichern", "Als Datei speichern", Me._Titel, Me._Beschreibung, False, False, False)
            If Not Fenster.ShowDialog(Me.FindForm) = Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
            Titel = Fenster.Titel
            Beschreibung = Fenster.Beschreibung
        End Using

        Dim Datei As String
        Using Fenster As New SaveFileDialog
            With Fenster
                .Title = "Abfrage als Datei speichern"
                .Filter = cDateifilter
                .DefaultExt = cDateiendung
                .AddExtension = True
                .OverwritePrompt = True
                .InitialDirectory = Me.LetzterOrdner()
                ' The suggested name is the current file's name when the query came from a file,
                ' otherwise the title; for example, "Kunden/Orte" becomes "Kunden_Orte".
                .FileName = Dateiname(If(Me._Datei = "", Titel, Path.GetFileNameWithoutExtension(Me._Datei)))

                If Not .ShowDialog(Me) = DialogResult.OK Then
                    Exit Sub
                End If
                Datei = .FileName
            End With
        End Using

        ' The file wraps the definition with a Version attribute, the title and the description;
        ' Oeffnen reads the first child element of Definition back.
        Dim Xml As New XElement(cDateiWurzel,
            New XAttribute("Version", "1"),
            New XElement("Titel", Titel),
            New XElement("Beschreibung", Beschreibung),
            New XElement("Definition", Me.DefinitionXml)
        )
        Try
            Xml.Save(Datei)
        Catch ex As Exception
            Me.ZeigeHinweis("Datei nicht gespeichert", "Die Datei konnte nicht gespeichert werden." & vbCrLf & vbCrLf & ex.Message)
            Exit Sub
        End Try

        Me._Titel = Titel
        Me._Beschreibung = Beschreibung
        ' The query now belongs to this file; its database id is left unchanged.
        Me._Datei = Datei
        Me.MerkeOrdner(Datei)

        RaiseEvent Geaendert(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Öffnet die Abfrage aus einer MultiBaseCS-Abfragedatei. Sie wird dann ausgeführt.
    ''' </summary>
    Public Sub Oeffnen()
        Dim Datei As String
        Using Fenster As New OpenFileDialog
            With Fenster
                .Title = "Abfrage aus Datei öffnen"
                .Filter = cDateifilter
                .CheckFileExists = True
                .InitialDirectory = Me.LetzterOrdner()

                If Not .ShowDialog(Me) = DialogResult.OK Then
                    Exit Sub
                End If
                Datei = .FileName
            End With
        End Using
        ' The folder is remembered before reading, so it is kept even when the file turns out
        ' unreadable.
        Me.MerkeOrdner(Datei)

        Dim Xml As XElement
        Try
            Xml = XElement.Load(Datei)
        Catch ex As Exception
            Me.ZeigeHinweis("Keine lesbare Abfrage", "Die Datei enthält keine lesbare Abfrage." & vbCrLf & vbCrLf & ex.Message)
            Exit Sub
        End Try

        'Original vermerken, wenn es eines gibt:
        Dim Titel As String = Path.GetFileNameWithoutExtension(Datei)
        ' The title defaults to the file name without extension, for example "Kunden" for
        ' "Kunden.mbsquery".
        Dim Beschreibung As String = ""
        ' A file with another root element is handed whole to QuelleAusXml as a bare definition,
        ' which then decides whether it is usable.
        If Xml.Name.LocalName = cDateiWurzel Then
            ' Casting a missing element to String gives Nothing, and in VB Nothing <> "" is False,
            ' so a missing or empty Titel keeps the file name.
            If CType(Xml.Element("Titel"), String) <> "" Then
                Titel = CType(Xml.Element("Titel"), String).Trim
            End If
            ' The If() turns a missing description into an empty string before Trim.
            Beschreibung = If(CType(Xml.Element("Beschreibung"), String), "").Trim
            Xml = Xml.Element("Definition")?.Elements.FirstOrDefault
            If Xml Is Nothing Then
                Me.ZeigeHinweis("Keine Abfrage des Abfragegenerators", "Die Datei enthält keine Abfrage des Abfragegenerators.")
                Exit Sub
            End If
        End If

        Dim Quelle As SqlDataSource = Me.QuelleAusXml(Xml)
        If Quelle Is Nothing Then
            Exit Sub
            'Die Meldung stammt aus «QuelleAusXml».
        End If

        ' A query from a file has no database id.
        Me.Uebernehmen(Quelle, Titel, Beschreibung, "", Datei)
        Me.Ausfuehren()
    End Sub

    ''' <summary>
    ''' Exportiert das Ergebnis in eine Excel-Arbeitsmappe.
    ''' </summary>
    Public Sub ExportExcel()
        If Not Me.HatErgebnis Then
            Exit Sub
        End If

        Dim Datei As String
        Using dlg As New SaveFileDialog
            With dlg
                .Title = "Ergebnis als Excel-Datei speichern"
                .Filter = "Microsoft Excel-Dateien (*.xlsx)|*.xlsx"
                .DefaultExt = "xlsx"
                .AddExtension = True
                .OverwritePrompt = True
                .InitialDirectory = Me.LetzterOrdner()
                ' Without a title, the export is named after the generator itself.
                .FileName = Dateiname(If(Me.Titel = "", cTitel, Me.Titel))

                If Not .ShowDialog(Me) = DialogResult.OK Then
                    Exit Sub
                End If
                Datei = .FileName
            End With
        End Using

        Try
            ' The export is taken from the view, so the grid's current filter and column layout
            ' carry over into the workbook.
            Me._View.ExportToXlsx(Datei)
        Catch ex As Exception
            Me.ZeigeHinweis("Export nicht möglich", "Die Datei konnte nicht gespeichert werden." & vbCrLf & vbCrLf & ex.Message)
            Exit Sub
        End Try
        ' The folder is remembered only after a successful export.
        Me.MerkeOrdner(Datei)
        clsTaskDialog.ZeigeMeldung(Me.FindForm, "Export abgeschlossen", "Der Export wurde erfolgreich abgeschlossen.",
            Me._App.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
    End Sub
#End Region

#Region "Speicherordner und gültige Dateinamen"
    Private Function LetzterOrdner() As String
        ' The value is stored per application title; it falls back to an empty string until a
        ' folder has been remembered.
        Return Me._App.NetObjects.Registry.Get34uFormSetting(Me._App.Version.AppTitle, cRegistryName, "LetzterOrdner", "")
    End Function

    Private Sub MerkeOrdner(Datei As String)
        ' Only the folder of the chosen file is stored, not the file name.
        Me._App.NetObjects.Registry.Save34uFormSetting(Me._App.Version.AppTitle, cRegistryName, "LetzterOrdner", System.IO.Path.GetDirectoryName(Datei))
    End Sub

    Private Shared Function Dateiname(Titel As String) As String
        Dim Ergebnis As String = Titel
        ' Each character that file names do not allow becomes an underscore, then surrounding
        ' blanks are trimmed.
        For Each ch As Char In System.IO.Path.GetInvalidFileNameChars
            Ergebnis = Ergebnis.Replace(ch, "_"c)
        Next ch
        Return Ergebnis.Trim
    End Function
#End Region

#Region "Definition"
    ''' <summary>
    ''' Die XML-Beschreibung der aktuellen Abfrage für eine Abfragedatei wie für die Datenbank, ohne Verbindung.
    ''' </summary>
    Private Function DefinitionXml() As XElement
        ' The Connection element is removed, so stored definitions carry no connection string or
        ' password; loading always uses the application's current connection instead.
        Dim Ergebnis As XElement = Me._Quelle.SaveToXml()
        Ergebnis.Elements("Connection").Remove()
        Return Ergebnis
    End Function

    ''' <summary>
    ''' Das Projekt in XML; <c>Nothing</c> bei einer Widersprüchlichkeit, die der Anwender behebt.
    ''' </summary>
    Private Function QuelleAusXml(Xml As XElement) As SqlDataSource
        ' A connection stored in the XML is dropped before loading, and the application's
        ' connection is assigned again after LoadFromXml, so the source always uses the current
        ' database.
        Xml.Elements("Connection").Remove()
        Dim Ergebnis As New SqlDataSource(Me.Verbindung)
        Try
            Ergebnis.LoadFromXml(Xml)
            Ergebnis.ConnectionParameters = Me.Verbindung
        Catch ex As Exception
            Ergebnis.Dispose()
            Me.ZeigeHinweis("Abfrage nicht lesbar", "Die Abfrage ist nicht lesbar." & vbCrLf & vbCrLf & ex.Message)
            Return Nothing
        End Try

        ' Empty definitions, and any definition holding a query that is not a SelectQuery, such as
        ' custom SQL, are refused and the new source is disposed.
        If Ergebnis.Queries.Count = 0 OrElse Ergebnis.Queries.Any(Function(q As SqlQuery) TypeOf q IsNot SelectQuery) Then
            Ergebnis.Dispose()
            Me.ZeigeHinweis("Keine Abfrage des Abfragegenerators", "Es handelt sich nicht um eine Abfrage des Abfragegenerators; sie wird deshalb nicht geöffnet.")
            Return Nothing
        End If
        Return Ergebnis
    End Function
#End Region

#Region "Datenbankverbindung"
    ''' <summary>
    ''' Die Beschreibung der Datenbankverbindung für den Abfragegenerator.
    ''' <c>Throw New NotSupportedException</c> bei anderen <c>eDBMS</c>-Werten.
    ''' </summary>
    Private Function Verbindung() As DataConnectionParametersBase
        ' The result is an XPO-style connection string, in which the XpoProvider key selects the
        ' DevExpress data provider.
        Return New CustomStringConnectionParameters(XpoVerbindung(Me._App.Database, Me._App.NetObjects.Access))
    End Function

    ''' <summary>
    ''' Builds the connection string from the application's database settings; it is Shared and
    ''' Friend, so other classes in the assembly can use it without a control instance.
    ''' </summary>
    Friend Shared Function XpoVerbindung(Datenbank As clsApplication_Database, Zugriff As clsAccess) As String
        Dim Ergebnis As New DbConnectionStringBuilder()

        ' File databases return early, because they need only a provider and a path, no
        ' credentials.
        Select Case Datenbank.DBMS
            Case eDBMS.SQLite
                Ergebnis.Item("XpoProvider") = "SQLite"
                Ergebnis.Item("Data Source") = Datenbank.DataBasePath
                Return Ergebnis.ConnectionString

            Case eDBMS.OLEDB_MSAccess
                Ergebnis.Item("XpoProvider") = "MSAccess"
                Ergebnis.Item("Provider") = "Microsoft.ACE.OLEDB.12.0"
                Ergebnis.Item("Data Source") = Datenbank.DataBasePath
                Return Ergebnis.ConnectionString
        End Select

        'Eine OLE DB- oder SqlClient-Datenbank:
        Dim Roh As New clsUDLData
        ' Server databases start from the fields of the application's current OLE DB connection.
        Roh.FromConnection(Datenbank.OLEDBConnection)

        ' When the connection uses SQL login but carries no password, the password is taken from
        ' the stored connection data, from DataBasePath if it is set, otherwise from the decrypted
        ' ConnectionString.
        If Not Roh.IntegratedSecurity AndAlso Roh.Password = "" Then
            Dim Verschluesselt As New clsUDLData()
            If Datenbank.DataBasePath.Trim <> "" Then
                Verschluesselt.FromData(Datenbank.DataBasePath)
            Else
                Verschluesselt.FromData(Zugriff.ConnectionString_Decrypt(Datenbank.ConnectionString.Trim))
            End If
            Roh.Password = Verschluesselt.Password
        End If

        Select Case Datenbank.DBMS
            Case eDBMS.MSSQLServerDB
                Ergebnis.Item("XpoProvider") = "MSSqlServer"
                Ergebnis.Item("Data Source") = Roh.DataSource
                Ergebnis.Item("Initial Catalog") = Roh.InitialCatalog
                If Roh.IntegratedSecurity Then
                    Ergebnis.Item("Integrated Security") = "true"
                Else
                    Ergebnis.Item("User ID") = Roh.UserID
                    Ergebnis.Item("Password") = Roh.Password
                End If
                ' Encrypt falls back to "Optional" when the stored connection does not set it.
                Ergebnis.Item("Encrypt") = If(Roh.Encrypt.Trim <> "", Roh.Encrypt.Trim, "Optional")
                If Roh.TrustServerCertificate.Trim <> "" Then
                    Ergebnis.Item("TrustServerCertificate") = Roh.TrustServerCertificate.Trim
                End If

            Case eDBMS.PostgreSQLDB
                Ergebnis.Item("XpoProvider") = "Postgres"
                ' The server name is preferably taken without its port, and the port goes into its
                ' own key when one is known.
                Ergebnis.Item("Server") = If(Roh.DataSourceWithoutPort.Trim <> "", Roh.DataSourceWithoutPort, Roh.DataSource)
                If Roh.Port.Trim <> "" Then
                    Ergebnis.Item("Port") = Roh.Port
                End If
                Ergebnis.Item("Database") = Roh.InitialCatalog
                Ergebnis.Item("User ID") = Roh.UserID
                Ergebnis.Item("Password") = Roh.Password
                Ergebnis.Item("Encoding") = "UNICODE"

            Case eDBMS.OLEDB_OracleDirekt
                Ergebnis.Item("XpoProvider") = "ODPManaged"
                Ergebnis.Item("Data Source") = Roh.DataSource
                Ergebnis.Item("User ID") = Roh.UserID
                Ergebnis.Item("Password") = Roh.Password

            ' Any other kind of database throws; Verbindung passes the exception on to its
            ' callers.
            Case Else
                Throw New NotSupportedException("Der Abfragegenerator unterstützt die angebundene Datenbank (" & Datenbank.DBMSText & ") nicht.")
        End Select

        Return Ergebnis.ConnectionString
    End Function
#End Region

#Region "Ereignisse"
    Private Sub View_CustomDrawEmptyForeground(sender As Object, e As CustomDrawEventArgs)
        ' The hint is drawn only while no result is bound, which includes the state after a failed
        ' run.
        If Me.HatErgebnis Then
            Exit Sub
        End If

        Dim Anweisung As String = "Noch keine Abfrage." & vbCrLf & vbCrLf &
            "Über «Neue Abfrage» im Menüband öffnet sich der Abfragegenerator. Dort lassen sich" & vbCrLf &
            "Tabellen und Sichten der Datenbank verknüpfen, Felder auswählen, filtern und sortieren." & vbCrLf & vbCrLf &
            "Gespeicherte Abfragen öffnen sich per Doppelklick im Werkzeugbereich der Modulauswahl."
        ' The StringFormat centres the hint both ways within the empty area and is disposed after
        ' drawing.
        Using Format = New StringFormat With {
                .Alignment = StringAlignment.Center,
                .LineAlignment = StringAlignment.Center
            }
            e.Cache.DrawString(Anweisung, e.Appearance.Font, e.Cache.GetSolidBrush(SystemColors.GrayText), e.Bounds, Format)
        End Using

        ' Marking the event handled suppresses the grid's default empty-area drawing.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Forwards filter and selection changes of the view as Geaendert, with this control as sender.
    ''' </summary>
    Private Sub View_Geaendert(sender As Object, e As EventArgs)
        RaiseEvent Geaendert(Me, EventArgs.Empty)
    End Sub
#End Region

#Region "Bildschirmausgabe"
    ''' <summary>
    ''' Every notice of this control goes through here as an OK box with an exclamation icon, titled
    ''' with the application title.
    ''' </summary>
    Private Sub ZeigeHinweis(Hauptanweisung As String, Text As String)
        clsTaskDialog.ZeigeMeldung(Me.FindForm, Hauptanweisung, Text, Me._App.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
    End Sub
#End Region

#Region "Freigabe"
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            ' The grid is unbound before the source is disposed, then the child controls are
            ' disposed; _Quelle is set to Nothing, so a later call finds no source.
            Me._Grid.DataSource = Nothing
            Me._Quelle?.Dispose()
            Me._Quelle = Nothing
            Me._Sql.Dispose()
            Me._Grid.Dispose()
            Me._View.Dispose()
            Me._Split.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

End Class
End Namespace
