' Ribbon edit items pass their selections to the reference editor `_Referenzpflege` through these
' ValueChanged handlers. Each handler does nothing while `_ReferenzComboUpdating` is set or no
' editor exists. It also stops if the editor's `DisplayType` does not match the handler, or if the
' sender's `EditValue` is not numeric. The three list handlers call `SetList` with the chosen ID
' in a different argument position each. The two Arten handlers set `EditMode` or
' `ID_ArtenDetailGruppe` instead.
Imports Microsoft.VisualBasic.ApplicationServices
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.Tables
Imports DevExpress.XtraBars.Docking
Imports DevExpress.XtraBars.Docking2010.Views.Tabbed
Imports Microsoft.SqlServer.Management.Common
Imports System.ComponentModel

Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    '--- Flag zur Unterdrückung rekursiver ValueChanged-Events während programmgesteuerter Combo-Updates ---

    '--- Generischer ValueChanged-Handler für die Referenz-Listenauswahl ---
    ' Setzt die gewählte Referenzliste im Editor (Tab: Referenz pflegen).
    Private Sub Handler_Referenz_Listenauswahl_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The flag check comes first, so refilling a combo in code never passes a selection on to
        ' the editor.
        If _ReferenzComboUpdating OrElse _Referenzpflege Is Nothing Then Exit Sub
        ' List selections count only while the editor shows reference lists; in any other display
        ' mode the change is dropped.
        If _Referenzpflege.DisplayType <> ctlReferenzEditor.eDisplayType.Welche_Referenzlisten Then Exit Sub
        Dim BarEditItem As DevExpress.XtraBars.BarEditItem = TryCast(sender, DevExpress.XtraBars.BarEditItem)
        ' `IsNumeric` returns False for Nothing or empty text, so clearing a combo leaves the
        ' editor unchanged and `CInt` below cannot fail.
        If BarEditItem Is Nothing OrElse Not IsNumeric(BarEditItem.EditValue) Then Exit Sub
        ' The list ID goes in the first argument with zeros in the others; choosing 5 calls
        ' `SetList(5, 0, 0)`.
        _Referenzpflege.SetList(CInt(BarEditItem.EditValue), 0, 0)
    End Sub

    Private Sub Handler_Referenz_Biotopauswahl_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        If _ReferenzComboUpdating OrElse _Referenzpflege Is Nothing Then Exit Sub
        If _Referenzpflege.DisplayType <> ctlReferenzEditor.eDisplayType.Welche_Referenzlisten Then Exit Sub
        Dim BarEditItem As DevExpress.XtraBars.BarEditItem = TryCast(sender, DevExpress.XtraBars.BarEditItem)
        If BarEditItem Is Nothing OrElse Not IsNumeric(BarEditItem.EditValue) Then Exit Sub
        ' The Biotop ID goes in the third argument, e.g. `SetList(0, 0, 7)`.
        _Referenzpflege.SetList(0, 0, CInt(BarEditItem.EditValue))
    End Sub

    Private Sub Handler_Referenz_UserRefauswahl_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        If _ReferenzComboUpdating OrElse _Referenzpflege Is Nothing Then Exit Sub
        If _Referenzpflege.DisplayType <> ctlReferenzEditor.eDisplayType.Welche_Referenzlisten Then Exit Sub
        Dim BarEditItem As DevExpress.XtraBars.BarEditItem = TryCast(sender, DevExpress.XtraBars.BarEditItem)
        If BarEditItem Is Nothing OrElse Not IsNumeric(BarEditItem.EditValue) Then Exit Sub
        ' The user reference ID goes in the second argument.
        _Referenzpflege.SetList(0, CInt(BarEditItem.EditValue), 0)
    End Sub

    Private Sub Handler_Referenz_ArtenModusauswahl_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        If _ReferenzComboUpdating OrElse _Referenzpflege Is Nothing Then Exit Sub
        ' The Arten handlers need the `Welche_Arten` display type instead of the list type.
        If _Referenzpflege.DisplayType <> ctlReferenzEditor.eDisplayType.Welche_Arten Then Exit Sub
        Dim BarEditItem As DevExpress.XtraBars.BarEditItem = TryCast(sender, DevExpress.XtraBars.BarEditItem)
        If BarEditItem Is Nothing OrElse Not IsNumeric(BarEditItem.EditValue) Then Exit Sub
        ' `CType` to an enum does not check that the number is a defined member, so any numeric
        ' value reaches `EditMode` unchanged.
        _Referenzpflege.EditMode = CType(BarEditItem.EditValue, clsEnums.eReferenzArtEditMode)
    End Sub

    Private Sub Handler_Referenz_ArtenDetailAuswahl_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        If _ReferenzComboUpdating OrElse _Referenzpflege Is Nothing Then Exit Sub
        If _Referenzpflege.DisplayType <> ctlReferenzEditor.eDisplayType.Welche_Arten Then Exit Sub
        Dim BarEditItem As DevExpress.XtraBars.BarEditItem = TryCast(sender, DevExpress.XtraBars.BarEditItem)
        If BarEditItem Is Nothing OrElse Not IsNumeric(BarEditItem.EditValue) Then Exit Sub
        _Referenzpflege.ID_ArtenDetailGruppe = CInt(BarEditItem.EditValue)
    End Sub
End Class
