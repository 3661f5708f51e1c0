' Builds parts of the main ribbon and keeps it in step with the active module. It adds buttons and
' drop menus through the `_Ribbon` helper, with every clickable item routed to `Menu_Clicked`. It
' maps a `ShortcutBar.eModule` to a ribbon page, a checked view button and the set of visible
' tabs. It also manages the recent-databases list in the application menu's right pane.
' `SetLastDataBasesControls` must store the pane's controls before `CreateLastDataBasesPane` or
' `RefreshLastDataBases` can do anything. A click on a list entry comes back through
' `LastDataBasesLabel_Click` as the `LastDataBaseClicked` event.
Imports DevExpress.XtraBars
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.RessourcenFiles
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors

Partial Public Class clsMainRibbon


  ''' <summary>
  ''' Fills the given group with a big toggle button for write protection and a drop button whose
  ''' menu holds check-style items, one per input field whose visibility can be set. The `Chr(13)
  ''' &amp; Chr(10)` pair in a caption splits it onto two lines on the big button.
  ''' </summary>
  Private Sub Create_Wolf_Tools(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

    _Ribbon.AddBigButton(RibbonGroup,
                                 "Schreibschutz",
                                 clsEnums.eMenuConstants.SchreibSchutz_Wechseln,
                                 0, (NORNERIO.Standard.RessourcenFiles.eIcons16.Schreibschutz), eIcons32.Schreibschutz,
                                 "Schaltet den Schreibschutz an oder wieder aus.", "Schreibschutz",
                                 Keys.None, "C",
                                 BarItemVisibility.Always, True,
                                 Menu_Clicked, False)

    ' The drop button is kept in the `MonitoringWolf_Sichtbarkeit` field because every
    ' `AddDropMenuItem` call below attaches to it, so it must be assigned first. It passes
    ' `Nothing` as its click handler, so pressing it only opens the menu; the click routing sits
    ' on the items.
    MonitoringWolf_Sichtbarkeit = _Ribbon.AddBigDropButton(RibbonGroup,
                         "Sichtbarkeit von" & Chr(13) & Chr(10) & "Eingabefeldern",
                         clsEnums.eMenuConstants.Permissions,
                         0, (NORNERIO.Standard.RessourcenFiles.eIcons16.LockGelb), eIcons32.Berechtigerzuordnen,
                         "Legt die Sichtbarkeit für Eingabefelder fest.",
                         "Sichtbarkeit von Eingabefeldern", Keys.None, "I",
                         BarItemVisibility.Always, True, Nothing, False)

    ' Each item uses `BarButtonStyle.Check`, so it can show a checked state, and its menu constant
    ' is what `Menu_Clicked` uses to tell which field was toggled. All items are always visible
    ' and enabled from the start, with no icon, shortcut or key tip.
    _Ribbon.AddDropMenuItem(MonitoringWolf_Sichtbarkeit,
                            "Bestimmer", clsEnums.eMenuConstants.MonitoringWolf_Sichtbarkeit_Bestimmer,
                            0, eIcons16.None, "", Keys.None, "",
                            BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)

    _Ribbon.AddDropMenuItem(MonitoringWolf_Sichtbarkeit,
                           "Weitere Beobachter", clsEnums.eMenuConstants.MonitoringWolf_Sichtbarkeit_Beobachter,
                           0, eIcons16.None, "", Keys.None, "",
                           BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)

    _Ribbon.AddDropMenuItem(MonitoringWolf_Sichtbarkeit,
                           "Quelle", clsEnums.eMenuConstants.MonitoringWolf_Sichtbarkeit_Quelle,
                           0, eIcons16.None, "", Keys.None, "",
                           BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)

    _Ribbon.AddDropMenuItem(MonitoringWolf_Sichtbarkeit,
                           "Sammlung", clsEnums.eMenuConstants.MonitoringWolf_Sichtbarkeit_Sammlung,
                           0, eIcons16.None, "", Keys.None, "",
                           BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)

    _Ribbon.AddDropMenuItem(MonitoringWolf_Sichtbarkeit,
                            "Herkunft", clsEnums.eMenuConstants.MonitoringWolf_Sichtbarkeit_Herkunft,
                            0, eIcons16.None, "", Keys.None, "",
                            BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)

    _Ribbon.AddDropMenuItem(MonitoringWolf_Sichtbarkeit,
                           "Qualität", clsEnums.eMenuConstants.MonitoringWolf_Sichtbarkeit_Qualitaet,
                           0, eIcons16.None, "", Keys.None, "",
                           BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)

    _Ribbon.AddDropMenuItem(MonitoringWolf_Sichtbarkeit,
                           "Herausgabegenauigkeit", clsEnums.eMenuConstants.MonitoringWolf_Sichtbarkeit_Genauigkeit,
                           0, eIcons16.None, "", Keys.None, "",
                           BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)

    ' Captions and constant names do not always match: "Verwendung" carries
    ' `MonitoringWolf_Sichtbarkeit_Bemerkung`, "Territorium" carries `..._Gebiet` and
    ' "Herausgabegenauigkeit" carries `..._Genauigkeit`. Trace a click by its constant, not its
    ' caption.
    _Ribbon.AddDropMenuItem(MonitoringWolf_Sichtbarkeit,
                             "Verwendung", clsEnums.eMenuConstants.MonitoringWolf_Sichtbarkeit_Bemerkung,
                            0, eIcons16.None, "", Keys.None, "",
                            BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)

    _Ribbon.AddDropMenuItem(MonitoringWolf_Sichtbarkeit,
                             "Koordinaten", clsEnums.eMenuConstants.MonitoringWolf_Sichtbarkeit_Koordinaten,
                             0, eIcons16.None, "", Keys.None, "",
                             BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)

    _Ribbon.AddDropMenuItem(MonitoringWolf_Sichtbarkeit,
                           "Territorium", clsEnums.eMenuConstants.MonitoringWolf_Sichtbarkeit_Gebiet,
                           0, eIcons16.None, "", Keys.None, "",
                           BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)

    _Ribbon.AddDropMenuItem(MonitoringWolf_Sichtbarkeit,
                           "Aktenzeichen", clsEnums.eMenuConstants.MonitoringWolf_Sichtbarkeit_Aktenzeichen,
                           0, eIcons16.None, "", Keys.None, "",
                           BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)

    _Ribbon.AddDropMenuItem(MonitoringWolf_Sichtbarkeit,
                           "Shape-Informationen", clsEnums.eMenuConstants.MonitoringWolf_Sichtbarkeit_ShapeInformationen,
                           0, eIcons16.None, "", Keys.None, "",
                           BarItemVisibility.Always, True, False, False, BarButtonStyle.Check, Menu_Clicked)

  End Sub

  ''' <summary>
  ''' Adds eleven entries to `oDrop`, one per add-in type, in the fixed order below. The flag picks
  ''' which family of menu constants the entries carry. For example, with `forAddBeobachtung` True
  ''' the wolf entry gets `Beobachtung_Wolf_Eingabe`; with False it gets
  ''' `Beobachtung_Wolf_Hinzufuegen`. The same drop menu can therefore be built for entering new
  ''' observations or for adding to existing ones, and `Menu_Clicked` tells them apart by the
  ''' constant.
  ''' </summary>
  Private Sub AddWolfTypItems(ByRef oDrop As BarSubItem, ByVal forAddBeobachtung As Boolean)

    AddWolfTypItem(oDrop, clsEnums.eAddInType.Wolf, If(forAddBeobachtung, clsEnums.eMenuConstants.Beobachtung_Wolf_Eingabe, clsEnums.eMenuConstants.Beobachtung_Wolf_Hinzufuegen))
    AddWolfTypItem(oDrop, clsEnums.eAddInType.WolfPack, If(forAddBeobachtung, clsEnums.eMenuConstants.Beobachtung_WolfPack_Eingabe, clsEnums.eMenuConstants.Beobachtung_WolfPack_Hinzufuegen))
    AddWolfTypItem(oDrop, clsEnums.eAddInType.Lynx, If(forAddBeobachtung, clsEnums.eMenuConstants.Beobachtung_Lynx_Eingabe, clsEnums.eMenuConstants.Beobachtung_Lynx_Hinzufuegen))
    ' The `ClawTracks` type is paired with the `Beobachtung_JBA_*` constants rather than constants
    ' named after the type.
    AddWolfTypItem(oDrop, clsEnums.eAddInType.ClawTracks, If(forAddBeobachtung, clsEnums.eMenuConstants.Beobachtung_JBA_Eingabe, clsEnums.eMenuConstants.Beobachtung_JBA_Hinzufuegen))
    AddWolfTypItem(oDrop, clsEnums.eAddInType.Bear, If(forAddBeobachtung, clsEnums.eMenuConstants.Beobachtung_Bear_Eingabe, clsEnums.eMenuConstants.Beobachtung_Bear_Hinzufuegen))
    AddWolfTypItem(oDrop, clsEnums.eAddInType.BearCave, If(forAddBeobachtung, clsEnums.eMenuConstants.Beobachtung_BearCave_Eingabe, clsEnums.eMenuConstants.Beobachtung_BearCave_Hinzufuegen))
    AddWolfTypItem(oDrop, clsEnums.eAddInType.WolfGenetik, If(forAddBeobachtung, clsEnums.eMenuConstants.Beobachtung_WolfGenetik_Eingabe, clsEnums.eMenuConstants.Beobachtung_WolfGenetik_Hinzufuegen))
    AddWolfTypItem(oDrop, clsEnums.eAddInType.LynxGenetik, If(forAddBeobachtung, clsEnums.eMenuConstants.Beobachtung_Lynx_Genetik_Eingabe, clsEnums.eMenuConstants.Beobachtung_Lynx_Genetik_Hinzufuegen))
    AddWolfTypItem(oDrop, clsEnums.eAddInType.BearGenetik, If(forAddBeobachtung, clsEnums.eMenuConstants.Beobachtung_BearGenetik_Eingabe, clsEnums.eMenuConstants.Beobachtung_BearGenetik_Hinzufuegen))
    AddWolfTypItem(oDrop, clsEnums.eAddInType.Otter, If(forAddBeobachtung, clsEnums.eMenuConstants.Beobachtung_Otter_Eingabe, clsEnums.eMenuConstants.Beobachtung_Otter_Hinzufuegen))
    AddWolfTypItem(oDrop, clsEnums.eAddInType.Otter_Losung, If(forAddBeobachtung, clsEnums.eMenuConstants.Beobachtung_Otter_Losung_Eingabe, clsEnums.eMenuConstants.Beobachtung_Otter_Losung_Hinzufuegen))
  End Sub

  ''' <summary>
  ''' The caption comes from `WolfTypLabel(typ)`, so the label text for a type is decided in one
  ''' place. Unlike the visibility items, these use `BarButtonStyle.Default` and carry no checked
  ''' state. The integer constant alone identifies the action in `Menu_Clicked`.
  ''' </summary>
  Private Sub AddWolfTypItem(ByRef oDrop As BarSubItem, ByVal typ As clsEnums.eAddInType, ByVal menuConstant As Integer)

    _Ribbon.AddDropMenuItem(oDrop, WolfTypLabel(typ), menuConstant, 0, eIcons16.None, "", Keys.None, "",
                            BarItemVisibility.Always, True, False, False, BarButtonStyle.Default, Menu_Clicked)

  End Sub

  ''' <summary>
  ''' `CreateContextMenus` runs on every call, before the lookup in `_ContextMenus`. If the
  ''' requested menu has no entry, or its entry is `Nothing`, nothing is shown and no error is
  ''' raised. `X` and `Y` become the point at which the popup opens.
  ''' </summary>
  Public Sub ShowContextMenu(ByVal nMenu As ShortcutBar.eShortcutBarContextMenu, ByVal X As Integer, ByVal Y As Integer)

    CreateContextMenus()
    Dim oMenu As PopupMenu = Nothing

    If _ContextMenus.TryGetValue(nMenu, oMenu) Then

      If oMenu IsNot Nothing Then oMenu.ShowPopup(New Point(X, Y))

    End If

  End Sub

  ''' <summary>
  ''' Only stores references to the application menu, the popup container, the panel that will hold
  ''' the entries, and the header label. Nothing is built here. `CreateLastDataBasesPane`,
  ''' `EnsureLastDataBasesPaneHandle` and `RefreshLastDataBases` each return early while the control
  ''' they depend on is still `Nothing`.
  ''' </summary>
  Public Sub SetLastDataBasesControls(
    ByVal ApplicationMenu As ApplicationMenu,
    ByVal Container As PopupControlContainer,
    ByVal Panel As PanelControl,
    ByVal Header As LabelControl)
    _AppMenuDesign = ApplicationMenu
    _LastDataBasesContainer = Container
    _LastDataBasesPanel = Panel
    _LastDataBasesHeader = Header
  End Sub

  ''' <summary>
  ''' Styles the header once it is known. It sizes horizontally with a fixed height of 28. The
  ''' padding is 8 on the left, top and right and 4 at the bottom. The font is a bold copy of the
  ''' label's current font.
  ''' </summary>
  Private Sub CreateLastDataBasesPane()
    If _LastDataBasesHeader Is Nothing Then Exit Sub

    _LastDataBasesHeader.AutoSizeMode = LabelAutoSizeMode.Horizontal
    _LastDataBasesHeader.Height = 28
    _LastDataBasesHeader.Padding = New Padding(8, 8, 8, 4)
    _LastDataBasesHeader.Appearance.Font = New Font(_LastDataBasesHeader.Font, FontStyle.Bold)
  End Sub

  ''' <summary>
  ''' Reading `Handle` on a WinForms control creates its window handle if it does not exist yet. The
  ''' local variable is never used afterwards; the reads are there for that side effect. It waits
  ''' until the ribbon's own handle exists, and it also reads the panel's handle when a panel is
  ''' set, so the list's controls have handles before labels are added.
  ''' </summary>
  Private Sub EnsureLastDataBasesPaneHandle()
    If _LastDataBasesContainer Is Nothing Then Exit Sub
    If _RibbonControl Is Nothing OrElse Not _RibbonControl.IsHandleCreated Then Exit Sub
    Dim handle As IntPtr = _LastDataBasesContainer.Handle
    If _LastDataBasesPanel IsNot Nothing Then
      handle = _LastDataBasesPanel.Handle
    End If
  End Sub

  ''' <summary>
  ''' Rebuilds the recent-databases list from scratch on each call. First it removes every existing
  ''' entry label, then, only when `IsVisible` is True and a dictionary is given, it adds one label
  ''' per key. Keys are stored as the label's `Tag`, values as its text, and `Tipps` supplies
  ''' optional tooltips under the same keys. Passing `IsVisible` False hides the right pane and
  ''' leaves it empty.
  ''' </summary>
  Public Sub RefreshLastDataBases(
    ByVal LastDataBases As Dictionary(Of String, String),
    ByVal IsVisible As Boolean,
    Optional ByVal Tipps As Dictionary(Of String, String) = Nothing)
    ' Both the application menu and the entry panel must already be set; otherwise the call does
    ' nothing, including not changing pane visibility.
    If _AppMenu Is Nothing OrElse _LastDataBasesPanel Is Nothing Then Exit Sub

    EnsureLastDataBasesPaneHandle()
    _AppMenu.ShowRightPane = IsVisible

    ' Layout is suspended while labels are removed and added, then resumed at the end, so the
    ' panel lays itself out once instead of once per change.
    _LastDataBasesPanel.SuspendLayout()
    ' Walks backwards because removing a control shifts the indexes of those after it. Only
    ' `AppMenuFileLabel` children are removed, so any other control in the panel survives the
    ' refresh.
    For i = _LastDataBasesPanel.Controls.Count - 1 To 0 Step -1
      Dim fileLabel As AppMenuFileLabel = TryCast(_LastDataBasesPanel.Controls(i), AppMenuFileLabel)
      If fileLabel Is Nothing Then Continue For
      ' The click handler is detached before disposal so the discarded label keeps no reference to
      ' this class. Each label is re-attached when created below, so a label never holds two
      ' handlers.
      RemoveHandler fileLabel.LabelClick, AddressOf LastDataBasesLabel_Click
      _LastDataBasesPanel.Controls.Remove(fileLabel)
      fileLabel.Dispose()
    Next

    If IsVisible AndAlso LastDataBases IsNot Nothing Then
      ' Keys are copied into a list so they can be walked by index in reverse. With `Dock = Top`,
      ' each newly added label takes the topmost position. Adding keys A, B, C as C, B, A
      ' therefore leaves A at the top, and the list shows in the order of `LastDataBases.Keys`.
      Dim dataBaseKeys As List(Of String) = New List(Of String)(LastDataBases.Keys)
      For i = dataBaseKeys.Count - 1 To 0 Step -1
        Dim key As String = dataBaseKeys(i)
        Dim displayText As String
        Dim databaseName As String

        ' Any key that contains "standarddatenbank", compared after trimming and lower-casing, is
        ' shown as "Standarddatenbank" and tagged with the fixed lower-case name, whatever its
        ' dictionary value. For example, key "Meine_StandardDatenbank" gets text
        ' "Standarddatenbank" and tag "standarddatenbank". The tooltip lookup below still uses the
        ' original key.
        If key.Trim.ToLower.Contains("standarddatenbank") Then
          displayText = "Standarddatenbank"
          databaseName = "standarddatenbank"
        Else
          displayText = LastDataBases(key)
          databaseName = key
        End If

        Dim lastDataBase As New AppMenuFileLabel()
        lastDataBase.Dock = DockStyle.Top
        lastDataBase.AutoHeight = True
        lastDataBase.Text = displayText
        ' The `Tag` is what `LastDataBasesLabel_Click` reads and passes on in
        ' `LastDataBaseClicked`, so it must be the database name, not the display text.
        lastDataBase.Tag = databaseName

        Dim tooltip As String = ""
        ' A tooltip is attached only when `Tipps` has an entry for the key and that entry is not
        ' blank after trimming. The same text is reused as the accessible description, and the
        ' display text becomes the tooltip's title.
        If Tipps IsNot Nothing AndAlso Tipps.ContainsKey(key) Then tooltip = Tipps(key)
        If tooltip.Trim <> "" Then

          Dim toolTipDc As SuperToolTip = New SuperToolTip()
          toolTipDc.Items.AddTitle(displayText)
          toolTipDc.Items.Add(tooltip)
          lastDataBase.SuperTip = toolTipDc
          lastDataBase.AccessibleDescription = tooltip

        End If

        AddHandler lastDataBase.LabelClick, AddressOf LastDataBasesLabel_Click
        _LastDataBasesPanel.Controls.Add(lastDataBase)
      Next

    End If

    _LastDataBasesPanel.ResumeLayout()
  End Sub

  ''' <summary>
  ''' Ignores senders that are not entry labels and labels whose `Tag` is not a non-blank string. It
  ''' closes the application menu popup before raising `LastDataBaseClicked`, so the menu is gone by
  ''' the time a handler starts opening the chosen database.
  ''' </summary>
  Private Sub LastDataBasesLabel_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim fileLabel As AppMenuFileLabel = TryCast(sender, AppMenuFileLabel)
    If fileLabel Is Nothing Then Exit Sub
    Dim dataBase As String = TryCast(fileLabel.Tag, String)
    If String.IsNullOrEmpty(dataBase) OrElse dataBase.Trim = "" Then Exit Sub
    _AppMenu.HidePopup()
    RaiseEvent LastDataBaseClicked(dataBase)
  End Sub

  ''' <summary>
  ''' Switches the ribbon to a module in three steps. First it selects the page whose tag matches
  ''' the module. Then it clears the checked state of every view button. Finally it checks the one
  ''' button belonging to the module. A module not listed in either `Select Case` leaves the
  ''' selected page unchanged, but still ends with all view buttons unchecked.
  ''' </summary>
  Public Sub Select_ModulTab(ByVal Modul As ShortcutBar.eModule)

    Select Case Modul

      Case ShortcutBar.eModule.Auswertungen
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.Auswertung)
      Case ShortcutBar.eModule.BatBase
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.BatBase)
      Case ShortcutBar.eModule.BirdBase
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.BirdBase)
      Case ShortcutBar.eModule.Browser
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.Browser)
      Case ShortcutBar.eModule.EingabeRapidfeuer
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.Eingabe)
      Case ShortcutBar.eModule.Erweiterungen
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.Erweiterungen)
      Case ShortcutBar.eModule.Etikettendruck
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.Etiketten)
      Case ShortcutBar.eModule.Explorer
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.Explorer)
      Case ShortcutBar.eModule.FFHMonitoring
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.FFHMonitoring)
      Case ShortcutBar.eModule.Gruppenansicht
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.Gruppenansicht)
      Case ShortcutBar.eModule.Karte
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.Karte)
      ' Some module, tab and button names differ: `Datensaetze_Kategorien` opens the `Liste` tab
      ' with `ListeAnsicht` checked, and `BilderUndDokumente` opens the `FileManager` tab.
      Case ShortcutBar.eModule.Datensaetze_Kategorien
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.Liste)
      Case ShortcutBar.eModule.MonitoringWolf
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.MonitoringWolf)
      Case ShortcutBar.eModule.Fischkataster
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.Fischkataster)
      Case ShortcutBar.eModule.Korrekturliste
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.Korrekturliste)
      Case ShortcutBar.eModule.OrteUndGebiete
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.OrteUndGebiete)
      Case ShortcutBar.eModule.Stammdaten
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.Stammdaten)
      Case ShortcutBar.eModule.WebTileKarte
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.WebTileKarte)
      Case ShortcutBar.eModule.Kartenexport
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.Kartenexport)
      Case ShortcutBar.eModule.Referenzlistenpflege
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.ReferenzPflege)
      Case ShortcutBar.eModule.Regionen
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.Regionen)
      Case ShortcutBar.eModule.BilderUndDokumente
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.FileManager)
      Case ShortcutBar.eModule.Briefe
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.Briefe)
      Case ShortcutBar.eModule.Importe
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.Importe)
      Case ShortcutBar.eModule.Abfragegenerator
        _RibbonControl.SelectedPage = GetRibbonPageByTag(eRibbonTabs.Abfragegenerator)
    End Select

    ' The loop walks the enum's numeric range from `Ansichten` to `Abfragegenerator`. Every
    ' constant whose value falls between those two is unchecked, whatever its name.
    ' `LetzteDatenbank1_` and `LetzteDatenbank2_` lie in that range and are skipped so their state
    ' is left alone. Adding a view button outside the range means it will not be cleared here.
    For eMenu As eMenuConstants = eMenuConstants.Ansichten To eMenuConstants.Abfragegenerator
      If eMenu = eMenuConstants.LetzteDatenbank1_ OrElse eMenu = eMenuConstants.LetzteDatenbank2_ Then Continue For
      _Ribbon.ButtonIsChecked(eMenu) = False
    Next

    Select Case Modul

      Case ShortcutBar.eModule.Auswertungen
        _Ribbon.ButtonIsChecked(eMenuConstants.Auswertungen) = True
      Case ShortcutBar.eModule.BatBase
        _Ribbon.ButtonIsChecked(eMenuConstants.BatBase) = True
      Case ShortcutBar.eModule.BirdBase
        _Ribbon.ButtonIsChecked(eMenuConstants.BirdBase) = True
      Case ShortcutBar.eModule.Browser
        _Ribbon.ButtonIsChecked(eMenuConstants.BrowserAnsicht) = True
      Case ShortcutBar.eModule.EingabeRapidfeuer
        _Ribbon.ButtonIsChecked(eMenuConstants.EingabeAnsicht) = True
      Case ShortcutBar.eModule.Erweiterungen
        _Ribbon.ButtonIsChecked(eMenuConstants.ErweiterungenkatalogAnsicht) = True
      Case ShortcutBar.eModule.Etikettendruck
        _Ribbon.ButtonIsChecked(eMenuConstants.Etiketten) = True
      Case ShortcutBar.eModule.Explorer
        _Ribbon.ButtonIsChecked(eMenuConstants.ExplorerAnsicht) = True
      Case ShortcutBar.eModule.FFHMonitoring
        _Ribbon.ButtonIsChecked(eMenuConstants.Monitoring_FFH) = True
      Case ShortcutBar.eModule.Gruppenansicht
        _Ribbon.ButtonIsChecked(eMenuConstants.GruppeAnsicht) = True
      Case ShortcutBar.eModule.Karte
        _Ribbon.ButtonIsChecked(eMenuConstants.KarteAnsicht) = True
      Case ShortcutBar.eModule.Datensaetze_Kategorien
        _Ribbon.ButtonIsChecked(eMenuConstants.ListeAnsicht) = True
      Case ShortcutBar.eModule.MonitoringWolf
        _Ribbon.ButtonIsChecked(eMenuConstants.Monitoring_Wolf) = True
      Case ShortcutBar.eModule.Fischkataster
        _Ribbon.ButtonIsChecked(eMenuConstants.Fischkataster) = True
      Case ShortcutBar.eModule.Korrekturliste
        _Ribbon.ButtonIsChecked(eMenuConstants.Korrekturliste) = True
      Case ShortcutBar.eModule.OrteUndGebiete
        _Ribbon.ButtonIsChecked(eMenuConstants.GebieteUndOrteAnsicht) = True
      Case ShortcutBar.eModule.Stammdaten
        _Ribbon.ButtonIsChecked(eMenuConstants.Stammdaten) = True
      Case ShortcutBar.eModule.WebTileKarte
        _Ribbon.ButtonIsChecked(eMenuConstants.Webtile_Karte_Ansicht) = True
      Case ShortcutBar.eModule.Kartenexport
        _Ribbon.ButtonIsChecked(eMenuConstants.Kartenexport) = True
      Case ShortcutBar.eModule.Referenzlistenpflege
        _Ribbon.ButtonIsChecked(eMenuConstants.RefereznPflege) = True
      Case ShortcutBar.eModule.Regionen
        _Ribbon.ButtonIsChecked(eMenuConstants.RegionsAnsicht) = True
      Case ShortcutBar.eModule.BilderUndDokumente
        _Ribbon.ButtonIsChecked(eMenuConstants.FileManagerAnsicht) = True
      Case ShortcutBar.eModule.Briefe
        _Ribbon.ButtonIsChecked(eMenuConstants.BriefeAnsicht) = True
      Case ShortcutBar.eModule.Importe
        _Ribbon.ButtonIsChecked(eMenuConstants.ImporteAnsicht) = True
      Case ShortcutBar.eModule.Abfragegenerator
        _Ribbon.ButtonIsChecked(eMenuConstants.Abfragegenerator) = True
    End Select

    ' Repaints the ribbon so the new page and check states show at once.
    _RibbonControl.Refresh()

  End Sub

  ''' <summary>
  ''' Decides whether a tab is shown while a given module is active. `Hilfe` is visible for every
  ''' module. Each other tab listed is visible only for its own module, with one exception:
  ''' `Auswertung` is shown for both `Auswertungen` and `Datensaetze_Kategorien`. Any other pairing,
  ''' and any tab not named here, returns False. For example, (`Auswertung`,
  ''' `Datensaetze_Kategorien`) returns True from the `Auswertung` check, while (`Karte`, `Browser`)
  ''' falls through to False.
  ''' </summary>
  Public Function Get_RibbonTabVisibility(ByVal Tab As eRibbonTabs, ByVal Modul As ShortcutBar.eModule) As Boolean

    If Tab = eRibbonTabs.Hilfe Then Return True

    ' `And` evaluates both comparisons, which only costs an extra enum compare here since neither
    ' side has side effects.
    If Tab = eRibbonTabs.Browser And Modul = ShortcutBar.eModule.Browser Then Return True
    If Tab = eRibbonTabs.Explorer And Modul = ShortcutBar.eModule.Explorer Then Return True
    If Tab = eRibbonTabs.Stammdaten And Modul = ShortcutBar.eModule.Stammdaten Then Return True
    If Tab = eRibbonTabs.OrteUndGebiete And Modul = ShortcutBar.eModule.OrteUndGebiete Then Return True
    If Tab = eRibbonTabs.Regionen And Modul = ShortcutBar.eModule.Regionen Then Return True
    If Tab = eRibbonTabs.Briefe And Modul = ShortcutBar.eModule.Briefe Then Return True
    If Tab = eRibbonTabs.Importe And Modul = ShortcutBar.eModule.Importe Then Return True
    If Tab = eRibbonTabs.FileManager And Modul = ShortcutBar.eModule.BilderUndDokumente Then Return True
    If Tab = eRibbonTabs.Eingabe And Modul = ShortcutBar.eModule.EingabeRapidfeuer Then Return True
    If Tab = eRibbonTabs.ReferenzPflege And Modul = ShortcutBar.eModule.Referenzlistenpflege Then Return True
    If Tab = eRibbonTabs.Gruppenansicht And Modul = ShortcutBar.eModule.Gruppenansicht Then Return True
    If Tab = eRibbonTabs.Korrekturliste And Modul = ShortcutBar.eModule.Korrekturliste Then Return True
    If Tab = eRibbonTabs.Liste And Modul = ShortcutBar.eModule.Datensaetze_Kategorien Then Return True
    If Tab = eRibbonTabs.Karte And Modul = ShortcutBar.eModule.Karte Then Return True
    If Tab = eRibbonTabs.WebTileKarte And Modul = ShortcutBar.eModule.WebTileKarte Then Return True
    If Tab = eRibbonTabs.Auswertung And Modul = ShortcutBar.eModule.Auswertungen Then Return True
    If Tab = eRibbonTabs.Auswertung And Modul = ShortcutBar.eModule.Datensaetze_Kategorien Then Return True
    If Tab = eRibbonTabs.Kartenexport And Modul = ShortcutBar.eModule.Kartenexport Then Return True
    If Tab = eRibbonTabs.Etiketten And Modul = ShortcutBar.eModule.Etikettendruck Then Return True
    If Tab = eRibbonTabs.BatBase And Modul = ShortcutBar.eModule.BatBase Then Return True
    If Tab = eRibbonTabs.BirdBase And Modul = ShortcutBar.eModule.BirdBase Then Return True
    If Tab = eRibbonTabs.Erweiterungen And Modul = ShortcutBar.eModule.Erweiterungen Then Return True
    If Tab = eRibbonTabs.MonitoringWolf And Modul = ShortcutBar.eModule.MonitoringWolf Then Return True
    If Tab = eRibbonTabs.Fischkataster And Modul = ShortcutBar.eModule.Fischkataster Then Return True
    If Tab = eRibbonTabs.FFHMonitoring And Modul = ShortcutBar.eModule.FFHMonitoring Then Return True
    If Tab = eRibbonTabs.Abfragegenerator And Modul = ShortcutBar.eModule.Abfragegenerator Then Return True
    Return False

  End Function

  ''' <summary>
  ''' Adds a single big button to the given group that requests details for the current spatial unit
  ''' through `Region_Details`. Its two-line caption uses the same `Chr(13) &amp; Chr(10)` split as
  ''' above, and its key tip is "D".
  ''' </summary>
  Private Sub Create_Regionen_Ansicht(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)

    _Ribbon.AddBigButton(RibbonGroup, "Details" & Chr(13) & Chr(10) & "zum Eintrag",
                    eMenuConstants.Region_Details, 0, eIcons16.Suchen_Mikroskop, eIcons32.Suchen_Mikroskop,
                    "Zeigt Details zur aktuellen räumlichen Einheit.",
                    "Details zum Eintrag",
                    Keys.None, "D",
                    BarItemVisibility.Always, True, Menu_Clicked, False)

  End Sub

End Class
