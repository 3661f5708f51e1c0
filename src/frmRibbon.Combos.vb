' Private helpers of the ribbon form. They fill ribbon combo boxes and drop buttons, set the
' module heading text, point the embedded browser at an address, apply display settings to the
' selected map layer, and show task dialogs. Most list fillers share one pattern: clear the
' control, add a "no selection" entry with key 0, add the data entries, then select the current
' value, falling back to 0 when that value is not present. The heading helpers all write
' HeaderText from the state of the matching module object. The dialog helpers all go through
' _App.ShowTaskDialog with this form as the owner.
#Region "Imports"

Imports NORNERIO.MultiBaseCS.Tables.clsTables
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Controls
Imports NORNERIO.Standard.GIS
Imports NORNERIO.Standard.GIS.WebTile
Imports NORNERIO.Standard
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.UserControls.Objects
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports NORNERIO.MultiBaseCS.Interfaces
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Repository
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports NORNERIO.Standard.Components

#End Region

Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Member"

#End Region

#Region "Eigenschaften"


#End Region

#Region "Funktionen - Private"

    ''' <summary>
    ''' Maps a menu tag to a module. Only tags strictly between 16000 and 17000 count, and 16000 is
    ''' subtracted from them. For example, tag 16005 gives module value 5. The bounds 16000 and
    ''' 17000 themselves, and every other tag, return 0.
    ''' </summary>
    Private Function Menu_Get_Modul(Tag As Integer) As eModule

        If Tag > 16000 And Tag < 17000 Then
            Tag = Tag - 16000
            Return CType(Tag, eModule)
        End If
        Return 0

    End Function

    Private Sub Browser_Navigate(URL As String)

        ' When the user leaves another module, its data is stored first. If StoreModulData returns
        ' False, navigation is cancelled and the current module stays active. When the browser
        ' page is already active, the store step is skipped.
        If NavBarControlEx.SelectedPage <> eModule.Browser Then
            If StoreModulData(NavBarControlEx.SelectedPage) = False Then
                Exit Sub
            End If
        End If

        ' Select_Modul is called with module 0. After that call, _Browser must exist, otherwise
        ' the method returns without navigating.
        Select_Modul(0, Nothing, "")
        If _Browser Is Nothing Then Exit Sub

        ' https:// vorsetzen, falls kein Schema angegeben ist
        Dim NewURL As String = URL.Trim()
        If Not (NewURL.ToLower().StartsWith("https://") OrElse NewURL.ToLower().StartsWith("http://")) Then
            NewURL = "https://" & NewURL
        End If

        ' URL grundsätzlich prüfen
        Dim uriResult As Uri = Nothing
        ' Only absolute URIs are accepted. The error message quotes the trimmed text the user
        ' typed, not the version with the added prefix.
        If Not Uri.TryCreate(NewURL, UriKind.Absolute, uriResult) Then
            ZeigeMeldung("Ungültige Internetadresse", $"Die Adresse »{URL.Trim()}« ist keine gültige Internetadresse.", Global.Microsoft.Samples.TaskDialogIcon.Information, Global.Microsoft.Samples.TaskDialogCommonButtons.OK)
            Exit Sub
        End If

        ' The parsed Uri object is assigned, not the string, so the browser receives the validated
        ' value.
        _Browser.Source = uriResult

    End Sub

    ''' <summary>
    ''' Rebuilds the five reference-maintenance combos from the reference editor's lists and selects
    ''' the entries matching the current record. Each combo is skipped when its ribbon control is
    ''' Nothing, so the others are still filled.
    ''' </summary>
    Private Sub ReloadComboReferenz()

        ' Both the reference module and the main ribbon must exist. Otherwise nothing is touched
        ' and the update flag is not raised.
        If _Referenzpflege Is Nothing OrElse _MainRibbon Is Nothing Then
            Exit Sub
        End If

        ' Stays True for the whole refill. The Finally block resets it even when filling fails
        ' halfway.
        _ReferenzComboUpdating = True

        Try

            ' Comboboxen erstellen und aktuellen Wert ermitteln

            ' Tabelle:
            If Not _MainRibbon.Referenzpflege_ListenauswahlCombo Is Nothing Then

                ' Liste für Sortierung aufbauen
                Dim lTable = New List(Of KeyValuePair(Of Integer, String))

                'Combolisten leeren
                _Ribbon.ComboBoxClear(_MainRibbon.Referenzpflege_ListenauswahlCombo)

                ' Combolisten befüllen
                _Ribbon.ComboBoxAddItem(_MainRibbon.Referenzpflege_ListenauswahlCombo, 0, cKeineAuswahl)
                ' Table entries are keyed by the eTables value converted to Integer. Their text is
                ' the table caption from the editor's database table list.
                For Each Item As eTables In _Referenzpflege.ReferenzEditor.User_EditReferenceTables
                    lTable.Add(New KeyValuePair(Of Integer, String)(Item, _Referenzpflege.ReferenzEditor.DataBase_Tables.Table(Item).Caption))
                Next

                ' Combo-Inhalte sortieren
                For Each lItem As KeyValuePair(Of Integer, String) In SortiereAuswahl(lTable)
                    ' Only the data entries pass through SortiereAuswahl. The "no selection" entry
                    ' with key 0 is added before the loop, so it stays at the top.
                    _Ribbon.ComboBoxAddItem(_MainRibbon.Referenzpflege_ListenauswahlCombo, lItem.Key, lItem.Value)
                Next

                ' Combos auf aktuellen Datensatz setzen
                If _Referenzpflege.ID_UF = 0 And _Referenzpflege.ID_Biotop = 0 AndAlso Not _Referenzpflege.Table Is Nothing Then
                    ' The table is shown only when neither a user-field list nor a biotope list is
                    ' active (both IDs are 0) and a table object exists. Otherwise the combo falls
                    ' back to 0.
                    _Ribbon.ComboBoxValue(_MainRibbon.Referenzpflege_ListenauswahlCombo) = CInt(_Referenzpflege.Table.Table)
                Else
                    _Ribbon.ComboBoxValue(_MainRibbon.Referenzpflege_ListenauswahlCombo) = 0
                End If
            End If

            ' Biotope:
            If Not _MainRibbon.Referenzpflege_BiotopauswahlCombo Is Nothing Then

                ' Liste für Sortierung aufbauen
                Dim lBiotope = New List(Of KeyValuePair(Of Integer, String))

                'Combolisten leeren
                _Ribbon.ComboBoxClear(_MainRibbon.Referenzpflege_BiotopauswahlCombo)

                ' Combolisten befüllen
                _Ribbon.ComboBoxAddItem(_MainRibbon.Referenzpflege_BiotopauswahlCombo, 0, cKeineAuswahl)
                ' Biotope lists are keyed by their list ID, with their name fetched from the
                ' editor one by one.
                For Each Item As Integer In _Referenzpflege.ReferenzEditor.User_EditBiotopLists
                    lBiotope.Add(New KeyValuePair(Of Integer, String)(Item, _Referenzpflege.ReferenzEditor.Get_BiotopName(Item)))
                Next

                ' Combo-Inhalte sortieren
                For Each lItem As KeyValuePair(Of Integer, String) In SortiereAuswahl(lBiotope)
                    _Ribbon.ComboBoxAddItem(_MainRibbon.Referenzpflege_BiotopauswahlCombo, lItem.Key, lItem.Value)
                Next


                ' Combos auf aktuellen Datensatz setzen
                _Ribbon.ComboBoxValue(_MainRibbon.Referenzpflege_BiotopauswahlCombo) = _Referenzpflege.ID_Biotop
            End If

            ' UserReferences:
            If Not _MainRibbon.Referenzpflege_UserRefAuswahlCombo Is Nothing Then

                ' Liste für Sortierung aufbauen
                Dim lUserRef = New List(Of KeyValuePair(Of Integer, String))

                'Combolisten leeren
                _Ribbon.ComboBoxClear(_MainRibbon.Referenzpflege_UserRefAuswahlCombo)

                ' Combolisten befüllen
                _Ribbon.ComboBoxAddItem(_MainRibbon.Referenzpflege_UserRefAuswahlCombo, 0, cKeineAuswahl)
                ' The same pattern as the biotope lists, using user-field IDs and names. The
                ' selected value is ID_UF, and 0 means "no selection".
                For Each Item As Integer In _Referenzpflege.ReferenzEditor.User_EditUserRefLists
                    lUserRef.Add(New KeyValuePair(Of Integer, String)(Item, _Referenzpflege.ReferenzEditor.Get_UserFieldName(Item)))
                Next

                ' Combo-Inhalte sortieren
                For Each lItem As KeyValuePair(Of Integer, String) In SortiereAuswahl(lUserRef)
                    _Ribbon.ComboBoxAddItem(_MainRibbon.Referenzpflege_UserRefAuswahlCombo, lItem.Key, lItem.Value)
                Next

                ' Combos auf aktuellen Datensatz setzen
                _Ribbon.ComboBoxValue(_MainRibbon.Referenzpflege_UserRefAuswahlCombo) = _Referenzpflege.ID_UF
            End If

            ' Artenmodusauswahl:
            If Not _MainRibbon.Referenzpflege_ArtenModusauswahlCombo Is Nothing Then

                ' This combo gets no "no selection" entry. Its items come straight from the enum.
                _Ribbon.ComboBoxClear(_MainRibbon.Referenzpflege_ArtenModusauswahlCombo)

                ' alle Modi einfügen
                For Each field In GetType(clsEnums.eReferenzArtEditMode).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
                    ' Reflection over the public static fields returns each member of the enum.
                    ' The members are added unsorted, with their description attribute text as the
                    ' caption.
                    Dim lID As clsEnums.eReferenzArtEditMode = field.GetValue(Nothing)
                    _Ribbon.ComboBoxAddItem(_MainRibbon.Referenzpflege_ArtenModusauswahlCombo, CInt(lID), clsEnums.GetEnumDescription(lID))
                Next

                ' aktuelle Auswahl markieren
                _Ribbon.ComboBoxValue(_MainRibbon.Referenzpflege_ArtenModusauswahlCombo) = CInt(_Referenzpflege.EditMode)
            End If

            ' Artendetaillisten
            If Not _MainRibbon.Referenzpflege_ArtenDetailsAuswahlCombo Is Nothing Then

                ' Detail groups are added in the order of the editor's key/value collection. They
                ' are neither sorted nor given a 0 entry, so an ID_ArtenDetailGruppe of 0 matches
                ' no item.
                _Ribbon.ComboBoxClear(_MainRibbon.Referenzpflege_ArtenDetailsAuswahlCombo)

                ' Combolisten befüllen
                For Each ArtenDetailGruppe In _Referenzpflege.ReferenzEditor.DataBase_ArtenDetailGruppen
                    _Ribbon.ComboBoxAddItem(_MainRibbon.Referenzpflege_ArtenDetailsAuswahlCombo, ArtenDetailGruppe.Key, ArtenDetailGruppe.Value)
                Next

                ' Combos auf aktuellen Datensatz setzen
                _Ribbon.ComboBoxValue(_MainRibbon.Referenzpflege_ArtenDetailsAuswahlCombo) = _Referenzpflege.ID_ArtenDetailGruppe
            End If
        Catch ex As Exception
            ' Errors are only written to the application log, and the user sees nothing. The
            ' combos may then be left partly filled.
            _App?.AddApplicationLog(cRegistryName, "ReloadComboReferenz", "Fehler beim Befüllen der Referenz-Combos", ex.Message)
        Finally
            ' Always runs, so the flag cannot stay set after an exception.
            _ReferenzComboUpdating = False
        End Try

    End Sub

    ''' <summary>
    ''' Sorts the list in place and returns the same list instance, so the caller's list is
    ''' reordered too. Captions are compared with the current culture, ignoring case. List.Sort is
    ''' not stable, so entries with equal captions may end up in any order.
    ''' </summary>
    Private Function SortiereAuswahl(Eintraege As List(Of KeyValuePair(Of Integer, String))) As List(Of KeyValuePair(Of Integer, String))

        Eintraege.Sort(Function(oLinks As KeyValuePair(Of Integer, String), oRechts As KeyValuePair(Of Integer, String)) String.Compare(oLinks.Value, oRechts.Value, StringComparison.CurrentCultureIgnoreCase))

        Return Eintraege

    End Function

    ''' <summary>
    ''' The optional enum parameters default to Nothing, which is 0, and 0 means "leave unchanged".
    ''' Each setting is written only when it is positive and differs from the current value. Size
    ''' uses "&gt;= 0" instead, so a zero-valued size is applied as well. The colour gradient flag
    ''' is always written. The map is then redrawn and the wait bar closed. The early exits return
    ''' without closing the wait bar.
    ''' </summary>
    Private Sub SetSelectedMapLayerProperties(Optional Darstellung As clsEnums.eMapType = Nothing, Optional Genauigkeit As clsEnums.eToleranz_Fundpunktkarte = Nothing, Optional FundpunktFarbe As NORNERIO.Standard.RessourcenFiles.eFundpunkte = Nothing, Optional FundpunktGroesse As NORNERIO.Standard.RessourcenFiles.eFundpunkteSize = NORNERIO.Standard.RessourcenFiles.eFundpunkteSize.Auto, Optional FundpunktFarbverlauf As Boolean = True)

        ' The layer selected on the Karte page; an empty name means there is no layer to adjust.
        Dim LayerName As String = NavBarControlEx.SelectedLayerKey(eModule.Karte)

        ' An empty or blank key means no layer is selected on the map page.
        If LayerName.Trim = "" Then Exit Sub

        ' Both the map module and the named layer must exist before any layer property is read.
        If _Karte Is Nothing Then Exit Sub
        If Not _Karte.ExistLayer(LayerName) Then Exit Sub

        If FundpunktFarbe > 0 And _Karte.LayerProperties(LayerName).Icon_Farbe <> FundpunktFarbe Then
            _Karte.LayerProperties(LayerName).Icon_Farbe = FundpunktFarbe
        End If

        If FundpunktGroesse >= 0 And _Karte.LayerProperties(LayerName).Icon_Groesse <> FundpunktGroesse Then
            _Karte.LayerProperties(LayerName).Icon_Groesse = FundpunktGroesse
        End If

        If Darstellung > 0 And _Karte.MapType <> Darstellung Then
            _Karte.MapType = Darstellung
        End If

        If Genauigkeit > 0 And _Karte.Genauigkeit <> Genauigkeit Then
            _Karte.Genauigkeit = Genauigkeit
        End If

        _Karte.LayerProperties(LayerName).Icon_Verlauf = FundpunktFarbverlauf

        _Karte.RefreshMap(False)

        CloseWaitBar()

    End Sub

    ''' <summary>
    ''' Returns -1 when the form is disposed or being disposed, and when the dialog type has no
    ''' case. Otherwise it returns the clicked button converted to Integer.
    ''' </summary>
    Private Function ShowTaskDialog(DialogType As Global.MultiBaseCS.frmRibbon.eTaskDialogType, sContent As String) As Integer

        If IsDisposed Then
            Return -1
        ElseIf Disposing Then
            Return -1
        End If


        ' The splash screen is closed before any dialog is shown.
        SplashClose()
        Select Case DialogType
            Case eTaskDialogType.Dialog_Pflichtfelder


                ' Trimmed content, when not empty, is followed by a blank line and then the Yes/No
                ' question. When the content is empty, only the question is shown.
                Return CInt(_App.ShowTaskDialog(Me, _App.Version.AppTitle, "Die Beobachtung konnte nicht gespeichert werden.", Global.Microsoft.Samples.TaskDialogIcon.Warning, (If(sContent.Trim() <> "", sContent.Trim() & vbCrLf & vbCrLf, "") + "Möchten Sie trotzdem fortfahren?" & vbCrLf & "Achtung: In diesem Fall gehen Ihre Eingaben verloren."), Global.Microsoft.Samples.TaskDialogCommonButtons.Yes Or Global.Microsoft.Samples.TaskDialogCommonButtons.No, "Pflichtfelder können Sie in den »Optionen« konfigurieren." & vbCrLf & "Menüband > Registerkarte »Extras« > Bediengruppe »Extras«", 300, "Bitte beachten Sie die angegebenen Hinweise und füllen Sie die angegebenen Pflichtfelder aus, um die aktuelle Beobachtung zu speichern.", Global.Microsoft.Samples.TaskDialogIcon.Information))
            Case eTaskDialogType.Dialog_Pflichtfelder_Without_Continue
                SplashClose()
                ' This variant offers only OK and shows sContent untrimmed, so the caller cannot
                ' choose to continue.
                Return CInt(_App.ShowTaskDialog(Me, _App.Version.AppTitle, "Die Beobachtung konnte nicht gespeichert werden.", Global.Microsoft.Samples.TaskDialogIcon.Warning, sContent, Global.Microsoft.Samples.TaskDialogCommonButtons.OK, "Pflichtfelder können Sie in den »Optionen« konfigurieren." & vbCrLf & "Menüband > Registerkarte »Extras« > Bediengruppe »Extras«", 300, "Bitte beachten Sie die angegebenen Hinweise und füllen Sie die angegebenen Pflichtfelder aus, um die aktuelle Beobachtung zu speichern.", Global.Microsoft.Samples.TaskDialogIcon.Information))
        End Select

        Return -1

    End Function

    ''' <summary>
    ''' zeigt einen Dialog mit den definierten Schaltflächen und wertet die Benutzerantwort aus
    ''' </summary>
    ''' <param name="Ueberschrift">zu zeigender Kurztext</param>
    ''' <param name="Inhalt">zu zeigender Fließtext</param>
    ''' <param name="Symbol">optional: die Vorgabe ist Warning</param>
    ''' <param name="Schaltflaechen">optional: die Vorgabe ist OK</param>
    ''' <returns>Geklickte Schaltfläche als AKTaskDialogCommonButtons</returns>
    Private Function ZeigeMeldung(Ueberschrift As String, Inhalt As String, Optional Symbol As Global.Microsoft.Samples.TaskDialogIcon = Global.Microsoft.Samples.TaskDialogIcon.Warning, Optional Schaltflaechen As Global.Microsoft.Samples.TaskDialogCommonButtons = Global.Microsoft.Samples.TaskDialogCommonButtons.OK) As clsGlobalFunctions.AKTaskDialogCommonButtons

        ' Appending "" turns a Nothing content into an empty string, because VB's & treats Nothing
        ' as "". The raw dialog result is cast to the application's button enum.
        Return CType(_App.ShowTaskDialog(Me, _App.Version.AppTitle, Ueberschrift, Symbol, Inhalt & "", Schaltflaechen, "", 250, "", Global.Microsoft.Samples.TaskDialogIcon.Information), clsGlobalFunctions.AKTaskDialogCommonButtons)

    End Function

    ''' <summary>
    ''' zeigt einen Ja/Nein-Dialog und wertet die Benutzerantwort aus
    ''' </summary>
    ''' <param name="Ueberschrift">zu zeigender Kurztext</param>
    ''' <param name="Inhalt">zu zeigender Fließtext</param>
    ''' <param name="Symbol">optional: die Vorgabe ist Information</param>
    ''' <param name="OkAbbrechen">optional: OK/Abbrechen statt Ja/Nein, die Vorgabe ist False</param>
    ''' <returns>true, wenn OK bzw. Ja geklickt wurde</returns>
    Private Function ZeigeFrage(Ueberschrift As String, Inhalt As String, Optional Symbol As Global.Microsoft.Samples.TaskDialogIcon = Global.Microsoft.Samples.TaskDialogIcon.Information, Optional OkAbbrechen As Boolean = False) As Boolean

        ' Returns True only for OK, or Yes in the default mode. Cancel, No and any other way of
        ' closing give False.
        If OkAbbrechen Then
            Return (ZeigeMeldung(Ueberschrift, Inhalt, Symbol, Global.Microsoft.Samples.TaskDialogCommonButtons.OK Or Global.Microsoft.Samples.TaskDialogCommonButtons.Cancel) = clsGlobalFunctions.AKTaskDialogCommonButtons.OK)
        Else
            Return (ZeigeMeldung(Ueberschrift, Inhalt, Symbol, Global.Microsoft.Samples.TaskDialogCommonButtons.Yes Or Global.Microsoft.Samples.TaskDialogCommonButtons.No) = clsGlobalFunctions.AKTaskDialogCommonButtons.Yes)
        End If

    End Function

    ''' <summary>
    ''' Shows version information on the splash screen. The text combines the feature set, the
    ''' version and the process bitness.
    ''' </summary>
    Private Sub SplashShow()

        Dim Home As Boolean = True
        Dim HomePostText As String = " (x64)"

        ' Splash anzeigen
        If frmSplash Is Nothing Then Exit Sub
        'set the info title in splash screen according to release level (ui)
        If Optionen.AdminSettings.IsNoSplashScreen Then
            ' When the admin setting suppresses the splash screen, an already open splash is
            ' closed instead of being updated.
            SplashClose()
        Else
            With frmSplash
                ' Home is always True, so the second case matches 64-bit processes. The " (x86)"
                ' suffix appears only in 32-bit processes.
                Select Case Environment.Is64BitProcess
                    Case False
                        HomePostText = " (x86)"
                    Case Home
                        HomePostText = " (x64)"
                End Select
                ' The extra edition line is added for the Home and Professional feature sets only.
                ' The Server text never carries it, and other feature sets leave InfoVersion
                ' unchanged.
                Select Case _App.System.FeatureSet
                    Case clsEnums.eAppType.Home
                        If _App.Version.AppEdition = clsEnums.eAppEdition.BirdBaseFuerBeringer_Home Then
                            .InfoVersion = "«Home» Version " & _App.Version.Version & HomePostText & vbCrLf & "«BirdBase für Beringer»"
                        Else
                            .InfoVersion = "«Home» Version " & _App.Version.Version & HomePostText
                        End If
                    Case clsEnums.eAppType.Professional
                        If _App.Version.AppEdition = clsEnums.eAppEdition.BirdBaseFuerBeringer_Home Then
                            .InfoVersion = "«Professional» Version " & _App.Version.Version & HomePostText & vbCrLf & "«BirdBase für Beringer»"
                        Else
                            .InfoVersion = "«Professional» Version " & _App.Version.Version & HomePostText
                        End If
                    Case clsEnums.eAppType.Server
                        Dim IsDemoVersion As Boolean = False
                        .InfoVersion = "«Server» Version " & _App.Version.Version & HomePostText
                End Select
                ' Forces an immediate repaint so the new version text appears before any further
                ' startup work runs.
                .Refresh()

            End With

        End If

    End Sub

    ''' <summary>
    ''' sets the modul heading (add-in modules)
    ''' </summary>
    ''' <param name="HeadingTextAdditional"></param>
    Private Sub ModulBeschriftungZusatzmodule(Optional HeadingTextAdditional As String = "")

        ' The extra heading text is appended exactly as given, so callers must supply their own
        ' separator. Without an add-in object, only the generic label is shown.
        If _Zusatzmodule Is Nothing Then
            HeaderText = "Erweiterungen" & HeadingTextAdditional
        Else
            Dim lType As String
            ' Two add-in types get fixed captions. All others use the add-in's own type text.
            Select Case _Zusatzmodule.AddInType
                Case clsEnums.eAddInType.DSFZ
                    lType = "Fischartenkataster"
                Case clsEnums.eAddInType.Neobiota
                    lType = "Alle Beobachtungen"
                Case Else
                    lType = _Zusatzmodule.AddInTypeText
            End Select
            HeaderText = $"Erweiterung: {lType}{HeadingTextAdditional}"
        End If

    End Sub

    ''' <summary>
    ''' sets the modul heading (monitoring)
    ''' </summary>
    ''' <param name="HeadingTextAdditional"></param>
    ''' <param name="HeadingTextAdditionalExt"></param>
    Private Sub ModulBeschriftungMonitoring(Optional HeadingTextAdditional As String = "", Optional HeadingTextAdditionalExt As String = "")

        ' There are three formats. Additional text "X" with no extension gives "FFH-Monitoring: X
        ' (state)", and with extension "Y" it gives "FFH-Monitoring: X (state): Y". The extension
        ' is ignored when the additional text is blank.
        If HeadingTextAdditional.Trim = "" Then
            HeaderText = $"FFH-Monitoring ({clsGlobalFunctions.GetBundeslandName(_App.System.Bundesland)})"
        Else
            If HeadingTextAdditionalExt.Trim = "" Then
                HeaderText = $"FFH-Monitoring: {HeadingTextAdditional} ({clsGlobalFunctions.GetBundeslandName(_App.System.Bundesland)})"
            Else
                HeaderText = $"FFH-Monitoring: {HeadingTextAdditional} ({clsGlobalFunctions.GetBundeslandName(_App.System.Bundesland)}): {HeadingTextAdditionalExt}"
            End If
        End If

    End Sub

    ''' <summary>
    ''' sets the modul heading (monitoring WolfOnline)
    ''' </summary>
    Private Sub ModulBeschriftungMonitoringWolf()

        ' Without the monitoring object, the existing heading is left unchanged.
        If _MonitoringWolf Is Nothing Then Exit Sub

        ' The heading is the description attribute of the add-in ID enum value.
        HeaderText = clsEnums.GetEnumDescription(_MonitoringWolf.ID_AddIn)

    End Sub

    ''' <summary>
    ''' sets the modul heading (reference data)
    ''' </summary>
    ''' <param name="HeadingTextAdditional"></param>
    Private Sub ModulBeschriftungStammdaten(Optional HeadingTextAdditional As String = "")

        ' Without a master-data object, the plain module name plus any extra text is shown.
        If _Stammdaten Is Nothing Then
            HeaderText = NavBarControlEx.Get_ModulName(eModule.Stammdaten) & HeadingTextAdditional
        Else
            ' Tree mode overrides the actual master-data type, so the tree heading wins even for
            ' biotope data.
            Select Case If(_Stammdaten.IsShowArtenAsTree, clsEnums.eMasterData.FaunaFloraTree, _Stammdaten.Type(Nothing))
                Case clsEnums.eMasterData.Biotope
                    ' For biotopes, the list name and version from the options are shown only when
                    ' a list name is configured.
                    If _App.Optionen.Options.Biotopliste_Name <> "" Then
                        HeaderText = NavBarControlEx.Get_ModulName(eModule.Stammdaten) & ": " & _Stammdaten.Data.MasterDataNameEx & " (" & _App.Optionen.Options.Biotopliste_Name & ", Version " & _App.Optionen.Options.Biotopliste_Version & ")" & HeadingTextAdditional
                    Else
                        HeaderText = NavBarControlEx.Get_ModulName(eModule.Stammdaten) & ": " & _Stammdaten.Data.MasterDataNameEx & HeadingTextAdditional
                    End If
                Case clsEnums.eMasterData.FaunaFloraTree
                    HeaderText = NavBarControlEx.Get_ModulName(eModule.Stammdaten) & ": Artenbaum" & HeadingTextAdditional
                Case Else
                    ' An empty master-data name falls back to the plain module name, so no
                    ' dangling ": " appears.
                    If _Stammdaten.Data.MasterDataNameEx <> "" Then
                        HeaderText = NavBarControlEx.Get_ModulName(eModule.Stammdaten) & ": " & _Stammdaten.Data.MasterDataNameEx & HeadingTextAdditional
                    Else
                        HeaderText = NavBarControlEx.Get_ModulName(eModule.Stammdaten) & HeadingTextAdditional
                    End If
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Fills the import-type filter with the distinct import types found in tblImporte. Each type
    ''' is labelled with its enum description.
    ''' </summary>
    Private Sub SetImporttypenCombo(SelectedValue As Integer)

        Dim Datatable = _App.Database.GetDataset("SELECT DISTINCT(ID_Importtyp) AS ID_Importtyp FROM tblImporte").Tables(0)
        If Datatable Is Nothing Then Exit Sub

        ' The display column is added to the query result, so the query itself only needs the ID.
        Datatable.Columns.Add("Text", GetType(String))

        ' Combobox befüllen
        Dim Row As DataRow
        For Each Row In Datatable.Rows
            Row("Text") = clsEnums.GetEnumDescription(CType(Row("ID_Importtyp"), clsEnums.eImportTypes))
        Next

        ' ... vorne die Keine Auswahl einfügen
        Row = Datatable.NewRow()
        Row("Text") = "- keine Einschränkung -"
        Row("ID_Importtyp") = 0
        ' The inserted row is then sorted together with the others by "Text". Its final position
        ' comes from that sort, not from InsertAt.
        Datatable.Rows.InsertAt(Row, 0)
        Datatable.DefaultView.Sort = "Text ASC"
        ' ToTable creates a new table in the view's sort order. That new table is what gets passed
        ' on.
        Datatable = CType(Datatable.DefaultView.ToTable(), DataTable)

        ' der SelectedValue verschwindet, sobald kein Datensatz gefunden wird
        If SelectedValue <> 0 AndAlso Datatable.Select($"ID_Importtyp={SelectedValue}").Length = 0 Then
            SelectedValue = 0
        End If

        ' If the main ribbon is Nothing, the null-conditional passes Nothing as the control.
        FillImporteCombo(_MainRibbon?.Importe_ImporttypCombo, Datatable, "ID_Importtyp", SelectedValue)


    End Sub

    ''' <summary>
    ''' Fills the import-year filter with the distinct years of DateImport. Rows without a date are
    ''' excluded.
    ''' </summary>
    Private Sub SetImportJahreCombo(SelectedValue As Integer)

        ' Jahrstabelle erstellen
        Dim Datatable As DataTable

        ' Each DBMS branch extracts the year with its own date function and groups and orders by
        ' it. All of them return one ascending row per year in a column named Jahr.
        Select Case _App.Database.DBMS
            Case eDBMS.Oracle
                Datatable = _App.Database.GetDataset("SELECT TO_NUMBER(TO_CHAR(DATEIMPORT,'YYYY')) AS Jahr FROM tblImporte WHERE NOT DATEIMPORT IS NULL GROUP BY TO_NUMBER(TO_CHAR(DATEIMPORT,'YYYY')) ORDER BY TO_NUMBER(TO_CHAR(DATEIMPORT,'YYYY'))").Tables(0)
            Case eDBMS.PostgreSQL
                Datatable = _App.Database.GetDataset("SELECT date_part('year', DateImport) AS Jahr FROM tblImporte WHERE NOT DateImport IS NULL GROUP BY date_part('year', DateImport) ORDER BY date_part('year', DateImport)").Tables(0)
            Case eDBMS.SQLiteDB
                ' strftime returns text, so the cast keeps Jahr numeric. The comparison in the
                ' Select filter further down relies on that.
                Datatable = _App.Database.GetDataset("SELECT CAST(strftime('%Y', DateImport) AS INTEGER) AS Jahr FROM tblImporte WHERE NOT DateImport IS NULL GROUP BY 1 ORDER BY 1").Tables(0)
            Case Else
                Datatable = _App.Database.GetDataset("SELECT YEAR(DateImport) AS Jahr FROM tblImporte WHERE NOT DateImport IS NULL GROUP BY YEAR(DateImport) ORDER BY YEAR(DateImport)").Tables(0)
        End Select

        If Datatable Is Nothing Then Exit Sub

        Datatable.Columns.Add("Text", GetType(String))

        ' Combobox befüllen
        Dim Row As DataRow
        For Each Row In Datatable.Rows
            ' The caption is simply the year number as text.
            Row("Text") = Row("Jahr").ToString
        Next

        ' ... vorne die Keine Auswahl einfügen
        Row = Datatable.NewRow()
        Row("Text") = "- keine Einschränkung -"
        Row("Jahr") = 0
        ' This table is not re-sorted, so the no-limit row stays first, followed by the years in
        ' ascending order.
        Datatable.Rows.InsertAt(Row, 0)

        ' der SelectedValue verschwindet, sobald kein Datensatz gefunden wird
        If SelectedValue <> 0 AndAlso Datatable.Select($"Jahr={SelectedValue}").Length = 0 Then
            SelectedValue = 0
        End If

        FillImporteCombo(_MainRibbon?.Importe_JahrCombo, Datatable, "Jahr", SelectedValue)


    End Sub

    ''' <summary>
    ''' prüft, ob ein einzelner Ort gewählt ist (nicht "unspezifisch")
    ''' </summary>
    ''' <returns>true, wenn ein einzelner Ort gewählt ist</returns>
    Private Function OrteEinzelnerOrtGewaehlt() As Boolean

        ' Returns False when there is no places module or when more than one place is selected.
        If _OrteUndGebiete Is Nothing Then Return False
        If _OrteUndGebiete.List_NumSelected > 1 Then Return False

        ' The selected GUID is normalised by FormatGUID_Std before it is compared with the braced
        ' literals below. An empty result means nothing is selected.
        Dim lSel As String = clsGlobalFunctions.FormatGUID_Std(_OrteUndGebiete.GUID_SelectedOrt)

        If lSel = "" Then Return False

        ' Any GUID not in this fixed set counts as a single place.
        Select Case lSel
            Case "{3BA755D0-0754-4F89-8458-2D0D1FB8636C}",
                 "{AC9626CF-C1EC-4DCF-9079-E52DE88A76CF}",
                 "{8B18A1A9-AF40-4F97-AE09-693989E9B3C1}",
                 "{83F70756-78E4-478B-BCB7-15B37E126527}",
                 "{279CA18A-72CD-42F2-9169-01E9916811BB}",
                 "{0D2CA10C-6EA3-4AE6-8206-83D153A03D1C}"
                Return False
            Case Else
                Return True
        End Select

    End Function

    ''' <summary>
    ''' Rebuilds the place-type drop button as checkable items. Each item calls Ortstyp_Clicked, and
    ''' the filter caption is updated at the end.
    ''' </summary>
    Private Sub SetOrtstypenCombo(SelectedValue As Integer)
        ' Both the main ribbon and its drop button must exist, otherwise the method returns
        ' without building the list.
        If _MainRibbon Is Nothing OrElse _MainRibbon.OrteUndGebiete_OrtstypDropButton Is Nothing Then Exit Sub

        ' Datatable ermitteln (nur Anzeigeorte)
        Dim mDatatable As DataTable
        ' For one edition, the query is limited to two fixed place-type IDs through a filter
        ' expression. All other editions get the full list.
        If _App.Version.AppEdition = clsEnums.eAppEdition.BirdBaseFuerBeringer_Home Then
            mDatatable = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.Ortstyp, True, 0, Nothing, "ID_Ortstyp IN (28, 29)", "")
        Else
            mDatatable = _App.NetObjects.ComboBoxDatasets.StdDataTable(clsComboBoxDatasets.eComboDatasetTyp.Ortstyp, True, 0, Nothing, "", "")
        End If
        ' If no data table is returned, the old menu items are kept, because the menu has not been
        ' cleared yet.
        If mDatatable Is Nothing Then Exit Sub

        ' Column names are taken from the dataset definition instead of being hard-coded, so they
        ' follow any change there.
        Dim DisplayColumn = _App.NetObjects.ComboBoxDatasets.DisplayMember(clsComboBoxDatasets.eComboDatasetTyp.Ortstyp)
        Dim ValueColumn = _App.NetObjects.ComboBoxDatasets.ValueMember(clsComboBoxDatasets.eComboDatasetTyp.Ortstyp)

        ' DropButtonItem leeren
        _Ribbon.ClearDropMenuItems(_MainRibbon.OrteUndGebiete_OrtstypDropButton)

        ' Dummy "keine Auswahl" hinzufügen
        _Ribbon.AddDropButtonItem(_MainRibbon.OrteUndGebiete_OrtstypDropButton, cKeineAuswahl, Nothing, 0, SelectedValue = 0, AddressOf Ortstyp_Clicked, False)

        ' DropButtonItem befüllen
        Dim Display As String
        For Each mRow As DataRow In mDatatable.Rows

            ' Rows without an ID are skipped.
            If IsDBNull(mRow.Item(ValueColumn)) Then Continue For
            Dim Value As Integer = CType(mRow.Item(ValueColumn), Integer)
            If Value = 0 Then Continue For      'Tabellenbenutzer-Liste

            Display = If(IsDBNull(mRow.Item(DisplayColumn)), "", mRow.Item(DisplayColumn).ToString)

            ' An item is checked when its value equals SelectedValue. Unlike the import combos, a
            ' value that matches no row is not reset, so it leaves every item unchecked.
            _Ribbon.AddDropButtonItem(_MainRibbon.OrteUndGebiete_OrtstypDropButton, Display, Nothing, Value, Value = SelectedValue, AddressOf Ortstyp_Clicked, False)
        Next

        ' Filtertext setzen
        RefreshFilterCaption(_MainRibbon.OrteUndGebiete_OrtstypDropButton, "Filter Ortstyp", SelectedValue)

    End Sub

#End Region

End Class
