' Connects the events of the ribbon form's module controls to the form's own routines, such as
' showing and closing the wait bar, refreshing buttons and the status bar, and switching modules.
' Some handlers first switch to a target module with Select_Modul and then pass data to the
' module's control field, such as FFH data, map items, label GUIDs or an SQL filter. The module
' fields are checked with Is Nothing or ?. before use, so a module that is not loaded is skipped.
' The query routines open dialogs and turn the chosen result into a filter on the observation
' list.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.DevEx
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.MultiBaseCS.UserControls.DevEx
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components.Web
Imports NORNERIO.Standard.GIS.Core
Imports DevExpress.Utils.Svg
Imports Microsoft.Samples
Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Switches to the FFH monitoring module first and then loads the data into it. The call is
    ''' null-conditional, so nothing loads if _FFHMonitoring is still Nothing after the switch.
    ''' </summary>
    Private Sub _WebTileKarte_ShowFFHData(ID_Art As Integer, ID_LRT As Integer, GUID_Ort As String, Jahr As Integer) Handles _WebTileKarte.ShowFFHData
        Select_Modul(ShortcutBar.eModule.FFHMonitoring, Nothing, "")
        _FFHMonitoring?.LoadFFHData(ID_Art, ID_LRT, GUID_Ort, Jahr)
    End Sub
    ''' <summary>
    ''' Several modules raise the same wait-bar events, so one handler serves all of them and passes
    ''' the caption to the form's shared wait bar.
    ''' </summary>
    Private Sub EventShowWaitBar(Caption As String) Handles _FFHMonitoring.ShowWaitBar, _Karte.ShowWaitBar, _OrteUndGebiete.ShowWaitBar, _Regionen.ShowWaitBar, _Testlauf.ShowWaitBar, _Import.ShowWaitBar, _Export.ShowWaitBar
        ShowWaitBar(Caption)
    End Sub
    Private Sub EventCloseWaitBar() Handles _FFHMonitoring.CloseWaitBar, _Karte.CloseWaitBar, _OrteUndGebiete.CloseWaitBar, _Regionen.CloseWaitBar, _Testlauf.CloseWaitBar, _Import.CloseWaitBar, _Export.CloseWaitBar
        CloseWaitBar()
    End Sub
    Private Sub _Liste_ShowWaitBar(InfoText As String) Handles _Eingabe.ShowWaitBar, _Gruppe.ShowWaitBar, _Liste.ShowWaitBar
        ShowWaitBar(InfoText)
    End Sub
    Private Sub _Liste_CloseWaitBar() Handles _Eingabe.CloseWaitBar, _Gruppe.CloseWaitBar, _Liste.CloseWaitBar
        CloseWaitBar()
    End Sub
    ''' <summary>
    ''' A change in any one of the three data views redraws the detail area of all three, so they
    ''' keep a matching layout. The ?. skips views that have not been created.
    ''' </summary>
    Private Sub _Liste_IsShowPropertiesChanged() Handles _Liste.IsShowPropertiesChanged, _Liste.SplitterMoved, _Gruppe.IsShowPropertiesChanged, _Gruppe.SplitterMoved, _Eingabe.IsShowPropertiesChanged, _Eingabe.SplitterMoved
        _Liste?.Daten_Details_RefreshDesign()
        _Gruppe?.Daten_Details_RefreshDesign()
        _Eingabe?.Daten_Details_RefreshDesign()
    End Sub
    ''' <summary>
    ''' Like the handler above, a change of visible fields in one view refreshes the additional
    ''' fields of all three views.
    ''' </summary>
    Private Sub _Liste_VisibleFieldsChanged() Handles _Liste.VisibleFieldsChanged, _Gruppe.VisibleFieldsChanged, _Eingabe.VisibleFieldsChanged
        _Liste?.AdditionalFields_RefreshDesign()
        _Gruppe?.AdditionalFields_RefreshDesign()
        _Eingabe?.AdditionalFields_RefreshDesign()
    End Sub
    Private Sub _Eingabe_LockStatusChanged() Handles _Eingabe.LockStatusChanged
        _Eingabe.Daten_Details_RefreshButtons()
    End Sub
    Private Sub _Eingabe_UndoChanged() Handles _Eingabe.UndoChanged
        RefreshButtons()
    End Sub
    Private Sub _Eingabe_IsShowZusatzfelderChanged() Handles _Eingabe.IsShowZusatzfelderChanged
        RefreshButtons()
    End Sub
    Private Sub _Detailbereich_Changed() Handles _Liste.DetailModeChanged,
                                              _Gruppe.IsShowZusatzfelderChanged,
                                              _Regionen.IsShowDetailsChanged, _Zusatzmodule.IsShowZusatzfelderChanged
        RefreshButtons()
    End Sub
    Private Sub _Referenzpflege_RefreshButtonsMinimum() Handles _Referenzpflege.RefreshButtonsMinimum
        RefreshButtonsMinimum()
    End Sub
    Private Sub _Referenzpflege_CloseWaitBar() Handles _Referenzpflege.CloseWaitBar
        CloseWaitBar()
    End Sub
    ''' <summary>
    ''' Sending reference data triggers an import of that data with the flag set to False.
    ''' </summary>
    Private Sub _Referenzpflege_DataSended() Handles _Referenzpflege.DataSended
        ImportReferenzData(False)
    End Sub
    Private Sub _Referenzpflege_ListChanged() Handles _Referenzpflege.ListChanged, _Referenzpflege.DataChanged,
                                               _Referenzpflege.EditModeChanged, _Referenzpflege.DisplayTypeChanged
        RefreshButtons()
        RefreshStatusBar("")
    End Sub
    ''' <summary>
    ''' The back command from the master data module is kept in _BackCommand before the module
    ''' caption, the buttons and the status bar are refreshed.
    ''' </summary>
    Private Sub _Stammdaten_DatasetChanged(BackCommand As String) Handles _Stammdaten.DataSetChanged
        _BackCommand = BackCommand
        ModulBeschriftungStammdaten("")
        RefreshButtons()
        RefreshStatusBar("")
    End Sub
    Private Sub _Stammdaten_ItemChanged(GUIDItem As String, IDItem As Integer) Handles _Stammdaten.ItemChanged
        ' The current user is reloaded before the buttons are refreshed, so the button states use
        ' the reloaded user data.
        _App.User.Refresh()
        RefreshButtons()
    End Sub
    Private Sub _Stammdaten_SelectionChanged() Handles _Stammdaten.SelectionChanged, _Stammdaten.FilterChanged
        RefreshButtons()
        RefreshStatusBar("")
    End Sub
    Private Sub _Stammdaten_ItemDeleted(GUIDItem As String, IDItem As Integer) Handles _Stammdaten.ItemDeleted
        RefreshButtons()
    End Sub
    Private Sub _Stammdaten_ShowArtensteckbrief(ID_Art As Integer) Handles _Stammdaten.ShowArtensteckbrief
        ShowArtensteckbrief(eBrowserType.BrowserIntern, ID_Art)
    End Sub
    ''' <summary>
    ''' Switches to the web tile map first. The items are then added and the map is refreshed, with
    ''' the three flags set to True, True and False.
    ''' </summary>
    Private Sub _Stammdaten_ShowInMapView(IDs_GeographicItems As List(Of String)) Handles _Stammdaten.ShowInMapView
        Select_Modul(ShortcutBar.eModule.WebTileKarte, Nothing, "")
        _WebTileKarte?.Add_GeographicItems(IDs_GeographicItems)
        _WebTileKarte?.RefreshMap(True, True, False)
    End Sub
    Private Sub _KorrekturElemente_Grid_Refreshed() Handles _KorrekturElemente.Grid_Refreshed
        RefreshButtons()
        RefreshStatusBar("")
    End Sub
    Private Sub _KorrekturElemente_SelectionChanged() Handles _KorrekturElemente.SelectionChanged
        RefreshButtons()
        RefreshStatusBar("")
    End Sub
    Private Sub _FFHMonitoring_BewertungenLoaded() Handles _FFHMonitoring.BewertungenLoaded
        RefreshButtons()
    End Sub
    Private Sub _FFHMonitoring_OrtsdatenGeladen() Handles _FFHMonitoring.OrtsdatenGeladen
        OrtsfehlerKnopfAktualisieren()
    End Sub
    Private Sub SetMonitoringAuswahl()
        If _FFHMonitoring Is Nothing Then Exit Sub
        ' TryCast gives Nothing when the FFH tool panel is not registered or is of another type.
        ' In that case an error is logged and the selection controls stay unset.
        Dim nBar = TryCast(NavBarControlEx.GetModuleControl(ShortcutBar.eModule.FFHMonitoring), NavBarFFHMonitoring)
        If nBar Is Nothing Then
            _App?.AddApplicationLog(cRegistryName, "SetMonitoringAuswahl", eLogEntryType.Fehler, "Der Werkzeugbereich des FFH-Monitorings ist nicht registriert.")
            Exit Sub
        End If
        _FFHMonitoring.SetAuswahlControls(nBar.SelectorArten, nBar.ZusammenfassungArten, nBar.SelectorLRT, nBar.ZusammenfassungLRT)
    End Sub
    Private Sub ShowMonitoringBereich(nBereich As ctlFFHMonitoringArten.ePages_FFHMonitoring)
        If _FFHMonitoring Is Nothing Then Exit Sub
        ' Setting SelectedPage changes the visible FFH area. Buttons and the status bar are
        ' refreshed afterwards so they match the new page.
        _FFHMonitoring.SelectedPage = nBereich
        RefreshButtons()
        RefreshStatusBar("")
    End Sub
    Private Sub _FFHMonitoring_MonitoringTypeChanged() Handles _FFHMonitoring.MonitoringTypeChanged
        RefreshButtons()
    End Sub
    Private Sub _FFHMonitoring_SetBundesland(Bundesland As Enums.eBundeslaender) Handles _FFHMonitoring.SetBundesland
        SetBundesland(Bundesland, False)
        ' DoEvents processes the pending window messages before the handler returns to the module
        ' that raised the event.
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Private Sub _BirdBase_RingnummerChanged() Handles _BirdBase.RingnummerChanged, _BirdBase.SelectionChanged,
                                                      _BirdBase.IsShowDetailsChanged
        RefreshButtons()
        RefreshStatusBar("")
    End Sub
    Private Sub _BatBase_RingnummerChanged() Handles _BatBase.RingnummerChanged, _BatBase.SelectionChanged, _BatBase.IsShowDetailsChanged
        RefreshButtons()
        RefreshStatusBar("")
    End Sub
    Private Sub _BirdBase_ShowArtensteckbrief(ID_Art As Integer) Handles _BirdBase.ShowArtensteckbrief
        ShowArtensteckbrief(eBrowserType.BrowserIntern, ID_Art)
    End Sub
    ''' <summary>
    ''' Collects refresh events from many modules into one place. The status bar is refreshed first
    ''' and the buttons second.
    ''' </summary>
    Private Sub DoRefreshStatusBar() Handles _BatBase.MustRefreshButtons, _Briefe.RefreshStatusBar, _FileManager.RefreshStatusBar,
                                             _Importe.RefreshStatusBar, _ImportBirdBase.RefreshStatusBar, _ImportBirdBase.RefreshButtons,
                                             _MonitoringWolf.IsWriteProtectedChanged, _MonitoringWolf.BeobachtungChanged, _MonitoringWolf.IsPreserveOrtChanged,
                                             _Referenzpflege.RefreshButtons,
                                             _Fischkataster.IsWriteProtectedChanged, _Fischkataster.BeobachtungChanged, _Fischkataster.IsPreserveOrtChanged
        RefreshStatusBar("")
        RefreshButtons()
    End Sub
    Private Sub ChangeUserPassword()
        ' The password dialog is shown modally with this form as owner and disposed once it
        ' closes.
        Dim nDialog As New frmEditLogin()
        nDialog.Application = _App
        nDialog.ShowDialog(Me)
        nDialog.Dispose()
    End Sub
    ''' <summary>
    ''' Checks run in a fixed order: edition, then database system, then the login setting. The
    ''' first check that fails shows its message and returns False. Only when all pass is the
    ''' current module's data stored. If storing fails, the modules stay open and False is returned.
    ''' Otherwise all modules are closed and the result of CheckUserLogin(False) is returned.
    ''' </summary>
    Private Function ChangeUserLogin() As Boolean
        Select Case _App.Version.AppType
            Case eAppType.Basis, eAppType.Viewer
                ZeigeMeldung("Benutzerwechsel nicht verfügbar", "Diese Funktion steht in Ihrer MultiBaseCS-Edition nicht zur Verfügung.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
                Return False
        End Select

        Select Case _App.Database.DBMS
            Case Enums.eDBMS.Access, Enums.eDBMS.SQLite, Enums.eDBMS.SQLServerCE
                ZeigeMeldung("Benutzerwechsel nicht verfügbar", "Diese Funktion steht unter dem verwendeten Datenbanksystem nicht zur Verfügung.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
                Return False
        End Select

        If Not Optionen.UserManagementSettings.UseLogin Then
            ZeigeMeldung("Benutzerverwaltung nicht aktiviert", "Für die Verwendung dieser Funktion muss die Benutzerverwaltung aktiviert sein." & vbCrLf & vbCrLf & "Aktivieren Sie die Benutzerverwaltung über die »Optionen«.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
            Return False
        Else
            If Not StoreModulData(NavBarControlEx.SelectedPage) Then Return False
            CloseAllModule()
            Return CheckUserLogin(False)
        End If
    End Function
    Private Sub _Liste_SetDescription(Description As String) Handles _Liste.SetDescription
        HeaderDescription = Description
    End Sub
    Private Sub _Eingabe_SetWaitDescription(Description As String) Handles _Eingabe.SetWaitDescription
        ' The timer is created lazily on the first call. Each call stops it and starts it again
        ' with 2000 ms, so repeated descriptions restart the countdown instead of stacking.
        If _Timer_Description Is Nothing Then _Timer_Description = New Timer
        With _Timer_Description
            .Stop()
            .Enabled = False
            .Interval = 2000
            .Enabled = True
            .Start()
        End With
        _WarteBeschreibung = Description
        HeaderDescription = Description
    End Sub
    Private Sub _Liste_DBFFileLoaded() Handles _Liste.DBFFileLoaded
        RefreshButtons()
    End Sub
    Private Sub _Liste_ShowInOverViewMap(Beobachtungen As List(Of clsBeobachtungData)) Handles _Liste.ShowInOverViewMap
        ' A running progress bar blocks the map switch, and a notice is shown instead.
        If _ProgressBar IsNot Nothing Then
            ZeigeMeldung("Ein Vorgang läuft noch", cMsgProgressHinweis, TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
            Exit Sub
        End If
        ' The current module's data must be stored before leaving it. If storing fails, the switch
        ' is cancelled.
        If Not StoreModulData(NavBarControlEx.SelectedPage) Then Exit Sub
        ' These flags are set before the switch to the map module, so they are already in place
        ' when the map is selected.
        _DrawOnlyMarkierte = True
        _RefreshFundpunkte = True
        Select_Modul(ShortcutBar.eModule.Karte, Nothing, "")
        CloseProgressBar()
    End Sub
    Private Sub _Liste_ShowMasterDataSQL() Handles _Liste.ShowMasterDataSQL
        ShowStammdaten(eMasterData.SQLEditor, 0, "")
    End Sub
    Private Sub _Liste_AddToEtikettendruck(GUIDs_Daten As List(Of String)) Handles _Liste.AddToEtikettendruck
        ' Stops before switching when the current module's data cannot be stored.
        If Not StoreModulData(NavBarControlEx.SelectedPage) Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        UseWaitCursor = True
        Select_Modul(ShortcutBar.eModule.Etikettendruck, Nothing, "")

        ' Each GUID is added one at a time to the label module. If that module is not loaded after
        ' the switch, the GUIDs are dropped.
        If _Etiketten IsNot Nothing Then
            For Each nGUID In GUIDs_Daten
                _Etiketten.Add_GUID_Daten(nGUID)
            Next
            Select_Modul(ShortcutBar.eModule.Etikettendruck, Nothing, "")
        End If

        ' The wait cursor is reset on the normal path only. The cursor is switched off whether or
        ' not the label module was found.
        Me.Cursor = Cursors.Default
        UseWaitCursor = False
    End Sub
    Private Sub _Stammdaten_ExecuteSQLStatement(SQLStatement As String, ID_TableType As Integer) Handles _Stammdaten.ExecuteSQLStatement
        ' An empty statement does nothing.
        If SQLStatement = "" Then Exit Sub
        ' The prefix test is case-insensitive. "WHERE " is six characters, so Substring(5) keeps
        ' the space and Trim removes it. For example, "where Jahr > 2000" becomes "Jahr > 2000".
        If SQLStatement.ToUpper.StartsWith("WHERE ") Then SQLStatement = SQLStatement.Substring(5).Trim

        ' Only statements for the observation table type are applied; statements for any other
        ' table type are ignored.
        If ID_TableType = clsEnums.eTableTypes.Beobachtungen Then
            ' The filter is set only if the switch to the records module succeeds and the list
            ' exists. FilterText and the SQL filter mode both receive the same trimmed statement.
            If Select_Modul(ShortcutBar.eModule.Datensaetze_Kategorien, Nothing, "") Then
                If _Liste IsNot Nothing Then
                    _Liste.FilterText = SQLStatement
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.SQLStatement, SQLStatement, "", "", False)
                End If
            End If
        End If
    End Sub
    Private Sub _Stammdaten_ShowInArtenbaum(ID_Art As Integer) Handles _Stammdaten.ShowInArtenbaum
        ShowStammdaten(eMasterData.Artenbaum, ID_Art, "")
    End Sub
    Private Sub _Import_ShowMsgBox_Info(Hauptanweisung As String, InfoText As String) Handles _Import.ShowMsgBox_Info
        ' A blank or whitespace-only heading falls back to the default import notice title.
        ZeigeMeldung(If(Hauptanweisung.Trim = "", "Hinweis zum Import", Hauptanweisung), InfoText, TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
    End Sub
    Private Sub _Import_ShowMsgBox_Error(Hauptanweisung As String, ErrorText As String) Handles _Import.ShowMsgBox_Error
        ' Works the same as the info message, but uses its own default title and the warning icon.
        ZeigeMeldung(If(Hauptanweisung.Trim = "", "Fehler beim Import", Hauptanweisung), ErrorText, TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
    End Sub
    Private Sub _Zusatzmodule_AddInTypeChanged() Handles _Zusatzmodule.AddInTypeChanged
        ZusatzmodulAnzeigen()
        RefreshButtons()
    End Sub
    ''' <summary>
    ''' Marks the extension entries in the navigation bar that match the current add-in type.
    ''' Nothing happens when the extensions module is not loaded.
    ''' </summary>
    Private Sub ZusatzmodulAnzeigen()
        If _Zusatzmodule Is Nothing Then Exit Sub
        Dim nTypeIDforMark As eMenuConstants
        ' Maps the add-in type to its popup bar entry. Fischkataster and Fischkataster_Vorkommen
        ' share one entry. Any type not listed, Biber for example, marks the user add-ins entry.
        Select Case _Zusatzmodule.AddInType
            Case eAddInType.EGISORAddins : nTypeIDforMark = eMenuConstants.Shortcuts_PopupBar_EGISORAddins
            Case eAddInType.BatBase : nTypeIDforMark = eMenuConstants.Shortcuts_PopupBar_BatBase
            Case eAddInType.FFHMonitoring : nTypeIDforMark = eMenuConstants.Shortcuts_PopupBar_FFHMonitoring
            Case eAddInType.BirdBase : nTypeIDforMark = eMenuConstants.Shortcuts_PopupBar_BirdBase
            Case eAddInType.WolfMonitoring : nTypeIDforMark = eMenuConstants.Shortcuts_PopupBar_MonitoringWolf
            Case eAddInType.Fischkataster, eAddInType.Fischkataster_Vorkommen : nTypeIDforMark = eMenuConstants.Shortcuts_PopupBar_Fischkataster
            Case eAddInType.WFS : nTypeIDforMark = eMenuConstants.Shortcuts_PopupBar_WFSClient
            Case Else : nTypeIDforMark = eMenuConstants.Shortcuts_PopupBar_UserAddIns
        End Select
        NavBarControlEx.ErweiterungMarkieren(nTypeIDforMark)
        ' The extensions panel's own buttons follow the types they choose.
        Select Case _Zusatzmodule.AddInType
            Case eAddInType.Biber : NavBarControlEx.ErweiterungMarkieren(eMenuConstants.cmdBiber)
            Case eAddInType.Fischkataster : NavBarControlEx.ErweiterungMarkieren(eMenuConstants.cmdFische)
            Case eAddInType.Fischotter : NavBarControlEx.ErweiterungMarkieren(eMenuConstants.cmdFischotter)
            Case eAddInType.Fledermaeuse : NavBarControlEx.ErweiterungMarkieren(eMenuConstants.cmdFledermaeuse)
            Case eAddInType.Gewoelle : NavBarControlEx.ErweiterungMarkieren(eMenuConstants.cmdGewoelle)
            Case eAddInType.Grossvoegel : NavBarControlEx.ErweiterungMarkieren(eMenuConstants.cmdGrossvoegel)
            Case eAddInType.Haselmaeuse : NavBarControlEx.ErweiterungMarkieren(eMenuConstants.cmdHaselmaeuse)
            Case eAddInType.AlleArten : NavBarControlEx.ErweiterungMarkieren(eMenuConstants.cmdAlleArten)
        End Select

        ' The module caption is rewritten only while the extensions page is the one shown.
        If NavBarControlEx.SelectedPage = ShortcutBar.eModule.Erweiterungen Then
            ModulBeschriftungZusatzmodule("")
        End If
    End Sub
    Private Sub _Liste_RunUserCode(Prozedur As String) Handles _Liste.RunUserCode
        ' The user code routines run on the open database; an unknown name runs nothing.
        Try
            ' The name is trimmed and lower-cased, so " DetectForms " selects the same routine as
            ' "detectforms". An unknown name is logged, and any exception from a routine is shown
            ' with the procedure name.
            Select Case Prozedur.Trim.ToLower
                Case "createbeobachtungen"
                    Call New clsUsercode().CreateBeobachtungen(_App)
                Case "detectforms"
                    Call New clsUsercode().DetectForms(_App)
                Case Else
                    _App.AddApplicationLog(cRegistryName, "_Liste_RunUserCode", "Unbekannte Prozedur", Prozedur)
            End Select
        Catch ex As Exception
            ShowErrorMessage(ex, "Prozedur: " & Prozedur)
        End Try
    End Sub
    Private Sub DoQueryDatumsbereich()
        ' The date range dialog is disposed by Using. The list filter is replaced only when the
        ' dialog closes with OK, using the filter mode and text the dialog supplies.
        Using QueryDialog As New NORNERIO.MultiBaseCS.Assistents.DevEx.frmAssiQueryDatumsbereich(Me.Application)
            If QueryDialog.ShowDialog(Me) = DialogResult.OK Then
                _Liste.SetFilter(QueryDialog.FilterModus, QueryDialog.FilterText, "", "", False)
            End If
        End Using
    End Sub
    Private Sub DoQueryArt()
        ' The species search form is created once and kept in the application's object store.
        ' Later calls reuse the same instance.
        If Not _App.Objects.Exists(clsApplication_Objects.eObjects.ART_SEARCH_FORM) Then _App.Objects.AddObject(clsApplication_Objects.eObjects.ART_SEARCH_FORM, New frmSearchArt(_App))
        With CType(_App.Objects.GetObject(clsApplication_Objects.eObjects.ART_SEARCH_FORM), frmSearchArt)
            ' Because the form is reused, its search options are set again on every call before
            ' RefreshForm, so settings left over from an earlier use do not carry over.
            .CanSearchChilds = True
            .MultiSelect = False
            .Root_SystemCode = ""
            .Root_Gruppe = 0
            .Kategorie_Locked = False
            .RefreshForm()

            If .ShowDialog(Me) = DialogResult.OK Then
                ' If the user chose to include child taxa, the filter searches by system code with
                ' children. Otherwise it takes all observations for the selected species.
                If .SearchChilds Then
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.SearchChilds_SystemCode, .Selected_SystemCode, "", "", False)
                Else
                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.AlleBeobachtungenZuArt, .Selected_SystemCode, "", "", False)
                End If
            End If
        End With
    End Sub
    Private Sub DoQueryDetails()
        Using nDialog As New frmEditQuery(_App, clsEnums.eFilterEntity.Fundpunkte)
            With nDialog
                ' The query editor starts on the site filter type with no preset item. On OK, the
                ' query text of the built item becomes the list filter in Query mode.
                .InitForm(clsFilterFields.eFilterType.Fundort, Nothing, "")
                If .ShowDialog(Me) = DialogResult.OK Then
                    Dim nItem As clsQueryBuilderItem = .QueryBuilderItem

                    _Liste.SetFilter(clsBeobachtungenList.eFilterModus.Query, nItem.Query, "", "", False)
                End If
                .Dispose()
            End With
        End Using
    End Sub
End Class
