' Builds the main window's ribbon in one pass: first the application menu with its database,
' user-management, help and extras sections, then every ribbon tab with its groups. The
' application menu comes from the designer when one exists; otherwise a new one is created on the
' DevExpress ribbon wrapper. For each tab, two local variables, Tab and Group, are reassigned in
' turn, and each freshly added group is passed to a Create_* or RibbonGroupAdd* helper that fills
' it. Some menu entries and groups appear only when cAppType passes a comparison against eAppType
' members, so the ribbon's content depends on that value at the moment CreateRibbon runs.
Imports System.Drawing
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraGrid
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.StyleClasses

Imports NORNERIO.Standard.Controls
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.Standard.GIS

Imports DevExpress.XtraEditors.Repository

Imports DevExpress.XtraNavBar


Partial Public Class clsMainRibbon

#Region "Ribbon selbst erstellen"

  ''' <summary>
  ''' Runs straight through with no early exit, so every section below is built on each call. The
  ''' content varies only through the cAppType comparisons; each other tab, group and button is
  ''' added unconditionally. Every button created directly in this method passes Menu_Clicked, so a
  ''' button added here reaches the same handler as the ones already present.
  ''' </summary>
  Public Sub CreateRibbon()
    Dim AppMenu As ApplicationMenu
    ' A designer-supplied menu takes priority. A new menu is created with small images plus text
    ' only when _AppMenuDesign is Nothing, so the two sources never both end up in use.
    If _AppMenuDesign IsNot Nothing Then
      AppMenu = _AppMenuDesign
    Else
      AppMenu = _Ribbon.AddApplicationMenu(MenuDrawMode.SmallImagesText)
    End If
    ' The chosen menu is stored in the field before CreateLastDataBasesPane runs, so any code
    ' reached from that call that reads _AppMenu already sees the menu built here.
    _AppMenu = AppMenu
    CreateLastDataBasesPane()

    '###################################################################################
    'AppMenu - Datenbank

    _Ribbon.AddApplicationHeader(AppMenu, "Datenbank", 450)

    ' The comparisons against eAppType use the enum's underlying numeric order. Reordering or
    ' renumbering the enum members therefore changes which menu entries and groups appear, without
    ' any change in this method. Here "Datenbank wechseln" is added only for types ranked above
    ' HauptBenutzer.
    If cAppType > eAppType.HauptBenutzer Then
      _Ribbon.AddApplicationButton(AppMenu, "Datenbank wechseln", 500, 0, eIcons16.Datenbank, eIcons32.Datenbank,
                                 "Klicken Sie hier, um die" & vbCrLf &
                                 "Datenbank zu wechseln.", "Datenbank wechseln",
                                 Keys.None, "W",, True, Menu_Clicked)
    End If
    ' The backup, shrink and move entries have no cAppType check, so they are added for every
    ' application type. The shrink entry's tooltip says it targets the transaction log.
    _Ribbon.AddApplicationButton(AppMenu, "Datenbank sichern", 506, 0, eIcons16.Datei_schliessen, eIcons32.Datei_schliessen,
                             "Klicken Sie hier, um die" & vbCrLf &
                             "Datenbank zu sichern.", "Datenbank sichern",
                             Keys.None, "S",, True, Menu_Clicked)
    _Ribbon.AddApplicationButton(AppMenu, "Datenbank verkleinern", 508, 0, eIcons16.Datenbank_kompakt, eIcons32.Datenbank_kompakt,
                             "Klicken Sie hier, um das" & vbCrLf &
                             "Transaktionsprotokoll der Datenbank zu verkleinern.", "Datenbank verkleinern",
                             Keys.None, "V",, True, Menu_Clicked)
    _Ribbon.AddApplicationButton(AppMenu, "Datenbanken umziehen", 516, 0, eIcons16.Datenbank, eIcons32.Datenbank,
                             "Klicken Sie hier, um Ihre Datenbanken" & vbCrLf &
                             "auf einen anderen Rechner umzuziehen.", "Datenbanken umziehen",
                             Keys.None, "U",, True, Menu_Clicked)

    ' Both "create new database" entries use the same HauptBenutzer threshold, each in its own If
    ' block. Changing the threshold for one does not affect the other.
    If cAppType > eAppType.HauptBenutzer Then
      _Ribbon.AddApplicationButton(AppMenu, "Neue Datenbank anlegen", 510, 0, eIcons16.DatenbankCloud, eIcons32.DatenbankCloud,
                               "Klicken Sie hier, um eine" & vbCrLf &
                                   "neue MultiBaseCS Datenbank anzulegen.", "Datenbank anlegen",
                                   Keys.None, "N",, True, Menu_Clicked)
    End If
    If cAppType > eAppType.HauptBenutzer Then
      _Ribbon.AddApplicationButton(AppMenu, "Neue Datenbank anlegen (LocalDB)", 511, 0, eIcons16.DatenbankCloud, eIcons32.DatenbankCloud,
                               "Klicken Sie hier, um eine" & vbCrLf &
                               "neue MultiBaseCS Datenbank (LocalDB) anzulegen.", "Datenbank anlegen (LocalDB)",
                               Keys.None, "L",, True, Menu_Clicked)
    End If
    ' Initialising an existing database uses a stricter threshold than the other database entries.
    ' It needs a type ranked above Sysadmin, not above HauptBenutzer.
    If cAppType > eAppType.Sysadmin Then
      _Ribbon.AddApplicationButton(AppMenu, "Datenbank initialisieren", 512, 0, eIcons16.Datenbank_start, eIcons32.Datenbank_start,
                               "Klicken Sie hier, um eine" & vbCrLf &
                               "bestehende Datenbank zu initialisieren.", "Datenbank initialisieren",
                               Keys.None, "I",, True, Menu_Clicked)
    End If

    '###################################################################################
    'AppMenu - Benutzerverwaltung


    _Ribbon.AddApplicationHeader(AppMenu, "Benutzerverwaltung", 451)

    ' The "Benutzerverwaltung" header above is added unconditionally, but each of the three
    ' buttons under it is conditional. If cAppType passes neither the HauptBenutzer nor the
    ' Auswertung comparison, the header stands with no entries below it.
    If cAppType > eAppType.HauptBenutzer Then
      _Ribbon.AddApplicationButton(AppMenu, "Benutzer wechseln", 501, 0, eIcons16.Person_austragen, eIcons32.Person_austragen,
                               "Klicken Sie hier, um den" & vbCrLf &
                               "Benutzer zu wechseln.", "Benutzer wechseln",
                               Keys.None, "E",, True, Menu_Clicked)
    End If

    If cAppType > eAppType.HauptBenutzer Then
      _Ribbon.AddApplicationButton(AppMenu, "Kennwort ändern", 502, 0, eIcons16.PIN, eIcons32.PIN,
                               "Klicken Sie hier, um ihr" & vbCrLf &
                               "Kennwort zu ändern.", "Kennwort ändern",
                               Keys.None, "K",, True, Menu_Clicked)
    End If

    ' This entry uses the Auswertung member as its threshold instead of HauptBenutzer. Depending
    ' on how the enum is ordered, it can appear for types that lack the switch-user and
    ' change-password entries, or be hidden for some that have them.
    If cAppType > eAppType.Auswertung Then
      _Ribbon.AddApplicationButton(AppMenu, "Benutzerverwaltung", 503, 0, eIcons16.Benutzer, eIcons32.Benutzer,
                               "Klicken Sie hier, um die" & vbCrLf &
                               "Benutzerverwaltung zu öffnen.", "Benutzerverwaltung",
                               Keys.None, "B",, True, Menu_Clicked)
    End If

    '###################################################################################
    'AppMenu - Hilfe

    _Ribbon.AddApplicationHeader(AppMenu, "Hilfe", 452)

    ' The help and remote-support entries have no cAppType check and appear for every application
    ' type. The support tooltip spans two lines through vbCrLf.
    _Ribbon.AddApplicationButton(AppMenu, "Hilfe", 513, 0, eIcons16.Hilfe, eIcons32.Hilfe,
                             "Klicken Sie hier, um die" & vbCrLf &
                             "Online-Hilfe zu öffnen.", "Hilfe",
                             Keys.None, "H",, True, Menu_Clicked)


    ' This entry reuses the e-mail login icons for both sizes. Only the caption and tooltip tell
    ' it apart from mail-related items.
    _Ribbon.AddApplicationButton(AppMenu, "Online-Support (RustDesk)", 515, 0, eIcons16.eMail_Login, eIcons32.eMail_Login,
                             "Klicken Sie hier, um den Online-Support zu starten." & vbCrLf &
                             "Ein Support-Mitarbeiter kann dann Ihren Bildschirm sehen.", "Online-Support (RustDesk)",
                             Keys.None, "R",, True, Menu_Clicked)

    '###################################################################################
    'AppMenu - Extras

    _Ribbon.AddApplicationHeader(AppMenu, "Extras", 453)

    ' Options is the only entry under the "Extras" header and has no condition. Its shortcut
    ' argument is Keys.None, so the call registers no key combination.
    _Ribbon.AddApplicationButton(AppMenu, "Optionen", 505, 0, eIcons16.Option, eIcons32.Option,
                             "Klicken Sie hier, um die" & vbCrLf &
                             "Optionen zu öffnen (Strg + Komma).", "Optionen", Keys.None, "O",, True, Menu_Clicked)

    '###################################################################################
    'Start

    Dim Tab As RibbonPage
    ' Tab and Group are overwritten for each new tab and group. Each helper call therefore always
    ' works on the group created immediately before it, and moving a helper call above an AddGroup
    ' line would fill the wrong group.
    Dim Group As RibbonPageGroup

    '### Modulauswahl ##################################################################

    Tab = _Ribbon.AddTab("Browser", eRibbonTabs.Browser, "Browser", "B")

    ' Group "Modulauswahl"
    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 101)

    ' The Browser tab fills its module-selection group through Create_Modulauswahl and
    ' Create_Bundesland. Every later tab uses RibbonGroupAddModulauswahl and
    ' RibbonGroupAddBundesland instead, so a change to one pair does not carry over to the other.
    Create_Modulauswahl(Group)
    Create_Bundesland(Group)

    ' Group "Favoriten" für MultiBaseCS
    Group = _Ribbon.AddGroup(Tab, "Favoriten", 102)

    ' The two favourites are big buttons with single-line captions and the same tooltip pattern.
    ' Their last arguments match the application-menu buttons: no shortcut, a key tip letter,
    ' True, and the shared handler.
    _Ribbon.AddBigButton(Group, "MultiBaseCS Cloud", 1007, 0, eIcons16.MultiBaseCS, eIcons32.MultiBaseCS,
                         "Zeigt die Internetseite «MultiBaseCS Cloud» an.",
                         "MultiBaseCS Cloud", Keys.None, "C",, True, Menu_Clicked)

    _Ribbon.AddBigButton(Group, "MultiBaseCS Benutzerkonto", 1008, 0, eIcons16.Personal, eIcons32.Personal,
                         "Zeigt die Internetseite «MultiBaseCS Benutzerkonto» an.",
                         "MultiBaseCS Benutzerkonto", Keys.None, "B",, True, Menu_Clicked)

    ' Group "Navigation" für MultiBaseCS
    Group = _Ribbon.AddGroup(Tab, "Navigation", 103)
    ' The vbCrLf splits the caption into two lines on the big button. The empty string in the
    ' tooltip-title position leaves only the description text.
    _Ribbon.AddBigButton(Group, "Seite" & vbCrLf &
                         "neu laden", 1021, 0, eIcons16.Aktualisieren, eIcons32.Aktualisieren,
                         "Lädt die aktuelle Seite neu.", "", Keys.None, "R",, True, Menu_Clicked)

    ' Back and forward pass False in the argument before Menu_Clicked, where reload and most other
    ' buttons pass True. Whatever that flag controls starts out differently for these two buttons.
    _Ribbon.AddBigButton(Group, "Zurück" & vbCrLf &
                         "navigieren", 1022, 0, eIcons16.Zurück, eIcons32.Zurück,
                         "Navigiert zur vorherigen Seite.", "", Keys.None, "Z",, False, Menu_Clicked)

    _Ribbon.AddBigButton(Group, "Vorwärts" & vbCrLf &
                         "navigieren", 1023, 0, eIcons16.Vorwärts, eIcons32.Vorwärts,
                          "Navigiert zur nächsten Seite.", "", Keys.None, "V",, False, Menu_Clicked)

    ' Add Navigation Objects
    CreateBrowserCombo(Group)

    '------------------------- Explorer ---------------------------------------------

    Tab = _Ribbon.AddTab("Explorer", eRibbonTabs.Explorer, "Explorer", "E")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 111)
    ' From here on, each tab opens with the same two calls on its first group. Adding a new tab
    ' without them would leave that tab without the module and state selection the other tabs
    ' share.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)


    ' Group "Navigation"
    Group = _Ribbon.AddGroup(Tab, "Navigation", 333)
    ' The Explorer tab has only module selection, navigation and view groups, and no tools or save
    ' group.
    Create_Explorer_Navigation(Group)


    ' Group "Ansicht"
    Group = _Ribbon.AddGroup(Tab, "Ansicht", 334)
    Create_Explorer_Ansicht(Group)

    '------------------------- Eingabe ---------------------------------------------

    Tab = _Ribbon.AddTab("Eingabe", eRibbonTabs.Eingabe, "Eingabe", "E")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 111)
    ' The Eingabe tab repeats the module-selection group number used by the Explorer tab. Each tab
    ' still gets its own group object, because AddGroup is called with a different Tab each time.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)

    ' Group "Aktionen"
    Group = _Ribbon.AddGroup(Tab, "Aktionen", 114)
    Create_Eingabe_Aktionen(Group)

    ' Group "Tools"
    Group = _Ribbon.AddGroup(Tab, "Tools", 115, 0, eIcons32.Taschenmesser)
    ' Several Eingabe groups pass a 32-pixel icon to AddGroup, while most groups on other tabs
    ' pass none. This is set per group, so copying the line keeps its icon.
    Create_Eingabe_Tools(Group)

    ' Group "Zusatzfelder"
    Group = _Ribbon.AddGroup(Tab, "Zusatzfelder", 119, 0, eIcons32.Formular)
    Create_Eingabe_Zusatzfelder(Group)

    ' Group "Lesezeichen"
    Group = _Ribbon.AddGroup(Tab, "Lesezeichen", 116, 0, eIcons32.Fähnchen)
    Create_Eingabe_Lesezeichen(Group)

    ' Group "Navigation"
    Group = _Ribbon.AddGroup(Tab, "Navigation", 118, 0, eIcons32.Navigation)
    ' After this group, the tab ends with a "Daten speichern" group built inline rather than by a
    ' helper. It holds Abbrechen and Speichern; Speichern registers Keys.Control Or Keys.S, which
    ' combines the flag values into Ctrl+S. Both buttons pass an extra trailing False that most
    ' buttons here omit.
    Create_Eingabe_Navigation(Group)


    ' Group "Speichern"
    Group = _Ribbon.AddGroup(Tab, "Daten speichern", 113, 0, eIcons32.Diskette, , False)

    ' Add Cancel button
    _Ribbon.AddBigButton(Group, "Abbrechen", 2202, 0, eIcons16.Durchgestrichen, eIcons32.Durchgestrichen,
                         "Verwirft die aktuellen Eingaben.",
                         "Eingabe abbrechen", Keys.None, "A",, True, Menu_Clicked, False)

    ' Add Save button
    _Ribbon.AddBigButton(Group, "Speichern", 2201, 0, eIcons16.Speichern, eIcons32.Diskette,
                         "Speichert die eingegebene Beobachtung in der Datenbank.",
                         "Beobachtung speichern (Strg+S)", Keys.Control Or Keys.S, "S",, True, Menu_Clicked, False)

    '------------------------- Stammdaten ---------------------------------------------

    Tab = _Ribbon.AddTab("Stammdaten", eRibbonTabs.Stammdaten, "Stammdaten", "D")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 151)
    ' Stammdaten follows the common pattern: module selection first, then one helper per group,
    ' each receiving the Group assigned just before it.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)

    ' Group "Aktionen"
    Group = _Ribbon.AddGroup(Tab, "Aktionen", 152)
    Create_Stammdaten_Aktionen(Group)

    ' Group "Tools"
    Group = _Ribbon.AddGroup(Tab, "Tools", 153)
    Create_Stammdaten_Tools(Group)

    ' Group "Filteransicht"
    Group = _Ribbon.AddGroup(Tab, "Filteransicht", 155)
    Create_Stammdaten_Filteransicht(Group)

    ' Group "Exportieren"
    Group = _Ribbon.AddGroup(Tab, "Exportieren", 154)
    Create_Stammdaten_Exportieren(Group)

    ' Group "Weitergabe"
    Group = _Ribbon.AddGroup(Tab, "Weitergabe", 159)
    Create_Stammdaten_Weitergabe(Group)

    ' Group "Ringbestand"
    Group = _Ribbon.AddGroup(Tab, "Ringbestand", 156,,,, False)
    ' Ringbestand, Ringausgabe and Artensuche pass False as the last AddGroup argument, unlike the
    ' other Stammdaten groups. Whatever that flag sets starts differently for these three groups.
    Create_Stammdaten_Ringbestand(Group)


    ' Group "Ringausgabe"
    Group = _Ribbon.AddGroup(Tab, "Ringausgabe", 157,,,, False)
    Create_Stammdaten_Ringausgabe(Group)


    ' Group "Artensuche"
    Group = _Ribbon.AddGroup(Tab, "Artensuche", 158,,,, False)
    Create_Stammdaten_Artensuche(Group)


    ' Group "Einstellungen"
    Group = _Ribbon.AddGroup(Tab, "Einstellungen", 160)
    Create_Stammdaten_Einstellungen(Group)

    '------------------------- OrteUndGebiete ---------------------------------------------

    Tab = _Ribbon.AddTab("Orte und Gebiete", eRibbonTabs.OrteUndGebiete, "OrteUndGebiete", "O")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 554)
    ' Orte und Gebiete has the largest set of groups among the location tabs. View, actions,
    ' tools, extra fields, filter view, settings and further filters follow module selection, each
    ' with its own 32-pixel icon except view and actions.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)

    ' Group "Ansicht"
    Group = _Ribbon.AddGroup(Tab, "Ansicht", 123)
    Create_OrteUndGebiete_Ansicht(Group)

    ' Group "Aktionen"
    Group = _Ribbon.AddGroup(Tab, "Aktionen", 120, 0)
    ' This call passes an explicit 0 but no icon, unlike the neighbouring groups on this tab that
    ' also pass a 32-pixel icon.
    Create_OrteUndGebiete_Aktionen(Group)

    ' Group "Tools"
    Group = _Ribbon.AddGroup(Tab, "Tools", 121, 0, eIcons32.Taschenmesser)
    Create_OrteUndGebiete_Tools(Group)

    ' Group "Zusatzfelder"
    Group = _Ribbon.AddGroup(Tab, "Zusatzfelder", 126, 0, eIcons32.Formular)
    Create_OrteUndGebiete_Zusatzfelder(Group)

    ' Group "Filteransicht"
    Group = _Ribbon.AddGroup(Tab, "Filteransicht", 124, 0, eIcons32.Filter3)
    Create_OrteUndGebiete_Filteransicht(Group)


    ' Group "Einstellungen"
    Group = _Ribbon.AddGroup(Tab, "Einstellungen", 122, 0, eIcons32.Optionen)
    Create_OrteUndGebiete_Einstellungen(Group)


    ' Group "Weitere Filter"
    Group = _Ribbon.AddGroup(Tab, "Weitere Filter", 125, 0, eIcons32.Filter3)
    Create_OrteUndGebiete_Filter(Group)

    '------------------------- Regionen ---------------------------------------------

    Tab = _Ribbon.AddTab("Räumliche Einheiten", eRibbonTabs.Regionen, "Regionen", "R")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 572)
    ' The Regionen tab, captioned "Räumliche Einheiten", has view, actions and tools groups after
    ' module selection.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)

    ' Group "Ansicht"
    Group = _Ribbon.AddGroup(Tab, "Ansicht", 129)
    Create_Regionen_Ansicht(Group)


    ' Group "Aktionen"
    Group = _Ribbon.AddGroup(Tab, "Aktionen", 127)
    Create_Regionen_Aktionen(Group)

    ' Group "Tools"
    Group = _Ribbon.AddGroup(Tab, "Tools", 128)
    Create_Regionen_Tools(Group)

    '------------------------- FileManager (Bilder und Dokumente) ---------------------------------------------

    Tab = _Ribbon.AddTab("Bilder und Dokumente", eRibbonTabs.FileManager, "BilderUndDokumente", "D")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 573)
    ' The files tab has only one group besides module selection, and its helper alone decides the
    ' tab's tools.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)

    ' Group "Tools"
    Group = _Ribbon.AddGroup(Tab, "Tools", 295)
    Create_FileManager_Tools(Group)

    '------------------------- Importe ---------------------------------------------

    Tab = _Ribbon.AddTab("Importe", eRibbonTabs.Importe, "Importe", "M")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 575)
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)

    ' The Importe tab's tools group uses the same group number as the Korrekturliste tools group
    ' further down. The two are still separate objects on separate tabs.
    Group = _Ribbon.AddGroup(Tab, "Tools", 290)
    Create_Importe_Tools(Group)

    Group = _Ribbon.AddGroup(Tab, "Filter", 291)
    Create_Importe_Filter(Group)

    '------------------------- Briefe ---------------------------------------------
    Tab = _Ribbon.AddTab("Briefe", eRibbonTabs.Briefe, "Briefe", "F")
    ' Group "Modulauswahl"
    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 574)
    ' Briefe has only a filter group after module selection.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)
    ' Group "Filter"
    Group = _Ribbon.AddGroup(Tab, "Filter", 265)
    Create_Briefe_Filter(Group)

    '------------------------- Abfragegenerator ---------------------------------------------

    Tab = _Ribbon.AddTab("Abfragegenerator", eRibbonTabs.Abfragegenerator, "Abfragegenerator", "Q")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 578)
    ' The query-generator tab calls only RibbonGroupAddModulauswahl. It is the one later tab that
    ' leaves out RibbonGroupAddBundesland, so its module-selection group lacks whatever that
    ' helper adds.
    RibbonGroupAddModulauswahl(Group)

    ' Group "Abfrage"
    Group = _Ribbon.AddGroup(Tab, "Abfrage", 266)
    ' The query, file and result groups are added in that order, and each helper fills only the
    ' group just created.
    Create_Abfragegenerator_Abfrage(Group)

    ' Group "Datei"
    Group = _Ribbon.AddGroup(Tab, "Datei", 268)
    Create_Abfragegenerator_Datei(Group)


    ' Group "Ergebnis"
    Group = _Ribbon.AddGroup(Tab, "Ergebnis", 267)
    Create_Abfragegenerator_Ergebnis(Group)
    '------------------------- Gruppenansicht ---------------------------------------------

    Tab = _Ribbon.AddTab("Gruppenansicht", eRibbonTabs.Gruppenansicht, "Gruppenansicht", "G")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 557)
    ' Gruppenansicht mirrors Eingabe. Its groups are filled by helpers, and it ends with an inline
    ' save group whose Abbrechen and Speichern buttons also register Ctrl+S for Speichern. This
    ' gives two Ctrl+S buttons on different tabs, told apart only by their numbers and tooltips.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)

    ' Group "Aktionen"
    Group = _Ribbon.AddGroup(Tab, "Aktionen", 130)
    Create_Gruppenansicht_Aktionen(Group)

    ' Group "Fundort"
    Group = _Ribbon.AddGroup(Tab, "Fundort", 133)
    Create_Gruppenansicht_Fundort(Group)

    ' Group "Tools"
    Group = _Ribbon.AddGroup(Tab, "Tools", 131)
    Create_Gruppenansicht_Tools(Group)


    ' Group "Zusatzfelder"
    Group = _Ribbon.AddGroup(Tab, "Zusatzfelder", 135)
    Create_Gruppenansicht_Zusatzfelder(Group)

    ' Group "Navigation"
    Group = _Ribbon.AddGroup(Tab, "Navigation", 134)
    ' The navigation group is the last one filled by a helper on this tab. The save group after it
    ' gets its buttons directly in this method.
    Create_Gruppenansicht_Navigation(Group)

    ' Group "Speichern"
    Group = _Ribbon.AddGroup(Tab, "Daten speichern", 132, 0, eIcons32.Diskette, , False)

    ' Add Cancel button
    _Ribbon.AddBigButton(Group, "Abbrechen", 4504, 0, eIcons16.Durchgestrichen, eIcons32.Durchgestrichen,
                         "Verwirft die aktuellen Eingaben.",
                         "Eingabe abbrechen", Keys.None, "A",, True, Menu_Clicked, False)

    ' Add Save button
    _Ribbon.AddBigButton(Group, "Speichern", 4503, 0, eIcons16.Speichern, eIcons32.Diskette,
                         "Speichert die eingegebenen Kopfdaten in der Datenbank.",
                         "Kopfdaten speichern (Strg+S)", Keys.Control Or Keys.S, "S",, True, Menu_Clicked, False)

    '------------------------- Korrekturliste ---------------------------------------------

    Tab = _Ribbon.AddTab("Korrekturliste", eRibbonTabs.Korrekturliste, "Korrekturliste", "K")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 576)
    ' Korrekturliste puts its filter group before its tools group.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)

    ' Group "Filter"
    Group = _Ribbon.AddGroup(Tab, "Filter", 310)
    Create_Korrekturliste_Filter(Group)

    ' Group "Tools"
    Group = _Ribbon.AddGroup(Tab, "Tools", 290)
    Create_Korrekturliste_Tools(Group)

    '------------------------- Liste ---------------------------------------------

    Tab = _Ribbon.AddTab("Liste", eRibbonTabs.Liste, "Liste", "L")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 558)
    ' Liste has seven groups after module selection. The last three cover filter functions,
    ' restrictions and settings.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)

    ' Group "Aktionen"
    Group = _Ribbon.AddGroup(Tab, "Aktionen", 161)
    Create_Liste_Aktionen(Group)

    ' Group "Tools"
    Group = _Ribbon.AddGroup(Tab, "Tools", 162)
    Create_Liste_Tools(Group)

    ' Group "Zusatzfelder"
    Group = _Ribbon.AddGroup(Tab, "Zusatzfelder", 169)
    Create_Liste_Zusatzfelder(Group)

    ' Group "Filteransicht"
    Group = _Ribbon.AddGroup(Tab, "Filteransicht", 163)
    Create_Liste_Filteransicht(Group)

    ' Group "Filterfunktionen"
    Group = _Ribbon.AddGroup(Tab, "Filterfunktionen", 164)
    Create_Liste_Filterfunktionen(Group)

    ' Group "Einschränkungen"
    Group = _Ribbon.AddGroup(Tab, "Einschränkungen", 166)
    ' The helper name spells the umlaut as "ae" while the caption keeps "ä". Searching for one
    ' spelling will not find the other.
    Create_Liste_Einschraenkungen(Group)

    ' Group "Einstellungen"
    Group = _Ribbon.AddGroup(Tab, "Einstellungen", 165)
    Create_Liste_Einstellungen(Group)

    '------------------------- Karte ---------------------------------------------

    Tab = _Ribbon.AddTab("Karte", eRibbonTabs.Karte, "Karte", "K")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 559)
    ' The Karte tab adds map selection, map type, design and tools in that order.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)


    ' Group "Kartenauswahl"
    Group = _Ribbon.AddGroup(Tab, "Kartenauswahl", 201)
    Create_Karte_Kartenauswahl(Group)


    ' Group "Kartentyp"
    Group = _Ribbon.AddGroup(Tab, "Kartentyp", 203)
    Create_Karte_Kartentyp(Group)


    ' Group "Kartengestaltung"
    Group = _Ribbon.AddGroup(Tab, "Kartengestaltung", 200)
    Create_Karte_Gestaltung(Group)

    ' Group "Tools"
    Group = _Ribbon.AddGroup(Tab, "Tools", 205)
    Create_Karte_Tools(Group)

    '------------------------- ExportMap ---------------------------------------------

    Tab = _Ribbon.AddTab("Kartenexport", eRibbonTabs.Kartenexport, "Kartenexport", "X")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 556)
    ' Kartenexport has a map-creation group and a tools group.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)

    ' Group "Karte erstellen"
    Group = _Ribbon.AddGroup(Tab, "Karte erstellen", 208)
    Create_ExportMap_KarteErstellen(Group)


    ' Group "Tools"
    Group = _Ribbon.AddGroup(Tab, "Tools", 209)
    Create_ExportMap_Tools(Group)


    '------------------------- Auswertung ---------------------------------------------

    Tab = _Ribbon.AddTab("Auswertung", eRibbonTabs.Auswertung, "Auswertung", "U")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 560)
    ' Auswertung mixes conditional and unconditional groups. Diagramme, FFH-Monitoring, the save
    ' group, Datenprüfung, Layout Diagramm and Beschriftung always appear. Auswertungen, Statistik
    ' and Layout Datenreihe need a type ranked above HauptBenutzer.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)

    ' Group "Auswertung"
    If cAppType > eAppType.HauptBenutzer Then
      ' AddGroup and the helper share the If block, so a lower-ranked type gets neither the group
      ' nor its content. This differs from the Export tab's Geodaten group below.
      Group = _Ribbon.AddGroup(Tab, "Auswertungen", 240)
      Create_Auswertung_Auswertungen(Group)
    End If

    ' Group "Diagramme"
    Group = _Ribbon.AddGroup(Tab, "Diagramme", 241)
    Create_Auswertung_Diagramme(Group)

    ' Group "Statistik"
    If cAppType > eAppType.HauptBenutzer Then
      Group = _Ribbon.AddGroup(Tab, "Statistik", 242)
      Create_Auswertung_Statistik(Group)
    End If


    ' Group "FFH-Monitoring"
    Group = _Ribbon.AddGroup(Tab, "FFH-Monitoring", 249)
    Create_Auswertung_FFH(Group)


    ' Group "Speichern" + "Drucken"
    Group = _Ribbon.AddGroup(Tab, If(cAppType > eAppType.HauptBenutzer, "Speichern && Drucken", "Speichern"), 243)
    ' The group's caption comes from the If() in the AddGroup call just above. A type ranked above
    ' HauptBenutzer gets "Speichern && Drucken", where the doubled ampersand is the usual Windows
    ' Forms escape for one literal ampersand; any other type gets "Speichern". The same helper
    ' fills the group in both cases.
    Create_Auswertung_SpeichernDrucken(Group)

    ' Group "Datenprüfung"
    Group = _Ribbon.AddGroup(Tab, "Datenprüfung", 248, ,,, False)
    ' Datenprüfung passes False in the last AddGroup position, unlike its neighbours on this tab.
    Create_Auswertung_Datenpruefung(Group)

    ' Group "Layout Datenreihe"
    If cAppType > eAppType.HauptBenutzer Then
      ' Only this layout group is conditional. Layout Diagramm below is added for every type.
      Group = _Ribbon.AddGroup(Tab, "Layout Datenreihe", 244)
      Create_Auswertung_LayoutDatenreihe(Group)
    End If


    ' Group "Layout Diagramm"
    Group = _Ribbon.AddGroup(Tab, "Layout Diagramm", 245)
    Create_Auswertung_LayoutDiagramm(Group)

    ' Group "Beschriftung"
    Group = _Ribbon.AddGroup(Tab, "Beschriftung", 247, ,, eIcons32.Schreibmaschine)
    ' Beschriftung passes its icon one position later than the Eingabe groups do. It leaves the
    ' position that holds 0 elsewhere empty instead.
    Create_Auswertung_Beschriftung(Group)

    '------------------------- WebTile-Karte ---------------------------------------------

    Tab = _Ribbon.AddTab("WebTile-Karte", eRibbonTabs.WebTileKarte, "WebTile-Karte", "W")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 563)
    ' The WebTile map tab has map selection, map mode, project, tools and selected-layer groups.
    ' The tools group is captioned "Werkzeuge".
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)

    ' Group "Kartenauswahl"
    Group = _Ribbon.AddGroup(Tab, "Kartenauswahl", 262)
    Create_WebTileKarte_Kartenauswahl(Group)

    ' Group "Kartenmodus"
    Group = _Ribbon.AddGroup(Tab, "Kartenmodus", 260)
    Create_WebTileKarte_Kartenmodus(Group)

    ' Group "Projekt"
    Group = _Ribbon.AddGroup(Tab, "Projekt", 264)
    Create_WebTileKarte_Projekt(Group)

    ' Group "Werkzeuge"
    Group = _Ribbon.AddGroup(Tab, "Werkzeuge", 261)
    Create_WebTileKarte_Tools(Group)

    ' Group "Ausgewählter Kartenlayer"
    Group = _Ribbon.AddGroup(Tab, "Ausgewählter Kartenlayer", 263)
    Create_WebTileKarte_SelectedLayer(Group)

    '------------------------- BatBase ---------------------------------------------

    Tab = _Ribbon.AddTab("BatBase", eRibbonTabs.BatBase, "BatBase", "A")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 564)
    ' The BatBase tab is added for every application type; only the BatBase export group below
    ' depends on the type.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)


    ' Group "Aktionen"
    Group = _Ribbon.AddGroup(Tab, "Aktionen", 190)
    Create_BatBase_Aktionen(Group)

    ' Group "Tools"
    Group = _Ribbon.AddGroup(Tab, "Tools", 191)
    Create_BatBase_Tools(Group)


    ' Group "Navigation"
    Group = _Ribbon.AddGroup(Tab, "Navigation", 195)
    Create_BatBase_Navigation(Group)

    ' Group "Neue Beringung"
    Group = _Ribbon.AddGroup(Tab, "Neue Beringung", 193, ,,, False)
    ' Neue Beringung is the one BatBase group that passes False in the last AddGroup position.
    Create_BatBase_NeueBeringung(Group)

    '------------------------- Birdbase --------------------------------------------------


    Tab = _Ribbon.AddTab("BirdBase", eRibbonTabs.BirdBase, "BirdBase", "V")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 565)
    ' The BirdBase tab adds actions, tools, printing and settings groups in that order.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)


    ' Group "Aktionen"
    Group = _Ribbon.AddGroup(Tab, "Aktionen", 280)
    Create_BirdBase_Aktionen(Group)


    ' Group "Tools"
    Group = _Ribbon.AddGroup(Tab, "Tools", 281)
    Create_BirdBase_Tools(Group)


    ' Group "Drucken"
    Group = _Ribbon.AddGroup(Tab, "Drucken", 282)
    Create_BirdBase_Druck(Group)


    ' Group "Einstellungen"
    Group = _Ribbon.AddGroup(Tab, "Einstellungen", 284)
    Create_BirdBase_Einstellungen(Group)

    '------------------------- Etiketten -------------------------------------------------
    Tab = _Ribbon.AddTab("Etikettendruck", eRibbonTabs.Etiketten, "Etikettendruck", "T")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 561)
    ' The label-printing tab adds the editing group before the file group. The file group is
    ' filled by the actions helper.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)

    Group = _Ribbon.AddGroup(Tab, "Etiketten bearbeiten", 141)
    Create_Etiketten_Bearbeiten(Group)

    Group = _Ribbon.AddGroup(Tab, "Datei", 140)
    Create_Etiketten_Aktionen(Group)

    '------------------------- Erweiterungen ---------------------------------------------


    Tab = _Ribbon.AddTab("Erweiterungen", eRibbonTabs.Erweiterungen, "Erweiterungen", "W")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 566)
    ' Erweiterungen pairs location, tools, extra fields, view and navigation. Only navigation
    ' passes an icon.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)

    ' Group "Fundort"
    Group = _Ribbon.AddGroup(Tab, "Fundort", 171)
    Create_Erweiterungen_Ort(Group)


    ' Group "Tools"
    Group = _Ribbon.AddGroup(Tab, "Tools", 170)
    Create_Erweiterungen_Tools(Group)


    ' Group "Zusatzfelder"
    Group = _Ribbon.AddGroup(Tab, "Zusatzfelder", 173)
    Create_Erweiterungen_Zusatzfelder(Group)

    ' Group "Ansicht"
    Group = _Ribbon.AddGroup(Tab, "Ansicht", 174)
    Create_Erweiterungen_Ansicht(Group)

    ' Group "Navigation"
    Group = _Ribbon.AddGroup(Tab, "Navigation", 172, 0, eIcons32.Navigation)
    Create_Erweiterungen_Navigation(Group)

    '------------------------- Fischkataster ---------------------------------------------


    Tab = _Ribbon.AddTab("Fischkataster", eRibbonTabs.Fischkataster, "Fischkataster", "F")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 577)
    ' The fish-register tab follows the same shape as Erweiterungen and adds a catch-protocol
    ' group at the end.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)

    ' Group "Fundort"
    Group = _Ribbon.AddGroup(Tab, "Fundort", 315)
    Create_Fischkataster_Ort(Group)

    ' Group "Tools"
    Group = _Ribbon.AddGroup(Tab, "Tools", 316)
    Create_Fischkataster_Tools(Group)


    ' Group "Zusatzfelder"
    Group = _Ribbon.AddGroup(Tab, "Zusatzfelder", 320)
    Create_Fischkataster_Zusatzfelder(Group)

    ' Group "Navigation"
    Group = _Ribbon.AddGroup(Tab, "Navigation", 319)
    Create_Fischkataster_Navigation(Group)

    ' Group "Ansicht"
    Group = _Ribbon.AddGroup(Tab, "Ansicht", 318)
    Create_Fischkataster_Ansicht(Group)

    ' Group "Fangprotokoll"
    Group = _Ribbon.AddGroup(Tab, "Fangprotokoll", 317)
    Create_Fischkataster_Fangprotokoll(Group)

    '------------------------- Wölfe ---------------------------------------------

    Tab = _Ribbon.AddTab("Monitoring Wolf", eRibbonTabs.MonitoringWolf, "MonitoringWolf", "W")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 567)
    ' The wolf-monitoring tab ends with a group captioned "Modultyp und Ansicht", filled by
    ' Create_Wolf_Ansicht.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)

    ' Group "Fundort"
    Group = _Ribbon.AddGroup(Tab, "Fundort", 176)
    Create_Wolf_Fundort(Group)


    ' Group "Tools"
    Group = _Ribbon.AddGroup(Tab, "Tools", 175)
    Create_Wolf_Tools(Group)


    ' Group "Beobachtung"
    Group = _Ribbon.AddGroup(Tab, "Beobachtung", 177)
    Create_Wolf_Beobachtung(Group)


    ' Group "Navigation"
    Group = _Ribbon.AddGroup(Tab, "Navigation", 179)
    Create_Wolf_Navigation(Group)


    Group = _Ribbon.AddGroup(Tab, "Modultyp und Ansicht", 178)
    Create_Wolf_Ansicht(Group)

    '------------------------- FFH-Monitoring -------------------------------------------------


    Tab = _Ribbon.AddTab("FFH-Monitoring", eRibbonTabs.FFHMonitoring, "FFH-Monitoring", "F")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 568)
    ' Every FFH-Monitoring group after module selection passes an explicit 32-pixel icon. The
    ' Modus and Auswertung groups share the same one.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)


    ' Group "Modus"
    Group = _Ribbon.AddGroup(Tab, "Modus", 148, 0, eIcons32.Selektion)
    Create_FFHMonitoring_Modus(Group)

    ' Group "Bereich"
    Group = _Ribbon.AddGroup(Tab, "Bereich", 144, 0, eIcons32.Formular)
    Create_FFHMonitoring_Bereich(Group)


    ' Group "Auswertung"
    Group = _Ribbon.AddGroup(Tab, "Auswertung", 335, 0, eIcons32.Selektion)
    Create_FFHMonitoring_Auswertung(Group)


    ' Group "Ort"
    Group = _Ribbon.AddGroup(Tab, "Ort", 145, 0, eIcons32.Weltglobus)
    Create_FFHMonitoring_Ort(Group)


    ' Group "Navigation"
    Group = _Ribbon.AddGroup(Tab, "Navigation", 149, 0, eIcons32.Navigation)
    Create_FFHMonitoring_Navigation(Group)


    ' Group "Tools"
    Group = _Ribbon.AddGroup(Tab, "Tools", 146, 0, eIcons32.Taschenmesser)
    Create_FFHMonitoring_Tools(Group)

    ' Group "Bewertung"
    Group = _Ribbon.AddGroup(Tab, "Bewertung", 147, 0, eIcons32.Diskette)
    Create_FFHMonitoring_Bewertung(Group)


    ' Group "Ansicht"
    Group = _Ribbon.AddGroup(Tab, "Ansicht", 150, 0, eIcons32.Radar)
    Create_FFHMonitoring_Ansicht(Group)

    '-------------------------------------------------------------------------------------

    Tab = _Ribbon.AddTab("Referenzlistenpflege", eRibbonTabs.ReferenzPflege, "Referenzpflege", "Y")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 569)
    ' On the reference-list tab, every group after Pflegebereich passes False in the last AddGroup
    ' position.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)

    ' Group "Pflegebereich"
    Group = _Ribbon.AddGroup(Tab, "Pflegebereich", 250)
    Create_Referenzpflege_Modus(Group)


    ' Group "Tools" (Arten)
    Group = _Ribbon.AddGroup(Tab, "Tools", 259, ,,, False)
    ' Two groups on this tab are both captioned "Tools" and differ only in their numbers and
    ' helpers. Code that looks groups up by caption cannot tell them apart.
    Create_Referenzpflege_ToolsArten(Group)

    ' Group "Tools"
    Group = _Ribbon.AddGroup(Tab, "Tools", 251, ,,, False)
    Create_Referenzpflege_Tools(Group)

    ' Group "Artensuche"
    Group = _Ribbon.AddGroup(Tab, "Artensuche", 254, ,,, False)
    Create_Referenzpflege_Artensuche(Group)

    ' Group "Listenauswahl"
    Group = _Ribbon.AddGroup(Tab, "Listenauswahl", 252, ,,, False)
    Create_Referenzpflege_Listenauswahl(Group)

    ' Group "Artensteckbriefpflege"
    Group = _Ribbon.AddGroup(Tab, "Artensteckbriefpflege", 255, ,,, False)
    Create_Referenzpflege_Artensteckbriefpflege(Group)

    ' Group "Datenbankstatus"
    Group = _Ribbon.AddGroup(Tab, "Datenbankstatus", 253, ,,, False)
    Create_Referenzpflege_Datenbankstatus(Group)

    ' Group "Bearbeitung"
    Group = _Ribbon.AddGroup(Tab, "Bearbeitung", 257, ,,, False)
    Create_Referenzpflege_Bearbeitung(Group)

    ' Group "Artensteckbrief"
    Group = _Ribbon.AddGroup(Tab, "Artensteckbrief", 258, ,,, False)
    Create_Referenzpflege_Artensteckbrief(Group)

    '------------------------- Import-------------------------------------------------


    Tab = _Ribbon.AddTab("Import", eRibbonTabs.Import, "Import", "I",,, AccessibleRole.Default, True)
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 210)
    ' The Import tab is the only AddTab call here that passes the extra AccessibleRole.Default and
    ' True arguments. Its group numbers also start at 210, below the 1xx/5xx ranges the other
    ' module-selection groups use.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)


    ' Group "MultiBaseCS"

    Group = _Ribbon.AddGroup(Tab, "MultiBaseCS", 211)
    ' The MultiBaseCS, Importvorlagen, Importe and BirdBase groups come first. The Verzeichnisse
    ' and Aktionen groups after them pass False in the last AddGroup position.
    Create_Import_MultiBaseCS(Group)

    Group = _Ribbon.AddGroup(Tab, "Importvorlagen", 212)
    Create_Import_Importvorlagen(Group)


    ' Group "Importe"

    Group = _Ribbon.AddGroup(Tab, "Importe", 213)
    Create_Import_Importe(Group)

    Group = _Ribbon.AddGroup(Tab, "BirdBase", 217)
    Create_Import_BirdBase(Group)

    Group = _Ribbon.AddGroup(Tab, "Verzeichnisse", 219,,,, False)
    Create_Import_Verzeichnisse(Group)

    Group = _Ribbon.AddGroup(Tab, "Aktionen", 220,,,, False)
    Create_Import_Aktionen(Group)

    '------------------------- Export -------------------------------------------------


    Tab = _Ribbon.AddTab("Export", eRibbonTabs.Export, "Export", "P")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 180)
    ' The Export tab mixes unconditional groups with groups that depend on the application type.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)


    ' Group "Standard-Exporte"

    Group = _Ribbon.AddGroup(Tab, "Standard-Exporte", 181)
    Create_Export_Standard(Group)

    ' Group "Geodaten"
    Group = _Ribbon.AddGroup(Tab, "Geodaten", 182)
    ' The Geodaten group is always created, but only its first helper is conditional. A type
    ' ranked above HauptBenutzer gets both Create_Export_Geodaten and Create_Export_GeoXML
    ' content; any other type gets only the GeoXML content.
    If cAppType > eAppType.HauptBenutzer Then Create_Export_Geodaten(Group)
    Create_Export_GeoXML(Group)

    ' Group "BatBase"
    If cAppType = eAppType.BatBase Then
      ' This is the only equality test against eAppType in the method. The BatBase export group
      ' appears for exactly that type, not for types ranked above it.
      Group = _Ribbon.AddGroup(Tab, "BatBase", 183)
      Create_Export_BatBase(Group)
    End If


    ' Group "Exporte"

    Group = _Ribbon.AddGroup(Tab, "Exporte", 187)
    Create_Export_Exporte(Group)

    ' Group "Referenzlisten"

    Group = _Ribbon.AddGroup(Tab, "Referenzlisten", 188)
    Create_Export_Referenzlisten(Group)

    ' Group "BirdBase"
    Group = _Ribbon.AddGroup(Tab, "BirdBase", 186)
    Create_Export_BirdBase(Group)

    ' Group "MasterData"
    If cAppType > eAppType.HauptBenutzer Then
      ' The master-data export group, captioned "Stammdaten-Exporte", follows the same
      ' HauptBenutzer threshold as most other conditional items.
      Group = _Ribbon.AddGroup(Tab, "Stammdaten-Exporte", 189)
      Create_Export_MasterData(Group)
    End If


    '------------------------- Extras -------------------------------------------------

    Tab = _Ribbon.AddTab("Extras", eRibbonTabs.Extras, "Extras", "S")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 226)
    ' The Extras tab holds two helper-filled groups after module selection.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)


    ' Group "Extras"

    Group = _Ribbon.AddGroup(Tab, "Extras", 225)
    Create_Extras_Extras(Group)

    ' Group "Weiteres"

    Group = _Ribbon.AddGroup(Tab, "Weiteres", 227)
    Create_Extras_Weiteres(Group)


    '------------------------- Hilfe (Seite) --------------------------------------------------


    Tab = _Ribbon.AddTab("Hilfe", eRibbonTabs.Hilfe, "Hilfe", "H")
    ' Group "Modulauswahl"

    Group = _Ribbon.AddGroup(Tab, "Modulauswahl", 109)
    ' The Hilfe tab is the last one built. Its module-selection group number, 109, sits outside
    ' the 5xx range most later tabs use.
    RibbonGroupAddModulauswahl(Group)
    RibbonGroupAddBundesland(Group)


    ' Group "Hilfe"
    Group = _Ribbon.AddGroup(Tab, "Hilfe", 106)
    Create_Hilfe_HilfeUndUnterstuetzung(Group)


    ' Group "Info"
    Group = _Ribbon.AddGroup(Tab, "Informationen", 107)
    ' The information group is the final item added. After this call the ribbon holds every tab
    ' and group this method creates, and the method ends without touching any other state.
    Create_Hilfe_Informationen(Group)


  End Sub

#End Region

End Class
