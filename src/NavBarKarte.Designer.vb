<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class NavBarKarte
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
        Me.components = New System.ComponentModel.Container()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.treeLayers = New DevExpress.XtraTreeList.TreeList()
        Me.colCaption = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.imgLayers = New DevExpress.Utils.ImageCollection(Me.components)
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.treeLayers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgLayers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.treeLayers)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(300, 300)
        Me.LayoutControl1.TabIndex = 1
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'treeLayers
        '
        Me.treeLayers.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.colCaption})
        Me.treeLayers.Location = New System.Drawing.Point(13, 31)
        Me.treeLayers.Name = "treeLayers"
        Me.treeLayers.OptionsBehavior.Editable = False
        Me.treeLayers.OptionsSelection.MultiSelect = True
        Me.treeLayers.OptionsView.ShowColumns = False
        Me.treeLayers.OptionsView.ShowHorzLines = False
        Me.treeLayers.OptionsView.ShowIndicator = False
        Me.treeLayers.OptionsView.ShowRoot = False
        Me.treeLayers.OptionsView.ShowVertLines = False
        Me.treeLayers.SelectImageList = Me.imgLayers
        Me.treeLayers.Size = New System.Drawing.Size(274, 256)
        Me.treeLayers.TabIndex = 4
        '
        'colCaption
        '
        Me.colCaption.Caption = "Layer"
        Me.colCaption.FieldName = "Caption"
        Me.colCaption.Name = "colCaption"
        Me.colCaption.Visible = True
        Me.colCaption.VisibleIndex = 0
        '
        'imgLayers
        '
        Me.imgLayers.ImageSize = New System.Drawing.Size(16, 16)
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.GroupStyle = DevExpress.Utils.GroupStyle.Title
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlGroup1})
        Me.Root.Name = "Root"
        Me.Root.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.Root.Size = New System.Drawing.Size(300, 300)
        Me.Root.Text = "Modulauswahl"
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.GroupStyle = DevExpress.Utils.GroupStyle.Title
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1})
        Me.LayoutControlGroup1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(5, 5, 5, 5)
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(300, 300)
        Me.LayoutControlGroup1.Text = "Kartenlayer"
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.treeLayers
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(278, 260)
        Me.LayoutControlItem1.TextVisible = False
        '
        'NavBarKarte
        '
        Me.Controls.Add(Me.LayoutControl1)
        Me.Name = "NavBarKarte"
        Me.Size = New System.Drawing.Size(300, 300)
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.treeLayers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgLayers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents treeLayers As DevExpress.XtraTreeList.TreeList
    Friend WithEvents colCaption As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents imgLayers As DevExpress.Utils.ImageCollection
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
End Class
