<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class NavBarEingabe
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
        cmdKategorie7 = New DevExpress.XtraEditors.DropDownButton()
        cmdKategorie6 = New DevExpress.XtraEditors.DropDownButton()
        cmdKategorie5 = New DevExpress.XtraEditors.DropDownButton()
        cmdKategorie4 = New DevExpress.XtraEditors.DropDownButton()
        cmdKategorie3 = New DevExpress.XtraEditors.DropDownButton()
        cmdKategorie2 = New DevExpress.XtraEditors.DropDownButton()
        cmdKategorie1 = New DevExpress.XtraEditors.DropDownButton()
        Root = New DevExpress.XtraLayout.LayoutControlGroup()
        LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        LayoutControlItem6 = New DevExpress.XtraLayout.LayoutControlItem()
        LayoutControlItem7 = New DevExpress.XtraLayout.LayoutControlItem()
        LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        CType(LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        LayoutControl1.SuspendLayout()
        CType(Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlItem6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlItem7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' LayoutControl1
        ' 
        LayoutControl1.Controls.Add(cmdKategorie7)
        LayoutControl1.Controls.Add(cmdKategorie6)
        LayoutControl1.Controls.Add(cmdKategorie5)
        LayoutControl1.Controls.Add(cmdKategorie4)
        LayoutControl1.Controls.Add(cmdKategorie3)
        LayoutControl1.Controls.Add(cmdKategorie2)
        LayoutControl1.Controls.Add(cmdKategorie1)
        LayoutControl1.Dock = DockStyle.Fill
        LayoutControl1.Location = New Point(0, 0)
        LayoutControl1.Name = "LayoutControl1"
        LayoutControl1.Root = Root
        LayoutControl1.Size = New Size(300, 253)
        LayoutControl1.TabIndex = 1
        LayoutControl1.Text = "LayoutControl1"
        ' 
        ' cmdKategorie7
        ' 
        cmdKategorie7.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.SplitButton
        cmdKategorie7.Location = New Point(9, 187)
        cmdKategorie7.Name = "cmdKategorie7"
        cmdKategorie7.Size = New Size(282, 22)
        cmdKategorie7.StyleController = LayoutControl1
        cmdKategorie7.TabIndex = 10
        cmdKategorie7.Text = "Pilze"
        ' 
        ' cmdKategorie6
        ' 
        cmdKategorie6.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.SplitButton
        cmdKategorie6.Location = New Point(9, 161)
        cmdKategorie6.Name = "cmdKategorie6"
        cmdKategorie6.Size = New Size(282, 22)
        cmdKategorie6.StyleController = LayoutControl1
        cmdKategorie6.TabIndex = 9
        cmdKategorie6.Text = "Pflanzen"
        ' 
        ' cmdKategorie5
        ' 
        cmdKategorie5.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.SplitButton
        cmdKategorie5.Location = New Point(9, 135)
        cmdKategorie5.Name = "cmdKategorie5"
        cmdKategorie5.Size = New Size(282, 22)
        cmdKategorie5.StyleController = LayoutControl1
        cmdKategorie5.TabIndex = 8
        cmdKategorie5.Text = "Wirbellose"
        ' 
        ' cmdKategorie4
        ' 
        cmdKategorie4.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.SplitButton
        cmdKategorie4.Location = New Point(9, 109)
        cmdKategorie4.Name = "cmdKategorie4"
        cmdKategorie4.Size = New Size(282, 22)
        cmdKategorie4.StyleController = LayoutControl1
        cmdKategorie4.TabIndex = 7
        cmdKategorie4.Text = "Säugetiere"
        ' 
        ' cmdKategorie3
        ' 
        cmdKategorie3.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.SplitButton
        cmdKategorie3.Location = New Point(9, 83)
        cmdKategorie3.Name = "cmdKategorie3"
        cmdKategorie3.Size = New Size(282, 22)
        cmdKategorie3.StyleController = LayoutControl1
        cmdKategorie3.TabIndex = 6
        cmdKategorie3.Text = "Vögel"
        ' 
        ' cmdKategorie2
        ' 
        cmdKategorie2.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.SplitButton
        cmdKategorie2.Location = New Point(9, 57)
        cmdKategorie2.Name = "cmdKategorie2"
        cmdKategorie2.Size = New Size(282, 22)
        cmdKategorie2.StyleController = LayoutControl1
        cmdKategorie2.TabIndex = 5
        cmdKategorie2.Text = "Fische"
        ' 
        ' cmdKategorie1
        ' 
        cmdKategorie1.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.SplitButton
        cmdKategorie1.Location = New Point(9, 31)
        cmdKategorie1.Name = "cmdKategorie1"
        cmdKategorie1.Size = New Size(282, 22)
        cmdKategorie1.StyleController = LayoutControl1
        cmdKategorie1.TabIndex = 4
        cmdKategorie1.Text = "Amphibien / Reptilien"
        ' 
        ' Root
        ' 
        Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.True
        Root.GroupBordersVisible = False
        Root.GroupStyle = DevExpress.Utils.GroupStyle.Light
        Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {LayoutControlGroup1})
        Root.Name = "Root"
        Root.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Root.Size = New Size(300, 253)
        Root.Text = "Modulauswahl"
        ' 
        ' LayoutControlGroup1
        ' 
        LayoutControlGroup1.GroupStyle = DevExpress.Utils.GroupStyle.Light
        LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {LayoutControlItem1, LayoutControlItem3, LayoutControlItem2, LayoutControlItem5, LayoutControlItem6, LayoutControlItem7, LayoutControlItem4, EmptySpaceItem1})
        LayoutControlGroup1.Location = New Point(0, 0)
        LayoutControlGroup1.Name = "LayoutControlGroup1"
        LayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(5, 5, 5, 5)
        LayoutControlGroup1.Size = New Size(300, 253)
        LayoutControlGroup1.Text = "Eingabe"
        ' 
        ' LayoutControlItem1
        ' 
        LayoutControlItem1.Control = cmdKategorie1
        LayoutControlItem1.Location = New Point(0, 0)
        LayoutControlItem1.Name = "LayoutControlItem1"
        LayoutControlItem1.Size = New Size(286, 26)
        LayoutControlItem1.TextVisible = False
        ' 
        ' LayoutControlItem3
        ' 
        LayoutControlItem3.Control = cmdKategorie3
        LayoutControlItem3.Location = New Point(0, 52)
        LayoutControlItem3.Name = "LayoutControlItem3"
        LayoutControlItem3.Size = New Size(286, 26)
        LayoutControlItem3.TextVisible = False
        ' 
        ' LayoutControlItem2
        ' 
        LayoutControlItem2.Control = cmdKategorie2
        LayoutControlItem2.Location = New Point(0, 26)
        LayoutControlItem2.Name = "LayoutControlItem2"
        LayoutControlItem2.Size = New Size(286, 26)
        LayoutControlItem2.TextVisible = False
        ' 
        ' LayoutControlItem5
        ' 
        LayoutControlItem5.Control = cmdKategorie5
        LayoutControlItem5.Location = New Point(0, 104)
        LayoutControlItem5.Name = "LayoutControlItem5"
        LayoutControlItem5.Size = New Size(286, 26)
        LayoutControlItem5.TextVisible = False
        ' 
        ' LayoutControlItem6
        ' 
        LayoutControlItem6.Control = cmdKategorie6
        LayoutControlItem6.Location = New Point(0, 130)
        LayoutControlItem6.Name = "LayoutControlItem6"
        LayoutControlItem6.Size = New Size(286, 26)
        LayoutControlItem6.TextVisible = False
        ' 
        ' LayoutControlItem7
        ' 
        LayoutControlItem7.Control = cmdKategorie7
        LayoutControlItem7.Location = New Point(0, 156)
        LayoutControlItem7.Name = "LayoutControlItem7"
        LayoutControlItem7.Size = New Size(286, 26)
        LayoutControlItem7.TextVisible = False
        ' 
        ' LayoutControlItem4
        ' 
        LayoutControlItem4.Control = cmdKategorie4
        LayoutControlItem4.Location = New Point(0, 78)
        LayoutControlItem4.Name = "LayoutControlItem4"
        LayoutControlItem4.Size = New Size(286, 26)
        LayoutControlItem4.TextVisible = False
        ' 
        ' EmptySpaceItem1
        ' 
        EmptySpaceItem1.AllowHotTrack = False
        EmptySpaceItem1.Location = New Point(0, 182)
        EmptySpaceItem1.Name = "EmptySpaceItem1"
        EmptySpaceItem1.Size = New Size(286, 35)
        ' 
        ' NavBarEingabe
        ' 
        Controls.Add(LayoutControl1)
        Name = "NavBarEingabe"
        Size = New Size(300, 253)
        CType(LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        LayoutControl1.ResumeLayout(False)
        CType(Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlItem6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlItem7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents cmdKategorie7 As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdKategorie6 As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdKategorie5 As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdKategorie4 As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdKategorie3 As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdKategorie2 As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdKategorie1 As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem6 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem7 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem

End Class
