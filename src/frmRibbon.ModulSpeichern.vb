' Saves pending edits of the currently shown module before another module is selected, and applies
' and stores the ribbon's visual style. StoreAndSelect_Modul first has StoreModulData save the
' page selected in the navigation bar and opens the target module only if that returns True.
' StoreModulData returns False only when saving failed and the user declined to continue or was
' not offered to. SetRibbonStyle applies a skin, checks its button and writes the style's index to
' the options, and ErscheinungsbildAusOptionen turns a stored theme back into a style.
Imports System.Runtime.InteropServices
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.RessourcenFiles.clsIconHelper
Imports DevExpress.XtraExport.Helpers
Imports NORNERIO.MultiBaseCS.Json
Imports DevExpress.XtraExport.xls


Partial Public Class frmRibbon
	Inherits DevExpress.XtraBars.Ribbon.RibbonForm


#Region "Deklarationen"


#End Region

#Region "SaveChanges"

	''' <summary>
	''' Returns True when the caller may leave the module and False when it must stay. A module
	''' whose control is Nothing, or one not listed below, is not saved and yields True.
	''' </summary>
	Private Function StoreModulData(ByVal Modul As NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule) As Boolean
		Dim eRet As Boolean
		Dim sRet As String = ""

		Select Case Modul
			Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Datensaetze_Kategorien
				If _Liste IsNot Nothing Then
					eRet = _Liste.AdditionalFields_Store()
					' Optional: Fehlermeldung ausgeben oder einfach zulassen, dass der Benutzer weiterarbeitet
					If Not eRet Then
						' Only a failed save reaches this question; answering yes accepts the
						' unsaved fields and allows the switch.
						If ZeigeFrage("Weitere Eingabefelder nicht gespeichert", "Die Daten der weiteren Eingabefelder konnten nicht gespeichert werden." &
									  vbCrLf & vbCrLf & "Möchten Sie trotzdem fortfahren?", Microsoft.Samples.TaskDialogIcon.Warning, False) Then
							Return True
						Else
							Return False
						End If
					End If
				End If
			Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Erweiterungen
				If _Zusatzmodule IsNot Nothing Then
					' Aufnahme_Store may put a message into sRet, which replaces the generic text.
					' If the user continues, the additional fields are still stored afterwards,
					' and a failure there asks again.
					eRet = _Zusatzmodule.Aufnahme_Store(sRet)
					If Not eRet Then
						Dim Text As String
						If sRet <> "" Then
							Text = sRet
						Else
							Text = "Die Daten der Aufnahme konnten nicht gespeichert werden."
						End If
						If Not ZeigeFrage("Aufnahme nicht gespeichert", Text & vbCrLf & vbCrLf & "Möchten Sie trotzdem fortfahren?", Microsoft.Samples.TaskDialogIcon.Warning, False) Then
							Return False
						End If
					End If
					eRet = _Zusatzmodule.AdditionalFields_Store()
					If Not eRet Then
						If Not ZeigeFrage("Aufnahme nicht gespeichert", "Die Daten der Aufnahme oder der weiteren Eingabefelder konnten nicht gespeichert werden." &
									  vbCrLf & vbCrLf & "Möchten Sie trotzdem fortfahren?", Microsoft.Samples.TaskDialogIcon.Warning, False) Then
							Return False
						End If
					End If
				End If

			Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.EingabeRapidfeuer
				If _Eingabe IsNot Nothing Then
					' Kombinationsfelder ggf. manuell abschließen
					_Eingabe.CloseCombos()
					' A non-empty sRet is shown in the mandatory-field dialog. For a new record
					' that dialog offers no way to continue, while for an existing record only a
					' result of 6 lets the switch go ahead.
					eRet = _Eingabe.Beobachtung_Store(False, sRet)
					If Not eRet Then
						If sRet <> "" Then
							If _Eingabe.Beobachtung_IsNew Then
								ShowTaskDialog(eTaskDialogType.Dialog_Pflichtfelder_Without_Continue, sRet)
								Return False
							Else
								If ShowTaskDialog(eTaskDialogType.Dialog_Pflichtfelder, sRet) = 6 Then
									Return True
								Else
									Return False
								End If
							End If
						Else
							If _Eingabe.Beobachtung_IsNew Then
								ZeigeMeldung("Die Beobachtung konnte nicht gespeichert werden", "Bitte prüfen Sie Ihre Eingaben und versuchen Sie es erneut.", Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
								Return False
							Else
								' A new observation can never be left unsaved, but an existing one
								' may be, and then its edits are discarded.
								If ZeigeFrage("Die Beobachtung konnte nicht gespeichert werden", "Möchten Sie trotzdem fortfahren?" & vbCrLf & "Achtung: In diesem Fall gehen Ihre Eingaben verloren.", Microsoft.Samples.TaskDialogIcon.Warning, False) Then
									Return True
								Else
									Return False
								End If
							End If
						End If
					End If
				End If

			Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Gruppenansicht
				If _Gruppe IsNot Nothing Then
					' Kombinationsfelder ggf. manuell abschließen
					_Gruppe.CloseCombos()
					' Same decision tree as the observation module: sRet picks the mandatory-field
					' dialog over the generic one, and Group_IsNew decides whether continuing is
					' offered.
					eRet = _Gruppe.Group_Store(False, sRet)
					If Not eRet Then
						If sRet <> "" Then
							If _Gruppe.Group_IsNew Then
								ShowTaskDialog(eTaskDialogType.Dialog_Pflichtfelder_Without_Continue, sRet)
								Return False
							Else
								If ShowTaskDialog(eTaskDialogType.Dialog_Pflichtfelder, sRet) = 6 Then
									Return True
								Else
									Return False
								End If
							End If
						Else
							If _Gruppe.Group_IsNew Then
								ZeigeMeldung("Die Gruppenbeobachtung konnte nicht gespeichert werden", "Bitte prüfen Sie Ihre Eingaben und versuchen Sie es erneut.", Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
								Return False
							Else
								If ZeigeFrage("Die Gruppenbeobachtung konnte nicht gespeichert werden", "Möchten Sie trotzdem fortfahren?", Microsoft.Samples.TaskDialogIcon.Warning, False) Then
									Return True
								Else
									Return False
								End If
							End If
						End If
					End If

				End If


			Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.BatBase

				If _BatBase IsNot Nothing Then
					' Kombinationsfelder ggf. manuell abschließen
					_BatBase.CloseCombos()

					' Beringung_Store returns no message, so only the generic dialogs apply here.
					' New ring data blocks the switch, while existing data asks.
					eRet = _BatBase.Beringung_Store(False)
					If Not eRet Then
						If _BatBase.Beringung_IsNew Then
							ZeigeMeldung("Die Beringungsdaten konnten nicht gespeichert werden", "Bitte prüfen Sie Ihre Eingaben und versuchen Sie es erneut.", Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
							Return False
						Else
							If ZeigeFrage("Die Beringungsdaten konnten nicht gespeichert werden", "Möchten Sie trotzdem fortfahren?", Microsoft.Samples.TaskDialogIcon.Warning, False) Then
								Return True
							Else
								Return False
							End If
						End If
					End If
				End If


			Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.MonitoringWolf
				If _MonitoringWolf IsNot Nothing Then
					' Kombinationfelder ggf. manuell abschließen
					_MonitoringWolf.CloseCombos()
					' Same pattern as the observation module, with Beobachtung_IsNew of the wolf
					' monitoring control choosing whether continuing is allowed.
					eRet = _MonitoringWolf.Store(False, sRet)
					If Not eRet Then
						If sRet <> "" Then
							If _MonitoringWolf.Beobachtung_IsNew Then
								ShowTaskDialog(eTaskDialogType.Dialog_Pflichtfelder_Without_Continue, sRet)
								Return False
							Else
								If ShowTaskDialog(eTaskDialogType.Dialog_Pflichtfelder, sRet) = 6 Then
									Return True
								Else
									Return False
								End If
							End If
						Else
							If _MonitoringWolf.Beobachtung_IsNew Then
								ZeigeMeldung("Die Monitoringdaten konnten nicht gespeichert werden", "Bitte prüfen Sie Ihre Eingaben und versuchen Sie es erneut.", Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
								Return False
							Else
								If ZeigeFrage("Die Monitoringdaten konnten nicht gespeichert werden", "Möchten Sie trotzdem fortfahren?", Microsoft.Samples.TaskDialogIcon.Warning, False) Then
									Return True
								Else
									Return False
								End If
							End If
						End If
					End If
				End If


			Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Fischkataster
				If _Fischkataster IsNot Nothing Then
					' Kombinationsfelder ggf. manuell abschließen
					_Fischkataster.CloseCombos()
					eRet = _Fischkataster.Store(False, sRet)
					' The additional fields are stored only when the main Store succeeded. Their
					' failure is then reported through whichever branch the current sRet selects.
					If eRet Then eRet = eRet And _Fischkataster.AdditionalFields_Store()
					If Not eRet Then
						If sRet <> "" Then
							If _Fischkataster.Aufnahme_IsNew Then
								ShowTaskDialog(eTaskDialogType.Dialog_Pflichtfelder_Without_Continue, sRet)
								Return False
							Else
								If ShowTaskDialog(eTaskDialogType.Dialog_Pflichtfelder, sRet) = 6 Then
									Return True
								Else
									Return False
								End If
							End If
						Else
							If _Fischkataster.Aufnahme_IsNew Then
								ZeigeMeldung("Die Daten konnten nicht gespeichert werden", "Bitte prüfen Sie Ihre Eingaben und versuchen Sie es erneut.", Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
								Return False
							Else
								If ZeigeFrage("Die Daten konnten nicht gespeichert werden", "Möchten Sie trotzdem fortfahren?", Microsoft.Samples.TaskDialogIcon.Warning, False) Then
									Return True
								Else
									Return False
								End If
							End If
						End If
					End If
				End If


			Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.FFHMonitoring
				If _FFHMonitoring IsNot Nothing Then
					' The result of FFH_Bewertungen_Store is not checked, so this module always
					' allows the switch.
					_FFHMonitoring.FFH_Bewertungen_Store()
				End If
		End Select

		' Reached when the store succeeded, the module's control is Nothing, or the module has no
		' case above.
		Return True
	End Function

#End Region

#Region "Eigenschaften"

	''' <summary>
	''' Shows the active or the inactive save icon for reference maintenance depending on
	''' HasChanges. Without a reference control nothing changes.
	''' </summary>
	Private Sub RefreshButtonsMinimum()
		If _Referenzpflege IsNot Nothing Then
			Dim blnEnabled As Boolean = _Referenzpflege.HasChanges
			_Ribbon.ButtonLargeImage(frmRibbon.eKeys.btnSaveReferenzpflege10, If(blnEnabled, NORNERIO.Standard.RessourcenFiles.eIcons32.cm_SaveReferenzpflege, NORNERIO.Standard.RessourcenFiles.eIcons32.cm_SaveReferenzpflege_Inactive))
		End If
	End Sub

	Private Function StoreAndSelect_Modul(ByVal Modul As NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule) As Boolean
		' Saves the module that is currently shown, not the target Modul. A refused save keeps the
		' current page and skips Select_Modul.
		If Not StoreModulData(NavBarControlEx.SelectedPage) Then Return False
		Return Select_Modul(Modul, Nothing, "")
	End Function

	Private Function ErscheinungsbildAusOptionen() As clsRibbon.eStyles
		' Without an application object the style currently in use is kept.
		If _App Is Nothing Then Return _RibbonStyle
		Return clsRibbon.GetWXICompactStyle(NORNERIO.MultiBaseCS.BaseClasses.DevEx.clsErscheinungsbild.Normalisiere(_App.Optionen.ViewSettings.VisualTheme))
	End Function

	Private Shared Function ErscheinungsbildIndex(ByVal Stil As clsRibbon.eStyles) As Integer
		' A negative index from GetWXICompactIndex is turned into 0, so an unknown style is stored
		' as the first compact index.
		Return Math.Max(0, clsRibbon.GetWXICompactIndex(Stil))
	End Function

	Private Sub SetRibbonStyle(ByVal nTag As Integer, Optional ByVal Force As Boolean = False)

		' Only negative tags with a compact index are handled. The style is reapplied only when it
		' differs from the current one, unless Force is set.
		If nTag < 0 Then
			If clsRibbon.GetWXICompactIndex(nTag) >= 0 Then
				If (nTag <> _RibbonStyle Or Force = True) Then
					' Unchecks the previous style's button only if the previous value was itself a
					' negative style tag.
					If _RibbonStyle < 0 Then _Ribbon.ButtonIsChecked(_RibbonStyle) = False
					' Window redraw is frozen while the skin changes and released with
					' IntPtr.Zero. Invalidate(True) and Update then repaint the form and its
					' children at once.
					LockWindowUpdate(Me.Handle)
					_Ribbon.SetSkinStyleSVG(nTag)
					LockWindowUpdate(IntPtr.Zero)
					Me.Invalidate(True)
					Me.Update()

					_RibbonStyle = nTag
					_Ribbon.ButtonIsChecked(_RibbonStyle) = True
					If _App IsNot Nothing Then
						' The options hold the compact index rather than the tag.
						' ErscheinungsbildAusOptionen converts it back when the form starts.
						_App.Optionen.ViewSettings.VisualTheme = ErscheinungsbildIndex(_RibbonStyle)
						_App.Optionen.ViewSettings.Store()
					End If
				End If
			End If
		End If
	End Sub


#End Region

End Class
