<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class NavBarBrowser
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
        LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        HyperlinkLabelControl5 = New DevExpress.XtraEditors.HyperlinkLabelControl()
        HyperlinkLabelControl4 = New DevExpress.XtraEditors.HyperlinkLabelControl()
        HyperlinkLabelControl3 = New DevExpress.XtraEditors.HyperlinkLabelControl()
        HyperlinkLabelControl2 = New DevExpress.XtraEditors.HyperlinkLabelControl()
        HyperlinkLabelControl1 = New DevExpress.XtraEditors.HyperlinkLabelControl()
        Root = New DevExpress.XtraLayout.LayoutControlGroup()
        LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        CType(LayoutControl1, ComponentModel.ISupportInitialize).BeginInit()
        LayoutControl1.SuspendLayout()
        CType(Root, ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlGroup1, ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlItem1, ComponentModel.ISupportInitialize).BeginInit()
        CType(EmptySpaceItem1, ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlItem2, ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlItem3, ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlItem4, ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlItem5, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' LayoutControl1
        ' 
        LayoutControl1.Controls.Add(HyperlinkLabelControl5)
        LayoutControl1.Controls.Add(HyperlinkLabelControl4)
        LayoutControl1.Controls.Add(HyperlinkLabelControl3)
        LayoutControl1.Controls.Add(HyperlinkLabelControl2)
        LayoutControl1.Controls.Add(HyperlinkLabelControl1)
        LayoutControl1.Dock = DockStyle.Fill
        LayoutControl1.Location = New Point(0, 0)
        LayoutControl1.Name = "LayoutControl1"
        LayoutControl1.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New Rectangle(2839, 22, 650, 400)
        LayoutControl1.Root = Root
        LayoutControl1.Size = New Size(296, 142)
        LayoutControl1.TabIndex = 2
        LayoutControl1.Text = "LayoutControl1"
        ' 
        ' HyperlinkLabelControl5
        ' 
        HyperlinkLabelControl5.Location = New Point(9, 107)
        HyperlinkLabelControl5.Name = "HyperlinkLabelControl5"
        HyperlinkLabelControl5.Size = New Size(110, 13)
        HyperlinkLabelControl5.StyleController = LayoutControl1
        HyperlinkLabelControl5.TabIndex = 8
        HyperlinkLabelControl5.Text = "HyperlinkLabelControl5"
        ' 
        ' HyperlinkLabelControl4
        ' 
        HyperlinkLabelControl4.Location = New Point(9, 88)
        HyperlinkLabelControl4.Name = "HyperlinkLabelControl4"
        HyperlinkLabelControl4.Size = New Size(110, 13)
        HyperlinkLabelControl4.StyleController = LayoutControl1
        HyperlinkLabelControl4.TabIndex = 7
        HyperlinkLabelControl4.Text = "HyperlinkLabelControl4"
        ' 
        ' HyperlinkLabelControl3
        ' 
        HyperlinkLabelControl3.Location = New Point(9, 69)
        HyperlinkLabelControl3.Name = "HyperlinkLabelControl3"
        HyperlinkLabelControl3.Size = New Size(110, 13)
        HyperlinkLabelControl3.StyleController = LayoutControl1
        HyperlinkLabelControl3.TabIndex = 6
        HyperlinkLabelControl3.Text = "HyperlinkLabelControl3"
        ' 
        ' HyperlinkLabelControl2
        ' 
        HyperlinkLabelControl2.Location = New Point(9, 50)
        HyperlinkLabelControl2.Name = "HyperlinkLabelControl2"
        HyperlinkLabelControl2.Size = New Size(110, 13)
        HyperlinkLabelControl2.StyleController = LayoutControl1
        HyperlinkLabelControl2.TabIndex = 5
        HyperlinkLabelControl2.Text = "HyperlinkLabelControl2"
        ' 
        ' HyperlinkLabelControl1
        ' 
        HyperlinkLabelControl1.Location = New Point(9, 31)
        HyperlinkLabelControl1.Name = "HyperlinkLabelControl1"
        HyperlinkLabelControl1.Size = New Size(93, 13)
        HyperlinkLabelControl1.StyleController = LayoutControl1
        HyperlinkLabelControl1.TabIndex = 4
        HyperlinkLabelControl1.Text = "Herzlich willkommen"
        ' 
        ' Root
        ' 
        Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.True
        Root.GroupBordersVisible = False
        Root.GroupStyle = DevExpress.Utils.GroupStyle.Title
        Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {LayoutControlGroup1})
        Root.Name = "Root"
        Root.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Root.Size = New Size(296, 142)
        Root.Text = "Modulauswahl"
        ' 
        ' LayoutControlGroup1
        ' 
        LayoutControlGroup1.GroupStyle = DevExpress.Utils.GroupStyle.Title
        LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {LayoutControlItem1, EmptySpaceItem1, LayoutControlItem2, LayoutControlItem3, LayoutControlItem4, LayoutControlItem5})
        LayoutControlGroup1.Location = New Point(0, 0)
        LayoutControlGroup1.Name = "LayoutControlGroup1"
        LayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(5, 5, 5, 5)
        LayoutControlGroup1.Size = New Size(296, 142)
        LayoutControlGroup1.Text = "Eingabe"
        ' 
        ' LayoutControlItem1
        ' 
        LayoutControlItem1.Control = HyperlinkLabelControl1
        LayoutControlItem1.Location = New Point(0, 0)
        LayoutControlItem1.Name = "LayoutControlItem1"
        LayoutControlItem1.Size = New Size(282, 19)
        LayoutControlItem1.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 2)
        LayoutControlItem1.TextVisible = False
        ' 
        ' EmptySpaceItem1
        ' 
        EmptySpaceItem1.Location = New Point(0, 95)
        EmptySpaceItem1.Name = "EmptySpaceItem1"
        EmptySpaceItem1.Size = New Size(282, 11)
        ' 
        ' LayoutControlItem2
        ' 
        LayoutControlItem2.Control = HyperlinkLabelControl2
        LayoutControlItem2.Location = New Point(0, 19)
        LayoutControlItem2.Name = "LayoutControlItem2"
        LayoutControlItem2.Size = New Size(282, 19)
        LayoutControlItem2.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 2)
        LayoutControlItem2.TextVisible = False
        ' 
        ' LayoutControlItem3
        ' 
        LayoutControlItem3.Control = HyperlinkLabelControl3
        LayoutControlItem3.Location = New Point(0, 38)
        LayoutControlItem3.Name = "LayoutControlItem3"
        LayoutControlItem3.Size = New Size(282, 19)
        LayoutControlItem3.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 2)
        LayoutControlItem3.TextVisible = False
        ' 
        ' LayoutControlItem4
        ' 
        LayoutControlItem4.Control = HyperlinkLabelControl4
        LayoutControlItem4.Location = New Point(0, 57)
        LayoutControlItem4.Name = "LayoutControlItem4"
        LayoutControlItem4.Size = New Size(282, 19)
        LayoutControlItem4.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 2)
        LayoutControlItem4.TextVisible = False
        ' 
        ' LayoutControlItem5
        ' 
        LayoutControlItem5.Control = HyperlinkLabelControl5
        LayoutControlItem5.Location = New Point(0, 76)
        LayoutControlItem5.Name = "LayoutControlItem5"
        LayoutControlItem5.Size = New Size(282, 19)
        LayoutControlItem5.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 2)
        LayoutControlItem5.TextVisible = False
        ' 
        ' NavBarBrowser
        ' 
        Controls.Add(LayoutControl1)
        Name = "NavBarBrowser"
        Size = New Size(296, 142)
        CType(LayoutControl1, ComponentModel.ISupportInitialize).EndInit()
        LayoutControl1.ResumeLayout(False)
        CType(Root, ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlGroup1, ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlItem1, ComponentModel.ISupportInitialize).EndInit()
        CType(EmptySpaceItem1, ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlItem2, ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlItem3, ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlItem4, ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlItem5, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents HyperlinkLabelControl4 As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents HyperlinkLabelControl3 As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents HyperlinkLabelControl2 As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents HyperlinkLabelControl1 As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents HyperlinkLabelControl5 As DevExpress.XtraEditors.HyperlinkLabelControl
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem

End Class
