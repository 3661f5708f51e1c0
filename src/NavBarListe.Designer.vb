<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NavBarListe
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
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich. Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.cmdShowInMap = New DevExpress.XtraEditors.DropDownButton()
        Me.cmdSize = New DevExpress.XtraEditors.DropDownButton()
        Me.cmdColor = New DevExpress.XtraEditors.DropDownButton()
        Me.cboLayerName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.cmdZielModul = New DevExpress.XtraEditors.DropDownButton()
        Me.cmdZuletztImportierte = New DevExpress.XtraEditors.SimpleButton()
        Me.cmdZuletztErfasste = New DevExpress.XtraEditors.SimpleButton()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup2 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItemColor = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItemSize = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItemShowInMap = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.cboLayerName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItemColor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItemSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItemShowInMap, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.cmdShowInMap)
        Me.LayoutControl1.Controls.Add(Me.cmdSize)
        Me.LayoutControl1.Controls.Add(Me.cmdColor)
        Me.LayoutControl1.Controls.Add(Me.cboLayerName)
        Me.LayoutControl1.Controls.Add(Me.cmdZielModul)
        Me.LayoutControl1.Controls.Add(Me.cmdZuletztImportierte)
        Me.LayoutControl1.Controls.Add(Me.cmdZuletztErfasste)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(300, 300)
        Me.LayoutControl1.TabIndex = 1
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'cmdShowInMap
        '
        Me.cmdShowInMap.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.cmdShowInMap.Location = New System.Drawing.Point(13, 205)
        Me.cmdShowInMap.Name = "cmdShowInMap"
        Me.cmdShowInMap.Size = New System.Drawing.Size(274, 22)
        Me.cmdShowInMap.StyleController = Me.LayoutControl1
        Me.cmdShowInMap.TabIndex = 11
        Me.cmdShowInMap.Text = "In Karte anzeigen"
        '
        'cmdSize
        '
        Me.cmdSize.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.cmdSize.Location = New System.Drawing.Point(150, 179)
        Me.cmdSize.Name = "cmdSize"
        Me.cmdSize.Size = New System.Drawing.Size(137, 22)
        Me.cmdSize.StyleController = Me.LayoutControl1
        Me.cmdSize.TabIndex = 10
        Me.cmdSize.Text = "Größe"
        '
        'cmdColor
        '
        Me.cmdColor.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.cmdColor.Location = New System.Drawing.Point(13, 179)
        Me.cmdColor.Name = "cmdColor"
        Me.cmdColor.Size = New System.Drawing.Size(133, 22)
        Me.cmdColor.StyleController = Me.LayoutControl1
        Me.cmdColor.TabIndex = 9
        Me.cmdColor.Text = "Farbe"
        '
        'cboLayerName
        '
        Me.cboLayerName.Location = New System.Drawing.Point(13, 155)
        Me.cboLayerName.Name = "cboLayerName"
        Me.cboLayerName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboLayerName.Size = New System.Drawing.Size(274, 20)
        Me.cboLayerName.StyleController = Me.LayoutControl1
        Me.cboLayerName.TabIndex = 8
        '
        'cmdZielModul
        '
        Me.cmdZielModul.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Hide
        Me.cmdZielModul.Location = New System.Drawing.Point(13, 129)
        Me.cmdZielModul.Name = "cmdZielModul"
        Me.cmdZielModul.Size = New System.Drawing.Size(274, 22)
        Me.cmdZielModul.StyleController = Me.LayoutControl1
        Me.cmdZielModul.TabIndex = 7
        Me.cmdZielModul.Text = "Zielmodul: Karte"
        '
        'cmdZuletztImportierte
        '
        Me.cmdZuletztImportierte.Location = New System.Drawing.Point(9, 57)
        Me.cmdZuletztImportierte.Name = "cmdZuletztImportierte"
        Me.cmdZuletztImportierte.Size = New System.Drawing.Size(282, 22)
        Me.cmdZuletztImportierte.StyleController = Me.LayoutControl1
        Me.cmdZuletztImportierte.TabIndex = 5
        Me.cmdZuletztImportierte.Text = "Zuletzt importierte Beobachtungen"
        '
        'cmdZuletztErfasste
        '
        Me.cmdZuletztErfasste.Location = New System.Drawing.Point(9, 31)
        Me.cmdZuletztErfasste.Name = "cmdZuletztErfasste"
        Me.cmdZuletztErfasste.Size = New System.Drawing.Size(282, 22)
        Me.cmdZuletztErfasste.StyleController = Me.LayoutControl1
        Me.cmdZuletztErfasste.TabIndex = 4
        Me.cmdZuletztErfasste.Text = "Zuletzt erfasste Beobachtungen"
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.GroupStyle = DevExpress.Utils.GroupStyle.Title
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlGroup1, Me.LayoutControlGroup2})
        Me.Root.Name = "Root"
        Me.Root.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.Root.Size = New System.Drawing.Size(300, 300)
        Me.Root.Text = "Modulauswahl"
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.GroupStyle = DevExpress.Utils.GroupStyle.Title
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2})
        Me.LayoutControlGroup1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(5, 5, 5, 5)
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(300, 74)
        Me.LayoutControlGroup1.Text = "Liste filtern"
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.cmdZuletztErfasste
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.cmdZuletztImportierte
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 26)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem2.TextVisible = False
        '
        'LayoutControlGroup2
        '
        Me.LayoutControlGroup2.GroupStyle = DevExpress.Utils.GroupStyle.Title
        Me.LayoutControlGroup2.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem4, Me.LayoutControlItem5, Me.LayoutControlItemColor, Me.LayoutControlItemSize, Me.LayoutControlItemShowInMap, Me.EmptySpaceItem1})
        Me.LayoutControlGroup2.Location = New System.Drawing.Point(0, 74)
        Me.LayoutControlGroup2.Name = "LayoutControlGroup2"
        Me.LayoutControlGroup2.Padding = New DevExpress.XtraLayout.Utils.Padding(5, 5, 5, 5)
        Me.LayoutControlGroup2.Size = New System.Drawing.Size(300, 226)
        Me.LayoutControlGroup2.Text = "Beobachtungen anzeigen"
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.cmdZielModul
        Me.LayoutControlItem4.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(278, 26)
        Me.LayoutControlItem4.TextVisible = False
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.cboLayerName
        Me.LayoutControlItem5.Location = New System.Drawing.Point(0, 26)
        Me.LayoutControlItem5.MaxSize = New System.Drawing.Size(0, 26)
        Me.LayoutControlItem5.MinSize = New System.Drawing.Size(55, 26)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(278, 26)
        Me.LayoutControlItem5.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.LayoutControlItem5.TextVisible = False
        '
        'LayoutControlItemColor
        '
        Me.LayoutControlItemColor.Control = Me.cmdColor
        Me.LayoutControlItemColor.Location = New System.Drawing.Point(0, 50)
        Me.LayoutControlItemColor.Name = "LayoutControlItemColor"
        Me.LayoutControlItemColor.Size = New System.Drawing.Size(137, 26)
        Me.LayoutControlItemColor.TextVisible = False
        '
        'LayoutControlItemSize
        '
        Me.LayoutControlItemSize.Control = Me.cmdSize
        Me.LayoutControlItemSize.Location = New System.Drawing.Point(137, 50)
        Me.LayoutControlItemSize.Name = "LayoutControlItemSize"
        Me.LayoutControlItemSize.Size = New System.Drawing.Size(141, 26)
        Me.LayoutControlItemSize.TextVisible = False
        '
        'LayoutControlItemShowInMap
        '
        Me.LayoutControlItemShowInMap.Control = Me.cmdShowInMap
        Me.LayoutControlItemShowInMap.Location = New System.Drawing.Point(0, 76)
        Me.LayoutControlItemShowInMap.Name = "LayoutControlItemShowInMap"
        Me.LayoutControlItemShowInMap.Size = New System.Drawing.Size(278, 26)
        Me.LayoutControlItemShowInMap.TextVisible = False
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(0, 102)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(278, 92)
        '
        'NavBarListe
        '
        Me.Controls.Add(Me.LayoutControl1)
        Me.Name = "NavBarListe"
        Me.Size = New System.Drawing.Size(300, 300)
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.cboLayerName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItemColor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItemSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItemShowInMap, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents cmdShowInMap As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdSize As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdColor As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cboLayerName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents cmdZielModul As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdZuletztImportierte As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmdZuletztErfasste As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlGroup2 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItemColor As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItemSize As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItemShowInMap As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem

End Class
