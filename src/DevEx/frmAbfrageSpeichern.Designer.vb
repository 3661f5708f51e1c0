Option Strict On
Option Explicit On
Option Infer Off

Namespace DevEx
	Partial Class frmAbfrageSpeichern
		Inherits Global.NORNERIO.Standard.Controls.DevEx.frmBase

		Private ReadOnly _Layout As New DevExpress.XtraLayout.LayoutControl
		Private ReadOnly _txtTitel As New DevExpress.XtraEditors.TextEdit
		Private ReadOnly _txtBeschreibung As New DevExpress.XtraEditors.MemoEdit
		Private ReadOnly _chkFreigabe As New DevExpress.XtraEditors.CheckEdit
		Private ReadOnly _chkNeu As New DevExpress.XtraEditors.CheckEdit
		Private ReadOnly _Footer As New NORNERIO.Standard.Controls.DevEx.FormFooter

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				_txtTitel.Dispose()
				_txtBeschreibung.Dispose()
				_chkFreigabe.Dispose()
				_chkNeu.Dispose()
				_Layout.Dispose()
				_Footer.Dispose()
			End If
			MyBase.Dispose(disposing)

		End Sub
	End Class
End Namespace
