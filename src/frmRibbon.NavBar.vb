' Connects the navigation bar wrapper (NavBarControlEx) to the ribbon form and to whichever module
' objects are currently loaded. Page changes first save and vet the current module, then select
' the new one. Actions raised by the bar (master data, saved queries, map layers, data entry,
' add-ins, edition-specific commands) are routed to the matching module field, and each call is
' skipped when that field is Nothing. Map modules report their refreshed layer lists back to the
' bar, which closes the loop started by the bar's layer commands. Popup menus supplied by the
' monitoring module are copied into ribbon link collections each time they open, and copies from
' earlier openings are removed first. Resize handlers keep the browser combo box and the bar
' layout in step with the window.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.Standard.BaseClasses
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout
Imports DevExpress.XtraNavBar
Imports MultiBaseCS.DevEx
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Partial Public Class frmRibbon


  Inherits RibbonForm

#Region " Globale Objekte"

  ' ==========================================================================
  '   Menu- and Funktionshandler
  ' ==========================================================================

#End Region

#Region " Fenstergröße "

  ''' <summary>
  ''' Sizes the item named "BrowserComboBox" to the client width minus a fixed allowance, with a
  ''' floor of 150. For example, a client width of 1000 gives 420, while a width of 650 would give
  ''' 70 and is raised to 150.
  ''' </summary>
  Private Sub frmRibbon_Resize(sender As Object, e As EventArgs) Handles Me.Resize

    Dim nAbstand As Integer = 580

    If Not RibbonControl Is Nothing Then
      ' FirstOrDefault yields Nothing when no item has that name, and TypeOf Nothing is False, so
      ' the width step is then skipped silently.
      Dim oItem As BarItem = RibbonControl.Items.Cast(Of BarItem)().FirstOrDefault(Function(i) i.Name = "BrowserComboBox")
      If TypeOf oItem Is BarEditItem Then
        Dim oEditItem As BarEditItem = DirectCast(oItem, BarEditItem)
        oEditItem.Width = Math.Max(150, ClientSize.Width - nAbstand)
      End If
    End If

    ' The ?. skips the call while NavBarControlEx is still Nothing, which is the case until
    ' CreateNavBar has assigned it.
    NavBarControlEx?.RefreshDesign()

  End Sub

  ''' <summary>
  ''' The bar design and the list window are refreshed once, after the user finishes resizing, and
  ''' only when the window is in the Normal state.
  ''' </summary>
  Private Sub frmRibbon_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd

    If WindowState = FormWindowState.Normal Then
      NavBarControlEx?.RefreshDesign()
      _Liste?.RefreshWindow()
    End If

  End Sub

#End Region

#Region "Toolbar und Menüs"

  ' =========================================================================
  '   Toolbar und Menus
  ' =========================================================================
  Private Sub CreateNavBar()

    ' Wraps the designer's NavBarControl. The order below is kept: Application is assigned before
    ' the module pages are created and styled, and the splitter is bound only after that, using
    ' the layout control, the splitter item and the module layout item.
    NavBarControlEx = New NavBar(NavBarControl)
    NavBarControl.Dock = DockStyle.Fill

    NavBarControlEx.Application = _App
    NavBarControlEx.Create_ModulPages()
    NavBarControlEx.RefreshDesign()

    NavBarControlEx.Splitter_Anbinden(layoutControl, splitterItem, lciModule)

  End Sub

  ''' <summary>
  ''' Vetoes a page switch when any of three checks fails, tried in order: the data of the currently
  ''' selected page must store successfully, and the new page must pass CanSelectModul and then
  ''' AllowSelectModul. The first failure sets bCancel and skips the remaining checks, so a failed
  ''' save keeps the user on the current page.
  ''' </summary>
  Private Sub NavBarControlEx_SelectedChanging(ByVal nNewPage As eModule, ByRef bCancel As Boolean) Handles NavBarControlEx.SelectedChanging

    If StoreModulData(NavBarControlEx.SelectedPage) = False Then
      bCancel = True
      Exit Sub
    End If

    If CanSelectModul(nNewPage) = False Then
      bCancel = True
      Exit Sub
    End If

    If AllowSelectModul(nNewPage) = False Then
      bCancel = True
      Exit Sub
    End If

  End Sub

  ''' <summary>
  ''' Runs only after SelectedChanging did not cancel. It selects the module with no extra object
  ''' and an empty string, and it never sets bCancel.
  ''' </summary>
  Private Sub NavBarControlEx_SelectedChanged(ByVal nPage As eModule, ByRef bCancel As Boolean) Handles NavBarControlEx.SelectedChanged

    Select_Modul(nPage, Nothing, "")

  End Sub

  ''' <summary>
  ''' Mirrors the bar's expanded state into the ribbon toggle button. It is ignored while _Ribbon
  ''' does not exist yet.
  ''' </summary>
  Private Sub NavBarControlEx_AufgeklapptChanged(Aufgeklappt As Boolean) Handles NavBarControlEx.AufgeklapptChanged

    If _Ribbon Is Nothing Then Exit Sub

    _Ribbon.ButtonIsChecked(eMenuConstants.NavBar_Aufgeklappt) = Aufgeklappt

  End Sub

  ''' <summary>
  ''' Dispatches a bar action by module and then by ActionID. Action IDs with no matching case do
  ''' nothing, except in Stammdaten, where they fall through to the generic master data display.
  ''' </summary>
  Private Sub NavBarControlEx_ModuleAction(e As NavBarActionEventArgs) Handles NavBarControlEx.ModuleAction

    Select Case e.Modul

      Case eModule.Stammdaten

        Select Case e.ActionID
          ' The Autoren action saves the current module and switches to the places module instead
          ' of opening a master data dialog.
          Case eMenuConstants.BaseData_Autoren
            StoreAndSelect_Modul(eModule.OrteUndGebiete)
            Exit Sub
          Case eMenuConstants.BaseData_Shapes_Bundeslaender
            ' Only the BatBase edition gets the filtered CityOrLand view for this action. In other
            ' editions it falls through to the generic master data display below.
            If _App.Version.AppEdition = eAppEdition.BatBase Then
              ShowStammdaten(eMasterData.CityOrLand, 0, "ID_Ortstyp IN (28, 29)")
              Exit Sub
            End If
        End Select

        ' When Payload is not an eMasterData value (for example Nothing), Ort is shown by default.
        Dim n As eMasterData = eMasterData.Ort
        If TypeOf e.Payload Is eMasterData Then
          n = DirectCast(e.Payload, eMasterData)
        End If
        ShowStammdaten(n, 0, "")

      Case eModule.Abfragegenerator

        ' TryCast gives Nothing for a payload that is not a string. That case, an empty string or
        ' a missing query module all end the handler before any query call is made.
        Dim GUIDGespeicherte = TryCast(e.Payload, String)
        If _Abfragegenerator Is Nothing OrElse String.IsNullOrEmpty(GUIDGespeicherte) Then Exit Sub

        Select Case e.ActionID
          Case eMenuConstants.Abfrage_NachrichtOeffnen
            _Abfragegenerator.OeffneGespeicherte(GUIDGespeicherte)
          Case eMenuConstants.Abfrage_NachrichtEigenschaften
            _Abfragegenerator.GespeicherteEigenschaften(GUIDGespeicherte)
          Case eMenuConstants.Abfrage_NachrichtFreigabeAendern
            _Abfragegenerator.GespeicherteFreigabeUmschalten(GUIDGespeicherte)
          Case eMenuConstants.Abfrage_NachrichtLoeschen
            _Abfragegenerator.GespeicherteLoeschen(GUIDGespeicherte)
        End Select

    End Select

  End Sub

  ''' <summary>
  ''' Forwards the category and both group IDs unchanged to Eingabe_New, which applies the database
  ''' and permission checks.
  ''' </summary>
  Private Sub NavBarControlEx_EingabeAddNew(ID_Kategorie As Integer, ID_Gruppe As Integer, ID_SpezielleGruppe As Integer) Handles NavBarControlEx.EingabeAddNew

    Eingabe_New(ID_Kategorie, ID_Gruppe, ID_SpezielleGruppe)

  End Sub

  ''' <summary>
  ''' Saves the open observation and then copies it, but only on one of the three server-backed DBMS
  ''' and only for users at or above the User group. Each failed gate shows a warning and returns
  ''' before the ribbon is touched.
  ''' </summary>
  Private Sub Eingabe_CreateDuplicate()

    Dim Meldung As String = ""

    ' =======================================================================
    '   Prüfen ob die aktuelle Datenbank eine Dateneingabe zulässt
    ' =======================================================================
    Select Case _App.Database.DBMS
      ' The empty Case lets the three listed DBMS pass. Any other DBMS gets the warning and an
      ' early exit.
      Case Enums.eDBMS.SQLServer, Enums.eDBMS.PostgreSQL, Enums.eDBMS.SQLite
      Case Else
        ZeigeMeldung("Dateneingabe nicht möglich", "In die aktuelle (dateibasierte) MultiBaseCS-Datenbank können keine Beobachtungsdaten eingegeben werden." & vbNewLine & vbNewLine & "Bitte verwenden Sie zur Dateneingabe eine SQL Server-Datenbank (MultiBaseCS Datenbankkomponente).", Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
        Exit Sub
    End Select

    ' =======================================================================
    '   Prüfen, ob der aktuelle Anwender ausreichende Rechte besitzt
    ' =======================================================================
    If _App.User.UserGroup < eUserGroup.User Then
      ZeigeMeldung("Keine Berechtigung", "Sie besitzen keine Rechte zum Erfassen/ Duplizieren von Beobachtungen.", Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
      Exit Sub
    End If

    ' The copy button stays disabled while the store and copy run and is enabled again afterwards.
    ' This happens even when no entry module is loaded and nothing is stored.
    _Ribbon.ButtonIsEnabled(eMenuConstants.Kopieren_Beobachtung) = False

    If Not _Eingabe Is Nothing Then

      ' Because _Eingabe was checked just above, the nullable result of ?. always holds a value
      ' here. Meldung is read after the call to decide whether a message is shown.
      Dim bSuccess = _Eingabe?.Beobachtung_Store(False, Meldung)

      ' Wenn der Anwender Speichervorgang selber abbricht, wird keine Meldung ausgegeben
      If Not bSuccess.Value Then
        If Not Meldung = "" Then ZeigeMeldung("Die Beobachtung konnte nicht gespeichert werden", Meldung, Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
      Else
        ' The copy is made only after a successful store, so it starts from the saved state of the
        ' observation.
        _Eingabe?.Beobachtung_Copy()
      End If
    End If

    _Ribbon.ButtonIsEnabled(eMenuConstants.Kopieren_Beobachtung) = True

  End Sub


  ''' <summary>
  ''' Starts data entry, gated like Eingabe_CreateDuplicate. On the group view page, an ID_Kategorie
  ''' of 0 creates a new group and any other value adds an observation to the group. On every other
  ''' page, 0 does nothing beyond the cursor change, while a non-zero category first switches to
  ''' EingabeRapidfeuer (if that page is not already selected) and then adds the observation there.
  ''' For example, GruppeAddNew passes 0, 0, 0, which on the map page changes nothing.
  ''' </summary>
  Private Sub Eingabe_New(ID_Kategorie As Integer, Optional ID_Gruppe As Integer = 0, Optional ID_SpezielleGruppe As Integer = 0)

    ' =======================================================================
    '   Prüfen ob die aktuelle Datenbank eine Dateneingabe zulässt
    ' =======================================================================
    Select Case _App.Database.DBMS
      Case Enums.eDBMS.SQLServer, Enums.eDBMS.PostgreSQL, Enums.eDBMS.SQLite
      Case Else
        ZeigeMeldung("Dateneingabe nicht möglich", "In die aktuelle (dateibasierte) MultiBaseCS-Datenbank können keine Beobachtungsdaten eingegeben werden." & vbNewLine & _
                        vbNewLine & "Bitte verwenden Sie zur Dateneingabe eine SQL Server-Datenbank (MultiBaseCS Datenbankkomponente).", Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
        Exit Sub
    End Select

    ' =======================================================================
    '   Prüfen, ob der aktuelle Anwender ausreichende Rechte besitzt
    ' =======================================================================
    If _App.User.UserGroup < eUserGroup.User Then
      ZeigeMeldung("Keine Berechtigung", "Sie besitzen keine Rechte zum Erfassen von Beobachtungen.", Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
      Exit Sub
    End If

    ' The wait cursor is reset to Default after the Select Case finishes.
    Cursor.Current = Cursors.WaitCursor

    Select Case NavBarControlEx.SelectedPage

      Case eModule.Gruppenansicht

        If ID_Kategorie = 0 Then
          _Gruppe?.Group_AddNew()
        Else
          _Gruppe?.Beobachtung_AddNew(ID_Kategorie, ID_Gruppe, ID_SpezielleGruppe, 0)
        End If
        _Gruppe?.SetFocusEx(True)

      Case Else
        If ID_Kategorie <> 0 Then
          If NavBarControlEx.SelectedPage <> eModule.EingabeRapidfeuer Then StoreAndSelect_Modul(eModule.EingabeRapidfeuer)
          _Eingabe?.Beobachtung_AddNew(ID_Kategorie, ID_Gruppe, ID_SpezielleGruppe, 0, "")
          _Eingabe?.SetFocusEx(True)
        End If

    End Select
    Cursor.Current = Cursors.Default

  End Sub

  Private Sub NavBarControlEx_GruppeAddNew() Handles NavBarControlEx.GruppeAddNew

    ' Datenerfassung starten; immer als neue Gruppe
    Eingabe_New(0, 0, 0)

  End Sub

  ''' <summary>
  ''' Layer commands act on the map of the currently selected page only; on other pages they are
  ''' ignored. The two map types take different RefreshMap argument lists.
  ''' </summary>
  Private Sub NavBarControlEx_Layer_ChangePosition(LayerKey As String, NewPosition As Integer) Handles NavBarControlEx.Layer_ChangePosition

    Select Case NavBarControlEx.SelectedPage
      Case eModule.Karte
        _Karte?.SetLayerPositionIndex(LayerKey, NewPosition)
        _Karte?.RefreshMap(False)
      Case eModule.WebTileKarte
        _WebTileKarte?.SetLayerPositionIndex(LayerKey, NewPosition)
        _WebTileKarte?.RefreshMap(False, False, False)
      Case Else
    End Select

  End Sub

  ''' <summary>
  ''' Opens the layer properties on whichever of the two map pages is selected. It has no effect on
  ''' other pages.
  ''' </summary>
  Private Sub NavBarControlEx_Layer_OpenProperties(LayerKey As String) Handles NavBarControlEx.Layer_OpenProperties

    Select Case NavBarControlEx.SelectedPage
      Case eModule.Karte
        _Karte?.ShowLayerProperties(LayerKey)
      Case eModule.WebTileKarte
        _WebTileKarte?.ShowLayerProperties(LayerKey)
      Case Else
    End Select

  End Sub

  ''' <summary>
  ''' Removes every given layer and then refreshes the map once, rather than once per layer.
  ''' </summary>
  Private Sub NavBarControlEx_Layer_Remove(LayerKeys As List(Of String)) Handles NavBarControlEx.Layer_Remove

    Select Case NavBarControlEx.SelectedPage
      Case eModule.Karte
        If Not _Karte Is Nothing Then
          For Each sLayerKey As String In LayerKeys
            _Karte.Clear_Layer(sLayerKey)
          Next
          ' Once the last layer is gone, the map's caption and file name are cleared, so the map
          ' no longer shows the name of a file it no longer displays.
          If _Karte.LayerCount = 0 Then
            _Karte.Caption_Text = ""
            _Karte.FileName = ""
          End If
          _Karte.RefreshMap(False)
        End If

      Case eModule.WebTileKarte
        If Not _WebTileKarte Is Nothing Then
          For Each sLayerKey As String In LayerKeys
            _WebTileKarte.ClearOverlay(sLayerKey)
          Next
          _WebTileKarte.RefreshMap(False, True, False)
        End If
      Case Else
    End Select

  End Sub

  ''' <summary>
  ''' Applies the same visibility value to each listed key and then refreshes once. Keys are passed
  ''' straight to the map without checking.
  ''' </summary>
  Private Sub NavBarControlEx_Layer_SetVisible(LayerKeys As List(Of String), NewVisibleStatus As Boolean) Handles NavBarControlEx.Layer_SetVisible

    Select Case NavBarControlEx.SelectedPage
      Case eModule.Karte
        If Not _Karte Is Nothing Then
          For Each sLayerKey As String In LayerKeys
            _Karte.LayerVisible(sLayerKey) = NewVisibleStatus
          Next
          _Karte.RefreshMap(False)
        End If

      Case eModule.WebTileKarte
        If Not _WebTileKarte Is Nothing Then
          For Each sLayerKey As String In LayerKeys
            _WebTileKarte.LayerVisible(sLayerKey) = NewVisibleStatus
          Next
          _WebTileKarte.RefreshMap(False, False, False)
        End If

      Case Else
    End Select

  End Sub

  ''' <summary>
  ''' Zoom and table display always target the web tile map, whatever page is selected, and are
  ''' skipped only when that map does not exist.
  ''' </summary>
  Private Sub NavBarControlEx_Layer_Zoom(LayerKey As String) Handles NavBarControlEx.Layer_Zoom

    If _WebTileKarte Is Nothing Then Exit Sub

    _WebTileKarte.ZoomToLayer(LayerKey)

  End Sub

  Private Sub NavBarControlEx_Layer_ShowTable(LayerKey As String) Handles NavBarControlEx.Layer_ShowTable

    If _WebTileKarte Is Nothing Then Exit Sub

    _WebTileKarte?.ShowTable(LayerKey)

  End Sub

  ''' <summary>
  ''' Keeps the web map's identify layer equal to the layer selected in the bar. The ribbon buttons
  ''' are refreshed even when no web map exists.
  ''' </summary>
  Private Sub NavBarControlEx_Layer_SelectedLayerChanged() Handles NavBarControlEx.Layer_SelectedLayerChanged

    If Not _WebTileKarte Is Nothing Then
      _WebTileKarte.IdentifyLayerKey = NavBarControlEx.SelectedLayerKey(eModule.WebTileKarte)
    End If
    RefreshButtons()

  End Sub

  ''' <summary>
  ''' Runs after the classic map redraws and pushes its current layer list into the bar. A layer
  ''' command from the bar therefore comes back as an updated bar list once the map has refreshed.
  ''' </summary>
  Private Sub _Karte_MapRefreshed() Handles _Karte.MapRefreshed

    NavBarControlEx.SetMapLayers(eModule.Karte, _Karte.MapLayers)

    RefreshButtons()

  End Sub

  ''' <summary>
  ''' Same feedback path as _Karte_MapRefreshed, but for the web tile map's page in the bar.
  ''' </summary>
  Private Sub _WebTileKarte_MapRefreshed() Handles _WebTileKarte.MapRefreshed

    NavBarControlEx.SetMapLayers(eModule.WebTileKarte, _WebTileKarte.MapLayers)
    RefreshButtons()

  End Sub

  ''' <summary>
  ''' Routes BatBase commands to the BatBase module. Actions without a case are ignored.
  ''' </summary>
  Private Sub NavBarControlEx_BatBaseAction(nAction As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMenuConstants) Handles NavBarControlEx.BatBaseAction

    Select Case nAction

      Case eMenuConstants.BatBase_Eingabe_New_Beringung
        _BatBase?.Beringung_Add()

      Case eMenuConstants.BatBase_Eingabe_New_Wiederfund
        ' The module's current ring number is passed in. The ?. skips the whole call, including
        ' reading Ringnummer, when _BatBase is Nothing.
        _BatBase?.Wiederfund_Add(_BatBase.Ringnummer, 0, 0)

      Case eMenuConstants.BatBase_Literaturzitate
        _BatBase?.ShowLiteraturzitate("", False)

      Case Else
    End Select

  End Sub

  ''' <summary>
  ''' The Vogel actions pass True and the Kontrolle actions pass False to the same create methods.
  ''' Both Wiederfund variants pass zeros for the other two arguments.
  ''' </summary>
  Private Sub NavBarControlEx_BirdBaseAction(nAction As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMenuConstants) Handles NavBarControlEx.BirdBaseAction

    Select Case nAction
      Case eMenuConstants.VoegelBase_Eingabe_New_Beringung_Vogel
        _BirdBase?.Beringung_Create(True)

      Case eMenuConstants.VoegelBase_Eingabe_New_Beringung_Kontrolle
        _BirdBase?.Beringung_Create(False)

      Case eMenuConstants.VoegelBase_Eingabe_New_Wiederfund_Vogel
        _BirdBase?.Wiederfund_Create(True, 0, 0)

      Case eMenuConstants.VoegelBase_Eingabe_New_Wiederfund_Kontrolle
        _BirdBase?.Wiederfund_Create(False, 0, 0)

      Case Else
    End Select

  End Sub

  ''' <summary>
  ''' Only sets AddInType on the add-in module, so each menu ID maps to exactly one add-in type.
  ''' Unknown IDs leave the current type unchanged, and nothing happens when the module is not
  ''' loaded.
  ''' </summary>
  Private Sub NavBarControlEx_ErweiterungenAction(nAction As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMenuConstants) Handles NavBarControlEx.ErweiterungenAction

    If _Zusatzmodule Is Nothing Then Exit Sub

    Select Case nAction

      Case eMenuConstants.Verwaltung_Erweiterungen_Schnittstellen
        _Zusatzmodule.AddInType = eAddInType.Im_Export_Fremddaten

      Case eMenuConstants.Analyse_Erweiterungen_FrequenzspektrumAnalyse
        _Zusatzmodule.AddInType = eAddInType.FFT_Spektrum

      Case eMenuConstants.Analyse_Erweiterungen_Monitoring
        _Zusatzmodule.AddInType = eAddInType.FFT_Spektrum_Monitoring

      Case eMenuConstants.Kartieren_Erweiterungen_Auswertung_StatistikKarteErstellen
        _Zusatzmodule.AddInType = eAddInType.Statistik_Karte_Erstellen

      Case eMenuConstants.Kartieren_Erweiterungen_Auswertung_BreedingBirdAtlasUebertragen
        _Zusatzmodule.AddInType = eAddInType.Breeding_Bird_Atlas

      Case eMenuConstants.Kartieren_Erweiterungen_Auswertung_VLLuebertragen
        _Zusatzmodule.AddInType = eAddInType.VLL_Uebertragen

      Case eMenuConstants.Kartieren_Erweiterungen_Auswertung_KilometerqudratTrennen
        _Zusatzmodule.AddInType = eAddInType.Splitten_TK_Q

      Case eMenuConstants.Kartieren_Erweiterungen_Auswertung_RasterUmrechnen
        _Zusatzmodule.AddInType = eAddInType.Raster_Umrechnen

      ' The buttons of the extensions panel (NavBarErweiterungen).
      Case eMenuConstants.cmdBiber : _Zusatzmodule.AddInType = eAddInType.Biber
      Case eMenuConstants.cmdFische : _Zusatzmodule.AddInType = eAddInType.Fischkataster
      Case eMenuConstants.cmdFischotter : _Zusatzmodule.AddInType = eAddInType.Fischotter
      Case eMenuConstants.cmdFledermaeuse : _Zusatzmodule.AddInType = eAddInType.Fledermaeuse
      Case eMenuConstants.cmdGewoelle : _Zusatzmodule.AddInType = eAddInType.Gewoelle
      Case eMenuConstants.cmdGrossvoegel : _Zusatzmodule.AddInType = eAddInType.Grossvoegel
      Case eMenuConstants.cmdHaselmaeuse : _Zusatzmodule.AddInType = eAddInType.Haselmaeuse
      Case eMenuConstants.cmdAlleArten : _Zusatzmodule.AddInType = eAddInType.AlleArten

    End Select

  End Sub

  ''' <summary>
  ''' Only the new-recording command is handled; other actions are ignored.
  ''' </summary>
  Private Sub NavBarControlEx_FischkatasterAction(nAction As eMenuConstants) Handles NavBarControlEx.FischkatasterAction

    Select Case nAction
      Case eMenuConstants.Fischkataster_NeueAufnahme
        _Fischkataster?.AddNewAufnahme()

      Case Else
    End Select

  End Sub


  ''' <summary>
  ''' Passes the menu kind and the X/Y position from the bar unchanged to the main ribbon, which
  ''' shows the menu.
  ''' </summary>
  Private Sub NavBarControlEx_ShowContextMenu(nMenu As NavBar.eShortcutBarContextMenu, X As Integer, Y As Integer) Handles NavBarControlEx.ShowContextMenu

    _MainRibbon.ShowContextMenu(nMenu, X, Y)

  End Sub


#End Region

#Region "Udapte Menus"

  ''' <summary>
  ''' Sets the twelve wolf-monitoring visibility check buttons from Optionen.ViewControlSettingsWolf
  ''' each time it runs, so they match the stored settings. It does nothing while _Ribbon is
  ''' Nothing.
  ''' </summary>
  Private Sub MonitoringWolf_Sichtbarkeit_Popup(sender As Object, e As EventArgs)

    If _Ribbon Is Nothing Then Exit Sub

    _Ribbon.ButtonIsChecked(eMenuConstants.MonitoringWolf_Sichtbarkeit_Bestimmer) = Optionen.ViewControlSettingsWolf.IsBestimmer
    _Ribbon.ButtonIsChecked(eMenuConstants.MonitoringWolf_Sichtbarkeit_WeitereBeobachter) = Optionen.ViewControlSettingsWolf.IsWeitereBeobachter
    _Ribbon.ButtonIsChecked(eMenuConstants.MonitoringWolf_Sichtbarkeit_Quelle) = Optionen.ViewControlSettingsWolf.IsQuelle
    _Ribbon.ButtonIsChecked(eMenuConstants.MonitoringWolf_Sichtbarkeit_Sammlung) = Optionen.ViewControlSettingsWolf.IsSammlung
    _Ribbon.ButtonIsChecked(eMenuConstants.MonitoringWolf_Sichtbarkeit_Herkunft) = Optionen.ViewControlSettingsWolf.IsHerkunft
    _Ribbon.ButtonIsChecked(eMenuConstants.MonitoringWolf_Sichtbarkeit_Qualitaet) = Optionen.ViewControlSettingsWolf.IsQualitaet
    _Ribbon.ButtonIsChecked(eMenuConstants.MonitoringWolf_Sichtbarkeit_Herausgabe) = Optionen.ViewControlSettingsWolf.IsHerausgabe
    _Ribbon.ButtonIsChecked(eMenuConstants.MonitoringWolf_Sichtbarkeit_Verwendung) = Optionen.ViewControlSettingsWolf.IsVerwendung
    _Ribbon.ButtonIsChecked(eMenuConstants.MonitoringWolf_Sichtbarkeit_Koordinaten) = Optionen.ViewControlSettingsWolf.IsKoordinaten
    _Ribbon.ButtonIsChecked(eMenuConstants.MonitoringWolf_Sichtbarkeit_Territorium) = Optionen.ViewControlSettingsWolf.IsTerritorium
    _Ribbon.ButtonIsChecked(eMenuConstants.MonitoringWolf_Sichtbarkeit_Aktenzeichen) = Optionen.ViewControlSettingsWolf.IsAktenzeichen
    _Ribbon.ButtonIsChecked(eMenuConstants.MonitoringWolf_Sichtbarkeit_ShapeInformationen) = Optionen.ViewControlSettingsWolf.IsShapeInformationen

  End Sub
  ' ------------------------------------------------------------------------
  '   Mapping MainRibbon.Monitoring_AddBeobachtung um das Item dynamisch zu füllen
  ' ------------------------------------------------------------------------
  Private Sub Monitoring_AddBeobachtung_GetItemData(sender As Object, e As EventArgs)

    ' Rebuilds the dynamic sub-item from the monitoring module's observation menu on every
    ' request. Without a monitoring module the menu is Nothing, so only the old copies are removed
    ' and the item is left empty.
    If _MainRibbon Is Nothing OrElse _MainRibbon.Monitoring_AddBeobachtung Is Nothing Then Exit Sub

    KontextmenueSpiegeln(_FFHMonitoring?.BeobachtungsMenue(), _MainRibbon.Monitoring_AddBeobachtung.ItemLinks)

  End Sub

  ''' <summary>
  ''' Fills the place menu just before it opens. If mirroring produced no links, for example because
  ''' there is no source menu or every entry is hidden, the popup is cancelled so no empty menu
  ''' appears.
  ''' </summary>
  Private Sub Monitoring_ShowOrtMenue_BeforePopup(sender As Object, e As System.ComponentModel.CancelEventArgs)

    If _MainRibbon Is Nothing OrElse _MainRibbon.Monitoring_ShowOrtMenue Is Nothing Then Exit Sub

    KontextmenueSpiegeln(_FFHMonitoring?.KartenMenue(), _MainRibbon.Monitoring_ShowOrtMenue.ItemLinks)

    If _MainRibbon.Monitoring_ShowOrtMenue.ItemLinks.Count = 0 Then e.Cancel = True

  End Sub

  ''' <summary>
  ''' Same as Monitoring_ShowOrtMenue_BeforePopup, but fed from the edit menu of the monitoring
  ''' module.
  ''' </summary>
  Private Sub Monitoring_EditOrtMenue_BeforePopup(sender As Object, e As System.ComponentModel.CancelEventArgs)

    If _MainRibbon Is Nothing OrElse _MainRibbon.Monitoring_EditOrtMenue Is Nothing Then Exit Sub

    KontextmenueSpiegeln(_FFHMonitoring?.BearbeitenMenue(), _MainRibbon.Monitoring_EditOrtMenue.ItemLinks)

    If _MainRibbon.Monitoring_EditOrtMenue.ItemLinks.Count = 0 Then e.Cancel = True

  End Sub

  ''' <summary>
  ''' Old copies are removed before the Nothing check, so a missing source menu still leaves the
  ''' target empty rather than stale.
  ''' </summary>
  Private Sub KontextmenueSpiegeln(Menue As DXPopupMenu, Ziel As DevExpress.XtraBars.BarItemLinkCollection)

    GespiegelteEintraegeEntfernen(Ziel)

    If Menue Is Nothing Then Exit Sub

    EintraegeSpiegeln(Menue.Items, Ziel)
  End Sub

  ''' <summary>
  ''' Recursively copies visible DX menu entries into ribbon items. Submenus become BarSubItems
  ''' whose children are copied the same way, and plain entries become buttons that forward their
  ''' clicks. Every created item is also added to RibbonControl.Items, which is why
  ''' GespiegelteEintraegeEntfernen must later remove them from there too.
  ''' </summary>
  Private Sub EintraegeSpiegeln(Eintraege As DXMenuItemCollection, Ziel As DevExpress.XtraBars.BarItemLinkCollection)
    For Each Eintrag As DXMenuItem In Eintraege
      If Not Eintrag.Visible Then Continue For

      Dim NtEntry As BarItem
      Dim Ds As DXSubMenuItem = TryCast(Eintrag, DXSubMenuItem)
      If Ds IsNot Nothing Then
        Dim NewSub = New BarSubItem(RibbonControl.Manager, Eintrag.Caption)
        RibbonControl.Items.Add(NewSub)
        EintraegeSpiegeln(Ds.Items, NewSub.ItemLinks)
        NtEntry = NewSub
      Else
        Dim NewButton = New BarButtonItem(RibbonControl.Manager, Eintrag.Caption)
        ' The source entry is stored in Tag so Gespiegelt_Clicked can find it and raise its click.
        DirectCast(NewButton, BarItem).Tag = Eintrag
        AddHandler NewButton.ItemClick, AddressOf Gespiegelt_Clicked
        RibbonControl.Items.Add(NewButton)
        NtEntry = NewButton
      End If

      NtEntry.AccessibleName = Eintrag.Caption
      NtEntry.AccessibleRole = Windows.Forms.AccessibleRole.MenuItem
      If Eintrag.ImageOptions.Image IsNot Nothing Then NtEntry.ImageOptions.Image = Eintrag.ImageOptions.Image
      ' Enabled is copied once, at mirror time. Gespiegelt_Clicked checks the source entry again
      ' at click time.
      NtEntry.Enabled = Eintrag.Enabled

      If Eintrag.SuperTip IsNot Nothing Then NtEntry.SuperTip = Eintrag.SuperTip

      ' BeginGroup is set on the link returned by Add, because group separators belong to links,
      ' not to items.
      Ziel.Add(NtEntry).BeginGroup = Eintrag.BeginGroup
    Next
  End Sub

  Private Sub GespiegelteEintraegeEntfernen(Ziel As DevExpress.XtraBars.BarItemLinkCollection)
    ' Die Items entfernen, die wir vorhin auf die neuen LinkCollection kopiert haben. Sonst gibt es bei mehrmaligem Aufrufen des Menüs immer mehr Kopien

    ' 1. Liste der entfernten Items aufbauen
    Dim zuEntfernen As New List(Of BarItem)
    For Each Item As BarItemLink In Ziel
      If Not Item.Item Is Nothing Then zuEntfernen.Add(Item.Item)
    Next

    ' 2. vor dem Entfernen der CollectionLinks erstmal die Untereinträge löschen, sonst bleiben die auf dem RibbonControl übrig
    Ziel.Clear()

    ' 3. Einträge auf der RibbonControl.Collection wieder entfernen
    For Each Item As BarItem In zuEntfernen
      Dim ItemAsSub As BarSubItem = TryCast(Item, BarSubItem)
      If Not ItemAsSub Is Nothing Then
        ' A submenu's own links and items are removed first, depth first, before the submenu
        ' itself leaves RibbonControl.Items.
        GespiegelteEintraegeEntfernen(ItemAsSub.ItemLinks)
      End If

      If RibbonControl.Items.IndexOf(Item) < 0 Then Continue For ' Eventuell durch GespiegelteEintraegeEntfernen schon aus InhaltsSub entfernt
      RibbonControl.Items.Remove(Item)
    Next
  End Sub

  ''' <summary>
  ''' Raises the click of the source DX menu entry. Clicks are ignored when Tag holds no DXMenuItem
  ''' or when the source entry has become disabled since it was mirrored.
  ''' </summary>
  Private Sub Gespiegelt_Clicked(sender As Object, e As ItemClickEventArgs)
    Dim Eintrag As DXMenuItem = TryCast(e.Item.Tag, DXMenuItem)
    If Eintrag Is Nothing OrElse Not Eintrag.Enabled Then Exit Sub

    Eintrag.GenerateClickEvent()
  End Sub

#End Region

  ' ==========================================================================
  '   Einsprungpunkte anbieten
  ' ==========================================================================
  Private Sub ShowEingabe(ByVal GUID_Daten As String)

    ' Entry point not offered in the BatBase edition. The GUID is handed over only after the
    ' switch to the entry module succeeded and only when that module exists.
    If _App.Version.AppEdition = eAppEdition.BatBase Then Exit Sub

    If Not StoreAndSelect_Modul(eModule.EingabeRapidfeuer) Then Exit Sub

    If Not _Eingabe Is Nothing Then
      _Eingabe.GUID_Daten = GUID_Daten
    End If

  End Sub

  Private Sub ShowGroup(ByVal GUID_Group As String)

    If _App.Version.AppEdition = eAppEdition.BatBase Then Exit Sub

    ' Same pattern as ShowEingabe, but for the group view: the group GUID is set only after a
    ' successful switch.
    If Not StoreAndSelect_Modul(eModule.Gruppenansicht) Then Exit Sub

    If Not _Gruppe Is Nothing Then
      _Gruppe.GUID_Group = GUID_Group
    End If

  End Sub

  Private Sub ShowOrt(ByVal GUID_Ort As String)

    ' Available in every edition. After a successful switch, the places module is set to the
    ' all-places list before the place is selected by its GUID.
    If Not StoreAndSelect_Modul(eModule.OrteUndGebiete) Then Exit Sub

    If Not _OrteUndGebiete Is Nothing Then
      _OrteUndGebiete.DisplayType = eOrteDisplayType.AlleOrteListe
      _OrteUndGebiete.GUID_SelectedOrt = GUID_Ort
    End If

  End Sub

End Class
