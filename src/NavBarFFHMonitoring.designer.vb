Imports DevExpress.XtraEditors

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class NavBarFFHMonitoring
    Inherits NORNERIO.Standard.Controls.DevEx.ctlBase

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#Region "Vom Komponenten-Designer erforderlich"

    Friend WithEvents Bereich As XtraScrollableControl

#End Region

<System.Diagnostics.DebuggerStepThrough>
Private Sub InitializeComponent()
        Bereich = New XtraScrollableControl()
        SuspendLayout()
        ' 
        ' Bereich
        ' 
        Bereich.AccessibleDescription = "Nimmt die Auswahl des FFH-Monitorings auf."
        Bereich.AccessibleName = "Auswahl"
        Bereich.Dock = DockStyle.Fill
        Bereich.Location = New Point(0, 0)
        Bereich.Name = "Bereich"
        Bereich.Size = New Size(300, 253)
        Bereich.TabIndex = 0
        ' 
        ' NavBarFFHMonitoring
        ' 
        AutoScaleMode = AutoScaleMode.Inherit
        Controls.Add(Bereich)
        Name = "NavBarFFHMonitoring"
        Size = New Size(300, 253)
        ResumeLayout(False)
    End Sub

End Class
