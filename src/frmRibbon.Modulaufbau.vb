' Builds each workspace module's user control on demand inside its host panel, and sets up the
' main ribbon with its event handlers. Init_Modul finds the panel for a module by its number. On
' the first call it clears that panel, creates the module control, adds and configures it, and
' keeps it in a form field. On later calls it refreshes the control in that field instead. A wait
' bar is opened per module and closed at the end only when the caller asks for it. CreateRibbon
' wraps the RibbonControl and attaches handlers only to ribbon items that exist after the ribbon
' is built.
Option Explicit On

#Region "Imports"

Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.PanelDocking
Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.MultiBaseCS.UserControls
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports Microsoft.SqlServer.Management.Common
Imports System.Drawing.Design
Imports System.Security.Principal
Imports DevExpress.XtraNavBar
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraGrid
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraLayout
Imports DevExpress.XtraGrid.Views.Card

Imports DevExpress.XtraWaitForm

Imports NORNERIO.Standard.GIS.Core

Imports NORNERIO.Standard.GIS

Imports NORNERIO.Standard.BaseClasses.Enums
Imports System.Runtime.InteropServices
Imports NORNERIO.Standard.Controls
Imports NORNERIO.Standard.Controls.Dialogs

#End Region

Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm






#Region "UserControls"

#Region "Init"


    ''' <summary>
    ''' Returns False only when no host panel is found. Every other path returns True, including
    ''' Spezial_Struktur and modules with no case. For example, a module whose enum value is 3 is
    ''' looked up as "Panel_Modul_3".
    ''' </summary>
    Private Function Init_Modul(Modul As ShortcutBar.eModule, CloseWait As Boolean, Optional IsShowWaitBar As Boolean = True) As Boolean

        Dim Methode As String = "" '"Init_Modul"

        ' The True argument searches all nested controls of PanelModule, and only the first match
        ' is used as the host.
        Dim ControlArray() As Control = PanelModule.Controls.Find("Panel_Modul_" & CInt(Modul).ToString, True)
        ' Leaving here happens before any wait bar is shown, so there is nothing to close.
        If ControlArray.Length = 0 Then Return False


        Select Case Modul

            Case ShortcutBar.eModule.Datensaetze_Kategorien

                ' The list control is created once and then kept, so later calls only reload it
                ' when it asks for that.
                If _Liste Is Nothing Then
                    If IsShowWaitBar Then ShowWaitBar("Liste wird geladen... Bitte warten...")
                    ' Clearing the host panel removes whatever it held before, so the new control
                    ' is its only child.
                    ControlArray(0).Controls.Clear()
                    _Liste = New ctlListe

                    ControlArray(0).Controls.Add(_Liste)
                    With _Liste

                        .Dock = DockStyle.Fill
                        .Application = _App

                        .CanShowFilterBar = False

                        Dim PreventTimerExpand As Boolean = False

                        .MaxListCount = _Max_Count_Liste

                        ' The stored filter defaults to "WHERE " and is trimmed, so a stored bare
                        ' keyword loses its trailing space.
                        .FilterText = _App.NetObjects.Registry.Get34uFormSetting(_App.Version.AppTitle, "UserControls.Beobachtungen_List", "FilterText", "WHERE ").Trim

                        ' Restores the space after a bare keyword, for example a stored "where"
                        ' becomes "WHERE ", so conditions appended later stay separated from it.
                        If .FilterText.Trim.ToUpper = "WHERE" Then .FilterText = "WHERE "

                        ' All three restriction flags are cleared for the Bayern and LU app types,
                        ' and for the Bayern edition of any other type. In every other case they
                        ' keep the control's own defaults.
                        Select Case _App.Version.AppType
                            Case eAppType.Bayern, eAppType.LU
                                .NoFalse = False
                                .NoIntern = False
                                .OnlyProtected = False

                            Case Else
                                Select Case _App.Version.AppEdition
                                    Case eAppEdition.Bayern
                                        .NoFalse = False
                                        .NoIntern = False
                                        .OnlyProtected = False

                                    Case Else

                                End Select
                        End Select

                        ' Runs after the flags are set, so the first load already uses them.
                        .RefreshList(True, 5, False)

                    End With

                    ' The same flags feed the user's where clause; a non-empty clause sets
                    ' _FilterHinweisOffen.
                    If _App.User.UserWhereClause(_Liste.DisableUserSQL, _Liste.OnlyProtected, _Liste.NoIntern, _Liste.NoFalse, _App.System.Bundesland).Trim <> "" Then
                        _FilterHinweisOffen = True
                    End If

                Else
                    ' An existing list reloads only when it reports MustReload, so switching back
                    ' to the module is otherwise cheap.
                    If _Liste.MustReload Then
                        _Liste.RefreshList(True, 5, False)
                    End If
                End If

            Case ShortcutBar.eModule.Erweiterungen

                If _Zusatzmodule Is Nothing Then
                    If IsShowWaitBar Then ShowWaitBar("Erweiterungen werden geladen... Bitte warten...")
                    ControlArray(0).Controls.Clear()
                    _Zusatzmodule = New ctlZusatzmodule
                    ControlArray(0).Controls.Add(_Zusatzmodule)
                    With _Zusatzmodule
                        .Application = _App
                        .Dock = DockStyle.Fill
                        ' Navigates to the last entry before write protection is applied from the
                        ' options.
                        .Navigate(eNavigation.Last)
                        .IsWriteProtected = Optionen.Options.IsOpenDataBaseWithWriteProtection

                    End With

                    ' Called only after the control is created and hosted, and only on this first
                    ' load.
                    ZusatzmodulAnzeigen()
                Else
                    _Zusatzmodule.RefreshList(True)
                End If

            Case ShortcutBar.eModule.FFHMonitoring

                If _FFHMonitoring Is Nothing Then
                    If IsShowWaitBar Then ShowWaitBar("FFH-Monitoring wird geladen... Bitte warten...")
                    ControlArray(0).Controls.Clear()
                    _FFHMonitoring = New ctlFFHMonitoring
                    ' Called on the new control before it is hosted and before its Application is
                    ' set.
                    SetMonitoringAuswahl()
                    ControlArray(0).Controls.Add(_FFHMonitoring)
                    With _FFHMonitoring
                        .Application = _App
                        .Dock = DockStyle.Fill
                        .IsWriteProtected = Optionen.Options.IsOpenDataBaseWithWriteProtection

                    End With
                Else
                    ' Combos are refreshed before the control itself on each later activation.
                    _FFHMonitoring.RefreshCombos()
                    _FFHMonitoring.RefreshControl(True)
                End If


            Case ShortcutBar.eModule.Abfragegenerator

                If _Abfragegenerator Is Nothing Then
                    ControlArray(0).Controls.Clear()
                    ' Receives the application through its constructor. It shows no wait bar and
                    ' is not refreshed on later calls.
                    _Abfragegenerator = New DevEx.ctlAbfragegenerator(_App)
                    ControlArray(0).Controls.Add(_Abfragegenerator)
                End If

            Case ShortcutBar.eModule.Referenzlistenpflege

                If _Referenzpflege Is Nothing Then

                    ControlArray(0).Controls?.Clear()

                    _Referenzpflege = New ctlReferenzEditor(Application)
                    ControlArray(0).Controls.Add(_Referenzpflege)
                    Dim CheckStruktur As Boolean

                    ' If either check throws, the control is removed, disposed and its field
                    ' reset, so the next call builds it again. The exception then goes to the
                    ' caller, and the CloseWaitBar calls below are skipped.
                    Try
                        CheckStruktur = _Referenzpflege.MustCheckDataBaseStructure

                        ' The null-conditional makes a missing database count the same as a
                        ' missing connection.
                        If _Referenzpflege.ReferenzEditor.DataBase?.Connection Is Nothing Then
                            Throw New InvalidOperationException("Die Referenzdatenbank ist nicht erreichbar. Bitte prüfen Sie die Verbindung zur Referenzdatenbank in den Optionen der Referenzlistenpflege.")
                        End If

                    Catch ex As Exception
                        ControlArray(0).Controls.Remove(_Referenzpflege)
                        _Referenzpflege.Dispose()
                        _Referenzpflege = Nothing

                        Throw
                    End Try


                    ' The wait bar is closed around the structure check and reopened afterwards.
                    ' The reopening ignores IsShowWaitBar.
                    If CheckStruktur Then
                        CloseWaitBar()

                        _Referenzpflege.CheckDataBaseStructure()

                        ShowWaitBar("Referenzlistenpflege wird geladen... Bitte warten...")
                    End If

                    With _Referenzpflege
                        .Init()
                        .DisplayType = ctlReferenzEditor.eDisplayType.WorkingArea
                        .Dock = DockStyle.Fill
                        .Visible = True
                    End With

                    ' The wait bar closes before the sync check and grid refresh, and the final
                    ' CloseWaitBar below may run again when CloseWait is set.
                    If CloseWait Then CloseWaitBar()


                    With _Referenzpflege
                        .DoCheckForSync()
                        .RefreshGrid(True, True)
                    End With

                End If

                ' Runs on every activation of this module, not only on first creation.
                ReloadComboReferenz()

            Case ShortcutBar.eModule.Auswertungen 'Analysen

                If _Auswertungen Is Nothing Then

                    If IsShowWaitBar Then ShowWaitBar("Auswertungen werden geladen... Bitte warten...")

                    ControlArray(0).Controls.Clear()

                    _Auswertungen = New ctlAnalysis()
                    ControlArray(0).Controls.Add(_Auswertungen)

                    With _Auswertungen

                        .Application = _App
                        .Dock = DockStyle.Fill
                    End With

                    ' Handlers are detached before the pickers are set from code, so the
                    ' assignments below do not fire the change handlers. Detaching first also
                    ' keeps them from being attached twice.
                    If _MainRibbon.Auswertung_Balkenfarbe IsNot Nothing Then RemoveHandler _MainRibbon.Auswertung_Balkenfarbe.EditValueChanged, AddressOf Auswertung_ColorButton_Changed
                    If _MainRibbon.Auswertung_Umrandungsfarbe IsNot Nothing Then RemoveHandler _MainRibbon.Auswertung_Umrandungsfarbe.EditValueChanged, AddressOf Auswertung_ColorButton_Changed
                    If _MainRibbon.Auswertung_Hintergrundfarbe IsNot Nothing Then RemoveHandler _MainRibbon.Auswertung_Hintergrundfarbe.EditValueChanged, AddressOf Auswertung_ColorButton_Changed
                    If _MainRibbon.Auswertung_Gitterlinien_Farbe_Picker IsNot Nothing Then RemoveHandler _MainRibbon.Auswertung_Gitterlinien_Farbe_Picker.EditValueChanged, AddressOf Auswertung_ColorBig_Changed

                    ' Settings are loaded before any colour is read from them.
                    Optionen.ChartSettings.LoadData()

                    ' Bar and border colours are taken for the current _ChartSerie, while the
                    ' background colour is chart-wide.
                    If _MainRibbon.Auswertung_Balkenfarbe IsNot Nothing Then _MainRibbon.Auswertung_Balkenfarbe.EditValue = Optionen.ChartSettings.BarColor(_ChartSerie)
                    If _MainRibbon.Auswertung_Umrandungsfarbe IsNot Nothing Then _MainRibbon.Auswertung_Umrandungsfarbe.EditValue = Optionen.ChartSettings.BorderColor(_ChartSerie)
                    If _MainRibbon.Auswertung_Hintergrundfarbe IsNot Nothing Then _MainRibbon.Auswertung_Hintergrundfarbe.EditValue = Optionen.ChartSettings.ChartBackColor

                    If _MainRibbon.Auswertung_Balkenfarbe IsNot Nothing Then AddHandler _MainRibbon.Auswertung_Balkenfarbe.EditValueChanged, AddressOf Auswertung_ColorButton_Changed
                    If _MainRibbon.Auswertung_Umrandungsfarbe IsNot Nothing Then AddHandler _MainRibbon.Auswertung_Umrandungsfarbe.EditValueChanged, AddressOf Auswertung_ColorButton_Changed
                    If _MainRibbon.Auswertung_Hintergrundfarbe IsNot Nothing Then AddHandler _MainRibbon.Auswertung_Hintergrundfarbe.EditValueChanged, AddressOf Auswertung_ColorButton_Changed

                    ' The grid line picker gets its value and its handler in one step, again
                    ' setting the value before attaching.
                    If _MainRibbon.Auswertung_Gitterlinien_Farbe_Picker IsNot Nothing Then
                        _MainRibbon.Auswertung_Gitterlinien_Farbe_Picker.EditValue = Optionen.ChartSettings.GridLineColor
                        AddHandler _MainRibbon.Auswertung_Gitterlinien_Farbe_Picker.EditValueChanged, AddressOf Auswertung_ColorBig_Changed
                    End If
                Else

                    ' An existing analysis control only refreshes its status bar.
                    _Auswertungen.RefreshStatusBarEx()

                End If

            Case ShortcutBar.eModule.Kartenexport 'Karten

                If _ExportMap Is Nothing Then

                    If IsShowWaitBar Then ShowWaitBar("Kartenausgabe wird geladen... Bitte warten...")

                    ControlArray(0).Controls.Clear()

                    ' Gets the application both through its constructor and through its
                    ' Application property.
                    _ExportMap = New ctlExportMap(_App)
                    ControlArray(0).Controls.Add(_ExportMap)

                    With _ExportMap
                        .Application = _App
                        .Dock = DockStyle.Fill
                    End With
                Else

                End If


            Case ShortcutBar.eModule.Etikettendruck

                If _Etiketten Is Nothing Then

                    If IsShowWaitBar Then ShowWaitBar("Etikettendruck wird geladen... Bitte warten...")

                    ControlArray(0).Controls.Clear()

                    Dim NBEtikettendruck As NavBarEtiketten

                    _Etiketten = New ctlEtiketten()
                    ControlArray(0).Controls.Add(_Etiketten)

                    ' Settings come from the module's navigation bar control. If that control is
                    ' not found, an error is logged and the label control runs without those
                    ' settings.
                    NBEtikettendruck = TryCast(NavBarControlEx.GetModuleControl(ShortcutBar.eModule.Etikettendruck), NavBarEtiketten)

                    If NBEtikettendruck Is Nothing Then
                        _App?.AddApplicationLog(cRegistryName, "Init_Modul", "Fehler", "Der Werkzeugbereich des Etikettendrucks ist nicht registriert.")

                    Else
                        ' Assigns the navigation bar's settings object to the label control.
                        _Etiketten.Einstellungen = NBEtikettendruck.Einstellungen
                    End If


                    With _Etiketten
                        .Application = _App
                        .Dock = DockStyle.Fill
                        ' InitControl runs after Application is set and before the first grid
                        ' refresh.
                        .InitControl()
                        .RefreshGrid()
                    End With
                Else

                End If

            Case ShortcutBar.eModule.WebTileKarte

                If _WebTileKarte Is Nothing Then

                    If IsShowWaitBar Then ShowWaitBar("WebTile-Karte wird geladen... Bitte warten...")

                    ControlArray(0).Controls.Clear()


                    ' Unlike the other modules, the map is fully configured before it is added to
                    ' the panel.
                    _WebTileKarte = New MapView

                    With _WebTileKarte
                        .Dock = DockStyle.Fill
                        .Application = _App
                        .ToolBarVisible = False
                    End With

                    ControlArray(0).Controls.Add(_WebTileKarte)
                Else
                    ' A map that already exists reloads its WMS services and WMTS providers on
                    ' each activation.
                    With _WebTileKarte
                        .RefreshWMSServices()
                        .RefreshWMTSProvider()
                    End With
                End If

                With _MainRibbon

                    ' Rebuilds the ribbon's map-type list on every activation. It passes the
                    ' current provider's Kennung, or an empty string when there is no map or
                    ' provider, and uses AddWebTileServer_DevEx as the callback.
                    .RefreshWebTileKartenTypen(_App.NetObjects.GetWMTSProvider, _App.ExcludeMaps, If(_WebTileKarte Is Nothing OrElse _WebTileKarte.MapProvider Is Nothing, "", _WebTileKarte.MapProvider.Kennung.ToString), AddressOf AddWebTileServer_DevEx)
                End With


            ' Nothing is built for this module, and the method still returns True.
            Case ShortcutBar.eModule.Spezial_Struktur

        End Select


        ' When CloseWait is False, the wait bar stays open for the caller to close.
        If CloseWait Then CloseWaitBar()

        Return True

    End Function

    ''' <summary>
    ''' Sets up the ribbon wrappers, status bar and ribbon event handlers, then centers the form on
    ''' screen.
    ''' </summary>
    Private Sub CreateRibbon()

        Ribbon = RibbonControl

        ' _Ribbon and _MainRibbon both wrap the same RibbonControl.
        Me._Ribbon = New clsRibbon(RibbonControl)
        ' Every menu item is routed to Menu_Clicked, and the application type is passed
        ' along.
        Me._MainRibbon = New clsMainRibbon(RibbonControl, AddressOf Menu_Clicked, cAppType, _App.Version.AppEdition)


        ' The ribbon items exist only after this sequence, so every handler below is attached
        ' after CreateRibbon.
        With Me._MainRibbon
            .PrepareMainRibbon()
            .SetLastDataBasesControls(appMenuMain, pccAppMenuRecent, pcAppMenuRecent, lblAppMenuRecentHeader)
            .CreateRibbon()
            .CreateStatusBar(RibbonStatusBar)
        End With

        ' Each handler is attached only if the ribbon created that item, because a missing item is
        ' Nothing here.
        If _MainRibbon.MonitoringWolf_Sichtbarkeit IsNot Nothing Then AddHandler _MainRibbon.MonitoringWolf_Sichtbarkeit.Popup, AddressOf MonitoringWolf_Sichtbarkeit_Popup

        If _MainRibbon.Browser_URLCombo IsNot Nothing Then AddHandler _MainRibbon.Browser_URLCombo.EditValueChanged, AddressOf Browser_URLCombo_EditValueChanged

        If _MainRibbon.Monitoring_AddBeobachtung IsNot Nothing Then AddHandler _MainRibbon.Monitoring_AddBeobachtung.GetItemData, AddressOf Monitoring_AddBeobachtung_GetItemData
        If _MainRibbon.Monitoring_ShowOrtMenue IsNot Nothing Then AddHandler _MainRibbon.Monitoring_ShowOrtMenue.BeforePopup, AddressOf Monitoring_ShowOrtMenue_BeforePopup
        If _MainRibbon.Monitoring_EditOrtMenue IsNot Nothing Then AddHandler _MainRibbon.Monitoring_EditOrtMenue.BeforePopup, AddressOf Monitoring_EditOrtMenue_BeforePopup


        If _MainRibbon.WebTileKarte_Kartenauswahl IsNot Nothing Then AddHandler _MainRibbon.WebTileKarte_Kartenauswahl.Popup, AddressOf WebTileKarte_Kartenauswahl_Popup


        ' The reference-list combos each get their own value-changed handler.
        If _MainRibbon.Referenzpflege_ListenauswahlCombo IsNot Nothing Then AddHandler _MainRibbon.Referenzpflege_ListenauswahlCombo.EditValueChanged, AddressOf Handler_Referenz_Listenauswahl_ValueChanged

        If _MainRibbon.Referenzpflege_BiotopauswahlCombo IsNot Nothing Then AddHandler _MainRibbon.Referenzpflege_BiotopauswahlCombo.EditValueChanged, AddressOf Handler_Referenz_Biotopauswahl_ValueChanged

        If _MainRibbon.Referenzpflege_UserRefAuswahlCombo IsNot Nothing Then AddHandler _MainRibbon.Referenzpflege_UserRefAuswahlCombo.EditValueChanged, AddressOf Handler_Referenz_UserRefauswahl_ValueChanged

        If _MainRibbon.Referenzpflege_ArtenModusauswahlCombo IsNot Nothing Then AddHandler _MainRibbon.Referenzpflege_ArtenModusauswahlCombo.EditValueChanged, AddressOf Handler_Referenz_ArtenModusauswahl_ValueChanged
        If _MainRibbon.Referenzpflege_ArtenDetailsAuswahlCombo IsNot Nothing Then AddHandler _MainRibbon.Referenzpflege_ArtenDetailsAuswahlCombo.EditValueChanged, AddressOf Handler_Referenz_ArtenDetailAuswahl_ValueChanged


        ' Centers the form when it is first shown.
        StartPosition = FormStartPosition.CenterScreen

    End Sub

#End Region

#Region "Modul anzeigen"

#End Region


#End Region

End Class
