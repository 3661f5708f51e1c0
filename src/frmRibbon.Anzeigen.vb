' Routes requests to open observations, species profiles and map views into the matching workspace
' module, and shuts the application down. Event handlers raised by the input, list, group, map and
' other module controls forward to ShowAddIn, ShowArtensteckbrief and ShowPointInMap, or to
' ShowEingabe, ShowGroup and ShowOrt. Module switches go through StoreAndSelect_Modul. Several
' methods read NavBarControlEx.SelectedPage to decide what to do, so the page selected at call
' time changes the outcome. Shutdown runs FormClosing, then EndApplication, then CloseConnections,
' then CloseAllModule, which stores each module's pending data before disposing it.
Imports System.Runtime.InteropServices
Imports System.Runtime.Versioning
Imports System.Windows.Forms.VisualStyles
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.Standard
Imports NORNERIO.Standard.BaseClasses

Imports NORNERIO.Standard.BaseClasses.Enums
Imports System.Text.Json
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports NORNERIO.Standard.Components

Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm


#Region "Application"

#Region "Menu"

    ''' <summary>
    ''' Opens the observation GUID_Daten in the module that belongs to its add-in type. If the
    ''' administrator has excluded that module, the observation falls back to the plain input view
    ''' and a notice is shown.
    ''' </summary>
    Private Sub ShowAddIn(ByVal GUID_Daten As String, ByVal ID_AddIn As eAddInType)
        Dim Hinweis As String = ""

        ' This first pass only decides whether the target module is disabled, by filling Hinweis.
        ' BirdBase has no admin switch here, so it always goes on to the second pass.
        Select Case ID_AddIn
            Case eAddInType.BirdBase
            Case eAddInType.BirdLife_International, eAddInType.BirdLife_Kartierung, eAddInType.Eurosolar, eAddInType.Nabu, eAddInType.StopppBirdStrike, eAddInType.Schwarzwild, eAddInType.Abschussplan, eAddInType.Wildunfall, eAddInType.Wolf, eAddInType.SäeMoor, eAddInType.Zugvögel, eAddInType.Lynx, eAddInType.Biber
                If Application.Optionen.AdminSettings.ExcludeModul_MonitoringWolf Then Hinweis = "Das Modul [Monitoring: Wolf] wurde vom Administrator deaktiviert." & vbCrLf & "Die Beobachtung wird in der Eingabe-Ansicht geöffnet."
            Case eAddInType.Fischkataster_DragonFly, eAddInType.Fischkataster_EV
                If Application.Optionen.AdminSettings.ExcludeModul_Fischkataster Then Hinweis = "Das Modul [Fischkataster] wurde vom Administrator deaktiviert." & vbCrLf & "Die Beobachtung wird in der Eingabe-Ansicht geöffnet."
            Case eAddInType.BatBase
                If Application.Optionen.AdminSettings.ExcludeModul_BatBase Then Hinweis = "Das Modul [BatBase] wurde vom Administrator deaktiviert." & vbCrLf & "Die Beobachtung wird in der Eingabe-Ansicht geöffnet."
            Case Else
                If Application.Optionen.AdminSettings.ExcludeModul_Erweiterungen Then Hinweis = "Das Modul [Erweiterungen] wurde vom Administrator deaktiviert." & vbCrLf & "Die Beobachtung wird in der Eingabe-Ansicht geöffnet."
                'Liste und Gruppe: hier keinen Hinweis ausgeben, weil der Administrator melnelioCmd_AnzeigeListe und melnelioCmd_AnzeigeGruppe nicht deaktivieren kann - also Beobachtung immer anzeigen.
        End Select

        ' A non-empty notice means the module is blocked: the record is shown in the input view
        ' first, and then the message appears.
        If Hinweis.Trim <> "" Then
            ShowEingabe(GUID_Daten)
            ZeigeMeldung("Modul deaktiviert", Hinweis, Microsoft.Samples.TaskDialogIcon.InformationGlyph, Microsoft.Samples.TaskDialogCommonButtons.Ok)
        Else
            ' This second pass does the actual routing. Every branch except BirdBase silently does
            ' nothing in the Free edition.
            Select Case ID_AddIn
                Case eAddInType.BirdLife_International, eAddInType.BirdLife_Kartierung, eAddInType.Eurosolar, eAddInType.Nabu, eAddInType.StopppBirdStrike, eAddInType.Schwarzwild, eAddInType.Abschussplan, eAddInType.Wildunfall, eAddInType.Wolf, eAddInType.SäeMoor, eAddInType.Zugvögel, eAddInType.Lynx, eAddInType.Biber
                    If _App.Version.AppEdition = clsEnums.eAppEdition.Free Then Exit Sub
                    ' Without a record GUID there is nothing for the monitoring module to load, so
                    ' the module is not even switched.
                    If GUID_Empty(GUID_Daten) Then Exit Sub

                    ' StoreAndSelect_Modul returns False when the switch does not happen. In that
                    ' case the target module is left untouched and nothing is loaded.
                    If Not StoreAndSelect_Modul(eModule.MonitoringWolf) Then Exit Sub

                    _MonitoringWolf.LoadData(GUID_Daten)

                Case eAddInType.Fischkataster_DragonFly, eAddInType.Fischkataster_EV
                    If _App.Version.AppEdition = clsEnums.eAppEdition.Free Then Exit Sub
                    If GUID_Empty(GUID_Daten) Then Exit Sub

                    If Not StoreAndSelect_Modul(eModule.Fischkataster) Then Exit Sub

                    _Fischkataster.LoadBeobachtung(GUID_Daten)

                Case eAddInType.BatBase
                    If _App.Version.AppEdition = clsEnums.eAppEdition.Free Then Exit Sub

                    ' The ring number is read from tblDaten before the switch, so the value is
                    ' ready as soon as the BatBase module is selected.
                    Dim strRingnummer As String
                    strRingnummer = _App.NetObjects.Access.DLookup _
                                        (_App.Database.OLEDBConnection,
                                        "Ringnummer",
                                        "tblDaten",
                                        "GUID_Daten = " & FormatGUID(GUID_Daten, _App.Database.DBMS, ",", True),
                                        0,
                                        Nothing,
                                        True)

                    If Not StoreAndSelect_Modul(eModule.BatBase) Then Exit Sub

                    If Not _BatBase Is Nothing Then
                        ' An empty ring number leaves whatever the BatBase module already shows.
                        If strRingnummer <> "" Then _BatBase.Ringnummer = strRingnummer
                    End If

                ' BirdBase skips the edition and GUID checks and passes the record GUID straight
                ' to the module.
                Case eAddInType.BirdBase
                    If Not StoreAndSelect_Modul(eModule.BirdBase) Then Exit Sub

                    If Not _BirdBase Is Nothing Then _BirdBase.LoadBeobachtung(GUID_Daten, 0)

                Case eAddInType.FFHMonitoring
                    If _App.Version.AppEdition = clsEnums.eAppEdition.Free Then Exit Sub
                    ' These add-ins are keyed by the record's group rather than by the record
                    ' itself. NZ turns a database null into an empty string, so the Trim test
                    ' below is safe.
                    Dim strGUID_Group As String
                    strGUID_Group = NZ(_App.NetObjects.Access.DLookup _
                                      (_App.Database.OLEDBConnection,
                                      "GUID_Group",
                                      "tblDaten",
                                      "GUID_Daten = " & FormatGUID(GUID_Daten, _App.Database.DBMS, ",", True),
                                      0,
                                      Nothing,
                                      True),
                                      "").ToString

                    ' A record without a group cannot be shown in the extension module, so nothing
                    ' happens.
                    If strGUID_Group.Trim = "" Then Exit Sub
                    If Not StoreAndSelect_Modul(eModule.Erweiterungen) Then Exit Sub

                    If Not _Zusatzmodule Is Nothing Then
                        _Zusatzmodule.AddInType = eAddInType.FFHMonitoring
                        _Zusatzmodule.GUID_Aufnahme = strGUID_Group
                    End If

                Case eAddInType.Eurosolar_alt
                    If _App.Version.AppEdition = clsEnums.eAppEdition.Free Then Exit Sub
                    Dim strGUID_Group As String
                    strGUID_Group = NZ(_App.NetObjects.Access.DLookup _
                                      (_App.Database.OLEDBConnection,
                                      "GUID_Group",
                                      "tblDaten",
                                      "GUID_Daten = " & FormatGUID(GUID_Daten, _App.Database.DBMS, ",", True),
                                      0,
                                      Nothing,
                                      True),
                                      "").ToString

                    If strGUID_Group.Trim = "" Then Exit Sub
                    If Not StoreAndSelect_Modul(eModule.Erweiterungen) Then Exit Sub

                    If Not _Zusatzmodule Is Nothing Then
                        _Zusatzmodule.AddInType = eAddInType.Eurosolar_alt
                        _Zusatzmodule.GUID_Aufnahme = strGUID_Group
                    End If

                ' All remaining add-in types are keyed by the record's location (GUID_Ort). The
                ' original add-in type is passed on, so the extension module knows which form to
                ' show.
                Case Else
                    If _App.Version.AppEdition = clsEnums.eAppEdition.Free Then Exit Sub
                    Dim strGUID_Ort As String
                    strGUID_Ort = NZ(_App.NetObjects.Access.DLookup _
                                    (_App.Database.OLEDBConnection,
                                    "GUID_Ort",
                                    "tblDaten",
                                    "GUID_Daten = " & FormatGUID(GUID_Daten, _App.Database.DBMS, ",", True),
                                    0,
                                    Nothing,
                                    True),
                                    "").ToString

                    If strGUID_Ort.Trim = "" Then Exit Sub
                    If Not StoreAndSelect_Modul(eModule.Erweiterungen) Then Exit Sub

                    If Not _Zusatzmodule Is Nothing Then
                        _Zusatzmodule.AddInType = ID_AddIn
                        _Zusatzmodule.GUID_Ort = strGUID_Ort
                    End If

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Shows the species profile page for nArt, either by copying its address, opening it in the
    ''' external browser, or loading it in the internal browser page. When nArt is 0, the species is
    ''' taken from the currently selected module, if one can be found.
    ''' </summary>
    Private Sub ShowArtensteckbrief(ByVal BrowserType As eBrowserType, ByVal nArt As Integer)
        ' If the administrator has disabled browser access, only a warning is shown and no address
        ' is built.
        If _App.System.NoBrowserConnection = True Then
            ZeigeMeldung("Browser-Funktion deaktiviert",
                         "Für Ihre MultiBaseCS Installation wurde die Browser-Funktion durch den Administrator deaktiviert." & vbNewLine & vbNewLine &
                            "Ein Zugriff auf das Internetangebot von www.produktportal.example ist daher nicht möglich.",
                         Microsoft.Samples.TaskDialogIcon.WarningGlyph,
                         Microsoft.Samples.TaskDialogCommonButtons.Ok)
            Exit Sub
        End If

        Dim strURL As String

        ' Each page has its own way to find the current species. Pages not listed keep the nArt
        ' that was passed in.
        Select Case NavBarControlEx.SelectedPage
            Case eModule.EingabeRapidfeuer
                StoreAndSelect_Modul(eModule.Browser)
                If NavBarControlEx.SelectedPage <> eModule.Browser Then Exit Sub
                ' The browser page is selected before the input control is read. If _Eingabe is
                ' Nothing, the null-propagating read yields 0, and the method exits.
                If nArt = 0 Then nArt = _Eingabe?.ID_Art
                If nArt = 0 Then Exit Sub


            ' On the list page, a single selected row overrides the passed nArt. With zero or
            ' several rows selected, the passed value stays.
            Case eModule.Datensaetze_Kategorien
                If Not _Liste Is Nothing Then
                    If _Liste.NumSelected = 1 Then
                        nArt = _Liste.SelectedValues("ID_Art")
                    End If
                End If

            Case eModule.Stammdaten
                If nArt = 0 Then
                    If Not _Stammdaten Is Nothing Then
                        Select Case _Stammdaten.Type
                            Case eMasterData.Arten,
                                eMasterData.Nistkasten,
                                 eMasterData.SitecodeFFH,
                                 eMasterData.Sitecode_TKT,
                                 eMasterData.Schwarzwild_Wildart,
                                 eMasterData.Schwarzwild_Sprechmuster,
                                 eMasterData.Rote_Liste,
                                 eMasterData.Schutzstatus
                                ' Only master-data tables that carry an ID_Art column are read.
                                ' The value is used only when it is numeric, so an empty or
                                ' multi-value selection leaves nArt at 0.
                                If IsNumber(_Stammdaten.SelectedValues("ID_Art", "|", False)) = True Then nArt = _Stammdaten.SelectedValues("ID_Art", "|", False)

                        End Select
                    End If
                End If

            Case eModule.Referenzlistenpflege
                If Not _Referenzpflege Is Nothing Then
                    Dim objData = _Referenzpflege.ArtNode
                    If Not objData Is Nothing Then
                        nArt = objData.ID_Art
                    End If
                End If

        End Select


        ' For example, nArt = 123 produces an address with the segment 123, then artname, then the
        ' ASCII name of the configured federal state. nArt = 0 produces the site's start page.
        If nArt > 0 Then
            strURL = "https://www.artensteckbrief.de/" & nArt & "/artname/" & GetBundeslandNameAscii(_App.System.Bundesland)
        Else
            strURL = "https://www.artensteckbrief.de"
        End If

        Select Case BrowserType
            Case eBrowserType.CopyURL
                ' The clipboard is cleared first, so only the plain text address remains on it.
                Clipboard.Clear()
                Clipboard.SetText(strURL)

            Case eBrowserType.BrowserExtern
                clsProzess.Oeffnen(strURL)

            Case eBrowserType.BrowserIntern
                ' If the module switch is refused, the browser page is not selected and the method
                ' stops without navigating.
                StoreAndSelect_Modul(eModule.Browser)
                If NavBarControlEx.SelectedPage <> eModule.Browser Then Exit Sub

                ' The species id is kept in the browser's Tag. Navigation happens only when the
                ' address differs, so repeated requests for the same species do not reload the
                ' page.
                If Not _Browser.Source Is Nothing Then
                    _Browser.Tag = nArt
                    If _Browser.Source.AbsoluteUri <> strURL Then
                        _Browser.Source = New Uri(strURL)
                    End If
                Else
                    _Browser.Source = New Uri(strURL)
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Fills the shared map dialog with a find point and location geometries, then shows it
    ''' depending on the current page. On the input and group pages, a confirmed edit writes the
    ''' moved point back.
    ''' </summary>
    Private Sub ShowPointInMap(Optional ByVal sGUIDOrt As String = "",
                               Optional ByVal sGUID_TG As String = "",
                               Optional ByVal sGUID_Daten As String = "",
                               Optional ByRef X As Double = 0,
                               Optional ByRef Y As Double = 0,
                               Optional ByRef nEPSG As Long = 4326,
                               Optional ByVal bCanEdit As Boolean = False)

        Dim pGeo As NetTopologySuite.Geometries.Geometry = Nothing
        Dim pPos As NetTopologySuite.Geometries.Coordinate = Nothing
        Dim bWithPosition As Boolean = False

        ' Loading geometries can hit the database, so a wait cursor is shown until the dialog is
        ' about to open.
        Cursor.Current = Cursors.WaitCursor
        ' One map object is created on first use and reused afterwards. Its geometry layers are
        ' cleared below, so points from an earlier call do not show up again.
        If _MapGlobal Is Nothing Then
            _MapGlobal = New clsMap
            _MapGlobal.Application = _App
        End If

        With _MapGlobal
            .ClearGeometries(clsMap.eGeometrieTypes.TGGeo)
            .ClearGeometries(clsMap.eGeometrieTypes.OrteAA)
            .ClearGeometries(clsMap.eGeometrieTypes.OrtePunkte)
            .ClearGeometries(clsMap.eGeometrieTypes.LocationGeo)

            ' Explicit coordinates take precedence over a lookup by GUID_Daten. Only X = 0
            ' together with Y = 0 counts as "no position". For example, X = 8.4, Y = 49.0 with
            ' EPSG 4326 are set directly, and the record lookup is skipped.
            If (X <> 0 Or Y <> 0) And nEPSG > 0 Then
                .SetFundpunkt(X, Y, nEPSG)
                bWithPosition = True

            ElseIf GUID_Empty(sGUID_Daten) = False Then
                pPos = _App.NetObjects.Functions.GetFundpunktFromGUID_Daten(_App, sGUID_Daten)
                If Not pPos Is Nothing Then
                    ' The point looked up by GUID_Daten is always set as EPSG 4326.
                    .SetFundpunkt(pPos.X, pPos.Y, 4326)
                    bWithPosition = True
                End If

            End If

            ' A location or transect geometry also counts as a position, so the list pages will
            ' open the dialog even without a find point.
            If GUID_Empty(sGUIDOrt) = False Then
                'Punktbeobachtung und Standort
                pGeo = _App.NetObjects.Functions.GetGeometryFromGUID_Ort(_App.Database, sGUIDOrt)
                .AddGeometrie(pGeo, 30, True, False)
                bWithPosition = True
            End If

            If GUID_Empty(sGUID_TG) = False Then
                'Transektgänge
                pGeo = _App.NetObjects.Functions.GetGeometryFromGUID_Ort(_App.Database, sGUID_TG)
                .AddGeometrie(pGeo, 30, True, False)
                bWithPosition = True
            End If

        End With


        Cursor.Current = Cursors.Default

        ' Pages not listed here load the geometries but never show the dialog.
        Select Case NavBarControlEx.SelectedPage
            Case eModule.EingabeRapidfeuer
                If Not _Eingabe Is Nothing Then
                    With _MapGlobal
                        .AllowEdit = bCanEdit
                        ' The point is written back only when editing was allowed and the dialog
                        ' was confirmed. The tolerance and value 5 are passed unchanged to
                        ' Set_Fundpunkt.
                        If .ShowDialog(Me) = True Then
                            If bCanEdit = True Then _Eingabe.Set_Fundpunkt(.Fundpunkt_X, .Fundpunkt_Y, eToleranz.Tolerant, 5)
                        End If
                    End With
                End If

            Case eModule.Gruppenansicht
                If Not _Gruppe Is Nothing Then
                    With _MapGlobal
                        .AllowEdit = bCanEdit
                        If .ShowDialog(Me) = True Then
                            'Die Karte wurde editiert (Fundpunkte verschieben, hinzufügen, löschen). Die Geometrien sind danach in clsMapp abgelegt
                            If bCanEdit = True Then _Gruppe.Set_Fundpunkt(.Fundpunkt_X, .Fundpunkt_Y, eToleranz.Tolerant, 5)
                        End If
                    End With
                End If

            ' These pages only view the map: nothing is editable, and without any point or
            ' geometry the dialog is skipped entirely.
            Case eModule.Datensaetze_Kategorien, eModule.OrteUndGebiete, eModule.FFHMonitoring
                If bWithPosition = False Then Exit Sub

                With _MapGlobal
                    .AllowEdit = False
                    .ShowDialog(Me)
                End With
        End Select
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub _Eingabe_EingabeChanged() Handles _Eingabe.BeobachtungChanged

        RefreshButtons()


    End Sub

    Private Sub _Eingabe_BeobachtungStored() Handles _Eingabe.BeobachtungStored
        ' Setting MustReload marks the list as stale, so the saved observation appears the next
        ' time the list is shown.
        If Not _Liste Is Nothing Then _Liste.MustReload = True
        RefreshButtons()

    End Sub

    Private Sub _Eingabe_FilterArt(ByVal ID_Art As Integer) Handles _Eingabe.FilterArt
        ' The list page is selected first. If the switch fails, _Liste may still be Nothing, and
        ' the null-conditional call then does nothing.
        StoreAndSelect_Modul(eModule.Datensaetze_Kategorien)
        _Liste?.SetFilter(clsBeobachtungenList.eFilterModus.ArtFilter, ID_Art.ToString, "", "", False)
    End Sub

    Private Sub _Eingabe_MapTypeChanged() Handles _Eingabe.MapTypeChanged
        _App?.AddApplicationLog(cRegistryName, "_Eingabe.MapTypeChanged", "Do: RefreshButtons", "")

        RefreshButtons()
    End Sub

    Private Sub _Eingabe_ShowAddIn(ByVal ID_AddIn As Integer, ByVal GUID_Daten As String) Handles _Eingabe.ShowAddIn

        ' The two parameters arrive in the opposite order to _Liste_ShowAddIn, so they are swapped
        ' here before routing into ShowAddIn.
        _Liste_ShowAddIn(GUID_Daten, ID_AddIn)
    End Sub

    Private Sub _Eingabe_ShowArtensteckbrief(ByVal ID_Art As Integer) Handles _Eingabe.ShowArtensteckbrief
        ShowArtensteckbrief(eBrowserType.BrowserIntern, ID_Art)
    End Sub

    Private Sub _Eingabe_ShowGroup(ByVal GUID_Group As String) Handles _Eingabe.ShowGroup, _FFHMonitoring.ShowGroup, _Liste.ShowGroup
        ShowGroup(GUID_Group)
    End Sub
    Private Sub _Eingabe_ShowInMap(xWGS84 As Double, yWGS84 As Double, GUID_Ort As String, CanEdit As Boolean) Handles _Eingabe.ShowInMap
        ' Only the location, coordinates and edit flag are passed. The omitted EPSG keeps its
        ' default of 4326, which matches the WGS84 values from the input control.
        ShowPointInMap(GUID_Ort, , , xWGS84, yWGS84, , CanEdit)
    End Sub

    Private Sub _Gruppe_GroupChanged() Handles _Gruppe.GroupChanged
        If Not _Liste Is Nothing Then _Liste.MustReload = True
        _App?.AddApplicationLog(cRegistryName, "_Gruppe.GroupChanged", "Do: RefreshButtons", "")

        RefreshButtons()
    End Sub
    Private Sub _Gruppe_GroupStored() Handles _Gruppe.GroupStored
        If Not _Liste Is Nothing Then _Liste.MustReload = True
        _App?.AddApplicationLog(cRegistryName, "_Gruppe.GroupStored", "Do: RefreshButtons", "")

        RefreshButtons()
    End Sub

    Private Sub _Gruppe_ShowInMap(xWGS84 As Double, yWGS84 As Double, GUID_Ort As String, CanEdit As Boolean) Handles _Gruppe.ShowInMap
        ShowPointInMap(GUID_Ort, , , xWGS84, yWGS84, , CanEdit)
    End Sub

    ''' <summary>
    ''' Takes the list's title and back command for the form header, then refreshes buttons and
    ''' status bar. It also sets _RefreshFundpunkte, which flags that the find points must be
    ''' rebuilt for the new list.
    ''' </summary>
    Private Sub _Liste_ListLoaded(Title As String, BackCommand As String) Handles _Liste.ListLoaded
        HeaderText = Title
        _BackCommand = BackCommand

        _App?.AddApplicationLog(cRegistryName, "_Liste.ListLoaded", "Do: RefreshButtons", "")

        RefreshButtons()

        RefreshStatusBar("")
        _RefreshFundpunkte = True
    End Sub

    Private Sub _Liste_SelectionChanged() Handles _Liste.SelectionChanged
        RefreshStatusBar("")

        _App?.AddApplicationLog(cRegistryName, "_Liste.SelectionChanged", "Do: RefreshButtons", "")

        RefreshButtons()
    End Sub

    ''' <summary>
    ''' Shared by the list and group controls, so both routes into ShowAddIn with the same rules for
    ''' disabled modules and editions.
    ''' </summary>
    Private Sub _Liste_ShowAddIn(GUID_Daten As String, ID_AddIn As Integer) Handles _Liste.ShowAddIn, _Gruppe.ShowAddIn
        ShowAddIn(GUID_Daten, ID_AddIn)
    End Sub

    ''' <summary>
    ''' Every module that can ask to show a single record lands here, so all of them open it in the
    ''' same input view.
    ''' </summary>
    Private Sub _Liste_ShowEingabe(ByVal GUID_Daten As String) Handles _Zusatzmodule.ShowDatensatz, _MonitoringWolf.ShowDatensatz, _Gruppe.ShowDatensatz, _Liste.ShowEingabe, _FFHMonitoring.ShowEingabe, _Fischkataster.ShowDatensatz
        ShowEingabe(GUID_Daten)
    End Sub

    Private Sub _Liste_ShowOrt(GUID_Ort As String) Handles _Liste.ShowOrt
        ShowOrt(GUID_Ort)
    End Sub

    ''' <summary>
    ''' Decides where a record clicked on either map opens. An add-in id wins first, then a group,
    ''' then the plain input view. For example, ID_AddIn = 0 with a non-empty GUID_Group opens the
    ''' group view.
    ''' </summary>
    Private Sub _Karte_ShowBeobachtung(GUID_Daten As String) Handles _WebTileKarte.ShowBeobachtung, _Karte.ShowBeobachtung
        Dim udtData As clsFunctions.udtModulData

        If GUID_Daten.Trim = "" Then Exit Sub
        udtData = _App.NetObjects.Functions.GetModulData(_App, GUID_Daten)

        If udtData.ID_AddIn > 0 Then
            ShowAddIn(udtData.GUID_Daten, udtData.ID_AddIn)
        ElseIf udtData.GUID_Group.Trim <> "" Then
            ShowGroup(udtData.GUID_Group)
        Else
            ShowEingabe(GUID_Daten)
        End If

    End Sub

#End Region

#Region "Form"

    ''' <summary>
    ''' Returns False when the user declines the quit confirmation, so the caller can cancel
    ''' closing. Otherwise it logs the logout, ends the session, closes the modules and connections,
    ''' and disposes the application object, in that order.
    ''' </summary>
    Private Function EndApplication() As Boolean
        ' BeendenOhneRueckfrage sets this flag to skip the confirmation dialog.
        If Not _NoQueryEndApplication Then
            If _App.MsgBoxCheckBox(clsApplication.eMsgBoxCheckBox.ProgrammBeenden, "") <> DialogResult.OK Then Return False
        End If

        _App?.AddUserLoginLog(Application.User.GUID_User, clsApplication.eUserLoginAction.Logout)
        _App?.Session_LogOff()

        CloseConnections()

        _App?.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' A cancelled shutdown is recorded in ApplicationCloseCanceled. A completed one saves the
    ''' start screen, releases the progress sink and saves the navigation area height.
    ''' </summary>
    Private Sub frmRibbon_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If Not EndApplication() Then
            e.Cancel = True
            _App.Update.ApplicationCloseCanceled = True
        Else
            StartbildschirmSpeichern()

            If Not _ProgressSink Is Nothing Then
                ' The watchdog is switched off before the sink is popped from ProgressService, and
                ' the field is cleared so it is not released twice.
                _ProgressSink.WachhundAktiv(False)
                ProgressService.Pop(_ProgressSink)
                _ProgressSink = Nothing
            End If

            NavBarControlEx?.SpeichereBereichshoehe()
        End If
    End Sub

    ''' <summary>
    ''' Module shortcuts get the first chance at a key. Returning True consumes the key, so the
    ''' ribbon never sees it.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        If TryHandleModulShortcut(keyData) Then
            Return True
        Else
            Return MyBase.ProcessCmdKey(msg, keyData)
        End If
    End Function

#End Region


    ''' <summary>
    ''' Closes the form without the quit confirmation, but still goes through the full shutdown in
    ''' FormClosing.
    ''' </summary>
    Public Sub BeendenOhneRueckfrage()
        _NoQueryEndApplication = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Stores each module's pending data, then disposes the module and sets its field to Nothing.
    ''' The null-conditional calls make this safe to run when only some modules were ever opened.
    ''' </summary>
    Public Sub CloseAllModule()
        ' The shared object collection is cleared before any module is stored or disposed.
        _App?.Objects?.Clear()
        _Eingabe?.Beobachtung_Store(False)
        _Eingabe?.Dispose()
        _Eingabe = Nothing

        _Liste?.AdditionalFields_Store()
        _Liste?.Dispose()
        _Liste = Nothing

        _Gruppe?.Group_Store(False)
        _Gruppe?.Dispose()
        _Gruppe = Nothing

        _Zusatzmodule?.Aufnahme_Store()
        _Zusatzmodule?.AdditionalFields_Store()
        _Zusatzmodule?.Dispose()
        _Zusatzmodule = Nothing

        _MonitoringWolf?.Store(False)
        _MonitoringWolf?.Dispose()
        _MonitoringWolf = Nothing

        _Fischkataster?.Store(False)
        _Fischkataster?.AdditionalFields_Store()
        _Fischkataster?.Dispose()
        _Fischkataster = Nothing

        _Stammdaten?.ClearGrid()
        _Stammdaten?.Dispose()
        _Stammdaten = Nothing

        _OrteUndGebiete?.Dispose()
        _OrteUndGebiete = Nothing

        _Regionen?.Dispose()
        _Regionen = Nothing

        _Briefe?.Dispose()
        _Briefe = Nothing

        _Importe?.Dispose()
        _Importe = Nothing

        _FileManager?.Dispose()
        _FileManager = Nothing

        _Auswertungen?.Dispose()
        _Auswertungen = Nothing

        _ExportMap?.Dispose()
        _ExportMap = Nothing

        _BatBase?.Beringung_Store(False)
        _BatBase?.Dispose()
        _BatBase = Nothing

        _FFHMonitoring?.FFH_Bewertungen_Store()
        _FFHMonitoring?.Dispose()
        _FFHMonitoring = Nothing

        _BirdBase?.Dispose()
        _BirdBase = Nothing

        _Etiketten?.Dispose()
        _Etiketten = Nothing

        _Karte?.Dispose()
        _Karte = Nothing


        _WebTileKarte?.Dispose()
        _WebTileKarte = Nothing

        _KorrekturElemente?.Dispose()
        _KorrekturElemente = Nothing

        _Referenzpflege?.Dispose()
        _Referenzpflege = Nothing

        ' An import that is still running keeps its instance. Only an idle import is disposed.
        If Not _ImportBirdBase Is Nothing Then
            If _ImportBirdBase.IsDoWork = False Then
                _ImportBirdBase.Dispose()
                _ImportBirdBase = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stops web file transfers, closes all modules, and for SQL Server also stops a local database
    ''' instance if one is installed. Any error in the stop step is swallowed.
    ''' </summary>
    Public Sub CloseConnections()
        Dim pProzess As Process = Nothing

        If Not Application Is Nothing Then
            ' Web transfers are stopped and disabled before the modules close, so no new file
            ' requests start during shutdown.
            Application.NetObjects.FilesWeb.StopRequested = True
            Application.NetObjects.FilesWeb.Enabled = False
        End If

        CloseAllModule()

        Try
            Select Case _App.Database.DBMS
                Case eDBMS.Access
                Case eDBMS.SQLiteDB

                Case eDBMS.SQLServerCE
                Case eDBMS.SQLServer
                    ' Only for SQL Server with a local database install: SqlLocalDB.exe is run
                    ' hidden with the argument stop. The other database types need no step here.
                    If IsLocalDBInstalled() = True Then
                        'Especially for LocalDB
                        pProzess = New Process
                        pProzess.StartInfo = New ProcessStartInfo("SqlLocalDB.exe", "stop")
                        pProzess.StartInfo.UseShellExecute = False
                        pProzess.StartInfo.CreateNoWindow = True
                        pProzess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

                        pProzess.Start()

                        ' The stop command gets up to 5000 ms. After that the process is killed,
                        ' so closing cannot hang on it.
                        If pProzess.WaitForExit(5000) = False Then pProzess.Kill()
                        pProzess.Dispose()
                        pProzess = Nothing
                    End If
            End Select

        Catch ex As Exception
            ' If starting or waiting on the process fails, it is still disposed, and the exception
            ' goes no further.
            If Not pProzess Is Nothing Then
                pProzess.Dispose()
                pProzess = Nothing
            End If

        End Try
    End Sub


#End Region


End Class
