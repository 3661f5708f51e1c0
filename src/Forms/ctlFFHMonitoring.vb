' FFH monitoring: ratings (A/B/C = 1..3) of species (EHZ) or habitat types (GA) per site and year in
' tblFFHBewertungen, with a summary page and the observations of the chosen species/habitat type.
Imports DevExpress.Utils.Menu
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.UserControls.DevEx

Namespace Global.NORNERIO.MultiBaseCS.Forms.DevEx

    ''' <summary>The three pages of the FFH monitoring.</summary>
    Public Class ctlFFHMonitoringArten
        Inherits TabControl

        ''' <summary>
        ''' The order of these values must match the order of the tabs added in the constructor
        ''' below, because SelectedPage casts the tab index straight to this enum: Eingabe = 0 is
        ''' the ratings tab, Uebersicht = 1 the observations tab and Monitoringdaten = 2 the summary
        ''' tab.
        ''' </summary>
        Public Enum ePages_FFHMonitoring
            Eingabe
            Uebersicht
            Monitoringdaten
        End Enum

        ''' <summary>
        ''' The tabs are added in enum order, and ctlFFHMonitoring fills them by index (0 ratings, 1
        ''' observations, 2 summary), so reordering here also means changing the enum and those
        ''' indexes.
        ''' </summary>
        Public Sub New()
            TabPages.Add("Bewertungen")
            TabPages.Add("Beobachtungen")
            TabPages.Add("Zusammenfassung")
        End Sub
    End Class

    ''' <summary>
    ''' Edits the ratings of tblFFHBewertungen in a grid, lists the matching observations of
    ''' tblDaten and summarises ratings by year and grade. The species/habitat-type and year
    ''' selectors live outside and are handed in with SetAuswahlControls. Opening observations,
    ''' groups and the wait bar is left to the host through events.
    ''' </summary>
    Public Class ctlFFHMonitoring
        Inherits UserControl

        ''' <summary>
        ''' The type decides through IsLRT which key column the queries filter on (ID_Art for EHZ,
        ''' ID_LRT for GA) and which pair of selectors is shown and read.
        ''' </summary>
        Public Enum eMonitoringType
            EHZ
            GA
        End Enum

        ''' <summary>
        ''' Both GUIDs come from the observations grid's context menu, and ShowEingabe also comes
        ''' from BeobachtungAnlegen after a new observation is inserted.
        ''' </summary>
        Public Event ShowGroup(GUID_Group As String)
        Public Event ShowEingabe(GUID_Daten As String)
        ''' <summary>
        ''' RefreshControl raises these two as a pair around its queries, and raises neither when
        ''' there is no connection.
        ''' </summary>
        Public Event ShowWaitBar(Caption As String)
        Public Event CloseWaitBar()
        Public Event BewertungenLoaded()
        Public Event OrtsdatenGeladen()
        Public Event MonitoringTypeChanged()
        Public Event SetBundesland(Bundesland As NORNERIO.Standard.BaseClasses.Enums.eBundeslaender)

        ''' <summary>
        ''' One list serves the ratings SELECT, the grid's columns, the columns written by Speichern
        ''' and the columns copied by CopyBewertungen; the key GUID_Bewertung is kept apart and
        ''' prepended where it is needed.
        ''' </summary>
        Private Shared ReadOnly cSpalten() As String = {"ID_Art", "ID_LRT", "GUID_Ort", "Jahr", "Bewertung", "Bemerkung"}
        ''' <summary>
        ''' Maps the stored grade to the letter shown in the grids, so a stored 2 reads as B.
        ''' </summary>
        Private Shared ReadOnly cBewertungen As New Dictionary(Of String, String) From {{"1", "A"}, {"2", "B"}, {"3", "C"}}
        ''' <summary>
        ''' Declared WithEvents so that _Seiten_SelectedIndexChanged can react to page changes.
        ''' </summary>
        Private WithEvents _Seiten As New ctlFFHMonitoringArten With {.Dock = DockStyle.Fill}
        ''' <summary>
        ''' The grid's own new row is turned off; LeereZeile instead appends a blank row to the
        ''' bound table, which the user fills in.
        ''' </summary>
        Private ReadOnly _Bewertungen As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToDeleteRows = True, .AllowUserToAddRows = False}
        Private ReadOnly _Uebersicht As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}
        ''' <summary>
        ''' Full-row selection makes CurrentRow the observation the context-menu entries act on.
        ''' </summary>
        Private ReadOnly _Beobachtungen As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
                                                                    .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .ContextMenuStrip = New ContextMenuStrip}
        Private _App As clsApplication
        Private _MonitoringType As eMonitoringType = eMonitoringType.EHZ
        Private _IsWriteProtected As Boolean
        ''' <summary>
        ''' Each selector may be Nothing, for example before SetAuswahlControls, so every use checks
        ''' for it or goes through Auswahl() and Jahr().
        ''' </summary>
        Private _Arten, _ArtenJahre, _LRT, _LRTJahre As FFH_AuswahlBase

        Public Property IsShowGesamtbewertungen As Boolean = True
        Public Property IsShowParameterInfos As Boolean
        Public Property IsShowOrtsdaten As Boolean = True
        Public Property IsShowZusatzinfos As Boolean
        Public Property IsShowEmptyParameters As Boolean

        Public Sub New()
            ' the keys are not shown (they keep the default values of the species or habitat type); the rating reads as A, B or C (stored as 1, 2, 3)
            NamenSpalte.Spalten(_Bewertungen, "GUID_Bewertung, " & String.Join(", ", cSpalten), "GUID_Bewertung", "ID_Art", "ID_LRT")
            ' The grade column shows A, B or C through cBewertungen instead of the stored number.
            NamenSpalte.Setze(_Bewertungen, "Bewertung", "Bewertung", cBewertungen)
            NamenSpalte.Spalten(_Uebersicht, "Jahr, Bewertung, Anzahl")
            NamenSpalte.Setze(_Uebersicht, "Bewertung", "Bewertung", cBewertungen)
            NamenSpalte.Spalten(_Beobachtungen, "GUID_Daten, GUID_Group, ID_Art, Datum, Anzahl, GUID_Ort, Bemerkung", "GUID_Daten", "GUID_Group")
            ' Tab index 0 gets the ratings, 1 the observations and 2 the summary, matching
            ' Eingabe, Uebersicht and Monitoringdaten.
            _Seiten.TabPages(0).Controls.Add(_Bewertungen)
            _Seiten.TabPages(1).Controls.Add(_Beobachtungen)
            _Seiten.TabPages(2).Controls.Add(_Uebersicht)
            Controls.Add(_Seiten)
            ' Once the blank row is typed into, it is no longer blank, so LeereZeile appends the
            ' next one.
            AddHandler _Bewertungen.CellValueChanged, Sub() LeereZeile()
            ' Both entries do nothing without a current row; for the group, Convert.ToString turns
            ' a database null into an empty string.
            _Beobachtungen.ContextMenuStrip.Items.Add("In der Eingabe öffnen", Nothing, Sub() If Beobachtung() IsNot Nothing Then RaiseEvent ShowEingabe(CStr(Beobachtung()("GUID_Daten"))))
            _Beobachtungen.ContextMenuStrip.Items.Add("Gruppe öffnen", Nothing, Sub() If Beobachtung() IsNot Nothing Then RaiseEvent ShowGroup(Convert.ToString(Beobachtung()("GUID_Group"))))
        End Sub

        Public Property Application As clsApplication
            Get
                Return _App
            End Get
            Set(value As clsApplication)
                ' Setting the application first passes it on to the selectors, then forces a
                ' reload, which returns early while there is no connection.
                _App = value
                RefreshCombos()
                RefreshControl(True)
            End Set
        End Property

        Public Property IsWriteProtected As Boolean
            Get
                Return _IsWriteProtected
            End Get
            Set(value As Boolean)
                ' Besides locking the grid, this lets LeereZeile add a blank row; when protected,
                ' no blank row is added.
                _IsWriteProtected = value
                _Bewertungen.ReadOnly = value
                LeereZeile()
            End Set
        End Property

        ''' <summary>EHZ = species, GA = habitat types.</summary>
        Public Property MonitoringType As eMonitoringType
            Get
                Return _MonitoringType
            End Get
            Set(value As eMonitoringType)
                ' An unchanged value returns early, so no reload and no MonitoringTypeChanged.
                If _MonitoringType = value Then Return
                _MonitoringType = value
                ' The selectors are switched before reloading, because RefreshControl reads
                ' Kontext() from the selector of the new type.
                AuswahlZeigen()
                RefreshControl(True)
                RaiseEvent MonitoringTypeChanged()
            End Set
        End Property

        Public Property SelectedPage As ctlFFHMonitoringArten.ePages_FFHMonitoring
            Get
                ' This relies on the tab order matching the enum.
                Return CType(_Seiten.SelectedIndex, ctlFFHMonitoringArten.ePages_FFHMonitoring)
            End Get
            Set(value As ctlFFHMonitoringArten.ePages_FFHMonitoring)
                _Seiten.SelectedIndex = CInt(value)
            End Set
        End Property

        Private ReadOnly Property IsLRT As Boolean
            Get
                Return _MonitoringType = eMonitoringType.GA
            End Get
        End Property

        Private Function Auswahl() As FFH_AuswahlBase
            ' Only the species or habitat-type selectors are returned; the year selectors are read
            ' by Jahr().
            Return If(IsLRT, _LRT, _Arten)
        End Function

        ''' <summary>Species or habitat type chosen in the navigation pane (0 = none).</summary>
        Private Function Kontext() As Integer
            ' A result of 0 means nothing is chosen, which turns off storing, the site menus, new
            ' observations and the survey sheet.
            Return If(Auswahl() Is Nothing, 0, Auswahl().ID)
        End Function

        Private Function Jahr() As Integer
            ' A result of 0 stands for all years, both in the summary query and in
            ' ShowErfassungsbogen.
            Dim J = If(IsLRT, _LRTJahre, _ArtenJahre)
            Return If(J Is Nothing, 0, J.ID)
        End Function

        Public Sub SetAuswahlControls(Arten As FFH_Selector, ArtenJahre As FFH_Summary_Selector, LRT As FFHLRT_Selector, LRTJahre As FFHLRT_Summary_Selector)
            _Arten = Arten : _ArtenJahre = ArtenJahre : _LRT = LRT : _LRTJahre = LRTJahre
            For Each A In {_Arten, _ArtenJahre, _LRT, _LRTJahre}
                If A Is Nothing Then Continue For
                ' Removing before adding keeps the handler attached only once if the same selector
                ' is passed again; removing a handler that is not attached does nothing.
                RemoveHandler A.AuswahlGeaendert, AddressOf Auswahl_Geaendert
                AddHandler A.AuswahlGeaendert, AddressOf Auswahl_Geaendert
            Next
            AuswahlZeigen()
        End Sub

        ' Pending rating changes are stored before another species/habitat type is loaded.
        Private Sub Auswahl_Geaendert()
            ' Storing has to come first, because the forced reload binds the ratings grid to a new
            ' table, so the old table's unsaved rows would be gone.
            FFH_Bewertungen_Store()
            RefreshControl(True)
        End Sub

        ' Shows the selector of the monitoring type: the species/habitat list, on the summary page (Monitoringdaten) the year list.
        Private Sub AuswahlZeigen()
            ' Exactly one of the four can be visible. With GA on the summary page only _LRTJahre
            ' shows; with EHZ on the ratings page only _Arten shows.
            Dim Seite = SelectedPage
            If _Arten IsNot Nothing Then _Arten.Visible = Not IsLRT AndAlso Seite <> ctlFFHMonitoringArten.ePages_FFHMonitoring.Monitoringdaten
            If _ArtenJahre IsNot Nothing Then _ArtenJahre.Visible = Not IsLRT AndAlso Seite = ctlFFHMonitoringArten.ePages_FFHMonitoring.Monitoringdaten
            If _LRT IsNot Nothing Then _LRT.Visible = IsLRT AndAlso Seite <> ctlFFHMonitoringArten.ePages_FFHMonitoring.Monitoringdaten
            If _LRTJahre IsNot Nothing Then _LRTJahre.Visible = IsLRT AndAlso Seite = ctlFFHMonitoringArten.ePages_FFHMonitoring.Monitoringdaten
        End Sub

        Private Sub _Seiten_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _Seiten.SelectedIndexChanged
            ' Each page change reloads the page now shown from the database.
            AuswahlZeigen()
            RefreshControl(False)
        End Sub

        Public Sub RefreshCombos()
            For Each A In {_Arten, _ArtenJahre, _LRT, _LRTJahre}
                If A IsNot Nothing Then A.Application = _App
            Next
        End Sub

        ''' <summary>Reloads the page shown.</summary>
        Public Sub RefreshControl(IsForce As Boolean)
            ' While there is no connection nothing is loaded and no wait bar is shown.
            If Not clsModulDaten.Verbunden(_App) Then Return
            RaiseEvent ShowWaitBar("FFH-Daten werden geladen... Bitte warten...")
            Dim Feld As String = If(IsLRT, "ID_LRT", "ID_Art")
            Select Case SelectedPage
                Case ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe
                    ' The opposite key must be 0 so species and habitat-type ratings stay apart.
                    ' With species 17 chosen, only rows with ID_Art = 17 and ID_LRT = 0 are
                    ' loaded; with nothing chosen, rows with both keys 0.
                    Dim Dt = clsModulDaten.Tabelle(_App, 0, "SELECT GUID_Bewertung, " & String.Join(", ", cSpalten) & " FROM tblFFHBewertungen WHERE " & Feld &
                                                   " = @p0 AND " & If(IsLRT, "ID_Art", "ID_LRT") & " = 0 ORDER BY GUID_Ort, Jahr", Kontext())
                    ' The key columns are hidden, so new rows get their keys from these defaults.
                    ' With species 17 chosen, a new row gets ID_Art = 17 and ID_LRT = 0.
                    If Dt.Columns.Contains(Feld) Then
                        Dt.Columns(Feld).DefaultValue = Kontext()
                        Dt.Columns(If(IsLRT, "ID_Art", "ID_LRT")).DefaultValue = 0
                    End If
                    _Bewertungen.DataSource = Dt
                    ' Sites are picked by name from the list of sites, while the grid stores
                    ' GUID_Ort.
                    NamenSpalte.Setze(_Bewertungen, "GUID_Ort", "Ort", _App, NamenSpalte.cOrte) ' the site is chosen by name
                    ' Setting the property again locks or unlocks the newly bound grid and, if
                    ' editable, appends its blank row.
                    IsWriteProtected = _IsWriteProtected
                    RaiseEvent BewertungenLoaded()
                Case ctlFFHMonitoringArten.ePages_FFHMonitoring.Monitoringdaten
                    ' The summary counts over every species (or every habitat type) with a key
                    ' above 0, not only the chosen one. With the year selector at 0 the "@p0 = 0"
                    ' branch keeps all years; with a year chosen, only that year's rows are
                    ' counted per grade.
                    _Uebersicht.DataSource = clsModulDaten.Tabelle(_App, 0, "SELECT Jahr, Bewertung, COUNT(*) AS Anzahl FROM tblFFHBewertungen WHERE " & Feld &
                                                                   " > 0 AND (@p0 = 0 OR Jahr = @p0) GROUP BY Jahr, Bewertung ORDER BY Jahr, Bewertung", Jahr())
                Case Else ' Uebersicht: the observations
                    ' For species these are the observations of that species. For habitat types
                    ' they are the observations, of any species, at every site that has a rating
                    ' for the chosen type. Newest come first.
                    _Beobachtungen.DataSource = clsModulDaten.Tabelle(_App, 0, "SELECT GUID_Daten, GUID_Group, ID_Art, Datum, Anzahl, GUID_Ort, Bemerkung FROM tblDaten WHERE " &
                        If(IsLRT, "GUID_Ort IN (SELECT GUID_Ort FROM tblFFHBewertungen WHERE ID_LRT = @p0)", "ID_Art = @p0") & " ORDER BY Datum DESC", Kontext())
                    NamenSpalte.Setze(_Beobachtungen, "ID_Art", "Art", _App, NamenSpalte.cArten) ' species and site by name
                    NamenSpalte.Setze(_Beobachtungen, "GUID_Ort", "Ort", _App, NamenSpalte.cOrte)
                    RaiseEvent OrtsdatenGeladen()
            End Select
            RaiseEvent CloseWaitBar()
        End Sub

        ''' <summary>Stores the edited ratings.</summary>
        Public Function FFH_Bewertungen_Store() As Boolean
            ' Without a bound table there is nothing to store, which counts as success.
            Dim Dt = TryCast(_Bewertungen.DataSource, DataTable)
            If Dt Is Nothing Then Return True
            ' Commits the cell being edited to its row before the row states are read.
            _Bewertungen.EndEdit()
            ' The grid's blank rows for a new rating, left untouched, are dropped, not stored.
            Dim Cm = CType(BindingContext(Dt), CurrencyManager)
            ' The position check avoids reading Current on an empty list.
            Dim Neu = If(Cm.Position >= 0 AndAlso Cm.Position < Cm.Count, TryCast(Cm.Current, DataRowView), Nothing)
            ' An untouched new row is dropped; any other current row is committed so its values
            ' count as changes.
            If Neu IsNot Nothing AndAlso Neu.IsNew AndAlso Leer(Neu.Row) Then Cm.CancelCurrentEdit() Else Cm.EndCurrentEdit()
            ' Blank added rows, such as the one from LeereZeile, are not sent to the database.
            ' ToList takes a snapshot because rows cannot be removed while Rows is being
            ' enumerated.
            For Each R In Dt.Rows.Cast(Of DataRow).Where(Function(x) x.RowState = DataRowState.Added AndAlso Leer(x)).ToList()
                Dt.Rows.Remove(R)
            Next
            ' GetChanges returns Nothing when no row was added, modified or deleted.
            If Dt.GetChanges() Is Nothing Then Return True
            ' With pending changes but write protection the result is False, and the changes stay
            ' in the table.
            If _IsWriteProtected Then Return False
            Try
                ' Writes the changes keyed by GUID_Bewertung using only the cSpalten columns. A
                ' failure, such as a missing site or year, is shown to the user and reported as
                ' False.
                Return clsModulDaten.Speichern(_App, "tblFFHBewertungen", "GUID_Bewertung", Dt, cSpalten)
            Catch ex As Exception
                _App.ShowTaskDialog(Me, "FFH-Monitoring", "Die Bewertungen konnten nicht gespeichert werden (Ort und Jahr sind Pflichtfelder).", Microsoft.Samples.TaskDialogIcon.Warning, ex.Message)
                Return False
            End Try
        End Function

        Private Shared Function Leer(r As DataRow) As Boolean
            ' Only the columns the user fills are checked; the keys are not, because their
            ' defaults are always set. A row with only a remark is not blank.
            Return {"GUID_Ort", "Jahr", "Bewertung", "Bemerkung"}.All(Function(f) r.IsNull(f))
        End Function

        ' Mono's grid loses or doubles the values typed into its own new row: a blank row of the table stands in for it, and another follows once it is filled.
        Private Sub LeereZeile()
            ' At most one blank row exists at a time, and none is added while protected or while
            ' nothing is chosen.
            Dim Dt = Bewertungen()
            If Dt IsNot Nothing AndAlso Not _IsWriteProtected AndAlso Kontext() > 0 AndAlso Not Dt.Rows.Cast(Of DataRow).Any(Function(r) r.RowState = DataRowState.Added AndAlso Leer(r)) Then Dt.Rows.Add(Dt.NewRow())
        End Sub

        ''' <summary>Shows the rating of a site and year.</summary>
        Public Sub LoadFFHData(ID_Art As Integer, ID_LRT As Integer, GUID_Ort As String, Jahr As Integer)
            ' Changing the type and page can already reload; the forced reload after choosing the
            ' ID makes sure the grid holds the ratings of that ID.
            MonitoringType = If(ID_LRT > 0, eMonitoringType.GA, eMonitoringType.EHZ)
            SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe
            Auswahl()?.WaehleID(If(ID_LRT > 0, ID_LRT, ID_Art))
            RefreshControl(True)
            ' The first row with matching site and year becomes the current row; if none matches,
            ' the selection stays as it is.
            For Each Zeile As DataGridViewRow In _Bewertungen.Rows
                Dim R = TryCast(Zeile.DataBoundItem, DataRowView)
                If R IsNot Nothing AndAlso Convert.ToString(R("GUID_Ort")) = GUID_Ort AndAlso Convert.ToInt32(R("Jahr")) = Jahr Then
                    _Bewertungen.CurrentCell = Zeile.Cells(0)
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns the type, ID and title of the current choice through the ByRef parameters, and
        ''' True only when an ID is chosen.
        ''' </summary>
        Public Function BewertungsverlaufKontext(ByRef IsLRT_ As Boolean, ByRef ID As Integer, ByRef Titel As String) As Boolean
            IsLRT_ = IsLRT
            ID = Kontext()
            Titel = If(Auswahl() Is Nothing, "", Auswahl().Titel)
            Return ID > 0
        End Function

        Private Function Beobachtung() As DataRow
            Return TryCast(_Beobachtungen.CurrentRow?.DataBoundItem, DataRowView)?.Row
        End Function

        ''' <summary>Sites of the ratings of the chosen species/habitat type (GUID_Ort, name).</summary>
        Private Function Orte() As List(Of Tuple(Of String, String))
            ' Sites are taken from ratings of any year. The LEFT JOIN keeps sites that are missing
            ' from tblGeometrie.
            Dim Dt = clsModulDaten.Tabelle(_App, 0, "SELECT DISTINCT b.GUID_Ort, g.Ortsbezeichnung FROM tblFFHBewertungen b LEFT JOIN tblGeometrie g ON g.GUID_Ort = b.GUID_Ort WHERE b." &
                                           If(IsLRT, "ID_LRT", "ID_Art") & " = @p0", Kontext())
            ' A site without a name is listed under its GUID.
            Return Dt.Rows.Cast(Of DataRow).Select(Function(r) Tuple.Create(Convert.ToString(r(0)), If(Convert.ToString(r(1)) = "", Convert.ToString(r(0)), Convert.ToString(r(1))))).ToList()
        End Function

        ''' <summary>Ratings whose site is missing in tblGeometrie ("" = none).</summary>
        Public ReadOnly Property Ortsfehler As String
            Get
                If Not clsModulDaten.Verbunden(_App) Then Return ""
                ' Counts over the whole table, not just the chosen species or habitat type,
                ' including ratings without any site.
                Dim N = Convert.ToInt32(clsModulDaten.Wert(_App, "SELECT COUNT(*) FROM tblFFHBewertungen WHERE GUID_Ort IS NULL OR GUID_Ort NOT IN (SELECT GUID_Ort FROM tblGeometrie)"))
                ' For example, 3 such ratings give "3 Bewertung(en) ohne gültigen Ort".
                Return If(N = 0, "", N & " Bewertung(en) ohne gültigen Ort")
            End Get
        End Property

        Public Sub ZeigeOrtsfehler()
            Dim Text = Ortsfehler
            _App.ShowTaskDialog(Me, "Ortsfehler", If(Text = "", "Alle Bewertungen haben einen gültigen Ort.", Text & "."), Microsoft.Samples.TaskDialogIcon.Information)
        End Sub

        ''' <summary>One entry per site: adds an observation of the chosen species there and opens it.</summary>
        Public Function BeobachtungsMenue() As DXPopupMenu
            Dim Menue As New DXPopupMenu
            ' An empty menu, rather than Nothing, is returned for habitat types, for no choice and
            ' while protected.
            If IsLRT OrElse Kontext() = 0 OrElse _IsWriteProtected Then Return Menue
            For Each Ort In Orte()
                ' Copying to a local per loop pass gives each menu lambda its own site.
                Dim GUID_Ort = Ort.Item1
                Menue.Items.Add(New DXMenuItem("Beobachtung an " & Ort.Item2, Sub() BeobachtungAnlegen(GUID_Ort)))
            Next
            Return Menue
        End Function

        Private Sub BeobachtungAnlegen(GUID_Ort As String)
            ' Inserts a minimal observation (new GUID, species, site, today's date, ID_AddIn 0)
            ' and lets the host open it for completion.
            Dim Guid = clsModulDaten.NeueGUID()
            clsModulDaten.Ausfuehren(_App, "INSERT INTO tblDaten (GUID_Daten, ID_AddIn, ID_Art, GUID_Ort, Datum) VALUES (@p0, @p1, @p2, @p3, @p4)",
                                     Guid, 0, Kontext(), GUID_Ort, Date.Today)
            RaiseEvent ShowEingabe(Guid)
        End Sub

        ''' <summary>One entry per site: shows the observations there.</summary>
        Public Function KartenMenue() As DXPopupMenu
            ' Switches to the observations page, filtered to the chosen site.
            Return OrtsMenue("Beobachtungen an ", ctlFFHMonitoringArten.ePages_FFHMonitoring.Uebersicht, _Beobachtungen)
        End Function

        ''' <summary>One entry per site: shows its ratings for editing.</summary>
        Public Function BearbeitenMenue() As DXPopupMenu
            ' Switches to the ratings page, filtered to the chosen site.
            Return OrtsMenue("Bewertungen von ", ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe, _Bewertungen)
        End Function

        Private Function OrtsMenue(Text As String, Seite As ctlFFHMonitoringArten.ePages_FFHMonitoring, Ziel As DataGridView) As DXPopupMenu
            Dim Menue As New DXPopupMenu
            If Kontext() = 0 Then Return Menue
            For Each Ort In Orte()
                Dim GUID_Ort = Ort.Item1
                Menue.Items.Add(New DXMenuItem(Text & Ort.Item2, Sub()
                                                                     ' A real page change reloads through
                                                                     ' SelectedIndexChanged and rebinds the grid, so the
                                                                     ' filter is set on the new table afterwards. It
                                                                     ' stays until the next reload replaces the table.
                                                                     SelectedPage = Seite
                                                                     Dim Dt = TryCast(Ziel.DataSource, DataTable)
                                                                     ' Doubling single quotes keeps a quote inside the
                                                                     ' site key from ending the RowFilter string literal.
                                                                     If Dt IsNot Nothing Then Dt.DefaultView.RowFilter = "GUID_Ort = '" & GUID_Ort.Replace("'", "''") & "'"
                                                                 End Sub))
            Next
            Return Menue
        End Function

        Public ReadOnly Property CanStore As Boolean
            Get
                ' Storing is offered only on the ratings page, with something chosen and no write
                ' protection.
                Return Not _IsWriteProtected AndAlso SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe AndAlso Kontext() > 0
            End Get
        End Property

        Public ReadOnly Property CanShowOtherData As Boolean
            Get
                Return Kontext() > 0
            End Get
        End Property

        Public ReadOnly Property CanAddBeobachtung As Boolean
            Get
                ' New observations need a species, so habitat types are excluded.
                Return Not IsLRT AndAlso Kontext() > 0 AndAlso Not _IsWriteProtected
            End Get
        End Property

        Public ReadOnly Property CanNavigatePrev As Boolean
            Get
                ' Index runs from 0 to Anzahl - 1, so the first entry has no predecessor.
                Return Auswahl() IsNot Nothing AndAlso Auswahl().Index > 0
            End Get
        End Property

        Public ReadOnly Property CanNavigateNext As Boolean
            Get
                Return Auswahl() IsNot Nothing AndAlso Auswahl().Index < Auswahl().Anzahl - 1
            End Get
        End Property

        ''' <summary>Chooses the previous species/habitat type.</summary>
        Public Sub NavigatePrev()
            ' The null-conditional call skips the argument too when there is no selector. The
            ' range is not checked here; CanNavigatePrev and CanNavigateNext hold those bounds.
            Auswahl()?.Waehle(Auswahl().Index - 1)
        End Sub

        Public Sub NavigateNext()
            Auswahl()?.Waehle(Auswahl().Index + 1)
        End Sub

        Private Function Bewertungen() As DataTable
            Return TryCast(_Bewertungen.DataSource, DataTable)
        End Function

        Private Function AktuelleBewertung() As DataRow
            Return TryCast(_Bewertungen.CurrentRow?.DataBoundItem, DataRowView)?.Row
        End Function

        ''' <summary>Name and coordinates of the site of the rating shown.</summary>
        Public Sub OrtAnzeigen()
            ' Without a current rating nothing is shown.
            Dim R = AktuelleBewertung()
            If R Is Nothing Then Return
            Dim Ort = clsModulDaten.Tabelle(_App, 1, "SELECT Ortsbezeichnung, xWGS84, yWGS84 FROM tblGeometrie WHERE GUID_Ort = @p0", Convert.ToString(R("GUID_Ort")))
            ' Breite is column 2 (yWGS84) and Länge column 1 (xWGS84), each with five decimals.
            _App.ShowTaskDialog(Me, "Ort", If(Ort.Rows.Count = 0, "Der Ort ist nicht vorhanden.", String.Format("{0}{1}Breite {2:0.00000}, Länge {3:0.00000}", Ort.Rows(0)(0), vbCrLf, Ort.Rows(0)(2), Ort.Rows(0)(1))),
                                Microsoft.Samples.TaskDialogIcon.Information)
        End Sub

        ''' <summary>Renames the site of the rating shown.</summary>
        Public Sub OrtBearbeiten()
            Dim R = AktuelleBewertung()
            If R Is Nothing OrElse _IsWriteProtected Then Return
            Dim GUID_Ort = Convert.ToString(R("GUID_Ort"))
            ' The name is stored in tblGeometrie, so it changes for everything at that site.
            Dim Name As String = InputBox("Ortsbezeichnung:", "Ort bearbeiten", Convert.ToString(clsModulDaten.Wert(_App, "SELECT Ortsbezeichnung FROM tblGeometrie WHERE GUID_Ort = @p0", GUID_Ort)))
            ' An empty or blank answer leaves the name unchanged.
            If Name.Trim <> "" Then clsModulDaten.Ausfuehren(_App, "UPDATE tblGeometrie SET Ortsbezeichnung = @p0 WHERE GUID_Ort = @p1", Name.Trim, GUID_Ort)
        End Sub

        Public Sub ShowZusammenfassung()
            SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Monitoringdaten
        End Sub

        Public Sub ShowOtherData()
            SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Uebersicht
        End Sub

        ''' <summary>Drops the rating changes not yet stored.</summary>
        Public Sub ResetAll()
            ' RejectChanges also removes added rows, among them the blank row, so LeereZeile
            ' appends a new one.
            Bewertungen()?.RejectChanges()
            LeereZeile()
        End Sub

        Public Sub StoreAll()
            ' The blank row was removed while storing, so a new one is appended afterwards.
            FFH_Bewertungen_Store()
            LeereZeile()
        End Sub

        ''' <summary>Copies the ratings of the year of the rating shown to the following year (stored with the next save).</summary>
        Public Sub CopyBewertungen()
            Dim R = AktuelleBewertung(), Dt = Bewertungen()
            ' Nothing happens without a current row with a year, or while protected.
            If R Is Nothing OrElse R.IsNull("Jahr") OrElse _IsWriteProtected Then Return
            Dim Jahr = Convert.ToInt32(R("Jahr"))
            ' Example: three live rows of year Y give three new rows of year Y + 1 with the same
            ' site, grade, remark and keys. ToList fixes the set first, so the new rows are not
            ' copied again.
            For Each Q In Dt.Rows.Cast(Of DataRow).Where(Function(x) x.RowState <> DataRowState.Deleted AndAlso Not x.IsNull("Jahr") AndAlso Convert.ToInt32(x("Jahr")) = Jahr).ToList()
                Dim Kopie = Dt.NewRow()
                For Each S In cSpalten
                    Kopie(S) = Q(S)
                Next
                Kopie("Jahr") = Jahr + 1
                Dt.Rows.Add(Kopie)
            Next
        End Sub

        ''' <summary>Writes the ratings shown to an XML file.</summary>
        Public Sub ExportXML()
            Dim Dt = Bewertungen()
            If Dt Is Nothing Then Return
            Using D As New SaveFileDialog With {.Filter = "XML-Dateien|*.xml", .FileName = "FFH-Bewertungen.xml"}
                If D.ShowDialog(Me) <> DialogResult.OK Then Return
                ' Removing the blank row from a copy leaves the bound table and its grid
                ' untouched.
                Dim Kopie = Dt.Copy() ' without the blank row that stands in for the grid's new row
                For Each R In Kopie.Rows.Cast(Of DataRow).Where(Function(x) x.RowState = DataRowState.Added AndAlso Leer(x)).ToList() : Kopie.Rows.Remove(R) : Next
                ' The copy gets a table name to be written under when its own name is empty.
                If Kopie.TableName = "" Then Kopie.TableName = "tblFFHBewertungen"
                ' WriteSchema puts the column types into the file alongside the rows.
                Kopie.WriteXml(D.FileName, XmlWriteMode.WriteSchema)
            End Using
        End Sub

        ''' <summary>Survey sheet of the chosen species/habitat type and year (all years when none is chosen): one block per site
        ''' with its ratings, written as PDF to the temp folder and opened.</summary>
        Public Sub ShowErfassungsbogen()
            Dim Dt = Bewertungen()
            ' The survey sheet needs a bound table and a chosen species or habitat type.
            If Dt Is Nothing OrElse Kontext() = 0 Then Return
            ' Site names come from the ratings' sites; a site missing from this lookup is printed
            ' under its GUID.
            Dim Namen = Orte().ToDictionary(Function(o) o.Item1, Function(o) o.Item2)
            ' Built from the table's rows, including unsaved edits but not deleted or blank rows.
            ' The year filter uses the year selector, where 0 keeps every year. Each block is a
            ' line "Ort: ..." followed by that site's ratings in year order.
            Dim Bloecke = Dt.Rows.Cast(Of DataRow).Where(Function(r) r.RowState <> DataRowState.Deleted AndAlso Not Leer(r) AndAlso (Jahr() = 0 OrElse Convert.ToInt32(r("Jahr")) = Jahr())).
                GroupBy(Function(r) Convert.ToString(r("GUID_Ort"))).Select(Function(g) {"Ort: " & If(Namen.ContainsKey(g.Key), Namen(g.Key), g.Key)}.Concat(
                    g.OrderBy(Function(r) r("Jahr")).Select(Function(r) String.Format("Jahr {0}   Bewertung {1} (1 = A, 2 = B, 3 = C)   {2}", r("Jahr"), r("Bewertung"), r("Bemerkung")))).ToArray())
            ' For species 17 with no year chosen, the file is "Erfassungsbogen Art 17.pdf" in the
            ' temp folder; the same choice writes over the same file.
            Dim Datei = IO.Path.Combine(IO.Path.GetTempPath(), "Erfassungsbogen " & If(IsLRT, "LRT ", "Art ") & Kontext() & If(Jahr() > 0, " " & Jahr(), "") & ".pdf")
            ' The first block holds only the title line; the site blocks follow it.
            UserControls.clsPdfText.Schreibe(Datei, "Erfassungsbogen " & Auswahl().Titel, {New String() {"Erfassungsbogen " & Auswahl().Titel & If(Jahr() > 0, " " & Jahr(), "")}}.Concat(Bloecke), 1)
            UserControls.clsPdfText.Zeige(_App, Me, Datei)
        End Sub

        Public Sub SetKartentyp()
            ' The map type cannot be set here; only a notice is shown.
            _App.ShowTaskDialog(Me, "FFH-Monitoring", "«Kartentyp festlegen» ist in dieser Ausgabe nicht verfügbar.", Microsoft.Samples.TaskDialogIcon.Information)
        End Sub

        Public ReadOnly Property HeaderText As String
            Get
                Return If(IsLRT, "FFH-Monitoring Lebensraumtypen", "FFH-Monitoring Arten")
            End Get
        End Property

        Public ReadOnly Property HeaderAdditionalText As String
            Get
                ' Empty while no selector is available for the current type.
                Return If(Auswahl() Is Nothing, "", Auswahl().Titel)
            End Get
        End Property
    End Class

End Namespace
