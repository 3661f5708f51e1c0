' Keeps the ribbon's check marks, visibility and enabled states in step with the application's
' current state: the selected navigation page, the active module control, the edition and app
' type, the database system, user rights and the option objects. RefreshButtons reads all of this
' and writes it to the ribbon through _Ribbon's ButtonIsChecked, ButtonIsVisible, ButtonIsEnabled
' and GroupIsVisible, plus a few direct edits on _MainRibbon items. It runs top-down in three
' stages: global and navigation buttons, then a Select Case on the selected page for
' module-specific buttons, then a common tail for back, close and related controls. When several
' lines write the same item, the later write wins, so the order of blocks carries meaning. The
' fields _WappenGesetzt, _Max_Count_Stammdaten and _ReferenzComboUpdating hold state between
' calls, so a redraw happens only on change and combo updates do not echo back into the form.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.UserControls.DevEx
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports NORNERIO.Standard
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Controls.DevEx
Imports NORNERIO.Standard.GIS
Imports NORNERIO.Standard.RessourcenFiles
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors.ButtonPanel
Imports Microsoft.Web.WebView2.WinForms

Partial Public Class frmRibbon
    Inherits RibbonForm

#Region "RibbonButtons aktualisieren"

    ''' <summary>
    ''' Rebuilds the ribbon state from scratch on every call and keeps no per-call state of its own
    ''' apart from the cached fields it updates. Callers can invoke it after any change without a
    ''' diff, because every item it touches is recomputed from current values. Items the current
    ''' path does not touch keep whatever an earlier call set. A few page branches use Return, which
    ''' also skips the common tail at the end of the method.
    ''' </summary>
    Private Sub RefreshButtons()

        ' Both the ribbon wrapper and the application object are read almost everywhere below.
        ' Leaving early when either is missing keeps a call made during start-up or shutdown from
        ' failing on the first access. In that case the ribbon is left exactly as it was.
        If _Ribbon Is Nothing Then Return
        If _App Is Nothing Then Return
        Dim Success As Boolean

        ' Starts as the system-wide state and is replaced only while the reference-list
        ' maintenance page is open with its control present. That lets the crest and the state
        ' buttons show the state being edited there, not the configured one.
        Dim AktuellesBundesland As eBundeslaender
        ' Basisdaten
        If _RibbonStyle < 0 Then _Ribbon.ButtonIsChecked(_RibbonStyle) = True
        ' The reduced-controls setting drives many of the visibility lines below. Button 906 shows
        ' whether it is on, and group 227 is hidden while it is active, so the two always show
        ' opposite states.
        _Ribbon.ButtonIsChecked(906) = Optionen.AppSettings.IsReducedControls
        _Ribbon.GroupIsVisible(227) = Not Optionen.AppSettings.IsReducedControls

        ' Navigation
        AktuellesBundesland = _App.System.Bundesland
        ' The override needs both conditions. If the page is selected but _Referenzpflege is still
        ' Nothing, the system state is kept, so the crest never reads a property from a control
        ' that does not exist.
        If NavBarControlEx.SelectedPage = eModule.Referenzlistenpflege Then
            If _Referenzpflege IsNot Nothing Then
                AktuellesBundesland = _Referenzpflege.ID_Bundesland
            End If
        End If

        ' The crest icon is looked up for the state chosen above. The same enum value always maps
        ' to the same icon, which lets the cache check on the next line compare icon values
        ' directly.
        Dim Wappen As eIcons32 = clsApplication.GetBundeslandIcon32(AktuellesBundesland)
        ' _WappenGesetzt is nullable and holds the icon last set on item 20000. Being Nothing
        ' forces the first assignment. After that, the large image is replaced only when the state
        ' actually changes, which avoids a redraw on every refresh.
        If _WappenGesetzt Is Nothing OrElse Not _WappenGesetzt = Wappen Then

            _Ribbon.ButtonLargeImage(20000, Wappen)
            ' The cache is updated only if item 20000 exists. If the item is not yet present when
            ' the image is set, _WappenGesetzt stays unchanged and the next call tries again,
            ' rather than recording an icon that never reached the ribbon.
            If _Ribbon.GetBarItem(20000) IsNot Nothing Then
                _WappenGesetzt = Wappen
            End If

        End If

        ' Each state button is checked by a plain equality test against AktuellesBundesland. With
        ' one button per enum member listed, at most one of these is checked. A state with no
        ' button in this list leaves them all unchecked. For example, with Sachsen_RBZ only 20017
        ' is checked, not 20003.
        _Ribbon.ButtonIsChecked(20001) = AktuellesBundesland = eBundeslaender.Brandenburg
        _Ribbon.ButtonIsChecked(20002) = AktuellesBundesland = eBundeslaender.MecklenburgVorpommern
        _Ribbon.ButtonIsChecked(20003) = AktuellesBundesland = eBundeslaender.Sachsen
        _Ribbon.ButtonIsChecked(20017) = AktuellesBundesland = eBundeslaender.Sachsen_RBZ
        _Ribbon.ButtonIsChecked(20004) = AktuellesBundesland = eBundeslaender.SachsenAnhalt
        _Ribbon.ButtonIsChecked(20016) = AktuellesBundesland = eBundeslaender.Niedersachsen
        _Ribbon.ButtonIsChecked(20005) = AktuellesBundesland = eBundeslaender.Hamburg
        _Ribbon.ButtonIsChecked(20006) = AktuellesBundesland = eBundeslaender.Baden_Württemberg
        _Ribbon.ButtonIsChecked(20007) = AktuellesBundesland = eBundeslaender.Bayern
        _Ribbon.ButtonIsChecked(20008) = AktuellesBundesland = eBundeslaender.Berlin
        _Ribbon.ButtonIsChecked(20009) = AktuellesBundesland = eBundeslaender.Bremen
        _Ribbon.ButtonIsChecked(20010) = AktuellesBundesland = eBundeslaender.Hessen
        _Ribbon.ButtonIsChecked(20011) = AktuellesBundesland = eBundeslaender.Mecklenburg_Vorpommern
        _Ribbon.ButtonIsChecked(20012) = AktuellesBundesland = eBundeslaender.Nordrhein_Westfalen
        _Ribbon.ButtonIsChecked(20013) = AktuellesBundesland = eBundeslaender.Rheinland_Pfalz
        _Ribbon.ButtonIsChecked(20014) = AktuellesBundesland = eBundeslaender.Saarland
        _Ribbon.ButtonIsChecked(20015) = AktuellesBundesland = eBundeslaender.Thueringen

        ' Button 550 mirrors whether the navigation bar is expanded. The page buttons below mirror
        ' the page selected in the same control.
        _Ribbon.ButtonIsChecked(550) = NavBarControlEx.IstAufgeklappt

        ' The page buttons behave like a radio group: at most one is checked. Pages without a
        ' button in this list, such as Regionen, WebTile, KorrekturElemente and
        ' ImportBirdBase, leave all of them unchecked.
        _Ribbon.ButtonIsChecked(551) = NavBarControlEx.SelectedPage = eModule.Browser
        _Ribbon.ButtonIsChecked(552) = NavBarControlEx.SelectedPage = eModule.Explorer
        _Ribbon.ButtonIsChecked(553) = NavBarControlEx.SelectedPage = eModule.EingabeRapidfeuer
        _Ribbon.ButtonIsChecked(554) = NavBarControlEx.SelectedPage = eModule.OrteUndGebiete
        _Ribbon.ButtonIsChecked(572) = NavBarControlEx.SelectedPage = eModule.RaeumlicheEinheiten
        _Ribbon.ButtonIsChecked(555) = NavBarControlEx.SelectedPage = eModule.Stammdaten
        _Ribbon.ButtonIsChecked(557) = NavBarControlEx.SelectedPage = eModule.Gruppenansicht
        _Ribbon.ButtonIsChecked(558) = NavBarControlEx.SelectedPage = eModule.Datensaetze_Kategorien
        _Ribbon.ButtonIsChecked(559) = NavBarControlEx.SelectedPage = eModule.Karte
        _Ribbon.ButtonIsChecked(560) = NavBarControlEx.SelectedPage = eModule.Auswertungen
        _Ribbon.ButtonIsChecked(561) = NavBarControlEx.SelectedPage = eModule.Etikettendruck
        _Ribbon.ButtonIsChecked(563) = NavBarControlEx.SelectedPage = eModule.Abfragegenerator
        _Ribbon.ButtonIsChecked(564) = NavBarControlEx.SelectedPage = eModule.BatBase
        _Ribbon.ButtonIsChecked(565) = NavBarControlEx.SelectedPage = eModule.BirdBase
        _Ribbon.ButtonIsChecked(566) = NavBarControlEx.SelectedPage = eModule.Erweiterungen
        _Ribbon.ButtonIsChecked(567) = NavBarControlEx.SelectedPage = eModule.MonitoringWolf
        _Ribbon.ButtonIsChecked(577) = NavBarControlEx.SelectedPage = eModule.Fischkataster
        _Ribbon.ButtonIsChecked(568) = NavBarControlEx.SelectedPage = eModule.FFHMonitoring
        _Ribbon.ButtonIsChecked(569) = NavBarControlEx.SelectedPage = eModule.Referenzlistenpflege
        _Ribbon.ButtonIsChecked(574) = NavBarControlEx.SelectedPage = eModule.Verteiler
        _Ribbon.ButtonIsChecked(578) = NavBarControlEx.SelectedPage = eModule.Leerbeginn
        _Ribbon.ButtonIsChecked(556) = NavBarControlEx.SelectedPage = eModule.Kartenexport
        _Ribbon.ButtonIsChecked(575) = NavBarControlEx.SelectedPage = eModule.BilderUndDokumente
        _Ribbon.ButtonIsChecked(573) = NavBarControlEx.SelectedPage = eModule.Korrekturliste
        _Ribbon.ButtonIsChecked(576) = NavBarControlEx.SelectedPage = eModule.Briefe

        ' Relies on the ordering of eAppType: only app types ranked above FrontendOberste show
        ' button 552. The admin exclusion further down can still hide it afterwards, because that
        ' line runs later.
        _Ribbon.ButtonIsVisible(552) = _App.Version.AppType > clsEnums.eAppType.FrontendOberste

        ' Button 389 appears only when the app type is exactly Entwicklung. Several other
        ' developer-only buttons in this method use the same test.
        _Ribbon.ButtonIsVisible(389) = _App.Version.AppType = clsEnums.eAppType.Entwicklung

        'NavBarModule
        If Application.Version.AppEdition = clsEnums.eAppEdition.BirdBase Then
            ' In the BirdBase edition, most module page buttons are hidden and only 574 and 565
            ' are shown. The Else branch sets the same IDs to the opposite values, so switching
            ' edition between calls fully resets this set. Admin exclusions below may hide some of
            ' these again.
            _Ribbon.ButtonIsVisible(555) = False
            _Ribbon.ButtonIsVisible(564) = False
            _Ribbon.ButtonIsVisible(557) = False
            _Ribbon.ButtonIsVisible(566) = False
            _Ribbon.ButtonIsVisible(567) = False
            _Ribbon.ButtonIsVisible(577) = False
            _Ribbon.ButtonIsVisible(576) = False
            _Ribbon.ButtonIsVisible(568) = False
            _Ribbon.ButtonIsVisible(574) = True
            _Ribbon.ButtonIsVisible(561) = False
            _Ribbon.ButtonIsVisible(565) = True
        Else
            ' Outside BirdBase, buttons 561, 567, 577 and 576 depend on the app type rank, and the
            ' others are shown unconditionally. Button 565 is the BirdBase page button, so it is
            ' hidden here.
            _Ribbon.ButtonIsVisible(565) = False
            _Ribbon.ButtonIsVisible(561) = _App.Version.AppType > clsEnums.eAppType.FrontendOberste
            _Ribbon.ButtonIsVisible(567) = _App.Version.AppType > clsEnums.eAppType.FrontendOberste
            _Ribbon.ButtonIsVisible(577) = _App.Version.AppType > clsEnums.eAppType.FrontendOberste
            _Ribbon.ButtonIsVisible(576) = _App.Version.AppType > clsEnums.eAppType.FrontendOberste
            _Ribbon.ButtonIsVisible(574) = False
            _Ribbon.ButtonIsVisible(568) = True
            _Ribbon.ButtonIsVisible(566) = True
            _Ribbon.ButtonIsVisible(555) = True
            _Ribbon.ButtonIsVisible(564) = True
            _Ribbon.ButtonIsVisible(557) = True
        End If

        ' Navigationsfenster
        If _App.Optionen.AdminSettings.ExcludeModul_Referenzlistenpflege Then
            ' When the administrator excludes reference-list maintenance, both 571 and 569 are
            ' hidden no matter what the connection settings say.
            _Ribbon.ButtonIsVisible(571) = False
            _Ribbon.ButtonIsVisible(569) = False
        Else
            ' Both buttons are shown when no separate connection-string database is used, or when
            ' one is used and its reference string is not blank after trimming. Example:
            ' UseConnectionStringDataBase is True and ConnectionStringReferenz is "   ", so Trim
            ' gives "" and both buttons are hidden.
            If Not Application.Optionen.RefListPflege.UseConnectionStringDataBase OrElse
                    Not Application.Optionen.RefListPflege.ConnectionStringReferenz.Trim = "" Then
                _Ribbon.ButtonIsVisible(571) = True
                _Ribbon.ButtonIsVisible(569) = True
            Else
                _Ribbon.ButtonIsVisible(571) = False
                _Ribbon.ButtonIsVisible(569) = False
            End If
        End If

        ' These exclusions only ever set False and run after the edition blocks above. So an
        ' excluded module stays hidden even when the edition or app type would show it. Removing
        ' an exclusion takes effect on the next call, because the edition block sets the value
        ' again first.
        If _App.Optionen.AdminSettings.ExcludeModul_BatBase Then _Ribbon.ButtonIsVisible(564) = False ' BatBase
        If _App.Optionen.AdminSettings.ExcludeModul_BilderUndDokumente Then _Ribbon.ButtonIsVisible(575) = False ' Bilder und Dokumente
        If _App.Optionen.AdminSettings.ExcludeModul_Erweiterungen Then _Ribbon.ButtonIsVisible(566) = False ' Zusatzmodule
        If _App.Optionen.AdminSettings.ExcludeModul_Etikettendruck Then _Ribbon.ButtonIsVisible(561) = False ' Etikettendruck
        If _App.Optionen.AdminSettings.ExcludeModul_Explorer Then _Ribbon.ButtonIsVisible(552) = False ' Explorer
        If _App.Optionen.AdminSettings.ExcludeModul_FFHMonitoring Then _Ribbon.ButtonIsVisible(568) = False ' FFH-Monitoring
        If _App.Optionen.AdminSettings.ExcludeModul_Fischkataster Then _Ribbon.ButtonIsVisible(577) = False ' Datenerfassung/Fischkataster
        If _App.Optionen.AdminSettings.ExcludeModul_Karte Then _Ribbon.ButtonIsVisible(559) = False ' Kartendarstellung
        If _App.Optionen.AdminSettings.ExcludeModul_Kartenexport Then _Ribbon.ButtonIsVisible(556) = False ' Datenexport/Kartenexport
        If _App.Optionen.AdminSettings.ExcludeModul_Korrekturliste Then _Ribbon.ButtonIsVisible(573) = False ' Korrekturliste
        If _App.Optionen.AdminSettings.ExcludeModul_MonitoringWolf Then _Ribbon.ButtonIsVisible(567) = False ' MonitoringWolf
        If _App.Optionen.AdminSettings.ExcludeModul_RaeumlicheEinheiten Then _Ribbon.ButtonIsVisible(572) = False ' Räumliche Einheiten

        ' Neue Daten
        _Ribbon.ButtonIsVisible(9529) = Application.Version.AppType = clsEnums.eAppType.Entwicklung ' LeerBeginn
        ' These new-data buttons simply hide in reduced-controls mode. Button 9529 above instead
        ' depends only on the app type being Entwicklung.
        _Ribbon.ButtonIsVisible(9513) = Not Optionen.AppSettings.IsReducedControls ' Korrekturelement
        _Ribbon.ButtonIsVisible(9530) = Not Optionen.AppSettings.IsReducedControls ' Ort
        ' Button 9531 needs both normal controls and the correction-list module not being excluded
        ' by the administrator. Either condition alone hides it.
        _Ribbon.ButtonIsVisible(9531) = Not Optionen.AppSettings.IsReducedControls AndAlso Not Optionen.AdminSettings.ExcludeModul_Korrekturliste ' Beobachtung
        _Ribbon.ButtonIsVisible(9505) = Not Optionen.AppSettings.IsReducedControls ' Zusatzdaten
        _Ribbon.ButtonIsVisible(9504) = Not Optionen.AppSettings.IsReducedControls AndAlso Not Optionen.AdminSettings.ExcludeModul_BilderUndDokumente ' Bilder
        ' Both buttons require the user right to edit BatBase places and the BatBase add-in
        ' setting. Reduced-controls mode does not affect them.
        _Ribbon.ButtonIsVisible(9510) = _App.UserRights.AllowEditBatBaseOrte AndAlso _App.Optionen.AddInSettings.IsShowModul_BatBase ' Beringung
        _Ribbon.ButtonIsVisible(9512) = _App.UserRights.AllowEditBatBaseOrte AndAlso _App.Optionen.AddInSettings.IsShowModul_BatBase ' Flugstrecke
        Select Case Application.Version.AppEdition
            ' Group 212 is always hidden in the BirdBase edition. In every other edition it
            ' follows the reduced-controls setting.
            Case clsEnums.eAppEdition.BirdBase
                ' alle Reiter deaktivieren, bis auf StammDaten
                _Ribbon.GroupIsVisible(212) = False ' Register AppStart
            Case Else
                _Ribbon.GroupIsVisible(212) = Not Optionen.AppSettings.IsReducedControls ' Register AppStart
        End Select

        ' Group 213 is written only for the BirdBase edition. In other editions this method leaves
        ' its visibility at whatever it was before.
        Select Case Application.Version.AppEdition
            Case clsEnums.eAppEdition.BirdBase
                ' alle Reiter deaktivieren, bis auf StammDaten
                _Ribbon.GroupIsVisible(213) = False ' Register AppErweitert
        End Select

        _Ribbon.ButtonIsVisible(9561) = Not Optionen.AppSettings.IsReducedControls ' Beobachtung
        ' The EditBase200 app type always hides 9562, even with full controls. Every other type
        ' follows the reduced-controls setting.
        Select Case _App.Version.AppType
            Case clsEnums.eAppType.EditBase200
                _Ribbon.ButtonIsVisible(9562) = False ' Sammeldaten für Unterauswertungen
            Case Else
                _Ribbon.ButtonIsVisible(9562) = Not Optionen.AppSettings.IsReducedControls ' Sammeldaten für Unterauswertungen
        End Select

        ' The Success flag is reset before each use so an earlier value cannot leak in. Button
        ' 9514 shows only when all three hold: BirdBase edition, Entwicklung app type, and the
        ' right to edit BirdBase places. Every other edition leaves Success False.
        Success = False
        Select Case _App.Version.AppEdition
            Case clsEnums.eAppEdition.BirdBase
                If _App.Version.AppType = clsEnums.eAppType.Entwicklung AndAlso _App.UserRights.AllowEditBirdBaseOrte Then Success = True
        End Select
        _Ribbon.ButtonIsVisible(9514) = Success ' Ort
        _Ribbon.ButtonIsVisible(5206) = Not Optionen.AppSettings.IsReducedControls ' Beobachtung

        ' Buttons 5204 to 5207 are hidden in the BirdBase edition and in reduced-controls mode.
        ' 5205 and 5207 are also tied to the administrator exclusion of pictures/documents and of
        ' the correction list respectively.
        _Ribbon.ButtonIsVisible(5204) = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase AndAlso
            Not Optionen.AppSettings.IsReducedControls ' Sammeldaten für Unterauswertungen
        _Ribbon.ButtonIsVisible(5205) = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase AndAlso
            Not Optionen.AppSettings.IsReducedControls AndAlso Not Optionen.AdminSettings.ExcludeModul_BilderUndDokumente ' Bilder
        _Ribbon.ButtonIsVisible(5207) = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase AndAlso
            Not Optionen.AppSettings.IsReducedControls AndAlso Not Optionen.AdminSettings.ExcludeModul_Korrekturliste ' Korrekturelement

        _Ribbon.ButtonIsVisible(5221) = Not Optionen.AppSettings.IsReducedControls ' Beobachtung
        _Ribbon.ButtonIsVisible(5222) = Not Optionen.AppSettings.IsReducedControls ' Neue Gebiete
        _Ribbon.ButtonIsVisible(5223) = Not Optionen.AppSettings.IsReducedControls ' Neue Gebiete/Ort
        ' All five conditions must hold for group 183: not BirdBase, full controls, the BatBase
        ' place-editing right, the BatBase add-in switched on, and BatBase not excluded. Any one
        ' failing hides the group.
        _Ribbon.GroupIsVisible(183) =
            Not Application.Version.AppEdition = clsEnums.eAppEdition.BirdBase AndAlso
            Not Optionen.AppSettings.IsReducedControls AndAlso
            _App.UserRights.AllowEditBatBaseOrte AndAlso
            Optionen.AddInSettings.IsShowModul_BatBase AndAlso
            Not Optionen.AdminSettings.ExcludeModul_BatBase

        ' One combined flag drives the three buttons below, so they are always shown or hidden
        ' together.
        Success = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase AndAlso
            Not Optionen.AppSettings.IsReducedControls
        _Ribbon.ButtonIsVisible(5240) = Success ' Sammeldaten für Unterauswertungen
        _Ribbon.ButtonIsVisible(5241) = Success ' Bilder
        _Ribbon.ButtonIsVisible(5242) = Success ' Korrekturelement

        _Ribbon.ButtonIsVisible(5282) = Not Optionen.AppSettings.IsReducedControls ' Beobachtung einfügen
        ' In BirdBase, 5281 is always hidden. In other editions, the EditBase200 app type also
        ' hides it, and only the remaining types follow the reduced-controls setting.
        Select Case _App.Version.AppEdition
            Case clsEnums.eAppEdition.BirdBase
                _Ribbon.ButtonIsVisible(5281) = False ' Ort einfügen
            Case Else
                Select Case _App.Version.AppType
                    Case clsEnums.eAppType.EditBase200
                        _Ribbon.ButtonIsVisible(5281) = False ' Ort einfügen
                    Case Else
                        _Ribbon.ButtonIsVisible(5281) = Not Optionen.AppSettings.IsReducedControls ' Ort einfügen
                End Select
        End Select

        ' The same three-part test as for 9514 is rebuilt here. Success is reset to False first,
        ' so 5259 shows only in BirdBase with Entwicklung and the BirdBase place-editing right.
        Success = False
        Select Case _App.Version.AppEdition
            Case clsEnums.eAppEdition.BirdBase
                If _App.Version.AppType = clsEnums.eAppType.Entwicklung AndAlso _App.UserRights.AllowEditBirdBaseOrte Then Success = True
        End Select
        _Ribbon.ButtonIsVisible(5259) = Success ' Beringung

        ' The test is repeated once more for 5261, with the same result as for 5259. The two can
        ' never differ within one call.
        Success = False
        Select Case _App.Version.AppEdition
            Case clsEnums.eAppEdition.BirdBase
                If _App.Version.AppType = clsEnums.eAppType.Entwicklung AndAlso _App.UserRights.AllowEditBirdBaseOrte Then Success = True
        End Select
        _Ribbon.ButtonIsVisible(5261) = Success ' Flugstrecke

        ' Combines the administrator exclusion with the connection-string rule used for buttons
        ' 571 and 569 above. So 5284 is visible exactly when those two navigation buttons are.
        Success = Not _App.Optionen.AdminSettings.ExcludeModul_Referenzlistenpflege AndAlso
            (Not Application.Optionen.RefListPflege.UseConnectionStringDataBase OrElse
            Not Application.Optionen.RefListPflege.ConnectionStringReferenz.Trim = "")
        _Ribbon.ButtonIsVisible(5284) = Success ' Art = RefTreffer;Object=Table

        _Ribbon.ButtonIsVisible(388) = Not Optionen.AppSettings.IsReducedControls ' Cut

        'Edit
        _Ribbon.ButtonIsVisible(384) = Not Optionen.AppSettings.IsReducedControls ' Save
        _Ribbon.ButtonIsVisible(385) = Not Optionen.AppSettings.IsReducedControls ' Undo
        _Ribbon.ButtonIsVisible(386) = Not Optionen.AppSettings.IsReducedControls ' Redo

        ' Button 506 is shown for Firebird, SQLite and MariaDB and hidden for every other database
        ' system. Firebird and SQLite share a case; MariaDB has its own case with the same result.
        Select Case _App.Database.DBMS
            Case eDBMS.Firebird, eDBMS.SQLite
                _Ribbon.ButtonIsVisible(506) = True ' Backup-Button
            Case eDBMS.MariaDB
                _Ribbon.ButtonIsVisible(506) = True
            Case Else
                _Ribbon.ButtonIsVisible(506) = False
        End Select
        ' Button 508 is the only one in this group bound to a single database system: it is
        ' visible only for SQLite.
        _Ribbon.ButtonIsVisible(508) = _App.Database.DBMS = eDBMS.SQLite
        ' The three buttons share one formula: visible for MariaDB, and for any system other than
        ' SQLite, Firebird, ODBC and PostgreSQL. Example: PostgreSQL makes the inner Or True, Not
        ' gives False, and the last term is False too, so the buttons are hidden. For MariaDB the
        ' last term alone makes them visible.
        _Ribbon.ButtonIsVisible(503) = (Not (_App.Database.DBMS = eDBMS.SQLite Or
            _App.Database.DBMS = eDBMS.Firebird Or _App.Database.DBMS = eDBMS.ODBC Or
            _App.Database.DBMS = eDBMS.PostgreSQL)) Or _App.Database.DBMS = eDBMS.MariaDB
        _Ribbon.ButtonIsVisible(501) = (Not (_App.Database.DBMS = eDBMS.SQLite Or
            _App.Database.DBMS = eDBMS.Firebird Or _App.Database.DBMS = eDBMS.ODBC Or
            _App.Database.DBMS = eDBMS.PostgreSQL)) Or _App.Database.DBMS = eDBMS.MariaDB
        _Ribbon.ButtonIsVisible(502) = (Not (_App.Database.DBMS = eDBMS.SQLite Or
            _App.Database.DBMS = eDBMS.Firebird Or _App.Database.DBMS = eDBMS.ODBC Or
            _App.Database.DBMS = eDBMS.PostgreSQL)) Or _App.Database.DBMS = eDBMS.MariaDB

        'Anzeige Token #ArtToken

        _Ribbon.ButtonIsChecked(30301) = Optionen.Options.ArtDisplayModus = clsEnums.eArtDisplayModus.ArtenlisteDeutschLatein
        ' Each display-mode button is checked when the stored option equals its mode. Visibility
        ' is set separately by edition. So a mode can be checked on a hidden button, for example
        ' ArtenlisteLatein while running as BirdBase.
        _Ribbon.ButtonIsVisible(30301) = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase

        _Ribbon.ButtonIsChecked(30302) = Optionen.Options.ArtDisplayModus = clsEnums.eArtDisplayModus.ArtenlisteIndzierung
        _Ribbon.ButtonIsVisible(30302) = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase

        _Ribbon.ButtonIsChecked(30303) = Optionen.Options.ArtDisplayModus = clsEnums.eArtDisplayModus.ArtenlisteNummer
        _Ribbon.ButtonIsVisible(30303) = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase

        _Ribbon.ButtonIsChecked(30304) = Optionen.Options.ArtDisplayModus = clsEnums.eArtDisplayModus.ArtenlisteLatein
        _Ribbon.ButtonIsVisible(30304) = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase

        _Ribbon.ButtonIsChecked(30305) = Optionen.Options.ArtDisplayModus = clsEnums.eArtDisplayModus.ArtenlisteDeutsch
        _Ribbon.ButtonIsVisible(30305) = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase

        ' These last two modes are the reverse of the five above: they are visible only in the
        ' BirdBase edition. Across all seven buttons, at most one is checked, because each
        ' compares the same option against a different enum value.
        _Ribbon.ButtonIsChecked(30307) = Optionen.Options.ArtDisplayModus = clsEnums.eArtDisplayModus.ArtenlisteDeutschLateinNummer
        _Ribbon.ButtonIsVisible(30307) = _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase

        _Ribbon.ButtonIsChecked(30306) = Optionen.Options.ArtDisplayModus = clsEnums.eArtDisplayModus.Artenliste
        _Ribbon.ButtonIsVisible(30306) = _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase

        ' The field-preservation toggles only mirror Optionen.NewDataPreserveFields. This method
        ' reads the options but never writes them, so the click handlers must update the options
        ' and then refresh for the checks to change.
        _Ribbon.ButtonIsChecked(30800) = Optionen.NewDataPreserveFields.IsPreserveBeobachter
        _Ribbon.ButtonIsChecked(30801) = Optionen.NewDataPreserveFields.IsPreserveBestimmer
        _Ribbon.ButtonIsChecked(30802) = Optionen.NewDataPreserveFields.IsPreserveDatum
        _Ribbon.ButtonIsChecked(30804) = Optionen.NewDataPreserveFields.IsPreserveWeitereBeobachter
        _Ribbon.ButtonIsChecked(30805) = Optionen.NewDataPreserveFields.IsPreserveSammlung
        _Ribbon.ButtonIsChecked(30806) = Optionen.NewDataPreserveFields.IsPreserveQuelle
        _Ribbon.ButtonIsChecked(30807) = Optionen.NewDataPreserveFields.IsPreserveHerkunft
        _Ribbon.ButtonIsChecked(30803) = Optionen.NewDataPreserveFields.IsPreserveOrtsdaten

        _Ribbon.ButtonIsChecked(30819) = Optionen.NewDataPreserveFields.IsPreserveOrtsbezeichnung
        _Ribbon.ButtonIsChecked(30820) = Optionen.NewDataPreserveFields.IsPreserveRegion
        _Ribbon.ButtonIsChecked(30821) = Optionen.NewDataPreserveFields.IsPreserveBiotop

        _Ribbon.ButtonIsChecked(30808) = Optionen.NewDataPreserveFields.IsPreserveArt
        _Ribbon.ButtonIsChecked(30809) = Optionen.NewDataPreserveFields.IsPreserveNachweistyp
        _Ribbon.ButtonIsChecked(30810) = Optionen.NewDataPreserveFields.IsPreserveVerhalten
        _Ribbon.ButtonIsChecked(30811) = Optionen.NewDataPreserveFields.IsPreserveReproduktion

        _Ribbon.ButtonIsChecked(30822) = Optionen.NewDataPreserveFields.IsPreserveQuartiertyp
        _Ribbon.ButtonIsChecked(30815) = Optionen.NewDataPreserveFields.IsPreserveSubstrat
        _Ribbon.ButtonIsChecked(30816) = Optionen.NewDataPreserveFields.IsPreserveSubstratzustand
        _Ribbon.ButtonIsChecked(30817) = Optionen.NewDataPreserveFields.IsPreserveTraegerbaum
        _Ribbon.ButtonIsChecked(30818) = Optionen.NewDataPreserveFields.IsPreserveDeckungsgrad

        _Ribbon.ButtonIsChecked(30812) = Optionen.NewDataPreserveFields.IsPreserveAnzahl
        _Ribbon.ButtonIsChecked(30813) = Optionen.NewDataPreserveFields.IsPreserveEinheit
        _Ribbon.ButtonIsChecked(30814) = Optionen.NewDataPreserveFields.IsPreserveBemerkung


        '*********************************************************************************************
        'Spezifische Button anpassen
        '*********************************************************************************************

        Select Case NavBarControlEx.SelectedPage
            ' CoreWebView2 is Nothing until the WebView2 control has finished initialising. While
            ' either object is missing, buttons 1022 and 1023 keep their earlier enabled state
            ' instead of being changed.
            Case eModule.Browser
                ' Browser
                If _Browser IsNot Nothing AndAlso _Browser.CoreWebView2 IsNot Nothing Then
                    _Ribbon.ButtonIsEnabled(1022) = _Browser.CoreWebView2.CanGoBack
                    _Ribbon.ButtonIsEnabled(1023) = _Browser.CoreWebView2.CanGoForward
                End If

            ' Back, forward and up are enabled from the explorer's own history state. The four
            ' view buttons are checked by comparing one Ansicht value, so at most one of them is
            ' checked.
            Case eModule.Explorer
                ' Explorer
                If _Explorer IsNot Nothing Then
                    _Ribbon.ButtonIsEnabled(3503) = _Explorer.KannZurueck
                    _Ribbon.ButtonIsEnabled(3504) = _Explorer.KannVor
                    _Ribbon.ButtonIsEnabled(3505) = _Explorer.KannHoch
                    _Ribbon.ButtonIsChecked(3510) = _Explorer.Ansicht = DateiExplorer.eDateiAnsicht.ctlSymbolAnsicht
                    _Ribbon.ButtonIsChecked(3511) = _Explorer.Ansicht = DateiExplorer.eDateiAnsicht.ctlListenAnsicht
                    _Ribbon.ButtonIsChecked(3512) = _Explorer.Ansicht = DateiExplorer.eDateiAnsicht.ctlDetailsAnsicht
                    _Ribbon.ButtonIsChecked(3513) = _Explorer.Ansicht = DateiExplorer.eDateiAnsicht.ctlVorschauAnsicht

                End If

            ' The enabled and checked states here need the input control. The visibility lines
            ' after this If run even when _Eingabe is Nothing, because they depend only on the
            ' options.
            Case eModule.EingabeRapidfeuer
                ' Eingabe
                If _Eingabe IsNot Nothing Then
                    _Ribbon.ButtonIsEnabled(2204) = True ' Speichern
                    _Ribbon.ButtonIsChecked(2209) = _Eingabe.IsShowZusatzfelder ' Zusatzdaten
                    _Ribbon.ButtonIsEnabled(2211) = True ' bookmark_delete
                    _Ribbon.ButtonIsChecked(2211) = _Eingabe.BookmarkHasBookmark
                    ' All three bookmark navigation buttons share the same test, so they become
                    ' available as soon as at least one bookmark exists, and are disabled when the
                    ' count is 0.
                    _Ribbon.ButtonIsEnabled(2212) = _Eingabe.BookmarkCountBookmarks > 0 ' bookmark_goto_first
                    _Ribbon.ButtonIsEnabled(2213) = _Eingabe.BookmarkCountBookmarks > 0 ' bookmark_goto_last
                    _Ribbon.ButtonIsEnabled(2214) = _Eingabe.BookmarkCountBookmarks > 0 ' bookmark_goto_next
                    _Ribbon.ButtonIsEnabled(2201) = True
                    _Ribbon.ButtonIsEnabled(2202) = True ' Neue Daten
                    _Ribbon.ButtonIsChecked(2226) = _Eingabe.IsWriteProtected ' enable_write
                    ' Group 113 is shown only while the current observation is new, so its buttons
                    ' are offered only before the record has been stored.
                    _Ribbon.GroupIsVisible(113) = _Eingabe.Beobachtung_IsNew ' Neue Fundpunktdaten
                    _Ribbon.ButtonIsEnabled(2227) = _Eingabe.CanEditBeobachtung ' edit
                    _Ribbon.ButtonIsEnabled(2205) = _Eingabe.CanDeleteBeobachtung ' delete
                    _Ribbon.ButtonIsEnabled(2203) = _Eingabe.CanCopy 'copy
                    _Ribbon.GroupIsVisible(118) = True

                    ' The form title includes the control's header text in brackets only when it
                    ' is not blank after trimming. Example: " Nr. 5 " becomes "Eingabe ( Nr. 5 )"
                    ' because the untrimmed text is used in the title, while an all-blank header
                    ' gives "Eingabe".
                    If _Eingabe.HeaderText.Trim <> "" Then
                        HeaderText = "Eingabe (" & _Eingabe.HeaderText & ")"
                    Else
                        HeaderText = "Eingabe"
                    End If
                End If

                ' These visibility rules depend only on reduced-controls mode and run even without
                ' an input control. The 2226 block below is the one exception: it overrides that
                ' mode while the record is write-protected.
                _Ribbon.ButtonIsVisible(2207) = Not Optionen.AppSettings.IsReducedControls ' copy_and_new
                _Ribbon.ButtonIsVisible(2208) = Not Optionen.AppSettings.IsReducedControls ' copy_and_edit

                _Ribbon.ButtonIsVisible(2210) = Not Optionen.AppSettings.IsReducedControls ' deselect_all

                _Ribbon.GroupIsVisible(116) = Not Optionen.AppSettings.IsReducedControls ' Arbeitsmodus

                If _Eingabe IsNot Nothing AndAlso _Eingabe.IsWriteProtected Then
                    _Ribbon.ButtonIsVisible(2226) = True  ' enable_write, immer zeigen, damit sichtbar wird, warum nicht editiert werden kann
                Else
                    _Ribbon.ButtonIsVisible(2226) = Not Optionen.AppSettings.IsReducedControls  ' enable_write
                End If

                _Ribbon.ButtonIsVisible(2227) = Not Optionen.AppSettings.IsReducedControls ' edit

                _Ribbon.ButtonIsVisible(2204) = Not Optionen.AppSettings.IsReducedControls ' save
                _Ribbon.ButtonIsVisible(2206) = Not Optionen.AppSettings.IsReducedControls ' save_and_new

                _Ribbon.ButtonIsVisible(2205) = Not Optionen.AppSettings.IsReducedControls ' delete


                ' Eingabebereich
                If _Eingabe IsNot Nothing Then
                    ' Each panel button mirrors the matching IsShow property of the input control.
                    ' 30409 is visible only in the Entwicklung app type. 30403 and 30404 follow
                    ' the administrator exclusions for pictures/documents and for the correction
                    ' list.
                    _Ribbon.ButtonIsChecked(30402) = _Eingabe.IsShowAdditionalFields ' AdditionalFields
                    _Ribbon.ButtonIsChecked(30401) = _Eingabe.IsShowDetails ' Details
                    _Ribbon.ButtonIsChecked(30406) = _Eingabe.IsShowGeographischeElemente ' GeografischeElemente
                    _Ribbon.ButtonIsChecked(30405) = _Eingabe.IsShowMap ' Map
                    _Ribbon.ButtonIsChecked(30407) = _Eingabe.IsShowInfoArt ' IsShowInfoArt
                    _Ribbon.ButtonIsChecked(30408) = _Eingabe.IsShowInfoBeobachtung ' IsShowInfoBeobachtung
                    _Ribbon.ButtonIsChecked(30409) = _Eingabe.IsShowInfoWetter ' IsShowInfoWetter
                    _Ribbon.ButtonIsVisible(30409) = _App.Version.AppType = clsEnums.eAppType.Entwicklung ' IsShowInfoWetter
                    _Ribbon.ButtonIsChecked(30403) = _Eingabe.IsShowFiles ' Files
                    _Ribbon.ButtonIsVisible(30403) = Not _App.Optionen.AdminSettings.ExcludeModul_BilderUndDokumente ' Bilder und Dokumente
                    _Ribbon.ButtonIsChecked(30404) = _Eingabe.IsShowKorrekturElemente ' KorrekturElemente
                    _Ribbon.ButtonIsVisible(30404) = Not _App.Optionen.AdminSettings.ExcludeModul_Korrekturliste ' Korrekturliste
                End If

                ' View Kontrollelemente #ViewControlsOnEditForm #ScreenSettingsEinsteigerModus
                _Ribbon.ButtonIsChecked(30011) = Optionen.ViewControlSettings.IsBestimmer
                _Ribbon.ButtonIsChecked(30018) = Optionen.ViewControlSettings.IsWeitereBeobachter
                _Ribbon.ButtonIsChecked(30019) = Optionen.ViewControlSettings.IsDatumsgenauigkeit
                _Ribbon.ButtonIsChecked(30012) = Optionen.ViewControlSettings.IsSammlung
                _Ribbon.ButtonIsChecked(30013) = Optionen.ViewControlSettings.IsQuelle
                _Ribbon.ButtonIsChecked(30014) = Optionen.ViewControlSettings.IsHerkunft
                _Ribbon.ButtonIsChecked(30015) = Optionen.ViewControlSettings.IsSynchronisation
                _Ribbon.ButtonIsChecked(30016) = Optionen.ViewControlSettings.IsHerausgabe
                _Ribbon.ButtonIsChecked(30017) = Optionen.ViewControlSettings.IsVerwendung
                _Ribbon.ButtonIsChecked(30020) = Optionen.ViewControlSettings.IsLiteratur

                _Ribbon.ButtonIsChecked(30026) = Optionen.ViewControlSettings.IsAllochthonie
                _Ribbon.ButtonIsChecked(30029) = Optionen.ViewControlSettings.IsAnzahlBluehend
                _Ribbon.ButtonIsChecked(30028) = Optionen.ViewControlSettings.IsAnzahlMaennlichWeiblich
                _Ribbon.ButtonIsChecked(30030) = Optionen.ViewControlSettings.IsAnzahlDetails
                _Ribbon.ButtonIsChecked(30027) = Optionen.ViewControlSettings.IsEinheit
                _Ribbon.ButtonIsChecked(30031) = Optionen.ViewControlSettings.IsNachweissicherheit
                _Ribbon.ButtonIsChecked(30032) = Optionen.ViewControlSettings.IsAlter
                _Ribbon.ButtonIsChecked(30025) = Optionen.ViewControlSettings.IsQualitaet
                _Ribbon.ButtonIsChecked(30023) = Optionen.ViewControlSettings.IsBiotop
                _Ribbon.ButtonIsChecked(30022) = Optionen.ViewControlSettings.IsHoehe
                _Ribbon.ButtonIsChecked(30021) = Optionen.ViewControlSettings.IsRegion
                _Ribbon.ButtonIsChecked(30024) = Optionen.ViewControlSettings.IsShapeInformationen

                ' Zusätzliche Ansicht #ScreenSettingsEinsteigerModus
                _Ribbon.ButtonIsChecked(30047) = Optionen.ViewControlSettings.IsSynonymeNummer
                _Ribbon.ButtonIsChecked(30048) = Optionen.ViewControlSettings.IsKoordinaten


            ' OrteUndGebiete is Nothing returns from the whole method, not just from this case.
            ' The common tail after the Select, with the back and close buttons and the last two
            ' calls, is then skipped for this refresh.
            Case eModule.OrteUndGebiete
                ' OrteUndGebiete
                ' Editieren
                If _OrteUndGebiete Is Nothing Then Return
                ' Groups 124 and 122 and buttons 4016 and 4017 are shown only while a single place
                ' is being edited. In the multi-place display they are hidden together.
                _Ribbon.GroupIsVisible(124) = _OrteUndGebiete.DisplayType = eOrteDisplayType.LerneEinzelnenOrt
                _Ribbon.GroupIsVisible(122) = _OrteUndGebiete.DisplayType = eOrteDisplayType.LerneEinzelnenOrt

                _Ribbon.ButtonIsVisible(4016) = _OrteUndGebiete.DisplayType = eOrteDisplayType.LerneEinzelnenOrt ' LokaleKarteAnzeigen
                _Ribbon.ButtonIsVisible(4017) = _OrteUndGebiete.DisplayType = eOrteDisplayType.LerneEinzelnenOrt ' LokaleKarteAusblenden

                ' Filter
                ' Bei dieser Sortierung ändert sich die Reihenfolge nicht, wenn die Buttons ausgeblendet werden.
                _Ribbon.ButtonIsEnabled(4005) = _OrteUndGebiete.DisplayType = eOrteDisplayType.LernenMehrereOrte


                ' Reset-filter and reset-filter-bar are enabled only when there is something to
                ' reset: an active filter, or values in the filter bar.
                _Ribbon.ButtonIsEnabled(4007) = _OrteUndGebiete.HasFilter ' resetFilter
                _Ribbon.ButtonIsEnabled(4014) = _OrteUndGebiete.HasFilterBarFilters ' ResetFilterBar
                _Ribbon.ButtonIsEnabled(4001) = _OrteUndGebiete.DisplayType = eOrteDisplayType.LernenMehrereOrte ' Neuer Ort

                ' The helper result is stored once and reused for both buttons. The Biber district
                ' map also needs the control to report that it can show one.
                Dim OrtGewaehlt = OrteEinzelnerOrtGewaehlt()
                _Ribbon.ButtonIsEnabled(4004) = OrtGewaehlt ' DeleteOrt
                _Ribbon.ButtonIsEnabled(4018) = OrtGewaehlt AndAlso _OrteUndGebiete.CanShowBiberrevierkarte ' ZeigeBiberrevierkarte

                ' The move-up and move-down rule differs by display type. A non-blank selected
                ' place GUID is always required. Single-place display needs exactly one selected
                ' list row, while multi-place display accepts zero or one. Example: GUID set and 0
                ' rows selected enables the buttons only in multi-place display. And evaluates
                ' both operands.
                Select Case _OrteUndGebiete.DisplayType
                    Case eOrteDisplayType.LerneEinzelnenOrt
                        _Ribbon.ButtonIsEnabled(4002) =
                            (Not _OrteUndGebiete.GUID_SelectedOrt.Trim = "") And
                            _OrteUndGebiete.List_NumSelected = 1 ' Nach oben verschieben
                        _Ribbon.ButtonIsEnabled(4003) =
                            (Not _OrteUndGebiete.GUID_SelectedOrt.Trim = "") And
                            _OrteUndGebiete.List_NumSelected = 1 ' Nach unten verschieben

                        _Ribbon.ButtonIsChecked(4010) = True ' Ortsansicht
                        _Ribbon.ButtonIsChecked(4011) = False ' LokaleKarte

                        _Ribbon.ButtonIsEnabled(4019) = False ' Ordner oben zeigen

                        _Ribbon.ButtonIsVisible(4013) = Not Optionen.AppSettings.IsReducedControls ' showFilterBar
                        _Ribbon.ButtonIsVisible(4014) = Not Optionen.AppSettings.IsReducedControls ' resetFilterbar
                        _Ribbon.ButtonIsVisible(4015) = Not Optionen.AppSettings.IsReducedControls ' zeige SQL-Filter

                        _Ribbon.GroupIsVisible(125) = Not Optionen.AppSettings.IsReducedControls ' Ganze Gruppe

                    Case eOrteDisplayType.LernenMehrereOrte
                        ' In multi-place display 4011 is checked and 4010 unchecked, the reverse
                        ' of the single-place case, so the two view buttons always show opposite
                        ' states. Group 125 is always hidden here.
                        _Ribbon.ButtonIsEnabled(4002) =
                            (Not _OrteUndGebiete.GUID_SelectedOrt.Trim = "") And
                            _OrteUndGebiete.List_NumSelected <= 1 ' Nach oben verschieben
                        _Ribbon.ButtonIsEnabled(4003) =
                            (Not _OrteUndGebiete.GUID_SelectedOrt.Trim = "") And
                            _OrteUndGebiete.List_NumSelected <= 1 ' Nach unten verschieben

                        _Ribbon.ButtonIsChecked(4011) = True ' LokaleKarte
                        _Ribbon.ButtonIsChecked(4010) = False ' Ortsansicht

                        _Ribbon.ButtonIsEnabled(4019) = True ' Ordner oben zeigen

                        _Ribbon.GroupIsVisible(125) = False ' Ganze Gruppe
                End Select

                ' The 4019 enabled state comes from the display type above, but its check always
                ' mirrors the control's tree setting, whatever the display type.
                _Ribbon.ButtonIsChecked(4006) = _OrteUndGebiete.IsShowZusatzfelder ' setEntwurf
                _Ribbon.ButtonIsChecked(4019) = _OrteUndGebiete.Tree_IsListShowFoldersTop ' Ordner oben zeigen
                _Ribbon.ButtonIsChecked(4013) = _OrteUndGebiete.IsShowFilterBar ' showFilterBar
                _Ribbon.ButtonIsChecked(4015) = _OrteUndGebiete.IsShowSQLFilter ' zeige SQL-Filter

                _Ribbon.ButtonIsChecked(30902) = _OrteUndGebiete.IsShowOrtsdatenOrDetails ' Ortsdaten
                _Ribbon.ButtonIsChecked(30906) = _OrteUndGebiete.IsShowGeographischeElemente ' Map
                _Ribbon.ButtonIsChecked(30903) = _OrteUndGebiete.IsShowFiles ' IsShowDokumente
                _Ribbon.ButtonIsChecked(30904) = _OrteUndGebiete.IsShowKorrekturElemente ' IsShowKorrekturelemente

                ' The documents button follows the pictures/documents exclusion. The
                ' correction-elements button also needs an app type ranked above FrontendOberste.
                _Ribbon.ButtonIsVisible(30903) = Not _App.Optionen.AdminSettings.ExcludeModul_BilderUndDokumente
                _Ribbon.ButtonIsVisible(30904) = _App.Version.AppType > clsEnums.eAppType.FrontendOberste AndAlso
                    Not _App.Optionen.AdminSettings.ExcludeModul_Korrekturliste

                ' Deaktivieren is True only when all four detail panels are off. Button 30905 is
                ' then checked but disabled, so the map stays the one shown view. Example: only
                ' IsShowFiles True gives Deaktivieren False, so 30905 is enabled and checked only
                ' if IsShowMap is True.
                Dim Deaktivieren = Not _OrteUndGebiete.IsShowOrtsdatenOrDetails AndAlso Not _OrteUndGebiete.IsShowGeographischeElemente AndAlso Not _OrteUndGebiete.IsShowFiles AndAlso Not _OrteUndGebiete.IsShowKorrekturElemente

                ' Eines von beiden anzeigen. Wenn alles auf No steht: Bei der Karte lassen.
                _Ribbon.ButtonIsChecked(30905) = If(_OrteUndGebiete.IsShowMap, True, Deaktivieren) ' Alle
                _Ribbon.ButtonIsEnabled(30905) = Not Deaktivieren

                Dim MenuButton As BarSubItem

                ' With the null-conditional operator, MenuButton is Nothing when _MainRibbon is
                ' Nothing. The same variable is reused for the place-type and geometry-type filter
                ' captions, each built from its own filter value.
                MenuButton = _MainRibbon?.OrteUndGebiete_OrtstypDropButton
                RefreshFilterCaption(MenuButton, "Filter Ortstyp", _OrteUndGebiete.List_Filter_ID_Ortstyp)

                MenuButton = _MainRibbon?.OrteUndGebiete_GeometrietypDropButton
                RefreshFilterCaption(MenuButton, "Filter Geometrietyp", _OrteUndGebiete.List_Filter_ID_Geometrietyp)

            ' Only the details toggle depends on the regions control. Without the control the
            ' button keeps its earlier state.
            Case eModule.Regionen
                ' Regionen
                If _Regionen IsNot Nothing Then
                    _Ribbon.ButtonIsChecked(4201) = _Regionen.IsShowDetails ' Details
                End If

            Case eModule.Stammdaten
                ' Stammdaten
                If _Stammdaten Is Nothing Then
                    ' Without a master-data control, add, edit and delete are disabled, navigation
                    ' is hidden, group 160 is hidden, and the method returns. As with the other
                    ' Return statements, the common tail at the end is skipped.
                    _Ribbon.ButtonIsEnabled(3102) = False ' Add
                    _Ribbon.ButtonIsEnabled(3103) = False ' Edit
                    _Ribbon.ButtonIsEnabled(3104) = False ' delete
                    _Ribbon.ButtonIsVisible(3111) = False ' previous
                    _Ribbon.ButtonIsVisible(3219) = False ' next
                    _Ribbon.ButtonIsVisible(3113) = False ' all
                    _Ribbon.GroupIsVisible(160) = False ' Max-Einstellungen
                    Return
                End If

                ' Group 160 is shown only for master-data types that support a maximum list count,
                ' as reported by the control.
                _Ribbon.GroupIsVisible(160) = _Stammdaten.IsMaxListCountSupported ' Max-Einstellungen
                ' _Max_Count_Stammdaten caches the last count written to the drop-down caption.
                ' The caption is rebuilt only when the control reports a different value, so a
                ' refresh with the same count leaves the caption alone.
                If Not _Max_Count_Stammdaten = _Stammdaten.MaxListCount Then
                    _Max_Count_Stammdaten = _Stammdaten.MaxListCount
                    RefreshMaxCaption(_MainRibbon.Stammdaten_MaxListDropButton, _Max_Count_Stammdaten)
                End If

                ' 3107 and group 158 use opposite values of IsGridVisible, so exactly one of the
                ' two is shown.
                _Ribbon.ButtonIsVisible(3107) = _Stammdaten.IsGridVisible ' ExportSelected
                _Ribbon.GroupIsVisible(158) = Not _Stammdaten.IsGridVisible ' FreeUserdata

                ' Group 156 is reset to False first and only then set True when allowed. Changing
                ' the master-data type between calls therefore hides it again. For places it shows
                ' in BirdBase, or elsewhere with the BatBase right and the BatBase add-in on.
                _Ribbon.GroupIsVisible(156) = False ' Beringung
                If _Stammdaten.Type = eMasterData.Ort Then
                    Select Case _App.Version.AppEdition
                        Case clsEnums.eAppEdition.BirdBase
                            _Ribbon.GroupIsVisible(156) = True ' Beringung
                        Case Else
                            If _App.UserRights.AllowEditBatBaseOrte AndAlso _App.Optionen.AddInSettings.IsShowModul_BatBase Then _Ribbon.GroupIsVisible(156) = True ' Beringung & Wiederfunde/Beobachtungen verknüpfen
                    End Select
                End If

                ' Same reset-then-allow pattern for group 157, covering both species and places.
                ' In BirdBase it needs the BirdBase place-editing right; in other editions it
                ' needs the BatBase right and the BatBase add-in.
                _Ribbon.GroupIsVisible(157) = False  ' BirdBase
                If _Stammdaten.Type = eMasterData.Art Or _Stammdaten.Type = eMasterData.Ort Then
                    Select Case _App.Version.AppEdition
                        Case clsEnums.eAppEdition.BirdBase
                            If _App.UserRights.AllowEditBirdBaseOrte Then _Ribbon.GroupIsVisible(157) = True
                        Case Else
                            If _App.UserRights.AllowEditBatBaseOrte AndAlso _App.Optionen.AddInSettings.IsShowModul_BatBase Then _Ribbon.GroupIsVisible(157) = True ' Wiederfunde/Beobachtungen
                    End Select
                End If


                ' The XML group is shown when export or import is possible. Each of its two
                ' buttons is then enabled for its own capability only.
                _Ribbon.GroupIsVisible(159) = _Stammdaten.CanExportXMLStammdaten OrElse _Stammdaten.CanImportXMLStammdaten ' XMLMask und XMLExport

                _Ribbon.ButtonIsEnabled(3125) = _Stammdaten.CanExportXMLStammdaten ' ExportXMLMaske
                _Ribbon.ButtonIsEnabled(3126) = _Stammdaten.CanImportXMLStammdaten ' ImportXMLMaske

                ' These visibility rules combine master-data type, edition and rights. Most mix
                ' And and AndAlso; with Boolean operands the result is the same, but And evaluates
                ' every term.
                _Ribbon.ButtonIsVisible(3124) = _Stammdaten.Type = eMasterData.Art AndAlso _App.UserRights.AllowEditBatBaseOrte AndAlso _App.Optionen.AddInSettings.IsShowModul_BatBase
                _Ribbon.ButtonIsVisible(3120) = (_Stammdaten.Type = eMasterData.Art Or _Stammdaten.Type = eMasterData.Ort) And _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase And _App.UserRights.AllowEditBirdBaseOrte
                _Ribbon.ButtonIsVisible(3121) = _Stammdaten.Type = eMasterData.Art And _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase

                _Ribbon.ButtonIsVisible(3119) = _Stammdaten.Type = eMasterData.Ort And _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase And _App.UserRights.AllowEditBirdBaseOrte
                _Ribbon.ButtonIsVisible(3122) = _Stammdaten.Type = eMasterData.Ort And _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase
                _Ribbon.ButtonIsVisible(3123) = _Stammdaten.Type = eMasterData.Ort And _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase And _App.UserRights.AllowEditBirdBaseOrte

                ' Enabling assumes the visibility rules above. Most linking actions need exactly
                ' one selected row, while 3123 accepts any positive selection count.
                _Ribbon.ButtonIsEnabled(3124) = _Stammdaten.NumSelected = 1 ' BeringungVerknuepfen
                _Ribbon.ButtonIsEnabled(3120) = _Stammdaten.NumSelected = 1
                _Ribbon.ButtonIsEnabled(3121) = _Stammdaten.NumSelected = 1 ' WiederfundeVerknuepfen

                _Ribbon.ButtonIsEnabled(3119) = _Stammdaten.NumSelected = 1
                _Ribbon.ButtonIsEnabled(3122) = _Stammdaten.NumSelected = 1 ' NeuerWiederfund
                _Ribbon.ButtonIsEnabled(3123) = _Stammdaten.NumSelected > 0
                ' Setting and resetting visibility both need a selection, a visibility flag on the
                ' type, and the grid view. All three must hold.
                _Ribbon.ButtonIsEnabled(3105) =
                    _Stammdaten.NumSelected > 0 And
                    _Stammdaten.HasVisibleFlag And
                    _Stammdaten.IsGridVisible ' Sichtbarkeit setzen
                _Ribbon.ButtonIsEnabled(3106) =
                    _Stammdaten.NumSelected > 0 And
                    _Stammdaten.HasVisibleFlag And
                    _Stammdaten.IsGridVisible ' Sichtbarkeit zurücksetzen

                ' The nested Select sets the same group of buttons (navigation 3111/3219/3113,
                ' add/edit/delete, filter and export) for each family of types. Every branch sets
                ' navigation visibility, but 3110 is written only in the Parameter family branch
                ' and otherwise keeps its earlier state.
                Select Case _Stammdaten.Type
                    Case eMasterData.Bereich_Landkreis,
                        eMasterData.Ort,
                        eMasterData.RegionType,
                        eMasterData.Ortstyp,
                        eMasterData.Geometrietyp,
                        eMasterData.RefTreffer,
                        eMasterData.Museum
                        _Ribbon.ButtonIsVisible(3111) = False ' previous
                        _Ribbon.ButtonIsVisible(3219) = False ' next
                        _Ribbon.ButtonIsVisible(3113) = False ' all
                        ' Filter-bar reset applies to all types in this family. SQL filter, filter
                        ' reset and WHERE editing are available only for places; the other types
                        ' here get them disabled and unchecked.
                        _Ribbon.ButtonIsEnabled(3115) = _Stammdaten.HasFilterBarFilters ' resetFilterbar
                        Select Case _Stammdaten.Type
                            Case eMasterData.Ort
                                _Ribbon.ButtonIsEnabled(3117) = True ' ShowSqlFilter
                                _Ribbon.ButtonIsChecked(3117) = _Stammdaten.IsShowSQLFilter ' ShowSqlFilter
                                _Ribbon.ButtonIsEnabled(3116) = _Stammdaten.HasFilter ' resetFilter
                                _Ribbon.ButtonIsEnabled(3118) = True ' SqlWhereConditionBearbeiten
                            Case Else
                                _Ribbon.ButtonIsEnabled(3117) = False ' ShowSqlFilter
                                _Ribbon.ButtonIsChecked(3117) = False ' ShowSqlFilter
                                _Ribbon.ButtonIsEnabled(3116) = False ' resetFilter
                                _Ribbon.ButtonIsEnabled(3118) = False ' SqlWhereConditionBearbeiten
                        End Select

                        ' The filter bar can be opened only while the filtered row count does not
                        ' exceed the control's limit. Example: 5000 filtered rows with a limit of
                        ' 2000 disables 3114, while its check still mirrors IsShowFilterBar.
                        _Ribbon.ButtonIsEnabled(3114) = _Stammdaten.NumFilteredRows <= _Stammdaten.MaxRowsFilterBar ' ShowFilterbar
                        _Ribbon.ButtonIsChecked(3114) = _Stammdaten.IsShowFilterBar ' ShowFilterbar
                        ' Export needs at least one row overall and at least one row after
                        ' filtering. A filter that hides every row disables it.
                        _Ribbon.ButtonIsEnabled(3109) =
                            _Stammdaten.NumRows > 0 And
                            _Stammdaten.NumFilteredRows > 0 ' Export2Excel

                        Select Case _Stammdaten.Type
                            Case eMasterData.Bereich_Landkreis,
                                eMasterData.Ort
                                _Ribbon.ButtonIsEnabled(3102) = _Stammdaten.CanEditData  ' Add
                                _Ribbon.ButtonIsEnabled(3103) = _Stammdaten.CanEditData And _Stammdaten.NumSelected = 1 ' Edit
                                _Ribbon.ButtonIsEnabled(3104) = _Stammdaten.CanEditData And _Stammdaten.NumSelected > 0 ' Delete
                            Case Else
                                ' For the other types in this family, rights come from the user
                                ' group ordering: any group ranked above Gast may add. Edit needs
                                ' exactly one row and delete needs at least one.
                                _Ribbon.ButtonIsEnabled(3102) = _App.User.UserGroup > clsEnums.eUserGroup.Gast  ' Add
                                _Ribbon.ButtonIsEnabled(3103) = _App.User.UserGroup > clsEnums.eUserGroup.Gast And _Stammdaten.NumSelected = 1 ' Edit
                                _Ribbon.ButtonIsEnabled(3104) = _App.User.UserGroup > clsEnums.eUserGroup.Gast And _Stammdaten.NumSelected > 0 ' Delete
                        End Select
                    ' This family uses a single-record form with previous/next/all navigation.
                    ' Add, edit and delete are always disabled here, and most filter actions also
                    ' require the grid to be visible.
                    Case eMasterData.Parameter,
                        eMasterData.GebieteMecklenburgVorpommern,
                        eMasterData.Aktionsgruppe,
                        eMasterData.Zusatzdaten,
                        eMasterData.Zustand,
                        eMasterData.Typ_Mitarbeiter,
                        eMasterData.EditGroup,
                        eMasterData.Vorkommen_A_R,
                        eMasterData.Quelle

                        _Ribbon.ButtonIsVisible(3111) = True ' previous
                        _Ribbon.ButtonIsVisible(3219) = True ' next
                        _Ribbon.ButtonIsVisible(3113) = True ' all
                        _Ribbon.ButtonIsEnabled(3102) = False ' Add
                        _Ribbon.ButtonIsEnabled(3103) = False ' Edit
                        _Ribbon.ButtonIsEnabled(3104) = False ' Delete

                        ' Previous and all are enabled with exactly one selected row, or whenever
                        ' the grid is hidden. Next needs one row and the grid. Example: grid
                        ' hidden with nothing selected enables 3111 and 3113 and disables 3219.
                        _Ribbon.ButtonIsEnabled(3111) = (_Stammdaten.NumSelected = 1) Or (Not _Stammdaten.IsGridVisible) ' previous
                        _Ribbon.ButtonIsEnabled(3219) = (_Stammdaten.NumSelected = 1) And (_Stammdaten.IsGridVisible) ' next
                        _Ribbon.ButtonIsEnabled(3113) = (_Stammdaten.NumSelected = 1) Or (Not _Stammdaten.IsGridVisible) ' all
                        _Ribbon.ButtonIsEnabled(3116) = _Stammdaten.HasFilter And _Stammdaten.IsGridVisible ' resetFilter
                        _Ribbon.ButtonIsEnabled(3115) = _Stammdaten.HasFilterBarFilters And _Stammdaten.IsGridVisible ' resetFilterbar

                        ' Here the filter-bar limit is also combined with grid visibility, unlike
                        ' the first family, where only the row limit counts.
                        _Ribbon.ButtonIsEnabled(3114) = _Stammdaten.NumFilteredRows <= _Stammdaten.MaxRowsFilterBar And _Stammdaten.IsGridVisible ' ShowFilterbar
                        _Ribbon.ButtonIsEnabled(3117) = _Stammdaten.IsGridVisible ' ShowSqlFilter
                        _Ribbon.ButtonIsChecked(3117) = _Stammdaten.IsShowSQLFilter ' ShowSqlFilter

                        _Ribbon.ButtonIsEnabled(3118) = _Stammdaten.IsGridVisible ' SqlWhereConditionBearbeiten

                        _Ribbon.ButtonIsChecked(3114) = _Stammdaten.IsShowFilterBar ' ShowFilterbar
                        _Ribbon.ButtonIsEnabled(3109) = _Stammdaten.NumRows > 0 And
                            _Stammdaten.NumFilteredRows > 0 And _Stammdaten.IsGridVisible ' Export2Excel
                        ' 3110 uses the same rule as export 3109. This is the only branch that
                        ' sets it.
                        _Ribbon.ButtonIsEnabled(3110) = _Stammdaten.NumRows > 0 And
                            _Stammdaten.NumFilteredRows > 0 And _Stammdaten.IsGridVisible ' Export2Excel Selected

                    ' Raster hits and reference tables always allow add. Edit and delete depend
                    ' only on the selection count, and all SQL-filter actions are disabled.
                    Case eMasterData.Rastertreffer,
                        eMasterData.RefTabellen

                        _Ribbon.ButtonIsVisible(3111) = False ' previous
                        _Ribbon.ButtonIsVisible(3219) = False ' next
                        _Ribbon.ButtonIsVisible(3113) = False ' all
                        _Ribbon.ButtonIsEnabled(3102) = True  ' Add
                        _Ribbon.ButtonIsEnabled(3103) = _Stammdaten.NumSelected = 1 ' Edit
                        _Ribbon.ButtonIsEnabled(3104) = _Stammdaten.NumSelected > 0 ' Delete
                        _Ribbon.ButtonIsEnabled(3115) = _Stammdaten.HasFilterBarFilters ' resetFilterbar
                        _Ribbon.ButtonIsEnabled(3117) = False ' ShowSqlFilter
                        _Ribbon.ButtonIsChecked(3117) = False ' ShowSqlFilter
                        _Ribbon.ButtonIsEnabled(3116) = False ' resetFilter
                        _Ribbon.ButtonIsEnabled(3118) = False ' SqlWhereConditionBearbeiten

                        _Ribbon.ButtonIsEnabled(3114) = _Stammdaten.NumFilteredRows <= _Stammdaten.MaxRowsFilterBar ' ShowFilterbar
                        _Ribbon.ButtonIsChecked(3114) = _Stammdaten.IsShowFilterBar ' ShowFilterbar
                        _Ribbon.ButtonIsEnabled(3109) =
                            _Stammdaten.NumRows > 0 And
                            _Stammdaten.NumFilteredRows > 0 ' Export2Excel

                    ' TK25 and FFH monitoring areas allow no add, edit or delete. Only the filter
                    ' bar stays usable. Export 3109 is not written in this branch and keeps its
                    ' earlier state.
                    Case eMasterData.TK25,
                         eMasterData.FFH_Monitoring_Gebiete

                        _Ribbon.ButtonIsVisible(3111) = False ' previous
                        _Ribbon.ButtonIsVisible(3219) = False ' next
                        _Ribbon.ButtonIsVisible(3113) = False ' all
                        _Ribbon.ButtonIsEnabled(3102) = False ' Add
                        _Ribbon.ButtonIsEnabled(3103) = False ' Edit
                        _Ribbon.ButtonIsEnabled(3104) = False ' Delete
                        _Ribbon.ButtonIsEnabled(3115) = _Stammdaten.HasFilterBarFilters ' resetFilterbar
                        _Ribbon.ButtonIsEnabled(3117) = False ' ShowSqlFilter
                        _Ribbon.ButtonIsChecked(3117) = False ' ShowSqlFilter
                        _Ribbon.ButtonIsEnabled(3116) = False ' resetFilter
                        _Ribbon.ButtonIsEnabled(3118) = False ' SqlWhereConditionBearbeiten

                        _Ribbon.ButtonIsEnabled(3114) = _Stammdaten.NumFilteredRows <= _Stammdaten.MaxRowsFilterBar ' ShowFilterbar
                        _Ribbon.ButtonIsChecked(3114) = _Stammdaten.IsShowFilterBar ' ShowFilterbar

                    ' FFH monitoring condition data needs the grid view for every action. Edit and
                    ' delete also need the control's CanEditData, and none of them look at the
                    ' selection count.
                    Case eMasterData.FFH_Monitoring_Zustand

                        _Ribbon.ButtonIsVisible(3111) = False ' previous
                        _Ribbon.ButtonIsVisible(3219) = False ' next
                        _Ribbon.ButtonIsVisible(3113) = False ' all
                        _Ribbon.ButtonIsEnabled(3102) = _Stammdaten.IsGridVisible  ' Add
                        _Ribbon.ButtonIsEnabled(3103) = _Stammdaten.CanEditData And _Stammdaten.IsGridVisible ' Edit
                        _Ribbon.ButtonIsEnabled(3104) = _Stammdaten.CanEditData And _Stammdaten.IsGridVisible ' Delete
                        _Ribbon.ButtonIsEnabled(3115) = _Stammdaten.HasFilterBarFilters And _Stammdaten.IsGridVisible ' resetFilterbar
                        _Ribbon.ButtonIsEnabled(3117) = False ' ShowSqlFilter
                        _Ribbon.ButtonIsChecked(3117) = False ' ShowSqlFilter
                        _Ribbon.ButtonIsEnabled(3116) = False ' resetFilter
                        _Ribbon.ButtonIsEnabled(3118) = False ' SqlWhereConditionBearbeiten
                        _Ribbon.ButtonIsEnabled(3114) = _Stammdaten.NumFilteredRows <= _Stammdaten.MaxRowsFilterBar And _Stammdaten.IsGridVisible ' ShowFilterbar
                        _Ribbon.ButtonIsChecked(3114) = _Stammdaten.IsShowFilterBar ' ShowFilterbar
                        _Ribbon.ButtonIsEnabled(3109) =
                            _Stammdaten.NumRows > 0 And
                            _Stammdaten.NumFilteredRows > 0 And
                            _Stammdaten.IsGridVisible ' Export2Excel

                    ' All types not listed above get the default: navigation hidden, editing tied
                    ' to CanEditData and grid visibility, SQL-filter actions disabled and
                    ' unchecked.
                    Case Else
                        _Ribbon.ButtonIsVisible(3111) = False ' previous
                        _Ribbon.ButtonIsVisible(3219) = False ' next
                        _Ribbon.ButtonIsVisible(3113) = False ' all
                        _Ribbon.ButtonIsEnabled(3102) = _Stammdaten.CanEditData And _Stammdaten.IsGridVisible ' Add
                        _Ribbon.ButtonIsEnabled(3103) = _Stammdaten.CanEditData And _Stammdaten.IsGridVisible ' Edit
                        _Ribbon.ButtonIsEnabled(3104) = _Stammdaten.CanEditData And _Stammdaten.IsGridVisible ' Delete
                        _Ribbon.ButtonIsEnabled(3115) = _Stammdaten.HasFilterBarFilters And _Stammdaten.IsGridVisible ' resetFilterbar
                        _Ribbon.ButtonIsEnabled(3117) = False ' ShowSqlFilter
                        _Ribbon.ButtonIsChecked(3117) = False ' ShowSqlFilter
                        _Ribbon.ButtonIsEnabled(3116) = False ' resetFilter
                        _Ribbon.ButtonIsEnabled(3118) = False ' SqlWhereConditionBearbeiten
                        _Ribbon.ButtonIsEnabled(3114) =
                            _Stammdaten.NumFilteredRows <= _Stammdaten.MaxRowsFilterBar And _Stammdaten.IsGridVisible ' ShowFilterbar
                        _Ribbon.ButtonIsChecked(3114) = _Stammdaten.IsShowFilterBar ' ShowFilterbar
                        _Ribbon.ButtonIsEnabled(3109) =
                            _Stammdaten.NumRows > 0 And
                            _Stammdaten.NumFilteredRows > 0 And
                            _Stammdaten.IsGridVisible ' Export2Excel
                End Select

            ' The observation list page and the analysis page share this branch. The list part
            ' depends on _Liste, and the group and analysis parts after it run on both pages even
            ' when _Liste is Nothing.
            Case eModule.Datensaetze_Kategorien, eModule.Auswertungen
                ' Liste
                If _Liste IsNot Nothing Then
                    _Ribbon.ButtonIsChecked(5183) = _Liste.DetailMode = ctlListe.eDetailMode.DetailbereichRechts ' zeigeDetailsRechts
                    _Ribbon.ButtonIsChecked(5189) = _Liste.DetailMode = ctlListe.eDetailMode.DetailbereichLinks ' zeigeDetailsLinks
                    _Ribbon.ButtonIsEnabled(5011) = _Liste.NumSelected > 0 ' Export
                    _Ribbon.ButtonIsEnabled(5012) = _Liste.NumSelected > 0 ' Export_SelectedFields
                    _Ribbon.ButtonIsEnabled(5014) = _Liste.NumSelected = 1 ' ToShape
                    _Ribbon.ButtonIsEnabled(5015) = _Liste.NumSelected = 1 ' ToShape Selected
                    _Ribbon.ButtonIsEnabled(5018) = _Liste.NumFilteredRows > 0 ' ExportAsCsv

                    ' Reset-filter-values needs a filter bar that can be shown and actually holds
                    ' values. Remove-all-filters is enabled for any filter mode other than None.
                    _Ribbon.ButtonIsEnabled(5119) = _Liste.CanShowFilterBar And _Liste.HasFilterBarValues ' resetFilterValues
                    _Ribbon.ButtonIsEnabled(5120) = Not _Liste.FilterModus = clsBeobachtungenList.eFilterModus.None ' RemoveAllFilters

                    _Ribbon.ButtonIsChecked(5118) = _Liste.CanShowFilterBar ' ShowFilterbar
                    _Ribbon.ButtonIsChecked(5184) = _Liste.DetailMode = ctlListe.eDetailMode.DetailbereichBottom ' zeigeDetailsUnten
                    _Ribbon.ButtonIsChecked(5121) = _Liste.IsShowSQLFilter ' zeige SQL-Filter

                    ' 5174 is hidden first and then shown only in the MultiBase edition when the
                    ' BatBase add-in is on, so every other edition ends with it hidden.
                    _Ribbon.ButtonIsVisible(5174) = False
                    Select Case _App.Version.AppEdition
                        Case clsEnums.eAppEdition.MultiBase
                            _Ribbon.ButtonIsVisible(5174) = Optionen.AddInSettings.IsShowModul_BatBase
                    End Select
                    _Ribbon.ButtonIsVisible(5175) = _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase

                    _Ribbon.ButtonIsChecked(5161) = _Liste.FilterModus = clsBeobachtungenList.eFilterModus.SpeziesAuswahl

                    Dim AddInsFound = False

                    ' Export
                    _Ribbon.ButtonIsVisible(5011) = Not Optionen.AppSettings.IsReducedControls ' Export
                    _Ribbon.ButtonIsVisible(5012) = Not Optionen.AppSettings.IsReducedControls ' Export_SelectedFields
                    _Ribbon.ButtonIsVisible(5018) = Not Optionen.AppSettings.IsReducedControls ' ExportAsCsv

                    ' Filter
                    _Ribbon.ButtonIsVisible(5014) = Not Optionen.AppSettings.IsReducedControls ' ToShape
                    _Ribbon.ButtonIsVisible(5015) = Not Optionen.AppSettings.IsReducedControls ' ToShape Selected
                    _Ribbon.ButtonIsVisible(5185) = Not Optionen.AppSettings.IsReducedControls ' Save Filter
                    _Ribbon.ButtonIsVisible(5118) = Not Optionen.AppSettings.IsReducedControls ' ShowFilterbar
                    _Ribbon.ButtonIsVisible(5119) = Not Optionen.AppSettings.IsReducedControls ' resetFilterValues
                    _Ribbon.ButtonIsVisible(5122) = Not Optionen.AppSettings.IsReducedControls ' Filter bearbeiten

                    ' These three buttons and the delete and trash pairs below split by edition.
                    ' BirdBase shows the mark-as-trash pair; every other edition shows the two
                    ' delete buttons instead.
                    _Ribbon.ButtonIsVisible(5136) = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase ' Reference vergleichen
                    _Ribbon.ButtonIsVisible(5152) = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase ' HST Use
                    _Ribbon.ButtonIsVisible(5154) = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase ' VorrangReferenceBase

                    ' 5178 is always visible in BirdBase. In other editions it follows the BatBase
                    ' add-in switch.
                    _Ribbon.ButtonIsVisible(5178) = False
                    Select Case _App.Version.AppEdition
                        Case clsEnums.eAppEdition.BirdBase
                            _Ribbon.ButtonIsVisible(5178) = True ' Beringung
                        Case Else
                            _Ribbon.ButtonIsVisible(5178) = Optionen.AddInSettings.IsShowModul_BatBase ' Beringung
                    End Select

                    ' Visible by default, hidden in BirdBase, and also hidden for the EditBase200
                    ' app type in every other edition.
                    _Ribbon.ButtonIsVisible(519901) = True
                    Select Case _App.Version.AppEdition
                        Case clsEnums.eAppEdition.BirdBase
                            _Ribbon.ButtonIsVisible(519901) = False
                        Case Else
                            If _App.Version.AppType = clsEnums.eAppType.EditBase200 Then _Ribbon.ButtonIsVisible(519901) = False
                    End Select

                    ' Löschen
                    _Ribbon.ButtonIsVisible(5124) = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase ' Delete Beobachtung
                    _Ribbon.ButtonIsVisible(5172) = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase ' Delete Beobachtung complete
                    ' 5191 and 5190 are the exact counterpart of 5124 and 5172: for any edition,
                    ' one pair is shown and the other hidden.
                    _Ribbon.ButtonIsVisible(5191) = _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase ' markTrash
                    _Ribbon.ButtonIsVisible(5190) = _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase ' markTrashComplete

                    ' Listenauswahl
                    _Ribbon.ButtonIsVisible(5125) = Not Optionen.AppSettings.IsReducedControls ' FilterBearbeiten
                    _Ribbon.ButtonIsVisible(5161) = Not Optionen.AppSettings.IsReducedControls ' spezies_auswahl

                    ' Group 169 is hidden in BirdBase and shown in every other edition.
                    _Ribbon.GroupIsVisible(169) = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase ' Group Filtermodus

                    ' View #ScreenSettings
                    _Ribbon.ButtonIsChecked(30602) = _Liste.IsShowAdditionalFields  ' AdditionalFields
                    ' The list's panel checks use the same pattern as the input and group views.
                    ' The weather info button is visible only in the Entwicklung app type.
                    _Ribbon.ButtonIsChecked(30601) = _Liste.IsShowDetails ' Details
                    _Ribbon.ButtonIsChecked(30606) = _Liste.IsShowGeographischeElemente ' GeografischeElemente
                    _Ribbon.ButtonIsChecked(30605) = _Liste.IsShowMap ' Map
                    _Ribbon.ButtonIsChecked(30603) = _Liste.IsShowFiles ' Files
                    _Ribbon.ButtonIsChecked(30604) = _Liste.IsShowKorrekturElemente ' KorrekturElemente
                    ' The correction-elements button uses the app type rank only here. Unlike the
                    ' input view, it does not check the correction-list exclusion.
                    _Ribbon.ButtonIsVisible(30604) = _App.Version.AppType > clsEnums.eAppType.FrontendOberste ' Korrekturliste

                    _Ribbon.ButtonIsChecked(30607) = _Liste.IsShowInfoArt ' IsShowInfoArt
                    _Ribbon.ButtonIsChecked(30608) = _Liste.IsShowInfoBeobachtung ' IsShowInfoBeobachtung
                    _Ribbon.ButtonIsChecked(30609) = _Liste.IsShowInfoWetter ' IsShowInfoWetter
                    _Ribbon.ButtonIsVisible(30609) = _App.Version.AppType = clsEnums.eAppType.Entwicklung ' IsShowInfoWetter

                End If

                ' Gruppe
                Select Case _App.Version.AppEdition
                    ' The group-name button is hidden in BirdBase and otherwise follows the
                    ' BatBase add-in. These group buttons do not depend on _Liste.
                    Case clsEnums.eAppEdition.BirdBase
                        _Ribbon.ButtonIsVisible(6001) = False ' setGroupName
                    Case Else
                        _Ribbon.ButtonIsVisible(6001) = Optionen.AddInSettings.IsShowModul_BatBase ' setGroupName
                End Select

                ' 6055 to 6057 and 6070 again split by edition, so one set or the other is shown.
                _Ribbon.ButtonIsVisible(6055) = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase ' Gruppe abspeichern
                _Ribbon.ButtonIsVisible(6056) = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase ' Eine Gruppe weiter
                _Ribbon.ButtonIsVisible(6057) = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase ' Eine Gruppe zurück
                _Ribbon.ButtonIsVisible(6070) = _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase

                ' Group 249 needs a non-BirdBase edition and the FFH monitoring module not being
                ' excluded.
                _Ribbon.GroupIsVisible(249) = Not _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase AndAlso Not Optionen.AdminSettings.ExcludeModul_FFHMonitoring

                ' Auswertungen
                _Ribbon.ButtonIsEnabled(6083) = _Auswertungen IsNot Nothing AndAlso _Auswertungen.HasFFH
                _Ribbon.ButtonIsEnabled(6084) = _Auswertungen IsNot Nothing AndAlso _Auswertungen.CanFFHVerlaufZurueck
                _Ribbon.ButtonIsEnabled(6085) = _Auswertungen IsNot Nothing AndAlso _Auswertungen.CanFFHVerlaufVor

                ' The three FFH history buttons just above are guarded inline with AndAlso, so
                ' they are disabled whenever _Auswertungen is Nothing. This If handles the rest,
                ' and its Else branch sets every item to its no-control state.
                If _Auswertungen IsNot Nothing Then

                    ' Aktualisieren
                    _Ribbon.ButtonIsEnabled(6016) = (_Auswertungen.HasGrid Or _Auswertungen.HasChart) Or _Auswertungen.CanFFHSpeichern ' refreshData
                    ' Refresh-data is enabled with a grid or a chart, or when FFH data can be
                    ' stored. Refresh-chart needs a chart.
                    _Ribbon.ButtonIsEnabled(6063) = _Auswertungen.HasChart ' refreshDiagramm
                    ' On the observation list page refresh-grid is always enabled. On the analysis
                    ' page it needs a grid. The Else branch below uses the same page test.
                    _Ribbon.ButtonIsEnabled(6062) = (NavBarControlEx.SelectedPage <> eModule.Auswertungen) Or _Auswertungen.HasGrid ' refreshGrid

                    ' Diagramm
                    If _MainRibbon.Auswertung_Balkenfarbe IsNot Nothing Then
                        ' The colour editors are direct _MainRibbon items and are null-checked one
                        ' by one. Enabled follows HasChart, and the value is loaded from the chart
                        ' options.
                        _MainRibbon.Auswertung_Balkenfarbe.Enabled = _Auswertungen.HasChart
                        ' _ChartSerie selects which series' bar and border colours are shown.
                        ' Changing it and refreshing loads that series' values into the editors.
                        _MainRibbon.Auswertung_Balkenfarbe.EditValue = Optionen.ChartSettings.BarColor(_ChartSerie)
                    End If
                    If _MainRibbon.Auswertung_Hintergrundfarbe IsNot Nothing Then
                        _MainRibbon.Auswertung_Hintergrundfarbe.Enabled = _Auswertungen.HasChart
                        _MainRibbon.Auswertung_Hintergrundfarbe.EditValue = Optionen.ChartSettings.ChartBackColor
                    End If
                    If _MainRibbon.Auswertung_Umrandungsfarbe IsNot Nothing Then
                        _MainRibbon.Auswertung_Umrandungsfarbe.Enabled = _Auswertungen.HasChart
                        _MainRibbon.Auswertung_Umrandungsfarbe.EditValue = Optionen.ChartSettings.BorderColor(_ChartSerie)
                    End If
                    ' The series combo is enabled only with a chart. Its value is not set here.
                    If _MainRibbon.Auswertung_ChartSeriesCombo IsNot Nothing Then _MainRibbon.Auswertung_ChartSeriesCombo.Enabled = _Auswertungen.HasChart

                    ' Aussehen
                    _Ribbon.ButtonIsEnabled(6019) = _Auswertungen.HasChart ' backgroundColorWithGradient
                    ' These chart appearance buttons all follow HasChart. The gradient check
                    ' mirrors the option even when no chart exists.
                    _Ribbon.ButtonIsEnabled(6020) = _Auswertungen.HasChart ' 3dAnsicht
                    _Ribbon.ButtonIsEnabled(6022) = _Auswertungen.HasChart ' Balkenarten
                    _Ribbon.ButtonIsEnabled(6028) = _Auswertungen.HasChart ' showGridLines
                    _Ribbon.ButtonIsEnabled(6029) = _Auswertungen.HasChart ' noGridLines

                    _Ribbon.ButtonIsEnabled(6065) = _Auswertungen.HasChart ' IsShowEqualDataPointDistance
                    _Ribbon.ButtonIsEnabled(6064) = _Auswertungen.HasChart ' IsShowEqualDataPointDistance

                    _Ribbon.ButtonIsEnabled(6030) = _Auswertungen.HasChart ' ShowDiagrammCoordinates
                    _Ribbon.ButtonIsEnabled(6038) = _Auswertungen.HasChart ' ShowDiagrammCoordinates
                    ' The check reflects the stored option whether or not the button is enabled,
                    ' so the user can see the setting before a chart exists.
                    _Ribbon.ButtonIsChecked(6019) = Optionen.ChartSettings.IsGradientBackColor

                    ' Balkenstil
                    _Ribbon.ButtonIsEnabled(6044) = _Auswertungen.HasChart ' Balkenrahmenart
                    _Ribbon.ButtonIsEnabled(6067) = _Auswertungen.HasChart ' IsLegende_Gruppen
                    _Ribbon.ButtonIsEnabled(6068) = _Auswertungen.HasChart ' IsLegende_Werte

                    ' Beginn Daten
                    ' Datenauswahl
                    _Ribbon.ButtonIsEnabled(6053) = _Auswertungen.HasChart ' DisplayChartData
                    ' Stapeldarstellung verwenden
                    _Ribbon.ButtonIsEnabled(6049) = _Auswertungen.HasChart ' stacked series

                    ' The display-data check reads the visibility of the series at _ChartSerie, so
                    ' it changes when another series is selected.
                    _Ribbon.ButtonIsChecked(6053) = _Auswertungen.ChartSeriesVisible(_ChartSerie) ' DisplayChartData
                    ' Ende Daten

                    _Ribbon.ButtonIsChecked(6023) = Optionen.ChartSettings.LegendenPosition = eLegendenPosition.oben
                    ' Legend position buttons compare one option value, so at most one of the five
                    ' is checked.
                    _Ribbon.ButtonIsChecked(6024) = Optionen.ChartSettings.LegendenPosition = eLegendenPosition.unten
                    _Ribbon.ButtonIsChecked(6025) = Optionen.ChartSettings.LegendenPosition = eLegendenPosition.links
                    _Ribbon.ButtonIsChecked(6026) = Optionen.ChartSettings.LegendenPosition = eLegendenPosition.rechts
                    _Ribbon.ButtonIsChecked(6027) = Optionen.ChartSettings.LegendenPosition = eLegendenPosition.keine

                    ' The analysis type is read once. The three area buttons compare against it,
                    ' so at most one is checked.
                    Dim System1 = _Auswertungen.AnalysisType
                    _Ribbon.ButtonIsChecked(6008) = System1 = eAnalysisType.Flaeche
                    _Ribbon.ButtonIsChecked(6009) = System1 = eAnalysisType.Gesamtdeutschland
                    _Ribbon.ButtonIsChecked(6010) = System1 = eAnalysisType.RegionGebiet

                    _Ribbon.ButtonIsChecked(6045) = Optionen.ChartSettings.IsPrimaryGridLinesHorizontal
                    _Ribbon.ButtonIsChecked(6047) = Optionen.ChartSettings.IsPrimaryGridLinesVertical
                    _Ribbon.ButtonIsChecked(6046) = Optionen.ChartSettings.IsSecondaryGridLinesHorizontal
                    _Ribbon.ButtonIsChecked(6048) = Optionen.ChartSettings.IsSecondaryGridLinesVertical

                    _Ribbon.ButtonIsChecked(6031) = Optionen.ChartSettings.Diagrammtyp = eDiagrammTyp.ebtBar3D
                    _Ribbon.ButtonIsChecked(6032) = Optionen.ChartSettings.Diagrammtyp = eDiagrammTyp.ebt2dWithLinesPoints
                    _Ribbon.ButtonIsChecked(6033) = Optionen.ChartSettings.Diagrammtyp = eDiagrammTyp.ebtLinesPoints
                    _Ribbon.ButtonIsChecked(6034) = Optionen.ChartSettings.Diagrammtyp = eDiagrammTyp.ebtStackedBar
                    _Ribbon.ButtonIsChecked(6035) = Optionen.ChartSettings.Diagrammtyp = eDiagrammTyp.ebtSteps
                    _Ribbon.ButtonIsChecked(6036) = Optionen.ChartSettings.Diagrammtyp = eDiagrammTyp.ebtStepsArea
                    ' Only border widths 0 to 4 have a button. A series with any other width
                    ' leaves all five unchecked. Chart type buttons above follow the same
                    ' single-value comparison.
                    _Ribbon.ButtonIsChecked(6039) = Optionen.ChartSettings.BorderWidth(_ChartSerie) = 0
                    _Ribbon.ButtonIsChecked(6040) = Optionen.ChartSettings.BorderWidth(_ChartSerie) = 1
                    _Ribbon.ButtonIsChecked(6041) = Optionen.ChartSettings.BorderWidth(_ChartSerie) = 2
                    _Ribbon.ButtonIsChecked(6042) = Optionen.ChartSettings.BorderWidth(_ChartSerie) = 3
                    _Ribbon.ButtonIsChecked(6043) = Optionen.ChartSettings.BorderWidth(_ChartSerie) = 4

                    ' The FFH reporting group is shown only for the two FFH comparison analysis
                    ' types. Add and delete of desired cells are enabled only for the area-type
                    ' comparison.
                    Select Case _Auswertungen.AnalysisType
                        Case eAnalysisType.BeobachtungenLandesweitFFH_VergleichLand,
                             eAnalysisType.BeobachtungenLandesweitFFH_VergleichRaumart

                            _Ribbon.GroupIsVisible(248) = True ' Group FFH Berichtspflicht
                            _Ribbon.ButtonIsChecked(6073) = _Auswertungen.IsShowJoinedData ' joinFFHDaten

                            ' FFH-Daten verknüpfen
                            _Ribbon.ButtonIsEnabled(6073) = True ' joinFFHDaten
                            _Ribbon.ButtonIsEnabled(6074) = True ' exportFFHDaten
                            _Ribbon.ButtonIsEnabled(6075) = _Auswertungen.AnalysisType = eAnalysisType.BeobachtungenLandesweitFFH_VergleichRaumart  ' addDesiredCell
                            _Ribbon.ButtonIsEnabled(6076) = _Auswertungen.AnalysisType = eAnalysisType.BeobachtungenLandesweitFFH_VergleichRaumart ' deleteDesiredCell

                        Case Else
                            _Ribbon.GroupIsVisible(248) = False ' Group FFH Berichtspflicht
                    End Select

                    ' The three chart groups show or hide together with HasChart.
                    _Ribbon.GroupIsVisible(244) = _Auswertungen.HasChart ' Balken
                    _Ribbon.GroupIsVisible(247) = _Auswertungen.HasChart ' Balkenstil
                    _Ribbon.GroupIsVisible(245) = _Auswertungen.HasChart ' Gitternetz
                Else
                    ' Without an analysis control, all chart groups are hidden and chart actions
                    ' disabled. Refresh-grid keeps its page rule, so it stays enabled on the
                    ' observation list page.
                    _Ribbon.GroupIsVisible(248) = False ' Group FFH Berichtspflicht
                    _Ribbon.GroupIsVisible(244) = False ' Balken
                    _Ribbon.GroupIsVisible(247) = False ' Balkenstil
                    _Ribbon.GroupIsVisible(245) = False ' Gitternetz

                    _Ribbon.ButtonIsEnabled(6016) = False ' refreshData
                    _Ribbon.ButtonIsEnabled(6063) = False ' refreshDiagramm
                    _Ribbon.ButtonIsEnabled(6062) = (NavBarControlEx.SelectedPage <> eModule.Auswertungen) ' refreshGrid

                    If _MainRibbon.Auswertung_Umrandungsfarbe IsNot Nothing Then _MainRibbon.Auswertung_Umrandungsfarbe.Enabled = False
                    If _MainRibbon.Auswertung_Balkenfarbe IsNot Nothing Then _MainRibbon.Auswertung_Balkenfarbe.Enabled = False
                    If _MainRibbon.Auswertung_Hintergrundfarbe IsNot Nothing Then _MainRibbon.Auswertung_Hintergrundfarbe.Enabled = False
                    If _MainRibbon.Auswertung_ChartSeriesCombo IsNot Nothing Then _MainRibbon.Auswertung_ChartSeriesCombo.Enabled = False

                    _Ribbon.ButtonIsEnabled(6019) = False ' backgroundColorWithGradient
                    _Ribbon.ButtonIsEnabled(6020) = False ' 3dAnsicht
                    _Ribbon.ButtonIsEnabled(6022) = False ' Balkenarten
                    _Ribbon.ButtonIsEnabled(6028) = False ' showGridLines
                    _Ribbon.ButtonIsEnabled(6065) = False ' IsShowEqualDataPointDistance
                    _Ribbon.ButtonIsEnabled(6064) = False ' IsShowEqualDataPointDistance
                    _Ribbon.ButtonIsEnabled(6029) = False ' noGridLines
                    _Ribbon.ButtonIsEnabled(6030) = False ' ShowDiagrammCoordinates
                    _Ribbon.ButtonIsEnabled(6038) = False ' ShowDiagrammCoordinates
                    _Ribbon.ButtonIsEnabled(6044) = False ' Balkenrahmenart
                    ' This one check is still written from the options here, so it stays in step
                    ' with the settings without a control.
                    _Ribbon.ButtonIsChecked(6019) = Optionen.ChartSettings.IsGradientBackColor

                    _Ribbon.ButtonIsEnabled(6067) = False ' IsLegende_Gruppen
                    _Ribbon.ButtonIsEnabled(6068) = False ' IsLegende_Werte
                    _Ribbon.ButtonIsEnabled(6053) = False ' DisplayChartData
                    _Ribbon.ButtonIsEnabled(6049) = False ' stacked series
                End If

            ' Without the BatBase control only 8020 is disabled. Every other BatBase button keeps
            ' its earlier state.
            Case eModule.BatBase
                'BatBase
                If _BatBase Is Nothing Then
                    _Ribbon.ButtonIsEnabled(8020) = False ' sortFundpunkteLeft
                Else
                    _Ribbon.ButtonIsChecked(8009) = _BatBase.IsShowDetails ' details

                    _Ribbon.ButtonIsEnabled(8020) = _BatBase.IsShowDetails ' sortFundpunkteLeft
                    _Ribbon.ButtonIsChecked(8021) = _BatBase.Detailbereich_IsShowFilter ' filter
                    _Ribbon.ButtonIsChecked(8022) = _BatBase.Detailbereich_IsShowDetails ' details

                    _Ribbon.ButtonIsChecked(8023) = _BatBase.Detailbereich_IsShowErrors ' errors
                    _Ribbon.ButtonIsChecked(8024) = _BatBase.Detailbereich_IsShowMap ' map

                    ' New and duplicate ringing are both enabled and visible only while the
                    ' ringing is new. Groups 193 and 195 below use the same flag with opposite
                    ' values.
                    _Ribbon.ButtonIsEnabled(8015) = _BatBase.Beringung_IsNew ' new_beringung
                    _Ribbon.ButtonIsEnabled(8014) = _BatBase.Beringung_IsNew ' duplicate_beringung

                    _Ribbon.ButtonIsVisible(8015) = _BatBase.Beringung_IsNew ' new_beringung
                    _Ribbon.ButtonIsVisible(8014) = _BatBase.Beringung_IsNew ' duplicate_beringung

                    _Ribbon.ButtonIsEnabled(8016) = _BatBase.IsFilterActive ' resetFilter
                    _Ribbon.ButtonIsEnabled(8012) = _BatBase.HasFlugstrecke ' flugstrecke_delete
                    _Ribbon.ButtonIsEnabled(8011) = _BatBase.HasBeringung
                    _Ribbon.ButtonIsChecked(8013) = _BatBase.IsWriteProtected ' enable_write
                    ' Edit needs editing rights and an existing, not new, ringing. And evaluates
                    ' both sides.
                    _Ribbon.ButtonIsEnabled(8008) = _BatBase.CanEdit And Not _BatBase.Beringung_IsNew ' edit
                    _Ribbon.GroupIsVisible(193) = _BatBase.Beringung_IsNew
                    _Ribbon.GroupIsVisible(195) = Not _BatBase.Beringung_IsNew
                    ' Users without the BatBase place-editing right never get 8017 and 8003
                    ' updated here. Those buttons then keep whatever state they had before.
                    If _App.UserRights.AllowEditBatBaseOrte Then
                        _Ribbon.ButtonIsEnabled(8017) = _App.CanEditFileDataBase AndAlso _BatBase.CanEditBeringung AndAlso _BatBase.HasBeringung AndAlso Not _BatBase.Beringung_IsNew ' Beringung löschen
                        _Ribbon.ButtonIsEnabled(8003) = _App.CanEditFileDataBase AndAlso _BatBase.CanEdit AndAlso Not _BatBase.Beringung_IsNew ' save
                    End If
                End If

            ' Without the BirdBase control every action button is disabled and the details toggle
            ' is unchecked, so nothing can act on missing data.
            Case eModule.BirdBase
                'BirdBase
                If _BirdBase Is Nothing Then
                    _Ribbon.ButtonIsEnabled(10013) = False ' NeueBeringung
                    _Ribbon.ButtonIsEnabled(10009) = False ' Details
                    _Ribbon.ButtonIsChecked(10009) = False ' Details
                    _Ribbon.ButtonIsEnabled(10012) = False ' Beringung abspeichern
                    _Ribbon.ButtonIsEnabled(10008) = False ' Beringung duplizieren
                    _Ribbon.ButtonIsEnabled(10019) = False ' ZurückAufAlteDaten
                    _Ribbon.ButtonIsEnabled(10016) = False ' InsertOrt
                    _Ribbon.ButtonIsEnabled(10017) = False ' InsertEntnehmer
                    _Ribbon.ButtonIsEnabled(10018) = False ' KarteImport
                    _Ribbon.ButtonIsEnabled(10011) = False ' Aktualisieren
                    _Ribbon.ButtonIsEnabled(10022) = False ' VeraltendeNestliste

                Else
                    ' New ringing needs either existing ringing data or recoveries. Save needs
                    ' both, and several others need only one of them.
                    _Ribbon.ButtonIsEnabled(10013) = _BirdBase.HasBeringung Or _BirdBase.HasWiederfunde ' NeueBeringung
                    ' The caption flag is True only when recoveries exist without a ringing.
                    ' Example: HasBeringung False and HasWiederfunde True passes True; any case
                    ' with a ringing passes False.
                    SetBeringungButtonCaption(Not _BirdBase.HasBeringung And _BirdBase.HasWiederfunde)

                    _Ribbon.ButtonIsEnabled(10009) = True ' details
                    _Ribbon.ButtonIsChecked(10009) = _BirdBase.IsShowDetails ' details

                    ' Saving requires both parts of the record.
                    _Ribbon.ButtonIsEnabled(10012) = _BirdBase.HasWiederfunde And _BirdBase.HasBeringung ' Speichern
                    _Ribbon.ButtonIsEnabled(10008) = _BirdBase.HasBeringung ' NeueWiederfund
                    _Ribbon.ButtonIsEnabled(10019) = _BirdBase.HasWiederfunde ' ZurückAufAlteDaten
                    _Ribbon.ButtonIsEnabled(10016) = _BirdBase.HasBeringung ' InsertOrt
                    _Ribbon.ButtonIsEnabled(10017) = _BirdBase.HasWiederfunde ' InsertEntnehmer
                    _Ribbon.ButtonIsEnabled(10018) = _BirdBase.HasBeringung Or _BirdBase.HasWiederfunde ' KarteImport
                    _Ribbon.ButtonIsEnabled(10011) = _BirdBase.HasBeringung ' Aktualisieren
                    _Ribbon.ButtonIsEnabled(10022) = _BirdBase.IsShowDetails ' VeraltendeNestliste

                    _Ribbon.ButtonIsChecked(10023) = _BirdBase.Detailbereich_IsShowDetails ' DetailsDetailbereich
                    _Ribbon.ButtonIsChecked(10024) = _BirdBase.Detailbereich_IsShowErrors ' IsShowErrors
                    _Ribbon.ButtonIsChecked(10025) = _BirdBase.Detailbereich_IsShowLogs ' Logs
                    _Ribbon.ButtonIsChecked(10026) = _BirdBase.Detailbereich_IsShowBriefe ' Briefe
                    _Ribbon.ButtonIsChecked(10027) = _BirdBase.Detailbereich_IsShowMap ' Kartenausschnitt

                End If

            ' Export needs at least one data GUID. Setting the map as export is allowed whenever
            ' the export control exists.
            Case eModule.Kartenexport
                ' Kartenexport
                If _ExportMap Is Nothing Then
                    _Ribbon.ButtonIsEnabled(5902) = False ' setKarteAlsExport
                    _Ribbon.ButtonIsEnabled(5901) = False ' export
                Else
                    _Ribbon.ButtonIsEnabled(5901) = _ExportMap.GUIDs_Daten_Count > 0 ' export
                    _Ribbon.ButtonIsEnabled(5902) = True ' setKarteAlsExport
                End If

            Case eModule.Karte
                ' Karte
                _Ribbon.ButtonIsChecked(5750) = Optionen.AppSettings.IsShowTK25Gitter
                ' The TK25 grid check and the map-selection checks do not depend on _Karte, so
                ' they are refreshed before the null tests.
                RefreshKartenauswahlChecks()

                ' The key of the layer selected in the navigation bar decides which layer's icon
                ' settings are shown. A blank key means no layer is selected.
                Dim MapID As String = NavBarControlEx.SelectedLayerKey(eModule.Karte)

                ' With no selected layer or no map control, the history, mark and zoom buttons are
                ' unchecked or disabled.
                If MapID.Trim = "" OrElse _Karte Is Nothing Then
                    _Ribbon.ButtonIsChecked(5751) = False
                    _Ribbon.ButtonIsEnabled(5751) = False
                    _Ribbon.ButtonIsEnabled(5005) = False ' Mark
                    _Ribbon.ButtonIsEnabled(5004) = False ' Zoom
                Else
                    ' The history check reads the selected layer's properties. History and mark
                    ' are usable only in the map editor type.
                    _Ribbon.ButtonIsChecked(5751) = _Karte.LayerProperties(MapID).Icon_Verlauf
                    _Ribbon.ButtonIsEnabled(5751) = _Karte.MapType = eMapType.Karteneditor
                    _Ribbon.ButtonIsEnabled(5005) = (_Karte.MapType = eMapType.Karteneditor) ' Mark
                    ' Zoom works in the map editor, TK25 and raster map types.
                    _Ribbon.ButtonIsEnabled(5004) = (_Karte.MapType = eMapType.Karteneditor Or _Karte.MapType = eMapType.TK25) Or _Karte.MapType = eMapType.Rasterkarte ' Zoom
                End If

                ' Each button below is checked only when both the accuracy and the map type match
                ' its pair. No pair repeats, so at most one is checked. Example: TK25_Kreise with
                ' Kacheln_I checks only 5521.
                If _Karte IsNot Nothing Then
                    _Ribbon.ButtonIsChecked(5518) = (_Karte.Genauigkeit = eToleranz_Fundpunktkarte.Kacheln And
                        _Karte.MapType = eMapType.TK25) ' TK25
                    _Ribbon.ButtonIsChecked(5520) = (_Karte.Genauigkeit = eToleranz_Fundpunktkarte.Kacheln And
                        _Karte.MapType = eMapType.TK25_Kreise) ' TK25

                    _Ribbon.ButtonIsChecked(5519) = (_Karte.Genauigkeit = eToleranz_Fundpunktkarte.Kacheln_I And
                        _Karte.MapType = eMapType.TK25) ' TK25_I
                    _Ribbon.ButtonIsChecked(5521) =
                        (_Karte.Genauigkeit = eToleranz_Fundpunktkarte.Kacheln_I And
                        _Karte.MapType = eMapType.TK25_Kreise) ' TK25_I

                    _Ribbon.ButtonIsChecked(5524) =
                        (_Karte.Genauigkeit = eToleranz_Fundpunktkarte.Kacheln And
                        _Karte.MapType = eMapType.Rasterkarte) ' Rasterkarte
                    _Ribbon.ButtonIsChecked(5523) =
                        (_Karte.Genauigkeit = eToleranz_Fundpunktkarte.Kacheln_I And
                        _Karte.MapType = eMapType.Rasterkarte) ' Rasterkarte_I
                    _Ribbon.ButtonIsChecked(5522) =
                        (_Karte.Genauigkeit = eToleranz_Fundpunktkarte.ZweiMeter And
                        _Karte.MapType = eMapType.Rasterkarte) ' Rasterkarte_Plain

                    _Ribbon.ButtonIsChecked(5514) = (_Karte.Genauigkeit = eToleranz_Fundpunktkarte.Kacheln And
                        _Karte.MapType = eMapType.StreetView)
                    _Ribbon.ButtonIsChecked(5515) = (_Karte.Genauigkeit = eToleranz_Fundpunktkarte.Kacheln_I And
                        _Karte.MapType = eMapType.StreetView)
                    _Ribbon.ButtonIsChecked(5516) = (_Karte.Genauigkeit = eToleranz_Fundpunktkarte.Kacheln And
                        _Karte.MapType = eMapType.Katastermaps) ' Katastermaps
                    _Ribbon.ButtonIsChecked(5517) = (_Karte.Genauigkeit = eToleranz_Fundpunktkarte.Kacheln_I And
                        _Karte.MapType = eMapType.Katastermaps) ' Katastermaps_I

                    _Ribbon.ButtonIsChecked(5507) = _Karte.Genauigkeit = eToleranz_Fundpunktkarte.ZweiMeter And
                        _Karte.MapType = eMapType.Karteneditor ' 2m

                    _Ribbon.ButtonIsChecked(5508) = _Karte.Genauigkeit = eToleranz_Fundpunktkarte.FuenfzigMeter And
                        _Karte.MapType = eMapType.Karteneditor ' 50m

                    _Ribbon.ButtonIsChecked(5509) = _Karte.Genauigkeit = eToleranz_Fundpunktkarte.HundertMeter And
                        _Karte.MapType = eMapType.Karteneditor ' 100m

                    _Ribbon.ButtonIsChecked(5510) = _Karte.Genauigkeit = eToleranz_Fundpunktkarte.FuenfhundertMeter And
                        _Karte.MapType = eMapType.Karteneditor ' 500m

                    _Ribbon.ButtonIsChecked(5511) = _Karte.Genauigkeit = eToleranz_Fundpunktkarte.EinKilometer And
                        _Karte.MapType = eMapType.Karteneditor ' 1km

                    _Ribbon.ButtonIsChecked(5512) = _Karte.Genauigkeit = eToleranz_Fundpunktkarte.Kacheln_I And
                        _Karte.MapType = eMapType.Karteneditor ' Kacheln_I

                    _Ribbon.ButtonIsChecked(5513) = _Karte.Genauigkeit = eToleranz_Fundpunktkarte.Kacheln And
                        _Karte.MapType = eMapType.Karteneditor ' Kacheln

                    ' Here the layer must also exist in the map. The icon size buttons compare one
                    ' value, so at most one is checked; a size with no button leaves all
                    ' unchecked.
                    If Not MapID.Trim = "" AndAlso _Karte.ExistLayer(MapID) Then
                        Dim IconSize = _Karte.LayerProperties(MapID).Icon_Groesse
                        _Ribbon.ButtonIsChecked(5608) = IconSize = eFundpunkteSize.Size05
                        _Ribbon.ButtonIsChecked(5610) = IconSize = eFundpunkteSize.Size10
                        _Ribbon.ButtonIsChecked(5612) = IconSize = eFundpunkteSize.Size20
                        _Ribbon.ButtonIsChecked(5614) = IconSize = eFundpunkteSize.Size30
                        _Ribbon.ButtonIsChecked(5616) = IconSize = eFundpunkteSize.Size40
                        _Ribbon.ButtonIsChecked(5618) = IconSize = eFundpunkteSize.Size50
                        _Ribbon.ButtonIsChecked(5620) = IconSize = eFundpunkteSize.Size60
                        _Ribbon.ButtonIsChecked(5624) = IconSize = eFundpunkteSize.Size80
                        _Ribbon.ButtonIsChecked(5628) = IconSize = eFundpunkteSize.Size100
                        _Ribbon.ButtonIsChecked(5632) = IconSize = eFundpunkteSize.Size125
                        _Ribbon.ButtonIsChecked(5636) = IconSize = eFundpunkteSize.Size150

                        ' The symbol buttons compare the layer's Icon_Farbe value with eFundpunkte
                        ' members. Each button has its own member, so at most one is checked.
                        Dim SymbolForm = _Karte.LayerProperties(MapID).Icon_Farbe

                        _Ribbon.ButtonIsChecked(5701) = SymbolForm = eFundpunkte.kreis01
                        _Ribbon.ButtonIsChecked(5710) = SymbolForm = eFundpunkte.kreis13
                        _Ribbon.ButtonIsChecked(5711) = SymbolForm = eFundpunkte.kreis18
                        _Ribbon.ButtonIsChecked(5709) = SymbolForm = eFundpunkte.kreis14
                        _Ribbon.ButtonIsChecked(5702) = SymbolForm = eFundpunkte.kreis02
                        _Ribbon.ButtonIsChecked(5704) = SymbolForm = eFundpunkte.kreis03
                        _Ribbon.ButtonIsChecked(5707) = SymbolForm = eFundpunkte.kreis15
                        _Ribbon.ButtonIsChecked(5703) = SymbolForm = eFundpunkte.kreis16
                        _Ribbon.ButtonIsChecked(5714) = SymbolForm = eFundpunkte.kreis20
                        _Ribbon.ButtonIsChecked(5713) = SymbolForm = eFundpunkte.kreis12
                        _Ribbon.ButtonIsChecked(5705) = SymbolForm = eFundpunkte.kreis17
                    End If
                End If

            ' 4501 is unchecked and group 134 shown before the null test, so these defaults apply
            ' even when the group control is missing.
            Case eModule.Gruppenansicht
                ' Gruppe
                _Ribbon.ButtonIsChecked(4501) = False ' neueGruppe
                _Ribbon.GroupIsVisible(134) = True ' EditButtons default
                ' A missing group control returns from the whole method and skips the common tail
                ' after the Select.
                If _Gruppe Is Nothing Then Return
                _Ribbon.ButtonIsChecked(4501) = _Gruppe.IsWriteProtected ' neueGruppe
                _Ribbon.ButtonIsEnabled(4503) = True ' delete
                _Ribbon.ButtonIsEnabled(4504) = True ' edit
                ' Group 132 is shown only while the group is new. The 4501 check mirrors the
                ' write-protection flag.
                _Ribbon.GroupIsVisible(132) = _Gruppe.Group_IsNew ' CmdMenu

                _Ribbon.ButtonIsChecked(4508) = _Gruppe.IsShowZusatzfelder ' setEntwurf

                ' Copying together with the place needs a non-empty place GUID, as judged by
                ' clsGlobalFunctions.GUID_Empty.
                _Ribbon.ButtonIsEnabled(4506) = Not clsGlobalFunctions.GUID_Empty(_Gruppe.GUID_Ort) ' KopierenAndOrt

                _Ribbon.ButtonIsChecked(30502) = _Gruppe.IsShowAdditionalFields ' AdditionalFields <--- #ScreenSettings
                _Ribbon.ButtonIsChecked(30501) = _Gruppe.IsShowDetails ' Details
                _Ribbon.ButtonIsChecked(30506) = _Gruppe.IsShowGeographischeElemente ' GeografischeElemente
                _Ribbon.ButtonIsChecked(30505) = _Gruppe.IsShowMap ' Map
                _Ribbon.ButtonIsChecked(30503) = _Gruppe.IsShowFiles ' Files
                _Ribbon.ButtonIsChecked(30504) = _Gruppe.IsShowKorrekturElemente ' KorrekturElemente
                _Ribbon.ButtonIsVisible(30504) = _App.Version.AppType > clsEnums.eAppType.FrontendOberste ' Korrekturliste
                _Ribbon.ButtonIsChecked(30507) = _Gruppe.IsShowInfoArt ' IsShowInfoArt
                _Ribbon.ButtonIsChecked(30508) = _Gruppe.IsShowInfoBeobachtung ' IsShowInfoBeobachtung
                _Ribbon.ButtonIsChecked(30509) = _Gruppe.IsShowInfoWetter ' IsShowInfoWetter
                _Ribbon.ButtonIsVisible(30509) = _App.Version.AppType = clsEnums.eAppType.Entwicklung ' IsShowInfoWetter

                ' View Kontrollelemente #ScreenSettingsGruppe
                _Ribbon.ButtonIsChecked(30133) = Optionen.ViewControlSettingsGroup.IsBestimmer
                _Ribbon.ButtonIsChecked(30113) = Optionen.ViewControlSettingsGroup.IsWeitereBeobachter
                _Ribbon.ButtonIsChecked(30117) = Optionen.ViewControlSettingsGroup.IsDatumsgenauigkeit
                _Ribbon.ButtonIsChecked(30135) = Optionen.ViewControlSettingsGroup.IsSammlung
                _Ribbon.ButtonIsChecked(30111) = Optionen.ViewControlSettingsGroup.IsQuelle
                _Ribbon.ButtonIsChecked(30112) = Optionen.ViewControlSettingsGroup.IsHerkunft

                _Ribbon.ButtonIsChecked(30116) = Optionen.ViewControlSettingsGroup.IsFlagService
                _Ribbon.ButtonIsChecked(30114) = Optionen.ViewControlSettingsGroup.IsHerausgabe
                _Ribbon.ButtonIsChecked(30115) = Optionen.ViewControlSettingsGroup.IsVerwendung
                _Ribbon.ButtonIsChecked(30119) = Optionen.ViewControlSettingsGroup.IsAllochthonie
                _Ribbon.ButtonIsChecked(30122) = Optionen.ViewControlSettingsGroup.IsAnzahlBluehend
                _Ribbon.ButtonIsChecked(30121) = Optionen.ViewControlSettingsGroup.IsAnzahlMaennlichWeiblich
                _Ribbon.ButtonIsChecked(30123) = Optionen.ViewControlSettingsGroup.IsAnzahlDetails
                _Ribbon.ButtonIsChecked(30120) = Optionen.ViewControlSettingsGroup.IsEinheit
                _Ribbon.ButtonIsChecked(30129) = Optionen.ViewControlSettingsGroup.IsNachweissicherheit
                _Ribbon.ButtonIsChecked(30118) = Optionen.ViewControlSettingsGroup.IsQualitaet
                _Ribbon.ButtonIsChecked(30125) = Optionen.ViewControlSettingsGroup.IsNachweistyp
                _Ribbon.ButtonIsChecked(30126) = Optionen.ViewControlSettingsGroup.IsVerhalten
                _Ribbon.ButtonIsChecked(30127) = Optionen.ViewControlSettingsGroup.IsReproduktion
                _Ribbon.ButtonIsChecked(30128) = Optionen.ViewControlSettingsGroup.IsAnzahl
                _Ribbon.ButtonIsChecked(30132) = Optionen.ViewControlSettingsGroup.IsBiotop
                _Ribbon.ButtonIsChecked(30131) = Optionen.ViewControlSettingsGroup.IsHoehe
                _Ribbon.ButtonIsChecked(30130) = Optionen.ViewControlSettingsGroup.IsRegion

                _Ribbon.ButtonIsChecked(30134) = Optionen.ViewControlSettingsGroup.IsShapeInformationen
                _Ribbon.ButtonIsChecked(30136) = Optionen.ViewControlSettingsGroup.IsSynonymeNummer
            Case eModule.Korrekturliste
                ' KorrekturElemente
                If _KorrekturElemente IsNot Nothing Then
                    _Ribbon.ButtonIsChecked(9253) = _KorrekturElemente.Filter_ID_Status = clsEnums.eKorrekturElementStatus.Ueberarbeitet ' Ueberarbeitet
                    _Ribbon.ButtonIsChecked(9252) = _KorrekturElemente.Filter_ID_Status = clsEnums.eKorrekturElementStatus.AbgelehntVomBearbeiter ' AbgelehntVomBearbeiter
                    _Ribbon.ButtonIsChecked(9251) = _KorrekturElemente.Filter_ID_Status = clsEnums.eKorrekturElementStatus.AbgelehntVomHauptbearbeiter ' AbgelehntVomHauptbearbeiter
                    ' Three status buttons compare one filter value, so at most one is checked.
                    ' Delete-filter is enabled when the status filter is above -1.
                    _Ribbon.ButtonIsEnabled(9250) = _KorrekturElemente.Filter_ID_Status > -1 ' deleteFilterAndSort
                Else
                    _Ribbon.ButtonIsChecked(9253) = False  ' Ueberarbeitet
                    _Ribbon.ButtonIsChecked(9252) = False  ' AbgelehntVomBearbeiter
                    _Ribbon.ButtonIsChecked(9251) = False  ' AbgelehntVomHauptbearbeiter
                    _Ribbon.ButtonIsEnabled(9250) = False ' deleteFilterAndSort
                End If


            ' Most FFH monitoring actions are enabled only on the Eingabe page. Saving, refreshing
            ' and adding use the control's own capability flags.
            Case eModule.FFHMonitoring
                If _FFHMonitoring IsNot Nothing Then
                    ' FFH-Monitoring
                    _Ribbon.ButtonIsEnabled(9603) = _FFHMonitoring.CanStore ' saveData
                    _Ribbon.ButtonIsEnabled(9604) = _FFHMonitoring.CanStore ' saveLines
                    _Ribbon.ButtonIsEnabled(9605) = _FFHMonitoring.CanStore ' saveValues
                    _Ribbon.ButtonIsEnabled(9606) = (_FFHMonitoring.CanShowOtherData)  ' refreshAllData
                    ' These view options share the Eingabe page rule. Their checks mirror the
                    ' control's flags, even when disabled.
                    _Ribbon.ButtonIsEnabled(9626) = _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe ' ShowAll7Lines
                    _Ribbon.ButtonIsEnabled(9607) = _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe ' IsShowGesamtbewertungen
                    _Ribbon.ButtonIsEnabled(9608) = _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe ' IsShowParameterInfos
                    _Ribbon.ButtonIsEnabled(9618) = _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe ' IsShowOrtsdaten
                    _Ribbon.ButtonIsEnabled(9611) = _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe ' IsShowZusatzinfos
                    _Ribbon.ButtonIsEnabled(9619) = _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe ' IsShowEmptyParameters

                    _Ribbon.ButtonIsChecked(9607) = _FFHMonitoring.IsShowGesamtbewertungen ' IsShowGesamtbewertungen
                    _Ribbon.ButtonIsChecked(9608) = _FFHMonitoring.IsShowParameterInfos ' IsShowParameterInfos
                    _Ribbon.ButtonIsChecked(9618) = _FFHMonitoring.IsShowOrtsdaten ' IsShowOrtsdaten
                    _Ribbon.ButtonIsChecked(9611) = _FFHMonitoring.IsShowZusatzinfos ' IsShowZusatzinfos
                    _Ribbon.ButtonIsChecked(9619) = _FFHMonitoring.IsShowEmptyParameters ' IsShowEmptyParameters

                    _Ribbon.ButtonIsEnabled(9609) = True ' Einstufung nach EHZ
                    _Ribbon.ButtonIsEnabled(9610) = True ' Einstufung nach GA-Wert
                    ' The two classification buttons compare one monitoring type, so at most one
                    ' is checked. Both stay enabled while the control exists.
                    _Ribbon.ButtonIsChecked(9609) = _FFHMonitoring.MonitoringType = ctlFFHMonitoring.eMonitoringType.EHZ ' Einstufung nach EHZ
                    _Ribbon.ButtonIsChecked(9610) = _FFHMonitoring.MonitoringType = ctlFFHMonitoring.eMonitoringType.GA ' Einstufung nach GA-Wert
                    ' The two analysis items are the reverse of each other: EHZ shows the species
                    ' item, GA shows the LRT item.
                    If _MainRibbon.Monitoring_AuswertungArten IsNot Nothing Then _MainRibbon.Monitoring_AuswertungArten.Visible = _FFHMonitoring.MonitoringType = ctlFFHMonitoring.eMonitoringType.EHZ
                    If _MainRibbon.Monitoring_AuswertungLRT IsNot Nothing Then _MainRibbon.Monitoring_AuswertungLRT.Visible = _FFHMonitoring.MonitoringType = ctlFFHMonitoring.eMonitoringType.GA
                    ' Deleting is also allowed on the overview page. Previous and next need both
                    ' the navigation flag and the Eingabe page.
                    _Ribbon.ButtonIsEnabled(9601) = _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe Or _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Uebersicht ' DeleteAllBueff
                    _Ribbon.ButtonIsEnabled(9600) = _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe Or _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Uebersicht ' deleteBueff
                    _Ribbon.ButtonIsEnabled(9602) = _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe ' NewBeobachtung
                    _Ribbon.ButtonIsEnabled(9615) = _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe ' setFlurnummer
                    _Ribbon.ButtonIsEnabled(9614) = _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe ' deleteFlurnummern
                    _Ribbon.ButtonIsEnabled(9613) = _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe ' ZumFundpunktverlaufWechseln
                    _Ribbon.ButtonIsEnabled(9612) = _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe ' Schreibschutz
                    _Ribbon.ButtonIsChecked(9612) = _FFHMonitoring.IsWriteProtected ' Schreibschutz
                    _Ribbon.ButtonIsEnabled(9624) = (_FFHMonitoring.CanAddBeobachtung) ' AddBeobachtung
                    _Ribbon.ButtonIsEnabled(9616) = (_FFHMonitoring.CanNavigatePrev And _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe) ' Previous
                    _Ribbon.ButtonIsEnabled(9617) = (_FFHMonitoring.CanNavigateNext And _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe) ' Next
                    ' The overview button is enabled only in EHZ mode. The other two page buttons
                    ' are always enabled with the control.
                    _Ribbon.ButtonIsEnabled(9620) = (_FFHMonitoring.MonitoringType = ctlFFHMonitoring.eMonitoringType.EHZ)  ' Übersicht
                    _Ribbon.ButtonIsEnabled(9621) = True  ' Monitoringdaten
                    _Ribbon.ButtonIsEnabled(9623) = True  ' Orte
                    ' The three page buttons compare one SelectedPage value: 9620 with Uebersicht,
                    ' 9621 with Eingabe, 9623 with Monitoringdaten. At most one is checked.
                    _Ribbon.ButtonIsChecked(9620) = _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Uebersicht ' Übersicht
                    _Ribbon.ButtonIsChecked(9621) = _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Eingabe  ' Monitoringdaten
                    _Ribbon.ButtonIsChecked(9623) = _FFHMonitoring.SelectedPage = ctlFFHMonitoringArten.ePages_FFHMonitoring.Monitoringdaten  ' Orte
                    ' The header shows the control's two texts. The Else branch passes two empty
                    ' strings instead.
                    ModulBeschriftungMonitoring(_FFHMonitoring.HeaderText, _FFHMonitoring.HeaderAdditionalText)
                Else
                    ' Without the control, every monitoring action is disabled and the
                    ' write-protection check cleared. The header is then written with empty texts.
                    Dim Text1 = ""
                    Dim Text2 = ""

                    _Ribbon.ButtonIsEnabled(9603) = False ' saveData
                    _Ribbon.ButtonIsEnabled(9604) = False ' saveLines
                    _Ribbon.ButtonIsEnabled(9605) = False ' saveValues
                    _Ribbon.ButtonIsEnabled(9606) = False  ' refreshAllData
                    _Ribbon.ButtonIsEnabled(9626) = False  ' ShowAll7Lines
                    _Ribbon.ButtonIsEnabled(9607) = False  ' IsShowGesamtbewertungen
                    _Ribbon.ButtonIsEnabled(9608) = False  ' IsShowParameterInfos
                    _Ribbon.ButtonIsEnabled(9618) = False  ' IsShowOrtsdaten
                    _Ribbon.ButtonIsEnabled(9611) = False ' IsShowZusatzinfos
                    _Ribbon.ButtonIsEnabled(9619) = False ' IsShowEmptyParameters

                    _Ribbon.ButtonIsEnabled(9609) = False ' Einstufung nach EHZ
                    _Ribbon.ButtonIsEnabled(9610) = False ' Einstufung nach GA-Wert

                    _Ribbon.ButtonIsEnabled(9601) = False  ' DeleteAllBueff
                    _Ribbon.ButtonIsEnabled(9600) = False ' deleteBueff
                    _Ribbon.ButtonIsEnabled(9602) = False  ' NewBeobachtung
                    _Ribbon.ButtonIsEnabled(9615) = False  ' setFlurnummer
                    _Ribbon.ButtonIsEnabled(9614) = False  ' deleteFlurnummern
                    _Ribbon.ButtonIsEnabled(9613) = False  ' ZumFundpunktverlaufWechseln
                    _Ribbon.ButtonIsEnabled(9612) = False  ' Schreibschutz
                    _Ribbon.ButtonIsChecked(9612) = False  ' Schreibschutz
                    _Ribbon.ButtonIsEnabled(9624) = False  ' AddBeobachtung
                    _Ribbon.ButtonIsEnabled(9616) = False  ' Previous
                    _Ribbon.ButtonIsEnabled(9617) = False  ' Next

                    _Ribbon.ButtonIsEnabled(9620) = False  ' Übersicht
                    _Ribbon.ButtonIsEnabled(9621) = False  ' Monitoringdaten
                    _Ribbon.ButtonIsEnabled(9623) = False  ' Orte

                    ModulBeschriftungMonitoring(Text1, Text2)
                End If


            ' With the control, editing groups 319 and 317 are shown and the basic actions
            ' enabled. The Else branch hides both groups and disables those actions, but leaves
            ' save and view buttons as they were.
            Case eModule.Fischkataster
                ' Fischkataster
                If _Fischkataster IsNot Nothing Then

                    _Ribbon.ButtonIsEnabled(9322) = True ' WriteProtected
                    _Ribbon.ButtonIsEnabled(9326) = True ' IsShowZusatzfelder
                    _Ribbon.ButtonIsEnabled(9325) = True ' Beobachtung_new
                    _Ribbon.ButtonIsEnabled(9327) = True ' BeobachtungKopieren, auch wenn editiert, wird nur kopiert.
                    _Ribbon.ButtonIsEnabled(9332) = True ' IsPanelSearchVisible
                    _Ribbon.ButtonIsEnabled(9334) = True ' IsPanelSearchVisible

                    _Ribbon.ButtonIsEnabled(9303) = True ' OrtComplete insert right beobachtung
                    _Ribbon.ButtonIsEnabled(9304) = True ' OrtComplete delete right beobachtung
                    _Ribbon.ButtonIsEnabled(9302) = True ' OrtGPS insert right beobachtung

                    _Ribbon.GroupIsVisible(319) = True
                    _Ribbon.GroupIsVisible(317) = True

                    _Ribbon.ButtonIsChecked(9322) = _Fischkataster.IsWriteProtected ' WriteProtected
                    _Ribbon.ButtonIsChecked(9326) = _Fischkataster.IsShowZusatzfelder  ' IsShowZusatzfelder
                    _Ribbon.ButtonIsChecked(9332) = _Fischkataster.DetailModus = Fischkataster.eDetailModus.uo_weg_im_navigator  ' IsPanelSearchVisible
                    _Ribbon.ButtonIsChecked(9334) = _Fischkataster.DetailModus = Fischkataster.eDetailModus.uo_weg_im_detailbereich      ' IsPanelSearchVisible

                    ' All three save variants depend on CanEdit.
                    _Ribbon.ButtonIsEnabled(9323) = _Fischkataster.CanEdit ' Speichern
                    _Ribbon.ButtonIsVisible(9323) = True ' Speichern
                    _Ribbon.ButtonIsEnabled(9324) = _Fischkataster.CanEdit ' SpeichernUndNeu
                    _Ribbon.ButtonIsEnabled(9335) = _Fischkataster.CanEdit ' SpeichernUndAbblenden

                    ' 9324 and 9335 use opposite values of Aufnahme_IsNew, so exactly one save
                    ' variant is visible.
                    _Ribbon.ButtonIsVisible(9324) = _Fischkataster.Aufnahme_IsNew ' SpeichernUndNeu
                    _Ribbon.ButtonIsVisible(9335) = Not _Fischkataster.Aufnahme_IsNew ' SpeichernUndAbblenden

                    _Ribbon.ButtonIsEnabled(9336) = True ' FischAufnahme
                    _Ribbon.ButtonIsVisible(9336) = True ' FischAufnahme
                    _Ribbon.ButtonIsEnabled(9338) = True ' Fischbestandssicht
                    _Ribbon.ButtonIsVisible(9338) = True ' Fischbestandssicht

                    _Ribbon.ButtonIsEnabled(9301) = True ' Evtl. bereits vorhandene Ortsdaten mit Insert beibehalten
                    _Ribbon.ButtonIsChecked(9301) = _Fischkataster.IsPreserveOrt

                    _Ribbon.ButtonIsChecked(9328) = _Fischkataster.IsShowAdditionalFields ' AdditionalFields
                    _Ribbon.ButtonIsChecked(9329) = _Fischkataster.IsShowDetails ' Details
                    _Ribbon.ButtonIsChecked(9340) = _Fischkataster.IsShowGeographischeElemente ' GeografischeElemente
                    _Ribbon.ButtonIsChecked(9331) = _Fischkataster.IsShowFiles ' Files
                    _Ribbon.ButtonIsChecked(9330) = _Fischkataster.IsShowKorrekturElemente ' KorrekturElemente
                    _Ribbon.ButtonIsVisible(9330) = _App.Version.AppType > clsEnums.eAppType.FrontendOberste ' Korrekturliste
                    _Ribbon.ButtonIsChecked(9339) = _Fischkataster.IsShowMap ' Map

                    _Ribbon.ButtonIsChecked(9341) = _Fischkataster.IsShowInfoArt ' Infos Art
                    _Ribbon.ButtonIsChecked(9342) = _Fischkataster.IsShowInfoBeobachtung ' Infos Beobachtung
                    _Ribbon.ButtonIsChecked(9343) = _Fischkataster.IsShowInfoWetter ' Infos Wetter
                    _Ribbon.ButtonIsVisible(9343) = _App.Version.AppType = clsEnums.eAppType.Entwicklung ' Infos Wetter

                Else
                    ' Save 9323, 9324 and 9335 and the view checks are not written in this branch
                    ' and keep their earlier states.
                    _Ribbon.GroupIsVisible(319) = False
                    _Ribbon.GroupIsVisible(317) = False

                    _Ribbon.ButtonIsEnabled(9322) = False ' WriteProtected
                    _Ribbon.ButtonIsEnabled(9326) = False ' IsShowZusatzfelder
                    _Ribbon.ButtonIsEnabled(9325) = False ' Beobachtung_new
                    _Ribbon.ButtonIsEnabled(9327) = False ' BeobachtungKopieren
                    _Ribbon.ButtonIsEnabled(9332) = False ' IsPanelSearchVisible
                    _Ribbon.ButtonIsEnabled(9334) = False ' IsPanelSearchVisible

                    _Ribbon.ButtonIsEnabled(9303) = False ' OrtComplete insert right beobachtung
                    _Ribbon.ButtonIsEnabled(9304) = False ' OrtComplete delete right beobachtung
                    _Ribbon.ButtonIsEnabled(9302) = False ' OrtGPS insert right beobachtung

                End If

            ' With the add-in control, the basic actions are enabled and group 172 shown. Which
            ' add-in-specific buttons appear depends on AddInType.
            Case eModule.Erweiterungen
                ' Zusatzmodule
                If _Zusatzmodule IsNot Nothing Then

                    _Ribbon.ButtonIsEnabled(8601) = True ' WriteProtected
                    _Ribbon.ButtonIsEnabled(8605) = True ' IsShowZusatzfelder
                    _Ribbon.ButtonIsEnabled(8621) = True ' AddInAuswahlCombo
                    _Ribbon.ButtonIsEnabled(8622) = True ' AddInAuswahl

                    _Ribbon.ButtonIsEnabled(8606) = True ' Vorlagen Laden
                    _Ribbon.ButtonIsEnabled(8611) = True ' Beobachtung_new
                    _Ribbon.ButtonIsEnabled(8602) = True ' Speichern
                    _Ribbon.ButtonIsEnabled(8603) = True ' SpeichernUndNeu
                    _Ribbon.ButtonIsEnabled(8604) = True ' SpeichernUndAbblenden
                    ' Buttons 8610, 8623 to 8625 and 8640 appear only for AquaEis. 8613 and 8633
                    ' appear only for Biberkartierung.
                    _Ribbon.ButtonIsVisible(8610) = _Zusatzmodule.AddInType = clsEnums.eAddInType.AquaEis
                    _Ribbon.ButtonIsVisible(8613) = _Zusatzmodule.AddInType = clsEnums.eAddInType.Biberkartierung ' ValidationBiberKartierung

                    _Ribbon.GroupIsVisible(172) = True

                    _Ribbon.ButtonIsChecked(8601) = _Zusatzmodule.IsWriteProtected ' WriteProtected
                    _Ribbon.ButtonIsChecked(8605) = _Zusatzmodule.IsShowZusatzfelder ' IsShowZusatzfelder

                    _Ribbon.ButtonIsVisible(8624) = _Zusatzmodule.AddInType = clsEnums.eAddInType.AquaEis
                    _Ribbon.ButtonIsVisible(8623) = _Zusatzmodule.AddInType = clsEnums.eAddInType.AquaEis
                    _Ribbon.ButtonIsVisible(8625) = _Zusatzmodule.AddInType = clsEnums.eAddInType.AquaEis
                    _Ribbon.ButtonIsVisible(8626) = _Zusatzmodule.AddInType = clsEnums.eAddInType.TK25
                    _Ribbon.ButtonIsVisible(8633) = _Zusatzmodule.AddInType = clsEnums.eAddInType.Biberkartierung

                    _Ribbon.ButtonIsVisible(8627) = _Zusatzmodule.AddInType = clsEnums.eAddInType.WolfTK25
                    ' 8628 is shown for two add-in types, FEHLER_LM and WolsmonitoringData.
                    _Ribbon.ButtonIsVisible(8628) = _Zusatzmodule.AddInType = clsEnums.eAddInType.FEHLER_LM Or
                        _Zusatzmodule.AddInType = clsEnums.eAddInType.WolsmonitoringData

                    _Ribbon.ButtonIsVisible(8640) = _Zusatzmodule.AddInType = clsEnums.eAddInType.AquaEis

                    ' AquaEis and Initialwert both show the three export buttons. Every other
                    ' add-in type hides them.
                    Select Case _Zusatzmodule.AddInType
                        Case clsEnums.eAddInType.AquaEis
                            _Ribbon.ButtonIsVisible(8629) = True ' Exportausschnitt
                            _Ribbon.ButtonIsVisible(8630) = True ' Exportgewässer
                            _Ribbon.ButtonIsVisible(8631) = True ' Jet Register
                        Case clsEnums.eAddInType.Initialwert
                            _Ribbon.ButtonIsVisible(8629) = True ' Exportausschnitt
                            _Ribbon.ButtonIsVisible(8630) = True ' Exportgewässer
                            _Ribbon.ButtonIsVisible(8631) = True ' Jet Register
                        Case Else
                            _Ribbon.ButtonIsVisible(8629) = False ' Exportausschnitt
                            _Ribbon.ButtonIsVisible(8630) = False ' Exportgewässer
                            _Ribbon.ButtonIsVisible(8631) = False ' Jet Register
                    End Select

                    ' 8634 is shown and enabled only for Biberkartierung. Other types hide it
                    ' without changing its enabled state.
                    Select Case _Zusatzmodule.AddInType
                        Case clsEnums.eAddInType.Biberkartierung
                            _Ribbon.ButtonIsVisible(8634) = True ' Ortsdaten
                            _Ribbon.ButtonIsEnabled(8634) = True ' Ortsdaten
                        Case Else
                            _Ribbon.ButtonIsVisible(8634) = False ' Ortsdaten
                    End Select

                    ' These checks compare one DetailModus value, so at most one detail button is
                    ' checked, including hidden ones.
                    _Ribbon.ButtonIsChecked(8624) = _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.FischMittelAnzeigen ' FischMittelAnzeigen
                    _Ribbon.ButtonIsChecked(8623) = _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.FischLaichzeitAnzeigen ' FischLaichzeitAnzeigen
                    _Ribbon.ButtonIsChecked(8625) = _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.FischGrundnetzAnzeigen ' FischGrundnetzAnzeigen
                    _Ribbon.ButtonIsChecked(8626) = _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.Userdaten ' Label
                    _Ribbon.ButtonIsChecked(8633) = _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.infos_dtk_biber ' Label
                    _Ribbon.ButtonIsChecked(8627) = _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.wolfMessbilder ' Label
                    _Ribbon.ButtonIsChecked(8628) = _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.fehler ' Label
                    _Ribbon.ButtonIsChecked(8621) = _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.AddInAuswahl ' AddInAuswahl
                    _Ribbon.ButtonIsChecked(8622) = _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.Informationen ' Informationen

                    _Ribbon.ButtonIsChecked(8629) = _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.infos_ausschnitt ' Exportausschnitt
                    _Ribbon.ButtonIsChecked(8630) = _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.infos_fischWandert ' Exportgewässer
                    _Ribbon.ButtonIsChecked(8631) = _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.infos_umfrage ' Jet Register

                    _Ribbon.ButtonIsChecked(8634) = _Zusatzmodule.DetailModus = Zusatzmodule.eDetailModus.infos_biberrevier

                    _Ribbon.ButtonIsChecked(30702) = _Zusatzmodule.IsShowAdditionalFields  ' AdditionalFields
                    _Ribbon.ButtonIsChecked(30701) = _Zusatzmodule.IsShowDetails ' Details
                    _Ribbon.ButtonIsChecked(30706) = _Zusatzmodule.IsShowGeographischeElemente ' GeografischeElemente

                    _Ribbon.ButtonIsChecked(30705) = _Zusatzmodule.IsShowMap ' Map
                    _Ribbon.ButtonIsChecked(30703) = _Zusatzmodule.IsShowFiles ' Files
                    _Ribbon.ButtonIsChecked(30704) = _Zusatzmodule.IsShowKorrekturElemente ' KorrekturElemente
                    _Ribbon.ButtonIsVisible(30704) = _App.Version.AppType > clsEnums.eAppType.FrontendOberste ' Korrekturliste
                    _Ribbon.ButtonIsChecked(30707) = _Zusatzmodule.IsShowInfoArt ' IsShowInfoArt
                    _Ribbon.ButtonIsChecked(30708) = _Zusatzmodule.IsShowInfoBeobachtung ' IsShowInfoBeobachtung
                    _Ribbon.ButtonIsChecked(30709) = _Zusatzmodule.IsShowInfoWetter ' IsShowInfoWetter
                    _Ribbon.ButtonIsVisible(30709) = _App.Version.AppType = clsEnums.eAppType.Entwicklung ' IsShowInfoWetter
                Else
                    ' Without the add-in control, group 172 and the type-specific buttons are
                    ' hidden and actions disabled. The view checks keep their earlier states.
                    _Ribbon.GroupIsVisible(172) = False

                    _Ribbon.ButtonIsVisible(8610) = False
                    _Ribbon.ButtonIsVisible(8613) = False ' ValidationBiberKartierung

                    _Ribbon.ButtonIsEnabled(8601) = False ' WriteProtected
                    _Ribbon.ButtonIsEnabled(8605) = False ' IsShowZusatzfelder
                    _Ribbon.ButtonIsEnabled(8606) = False ' Vorlagen Laden
                    _Ribbon.ButtonIsEnabled(8611) = False ' Beobachtung_new
                    _Ribbon.ButtonIsEnabled(8602) = False ' Speichern
                    _Ribbon.ButtonIsEnabled(8603) = False ' SpeichernUndNeu
                    _Ribbon.ButtonIsEnabled(8604) = False ' SpeichernUndAbblenden

                    _Ribbon.ButtonIsVisible(8629) = False ' Exportausschnitt
                    _Ribbon.ButtonIsVisible(8630) = False ' Exportgewässer
                    _Ribbon.ButtonIsVisible(8631) = False ' Jet Register
                    _Ribbon.ButtonIsVisible(8640) = False ' Jet Register Label

                    _Ribbon.ButtonIsVisible(8634) = False ' Biberrevier

                    _Ribbon.ButtonIsVisible(8624) = False ' FischMittelAnzeigen
                    _Ribbon.ButtonIsVisible(8623) = False ' FischLaichzeitAnzeigen
                    _Ribbon.ButtonIsVisible(8625) = False ' FischGrundnetzAnzeigen
                    _Ribbon.ButtonIsVisible(8626) = False ' Userdaten
                    _Ribbon.ButtonIsVisible(8633) = False ' Infos Biberkartierung
                    _Ribbon.ButtonIsVisible(8627) = False ' WolfTK25
                    _Ribbon.ButtonIsVisible(8628) = False ' Featureneditierung
                    _Ribbon.ButtonIsEnabled(8621) = False ' AddInAuswahlCombo
                    _Ribbon.ButtonIsEnabled(8622) = False ' AddInAuswahl
                End If

            ' With the control, group 179 is shown and most folder and edit actions enabled. The
            ' Else branch hides the group and disables them.
            Case eModule.MonitoringWolf
                If _MonitoringWolf IsNot Nothing Then
                    _Ribbon.GroupIsVisible(179) = True
                    _Ribbon.ButtonIsEnabled(9013) = True ' WriteProtected
                    _Ribbon.ButtonIsEnabled(9020) = True ' Grid einlesen
                    ' Place conversion needs a non-empty place GUID. Cloud and new/save need
                    ' CanEditBeobachtung, and the map needs CanShowMap.
                    _Ribbon.ButtonIsEnabled(9044) = Not clsGlobalFunctions.GUID_Empty(_MonitoringWolf.GUID_Ort) ' Ortsumwandlung
                    _Ribbon.ButtonIsEnabled(9043) = _MonitoringWolf.CanEditBeobachtung ' MonitoringCloud
                    _Ribbon.ButtonIsEnabled(9045) = _MonitoringWolf.CanShowMap ' MonitoringKarte

                    _Ribbon.ButtonIsChecked(9040) = _MonitoringWolf.IsWriteProtected ' WriteProtected
                    _Ribbon.ButtonIsEnabled(9040) = True ' WriteProtected

                    _Ribbon.ButtonIsEnabled(9041) = _MonitoringWolf.CanEditBeobachtung ' NeueBeobachtung
                    ' 9041 and 9042 are visible only for a new observation, 9046 only for an
                    ' existing one. So one save variant is shown.
                    _Ribbon.ButtonIsVisible(9041) = _MonitoringWolf.Beobachtung_IsNew ' NeueBeobachtung
                    _Ribbon.ButtonIsEnabled(9042) = _MonitoringWolf.CanEditBeobachtung ' Speichern
                    _Ribbon.ButtonIsEnabled(9046) = _MonitoringWolf.CanEditBeobachtung ' Speichern
                    _Ribbon.ButtonIsVisible(9042) = _MonitoringWolf.Beobachtung_IsNew ' Speichern
                    _Ribbon.ButtonIsVisible(9046) = Not _MonitoringWolf.Beobachtung_IsNew ' Speichern

                    _Ribbon.ButtonIsEnabled(9066) = True ' OrtsdatenBeibehalten
                    _Ribbon.ButtonIsChecked(9066) = _MonitoringWolf.IsPreserveOrt ' OrtsdatenBeibehalten

                    _Ribbon.ButtonIsEnabled(9001) = True ' BeobachtungenFolder
                    _Ribbon.ButtonIsEnabled(9064) = True ' MessbilderFolder
                    _Ribbon.ButtonIsEnabled(9065) = True ' VorlagenFolder
                    _Ribbon.ButtonIsEnabled(9062) = True ' ProtokollFolder
                    _Ribbon.ButtonIsEnabled(9061) = True ' DokumenteFolder

                    ' The folder checks compare one DetailModusInt value, so at most one is
                    ' checked. Genetik is the only folder whose enabled state depends on the
                    ' control.
                    _Ribbon.ButtonIsChecked(9064) = _MonitoringWolf.DetailModusInt = Monitoring.eDetailModus.wolfMessbilder ' wolfMessbilder
                    _Ribbon.ButtonIsChecked(9065) = _MonitoringWolf.DetailModusInt = Monitoring.eDetailModus.wolfVorlagen ' wolfVorlagen
                    _Ribbon.ButtonIsChecked(9063) = _MonitoringWolf.DetailModusInt = Monitoring.eDetailModus.wolfGenetik ' wolfGenetik
                    _Ribbon.ButtonIsEnabled(9063) = _MonitoringWolf.CanShowGenetikWolf ' GenetikFolder
                    _Ribbon.ButtonIsChecked(9062) = _MonitoringWolf.DetailModusInt = Monitoring.eDetailModus.wolfProtokoll ' wolfProtokoll
                    _Ribbon.ButtonIsChecked(9061) = _MonitoringWolf.DetailModusInt = Monitoring.eDetailModus.wolfDokumente ' wolfDokumente

                    ' These checks compare ID_AddIn, so at most one is checked.
                    _Ribbon.ButtonIsChecked(9026) = _MonitoringWolf.ID_AddIn = clsEnums.eAddInType.MonitoringRef_1_2_Stufe ' Tab erscheinen lassen
                    _Ribbon.ButtonIsChecked(9027) = _MonitoringWolf.ID_AddIn = clsEnums.eAddInType.MonitoringWolfBFS ' Tab erscheinen lassen
                    _Ribbon.ButtonIsChecked(9021) = _MonitoringWolf.ID_AddIn = clsEnums.eAddInType.FEHLER_LM ' Tab erscheinen lassen
                    _Ribbon.ButtonIsChecked(9028) = _MonitoringWolf.ID_AddIn = clsEnums.eAddInType.Wolfmonitoring ' Tab erscheinen lassen

                    _Ribbon.ButtonIsChecked(9022) = _MonitoringWolf.ID_AddIn = clsEnums.eAddInType.WolfPopulation ' Tab erscheinen lassen
                    _Ribbon.ButtonIsChecked(9029) = _MonitoringWolf.ID_AddIn = clsEnums.eAddInType.Wolfrudel ' Tab erscheinen lassen
                    _Ribbon.ButtonIsChecked(9023) = _MonitoringWolf.ID_AddIn = clsEnums.eAddInType.WolfFeature ' Tab erscheinen lassen
                    _Ribbon.ButtonIsChecked(9024) = _MonitoringWolf.ID_AddIn = clsEnums.eAddInType.WolmonitoringLitteratur ' Tab erscheinen lassen
                    _Ribbon.ButtonIsChecked(9025) = _MonitoringWolf.ID_AddIn = clsEnums.eAddInType.WolFEHLER ' Tab erscheinen lassen
                    _Ribbon.ButtonIsChecked(9030) = _MonitoringWolf.ID_AddIn = clsEnums.eAddInType.WolfBrutBerichtKarte
                    _Ribbon.ButtonIsChecked(9031) = _MonitoringWolf.ID_AddIn = clsEnums.eAddInType.WolfKarteLine
                Else
                    _Ribbon.GroupIsVisible(179) = False

                    _Ribbon.ButtonIsEnabled(9013) = False ' WriteProtected
                    _Ribbon.ButtonIsEnabled(9020) = False ' Grid einlesen
                    _Ribbon.ButtonIsEnabled(9044) = False ' Ortsumwandlung
                    _Ribbon.ButtonIsEnabled(9043) = False ' MonitoringCloud
                    _Ribbon.ButtonIsEnabled(9045) = False ' MonitoringKarte

                    _Ribbon.ButtonIsEnabled(9040) = False ' WriteProtected
                    _Ribbon.ButtonIsChecked(9040) = False ' WriteProtected

                    _Ribbon.ButtonIsEnabled(9041) = False ' NeueBeobachtung
                    _Ribbon.ButtonIsVisible(9041) = False ' NeueBeobachtung
                    _Ribbon.ButtonIsEnabled(9046) = False ' Speichern
                    ' Without the control, 9046 stays visible but disabled and 9042 is hidden, so
                    ' one disabled save button remains in the ribbon.
                    _Ribbon.ButtonIsVisible(9046) = True ' Speichern

                    _Ribbon.ButtonIsEnabled(9042) = False ' Speichern
                    _Ribbon.ButtonIsVisible(9042) = False ' Speichern

                    _Ribbon.ButtonIsEnabled(9066) = False ' OrtsdatenBeibehalten
                    _Ribbon.ButtonIsChecked(9066) = False ' OrtsdatenBeibehalten

                    _Ribbon.ButtonIsEnabled(9001) = False ' BeobachtungenFolder
                    _Ribbon.ButtonIsEnabled(9064) = False ' MessbilderFolder
                    _Ribbon.ButtonIsEnabled(9063) = False ' GenetikFolder
                    _Ribbon.ButtonIsEnabled(9065) = False ' VorlagenFolder
                    _Ribbon.ButtonIsEnabled(9062) = False ' ProtokollFolder
                    _Ribbon.ButtonIsEnabled(9061) = False ' DokumenteFolder
                End If
                ' Runs after both branches, so the header is refreshed with or without the
                ' control.
                ModulBeschriftungMonitoringWolf()

            ' A missing reference control returns from the whole method and skips the common tail
            ' after the Select.
            Case eModule.Referenzlistenpflege
                ' Referenzpflege
                If _Referenzpflege Is Nothing Then Return

                ' The four display buttons compare one DisplayType value, so at most one is
                ' checked.
                _Ribbon.ButtonIsChecked(10580) = _Referenzpflege.DisplayType = ctlReferenzEditor.eDisplayType.Immer_Aufklappen ' AlleGebieteUndListen

                _Ribbon.ButtonIsChecked(10502) = _Referenzpflege.DisplayType = ctlReferenzEditor.eDisplayType.SnapToGebiete ' nurGewählteRefListe_rechts
                _Ribbon.ButtonIsChecked(10501) = _Referenzpflege.DisplayType = ctlReferenzEditor.eDisplayType.SnapToListe ' nurGewählteRefListe
                _Ribbon.ButtonIsChecked(10540) = _Referenzpflege.DisplayType = ctlReferenzEditor.eDisplayType.Nur_Art ' nurArtFelder

                ' Each display type sets the same groups 251 to 259 and a shared set of buttons,
                ' so switching type always overwrites the previous layout.
                Select Case _Referenzpflege.DisplayType
                    Case ctlReferenzEditor.eDisplayType.Immer_Aufklappen
                        _Ribbon.GroupIsVisible(255) = False ' Bottom
                        _Ribbon.GroupIsVisible(254) = False ' ExpandNode
                        _Ribbon.GroupIsVisible(257) = False ' Artbereich alle
                        _Ribbon.GroupIsVisible(258) = False ' Vorrang/FFH
                        _Ribbon.GroupIsVisible(252) = False ' Bearbeiten_Spalte
                        _Ribbon.GroupIsVisible(251) = False ' Listenauswahl
                        _Ribbon.GroupIsVisible(259) = False ' Nur Arten
                        _Ribbon.GroupIsVisible(253) = False

                        _Ribbon.ButtonIsVisible(10517) = False
                        _Ribbon.ButtonIsVisible(10546) = False
                        _Ribbon.ButtonIsVisible(10541) = False
                        _Ribbon.ButtonIsVisible(10542) = False
                        _Ribbon.ButtonIsVisible(10547) = False
                        _Ribbon.ButtonIsVisible(10548) = False
                        _Ribbon.ButtonIsVisible(10549) = False
                        _Ribbon.ButtonIsVisible(10550) = False
                        _Ribbon.ButtonIsVisible(10543) = False
                        _Ribbon.ButtonIsVisible(10544) = False
                        _Ribbon.ButtonIsVisible(10503) = False

                    ' In list mode the list and column groups show. 10517 and 10546 depend on the
                    ' editor's admin flag.
                    Case ctlReferenzEditor.eDisplayType.SnapToListe
                        _Ribbon.GroupIsVisible(255) = False ' Bottom
                        _Ribbon.GroupIsVisible(254) = False ' ExpandNode
                        _Ribbon.GroupIsVisible(257) = False ' Artbereich alle
                        _Ribbon.GroupIsVisible(258) = False ' Vorrang/FFH
                        _Ribbon.GroupIsVisible(252) = True ' Bearbeiten_Spalte
                        _Ribbon.GroupIsVisible(251) = True ' Listenauswahl
                        _Ribbon.GroupIsVisible(259) = False ' Nur Arten
                        _Ribbon.GroupIsVisible(253) = True

                        _Ribbon.ButtonIsVisible(10541) = False
                        _Ribbon.ButtonIsVisible(10542) = False
                        _Ribbon.ButtonIsVisible(10547) = False
                        _Ribbon.ButtonIsVisible(10548) = False
                        _Ribbon.ButtonIsVisible(10549) = False
                        _Ribbon.ButtonIsVisible(10550) = False
                        _Ribbon.ButtonIsVisible(10543) = False
                        _Ribbon.ButtonIsVisible(10544) = False
                        _Ribbon.ButtonIsVisible(10503) = True

                        ' These two read ReferenzEditor without a null test. The 10514 line after
                        ' the Select does test it.
                        _Ribbon.ButtonIsVisible(10517) = _Referenzpflege.ReferenzEditor.User_IsAdmin
                        _Ribbon.ButtonIsVisible(10546) = _Referenzpflege.ReferenzEditor.User_IsAdmin

                        ' ReferenzComboUpdating verhindert innerhalb der Aktualisierungsphase der Combos die Rückreaktion von frmRibbon
                        _ReferenzComboUpdating = True
                        Try
                            If _MainRibbon.Referenzpflege_ListenauswahlCombo IsNot Nothing Then
                                ' While the flag is set, combo changes made here are not handled
                                ' as user choices. Finally resets it even if an assignment throws.
                                ' The list combo gets the table id only when both user list and
                                ' biotope ids are 0 and a table exists, else 0. Example: ID_Biotop
                                ' 7 gives 0.
                                If _Referenzpflege.ID_UF = 0 And _Referenzpflege.ID_Biotop = 0 AndAlso _Referenzpflege.Table IsNot Nothing Then
                                    _Ribbon.ComboBoxValue(_MainRibbon.Referenzpflege_ListenauswahlCombo) = CInt(_Referenzpflege.Table.Table)
                                Else
                                    _Ribbon.ComboBoxValue(_MainRibbon.Referenzpflege_ListenauswahlCombo) = 0
                                End If
                            End If
                            If _MainRibbon.Referenzpflege_BiotopauswahlCombo IsNot Nothing Then _Ribbon.ComboBoxValue(_MainRibbon.Referenzpflege_BiotopauswahlCombo) = _Referenzpflege.ID_Biotop
                            If _MainRibbon.Referenzpflege_UserRefAuswahlCombo IsNot Nothing Then _Ribbon.ComboBoxValue(_MainRibbon.Referenzpflege_UserRefAuswahlCombo) = _Referenzpflege.ID_UF
                        Finally
                            _ReferenzComboUpdating = False
                        End Try

                    ' Area mode shows most of the species groups and hides the list and column
                    ' groups. 10516 and 10518 follow the admin flag, and 10545 is always shown.
                    Case ctlReferenzEditor.eDisplayType.SnapToGebiete
                        _Ribbon.GroupIsVisible(255) = True ' Bottom
                        _Ribbon.GroupIsVisible(254) = True ' ExpandNode
                        _Ribbon.GroupIsVisible(257) = True ' Artbereich alle
                        _Ribbon.GroupIsVisible(258) = True ' Vorrang/FFH
                        _Ribbon.GroupIsVisible(252) = False ' Bearbeiten_Spalte
                        _Ribbon.GroupIsVisible(251) = False ' Listenauswahl
                        _Ribbon.GroupIsVisible(259) = True ' Nur Arten
                        _Ribbon.GroupIsVisible(253) = True

                        _Ribbon.ButtonIsVisible(10517) = False
                        _Ribbon.ButtonIsVisible(10546) = False
                        _Ribbon.ButtonIsVisible(10541) = False
                        _Ribbon.ButtonIsVisible(10542) = False
                        _Ribbon.ButtonIsVisible(10547) = False
                        _Ribbon.ButtonIsVisible(10548) = False
                        _Ribbon.ButtonIsVisible(10549) = False
                        _Ribbon.ButtonIsVisible(10550) = False
                        _Ribbon.ButtonIsVisible(10543) = False
                        _Ribbon.ButtonIsVisible(10544) = False
                        _Ribbon.ButtonIsVisible(10503) = False

                        _Ribbon.ButtonIsVisible(10516) = _Referenzpflege.ReferenzEditor.User_IsAdmin
                        _Ribbon.ButtonIsVisible(10518) = _Referenzpflege.ReferenzEditor.User_IsAdmin
                        _Ribbon.ButtonIsVisible(10545) = True ' UserRefSpecialVsAktion

                        ' ReferenzComboUpdating verhindert innerhalb der Aktualisierungsphase der Combos die Rückreaktion von frmRibbon
                        _ReferenzComboUpdating = True
                        Try
                            ' The two combos are updated under the same flag and Finally reset, so
                            ' the form does not react to its own changes.
                            If _MainRibbon.Referenzpflege_ArtenModusauswahlCombo IsNot Nothing Then _Ribbon.ComboBoxValue(_MainRibbon.Referenzpflege_ArtenModusauswahlCombo) = CInt(_Referenzpflege.EditMode)
                            If _MainRibbon.Referenzpflege_ArtenDetailsAuswahlCombo IsNot Nothing Then _Ribbon.ComboBoxValue(_MainRibbon.Referenzpflege_ArtenDetailsAuswahlCombo) = _Referenzpflege.ID_ArtenDetailGruppe
                        Finally
                            _ReferenzComboUpdating = False
                        End Try

                        ' Nur im EditMode Mein_Verhaeltnis_FFH_Vorrang_FFHVerträglichkeit
                        If _MainRibbon.Referenzpflege_ArtenDetailsAuswahlCombo IsNot Nothing Then _MainRibbon.Referenzpflege_ArtenDetailsAuswahlCombo.Enabled = _Referenzpflege.EditMode = clsEnums.eReferenzArtEditMode.Mein_Verhaeltnis_FFH_Vorrang_FFHVerträglichkeit

                        ' Enabled when the control reports missing species.
                        _Ribbon.ButtonIsEnabled(10513) = _Referenzpflege.HasMissingSpecies

                    ' In species-only mode the list group shows along with the species field
                    ' buttons. Admin-dependent buttons are hidden.
                    Case ctlReferenzEditor.eDisplayType.Nur_Art
                        _Ribbon.GroupIsVisible(255) = False ' Bottom
                        _Ribbon.GroupIsVisible(254) = False ' ExpandNode
                        _Ribbon.GroupIsVisible(252) = False ' Bearbeiten_Spalte
                        _Ribbon.GroupIsVisible(257) = False ' Artbereich alle
                        _Ribbon.GroupIsVisible(258) = False ' Vorrang/FFH
                        _Ribbon.GroupIsVisible(251) = True ' Listenauswahl
                        _Ribbon.GroupIsVisible(259) = False ' Nur Arten
                        _Ribbon.GroupIsVisible(253) = True

                        _Ribbon.ButtonIsVisible(10517) = False
                        _Ribbon.ButtonIsVisible(10546) = False
                        _Ribbon.ButtonIsVisible(10503) = False
                        _Ribbon.ButtonIsVisible(10541) = True
                        _Ribbon.ButtonIsVisible(10542) = True
                        _Ribbon.ButtonIsVisible(10547) = True
                        _Ribbon.ButtonIsVisible(10548) = True
                        _Ribbon.ButtonIsVisible(10549) = True
                        _Ribbon.ButtonIsVisible(10550) = True
                        _Ribbon.ButtonIsVisible(10543) = True
                        _Ribbon.ButtonIsVisible(10544) = True

                End Select


                ' The admin button is written only when the editor exists. 10570 and 10571 show
                ' only in area mode and 10572 only in list mode.
                If _Referenzpflege.ReferenzEditor IsNot Nothing Then _Ribbon.ButtonIsVisible(10514) = _Referenzpflege.ReferenzEditor.User_IsAdmin
                _Ribbon.ButtonIsVisible(10570) = _Referenzpflege.DisplayType = ctlReferenzEditor.eDisplayType.SnapToGebiete ' Nur_Referenzliste_Im_Vordergrund_blendet_den_Text_aus
                _Ribbon.ButtonIsVisible(10571) = _Referenzpflege.DisplayType = ctlReferenzEditor.eDisplayType.SnapToGebiete ' Nur_markierte_Arten
                _Ribbon.ButtonIsVisible(10572) = _Referenzpflege.DisplayType = ctlReferenzEditor.eDisplayType.SnapToListe ' Artenfilter übernehmen

                ' The large image of 10508 switches between two images depending on whether the
                ' editor exists and reports unsaved changes.
                If _Referenzpflege.ReferenzEditor IsNot Nothing AndAlso _Referenzpflege.HasChanges Then
                    _Ribbon.ButtonLargeImage(10508, 3276) ' OptionsChanged
                Else
                    _Ribbon.ButtonLargeImage(10508, 3066)
                End If

                ' The drop-down caption is built from "Artensuche", a line break and the
                ' description of the selected search category. It is set only if GetDropButton
                ' finds 10509.
                Dim DropButton As BarSubItem = _Ribbon.GetDropButton(10509)
                If DropButton IsNot Nothing Then DropButton.Caption = "Artensuche" & vbCrLf & clsEnums.GetEnumDescription(_KategorieArtensucheReferenzPflege)

            ' Delete and new need at least one label. Deleting the selection needs selected
            ' labels. Without the control all three are disabled.
            Case eModule.Etikettendruck
                ' Etikettendruck
                If _Etiketten IsNot Nothing Then
                    _Ribbon.ButtonIsEnabled(7002) = _Etiketten.Count > 0 ' LabelDelete
                    _Ribbon.ButtonIsEnabled(7001) = _Etiketten.Count > 0 ' LabelNew
                    _Ribbon.ButtonIsEnabled(7005) = _Etiketten.NumSelected > 0 ' LabelSelectedDelete
                Else
                    _Ribbon.ButtonIsEnabled(7002) = False ' LabelDelete
                    _Ribbon.ButtonIsEnabled(7001) = False ' LabelNew
                    _Ribbon.ButtonIsEnabled(7005) = False ' LabelSelectedDelete
                End If

                ' Print and save need only the control, so they stay enabled with zero labels.
                _Ribbon.ButtonIsEnabled(7006) = _Etiketten IsNot Nothing ' LabelPrint
                _Ribbon.ButtonIsEnabled(7004) = _Etiketten IsNot Nothing ' LabelSave

            ' The map function buttons compare one MapFunction value, so at most one is checked.
            ' Without the control none of these are written.
            Case eModule.WebTileKarte
                ' Webkartendarstellung
                If _WebTileKarte IsNot Nothing Then
                    _Ribbon.ButtonIsChecked(11001) = _WebTileKarte.MapFunction = MapViewer.eMapFunction.MapFunction_Select
                    _Ribbon.ButtonIsChecked(11002) = _WebTileKarte.MapFunction = MapViewer.eMapFunction.MapFunction_Zoom
                    _Ribbon.ButtonIsChecked(11021) = _WebTileKarte.MapFunction = MapViewer.eMapFunction.MapFunction_ZoomInCover
                    _Ribbon.ButtonIsChecked(11003) = _WebTileKarte.MapFunction = MapViewer.eMapFunction.MapFunction_Pan
                    _Ribbon.ButtonIsChecked(11017) = _WebTileKarte.MapFunction = MapViewer.eMapFunction.MapFunction_DrawRectangle
                    _Ribbon.ButtonIsChecked(11019) = _WebTileKarte.MapFunction = MapViewer.eMapFunction.MapFunction_DrawPolygon

                    _Ribbon.ButtonIsChecked(11008) = _WebTileKarte.IsShowRaster
                    _Ribbon.ButtonIsChecked(11016) = _WebTileKarte.IsShowKachelgrenzen
                    _Ribbon.ButtonIsChecked(11013) = _WebTileKarte.IsSearchPlacesVisible

                    ' These seven buttons are visible only for app types ranked above
                    ' FrontendOberste.
                    _Ribbon.ButtonIsVisible(11005) = _App.Version.AppType > clsEnums.eAppType.FrontendOberste
                    _Ribbon.ButtonIsVisible(11017) = _App.Version.AppType > clsEnums.eAppType.FrontendOberste
                    _Ribbon.ButtonIsVisible(11010) = _App.Version.AppType > clsEnums.eAppType.FrontendOberste
                    _Ribbon.ButtonIsVisible(11020) = _App.Version.AppType > clsEnums.eAppType.FrontendOberste
                    _Ribbon.ButtonIsVisible(11011) = _App.Version.AppType > clsEnums.eAppType.FrontendOberste
                    _Ribbon.ButtonIsVisible(11018) = _App.Version.AppType > clsEnums.eAppType.FrontendOberste
                    _Ribbon.ButtonIsVisible(11019) = _App.Version.AppType > clsEnums.eAppType.FrontendOberste

                    ' SelectModus is True when a layer is selected. EbeneIstStandardEbene is True
                    ' when that layer is a data layer. Label, center point and related buttons
                    ' need a selected non-data layer. Example: no layer gives all four disabled;
                    ' visibility 11009 needs only a selection.
                    Dim EbeneSelected = NavBarControlEx.SelectedLayerKey(eModule.WebTileKarte)
                    Dim SelectModus As Boolean = Not EbeneSelected.Trim = ""
                    Dim EbeneIstStandardEbene As Boolean = SelectModus AndAlso _WebTileKarte.IstDatenlayer(EbeneSelected)
                    _Ribbon.ButtonIsEnabled(11012) = SelectModus AndAlso Not EbeneIstStandardEbene  ' Label
                    _Ribbon.ButtonIsEnabled(11009) = SelectModus
                    _Ribbon.ButtonIsEnabled(11010) = SelectModus AndAlso Not EbeneIstStandardEbene  ' Label
                    _Ribbon.ButtonIsEnabled(11020) = SelectModus AndAlso Not EbeneIstStandardEbene  ' Label
                    _Ribbon.ButtonIsEnabled(11011) = SelectModus AndAlso Not EbeneIstStandardEbene  ' Label
                    ' The checks read the selected layer's properties even when no layer is
                    ' selected; EbeneSelected is then blank.
                    _Ribbon.ButtonIsChecked(11009) = _WebTileKarte.LayerVisible(EbeneSelected)
                    _Ribbon.ButtonIsChecked(11010) = _WebTileKarte.IsLabelFeatures(EbeneSelected)
                    _Ribbon.ButtonIsChecked(11011) = _WebTileKarte.IsShowCenterPoints(EbeneSelected)
                    ' The raster tooltip includes the name of the current raster feature set, so
                    ' it changes when that name changes.
                    _Ribbon.ButtonToolTipTitle(11008) = "Raster (" & _WebTileKarte.RasterFeaturesName & ") anzeigen"
                End If


            Case eModule.Abfragegenerator
                ' Abfragegenerator
                Dim HasAbfrage = _Abfragegenerator IsNot Nothing AndAlso _Abfragegenerator.HatAbfrage
                ' Save and tag actions need only the control. The other actions need an existing
                ' query, as HasAbfrage is True only when the control exists and reports a query.
                _Ribbon.ButtonIsEnabled(4261) = _Abfragegenerator IsNot Nothing ' abfrageSpeichern
                _Ribbon.ButtonIsEnabled(4264) = _Abfragegenerator IsNot Nothing ' abfrageTagMechanism

                _Ribbon.ButtonIsEnabled(4262) = HasAbfrage ' deleteQuery
                _Ribbon.ButtonIsEnabled(4263) = HasAbfrage ' copyQueryTable
                _Ribbon.ButtonIsEnabled(4265) = HasAbfrage ' copyHtml

                _Ribbon.ButtonIsEnabled(4268) = HasAbfrage ' copyQueryTable Excel
                _Ribbon.ButtonIsEnabled(4267) = HasAbfrage ' ShowSqlFilter
                ' AndAlso stops before IsShowSql and NumFilteredRows when no query exists. Export
                ' also needs at least one filtered row.
                _Ribbon.ButtonIsChecked(4267) = HasAbfrage AndAlso _Abfragegenerator.IsShowSql
                _Ribbon.ButtonIsEnabled(4266) = HasAbfrage AndAlso _Abfragegenerator.NumFilteredRows > 0 ' Export2Excel

            ' The three display buttons compare one DisplayMode value, so at most one is checked.
            ' Without the control they keep their earlier state.
            Case eModule.Briefe
                ' Briefe
                If _Briefe IsNot Nothing Then
                    _Ribbon.ButtonIsChecked(4251) = _Briefe.DisplayMode = Briefe_List.eBriefeDisplayMode.Gruppe
                    _Ribbon.ButtonIsChecked(4252) = _Briefe.DisplayMode = Briefe_List.eBriefeDisplayMode.Liste
                    _Ribbon.ButtonIsChecked(4253) = _Briefe.DisplayMode = Briefe_List.eBriefeDisplayMode.Mail
                End If

            ' The folder buttons compare one FolderMode value, so at most one is checked. This
            ' case serves the ImportBewegungsdaten page.
            Case eModule.ImportBewegungsdaten
                ' ImportBirdBase
                If _ImportBirdBase IsNot Nothing Then
                    _Ribbon.ButtonIsChecked(9541) = _ImportBirdBase.FolderMode = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eTypeBirdBaseStatus.import_Ordner ' ImportFolder
                    _Ribbon.ButtonIsChecked(9542) = _ImportBirdBase.FolderMode = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eTypeBirdBaseStatus.Aufnahme_In_Ordner ' receive_folder
                    _Ribbon.ButtonIsChecked(9544) = _ImportBirdBase.FolderMode = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eTypeBirdBaseStatus.Aufnahme ' received_folder
                    _Ribbon.ButtonIsChecked(9543) = _ImportBirdBase.FolderMode = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eTypeBirdBaseStatus.Auswertwerte_In_Ordner ' Bearbeitungsordner

                    ' Take-over needs one of two folder modes and at least one selected row. The
                    ' parentheses make the Or apply before the And.
                    _Ribbon.ButtonIsEnabled(9546) = (_ImportBirdBase.FolderMode = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eTypeBirdBaseStatus.Auswertwerte_In_Ordner Or _ImportBirdBase.FolderMode = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eTypeBirdBaseStatus.Aufnahme_In_Ordner) And _ImportBirdBase.NumSelectedRows > 0 ' MarkierteAufnehmen
                    ' The folder operation needs the import folder mode and a selected row.
                    _Ribbon.ButtonIsEnabled(9545) = _ImportBirdBase.FolderMode = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eTypeBirdBaseStatus.import_Ordner And _ImportBirdBase.NumSelectedRows > 0 ' FolderOperation

                Else
                    ' Without the control, all four folder buttons are unchecked and both actions
                    ' disabled.
                    _Ribbon.ButtonIsChecked(9541) = False ' ImportFolder
                    _Ribbon.ButtonIsChecked(9542) = False ' SortFolder
                    _Ribbon.ButtonIsChecked(9544) = False ' WorkFolder
                    _Ribbon.ButtonIsChecked(9543) = False ' received_folder

                    _Ribbon.ButtonIsEnabled(9546) = False ' MarkierteAufnehmen
                    _Ribbon.ButtonIsEnabled(9545) = False ' FolderOperation
                End If

        End Select

        ' Zurück Knopf
        _Ribbon.GroupIsVisible(219) = NavBarControlEx.SelectedPage = eModule.Verteiler
        ' Groups 219 and 220 show only on the Verteiler page. Group 217 shows only outside it and
        ' only in BirdBase, so it never shows together with them.
        _Ribbon.GroupIsVisible(220) = NavBarControlEx.SelectedPage = eModule.Verteiler
        _Ribbon.GroupIsVisible(217) = Not NavBarControlEx.SelectedPage = eModule.Verteiler And _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase
        ' Besonderheiten der Gruppe BirdBase
        _Ribbon.GroupIsVisible(186) = _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase ' CreateHST_Birds

        ' The back button is shown only when a non-blank back command is stored. The close button
        ' follows the module rule for the current page.
        If _BackButton IsNot Nothing Then
            _BackButton.Visible = Not _BackCommand.Trim = ""
        End If
        If _CloseButton IsNot Nothing Then
            _CloseButton.Visible = Get_ModulCanClose(NavBarControlEx.SelectedPage)
        End If
        'Ortsfehlerknopf aktualisieren
        OrtsfehlerKnopfAktualisieren()
        ' These two calls and the lines just above run only when no page branch returned early. A
        ' missing control on the Orte, Stammdaten, Gruppe or Referenzpflege page skips them for
        ' that refresh.
        SuchfeldZeigen()

    End Sub
#End Region

End Class
