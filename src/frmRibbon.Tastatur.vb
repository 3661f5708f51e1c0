' Turns key presses on the ribbon form and its embedded browser into actions for the selected
' module, and responds to events raised by the application object. Keys from both sources go to
' KeyDownExt. It handles F1 first, then the shortcuts of the page selected in NavBarControlEx,
' then TryHandleModulShortcut for switching modules, and last a few global commands. The
' application event handlers refresh the status bar, buttons, options and lists, and start the
' reference-list import. The import-search handlers switch modules and filter the target by a
' comma-joined list of formatted import GUIDs.
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.BatBase.DevEx
Imports NORNERIO.MultiBaseCS.Forms.BirdBase.DevEx
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports NORNERIO.MultiBaseCS.UserControls.TabControl
Imports NORNERIO.Standard.Components
Imports DevExpress.Data.Browsing
Imports System.Text

Partial Public Class frmRibbon
  Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Members"

#End Region ' Members

#Region "IsModuleKey"

  ''' <summary>
  ''' Returns True when the key was consumed, so the caller stops processing it. Ctrl+comma opens
  ''' the options in every module. After that, the BatBase and BirdBase branches take Ctrl+B and
  ''' Ctrl+W before the global Select. For example, Ctrl+W on the BatBase page adds a Wiederfund for
  ''' the current Ringnummer instead of switching to the Browser module.
  ''' </summary>
  Private Function TryHandleModulShortcut(KeyData As Keys) As Boolean
    If KeyData = (Keys.Control Or Keys.Oemcomma) Then
      ShowOptionen(clsOptionen.eOptionSection.ViewSettings)
      Return True
    End If

    ' These branches return True even when _BatBase or _BirdBase is Nothing. The ?. operator skips
    ' the whole call, arguments included, so the key is consumed without any action.
    Select Case NavBarControlEx.SelectedPage
      Case eModule.BatBase
        Select Case KeyData
          Case Keys.Control Or Keys.B
            _BatBase?.Beringung_Add()
            Return True
          Case Keys.Control Or Keys.W
            _BatBase?.Wiederfund_Add(_BatBase.Ringnummer, 0, 0)
            Return True
        End Select
      Case eModule.BirdBase
        Select Case KeyData
          Case Keys.Control Or Keys.B
            _BirdBase?.Beringung_Create()
            Return True
          Case Keys.Control Or Keys.W
            _BirdBase?.Wiederfund_Create()
            Return True
        End Select
    End Select

    ' Each Case compares the full KeyData, so extra modifiers such as Ctrl+Shift+E match nothing
    ' and reach Case Else. In the first five cases, pressing the key while that module is already
    ' selected does nothing but still counts as handled. The last four switch even when their
    ' module is already selected.
    Select Case KeyData
      Case Keys.Alt Or Keys.S
        If NavBarControlEx.SelectedPage <> eModule.Suche Then
          StoreAndSelect_Modul(eModule.Suche)
        End If
      Case Keys.Control Or Keys.E
        If NavBarControlEx.SelectedPage <> eModule.EingabeRapidfeuer Then
          StoreAndSelect_Modul(eModule.EingabeRapidfeuer)
        End If
      Case Keys.Control Or Keys.O
        If NavBarControlEx.SelectedPage <> eModule.Uebersicht Then
          StoreAndSelect_Modul(eModule.Uebersicht)
        End If
      Case Keys.Control Or Keys.R
        If NavBarControlEx.SelectedPage <> eModule.Einfuegen Then
          StoreAndSelect_Modul(eModule.Einfuegen)
        End If
      Case Keys.Alt Or Keys.D
        If NavBarControlEx.SelectedPage <> eModule.BilderUndDokumente Then
          StoreAndSelect_Modul(eModule.BilderUndDokumente)
        End If
      Case Keys.Control Or Keys.B
        ' When the BirdBase module is hidden, returning False lets Ctrl+B continue to the global
        ' commands in KeyDownExt. No case there matches it, so the key ends unhandled.
        If Not NavBarControlEx.Get_ModulVisible(eModule.BirdBase) Then Return False
        StoreAndSelect_Modul(eModule.BirdBase)
      Case Keys.Control Or Keys.L
        StoreAndSelect_Modul(eModule.Datensaetze_Kategorien)
      Case Keys.Control Or Keys.M
        StoreAndSelect_Modul(eModule.MapResult)
      Case Keys.Control Or Keys.T
        StoreAndSelect_Modul(eModule.FFHMonitoring)
      Case Keys.Control Or Keys.W
        StoreAndSelect_Modul(eModule.Browser)
      Case Else
        Return False
    End Select

    ' Reached only through a matched case, since Case Else returns False.
    Return True
  End Function

#End Region

#Region "Key_Down"

  ''' <summary>
  ''' When SuchfeldHatFokus is True, every key except F1 is left alone, so typing in the search
  ''' field does not trigger shortcuts.
  ''' </summary>
  Private Sub frmRibbon_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
    If SuchfeldHatFokus() AndAlso e.KeyCode <> Keys.F1 Then Return
    KeyDownExt(e.KeyCode, e.Control, e.KeyData)
  End Sub

  ''' <summary>
  ''' F6 without Ctrl or Alt moves focus out of the browser, and Shift+F6 passes False to reverse
  ''' the direction. Setting Handled keeps the browser from acting on F6 too. Every other key
  ''' follows the same path as form keys, but without the search-field check.
  ''' </summary>
  Private Sub _Browser_KeyDown(sender As Object, e As KeyEventArgs) Handles _Browser.KeyDown
    If e.KeyCode = Keys.F6 AndAlso Not e.Control AndAlso Not e.Alt Then
      e.Handled = True
      Browser_FokusWeitergeben(Not e.Shift)
    Else
      KeyDownExt(e.KeyCode, e.Control, e.KeyData)
    End If
  End Sub

  ''' <summary>
  ''' The order matters because each matching block returns. F1 opens help in every module. Then
  ''' come the blocks for the selected page, then TryHandleModulShortcut, then the global commands.
  ''' The module blocks test KeyCode plus the Control flag, so Ctrl+Shift+3 still counts as Ctrl+3.
  ''' The BirdBase F-key cases test KeyData and so fire only when no modifier is held.
  ''' </summary>
  Private Sub KeyDownExt(KeyCode As Keys, Control As Boolean, KeyData As Keys)
    If KeyCode = Keys.F1 Then
      _App?.System.ShowHelp(_HelpContext)
      Return
    End If

    ' In EingabeRapidfeuer, Ctrl+1 to Ctrl+7 call Eingabe_New with that digit. PageDown and PageUp
    ' jump to the last or first record whatever modifiers are held. They pass the view setting
    ' that decides whether add-in data is excluded.
    If NavBarControlEx.SelectedPage = eModule.EingabeRapidfeuer Then
      If Control = True Then
        Select Case KeyCode
          Case Keys.D1 : Eingabe_New(1) : Return
          Case Keys.D2 : Eingabe_New(2) : Return
          Case Keys.D3 : Eingabe_New(3) : Return
          Case Keys.D4 : Eingabe_New(4) : Return
          Case Keys.D5 : Eingabe_New(5) : Return
          Case Keys.D6 : Eingabe_New(6) : Return
          Case Keys.D7 : Eingabe_New(7) : Return
        End Select
      End If
      Select Case KeyCode
        Case Keys.PageDown
          _Eingabe?.Navigate(clsEnums.eNavigation.Last, Optionen.ViewSettings.IsExcludeAddInData)
          Return
        Case Keys.PageUp
          _Eingabe?.Navigate(clsEnums.eNavigation.First, Optionen.ViewSettings.IsExcludeAddInData)
          Return
      End Select
    End If

    ' The group view takes the same Ctrl+digit keys, and Ctrl+8 calls Eingabe_New(0). This page
    ' has no paging keys.
    If NavBarControlEx.SelectedPage = eModule.Gruppenansicht Then
      If Control = True Then
        Select Case KeyCode
          Case Keys.D1 : Eingabe_New(1) : Return
          Case Keys.D2 : Eingabe_New(2) : Return
          Case Keys.D3 : Eingabe_New(3) : Return
          Case Keys.D4 : Eingabe_New(4) : Return
          Case Keys.D5 : Eingabe_New(5) : Return
          Case Keys.D6 : Eingabe_New(6) : Return
          Case Keys.D7 : Eingabe_New(7) : Return
          Case Keys.D8 : Eingabe_New(0) : Return
        End Select
      End If
    End If

    ' Ctrl+W returns here only when _BatBase exists. Otherwise it falls through to
    ' TryHandleModulShortcut, whose BatBase branch consumes it as a no-op.
    If NavBarControlEx.SelectedPage = eModule.BatBase Then
      If Control = True Then
        Select Case KeyCode
          Case Keys.B : _BatBase?.Beringung_Add() : Return
          Case Keys.W
            If _BatBase IsNot Nothing Then
              _BatBase.Wiederfund_Add(_BatBase.Ringnummer, 0, 0)
              Return
            End If
        End Select
      End If
      Select Case KeyCode
        Case Keys.PageDown : _BatBase?.Navigate(clsEnums.eNavigation.Last) : Return
        Case Keys.PageUp : _BatBase?.Navigate(clsEnums.eNavigation.First) : Return
      End Select
    End If

    If NavBarControlEx.SelectedPage = eModule.BirdBase Then
      If Control = True Then
        Select Case KeyCode
          Case Keys.B : _BirdBase?.Beringung_Create() : Return
          Case Keys.W : _BirdBase?.Wiederfund_Create() : Return
        End Select
      End If

      ' F7 and F8 call the same Create methods as F3 and F4 but pass False.
      Select Case KeyData
        Case Keys.F3 : _BirdBase?.Beringung_Create() : Return
        Case Keys.F4 : _BirdBase?.Wiederfund_Create() : Return
        Case Keys.F7 : _BirdBase?.Beringung_Create(False) : Return
        Case Keys.F8 : _BirdBase?.Wiederfund_Create(False) : Return
      End Select
    End If
    If NavBarControlEx.SelectedPage = eModule.FFHMonitoring AndAlso Control Then
      Select Case KeyCode
        Case Keys.F
          ArtensucheReferenz()
          Return
      End Select
    End If

    ' Every key not consumed by a module block gets its chance at module switching here, before
    ' the global commands below.
    If TryHandleModulShortcut(KeyData) Then Return

    ' None of these keys appear in TryHandleModulShortcut, so they always reach this Select. A key
    ' that matches nothing here stays unhandled.
    Select Case KeyData
      Case Keys.Control Or Keys.H : ShowStammdaten(clsEnums.eMasterData.Suchfelder)
      Case Keys.Control Or Keys.K
        ShowPointInMap()
      Case Keys.Control Or Keys.G
        Dim GUIDGroup As String = ""
        ' The selected GUID_Group is read while the record list is still the active page. It must
        ' be captured before StoreAndSelect_Modul changes the page.
        If NavBarControlEx.SelectedPage = eModule.Datensaetze_Kategorien Then If _Liste IsNot Nothing Then GUIDGroup = _Liste.SelectedValues("GUID_Group").ToString
        ' When the switch to the group view fails, no group is assigned. An empty GUIDGroup leaves
        ' the group view's current group unchanged.
        If Not StoreAndSelect_Modul(eModule.Gruppenansicht) Then Return
        If GUIDGroup <> "" And _Gruppe IsNot Nothing Then
          _Gruppe.GUID_Group = GUIDGroup
        End If
      Case Keys.Alt Or Keys.A : ExportData(clsEnums.eExportTypes.Sorter)
      Case Keys.Alt Or Keys.L : ExportData(clsEnums.eExportTypes.FTP_Insectis)
    End Select

  End Sub

#End Region ' Key_Down

#Region "App_-Ereignisse"

  ''' <summary>
  ''' Options are reset and re-applied before the list refresh, so the refreshed list reflects the
  ''' newly applied configuration.
  ''' </summary>
  Private Sub _App_ApplicationConfigApplied() Handles _App.ApplicationConfigApplied
    ResetOptionen()
    SetOptionenToApplication(False)

    _Liste?.RefreshList()
  End Sub

  Private Sub _App_BundeslandChanged() Handles _App.BundeslandChanged
    RefreshStatusBar("")
    CreateUserMapsMenu()
  End Sub

  Private Sub _App_BusyChanged() Handles _App.BusyChanged
    ' The refresh runs only when the busy state ends, not when it begins.
    If _App.IsBusy Then Return

    RefreshStatusBar("")
    RefreshButtons()
  End Sub

  Private Sub _App_UserChanged() Handles _App.UserChanged
    RefreshStatusBar("")
    RefreshButtons()
  End Sub

  Private Sub _App_DataBaseChanged() Handles _App.DataBaseChanged
    NavBarControlEx.CheckButtons()
    RefreshStatusBar("")
    RefreshButtons()
  End Sub

  Private Sub _App_DataBaseUpdated() Handles _App.DataBaseUpdated
    ' An automatic, hidden reference import runs after a database update, except for empty
    ' databases and either SQLite mode.
    If _App.Database.IsEmptyDataBase Then Return

    Select Case _App.Database.DBMS
      Case Enums.eDBMS.SQLite_Server, Enums.eDBMS.SQLite_Client
        Return
    End Select

    ImportReferenzData(True)
  End Sub

  Private Sub _App_DataMaintenanceDone() Handles _App.DataMaintenanceDone
    RefreshLastDataBases()
  End Sub

  Private Sub _App_ImportDone() Handles _App.ImportDone
    If _FFHMonitoring IsNot Nothing Then _FFHMonitoring.RefreshCombos()
  End Sub

  Private Sub _App_ImportStarted() Handles _App.ImportStarted
    ' Only these four pages are replaced by Statistiken when an import starts; every other page
    ' stays selected.
    Select Case NavBarControlEx.SelectedPage
      Case eModule.EingabeRapidfeuer : StoreAndSelect_Modul(eModule.Statistiken)
      Case eModule.Gruppenansicht : StoreAndSelect_Modul(eModule.Statistiken)
      Case eModule.Barchart : StoreAndSelect_Modul(eModule.Statistiken)
      Case eModule.MapResult : StoreAndSelect_Modul(eModule.Statistiken)
    End Select
  End Sub

  Private Sub _App_HideSplash() Handles _App.HideSplash
    SplashSetVisible(False)
  End Sub

  Private Sub _App_ShowLicenseMessage(Message As String) Handles _App.ShowLicenseMessage
    _App.ShowTaskDialog(Me, _App.Version.AppTypeTextWithVersion, "Meldung aus der Lizenzverwaltung", Microsoft.Samples.TaskDialogIcon.Warning, Message, Microsoft.Samples.TaskDialogCommonButtons.Ok, , 250)

  End Sub

  Private Sub _App_DoCloseApplication() Handles _App.DoCloseApplication
    Close()
  End Sub

  ''' <summary>
  ''' End stops the process at once without closing the form. DoCloseApplication, by contrast, goes
  ''' through Close and the normal closing handlers.
  ''' </summary>
  Private Sub _App_DoEnd() Handles _App.DoEnd
    End
  End Sub

  ''' <summary>
  ''' Access and both SQLite modes skip the rights check; every other DBMS needs the
  ''' Import_Referenzlisten right. If the local reference file is invalid, one update attempt is
  ''' made, and the import stops silently when it is still invalid. The import itself runs through a
  ''' separate clsApplication connected to the given connection string, with database checks off,
  ''' not through _App's database.
  ''' </summary>
  Private Sub _App_ImportReferenzData(ConnectionString As String) Handles _App.ImportReferenzData
    Dim ErrorMsg As String = ""

    Select Case _App.Database.DBMS
      Case Enums.eDBMS.Access, Enums.eDBMS.SQLite_Server, Enums.eDBMS.SQLite_Client
      Case Else
        If Not _App.User.HasRights(clsEnums.eUserRights.Import_Referenzlisten, , , "") Then
          ZeigeMeldung("Keine Berechtigung", "Sie besitzen keine Berechtigung, Referenzlisten zu importieren.", Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
          Return
        End If
    End Select

    If Not _App.System.LocalRefXFileValid Then _App.NetObjects.Referenz.UpdateLocalRefXFile()
    If Not _App.System.LocalRefXFileValid Then Return

    Dim Application As New clsApplication
    Try
      Application.Database.DoDataBaseChecks = False
      Application.Database.ConnectDataBaseConnectionString(ConnectionString, ErrorMsg, False, False, False)
      ' ConnectDataBaseConnectionString reports failure through ErrorMsg. Text that is empty or
      ' only whitespace counts as a successful connection.
      If ErrorMsg.Trim <> "" Then
        ZeigeMeldung("Keine Verbindung zur Datenbank", ErrorMsg, Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
        Return
      End If

      With New NORNERIO.MultiBaseCS.Interfaces.clsImport_MBRef_Referenzlistenupdate(Application)
        .FileName = _App.System.LocalRefXFileName
        .ShowProgress = True
        .UseTruncateTable = True
        .StartImport()
      End With

    Finally
      ' The Finally block runs on the early Return above too, so the temporary connection and
      ' application are always released.
      Application.Database.DisposeConnection()
      Application.Dispose()
    End Try
  End Sub

  ''' <summary>
  ''' HasUpdates decides the path. A positive count runs the update, 0 means nothing is new, -1
  ''' shows the internet and proxy message, and anything below -1 shows the error message. With
  ''' DoHidden, every message is suppressed. Any exception is rethrown wrapped with a German
  ''' message. The Finally block resets the cursor, closes the wait bar and calls BusyEnd with the
  ''' same key as BusyStart.
  ''' </summary>
  Public Sub ImportReferenzData(DoHidden As Boolean)
    Try
      Cursor.Current = Cursors.WaitCursor
      _App.BusyStart("ImportReferenzData")

      Dim UpdateRecordsAvailable As Integer = _App.NetObjects.Referenz.HasUpdates(_App.NetObjects.Referenz.UpdateData)

      ' The time of the check is stored as DateTime ticks before any result is evaluated. It is
      ' therefore recorded even when nothing is updated or the check fails.
      _App.Database.Parameter.SetParameter(clsEnums.eParameter.LastImportReferenzListen, CStr(Now.Ticks))

      ' A visible call with no updates still runs DoCheckData with progress, and a False result
      ' ends the method before any message is shown.
      If Not DoHidden AndAlso UpdateRecordsAvailable = 0 Then
        _App.NetObjects.Referenz.ShowProgress = True
        If Not _App.NetObjects.Referenz.DoCheckData() Then
          Cursor.Current = Cursors.Default
          Return
        End If
      End If

      Cursor.Current = Cursors.Default

      Select Case UpdateRecordsAvailable
        Case 0
          If Not DoHidden Then ZeigeMeldung("Referenzlisten sind aktuell", "Es sind keine aktualisierten Referenzlisten verfügbar.", Microsoft.Samples.TaskDialogIcon.Information, Microsoft.Samples.TaskDialogCommonButtons.Ok)
          Return
        Case -1
          If Not DoHidden Then ZeigeMeldung("Referenzlisten konnten nicht geprüft werden", "Die Prüfung auf aktualisierte Referenzlisten konnte nicht durchgeführt werden." & vbCrLf & vbCrLf & "Für die Prüfung muss eine Internetverbindung vorhanden sein." & vbCrLf & vbCrLf & "Bitte prüfen Sie ggf. Ihre Proxyeinstellungen.", Microsoft.Samples.TaskDialogIcon.Information, Microsoft.Samples.TaskDialogCommonButtons.Ok)
          Return
        Case Is < -1
          If Not DoHidden Then ZeigeMeldung("Referenzlisten konnten nicht geprüft werden", "Die Prüfung auf aktualisierte Referenzlisten konnte nicht durchgeführt werden." & vbCrLf & vbCrLf & "Bei der Prüfung ist ein Fehler aufgetreten.", Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
          Return
      End Select

      ' The splash is hidden while the update shows its own progress and is shown again on both
      ' paths: after a failed update and after a successful run.
      SplashSetVisible(False)

      _App.NetObjects.Referenz.ShowProgress = True
      Dim Result As Boolean = _App.NetObjects.Referenz.DoUpdateData("", False)
      If Not Result Then
        SplashSetVisible(True)
        Return
      End If

      _App.NetObjects.Referenz.DoCheckData()

      _App.Database.Parameter.HasReferences = True

      ' The maintenance date is stored as text in day.month.year form, for example "05.03.2024".
      _App.Database.Parameter.SetParameter(clsEnums.eParameter.LastWartungDataBase, Now.ToString("dd.MM.yyyy"))

      ShowWaitBar("Datenpflege wird durchgeführt... Bitte warten...")
      With New clsDataMaintenance(_App)
        .Eigentuemer = Me
        .DoWorkAfterReferenzUpdate()
      End With

      CloseWaitBar()

      ' After the maintenance run, the cached combo datasets, reference-list item caches and
      ' family lookup are reset so they reload the updated reference data.
      _App.NetObjects.ComboBoxDatasets.Refresh(clsComboBoxDatasets.eComboDatasetTyp.Alle)
      _App.NetObjects.InvalidRefListItems.Refresh()
      _App.NetObjects.DescriptionRefListItems.Refresh()

      _App.NetObjects.Functions.GetFamily_Reset()

      SplashSetVisible(True)

    Catch ex As Exception
      Throw New Exception("Die MultiBaseCS Referenzlisten konnten nicht erfolgreich aktualisiert werden.", ex)
    Finally
      Cursor.Current = Cursors.Default
      CloseWaitBar()
      _App.BusyEnd("ImportReferenzData")
    End Try

  End Sub

#End Region ' App_-Ereignisse

#Region "Abfragegenerator"

  Private Sub _Abfragegenerator_Geaendert(sender As Object, e As EventArgs) Handles _Abfragegenerator.Geaendert
    ' Header, buttons and status bar are only updated while the query builder page is the one
    ' shown.
    If NavBarControlEx.SelectedPage <> eModule.Abfragegenerator Then Return

    AbfragegeneratorBeschriftung()
    RefreshButtons()
    RefreshStatusBar("")
  End Sub

  Private Sub _Abfragegenerator_GespeicherteGeaendert(sender As Object, e As EventArgs) Handles _Abfragegenerator.GespeicherteGeaendert
    ' TryCast yields Nothing when the module control is not a NavBarAbfragegenerator, and ?. then
    ' skips the refresh.
    Dim Modul As NavBarAbfragegenerator = TryCast(NavBarControlEx.GetModuleControl(eModule.Abfragegenerator), NavBarAbfragegenerator)
    Modul?.Aktualisieren()
  End Sub
  ''' <summary>
  ''' Builds the header as the module name alone when there is no generator or its Titel is empty.
  ''' Otherwise it uses "module name: Titel", for example "Abfragegenerator: Arten 2020" for the
  ''' Titel "Arten 2020".
  ''' </summary>
  Private Sub AbfragegeneratorBeschriftung()
    If _Abfragegenerator Is Nothing OrElse _Abfragegenerator.Titel = "" Then
      HeaderText = NavBarControlEx.Get_ModulName(eModule.Abfragegenerator)
    Else
      HeaderText = NavBarControlEx.Get_ModulName(eModule.Abfragegenerator) & ": " & _Abfragegenerator.Titel
    End If
  End Sub

#End Region ' Abfragegenerator

#Region "Importe Suche"

  ''' <summary>
  ''' Each import-search handler sets the wait cursor and calls DoEvents so the cursor is drawn
  ''' before the module switch. It then selects the record list, joins the formatted GUIDs and
  ''' applies the matching filter mode before restoring the cursor. An empty GUID list still
  ''' switches modules and passes an empty string to SetFilter.
  ''' </summary>
  Private Sub _Importe_SearchBeobachtungenWithKorrekturElemente(GUIDs_Import As List(Of String)) Handles _Importe.SearchBeobachtungenWithKorrekturElemente
    Dim GUIDs As New StringBuilder
    Cursor = Cursors.WaitCursor
    UseWaitCursor = True
    System.Windows.Forms.Application.DoEvents()
    Select_Modul(eModule.Datensaetze_Kategorien, Nothing, "")
    For Each GUID As String In GUIDs_Import
      ' A comma goes in only before the second and later GUIDs, so three GUIDs give "g1,g2,g3"
      ' with no leading or trailing comma.
      If GUIDs.Length > 0 Then GUIDs.Append(",")
      GUIDs.Append(clsGlobalFunctions.FormatGUID(GUID, _App.Database.OLEDBConnection, ",", True))
    Next
    If _Liste IsNot Nothing Then
      _Liste.IsShowSQLFilter = True
      _Liste.SetFilter(clsBeobachtungenList.eFilterModus.ImportsWithKorrekturElementeSuche, GUIDs.ToString, "", "", False)
    End If
    Cursor = Cursors.Default
    UseWaitCursor = False
    System.Windows.Forms.Application.DoEvents()
  End Sub

  ''' <summary>
  ''' Same sequence as above, with the filter mode for correction-information searches.
  ''' </summary>
  Private Sub _Importe_SearchBeobachtungenWithKorrekturInformationen(GUIDs_Import As List(Of String)) Handles _Importe.SearchBeobachtungenWithKorrekturInformationen
    Dim GUIDs As New StringBuilder
    Cursor = Cursors.WaitCursor
    UseWaitCursor = True
    System.Windows.Forms.Application.DoEvents()
    Select_Modul(eModule.Datensaetze_Kategorien, Nothing, "")
    For Each GUID As String In GUIDs_Import
      If GUIDs.Length > 0 Then GUIDs.Append(",")
      GUIDs.Append(clsGlobalFunctions.FormatGUID(GUID, _App.Database.OLEDBConnection, ",", True))
    Next
    If _Liste IsNot Nothing Then
      _Liste.IsShowSQLFilter = True
      _Liste.SetFilter(clsBeobachtungenList.eFilterModus.ImportsWithKorrekturInformationsSuche, GUIDs.ToString, "", "", False)
    End If
    Cursor = Cursors.Default
    UseWaitCursor = False
    System.Windows.Forms.Application.DoEvents()
  End Sub

  ''' <summary>
  ''' Same sequence, filtering the list by the ring numbers of the given imports.
  ''' </summary>
  Private Sub _Importe_SearchBeobachtungenRingnummern(GUIDs_Import As List(Of String)) Handles _Importe.SearchBeobachtungenRingnummern
    Dim GUIDs As New StringBuilder
    Cursor = Cursors.WaitCursor
    UseWaitCursor = True
    System.Windows.Forms.Application.DoEvents()
    Select_Modul(eModule.Datensaetze_Kategorien, Nothing, "")
    For Each GUID As String In GUIDs_Import
      If GUIDs.Length > 0 Then GUIDs.Append(",")
      GUIDs.Append(clsGlobalFunctions.FormatGUID(GUID, _App.Database.OLEDBConnection, ",", True))
    Next
    If _Liste IsNot Nothing Then
      _Liste.IsShowSQLFilter = True
      _Liste.SetFilter(clsBeobachtungenList.eFilterModus.ImportsRingnummern, GUIDs.ToString, "", "", False)
    End If
    Cursor = Cursors.Default
    UseWaitCursor = False
    System.Windows.Forms.Application.DoEvents()
  End Sub

  ''' <summary>
  ''' Same sequence, with the plain import search-key filter mode.
  ''' </summary>
  Private Sub _Importe_SearchBeobachtungen(GUIDs_Import As List(Of String)) Handles _Importe.SearchBeobachtungen
    Dim GUIDs As New StringBuilder
    Cursor = Cursors.WaitCursor
    UseWaitCursor = True
    System.Windows.Forms.Application.DoEvents()
    Select_Modul(eModule.Datensaetze_Kategorien, Nothing, "")
    For Each GUID As String In GUIDs_Import
      If GUIDs.Length > 0 Then GUIDs.Append(",")
      GUIDs.Append(clsGlobalFunctions.FormatGUID(GUID, _App.Database.OLEDBConnection, ",", True))
    Next
    If _Liste IsNot Nothing Then
      _Liste.IsShowSQLFilter = True
      _Liste.SetFilter(clsBeobachtungenList.eFilterModus.ImportsSearchKey, GUIDs.ToString, "", "", False)
    End If
    Cursor = Cursors.Default
    UseWaitCursor = False
    System.Windows.Forms.Application.DoEvents()
  End Sub

  Private Sub _Importe_SearchFiles(GUIDs_Import As List(Of String)) Handles _Importe.SearchFiles
    Dim GUIDs As New StringBuilder
    ' Unlike the other handlers, an empty list returns before any cursor change or module switch,
    ' so no empty "IN ()" filter is ever built.
    If GUIDs_Import.Count = 0 Then Return
    Cursor = Cursors.WaitCursor
    UseWaitCursor = True
    System.Windows.Forms.Application.DoEvents()
    Select_Modul(eModule.BilderUndDokumente, Nothing, "")
    For Each GUID As String In GUIDs_Import
      If GUIDs.Length > 0 Then GUIDs.Append(",")
      GUIDs.Append(clsGlobalFunctions.FormatGUID(GUID, _App.Database.OLEDBConnection, ",", True))
    Next
    If _FileManager IsNot Nothing Then
      ' The joined GUIDs go straight into an IN expression, for example "GUID_Import IN (g1,g2)".
      ' Each entry is formatted by FormatGUID using the database's OLE DB connection. "Filter nach
      ' Import" is the caption passed with the filter.
      _FileManager.SetFilter("GUID_Import IN (" & GUIDs.ToString & ")", "Filter nach Import")
    End If
    Cursor = Cursors.Default
    UseWaitCursor = False
    System.Windows.Forms.Application.DoEvents()
  End Sub


#End Region

End Class
