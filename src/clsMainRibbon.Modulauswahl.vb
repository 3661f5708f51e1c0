' Builds parts of the main ribbon: a free-text browser address box placed in a ribbon group, a big
' drop button listing the program's modules, and a big drop button for choosing Germany or a
' federal state. The module and state menus are built once, guarded by their drop-button fields,
' so calling their Create methods again leaves the existing menus untouched. Every menu entry is
' made through the _Ribbon helpers with its own eMenus value and the shared Menu_Clicked handler.
' Which module entries appear depends on how cAppType compares with eAppType.Plugin and
' eAppType.Kernapp, and the address box is also kept in Browser_URLCombo for use elsewhere in the
' class.
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.RessourcenFiles

Partial Public Class clsMainRibbon
#Region "MainRibbonprivateVariables"

#End Region

#Region "MainRibbonItems"

#End Region

#Region "MainRibbonHelperFunctions"
    ''' <summary>
    ''' Creates the address box as a repository item plus a BarEditItem that hosts it, adds the item
    ''' to RibbonGroup and returns the repository item. RibbonGroup is passed ByRef but never
    ''' reassigned, so only its ItemLinks change. Unlike the drop buttons below there is no guard
    ''' here: each call adds another box to the group and overwrites Browser_URLCombo.
    ''' </summary>
    Private Function CreateBrowserCombo(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup) As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
        ' TextEditStyles.Standard lets the user type any address instead of only picking one from
        ' the list.
        Dim combo As New DevExpress.XtraEditors.Repository.RepositoryItemComboBox() With {
            .TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
                }
        Dim cb_width As Integer = 420  ' combobox width

        ' The list is cleared first and then seeded with a single preset address, passed twice to
        ' ComboBoxItem, so the box starts with one choice.
        With combo
            .Items.Clear()
            .Items.Add(New NORNERIO.Standard.Controls.DevEx.ComboBoxItem("https://news.example", "https://news.example"))
        End With

        ' The tag carries the same BrowserComboBox constant that is also used as the item Id, so
        ' code reading either the Id or the tag gets the same identifier.
        Dim menu As New NORNERIO.Standard.DevEx.clsRibbonTag() With {.MenuConstants = eMenus.BrowserComboBox}

        ' The BarEditItem is the element shown in the ribbon; its Edit property ties it to the
        ' repository item, and cb_width fixes its width in the group at 420.
        Dim item0 As New DevExpress.XtraBars.BarEditItem() With {
            .Edit = combo,
            .Width = cb_width,
            .Name = "BrowserComboBox",
            .Id = eMenus.BrowserComboBox,
            .Tag = menu}

        ' If the items collection is not empty, set the edit value to the first item
        If combo.Items.Count > 0 Then item0.EditValue = combo.Items(0)

        ' The field keeps the bar item, not the repository item, so other members of the class
        ' reach the current address through its EditValue.
        Browser_URLCombo = item0

        ' The repository item is registered with the ribbon control's RepositoryItems so the
        ' ribbon holds the editor that item0 displays.
        _RibbonControl.RepositoryItems.Add(combo)
        RibbonGroup.ItemLinks.Add(item0)

        ' The caller gets the repository item, so it can change the list or attach editor events;
        ' the bar item is reachable only through Browser_URLCombo.
        Return combo
    End Function

    ''' <summary>
    ''' Builds the big Modulauswahl drop button and its module menu. Entries are added in display
    ''' order with key tips A to Z plus the extra AG entry near the end; an entry skipped for the
    ''' current app type leaves its letter unused rather than shifting the letters of the others.
    ''' </summary>
    Private Sub Create_Modulauswahl(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        ' The Nothing check runs the build only on the first call; once the drop button exists,
        ' later calls add no duplicate entries.
        If _DropButtonModulauswahl Is Nothing Then
            ' The button itself carries eMenus.Modulauswahl and key tip M and is wired to the same
            ' Menu_Clicked handler as all of its entries.
            _DropButtonModulauswahl = _Ribbon.AddBigDropButton(RibbonGroup, "Modulauswahl", eMenus.Modulauswahl, , eIcons16.KeineIconDatei, eIcons32.Modulegroup,
                                                                "Öffnet die Auswahl aller verfügbarer Module.", "Modulauswahl", , "M", , , True, Menu_Clicked)
            ' The sidebar toggle is the only entry with F2. Other entries with a shortcut use
            ' Ctrl+Shift plus a letter chosen apart from the key tips, for example Eingabe has key
            ' tip J but Ctrl+Shift+I, so a new entry must be checked against both sets.
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Modulauswahl anzeigen/ ausblenden",       eMenus.ShowHideSidebar, , eIcons16.Sidebar, "Zeigt die Modulauswahl an oder blendet sie aus.", Keys.F2, "A", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Browser",                                 eMenus.Browser,         , eIcons16.Web_html, "Öffnet das Modul «Browser».", , "B", , , , , True, True, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            ' Entries behind cAppType > eAppType.Plugin appear only for app types above Plugin;
            ' this holds for Explorer, Importe, Etikettendruck, Fischkataster, Monitoring Wolf and
            ' Referenzlistenpflege, six entries in all.
            If cAppType > eAppType.Plugin Then _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Explorer", eMenus.Explorer,       , eIcons16.FolderOpened, "Öffnet das Modul «Explorer».", , "C", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Stammdaten",                              eMenus.Container,       , eIcons16.database_list, "Öffnet das Modul «Stammdaten».", Keys.Control Or Keys.Shift Or Keys.D, "D", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Orte und Gebiete",                        eMenus.GISCoordinator,  , eIcons16.map_marker, "Öffnet das Modul «Orte und Gebiete».", Keys.Control Or Keys.Shift Or Keys.E, "E", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Räumliche Einheiten",                     eMenus.RE,              , eIcons16.map_legend, "Öffnet das Modul «Räumliche Einheiten».", Keys.Control Or Keys.Shift Or Keys.F, "F", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Bilder und Dokumente",                    eMenus.BilderUndDokumente, , eIcons16.camera_gallery, "Öffnet das Modul «Bilder und Dokumente».", Keys.Control Or Keys.Shift Or Keys.G, "G", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            If cAppType > eAppType.Plugin Then _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Importe", eMenus.Import,      , eIcons16.DownloadFromCloud, "Öffnet das Modul «Importe».", , "H", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Briefe",                                  eMenus.Briefe,          , eIcons16.Text_windows, "Öffnet das Modul «Briefe».", , "I", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Eingabe",                                 eMenus.Eingabe,         , eIcons16.Form, "Öffnet das Modul «Eingabe».", Keys.Control Or Keys.Shift Or Keys.I, "J", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Gruppenansicht",                          eMenus.Gruppen,         , eIcons16.group, "Öffnet das Modul «Gruppenansicht».", Keys.Control Or Keys.Shift Or Keys.K, "K", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Korrekturliste",                          eMenus.Korrekturliste,  , eIcons16.Analyse, "Öffnet das Modul «Korrekturliste».", , "L", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            ' The key tip M of BatBase lies inside the dropped menu, one level below the M of the
            ' drop button itself.
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "BatBase",                                 eMenus.BatBase,         , eIcons16.BatFly, "Öffnet das Modul «BatBase».", , "M", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "BirdBase",                                eMenus.BirdBase,        , eIcons16.bird, "Öffnet das Modul «BirdBase».", Keys.Control Or Keys.Shift Or Keys.B, "N", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Liste",                                   eMenus.Liste,           , eIcons16.Text_TextAlignListItem, "Öffnet das Modul «Liste».", Keys.Control Or Keys.Shift Or Keys.L, "O", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Karte",                                   eMenus.Karte,           , eIcons16.WorldWideWeb, "Öffnet das Modul «Karte».", , "P", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Kartenexport",                            eMenus.Kartenexport,    , eIcons16.MapExport2, "Öffnet das Modul «Kartenexport».", , "Q", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Auswertung",                              eMenus.Auswertung,      , eIcons16.DocumentsStack, "Öffnet das Modul «Auswertung».", , "R", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            If cAppType > eAppType.Plugin Then _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Etikettendruck", eMenus.Etiketten, , eIcons16.printer, "Öffnet das Modul «Etikettendruck».", , "S", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "WebTile-Karte",                           eMenus.WebTile,         , eIcons16.map_export, "Öffnet das Modul «WebTile-Karte».", , "T", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Erweiterungen",                           eMenus.Erweiterungen,   , eIcons16.puzzle_piece, "Öffnet das Modul «Erweiterungen».", , "U", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            If cAppType > eAppType.Plugin Then _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Fischkataster", eMenus.FischKataster, , eIcons16.Pisces, "Öffnet das Modul «Fischkataster».", , "V", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            ' Ctrl+Shift+W exists only where this entry is added, so for Plugin and lower app
            ' types that shortcut is not bound by this menu.
            If cAppType > eAppType.Plugin Then _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Monitoring Wolf", eMenus.MonitoringWolf, , eIcons16.Tier, "Öffnet das Modul «Monitoring Wolf».", Keys.Control Or Keys.Shift Or Keys.W, "W", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "FFH-Monitoring", eMenus.FFH_Monitoring, , eIcons16.Nature, "Öffnet das Modul «FFH-Monitoring».", Keys.Control Or Keys.Shift Or Keys.M, "X", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            If cAppType > eAppType.Plugin Then _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Referenzlistenpflege", eMenus.Referenzlisten, , eIcons16.Kwikord_menu, "Öffnet das Modul «Referenzlistenpflege».", Keys.Control Or Keys.Shift Or Keys.T, "Y", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            ' The app types from Kernapp on get this entry, as the navigation bar its group. Its
            ' key tip is "AG" because the single letters A to Z are already taken.
            If cAppType >= eAppType.Kernapp Then _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Abfragegenerator", eMenus.Abfragegenerator, , eIcons16.database_key, "Öffnet das Modul «Abfragegenerator».", , "AG", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            ' This configuration entry closes the list with key tip Z and is the only one in the
            ' menu that uses BarButtonStyle.Default instead of DropDown.
            _Ribbon.AddDropMenuItem(_DropButtonModulauswahl, "Modulauswahl anpassen",                   eMenus.ModulauswahlAnpassen, , eIcons16.modul, "Öffnet die Modulkonfiguration.", , "Z", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.Default, Menu_Clicked)
        End If
    End Sub

    ''' <summary>
    ''' Builds the big Bundesland drop button with one entry for Germany as a whole followed by the
    ''' sixteen federal states in alphabetical order, seventeen entries with key tips A to Q and no
    ''' keyboard shortcuts.
    ''' </summary>
    Private Sub Create_Bundesland(ByRef RibbonGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup)
        ' Same once-only guard as in Create_Modulauswahl: the first call sets the field and later
        ' calls skip the whole build.
        If _DropButtonBundesland Is Nothing Then
            ' The button carries eMenus.ChangeBundesland and key tip B, and leaves the small-icon
            ' argument empty where the Modulauswahl button passes eIcons16.KeineIconDatei.
            _DropButtonBundesland = _Ribbon.AddBigDropButton(RibbonGroup, "Bundesland", eMenus.ChangeBundesland, , , eIcons32.NewBundeslandAbbildung, "Wählen Sie hier ein anderes Bundesland aus.", "Bundesland", , "B", , , True, Menu_Clicked)

            ' Deutschland and Baden-Württemberg pass True for the last Boolean before the button
            ' style, as the Browser entry does in the module menu, while all later entries pass
            ' False; what that flag does is decided inside AddDropMenuItem.
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Deutschland", eMenus.Deutschland, , , "Ändert die Bundelsnadauswahl zu Deutschland", , "A", , , , , True, True, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Baden-Württemberg", eMenus.BadenWürtemberg, , , "Ändert die Bundeslandauswahl zu Baden-Württemberg", , "B", , , , , True, True, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Bayern", eMenus.Bayern, , , "Ändert die Bundeslandauswahl zu Bayern", , "C", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Berlin", eMenus.Berlin, , , "Ändert die Bundeslandauswahl zu Berlin", , "D", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Brandenburg", eMenus.Brandenburg, , , "Ändert die Bundeslandauswahl zu Brandenburg", , "E", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Bremen", eMenus.Bremen, , , "Ändert die Bundeslandauswahl zu Bremen", , "F", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Hamburg", eMenus.Hamburg, , , "Ändert die Bundeslandauswahl zu Hamburg", , "G", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Hessen", eMenus.Hessen, , , "Ändert die Bundeslandauswahl zu Hessen", , "H", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Mecklenburg-Vorpommern", eMenus.MecklenburgVorpommern, , , "Ändert die Bundeslandauswahl zu Mecklenburg-Vorpommern", , "I", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Niedersachsen", eMenus.Niedersachsen, , , "Ändert die Bundeslandauswahl zu Niedersachsen", , "J", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Nordrhein-Westfalen", eMenus.NordrheinWestfalen, , , "Ändert die Bundeslandauswahl zu Nordrhein-Westfalen", , "K", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Rheinland-Pfalz", eMenus.RheinlandPfalz, , , "Ändert die Bundeslandauswahl zu Rheinland-Pfalz", , "L", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Saarland", eMenus.Saarland, , , "Ändert die Bundeslandauswahl zu Saarland", , "M", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Sachsen", eMenus.Sachsen, , , "Ändert die Bundeslandauswahl zu Sachsen", , "N", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Sachsen-Anhalt", eMenus.SachsenAnhalt, , , "Ändert die Bundeslandauswahl zu Sachsen-Anhalt", , "O", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Schleswig-Holstein", eMenus.SchleswigHolstein, , , "Ändert die Bundeslandauswahl zu Schleswig-Holstein", , "P", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)
            ' Thüringen ends the list with key tip Q, so a further entry would continue at R.
            _Ribbon.AddDropMenuItem(_DropButtonBundesland, "Thüringen", eMenus.Thueringen, , , "Ändert die Bundeslandauswahl zu Thüringen", , "Q", , , , , True, False, DevExpress.XtraBars.BarButtonStyle.DropDown, Menu_Clicked)

        End If
    End Sub

#End Region

End Class
