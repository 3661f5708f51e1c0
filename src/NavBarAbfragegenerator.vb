' Shows the saved queries of the database as a read-only list grouped by their group, inside a
' titled group box, and turns double-click, keys and the context menu into ActionTriggered events.
' Aktualisieren reloads the list through clsAbfrageSpeicher and also sets the availability and
' database-admin flags that the menu, the Delete key and the empty-list text read later. Every
' gesture turns a row handle into a query through AbfrageAn and reports it through Melde, which
' ignores Nothing. Application must be set before a refresh loads anything and before the context
' menu can appear, because the menu icons come from it.
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.Standard.RessourcenFiles
Imports MultiBaseCS.DevEx

Public Class NavBarAbfragegenerator
    Inherits NORNERIO.Standard.Controls.DevEx.ctlBase
    Implements INavBarModule

    ''' <summary>Anzahl der Zeilen, die die Beschreibung in der Vorschau einnimmt (Zeilenhöhe wird darauf berechnet)</summary>
    Private Const cZeilenBeschreibung As Integer = 2

#Region "Member"

    Private _App As clsApplication = Nothing
    ''' <summary>
    ''' The object bound as the grid's data source; CustomColumnDisplayText indexes it by
    ''' list-source row, so it must stay the same list the grid shows. Each refresh replaces it.
    ''' </summary>
    Private _Liste As New List(Of clsGespeicherteAbfrage)
    ''' <summary>
    ''' Starts True, so the empty-list text speaks of no saved queries until a refresh reports that
    ''' the table is missing.
    ''' </summary>
    Private _Verfuegbar As Boolean = True
    ''' <summary>
    ''' Set on every refresh; it controls the share toggle in the menu and whether shared queries of
    ''' other users may be changed.
    ''' </summary>
    Private _IstDatenbankadmin As Boolean = False

    Private ReadOnly _Gruppe As New GroupControl
    Private ReadOnly _Grid As New GridControl
    Private ReadOnly _View As New GridView

    Private ReadOnly _colTitel As New GridColumn
    Private ReadOnly _colGruppe As New GridColumn

    Private ReadOnly _Tipps As New ToolTipController

#End Region

    Public Event ActionTriggered As INavBarModule.ActionTriggeredEventHandler Implements INavBarModule.ActionTriggered

#Region "Konstruktor"

    Public Sub New()
        MyBase.SuspendLayout()

        With _colTitel
            .Name = "colTitel"
            .FieldName = "Titel"
            .Caption = "Titel"
            .Visible = True
            .VisibleIndex = 0
        End With

        With _colGruppe
            .Name = "colGruppe"
            .FieldName = "Gruppe"
            .Caption = "Gruppe"
            ' GroupIndex 0 places the rows under group rows by their Gruppe value, with the groups
            ' in descending order.
            .GroupIndex = 0
            .SortOrder = DevExpress.Data.ColumnSortOrder.Descending
        End With

        With _View
            .GridControl = _Grid

            .Columns.AddRange({_colTitel, _colGruppe})

            ' Reine Navigation und Auswahl — kein Bearbeiten, kein Gruppieren am Raster
            .OptionsBehavior.Editable = False
            .OptionsBehavior.ReadOnly = True
            .OptionsBehavior.AutoExpandAllGroups = True
            .OptionsCustomization.AllowGroup = False
            .OptionsCustomization.AllowSort = False
            .OptionsCustomization.AllowFilter = False
            .OptionsMenu.EnableColumnMenu = False
            .OptionsMenu.EnableGroupPanelMenu = False
            .OptionsMenu.EnableGroupRowMenu = False
            .OptionsSelection.EnableAppearanceFocusedCell = False

            ' Zellen schlicht halten: keine Spaltenköpfe, kein Indikator, keine senkrechten Linien
            .OptionsView.ShowColumnHeaders = False
            .OptionsView.ShowIndicator = False
            .OptionsView.ShowGroupPanel = False
            .OptionsView.ShowVerticalLines = DefaultBoolean.False
            ' Den Kopf rendert die Gruppe als GroupBox (GroupControl)

            ' Die Beschreibung als Vorschauzeile unter dem Titel; die Höhe ergibt sich
            ' aus der fixen Zeilenzahl (siehe MeasurePreviewHeight unten)
            .OptionsView.ColumnAutoWidth = True
            .OptionsView.ShowPreview = True
            .OptionsView.AutoCalcPreviewLineCount = False
            .PreviewLineCount = cZeilenBeschreibung
            .PreviewFieldName = "Beschreibung"

            ' Gefüllte Zeile ohne sichtbare Fokuslinie — Rahmen sähe nicht wie eine Zeile aus
            .FocusRectStyle = DrawFocusRectStyle.None
        End With

        With _Grid
            .Name = "GridAbfragen"
            .AccessibleName = "Gespeicherte Abfragen"
            .AccessibleDescription = "Eigene und freigegebene Abfragen der Datenbank. " &
                "Eingabetaste oder Doppelklick öffnet die gewählte Abfrage, das Kontextmenü bietet weitere Befehle."
            .Dock = DockStyle.Fill
            .MainView = _View
            .ViewCollection.Add(_View)
            ' The controller whose GetActiveObjectInfo handler builds the per-row tooltip.
            .ToolTipController = _Tipps
        End With

        ' Die Gruppe als GroupBox um die Liste
        With _Gruppe
            .Name = "GruppeAbfragen"
            .Text = "Gespeicherte Abfragen"
            .Dock = DockStyle.Fill
            .Controls.Add(_Grid)
        End With
        MyBase.Controls.Add(_Gruppe)

        MyBase.Name = "NavBarAbfragegenerator"
        MyBase.ResumeLayout(False)

        ' Event-Handler
        AddHandler _View.DoubleClick, AddressOf View_DoubleClick
        AddHandler _View.KeyDown, AddressOf View_KeyDown
        AddHandler _View.MeasurePreviewHeight, AddressOf View_MeasurePreviewHeight
        AddHandler _View.CustomColumnDisplayText, AddressOf View_CustomColumnDisplayText
        AddHandler _View.CustomDrawEmptyForeground, AddressOf View_CustomDrawEmptyForeground
        AddHandler _Grid.MouseUp, AddressOf Grid_MouseUp

        AddHandler _Tipps.GetActiveObjectInfo, AddressOf Tipps_GetActiveObjectInfo

    End Sub

#End Region

#Region "INavBarModule"

    Public ReadOnly Property Modul As ShortcutBar.eModule Implements INavBarModule.Modul
        Get
            Return ShortcutBar.eModule.Abfragegenerator
        End Get
    End Property

    Public Property Application As clsApplication Implements INavBarModule.Application
        Get
            Return _App
        End Get
        Set(value As clsApplication)
            ' A Nothing assignment is ignored, so once set the application cannot be cleared
            ' through this property.
            If value Is Nothing Then
                Exit Property
            End If
            _App = value
        End Set
    End Property

    Public Sub ActivateModule() Implements INavBarModule.ActivateModule
        ' Every activation reloads the list from the database.
        Aktualisieren()
    End Sub

    Public Sub Aktualisieren()
        ' Without an application or an OLE DB connection the refresh is skipped and the grid keeps
        ' its previous rows.
        If _App Is Nothing OrElse _App.Database.OLEDBConnection Is Nothing Then
            Exit Sub
        End If

        ' Die Auswahl über die ID sichern und nach dem Neuladen wiederherstellen
        Dim lGewaehlteID As String = If(Gewaehlte()?.GUID_Query, "")

        Dim lSpeicher As New clsAbfrageSpeicher(_App)
        _Verfuegbar = lSpeicher.IstVerfuegbar
        _IstDatenbankadmin = lSpeicher.IstDatenbankadmin
        ' A new list object each time; it is bound below, replacing the previous binding.
        _Liste = lSpeicher.Liste()

        _Grid.DataSource = _Liste
        ' Groups are expanded before the restore so the matching row can take the focus visibly.
        _View.ExpandAllGroups()

        If lGewaehlteID <> "" Then
            ' Data row handles 0 to DataRowCount-1 follow the view's grouped and sorted order, and
            ' the first row with the saved GUID gets the focus. If that query no longer exists,
            ' the focus stays wherever the grid placed it after rebinding.
            For lZeile As Integer = 0 To _View.DataRowCount - 1
                Dim lAbfrage As clsGespeicherteAbfrage = TryCast(_View.GetRow(lZeile), clsGespeicherteAbfrage)
                If lAbfrage IsNot Nothing AndAlso lAbfrage.GUID_Query = lGewaehlteID Then
                    _View.FocusedRowHandle = lZeile
                    Exit For
                End If
            Next
        End If
    End Sub

#End Region

#Region "Auswahl und Aktionen"

    ''' <summary>
    ''' TryCast makes the result Nothing whenever the focused row is not a query row.
    ''' </summary>
    Private Function Gewaehlte() As clsGespeicherteAbfrage
        Return TryCast(_View.GetRow(_View.FocusedRowHandle), clsGespeicherteAbfrage)
    End Function

    ''' <summary>
    ''' IsDataRow rejects group-row and invalid handles, so they yield Nothing; every caller passes
    ''' the result to Melde or KannAendern, and both accept Nothing.
    ''' </summary>
    Private Function AbfrageAn(ByVal Zeile As Integer) As clsGespeicherteAbfrage
        If Not _View.IsDataRow(Zeile) Then
            Return Nothing
        End If
        Return TryCast(_View.GetRow(Zeile), clsGespeicherteAbfrage)
    End Function

    ''' <summary>Eigene Abfragen durchgehend, freigegebene fremde nur für den Datenbankbesitzer.</summary>
    Private Function KannAendern(ByVal Abfrage As clsGespeicherteAbfrage) As Boolean
        ' Example: another user's query that is shared can be changed only when _IstDatenbankadmin
        ' is True; another user's query that is not shared can never be changed.
        Return Abfrage IsNot Nothing AndAlso (Abfrage.IstEigene OrElse (_IstDatenbankadmin AndAlso Abfrage.Freigegeben))
    End Function

    ''' <summary>Meldet die Aktion mit Modul und gewählter Abfrage an die Anwendung.</summary>
    Private Sub Melde(ByVal Aktion As clsEnums.eMenuConstants, ByVal Abfrage As clsGespeicherteAbfrage)
        If Abfrage Is Nothing Then
            Exit Sub
        End If
        ' Listeners receive only the module, the action and the query's GUID, not the query
        ' object.
        RaiseEvent ActionTriggered(Me, New NavBarActionEventArgs(Modul, Aktion, Abfrage.GUID_Query))
    End Sub

#End Region

#Region "Event-Handler"

    Private Sub View_DoubleClick(sender As Object, e As EventArgs)
        ' The double-click arguments carry no position, so the current cursor position is
        ' converted to grid coordinates for the hit test; clicks on group rows or empty space
        ' report nothing.
        Dim lInfo As GridHitInfo = _View.CalcHitInfo(_Grid.PointToClient(Control.MousePosition))
        If Not lInfo.InRow Then
            Exit Sub
        End If
        Melde(clsEnums.eMenuConstants.Abfrage_NachrichtOeffnen, AbfrageAn(lInfo.RowHandle))
    End Sub

    Private Sub View_KeyDown(sender As Object, e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Enter
                ' On a group row Melde receives Nothing and reports nothing, but the key is still
                ' marked as handled.
                Melde(clsEnums.eMenuConstants.Abfrage_NachrichtOeffnen, AbfrageAn(_View.FocusedRowHandle))
                e.Handled = True
            Case Keys.Delete
                ' If changing is not allowed, the key is consumed without any action or message.
                If KannAendern(AbfrageAn(_View.FocusedRowHandle)) Then
                    Melde(clsEnums.eMenuConstants.Abfrage_NachrichtLoeschen, AbfrageAn(_View.FocusedRowHandle))
                End If
                e.Handled = True
            Case Keys.F5
                Aktualisieren()
                e.Handled = True
        End Select
    End Sub

    Private Sub Grid_MouseUp(sender As Object, e As MouseEventArgs)
        ' _App is required because Eintrag loads every menu icon through it.
        If e.Button <> MouseButtons.Right OrElse _App Is Nothing Then
            Exit Sub
        End If

        Dim lInfo As GridHitInfo = _View.CalcHitInfo(e.Location)
        Dim lAbfrage As clsGespeicherteAbfrage = Nothing
        If lInfo.InRow Then
            lAbfrage = AbfrageAn(lInfo.RowHandle)
            If lAbfrage IsNot Nothing Then
                ' Right-clicking a query row focuses it first, so a refresh chosen from this menu
                ' keeps that row selected.
                _View.FocusedRowHandle = lInfo.RowHandle
            End If
        End If

        ' A new menu is built on every right click; the lambdas capture lAbfrage, so each action
        ' applies to the clicked row even if the focus changes before the click.
        Dim lMenu As New DXPopupMenu
        If lAbfrage IsNot Nothing Then
            lMenu.Items.Add(Eintrag("Öffnen", eIcons16.AbfragegeneratorOeffnen, Sub() Melde(clsEnums.eMenuConstants.Abfrage_NachrichtOeffnen, lAbfrage)))
            Dim lEigenschaften As DXMenuItem = Eintrag("Eigenschaften …", eIcons16.AbfragegeneratorEigenschaften, Sub() Melde(clsEnums.eMenuConstants.Abfrage_NachrichtEigenschaften, lAbfrage))
            ' Properties stays visible but is disabled when KannAendern refuses, and Delete below
            ' follows the same rule.
            lEigenschaften.Enabled = KannAendern(lAbfrage)
            lMenu.Items.Add(lEigenschaften)
            ' Freigabe schaltet nur der Datenbankbesitzer um
            If _IstDatenbankadmin Then
                ' The caption reflects the current share state, so one entry both shares and
                ' unshares.
                lMenu.Items.Add(Eintrag(If(lAbfrage.Freigegeben, "Freigabe aufheben", "Für alle Benutzer freigeben"),
                    eIcons16.AbfragegeneratorFreigeben, Sub() Melde(clsEnums.eMenuConstants.Abfrage_NachrichtFreigabeAendern, lAbfrage)))
            End If
            Dim lLoeschen As DXMenuItem = Eintrag("Löschen", eIcons16.AbfragegeneratorLoeschen, Sub() Melde(clsEnums.eMenuConstants.Abfrage_NachrichtLoeschen, lAbfrage))
            lLoeschen.Enabled = KannAendern(lAbfrage)
            lLoeschen.BeginGroup = True
            lMenu.Items.Add(lLoeschen)
        End If

        Dim lAktualisieren As DXMenuItem = Eintrag("Liste aktualisieren", eIcons16.AbfragegeneratorAktualisieren, Sub() Aktualisieren())
        ' The separator appears only when query entries come before it; a click on empty space
        ' shows this single entry.
        lAktualisieren.BeginGroup = (lMenu.Items.Count > 0)
        lMenu.Items.Add(lAktualisieren)
        lMenu.ShowPopup(_Grid, e.Location)
    End Sub

    Private Function Eintrag(ByVal Text As String, ByVal Bild As eIcons16, ByVal Aktion As Action) As DXMenuItem
        ' Wraps the parameterless action as the click handler, ignoring the sender and the event
        ' arguments.
        Dim lEintrag As New DXMenuItem(Text, Sub(s, a) Aktion.Invoke())
        lEintrag.ImageOptions.Image = _App.NetObjects.RessourcenFiles.GetImage(Bild)
        Return lEintrag
    End Function

    Private Sub View_MeasurePreviewHeight(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowHeightEventArgs)
        ' Ohne Beschreibung keine Vorschauzeile; sonst gilt die fixe Zeilenzahl
        Dim lAbfrage As clsGespeicherteAbfrage = AbfrageAn(e.RowHandle)
        If lAbfrage Is Nothing OrElse lAbfrage.Beschreibung = "" Then
            ' Group rows also get 0, because AbfrageAn returns Nothing for them; rows with a
            ' description keep the height the grid calculated.
            e.RowHeight = 0
        End If
    End Sub

    Private Sub View_CustomColumnDisplayText(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs)
        ' ListSourceRowIndex indexes the bound list directly, independent of grouping and sorting;
        ' the bounds check skips indexes outside _Liste. Example: an own, shared query titled
        ' "Umsatz" shows as "Umsatz (freigegeben)", while shared queries of other users get no
        ' suffix.
        If e.Column Is _colTitel AndAlso e.ListSourceRowIndex >= 0 AndAlso e.ListSourceRowIndex < _Liste.Count Then
            With _Liste(e.ListSourceRowIndex)
                If .IstEigene AndAlso .Freigegeben Then
                    e.DisplayText &= " (freigegeben)"
                End If
            End With
        End If
    End Sub

    Private Sub Tipps_GetActiveObjectInfo(ByVal sender As Object, ByVal e As DevExpress.Utils.ToolTipControllerGetActiveObjectInfoEventArgs)
        ' Only the grid gets tooltips from this handler; group rows and empty space get none.
        If e.SelectedControl IsNot _Grid Then
            Exit Sub
        End If
        Dim lInfo As GridHitInfo = _View.CalcHitInfo(e.ControlMousePosition)
        If Not lInfo.InRow Then
            Exit Sub
        End If
        Dim lAbfrage As clsGespeicherteAbfrage = AbfrageAn(lInfo.RowHandle)
        If lAbfrage Is Nothing Then
            Exit Sub
        End If

        ' The tooltip text is the description or a placeholder, then a share note after a blank
        ' line, then the last change when Geaendert is later than Date.MinValue, formatted with
        ' the general short date-time pattern of the current culture.
        Dim lText As String = If(lAbfrage.Beschreibung <> "", lAbfrage.Beschreibung, "Keine Beschreibung.")
        If lAbfrage.Freigegeben Then
            lText &= vbNewLine & vbNewLine & "Für alle Benutzer freigegeben."
        End If
        If lAbfrage.Geaendert > Date.MinValue Then
            lText &= vbNewLine & "Zuletzt geändert: " & lAbfrage.Geaendert.ToString("g")
        End If
        ' Using the GUID as the tooltip object makes the tooltip refresh when the mouse moves to
        ' another query.
        e.Info = New DevExpress.Utils.ToolTipControlInfo(lAbfrage.GUID_Query, lText, lAbfrage.Titel)
    End Sub

    Private Sub View_CustomDrawEmptyForeground(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs)
        ' Als eigener Text statt als Raster-Hinweis.
        ' Die Liste ist nur unbenutzbar, wenn ihre Tabelle in der Datenbank fehlt.
        Dim lText As String
        ' The text depends on the availability flag from the last refresh, so before any refresh
        ' the "no queries yet" text appears.
        If Not _Verfuegbar Then
            lText = "Die Datenbank hat noch keine Tabelle für gespeicherte Abfragen. " &
                "Sie entsteht beim Aktualisieren der Tabellenstruktur."
        Else
            lText = "Noch keine gespeicherten Abfragen." & vbNewLine & vbNewLine &
                "Über «Abfrage speichern» im Menüband erscheint die aktuelle Abfrage hier."
        End If

        Dim lBereich As Rectangle = e.Bounds
        ' Leaves an 8-pixel margin on every side; the text is centred horizontally and aligned to
        ' the top.
        lBereich.Inflate(-8, -8)
        Using lSeitenAnordnung As New StringFormat With {
                .Alignment = StringAlignment.Center,
                .LineAlignment = StringAlignment.Near}
            e.Cache.DrawString(lText, e.Appearance.Font, e.Cache.GetSolidBrush(SystemColors.GrayText), lBereich, lSeitenAnordnung)
        End Using
        ' Marking the event as handled suppresses the grid's default drawing of the empty area.
        e.Handled = True
    End Sub

#End Region

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' The data source is detached before the grid is disposed; the tooltip controller,
            ' columns and view go before the grid, and the grid before its group box.
            _Grid.DataSource = Nothing
            _Tipps.Dispose()
            _colTitel.Dispose()
            _colGruppe.Dispose()
            _View.Dispose()
            _Grid.Dispose()
            _Gruppe.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
