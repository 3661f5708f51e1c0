' Wraps a DevExpress navigation pane in a panel and turns it into the module switcher of the main
' window: one group per allowed module, most of them hosting a docked child control that does the
' module's own work. Create_ModulPages needs Application set first; it builds the groups, and
' later visibility, selection and module-control lookups find each group again by its numeric name
' or Tag. Child control events are raised again as this class's own events, so the host only
' listens here. A splitter section keeps the expanded pane width between cBreiteMin and
' cBreiteMax, remembers the width the user dragged, and restores it after resizes and
' collapse/expand animations. The pane's group area height is stored per user in the registry.
Imports NORNERIO.MultiBaseCS
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar

Namespace DevEx
Public Class NavBar
    Inherits DevExpress.XtraEditors.PanelControl

#Region "Const Events/ Properties/ Methods ..."

    ''' <summary>
    ''' Fallback returned by GetBrowserLink for any menu ID it does not map, and also when the
    ''' manual lookup finds no match for the app type or edition.
    ''' </summary>
    Public Const cDefaultURL As String = "https://news.fieldapp.example/"
    Public Const cBrowserLink_HerzlichWillkommen As String = "https://news.fieldapp.example/"
    Public Const cBrowserLink_MultiBaseCS As String = "https://www.fieldapp.example"
    Public Const cBrowserLink_Cloud As String = "https://cloud.fieldapp.example"
    Public Const cBrowserLink_Benutzerkonto As String = "https://account.fieldapp.example"
    Public Const cBrowserLink_Artensteckbrief As String = "https://www.artensteckbrief.de/"
    Public Const cBrowserLink_OnlineHilfeServer As String = "https://hilfe.fieldapp.example/server/"
    Public Const cBrowserLink_OnlineHilfeProfessional As String = "https://hilfe.fieldapp.example/professional/"
    Public Const cBrowserLink_OnlineHilfeHome As String = "https://hilfe.fieldapp.example/home/"
    Public Const cBrowserLink_OnlineHilfeBatBase As String = "https://hilfe.fieldapp.example/server/"
    Public Const cBrowserLink_OnlineHilfeBirdBase As String = "https://hilfe.fieldapp.example/birdbase/"
    Public Const cBrowserLink_BeringungszentraleHiddensee As String = "https://www.Beringungszentrale-Hiddensee.de/"
    Public Const cBrowserLink_HilfeAnfordernWeb As String = "https://support.fieldapp.example/"

    ''' <summary>
    ''' Both error constants are declared here but no shown member reads them.
    ''' </summary>
    Private Const cErrorSource As String = "MultiBaseCS.UserControls"
    Private Const cErrorModul As String = "ShortcutBar"

#End Region

#Region "Member Form Objects"

    ''' <summary>
    ''' The pane is supplied by the caller and kept as a field; WithEvents wires the Handles clauses
    ''' for group expansion, active-group change and NavPaneStateChanged.
    ''' </summary>
    Private WithEvents _NavBarControl As DevExpress.XtraNavBar.NavBarControl
    ''' <summary>
    ''' Each WithEvents child below is created only when its module's group is built, so it stays
    ''' Nothing when that module is filtered out; every use checks for Nothing first.
    ''' </summary>
    Private WithEvents _NavBarBrowser As NavBarBrowser

    Private WithEvents _NavBarEingabe As NavBarEingabe
    Private WithEvents _NavBarGruppe As NavBarGruppe
    Private WithEvents _NavBarListe As NavBarListe

    Private WithEvents _NavBarBatBase As NavBarBatBase
    Private WithEvents _NavBarBirdBase As NavBarBirdBase
    Private WithEvents _NavBarErweiterungen As NavBarErweiterungen
    Private WithEvents _NavBarMonitoringWolf As NavBarMonitoringWolf
    Private WithEvents _NavBarFischkataster As NavBarFischkataster

    ''' <summary>
    ''' Module controls added through RegisterModuleControl, keyed by the control's own Modul value;
    ''' ActivateModuleControl, GetModuleControl and the Application setter read this map.
    ''' </summary>
    Private _ModuleControls As New Dictionary(Of ShortcutBar.eModule, INavBarModule)

    ''' <summary>
    ''' Starts at 0 and is read through LastShortcut; no shown member assigns it.
    ''' </summary>
    Private _LastShortcut As ShortcutBar.eModule = 0
    Private _App As BaseClasses.clsApplication
    ''' <summary>
    ''' Width seen at the last SizeChanged; -1 lets the first event always get through, because no
    ''' real width equals it.
    ''' </summary>
    Private _LetzteBreite As Integer = -1
    ''' <summary>
    ''' Reentrancy flag for RefreshDesign, set while it changes the group client height, which can
    ''' raise size events and call back into it.
    ''' </summary>
    Private _FrischtAuf As Boolean = False

    Private _Artengruppe As BaseClasses.clsArtengruppe = Nothing
    Private _SpezielleArtengruppe As BaseClasses.clsSpezielleArtengruppe = Nothing

    ''' <summary>
    ''' Set while SelectedPage is assigned in code, so the expand and active-group handlers update
    ''' state without raising SelectedChanging or SelectedChanged.
    ''' </summary>
    Private _DisableSelectionEvents As Boolean = False
    ''' <summary>
    ''' Module whose group is active, taken from the group Tag; GroupExpanding compares against it
    ''' so that re-expanding the current page raises no SelectedChanging.
    ''' </summary>
    Private _CurrentPage As ShortcutBar.eModule = 0
#End Region

#Region "Events"

    ''' <summary>
    ''' Bubbled up Event
    ''' </summary>
    Public Event MenuClickedEx(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Carries the URL of a hovered or clicked browser link, or an empty string when the pointer
    ''' leaves a link.
    ''' </summary>
    Public Event RefreshStatusBar(ByVal sStatusText As String)

    Public Event NavigateURL(ByVal sURL As String)

    ''' <summary>
    ''' Both selection events pass bCancel ByRef so handlers can veto; only SelectedChanging's value
    ''' is read back, in GroupExpanding.
    ''' </summary>
    Public Event SelectedChanged(ByVal nPage As ShortcutBar.eModule, ByRef bCancel As Boolean)
    Public Event SelectedChanging(ByVal nNewPage As ShortcutBar.eModule, ByRef bCancel As Boolean)

    Public Event EingabeAddNew(ByVal ID_Kategorie As Integer, ByVal ID_Gruppe As Integer, ByVal ID_SpezielleGruppe As Integer)
    Public Event GruppeAddNew()

    Public Event ListeSetFilter(ByVal nFilter As BaseClasses.clsEnums.eMenuConstants)

    Public Event BatBaseAction(ByVal nAction As BaseClasses.clsEnums.eMenuConstants)
    Public Event BirdBaseAction(ByVal nAction As BaseClasses.clsEnums.eMenuConstants)
    Public Event ErweiterungenAction(ByVal nAction As BaseClasses.clsEnums.eMenuConstants)
    Public Event FischkatasterAction(ByVal nAction As BaseClasses.clsEnums.eMenuConstants)

    Public Event AufgeklapptChanged(ByVal Aufgeklappt As Boolean)
    Public Event ShowContextMenu(ByVal nMenu As eShortcutBarContextMenu, ByVal X As Integer, ByVal Y As Integer)
    Public Event ModuleAction(ByVal e As NavBarActionEventArgs)

    Public Event Layer_OpenProperties(ByVal LayerKey As String)
    Public Event Layer_Remove(ByVal LayerKeys As List(Of String))
    Public Event Layer_SetVisible(ByVal LayerKeys As List(Of String), ByVal NewVisibleStatus As Boolean)
    Public Event Layer_ChangePosition(ByVal LayerKey As String, ByVal NewPosition As Integer)
    Public Event Layer_SelectedLayerChanged()
    Public Event Layer_Zoom(ByVal LayerKey As String)
    Public Event Layer_ShowTable(ByVal LayerKey As String)

#End Region

#Region "Form Constructors"

    ''' <summary>
    ''' The pane is configured at once, but groups are not created here; the caller must set
    ''' Application and then call Create_ModulPages.
    ''' </summary>
    Public Sub New(ByRef NavBarControl As DevExpress.XtraNavBar.NavBarControl)

        _NavBarControl = NavBarControl

        ' InitializeComponents clears all existing groups and items, so anything designed into the
        ' pane beforehand is lost.
        Call InitializeComponents(_NavBarControl)

    End Sub

#End Region

#Region "InitializeComponents"

    Private Sub InitializeComponents(ByRef NavBarControl As DevExpress.XtraNavBar.NavBarControl)
        'https://docs.devexpress.com/WindowsForms/124930/main-features-and-concepts/skins


        Me.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.LookAndFeel.UseDefaultLookAndFeel = True
        With _NavBarControl
            .OptionsNavPane.ExpandedWidth = cBreiteMin
            .OptionsNavPane.ShowOverflowButton = False
            .OptionsNavPane.ShowHeaderText = True
            .OptionsNavPane.ShowExpandButton = True

            .BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
            .Groups.Clear()
            .Items.Clear()
        End With

        AddHandler _NavBarControl.SizeChanged, AddressOf NavBarControl_SizeChanged

    End Sub

#End Region

#Region "Links"

    ''' <summary>
    ''' Handler for menu items whose Tag holds an eMenuConstants value: link entries are sent out as
    ''' NavigateURL, every other numeric tag is passed on unchanged as MenuClickedEx.
    ''' </summary>
    Private Sub Menu_Clicked(ByVal sender As Object, ByVal e As System.EventArgs)

        'Bubble Up Event
        Dim nTag As Object = Nothing
        ' The Tag is read late-bound, so any sender with a Tag property works; a sender without
        ' one makes CallByName throw.
        If nTag Is Nothing Then nTag = CallByName(sender, "Tag", CallType.Get)
        ' A missing or non-numeric Tag ends the handler quietly and raises no event.
        If Not NORNERIO.Standard.BaseClasses.clsGlobalFunctions.IsNumber(nTag) Then Exit Sub

        Dim nID_Menu As Integer = CInt(nTag)
        Select Case nID_Menu
            Case BaseClasses.clsEnums.eMenuConstants.OnlineHilfeMultiBaseCSUebersicht
                ' The overview and manual entries resolve their URL through GetBrowserLink,
                ' because it depends on system settings or on app type and edition; the rest use a
                ' fixed constant.
                RaiseEvent NavigateURL(Me.GetBrowserLink(nID_Menu))
            Case BaseClasses.clsEnums.eMenuConstants.ImWebsiteUeberMultiBaseCS
                RaiseEvent NavigateURL(cBrowserLink_MultiBaseCS)
            Case BaseClasses.clsEnums.eMenuConstants.ImWebsiteServicesUndExtras
                RaiseEvent NavigateURL(cBrowserLink_Cloud)
            Case BaseClasses.clsEnums.eMenuConstants.Artensteckbrief
                RaiseEvent NavigateURL(cBrowserLink_Artensteckbrief)
            Case BaseClasses.clsEnums.eMenuConstants.OnlineHilfeAnwenderhandbuch
                RaiseEvent NavigateURL(Me.GetBrowserLink(nID_Menu))
            Case BaseClasses.clsEnums.eMenuConstants.BeringungszentraleHiddensee
                RaiseEvent NavigateURL(cBrowserLink_BeringungszentraleHiddensee)
            Case Else
                RaiseEvent MenuClickedEx(sender, e)
        End Select

    End Sub

#End Region

#Region "Designer Funktionen ..."

    ''' <summary>
    ''' Forces the pane to lay out its groups again by changing NavigationPaneGroupClientHeight by
    ''' one pixel and then setting it back; the net height does not change.
    ''' </summary>
    Public Sub RefreshDesign()
        If _NavBarControl Is Nothing Then Exit Sub

        ' Skips nested calls and panes whose window handle does not exist yet, because layout
        ' changes before the handle exists cannot be drawn.
        If _FrischtAuf Then Exit Sub
        If Not _NavBarControl.IsHandleCreated Then Exit Sub

        Try
            _FrischtAuf = True

            Dim h = _NavBarControl.NavigationPaneGroupClientHeight
            _NavBarControl.NavigationPaneGroupClientHeight = h + 1
            _NavBarControl.NavigationPaneGroupClientHeight = h
        Catch
        Finally
            _FrischtAuf = False
        End Try

    End Sub

    ''' <summary>
    ''' Schedules a RefreshDesign when the pane's width really changes; pure height changes are
    ''' dropped by the width check.
    ''' </summary>
    Private Sub NavBarControl_SizeChanged(ByVal sender As Object, ByVal e As EventArgs)

        If _NavBarControl Is Nothing Then Exit Sub

        If _NavBarControl.Width = _LetzteBreite Then Exit Sub
        _LetzteBreite = _NavBarControl.Width

        If Not _NavBarControl.IsHandleCreated Then Exit Sub

        ' While a bound splitter is being dragged with the left button, each width step would
        ' trigger a relayout, so the refresh is only marked pending and Layout_MouseUp runs it
        ' once the drag ends.
        If Not (_Splitter Is Nothing) AndAlso Control.MouseButtons = MouseButtons.Left Then
            _AuffrischenAusstehend = True
            Exit Sub
        End If

        ' BeginInvoke posts the refresh to the message queue so it runs after the current size
        ' change has finished.
        _NavBarControl.BeginInvoke(New MethodInvoker(AddressOf RefreshDesign))

    End Sub

#End Region

#Region "Splitterfunktionen ..."

    ''' <summary>
    ''' Limits for the expanded pane width in pixels: 200 is also the pane's ExpandedWidth, 300 is
    ''' the start position of the splitter, and 400 is the widest width the module area's minimum
    ''' size leaves room for.
    ''' </summary>
    Public Const cBreiteMin As Integer = 200
    Public Const cBreiteStart As Integer = 300
    Public Const cBreiteMax As Integer = 400

    ''' <summary>
    ''' Layout objects bound by Splitter_Anbinden; they stay Nothing until then, and every splitter
    ''' handler is only hooked up after binding.
    ''' </summary>
    Private _Layout As DevExpress.XtraLayout.LayoutControl = Nothing
    Private _Splitter As DevExpress.XtraLayout.SplitterItem = Nothing
    Private _Modulbereich As DevExpress.XtraLayout.LayoutControlItem = Nothing

    ''' <summary>
    ''' Pane width last dragged by the user, restored after resizes and after expanding the pane; it
    ''' starts at cBreiteStart.
    ''' </summary>
    Private _GezogeneBreite As Integer = cBreiteStart
    ''' <summary>
    ''' True while code moves the splitter or changes the module area's size, so
    ''' Splitter_PositionChanged does not mistake those moves for user drags.
    ''' </summary>
    Private _SetztBreite As Boolean = False

    ''' <summary>
    ''' Fixed horizontal space in the layout besides the pane and the module area; -1 until
    ''' Layout_Resize first measures it.
    ''' </summary>
    Private _Layoutrand As Integer = -1

    ''' <summary>
    ''' Polling timer created on the first expand, which waits for the pane animation to end before
    ''' putting the dragged width back.
    ''' </summary>
    Private WithEvents _Wiederherstellen As Timer = Nothing
    Private _AuffrischenAusstehend As Boolean = False

    ''' <summary>
    ''' Binds the splitter logic to a layout control; if any argument is Nothing nothing is bound
    ''' and the pane width is not managed at all.
    ''' </summary>
    Public Sub Splitter_Anbinden(ByVal Layout As DevExpress.XtraLayout.LayoutControl, _
                                 ByVal Splitter As DevExpress.XtraLayout.SplitterItem, _
                                 ByVal Modulbereich As DevExpress.XtraLayout.LayoutControlItem)
        If (Layout Is Nothing) OrElse (Splitter Is Nothing) Then Exit Sub
        If Modulbereich Is Nothing Then Exit Sub

        _Layout = Layout
        _Splitter = Splitter
        _Modulbereich = Modulbereich

        ' Custom size limits are needed for MinSize to take effect; both limits start at 0 so the
        ' area is unconstrained until Layout_Resize measures the margin.
        _Modulbereich.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        _Modulbereich.MaxSize = New System.Drawing.Size(0, 0)
        _Modulbereich.MinSize = New System.Drawing.Size(0, 0)

        _Splitter.Position = cBreiteStart

        AddHandler _Splitter.PositionChanged, AddressOf Splitter_PositionChanged
        AddHandler _Layout.ClientSizeChanged, AddressOf Layout_ClientSizeChanged
        AddHandler _Layout.Resize, AddressOf Layout_Resize
        AddHandler _Layout.MouseUp, AddressOf Layout_MouseUp
        ' MouseCaptureChanged goes to the same handler, so a pending refresh also runs when the
        ' drag ends by losing mouse capture and not by a button release.
        AddHandler _Layout.MouseCaptureChanged, AddressOf Layout_MouseUp

    End Sub

    ''' <summary>
    ''' Runs the refresh that NavBarControl_SizeChanged put off during a splitter drag; the pending
    ''' flag is cleared first so each deferred refresh runs once.
    ''' </summary>
    Private Sub Layout_MouseUp(ByVal sender As Object, ByVal e As EventArgs)

        If Not _AuffrischenAusstehend Then Exit Sub
        _AuffrischenAusstehend = False
        If Not _NavBarControl.IsHandleCreated Then Exit Sub

        _NavBarControl.BeginInvoke(New MethodInvoker(AddressOf RefreshDesign))

    End Sub

    ''' <summary>
    ''' Records a user drag as the new preferred width, but only while the pane is expanded and the
    ''' position lies within 200..400; positions outside that range, e.g. 150, leave the stored
    ''' width unchanged.
    ''' </summary>
    Private Sub Splitter_PositionChanged(ByVal sender As Object, ByVal e As EventArgs)

        If _SetztBreite Then Exit Sub
        If _NavBarControl.OptionsNavPane.NavPaneState <> DevExpress.XtraNavBar.NavPaneState.Expanded Then Exit Sub

        Dim w = _Splitter.Position
        If (w < cBreiteMin) OrElse (w > cBreiteMax) Then Exit Sub

        _GezogeneBreite = w

    End Sub

    ''' <summary>
    ''' Smallest width the module area may have so the pane cannot grow past cBreiteMax. Example:
    ''' client width 1200 and margin 10 give 1200 - 400 - 10 = 790; a client narrower than 410 gives
    ''' 0.
    ''' </summary>
    Private Function ModulbereichUntergrenze() As Integer
        Return Math.Max(0, _Layout.ClientSize.Width - cBreiteMax - _Layoutrand)
    End Function

    ''' <summary>
    ''' When the layout gets narrower, the module area's minimum is lowered at once so it does not
    ''' block the shrink; raising it is left to Layout_Resize.
    ''' </summary>
    Private Sub Layout_ClientSizeChanged(ByVal sender As Object, ByVal e As EventArgs)

        If _Layoutrand < 0 Then Exit Sub

        Dim u = ModulbereichUntergrenze()
        If u < _Modulbereich.MinSize.Width Then
            ModulbereichUntergrenzeSetzen(u)
        End If

    End Sub

    ''' <summary>
    ''' Measures the margin once, on the first resize where the root item already fills the client
    ''' width; until then it would be wrong, so that event ends early. Example: client 1000,
    ''' splitter 300, module area 690 give a margin of 10.
    ''' </summary>
    Private Sub Layout_Resize(ByVal sender As Object, ByVal e As EventArgs)

        If _Layoutrand < 0 Then
            If _Layout.Root.Width <> _Layout.ClientSize.Width Then Exit Sub
            _Layoutrand = _Layout.ClientSize.Width - _Splitter.Position - _Modulbereich.Width
        End If

        Dim u = ModulbereichUntergrenze()
        ' Only raises the module area's minimum here, so a wider window cannot hand the extra
        ' space to the pane beyond cBreiteMax.
        If u > _Modulbereich.MinSize.Width Then
            ModulbereichUntergrenzeSetzen(u)
        End If

        ' Resizing can move the splitter, so the dragged width is put back afterwards, within the
        ' limits above.
        GezogeneBreiteZurueckholen()

    End Sub

    ''' <summary>
    ''' Sets the module area's minimum width with the guard flag on, so splitter moves caused by the
    ''' layout are not stored as user drags. The earlier flag value is restored instead of False,
    ''' which keeps the guard on when the caller had already set it.
    ''' </summary>
    Private Sub ModulbereichUntergrenzeSetzen(ByVal Untergrenze As Integer)

        Dim w = _SetztBreite
        _SetztBreite = True
        Try
            _Modulbereich.MinSize = New System.Drawing.Size(Untergrenze, 0)
        Finally
            _SetztBreite = w
        End Try

        ' When the guard was already on before this call, GezogeneBreiteZurueckholen finds it set
        ' and does nothing.
        GezogeneBreiteZurueckholen()

    End Sub

    ''' <summary>
    ''' Moves the splitter back to the stored width; it does nothing while unbound, while code is
    ''' already setting widths, while the pane is collapsed, or while the layout has no width.
    ''' </summary>
    Private Sub GezogeneBreiteZurueckholen()

        If _Splitter Is Nothing OrElse _Layout Is Nothing Then Exit Sub

        If _SetztBreite Then Exit Sub
        If _NavBarControl.OptionsNavPane.NavPaneState <> DevExpress.XtraNavBar.NavPaneState.Expanded Then Exit Sub
        If _Layout.ClientSize.Width <= 0 Then Exit Sub

        If _Splitter.Position = _GezogeneBreite Then Exit Sub

        ' The flag keeps the resulting PositionChanged from being stored as a drag.
        _SetztBreite = True
        Try
            _Splitter.Position = _GezogeneBreite
        Finally
            _SetztBreite = False
        End Try

    End Sub

    ''' <summary>
    ''' Re-raises the expand/collapse state, then starts width restoring only after an expand and
    ''' only when a splitter is bound.
    ''' </summary>
    Private Sub NavBarControl_NavPaneStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _NavBarControl.NavPaneStateChanged
        RaiseEvent AufgeklapptChanged(Me.IstAufgeklappt)

        If _Splitter Is Nothing Then Exit Sub
        If _NavBarControl.OptionsNavPane.NavPaneState <> DevExpress.XtraNavBar.NavPaneState.Expanded Then Exit Sub

        If _Wiederherstellen Is Nothing Then _Wiederherstellen = New Timer() With {.Interval = 30}

        ' The guard is set before the timer starts, so splitter positions produced during the
        ' expand animation are not stored as user drags; Wiederherstellen_Tick clears it.
        _SetztBreite = True
        _Wiederherstellen.Start()

    End Sub

    ''' <summary>
    ''' Fires every 30 ms and returns early while the pane still animates; then it stops itself,
    ''' restores the dragged width if the pane is still expanded, and always clears the guard.
    ''' </summary>
    Private Sub Wiederherstellen_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _Wiederherstellen.Tick

        If _NavBarControl.OptionsNavPane.IsAnimationInProgress Then Exit Sub
        _Wiederherstellen.Stop()

        Try
            If _NavBarControl.OptionsNavPane.NavPaneState = DevExpress.XtraNavBar.NavPaneState.Expanded Then
                _Splitter.Position = _GezogeneBreite
            End If
        Finally
            _SetztBreite = False
        End Try

    End Sub

    ''' <summary>
    ''' Only the restore timer is released here; the NavBar control and the layout come from outside
    ''' and are left to their owners.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            _Wiederherstellen?.Dispose()
            _Wiederherstellen = Nothing
        End If

        MyBase.Dispose(disposing)

    End Sub

#End Region

#Region "Create Module Pages"

    ''' <summary>
    ''' Builds one group per eModule value that passes the app type and admin filters, then loads
    ''' the stored group area height. Needs Application set, since every filter reads it, and should
    ''' run once, because each call adds groups again.
    ''' </summary>
    Public Sub Create_ModulPages()


        ' Enum values are taken as Integers, so Punkt.ToString below gives the numeric string that
        ' GetModulGroup and SelectedPage use to find groups again.
        Dim Liste() As Integer = [Enum]. _
            GetValues(GetType(ShortcutBar.eModule))

        Dim oPage As DevExpress.XtraNavBar.NavBarGroup

        For Each Punkt In Liste

            ' The query generator is created for the app types from Kernapp on, as its ribbon entry.
            If (Punkt = eModule.Abfragegenerator) AndAlso (_App.Version.AppType < BaseClasses.clsEnums.eAppType.Kernapp) Then Continue For

            ' In the Home app type, the listed modules get no group at all. The last Case only
            ' names modules that are allowed and go on to the admin exclusion checks below.
            Select Case _App.Version.AppType

                Case BaseClasses.clsEnums.eAppType.Home

                    Select Case Punkt
                        Case ShortcutBar.eModule.Explorer : Continue For
                        Case ShortcutBar.eModule.Etikettendruck : Continue For
                        Case ShortcutBar.eModule.MonitoringWolf : Continue For
                        Case ShortcutBar.eModule.Fischkataster : Continue For
                        Case ShortcutBar.eModule.Referenzlistenpflege : Continue For
                        Case ShortcutBar.eModule.Importe : Continue For
                        Case ShortcutBar.eModule.ImportBewegungsdaten : Continue For
                        Case ShortcutBar.eModule.Korrekturliste : Continue For
                        Case ShortcutBar.eModule.Erweiterungen, _
                             ShortcutBar.eModule.FFHMonitoring, _
                             ShortcutBar.eModule.BilderUndDokumente, _
                             ShortcutBar.eModule.Briefe : 'Nichts
                    End Select

            End Select

            ' Admin settings can remove single modules for every app type; a removed module has no
            ' group, so later lookups for it return Nothing.
            Select Case Punkt

                Case ShortcutBar.eModule.Explorer
                    If _App.Optionen.AdminSettings.ExcludeModul_Explorer Then Continue For

                Case ShortcutBar.eModule.BatBase
                    If _App.Optionen.AdminSettings.ExcludeModul_BatBase Then Continue For

                Case ShortcutBar.eModule.BilderUndDokumente
                    If _App.Optionen.AdminSettings.ExcludeModul_BilderUndDokumente Then Continue For

                Case ShortcutBar.eModule.Erweiterungen
                    If _App.Optionen.AdminSettings.ExcludeModul_Erweiterungen Then Continue For

                Case ShortcutBar.eModule.Etikettendruck
                    If _App.Optionen.AdminSettings.ExcludeModul_Etikettendruck Then Continue For

                Case ShortcutBar.eModule.FFHMonitoring
                    If _App.Optionen.AdminSettings.ExcludeModul_FFHMonitoring Then Continue For

                Case ShortcutBar.eModule.Fischkataster
                    If _App.Optionen.AdminSettings.ExcludeModul_Fischkataster Then Continue For

                Case ShortcutBar.eModule.Karte
                    If _App.Optionen.AdminSettings.ExcludeModul_Karte Then Continue For

                Case ShortcutBar.eModule.Kartenexport
                    If _App.Optionen.AdminSettings.ExcludeModul_Kartenexport Then Continue For

                Case ShortcutBar.eModule.Korrekturliste
                    If _App.Optionen.AdminSettings.ExcludeModul_Korrekturliste Then Continue For

                Case ShortcutBar.eModule.MonitoringWolf
                    If _App.Optionen.AdminSettings.ExcludeModul_MonitoringWolf Then Continue For

                Case ShortcutBar.eModule.RaeumlicheEinheiten
                    If _App.Optionen.AdminSettings.ExcludeModul_RaeumlicheEinheiten Then Continue For

                Case ShortcutBar.eModule.Referenzlistenpflege
                    If _App.Optionen.AdminSettings.ExcludeModul_Referenzlistenpflege Then Continue For

            End Select

            oPage = New DevExpress.XtraNavBar.NavBarGroup

            With oPage
                .Tag = Punkt
                .Name = Punkt.ToString
                ' Caption and both image sizes come from the lookups below; unlisted modules get
                ' an empty caption and the fallback icon.
                .Caption = Me.Get_ModulName(Punkt)

                .ImageOptions.LargeImage = Me.Get_ModulImage(Punkt)
                .ImageOptions.SmallImage = Me.Get_ModulImage(Punkt)

            End With

            _NavBarControl.Groups.Add(oPage)
            ' Initial visibility comes from Get_ModulVisible; the group still exists when hidden,
            ' so CheckButtons or the SelectedPage setter can show it later.
            _NavBarControl.Groups(Punkt.ToString).Visible = Get_ModulVisible(Punkt)

            ' Modules with no Case here, e.g. Explorer, keep a plain group with no hosted control.
            ' Stammdaten, FFHMonitoring, Abfragegenerator and Etikettendruck go through
            ' RegisterModuleControl; the rest are stored in their own WithEvents fields.
            Select Case Punkt

                Case eModule.Browser
                    _NavBarBrowser = New NavBarBrowser()
                    _NavBarBrowser.Dock = DockStyle.Fill
                    _NavBarBrowser.Application = _App
                    oPage.GroupStyle = DevExpress.XtraNavBar.NavBarGroupStyle.ControlContainer
                    oPage.ControlContainer.Controls.Add(_NavBarBrowser)

                Case eModule.EingabeRapidfeuer
                    _NavBarEingabe = New NavBarEingabe()
                    _NavBarEingabe.Dock = DockStyle.Fill
                    _NavBarEingabe.Application = _App
                    oPage.GroupStyle = DevExpress.XtraNavBar.NavBarGroupStyle.ControlContainer
                    oPage.ControlContainer.Controls.Add(_NavBarEingabe)

                Case eModule.Gruppenansicht
                    _NavBarGruppe = New NavBarGruppe()
                    _NavBarGruppe.Dock = DockStyle.Fill
                    _NavBarGruppe.Application = _App
                    oPage.GroupStyle = DevExpress.XtraNavBar.NavBarGroupStyle.ControlContainer
                    oPage.ControlContainer.Controls.Add(_NavBarGruppe)

                Case eModule.Stammdaten
                    Call RegisterModuleControl(oPage, New NavBarStammdaten())

                Case eModule.FFHMonitoring
                    Call RegisterModuleControl(oPage, New NavBarFFHMonitoring())

                Case eModule.Datensaetze_Kategorien
                    _NavBarListe = New NavBarListe()
                    _NavBarListe.Dock = DockStyle.Fill
                    _NavBarListe.Application = _App
                    oPage.GroupStyle = DevExpress.XtraNavBar.NavBarGroupStyle.ControlContainer
                    oPage.ControlContainer.Controls.Add(_NavBarListe)

                ' Karte and WebTileKarte use the same control type; IsForWebTileMap tells the two
                ' instances apart, and both report through the same layer handlers further down.
                Case eModule.Karte
                    _MapLayersKarte = New NavBarKarte()
                    _MapLayersKarte.Dock = DockStyle.Fill
                    _MapLayersKarte.IsForWebTileMap = False
                    _MapLayersKarte.Application = _App
                    oPage.GroupStyle = DevExpress.XtraNavBar.NavBarGroupStyle.ControlContainer
                    oPage.ControlContainer.Controls.Add(_MapLayersKarte)

                Case eModule.WebTileKarte
                    _MapLayersWebTileKarte = New NavBarKarte()
                    _MapLayersWebTileKarte.Dock = DockStyle.Fill
                    _MapLayersWebTileKarte.IsForWebTileMap = True
                    _MapLayersWebTileKarte.Application = _App
                    oPage.GroupStyle = DevExpress.XtraNavBar.NavBarGroupStyle.ControlContainer
                    oPage.ControlContainer.Controls.Add(_MapLayersWebTileKarte)

                ' Unlike the neighbouring cases, this control and the Erweiterungen,
                ' MonitoringWolf and Fischkataster controls are given no Application here or in
                ' the Application setter.
                Case eModule.BatBase
                    _NavBarBatBase = New NavBarBatBase()
                    _NavBarBatBase.Dock = DockStyle.Fill
                    oPage.GroupStyle = DevExpress.XtraNavBar.NavBarGroupStyle.ControlContainer
                    oPage.ControlContainer.Controls.Add(_NavBarBatBase)

                Case eModule.BirdBase
                    _NavBarBirdBase = New NavBarBirdBase()
                    _NavBarBirdBase.Dock = DockStyle.Fill
                    _NavBarBirdBase.Application = _App
                    oPage.GroupStyle = DevExpress.XtraNavBar.NavBarGroupStyle.ControlContainer
                    oPage.ControlContainer.Controls.Add(_NavBarBirdBase)

                Case eModule.Erweiterungen
                    _NavBarErweiterungen = New NavBarErweiterungen()
                    _NavBarErweiterungen.Dock = DockStyle.Fill
                    oPage.GroupStyle = DevExpress.XtraNavBar.NavBarGroupStyle.ControlContainer
                    oPage.ControlContainer.Controls.Add(_NavBarErweiterungen)

                Case eModule.MonitoringWolf
                    _NavBarMonitoringWolf = New NavBarMonitoringWolf()
                    _NavBarMonitoringWolf.Dock = DockStyle.Fill
                    oPage.GroupStyle = DevExpress.XtraNavBar.NavBarGroupStyle.ControlContainer
                    oPage.ControlContainer.Controls.Add(_NavBarMonitoringWolf)

                Case eModule.Fischkataster
                    _NavBarFischkataster = New NavBarFischkataster()
                    _NavBarFischkataster.Dock = DockStyle.Fill
                    oPage.GroupStyle = DevExpress.XtraNavBar.NavBarGroupStyle.ControlContainer
                    oPage.ControlContainer.Controls.Add(_NavBarFischkataster)

                Case eModule.Abfragegenerator
                    Call RegisterModuleControl(oPage, New NavBarAbfragegenerator())

                Case eModule.Etikettendruck
                    Call RegisterModuleControl(oPage, New NavBarEtiketten())

            End Select

        Next Punkt

        ' The saved height is applied after all groups exist so the pane lays them out with it.
        Call LadeBereichshoehe()

    End Sub

    ''' <summary>
    ''' Maps each module to a 16-pixel icon from the app resources; any unlisted value falls back to
    ''' the Toolbox icon.
    ''' </summary>
    Private Function Get_ModulImage(ByVal Modul As ShortcutBar.eModule) As Image
        Select Case Modul
            Case eModule.Browser
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.WebBrowser)
            Case eModule.Explorer
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Ordner)
            Case eModule.EingabeRapidfeuer
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Art_eingeben)
            Case eModule.Gruppenansicht
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Einzeltier)
            Case eModule.Datensaetze_Kategorien
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Liste)
            Case eModule.Karte
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Karte)
            Case eModule.BatBase
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Beringung_bearbeiten)
            Case eModule.BirdBase
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Beobachtung_bearbeiten)
            Case eModule.Stammdaten
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Table_Setting)
            Case eModule.OrteUndGebiete
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Ort)
            Case eModule.Erweiterungen
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Toolbox)
            Case eModule.WebTileKarte
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Karte_Suche)
            Case eModule.MonitoringWolf
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Wolf_Monitoring)
            Case eModule.Fischkataster
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Fisch_Katster)
            Case eModule.FFHMonitoring
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.FFH_Monitoring)
            Case eModule.Auswertungen
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Suche)
            Case eModule.Kartenexport
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.GeoInfoDok)
            Case eModule.Etikettendruck
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Etikett_drucken)
            Case eModule.Referenzlistenpflege
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.frei)
            Case eModule.RaeumlicheEinheiten
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Fahne)
            Case eModule.BilderUndDokumente
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Dokument)
            Case eModule.Briefe
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Brief)
            Case eModule.Importe
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Importieren)
            Case eModule.ImportBewegungsdaten
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Import_Bewegungsdaten)
            Case eModule.Korrekturliste
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Korrekturliste)
            Case eModule.Fortschritt
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Fortschritt)
            Case eModule.Abfragegenerator
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Such_einstellungen)
            Case Else
                Return _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Toolbox)
        End Select

    End Function

    ''' <summary>
    ''' Display caption of a module group; unknown values give an empty string.
    ''' </summary>
    Public Function Get_ModulName(ByVal Modul As ShortcutBar.eModule) As String

        Select Case Modul

            Case eModule.Browser
                Return "Browser"
            Case eModule.Explorer
                Return "Explorer"
            Case eModule.EingabeRapidfeuer
                Return "Eingabe"
            Case eModule.Gruppenansicht
                Return "Gruppenansicht"
            Case eModule.Datensaetze_Kategorien
                Return "Liste"
            Case eModule.Karte
                Return "Karte"
            Case eModule.BatBase
                Return "BatBase"
            Case eModule.BirdBase
                Return "BirdBase"
            Case eModule.Stammdaten
                Return "Stammdaten"
            Case eModule.OrteUndGebiete
                Return "Orte und Gebiete"
            Case eModule.FFHMonitoring
                Return "FFH-Monitoring"
            Case eModule.WebTileKarte
                Return "WebTile-Karte"
            Case eModule.Erweiterungen
                Return "Erweiterungen"
            Case eModule.Etikettendruck
                Return "Etikettendruck"
            Case eModule.Auswertungen
                Return "Auswertung"
            Case eModule.MonitoringWolf
                Return "Monitoring Wolf"
            Case eModule.Fischkataster
                Return "Fischkataster"
            Case eModule.Referenzlistenpflege
                Return "Referenzlistenpflege"
            Case eModule.RaeumlicheEinheiten
                Return "Räumliche Einheiten"
            Case eModule.BilderUndDokumente
                Return "Bilder und Dokumente"
            Case eModule.Briefe
                Return "Briefe"
            Case eModule.Importe
                Return "Importe"
            Case eModule.ImportBewegungsdaten
                Return "Import Bewegungsdaten"
            Case eModule.Kartenexport
                Return "Kartenexport"
            Case eModule.Korrekturliste
                Return "Korrekturliste"
            Case eModule.Fortschritt
                Return "Fortschritt"
            Case eModule.Abfragegenerator
                Return "Abfragegenerator"
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' Default visibility of each module group: some are fixed, most follow add-in settings, and
    ''' the BirdBase edition hides most data-entry modules and shows its own BirdBase module
    ''' instead.
    ''' </summary>
    Public Function Get_ModulVisible(ByVal Modul As ShortcutBar.eModule) As Boolean

        Select Case Modul

            Case eModule.Browser
                Return True
            Case eModule.Explorer
                Return False
            Case eModule.Stammdaten
                Return False
            Case eModule.OrteUndGebiete
                Return _App.Optionen.AddInSettings.IsShowModul_OrteUndGebiete
            Case eModule.EingabeRapidfeuer
                Select Case _App.Version.AppEdition
                    Case BaseClasses.clsEnums.eAppEdition.BirdBase : Return False
                End Select
                Return _App.Optionen.AddInSettings.IsShowModul_Eingabe
            Case eModule.Gruppenansicht
                Select Case _App.Version.AppEdition
                    Case BaseClasses.clsEnums.eAppEdition.BirdBase : Return False
                End Select
                Return _App.Optionen.AddInSettings.IsShowModul_Gruppenansicht
            Case eModule.Datensaetze_Kategorien
                Return True
            Case eModule.Karte
                Select Case _App.Version.AppEdition
                    Case BaseClasses.clsEnums.eAppEdition.BirdBase : Return _App.Optionen.AddInSettings.IsShowModul_Karte
                End Select
                Return _App.Optionen.AddInSettings.IsShowModul_Karte
            Case eModule.Auswertungen
                Return False
            Case eModule.Kartenexport
                Return False
            Case eModule.Etikettendruck
                Return False
            Case eModule.WebTileKarte
                Return _App.Optionen.AddInSettings.IsShowModul_WebTileKarte
            Case eModule.BatBase
                Select Case _App.Version.AppEdition
                    Case BaseClasses.clsEnums.eAppEdition.BirdBase : Return False
                End Select
                Return _App.Optionen.AddInSettings.IsShowModul_BatBase
            Case eModule.BirdBase
                Return (_App.Version.AppEdition = BaseClasses.clsEnums.eAppEdition.BirdBase)
            Case eModule.Erweiterungen
                Select Case _App.Version.AppEdition
                    Case BaseClasses.clsEnums.eAppEdition.BirdBase : Return False
                End Select
                Return _App.Optionen.AddInSettings.IsShowModul_Erweiterungen
            Case eModule.MonitoringWolf
                Select Case _App.Version.AppEdition
                    Case BaseClasses.clsEnums.eAppEdition.BirdBase : Return False
                End Select
                Return _App.Optionen.AddInSettings.IsShowModul_MonitoringWolf
            Case eModule.Fischkataster
                Select Case _App.Version.AppEdition
                    Case BaseClasses.clsEnums.eAppEdition.BirdBase : Return False
                End Select
                Return _App.Optionen.AddInSettings.IsShowModul_Fischkataster
            Case eModule.Korrekturliste
                Return False
            Case eModule.FFHMonitoring
                Select Case _App.Version.AppEdition
                    Case BaseClasses.clsEnums.eAppEdition.BirdBase : Return False
                End Select
                Return _App.Optionen.AddInSettings.IsShowModul_Monitoring
            Case eModule.Referenzlistenpflege
                Select Case _App.Version.AppType
                    Case BaseClasses.clsEnums.eAppType.Home : Return False
                End Select
                Return _App.Optionen.AddInSettings.IsShowModul_TaxaPflege
            Case eModule.BilderUndDokumente
                Return False
            Case eModule.RaeumlicheEinheiten
                Return False
            Case eModule.Importe
                Return False
            Case eModule.ImportBewegungsdaten
                Select Case _App.Version.AppEdition
                    ' ImportBewegungsdaten is shown only in the BirdBase edition on a Server
                    ' install for users allowed to edit BirdBase places; every other combination
                    ' returns False.
                    Case BaseClasses.clsEnums.eAppEdition.BirdBase : If (_App.Version.AppType = BaseClasses.clsEnums.eAppType.Server) AndAlso _
                        _App.UserRights.AllowEditBirdBaseOrte Then Return True
                End Select
                Return False
            Case eModule.Fortschritt
                Return False
            Case eModule.Abfragegenerator
                Return False
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Hides one module group; a module without a group is ignored.
    ''' </summary>
    Public Sub HidePane(ByVal Modul As ShortcutBar.eModule)
        Dim g As DevExpress.XtraNavBar.NavBarGroup = GetModulGroup(Modul)
        If g Is Nothing Then Exit Sub
        g.Visible = False
    End Sub

    ''' <summary>
    ''' Re-applies Get_ModulVisible to every module group after settings have changed. The active
    ''' group always stays visible, even when its module would now be hidden, so the pane never
    ''' shows a hidden page as selected.
    ''' </summary>
    Public Sub CheckButtons()

        If _NavBarControl Is Nothing Then Exit Sub
        Dim nAktivPane As DevExpress.XtraNavBar.NavBarGroup = _NavBarControl.ActiveGroup

        Dim Liste() As Integer = [Enum].GetValues(GetType(ShortcutBar.eModule))

        For Each Punkt In Liste
            Dim g As DevExpress.XtraNavBar.NavBarGroup = GetModulGroup(Punkt)
            If g Is Nothing Then Continue For

            g.Visible = (Get_ModulVisible(Punkt) _
                OrElse (Object.ReferenceEquals(g, nAktivPane)))

        Next Punkt

    End Sub

    ''' <summary>
    ''' Finds a group by the numeric name Create_ModulPages gave it, e.g. module value 5 is found
    ''' under the name "5"; returns Nothing when no such group exists or the pane is missing.
    ''' </summary>
    Private Function GetModulGroup(ByVal Modul As ShortcutBar.eModule) As DevExpress.XtraNavBar.NavBarGroup

        If _NavBarControl Is Nothing Then Return Nothing

        Dim sSuche As String = CInt(Modul).ToString
        Dim g As DevExpress.XtraNavBar.NavBarGroup

        For Each g In _NavBarControl.Groups
            If g.Name = sSuche Then Return g
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Short action text per module; unknown values give an empty string.
    ''' </summary>
    Private Function Get_ModulDescription(ByVal Modul As ShortcutBar.eModule) As String

        Select Case Modul
            Case eModule.Browser
                Return "Favoriten"
            Case eModule.Explorer
                Return "Explorer"
            Case eModule.EingabeRapidfeuer
                Return "Neue Beobachtung anlegen"
            Case eModule.Gruppenansicht
                Return "Neue Beobachtung anlegen"
            Case eModule.Datensaetze_Kategorien
                Return "Beobachtungen filtern"
            Case eModule.Karte
                Return "Kartenlayer"
            Case eModule.Stammdaten
                Return "Stammdaten"
            Case eModule.OrteUndGebiete
                Return "Orte und Gebiete"
            Case eModule.BatBase
                Return "Neue Beringung anlegen"
            Case eModule.BirdBase
                Return "Neue Beringung anlegen"
            Case eModule.FFHMonitoring
                Return "FFH-Monitoring"
            Case eModule.Erweiterungen
                Return "Erweiterung auswählen"
            Case eModule.Etikettendruck
                Return "Etikettendruck"
            Case eModule.Auswertungen
                Return "Auswertungen"
            Case eModule.Kartenexport
                Return "Kartenexport"
            Case eModule.MonitoringWolf
                Return "Monitoring Wolf"
            Case eModule.Fischkataster
                Return "Fischkataster"
            Case eModule.WebTileKarte
                Return "Kartenlayer"
            Case eModule.Referenzlistenpflege
                Return "Referenzlistenpflege"
            Case eModule.RaeumlicheEinheiten
                Return "Räumliche Einheiten"
            Case eModule.BilderUndDokumente
                Return "Bilder und Dokumente"
            Case eModule.Importe
                Return "Importe verwalten"
            Case eModule.ImportBewegungsdaten
                Return "Import Bewegungsdaten"
            Case eModule.Korrekturliste
                Return "Korrekturliste"
            Case eModule.Abfragegenerator
                Return "Abfragegenerator"
            Case Else
                Return ""
        End Select

    End Function
#End Region

#Region "Module Controls"

    ''' <summary>
    ''' Lets the host veto a page change before the pane switches: the group Tag gives the new
    ''' module, and a True bCancel from a SelectedChanging handler cancels the expansion.
    ''' </summary>
    Private Sub _NavBarControl_GroupExpanding(ByVal sender As Object, ByVal e As DevExpress.XtraNavBar.NavBarGroupCancelEventArgs) Handles _NavBarControl.GroupExpanding

        If e.Group Is Nothing Then Exit Sub
        ' Code-driven selection and expanding the already current page raise no SelectedChanging.
        If _DisableSelectionEvents Then Exit Sub

        Dim nNewPage As ShortcutBar.eModule = CInt(e.Group.Tag)
        If nNewPage = _CurrentPage Then Exit Sub

        Dim bCancel As Boolean = False
        RaiseEvent SelectedChanging(nNewPage, bCancel)

        If bCancel Then
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Runs after the switch; the current page is always updated, but the group height is saved and
    ''' SelectedChanged raised only when the user made the change.
    ''' </summary>
    Private Sub _NavBarControl_ActiveGroupChanged(ByVal sender As Object, ByVal e As DevExpress.XtraNavBar.NavBarGroupEventArgs) Handles _NavBarControl.ActiveGroupChanged

        If _NavBarControl.ActiveGroup Is Nothing Then Exit Sub

        Dim nNewPage As ShortcutBar.eModule = CInt(_NavBarControl.ActiveGroup.Tag)

        If _DisableSelectionEvents Then
            _CurrentPage = nNewPage
        Else
            ' The height is saved before leaving the old page, so the height in use on that page
            ' is kept in the registry.
            Call SpeichereBereichshoehe()
            _CurrentPage = nNewPage
            RaiseEvent SelectedChanged(nNewPage, False)
        End If

    End Sub

    ''' <summary>
    ''' Hosts a module control in a group, gives it the application, keeps it in the module map and
    ''' forwards its ActionTriggered events. The cast assumes every INavBarModule is also a WinForms
    ''' Control.
    ''' </summary>
    Private Sub RegisterModuleControl(ByVal oGroup As DevExpress.XtraNavBar.NavBarGroup, ByVal moduleControl As INavBarModule)

        moduleControl.Application = _App
        Dim c As Control = DirectCast(moduleControl, Control)
        c.Dock = DockStyle.Fill

        oGroup.GroupStyle = DevExpress.XtraNavBar.NavBarGroupStyle.ControlContainer
        oGroup.ControlContainer.Controls.Add(c)

        ' The key comes from the control's Modul value, not from the group; a later control with
        ' the same value replaces the earlier map entry.
        _ModuleControls(moduleControl.Modul) = moduleControl

        AddHandler moduleControl.ActionTriggered, AddressOf Module_ActionTriggered

    End Sub

    ''' <summary>
    ''' Every registered module control's action arrives here and goes out unchanged as
    ''' ModuleAction.
    ''' </summary>
    Private Sub Module_ActionTriggered(ByVal sender As Object, ByVal e As NavBarActionEventArgs)

        RaiseEvent ModuleAction(e)

    End Sub

#End Region


    ''' <summary>
    ''' Calls ActivateModule only for modules registered through RegisterModuleControl; any other
    ''' module is ignored quietly.
    ''' </summary>
    Public Sub ActivateModuleControl(ByVal Modul As ShortcutBar.eModule)

        Dim moduleControl As INavBarModule = Nothing

        If _ModuleControls.TryGetValue(Modul, moduleControl) Then
            moduleControl.ActivateModule()
        End If

    End Sub

    ''' <summary>
    ''' Returns Nothing for modules not in the map, including those kept in their own fields.
    ''' </summary>
    Public Function GetModuleControl(ByVal Modul As ShortcutBar.eModule) As INavBarModule

        Dim moduleControl As INavBarModule = Nothing

        If _ModuleControls.TryGetValue(Modul, moduleControl) Then
            Return moduleControl
        Else
            Return Nothing
        End If

    End Function

    Public Sub Aufklappen()
        If _NavBarControl Is Nothing Then Exit Sub
        _NavBarControl.OptionsNavPane.NavPaneState = DevExpress.XtraNavBar.NavPaneState.Expanded
    End Sub

    ''' <summary>
    ''' Toggles between expanded and collapsed; the change raises NavPaneStateChanged, which starts
    ''' width restoring after an expand.
    ''' </summary>
    Public Sub Umschalten()
        If _NavBarControl Is Nothing Then Exit Sub

        If Me.IstAufgeklappt Then
            _NavBarControl.OptionsNavPane.NavPaneState = DevExpress.XtraNavBar.NavPaneState.Collapsed
        Else
            _NavBarControl.OptionsNavPane.NavPaneState = DevExpress.XtraNavBar.NavPaneState.Expanded
        End If

    End Sub

    ''' <summary>
    ''' False when no pane is attached, so callers need not check for Nothing.
    ''' </summary>
    Public ReadOnly Property IstAufgeklappt() As Boolean
        Get
            Return (Not _NavBarControl Is Nothing) AndAlso (_NavBarControl.OptionsNavPane.NavPaneState = DevExpress.XtraNavBar.NavPaneState.Expanded)
        End Get
    End Property

    Private Const cRegistryName As String = "UserControls.NavBar"

    ''' <summary>
    ''' Reads the stored group area height; a missing setting gives "0", and any value below 50 is
    ''' ignored, so the pane keeps its own height.
    ''' </summary>
    Private Sub LadeBereichshoehe()
        If _NavBarControl Is Nothing Then Exit Sub
        If _App Is Nothing Then Exit Sub

        Dim i As Integer = NORNERIO.Standard.Components.clsGlobalFunctions.NZ(_App.NetObjects.Registry.Get34uFormSetting(_App.Version.AppTitle,
            cRegistryName, "GroupClientHeight", "0"), "")
        If i < 50 Then Exit Sub

        _NavBarControl.NavigationPaneGroupClientHeight = i

    End Sub

    ''' <summary>
    ''' Saves the group area height only from 50 pixels up, the same lower limit LadeBereichshoehe
    ''' accepts, so an almost closed area is never stored.
    ''' </summary>
    Public Sub SpeichereBereichshoehe()
        If _NavBarControl Is Nothing Then Exit Sub
        If _App Is Nothing Then Exit Sub

        If _NavBarControl.NavigationPaneGroupClientHeight < 50 Then Exit Sub

        _App.NetObjects.Registry.Save34uFormSetting(_App.Version.AppTitle, cRegistryName, "GroupClientHeight", CStr(_NavBarControl.NavigationPaneGroupClientHeight))

    End Sub

#Region "NavBar Links"

    ''' <summary>
    ''' Turns a menu ID into a URL: help requests come from a database lookup, the overview from
    ''' system settings, the manual by app type and edition, and the rest from constants; unknown
    ''' IDs give cDefaultURL.
    ''' </summary>
    Public Function GetBrowserLink(ByVal MenuID As BaseClasses.clsEnums.eMenuConstants) As String

        Select Case MenuID

            Case BaseClasses.clsEnums.eMenuConstants.OnlineHilfeAnfordern
                ' Reads ItemValue of one fixed row in tblUserRefList; a missing or null value
                ' becomes an empty string.
                Return CStr(NORNERIO.Standard.Components.clsGlobalFunctions.NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection,
                    "ItemValue",
                    "tblUserRefList",
                    "ID_URef = " & 1631, 0, Nothing, True), ""))

            Case BaseClasses.clsEnums.eMenuConstants.OnlineHilfeMultiBaseCSUebersicht
                Return _App.System.URLBrowserPage

            Case BaseClasses.clsEnums.eMenuConstants.ImWebsiteUeberMultiBaseCS, BaseClasses.clsEnums.eMenuConstants.Menu_WasIstMBK
                Return cBrowserLink_MultiBaseCS

            Case BaseClasses.clsEnums.eMenuConstants.ImWebsiteServicesUndExtras
                Return cBrowserLink_Cloud

            Case BaseClasses.clsEnums.eMenuConstants.ImWebsiteBenutzerkonto
                Return cBrowserLink_Benutzerkonto

            Case BaseClasses.clsEnums.eMenuConstants.Artensteckbrief, BaseClasses.clsEnums.eMenuConstants.Menu_Artinfo
                Return cBrowserLink_Artensteckbrief

            ' When _App is Nothing, or the type or edition has no Case here, control leaves the
            ' Select and the function ends with cDefaultURL.
            Case BaseClasses.clsEnums.eMenuConstants.OnlineHilfeAnwenderhandbuch, BaseClasses.clsEnums.eMenuConstants.Menu_HilfeOnline

                If Not (_App Is Nothing) Then
                    Select Case _App.Version.AppType

                        Case BaseClasses.clsEnums.eAppType.Server
                            Select Case _App.Version.AppEdition
                                Case BaseClasses.clsEnums.eAppEdition.BirdBase : Return cBrowserLink_OnlineHilfeBirdBase
                                Case BaseClasses.clsEnums.eAppEdition.BatBase : If _App.Optionen.AddInSettings.IsShowModul_BatBase Then Return cBrowserLink_OnlineHilfeServer Else Return cBrowserLink_OnlineHilfeServer
                            End Select

                        Case BaseClasses.clsEnums.eAppType.Professional : Return cBrowserLink_OnlineHilfeProfessional
                        Case BaseClasses.clsEnums.eAppType.Home : Return cBrowserLink_OnlineHilfeHome
                    End Select
                End If

            Case BaseClasses.clsEnums.eMenuConstants.BeringungszentraleHiddensee, BaseClasses.clsEnums.eMenuConstants.Menu_BirdBase
                Return cBrowserLink_BeringungszentraleHiddensee

            Case Else
                Return cDefaultURL

        End Select

        Return cDefaultURL

    End Function

#End Region

#Region "Browser Events"

    ''' <summary>
    ''' A clicked browser link both opens its URL and shows it in the status bar; hovering only
    ''' shows it, and leaving clears the text.
    ''' </summary>
    Private Sub _NavBarBrowser_BrowserLinkClicked(ByVal MenuID As BaseClasses.clsEnums.eMenuConstants) Handles _NavBarBrowser.BrowserLinkClicked
        Dim sURL As String = Me.GetBrowserLink(MenuID)
        RaiseEvent NavigateURL(sURL)
        RaiseEvent RefreshStatusBar(sURL)

    End Sub

    Private Sub _NavBarBrowser_BrowserLinkOver(ByVal MenuID As BaseClasses.clsEnums.eMenuConstants) Handles _NavBarBrowser.BrowserLinkOver
        Dim sURL As String = Me.GetBrowserLink(MenuID)
        RaiseEvent RefreshStatusBar(sURL)
    End Sub

    Private Sub _NavBarBrowser_BrowserLinkLeave(ByVal MenuID As BaseClasses.clsEnums.eMenuConstants) Handles _NavBarBrowser.BrowserLinkLeave
        RaiseEvent RefreshStatusBar("")
    End Sub

#End Region

#Region "Eingabe Events"

    ''' <summary>
    ''' The entry and group view controls raise the same EingabeAddNew event, so the host handles
    ''' both sources with one handler.
    ''' </summary>
    Private Sub _NavBarEingabe_EingabeAddNew(ByVal ID_Kategorie As Integer,
                                             ByVal ID_Gruppe As Integer,
                                             ByVal ID_SpezielleGruppe As Integer) Handles _NavBarEingabe.EingabeAddNew
        RaiseEvent EingabeAddNew(ID_Kategorie, ID_Gruppe, ID_SpezielleGruppe)
    End Sub

#End Region

#Region "Gruppen Events"

    Private Sub _NavBarGruppe_EingabeAddNew(ByVal ID_Kategorie As Integer,
                                            ByVal ID_Gruppe As Integer,
                                            ByVal ID_SpezielleGruppe As Integer) Handles _NavBarGruppe.EingabeAddNew
        RaiseEvent EingabeAddNew(ID_Kategorie, ID_Gruppe, ID_SpezielleGruppe)

    End Sub

    Private Sub _NavBarGruppe_GruppeAddNew() Handles _NavBarGruppe.GruppeAddNew
        RaiseEvent GruppeAddNew()
    End Sub

#End Region

#Region "Liste Events"

    Private Sub _NavBarListe_ListeSetFilter(ByVal nFilter As BaseClasses.clsEnums.eMenuConstants) Handles _NavBarListe.ListeSetFilter
        RaiseEvent ListeSetFilter(nFilter)
    End Sub

#End Region

#Region "BatBase Events"

    Private Sub _NavBarBatBase_BatBaseAction(ByVal nAction As BaseClasses.clsEnums.eMenuConstants) Handles _NavBarBatBase.BatBaseAction
        RaiseEvent BatBaseAction(nAction)
    End Sub

#End Region

#Region "BirdBase Events"

    Private Sub _NavBarBirdBase_BirdBaseAction(ByVal nAction As BaseClasses.clsEnums.eMenuConstants) Handles _NavBarBirdBase.BirdBaseAction
        RaiseEvent BirdBaseAction(nAction)
    End Sub

#End Region

#Region "Erweiterungen Events"

    Private Sub _NavBarErweiterungen_ErweiterungenAction(ByVal nAction As BaseClasses.clsEnums.eMenuConstants) Handles _NavBarErweiterungen.ErweiterungenAction
        RaiseEvent ErweiterungenAction(nAction)
    End Sub

    ''' <summary>
    ''' Passes a highlight request to the extensions control; it does nothing when that module has
    ''' no group.
    ''' </summary>
    Public Sub ErweiterungMarkieren(ByVal nAction As BaseClasses.clsEnums.eMenuConstants)

        If _NavBarErweiterungen Is Nothing Then Exit Sub
        _NavBarErweiterungen.Markieren(nAction)

    End Sub

#End Region

#Region "MonitoringWolf Events"

    ''' <summary>
    ''' Turns the wolf monitoring control's request into a ShowContextMenu event with its screen
    ''' position, so the host shows the menu.
    ''' </summary>
    Private Sub _NavBarMonitoringWolf_ShowNeueBeobachtung(ByVal X As Integer,
                                                          ByVal Y As Integer) Handles _NavBarMonitoringWolf.ShowNeueBeobachtung
        RaiseEvent ShowContextMenu(eShortcutBarContextMenu.MonitoringWolfNeueBeobachtung, X, Y)
    End Sub

#End Region

#Region "Fischkataster Events"

    Private Sub _NavBarFischkataster_FischkatasterAction(ByVal nAction As BaseClasses.clsEnums.eMenuConstants) Handles _NavBarFischkataster.FischkatasterAction
        RaiseEvent FischkatasterAction(nAction)
    End Sub

#End Region

    ''' <summary>
    ''' Menu kinds carried by ShowContextMenu, telling the host which context menu to open at the
    ''' given position.
    ''' </summary>
    Public Enum eShortcutBarContextMenu As Integer
        ''' <summary>
        ''' Menü öffnen für Stammdaten< Kategorien
        ''' </summary>
        Stammdaten = 1

        BatBaseAktionenBeringung = 2

        BatBaseAktionenWiederfund = 3

        ''' <summary>
        ''' Neue Beobachtung Monitoring Wolf
        ''' </summary>
        MonitoringWolfNeueBeobachtung = 4

    End Enum


#Region "mapLayers"

    ''' <summary>
    ''' The two map layer controls are created in Create_ModulPages; one set of handlers below
    ''' serves both, so layer events do not say which map they came from.
    ''' </summary>
    Private WithEvents _MapLayersKarte As NavBarKarte = Nothing
    Private WithEvents _MapLayersWebTileKarte As NavBarKarte = Nothing

    Public Event ShowInMap(ByVal ExportModus As BaseClasses.clsEnums.eDataSourceMode,
                           ByVal ZielModul As ShortcutBar.eModule,
                           ByVal LayerName As String,
                           ByVal Color As NORNERIO.Standard.RessourcenFiles.eFundpunkte,
                           ByVal GisColor As System.Drawing.Color,
                           ByVal nSize As Integer)


    ''' <summary>
    ''' Selected layer key of the map module given as index; an unknown module or a control not yet
    ''' created reads as an empty string, and writing to it is ignored.
    ''' </summary>
    Public Property SelectedLayerKey(ByVal ZielModul As ShortcutBar.eModule) As String
        Get
            Select Case ZielModul
                Case ShortcutBar.eModule.Karte
                    If _MapLayersKarte Is Nothing Then Return ""
                    Return _MapLayersKarte.SelectedLayer
                Case ShortcutBar.eModule.WebTileKarte
                    If _MapLayersWebTileKarte Is Nothing Then Return ""
                    Return _MapLayersWebTileKarte.SelectedLayer
                Case Else
                    Return ""
            End Select
        End Get
        Set(ByVal value As String)

            Select Case ZielModul

                Case ShortcutBar.eModule.Karte
                    If _MapLayersKarte Is Nothing Then Exit Property
                    _MapLayersKarte.SetSelectedLayer(value)

                Case ShortcutBar.eModule.WebTileKarte
                    If _MapLayersWebTileKarte Is Nothing Then Exit Property
                    _MapLayersWebTileKarte.SetSelectedLayer(value)

            End Select

        End Set
    End Property

    ''' <summary>
    ''' Reads the active module from the group Tag, or -1 when none is active. Writing shows the
    ''' named group and activates it with selection events turned off, so SelectedChanging and
    ''' SelectedChanged are not raised.
    ''' </summary>
    Public Property SelectedPage() As ShortcutBar.eModule

        Get
            If _NavBarControl.ActiveGroup IsNot Nothing Then
                Return CInt(_NavBarControl.ActiveGroup.Tag)
            Else
                Return CType(-1, ShortcutBar.eModule)
            End If
        End Get

        Set(ByVal value As ShortcutBar.eModule)

            _DisableSelectionEvents = True

            ' The group is found by the module's numeric name, the same naming Create_ModulPages
            ' uses.
            Dim page As DevExpress.XtraNavBar.NavBarGroup = _NavBarControl.Groups(CInt(value).ToString)

            If Not (page Is Nothing) Then
                page.Visible = True
                _NavBarControl.ActiveGroup = page
            End If

            _DisableSelectionEvents = False

        End Set

    End Property

    Public ReadOnly Property LastShortcut() As ShortcutBar.eModule

        Get
            Return _LastShortcut
        End Get

    End Property

    ''' <summary>
    ''' Setting Nothing is ignored, so the last application stays in place. A new application is
    ''' passed on to every child control that exists and to all registered module controls.
    ''' </summary>
    Public Property Application() As BaseClasses.clsApplication
        Get
            Return _App
        End Get
        Set(ByVal value As BaseClasses.clsApplication)

            If value Is Nothing Then Exit Property
            _App = value
            If Not _MapLayersKarte Is Nothing Then _MapLayersKarte.Application = value
            If Not _MapLayersWebTileKarte Is Nothing Then _MapLayersWebTileKarte.Application = value
            If Not _NavBarEingabe Is Nothing Then _NavBarEingabe.Application = value
            If Not _NavBarGruppe Is Nothing Then _NavBarGruppe.Application = value
            If Not _NavBarListe Is Nothing Then _NavBarListe.Application = value
            If Not _NavBarBirdBase Is Nothing Then _NavBarBirdBase.Application = value
            If Not _NavBarBrowser Is Nothing Then _NavBarBrowser.Application = value
            For Each moduleControl In _ModuleControls.Values
                moduleControl.Application = value
            Next

        End Set
    End Property

    Private Sub _MapLayers_Layer_OpenProperties(ByVal LayerKey As String) Handles _MapLayersKarte.Layer_OpenProperties, _MapLayersWebTileKarte.Layer_OpenProperties
        RaiseEvent Layer_OpenProperties(LayerKey)
    End Sub

    Private Sub _MapLayers_Layer_Remove(ByVal LayerKeys As List(Of String)) Handles _MapLayersKarte.Layer_Remove, _MapLayersWebTileKarte.Layer_Remove
        RaiseEvent Layer_Remove(LayerKeys)
    End Sub

    Private Sub _MapLayers_Layer_SetVisible(ByVal LayerKeys As List(Of String), ByVal NewVisibleStatus As Boolean) Handles _MapLayersKarte.Layer_SetVisible, _MapLayersWebTileKarte.Layer_SetVisible
        RaiseEvent Layer_SetVisible(LayerKeys, NewVisibleStatus)
    End Sub

    Private Sub _MapLayers_Layer_ChangePosition(ByVal LayerKey As String, ByVal NewPosition As Integer) Handles _MapLayersKarte.Layer_ChangePosition, _MapLayersWebTileKarte.Layer_ChangePosition
        RaiseEvent Layer_ChangePosition(LayerKey, NewPosition)
    End Sub

    Private Sub _MapLayers_Layer_Zoom(ByVal LayerKey As String) Handles _MapLayersKarte.Layer_Zoom, _MapLayersWebTileKarte.Layer_Zoom
        RaiseEvent Layer_Zoom(LayerKey)
    End Sub

    Private Sub _MapLayers_Layer_ShowTable(ByVal LayerKey As String) Handles _MapLayersKarte.Layer_ShowTable, _MapLayersWebTileKarte.Layer_ShowTable
        RaiseEvent Layer_ShowTable(LayerKey)
    End Sub

    Private Sub _MapLayers_Layer_SelectionChanged() Handles _MapLayersKarte.Layer_SelectionChanged, _MapLayersWebTileKarte.Layer_SelectionChanged
        RaiseEvent Layer_SelectedLayerChanged()
    End Sub

    ''' <summary>
    ''' Forwards a list's request to show its records as a map layer, with all arguments unchanged.
    ''' </summary>
    Private Sub _NavBarListe_ShowInMap(ByVal ExportModus As BaseClasses.clsEnums.eDataSourceMode, ByVal ZielModul As ShortcutBar.eModule, ByVal LayerName As String, ByVal Color As NORNERIO.Standard.RessourcenFiles.eFundpunkte, ByVal GisColor As System.Drawing.Color, ByVal nSize As Integer) Handles _NavBarListe.ShowInMap
        RaiseEvent ShowInMap(ExportModus, ZielModul, LayerName, Color, GisColor, nSize)
    End Sub

    ''' <summary>
    ''' Both BatBase action buttons become ShowContextMenu events of their own menu kind, with the
    ''' position they pass on.
    ''' </summary>
    Private Sub _NavBarBatBase_AktionenBeringung(ByVal X As Integer, ByVal Y As Integer) Handles _NavBarBatBase.AktionenBeringung
        RaiseEvent ShowContextMenu(eShortcutBarContextMenu.BatBaseAktionenBeringung, X, Y)
    End Sub

    Private Sub _NavBarBatBase_AktionenWiederfund(ByVal X As Integer, ByVal Y As Integer) Handles _NavBarBatBase.AktionenWiederfund
        RaiseEvent ShowContextMenu(eShortcutBarContextMenu.BatBaseAktionenWiederfund, X, Y)
    End Sub

    ''' <summary>
    ''' Gives the layer collection to the matching map control and redraws its grid.
    ''' Layer_SelectedLayerChanged is raised in every case, even for other modules or when the
    ''' control does not exist.
    ''' </summary>
    Public Sub SetMapLayers(ByVal Modul As ShortcutBar.eModule, ByRef value As BaseClasses.clsMapLayers)
        Select Case Modul
            Case eModule.Karte
                If _MapLayersKarte Is Nothing Then Exit Select
                _MapLayersKarte.MapLayers = value
                _MapLayersKarte.RefreshGrid()
            Case eModule.WebTileKarte
                If _MapLayersWebTileKarte Is Nothing Then Exit Select
                _MapLayersWebTileKarte.MapLayers = value
                _MapLayersWebTileKarte.RefreshGrid()
        End Select

        RaiseEvent Layer_SelectedLayerChanged()

    End Sub

#End Region

End Class
End Namespace
