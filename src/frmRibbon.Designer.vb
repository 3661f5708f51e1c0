Partial Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'WICHTIG: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim ButtonImageOptions1 As DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions = New DevExpress.XtraEditors.ButtonsPanelControl.ButtonImageOptions()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRibbon))
        Me.RibbonControl = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.appMenuMain = New DevExpress.XtraBars.Ribbon.ApplicationMenu(Me.components)
        Me.pccAppMenuRecent = New DevExpress.XtraBars.PopupControlContainer(Me.components)
        Me.pcAppMenuRecent = New DevExpress.XtraEditors.PanelControl()
        Me.lblAppMenuRecentHeader = New DevExpress.XtraEditors.LabelControl()
        Me.RibbonStatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.NavBarGroup1 = New DevExpress.XtraNavBar.NavBarGroup()
        Me.layoutControl = New DevExpress.XtraLayout.LayoutControl()
        Me.PanelNavBar = New DevExpress.XtraEditors.RoundedSkinPanel()
        Me.NavBarControl = New DevExpress.XtraNavBar.NavBarControl()
        Me.PanelModuleCard = New DevExpress.XtraEditors.RoundedSkinPanel()
        Me.layoutControlModule = New DevExpress.XtraLayout.LayoutControl()
        Me.PanelModule = New DevExpress.XtraEditors.PanelControl()
        Me.layoutControlGroupModule = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.layoutControlGroupForm = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.layoutControlGroupNavBar = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.navBarLayoutControlItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.lciModule = New DevExpress.XtraLayout.LayoutControlItem()
        Me.splitterItem = New DevExpress.XtraLayout.SplitterItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.appMenuMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pccAppMenuRecent, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pccAppMenuRecent.SuspendLayout()
        CType(Me.pcAppMenuRecent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.layoutControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.layoutControl.SuspendLayout()
        CType(Me.PanelNavBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelNavBar.SuspendLayout()
        CType(Me.NavBarControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelModuleCard, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelModuleCard.SuspendLayout()
        CType(Me.layoutControlModule, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.layoutControlModule.SuspendLayout()
        CType(Me.PanelModule, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.layoutControlGroupModule, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.layoutControlGroupForm, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.layoutControlGroupNavBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.navBarLayoutControlItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lciModule, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.splitterItem, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonDropDownControl = Me.appMenuMain
        '
        '
        '
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl.ExpandCollapseItem})
        Me.RibbonControl.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl.MaxItemId = 4
        Me.RibbonControl.Name = "RibbonControl"
        Me.RibbonControl.Size = New System.Drawing.Size(956, 58)
        Me.RibbonControl.StatusBar = Me.RibbonStatusBar
        '
        'appMenuMain
        '
        Me.appMenuMain.MenuDrawMode = DevExpress.XtraBars.MenuDrawMode.LargeImagesText
        Me.appMenuMain.Name = "appMenuMain"
        Me.appMenuMain.Ribbon = Me.RibbonControl
        Me.appMenuMain.RightPaneControlContainer = Me.pccAppMenuRecent
        Me.appMenuMain.RightPaneWidth = 280
        Me.appMenuMain.ShowRightPane = True
        '
        'pccAppMenuRecent
        '
        Me.pccAppMenuRecent.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pccAppMenuRecent.Controls.Add(Me.pcAppMenuRecent)
        Me.pccAppMenuRecent.Controls.Add(Me.lblAppMenuRecentHeader)
        Me.pccAppMenuRecent.Location = New System.Drawing.Point(0, 0)
        Me.pccAppMenuRecent.Name = "pccAppMenuRecent"
        Me.pccAppMenuRecent.Ribbon = Me.RibbonControl
        Me.pccAppMenuRecent.Size = New System.Drawing.Size(280, 400)
        Me.pccAppMenuRecent.TabIndex = 11
        Me.pccAppMenuRecent.Visible = False
        '
        'pcAppMenuRecent
        '
        Me.pcAppMenuRecent.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pcAppMenuRecent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pcAppMenuRecent.Location = New System.Drawing.Point(0, 13)
        Me.pcAppMenuRecent.Name = "pcAppMenuRecent"
        Me.pcAppMenuRecent.Size = New System.Drawing.Size(280, 387)
        Me.pcAppMenuRecent.TabIndex = 0
        '
        'lblAppMenuRecentHeader
        '
        Me.lblAppMenuRecentHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblAppMenuRecentHeader.Location = New System.Drawing.Point(0, 0)
        Me.lblAppMenuRecentHeader.Name = "lblAppMenuRecentHeader"
        Me.lblAppMenuRecentHeader.Size = New System.Drawing.Size(97, 13)
        Me.lblAppMenuRecentHeader.TabIndex = 1
        Me.lblAppMenuRecentHeader.Text = "Letzte Datenbanken"
        '
        'RibbonStatusBar
        '
        Me.RibbonStatusBar.Location = New System.Drawing.Point(0, 550)
        Me.RibbonStatusBar.Name = "RibbonStatusBar"
        Me.RibbonStatusBar.Ribbon = Me.RibbonControl
        Me.RibbonStatusBar.Size = New System.Drawing.Size(956, 24)
        '
        'NavBarGroup1
        '
        Me.NavBarGroup1.Caption = "NavBarGroup1"
        Me.NavBarGroup1.Expanded = True
        Me.NavBarGroup1.Name = "NavBarGroup1"
        '
        'layoutControl
        '
        Me.layoutControl.AllowCustomization = False
        Me.layoutControl.Controls.Add(Me.PanelNavBar)
        Me.layoutControl.Controls.Add(Me.PanelModuleCard)
        Me.layoutControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutControl.Location = New System.Drawing.Point(0, 58)
        Me.layoutControl.Margin = New System.Windows.Forms.Padding(0)
        Me.layoutControl.Name = "layoutControl"
        Me.layoutControl.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Drawing.Rectangle(2109, 206, 868, 734)
        Me.layoutControl.Root = Me.layoutControlGroupForm
        Me.layoutControl.Size = New System.Drawing.Size(956, 492)
        Me.layoutControl.TabIndex = 8
        Me.layoutControl.Text = "layoutControl1"
        '
        'PanelNavBar
        '
        Me.PanelNavBar.AllowResize = DevExpress.Utils.DefaultBoolean.[False]
        Me.PanelNavBar.Controls.Add(Me.NavBarControl)
        Me.PanelNavBar.Location = New System.Drawing.Point(1, 1)
        Me.PanelNavBar.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelNavBar.Name = "PanelNavBar"
        Me.PanelNavBar.Size = New System.Drawing.Size(247, 490)
        Me.PanelNavBar.TabIndex = 5
        '
        'NavBarControl
        '
        Me.NavBarControl.AllowHorizontalResizing = DevExpress.Utils.DefaultBoolean.[True]
        Me.NavBarControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NavBarControl.LinkSelectionMode = DevExpress.XtraNavBar.LinkSelectionModeType.OneInControl
        Me.NavBarControl.Location = New System.Drawing.Point(0, 0)
        Me.NavBarControl.Margin = New System.Windows.Forms.Padding(0)
        Me.NavBarControl.Name = "NavBarControl"
        Me.NavBarControl.NavigationPaneGroupClientHeight = 160
        Me.NavBarControl.NavigationPaneMaxVisibleGroups = 10
        Me.NavBarControl.OptionsNavPane.ExpandedWidth = 200
        Me.NavBarControl.PaintStyleKind = DevExpress.XtraNavBar.NavBarViewKind.NavigationPane
        Me.NavBarControl.Size = New System.Drawing.Size(247, 490)
        Me.NavBarControl.StoreDefaultPaintStyleName = True
        Me.NavBarControl.TabIndex = 5
        Me.NavBarControl.Text = "navBarControl1"
        '
        'PanelModuleCard
        '
        Me.PanelModuleCard.AllowResize = DevExpress.Utils.DefaultBoolean.[False]
        Me.PanelModuleCard.Controls.Add(Me.layoutControlModule)
        Me.PanelModuleCard.Location = New System.Drawing.Point(260, 0)
        Me.PanelModuleCard.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelModuleCard.Name = "PanelModuleCard"
        Me.PanelModuleCard.Size = New System.Drawing.Size(696, 492)
        Me.PanelModuleCard.TabIndex = 6
        '
        'layoutControlModule
        '
        Me.layoutControlModule.AllowCustomization = False
        Me.layoutControlModule.Controls.Add(Me.PanelModule)
        Me.layoutControlModule.Dock = System.Windows.Forms.DockStyle.Fill
        Me.layoutControlModule.Location = New System.Drawing.Point(0, 0)
        Me.layoutControlModule.Margin = New System.Windows.Forms.Padding(0)
        Me.layoutControlModule.Name = "layoutControlModule"
        Me.layoutControlModule.OptionsView.RoundedPanelIntegrationMode = DevExpress.XtraLayout.RoundedPanelIntegrationMode.RoundedStyle
        Me.layoutControlModule.Root = Me.layoutControlGroupModule
        Me.layoutControlModule.Size = New System.Drawing.Size(696, 492)
        Me.layoutControlModule.TabIndex = 0
        '
        'PanelModule
        '
        Me.PanelModule.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PanelModule.Location = New System.Drawing.Point(0, 22)
        Me.PanelModule.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelModule.Name = "PanelModule"
        Me.PanelModule.Size = New System.Drawing.Size(696, 470)
        Me.PanelModule.TabIndex = 0
        '
        'layoutControlGroupModule
        '
        Me.layoutControlGroupModule.CustomHeaderButtons.AddRange(New DevExpress.XtraEditors.ButtonPanel.IBaseButton() {New DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton("", True, ButtonImageOptions1, DevExpress.XtraBars.Docking2010.ButtonStyle.PushButton, "", -1, True, Nothing, True, False, True, Nothing, -1)})
        Me.layoutControlGroupModule.GroupStyle = DevExpress.Utils.GroupStyle.Card
        Me.layoutControlGroupModule.HeaderButtonsLocation = DevExpress.Utils.GroupElementLocation.AfterText
        Me.layoutControlGroupModule.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1})
        Me.layoutControlGroupModule.Name = "layoutControlGroupModule"
        Me.layoutControlGroupModule.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.layoutControlGroupModule.Size = New System.Drawing.Size(696, 492)
        Me.layoutControlGroupModule.Text = "Browser"
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.PanelModule
        Me.LayoutControlItem1.ImageOptions.Image = My.Resources.Resources.first_16x16
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlItem1.Size = New System.Drawing.Size(696, 470)
        Me.LayoutControlItem1.TextVisible = False
        '
        'layoutControlGroupForm
        '
        Me.layoutControlGroupForm.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.layoutControlGroupForm.GroupBordersVisible = False
        Me.layoutControlGroupForm.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.layoutControlGroupNavBar, Me.lciModule, Me.splitterItem})
        Me.layoutControlGroupForm.Name = "Root"
        Me.layoutControlGroupForm.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.layoutControlGroupForm.Size = New System.Drawing.Size(956, 492)
        Me.layoutControlGroupForm.TextVisible = False
        '
        'layoutControlGroupNavBar
        '
        Me.layoutControlGroupNavBar.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.navBarLayoutControlItem})
        Me.layoutControlGroupNavBar.Location = New System.Drawing.Point(0, 0)
        Me.layoutControlGroupNavBar.Name = "layoutControlGroupNavBar"
        Me.layoutControlGroupNavBar.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.layoutControlGroupNavBar.Size = New System.Drawing.Size(250, 492)
        Me.layoutControlGroupNavBar.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 1, 0, 0)
        Me.layoutControlGroupNavBar.TextVisible = False
        '
        'navBarLayoutControlItem
        '
        Me.navBarLayoutControlItem.BestFitWeight = 20
        Me.navBarLayoutControlItem.Control = Me.PanelNavBar
        Me.navBarLayoutControlItem.CustomizationFormText = "navBarLayoutControlItem"
        Me.navBarLayoutControlItem.Location = New System.Drawing.Point(0, 0)
        Me.navBarLayoutControlItem.Name = "layoutControlItem1"
        Me.navBarLayoutControlItem.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.navBarLayoutControlItem.Size = New System.Drawing.Size(247, 490)
        Me.navBarLayoutControlItem.Text = "navBarLayoutControlItem"
        Me.navBarLayoutControlItem.TextVisible = False
        '
        'lciModule
        '
        Me.lciModule.Control = Me.PanelModuleCard
        Me.lciModule.Location = New System.Drawing.Point(260, 0)
        Me.lciModule.Name = "lciModule"
        Me.lciModule.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.lciModule.Size = New System.Drawing.Size(696, 492)
        Me.lciModule.TextVisible = False
        '
        'splitterItem
        '
        Me.splitterItem.FixedStyle = DevExpress.XtraLayout.SplitterItemFixedStyles.LeftTop
        Me.splitterItem.Location = New System.Drawing.Point(250, 0)
        Me.splitterItem.Name = "splitterItem"
        Me.splitterItem.ShowSplitGlyph = DevExpress.Utils.DefaultBoolean.[True]
        Me.splitterItem.Size = New System.Drawing.Size(10, 492)
        '
        'frmRibbon
        '
        Me.AllowFormGlass = DevExpress.Utils.DefaultBoolean.[True]
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(956, 574)
        Me.Controls.Add(Me.layoutControl)
        Me.Controls.Add(Me.pccAppMenuRecent)
        Me.Controls.Add(Me.RibbonControl)
        Me.Controls.Add(Me.RibbonStatusBar)
        Me.IconOptions.Icon = CType(resources.GetObject("frmRibbon.IconOptions.Icon"), System.Drawing.Icon)
        Me.IconOptions.Image = CType(resources.GetObject("frmRibbon.IconOptions.Image"), System.Drawing.Image)
        Me.IconOptions.LargeImage = CType(resources.GetObject("frmRibbon.IconOptions.LargeImage"), System.Drawing.Image)
        Me.KeyPreview = True
        Me.Name = "frmRibbon"
        Me.Ribbon = Me.RibbonControl
        Me.StatusBar = Me.RibbonStatusBar
        Me.Text = "frmRibbon"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.appMenuMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pccAppMenuRecent, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pccAppMenuRecent.ResumeLayout(False)
        Me.pccAppMenuRecent.PerformLayout()
        CType(Me.pcAppMenuRecent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.layoutControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.layoutControl.ResumeLayout(False)
        CType(Me.PanelNavBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelNavBar.ResumeLayout(False)
        CType(Me.NavBarControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelModuleCard, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelModuleCard.ResumeLayout(False)
        CType(Me.layoutControlModule, System.ComponentModel.ISupportInitialize).EndInit()
        Me.layoutControlModule.ResumeLayout(False)
        CType(Me.PanelModule, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.layoutControlGroupModule, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.layoutControlGroupForm, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.layoutControlGroupNavBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.navBarLayoutControlItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lciModule, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.splitterItem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents RibbonControl As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents RibbonStatusBar As DevExpress.XtraBars.Ribbon.RibbonStatusBar
    Friend WithEvents NavBarGroup1 As DevExpress.XtraNavBar.NavBarGroup
    Private WithEvents layoutControl As DevExpress.XtraLayout.LayoutControl
    Private WithEvents NavBarControl As DevExpress.XtraNavBar.NavBarControl
    Private WithEvents layoutControlGroupForm As DevExpress.XtraLayout.LayoutControlGroup
    Private WithEvents layoutControlGroupNavBar As DevExpress.XtraLayout.LayoutControlGroup
    Private WithEvents navBarLayoutControlItem As DevExpress.XtraLayout.LayoutControlItem
    Private WithEvents layoutControlGroupModule As DevExpress.XtraLayout.LayoutControlGroup
    Private WithEvents splitterItem As DevExpress.XtraLayout.SplitterItem
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Private WithEvents lciModule As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents pccAppMenuRecent As DevExpress.XtraBars.PopupControlContainer
    Friend WithEvents pcAppMenuRecent As DevExpress.XtraEditors.PanelControl
End Class
