Imports NORNERIO.MultiBaseCS.Tables
Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout
Imports System.Windows.Forms
Imports NORNERIO.Standard

Partial Public Class frmBBaseXCode
#Region "Eigenschaften"
    ''' <summary>
    ''' Docked to the top so it sits above the OK button, and read only through Code.
    ''' </summary>
    Private ReadOnly _Code As New TextBox With {.Dock = DockStyle.Top}

    ''' <summary>The EURING 2000+ code typed in.</summary>
    Public ReadOnly Property Code As String
        Get
            ' Surrounding whitespace is dropped, so " AB1 " comes back as "AB1".
            Return _Code.Text.Trim
        End Get
    End Property
#End Region


#Region "Konstruktoren"
    Public Sub New()
        InitializeComponent()
        ' Its DialogResult closes a dialog opened with ShowDialog and returns OK to the caller.
        Dim Ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
        Controls.AddRange({_Code, Ok})
        ' Pressing Enter in the box clicks OK.
        AcceptButton = Ok
        ClientSize = New Size(560, 60)
    End Sub
#End Region

#Region "Methoden"

#End Region

End Class
