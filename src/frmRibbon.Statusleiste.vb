' Keeps the main form's ribbon status bar in step with the selected module, the database
' connection, the program version and the signed-in user account, and applies colour choices made
' on the chart ribbon. RefreshStatusBar is the central routine. It branches on
' NavBarControlEx.SelectedPage to decide which status items are visible and what the browser, row
' count, filter and response-time items show, then fills the items that depend only on application
' state. Images come from a per-symbol cache in StatusBild, and tooltips go through
' StatusTooltipSetzen, which skips unchanged text. The user-account item is refreshed both at the
' end of RefreshStatusBar and from the sign-in change event, which first moves onto the UI thread.
' The two chart colour handlers load the chart settings, change one value, store them and restyle
' the open analysis.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Text
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.MultiSelection
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.StateImages
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.BaseClasses.Charts
Imports NORNERIO.MultiBaseCS.BaseClasses.Maps
Imports NORNERIO.MultiBaseCS.BaseClasses.Objects
Imports NORNERIO.MultiBaseCS.BaseClasses.Styles
Imports NORNERIO.MultiBaseCS.BaseClasses.Tables
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.List_Functions
Imports NORNERIO.Standard.BaseClasses.Maps.OSMTilePolygons
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Controls
Imports NORNERIO.Standard.Controls.ToolTip
Imports NORNERIO.Standard.GIS
Imports NORNERIO.Standard.GIS.Core
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.Standard.Security_Functions

Partial Public Class frmRibbon
    Inherits RibbonForm

    ''' <summary>
    ''' Handles a colour edit on a ribbon bar item. It writes the chosen colour into the chart
    ''' settings and restyles the open analysis. It does nothing when the sender is not a
    ''' BarEditItem or when no analysis view exists.
    ''' </summary>
    Private Sub Auswertung_ColorButton_Changed(sender As Object, e As EventArgs)
        Dim aRepositoryColorItem As DevExpress.XtraBars.BarEditItem
        Dim aColor As Color

        aRepositoryColorItem = TryCast(sender, DevExpress.XtraBars.BarEditItem)
        If aRepositoryColorItem Is Nothing Then Exit Sub
        If _Auswertungen Is Nothing Then Exit Sub

        ' EditValue is expected to hold a Color, since the cast to the structure type fails for
        ' any other kind of value.
        aColor = CType(aRepositoryColorItem.EditValue, System.Drawing.Color)

        ' The change is bracketed by LoadData and Store, and RefreshStyle runs only after Store,
        ' so the analysis is restyled once the new value has been stored.
        Optionen.ChartSettings.LoadData()
        ' The bar item's Id picks which setting receives the colour. Bar and border colours are
        ' kept per series, keyed by _ChartSerie. The background colour is a single value. Any
        ' other Id still loads, stores and restyles, but changes nothing.
        Select Case aRepositoryColorItem.Id
            Case 6017
                Optionen.ChartSettings.BarColor(_ChartSerie) = aColor
            Case 6037
                Optionen.ChartSettings.BorderColor(_ChartSerie) = aColor
            Case 6018
                Optionen.ChartSettings.ChartBackColor = aColor
        End Select
        Optionen.ChartSettings.Store()
        _Auswertungen.RefreshStyle()
    End Sub

    ''' <summary>
    ''' Same load, change, store and restyle sequence as the bar-item handler, but fed by a
    ''' ColorPickEdit. Its Color always goes to the grid line colour, with no Id check.
    ''' </summary>
    Private Sub Auswertung_ColorBig_Changed(sender As Object, e As EventArgs)
        Dim aColorPickEdit As DevExpress.XtraEditors.ColorPickEdit

        If _Auswertungen Is Nothing Then Exit Sub
        aColorPickEdit = TryCast(sender, DevExpress.XtraEditors.ColorPickEdit)
        If aColorPickEdit Is Nothing Then Exit Sub

        Optionen.ChartSettings.LoadData()
        Optionen.ChartSettings.GridLineColor = aColorPickEdit.Color
        Optionen.ChartSettings.Store()
        _Auswertungen.RefreshStyle()
    End Sub


    ''' <summary>
    ''' Returns the 16-pixel image for a symbol and fetches it from the resource files only on the
    ''' first request. Later calls for the same symbol return the cached instance, so every status
    ''' item showing that icon shares one Image object.
    ''' </summary>
    Private Function StatusBild(Symbol As eIcons16) As System.Drawing.Image
        Dim aBild As System.Drawing.Image = Nothing

        If _StatusBilder.TryGetValue(Symbol, aBild) Then Return aBild
        aBild = _App.NetObjects.RessourcenFiles.GetImage(Symbol)
        _StatusBilder.Item(Symbol) = aBild
        Return aBild
    End Function

    ''' <summary>
    ''' Sets a status item's tooltip through the ribbon helper unless the item already shows exactly
    ''' this text. RefreshStatusBar runs repeatedly, so this avoids rebuilding identical tooltips on
    ''' every refresh. A Nothing item is ignored.
    ''' </summary>
    Private Sub StatusTooltipSetzen(Feld As BarStaticItem, Text As String)
        Dim aSuperTip As SuperToolTip
        Dim aTooltipItem As ToolTipItem

        If Feld Is Nothing Then Return
        aSuperTip = Feld.SuperTip
        If Not aSuperTip Is Nothing Then
            ' The tooltip counts as unchanged only when it consists of a single ToolTipItem whose
            ' text matches exactly. Any other layout, such as a title plus text, is always
            ' replaced.
            If aSuperTip.Items.Count = 1 Then
                aTooltipItem = TryCast(aSuperTip.Items(0), ToolTipItem)
                If Not aTooltipItem Is Nothing Then
                    If aTooltipItem.Text = Text Then Return
                End If
            End If
        End If
        _Ribbon.AddTooltipToStatusBarItem(Feld, Text)
    End Sub

    ''' <summary>
    ''' Rebuilds every status bar item for the current module. sStatusText has two uses. On the map
    ''' module, a non-empty value replaces the browser status caption. On the map navigation module,
    ''' it sets the row-count caption, where "#Clear#" blanks it and an empty string leaves it
    ''' unchanged.
    ''' </summary>
    Private Sub RefreshStatusBar(Optional sStatusText As String = "")

        ' Always True. It serves only as the second case value when the process bitness is tested
        ' below, so that case matches a 64-bit process.
        Dim IstX64 As Boolean = True
        Dim aRelease As String = ""
        Dim aBuilder As New StringBuilder

        ' Without the navigation control no module is known, so nothing is updated.
        If NavBarControlEx Is Nothing Then Exit Sub
        ' The map and axes modules show the browser status and hide the database, row-count,
        ' server-time, user-group and filter items. Every other module hides only the browser
        ' status. The system-errors item is made visible here but may be hidden again at the end
        ' of this routine.
        Select Case NavBarControlEx.SelectedPage
            Case ShortcutBar.eModule.Karte, ShortcutBar.eModule.Achsen
                _MainRibbon.StatusBar_BrowserStatus.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_StatusImage.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_RowNums_Bundesland.Visibility = BarItemVisibility.Never
                _MainRibbon.StatusBar_DBMS.Visibility = BarItemVisibility.Never
                _MainRibbon.StatusBar_Connection.Visibility = BarItemVisibility.Never
                _MainRibbon.StatusBar_Server_Time.Visibility = BarItemVisibility.Never
                _MainRibbon.StatusBar_UserGroup.Visibility = BarItemVisibility.Never
                _MainRibbon.StatusBar_FilterMode.Visibility = BarItemVisibility.Never
                _MainRibbon.StatusBar_EditionVersion.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_LicenseImage.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_UserAccount.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_SystemErrors.Visibility = BarItemVisibility.Always
            Case Else
                _MainRibbon.StatusBar_BrowserStatus.Visibility = BarItemVisibility.Never
                _MainRibbon.StatusBar_StatusImage.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_RowNums_Bundesland.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_DBMS.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_Connection.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_Server_Time.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_UserGroup.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_FilterMode.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_EditionVersion.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_LicenseImage.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_UserAccount.Visibility = BarItemVisibility.Always
                _MainRibbon.StatusBar_SystemErrors.Visibility = BarItemVisibility.Always
        End Select

        ' The browser caption is written only on the map module and only while a browser exists.
        ' When no text is passed in, the WebView2 core's own status text is used, provided the
        ' control is not disposed and its core has been created.
        Select Case NavBarControlEx.SelectedPage
            Case ShortcutBar.eModule.Karte
                If Not _Browser Is Nothing Then
                    If sStatusText <> "" Then
                        _MainRibbon.StatusBar_BrowserStatus.Caption = sStatusText
                    Else
                        If Not _Browser.IsDisposed Then
                            If Not _Browser.CoreWebView2 Is Nothing Then
                                ' The comparison trims and lower-cases the text, so " Fertig "
                                ' also blanks the caption instead of being shown.
                                If _Browser.CoreWebView2.StatusBarText.Trim.ToLower = "fertig" Then
                                    _MainRibbon.StatusBar_BrowserStatus.Caption = ""
                                Else
                                    _MainRibbon.StatusBar_BrowserStatus.Caption = _Browser.CoreWebView2.StatusBarText
                                End If
                            End If
                        End If
                    End If
                End If
        End Select

        _MainRibbon.StatusBar_DBMS.Caption = _App.NetObjects.Access.DBMSShortText(_App.Database.DBMS)

        ' The image is cleared first so that it disappears once the app is no longer busy or
        ' write-protected. Busy takes priority: write protection is only checked for the three
        ' editing modules when nothing is running, and the busy tooltip lists BusyItems.
        _MainRibbon.StatusBar_StatusImage.ImageOptions.Image = Nothing
        If _App.IsBusy Then
            _MainRibbon.StatusBar_StatusImage.ImageOptions.Image = StatusBild(eIcons16._7130_Dreieck_Blau)
            StatusTooltipSetzen(_MainRibbon.StatusBar_StatusImage, _App.BusyItems)
        Else
            Select Case NavBarControlEx.SelectedPage
                Case ShortcutBar.eModule.EingabeRapidfeuer
                    If Not _Eingabe Is Nothing AndAlso _Eingabe.IsWriteProtected Then
                        _MainRibbon.StatusBar_StatusImage.ImageOptions.Image = StatusBild(eIcons16._7127_Dreieck_Sperre_Rot)
                        StatusTooltipSetzen(_MainRibbon.StatusBar_StatusImage, "Schreibschutz aktviert")
                    End If
                Case ShortcutBar.eModule.Gruppenansicht
                    If Not _Gruppe Is Nothing AndAlso _Gruppe.IsWriteProtected Then
                        _MainRibbon.StatusBar_StatusImage.ImageOptions.Image = StatusBild(eIcons16._7127_Dreieck_Sperre_Rot)
                        StatusTooltipSetzen(_MainRibbon.StatusBar_StatusImage, "Schreibschutz aktviert")
                    End If
                Case ShortcutBar.eModule.BatBase
                    If Not _BatBase Is Nothing AndAlso _BatBase.IsWriteProtected Then
                        _MainRibbon.StatusBar_StatusImage.ImageOptions.Image = StatusBild(eIcons16._7127_Dreieck_Sperre_Rot)
                        StatusTooltipSetzen(_MainRibbon.StatusBar_StatusImage, "Schreibschutz aktviert")
                    End If
            End Select
        End If

        ' Entry and analysis modules show the configured Bundesland name instead of a count. List
        ' modules show "filtered count (selected count)". If a module's view object is Nothing,
        ' the caption keeps whatever it showed before.
        Select Case NavBarControlEx.SelectedPage
            Case ShortcutBar.eModule.EingabeRapidfeuer, ShortcutBar.eModule.Gruppenansicht, ShortcutBar.eModule.BatBase, ShortcutBar.eModule.Auswertungen,
                 ShortcutBar.eModule.Berichte, ShortcutBar.eModule.Kartierungen, ShortcutBar.eModule.Statistiken, ShortcutBar.eModule.Exporte,
                 ShortcutBar.eModule.Zeitreihen
                _MainRibbon.StatusBar_RowNums_Bundesland.Caption = clsGlobalFunctions.GetBundeslandName(_App.System.Bundesland)
            ' "#Clear#" acts as a marker to empty the caption. Any other non-empty text is shown
            ' as is, and an empty string leaves the last text in place.
            Case ShortcutBar.eModule.KartenNavigationsumsetzung
                If sStatusText = "#Clear#" Then
                    _MainRibbon.StatusBar_RowNums_Bundesland.Caption = ""
                ElseIf sStatusText <> "" Then
                    _MainRibbon.StatusBar_RowNums_Bundesland.Caption = sStatusText
                End If
            Case ShortcutBar.eModule.Datensaetze_Kategorien
                If Not _Liste Is Nothing Then
                    ' The "#,###0" format inserts the current culture's group separator. For
                    ' example, 12345 filtered rows with 7 selected give "Anzahl Einträge: 12,345
                    ' (7)" under an English culture, or "12.345 (7)" under a German one.
                    If _Liste.NumFilteredRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Einträge"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Einträge: " & _Liste.NumFilteredRows.ToString("#,###0") & " (" & _Liste.NumSelected.ToString("#,###0") & ")"
                    End If
                End If
            Case ShortcutBar.eModule.OrteUndGebiete
                If Not _OrteUndGebiete Is Nothing Then
                    If _OrteUndGebiete.List_NumFilteredRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Einträge"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Einträge: " & _OrteUndGebiete.List_NumFilteredRows.ToString("#,###0") & " (" & _OrteUndGebiete.List_NumSelected.ToString("#,###0") & ")"
                    End If
                End If
            Case ShortcutBar.eModule.Regionen
                If Not _Regionen Is Nothing Then
                    If _Regionen.List_NumFilteredRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Einträge"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Einträge: " & _Regionen.List_NumFilteredRows.ToString("#,###0") & " (" & _Regionen.List_NumSelected.ToString("#,###0") & ")"
                    End If
                End If
            Case ShortcutBar.eModule.Druck
                If Not _Briefe Is Nothing Then
                    If _Briefe.NumRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Einträge"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Einträge: " & _Briefe.NumRows.ToString("#,###0") & " (" & _Briefe.NumSelected.ToString("#,###0") & ")"
                    End If
                End If
            Case ShortcutBar.eModule.Abfragegenerator
                If Not _Abfragegenerator Is Nothing Then
                    If _Abfragegenerator.NumFilteredRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Einträge"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Einträge: " & _Abfragegenerator.NumFilteredRows.ToString("#,###0") & " (" & _Abfragegenerator.NumSelected.ToString("#,###0") & ")"
                    End If
                End If
            Case ShortcutBar.eModule.Importe
                If Not _Importe Is Nothing Then
                    If _Importe.NumRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Einträge"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Einträge: " & _Importe.NumRows.ToString("#,###0") & " (" & _Importe.NumSelected.ToString("#,###0") & ")"
                    End If
                End If
            Case ShortcutBar.eModule.BilderUndDokumente
                If Not _FileManager Is Nothing Then
                    If _FileManager.NumFilteredRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Einträge"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Einträge: " & _FileManager.NumFilteredRows.ToString("#,###0") & " (" & _FileManager.NumSelected.ToString("#,###0") & ")"
                        ' When the file list holds only a limited set of rows, the caption adds
                        ' the total count and a note that the rest are reached through search. For
                        ' example, 500 of 8000 give "…: 500 (0) – die neuesten von 8,000, weitere
                        ' über die Suche".
                        If _FileManager.IstBegrenzt Then _MainRibbon.StatusBar_RowNums_Bundesland.Caption &= " – die neuesten von " & _FileManager.GesamtAnzahl.ToString("#,###0") & ", weitere über die Suche"
                    End If
                End If
            Case ShortcutBar.eModule.Stammdaten
                If Not _Stammdaten Is Nothing Then
                    If _Stammdaten.NumFilteredRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Einträge"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Einträge: " & _Stammdaten.NumFilteredRows.ToString("#,###0") & " (" & _Stammdaten.NumSelected.ToString("#,###0") & ")"
                    End If
                End If
            Case ShortcutBar.eModule.BirdBase
                If Not _BirdBase Is Nothing Then
                    If _BirdBase.NumRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Wiederfunde"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Wiederfunde: " & _BirdBase.NumRows.ToString("#,###0") & " (" & _BirdBase.NumSelected.ToString("#,###0") & ")"
                    End If
                End If
            Case ShortcutBar.eModule.ImportBewegungsdaten
                If Not _ImportBirdBase Is Nothing Then
                    If _ImportBirdBase.NumRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Dateien"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Dateien: " & _ImportBirdBase.NumRows.ToString("#,###0") & " (" & _ImportBirdBase.NumSelectedRows.ToString("#,###0") & ")"
                    End If
                End If
            Case ShortcutBar.eModule.Korrekturliste
                If Not _KorrekturElemente Is Nothing Then
                    If _KorrekturElemente.NumRows = 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Einträge"
                    Else
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Einträge: " & _KorrekturElemente.NumRows.ToString("#,###0") & " (" & _KorrekturElemente.NumSelected.ToString("#,###0") & ")"
                    End If
                End If
            ' The caption is preset to "Keine Einträge" and replaced only when the label
            ' collection exists and has entries. An absent collection therefore also reads as
            ' empty.
            Case ShortcutBar.eModule.Einstellungen
                _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Keine Einträge"
                If Not _Etiketten Is Nothing Then
                    If _Etiketten.Count > 0 Then
                        _MainRibbon.StatusBar_RowNums_Bundesland.Caption = "Anzahl Einträge: " & _Etiketten.Count.ToString("#,###0") & " (" & _Etiketten.NumSelected.ToString("#,###0") & ")"
                    End If
                End If
            Case Else
                _MainRibbon.StatusBar_RowNums_Bundesland.Caption = ""
        End Select

        ' The filter caption is reset for every module. Only the three modules below fill it
        ' again, each also putting the filter text or where-clause into the tooltip.
        _MainRibbon.StatusBar_FilterMode.Caption = ""
        Select Case NavBarControlEx.SelectedPage
            Case ShortcutBar.eModule.Datensaetze_Kategorien
                If Not _Liste Is Nothing Then
                    _MainRibbon.StatusBar_FilterMode.Caption = _Liste.FilterDescription
                    StatusTooltipSetzen(_MainRibbon.StatusBar_FilterMode, _Liste.WhereClause)
                End If
            Case ShortcutBar.eModule.EingabeRapidfeuer
                If Not _Eingabe Is Nothing Then
                    _MainRibbon.StatusBar_FilterMode.Caption = _Eingabe.DescriptionText
                    StatusTooltipSetzen(_MainRibbon.StatusBar_FilterMode, _Eingabe.DescriptionText)
                End If
            Case ShortcutBar.eModule.BilderUndDokumente
                If Not _FileManager Is Nothing Then
                    _MainRibbon.StatusBar_FilterMode.Caption = _FileManager.WhereClauseCaption
                    StatusTooltipSetzen(_MainRibbon.StatusBar_FilterMode, _FileManager.WhereClauseCaption)
                End If
        End Select

        ' Gives "(x86)" for a 32-bit process and "(x64)" for a 64-bit one. Because IstX64 is
        ' always True, the second case matches exactly the 64-bit case.
        Select Case Environment.Is64BitProcess
            Case False
                aRelease = "(x86)"
            Case IstX64
                aRelease = "(x64)"
        End Select
        aBuilder.Clear()

        ' A development build with a non-blank DevelopmentRelease shows that string as the
        ' version. Otherwise development and release builds both show the version number plus
        ' "Ref:" and SumIDVersion formatted with thousands separators.
        If _App.Version.Entwicklung Then
            If DevelopmentRelease.Trim <> "" Then
                aBuilder.Append(_App.AppWindowExtraText.Trim & " " & aRelease & ", Version " & DevelopmentRelease.Trim)
            Else
                aBuilder.Append(_App.AppWindowExtraText.Trim & " " & aRelease & ", Version " & _App.Version.Version.Trim & ", Ref: " & clsGlobalFunctions.FormatTausendertrennzeichen(_App.SumIDVersion))
            End If
        Else
            aBuilder.Append(_App.AppWindowExtraText.Trim & " " & aRelease & ", Version " & _App.Version.Version.Trim & ", Ref: " & clsGlobalFunctions.FormatTausendertrennzeichen(_App.SumIDVersion))
        End If

        ' Adds a note when the current session has exclusive database access. The version text was
        ' always appended just above, so the separator comma is always added here.
        If _App.Session_IsExclusiveCurrentUser Then
            If aBuilder.Length > 0 Then aBuilder.Append(", ")
            aBuilder.Append("Exklusiver Datenbankzugriff")
        End If

        _MainRibbon.StatusBar_EditionVersion.Caption = aBuilder.ToString

        ' The SQLite variants show the file path in both caption and tooltip. Access and all other
        ' systems show server and database names, unless the admin option hides the server name.
        ' In that case only the database name is shown and the tooltip is not updated.
        Select Case _App.Database.DBMS
            Case Enums.eDBMS.SQLite
                _MainRibbon.StatusBar_Connection.Caption = _App.Database.DataBasePath
                StatusTooltipSetzen(_MainRibbon.StatusBar_Connection, _App.Database.DataBasePath)
            Case Enums.eDBMS.Access
                If Optionen.AdminSettings.IsNoShowServerName Then
                    _MainRibbon.StatusBar_Connection.Caption = _App.Database.DataBaseName
                Else
                    If _App.Database.OLEDBConnection Is Nothing Then
                        _MainRibbon.StatusBar_Connection.Caption = "Keine Datenbankverbindung"
                    Else
                        _MainRibbon.StatusBar_Connection.Caption = _App.Database.DataBaseMachineName & ", Datenbank: " & _App.Database.DataBaseName
                        ' The data source is read by name through CallByName. With Option Strict
                        ' On, a property of the connection object cannot be reached by late
                        ' binding, so it is read this way instead. It works for any connection
                        ' object exposing a DataSource property and fails at run time if none
                        ' exists.
                        StatusTooltipSetzen(
                            _MainRibbon.StatusBar_Connection,
                            CStr(CallByName(_App.Database.OLEDBConnection, "DataSource", CallType.Get)) & ", Datenbank: " & _App.Database.Schema &
                            _App.Database.DataBaseName)
                    End If
                End If
            Case Enums.eDBMS.SQLite_Netzwerk, Enums.eDBMS.SQLite_Portable
                _MainRibbon.StatusBar_Connection.Caption = _App.Database.DataBasePath
                StatusTooltipSetzen(_MainRibbon.StatusBar_Connection, _App.Database.DataBasePath)
            Case Else
                If Optionen.AdminSettings.IsNoShowServerName Then
                    _MainRibbon.StatusBar_Connection.Caption = _App.Database.DataBaseName
                Else
                    If _App.Database.OLEDBConnection Is Nothing Then
                        _MainRibbon.StatusBar_Connection.Caption = "Keine Datenbankverbindung"
                    Else
                        ' With no database name, the connection caption and tooltip keep their
                        ' previous values.
                        If Not _App.Database.DataBaseName Is Nothing Then
                            _MainRibbon.StatusBar_Connection.Caption = CStr(CallByName(_App.Database.OLEDBConnection, "DataSource", CallType.Get)) & ", Datenbank: " & _App.Database.Schema & _App.Database.DataBaseName
                            StatusTooltipSetzen(
                                _MainRibbon.StatusBar_Connection,
                                CStr(CallByName(_App.Database.OLEDBConnection, "DataSource", CallType.Get)) & ", Datenbank: " & _App.Database.Schema & _App.Database.DataBaseName)
                        End If
                    End If
                End If
        End Select

        ' The response time is cleared for every module and shown again only for the record list
        ' and the places view, and only once a time greater than zero has been measured.
        _MainRibbon.StatusBar_Server_Time.Caption = ""
        Select Case NavBarControlEx.SelectedPage
            Case ShortcutBar.eModule.Datensaetze_Kategorien
                If Not _Liste Is Nothing Then
                    ' Formatted with three decimals under German culture. For example, 0.25
                    ' seconds with a 30-second timeout gives "Antwortzeit: 0,250s / TimeOut: 30s".
                    If _Liste.LastServerResponseTime > 0 Then _MainRibbon.StatusBar_Server_Time.Caption = "Antwortzeit: " & _Liste.LastServerResponseTime.ToString("0.000", System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")).Replace(".", ",") & "s / TimeOut: " & _App.Database.CommandTimeOut & "s"
                End If
            Case ShortcutBar.eModule.OrteUndGebiete
                If Not _OrteUndGebiete Is Nothing Then
                    ' For the places view, the time is shown only in the display type that
                    ' includes the place category.
                    If _OrteUndGebiete.LastServerResponseTime > 0 AndAlso _OrteUndGebiete.DisplayType = eOrteDisplayType.MitOrtKategorie Then _MainRibbon.StatusBar_Server_Time.Caption = "Antwortzeit: " & _OrteUndGebiete.LastServerResponseTime.ToString("0.000", System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")).Replace(".", ",") & "s - CommandTimeOut: " & _App.Database.CommandTimeOut & "s"
                End If
        End Select

        ' The login is trimmed and lower-cased before comparison. The admin login therefore shows
        ' just the user name, while everyone else also sees the description of their user group.
        If _App.User.Login.Trim.ToLower <> "admin" Then
            _MainRibbon.StatusBar_UserGroup.Caption = _App.User.UserName & " (" & GetEnumDescription(_App.User.UserGroup) & ")"
        Else
            _MainRibbon.StatusBar_UserGroup.Caption = _App.User.UserName
        End If

        ' The licence icon is set on every refresh, and its tooltip carries the current licence
        ' information.
        _MainRibbon.StatusBar_LicenseImage.ImageOptions.Image = StatusBild(eIcons16._7237_Dialog_Einstellungen)
        StatusTooltipSetzen(_MainRibbon.StatusBar_LicenseImage, _App.Version.LicenseInfo)

        ' Shares the account-item logic with the sign-in change handler, so both paths produce the
        ' same icon and tooltip.
        RefreshStatusBarBenutzerkonto()

        ' A non-blank error text shows a warning icon with the errors as tooltip. Otherwise the
        ' icon and tooltip are removed and the item is hidden. This must run after the visibility
        ' block above, which always set the item to visible.
        If _App.System.SystemErrors.Trim <> "" Then
            _MainRibbon.StatusBar_SystemErrors.ImageOptions.Image = StatusBild(eIcons16._7216_Dreieck_Warnung)
            StatusTooltipSetzen(_MainRibbon.StatusBar_SystemErrors, _App.System.SystemErrors)
            _MainRibbon.StatusBar_SystemErrors.Visibility = BarItemVisibility.Always
        Else
            _MainRibbon.StatusBar_SystemErrors.ImageOptions.Image = Nothing
            _MainRibbon.StatusBar_SystemErrors.SuperTip = Nothing
            _MainRibbon.StatusBar_SystemErrors.Visibility = BarItemVisibility.Never
        End If
    End Sub

    ''' <summary>
    ''' Shows the on or off account image and a tooltip for the authentication server sign-in state.
    ''' The tooltip includes the account name when signed in, and otherwise a note that some
    ''' functions need sign-in. It returns early while the app, the ribbon or the account item does
    ''' not exist.
    ''' </summary>
    Private Sub RefreshStatusBarBenutzerkonto()
        If _App Is Nothing Then Exit Sub
        If _MainRibbon Is Nothing Then Exit Sub
        If _MainRibbon.StatusBar_UserAccount Is Nothing Then Exit Sub

        If _App.AuthServer_IstAngemeldet Then
            _MainRibbon.StatusBar_UserAccount.ImageOptions.Image = _MainRibbon.BildUserAccountAn
            StatusTooltipSetzen(_MainRibbon.StatusBar_UserAccount, "MultiBaseCS Benutzerkonto: " & _App.AuthServer_UserName &
                                vbNewLine & "Angemeldet. Doppelklick öffnet die Optionen im Bereich MultiBaseCS Benutzerkonto.")
        Else
            _MainRibbon.StatusBar_UserAccount.ImageOptions.Image = _MainRibbon.BildUserAccountAus
            StatusTooltipSetzen(_MainRibbon.StatusBar_UserAccount, "MultiBaseCS Benutzerkonto: nicht angemeldet" &
                                vbNewLine & "Einige Funktionen - etwa die Referenzlistenpflege - stehen erst nach der Anmeldung zur Verfügung." &
                                vbNewLine & "Doppelklick öffnet die Optionen im Bereich MultiBaseCS Benutzerkonto.")
        End If
    End Sub

    ''' <summary>
    ''' The sign-in state can change off the UI thread. In that case the update is queued onto the
    ''' form's thread with BeginInvoke and the raising thread does not wait for it. On the UI thread
    ''' the update runs directly. Nothing happens before the ribbon exists.
    ''' </summary>
    Private Sub _App_AuthServer_AnmeldungGeaendert() Handles _App.AuthServer_AnmeldungGeaendert
        If _MainRibbon Is Nothing Then Exit Sub
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(AddressOf RefreshStatusBarBenutzerkonto))
        Else
            RefreshStatusBarBenutzerkonto()
        End If
    End Sub

End Class
