' Switches the main ribbon window to a requested module. It first checks whether the switch is
' allowed, closes any open database transaction, and sets the header text, ribbon tab visibility
' and help context. It then creates the module's control on first use inside its "Panel_Modul_"
' panel, or refreshes the control that already exists. After that, only the requested panel among
' the PanelControl children of PanelModule stays visible, and the navigation bar activates the
' module control. Module controls live in form fields such as _Eingabe or _Karte, so each is built
' once and reused on later switches, while _RefreshFundpunkte and _DrawOnlyMarkierte carry a
' request to draw found points on a map. _ModulRueckfall guards a single fallback to the previous
' module when loading fails, and the Finally block restores layout, closes the wait bar and ribbon
' message, and refreshes buttons and status bar on every exit path.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.UserControls.DevEx
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.Standard
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.BaseClasses.ModalResultEx
Imports NORNERIO.Standard.RessourcenFiles
Imports DevExpress.XtraEditors
Imports DevExpress.XtraNavBar
Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.Web.WebView2.Core
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.Assistents
Imports Microsoft.Samples

Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Modul Auswahl"


    ''' <summary>
    ''' Returns True only when every step up to the end of the Try block ran without an exception.
    ''' It returns False when AllowSelectModul refuses, when the Referenzlistenpflege login or
    ''' rights check fails, when no panel with the module's name exists, or when an exception is
    ''' caught. Tag is read only in the web tile branch, and HeadingTextAdditional is appended
    ''' unchanged to the header text.
    ''' </summary>
    Public Function Select_Modul(ByVal Modul As ShortcutBar.eModule,
                                 Optional ByVal Tag As Object = Nothing,
                                 Optional HeadingTextAdditional As String = "") As Boolean ' ----------------------------------------------

        Dim strOwner As String
        Dim Panel As Control()
        ' Starts as NurAktuelle and is overwritten only in the BirdBase web tile branch, from the
        ' filter mode of the observation list.
        Dim FilterMode As clsBeobachtungenList.eFilterModus = clsBeobachtungenList.eFilterModus.NurAktuelle
        ' Passed to ShowFundPunkte in the BirdBase web tile branch; it switches to
        ' ausgewaehlteBeobachtungen only when marked observations alone are to be drawn.
        Dim DataSource As eDataSourceMode = eDataSourceMode.Liste_Alle_Eintraege
        Dim AutoExtent As String = ""
        Dim IsExtend As Boolean = True
        ' Set only when the web tile map field was still empty before Init_Modul ran. The zoom to
        ' the provider extent and the redraw near the end then happen on the first creation only.
        Dim IsWebTileReninit As Boolean = False
        ' Captured before anything changes, so the Catch block can fall back to the page that was
        ' shown when this call began.
        Dim lastSelectedShortCut As ShortcutBar.eModule = NavBarControlEx.SelectedPage

        Try
            ' Checked before any side effect, so a refused switch leaves the transaction, the
            ' ribbon tabs and the header as they were.
            If Not AllowSelectModul(Modul) Then
                Return False
            End If
            ' The transaction is closed before the Referenzlistenpflege checks. A switch that
            ' later fails on login has therefore already ended it; the reason text names the
            ' target, e.g. "Modulwechsel zu Karte".
            _App.Database.CloseOpenTransaction($"Modulwechsel zu {Modul.ToString}")
            ' -------------------------------------------------------------------
            ' Sonderfall: Modul Referenzpflege anmelden
            ' -------------------------------------------------------------------
            Select Case Modul
                ' Referenzlistenpflege needs two things: an active login on the auth server, and
                ' an account that Referenz accepts as a user. Each failure path closes the wait
                ' bar and returns False before the navigation page is touched.
                Case ShortcutBar.eModule.Referenzlistenpflege

                    ShowWaitBar("Referenzlistenpflege wird geladen... Bitte warten...")
                    Application.AuthServer_MeldungFreigeben()
                    ' Without a login, the user is told that a login is needed. The Finally block
                    ' still runs on this return.
                    If Not Application.AuthServer_IstAngemeldet Then
                        CloseWaitBar()
                        Application.AuthServer_MeldeAnmeldungNoetig()
                        Return False
                    Else
                        ' Logged in, but the account is not accepted for Referenz: a warning
                        ' dialog explains how to check the account data in the options.
                        If Not Application.NetObjects.Referenz.IsUser Then
                            CloseWaitBar()
                            ZeigeMeldung("Kein Zugang zur Referenzlistenpflege",
                                         "Ihr MultiBaseCS Benutzerkonto besitzt keine Berechtigung für die Referenzlistenpflege, oder die Zugangsdaten sind nicht gültig." & vbNewLine & vbNewLine &
                                         "Bitte prüfen Sie die Zugangsdaten in den Optionen im Bereich MultiBaseCS Benutzerkonto.",
                                         TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
                            ' This returns before the panel lookup, so
                            ' NavBarControlEx.SelectedPage still shows the previous module.
                            Return False
                        End If

                    End If

            End Select

            ' -------------------------------------------------------------------
            ' Variablen initialisieren
            ' -------------------------------------------------------------------

            Panel = PanelModule.Controls.Find("Panel_Modul_" & Modul, True)

            ' The search is recursive (second argument True), and Panel(0), the first match, hosts
            ' the module control in every branch below. A module without such a panel ends the
            ' switch here with False.
            If Panel.Length = 0 Then
                Return False
            End If

            ' The page is changed only after all early returns. The Catch block compares
            ' SelectedPage with Modul to learn whether this assignment took effect before the
            ' failure.
            If Not (NavBarControlEx.SelectedPage = Modul) Then
                ' Nach Möglichkeit Modul wechsel anzeigen 
                NavBarControlEx.SelectedPage = Modul
            End If


            ' -------------------------------------------------------------------
            ' Titel und Statusbar MODUL Beschriftung setzen
            ' -------------------------------------------------------------------
            Select Case NavBarControlEx.SelectedPage

                ' The header is the module name followed directly by HeadingTextAdditional, so
                ' callers supply their own separator. For example, if Get_ModulName gives "Start"
                ' and the addition is " - Hilfe", the header reads "Start - Hilfe".
                Case ShortcutBar.eModule.Browser
                    HeaderText = $"{NavBarControlEx.Get_ModulName(Modul)}{HeadingTextAdditional}"

                Case ShortcutBar.eModule.Stammdaten
                    ModulBeschriftungStammdaten(HeadingTextAdditional)

                Case ShortcutBar.eModule.Erweiterungen
                    ModulBeschriftungZusatzmodule(HeadingTextAdditional)

                Case ShortcutBar.eModule.FFHMonitoring
                    ModulBeschriftungMonitoring(HeadingTextAdditional, "")

                Case ShortcutBar.eModule.Auswertungen
                    ' Without an explicit addition, Auswertungen shows the trimmed title of the
                    ' current evaluation after a colon. A title of " Jahresbericht " gives
                    ' "<module name>: Jahresbericht"; a blank title, or a given addition, falls
                    ' back to the plain form.
                    If HeadingTextAdditional = "" AndAlso _Auswertungen IsNot Nothing AndAlso _Auswertungen.Title.Trim() <> "" Then
                        HeaderText = $"{NavBarControlEx.Get_ModulName(Modul)}: {_Auswertungen.Title.Trim()}"
                    Else
                        HeaderText = $"{NavBarControlEx.Get_ModulName(Modul)}{HeadingTextAdditional}"
                    End If
                Case Else
                    HeaderText = $"{NavBarControlEx.Get_ModulName(Modul)}{HeadingTextAdditional}"
            End Select
            ' This loading text is temporary: the Finally block overwrites HeaderDescription on
            ' every exit.
            If Not NavBarControlEx.SelectedPage = ShortcutBar.eModule.Browser Then
                HeaderDescription = "Modul wird geladen... Bitte warten..."
            End If


            ' Paired with ResumeLayout in the Finally block, so layout resumes even when a branch
            ' throws.
            Me.SuspendLayout()

            ' -------------------------------------------------------------------
            ' Tabs ausblenden und neu setzen
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Hilfe) = True
            ' Each module-dependent tab takes its visibility from Get_RibbonTabVisibility for the
            ' target module, while Hilfe is forced visible above.
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Browser) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Browser, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Explorer) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Explorer, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Stammdaten) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Stammdaten, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.OrteUndGebiete) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.OrteUndGebiete, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Regionen) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Regionen, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Eingabe) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Eingabe, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Gruppenansicht) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Gruppenansicht, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Korrekturliste) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Korrekturliste, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Liste) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Liste, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Karte) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Karte, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.WebTileKarte) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.WebTileKarte, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.BatBase) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.BatBase, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.BirdBase) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.BirdBase, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Erweiterungen) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Erweiterungen, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.MonitoringWolf) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.MonitoringWolf, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Fischkataster) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Fischkataster, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.FFHMonitoring) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.FFHMonitoring, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Auswertung) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Auswertung, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Etiketten) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Etiketten, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.ReferenzPflege) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.ReferenzPflege, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.FileManager) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.FileManager, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Briefe) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Briefe, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Importe) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Importe, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Kartenexport) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Kartenexport, Modul)
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Abfragegenerator) = _MainRibbon.Get_RibbonTabVisibility(clsMainRibbon.eRibbonTabs.Abfragegenerator, Modul)
            ' The module tab is selected only after every tab's visibility has been set for the
            ' new module.
            _MainRibbon.Select_ModulTab(NavBarControlEx.SelectedPage)
            ' Modules not listed here keep whatever _HelpContext was set by an earlier switch.
            Select Case Modul
                Case ShortcutBar.eModule.Metadaten
                    _HelpContext = eHelpContext.XmlMetadaten_Tab

                Case ShortcutBar.eModule.Korrekturliste
                    _HelpContext = eHelpContext.Korrekturliste_Modul

                Case ShortcutBar.eModule.EingabeRapidfeuer
                    _HelpContext = eHelpContext.Eingabe_Modul

                Case ShortcutBar.eModule.Browser
                    _HelpContext = eHelpContext.Start_Modul

                Case ShortcutBar.eModule.Erweiterungen
                    _HelpContext = eHelpContext.Zusatzmodule_Modul

                Case ShortcutBar.eModule.Importe
                    _HelpContext = eHelpContext.Import_Modul

                Case ShortcutBar.eModule.MonitoringWolf
                    _HelpContext = eHelpContext.FFHMonitoringPhysalis_Modul

                Case ShortcutBar.eModule.Gruppenansicht
                    _HelpContext = eHelpContext.Gruppenansicht_Modul

                Case ShortcutBar.eModule.Karte
                    ' For Karte the help context depends on the program type; any other program
                    ' type leaves the previous context.
                    Select Case cAppType
                        Case eAppType.MultiBaseCS
                            _HelpContext = eHelpContext.Karten_Modul_MultiBaseCS
                        Case eAppType.BatBase
                            _HelpContext = eHelpContext.Kartenmodul_BatBase
                        Case eAppType.BirdBase
                            _HelpContext = eHelpContext.Kartenmodul_BatBase
                    End Select
                Case ShortcutBar.eModule.WebTileKarte
                    _HelpContext = eHelpContext.WebTileKarten_Modul
                Case ShortcutBar.eModule.Explorer
                    _HelpContext = eHelpContext.Daten_Importieren
                Case ShortcutBar.eModule.Briefe
                    _HelpContext = eHelpContext.Briefe_Module
                Case ShortcutBar.eModule.Stammdaten
                    _HelpContext = eHelpContext.Stammdaten_Modul
                Case ShortcutBar.eModule.ImportBewegungsdaten
                    _HelpContext = eHelpContext.Import_Modul_BirdBase
                Case ShortcutBar.eModule.BilderUndDokumente
                    _HelpContext = eHelpContext.FileManager_Modul

            End Select

            ' Modul immer einblenden
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Import) = True
            ' Import, Export, Extras and Hilfe are shown for every module, independent of
            ' Get_RibbonTabVisibility.
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Export) = True
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Extras) = True
            _MainRibbon.Item(clsMainRibbon.eRibbonTabs.Hilfe) = True

            ' -------------------------------------------------------------------
            ' AufLayout fortsetzen
            RibbonControl.PerformLayout()

            ' ===================================================================
            ' ===================================================================

            ' -------------------------------------------------------------------
            ' Angeforderte Modul laden
            ' -------------------------------------------------------------------
            Select Case Modul

                ' The browser is built once. Later switches reuse the existing WebView2 together
                ' with the page it currently shows.
                Case ShortcutBar.eModule.Browser
                    ' -------------------------------------------------------------------
                    '               WEB BROWSER, Startseite 
                    ' -------------------------------------------------------------------
                    If _Browser Is Nothing Then
                        ' The user data folder must be set in the creation properties before the
                        ' WebView2 core is created, so it is assigned before the control exists.
                        Dim WebProperties As New CoreWebView2CreationProperties With {
                                  .UserDataFolder = _App.System.WebView2Folder
                              }
                        ' Removes whatever the panel held before, so the WebView2 is its only
                        ' child.
                        Panel(0).Controls.Clear()
                        _Browser = New WebView2 With {
                            .CreationProperties = WebProperties,
                            .Dock = DockStyle.Fill
                        }
                        With _Browser
                            ' With the admin option for no browser connection, the
                            ' NoWebConnectionSeite address is loaded instead of the start page
                            ' link.
                            If Optionen.AdminSettings.IsNoBrowserConnection Then
                                .Source = New Uri(NoWebConnectionSeite)
                            Else
                                .Source = New Uri(NavBarControlEx.GetBrowserLink(eMenuConstants.Startseite))
                            End If
                        End With

                        ' The initialization handler is attached before the control is added to
                        ' the panel.
                        AddHandler _Browser.CoreWebView2InitializationCompleted, AddressOf Browser_CoreWebView2InitializationCompleted

                        Panel(0).Controls.Add(_Browser)
                    End If

                Case ShortcutBar.eModule.Explorer
                    ' -------------------------------------------------------------------
                    '               DATEIEXPLORER
                    ' -------------------------------------------------------------------
                    If _Explorer Is Nothing Then
                        Panel(0).Controls.Clear()
                        _Explorer = New NORNERIO.Standard.Controls.DevEx.DateiExplorer With {
                            .Dock = DockStyle.Fill
                        }
                        Panel(0).Controls.Add(_Explorer)
                        ' The explorer opens at the user profile folder only when it is created.
                        ' Later switches keep the folder the user last navigated to.
                        _Explorer.Navigiere(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile))
                    End If

                ' The wait bar appears on every switch to Eingabe, but the data reload for an
                ' existing control happens only near the end, through ReloadData after the module
                ' is activated.
                Case ShortcutBar.eModule.EingabeRapidfeuer
                    ' -------------------------------------------------------------------
                    '                      EINGABE Modul, Einmalig  
                    ' -------------------------------------------------------------------
                    ShowWaitBar("Eingabe wird geladen... Bitte warten...")
                    If _Eingabe Is Nothing Then
                        Panel(0).Controls.Clear()
                        _Eingabe = New ctlEingabe
                        Panel(0).Controls.Add(_Eingabe)
                        With _Eingabe
                            .Application = _App
                            .Dock = DockStyle.Fill
                            ' Loads the first record, leaving out add-in data when the view option
                            ' asks for that. Write protection is applied after this first load.
                            .Navigate(eNavigation.LoadFirst, Optionen.ViewSettings.IsExcludeAddInData)

                            .IsWriteProtected = Optionen.Options.IsOpenDataBaseWithWriteProtection
                        End With
                    Else
                    End If

                Case ShortcutBar.eModule.Gruppenansicht
                    ' -------------------------------------------------------------------
                    '                 GRUPPENANSICHT  Modul, Einmalig
                    ' -------------------------------------------------------------------
                    ShowWaitBar("Gruppe wird geladen... Bitte warten...")
                    ' Gruppenansicht sets write protection before loading the first record; later
                    ' switches call RefreshData(False) on the existing control.
                    If _Gruppe Is Nothing Then
                        Panel(0).Controls.Clear()
                        _Gruppe = New ctlGruppe
                        Panel(0).Controls.Add(_Gruppe)
                        With _Gruppe
                            .Application = _App
                            .Dock = DockStyle.Fill

                            .IsWriteProtected = Optionen.Options.IsOpenDataBaseWithWriteProtection
                            .Navigate(eNavigation.LoadFirst, Optionen.ViewSettings.IsExcludeAddInData)
                        End With
                    Else
                        With _Gruppe
                            .RefreshData(False)
                        End With
                    End If

                Case ShortcutBar.eModule.Karte
                    ShowWaitBar("Karte wird geladen... Bitte warten...")
                    ' The overview map is configured and drawn with RefreshMap(True) before it is
                    ' added to the panel. It shows the TK25 grid according to the application
                    ' option.
                    If _Karte Is Nothing Then ' Karte bei der ersten Nutzung einmalig hier laden
                        Panel(0).Controls.Clear()
                        _Karte = New OverViewMap(_App)
                        With _Karte
                            .Dock = DockStyle.Fill
                            .IsShowContextMenu = True
                            .AllowUserMaps = True
                            .AllowUserSelectBox = False
                            .IsShowInfos = True
                            .IsShowRaster = Optionen.AppSettings.IsShowTK25Gitter
                            .IsShowProgressBar = True
                            Dim IsReloadCurrentCommand As Boolean = False
                            ' Caps the map at 20 layers.
                            .MaxLayers = 20
                            ' Only user-defined map types read "LastLoadedUserMaps" from the
                            ' registry; GetSetting returns the default "" when the key is missing.
                            If Optionen.MapViewSettings.MapType = eBundeslandMaps.UserDefined Then
                                AutoExtent = GetSetting(cAppTitle, "Settings", "LastLoadedUserMaps", "")
                            End If

                            .RefreshMap(True)

                        End With

                        Panel(0).Controls.Add(_Karte)
                    Else
                        With _Karte
                        End With
                    End If
                    ' The list's «In Übersichtskarte zeigen» sets both flags: its marked observations are drawn, for every
                    ' program type; the navigation bar's «In Karte anzeigen» draws its own choice after the switch.
                    If _RefreshFundpunkte AndAlso _DrawOnlyMarkierte Then
                        ShowFundPunkte("Beobachtungen", ShortcutBar.eModule.Karte, eDataSourceMode.ausgewaehlteBeobachtungen, eFundpunkte.FundpunkteMarker, Color.Empty, 2, True)
                        ' Only the marked-only flag is cleared here; _RefreshFundpunkte is cleared
                        ' in the BirdBase web tile branch.
                        _DrawOnlyMarkierte = False
                    End If
                Case ShortcutBar.eModule.WebTileKarte
                    ' Logged before RefreshButtons, so a failure inside it can be traced to this
                    ' branch in the application log.
                    _App?.AddApplicationLog(cRegistryName, "Select_Modul", "Do: RefreshButtons", "WebTileKarte")

                    RefreshButtons()

                    ' Must be tested before Init_Modul, which fills the field on first use.
                    If _WebTileKarte Is Nothing Then
                        IsWebTileReninit = True
                    End If

                    ' WebTileKarte bei der ersten Nutzung einmalig hier laden
                    Init_Modul(ShortcutBar.eModule.WebTileKarte, False, True)

                    ' BirdBase draws found points only while _RefreshFundpunkte is set.
                    ' Marked-only requests use the selected observations. Otherwise the list
                    ' filter is read, and NurAktuelle maps to all list entries; since DataSource
                    ' starts as Liste_Alle_Eintraege, every unmarked path ends with that value.
                    If _App.Version.AppType = eAppType.BirdBase Then
                        If _RefreshFundpunkte Then
                            If _DrawOnlyMarkierte Then
                                DataSource = eDataSourceMode.ausgewaehlteBeobachtungen
                            Else
                                If _Liste IsNot Nothing Then
                                    FilterMode = _Liste.FilterModus
                                End If
                                If FilterMode = clsBeobachtungenList.eFilterModus.NurAktuelle Then
                                    DataSource = eDataSourceMode.Liste_Alle_Eintraege
                                End If
                            End If
                            ' The web tile map receives the same marker style arguments as the
                            ' Karte branch, with the data source chosen above.
                            ShowFundPunkte("Beobachtungen", ShortcutBar.eModule.WebTileKarte, DataSource, eFundpunkte.FundpunkteMarker, Color.Empty, 2, True)
                            If _RefreshFundpunkte Then
                                ShowWaitBar("Karte wird gezeichnet... Bitte warten...")
                                ' Clearing the flag means the next switch to the map does not draw
                                ' the found points again.
                                _RefreshFundpunkte = False
                                CloseWaitBar()
                            End If
                        End If
                    Else
                        ' The Tag string serves as a load marker: an empty Tag triggers a full
                        ' redraw once, and the text "Karte geladen" prevents it on later switches.
                        If _WebTileKarte?.Tag = "" Then
                            _WebTileKarte.RefreshMap(True, False, False)
                            _WebTileKarte.Tag = "Karte geladen"
                        End If

                        ' Only when the switch comes from the Datensaetze_Kategorien list with no
                        ' Tag does the wait bar close, followed by the HintShowWebTileMap message.
                        If NavBarControlEx.LastShortcut = ShortcutBar.eModule.Datensaetze_Kategorien And Tag Is Nothing Then
                            CloseWaitBar()
                            ' Thread.Sleep blocks the UI thread for cCommandTimeOutVorgabe
                            ' milliseconds before the hint appears.
                            System.Threading.Thread.Sleep(cCommandTimeOutVorgabe)
                            _App.MsgBoxCheckBox(clsApplication.eMsgBoxCheckBox.HintShowWebTileMap, "")
                        End If

                    End If
                    ' Cleared for every program type, so a marked-only request never carries over
                    ' into a later map switch.
                    _DrawOnlyMarkierte = False

                Case ShortcutBar.eModule.BatBase
                    ' -------------------------------------------------------------------
                    '                      BatBase
                    ' -------------------------------------------------------------------

                    ShowWaitBar("BatBase wird geladen... Bitte warten...")
                    ' BatBase loads its first record on creation; later switches call
                    ' RefreshForm(True) on the existing control.
                    If _BatBase Is Nothing Then
                        Panel(0).Controls.Clear()
                        _BatBase = New BatBase.DevEx.ctlBatBase
                        Panel(0).Controls.Add(_BatBase)
                        With _BatBase
                            .Application = _App
                            .Dock = DockStyle.Fill
                            .IsWriteProtected = Optionen.Options.IsOpenDataBaseWithWriteProtection
                            .Navigate(eNavigation.LoadFirst)
                        End With

                    Else
                        With _BatBase
                            .RefreshForm(True)
                        End With
                    End If

                Case ShortcutBar.eModule.BirdBase
                    ' -------------------------------------------------------------------
                    '                      BirdBase
                    ' -------------------------------------------------------------------
                    ShowWaitBar("BirdBase wird geladen... Bitte warten...")
                    ' BirdBase is only created and docked here, with no navigation call. For an
                    ' existing control this Select reloads nothing.
                    If _BirdBase Is Nothing Then
                        Panel(0).Controls.Clear()
                        _BirdBase = New BirdBase.DevEx.ctlBirdBase With {
                            .Application = _App,
                            .Dock = DockStyle.Fill
                        }

                        Panel(0).Controls.Add(_BirdBase)
                    Else
                        With _BirdBase
                        End With
                        IsExtend = False

                    End If

                Case ShortcutBar.eModule.OrteUndGebiete
                    ' -------------------------------------------------------------------
                    '                      ORTE, Einmalig
                    ' -------------------------------------------------------------------
                    ShowWaitBar("Orte und Gebiete werden geladen... Bitte warten...")
                    ' Existing children are disposed from the last index down. Disposing a
                    ' WinForms control removes it from its parent's collection, so a forward loop
                    ' would skip every second control.
                    If _OrteUndGebiete Is Nothing Then
                        ' Resets the place type combo to 0 before the control is created.
                        SetOrtstypenCombo(0)
                        For i As Integer = Panel(0).Controls.Count - 1 To 0 Step -1
                            Panel(0).Controls(i).Dispose()
                        Next

                        Panel(0).Controls.Clear()
                        _OrteUndGebiete = New ctlOrteUndGebiete
                        Panel(0).Controls.Add(_OrteUndGebiete)
                        With _OrteUndGebiete
                            .Application = _App
                            .Dock = DockStyle.Fill
                            .IsShowSQLFilter = True
                            .IsShowFilterBar = False

                        End With
                        ' Applies the configured maximum row count. The list is reloaded only when
                        ' the control is in list display; tree display is left as it is.
                        If _OrteUndGebiete.MaxListCount <> _Max_Count_Orte Then
                            _OrteUndGebiete.MaxListCount = _Max_Count_Orte
                            If _OrteUndGebiete.DisplayType = eOrteDisplayType.List Then
                                _OrteUndGebiete.RefreshList()
                            End If
                        End If

                        ' A freshly created control has just loaded current data, so the pending
                        ' Beobachtungen refresh request is consumed. The check below then does not
                        ' reload it a second time.
                        _App.RemoveRefreshItem(clsApplication.eRefreshItems.Beobachtungen)
                    Else
                        With _OrteUndGebiete

                        End With
                    End If
                    ' For an existing control, a pending Beobachtungen refresh reloads the list or
                    ' the tree, whichever is shown. Removing the item afterwards means Importe,
                    ' which checks the same item, will not reload for it again.
                    If _App.ContainsRefreshItem(clsApplication.eRefreshItems.Beobachtungen) Then
                        Select Case _OrteUndGebiete.DisplayType
                            Case eOrteDisplayType.List
                                _OrteUndGebiete.RefreshList()
                            Case eOrteDisplayType.Tree
                                _OrteUndGebiete.RefreshTreeList()
                        End Select
                        _App.RemoveRefreshItem(clsApplication.eRefreshItems.Beobachtungen)
                    End If

                Case ShortcutBar.eModule.BilderUndDokumente
                    ' -------------------------------------------------------------------
                    '                      FileManager, Einmalig 
                    ' -------------------------------------------------------------------
                    If _FileManager Is Nothing Then
                        ShowWaitBar("Bilder und Dokumente werden geladen... Bitte warten...")
                        Panel(0).Controls.Clear()
                        _FileManager = New FileManager
                        With _FileManager
                            .Application = _App
                            .Dock = DockStyle.Fill
                            .IsAllowMultiSelect = True
                            .FillGrid(False)
                        End With

                        Panel(0).Controls.Add(_FileManager)
                    Else
                        With _FileManager
                        End With
                    End If

                Case ShortcutBar.eModule.Regionen
                    ' -------------------------------------------------------------------
                    '                      RÄUMLICHE EINHEITEN : REGIONEN
                    ' -------------------------------------------------------------------
                    If _Regionen Is Nothing Then
                        ' The regions tree is initialised with Init_Tree(False) when the control
                        ' is created; later switches leave it unchanged.
                        ShowWaitBar("Räumliche Einheiten werden geladen... Bitte warten...")
                        Panel(0).Controls.Clear()
                        _Regionen = New ctlRegionen
                        With _Regionen
                            .Application = _App
                            .Dock = DockStyle.Fill
                            .Init_Tree(False)
                        End With
                        Panel(0).Controls.Add(_Regionen)
                    Else
                        With _Regionen
                        End With
                    End If

                ' Letters load up to 10000 items with an empty where clause, only on creation;
                ' this code does not refresh them on later switches.
                Case ShortcutBar.eModule.Briefe
                    If _Briefe Is Nothing Then
                        ShowWaitBar("Briefe werden geladen... Bitte warten...")
                        Panel(0).Controls.Clear()
                        _Briefe = New Briefe_List
                        With _Briefe
                            .Application = _App
                            .RegistryType = "Liste"
                            .Dock = DockStyle.Fill
                            .MaxItems = 10000
                            .WhereClause = ""
                            .RefreshData(False)

                        End With

                        Panel(0).Controls.Add(_Briefe)
                    End If

                Case ShortcutBar.eModule.Importe
                    If _Importe Is Nothing Then
                        ShowWaitBar("Importe werden geladen... Bitte warten...")
                        Panel(0).Controls.Clear()
                        ' On creation both import filter combos start at 0. On later switches they
                        ' are set from the list's current type and year filters, so the combos
                        ' match what the list shows.
                        SetImporttypenCombo(0)
                        SetImportJahreCombo(0)
                        _Importe = New Importe_List
                        With _Importe
                            .Application = _App
                            .Dock = DockStyle.Fill
                            .MaxItems = 10000
                            .WhereClause = ""
                            .RefreshData(False)

                        End With

                        ' As with Orte und Gebiete, a fresh load makes a pending Beobachtungen
                        ' refresh redundant, so the item is removed before the check below.
                        _App.RemoveRefreshItem(clsApplication.eRefreshItems.Beobachtungen)
                        Panel(0).Controls.Add(_Importe)
                    Else
                        SetImporttypenCombo(_Importe.List_Filter_ID_Importtyp)
                        SetImportJahreCombo(_Importe.List_Filter_Jahr)

                    End If
                    ' An existing import list is reloaded with RefreshData(True) when observations
                    ' changed since it was last shown.
                    If _App.ContainsRefreshItem(clsApplication.eRefreshItems.Beobachtungen) Then
                        _Importe.RefreshData(True)
                        _App.RemoveRefreshItem(clsApplication.eRefreshItems.Beobachtungen)
                    End If

                Case ShortcutBar.eModule.ImportBewegungsdaten
                    ' The BirdBase import control is created once and not refreshed on later
                    ' switches.
                    If _ImportBirdBase Is Nothing Then
                        ShowWaitBar("Import-Modul wird geladen... Bitte warten...")
                        Panel(0).Controls.Clear()
                        _ImportBirdBase = New ctlImportBirdBase
                        With _ImportBirdBase
                            .Application = _App
                            .Dock = DockStyle.Fill
                        End With
                        Panel(0).Controls.Add(_ImportBirdBase)
                    Else
                    End If

                Case ShortcutBar.eModule.MonitoringWolf
                    ' -------------------------------------------------------------------
                    '                      FFHMonitoring Wolf, Einmalig !
                    ' -------------------------------------------------------------------
                    If _MonitoringWolf Is Nothing Then
                        ShowWaitBar("Monitoring Wolf wird geladen... Bitte warten...")
                        Panel(0).Controls.Clear()
                        _MonitoringWolf = New NORNERIO.MultiBaseCS.Forms.ctlMonitoring
                        With _MonitoringWolf
                            .Application = _App
                            .Dock = DockStyle.Fill
                            .Navigate(eNavigation.LoadFirst, eAddInType.WolfMonitoring)
                            .IsWriteProtected = Optionen.Options.IsOpenDataBaseWithWriteProtection
                            .ID_AddIn = eAddInType.WolfMonitoring
                        End With
                        Panel(0).Controls.Add(_MonitoringWolf)

                    Else
                        With _MonitoringWolf
                            .RefreshData(False)
                        End With

                    End If


                Case ShortcutBar.eModule.Fischkataster
                    ' -------------------------------------------------------------------
                    '                      FFHMonitoring Fischbestand, Einmalig !
                    ' -------------------------------------------------------------------
                    If _Fischkataster Is Nothing Then
                        ShowWaitBar("Fischkataster wird geladen... Bitte warten...")
                        Panel(0).Controls.Clear()
                        _Fischkataster = New ctlFischkataster
                        With _Fischkataster
                            .Application = _App
                            .Dock = DockStyle.Fill
                            .Navigate(eNavigation.LoadFirst)
                            .IsWriteProtected = Optionen.Options.IsOpenDataBaseWithWriteProtection
                        End With
                        Panel(0).Controls.Add(_Fischkataster)

                    Else
                        With _Fischkataster
                            .RefreshData(False)
                        End With

                    End If
                    ' Replaces the header set earlier, including any HeadingTextAdditional, with
                    ' the description of the Fischkataster add-in type.
                    HeaderText = eAddInType.Fischkataster.GetEnumDescription

                Case ShortcutBar.eModule.Korrekturliste
                    ' -------------------------------------------------------------------
                    '                      KORREKTURLISTE, Einmalig
                    ' -------------------------------------------------------------------
                    If _KorrekturElemente Is Nothing Then
                        ShowWaitBar("Korrekturliste wird geladen... Bitte warten...")
                        Panel(0).Controls.Clear()
                        _KorrekturElemente = New KorrekturElemente_List
                        With _KorrekturElemente
                            .Application = _App
                            .Dock = DockStyle.Fill
                            ' FillGrid(True) runs on creation and again on every later switch, so
                            ' the correction list is refilled each time it is shown.
                            .FillGrid(True)
                        End With
                        Panel(0).Controls.Add(_KorrekturElemente)

                    Else
                        With _KorrekturElemente
                            .FillGrid(True)
                        End With

                    End If

                Case ShortcutBar.eModule.Stammdaten
                    ' -------------------------------------------------------------------
                    '                      STAMMDATEN, Einmalig
                    ' -------------------------------------------------------------------
                    Dim IsFirst As Boolean = (_Stammdaten Is Nothing)
                    EnsureStammdatenLoaded()
                    If IsFirst AndAlso _Stammdaten IsNot Nothing Then
                        Select Case _App.User.UserGroup
                            Case eUserGroup.Gast
                                ShowStammdaten(eMasterData.STAArten, 0, "")
                            Case Else
                                ShowStammdaten(eMasterData.STAUnterArtDerStammdaten, 0, "")
                        End Select
                    End If

                ' These modules delegate creation to Init_Modul with False and True; the Case Else
                ' below passes False for both flags.
                Case ShortcutBar.eModule.Erweiterungen
                    Init_Modul(ShortcutBar.eModule.Erweiterungen, False, True)

                Case ShortcutBar.eModule.Abfragegenerator
                    Init_Modul(ShortcutBar.eModule.Abfragegenerator, False, True)
                    AbfragegeneratorBeschriftung()

                Case ShortcutBar.eModule.Kartenexport
                    Init_Modul(ShortcutBar.eModule.Kartenexport, False, True)

                Case ShortcutBar.eModule.Auswertungen
                    Init_Modul(ShortcutBar.eModule.Auswertungen, False, True)

                Case ShortcutBar.eModule.Erweiterungen
                    Init_Modul(ShortcutBar.eModule.Erweiterungen, False, True)

                Case ShortcutBar.eModule.Referenzlistenpflege
                    Init_Modul(ShortcutBar.eModule.Referenzlistenpflege, False, True)


                Case ShortcutBar.eModule.FFHMonitoring
                    ' An existing FFH monitoring control is refreshed near the end through
                    ' RefreshControl after activation.
                    If _FFHMonitoring IsNot Nothing Then
                        IsExtend = False
                    End If

                    Init_Modul(ShortcutBar.eModule.FFHMonitoring, False, True)

                Case ShortcutBar.eModule.Datensaetze_Kategorien

                    Init_Modul(ShortcutBar.eModule.Datensaetze_Kategorien, False, True)
                Case Else
                    ' Modules without their own case also go through Init_Modul, but with False as
                    ' the third argument.
                    Init_Modul(Modul, False, False)
            End Select

            ' -------------------------------------------------------------------
            ' Übrige Panels ausblenden und angeforderte Panel anzeigen 
            ' -------------------------------------------------------------------
            For i As Integer = 0 To PanelModule.Controls.Count - 1
                ' Only PanelControl children of PanelModule are toggled, by comparing names built
                ' the same way as in the earlier lookup. Exactly the requested module's panel ends
                ' up visible, and other control types keep their state.
                If TypeOf PanelModule.Controls(i) Is PanelControl Then
                    If PanelModule.Controls(i).Name = "Panel_Modul_" & Modul Then
                        PanelModule.Controls(i).Visible = True
                    Else
                        PanelModule.Controls(i).Visible = False
                    End If
                End If
            Next

            ' -------------------------------------------------------------------
            ' Spezialbereinigung vor Anzeige der Module
            Select Case Modul
                ' _Liste and _Zusatzmodule are used without null checks, so Init_Modul must have
                ' assigned them for these modules; otherwise the Catch block handles the
                ' exception.
                Case ShortcutBar.eModule.Datensaetze_Kategorien
                    _Liste.RefreshDesign()

                Case ShortcutBar.eModule.Erweiterungen
                    _Zusatzmodule.RefreshDesign()

                Case ShortcutBar.eModule.WebTileKarte
                    ' A newly created web tile map is zoomed and redrawn only after its panel
                    ' became visible.
                    If IsWebTileReninit Then
                        _WebTileKarte.ZoomToProviderExtent()
                        _WebTileKarte.RefreshMap(True, False, False)
                    End If

            End Select

            ' -------------------------------------------------------------------
            ' Aktuelles Modul anzeigen: 
            ' -------------------------------------------------------------------
            NavBarControlEx.ActivateModuleControl(Modul)

            ' -------------------------------------------------------------------
            ' ReFresh durchführen
            Select Case Modul

                ' Eingabe reloads its data after activation, for both new and existing controls;
                ' ?. skips the call if the control is missing.
                Case ShortcutBar.eModule.EingabeRapidfeuer
                    ' Refresh Data
                    _Eingabe?.ReloadData(True)
                Case ShortcutBar.eModule.FFHMonitoring
                    ' FFH monitoring expands the navigation bar and refreshes its control after
                    ' activation.
                    NavBarControlEx.Aufklappen()
                    _FFHMonitoring?.RefreshControl(True)
            End Select

            Return True


        Catch ex As Exception
            ' The error is shown before any fallback is attempted.
            ShowErrorMessage(ex, "")

            ' The fallback runs only when no fallback is already running, the previous module
            ' differs, and the page had actually switched. For example, if Karte fails after
            ' leaving Browser, Select_Modul(Browser) is called; should that fail too, its Catch
            ' sees _ModulRueckfall set and just returns False.
            If (Not _ModulRueckfall) AndAlso (lastSelectedShortCut <> Modul) AndAlso (NavBarControlEx.SelectedPage = Modul) Then
                _ModulRueckfall = True
                Try
                    Select_Modul(lastSelectedShortCut, Nothing, "")
                Finally
                    ' Reset in Finally, so a failing fallback cannot leave the guard set and block
                    ' every later fallback.
                    _ModulRueckfall = False
                End Try
            End If
            ' Returns False even when the fallback succeeded, because the requested module was not
            ' shown.
            Return False
        Finally


            ' Uses the page selected at the very end, which may be the fallback module. On the
            ' start page, MultiBaseCS shows the database name, with or without the server instance
            ' depending on IsNoShowServerName; other program types show nothing.
            Select Case NavBarControlEx.SelectedPage
                Case ShortcutBar.eModule.Browser

                    Select Case cAppType
                        Case eAppType.MultiBaseCS
                            If _App.Optionen.AdminSettings.IsNoShowServerName Then
                                HeaderDescription = _App.Database.DataBaseName
                            Else
                                HeaderDescription = _App.Database.DataBaseNameWithInstance
                            End If
                        Case Else
                            HeaderDescription = ""

                    End Select
                Case ShortcutBar.eModule.Datensaetze_Kategorien
                    ' The list module shows the list's hit text, or keeps the loading text when no
                    ' list exists.
                    If Not _Liste Is Nothing Then HeaderDescription = _Liste.TrefferText

                Case Else
                    HeaderDescription = ""
            End Select
            Cursor.Current = Cursors.Default

            ' Matches the SuspendLayout above; it also runs for the early returns that happen
            ' before SuspendLayout was called.
            Me.ResumeLayout()

            ' Runs on every exit, so each wait bar opened in a branch above or in the
            ' Referenzlistenpflege check is closed.
            CloseWaitBar()
            CloseRibbonMessage()
            ' Wrapped in its own Try, so an error while refreshing buttons or the status bar is
            ' only logged and cannot replace the function's result or the original exception.
            Try

                _App?.AddApplicationLog(cRegistryName, "Select_Modul", "Do: RefreshButtons", "Finally")
                RefreshButtons()
                RefreshStatusBar("")

            Catch exx As Exception
                _App?.AddApplicationLog(cRegistryName, "Select_Modul", "RefreshButtons/StatusBar Fehler", exx.Message)
            End Try

            Cursor.Current = Cursors.Default
            ' A pending filter hint is cleared before it is shown, and only when the list module
            ' is the visible page, so it appears once after the list is drawn.
            If _FilterHinweisOffen AndAlso (NavBarControlEx.SelectedPage = ShortcutBar.eModule.Datensaetze_Kategorien) Then
                _FilterHinweisOffen = False
                FilterHinweisNachDemZeichnen()
            End If
        End Try

    End Function
#End Region

End Class
