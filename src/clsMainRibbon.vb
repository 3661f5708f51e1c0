' Wraps a DevExpress RibbonControl and holds the references to its drop buttons, combos, popup
' menus, status bar items and icons, which callers reach through the public fields. The
' constructor stores the control, the shared item click handler and the application type and
' edition, and builds a clsRibbon helper around the control. PrepareMainRibbon then sets the
' ribbon's fixed appearance and applies the current skin. The RibbonStyle property and
' PrepareMainRibbon both turn a style value into a skin through that helper, so the constructor
' must run before either of them.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout.Customization
Imports DevExpress.XtraTreeList
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.MultiBaseCS.UserControls

Partial Public Class clsMainRibbon

    Private _RibbonControl As RibbonControl
    Private _Res As New clsRessourcen
    Private _Ribbon As clsRibbon
    ''' <summary>
    ''' The default style is a raw number cast to the enum, so it need not match a named member.
    ''' PrepareMainRibbon uses it unchanged unless RibbonStyle is assigned first.
    ''' </summary>
    Private _RibbonStyle As clsRibbon.eStyles = CType(-10023, clsRibbon.eStyles)

    Private _DropButtonModulauswahl As DevExpress.XtraBars.BarSubItem
    Private _DropButtonBundesland As DevExpress.XtraBars.BarSubItem
    Private _DropButtonErhaltenEingabefelder As DevExpress.XtraBars.BarSubItem
    ''' <summary>
    ''' Only stored by the constructor. Nothing in the constructor attaches it to any item.
    ''' </summary>
    Private Menu_Clicked As DevExpress.XtraBars.ItemClickEventHandler
    Private cAppType As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eAppType
    Private cAppEdition As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eAppEdition

    ''' <summary>
    ''' Holds at most one PopupMenu per context menu kind, because a Dictionary key can appear only
    ''' once.
    ''' </summary>
    Private _ContextMenus As New Dictionary(Of ShortcutBar.eShortcutBarContextMenu, PopupMenu)
    Public Event StatusBar_DoubleClick As StatusBar_DoubleClickEventHandler

    Public Eingabe_Schreibschutz As DevExpress.XtraBars.BarButtonItem
    Public Eingabe_ZusatzfelderSichtbarkeit As DevExpress.XtraBars.BarButtonItem
    Public MonitoringWolf_Sichtbarkeit As DevExpress.XtraBars.BarSubItem
    Public Monitoring_AddBeobachtung As DevExpress.XtraBars.BarSubItem
    Private _Auswertung_FFHArten As DevExpress.XtraBars.BarSubItem
    Private _Auswertung_FFHLRT As DevExpress.XtraBars.BarSubItem
    Public Monitoring_AuswertungArten As DevExpress.XtraBars.BarItemLink
    Public Monitoring_AuswertungLRT As DevExpress.XtraBars.BarItemLink
    Public Monitoring_ShowOrtMenue As DevExpress.XtraBars.PopupMenu
    Public Monitoring_EditOrtMenue As DevExpress.XtraBars.PopupMenu
    Public Browser_URLCombo As DevExpress.XtraBars.BarEditItem
    Private _AppMenu As ApplicationMenu
    Private _AppMenuDesign As ApplicationMenu
    Private _LastDataBasesContainer As PopupControlContainer
    Private _LastDataBasesPanel As PanelControl
    Private _LastDataBasesHeader As LabelControl
    ''' <summary>
    ''' Listeners of LastDataBaseClicked receive the connection string of the chosen database.
    ''' </summary>
    Public Delegate Sub LastDataBaseClickedEventHandler(ByVal ConnectionString As String)
    Public Event LastDataBaseClicked As LastDataBaseClickedEventHandler
    Public Stammdaten_MaxListDropButton As BarSubItem
    Public OrteUndGebiete_MaxOrteDropButton As BarSubItem
    Public OrteUndGebiete_OrtstypDropButton As DevExpress.XtraBars.BarSubItem
    Public OrteUndGebiete_GeometrietypDropButton As DevExpress.XtraBars.BarSubItem
    Public Importe_ImporttypCombo As DevExpress.XtraBars.BarEditItem
    Public Importe_JahrCombo As DevExpress.XtraBars.BarEditItem
    Public Gruppe_Schreibschutz As DevExpress.XtraBars.BarButtonItem
    Public Gruppe_ZusatzfelderSichtbarkeit As DevExpress.XtraBars.BarButtonItem
    Public Liste_MaxListDropButton As BarSubItem
    Public Karte_Kartenauswahl As BarSubItem
    Public WebTileKarte_Kartenauswahl As BarSubItem
    Public Referenzpflege_ListenauswahlCombo As BarEditItem
    Public Referenzpflege_BiotopauswahlCombo As BarEditItem
    Public Referenzpflege_UserRefAuswahlCombo As BarEditItem
    Public Referenzpflege_ArtenModusauswahlCombo As BarEditItem
    Public Referenzpflege_ArtenDetailsAuswahlCombo As BarEditItem
    Public BatBase_Schreibschutz As DevExpress.XtraBars.BarButtonItem
    Public BatBase_Zusatzfelder As DevExpress.XtraBars.BarButtonItem
    Public BatBase_Cancel As DevExpress.XtraBars.BarButtonItem
    Public BatBase_SaveData As DevExpress.XtraBars.BarButtonItem
    Public Auswertung_ChartSeriesCombo As BarEditItem
    Public Auswertung_Balkenfarbe As BarEditItem
    Public Auswertung_Hintergrundfarbe As BarEditItem
    Public Auswertung_Umrandungsfarbe As BarEditItem
    Public Auswertung_Gitterlinien_Farbe As BarButtonItem
    Public Auswertung_Gitterlinien_Farbe_Picker As ColorPickEdit
    Public StatusBar_StatusImage As BarStaticItem
    Public StatusBar_BrowserStatus As BarStaticItem
    Public StatusBar_DBMS As DevExpress.XtraBars.BarStaticItem
    Public StatusBar_RowNums_Bundesland As BarStaticItem
    Public StatusBar_Connection As BarStaticItem
    Public StatusBar_Server_Time As BarStaticItem
    Public StatusBar_UserGroup As BarStaticItem
    Public StatusBar_FilterMode As BarStaticItem
    Public StatusBar_EditionVersion As BarStaticItem
    Public StatusBar_LicenseImage As BarStaticItem
    Public StatusBar_UserAccount As BarStaticItem
    Public StatusBar_SystemErrors As BarStaticItem
    ''' <summary>
    ''' These images start as Nothing, so BildUserAccountAn and BildUserAccountAus return Nothing
    ''' until something assigns them.
    ''' </summary>
    Private _BildUserAccountAn As Image = Nothing
    Private _BildUserAccountAus As Image = Nothing
    Private _WebTileIconAktiv As Image = Nothing
    Private _WebTileIconGruppe As Image = Nothing

    Public ReadOnly Property BildUserAccountAn As Image
        Get
            Return _BildUserAccountAn
        End Get
    End Property

    Public ReadOnly Property BildUserAccountAus As Image
        Get
            Return _BildUserAccountAus
        End Get
    End Property

    ''' <summary>
    ''' The getter returns the stored value only. It does not read back the skin that is actually
    ''' active.
    ''' </summary>
    Public Property RibbonStyle As clsRibbon.eStyles
        Get
            Return _RibbonStyle
        End Get
        Set(value As clsRibbon.eStyles)
            ' The value is stored before the skin is applied, so a later PrepareMainRibbon call
            ' keeps the same style.
            _RibbonStyle = value
            ' Setting the default UserLookAndFeel changes the skin for the whole application, not
            ' just this ribbon, and it takes effect as soon as the property is set.
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(_Ribbon.GetRibbonStyle(_RibbonStyle))
        End Set
    End Property

#Region "Kontruktor"

    ''' <summary>
    ''' The constructor does no layout or styling of the control. PrepareMainRibbon must be called
    ''' afterwards to configure it.
    ''' </summary>
    Public Sub New(ByRef RibbonControl As RibbonControl, menuClickHandler As ItemClickEventHandler, ByVal AppType As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eAppType, ByVal AppEdition As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eAppEdition)
        _RibbonControl = RibbonControl
        Menu_Clicked = menuClickHandler
        ' The helper is created here because both RibbonStyle and PrepareMainRibbon call
        ' _Ribbon.GetRibbonStyle. Using either one before the constructor has run would fail on a
        ' null helper.
        _Ribbon = New clsRibbon(_RibbonControl)
        cAppType = AppType
        cAppEdition = AppEdition
    End Sub

#End Region

    ''' <summary>
    ''' Can be called before or after RibbonStyle is set. In both orders the skin ends up matching
    ''' the most recently stored style.
    ''' </summary>
    Public Sub PrepareMainRibbon()

        With _RibbonControl
            .ShowApplicationButton = DevExpress.Utils.DefaultBoolean.True
            .ApplicationButtonText = "MultiBaseCS"
            .ApplicationCaption = "MultiBaseCS"
            .ApplicationButtonKeyTip = "M"
            .ShowToolbarCustomizeItem = False
            ' Hiding the quick access toolbar and turning off customization means users cannot
            ' rearrange the ribbon or add items to it.
            .ToolbarLocation = DevExpress.XtraBars.Ribbon.RibbonQuickAccessToolbarLocation.Hidden
            .AllowCustomization = False
            .ShowDisplayOptionsMenuButton = DevExpress.Utils.DefaultBoolean.False
            ' AutoSize lets the control size itself to fit its content rather than keeping a fixed
            ' height.
            .AutoSize = True
        End With

        ' Applies the same mapping as the RibbonStyle setter, so the default style takes effect
        ' even when RibbonStyle is never assigned.
        DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(_Ribbon.GetRibbonStyle(_RibbonStyle))

    End Sub

End Class
