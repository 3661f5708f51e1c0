<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NavBarBirdBase
    Inherits NORNERIO.Standard.Controls.DevEx.ctlBase

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.cmdNeuerWiederfundAusland = New DevExpress.XtraEditors.SimpleButton()
        Me.cmdNeuerWiederfund = New DevExpress.XtraEditors.SimpleButton()
        Me.cmdNeueBeringungAusland = New DevExpress.XtraEditors.SimpleButton()
        Me.cmdNeueBeringung = New DevExpress.XtraEditors.SimpleButton()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.cmdNeuerWiederfundAusland)
        Me.LayoutControl1.Controls.Add(Me.cmdNeuerWiederfund)
        Me.LayoutControl1.Controls.Add(Me.cmdNeueBeringungAusland)
        Me.LayoutControl1.Controls.Add(Me.cmdNeueBeringung)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(300, 227)
        Me.LayoutControl1.TabIndex = 1
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'cmdNeueBeringung
        '
        Me.cmdNeueBeringung.Location = New System.Drawing.Point(9, 31)
        Me.cmdNeueBeringung.Name = "cmdNeueBeringung"
        Me.cmdNeueBeringung.Size = New System.Drawing.Size(282, 22)
        Me.cmdNeueBeringung.StyleController = Me.LayoutControl1
        Me.cmdNeueBeringung.TabIndex = 4
        Me.cmdNeueBeringung.Text = "Neue Beringung"
        '
        'cmdNeueBeringungAusland
        '
        Me.cmdNeueBeringungAusland.Location = New System.Drawing.Point(9, 57)
        Me.cmdNeueBeringungAusland.Name = "cmdNeueBeringungAusland"
        Me.cmdNeueBeringungAusland.Size = New System.Drawing.Size(282, 22)
        Me.cmdNeueBeringungAusland.StyleController = Me.LayoutControl1
        Me.cmdNeueBeringungAusland.TabIndex = 5
        Me.cmdNeueBeringungAusland.Text = "Neue Beringung (Ausland)"
        '
        'cmdNeuerWiederfund
        '
        Me.cmdNeuerWiederfund.Location = New System.Drawing.Point(9, 83)
        Me.cmdNeuerWiederfund.Name = "cmdNeuerWiederfund"
        Me.cmdNeuerWiederfund.Size = New System.Drawing.Size(282, 22)
        Me.cmdNeuerWiederfund.StyleController = Me.LayoutControl1
        Me.cmdNeuerWiederfund.TabIndex = 6
        Me.cmdNeuerWiederfund.Text = "Neuer Wiederfund"
        '
        'cmdNeuerWiederfundAusland
        '
        Me.cmdNeuerWiederfundAusland.Location = New System.Drawing.Point(9, 109)
        Me.cmdNeuerWiederfundAusland.Name = "cmdNeuerWiederfundAusland"
        Me.cmdNeuerWiederfundAusland.Size = New System.Drawing.Size(282, 22)
        Me.cmdNeuerWiederfundAusland.StyleController = Me.LayoutControl1
        Me.cmdNeuerWiederfundAusland.TabIndex = 7
        Me.cmdNeuerWiederfundAusland.Text = "Neuer Wiederfund (Ausland)"
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.GroupStyle = DevExpress.Utils.GroupStyle.Card
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlGroup1})
        Me.Root.Name = "Root"
        Me.Root.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.Root.Size = New System.Drawing.Size(300, 227)
        Me.Root.Text = "Modulauswahl"
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.GroupStyle = DevExpress.Utils.GroupStyle.Card
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2, Me.LayoutControlItem3, Me.LayoutControlItem4, Me.EmptySpaceItem1})
        Me.LayoutControlGroup1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(5, 5, 5, 5)
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(300, 227)
        Me.LayoutControlGroup1.Text = "Neue Beringung anlegen"
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.cmdNeueBeringung
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.cmdNeueBeringungAusland
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 26)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem2.TextVisible = False
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.cmdNeuerWiederfund
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 52)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem3.TextVisible = False
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.cmdNeuerWiederfundAusland
        Me.LayoutControlItem4.Location = New System.Drawing.Point(0, 78)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem4.TextVisible = False
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(0, 104)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(286, 100)
        '
        'NavBarBirdBase
        '
        Me.Controls.Add(Me.LayoutControl1)
        Me.Name = "NavBarBirdBase"
        Me.Size = New System.Drawing.Size(300, 227)
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents cmdNeuerWiederfundAusland As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmdNeuerWiederfund As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmdNeueBeringungAusland As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmdNeueBeringung As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem

End Class
