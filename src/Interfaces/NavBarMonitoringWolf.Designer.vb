' Designer part of NavBarMonitoringWolf (built like the other NavBar panels: a layout group with one button per row).
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class NavBarMonitoringWolf
    Inherits NORNERIO.Standard.Controls.DevEx.ctlBase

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        LayoutControl1 = New DevExpress.XtraLayout.LayoutControl
        cmdNeueBeobachtung = New DevExpress.XtraEditors.DropDownButton
        Root = New DevExpress.XtraLayout.LayoutControlGroup
        LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup
        LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem
        EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem
        CType(LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        LayoutControl1.SuspendLayout()
        SuspendLayout()
        ' 
        ' LayoutControl1
        ' 
        LayoutControl1.Controls.Add(cmdNeueBeobachtung)
        LayoutControl1.Dock = DockStyle.Fill
        LayoutControl1.Location = New Point(0, 0)
        LayoutControl1.Name = "LayoutControl1"
        LayoutControl1.Root = Root
        LayoutControl1.Size = New Size(300, 253)
        LayoutControl1.TabIndex = 1
        LayoutControl1.Text = "LayoutControl1"
        ' 
        ' cmdNeueBeobachtung
        ' 
        cmdNeueBeobachtung.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        cmdNeueBeobachtung.Location = New Point(9, 31)
        cmdNeueBeobachtung.Name = "cmdNeueBeobachtung"
        cmdNeueBeobachtung.Size = New Size(282, 22)
        cmdNeueBeobachtung.StyleController = LayoutControl1
        cmdNeueBeobachtung.TabIndex = 4
        cmdNeueBeobachtung.Text = "Neue Beobachtung"
        ' 
        ' Root
        ' 
        Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Root.GroupBordersVisible = False
        Root.GroupStyle = DevExpress.Utils.GroupStyle.Title
        Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {LayoutControlGroup1})
        Root.Name = "Root"
        Root.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Root.Size = New Size(300, 253)
        Root.Text = "Modulauswahl"
        ' 
        ' LayoutControlGroup1
        ' 
        LayoutControlGroup1.GroupStyle = DevExpress.Utils.GroupStyle.Title
        LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {LayoutControlItem1, EmptySpaceItem1})
        LayoutControlGroup1.Location = New Point(0, 0)
        LayoutControlGroup1.Name = "LayoutControlGroup1"
        LayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(5, 5, 5, 5)
        LayoutControlGroup1.Size = New Size(300, 253)
        LayoutControlGroup1.Text = "Monitoring Wolf"
        ' 
        ' LayoutControlItem1
        ' 
        LayoutControlItem1.Control = cmdNeueBeobachtung
        LayoutControlItem1.Location = New Point(0, 0)
        LayoutControlItem1.Name = "LayoutControlItem1"
        LayoutControlItem1.Size = New Size(286, 26)
        LayoutControlItem1.TextVisible = False
        ' 
        ' EmptySpaceItem1
        ' 
        EmptySpaceItem1.Location = New Point(0, 26)
        EmptySpaceItem1.Name = "EmptySpaceItem1"
        EmptySpaceItem1.Size = New Size(286, 191)
        ' 
        ' NavBarMonitoringWolf
        ' 
        Controls.Add(LayoutControl1)
        Name = "NavBarMonitoringWolf"
        Size = New Size(300, 253)
        CType(LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        LayoutControl1.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents cmdNeueBeobachtung As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem

End Class
