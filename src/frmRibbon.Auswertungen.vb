' Hosts the form's error dialog, the embedded WebView2 browser and the commands that start
' analyses in the Auswertungen module. Browser events feed the status bar and a URL history combo.
' Setting that combo's value raises EditValueChanged, which navigates only when the value differs
' from the current Source, so recording history does not reload the page. With
' IsNoBrowserConnection set, web navigation is blocked and the browser is sent to a local page.
' Analysis commands prepare the modules with Init_Modul, let the module's assistant choose the
' data source, collect GUIDs from _Liste, run the analysis, then put the result title into the
' module caption and HeaderText.
Option Explicit On
Option Strict On
Imports System.IO
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Controls.DevEx
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.UserControls
Imports DevExpress.XtraEditors.Repository
Imports Microsoft.Samples
Imports MultiBaseCS.DevEx

Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Resets the progress service first. In an unattended test run the error goes to
    ''' _App.ShowErrorMessage with True. Otherwise the method builds a task dialog from the whole
    ''' InnerException chain and then writes an error-log entry.
    ''' </summary>
    Private Sub ShowErrorMessage(ByRef exc As Exception, Optional ByVal sDebugInfo As String = "")
        ProgressService.Reset()
        If _App IsNot Nothing AndAlso _App.TestLaufUnbeaufsichtigt Then
            _App.ShowErrorMessage(exc, sDebugInfo, True)
        Else
            ' With no _App in an unattended start, nothing is shown or logged.
            If _App Is Nothing AndAlso IstUnbeaufsichtigterStart Then Exit Sub
            Try
                Dim oStackFrame As New StackTrace
                ' Frame 1 is the caller of ShowErrorMessage, so the logged class and method name
                ' that caller, not this handler.
                Dim sProcName As String = oStackFrame.GetFrame(1).GetMethod().Name
                Dim sClassName As String = oStackFrame.GetFrame(1).GetMethod().ReflectedType.FullName
                Dim sCallStack As New Text.StringBuilder
                Dim sInnerStack As New Text.StringBuilder
                Dim sCallList As New Text.StringBuilder
                Dim exc2 As Exception
                exc2 = exc
                sCallList.Append(If(exc.StackTrace, ""))
                ' Walks the InnerException chain down to the innermost exception. Each stack trace
                ' is inserted at the front, so for exc → A → B the call list ends as B, A, exc.
                Do
                    If exc2?.InnerException IsNot Nothing Then
                        ' This is a substring test, so an inner message already contained in the
                        ' collected text is skipped as well as an exact repeat.
                        If Not sInnerStack.ToString.Contains(exc2.InnerException.Message) Then
                            If sInnerStack.Length > 0 Then sInnerStack.Append(vbNewLine)
                            sInnerStack.Append(_App.NetObjects.Access.TranslateOracleError(exc2.InnerException.Message))
                        End If
                        If sCallList.Length > 0 Then sCallList.Insert(0, vbNewLine)
                        sCallList.Insert(0, If(exc2.InnerException.StackTrace, ""))
                        exc2 = exc2.InnerException
                    Else
                        Exit Do
                    End If
                Loop
                ' Builds the dialog content from up to three sections: inner messages, the
                ' sDebugInfo argument and a "DebugInfo" entry in exc.Data. Each section appears
                ' only when it is non-blank, and sections are separated by a blank line.
                If sInnerStack.Length > 0 Then
                    sCallStack.Append("CallStack:" & vbNewLine & sInnerStack.ToString)
                End If
                If Not sDebugInfo.Trim = "" Then
                    If sCallStack.Length > 0 Then sCallStack.Append(vbNewLine & vbNewLine)
                    sCallStack.Append("DebugInfo:" & vbNewLine & sDebugInfo.Trim)
                End If
                If exc.Data.Contains("DebugInfo") AndAlso
                    Not exc.Data("DebugInfo").ToString.Trim = "" Then
                    If sCallStack.Length > 0 Then sCallStack.Append(vbNewLine & vbNewLine)
                    sCallStack.Append("DebugInfo:" & vbNewLine & exc.Data("DebugInfo").ToString.Trim)
                End If
                Dim sCallList2 As String = ""
                If sCallList.Length > 0 Then sCallList2 = "Aufrufliste: " & vbNewLine & sCallList.ToString
                ' Clears the wait cursor and pumps pending messages, then closes the splash, wait
                ' bar and progress bar before the dialog is shown.
                UseWaitCursor = False
                Cursor = Cursors.Default
                System.Windows.Forms.Application.DoEvents()
                SplashClose()
                CloseWaitBar()
                CloseProgressBar()
                _App.ShowTaskDialog(Me, _App.Version.AppTypeTextWithVersion, exc.Message, TaskDialogIcon.Warning, sCallStack.ToString, TaskDialogCommonButtons.Ok, sCallList2, 335, "Falls Sie den Fehler nicht selber eingrenzen können, geben Sie bitte diese Informationen an den Anwender-Support weiter.", TaskDialogIcon.Information)
                ' The log entry receives only the sDebugInfo argument, not the exc.Data debug text
                ' that the dialog shows.
                If _App IsNot Nothing Then _App.AddErrorLog(exc.Message, sClassName, sProcName,
                                                            sInnerStack.ToString, sCallList.ToString, sDebugInfo, 0, False)
            Catch exc3 As Exception
                Try
                    Diagnostics.Trace.WriteLine(exc.ToString & vbNewLine & exc3.ToString)
                    MessageBox.Show(exc.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Catch
                End Try
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Navigation bar links use the same Browser_Navigate path as the URL combo.
    ''' </summary>
    Private Sub NavBarControlEx_NavigateURL(ByVal sURL As String) Handles NavBarControlEx.NavigateURL
        Browser_Navigate(sURL)
    End Sub

    ''' <summary>
    ''' Does nothing unless initialization succeeded and CoreWebView2 exists. It turns off the
    ''' browser's status bar, dev tools and accelerator keys. If setting the accelerator keys fails,
    ''' the error is ignored and the rest of the setup still runs.
    ''' </summary>
    Private Sub Browser_CoreWebView2InitializationCompleted(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2InitializationCompletedEventArgs)
        If e.IsSuccess AndAlso _Browser?.CoreWebView2 IsNot Nothing Then
            _Browser.CoreWebView2.Settings.IsStatusBarEnabled = False
            _Browser.CoreWebView2.Settings.AreDevToolsEnabled = False
            Try
                _Browser.CoreWebView2.Settings.AreBrowserAcceleratorKeysEnabled = False
            Catch exc As Exception
            End Try
            AddHandler _Browser.CoreWebView2.StatusBarTextChanged, AddressOf Browser_StatusBarTextChanged
            AddHandler _Browser.CoreWebView2.NewWindowRequested, AddressOf Browser_NewWindowRequested
            ' The controller is read by reflection from the WinForms control's non-public field.
            ' If the field is missing or holds another type, oController is Nothing and focus
            ' hand-off is not hooked.
            Dim fi = GetType(Microsoft.Web.WebView2.WinForms.WebView2).GetField("_coreWebView2Controller",
                Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            Dim oController = TryCast(fi?.GetValue(_Browser),
                Microsoft.Web.WebView2.Core.CoreWebView2Controller)
            If oController IsNot Nothing Then
                AddHandler oController.MoveFocusRequested, AddressOf Browser_MoveFocusRequested
            End If
        End If
    End Sub

    ''' <summary>
    ''' Programmatic focus moves are left to WebView2. Tab moves out of the page (Next or Previous)
    ''' are marked handled and passed on to a form control.
    ''' </summary>
    Private Sub Browser_MoveFocusRequested(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2MoveFocusRequestedEventArgs)
        If e.Reason = Microsoft.Web.WebView2.Core.CoreWebView2MoveFocusReason.Programmatic Then Exit Sub
        e.Handled = True
        Browser_FokusWeitergeben(e.Reason = Microsoft.Web.WebView2.Core.CoreWebView2MoveFocusReason.Next)
    End Sub

    ''' <summary>
    ''' BeginInvoke runs the focus change after the WebView2 event has returned. _Browser is checked
    ''' again because it may have been cleared by then.
    ''' </summary>
    Private Sub Browser_FokusWeitergeben(ByVal bVorwaerts As Boolean)
        BeginInvoke(Sub()
                        If _Browser Is Nothing Then Exit Sub
                        Dim oZiel = Browser_FokusZiel(Me, Nothing, bVorwaerts)
                        oZiel?.Focus()
                    End Sub)
    End Sub

    ''' <summary>
    ''' Searches oContainer in tab order and returns the first control that is selectable, is a tab
    ''' stop and does not contain the browser. The search descends into child containers first. It
    ''' returns Nothing at the end of the order or on reaching the browser. Because oStart is
    ''' Nothing here, the search begins at the first control (forward) or the last control
    ''' (backward), not next to the browser.
    ''' </summary>
    Private Function Browser_FokusZiel(ByVal oContainer As Control, ByVal oStart As Control, ByVal bVorwaerts As Boolean) As Control
        Dim oZiel As Control

        oZiel = oStart
        Do
            oZiel = oContainer.GetNextControl(oZiel, bVorwaerts)
            If oZiel Is Nothing OrElse oZiel Is _Browser Then Return Nothing
            ' For a container holding the browser, the nested search stops at the browser and
            ' returns Nothing. The outer loop then moves on to that container's next sibling.
            If oZiel.Contains(_Browser) OrElse oZiel.HasChildren Then
                Dim oZiel2 = Browser_FokusZiel(oZiel, Nothing, bVorwaerts)
                If oZiel2 IsNot Nothing Then Return oZiel2
            End If
            If Not oZiel.Contains(_Browser) AndAlso
                oZiel.CanSelect AndAlso oZiel.TabStop Then Return oZiel
        Loop
    End Function
    ''' <summary>
    ''' Copies the page's status text to the form status bar.
    ''' </summary>
    Private Sub Browser_StatusBarTextChanged(ByVal sender As Object, ByVal e As Object)
        RefreshStatusBar(_Browser.CoreWebView2.StatusBarText)
    End Sub

    Private Sub NavBarControlEx_RefreshStatusBar(ByVal sStatusText As String) Handles NavBarControlEx.RefreshStatusBar
        RefreshStatusBar(sStatusText)
    End Sub

    ''' <summary>
    ''' Records the finished URL in the history combo, clears the status text and updates the
    ''' buttons.
    ''' </summary>
    Private Sub _Browser_NavigationCompleted(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationCompletedEventArgs) Handles _Browser.NavigationCompleted
        If _Browser.Source IsNot Nothing Then
            Browser_URLCombo_AddHistory(_Browser.Source.AbsoluteUri)
        End If
        RefreshStatusBar("")
        RefreshButtons()
    End Sub

    Private Sub _Explorer_NavigationGeaendert(sender As Object, e As EventArgs) Handles _Explorer.NavigationGeaendert
        RefreshButtons()
    End Sub

    ''' <summary>
    ''' When browsing is disabled, an http or https navigation is cancelled and the browser is
    ''' redirected to NoWebConnection.html in the startup folder after the event returns. That local
    ''' file URI is not a web address, so the redirect passes this check.
    ''' </summary>
    Private Sub _Browser_NavigationStarting(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2NavigationStartingEventArgs) Handles _Browser.NavigationStarting
        If Optionen.AdminSettings.IsNoBrowserConnection AndAlso
            IstWebadresse(e.Uri) Then
            e.Cancel = True
            BeginInvoke(Sub()
                            If _Browser IsNot Nothing Then
                                _Browser.Source = New Uri(NoWebConnectionSeite())
                            End If
                        End Sub)
        Else
            RefreshStatusBar("")
        End If
    End Sub

    ''' <summary>
    ''' Marking the request handled stops a popup for web addresses. Other URIs keep default
    ''' handling.
    ''' </summary>
    Private Sub Browser_NewWindowRequested(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2NewWindowRequestedEventArgs)
        If Optionen.AdminSettings.IsNoBrowserConnection AndAlso
            IstWebadresse(e.Uri) Then
            e.Handled = True
        End If
    End Sub

    Private Shared Function IstWebadresse(ByVal sUri As String) As Boolean
        If String.IsNullOrWhiteSpace(sUri) Then Return False
        Dim sUriLower = sUri.Trim.ToLowerInvariant
        Return sUriLower.StartsWith("http://") OrElse
            sUriLower.StartsWith("https://")
    End Function

    Private Shared Function NoWebConnectionSeite() As String
        Return Path.Combine(System.Windows.Forms.Application.StartupPath, "NoWebConnection.html")
    End Function

    Private Sub _Browser_WebMessageReceived(sender As Object, e As Microsoft.Web.WebView2.Core.CoreWebView2WebMessageReceivedEventArgs) Handles _Browser.WebMessageReceived
        RefreshStatusBar("")
    End Sub

    ''' <summary>
    ''' Duplicates are detected by exact text comparison with the existing items. The list is capped
    ''' at 20 entries by dropping the oldest item at index 0. Setting EditValue afterwards selects
    ''' the URL without a second navigation, because EditValueChanged ignores the URL already shown.
    ''' </summary>
    Private Sub Browser_URLCombo_AddHistory(ByVal sURL As String)
        If _MainRibbon?.Browser_URLCombo Is Nothing Then Exit Sub
        If sURL.Trim = "" Then Exit Sub
        Dim oCombo As RepositoryItemComboBox = TryCast(_MainRibbon.Browser_URLCombo.Edit, RepositoryItemComboBox)
        If oCombo Is Nothing Then Exit Sub
        Dim bExists As Boolean = False
        For Each o In oCombo.Items
            If CStr(clsGlobalFunctions.NZ(o.ToString, "")) = sURL Then
                bExists = True
                Exit For
            End If
        Next
        If Not bExists Then oCombo.Items.Add(New ComboBoxItem(sURL, sURL))
        ' With 20 entries, adding a new URL makes 21, so index 0 is removed and 20 remain. Only
        ' one item is removed per call.
        If oCombo.Items.Count > 20 Then oCombo.Items.RemoveAt(0)
        _MainRibbon.Browser_URLCombo.EditValue = sURL
    End Sub

    ''' <summary>
    ''' Ignores empty values and the URL the browser already shows. Otherwise it navigates to the
    ''' chosen history entry.
    ''' </summary>
    Private Sub Browser_URLCombo_EditValueChanged(sender As Object, e As EventArgs)
        If _MainRibbon?.Browser_URLCombo Is Nothing Then Exit Sub
        If _MainRibbon.Browser_URLCombo.EditValue Is Nothing Then Exit Sub
        Dim sURL = CStr(clsGlobalFunctions.NZ(_MainRibbon.Browser_URLCombo.EditValue.ToString, ""))
        If sURL.Trim = "" Then Exit Sub
        If _Browser IsNot Nothing AndAlso
            _Browser.Source IsNot Nothing AndAlso
            _Browser.Source.AbsoluteUri = sURL Then Exit Sub
        Browser_Navigate(sURL)
    End Sub

    ''' <summary>
    ''' A module switch is refused while the application is busy or a progress bar is open.
    ''' </summary>
    Private Function CanSelectModul(ByVal ZielModul As ShortcutBar.eModule) As Boolean
        If _App.IsBusy Then Return False
        If _ProgressBar IsNot Nothing Then Return False
        Return True
    End Function

    ''' <summary>
    ''' On the Referenzlistenpflege page, only that module's ID_Bundesland changes. On any other
    ''' page, the form-wide Bundesland is set and a checkbox message may be shown. Buttons are
    ''' refreshed in both cases.
    ''' </summary>
    Private Sub SetBundesland(ByVal nBundesland As eBundeslaender, Optional ByVal bShowMessage As Boolean = True)
        Select Case NavBarControlEx.SelectedPage
            Case ShortcutBar.eModule.Referenzlistenpflege
                If _Referenzpflege IsNot Nothing Then _Referenzpflege.ID_Bundesland = nBundesland
            Case Else
                Bundesland = nBundesland
                If bShowMessage Then
                    _App.MsgBoxCheckBox(clsApplication.eMsgBoxCheckBox.ID_Bundesland, "")
                End If
        End Select
        RefreshButtons()
    End Sub

    ''' <summary>
    ''' Creates the Auswertungen module by selecting it if needed. It resets the data source to all
    ''' list entries before the assistant runs, because the assistant may change DataSourceMode.
    ''' </summary>
    Private Sub DoAnalysisBatBase()
        Dim nCountGUIDs As Integer = 0
        Dim nAnalysisType As eAnalysisTypeBatBase

        If _Auswertungen Is Nothing Then Select_Modul(ShortcutBar.eModule.Auswertungen, Nothing, "")
        If _Auswertungen Is Nothing Then Exit Sub
        With _Auswertungen
            .DataSourceMode = eDataSourceMode.Liste_Alle_Eintraege
            nAnalysisType = .ShowAssistent_BatBase()
            ' Undefiniert from the assistant ends the command without any analysis and without
            ' SetChartSeries.
            If nAnalysisType = eAnalysisTypeBatBase.Undefiniert Then Exit Sub
            ' The data source decides where GUIDs come from. Liste_Alle_Eintraege uses the
            ' filtered list, Layer uses all GUIDs, and ausgewaehlteBeobachtungen uses the selected
            ' list items. Modes that read _Liste first need Init_Modul on Datensaetze_Kategorien.
            ' If that fails, the method returns early.
            Select Case .DataSourceMode
                Case eDataSourceMode.Liste_Alle_Eintraege
                    If Not Init_Modul(ShortcutBar.eModule.Datensaetze_Kategorien,
                                      True, True) Then Return
                    ShowWaitBar("Datensätze werden zusammengestellt... Bitte warten...")
                    .GUIDs = _App.NetObjects.Functions.BeobachtungDataToGUIDCollection(_App,
                                                                                       _Liste.FilterItems,
                                                                                       nCountGUIDs)
                    CloseWaitBar()
                Case eDataSourceMode.Layer
                    ShowWaitBar("Datensätze werden zusammengestellt... Bitte warten...")
                    .GUIDs = _App.NetObjects.Functions.AllGUIDsToGUIDCollection(_App, Nothing)
                    CloseWaitBar()
                Case eDataSourceMode.ausgewaehlteBeobachtungen
                    If Not Init_Modul(ShortcutBar.eModule.Datensaetze_Kategorien,
                                      True, True) Then Return
                    .GUIDs = _App.NetObjects.Functions.BeobachtungDataToGUIDCollection(_App,
                                                                                       _Liste.SelectedListItems,
                                                                                       nCountGUIDs)
            End Select
            ' On success, the trimmed title is shown in the module caption when it is not empty.
            ' HeaderText always receives ": " plus the title. On failure, LastErrorMsg is shown,
            ' or a generic hint when it is blank.
            If .DoAnalysis_BatBase(nAnalysisType) Then
                .RefreshStyle()
                If _Auswertungen.Title.Trim <> "" Then
                    Select_Modul(ShortcutBar.eModule.Auswertungen, Nothing,
                                 ": " & _Auswertungen.Title.Trim)
                Else
                    Select_Modul(ShortcutBar.eModule.Auswertungen, Nothing, "")
                End If
                HeaderText = NavBarControlEx.Get_ModulName(ShortcutBar.eModule.Auswertungen) & ": " & _Auswertungen.Title.Trim
            Else
                ZeigeMeldung("Die Auswertung konnte nicht erstellt werden",
                                If(.LastErrorMsg.Trim <> "",
                                      .LastErrorMsg,
                                      "Bitte prüfen Sie die gewählten Einstellungen und versuchen Sie es erneut."),
                                TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
            End If
        End With
        ' SetChartSeries runs after both success and failure, but not after the early returns
        ' above.
        SetChartSeries()
    End Sub

    ''' <summary>
    ''' Unlike DoAnalysisBatBase, the Auswertungen module is initialized first, and the command
    ''' stops if that fails.
    ''' </summary>
    Private Sub DoAnalysis(ByVal AnalysisType As eAnalysisType)
        Dim bCountGUIDs As Boolean = False
        Dim nCountGUIDs As Integer = 0

        If Not Init_Modul(ShortcutBar.eModule.Auswertungen, True, True) Then Exit Sub
        Select Case AnalysisType
            ' For these four export types, no GUIDs are gathered here, so DoAnalysis receives
            ' nCountGUIDs as 0.
            Case eAnalysisType.ExportArtenliste_pro_UG_WebExcel,
                    eAnalysisType.ExportQuerungsliste_pro_TK25_WebExcel,
                    eAnalysisType.ExportQuerungsliste_pro_UG_WebExcel,
                    eAnalysisType.Queryexport_eigene_Abfrage
                bCountGUIDs = True
        End Select
        With _Auswertungen
            .DataSourceMode = eDataSourceMode.Liste_Alle_Eintraege
            If .ShowAssistent(AnalysisType) Then
                If Not bCountGUIDs Then
                    Select Case .DataSourceMode
                        Case eDataSourceMode.Liste_Alle_Eintraege
                            If Not Init_Modul(ShortcutBar.eModule.Datensaetze_Kategorien,
                                              True, True) Then Return
                            .GUIDs = _App.NetObjects.Functions.BeobachtungDataToGUIDCollection(_App,
                                                                                               _Liste.FilterItems,
                                                                                               nCountGUIDs)
                        Case eDataSourceMode.Layer
                            ' In Layer mode, an analysis that can query the database directly gets
                            ' an empty GUID collection instead of every GUID.
                            If Not .CanWorkDataBaseWithoutGUIDs(AnalysisType) Then
                                .GUIDs = _App.NetObjects.Functions.AllGUIDsToGUIDCollection(_App, Nothing)
                            Else
                                .ClearGUIDs()
                            End If
                        Case eDataSourceMode.ausgewaehlteBeobachtungen
                            If Not Init_Modul(ShortcutBar.eModule.Datensaetze_Kategorien,
                                              True, True) Then Return
                            .GUIDs = _App.NetObjects.Functions.BeobachtungDataToGUIDCollection(_App,
                                                                                               _Liste.SelectedListItems,
                                                                                               nCountGUIDs)
                    End Select
                End If
                ' On success, the chart series are set before the style is refreshed. On failure,
                ' a message appears only when LastErrorMsg is non-blank; otherwise the failure is
                ' silent.
                If .DoAnalysis(AnalysisType, nCountGUIDs) Then
                    SetChartSeries()
                    .RefreshStyle()
                    If _Auswertungen.Title.Trim <> "" Then
                        Select_Modul(ShortcutBar.eModule.Auswertungen, Nothing,
                                     ": " & _Auswertungen.Title.Trim)
                    Else
                        Select_Modul(ShortcutBar.eModule.Auswertungen, Nothing, "")
                    End If
                    HeaderText = NavBarControlEx.Get_ModulName(ShortcutBar.eModule.Auswertungen) & ": " & _Auswertungen.Title.Trim
                Else
                    If .LastErrorMsg.Trim <> "" Then
                        ZeigeMeldung("Die Auswertung konnte nicht erstellt werden",
                                        .LastErrorMsg, TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' FFH context is taken only while the FFHMonitoring page is selected, and only when its kind
    ''' matches the request. For example, IsArten=True with an LRT context gives bIsLRT = (Not True)
    ''' as False, so the context is ignored and nID_Kontext stays 0.
    ''' </summary>
    Private Sub DoFFHAnalysis(ByVal IsArten As Boolean, ByVal nTool As Integer, Optional ByVal IsParameterAendern As Boolean = False)
        Dim bEinstellungenOK As Boolean
        Dim nID_Kontext As Integer = 0
        Dim sTitel_Kontext As String = ""

        If NavBarControlEx.SelectedPage = ShortcutBar.eModule.FFHMonitoring AndAlso _FFHMonitoring IsNot Nothing Then
            Dim bIsLRT As Boolean = False
            Dim nQueryID As Integer = 0
            Dim sTitel As String = ""
            If _FFHMonitoring.BewertungsverlaufKontext(bIsLRT, nQueryID, sTitel) AndAlso bIsLRT = (Not IsArten) Then
                nID_Kontext = nQueryID
                sTitel_Kontext = sTitel
            End If
        End If
        If Not Init_Modul(ShortcutBar.eModule.Auswertungen, True, True) Then Exit Sub
        ' IsParameterAendern skips preparation and only edits the parameters. Otherwise nTool is
        ' cast to the tool enum that matches Arten or LRT.
        If IsParameterAendern Then
            bEinstellungenOK = _Auswertungen.FFHParameterAendern()
        Else
            If IsArten Then
                bEinstellungenOK = _Auswertungen.FFHArtenVorbereiten(CType(nTool, eFFHAnalysisTool), nID_Kontext, sTitel_Kontext)
            Else
                bEinstellungenOK = _Auswertungen.FFHLRTVorbereiten(CType(nTool, eFFHLRTAnalysisTool), nID_Kontext, sTitel_Kontext)
            End If
        End If
        If Not bEinstellungenOK Then Exit Sub
        Select_Modul(ShortcutBar.eModule.Auswertungen, Nothing, ": " & _Auswertungen.Title.Trim)
        HeaderText = NavBarControlEx.Get_ModulName(ShortcutBar.eModule.Auswertungen) & ": " & _Auswertungen.Title.Trim
        ' Buttons are refreshed both before and after FFHAusfuehren, so their state is updated
        ' around the run.
        RefreshButtons()
        _Auswertungen.FFHAusfuehren()
        RefreshButtons()
    End Sub

    ''' <summary>
    ''' Needs a selected species or LRT in the FFH module. It turns each of its UGs into a tuple of
    ''' (GUID_Ort, ID_Ort_FFH_BfN or "", yearly rating function). It groups the UG GUIDs by one
    ''' rating each, then adds every group as a separate layer to the web tile map.
    ''' </summary>
    Private Sub ZeigeFFHUGInKarte()
        Dim bIsLRT As Boolean = False
        Dim nID As Integer = 0
        Dim sName As String = ""
        Dim sTitel As String
        Dim oUGBasen As New List(Of Tuple(Of String, String, Func(Of Integer, Integer)))
        Dim dicBewertungen As New SortedDictionary(Of Integer, List(Of String))
        Dim hsErloscheneOrte As HashSet(Of String)
        Dim nFFHMinPeriodeJahrStart As Integer
        Dim oFFHMonitoring As clsFFHMonitoring

        If _FFHMonitoring Is Nothing Then Exit Sub
        If Not _FFHMonitoring.BewertungsverlaufKontext(bIsLRT, nID, sName) Then
            ZeigeMeldung("Keine Kartenübersicht möglich",
                            If(bIsLRT, "Bitte wählen Sie zuerst einen Lebensraumtyp aus.",
                                          "Bitte wählen Sie zuerst eine Art aus."),
                            TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
            Exit Sub
        End If
        If bIsLRT Then
            sTitel = CStr(clsGlobalFunctions.NZ(_App.Database.DLookup("Bezeichnung", "tblFFHLRT", "ID_LRT=" & nID), ""))
            Dim oFFHLRTMonitoring = New clsFFHLRTMonitoring(_App, nID, eFFHMode.Bewertung)
            ' The lambda captures the loop-body local indFFHUG_LRT, so each tuple's function reads
            ' its own UG.
            For i As Integer = 0 To oFFHLRTMonitoring.FFHUGs_LRT.Count - 1
                Dim indFFHUG_LRT = oFFHLRTMonitoring.FFHUGs_LRT(i)
                oUGBasen.Add(Tuple.Create(Of String, String, Func(Of Integer, Integer))(indFFHUG_LRT.Ort.GUID_Ort,
                                          If(indFFHUG_LRT.Ort.ID_Ort_FFH_BfN, ""),
                    Function(nJahr As Integer)
                        Return CInt(clsGlobalFunctions.NZ(indFFHUG_LRT.Bewertung_LRT_Pro_Jahr(nJahr), 0))
                    End Function))
            Next
        Else
            sTitel = New clsArt(_App, nID).DisplayText
            oFFHMonitoring = New clsFFHMonitoring(_App, nID, eFFHMode.Bewertung)
            For i As Integer = 0 To oFFHMonitoring.FFHUGs_Art.Count - 1
                Dim indFFHUG_Art = oFFHMonitoring.FFHUGs_Art(i)
                oUGBasen.Add(Tuple.Create(Of String, String, Func(Of Integer, Integer))(indFFHUG_Art.Ort.GUID_Ort,
                                          If(indFFHUG_Art.Ort.ID_Ort_FFH_BfN, ""),
                    Function(nJahr As Integer)
                        Return CInt(clsGlobalFunctions.NZ(indFFHUG_Art.Bewertung_Art_Pro_Jahr(nJahr), 0))
                    End Function))
            Next
        End If
        hsErloscheneOrte = _App.NetObjects.Functions.GetFFHErloscheneOrte(_App)
        nFFHMinPeriodeJahrStart = _App.NetObjects.Functions.GetFFHDataPeriodStartJahrByPeriod(3)
        For Each oUG In oUGBasen
            ' A UG is skipped only when its code maps to a Bundesland, the system is set to one
            ' specific Bundesland, and the two differ. A code that maps to no Bundesland (0) is
            ' kept.
            Dim iBundesland As eBundeslaender = _App.NetObjects.Functions.GetBundeslandFromFFHCode(oUG.Item2)
            If iBundesland > 0 AndAlso
                _App.System.Bundesland <> eBundeslaender.Bundeskarte AndAlso
                _App.System.Bundesland > eBundeslaender.Default Then
                If iBundesland <> _App.System.Bundesland Then Continue For
            End If
            Dim nBewertung As Integer = 0
            ' Sites in the extinct set, compared by standard GUID format, get group 9 regardless
            ' of their yearly ratings.
            If hsErloscheneOrte.Contains(clsGlobalFunctions.FormatGUID_Std(oUG.Item1)) Then
                nBewertung = 9
            Else
                ' Scans from the current year back to the start year of period 3, and the most
                ' recent rating from 1 to 3 wins. For example, 2021=2 and 2023=1 give 1. When no
                ' year qualifies, or the start year lies after the current year, the group stays
                ' 0.
                For i As Integer = Now.Year To nFFHMinPeriodeJahrStart Step -1
                    Dim nIndBewertung As Integer = oUG.Item3(i)
                    If nIndBewertung >= 1 AndAlso nIndBewertung <= 3 Then
                        nBewertung = nIndBewertung
                        Exit For
                    End If
                Next
            End If
            ' SortedDictionary makes the layers get added in key order 0, 1, 2, 3, 9.
            If Not dicBewertungen.ContainsKey(nBewertung) Then dicBewertungen.Add(nBewertung, New List(Of String))
            dicBewertungen(nBewertung).Add(oUG.Item1)
        Next
        ' An empty result means no UG is left after the Bundesland filter.
        If dicBewertungen.Count = 0 Then
            ZeigeMeldung("Keine Kartenübersicht möglich",
                            If(bIsLRT, "Dem Lebensraumtyp sind im gewählten Bundesland keine Untersuchungsgebiete zugeordnet.",
                                          "Der Art sind im gewählten Bundesland keine Untersuchungsgebiete zugeordnet."),
                            TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
            Exit Sub
        End If
        If Not StoreAndSelect_Modul(ShortcutBar.eModule.WebTileKarte) Then Exit Sub
        If _WebTileKarte Is Nothing Then Exit Sub
        Dim oFarbe As Color
        Dim eSymbole As eFundpunkte
        Dim sKey As String
        Dim sTitle As String
        For Each oPair In dicBewertungen
            ' Keys 1, 2, 3 and 9 get their own title, colour and symbol. Key 0, and any other key,
            ' falls to "ohne Gesamtbewertung".
            Select Case oPair.Key
                Case 1
                    sTitle = "Gesamtbewertung A"
                    oFarbe = Color.FromArgb(0, 150, 110)
                    eSymbole = eFundpunkte.FFHBewertung_A
                Case 2
                    sTitle = "Gesamtbewertung B"
                    oFarbe = Color.FromArgb(240, 200, 0)
                    eSymbole = eFundpunkte.FFHBewertung_B
                Case 3
                    sTitle = "Gesamtbewertung C"
                    oFarbe = Color.FromArgb(215, 45, 40)
                    eSymbole = eFundpunkte.FFHBewertung_C
                Case 9
                    sTitle = "erloschen"
                    oFarbe = Color.FromArgb(80, 80, 80)
                    eSymbole = eFundpunkte.FFHBewertung_erloschen
                Case Else
                    sTitle = "ohne Gesamtbewertung"
                    oFarbe = Color.FromArgb(160, 160, 160)
                    eSymbole = eFundpunkte.FFHBewertung_keine
            End Select
            sKey = "FFH-UG-" & oPair.Key
            ' Clearing the key first keeps GUIDs from an earlier call from piling up in the same
            ' list.
            _App.NetObjects.ListOfItems.ClearItems(sKey)
            For Each sID In oPair.Value
                _App.NetObjects.ListOfItems.AddItem(sKey, clsGlobalFunctions.FormatGUID_Std(sID))
            Next
            ' The layer caption joins the name, the group and its count, for example "Name:
            ' Gesamtbewertung B (12)".
            _WebTileKarte.Add_Orte(sKey,
                                   sTitel & ": " & sTitle & " (" & oPair.Value.Count & ")",
                                   oFarbe, eSymbole)
        Next
        ' The map is refreshed once, after all layers have been added.
        _WebTileKarte.RefreshMap(True, True, False)
    End Sub

    ''' <summary>
    ''' Switches to the FFH monitoring module and passes on the requested species, LRT, place and
    ''' year. If that module is not available, nothing is loaded.
    ''' </summary>
    Private Sub _Auswertungen_LoadFFHData(ID_Art As Integer, ID_LRT As Integer, GUID_Ort As String, Jahr As Integer) Handles _Auswertungen.LoadFFHData
        Select_Modul(ShortcutBar.eModule.FFHMonitoring, Nothing, "")
        If _FFHMonitoring IsNot Nothing Then
            _FFHMonitoring.LoadFFHData(ID_Art, ID_LRT, GUID_Ort, Jahr)
        End If
    End Sub
End Class
