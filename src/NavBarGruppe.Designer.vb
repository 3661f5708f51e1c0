<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class NavBarGruppe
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
        Me.cmdKategorie7 = New DevExpress.XtraEditors.DropDownButton()
        Me.cmdKategorie6 = New DevExpress.XtraEditors.DropDownButton()
        Me.cmdKategorie5 = New DevExpress.XtraEditors.DropDownButton()
        Me.cmdKategorie4 = New DevExpress.XtraEditors.DropDownButton()
        Me.cmdKategorie3 = New DevExpress.XtraEditors.DropDownButton()
        Me.cmdKategorie2 = New DevExpress.XtraEditors.DropDownButton()
        Me.cmdKategorie1 = New DevExpress.XtraEditors.DropDownButton()
        Me.cmdNeueGruppe = New DevExpress.XtraEditors.SimpleButton()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItemNeueGruppe = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem6 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem7 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItemNeueGruppe, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.cmdKategorie7)
        Me.LayoutControl1.Controls.Add(Me.cmdKategorie6)
        Me.LayoutControl1.Controls.Add(Me.cmdKategorie5)
        Me.LayoutControl1.Controls.Add(Me.cmdKategorie4)
        Me.LayoutControl1.Controls.Add(Me.cmdKategorie3)
        Me.LayoutControl1.Controls.Add(Me.cmdKategorie2)
        Me.LayoutControl1.Controls.Add(Me.cmdKategorie1)
        Me.LayoutControl1.Controls.Add(Me.cmdNeueGruppe)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(300, 253)
        Me.LayoutControl1.TabIndex = 1
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'cmdKategorie7
        '
        Me.cmdKategorie7.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.SplitButton
        Me.cmdKategorie7.Location = New System.Drawing.Point(9, 213)
        Me.cmdKategorie7.Name = "cmdKategorie7"
        Me.cmdKategorie7.Size = New System.Drawing.Size(282, 22)
        Me.cmdKategorie7.StyleController = Me.LayoutControl1
        Me.cmdKategorie7.TabIndex = 10
        Me.cmdKategorie7.Text = "Pilze"
        '
        'cmdKategorie6
        '
        Me.cmdKategorie6.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.SplitButton
        Me.cmdKategorie6.Location = New System.Drawing.Point(9, 187)
        Me.cmdKategorie6.Name = "cmdKategorie6"
        Me.cmdKategorie6.Size = New System.Drawing.Size(282, 22)
        Me.cmdKategorie6.StyleController = Me.LayoutControl1
        Me.cmdKategorie6.TabIndex = 9
        Me.cmdKategorie6.Text = "Pflanzen"
        '
        'cmdKategorie5
        '
        Me.cmdKategorie5.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.SplitButton
        Me.cmdKategorie5.Location = New System.Drawing.Point(9, 161)
        Me.cmdKategorie5.Name = "cmdKategorie5"
        Me.cmdKategorie5.Size = New System.Drawing.Size(282, 22)
        Me.cmdKategorie5.StyleController = Me.LayoutControl1
        Me.cmdKategorie5.TabIndex = 8
        Me.cmdKategorie5.Text = "Wirbellose"
        '
        'cmdKategorie4
        '
        Me.cmdKategorie4.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.SplitButton
        Me.cmdKategorie4.Location = New System.Drawing.Point(9, 135)
        Me.cmdKategorie4.Name = "cmdKategorie4"
        Me.cmdKategorie4.Size = New System.Drawing.Size(282, 22)
        Me.cmdKategorie4.StyleController = Me.LayoutControl1
        Me.cmdKategorie4.TabIndex = 7
        Me.cmdKategorie4.Text = "Säugetiere"
        '
        'cmdKategorie3
        '
        Me.cmdKategorie3.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.SplitButton
        Me.cmdKategorie3.Location = New System.Drawing.Point(9, 109)
        Me.cmdKategorie3.Name = "cmdKategorie3"
        Me.cmdKategorie3.Size = New System.Drawing.Size(282, 22)
        Me.cmdKategorie3.StyleController = Me.LayoutControl1
        Me.cmdKategorie3.TabIndex = 6
        Me.cmdKategorie3.Text = "Vögel"
        '
        'cmdKategorie2
        '
        Me.cmdKategorie2.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.SplitButton
        Me.cmdKategorie2.Location = New System.Drawing.Point(9, 83)
        Me.cmdKategorie2.Name = "cmdKategorie2"
        Me.cmdKategorie2.Size = New System.Drawing.Size(282, 22)
        Me.cmdKategorie2.StyleController = Me.LayoutControl1
        Me.cmdKategorie2.TabIndex = 5
        Me.cmdKategorie2.Text = "Fische"
        '
        'cmdKategorie1
        '
        Me.cmdKategorie1.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.SplitButton
        Me.cmdKategorie1.Location = New System.Drawing.Point(9, 57)
        Me.cmdKategorie1.Name = "cmdKategorie1"
        Me.cmdKategorie1.Size = New System.Drawing.Size(282, 22)
        Me.cmdKategorie1.StyleController = Me.LayoutControl1
        Me.cmdKategorie1.TabIndex = 4
        Me.cmdKategorie1.Text = "Amphibien / Reptilien"
        '
        'cmdNeueGruppe
        '
        Me.cmdNeueGruppe.Location = New System.Drawing.Point(9, 31)
        Me.cmdNeueGruppe.Name = "cmdNeueGruppe"
        Me.cmdNeueGruppe.Size = New System.Drawing.Size(282, 22)
        Me.cmdNeueGruppe.StyleController = Me.LayoutControl1
        Me.cmdNeueGruppe.TabIndex = 3
        Me.cmdNeueGruppe.Text = "Neue Gruppenbeobachtung"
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
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItemNeueGruppe, Me.LayoutControlItem1, Me.LayoutControlItem2, Me.LayoutControlItem3, Me.LayoutControlItem4, Me.LayoutControlItem5, Me.LayoutControlItem6, Me.LayoutControlItem7, Me.EmptySpaceItem1})
        Me.LayoutControlGroup1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(5, 5, 5, 5)
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(300, 253)
        Me.LayoutControlGroup1.Text = "Gruppenansicht"
        '
        'LayoutControlItemNeueGruppe
        '
        Me.LayoutControlItemNeueGruppe.Control = Me.cmdNeueGruppe
        Me.LayoutControlItemNeueGruppe.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItemNeueGruppe.Name = "LayoutControlItemNeueGruppe"
        Me.LayoutControlItemNeueGruppe.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItemNeueGruppe.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.cmdKategorie1
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 26)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.cmdKategorie2
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 52)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem2.TextVisible = False
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.cmdKategorie3
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 78)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem3.TextVisible = False
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.cmdKategorie4
        Me.LayoutControlItem4.Location = New System.Drawing.Point(0, 104)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem4.TextVisible = False
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.cmdKategorie5
        Me.LayoutControlItem5.Location = New System.Drawing.Point(0, 130)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem5.TextVisible = False
        '
        'LayoutControlItem6
        '
        Me.LayoutControlItem6.Control = Me.cmdKategorie6
        Me.LayoutControlItem6.Location = New System.Drawing.Point(0, 156)
        Me.LayoutControlItem6.Name = "LayoutControlItem6"
        Me.LayoutControlItem6.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem6.TextVisible = False
        '
        'LayoutControlItem7
        '
        Me.LayoutControlItem7.Control = Me.cmdKategorie7
        Me.LayoutControlItem7.Location = New System.Drawing.Point(0, 182)
        Me.LayoutControlItem7.Name = "LayoutControlItem7"
        Me.LayoutControlItem7.Size = New System.Drawing.Size(286, 26)
        Me.LayoutControlItem7.TextVisible = False
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(0, 208)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(286, 35)
        '
        'NavBarGruppe
        '
        Me.Controls.Add(Me.LayoutControl1)
        Me.Name = "NavBarGruppe"
        Me.Size = New System.Drawing.Size(300, 253)
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItemNeueGruppe, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents cmdKategorie7 As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdKategorie6 As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdKategorie5 As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdKategorie4 As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdKategorie3 As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdKategorie2 As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdKategorie1 As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents cmdNeueGruppe As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItemNeueGruppe As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem6 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem7 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
End Class
