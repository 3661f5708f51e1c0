<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class NavBarBatBase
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
        LayoutControl1 = New DevExpress.XtraLayout.LayoutControl
        cmdLiteratur = New DevExpress.XtraEditors.SimpleButton
        cmdAktionenWiederfund = New DevExpress.XtraEditors.DropDownButton
        cmdAktionenBeringung = New DevExpress.XtraEditors.DropDownButton
        cmdNeuerWiederfund = New DevExpress.XtraEditors.SimpleButton
        cmdNeueBeringung = New DevExpress.XtraEditors.SimpleButton
        Root = New DevExpress.XtraLayout.LayoutControlGroup
        LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup
        LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem
        LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem
        LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem
        LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem
        LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem
        EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem
        CType(LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        LayoutControl1.SuspendLayout()
        CType(Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' LayoutControl1
        ' 
        LayoutControl1.Controls.Add(cmdLiteratur)
        LayoutControl1.Controls.Add(cmdAktionenWiederfund)
        LayoutControl1.Controls.Add(cmdAktionenBeringung)
        LayoutControl1.Controls.Add(cmdNeuerWiederfund)
        LayoutControl1.Controls.Add(cmdNeueBeringung)
        LayoutControl1.Dock = DockStyle.Fill
        LayoutControl1.Location = New Point(0, 0)
        LayoutControl1.Name = "LayoutControl1"
        LayoutControl1.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New Rectangle(830, 11, 725, 915)
        LayoutControl1.Root = Root
        LayoutControl1.Size = New Size(300, 253)
        LayoutControl1.TabIndex = 1
        LayoutControl1.Text = "LayoutControl1"
        ' 
        ' cmdLiteratur
        ' 
        cmdLiteratur.Location = New Point(9, 135)
        cmdLiteratur.Name = "cmdLiteratur"
        cmdLiteratur.Size = New Size(282, 22)
        cmdLiteratur.StyleController = LayoutControl1
        cmdLiteratur.TabIndex = 8
        cmdLiteratur.Text = "Literaturzitate anzeigen"
        ' 
        ' cmdAktionenWiederfund
        ' 
        cmdAktionenWiederfund.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        cmdAktionenWiederfund.Location = New Point(9, 109)
        cmdAktionenWiederfund.Name = "cmdAktionenWiederfund"
        cmdAktionenWiederfund.Size = New Size(282, 22)
        cmdAktionenWiederfund.StyleController = LayoutControl1
        cmdAktionenWiederfund.TabIndex = 7
        cmdAktionenWiederfund.Text = "Aktionen Wiederfund"
        ' 
        ' cmdAktionenBeringung
        ' 
        cmdAktionenBeringung.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        cmdAktionenBeringung.Location = New Point(9, 83)
        cmdAktionenBeringung.Name = "cmdAktionenBeringung"
        cmdAktionenBeringung.Size = New Size(282, 22)
        cmdAktionenBeringung.StyleController = LayoutControl1
        cmdAktionenBeringung.TabIndex = 6
        cmdAktionenBeringung.Text = "Aktionen Beringung"
        ' 
        ' cmdNeuerWiederfund
        ' 
        cmdNeuerWiederfund.Location = New Point(9, 57)
        cmdNeuerWiederfund.Name = "cmdNeuerWiederfund"
        cmdNeuerWiederfund.Size = New Size(282, 22)
        cmdNeuerWiederfund.StyleController = LayoutControl1
        cmdNeuerWiederfund.TabIndex = 5
        cmdNeuerWiederfund.Text = "Neuer Wiederfund"
        ' 
        ' cmdNeueBeringung
        ' 
        cmdNeueBeringung.Location = New Point(9, 31)
        cmdNeueBeringung.Name = "cmdNeueBeringung"
        cmdNeueBeringung.Size = New Size(282, 22)
        cmdNeueBeringung.StyleController = LayoutControl1
        cmdNeueBeringung.TabIndex = 4
        cmdNeueBeringung.Text = "Neue Beringung"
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
        LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {LayoutControlItem1, LayoutControlItem2, LayoutControlItem3, LayoutControlItem4, LayoutControlItem5, EmptySpaceItem1})
        LayoutControlGroup1.Location = New Point(0, 0)
        LayoutControlGroup1.Name = "LayoutControlGroup1"
        LayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(5, 5, 5, 5)
        LayoutControlGroup1.Size = New Size(300, 253)
        LayoutControlGroup1.Text = "Neue Beringung anlegen"
        ' 
        ' LayoutControlItem1
        ' 
        LayoutControlItem1.Control = cmdNeueBeringung
        LayoutControlItem1.Location = New Point(0, 0)
        LayoutControlItem1.Name = "LayoutControlItem1"
        LayoutControlItem1.Size = New Size(286, 26)
        LayoutControlItem1.TextVisible = False
        ' 
        ' LayoutControlItem2
        ' 
        LayoutControlItem2.Control = cmdNeuerWiederfund
        LayoutControlItem2.Location = New Point(0, 26)
        LayoutControlItem2.Name = "LayoutControlItem2"
        LayoutControlItem2.Size = New Size(286, 26)
        LayoutControlItem2.TextVisible = False
        ' 
        ' LayoutControlItem3
        ' 
        LayoutControlItem3.Control = cmdAktionenBeringung
        LayoutControlItem3.Location = New Point(0, 52)
        LayoutControlItem3.Name = "LayoutControlItem3"
        LayoutControlItem3.Size = New Size(286, 26)
        LayoutControlItem3.TextVisible = False
        ' 
        ' LayoutControlItem4
        ' 
        LayoutControlItem4.Control = cmdAktionenWiederfund
        LayoutControlItem4.Location = New Point(0, 78)
        LayoutControlItem4.Name = "LayoutControlItem4"
        LayoutControlItem4.Size = New Size(286, 26)
        LayoutControlItem4.TextVisible = False
        ' 
        ' LayoutControlItem5
        ' 
        LayoutControlItem5.Control = cmdLiteratur
        LayoutControlItem5.Location = New Point(0, 104)
        LayoutControlItem5.Name = "LayoutControlItem5"
        LayoutControlItem5.Size = New Size(286, 26)
        LayoutControlItem5.TextVisible = False
        ' 
        ' EmptySpaceItem1
        ' 
        EmptySpaceItem1.Location = New Point(0, 130)
        EmptySpaceItem1.Name = "EmptySpaceItem1"
        EmptySpaceItem1.Size = New Size(286, 87)
        ' 
        ' NavBarBatBase
        ' 
        Controls.Add(LayoutControl1)
        Name = "NavBarBatBase"
        Size = New Size(300, 253)
        CType(LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        LayoutControl1.ResumeLayout(False)
        CType(Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents cmdLiteratur As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmdAktionenWiederfund As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdAktionenBeringung As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdNeuerWiederfund As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmdNeueBeringung As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem

End Class
