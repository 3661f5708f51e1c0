' Serves as the navigation panel for the master-data module, turning button clicks and popup-menu
' choices into ActionTriggered events. Each event carries the module, an eMenuConstants action and
' an eMasterData payload. Plain buttons keep their action in Tag and raise it at once. The three
' drop-down buttons open DXPopupMenus whose items also keep their action in Tag, and those clicks
' are raised later through BeginInvoke. The menus, the arrow style and the visible layout rows are
' rebuilt whenever Application is assigned or ActivateModule runs, based on the app edition, the
' AppType and whether the user group is ZH. Nothing is built while _App is Nothing.
Imports NORNERIO.Standard.Controls.DevEx
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.UserControls
Imports MultiBaseCS.DevEx

''' <summary>
''' Implements INavBarModule by exposing a fixed Modul, a settable Application, ActivateModule and
''' the ActionTriggered event. Every event leaves through RaiseAction, which is the one place that
''' builds NavBarActionEventArgs.
''' </summary>
Public Class NavBarStammdaten
    Inherits ctlBase
    Implements INavBarModule

    ''' <summary>
    ''' Raised only from RaiseAction. Its arguments always carry Modul (Stammdaten), the chosen
    ''' action and the result of MapPayload, which can be Nothing for actions it has no case for, so
    ''' listeners must allow a missing payload.
    ''' </summary>
    Public Event ActionTriggered(sender As Object, e As NavBarActionEventArgs) Implements INavBarModule.ActionTriggered

    ''' <summary>
    ''' Stays Nothing until Application is set. While it is Nothing, BuildMenus does nothing,
    ''' CreateMenuItem skips images and ArtenButton_Clicked falls through to showing the (still
    ''' empty) species popup.
    ''' </summary>
    Private _App As clsApplication

    ''' <summary>
    ''' Created once in the constructor and only cleared and refilled afterwards, never replaced.
    ''' Code that holds a reference to one of them therefore always sees the current items.
    ''' </summary>
    Private _mnuArten As DevExpress.Utils.Menu.DXPopupMenu
    Private _mnuWeitereStammdaten As DevExpress.Utils.Menu.DXPopupMenu
    Private _mnuBatBase As DevExpress.Utils.Menu.DXPopupMenu

    Public Sub New()
        MyBase.New

        InitializeComponent()

        ' Set after InitializeComponent so that it overrides whatever caption the designer
        ' assigned to the group.
        LayoutControlGroup1.Text = "Treffen Sie eine Auswahl"

        ' Created before any handler is attached or BuildMenus can run, because the Build_ methods
        ' call Items.Clear and Items.Add and would fail on Nothing.
        _mnuArten = New DevExpress.Utils.Menu.DXPopupMenu()
        _mnuWeitereStammdaten = New DevExpress.Utils.Menu.DXPopupMenu()
        _mnuBatBase = New DevExpress.Utils.Menu.DXPopupMenu()

        ' The Tag holds the action that Tool_Clicked will raise via CType. A button left without a
        ' Tag is silently ignored by that handler.
        cmdBeobachter.Tag = clsEnums.eMenuConstants.MANAGE_Observers
        cmdHerkunft.Tag = clsEnums.eMenuConstants.MANAGE_Herkunft
        cmdBrieftypen.Tag = clsEnums.eMenuConstants.MANAGE_LetterTypes
        cmdRingserien.Tag = clsEnums.eMenuConstants.MANAGE_BeringungsseriesType
        cmdZentralen.Tag = clsEnums.eMenuConstants.MANAGE_BeringungszentraleType

        ' All five single-action buttons share one handler, which tells them apart only by their
        ' Tag, not by the sender's identity.
        AddHandler cmdBeobachter.Click, AddressOf Tool_Clicked
        AddHandler cmdHerkunft.Click, AddressOf Tool_Clicked
        AddHandler cmdBrieftypen.Click, AddressOf Tool_Clicked
        AddHandler cmdRingserien.Click, AddressOf Tool_Clicked
        AddHandler cmdZentralen.Click, AddressOf Tool_Clicked

        ' Both the main part and the arrow part of each split button go to the same handler, so
        ' clicking either part behaves the same. BuildMenus also removes any DropDownControl, so
        ' the popup only appears when these handlers show it.
        AddHandler cmdArten.Click, AddressOf ArtenButton_Clicked
        AddHandler cmdArten.ArrowButtonClick, AddressOf ArtenButton_Clicked
        AddHandler cmdWeitereStammdaten.Click, AddressOf MenueButton_Clicked
        AddHandler cmdWeitereStammdaten.ArrowButtonClick, AddressOf MenueButton_Clicked
        AddHandler cmdBatBase.Click, AddressOf MenueButton_Clicked
        AddHandler cmdBatBase.ArrowButtonClick, AddressOf MenueButton_Clicked

    End Sub

    ''' <summary>
    ''' Constant value that is copied into every NavBarActionEventArgs so listeners can tell which
    ''' module raised the action.
    ''' </summary>
    Public ReadOnly Property Modul As ShortcutBar.eModule Implements INavBarModule.Modul
        Get
            Return ShortcutBar.eModule.Stammdaten
        End Get
    End Property

    ''' <summary>
    ''' Assigning a value rebuilds the menus and layout at once. Assigning Nothing stores it but
    ''' leaves the previous menus untouched, because BuildMenus returns early.
    ''' </summary>
    Public Property Application As clsApplication Implements INavBarModule.Application
        Get
            Return _App
        End Get
        Set(value As clsApplication)
            _App = value
            BuildMenus()
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds on every activation, so the menus pick up any change to the edition, the AppType or
    ''' the user group that happened while the module was inactive.
    ''' </summary>
    Public Sub ActivateModule() Implements INavBarModule.ActivateModule
        BuildMenus()
    End Sub

#Region "Construct Menues"

    ''' <summary>
    ''' Order matters here. The three menus are filled first, then the ZH override replaces the
    ''' contents of the further-master-data menu, then the buttons are reset and rows are shown. If
    ''' the override ran before Build_WeitereStammdatenMenu, its Clear would wipe it out again.
    ''' </summary>
    Private Sub BuildMenus()
        If _App Is Nothing Then
            Return
        End If

        ' Computed once and passed down, so the species menu, the further-master-data menu, the
        ' arrow style and the row visibility all agree on the same edition.
        Dim bIsBirdBase As Boolean = _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase
        Build_ArtenMenu(bIsBirdBase)
        Build_WeitereStammdatenMenu(bIsBirdBase)
        Build_BatBaseMenu()

        ' For the ZH user group, the further-master-data menu shrinks to a single user-management
        ' entry. SchaltflaechenZeigen then hides every row whose visibility depends on this flag.
        Dim bNurBenutzer As Boolean = _App.User.UserGroup = clsEnums.eUserGroup.ZH

        If bNurBenutzer Then
            ' The menu was just filled by Build_WeitereStammdatenMenu, so it has to be cleared
            ' before the lone entry is added. Without the Clear, the user-management entry would
            ' be appended to the full list.
            _mnuWeitereStammdaten.Items.Clear()
            _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Benutzerverwaltung", clsEnums.eMenuConstants.MANAGE_User, NORNERIO.Standard.RessourcenFiles.eIcons16.Users))
        End If

        ' With no DropDownControl and ActAsDropDown off, the buttons never open anything on their
        ' own. Popups appear only through MenueZeigen, which keeps the empty-menu check in one
        ' place.
        For Each Button As DevExpress.XtraEditors.DropDownButton In {cmdArten, cmdWeitereStammdaten, cmdBatBase}
            Button.DropDownControl = Nothing
            Button.ActAsDropDown = False
        Next

        ' In the BirdBase edition the species button raises MANAGE_Birds directly (see
        ' ArtenButton_Clicked), so its arrow is hidden to avoid suggesting a menu that never
        ' opens.
        cmdArten.DropDownArrowStyle = If(bIsBirdBase, DevExpress.XtraEditors.DropDownArrowStyle.Hide, DevExpress.XtraEditors.DropDownArrowStyle.Show)

        SchaltflaechenZeigen(bIsBirdBase, bNurBenutzer)
    End Sub

    ''' <summary>
    ''' Shows or hides the eight layout rows from the two flags. Rows 8 and 3 need non-BirdBase and
    ''' non-ZH, rows 6, 5 and 4 need BirdBase and non-ZH, rows 2 and 1 need non-ZH, and row 7 is
    ''' always shown. Example: BirdBase with ZH leaves only row 7 visible. Non-BirdBase without ZH
    ''' shows rows 8, 7, 3, 2 and 1.
    ''' </summary>
    Private Sub SchaltflaechenZeigen(isBirdBase As Boolean, bNurBenutzer As Boolean)
        ' Starts at EmptySpaceItem1 and is handed to every ZeileZeigen call in turn, from row 8
        ' down to row 1.
        Dim LetzteZeile As DevExpress.XtraLayout.BaseLayoutItem = EmptySpaceItem1
        ' The update is bracketed so the layout is recalculated once after all eight changes
        ' instead of once per row. The Finally ensures EndUpdate still runs if a ZeileZeigen call
        ' throws, so the layout does not stay locked.
        LayoutControl1.BeginUpdate()
        Try
            NORNERIO.Standard.Controls.DevEx.clsLayoutZeilen.ZeileZeigen(LayoutControlItem8, Not isBirdBase AndAlso Not bNurBenutzer, LetzteZeile)
            NORNERIO.Standard.Controls.DevEx.clsLayoutZeilen.ZeileZeigen(LayoutControlItem7, True, LetzteZeile)
            NORNERIO.Standard.Controls.DevEx.clsLayoutZeilen.ZeileZeigen(LayoutControlItem6, isBirdBase AndAlso Not bNurBenutzer, LetzteZeile)
            NORNERIO.Standard.Controls.DevEx.clsLayoutZeilen.ZeileZeigen(LayoutControlItem5, isBirdBase AndAlso Not bNurBenutzer, LetzteZeile)
            NORNERIO.Standard.Controls.DevEx.clsLayoutZeilen.ZeileZeigen(LayoutControlItem4, isBirdBase AndAlso Not bNurBenutzer, LetzteZeile)
            NORNERIO.Standard.Controls.DevEx.clsLayoutZeilen.ZeileZeigen(LayoutControlItem3, Not isBirdBase AndAlso Not bNurBenutzer, LetzteZeile)
            NORNERIO.Standard.Controls.DevEx.clsLayoutZeilen.ZeileZeigen(LayoutControlItem2, Not bNurBenutzer, LetzteZeile)
            NORNERIO.Standard.Controls.DevEx.clsLayoutZeilen.ZeileZeigen(LayoutControlItem1, Not bNurBenutzer, LetzteZeile)

        Finally
            LayoutControl1.EndUpdate()
        End Try

    End Sub

    ''' <summary>
    ''' Always adds the seven taxon groups and "Alle Arten", which starts a new group. Outside
    ''' BirdBase it adds "Artengruppen" and possibly "Spezielle Artengruppen". "Artenbaum" always
    ''' comes last and starts a group only outside BirdBase. Counts: BirdBase gives 9 items,
    ''' non-BirdBase gives 10, or 11 when AppType is above MultiBaseZentral.
    ''' </summary>
    Private Sub Build_ArtenMenu(isBirdBase As Boolean)
        _mnuArten.Items.Clear()

        _mnuArten.Items.Add(CreateMenuItem("Amphibien/Reptilien", clsEnums.eMenuConstants.MANAGE_AmphibiaReptilia))
        _mnuArten.Items.Add(CreateMenuItem("Fische", clsEnums.eMenuConstants.MANAGE_Fish))
        _mnuArten.Items.Add(CreateMenuItem("Säugetiere", clsEnums.eMenuConstants.MANAGE_Mammals))
        _mnuArten.Items.Add(CreateMenuItem("Vögel", clsEnums.eMenuConstants.MANAGE_Birds))
        _mnuArten.Items.Add(CreateMenuItem("Wirbellose", clsEnums.eMenuConstants.MANAGE_Invertebrates))
        _mnuArten.Items.Add(CreateMenuItem("Pflanzen", clsEnums.eMenuConstants.MANAGE_Plantae))
        _mnuArten.Items.Add(CreateMenuItem("Pilze", clsEnums.eMenuConstants.MANAGE_Fungi))
        _mnuArten.Items.Add(CreateMenuItem("Alle Arten", clsEnums.eMenuConstants.MANAGE_AllSpeciesInAllGroups, , True))

        If Not isBirdBase Then
            _mnuArten.Items.Add(CreateMenuItem("Artengruppen", clsEnums.eMenuConstants.MANAGE_SpeciesGroups, , True))
            ' Relies on the numeric order of eAppType: only types whose value is greater than
            ' MultiBaseZentral get the special species groups.
            If _App.Version.AppType > clsEnums.eAppType.MultiBaseZentral Then
                _mnuArten.Items.Add(CreateMenuItem("Spezielle Artengruppen", clsEnums.eMenuConstants.MANAGE_SpeciesGroupsSpecial))
            End If
        End If

        ' The last argument doubles as the separator flag, so in BirdBase (where "Artengruppen" is
        ' absent) the tree follows the species list without a dividing line.
        _mnuArten.Items.Add(CreateMenuItem("Artenbaum", clsEnums.eMenuConstants.MANAGE_SpeciesTree, NORNERIO.Standard.RessourcenFiles.eIcons16.SpeciesTree, Not isBirdBase))

    End Sub

    ''' <summary>
    ''' Clears first, then either hands over to the BirdBase builder or picks a list by AppType. An
    ''' AppType that matches none of the three cases leaves the menu empty, and MenueZeigen then
    ''' shows nothing for this button.
    ''' </summary>
    Private Sub Build_WeitereStammdatenMenu(isBirdBase As Boolean)
        _mnuWeitereStammdaten.Items.Clear()
        If isBirdBase Then
            Build_WeitereStammdatenBirdBaseMenu()
            Return
        End If

        Select Case _App.Version.AppType
            ' 19 entries. Compared with MultiBase, it lacks the special species groups, age,
            ' database origin, habitats, both map services, location details and their references,
            ' quarter type, the annotation entries and custom SQL. "Biotoptypen" starts a group
            ' here.
            Case clsEnums.eAppType.MultiBaseZentral
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Artengruppen", clsEnums.eMenuConstants.MANAGE_SpeciesGroups))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Atlanten", clsEnums.eMenuConstants.MANAGE_Atlas, , True))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Literatur", clsEnums.eMenuConstants.MANAGE_Literature, NORNERIO.Standard.RessourcenFiles.eIcons16.Literature))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Sammlungen", clsEnums.eMenuConstants.MANAGE_CollectionTypes))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Biotoptypen", clsEnums.eMenuConstants.MANAGE_BiotopTypes, , True))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Einheiten", clsEnums.eMenuConstants.MANAGE_Units))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("FFH-Monitoring: Bewertungsmerkmale (Arten)", clsEnums.eMenuConstants.MANAGE_FFH_SPECIES_CRITERIA))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("FFH-Monitoring: Bewertungsmerkmale (LRT)", clsEnums.eMenuConstants.MANAGE_FFH_LRT_OBJECT_CRITERIA))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("FFH-Monitoring: LRT", clsEnums.eMenuConstants.MANAGE_LrtObject))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Geographische Elemente", clsEnums.eMenuConstants.MANAGE_GeoEntity))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Gewässer", clsEnums.eMenuConstants.MANAGE_Gewaesser))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Nachweistypen", clsEnums.eMenuConstants.MANAGE_ObservationTypes))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Ortstypen", clsEnums.eMenuConstants.MANAGE_LocationTypes))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Qualität", clsEnums.eMenuConstants.MANAGE_Qualitaet))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Quelle", clsEnums.eMenuConstants.MANAGE_Quelle))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Region", clsEnums.eMenuConstants.MANAGE_Region))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Reproduktion", clsEnums.eMenuConstants.MANAGE_Reproduktion))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Toleranz", clsEnums.eMenuConstants.MANAGE_Toleranz))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Verhalten/Zustand", clsEnums.eMenuConstants.MANAGE_BehaviourState))

            ' 31 entries, ending with custom SQL in its own group.
            Case clsEnums.eAppType.MultiBase
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Artengruppen", clsEnums.eMenuConstants.MANAGE_SpeciesGroups))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Spezielle Artengruppen", clsEnums.eMenuConstants.MANAGE_SpeciesGroupsSpecial))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Atlanten", clsEnums.eMenuConstants.MANAGE_Atlas, , True))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Literatur", clsEnums.eMenuConstants.MANAGE_Literature, NORNERIO.Standard.RessourcenFiles.eIcons16.Literature))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Sammlungen", clsEnums.eMenuConstants.MANAGE_CollectionTypes))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Alter", clsEnums.eMenuConstants.MANAGE_Age, , True))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Biotoptypen", clsEnums.eMenuConstants.MANAGE_BiotopTypes))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Datenbankherkunft", clsEnums.eMenuConstants.MANAGE_BirdDataHerkunft))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Einheiten", clsEnums.eMenuConstants.MANAGE_Units))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("FFH-Monitoring: Bewertungsmerkmale (Arten)", clsEnums.eMenuConstants.MANAGE_FFH_SPECIES_CRITERIA))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("FFH-Monitoring: Bewertungsmerkmale (LRT)", clsEnums.eMenuConstants.MANAGE_FFH_LRT_OBJECT_CRITERIA))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("FFH-Monitoring: LRT", clsEnums.eMenuConstants.MANAGE_LrtObject))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Geographische Elemente", clsEnums.eMenuConstants.MANAGE_GeoEntity))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Gewässer", clsEnums.eMenuConstants.MANAGE_Gewaesser))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Habitate", clsEnums.eMenuConstants.MANAGE_Habitats))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Kartendienste (WMS)", clsEnums.eMenuConstants.MANAGE_MapServices))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Kartendienste (WMTS)", clsEnums.eMenuConstants.MANAGE_MapServicesWMTS))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Nachweistypen", clsEnums.eMenuConstants.MANAGE_ObservationTypes))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Ortstypen", clsEnums.eMenuConstants.MANAGE_LocationTypes))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Ortsdetails", clsEnums.eMenuConstants.MANAGE_LocationDetails))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Ortsdetail-Referenzen", clsEnums.eMenuConstants.MANAGE_OrtsdetailReferences))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Qualität", clsEnums.eMenuConstants.MANAGE_Qualitaet))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Quartiertyp", clsEnums.eMenuConstants.MANAGE_QuartierType))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Quelle", clsEnums.eMenuConstants.MANAGE_Quelle))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Region", clsEnums.eMenuConstants.MANAGE_Region))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Reproduktion", clsEnums.eMenuConstants.MANAGE_Reproduktion))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Toleranz", clsEnums.eMenuConstants.MANAGE_Toleranz))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Verhalten/Zustand", clsEnums.eMenuConstants.MANAGE_BehaviourState))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Zusatzfelder", clsEnums.eMenuConstants.MANAGE_Annotations))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Zusatzfeld-Referenzen", clsEnums.eMenuConstants.MANAGE_AnnotationsReferences))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Benutzerdefinierte SQL-Statements", clsEnums.eMenuConstants.MANAGE_CustomSql, , True))

            ' 33 entries. It is the MultiBase list plus user management, which starts a group just
            ' before custom SQL, and a work-task entry in a final group of its own.
            Case clsEnums.eAppType.MultiBaseCS
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Artengruppen", clsEnums.eMenuConstants.MANAGE_SpeciesGroups))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Spezielle Artengruppen", clsEnums.eMenuConstants.MANAGE_SpeciesGroupsSpecial))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Atlanten", clsEnums.eMenuConstants.MANAGE_Atlas, , True))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Literatur", clsEnums.eMenuConstants.MANAGE_Literature, NORNERIO.Standard.RessourcenFiles.eIcons16.Literature))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Sammlungen", clsEnums.eMenuConstants.MANAGE_CollectionTypes))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Alter", clsEnums.eMenuConstants.MANAGE_Age, , True))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Biotoptypen", clsEnums.eMenuConstants.MANAGE_BiotopTypes))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Datenbankherkunft", clsEnums.eMenuConstants.MANAGE_BirdDataHerkunft))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Einheiten", clsEnums.eMenuConstants.MANAGE_Units))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("FFH-Monitoring: Bewertungsmerkmale (Arten)", clsEnums.eMenuConstants.MANAGE_FFH_SPECIES_CRITERIA))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("FFH-Monitoring: Bewertungsmerkmale (LRT)", clsEnums.eMenuConstants.MANAGE_FFH_LRT_OBJECT_CRITERIA))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("FFH-Monitoring: LRT", clsEnums.eMenuConstants.MANAGE_LrtObject))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Geographische Elemente", clsEnums.eMenuConstants.MANAGE_GeoEntity))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Gewässer", clsEnums.eMenuConstants.MANAGE_Gewaesser))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Habitate", clsEnums.eMenuConstants.MANAGE_Habitats))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Kartendienste (WMS)", clsEnums.eMenuConstants.MANAGE_MapServices))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Kartendienste (WMTS)", clsEnums.eMenuConstants.MANAGE_MapServicesWMTS))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Nachweistypen", clsEnums.eMenuConstants.MANAGE_ObservationTypes))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Ortstypen", clsEnums.eMenuConstants.MANAGE_LocationTypes))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Ortsdetails", clsEnums.eMenuConstants.MANAGE_LocationDetails))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Ortsdetail-Referenzen", clsEnums.eMenuConstants.MANAGE_OrtsdetailReferences))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Qualität", clsEnums.eMenuConstants.MANAGE_Qualitaet))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Quartiertyp", clsEnums.eMenuConstants.MANAGE_QuartierType))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Quelle", clsEnums.eMenuConstants.MANAGE_Quelle))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Region", clsEnums.eMenuConstants.MANAGE_Region))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Reproduktion", clsEnums.eMenuConstants.MANAGE_Reproduktion))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Toleranz", clsEnums.eMenuConstants.MANAGE_Toleranz))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Verhalten/Zustand", clsEnums.eMenuConstants.MANAGE_BehaviourState))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Zusatzfelder", clsEnums.eMenuConstants.MANAGE_Annotations))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Zusatzfeld-Referenzen", clsEnums.eMenuConstants.MANAGE_AnnotationsReferences))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Benutzerverwaltung", clsEnums.eMenuConstants.MANAGE_User, NORNERIO.Standard.RessourcenFiles.eIcons16.Users, True))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Benutzerdefinierte SQL-Statements", clsEnums.eMenuConstants.MANAGE_CustomSql))
                _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Arbeitsaufträge (MultiBaseCS Service)", clsEnums.eMenuConstants.MANAGE_WorkTask, , True))
        End Select

    End Sub

    ''' <summary>
    ''' Does not clear the menu itself and depends on Build_WeitereStammdatenMenu having just done
    ''' so; calling it on its own would append a second copy. It adds 26 entries, including
    ''' "Herkunft" (also reachable through cmdHerkunft) and MANAGE_Locations, for which MapPayload
    ''' returns Nothing.
    ''' </summary>
    Private Sub Build_WeitereStammdatenBirdBaseMenu()
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Aliastypen für Ringe", clsEnums.eMenuConstants.MANAGE_AliasType))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Beringerstatus", clsEnums.eMenuConstants.MANAGE_BeringerStatus))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Beringungsstatus 1", clsEnums.eMenuConstants.MANAGE_RingserieBirdStatus, , True))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Brutstatus", clsEnums.eMenuConstants.MANAGE_RingBirdStatus))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Beringungsstatus 3", clsEnums.eMenuConstants.MANAGE_RingBirdStatusSpecific))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Beringungsstatus 4", clsEnums.eMenuConstants.MANAGE_BirdCondition))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Fundstatus", clsEnums.eMenuConstants.MANAGE_RingobservationBirdStatus, , True))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Fundursachen", clsEnums.eMenuConstants.MANAGE_Cause))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Fundzustände", clsEnums.eMenuConstants.MANAGE_Condition))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Mitteilungen", clsEnums.eMenuConstants.MANAGE_Nachbeobachter, , True))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Ringfarben", clsEnums.eMenuConstants.MANAGE_HerkunftFarbe))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Ringmaterial", clsEnums.eMenuConstants.MANAGE_Material))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Sonderkennzeichen (Art)", clsEnums.eMenuConstants.MANAGE_SonderkennzString, , True))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Sonderkennzeichen (Inhalt)", clsEnums.eMenuConstants.MANAGE_SonderkennzeichenType))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Verifikation des Ringes", clsEnums.eMenuConstants.MANAGE_Verifikation, , True))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Verweistypen für Ringe", clsEnums.eMenuConstants.MANAGE_VerweisType))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Alter", clsEnums.eMenuConstants.MANAGE_Age, , True))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Herkunft", clsEnums.eMenuConstants.MANAGE_Herkunft))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Ortstypen", clsEnums.eMenuConstants.MANAGE_LocationTypes))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Ortsdetails", clsEnums.eMenuConstants.MANAGE_LocationDetails))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Ortsdetail-Referenzen", clsEnums.eMenuConstants.MANAGE_OrtsdetailReferences))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Toleranz", clsEnums.eMenuConstants.MANAGE_Toleranz))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Orte und Gebiete", clsEnums.eMenuConstants.MANAGE_Locations, NORNERIO.Standard.RessourcenFiles.eIcons16.Globe, True))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Referenzlisteneinträge", clsEnums.eMenuConstants.MANAGE_ReferenceValues, , True))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Benutzerdefinierte SQL-Statements", clsEnums.eMenuConstants.MANAGE_CustomSql, NORNERIO.Standard.RessourcenFiles.eIcons16.Datenbank))
        _mnuWeitereStammdaten.Items.Add(CreateMenuItem("Benutzerverwaltung", clsEnums.eMenuConstants.MANAGE_User, NORNERIO.Standard.RessourcenFiles.eIcons16.Users))
    End Sub

    ''' <summary>
    ''' Rebuilt from scratch on every BuildMenus call with the same three entries, whatever the
    ''' edition or AppType. Whether the button that opens it is visible is decided by
    ''' SchaltflaechenZeigen.
    ''' </summary>
    Private Sub Build_BatBaseMenu()
        _mnuBatBase.Items.Clear()

        _mnuBatBase.Items.Add(CreateMenuItem("Biotoptypen", clsEnums.eMenuConstants.MANAGE_BiotopType_KV))
        _mnuBatBase.Items.Add(CreateMenuItem("Beringungszentralen", clsEnums.eMenuConstants.MANAGE_Beringungszentrale_KV))
        _mnuBatBase.Items.Add(CreateMenuItem("Ringfarben", clsEnums.eMenuConstants.MANAGE_Ringfarbe_KV))

    End Sub

    ''' <summary>
    ''' Every item is wired to Menu_ItemClicked and keeps its action in Tag. The image parameter is
    ''' nullable so that "no image" differs from the enum's first member, and it is looked up only
    ''' when both the image and _App are present. Separator maps to BeginGroup, which draws a
    ''' divider above the item.
    ''' </summary>
    Private Function CreateMenuItem(caption As String, actionID As clsEnums.eMenuConstants,
                                    Optional image As NORNERIO.Standard.RessourcenFiles.eIcons16? = Nothing,
                                    Optional Separator As Boolean = False) As DevExpress.Utils.Menu.DXMenuItem
        Dim oMenuItem As New DevExpress.Utils.Menu.DXMenuItem(caption, AddressOf Menu_ItemClicked)

        oMenuItem.Tag = actionID
        oMenuItem.BeginGroup = Separator
        If image.HasValue AndAlso _App IsNot Nothing Then
            oMenuItem.ImageOptions.Image = _App.NetObjects.RessourcenFiles.GetImage(image.Value)
        End If

        Return oMenuItem
    End Function

#End Region

#Region "Buttons"

    ''' <summary>
    ''' Re-reads the edition from _App instead of the value cached by BuildMenus. In BirdBase a
    ''' click on either part raises MANAGE_Birds, which MapPayload turns into Species_Voegel.
    ''' Otherwise the species popup opens, which stays empty, and so hidden, while _App is Nothing.
    ''' </summary>
    Private Sub ArtenButton_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        If _App IsNot Nothing AndAlso _App.Version.AppEdition = clsEnums.eAppEdition.BirdBase Then
            RaiseAction(clsEnums.eMenuConstants.MANAGE_Birds)
        Else
            MenueZeigen(cmdArten, _mnuArten)
        End If
    End Sub

    ''' <summary>
    ''' Dispatches by sender identity. A sender other than these two buttons is ignored.
    ''' </summary>
    Private Sub MenueButton_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        If sender Is cmdWeitereStammdaten Then
            MenueZeigen(cmdWeitereStammdaten, _mnuWeitereStammdaten)
        ElseIf sender Is cmdBatBase Then
            MenueZeigen(cmdBatBase, _mnuBatBase)
        End If
    End Sub

    ''' <summary>
    ''' Refuses to open an empty menu, for example one for an unmatched AppType. The point
    ''' (Knopf.Width, 0) is in the button's own coordinates, so the popup opens at the button's
    ''' top-right corner, beside it rather than below it.
    ''' </summary>
    Private Sub MenueZeigen(ByVal Knopf As DevExpress.XtraEditors.DropDownButton, Menue As DevExpress.Utils.Menu.DXPopupMenu)
        If Menue Is Nothing OrElse Menue.Items.Count = 0 Then Return
        Menue.ShowPopup(Knopf, New Point(Knopf.Width, 0))
    End Sub

    ''' <summary>
    ''' TryCast makes any sender that is not a SimpleButton a no-op, as is a button without a Tag.
    ''' The CType unboxes the enum that the constructor stored.
    ''' </summary>
    Private Sub Tool_Clicked(ByVal sender As Object, ByVal e As EventArgs)

        Dim btn As DevExpress.XtraEditors.SimpleButton = TryCast(sender, DevExpress.XtraEditors.SimpleButton)
        If btn Is Nothing OrElse btn.Tag Is Nothing Then Return

        RaiseAction(CType(btn.Tag, clsEnums.eMenuConstants))

    End Sub

    ''' <summary>
    ''' The action is read from the item immediately but raised through BeginInvoke, so listeners
    ''' run only after this click handler has returned. If the control has no handle yet or is
    ''' disposed, BeginInvoke could not be used, so the event is raised synchronously instead.
    ''' </summary>
    Private Sub Menu_ItemClicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim item As DevExpress.Utils.Menu.DXMenuItem = TryCast(sender, DevExpress.Utils.Menu.DXMenuItem)
        If item Is Nothing OrElse item.Tag Is Nothing Then Return
        Dim actionID As clsEnums.eMenuConstants = CType(item.Tag, clsEnums.eMenuConstants)

        If IsHandleCreated AndAlso Not IsDisposed Then
            ' The lambda captures the local actionID rather than the menu item, so a rebuild of
            ' the menus before the queued call runs does not change which action is raised.
            BeginInvoke(CType(Sub() RaiseAction(actionID), MethodInvoker))
            Return
        End If

        RaiseAction(actionID)
    End Sub

    ''' <summary>
    ''' Single exit point for all three click paths. Example: MANAGE_Fish is raised with the module
    ''' Stammdaten and the payload Species_Fische.
    ''' </summary>
    Private Sub RaiseAction(actionID As clsEnums.eMenuConstants)
        RaiseEvent ActionTriggered(Me, New NavBarActionEventArgs(Modul, actionID, MapPayload(actionID)))
    End Sub

    ''' <summary>
    ''' Maps each action to the master-data kind a listener should open and returns it boxed as
    ''' Object. The mapping is one to one except for two actions that share a target. Any action
    ''' without a case, such as MANAGE_Locations from the BirdBase menu, yields Nothing.
    ''' </summary>
    Private Function MapPayload(actionID As clsEnums.eMenuConstants) As Object
        Select Case actionID
            Case clsEnums.eMenuConstants.MANAGE_AmphibiaReptilia : Return clsEnums.eMasterData.Species_AmphibienReptilien
            Case clsEnums.eMenuConstants.MANAGE_Fish : Return clsEnums.eMasterData.Species_Fische
            Case clsEnums.eMenuConstants.MANAGE_Mammals : Return clsEnums.eMasterData.Species_Saeugetiere
            Case clsEnums.eMenuConstants.MANAGE_Birds : Return clsEnums.eMasterData.Species_Voegel
            Case clsEnums.eMenuConstants.MANAGE_Invertebrates : Return clsEnums.eMasterData.Species_Wirbellose
            Case clsEnums.eMenuConstants.MANAGE_Plantae : Return clsEnums.eMasterData.Species_Pflanzen
            Case clsEnums.eMenuConstants.MANAGE_Fungi : Return clsEnums.eMasterData.Species_Pilze
            Case clsEnums.eMenuConstants.MANAGE_AllSpeciesInAllGroups : Return clsEnums.eMasterData.Species_AlleArten
            Case clsEnums.eMenuConstants.MANAGE_SpeciesTree : Return clsEnums.eMasterData.SpeciesTree
            Case clsEnums.eMenuConstants.MANAGE_SpeciesGroups : Return clsEnums.eMasterData.SpeciesGroups
            Case clsEnums.eMenuConstants.MANAGE_SpeciesGroupsSpecial : Return clsEnums.eMasterData.SpeciesGroupsSpecial
            Case clsEnums.eMenuConstants.MANAGE_Observers : Return clsEnums.eMasterData.Beobachter
            Case clsEnums.eMenuConstants.MANAGE_Herkunft : Return clsEnums.eMasterData.Herkunft
            Case clsEnums.eMenuConstants.MANAGE_Atlas : Return clsEnums.eMasterData.Atlas
            Case clsEnums.eMenuConstants.MANAGE_Literature : Return clsEnums.eMasterData.Literature
            Case clsEnums.eMenuConstants.MANAGE_CollectionTypes : Return clsEnums.eMasterData.Sammlungen
            Case clsEnums.eMenuConstants.MANAGE_Age : Return clsEnums.eMasterData.Age
            Case clsEnums.eMenuConstants.MANAGE_BiotopTypes : Return clsEnums.eMasterData.BiotopTypen
            Case clsEnums.eMenuConstants.MANAGE_BirdDataHerkunft : Return clsEnums.eMasterData.DatenbankHerkunft
            Case clsEnums.eMenuConstants.MANAGE_Units : Return clsEnums.eMasterData.Units
            Case clsEnums.eMenuConstants.MANAGE_FFH_SPECIES_CRITERIA : Return clsEnums.eMasterData.FFH_BewertungsKriterienArt
            Case clsEnums.eMenuConstants.MANAGE_FFH_LRT_OBJECT_CRITERIA : Return clsEnums.eMasterData.FFH_BewertungsKriterienLrt
            Case clsEnums.eMenuConstants.MANAGE_LrtObject : Return clsEnums.eMasterData.FFH_Lrt
            Case clsEnums.eMenuConstants.MANAGE_GeoEntity : Return clsEnums.eMasterData.GeoEntity
            Case clsEnums.eMenuConstants.MANAGE_Gewaesser : Return clsEnums.eMasterData.Gewaesser
            Case clsEnums.eMenuConstants.MANAGE_Habitats : Return clsEnums.eMasterData.Habitate
            Case clsEnums.eMenuConstants.MANAGE_MapServices : Return clsEnums.eMasterData.MapService
            Case clsEnums.eMenuConstants.MANAGE_MapServicesWMTS : Return clsEnums.eMasterData.MapServiceWMTS
            Case clsEnums.eMenuConstants.MANAGE_ObservationTypes : Return clsEnums.eMasterData.Nachweistypen
            Case clsEnums.eMenuConstants.MANAGE_LocationTypes : Return clsEnums.eMasterData.Ortstypen
            Case clsEnums.eMenuConstants.MANAGE_LocationDetails : Return clsEnums.eMasterData.Ortsdetail
            Case clsEnums.eMenuConstants.MANAGE_OrtsdetailReferences : Return clsEnums.eMasterData.Ortsdetail_Referenz
            Case clsEnums.eMenuConstants.MANAGE_Qualitaet : Return clsEnums.eMasterData.Qualitaet
            Case clsEnums.eMenuConstants.MANAGE_QuartierType : Return clsEnums.eMasterData.QuartierTypen
            Case clsEnums.eMenuConstants.MANAGE_Quelle : Return clsEnums.eMasterData.Sources
            Case clsEnums.eMenuConstants.MANAGE_Region : Return clsEnums.eMasterData.Regions
            Case clsEnums.eMenuConstants.MANAGE_Reproduktion : Return clsEnums.eMasterData.Reproduction
            Case clsEnums.eMenuConstants.MANAGE_Toleranz : Return clsEnums.eMasterData.Toleranz
            Case clsEnums.eMenuConstants.MANAGE_BehaviourState : Return clsEnums.eMasterData.BehaviourState
            Case clsEnums.eMenuConstants.MANAGE_Annotations : Return clsEnums.eMasterData.Annotations
            ' Both annotation references and reference-list entries open the same master-data
            ' kind, so listeners cannot tell from the payload which entry was clicked; they must
            ' check the actionID.
            Case clsEnums.eMenuConstants.MANAGE_AnnotationsReferences, clsEnums.eMenuConstants.MANAGE_ReferenceValues : Return clsEnums.eMasterData.Annotation_Referenz
            Case clsEnums.eMenuConstants.MANAGE_CustomSql : Return clsEnums.eMasterData.CustomSql
            Case clsEnums.eMenuConstants.MANAGE_User : Return clsEnums.eMasterData.Benutzer
            Case clsEnums.eMenuConstants.MANAGE_WorkTask : Return clsEnums.eMasterData.WorkTask
            Case clsEnums.eMenuConstants.MANAGE_BiotopType_KV : Return clsEnums.eMasterData.BiotopTypenRingserien
            Case clsEnums.eMenuConstants.MANAGE_Beringungszentrale_KV : Return clsEnums.eMasterData.BeringungszentralenBatBase
            Case clsEnums.eMenuConstants.MANAGE_Ringfarbe_KV : Return clsEnums.eMasterData.RingfarbenBatBase
            Case clsEnums.eMenuConstants.MANAGE_LetterTypes : Return clsEnums.eMasterData.Brieftypen
            Case clsEnums.eMenuConstants.MANAGE_BeringungsseriesType : Return clsEnums.eMasterData.Ringserien
            Case clsEnums.eMenuConstants.MANAGE_BeringungszentraleType : Return clsEnums.eMasterData.Beringungszentralen
            Case clsEnums.eMenuConstants.MANAGE_AliasType : Return clsEnums.eMasterData.AliasTypes
            Case clsEnums.eMenuConstants.MANAGE_BeringerStatus : Return clsEnums.eMasterData.BeringerStatus
            Case clsEnums.eMenuConstants.MANAGE_RingserieBirdStatus : Return clsEnums.eMasterData.BeringungsStatus_Ringserie_Mehrfach
            Case clsEnums.eMenuConstants.MANAGE_RingBirdStatus : Return clsEnums.eMasterData.BrutStatus_Mehrfach
            Case clsEnums.eMenuConstants.MANAGE_RingBirdStatusSpecific : Return clsEnums.eMasterData.BeringungsStatus_Mehrfach
            Case clsEnums.eMenuConstants.MANAGE_BirdCondition : Return clsEnums.eMasterData.BeringungsStatus_Einfach
            Case clsEnums.eMenuConstants.MANAGE_RingobservationBirdStatus : Return clsEnums.eMasterData.FundStatus
            Case clsEnums.eMenuConstants.MANAGE_Cause : Return clsEnums.eMasterData.FundUrsache
            Case clsEnums.eMenuConstants.MANAGE_Condition : Return clsEnums.eMasterData.Fundzustand
            Case clsEnums.eMenuConstants.MANAGE_Nachbeobachter : Return clsEnums.eMasterData.Nachbeobachter
            Case clsEnums.eMenuConstants.MANAGE_HerkunftFarbe : Return clsEnums.eMasterData.Ringfarben
            Case clsEnums.eMenuConstants.MANAGE_Material : Return clsEnums.eMasterData.RingerMaterial
            Case clsEnums.eMenuConstants.MANAGE_SonderkennzString : Return clsEnums.eMasterData.SonderKennzeichen_Species
            Case clsEnums.eMenuConstants.MANAGE_SonderkennzeichenType : Return clsEnums.eMasterData.SonderKennzeichen_Inhalt
            Case clsEnums.eMenuConstants.MANAGE_Verifikation : Return clsEnums.eMasterData.Verifikation
            Case clsEnums.eMenuConstants.MANAGE_VerweisType : Return clsEnums.eMasterData.VerweisType_RingTo
        End Select

        ' Reached for every action not listed above. The event is still raised, just with a
        ' Nothing payload.
        Return Nothing
    End Function

#End Region

End Class
