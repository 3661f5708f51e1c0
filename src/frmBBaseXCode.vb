Imports NORNERIO.MultiBaseCS.Tables
Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout
Imports System.Windows.Forms
Imports NORNERIO.Standard

Partial Public Class frmBBaseXCode
#Region "Eigenschaften"

#End Region


#Region "Konstruktoren"

#End Region

#Region "Methoden"

#End Region

End Class
