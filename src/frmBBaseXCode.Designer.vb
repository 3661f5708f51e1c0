<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBBaseXCode
    Inherits NORNERIO.MultiBaseCS.Forms.FrmSollIstYear

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <Global.System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBBaseXCode))
        Me.SuspendLayout()
        ' 
        ' frmBBaseXCode
        ' 
        resources.ApplyResources(Me, "$this")
        Me.Name = "frmBBaseXCode"
        Me.ResumeLayout(False)

    End Sub
End Class
