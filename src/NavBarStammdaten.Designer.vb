<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NavBarStammdaten
    Inherits NORNERIO.Standard.Controls.DevEx.ctlBase

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.cmdBatBase = New DevExpress.XtraEditors.DropDownButton()
        Me.cmdWeitereStammdaten = New DevExpress.XtraEditors.DropDownButton()
        Me.cmdZentralen = New DevExpress.XtraEditors.SimpleButton()
        Me.cmdRingserien = New DevExpress.XtraEditors.SimpleButton()
        Me.cmdBrieftypen = New DevExpress.XtraEditors.SimpleButton()
        Me.cmdHerkunft = New DevExpress.XtraEditors.SimpleButton()
        Me.cmdBeobachter = New DevExpress.XtraEditors.SimpleButton()
        Me.cmdArten = New DevExpress.XtraEditors.DropDownButton()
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
        Me.LayoutControl1.Controls.Add(Me.cmdBatBase)
        Me.LayoutControl1.Controls.Add(Me.cmdWeitereStammdaten)
        Me.LayoutControl1.Controls.Add(Me.cmdZentralen)
        Me.LayoutControl1.Controls.Add(Me.cmdRingserien)
        Me.LayoutControl1.Controls.Add(Me.cmdBrieftypen)
        Me.LayoutControl1.Controls.Add(Me.cmdHerkunft)
        Me.LayoutControl1.Controls.Add(Me.cmdBeobachter)
        Me.LayoutControl1.Controls.Add(Me.cmdArten)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(300, 253)
        Me.LayoutControl1.TabIndex = 1
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'cmdBatBase
        '
        Me.cmdBatBase.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.cmdBatBase.Location = New System.Drawing.Point(9, 213)
        Me.cmdBatBase.Name = "cmdBatBase"
        Me.cmdBatBase.Size = New System.Drawing.Size(282, 22)
        Me.cmdBatBase.StyleController = Me.LayoutControl1
        Me.cmdBatBase.TabIndex = 11
        Me.cmdBatBase.Text = "Stammdaten BatBase"
        '
        'cmdWeitereStammdaten
        '
        Me.cmdWeitereStammdaten.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.cmdWeitereStammdaten.Location = New System.Drawing.Point(9, 187)
        Me.cmdWeitereStammdaten.Name = "cmdWeitereStammdaten"
        Me.cmdWeitereStammdaten.Size = New System.Drawing.Size(282, 22)
        Me.cmdWeitereStammdaten.StyleController = Me.LayoutControl1
        Me.cmdWeitereStammdaten.TabIndex = 10
        Me.cmdWeitereStammdaten.Text = "Weitere Stammdaten"
        '
        'cmdZentralen
        '
        Me.cmdZentralen.Location = New System.Drawing.Point(9, 161)
        Me.cmdZentralen.Name = "cmdZentralen"
        Me.cmdZentralen.Size = New System.Drawing.Size(282, 22)
        Me.cmdZentralen.StyleController = Me.LayoutControl1
        Me.cmdZentralen.TabIndex = 9
        Me.cmdZentralen.Text = "Zentralen"
        '
        'cmdRingserien
        '
        Me.cmdRingserien.Location = New System.Drawing.Point(9, 135)
        Me.cmdRingserien.Name = "cmdRingserien"
        Me.cmdRingserien.Size = New System.Drawing.Size(282, 22)
        Me.cmdRingserien.StyleController = Me.LayoutControl1
        Me.cmdRingserien.TabIndex = 8
        Me.cmdRingserien.Text = "Ringserien"
        '
        'cmdBrieftypen
        '
        Me.cmdBrieftypen.Location = New System.Drawing.Point(9, 109)
        Me.cmdBrieftypen.Name = "cmdBrieftypen"
        Me.cmdBrieftypen.Size = New System.Drawing.Size(282, 22)
        Me.cmdBrieftypen.StyleController = Me.LayoutControl1
        Me.cmdBrieftypen.TabIndex = 7
        Me.cmdBrieftypen.Text = "Brieftypen"
        '
        'cmdHerkunft
        '
        Me.cmdHerkunft.Location = New System.Drawing.Point(9, 83)
        Me.cmdHerkunft.Name = "cmdHerkunft"
        Me.cmdHerkunft.Size = New System.Drawing.Size(282, 22)
        Me.cmdHerkunft.StyleController = Me.LayoutControl1
        Me.cmdHerkunft.TabIndex = 6
        Me.cmdHerkunft.Text = "Herkunft"
        '
        'cmdBeobachter
        '
        Me.cmdBeobachter.Location = New System.Drawing.Point(9, 57)
        Me.cmdBeobachter.Name = "cmdBeobachter"
        Me.cmdBeobachter.Size = New System.Drawing.Size(282, 22)
        Me.cmdBeobachter.StyleController = Me.LayoutControl1
        Me.cmdBeobachter.TabIndex = 5
        Me.cmdBeobachter.Text = "Beobachter"
        '
        'cmdArten
        '
        Me.cmdArten.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        Me.cmdArten.Location = New System.Drawing.Point(9, 31)
        Me.cmdArten.Name = "cmdArten"
        Me.cmdArten.Size = New System.Drawing.Size(282, 22)
        Me.cmdArten.StyleController = Me.LayoutControl1
        Me.cmdArten.TabIndex = 4
        Me.cmdArten.Text = "Arten"
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.GroupStyle = DevExpress.Utils.GroupStyle.Light
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlGroup1})
        Me.Root.Name = "Root"
        Me.Root.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.Root.Size = New System.Drawing.Size(300, 253)
        Me.Root.Text = "Modulauswahl"
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.GroupStyle = DevExpress.Utils.GroupStyle.Light
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2, Me.LayoutControlItem3, Me.LayoutControlItem4, Me.LayoutControlItem5, Me.LayoutControlItem6, Me.LayoutControlItem7, Me.LayoutControlItem8, Me.EmptySpaceItem1})
        Me.LayoutControlGroup1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(5, 5, 5, 5)
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(300, 253)
        Me.LayoutControlGroup1.Text = "Treffen Sie eine Auswahl"
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.cmdArten
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.cmdBeobachter
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 26)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem2.TextVisible = False
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.cmdHerkunft
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 52)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem3.TextVisible = False
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.cmdBrieftypen
        Me.LayoutControlItem4.Location = New System.Drawing.Point(0, 78)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem4.TextVisible = False
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.cmdRingserien
        Me.LayoutControlItem5.Location = New System.Drawing.Point(0, 104)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem5.TextVisible = False
        '
        'LayoutControlItem6
        '
        Me.LayoutControlItem6.Control = Me.cmdZentralen
        Me.LayoutControlItem6.Location = New System.Drawing.Point(0, 130)
        Me.LayoutControlItem6.Name = "LayoutControlItem6"
        Me.LayoutControlItem6.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem6.TextVisible = False
        '
        'LayoutControlItem7
        '
        Me.LayoutControlItem7.Control = Me.cmdWeitereStammdaten
        Me.LayoutControlItem7.Location = New System.Drawing.Point(0, 156)
        Me.LayoutControlItem7.Name = "LayoutControlItem7"
        Me.LayoutControlItem7.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem7.TextVisible = False
        '
        'LayoutControlItem8
        '
        Me.LayoutControlItem8.Control = Me.cmdBatBase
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
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(286, 35)
        '
        'NavBarStammdaten
        '
        Me.Controls.Add(Me.LayoutControl1)
        Me.Name = "NavBarStammdaten"
        Me.Size = New System.Drawing.Size(300, 253)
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
    Friend WithEvents cmdBatBase As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdWeitereStammdaten As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdZentralen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmdRingserien As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmdBrieftypen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmdHerkunft As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmdBeobachter As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmdArten As DevExpress.XtraEditors.DropDownButton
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
