Imports DevExpress.XtraBars
Imports Microsoft.Samples
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.MultiBaseCS.UserControls.DevEx
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Controls.DevEx
Imports NORNERIO.Standard.RessourcenFiles

Partial Public Class frmRibbon

    ''' <summary>
    ''' Click dispatcher of every ribbon, application-menu and context-menu item that clsMainRibbon
    ''' creates with Menu_Clicked as its handler. The item's Id decides; where the same Id stands on
    ''' several tabs, the page shown decides as well. Drop parents that raise a click of their own
    ''' when they open do nothing here. After the action RefreshButtons brings the ribbon in line.
    ''' </summary>
    Private Sub Menu_Clicked(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        ' A click that carries no event data or no item is dropped here, before any id is read.
        ' Nothing is logged for it and RefreshButtons does not run.
        If e?.Item Is Nothing Then Exit Sub

        ' Only the numeric Id steers the dispatch below. The caption and type of the item are not
        ' consulted, except by the geometry-filter entries, which read their value from the item
        ' itself.
        Dim nId As Integer = e.Item.Id
        ' The selected page of the navigation bar is read once, before any branch runs. Only the
        ' record-navigation branch uses it, to choose among the six controls that share ids 2250
        ' to 2253.
        Dim nPage As eModule = NavBarControlEx.SelectedPage
        ' Meldung is one buffer for the store branches: observation, group, Fangprotokoll and
        ' Wolf. Each reads it after its store call returns False and shows it only when it is not
        ' empty, so a failed store that left no text stays silent.
        Dim Meldung As String = ""

        ' The Try covers only the dispatch. Every branch that does not leave with Exit Sub,
        ' including one that throws, goes on to the log entry and RefreshButtons after End Try.
        ' The ribbon is therefore brought in line even after a failed action.
        Try
            ' Select Case takes the first Case that matches, from top to bottom. Where an id fits
            ' both an explicit Case and a later range, the earlier one wins. So the drop-parent
            ' ids listed first never reach neighbouring ranges such as 4022 To 4025, and 30033 is
            ' taken before the 30011 To 30048 range.
            Select Case nId

                ' ---- drop parents that report their own opening: no action ----
                Case eMenus.Modulauswahl, eMenus.ChangeBundesland, 3210, 4020, 4021, 4026, 9560, 9561, 9562
                    ' Exit Sub here leaves before the end of the Try. Opening one of these drops
                    ' therefore writes no log entry and starts no RefreshButtons pass.
                    Exit Sub

                ' ---- skins, module selection, Bundesland ----
                Case Is < 0
                    ' Negative ids are taken as skin entries and passed whole to SetRibbonStyle.
                    ' No positive id can reach this branch, and an id of zero is not negative, so
                    ' it goes on to the cases below.
                    SetRibbonStyle(nId)
                Case eMenus.ShowHideSidebar
                    ' Umschalten on the navigation bar flips the sidebar. The ribbon is brought in
                    ' line afterwards by the common RefreshButtons pass, not by this line.
                    NavBarControlEx.Umschalten()
                Case 16001 To 16999
                    ' Ids 16001 to 16999 are module-selection entries. Menu_Get_Modul turns the id
                    ' into an eModule value, and StoreAndSelect_Modul then switches to it the same
                    ' way the named entries below do.
                    StoreAndSelect_Modul(Menu_Get_Modul(nId))
                ' Each named module entry maps one eMenus value to one eModule value through
                ' StoreAndSelect_Modul. The names on the two sides do not always match, so check
                ' both enums when adding an entry.
                Case eMenus.Browser : StoreAndSelect_Modul(eModule.Browser)
                Case eMenus.Explorer : StoreAndSelect_Modul(eModule.Explorer)
                ' Container opens the Stammdaten module, and GISCoordinator on the next line opens
                ' OrteUndGebiete; the menu names differ from the module names.
                Case eMenus.Container : StoreAndSelect_Modul(eModule.Stammdaten)
                Case eMenus.GISCoordinator : StoreAndSelect_Modul(eModule.OrteUndGebiete)
                Case eMenus.RE : StoreAndSelect_Modul(eModule.Regionen) ' the page the regions module is built and its tab shown for
                Case eMenus.BilderUndDokumente : StoreAndSelect_Modul(eModule.BilderUndDokumente)
                Case eMenus.Import : StoreAndSelect_Modul(eModule.Importe)
                Case eMenus.Briefe : StoreAndSelect_Modul(eModule.Briefe)
                Case eMenus.Eingabe : StoreAndSelect_Modul(eModule.EingabeRapidfeuer)
                Case eMenus.Gruppen : StoreAndSelect_Modul(eModule.Gruppenansicht)
                Case eMenus.Korrekturliste : StoreAndSelect_Modul(eModule.Korrekturliste)
                Case eMenus.BatBase : StoreAndSelect_Modul(eModule.BatBase)
                Case eMenus.BirdBase : StoreAndSelect_Modul(eModule.BirdBase)
                ' Liste opens the Datensaetze_Kategorien module, the page whose control is held in
                ' _Liste further down.
                Case eMenus.Liste : StoreAndSelect_Modul(eModule.Datensaetze_Kategorien)
                Case eMenus.Karte : StoreAndSelect_Modul(eModule.Karte)
                Case eMenus.Kartenexport : StoreAndSelect_Modul(eModule.Kartenexport)
                Case eMenus.Auswertung : StoreAndSelect_Modul(eModule.Auswertungen)
                Case eMenus.Etiketten : StoreAndSelect_Modul(eModule.Etikettendruck)
                Case eMenus.WebTile : StoreAndSelect_Modul(eModule.WebTileKarte)
                Case eMenus.Erweiterungen : StoreAndSelect_Modul(eModule.Erweiterungen)
                Case eMenus.FischKataster : StoreAndSelect_Modul(eModule.Fischkataster)
                Case eMenus.MonitoringWolf : StoreAndSelect_Modul(eModule.MonitoringWolf)
                Case eMenus.FFH_Monitoring : StoreAndSelect_Modul(eModule.FFHMonitoring)
                Case eMenus.Referenzlisten : StoreAndSelect_Modul(eModule.Referenzlistenpflege)
                Case eMenus.Abfragegenerator : StoreAndSelect_Modul(eModule.Abfragegenerator)
                ' ModulauswahlAnpassen does not switch module. It opens the options dialog at its
                ' Modulauswahl section.
                Case eMenus.ModulauswahlAnpassen : ShowOptionen(clsOptionen.eOptionSection.Modulauswahl)
                ' Deutschland is matched by its own eMenus constant before the numeric range of
                ' the state entries is tested.
                Case eMenus.Deutschland : SetBundesland(eBundeslaender.Deutschland)
                ' The state entries carry the eBundeslaender value itself (20001 ff., frmRibbon.RibbonButtons.vb:83-99).
                Case 20001 To 20099
                    ' The id is cast straight to eBundeslaender, so the range test is the only
                    ' guard. An id in the range that has no enum member still passes as that raw
                    ' number, since a CType to an enum does not check membership.
                    SetBundesland(CType(nId, eBundeslaender))

                ' ---- application menu ----
                Case 500 : ChangeDataBasePath()
                ' The application-menu entries do not consult nPage. Each calls one form or _App
                ' method, whatever page is shown.
                Case 501 : ChangeUserLogin()
                Case 502 : ChangeUserPassword()
                Case 503 : ShowOptionen(clsOptionen.eOptionSection.UserManagement)
                ' Two ids, 505 and 902, lead to the same ViewSettings section of the options
                ' dialog.
                Case 505, 902 : ShowOptionen(clsOptionen.eOptionSection.ViewSettings)
                Case 506 : DoDataBaseBackup()
                Case 508 : ShrinkDBLog()
                ' Both create-database entries share DoCreateDataBase and differ only in the
                ' eCreateDataBaseType they pass: 510 creates a SQL Server database and 511 a
                ' LocalDB one.
                Case 510 : DoCreateDataBase(eCreateDataBaseType.MSSQLServerDB)
                Case 511 : DoCreateDataBase(eCreateDataBaseType.LocalDB)
                Case 512 : DoInitDataBase()
                ' Id 513 and the Hilfe constant MenueHilfeHilfe both open help with the form's
                ' current _HelpContext, so both show the same context for the same page.
                Case 513, clsMainRibbon.eMainFormMenues.MenueHilfeHilfe : _App.System.ShowHelp(_HelpContext)
                ' Remote support is started through _App.System, not through a form method.
                Case 515 : _App.System.StartRemoteSupport()
                ' 516 starts the database move and 500 changes the database path; these are
                ' separate methods.
                Case 516 : DoDataBaseUmzug()

                ' ---- Extras ----
                Case 901 : DoDienstprogramme()
                ' The Extras entries from 901 to 911 each call one form method with no argument,
                ' except 906, which changes a setting in place.
                Case 903 : ShowFixWindowsSize()
                Case 905 : ApplyApplicationConfig()
                Case 906
                    ' 906 flips IsReducedControls in the application settings and stores the
                    ' change at once. Apart from the RefreshButtons pass at the end, nothing is
                    ' redrawn here.
                    Optionen.AppSettings.IsReducedControls = Not Optionen.AppSettings.IsReducedControls
                    Optionen.Store()
                ' 907 and 908 load and save the application configuration; 905 applies it.
                Case 907 : LoadApplicationConfig()
                Case 908 : SaveApplicationConfig()
                Case 909 : OpenFolder_AllUsersMultiBaseCS()
                Case 910 : OpenFolder_BilderUndDokumente()
                Case 911 : EditIniFile()

                ' ---- Hilfe ----
                Case clsMainRibbon.eMainFormMenues.MenueHilfeFehlendeArtMelden : _App.System.FehlendeArtMelden()
                ' The Hilfe entries are matched by clsMainRibbon.eMainFormMenues constants rather
                ' than by literal numbers. Each hands off to a method of _App.System or
                ' _App.Database.
                Case clsMainRibbon.eMainFormMenues.MenueHilfeDatenbankInfo : _App.Database.ShowInfo()
                Case clsMainRibbon.eMainFormMenues.MenueHilfeFehlerprotokollAnzeigen : _App.System.ShowErrorLog()
                Case clsMainRibbon.eMainFormMenues.MenueHilfeAktionsprotokollAnzeigen : _App.System.ShowApplicationLog()
                Case clsMainRibbon.eMainFormMenues.MenueHilfeSoftwareKomponenten : _App.System.ExportSoftwareKomponenten()
                Case clsMainRibbon.eMainFormMenues.MenueHilfeInfo : _App.System.ShowInfo()

                ' ---- Browser ----
                Case 1007 : Browser_Navigate(Global.MultiBaseCS.DevEx.NavBar.cBrowserLink_Cloud)
                ' 1007 and 1008 navigate to fixed links held as NavBar constants. They go through
                ' the form's Browser_Navigate rather than through _Browser directly.
                Case 1008 : Browser_Navigate(Global.MultiBaseCS.DevEx.NavBar.cBrowserLink_Benutzerkonto)
                ' Reload, back and forward act on the built-in browser only when _Browser exists.
                ' Otherwise the ?. operator skips the call and only the refresh pass follows.
                Case 1021 : _Browser?.Reload()
                Case 1022 : _Browser?.GoBack()
                Case 1023 : _Browser?.GoForward()

                ' ---- Explorer ----
                Case 3501 : _Explorer?.Navigiere(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
                ' The Downloads path is built as UserProfile plus a fixed "Downloads" folder name,
                ' because Environment.SpecialFolder has no member for it. A Downloads folder moved
                ' elsewhere is not followed.
                Case 3502 : _Explorer?.Navigiere(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "Downloads"))
                Case 3507 : _Explorer?.Navigiere(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
                ' Back, forward and up are left to the explorer control itself, and each is
                ' skipped when _Explorer is Nothing.
                Case 3503 : _Explorer?.Zurueck()
                Case 3504 : _Explorer?.Vor()
                Case 3505 : _Explorer?.Hoch()
                ' The refresh goes through the form's RefreshExplorer rather than a direct call on
                ' _Explorer.
                Case 3506 : RefreshExplorer()
                ' Each of the four view entries writes one eDateiAnsicht value to Ansicht. The
                ' RefreshButtons pass at the end brings the ribbon in line with the view now set.
                Case 3510 : _Explorer.Ansicht = DateiExplorer.eDateiAnsicht.ctlSymbolAnsicht
                Case 3511 : _Explorer.Ansicht = DateiExplorer.eDateiAnsicht.ctlListenAnsicht
                Case 3512 : _Explorer.Ansicht = DateiExplorer.eDateiAnsicht.ctlDetailsAnsicht
                Case 3513 : _Explorer.Ansicht = DateiExplorer.eDateiAnsicht.ctlVorschauAnsicht

                ' ---- record navigation: one id on six tabs ----
                Case 2250 To 2253
                    ' The nested If maps the four ids in order to First, Previous, Next and Last.
                    ' For example, 2252 fails the first two tests and gives Next, and 2253 falls
                    ' through to the last branch as Last.
                    Dim nRichtung As eNavigation = If(nId = 2250, eNavigation.First, If(nId = 2251, eNavigation.Previous, If(nId = 2252, eNavigation.Next, eNavigation.Last)))
                    ' The shared navigation ids go to the control that belongs to the page held in
                    ' nPage. On any other page nothing happens here, yet the log entry and
                    ' RefreshButtons still follow.
                    Select Case nPage
                        ' Only the Eingabe and Gruppenansicht navigators receive the
                        ' IsExcludeAddInData view setting as a second argument. The other four get
                        ' the direction alone.
                        Case eModule.EingabeRapidfeuer : _Eingabe?.Navigate(nRichtung, Optionen.ViewSettings.IsExcludeAddInData)
                        Case eModule.Gruppenansicht : _Gruppe?.Navigate(nRichtung, Optionen.ViewSettings.IsExcludeAddInData)
                        Case eModule.BatBase : _BatBase?.Navigate(nRichtung)
                        Case eModule.Erweiterungen : _Zusatzmodule?.Navigate(nRichtung)
                        Case eModule.Fischkataster : _Fischkataster?.Navigate(nRichtung)
                        Case eModule.MonitoringWolf : _MonitoringWolf?.Navigate(nRichtung)
                    End Select

                ' ---- species display mode: Eingabe and Referenzlistenpflege share 30301-30307 ----
                Case 30301 To 30307
                    ' The array order is tied to the ids, because the index is nId minus 30301. So
                    ' 30301 gives ArtenlisteDeutschLatein, 30303 gives index 2 (ArtenlisteNummer),
                    ' and 30307 gives index 6, the last element. The range and the array both hold
                    ' seven entries and must stay equal, or an id runs out of bounds.
                    Dim nModus() As eArtDisplayModus = {eArtDisplayModus.ArtenlisteDeutschLatein, eArtDisplayModus.ArtenlisteIndzierung,
                        eArtDisplayModus.ArtenlisteNummer, eArtDisplayModus.ArtenlisteLatein, eArtDisplayModus.ArtenlisteDeutsch,
                        eArtDisplayModus.Artenliste, eArtDisplayModus.ArtenlisteDeutschLateinNummer}
                    Optionen.Options.ArtDisplayModus = nModus(nId - 30301)
                    ' The mode is stored in Optionen.Options before any control is refreshed. That
                    ' way both refreshed controls work from the value just chosen.
                    Optionen.Options.Store()
                    ' Eingabe and Referenzlistenpflege share these ids, so both controls that list
                    ' species are refreshed. The ?. operator skips whichever of them is not built.
                    _Eingabe?.RefreshCombo_Arten()
                    _Referenzpflege?.RefreshGrid(False, True)

                ' ---- Eingabe ----
                Case 2201
                    ' AndAlso short-circuits at each step. With no Eingabe the store is not
                    ' attempted, and a successful store shows nothing. Only a failed store that
                    ' left text in Meldung raises the message box.
                    If _Eingabe IsNot Nothing AndAlso Not _Eingabe.Beobachtung_Store(False, Meldung) AndAlso Meldung <> "" Then
                        ZeigeMeldung("Die Beobachtung konnte nicht gespeichert werden", Meldung)
                    End If
                ' The cancel, duplicate, undo, delete and refresh entries each call one Eingabe
                ' method. Duplicating goes through the form's Eingabe_CreateDuplicate instead.
                Case 2202 : _Eingabe?.Beobachtung_Cancel()
                Case 2203 : Eingabe_CreateDuplicate()
                Case 2204 : _Eingabe?.Undo()
                Case 2205 : _Eingabe?.Beobachtung_Delete()
                Case 2206 : _Eingabe?.RefreshData(False)
                ' Ids 2207, 8010 and 10010 come from the Eingabe, BatBase and BirdBase number
                ' ranges. All three switch to Orte und Gebiete through StoreAndSelect_Modul.
                Case 2207, 8010, 10010 : StoreAndSelect_Modul(eModule.OrteUndGebiete)
                ' The GUID of the observation is passed by the parameter name sGUID_Daten. The
                ' place entries further down pass a place GUID as the first positional argument,
                ' so the two kinds of GUID reach different parameters of ShowPointInMap.
                Case 2208 : If _Eingabe IsNot Nothing Then ShowPointInMap(sGUID_Daten:=_Eingabe.GUID_Daten)
                ' Toggle entries like this read the control's property and write back its
                ' negation. A click therefore flips the state the control currently holds.
                Case 2209 : _Eingabe.IsShowZusatzfelder = Not _Eingabe.IsShowZusatzfelder
                ' The species id comes from the observation currently shown in Eingabe, and the
                ' profile is opened in the built-in browser.
                Case 2210 : If _Eingabe IsNot Nothing Then ShowArtensteckbrief(eBrowserType.BrowserIntern, _Eingabe.ID_Art)
                Case 2211 : _Eingabe?.BookmarkToggle()
                Case 2212 : _Eingabe?.BookmarkDeleteAll()
                Case 2213 : _Eingabe?.BookmarkPrevious()
                Case 2214 : _Eingabe?.BookmarkNext()
                ' Write protection of the observation form is flipped on the control itself, not
                ' in the options.
                Case 2226 : _Eingabe.IsWriteProtected = Not _Eingabe.IsWriteProtected
                Case 2227 : _Eingabe?.Beobachtung_ChangeKategorie()
                ' The ids 30401 to 30409 flip panels of the Eingabe control directly. The field
                ' flags under 30011 To 30048, by contrast, live in the options and need a Store
                ' and a RefreshDesign.
                Case 30401 : _Eingabe.IsShowDetails = Not _Eingabe.IsShowDetails
                Case 30402 : _Eingabe.IsShowAdditionalFields = Not _Eingabe.IsShowAdditionalFields
                Case 30403 : _Eingabe.IsShowFiles = Not _Eingabe.IsShowFiles
                Case 30404 : _Eingabe.IsShowKorrekturElemente = Not _Eingabe.IsShowKorrekturElemente
                Case 30405 : _Eingabe.IsShowMap = Not _Eingabe.IsShowMap
                Case 30406 : _Eingabe.IsShowGeographischeElemente = Not _Eingabe.IsShowGeographischeElemente
                Case 30407 : _Eingabe.IsShowInfoArt = Not _Eingabe.IsShowInfoArt
                Case 30408 : _Eingabe.IsShowInfoBeobachtung = Not _Eingabe.IsShowInfoBeobachtung
                Case 30409 : _Eingabe.IsShowInfoWetter = Not _Eingabe.IsShowInfoWetter
                ' 30033 lies inside the 30011 To 30048 range but is matched here first, so it
                ' opens the ViewSettings options. Moved below the range, it would reach the range
                ' branch, which has no entry for it.
                Case 30033 : ShowOptionen(clsOptionen.eOptionSection.ViewSettings)

                ' Visibility of input fields (Eingabe): Optionen.ViewControlSettings, read by RefreshButtons.
                Case 30011 To 30048
                    With Optionen.ViewControlSettings
                        ' Each id flips one flag of Optionen.ViewControlSettings. Ids of the range
                        ' that reach here without an entry, 30034 to 30046, still run the Store
                        ' and RefreshDesign below without changing any flag.
                        Select Case nId
                            Case 30011 : .IsBestimmer = Not .IsBestimmer
                            Case 30012 : .IsSammlung = Not .IsSammlung
                            Case 30013 : .IsQuelle = Not .IsQuelle
                            Case 30014 : .IsHerkunft = Not .IsHerkunft
                            Case 30015 : .IsSynchronisation = Not .IsSynchronisation
                            Case 30016 : .IsHerausgabe = Not .IsHerausgabe
                            Case 30017 : .IsVerwendung = Not .IsVerwendung
                            Case 30018 : .IsWeitereBeobachter = Not .IsWeitereBeobachter
                            Case 30019 : .IsDatumsgenauigkeit = Not .IsDatumsgenauigkeit
                            Case 30020 : .IsLiteratur = Not .IsLiteratur
                            Case 30021 : .IsRegion = Not .IsRegion
                            Case 30022 : .IsHoehe = Not .IsHoehe
                            Case 30023 : .IsBiotop = Not .IsBiotop
                            Case 30024 : .IsShapeInformationen = Not .IsShapeInformationen
                            Case 30025 : .IsQualitaet = Not .IsQualitaet
                            Case 30026 : .IsAllochthonie = Not .IsAllochthonie
                            Case 30027 : .IsEinheit = Not .IsEinheit
                            Case 30028 : .IsAnzahlMaennlichWeiblich = Not .IsAnzahlMaennlichWeiblich
                            Case 30029 : .IsAnzahlBluehend = Not .IsAnzahlBluehend
                            Case 30030 : .IsAnzahlDetails = Not .IsAnzahlDetails
                            Case 30031 : .IsNachweissicherheit = Not .IsNachweissicherheit
                            Case 30032 : .IsAlter = Not .IsAlter
                            Case 30047 : .IsSynonymeNummer = Not .IsSynonymeNummer
                            Case 30048 : .IsKoordinaten = Not .IsKoordinaten
                        End Select
                    End With
                    ' Store runs before RefreshDesign, so the flag is saved before Eingabe
                    ' redraws. The Gruppenansicht, which keeps its own ViewControlSettingsGroup,
                    ' is not touched by these ids.
                    Optionen.Store()
                    _Eingabe?.RefreshDesign()

                ' Fields kept for the next new observation: Optionen.NewDataPreserveFields.
                Case 30800 To 30822
                    With Optionen.NewDataPreserveFields
                        ' Every id from 30800 to 30822 has an entry here, one flag each. Only
                        ' Optionen.Store follows; Eingabe is not refreshed.
                        Select Case nId
                            Case 30800 : .IsPreserveBeobachter = Not .IsPreserveBeobachter
                            Case 30801 : .IsPreserveBestimmer = Not .IsPreserveBestimmer
                            Case 30802 : .IsPreserveDatum = Not .IsPreserveDatum
                            Case 30803 : .IsPreserveOrtsdaten = Not .IsPreserveOrtsdaten
                            ' Each preserve flag pairs with one field. Several fields, such as
                            ' Ortsdaten, Region and Biotop, are listed separately, so each one is
                            ' kept or dropped on its own.
                            Case 30804 : .IsPreserveWeitereBeobachter = Not .IsPreserveWeitereBeobachter
                            Case 30805 : .IsPreserveSammlung = Not .IsPreserveSammlung
                            Case 30806 : .IsPreserveQuelle = Not .IsPreserveQuelle
                            Case 30807 : .IsPreserveHerkunft = Not .IsPreserveHerkunft
                            Case 30808 : .IsPreserveArt = Not .IsPreserveArt
                            Case 30809 : .IsPreserveNachweistyp = Not .IsPreserveNachweistyp
                            Case 30810 : .IsPreserveVerhalten = Not .IsPreserveVerhalten
                            Case 30811 : .IsPreserveReproduktion = Not .IsPreserveReproduktion
                            Case 30812 : .IsPreserveAnzahl = Not .IsPreserveAnzahl
                            Case 30813 : .IsPreserveEinheit = Not .IsPreserveEinheit
                            Case 30814 : .IsPreserveBemerkung = Not .IsPreserveBemerkung
                            Case 30815 : .IsPreserveSubstrat = Not .IsPreserveSubstrat
                            Case 30816 : .IsPreserveSubstratzustand = Not .IsPreserveSubstratzustand
                            Case 30817 : .IsPreserveTraegerbaum = Not .IsPreserveTraegerbaum
                            Case 30818 : .IsPreserveDeckungsgrad = Not .IsPreserveDeckungsgrad
                            Case 30819 : .IsPreserveOrtsbezeichnung = Not .IsPreserveOrtsbezeichnung
                            Case 30820 : .IsPreserveRegion = Not .IsPreserveRegion
                            Case 30821 : .IsPreserveBiotop = Not .IsPreserveBiotop
                            Case 30822 : .IsPreserveQuartiertyp = Not .IsPreserveQuartiertyp
                        End Select
                    End With
                    Optionen.Store()
                ' 30823 lies just past the preserve range. Instead of flipping a flag, it takes
                ' the fields to keep from the observation currently shown.
                Case 30823 : _Eingabe?.PreserveFieldsFromCurrent()

                ' ---- Stammdaten ----
                Case 3102 : _Stammdaten?.AddNew()
                Case 3103 : _Stammdaten?.EditSelected()
                ' Add, edit and delete act on the selected row of the Stammdaten grid. Each call
                ' is skipped when the Stammdaten page has not been built.
                Case 3104 : _Stammdaten?.DeleteSelected()
                Case 3105 : _Stammdaten?.SetVisibleFlag(True)
                ' 3105 and 3106 call the same SetVisibleFlag, with True and with False.
                Case 3106 : _Stammdaten?.SetVisibleFlag(False)
                Case 3107 : _Stammdaten?.ShowSpaltenkonfiguration()
                Case 3108, 2017, 4017, 4511, 6062, 8019, 8612, 9261, 10021, clsMainRibbon.eMainFormMenues.FileManagerAutofitColumnView, clsMainRibbon.eMainFormMenues.ImporteAutoFitColumnView
                    ' Ids from several number ranges and two eMainFormMenues constants share this
                    ' column-fit action. SetColumnWidthsResizeToFit takes no argument, so which
                    ' grid it fits is decided inside it, not by the id.
                    SetColumnWidthsResizeToFit()
                Case 3109 : _Stammdaten?.ExportExcel()
                Case 3110 : _Stammdaten?.ExportXML()
                ' The SelectedID of the Stammdaten grid is passed as the species id of the
                ' profile. The If guards the read of SelectedID, which ?. could not do inside an
                ' argument.
                Case 3111 : If _Stammdaten IsNot Nothing Then ShowArtensteckbrief(eBrowserType.BrowserIntern, _Stammdaten.SelectedID)
                ' 3113 opens the literature citations through ShowStammdaten rather than acting on
                ' the _Stammdaten control already shown.
                Case 3113 : ShowStammdaten(eMasterData.Literature) ' Literaturzitate
                Case 3114 : _Stammdaten.IsShowFilterBar = Not _Stammdaten.IsShowFilterBar
                Case 3115 : _Stammdaten?.ResetFilterBar()
                ' SetFilter with an empty string removes the text filter; 3115 resets the filter
                ' bar separately.
                Case 3116 : _Stammdaten?.SetFilter("")
                ' The SQL filter and the filter bar are two separate flags, each flipped on its
                ' own.
                Case 3117 : _Stammdaten.IsShowSQLFilter = Not _Stammdaten.IsShowSQLFilter
                Case 3118 : ShowFilterAssistent(eModule.Stammdaten)
                Case 3121 : _Stammdaten?.RinglisteAnzeigen()
                Case 3123 : _Stammdaten?.RingbestandAnzeigen()
                Case 3125 : _Stammdaten?.ExportXMLStammdaten()
                Case 3126 : _Stammdaten?.ImportXMLStammdaten()
                ' 3211 to 3217 each search the species of one eKategorie. The numbering leaves
                ' 3218 unused, and 3219 opens the species tree instead.
                Case 3211 : _Stammdaten?.SearchArt(eKategorie.Voegel)
                Case 3212 : _Stammdaten?.SearchArt(eKategorie.Fledermäuse)
                Case 3213 : _Stammdaten?.SearchArt(eKategorie.Biber)
                Case 3214 : _Stammdaten?.SearchArt(eKategorie.Reptilien)
                Case 3215 : _Stammdaten?.SearchArt(eKategorie.Amphibien)
                Case 3216 : _Stammdaten?.SearchArt(eKategorie.Fische)
                Case 3217 : _Stammdaten?.SearchArt(eKategorie.GefäßpflanzenMoose)
                ' The species tree is opened with the selected id and an empty third argument.
                Case 3219 : If _Stammdaten IsNot Nothing Then ShowStammdaten(eMasterData.Artenbaum, _Stammdaten.SelectedID, "")

                ' ---- Orte und Gebiete ----
                Case 4001 : _OrteUndGebiete?.Ort_AddNew()
                ' Place add, edit and delete are methods of the Orte und Gebiete control and work
                ' on its current selection.
                Case 4002 : _OrteUndGebiete?.Ort_Edit()
                Case 4003 : _OrteUndGebiete?.Ort_Delete()
                ' Here the GUID of the selected place is passed positionally, unlike the
                ' observation GUID passed by name for 2208.
                Case 4004 : If _OrteUndGebiete IsNot Nothing Then ShowPointInMap(_OrteUndGebiete.GUID_SelectedOrt)
                Case 4005 : _OrteUndGebiete?.SearchOrt()
                ' The additional fields of the place form are flipped on the control, following
                ' the same toggle pattern as Eingabe.
                Case 4006 : _OrteUndGebiete.IsShowZusatzfelder = Not _OrteUndGebiete.IsShowZusatzfelder
                Case 4007 : _OrteUndGebiete?.SetFilter("")
                Case 4008 : _OrteUndGebiete?.RefreshList()
                Case 4009 : ShowFilterAssistent(eModule.OrteUndGebiete)
                ' 4010 and 4011 set DisplayType to the single-place or the several-places mode;
                ' the RefreshButtons pass at the end brings the ribbon in line.
                Case 4010 : _OrteUndGebiete.DisplayType = eOrteDisplayType.LerneEinzelnenOrt
                Case 4011 : _OrteUndGebiete.DisplayType = eOrteDisplayType.LernenMehrereOrte
                Case 4013 : _OrteUndGebiete.IsShowFilterBar = Not _OrteUndGebiete.IsShowFilterBar
                Case 4014 : _OrteUndGebiete?.ResetFilterBar()
                Case 4015 : _OrteUndGebiete.IsShowSQLFilter = Not _OrteUndGebiete.IsShowSQLFilter
                Case 4016 : _OrteUndGebiete?.ShowSpaltenkonfiguration()
                ' Biberrevierkarte is called on the type ctlZusatzmodule, not on the _Zusatzmodule
                ' instance. It receives the app, this form and the selected place, so it does not
                ' need the Erweiterungen page to exist.
                Case 4018 : If _OrteUndGebiete IsNot Nothing Then ctlZusatzmodule.Biberrevierkarte(_App, Me, _OrteUndGebiete.GUID_SelectedOrt)
                Case 4019 : _OrteUndGebiete.Tree_IsListShowFoldersTop = Not _OrteUndGebiete.Tree_IsListShowFoldersTop
                ' The four geometry-type items carry their filter value on the item itself, which
                ' TryCast reads as a BarButtonItem. For an item of another type TryCast gives
                ' Nothing, and that is what GetFilterItemValue receives. The neighbouring ids
                ' 4020, 4021 and 4026 leave at the top as drop parents.
                Case 4022 To 4025 : SetGeometrietypFilter(GetFilterItemValue(TryCast(e.Item, BarButtonItem)))
                ' 30902 to 30906 flip panels of the Orte und Gebiete control, in the same pattern
                ' as the Eingabe panel ids.
                Case 30902 : _OrteUndGebiete.IsShowOrtsdatenOrDetails = Not _OrteUndGebiete.IsShowOrtsdatenOrDetails
                Case 30903 : _OrteUndGebiete.IsShowFiles = Not _OrteUndGebiete.IsShowFiles
                Case 30904 : _OrteUndGebiete.IsShowKorrekturElemente = Not _OrteUndGebiete.IsShowKorrekturElemente
                Case 30905 : _OrteUndGebiete.IsShowMap = Not _OrteUndGebiete.IsShowMap
                Case 30906 : _OrteUndGebiete.IsShowGeographischeElemente = Not _OrteUndGebiete.IsShowGeographischeElemente

                ' ---- Räumliche Einheiten ----
                Case eMenuConstants.Region_Details : _Regionen.IsShowDetails = Not _Regionen.IsShowDetails
                ' The region entries are matched by eMainFormMenues constants and act on
                ' _Regionen, the control built for the regions page.
                Case clsMainRibbon.eMainFormMenues.RegionNeuNeuerEintrag : _Regionen?.AddNew()
                Case clsMainRibbon.eMainFormMenues.RegionNeuEintragBearbeiten : _Regionen?.EditSelected()
                Case clsMainRibbon.eMainFormMenues.RegionNeuEintragLoeschen : _Regionen?.DeleteSelected()
                Case clsMainRibbon.eMainFormMenues.RegionNeuAktualisieren : _Regionen?.RefreshList()
                ' The search on the region page calls Search, while the place and Wolf pages use
                ' SearchOrt.
                Case clsMainRibbon.eMainFormMenues.RegionNeuEintragSuchen : _Regionen?.Search()

                ' ---- Bilder und Dokumente, Importe, Briefe ----
                Case clsMainRibbon.eMainFormMenues.FileManagerAktualisieren : _FileManager?.RefreshData(True)
                ' File manager and imports both refresh with RefreshData(True). Clearing the
                ' file-manager filter passes two empty strings.
                Case clsMainRibbon.eMainFormMenues.FileManagerSpaltenKonfiguration : _FileManager?.ShowSpaltenkonfiguration()
                Case clsMainRibbon.eMainFormMenues.FileManagerFilterloeschen : _FileManager?.SetFilter("", "")
                Case clsMainRibbon.eMainFormMenues.FileManagerDateiAliste : _FileManager?.CreateDateiliste()
                Case clsMainRibbon.eMainFormMenues.ImporteAktualisieren : _Importe?.RefreshData(True)
                Case clsMainRibbon.eMainFormMenues.ImporteSpaltenKonfiguration : _Importe?.ShowSpaltenkonfiguration()
                ' FilterGedruckt takes three states: Nothing shows all letters, True the printed
                ' ones and False the unprinted ones.
                Case clsMainRibbon.eMainFormMenues.BriefeFilterAlle : If _Briefe IsNot Nothing Then _Briefe.FilterGedruckt = Nothing
                Case clsMainRibbon.eMainFormMenues.BriefeFilterGedruckte : If _Briefe IsNot Nothing Then _Briefe.FilterGedruckt = True
                Case clsMainRibbon.eMainFormMenues.BriefeFilterNichtGedruckte : If _Briefe IsNot Nothing Then _Briefe.FilterGedruckt = False

                ' ---- Abfragegenerator ----
                Case clsMainRibbon.eMainFormMenues.AbfrageGeneratorNeueAbfrage : _Abfragegenerator?.NeueAbfrage()
                ' Each query-generator entry calls one method of _Abfragegenerator, skipped when
                ' the generator is not built.
                Case clsMainRibbon.eMainFormMenues.AbfrageGeneratorAbfrageBearbeiten : _Abfragegenerator?.Bearbeiten()
                Case clsMainRibbon.eMainFormMenues.AbfrageGeneratorAbfrageAusfuehren : _Abfragegenerator?.Ausfuehren()
                Case clsMainRibbon.eMainFormMenues.AbfrageGeneratorAbfrageSpeichern : _Abfragegenerator?.Speichern()
                Case clsMainRibbon.eMainFormMenues.AbfrageGeneratorAusDateiOeffnen : _Abfragegenerator?.Oeffnen()
                Case clsMainRibbon.eMainFormMenues.AbfrageGeneratorAbfrageAlsDateiSpeichern : _Abfragegenerator?.DateiSpeichern()
                ' The SQL view is toggled inside an If, so the property is neither read nor
                ' written when the generator is Nothing.
                Case clsMainRibbon.eMainFormMenues.AbfrageGeneratorAbfrageSQLanzeigen : If _Abfragegenerator IsNot Nothing Then _Abfragegenerator.IsShowSql = Not _Abfragegenerator.IsShowSql
                Case clsMainRibbon.eMainFormMenues.AbfrageGeneratorAbfrageExcelExport : _Abfragegenerator?.ExportExcel()

                ' ---- Gruppenansicht ----
                Case clsMainRibbon.eMainFormMenues.GAGruppeDupilizieren : _Gruppe?.Group_Copy()
                Case clsMainRibbon.eMainFormMenues.GAFindeOrt : _Gruppe?.SearchOrt()
                ' GABearbeiteOrt passes the group's GUID_Ort to the form's EditOrtIntern. The
                ' matching Erweiterungen, Fischkataster and Wolf entries use the same call with
                ' their own control's GUID_Ort.
                Case clsMainRibbon.eMainFormMenues.GABearbeiteOrt : If _Gruppe IsNot Nothing Then EditOrtIntern(_Gruppe.GUID_Ort)
                ' Write protection of the group form is flipped on the control, as for Eingabe
                ' with 2226.
                Case 4501 : _Gruppe.IsWriteProtected = Not _Gruppe.IsWriteProtected
                Case 4503
                    ' This follows the same pattern as 2201: a failed group store shows its
                    ' message only if Meldung is not empty.
                    If _Gruppe IsNot Nothing AndAlso Not _Gruppe.Group_Store(False, Meldung) AndAlso Meldung <> "" Then
                        ZeigeMeldung("Die Gruppe konnte nicht gespeichert werden", Meldung)
                    End If
                Case 4504 : _Gruppe?.Group_Cancel()
                Case 4507 : _Gruppe?.ShowSpaltenkonfiguration()
                Case 4508 : _Gruppe.IsShowZusatzfelder = Not _Gruppe.IsShowZusatzfelder
                ' 30501 to 30509 mirror the Eingabe panel ids 30401 to 30409 for the group view,
                ' one flag per id.
                Case 30501 : _Gruppe.IsShowDetails = Not _Gruppe.IsShowDetails
                Case 30502 : _Gruppe.IsShowAdditionalFields = Not _Gruppe.IsShowAdditionalFields
                Case 30503 : _Gruppe.IsShowFiles = Not _Gruppe.IsShowFiles
                Case 30504 : _Gruppe.IsShowKorrekturElemente = Not _Gruppe.IsShowKorrekturElemente
                Case 30505 : _Gruppe.IsShowMap = Not _Gruppe.IsShowMap
                Case 30506 : _Gruppe.IsShowGeographischeElemente = Not _Gruppe.IsShowGeographischeElemente
                Case 30507 : _Gruppe.IsShowInfoArt = Not _Gruppe.IsShowInfoArt
                Case 30508 : _Gruppe.IsShowInfoBeobachtung = Not _Gruppe.IsShowInfoBeobachtung
                Case 30509 : _Gruppe.IsShowInfoWetter = Not _Gruppe.IsShowInfoWetter

                ' Visibility of input fields (Gruppenansicht): Optionen.ViewControlSettingsGroup.
                Case 30111 To 30136
                    With Optionen.ViewControlSettingsGroup
                        ' Group field visibility uses its own flag set, and its numbering differs
                        ' from the Eingabe set. 30124 has no entry, so it only stores and redraws.
                        Select Case nId
                            Case 30111 : .IsQuelle = Not .IsQuelle
                            Case 30112 : .IsHerkunft = Not .IsHerkunft
                            Case 30113 : .IsWeitereBeobachter = Not .IsWeitereBeobachter
                            Case 30114 : .IsHerausgabe = Not .IsHerausgabe
                            Case 30115 : .IsVerwendung = Not .IsVerwendung
                            Case 30116 : .IsFlagService = Not .IsFlagService
                            Case 30117 : .IsDatumsgenauigkeit = Not .IsDatumsgenauigkeit
                            Case 30118 : .IsQualitaet = Not .IsQualitaet
                            Case 30119 : .IsAllochthonie = Not .IsAllochthonie
                            Case 30120 : .IsEinheit = Not .IsEinheit
                            Case 30121 : .IsAnzahlMaennlichWeiblich = Not .IsAnzahlMaennlichWeiblich
                            Case 30122 : .IsAnzahlBluehend = Not .IsAnzahlBluehend
                            Case 30123 : .IsAnzahlDetails = Not .IsAnzahlDetails
                            Case 30125 : .IsNachweistyp = Not .IsNachweistyp
                            Case 30126 : .IsVerhalten = Not .IsVerhalten
                            Case 30127 : .IsReproduktion = Not .IsReproduktion
                            Case 30128 : .IsAnzahl = Not .IsAnzahl
                            Case 30129 : .IsNachweissicherheit = Not .IsNachweissicherheit
                            Case 30130 : .IsRegion = Not .IsRegion
                            Case 30131 : .IsHoehe = Not .IsHoehe
                            Case 30132 : .IsBiotop = Not .IsBiotop
                            Case 30133 : .IsBestimmer = Not .IsBestimmer
                            Case 30134 : .IsShapeInformationen = Not .IsShapeInformationen
                            Case 30135 : .IsSammlung = Not .IsSammlung
                            Case 30136 : .IsSynonymeNummer = Not .IsSynonymeNummer
                        End Select
                    End With
                    ' Store runs, then _Gruppe redraws; the Eingabe design is not refreshed by
                    ' these ids.
                    Optionen.Store()
                    _Gruppe?.RefreshDesign()

                ' ---- Korrekturliste ----
                Case 9250 To 9253
                    If _KorrekturElemente IsNot Nothing Then
                        ' 9250 sets Filter_ID_Status to -1, and 9251 to 9253 each set one
                        ' eKorrekturElementStatus member. The grid is refilled after any of them,
                        ' and nothing at all happens when the Korrekturliste is not built.
                        Select Case nId
                            Case 9250 : _KorrekturElemente.Filter_ID_Status = -1
                            Case 9251 : _KorrekturElemente.Filter_ID_Status = clsEnums.eKorrekturElementStatus.AbgelehntVomHauptbearbeiter
                            Case 9252 : _KorrekturElemente.Filter_ID_Status = clsEnums.eKorrekturElementStatus.AbgelehntVomBearbeiter
                            Case 9253 : _KorrekturElemente.Filter_ID_Status = clsEnums.eKorrekturElementStatus.Ueberarbeitet
                        End Select
                        _KorrekturElemente.FillGrid(True)
                    End If
                ' Column configuration of the Korrekturliste is skipped when its control is
                ' Nothing.
                Case 9260 : _KorrekturElemente?.ShowSpaltenkonfiguration()

                ' ---- Liste ----
                Case 5011 : _Liste?.EditSelected()
                ' Edit and delete act on the rows selected in the observation list.
                Case 5012 : _Liste?.DeleteSelected()
                ' RefreshList is called with True, 5 and False. The four list-option toggles
                ' further down use the same arguments after flipping their flag.
                Case 5013 : _Liste?.RefreshList(True, 5, False)
                ' ID_Art here and GUID_Daten in 5015 are read by column name from the selected
                ' row's values. They are converted with CInt and CStr before being passed on.
                Case 5014 : If _Liste IsNot Nothing Then ShowArtensteckbrief(eBrowserType.BrowserIntern, CInt(_Liste.SelectedValues("ID_Art")))
                Case 5015 : If _Liste IsNot Nothing Then ShowPointInMap(sGUID_Daten:=CStr(_Liste.SelectedValues("GUID_Daten")))
                Case 5016 : _Liste?.ShowSpaltenkonfiguration()
                ' 5018 in the list range and 6002 in the Auswertung range both run the grouped
                ' species-list analysis.
                Case 5018, 6002 : DoAnalysis(eAnalysisType.GruppierteArtenliste)
                ' Load, save and delete of the list schema are three separate methods on _Liste.
                Case 5186 : _Liste?.LoadSchema()
                Case 5187 : _Liste?.SaveSchema()
                Case 5188 : _Liste?.DeleteSchema()
                ' The three detail-area entries set DetailMode to right, bottom or left. Their
                ' ids, 5183, 5184 and 5189, are not consecutive.
                Case 5183 : _Liste.DetailMode = ctlListe.eDetailMode.DetailbereichRechts
                Case 5184 : _Liste.DetailMode = ctlListe.eDetailMode.DetailbereichBottom
                Case 5189 : _Liste.DetailMode = ctlListe.eDetailMode.DetailbereichLinks
                ' 30601 to 30609 are the list's copy of the panel ids used by Eingabe and
                ' Gruppenansicht.
                Case 30601 : _Liste.IsShowDetails = Not _Liste.IsShowDetails
                Case 30602 : _Liste.IsShowAdditionalFields = Not _Liste.IsShowAdditionalFields
                Case 30603 : _Liste.IsShowFiles = Not _Liste.IsShowFiles
                Case 30604 : _Liste.IsShowKorrekturElemente = Not _Liste.IsShowKorrekturElemente
                Case 30605 : _Liste.IsShowMap = Not _Liste.IsShowMap
                Case 30606 : _Liste.IsShowGeographischeElemente = Not _Liste.IsShowGeographischeElemente
                Case 30607 : _Liste.IsShowInfoArt = Not _Liste.IsShowInfoArt
                Case 30608 : _Liste.IsShowInfoBeobachtung = Not _Liste.IsShowInfoBeobachtung
                Case 30609 : _Liste.IsShowInfoWetter = Not _Liste.IsShowInfoWetter
                ' 5118 flips CanShowFilterBar, where the other modules flip IsShowFilterBar.
                Case 5118 : _Liste.CanShowFilterBar = Not _Liste.CanShowFilterBar
                Case 5119 : _Liste?.ResetFilterBar()
                ' SetFilter with mode None and three empty strings removes the list filter. This
                ' is the four-argument form; the filter entries below use the five-argument form
                ' ending in False.
                Case 5120 : _Liste?.SetFilter(clsBeobachtungenList.eFilterModus.None, "", "", "")
                Case 5121 : _Liste.IsShowSQLFilter = Not _Liste.IsShowSQLFilter
                ' The filter assistant is opened for a given module, so the list, BatBase and
                ' BirdBase each pass their own eModule.
                Case 5128 : ShowFilterAssistent(eModule.Datensaetze_Kategorien)
                Case 5174 : ShowFilterAssistent(eModule.BatBase)
                Case 5175 : ShowFilterAssistent(eModule.BirdBase)
                ' DoQuery receives one eFilterModus per id. The spatial query (5129) and the
                ' details query (5152) go to their own methods.
                Case 5129 : DoSpatialQuery()
                Case 5132 : DoQuery(clsBeobachtungenList.eFilterModus.fm_ARTID)
                Case 5133 : DoQuery(clsBeobachtungenList.eFilterModus.fm_ARTID_Gruppe)
                Case 5134 : DoQuery(clsBeobachtungenList.eFilterModus.fm_RL)
                Case 5173 : DoQuery(clsBeobachtungenList.eFilterModus.fm_RLD_DE)
                Case 5135 : DoQuery(clsBeobachtungenList.eFilterModus.fm_Natura2000)
                Case 5150 : DoQuery(clsBeobachtungenList.eFilterModus.fm_Schutz)
                Case 5136 : DoQuery(clsBeobachtungenList.eFilterModus.fm_eLTKat)
                Case 5152 : DoQueryDetails()
                Case 5153 : DoQuery(clsBeobachtungenList.eFilterModus.fm_DB_Herkunft)
                Case 5154 : DoQuery(clsBeobachtungenList.eFilterModus.fm_ErweiterungID)
                Case 5178 : DoQuery(clsBeobachtungenList.eFilterModus.fm_Korrekturtyp)
                ' The six-digit 519901 is matched literally, like the four-digit ids around it.
                Case 519901 : DoQuery(clsBeobachtungenList.eFilterModus.fm_Korrektur)
                Case 5196 : DoQuery(clsBeobachtungenList.eFilterModus.fm_Ersteller)
                Case 5137 : DoQuery(clsBeobachtungenList.eFilterModus.fm_Besitzer)
                Case 5198 : DoQuery(clsBeobachtungenList.eFilterModus.fm_Datum_Bis_Bis)
                Case 5124 : SearchDuplicate()
                ' The duplicates list passes its own ORDER BY text as the third argument, sorting
                ' by duplicate id in ascending order. 5193 on the next line sorts by ID_Daten in
                ' descending order.
                Case 5172 : _Liste?.SetFilter(clsBeobachtungenList.eFilterModus.filt_Rubrik_Duplikate, "", "ORDER BY tblDatenDuplikate.ID_Duplikat ASC", "", False)
                Case 5193 : _Liste?.SetFilter(clsBeobachtungenList.eFilterModus.Liste_Datum_ID_Daten, "", "ORDER BY tblDaten.ID_Daten DESC", "", False)
                Case 5190 : _Liste?.SetFilter(clsBeobachtungenList.eFilterModus.Liste_WiedervorlageErreicht, "", "", "", False)
                Case 5191 : _Liste?.SetFilter(clsBeobachtungenList.eFilterModus.fm_Druckpflichtig, "", "", "", False)
                Case 5176 : _Liste?.SetFilter(clsBeobachtungenList.eFilterModus.fm_Mediendaten, "", "", "", False)
                ' 5116 and 5125 both show the bookmarked observations; 5117 deletes all bookmarks.
                Case 5116, 5125 : _Liste?.SetFilter(clsBeobachtungenList.eFilterModus.fm_Lesezeichen, "", "", "", False)
                ' Export marks and filter marks each have a filter entry, 5157 and 5159, and a
                ' reset entry, 5158 and 5160.
                Case 5157 : _Liste?.SetFilter(clsBeobachtungenList.eFilterModus.fm_Exportmarkierung, "", "", "", False)
                Case 5159 : _Liste?.SetFilter(clsBeobachtungenList.eFilterModus.fm_Filtermarkierung, "", "", "", False)
                Case 5161 : _Liste?.SetFilter(clsBeobachtungenList.eFilterModus.SpeziesAuswahl, "", "", "", False)
                Case 5117 : _Liste?.DeleteAllBookmarks()
                Case 5158 : _Liste?.ResetExportMarkierung()
                Case 5160 : _Liste?.ResetFilterMarkierung()
                Case 5146 To 5149
                    ' The four list options each flip one property and then reload the list once,
                    ' with the same arguments as 5013. With no list built, nothing changes.
                    If _Liste IsNot Nothing Then
                        Select Case nId
                            Case 5146 : _Liste.DisableUserSQL = Not _Liste.DisableUserSQL
                            Case 5147 : _Liste.NoIntern = Not _Liste.NoIntern
                            Case 5148 : _Liste.NoFalse = Not _Liste.NoFalse
                            Case 5149 : _Liste.OnlyProtected = Not _Liste.OnlyProtected
                        End Select
                        _Liste.RefreshList(True, 5, False)
                    End If

                ' ---- Karte: map choice ----
                Case 5761 To 5764
                    ' The index is nId minus 5761, so 5761 gives OSM, 5763 gives Luftbild and 5764
                    ' gives Grundkarte. The array holds four entries to match the four ids.
                    Dim nKarte() As eBundeslandMaps = {eBundeslandMaps.OSM, eBundeslandMaps.Topo, eBundeslandMaps.Luftbild, eBundeslandMaps.Grundkarte}
                    ' The user map name is emptied before BundeslandMapType is set and LoadMyMaps
                    ' runs, so no user map name remains set after a built-in choice.
                    ' RefreshKartenauswahlChecks then updates the map-choice entries.
                    _UserMaps = ""
                    BundeslandMapType = nKarte(nId - 5761)
                    LoadMyMaps("")
                    RefreshKartenauswahlChecks()
                ' 5765 loads user maps through LoadUserMaps with an empty argument and leaves
                ' BundeslandMapType as it is.
                Case 5765 : LoadUserMaps("")
                Case 5750
                    ' The TK25 grid setting is flipped and stored even when no map is built. Only
                    ' when _Karte exists is the new value copied to IsShowRaster and the map
                    ' redrawn with RefreshMap(False).
                    Optionen.AppSettings.IsShowTK25Gitter = Not Optionen.AppSettings.IsShowTK25Gitter
                    Optionen.Store()
                    If _Karte IsNot Nothing Then
                        _Karte.IsShowRaster = Optionen.AppSettings.IsShowTK25Gitter
                        _Karte.RefreshMap(False)
                    End If
                ' Saving the map is left to the map control and is skipped when it is Nothing.
                Case 5752 : _Karte?.SaveMap()

                ' ---- Karte: type, point size and colour of the layer selected in the navigation bar ----
                Case 5507 To 5524, 5608 To 5650, 5701 To 5714, 5751
                    ' The layer to change is the one selected for the Karte page in the navigation
                    ' bar, not one carried by the item.
                    Dim sLayer As String = NavBarControlEx.SelectedLayerKey(eModule.Karte)
                    ' Exit Select is used here, not Exit Sub. With no map, a blank key or an
                    ' unknown layer nothing changes, but the log entry and RefreshButtons still
                    ' run. ExistLayer is tested before LayerProperties is read.
                    If _Karte Is Nothing OrElse sLayer.Trim = "" OrElse Not _Karte.ExistLayer(sLayer) Then Exit Select
                    ' SetSelectedMapLayerProperties writes size and gradient on every call, so the
                    ' current values are passed on where the item changes something else.
                    Dim nGroesse As eFundpunkteSize = _Karte.LayerProperties(sLayer).Icon_Groesse
                    ' Example: for a layer at Size40 with gradient True, a click on 5751 writes
                    ' Size40 and False, while a click on 5612 writes Size20 and keeps True.
                    Dim bVerlauf As Boolean = _Karte.LayerProperties(sLayer).Icon_Verlauf
                    Select Case nId
                        ' The type entries pass map type and tolerance as the first two arguments
                        ' and leave out the third. 5507 to 5513 all use Karteneditor and differ
                        ' only in tolerance.
                        Case 5507 : SetSelectedMapLayerProperties(eMapType.Karteneditor, eToleranz_Fundpunktkarte.ZweiMeter, , nGroesse, bVerlauf)
                        Case 5508 : SetSelectedMapLayerProperties(eMapType.Karteneditor, eToleranz_Fundpunktkarte.FuenfzigMeter, , nGroesse, bVerlauf)
                        Case 5509 : SetSelectedMapLayerProperties(eMapType.Karteneditor, eToleranz_Fundpunktkarte.HundertMeter, , nGroesse, bVerlauf)
                        Case 5510 : SetSelectedMapLayerProperties(eMapType.Karteneditor, eToleranz_Fundpunktkarte.FuenfhundertMeter, , nGroesse, bVerlauf)
                        Case 5511 : SetSelectedMapLayerProperties(eMapType.Karteneditor, eToleranz_Fundpunktkarte.EinKilometer, , nGroesse, bVerlauf)
                        Case 5512 : SetSelectedMapLayerProperties(eMapType.Karteneditor, eToleranz_Fundpunktkarte.Kacheln_I, , nGroesse, bVerlauf)
                        Case 5513 : SetSelectedMapLayerProperties(eMapType.Karteneditor, eToleranz_Fundpunktkarte.Kacheln, , nGroesse, bVerlauf)
                        ' 5514 to 5521 pair each tile map type with the two tolerances Kacheln and
                        ' Kacheln_I. 5522 to 5524 use Rasterkarte with three tolerances.
                        Case 5514 : SetSelectedMapLayerProperties(eMapType.StreetView, eToleranz_Fundpunktkarte.Kacheln, , nGroesse, bVerlauf)
                        Case 5515 : SetSelectedMapLayerProperties(eMapType.StreetView, eToleranz_Fundpunktkarte.Kacheln_I, , nGroesse, bVerlauf)
                        Case 5516 : SetSelectedMapLayerProperties(eMapType.Katastermaps, eToleranz_Fundpunktkarte.Kacheln, , nGroesse, bVerlauf)
                        Case 5517 : SetSelectedMapLayerProperties(eMapType.Katastermaps, eToleranz_Fundpunktkarte.Kacheln_I, , nGroesse, bVerlauf)
                        Case 5518 : SetSelectedMapLayerProperties(eMapType.TK25, eToleranz_Fundpunktkarte.Kacheln, , nGroesse, bVerlauf)
                        Case 5519 : SetSelectedMapLayerProperties(eMapType.TK25, eToleranz_Fundpunktkarte.Kacheln_I, , nGroesse, bVerlauf)
                        Case 5520 : SetSelectedMapLayerProperties(eMapType.TK25_Kreise, eToleranz_Fundpunktkarte.Kacheln, , nGroesse, bVerlauf)
                        Case 5521 : SetSelectedMapLayerProperties(eMapType.TK25_Kreise, eToleranz_Fundpunktkarte.Kacheln_I, , nGroesse, bVerlauf)
                        Case 5522 : SetSelectedMapLayerProperties(eMapType.Rasterkarte, eToleranz_Fundpunktkarte.ZweiMeter, , nGroesse, bVerlauf)
                        Case 5523 : SetSelectedMapLayerProperties(eMapType.Rasterkarte, eToleranz_Fundpunktkarte.Kacheln_I, , nGroesse, bVerlauf)
                        Case 5524 : SetSelectedMapLayerProperties(eMapType.Rasterkarte, eToleranz_Fundpunktkarte.Kacheln, , nGroesse, bVerlauf)
                        ' The size entries leave out the first three arguments, set only the size
                        ' and keep the gradient. Ids of the range without an entry, such as 5609,
                        ' fall through the inner Select and change nothing.
                        Case 5608 : SetSelectedMapLayerProperties(, , , eFundpunkteSize.Size05, bVerlauf)
                        Case 5610 : SetSelectedMapLayerProperties(, , , eFundpunkteSize.Size10, bVerlauf)
                        Case 5612 : SetSelectedMapLayerProperties(, , , eFundpunkteSize.Size20, bVerlauf)
                        Case 5614 : SetSelectedMapLayerProperties(, , , eFundpunkteSize.Size30, bVerlauf)
                        Case 5616 : SetSelectedMapLayerProperties(, , , eFundpunkteSize.Size40, bVerlauf)
                        Case 5618 : SetSelectedMapLayerProperties(, , , eFundpunkteSize.Size50, bVerlauf)
                        Case 5620 : SetSelectedMapLayerProperties(, , , eFundpunkteSize.Size60, bVerlauf)
                        Case 5624 : SetSelectedMapLayerProperties(, , , eFundpunkteSize.Size80, bVerlauf)
                        Case 5628 : SetSelectedMapLayerProperties(, , , eFundpunkteSize.Size100, bVerlauf)
                        Case 5632 : SetSelectedMapLayerProperties(, , , eFundpunkteSize.Size125, bVerlauf)
                        Case 5636 : SetSelectedMapLayerProperties(, , , eFundpunkteSize.Size150, bVerlauf)
                        Case 5640 : SetSelectedMapLayerProperties(, , , eFundpunkteSize.Size175, bVerlauf)
                        Case 5644 : SetSelectedMapLayerProperties(, , , eFundpunkteSize.Size200, bVerlauf)
                        Case 5650 : SetSelectedMapLayerProperties(, , , eFundpunkteSize.Size250, bVerlauf)
                        ' The style entries pass one eFundpunkte member as the third argument and
                        ' keep size and gradient. The member order does not follow the id order,
                        ' so each pairing must be read here.
                        Case 5701 : SetSelectedMapLayerProperties(, , eFundpunkte.kreis01, nGroesse, bVerlauf)
                        Case 5702 : SetSelectedMapLayerProperties(, , eFundpunkte.kreis02, nGroesse, bVerlauf)
                        Case 5703 : SetSelectedMapLayerProperties(, , eFundpunkte.kreis16, nGroesse, bVerlauf)
                        Case 5704 : SetSelectedMapLayerProperties(, , eFundpunkte.kreis03, nGroesse, bVerlauf)
                        Case 5705 : SetSelectedMapLayerProperties(, , eFundpunkte.kreis17, nGroesse, bVerlauf)
                        Case 5707 : SetSelectedMapLayerProperties(, , eFundpunkte.kreis15, nGroesse, bVerlauf)
                        Case 5709 : SetSelectedMapLayerProperties(, , eFundpunkte.kreis14, nGroesse, bVerlauf)
                        Case 5710 : SetSelectedMapLayerProperties(, , eFundpunkte.kreis13, nGroesse, bVerlauf)
                        Case 5711 : SetSelectedMapLayerProperties(, , eFundpunkte.kreis18, nGroesse, bVerlauf)
                        Case 5713 : SetSelectedMapLayerProperties(, , eFundpunkte.kreis12, nGroesse, bVerlauf)
                        Case 5714 : SetSelectedMapLayerProperties(, , eFundpunkte.kreis20, nGroesse, bVerlauf)
                        ' 5751 keeps the size and writes the negation of the current gradient, so
                        ' repeated clicks alternate between on and off.
                        Case 5751 : SetSelectedMapLayerProperties(, , , nGroesse, Not bVerlauf)
                    End Select

                ' ---- Kartenexport ----
                Case 5901 : _ExportMap?.CreateMap(True)
                ' 5901 and 5902 both call CreateMap, with True and with False.
                Case 5902 : _ExportMap?.CreateMap(False)
                ' Saving the export map and the template actions (folder, add, create, edit) each
                ' call one method of _ExportMap.
                Case 5910 : _ExportMap?.SaveMap()
                Case 5911 : _ExportMap?.OpenVorlagenOrdner()
                Case 5912 : _ExportMap?.AddVorlage()
                Case 5913 : _ExportMap?.CreateVorlage()
                Case 5914 : _ExportMap?.EditVorlage()

                ' ---- Auswertung ----
                Case 6001 : DoAnalysisBatBase()
                ' Each analysis id passes one eAnalysisType to DoAnalysis. The BatBase analysis
                ' (6001) and the data check (6061) have their own methods.
                Case 6003 : DoAnalysis(eAnalysisType.Funde_pro_Jahr)
                Case 6004 : DoAnalysis(eAnalysisType.Funde_pro_MTB)
                Case 6005 : DoAnalysis(eAnalysisType.Funde_pro_MTBQ)
                Case 6006 : DoAnalysis(eAnalysisType.Orogramm)
                Case 6008 : DoAnalysis(eAnalysisType.Phaenogramm_Monat)
                Case 6009 : DoAnalysis(eAnalysisType.Phaenogramm_Dekade)
                Case 6010 : DoAnalysis(eAnalysisType.Phaenogramm_Pentade)
                Case 6011 : DoAnalysis(eAnalysisType.Rasterfrequenz)
                Case 6012 : DoAnalysis(eAnalysisType.Biotopfrequenz)
                Case 6013 : DoAnalysis(eAnalysisType.Biberbestandserfassung)
                Case 6014 : DoAnalysis(eAnalysisType.Biberrevierliste)
                Case 6015 : DoAnalysis(eAnalysisType.Benutzer)
                Case 6058 : DoAnalysis(eAnalysisType.Wolf_Nachweisarten)
                Case 6059 : DoAnalysis(eAnalysisType.Wolf_Nutztierrisse)
                Case 6060 : DoAnalysis(eAnalysisType.Wolf_Rasterliste)
                Case 6066 : DoAnalysis(eAnalysisType.Gebietsliste)
                Case 6069 : DoAnalysis(eAnalysisType.Anzahlliste)
                Case 6071 : DoAnalysis(eAnalysisType.Beringer_Statistik)
                Case 6072 : DoAnalysis(eAnalysisType.Bestaende_in_Gebieten)
                Case 6079 : DoAnalysis(eAnalysisType.Rasterliste_pro_Jahr)
                Case 6080 : DoAnalysis(eAnalysisType.Rasterliste)
                ' DoCheckData is called with True here and with False by the import entry 9513.
                Case 6061 : DoCheckData(True)
                ' An id in 6100 to 6129 becomes DoFFHAnalysis(True, nId - 6100), so 6105 gives
                ' (True, 5). The next range gives False with nId - 6130, so 6142 gives (False,
                ' 12). The first range covers 30 ids and the second 70.
                Case 6100 To 6129 : DoFFHAnalysis(True, nId - 6100)
                Case 6130 To 6199 : DoFFHAnalysis(False, nId - 6130)
                ' 6083 runs the FFH analysis again. It reads FFH_IsArten and FFH_Tool from the
                ' control and adds True as the third argument.
                Case 6083 : If _Auswertungen IsNot Nothing Then DoFFHAnalysis(_Auswertungen.FFH_IsArten, _Auswertungen.FFH_Tool, True)
                Case 6084 : _Auswertungen?.FFHVerlaufZurueck()
                Case 6085 : _Auswertungen?.FFHVerlaufVor()
                Case 6016 : _Auswertungen?.SaveAnalysis()
                Case 6063 : _Auswertungen?.SaveChartData()
                Case 6050 : _Auswertungen?.Print()
                ' Print, print setup and print preview are three separate methods of the
                ' Auswertung control.
                Case 6051 : _Auswertungen?.PrintSetup()
                Case 6052 : _Auswertungen?.PrintPreview()
                ' Joined data is shown or hidden by flipping a property of the Auswertung control.
                Case 6073 : _Auswertungen.IsShowJoinedData = Not _Auswertungen.IsShowJoinedData
                ' Adding to and clearing the Korrekturliste are done through the Auswertung
                ' control, not through _KorrekturElemente.
                Case 6075 : _Auswertungen?.AddToKorrekturliste()
                Case 6076 : _Auswertungen?.ClearKorrekturliste()
                Case 6077 : _Auswertungen?.CreatePruefbericht(False)
                Case 6078 : _Auswertungen?.CreatePruefbericht(True)
                ' _ChartSerie is a form field. The legend text, the series visibility and the
                ' border width all read it to pick their series.
                Case 6022 : _Auswertungen?.EditLegendText(_ChartSerie)
                Case 6028 : _Auswertungen?.EditChartTitle()
                Case 6029 : _Auswertungen?.EditLabels()
                Case 6067 : _Auswertungen?.EditAxisTitle(True)
                Case 6068 : _Auswertungen?.EditAxisTitle(False)
                ' The label font size is changed by plus or minus one per click.
                Case 6064 : _Auswertungen?.ChangeLabelFontSize(1)
                Case 6065 : _Auswertungen?.ChangeLabelFontSize(-1)
                ' 6053 flips the visibility of that one series through the indexed
                ' ChartSeriesVisible property.
                Case 6053 : _Auswertungen.ChartSeriesVisible(_ChartSerie) = Not _Auswertungen.ChartSeriesVisible(_ChartSerie)

                ' Chart layout: Optionen.ChartSettings, read by RefreshButtons (frmRibbon.RibbonButtons.vb:1095-1152).
                Case 6019, 6023 To 6027, 6031 To 6036, 6039 To 6043, 6045, 6047
                    With Optionen.ChartSettings
                        ' LoadData runs before the change and Store after it, so the choice is
                        ' applied to the settings as loaded and then written back. RefreshStyle
                        ' redraws only when an Auswertung control exists.
                        .LoadData()
                        Select Case nId
                            Case 6019 : .IsGradientBackColor = Not .IsGradientBackColor
                            ' Legend position and chart type are set to one fixed value per id
                            ' rather than flipped, so clicking an entry twice changes nothing
                            ' further.
                            Case 6023 : .LegendenPosition = eLegendenPosition.oben
                            Case 6024 : .LegendenPosition = eLegendenPosition.unten
                            Case 6025 : .LegendenPosition = eLegendenPosition.links
                            Case 6026 : .LegendenPosition = eLegendenPosition.rechts
                            Case 6027 : .LegendenPosition = eLegendenPosition.keine
                            Case 6031 : .Diagrammtyp = eDiagrammTyp.ebtBar3D
                            Case 6032 : .Diagrammtyp = eDiagrammTyp.ebt2dWithLinesPoints
                            Case 6033 : .Diagrammtyp = eDiagrammTyp.ebtLinesPoints
                            Case 6034 : .Diagrammtyp = eDiagrammTyp.ebtStackedBar
                            Case 6035 : .Diagrammtyp = eDiagrammTyp.ebtSteps
                            Case 6036 : .Diagrammtyp = eDiagrammTyp.ebtStepsArea
                            ' The border width is the id's distance from 6039: 6039 gives 0, 6041
                            ' gives 2 and 6043 gives 4. It is stored for the series held in
                            ' _ChartSerie.
                            Case 6039 To 6043 : .BorderWidth(_ChartSerie) = nId - 6039
                            Case 6045 : .IsPrimaryGridLinesHorizontal = Not .IsPrimaryGridLinesHorizontal
                            Case 6047 : .IsPrimaryGridLinesVertical = Not .IsPrimaryGridLinesVertical
                        End Select
                        .Store()
                    End With
                    _Auswertungen?.RefreshStyle()

                ' ---- WebTile-Karte ----
                Case 11001 : _WebTileKarte.MapFunction = MapViewer.eMapFunction.MapFunction_Select
                ' The map-tool entries set MapFunction directly. Their ids are not consecutive:
                ' 11017, 11019 and 11021 join 11001 to 11003.
                Case 11002 : _WebTileKarte.MapFunction = MapViewer.eMapFunction.MapFunction_Zoom
                Case 11003 : _WebTileKarte.MapFunction = MapViewer.eMapFunction.MapFunction_Pan
                Case 11017 : _WebTileKarte.MapFunction = MapViewer.eMapFunction.MapFunction_DrawRectangle
                Case 11019 : _WebTileKarte.MapFunction = MapViewer.eMapFunction.MapFunction_DrawPolygon
                Case 11021 : _WebTileKarte.MapFunction = MapViewer.eMapFunction.MapFunction_ZoomInCover
                Case 11005 : _WebTileKarte?.ZoomToData()
                ' 11006 redraws with all three flags True, whereas the layer entries below redraw
                ' with all three False.
                Case 11006 : _WebTileKarte?.RefreshMap(True, True, True)
                Case 11007 : _WebTileKarte?.SaveMapImage()
                Case 11008 : _WebTileKarte.IsShowRaster = Not _WebTileKarte.IsShowRaster
                ' Place search, tile borders and grid are each flipped on the WebTile map control.
                Case 11013 : _WebTileKarte.IsSearchPlacesVisible = Not _WebTileKarte.IsSearchPlacesVisible
                Case 11014 : _WebTileKarte?.ZoomToFullExtent()
                Case 11016 : _WebTileKarte.IsShowKachelgrenzen = Not _WebTileKarte.IsShowKachelgrenzen
                Case 11018 : _WebTileKarte?.ShowKoordinate()
                Case 11023 : _WebTileKarte?.AddDataLayer()
                Case 11024 : _WebTileKarte?.OpenProject()
                Case 11025 : _WebTileKarte?.SaveProject()
                Case 11009 To 11012, 11020
                    ' The layer key comes from the navigation bar's selection on the WebTile page.
                    ' With no map or an empty key, the Select is left with nothing changed. The
                    ' key is neither trimmed nor tested for existence here, unlike in the Karte
                    ' branch.
                    Dim sEbene As String = NavBarControlEx.SelectedLayerKey(eModule.WebTileKarte)
                    If _WebTileKarte Is Nothing OrElse sEbene = "" Then Exit Select
                    Select Case nId
                        ' Visibility, labels and centre points are indexed by the layer key and
                        ' flipped per layer.
                        Case 11009 : _WebTileKarte.LayerVisible(sEbene) = Not _WebTileKarte.LayerVisible(sEbene)
                        Case 11010 : _WebTileKarte.IsLabelFeatures(sEbene) = Not _WebTileKarte.IsLabelFeatures(sEbene)
                        Case 11011 : _WebTileKarte.IsShowCenterPoints(sEbene) = Not _WebTileKarte.IsShowCenterPoints(sEbene)
                        Case 11012 : _WebTileKarte.ShowLayerProperties(sEbene)
                        Case 11020 : _WebTileKarte.ShowLabelProperties(sEbene)
                    End Select
                    ' After any of the five layer actions the map redraws once with
                    ' RefreshMap(False, False, False), including after the two property dialogs.
                    _WebTileKarte.RefreshMap(False, False, False)

                ' ---- BatBase (tab and ring context menus) ----
                Case 8003, 200001 : If _BatBase IsNot Nothing Then _BatBase.Wiederfund_Add(_BatBase.Ringnummer, 0, 0)
                Case 8007 : _BatBase?.RefreshForm(False)
                Case 8008 : _BatBase?.Beringung_Delete()
                Case 8009 : _BatBase.IsShowDetails = Not _BatBase.IsShowDetails
                ' Paired ids share a Case, so the tab entry and the context-menu entry run the
                ' same BatBase method.
                Case 8011, 400006 : _BatBase?.ShowBeringungsortInMap()
                Case 8012, 400008 : _BatBase?.ShowFlugstrecke()
                Case 8013 : _BatBase.IsWriteProtected = Not _BatBase.IsWriteProtected
                Case 8014 : _BatBase?.Beringung_Cancel()
                ' The BatBase store is called with False and its result is not read, unlike the
                ' stores that use Meldung.
                Case 8015 : _BatBase?.Beringung_Store(False)
                Case 8016 : _BatBase?.ResetFilter()
                Case 8017 : _BatBase?.Umberingung_Add()
                ' The four detail-area flags of BatBase are flipped separately, so any combination
                ' can be shown.
                Case 8021 : _BatBase.Detailbereich_IsShowFilter = Not _BatBase.Detailbereich_IsShowFilter
                Case 8022 : _BatBase.Detailbereich_IsShowDetails = Not _BatBase.Detailbereich_IsShowDetails
                Case 8023 : _BatBase.Detailbereich_IsShowErrors = Not _BatBase.Detailbereich_IsShowErrors
                Case 8024 : _BatBase.Detailbereich_IsShowMap = Not _BatBase.Detailbereich_IsShowMap
                ' The 2000xx entries act on the recovery selected in the BatBase control.
                Case 200002 : _BatBase?.Wiederfund_Edit()
                Case 200003 : _BatBase?.Wiederfund_Delete()
                Case 200004 : _BatBase?.ShowWiederfundInMap()
                ' 200005 and 200012 both call SendWiederfundkarte, with True and with False.
                Case 200005 : _BatBase?.SendWiederfundkarte(True)
                Case 200012 : _BatBase?.SendWiederfundkarte(False)
                Case 200006 : _BatBase?.MarkWiederfundkarte()
                Case 200007, 400003 : _BatBase?.OpenMarkedKarten()
                Case 200008 : _BatBase?.ShowSpaltenkonfiguration()
                ' Changing the ring number is a method of the control and is skipped when BatBase
                ' is not built.
                Case 200009 : _BatBase?.ChangeRingnummer()
                Case 200010, 400007 : _BatBase?.ShowLiteraturzitate("", False)
                Case 200011 : _BatBase?.ShowDatenpflege()
                Case 200013 : _BatBase?.Wiederfund_Copy()
                Case 200014, 400004 : _BatBase?.DeleteMarkedKarten()
                Case 200015, 400005 : _BatBase?.SaveMarkedKartenAsPDF()
                Case 400001 : _BatBase?.SendBeringungskarte()
                Case 400002 : _BatBase?.MarkBeringungskarte()

                ' ---- BirdBase ----
                Case 9515 : _BirdBase?.Beobachtung_AusEuringCode()
                ' The BirdBase entries use 100xx ids for actions similar to those of the BatBase
                ' entries; 9515 lies outside that range and is also matched here.
                Case 10007 : _BirdBase?.RefreshData(True)
                Case 10008 : _BirdBase?.Beringung_Delete()
                Case 10009 : _BirdBase.IsShowDetails = Not _BirdBase.IsShowDetails
                Case 10011 : _BirdBase?.ShowBeringungsortInMap()
                Case 10012 : _BirdBase?.ShowFlugstrecke()
                Case 10013 : _BirdBase?.Beringung_Edit()
                Case 10015 : _BirdBase?.SearchRingnummer()
                ' 10016 and 10017 both call ShowZusammenfassung, with True and with False.
                Case 10016 : _BirdBase?.ShowZusammenfassung(True)
                Case 10017 : _BirdBase?.ShowZusammenfassung(False)
                Case 10018 : _BirdBase?.ShowLebensgeschichte()
                Case 10019 : _BirdBase?.Briefdruck()
                Case 10020 : _BirdBase?.ShowDatenpflege()
                ' The BirdBase detail-area flags include logs and letters, which the BatBase set
                ' does not have.
                Case 10023 : _BirdBase.Detailbereich_IsShowDetails = Not _BirdBase.Detailbereich_IsShowDetails
                Case 10024 : _BirdBase.Detailbereich_IsShowErrors = Not _BirdBase.Detailbereich_IsShowErrors
                Case 10025 : _BirdBase.Detailbereich_IsShowLogs = Not _BirdBase.Detailbereich_IsShowLogs
                Case 10026 : _BirdBase.Detailbereich_IsShowBriefe = Not _BirdBase.Detailbereich_IsShowBriefe
                Case 10027 : _BirdBase.Detailbereich_IsShowMap = Not _BirdBase.Detailbereich_IsShowMap

                ' ---- Etikettendruck ----
                Case 7001 : _Etiketten?.ExportPDF()
                ' Saving and loading labels pass an empty path, and DeleteLabels is called with
                ' False.
                Case 7002 : _Etiketten?.SaveLabels("")
                Case 7003 : _Etiketten?.LoadLabels("")
                Case 7004 : _Etiketten?.AddEmptyLabel()
                Case 7005 : _Etiketten?.DeleteLabels(False)
                Case 7006 : _Etiketten?.AddArt()

                ' ---- Erweiterungen ----
                Case 8601 : _Zusatzmodule.IsWriteProtected = Not _Zusatzmodule.IsWriteProtected
                ' The Erweiterungen entries follow the same toggle and ?. patterns as the other
                ' pages.
                Case 8602 : _Zusatzmodule?.SearchOrt()
                Case 8603 : If _Zusatzmodule IsNot Nothing Then EditOrtIntern(_Zusatzmodule.GUID_Ort)
                Case 8604 : If _Zusatzmodule IsNot Nothing Then ShowPointInMap(_Zusatzmodule.GUID_Ort)
                Case 8605 : _Zusatzmodule.IsShowZusatzfelder = Not _Zusatzmodule.IsShowZusatzfelder
                Case 8610 : _Zusatzmodule?.ShowBiberrevierkarte()
                Case 8611 : _Zusatzmodule?.ShowSpaltenkonfiguration()
                Case 8613 : _Zusatzmodule?.CreateQuartierbogen()
                Case 8640 : _Zusatzmodule?.SetDruckbereich()
                ' The DetailModus entries 8621 to 8634 each set one eDetailModus; 8632 has no
                ' entry.
                Case 8621 : _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.AddInAuswahl
                Case 8622 : _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.Informationen
                Case 8623 : _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.FischLaichzeitAnzeigen
                Case 8624 : _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.FischMittelAnzeigen
                Case 8625 : _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.FischGrundnetzAnzeigen
                Case 8626 : _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.Userdaten
                Case 8627 : _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.wolfMessbilder
                Case 8628 : _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.fehler
                Case 8629 : _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.infos_ausschnitt
                Case 8630 : _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.infos_fischWandert
                Case 8631 : _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.infos_umfrage
                Case 8633 : _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.infos_dtk_biber
                Case 8634 : _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.infos_biberrevier
                ' 30701 to 30709 are the Erweiterungen copy of the panel ids used by Eingabe,
                ' Gruppenansicht and Liste.
                Case 30701 : _Zusatzmodule.IsShowDetails = Not _Zusatzmodule.IsShowDetails
                Case 30702 : _Zusatzmodule.IsShowAdditionalFields = Not _Zusatzmodule.IsShowAdditionalFields
                Case 30703 : _Zusatzmodule.IsShowFiles = Not _Zusatzmodule.IsShowFiles
                Case 30704 : _Zusatzmodule.IsShowKorrekturElemente = Not _Zusatzmodule.IsShowKorrekturElemente
                Case 30705 : _Zusatzmodule.IsShowMap = Not _Zusatzmodule.IsShowMap
                Case 30706 : _Zusatzmodule.IsShowGeographischeElemente = Not _Zusatzmodule.IsShowGeographischeElemente
                Case 30707 : _Zusatzmodule.IsShowInfoArt = Not _Zusatzmodule.IsShowInfoArt
                Case 30708 : _Zusatzmodule.IsShowInfoBeobachtung = Not _Zusatzmodule.IsShowInfoBeobachtung
                Case 30709 : _Zusatzmodule.IsShowInfoWetter = Not _Zusatzmodule.IsShowInfoWetter

                ' ---- Fischkataster ----
                Case 9302 : If _Fischkataster IsNot Nothing Then ShowPointInMap(_Fischkataster.GUID_Ort)
                ' Place search, edit and map display work on the GUID_Ort of the Fischkataster
                ' control, in the same way as the group and Wolf pages.
                Case 9303 : _Fischkataster?.SearchOrt()
                Case 9304 : If _Fischkataster IsNot Nothing Then EditOrtIntern(_Fischkataster.GUID_Ort)
                Case 9322 : _Fischkataster.IsWriteProtected = Not _Fischkataster.IsWriteProtected
                Case 9323
                    ' The Fangprotokoll store follows the Meldung pattern of 2201.
                    If _Fischkataster IsNot Nothing AndAlso Not _Fischkataster.Store(False, Meldung) AndAlso Meldung <> "" Then
                        ZeigeMeldung("Das Fangprotokoll konnte nicht gespeichert werden", Meldung)
                    End If
                ' 9324 and 9335 share CancelChanges.
                Case 9324, 9335 : _Fischkataster?.CancelChanges()
                Case 9325 : _Fischkataster?.ShowSpaltenkonfiguration()
                Case 9326 : _Fischkataster.IsShowZusatzfelder = Not _Fischkataster.IsShowZusatzfelder
                Case 9328 : _Fischkataster.IsShowAdditionalFields = Not _Fischkataster.IsShowAdditionalFields
                Case 9329 : _Fischkataster.IsShowDetails = Not _Fischkataster.IsShowDetails
                Case 9330 : _Fischkataster.IsShowKorrekturElemente = Not _Fischkataster.IsShowKorrekturElemente
                Case 9331 : _Fischkataster.IsShowFiles = Not _Fischkataster.IsShowFiles
                ' 9332 and 9334 set the two eDetailModus values of Fischkataster.
                Case 9332 : _Fischkataster.DetailModus = Fischkataster.eDetailModus.uo_weg_im_navigator
                Case 9334 : _Fischkataster.DetailModus = Fischkataster.eDetailModus.uo_weg_im_detailbereich
                Case 9337 : _Fischkataster?.RefreshData(True)
                Case 9336 : _Fischkataster?.AddNewAufnahme()
                Case 9338 : _Fischkataster?.SearchAufnahme()
                ' The map, geography and info panels of Fischkataster use ids 9339 to 9343, not
                ' the 30x0x scheme of the other pages.
                Case 9339 : _Fischkataster.IsShowMap = Not _Fischkataster.IsShowMap
                Case 9340 : _Fischkataster.IsShowGeographischeElemente = Not _Fischkataster.IsShowGeographischeElemente
                Case 9341 : _Fischkataster.IsShowInfoArt = Not _Fischkataster.IsShowInfoArt
                Case 9342 : _Fischkataster.IsShowInfoBeobachtung = Not _Fischkataster.IsShowInfoBeobachtung
                Case 9343 : _Fischkataster.IsShowInfoWetter = Not _Fischkataster.IsShowInfoWetter

                ' ---- Monitoring Wolf ----
                Case 9041
                    ' The Wolf store follows the same Meldung pattern. Its message text is the
                    ' same as the observation store's text for 2201.
                    If _MonitoringWolf IsNot Nothing AndAlso Not _MonitoringWolf.Store(False, Meldung) AndAlso Meldung <> "" Then
                        ZeigeMeldung("Die Beobachtung konnte nicht gespeichert werden", Meldung)
                    End If
                ' Cancel and CancelChanges are separate methods, called by 9042 and 9046.
                Case 9042 : _MonitoringWolf?.Cancel()
                Case 9046 : _MonitoringWolf?.CancelChanges()
                Case 9043 : _MonitoringWolf?.SearchOrt()
                Case 9044 : If _MonitoringWolf IsNot Nothing Then EditOrtIntern(_MonitoringWolf.GUID_Ort)
                Case 9045 : If _MonitoringWolf IsNot Nothing Then ShowPointInMap(_MonitoringWolf.GUID_Ort)
                ' The Wolf panel flags are flipped on the control; IsPreserveOrt under 9066 is a
                ' control property here, not an entry in Optionen.NewDataPreserveFields.
                Case 9061 : _MonitoringWolf.IsShowMap = Not _MonitoringWolf.IsShowMap
                Case 9062 : _MonitoringWolf.IsShowGeographischeElemente = Not _MonitoringWolf.IsShowGeographischeElemente
                Case 9063 : _MonitoringWolf.IsShowGenetik = Not _MonitoringWolf.IsShowGenetik
                Case 9064 : _MonitoringWolf.IsShowFiles = Not _MonitoringWolf.IsShowFiles
                Case 9065 : _MonitoringWolf.IsShowAnzahl = Not _MonitoringWolf.IsShowAnzahl
                Case 9066 : _MonitoringWolf.IsPreserveOrt = Not _MonitoringWolf.IsPreserveOrt
                ' The Wolf write-protect toggle is matched by an eMenuConstants member rather than
                ' a literal number.
                Case eMenuConstants.SchreibSchutz_Wechseln : _MonitoringWolf.IsWriteProtected = Not _MonitoringWolf.IsWriteProtected
                ' New observation of a type (ribbon drop 9001 and the navigation bar's context menu).
                Case eMenuConstants.Beobachtung_Wolf_Eingabe : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.Wolf)
                ' Each Eingabe constant creates a new observation of one eAddInType. The
                ' Hinzufuegen constants further down set the page's AddInType without creating
                ' anything.
                Case eMenuConstants.Beobachtung_WolfPack_Eingabe : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.WolfPack)
                Case eMenuConstants.Beobachtung_Lynx_Eingabe : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.Lynx)
                Case eMenuConstants.Beobachtung_JBA_Eingabe : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.ClawTracks)
                Case eMenuConstants.Beobachtung_Bear_Eingabe : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.Bear)
                Case eMenuConstants.Beobachtung_BearCave_Eingabe : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.BearCave)
                Case eMenuConstants.Beobachtung_WolfGenetik_Eingabe : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.WolfGenetik)
                Case eMenuConstants.Beobachtung_Lynx_Genetik_Eingabe : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.LynxGenetik)
                Case eMenuConstants.Beobachtung_BearGenetik_Eingabe : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.BearGenetik)
                Case eMenuConstants.Beobachtung_Otter_Eingabe : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.Otter)
                Case eMenuConstants.Beobachtung_Otter_Losung_Eingabe : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.Otter_Losung)
                ' Context menu "Neue Beobachtung" of the navigation bar (clsMainRibbon.Kontextmenues.vb).
                Case 9002 : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.Fund_Riss)
                ' 9002 to 9012 each pass one eAddInType to Beobachtung_AddNew.
                Case 9003 : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.Todesfallmeldung)
                Case 9004 : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.Einmessung)
                Case 9005 : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.Faehrtensuche_DNA)
                Case 9006 : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.DNA_Probe)
                Case 9007 : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.Befunde)
                Case 9008 : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.Fotos)
                Case 9009 : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.Fund_Sonstiges)
                Case 9010 : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.Todesfallmeldung_zuruecknehmen)
                Case 9011 : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.Restriktionsanalyse)
                Case 9012 : _MonitoringWolf?.Beobachtung_AddNew(eAddInType.Sonstige_Information)
                ' Module type of the Wolf page (drop 9020).
                Case eMenuConstants.Beobachtung_Wolf_Hinzufuegen : _MonitoringWolf.AddInType = eAddInType.Wolf
                ' Setting AddInType directly changes the type on the Wolf page; no observation is
                ' created.
                Case eMenuConstants.Beobachtung_WolfPack_Hinzufuegen : _MonitoringWolf.AddInType = eAddInType.WolfPack
                Case eMenuConstants.Beobachtung_Lynx_Hinzufuegen : _MonitoringWolf.AddInType = eAddInType.Lynx
                Case eMenuConstants.Beobachtung_JBA_Hinzufuegen : _MonitoringWolf.AddInType = eAddInType.ClawTracks
                Case eMenuConstants.Beobachtung_Bear_Hinzufuegen : _MonitoringWolf.AddInType = eAddInType.Bear
                Case eMenuConstants.Beobachtung_BearCave_Hinzufuegen : _MonitoringWolf.AddInType = eAddInType.BearCave
                Case eMenuConstants.Beobachtung_WolfGenetik_Hinzufuegen : _MonitoringWolf.AddInType = eAddInType.WolfGenetik
                Case eMenuConstants.Beobachtung_Lynx_Genetik_Hinzufuegen : _MonitoringWolf.AddInType = eAddInType.LynxGenetik
                Case eMenuConstants.Beobachtung_BearGenetik_Hinzufuegen : _MonitoringWolf.AddInType = eAddInType.BearGenetik
                Case eMenuConstants.Beobachtung_Otter_Hinzufuegen : _MonitoringWolf.AddInType = eAddInType.Otter
                Case eMenuConstants.Beobachtung_Otter_Losung_Hinzufuegen : _MonitoringWolf.AddInType = eAddInType.Otter_Losung
                ' Visibility of input fields (Wolf): Optionen.ViewControlSettingsWolf, read by MonitoringWolf_Sichtbarkeit_Popup.
                Case eMenuConstants.MonitoringWolf_Sichtbarkeit_Bestimmer, eMenuConstants.MonitoringWolf_Sichtbarkeit_Beobachter, eMenuConstants.MonitoringWolf_Sichtbarkeit_Quelle,
                     eMenuConstants.MonitoringWolf_Sichtbarkeit_Sammlung, eMenuConstants.MonitoringWolf_Sichtbarkeit_Herkunft, eMenuConstants.MonitoringWolf_Sichtbarkeit_Qualitaet,
                     eMenuConstants.MonitoringWolf_Sichtbarkeit_Genauigkeit, eMenuConstants.MonitoringWolf_Sichtbarkeit_Bemerkung, eMenuConstants.MonitoringWolf_Sichtbarkeit_Koordinaten,
                     eMenuConstants.MonitoringWolf_Sichtbarkeit_Gebiet, eMenuConstants.MonitoringWolf_Sichtbarkeit_Aktenzeichen, eMenuConstants.MonitoringWolf_Sichtbarkeit_ShapeInformationen
                    With Optionen.ViewControlSettingsWolf
                        ' Item names and flag names do not always match: Beobachter flips
                        ' IsWeitereBeobachter, and Gebiet flips IsTerritorium.
                        Select Case nId
                            Case eMenuConstants.MonitoringWolf_Sichtbarkeit_Bestimmer : .IsBestimmer = Not .IsBestimmer
                            Case eMenuConstants.MonitoringWolf_Sichtbarkeit_Beobachter : .IsWeitereBeobachter = Not .IsWeitereBeobachter
                            Case eMenuConstants.MonitoringWolf_Sichtbarkeit_Quelle : .IsQuelle = Not .IsQuelle
                            Case eMenuConstants.MonitoringWolf_Sichtbarkeit_Sammlung : .IsSammlung = Not .IsSammlung
                            Case eMenuConstants.MonitoringWolf_Sichtbarkeit_Herkunft : .IsHerkunft = Not .IsHerkunft
                            Case eMenuConstants.MonitoringWolf_Sichtbarkeit_Qualitaet : .IsQualitaet = Not .IsQualitaet
                            Case eMenuConstants.MonitoringWolf_Sichtbarkeit_Genauigkeit : .IsHerausgabe = Not .IsHerausgabe
                            Case eMenuConstants.MonitoringWolf_Sichtbarkeit_Bemerkung : .IsVerwendung = Not .IsVerwendung
                            Case eMenuConstants.MonitoringWolf_Sichtbarkeit_Koordinaten : .IsKoordinaten = Not .IsKoordinaten
                            Case eMenuConstants.MonitoringWolf_Sichtbarkeit_Gebiet : .IsTerritorium = Not .IsTerritorium
                            Case eMenuConstants.MonitoringWolf_Sichtbarkeit_Aktenzeichen : .IsAktenzeichen = Not .IsAktenzeichen
                            Case eMenuConstants.MonitoringWolf_Sichtbarkeit_ShapeInformationen : .IsShapeInformationen = Not .IsShapeInformationen
                        End Select
                    End With
                    ' The setting is stored and then only the Wolf control redraws; the Eingabe
                    ' and group sets are not touched.
                    Optionen.Store()
                    _MonitoringWolf?.RefreshDesign()

                ' ---- FFH-Monitoring ----
                Case 9600 : _FFHMonitoring?.OrtAnzeigen()
                ' The FFH-Monitoring entries each call one method or flip one flag, and each is
                ' skipped through ?. or fails into the Catch when the control is Nothing.
                Case 9601 : _FFHMonitoring?.OrtBearbeiten()
                Case 9602 : _FFHMonitoring?.ShowZusammenfassung()
                Case 9603 : _FFHMonitoring?.ResetAll()
                Case 9604 : _FFHMonitoring?.StoreAll()
                Case 9605 : _FFHMonitoring?.CopyBewertungen()
                Case 9606 : _FFHMonitoring?.ShowOtherData()
                Case 9607 : _FFHMonitoring.IsShowGesamtbewertungen = Not _FFHMonitoring.IsShowGesamtbewertungen
                Case 9608 : _FFHMonitoring.IsShowParameterInfos = Not _FFHMonitoring.IsShowParameterInfos
                ' 9609 and 9610 set MonitoringType to EHZ or GA, which are values rather than
                ' toggles.
                Case 9609 : _FFHMonitoring.MonitoringType = ctlFFHMonitoring.eMonitoringType.EHZ
                Case 9610 : _FFHMonitoring.MonitoringType = ctlFFHMonitoring.eMonitoringType.GA
                Case 9611 : _FFHMonitoring.IsShowZusatzinfos = Not _FFHMonitoring.IsShowZusatzinfos
                ' Write protection of the FFH control is flipped like that of the other data-entry
                ' pages.
                Case 9612 : _FFHMonitoring.IsWriteProtected = Not _FFHMonitoring.IsWriteProtected
                Case 9613 : _FFHMonitoring?.ExportXML()
                Case 9614 : _FFHMonitoring?.ShowErfassungsbogen()
                Case 9615 : _FFHMonitoring?.SetKartentyp()
                Case 9616 : _FFHMonitoring?.NavigatePrev()
                Case 9617 : _FFHMonitoring?.NavigateNext()
                Case 9618 : _FFHMonitoring.IsShowOrtsdaten = Not _FFHMonitoring.IsShowOrtsdaten
                Case 9619 : _FFHMonitoring.IsShowEmptyParameters = Not _FFHMonitoring.IsShowEmptyParameters
                ' 9620, 9621 and 9623 each show one page of the monitoring control through the
                ' form's ShowMonitoringBereich; 9622 has no entry.
                Case 9620 : ShowMonitoringBereich(ctlFFHMonitoringArten.ePages_FFHMonitoring.Uebersicht)
                Case 9621 : ShowMonitoringBereich(ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe)
                Case 9623 : ShowMonitoringBereich(ctlFFHMonitoringArten.ePages_FFHMonitoring.Monitoringdaten)
                ' 9626 calls the form's ZeigeFFHUGInKarte, not a method of _FFHMonitoring.
                Case 9626 : ZeigeFFHUGInKarte()

                ' ---- Referenzlistenpflege ----
                Case 10580 : _Referenzpflege.DisplayType = ctlReferenzEditor.eDisplayType.Immer_Aufklappen
                ' The four display types are set directly; their ids, 10580, 10502, 10501 and
                ' 10540, are out of order.
                Case 10502 : _Referenzpflege.DisplayType = ctlReferenzEditor.eDisplayType.SnapToGebiete
                Case 10501 : _Referenzpflege.DisplayType = ctlReferenzEditor.eDisplayType.SnapToListe
                Case 10540 : _Referenzpflege.DisplayType = ctlReferenzEditor.eDisplayType.Nur_Art
                Case 10503 : _Referenzpflege?.ShowSpaltenkonfiguration()
                Case 10508 : _Referenzpflege?.Veroeffentlichen()
                ' Creating missing species is a form method and runs even if the reference editor
                ' is not built.
                Case 10513 : CreateMissingSpecies()
                Case 10514 : _Referenzpflege?.ImportDatabase()
                ' Each search id hands one eKategorie, from all species down to class, to
                ' ArtensucheReferenz.
                Case 10530 : ArtensucheReferenz(eKategorie.Alle)
                Case 10531 : ArtensucheReferenz(eKategorie.Wissenschaftl_Name)
                Case 10532 : ArtensucheReferenz(eKategorie.Deutsch)
                Case 10533 : ArtensucheReferenz(eKategorie.Nummer)
                Case 10534 : ArtensucheReferenz(eKategorie.GruppeOderUeberFamilie)
                Case 10535 : ArtensucheReferenz(eKategorie.Familie)
                Case 10536 : ArtensucheReferenz(eKategorie.Ordnung)
                Case 10537 : ArtensucheReferenz(eKategorie.Klasse)
                ' LoadKonfiguration and SaveKonfiguration take a format string: empty for 10541
                ' and 10542, and "XML" or "Excel" for the others.
                Case 10541 : _Referenzpflege?.LoadKonfiguration("")
                Case 10542 : _Referenzpflege?.SaveKonfiguration("")
                Case 10543 : _Referenzpflege?.UebernehmeAlle()
                Case 10544 : _Referenzpflege?.UebernehmeVerwendete()
                Case 10547 : _Referenzpflege?.LoadKonfiguration("XML")
                Case 10548 : _Referenzpflege?.SaveKonfiguration("XML")
                Case 10549 : _Referenzpflege?.LoadKonfiguration("Excel")
                Case 10550 : _Referenzpflege?.SaveKonfiguration("Excel")
                ' The reload entries 10570 to 10574 cover species data, species details, the
                ' current table and all reference tables.
                Case 10560 : _Referenzpflege?.AddArt()
                Case 10570 : _Referenzpflege?.ReloadArtdaten()
                Case 10571 : _Referenzpflege?.ReloadArtendetails()
                Case 10572 : _Referenzpflege?.ReloadAktuelleTabelle()
                ' 10573 here and 9530 from the import range both run ImportReferenzData(False).
                Case 10573, 9530 : ImportReferenzData(False)
                Case 10574 : _Referenzpflege?.ReloadAlleReferenztabellen()
                Case 10575 : If _Referenzpflege IsNot Nothing Then ShowArtensteckbrief(eBrowserType.BrowserIntern, _Referenzpflege.ID_Art)
                ' 10575 opens the profile in the built-in browser, while 10576 passes CopyURL
                ' instead.
                Case 10576 : If _Referenzpflege IsNot Nothing Then ShowArtensteckbrief(eBrowserType.CopyURL, _Referenzpflege.ID_Art)

                ' ---- Import ----
                Case 9501 : ImportData(eImportTypes.eImportTypeMultiBaseCS)
                ' Each import id passes one eImportTypes member to ImportData. A few ids in the
                ' range call other methods instead, and 9506 to 9510 export templates.
                Case 9502 : ImportData(eImportTypes.eImportTypeMultiBaseCS_Online)
                Case 9529 : ImportData(eImportTypes.eImportTypeMultiBaseCS_list)
                ' 9513 runs the data check with False, whereas 6061 uses True.
                Case 9513 : DoCheckData(False)
                Case 9504 : ImportData(eImportTypes.eImportTypeBilderUndDokumente)
                Case 9531 : ImportData(eImportTypes.eImportTypeKorrekturliste)
                Case 9505 : ImportData(eImportTypes.eImportTypeReferenceListUpdate)
                Case 9506 : ExportData(eExportTypes.Importvorlage_Access_Beobachtungen)
                Case 9508 : ExportData(eExportTypes.Importvorlage_Excel_Beobachtungen)
                Case 9509 : ExportData(eExportTypes.Importvorlage_Excel_Orte)
                Case 9510 : ExportData(eExportTypes.Importvorlage_Excel_BatBase)
                Case 9512 : ImportData(eImportTypes.eImportTypeExcelBatBase)
                Case 9516 : ImportData(eImportTypes.eImportTypeBilder)
                Case 9517 : ImportData(eImportTypes.eImportTypeFischartenkataster)
                Case 9518 : ImportData(eImportTypes.eImportTypeInsectis)
                Case 9519 : ImportData(eImportTypes.eImportTypeMykis)
                Case 9521 : ImportData(eImportTypes.eImportTypeWinArt)
                Case 9522 : ImportData(eImportTypes.eImportTypeNaturgucker)
                Case 9523 : ImportData(eImportTypes.eImportTypeOrnitho)
                Case 9524 : ImportData(eImportTypes.eImportTypeInsektenPortale)
                Case 9526 : ImportData(eImportTypes.eImportTypeFloraMV)
                Case 9527 : ImportData(eImportTypes.eImportTypeFlorWin)
                Case 9528 : ImportData(eImportTypes.eImportTypeXMLOrnitho)
                Case 9532 : ImportData(eImportTypes.eImportTypeXLData)
                ' The ImportData cases differ only in the eImportTypes member they pass; the type
                ' passed decides what ImportData does with the call.
                Case 9533 : ImportData(eImportTypes.eImportTypeMultiBaseCSCloud)
                Case 9534 : ImportData(eImportTypes.eImportTypeWerBeo)
                Case 9535 : ImportData(eImportTypes.eImportTypeXMLFFHMonitoring)
                Case 9536 : ImportData(eImportTypes.eImportTypeBiofliege)
                Case 9537 : ImportData(eImportTypes.eImportTypeDarwinCore)
                Case 9538 : ImportData(eImportTypes.eImportTypeArtenfinder)
                ' 9514 does not import anything; it switches to the ImportBewegungsdaten module.
                Case 9514 : StoreAndSelect_Modul(eModule.ImportBewegungsdaten)
                Case 9539 : ImportTextbausteine()
                Case 9540 : ImportBriefIni()
                ' 9541 to 9544 each set the BirdBase import folder mode directly, one
                ' eTypeBirdBaseStatus per id.
                Case 9541 : _ImportBirdBase.FolderMode = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eTypeBirdBaseStatus.import_Ordner
                Case 9542 : _ImportBirdBase.FolderMode = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eTypeBirdBaseStatus.Aufnahme_In_Ordner
                Case 9543 : _ImportBirdBase.FolderMode = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eTypeBirdBaseStatus.Auswertwerte_In_Ordner
                Case 9544 : _ImportBirdBase.FolderMode = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eTypeBirdBaseStatus.Aufnahme
                Case 9545 : _ImportBirdBase?.CheckSelectedFiles()
                ' Checking and importing the selected files are separate steps on the BirdBase
                ' import control.
                Case 9546 : _ImportBirdBase?.ImportSelectedFiles()
                Case 9547 : _ImportBirdBase?.OpenFolder()

                ' ---- Export ----
                Case 5201 : ExportData(eExportTypes.MultiBaseCS)
                ' Each export id passes one eExportTypes member to ExportData. Some add a second
                ' positional argument or a named one.
                Case 5202 : ExportData(eExportTypes.MultiBaseCS_Online)
                Case 5203 : ExportData(eExportTypes.Excel_Observations)
                Case 5204 : ExportHerausgabeassistent()
                ' 5204 opens the Herausgabe assistant through its own method instead of
                ' ExportData.
                Case 5205 : ExportData(eExportTypes.BilderUndDokumente)
                Case 5206 : ExportData(eExportTypes.Access_Observations)
                Case 5207 : ExportData(eExportTypes.Korrekturliste)
                Case 5208 : ExportData(eExportTypes.Stammdaten_Datei)
                Case 5209 : ExportData(eExportTypes.Stammdaten_Online)
                ' 5210 and 5211 use the same export type and differ only in the named
                ' InsectisExportType.
                Case 5210 : ExportData(eExportTypes.InsectisObservationExcel, InsectisExportType:=NORNERIO.MultiBaseCS.Interfaces.clsEnums.eTypeInsectis.InsectIS)
                Case 5211 : ExportData(eExportTypes.InsectisObservationExcel, InsectisExportType:=NORNERIO.MultiBaseCS.Interfaces.clsEnums.eTypeInsectis.MykIS)
                Case 5212 : ExportData(eExportTypes.Bundeslandvorkommen)
                Case 5214 : ExportData(eExportTypes.FFH_Bewertungsmerkmale_Arten_CSV)
                Case 5215 : ExportData(eExportTypes.FFH_Bewertungsmerkmale_LRT_CSV)
                Case 5216 : ExportData(eExportTypes.FFH_Verbreitungsdaten_Arten_Excel)
                Case 5217 : ExportData(eExportTypes.GeoPackage)
                Case 5218 : ExportData(eExportTypes.FFH_Bewertungsdaten_Arten_Excel)
                Case 5219 : ExportData(eExportTypes.FFH_Bewertungsdaten_LRT_Excel)
                Case 5220 : ExportData(eExportTypes.Shape_Observations)
                Case 5221 : ExportData(eExportTypes.Transponierte_Liste)
                Case 5222 : ExportData(eExportTypes.Raster_Shape)
                Case 5223 : ExportData(eExportTypes.Verbreitungsgebiet)
                Case 5224 : ExportData(eExportTypes.DarwinCore)
                Case 5225 : ExportData(eExportTypes.FFH_PDF_Arten)
                Case 5226 : ExportData(eExportTypes.FFH_PDF_LRT)
                Case 5230 : ExportData(eExportTypes.Shape_BatBase)
                Case 5231 : ExportData(eExportTypes.Mark_BatBase)
                Case 5232 : ExportData(eExportTypes.Auswertungsdatenbank_BatBase)
                Case 5233 : ExportData(eExportTypes.CSV_BatBase)
                ' KML, GML and GPX each have their own eExportTypes member rather than a shared
                ' type with a second argument.
                Case 5240 : ExportData(eExportTypes.KML)
                Case 5241 : ExportData(eExportTypes.GML)
                Case 5242 : ExportData(eExportTypes.GPX)
                ' The XML exports share eExportTypes.XML_Observations and differ in the
                ' eExport_XML_Beobachtungen_Type passed as the second argument.
                Case 5250 : ExportData(eExportTypes.XML_Observations, eExport_XML_Beobachtungen_Type.Standard)
                Case 5254 : ExportData(eExportTypes.XML_Observations, eExport_XML_Beobachtungen_Type.FloraMV)
                Case 5255 : ExportData(eExportTypes.XML_Observations, eExport_XML_Beobachtungen_Type.FlorWin)
                Case 5265 : ExportData(eExportTypes.XML_Observations, eExport_XML_Beobachtungen_Type.HabidesPlus)
                ' The same Alt+A / Alt+L shortcuts reach these exports in KeyDownExt (frmRibbon.Tastatur.vb).
                Case 5253 : ExportData(eExportTypes.Sorter)
                Case 5269 : ExportData(eExportTypes.FTP_Insectis)
                Case 5272 : ExportData(eExportTypes.XML_Observations, eExport_XML_Beobachtungen_Type.FFH_Arten_Bulk)
                Case 5273 : ExportData(eExportTypes.XML_Observations, eExport_XML_Beobachtungen_Type.FFH_LRT_Bulk)
                Case 5275 : ExportData(eExportTypes.FFH_Untersuchungsgebiete_Arten)
                Case 5276 : ExportData(eExportTypes.FFH_Untersuchungsgebiete_LRT)
                Case 5257 : ExportData(eExportTypes.Excel_Insectis_Observations)
                ' The portal exports from 5262 to 5274 each pass one member and no further
                ' argument.
                Case 5262 : ExportData(eExportTypes.Naturgucker)
                Case 5264 : ExportData(eExportTypes.Coleokat)
                Case 5266 : ExportData(eExportTypes.Ornitho)
                Case 5267 : ExportData(eExportTypes.MultiBaseCSCloud)
                Case 5268 : ExportData(eExportTypes.Werbeo)
                Case 5274 : ExportData(eExportTypes.Batlas)
                Case 5259 : ExportData(eExportTypes.CSV_BirdBase)
                ' 5261 leaves out the second argument and passes True as the third.
                Case 5261 : ExportData(eExportTypes.eBirdBase_Stammdaten, , True)
                Case 5270 : ExportTextbausteine()
                Case 5271 : ExportBriefIni()
                ' The reference-list exports each pass one eKategorie to ExportReferenzliste, from
                ' 5291 to 5297.
                Case 5291 : ExportReferenzliste(eKategorie.Amphibien_Reptilien)
                Case 5292 : ExportReferenzliste(eKategorie.Fische)
                Case 5293 : ExportReferenzliste(eKategorie.Saeugetiere)
                Case 5294 : ExportReferenzliste(eKategorie.Voegel)
                Case 5295 : ExportReferenzliste(eKategorie.Wirbellose)
                Case 5296 : ExportReferenzliste(eKategorie.Pflanzen)
                Case 5297 : ExportReferenzliste(eKategorie.Pilze)

                ' Case Else leaves with Exit Sub, so an unmatched id is neither logged nor
                ' followed by RefreshButtons.
                Case Else
                    ' Items with their own handler (maps, row limits, place types, mirrored menus)
                    ' never come here; any other id has no action.
                    Exit Sub
            End Select

        Catch ex As Exception
            ' Any exception a branch raises ends here. The id is appended to the caption, giving
            ' for example "Menu_Clicked 4007", and execution goes on to the log entry and
            ' RefreshButtons below.
            ShowErrorMessage(ex, "Menu_Clicked " & nId)
        End Try

        ' The log entry is written only for clicks that reached a branch and did not leave early,
        ' failed ones included; the id goes in as text.
        _App?.AddApplicationLog(cRegistryName, "Menu_Clicked", "Do: RefreshButtons", CStr(nId))
        ' RefreshButtons runs once per handled click, after the action, so the ribbon reads the
        ' state the action has just changed.
        RefreshButtons()
    End Sub

End Class
