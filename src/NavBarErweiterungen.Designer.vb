<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class NavBarErweiterungen
    Inherits NORNERIO.Standard.Controls.DevEx.ctlBase

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.cmdAlleArten = New DevExpress.XtraEditors.CheckButton()
        Me.cmdHaselmaeuse = New DevExpress.XtraEditors.CheckButton()
        Me.cmdGrossvoegel = New DevExpress.XtraEditors.CheckButton()
        Me.cmdGewoelle = New DevExpress.XtraEditors.CheckButton()
        Me.cmdFledermaeuse = New DevExpress.XtraEditors.CheckButton()
        Me.cmdFischotter = New DevExpress.XtraEditors.CheckButton()
        Me.cmdFische = New DevExpress.XtraEditors.CheckButton()
        Me.cmdBiber = New DevExpress.XtraEditors.CheckButton()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem6 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem7 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem8 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.cmdAlleArten)
        Me.LayoutControl1.Controls.Add(Me.cmdHaselmaeuse)
        Me.LayoutControl1.Controls.Add(Me.cmdGrossvoegel)
        Me.LayoutControl1.Controls.Add(Me.cmdGewoelle)
        Me.LayoutControl1.Controls.Add(Me.cmdFledermaeuse)
        Me.LayoutControl1.Controls.Add(Me.cmdFischotter)
        Me.LayoutControl1.Controls.Add(Me.cmdFische)
        Me.LayoutControl1.Controls.Add(Me.cmdBiber)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(300, 331)
        Me.LayoutControl1.TabIndex = 1
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'cmdAlleArten
        '
        Me.cmdAlleArten.Location = New System.Drawing.Point(9, 213)
        Me.cmdAlleArten.Name = "cmdAlleArten"
        Me.cmdAlleArten.Size = New System.Drawing.Size(282, 22)
        Me.cmdAlleArten.StyleController = Me.LayoutControl1
        Me.cmdAlleArten.TabIndex = 11
        Me.cmdAlleArten.Text = "Alle Beobachtungen"
        '
        'cmdHaselmaeuse
        '
        Me.cmdHaselmaeuse.Location = New System.Drawing.Point(9, 187)
        Me.cmdHaselmaeuse.Name = "cmdHaselmaeuse"
        Me.cmdHaselmaeuse.Size = New System.Drawing.Size(282, 22)
        Me.cmdHaselmaeuse.StyleController = Me.LayoutControl1
        Me.cmdHaselmaeuse.TabIndex = 10
        Me.cmdHaselmaeuse.Text = "Haselmäuse"
        '
        'cmdGrossvoegel
        '
        Me.cmdGrossvoegel.Location = New System.Drawing.Point(9, 161)
        Me.cmdGrossvoegel.Name = "cmdGrossvoegel"
        Me.cmdGrossvoegel.Size = New System.Drawing.Size(282, 22)
        Me.cmdGrossvoegel.StyleController = Me.LayoutControl1
        Me.cmdGrossvoegel.TabIndex = 9
        Me.cmdGrossvoegel.Text = "Großvögel"
        '
        'cmdGewoelle
        '
        Me.cmdGewoelle.Location = New System.Drawing.Point(9, 135)
        Me.cmdGewoelle.Name = "cmdGewoelle"
        Me.cmdGewoelle.Size = New System.Drawing.Size(282, 22)
        Me.cmdGewoelle.StyleController = Me.LayoutControl1
        Me.cmdGewoelle.TabIndex = 8
        Me.cmdGewoelle.Text = "Gewölle"
        '
        'cmdFledermaeuse
        '
        Me.cmdFledermaeuse.Location = New System.Drawing.Point(9, 109)
        Me.cmdFledermaeuse.Name = "cmdFledermaeuse"
        Me.cmdFledermaeuse.Size = New System.Drawing.Size(282, 22)
        Me.cmdFledermaeuse.StyleController = Me.LayoutControl1
        Me.cmdFledermaeuse.TabIndex = 7
        Me.cmdFledermaeuse.Text = "Fledermäuse"
        '
        'cmdFischotter
        '
        Me.cmdFischotter.Location = New System.Drawing.Point(9, 83)
        Me.cmdFischotter.Name = "cmdFischotter"
        Me.cmdFischotter.Size = New System.Drawing.Size(282, 22)
        Me.cmdFischotter.StyleController = Me.LayoutControl1
        Me.cmdFischotter.TabIndex = 6
        Me.cmdFischotter.Text = "Fischotter"
        '
        'cmdFische
        '
        Me.cmdFische.Location = New System.Drawing.Point(9, 57)
        Me.cmdFische.Name = "cmdFische"
        Me.cmdFische.Size = New System.Drawing.Size(282, 22)
        Me.cmdFische.StyleController = Me.LayoutControl1
        Me.cmdFische.TabIndex = 5
        Me.cmdFische.Text = "Fischartenkataster"
        '
        'cmdBiber
        '
        Me.cmdBiber.Location = New System.Drawing.Point(9, 31)
        Me.cmdBiber.Name = "cmdBiber"
        Me.cmdBiber.Size = New System.Drawing.Size(282, 22)
        Me.cmdBiber.StyleController = Me.LayoutControl1
        Me.cmdBiber.TabIndex = 4
        Me.cmdBiber.Text = "Biber"
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.GroupStyle = DevExpress.Utils.GroupStyle.Title
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlGroup1})
        Me.Root.Name = "Root"
        Me.Root.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.Root.Size = New System.Drawing.Size(300, 331)
        Me.Root.Text = "Modulauswahl"
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.GroupStyle = DevExpress.Utils.GroupStyle.Title
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2, Me.LayoutControlItem3, Me.LayoutControlItem4, Me.LayoutControlItem5, Me.LayoutControlItem6, Me.LayoutControlItem7, Me.LayoutControlItem8, Me.EmptySpaceItem1})
        Me.LayoutControlGroup1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(5, 5, 5, 5)
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(300, 331)
        Me.LayoutControlGroup1.Text = "Erweiterungen"
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.cmdBiber
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.cmdFische
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 26)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem2.TextVisible = False
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.cmdFischotter
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 52)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem3.TextVisible = False
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.cmdFledermaeuse
        Me.LayoutControlItem4.Location = New System.Drawing.Point(0, 78)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem4.TextVisible = False
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.cmdGewoelle
        Me.LayoutControlItem5.Location = New System.Drawing.Point(0, 104)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem5.TextVisible = False
        '
        'LayoutControlItem6
        '
        Me.LayoutControlItem6.Control = Me.cmdGrossvoegel
        Me.LayoutControlItem6.Location = New System.Drawing.Point(0, 130)
        Me.LayoutControlItem6.Name = "LayoutControlItem6"
        Me.LayoutControlItem6.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem6.TextVisible = False
        '
        'LayoutControlItem7
        '
        Me.LayoutControlItem7.Control = Me.cmdHaselmaeuse
        Me.LayoutControlItem7.Location = New System.Drawing.Point(0, 156)
        Me.LayoutControlItem7.Name = "LayoutControlItem7"
        Me.LayoutControlItem7.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem7.TextVisible = False
        '
        'LayoutControlItem8
        '
        Me.LayoutControlItem8.Control = Me.cmdAlleArten
        Me.LayoutControlItem8.Location = New System.Drawing.Point(0, 182)
        Me.LayoutControlItem8.Name = "LayoutControlItem8"
        Me.LayoutControlItem8.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem8.TextVisible = False
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(0, 208)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(286, 100)
        '
        'NavBarErweiterungen
        '
        Me.Controls.Add(Me.LayoutControl1)
        Me.Name = "NavBarErweiterungen"
        Me.Size = New System.Drawing.Size(300, 331)
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents cmdAlleArten As DevExpress.XtraEditors.CheckButton
    Friend WithEvents cmdHaselmaeuse As DevExpress.XtraEditors.CheckButton
    Friend WithEvents cmdGrossvoegel As DevExpress.XtraEditors.CheckButton
    Friend WithEvents cmdGewoelle As DevExpress.XtraEditors.CheckButton
    Friend WithEvents cmdFledermaeuse As DevExpress.XtraEditors.CheckButton
    Friend WithEvents cmdFischotter As DevExpress.XtraEditors.CheckButton
    Friend WithEvents cmdFische As DevExpress.XtraEditors.CheckButton
    Friend WithEvents cmdBiber As DevExpress.XtraEditors.CheckButton
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem6 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem7 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem8 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem

End Class
