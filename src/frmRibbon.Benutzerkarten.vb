' Keeps a list of user-chosen map images in the registry section "UserMaps", one entry per image
' tagged with the current _App.System.Bundesland value, and mirrors it as buttons in the
' Kartenauswahl ribbon menu. LoadUserMaps shows a map through MapOptionen, records it and rebuilds
' the menu. Clicks on those buttons come back through UserMap_Clicked, which either loads a map
' again or wipes the list. The form also sizes grid columns by the active module's cell count and
' relays events from the test runner and child modules. It runs file-based test routines that open
' with TestlaufBeginnen and judge success by row counts or written files, and it runs a background
' update check.
Option Strict On
Option Explicit On
Option Infer Off

Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports MultiBaseCS.Checks
Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.DevEx
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.MultiBaseCS.UserControls.DevEx
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.DevEx
Imports NORNERIO.Standard.GIS.Core
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.Standard.WebTile

Imports Microsoft.Samples
Imports System.Threading.Tasks


Partial Public Class frmRibbon

	Inherits RibbonForm

#Region "Klassen-Variablen"

#End Region

#Region "Benutzerkarten"

	Private Sub LoadUserMaps(sFile As String)

		Dim sInitialDirectory As String = ""
		Dim sEntry As String = ""
		Dim i As Integer = 0
		Dim nKey As Integer = 0
		Dim aSettings As Array

		' A file that is passed in but missing is reported and then treated as if no file was
		' given, so the user gets the open dialog instead of the method ending.
		If sFile <> "" Then
			If Not FileIO.FileSystem.FileExists(sFile) Then

				Call SplashSetVisible(False)
				Call ZeigeMeldung("Karte nicht verfügbar", "Die angegebene Karte ist nicht verfügbar. Bitte geben Sie einen neuen Pfad an.", TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
				sFile = ""

			End If
		End If

		' Without a usable file, the dialog is prefilled with the path last picked there, read
		' from the registry, or left empty if that file is gone. Cancelling leaves the map, the
		' registry and the menu untouched.
		If sFile = "" Then

			sFile = _App.NetObjects.Registry.Get34uFormSetting(_App.Version.AppTitle, cRegistryName, "FileDialogLoadUserMaps", "")

			Dim dlgOpen As OpenFileDialog
			Dim oFileInfo As IO.FileInfo

			If sInitialDirectory <> "" Then
				oFileInfo = New IO.FileInfo(sInitialDirectory)
				sInitialDirectory = oFileInfo.DirectoryName
			End If

			If Not FileIO.FileSystem.FileExists(sFile) Then sFile = ""

			dlgOpen = New OpenFileDialog

			With dlgOpen
				.InitialDirectory = sInitialDirectory
				.FileName = sFile
				.Filter = "Alle unterstützten Bildformate|*.jpg;*.gif;*.bmp;*.tif;*.png"
				.FilterIndex = 1
				.Title = "Karte auswählen"
				.CheckPathExists = True
				.RestoreDirectory = False
				.CheckFileExists = True
				.Multiselect = False

				If Not .ShowDialog(Me) = DialogResult.OK Then Return

				' Only a confirmed choice overwrites the remembered dialog path.
				Call _App.NetObjects.Registry.Save34uFormSetting(_App.Version.AppTitle, cRegistryName, "FileDialogLoadUserMaps", .FileName)

				sFile = .FileName
			End With

		End If

		' DoEvents processes pending window messages, so the form can repaint where the dialog or
		' message box was before MapOptionen loads the image.
		System.Windows.Forms.Application.DoEvents()

		' LastLoadedUserMaps always gets the path about to be shown, whether or not it is already
		' listed under UserMaps.
		Call _App.NetObjects.Registry.Save34uFormSetting(_App.Version.AppTitle, cRegistryName, "LastLoadedUserMaps", sFile)

		_RefreshFundpunkte = True

		Call MapOptionen(sFile, eMapSource.eAll, True, False)

		' GetAllSettings returns a two-column string array (key, value) for the section, or
		' Nothing when the section has no entries; IsArray catches that case.
		aSettings = GetAllSettings(_App.Version.AppTitle, "UserMaps")

		If IsArray(aSettings) Then

			For i = aSettings.GetLowerBound(0) To aSettings.GetUpperBound(0)

				' Entries are stored as "<Bundesland>|<path>" and compared upper-cased, so the
				' same file in a different letter case counts as already listed. A match only
				' rebuilds the menu and adds no duplicate.
				sEntry = CType(aSettings, String(,))(i, 1).ToString.ToUpper
				nKey = CInt(CType(aSettings, String(,))(i, 0))

				If sEntry = (CStr(_App.System.Bundesland) & "|" & sFile).ToUpper Then

					Call CreateUserMapsMenu()
					Return

				End If

			Next

			' The new key is the key of the last entry enumerated plus one: with keys "0", "1" and
			' "2" the map is saved under "3". An empty section starts at key "0".
			Call SaveSetting(_App.Version.AppTitle, "UserMaps", CStr(nKey + 1), CStr(_App.System.Bundesland) & "|" & sFile)

		Else

			Call SaveSetting(_App.Version.AppTitle, "UserMaps", "0", CStr(_App.System.Bundesland) & "|" & sFile)

		End If

		Call CreateUserMapsMenu()

	End Sub

	''' <summary>
	''' Rebuilds the user-map part of the Kartenauswahl menu from the registry. Returns False only
	''' when the ribbon or the menu does not exist yet; otherwise it returns True, even when nothing
	''' was added.
	''' </summary>
	Private Function CreateUserMapsMenu() As Boolean

		Dim aSettings As Array
		Dim bHasItems As Boolean

		If _MainRibbon Is Nothing OrElse _MainRibbon.Karte_Kartenauswahl Is Nothing Then

			Return False

		Else

			' Old user-map buttons are removed first, so repeated calls do not pile up duplicates.
			Call RemoveUserMapItems()

			aSettings = GetAllSettings(_App.Version.AppTitle, "UserMaps")

			If Not IsArray(aSettings) Then

				Return True

			Else

				bHasItems = False

				For nIndex As Integer = aSettings.GetLowerBound(0) To aSettings.GetUpperBound(0)

					Dim sEntry As String = CType(aSettings, String(,))(nIndex, 1)

					' Malformed entries are skipped instead of failing. Example:
					' "12|C:\Karten\a.png" splits into "12" and the path, and it is kept only if
					' Bundesland is 12 and the file still exists. Val on non-numeric text gives 0.
					If sEntry.Trim = "" OrElse Not sEntry.Contains("|") Then Continue For

					Dim aParts As String() = Split(sEntry, "|")

					If aParts.Length < 2 Then Continue For

					If Not CInt(Val(aParts(0))) = _App.System.Bundesland Then Continue For

					Dim sMapFile As String = aParts(1)

					If Not IO.File.Exists(sMapFile) Then Continue For

					' The caption is the file name without extension and the tag is the full path.
					' The button is shown pressed when the path equals _UserMaps, ignoring case.
					' The last argument is True only for the first map added.
					Call _Ribbon.AddDropButtonItem(_MainRibbon.Karte_Kartenauswahl, IO.Path.GetFileNameWithoutExtension(sMapFile), Nothing, sMapFile,
					  String.Equals(sMapFile, _UserMaps, StringComparison.OrdinalIgnoreCase), New ItemClickEventHandler(AddressOf UserMap_Clicked), Not bHasItems)

					bHasItems = True

				Next

				' The reset entry is added only when at least one map made it into the menu. Its
				' tag cUserMapReset lets UserMap_Clicked and RefreshKartenauswahlChecks tell it
				' apart from a path.
				If bHasItems Then

					Call _Ribbon.AddDropButtonItem(_MainRibbon.Karte_Kartenauswahl, "Kartenmenü zurücksetzen", _App.NetObjects.RessourcenFiles.GetImage(eIcons16.map_delete),
					  cUserMapReset, False, New ItemClickEventHandler(AddressOf UserMap_Clicked), True)

				End If

				Return True

			End If

		End If

	End Function

	''' <summary>
	''' In the menu, only the button whose tag equals _UserMaps is set down. The reset entry and
	''' buttons without a String tag are left alone.
	''' </summary>
	Private Sub RefreshKartenauswahlChecks()

		Dim bIsUserMap As Boolean = Not String.IsNullOrWhiteSpace(_UserMaps)
		Dim oMenu As BarSubItem = _MainRibbon?.Karte_Kartenauswahl
		Dim eMapType As eBundeslandMaps

		If oMenu IsNot Nothing Then

			For Each oLink As BarItemLink In oMenu.ItemLinks

				Dim oButton As BarButtonItem = TryCast(oLink.Item, BarButtonItem)

				If oButton Is Nothing Then Continue For

				Dim sTag As String = TryCast(oButton.Tag, String)

				If String.IsNullOrEmpty(sTag) OrElse sTag = cUserMapReset Then Continue For

				oButton.Down = String.Equals(sTag, _UserMaps, StringComparison.OrdinalIgnoreCase)

			Next

		End If

		' Each of the four numbered ribbon buttons stands for one base map type, in its plain or
		' _MTB form. Each is checked only while no user map is active, so at most one of them ends
		' up checked.
		eMapType = BundeslandMapType

		_Ribbon.ButtonIsChecked(5761) = Not bIsUserMap AndAlso (eMapType = eBundeslandMaps.OSM OrElse eMapType = eBundeslandMaps.OSM_MTB)
		_Ribbon.ButtonIsChecked(5762) = Not bIsUserMap AndAlso (eMapType = eBundeslandMaps.Topo OrElse eMapType = eBundeslandMaps.Topo_MTB)
		_Ribbon.ButtonIsChecked(5763) = Not bIsUserMap AndAlso (eMapType = eBundeslandMaps.Luftbild OrElse eMapType = eBundeslandMaps.Luftbild_MTB)
		_Ribbon.ButtonIsChecked(5764) = Not bIsUserMap AndAlso (eMapType = eBundeslandMaps.Grundkarte OrElse eMapType = eBundeslandMaps.Grundkarte_MTB)

	End Sub

	''' <summary>
	''' Every link whose item carries a String tag counts as a user-map entry. Its item is also
	''' removed from RibbonControl.Items if it is present there.
	''' </summary>
	Private Sub RemoveUserMapItems()

		Dim oMenu As BarSubItem = _MainRibbon?.Karte_Kartenauswahl

		If oMenu Is Nothing Then Return

		' The loop walks backwards because RemoveAt shifts later indexes; walking forwards would
		' skip the link after each removed one.
		For nIndex As Integer = oMenu.ItemLinks.Count - 1 To 0 Step -1

			Dim oItem As BarItem = oMenu.ItemLinks(nIndex).Item

			If oItem Is Nothing OrElse Not TypeOf oItem.Tag Is String Then Continue For

			oMenu.ItemLinks.RemoveAt(nIndex)

			If Not RibbonControl.Items.IndexOf(oItem) < 0 Then RibbonControl.Items.Remove(oItem)

		Next

	End Sub

	''' <summary>
	''' The tag is either a map path or cUserMapReset. A path is loaded through LoadUserMaps, which
	''' also re-saves it and rebuilds the menu. Buttons without a String tag are ignored.
	''' </summary>
	Private Sub UserMap_Clicked(sender As Object, e As ItemClickEventArgs)

		Dim sTag As String = TryCast(e?.Item?.Tag, String)

		If String.IsNullOrEmpty(sTag) Then Return

		If sTag = cUserMapReset Then
			Call ResetUserMapsMenu()
		Else
			Call LoadUserMaps(sTag)
		End If

	End Sub

	''' <summary>
	''' Asks first. On confirmation, the whole UserMaps section is deleted, so the rebuild finds no
	''' entries and only removes the old buttons. LastLoadedUserMaps is kept.
	''' </summary>
	Private Sub ResetUserMapsMenu()

		If Not ZeigeFrage("Benutzerdefinierte Karten entfernen", "Möchten Sie alle bestehenden benutzerdefinierten Karteneinträge entfernen?", TaskDialogIcon.Warning, False) Then Return

		Call DeleteSetting(_App.Version.AppTitle, "UserMaps")

		Call CreateUserMapsMenu()

	End Sub

	''' <summary>
	''' Shows a map like LoadUserMaps but without dialog, registry or menu. A missing file is
	''' reported and the method returns False; an empty path goes straight to MapOptionen and
	''' returns True.
	''' </summary>
	Private Function LoadMyMaps(sFile As String) As Boolean

		If sFile <> "" Then
			If Not FileIO.FileSystem.FileExists(sFile) Then

				Call SplashSetVisible(False)
				Call ZeigeMeldung("Karte nicht verfügbar", "Die angegebene Karte »" & sFile & "« ist nicht verfügbar.", TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
				Return False

			End If
		End If

		System.Windows.Forms.Application.DoEvents()

		_RefreshFundpunkte = True

		Call MapOptionen(sFile, eMapSource.eAll, True, False)

		Return True

	End Function

#End Region

#Region "Spaltenbreiten"

	''' <summary>
	''' Chooses how to auto-size columns by the number of cells in the active module's grid. A
	''' missing _Stammdaten or an unlisted page leaves the count at 0, and Erweiterungen always
	''' counts as 1000.
	''' </summary>
	Private Sub SetColumnWidthsResizeToFit()

		Dim nCells As Integer

		Select Case NavBarControlEx.SelectedPage
			Case ShortcutBar.eModule.Datensaetze_Kategorien
				nCells = _Liste.NumRows * _Liste.NumColumns
			Case ShortcutBar.eModule.Auswertungen
				nCells = _Auswertungen.NumRows * _Auswertungen.NumColumns
			Case ShortcutBar.eModule.Stammdaten
				If _Stammdaten IsNot Nothing Then nCells = _Stammdaten.NumRows * _Stammdaten.NumColumns
			Case ShortcutBar.eModule.Importe
				nCells = _Importe.NumRows * _Importe.NumColumns
			Case ShortcutBar.eModule.OrteUndGebiete
				nCells = _OrteUndGebiete.List_NumRows * _OrteUndGebiete.List_NumColumns
			Case ShortcutBar.eModule.Korrekturliste
				nCells = _KorrekturElemente.NumRows * _KorrekturElemente.NumColumns
			Case ShortcutBar.eModule.BilderUndDokumente
				nCells = _FileManager.NumRows * _FileManager.NumColumns
			Case ShortcutBar.eModule.Erweiterungen
				nCells = 1000
		End Select

		Dim nMaxWidth As Integer
		Dim bFast As Boolean

		' Below 100,000 cells only the wait cursor shows; below 1,000,000 a wait bar appears; from
		' 1,000,000 on, bFast is set. Example: 5,000 rows × 40 columns = 200,000 cells, which
		' gives a wait bar with bFast False. The < 9,000,000 case and Case Else behave alike.
		Select Case nCells
			Case Is < 100000
				Cursor.Current = Cursors.WaitCursor
				bFast = False
			Case Is < 1000000
				Call ShowWaitBar("Spaltenbreiten werden angepasst... Bitte warten...")
				System.Windows.Forms.Application.DoEvents()
				bFast = False
			Case Is < 9000000
				bFast = True
			Case Else
				bFast = True
		End Select

		nMaxWidth = _App.Optionen.ViewSettings.MaxColumnWidthResizeToFit

		Select Case NavBarControlEx.SelectedPage
			Case ShortcutBar.eModule.Datensaetze_Kategorien
				Call _Liste.SetColumnWidthsResizeToFit(nMaxWidth, bFast)
			Case ShortcutBar.eModule.Auswertungen
				Call _Auswertungen.SetColumnWidthsResizeToFit(nMaxWidth, bFast)
			Case ShortcutBar.eModule.Stammdaten
				Call _Stammdaten?.SetColumnWidthsResizeToFit(nMaxWidth, bFast)
			Case ShortcutBar.eModule.Importe
				Call _Importe.SetColumnWidthsResizeToFit(nMaxWidth, bFast)
			Case ShortcutBar.eModule.OrteUndGebiete
				Call _OrteUndGebiete.SetColumnWidthsResizeToFit(nMaxWidth, bFast)
			Case ShortcutBar.eModule.Korrekturliste
				Call _KorrekturElemente.SetColumnWidthsResizeToFit(nMaxWidth, bFast)
			Case ShortcutBar.eModule.BilderUndDokumente
				Call _FileManager.SetColumnWidthsResizeToFit(nMaxWidth, bFast)
			Case ShortcutBar.eModule.Erweiterungen
				Call _Zusatzmodule.SetColumnWidthsResizeToFit(nMaxWidth, bFast)
		End Select

		' The cursor is reset and CloseWaitBar is called on every path, including those where no
		' wait bar was shown.
		Cursor.Current = Cursors.Default

		Call CloseWaitBar()

	End Sub

#End Region

#Region "App"

	''' <summary>
	''' Switches to the observation module first so the filter lands on the observation list; _Liste
	''' may still be Nothing, hence the null-conditional call.
	''' </summary>
	Private Sub _Testlauf_SetFilter(FilterText As String, NoMessage As Boolean) Handles _Testlauf.SetFilter

		Call Select_Modul(ShortcutBar.eModule.Datensaetze_Kategorien, Nothing, "")

		Call _Liste?.SetFilter(clsBeobachtungenList.eFilterModus.Filter_bUndAll, FilterText, "", "", NoMessage)

	End Sub

	Private Sub _Testlauf_Select_Modul(Modul As ShortcutBar.eModule) Handles _Testlauf.Select_Modul

		Call Select_Modul(Modul, Nothing, "")

	End Sub

	Private Sub _Testlauf_AddLogText(LogText As String, Type As eProgressLogType) Handles _Testlauf.AddLogText

		Call _App.AddTextLog("Testlauf", LogText, "")

	End Sub

	Private Sub _Testlauf_PerformStep(Cancel As Boolean) Handles _Testlauf.PerformStep

	End Sub

	Private Sub _Testlauf_InitProgressBar(IsWithMaster As Boolean, MaxValueMaster As Integer, IncrementMaster As Integer, IsShowStatusImage As Boolean, AllowCancel As Boolean, IsWithLogs As Boolean, IsShowMarquee As Boolean, CancelClick_Message As String) Handles _Testlauf.InitProgressBar

		Call InitProgress(IsWithMaster, "", 0, MaxValueMaster, 0, 1, IsShowMarquee, "", IsWithMaster, 0, MaxValueMaster, IncrementMaster,
		  IsShowStatusImage, AllowCancel, CancelClick_Message, _NewProgress)

	End Sub

	Private Sub _Testlauf_ResetProgressBar() Handles _Testlauf.ResetProgressBar

	End Sub

#End Region

#Region "NavBarControlEx"

#End Region

#Region "_MainRibbon"

#End Region

#Region "_Auswertungen"

#End Region

#Region "_ExportMap"

	Private Sub _ExportMap_GUIDsDatenSet() Handles _ExportMap.GUIDsDatenSet

		Call RefreshButtons()

	End Sub

#End Region

#Region "_Eingabe"

	Private Sub _Eingabe_TestButtonClick() Handles _Eingabe.TestButtonClick

		Call ImportData(eImportTypes.eTest, "", Nothing, True)

	End Sub

	''' <summary>
	''' A new observation with missing required fields cannot be saved past this point: DoContinue
	''' is False after the notice. For an existing observation, saving continues only when the
	''' dialog returns 6.
	''' </summary>
	Private Sub _Eingabe_ShowMessageSaveError(ErrorMsg As String, ByRef DoContinue As Boolean) Handles _Eingabe.ShowMessageSaveError

		If _Eingabe.Beobachtung_IsNew Then

			Call ShowTaskDialog(eTaskDialogType.Dialog_Pflichtfelder_Without_Continue, ErrorMsg)

			DoContinue = False

		Else

			If ShowTaskDialog(eTaskDialogType.Dialog_Pflichtfelder, ErrorMsg) = 6 Then

				DoContinue = True

			Else

				DoContinue = False

			End If

		End If

	End Sub

	Private Sub _Eingabe_ShowDescriptionText() Handles _Eingabe.RefreshStatusBar

		RefreshStatusBar("")

	End Sub

#End Region

#Region "_FileManager"

#End Region

#Region "_Importe"

#End Region

#Region "_Liste"

#End Region

#Region "_MapGlobal"

#End Region

#Region "_OrteUndGebiete"

#End Region

#Region "_Stammdaten"

#End Region

#Region "_Zusatzmodule"

#End Region

#Region "_KorrekturElemente"

#End Region

#Region "Testmethoden"

	Private Sub Importtest()

		' The file goes through the program's import engine (clsImport). Success needs
		' observations that really arrived in tblDaten.
		TestlaufBeginnen("Importtest")
		Try
			If Not IO.File.Exists(_ImporttestDatei) Then
				TestlaufBeenden(False, "Die Datei " & _ImporttestDatei & " wurde nicht gefunden.")
				Return
			End If
			If _ImporttestGeaendert Then _Testlauf.Protokoll("-importtest-geaendert: Beobachtungen, deren GUID_Daten schon vorhanden ist, werden übersprungen und nicht geändert.")
			If _ImporttestOhneBulk Then _Testlauf.Protokoll("-importtest-ohnebulk: Jede Zeile wird einzeln geschrieben, ohne gemeinsame Transaktion.")

			' The import is judged by the row count of tblDaten before and after. Example: 1,200
			' rows before and 1,250 after give nNeu = 50 and success. A reported success with no
			' new rows still fails.
			Dim nVorher As Integer = TestlaufAnzahl("tblDaten")
			If Not _ImporttestOhneFortschritt Then _Testlauf.Warten("Importtest: " & IO.Path.GetFileName(_ImporttestDatei))
			Dim bOk As Boolean = TestlaufImport(_ImporttestDatei)
			' WartenEnde runs even when Warten was skipped because the progress display is off.
			_Testlauf.WartenEnde()
			Dim nNeu As Integer = TestlaufAnzahl("tblDaten") - nVorher

			If bOk AndAlso nNeu > 0 Then
				TestlaufBeenden(True, nNeu & " Beobachtungen aus " & _ImporttestDatei & " importiert, " & (nVorher + nNeu) & " in der Datenbank.")
			ElseIf bOk Then
				TestlaufBeenden(False, "Aus " & _ImporttestDatei & " wurde keine Beobachtung importiert.")
			Else
				TestlaufBeenden(False, "Der Import von " & _ImporttestDatei & " ist fehlgeschlagen.")
			End If
		Catch ex As Exception
			_App.ShowErrorMessage(ex, "Importtest", True)
			TestlaufBeenden(False, ex.Message)
		End Try

	End Sub

	Private Sub Birdbasetest()

		' The BirdBase file is imported as observations through the program's import. The
		' avifauna/avinet variants (-birdbasetest-modus=) and the ringing centre
		' (-birdbasetest-name=) are named in the log; this import does not tell them apart.
		TestlaufBeginnen("Birdbasetest")
		Try
			If Not IO.File.Exists(_BirdbasetestDatei) Then
				TestlaufBeenden(False, "Die Datei " & _BirdbasetestDatei & " wurde nicht gefunden.")
				Return
			End If
			_Testlauf.Protokoll("Modus: " & If(String.IsNullOrWhiteSpace(_BirdbasetestModus), "-", _BirdbasetestModus) &
								", Name: " & If(String.IsNullOrWhiteSpace(_BirdbasetestName), "-", _BirdbasetestName))

			' Uses the same before/after count as Importtest, but a successful import without new
			' rows gets the same message as a failed one.
			Dim nVorher As Integer = TestlaufAnzahl("tblDaten")
			If Not _ImporttestOhneFortschritt Then _Testlauf.Warten("Birdbasetest: " & IO.Path.GetFileName(_BirdbasetestDatei))
			Dim bOk As Boolean = TestlaufImport(_BirdbasetestDatei)
			_Testlauf.WartenEnde()
			Dim nNeu As Integer = TestlaufAnzahl("tblDaten") - nVorher

			If bOk AndAlso nNeu > 0 Then
				TestlaufBeenden(True, nNeu & " Beobachtungen aus " & _BirdbasetestDatei & " importiert.")
			Else
				TestlaufBeenden(False, "Aus " & _BirdbasetestDatei & " wurde keine Beobachtung importiert.")
			End If
		Catch ex As Exception
			_App.ShowErrorMessage(ex, "Birdbasetest", True)
			TestlaufBeenden(False, ex.Message)
		End Try

	End Sub

	Private Sub Ortetest()

		' Scenarios: "anlegen" writes -ortetest-anzahl= new places (clsOrt) and reads them back,
		' "lesen" reads that many places of the database (with -ortetest-schreiben each is stored
		' again and re-read), "alle" does both. -ortetest-herkunft logs the origins of the
		' observations at the places read.
		TestlaufBeginnen("Ortetest")
		Try
			Dim sSzenario As String = _OrtetestSzenario.Trim.ToLower
			' A count of 0 or less falls back to 10 places.
			Dim nAnzahl As Integer = If(_OrtetestAnzahl > 0, _OrtetestAnzahl, 10)
			Dim nFehler As Integer = 0
			Dim oGelesen As New List(Of String)

			If sSzenario <> "alle" AndAlso sSzenario <> "anlegen" AndAlso sSzenario <> "lesen" Then
				TestlaufBeenden(False, "Unbekanntes Szenario """ & _OrtetestSzenario & """ (anlegen, lesen oder alle).")
				Return
			End If

			If sSzenario = "alle" OrElse sSzenario = "anlegen" Then
				For i As Integer = 1 To nAnzahl
					Dim oOrt As New clsOrt(_App, "", False)
					oOrt.Ortsbezeichnung = "Testlauf-Ort " & i
					' VB's / is floating-point division, so place i gets x = 7 + i/1000 and y = 51
					' + i/1000 in EPSG:4326 (WGS 84). Place 1 lands at 7.001/51.001 and place 10
					' at 7.010/51.010, which keeps every test place distinct.
					oOrt.SetNewOrt(7 + i / 1000, 51 + i / 1000, 4326, Nothing)
					If Not oOrt.Store(True) Then
						nFehler += 1
						Continue For
					End If
					Dim oWieder As New clsOrt(_App, oOrt.GUID_Ort, True)
					' Each stored place is reloaded by its GUID, and a name mismatch or a
					' coordinate drift above 0.000001 degrees counts as an error. A failed Store
					' counts once and skips the reread.
					If oWieder.Ortsbezeichnung <> oOrt.Ortsbezeichnung OrElse Math.Abs(oWieder.xWGS84 - oOrt.xWGS84) > 0.000001 OrElse Math.Abs(oWieder.yWGS84 - oOrt.yWGS84) > 0.000001 Then
						_Testlauf.Protokoll("FEHLER: Der Ort " & oOrt.GUID_Ort & " wurde anders gelesen, als er geschrieben wurde.", eProgressLogType.Error)
						nFehler += 1
					End If
				Next
				_Testlauf.Protokoll(nAnzahl & " Orte angelegt, " & nFehler & " Fehler.")
			End If

			If sSzenario = "alle" OrElse sSzenario = "lesen" Then
				Dim dt As DataTable = _App.NetObjects.Access.GetDataSet(_App.Database.OLEDBConnection, "SELECT GUID_Ort FROM tblGeometrie WHERE Flag_Deleted=0 ORDER BY Ortsbezeichnung", 0, False, _App.Database.OLEDBTransaction, True, 0).Tables(0)
				For Each oZeile As DataRow In dt.Rows
					' Reads at most nAnzahl places in name order. The third constructor argument
					' is True unless write-back is requested.
					If oGelesen.Count >= nAnzahl Then Exit For
					Dim oOrt As New clsOrt(_App, oZeile("GUID_Ort").ToString, Not _OrtetestSchreiben)
					oGelesen.Add(oOrt.GUID_Ort)
					If _OrtetestSchreiben Then
						Dim sVorher As String = oOrt.Ortsbezeichnung
						' Store has to succeed and a fresh read of the place has to show the
						' unchanged name; otherwise one error is counted.
						If Not oOrt.Store(True) OrElse New clsOrt(_App, oOrt.GUID_Ort, True).Ortsbezeichnung <> sVorher Then
							_Testlauf.Protokoll("FEHLER: Der Ort " & oOrt.GUID_Ort & " ließ sich nicht unverändert zurückschreiben.", eProgressLogType.Error)
							nFehler += 1
						End If
					End If
				Next
				_Testlauf.Protokoll(oGelesen.Count & " Orte gelesen" & If(_OrtetestSchreiben, " und zurückgeschrieben", "") & ".")
			End If

			If _OrtetestHerkunft AndAlso oGelesen.Count > 0 Then
				Dim oParameter As New Dictionary(Of String, Object)
				' One parameter is created per place read, so three places give "IN (@p0, @p1,
				' @p2)" and the GUIDs never enter the SQL text.
				For i As Integer = 0 To oGelesen.Count - 1
					oParameter.Add("@p" & i, oGelesen(i))
				Next
				' COALESCE gathers observations without a matching origin into the group "(ohne
				' Herkunft)".
				Dim dtHerkunft As DataTable = _App.NetObjects.Access.GetDataTable(_App.Database.OLEDBConnection,
					"SELECT COALESCE(tblHerkunft.Herkunft, '(ohne Herkunft)') AS Herkunft, COUNT(*) AS Anzahl FROM tblDaten LEFT JOIN tblHerkunft ON tblDaten.GUID_Herkunft = tblHerkunft.GUID_Herkunft WHERE tblDaten.GUID_Ort IN (" &
					String.Join(", ", oParameter.Keys) & ") GROUP BY COALESCE(tblHerkunft.Herkunft, '(ohne Herkunft)')", oParameter, _App.Database.OLEDBTransaction)
				For Each oZeile As DataRow In dtHerkunft.Rows
					_Testlauf.Protokoll("Herkunft " & oZeile("Herkunft").ToString & ": " & oZeile("Anzahl").ToString & " Beobachtungen")
				Next
				If dtHerkunft.Rows.Count = 0 Then _Testlauf.Protokoll("An den gelesenen Orten gibt es keine Beobachtungen.")
			End If

			' The run succeeds only when no scenario step counted an error; the origin logging
			' does not affect the result.
			If nFehler = 0 Then
				TestlaufBeenden(True, "Szenario " & sSzenario & " ohne Fehler, " & TestlaufAnzahl("tblGeometrie") & " Orte in der Datenbank.")
			Else
				TestlaufBeenden(False, "Szenario " & sSzenario & ": " & nFehler & " Fehler.")
			End If
		Catch ex As Exception
			_App.ShowErrorMessage(ex, "Ortetest", True)
			TestlaufBeenden(False, ex.Message)
		End Try

	End Sub

	Private Sub Exporttest()

		' All observations of the database are exported with the program's export engine
		' (clsExport, test mode: fixed file, no assistant). The type comes from -exporttest-typ= (a
		' name of eExportTypes), otherwise from the file extension. Success needs the written file.
		TestlaufBeginnen("Exporttest")
		Try
			Dim eTyp As eExportTypes
			' An explicit type is parsed ignoring case and must be a member name of eExportTypes.
			' Without one, .json, .xml and .shp select their own types, and every other extension,
			' or none, means Excel.
			If Not String.IsNullOrWhiteSpace(_ExporttestTyp) Then
				If Not [Enum].TryParse(_ExporttestTyp.Trim, True, eTyp) Then
					TestlaufBeenden(False, "Unbekannter Exporttyp """ & _ExporttestTyp & """.")
					Return
				End If
			Else
				Select Case IO.Path.GetExtension(_ExporttestDatei).ToLower
					Case ".json" : eTyp = eExportTypes.JSON_Observations
					Case ".xml" : eTyp = eExportTypes.XML_Observations
					Case ".shp" : eTyp = eExportTypes.Shape_Observations
					Case Else : eTyp = eExportTypes.Excel_Observations
				End Select
			End If
			_Testlauf.Protokoll("Exporttyp " & eTyp.ToString & ", " & TestlaufAnzahl("tblDaten") & " Beobachtungen in der Datenbank")

			' An old file is deleted first, so a stale file from an earlier run cannot pass the
			' check below.
			If IO.File.Exists(_ExporttestDatei) Then IO.File.Delete(_ExporttestDatei)
			If Not _ImporttestOhneFortschritt Then _Testlauf.Warten("Exporttest: " & IO.Path.GetFileName(_ExporttestDatei))
			Dim oExport As New clsExport
			oExport.Eigentuemer = Me
			oExport.Application = _App
			oExport.Type = eTyp
			oExport.FileName = _ExporttestDatei
			oExport.DataSourceMode = eDataSourceMode.Datenbank
			oExport.IsShowExportLogsForm = False
			oExport.Observations = _App.NetObjects.Functions.AllGUIDsToGUIDCollection(_App, Nothing)
			Dim sAktion As String = ""
			' AndAlso skips StartExport when ShowAssistent returns False. sAktion receives a
			' message from the export, which is logged as an error when it is not empty.
			Dim bOk As Boolean = oExport.ShowAssistent() AndAlso oExport.StartExport(sAktion, True)
			_Testlauf.WartenEnde()
			If sAktion <> "" Then _Testlauf.Protokoll("Export: " & sAktion, eProgressLogType.Error)
			' The export may give the file its own extension (e.g. .xlsx).
			Dim sDatei As String = oExport.FileName

			' Success needs a True result and an existing, non-empty file at the name the export
			' ended up using.
			If bOk AndAlso IO.File.Exists(sDatei) AndAlso New IO.FileInfo(sDatei).Length > 0 Then
				TestlaufBeenden(True, "Export nach " & sDatei & " geschrieben (" & New IO.FileInfo(sDatei).Length & " Bytes).")
			Else
				TestlaufBeenden(False, "Der Export nach " & sDatei & " ist fehlgeschlagen.")
			End If
		Catch ex As Exception
			_App.ShowErrorMessage(ex, "Exporttest", True)
			TestlaufBeenden(False, ex.Message)
		End Try

	End Sub

	Private Sub Batchtest()

		' Plans the export of all observations as batch jobs (worker items for the MultiBaseCS
		' service) into the given file. The type comes from -exporttest-typ=, else Excel.
		' Success needs the jobs stored in tblWorkerItems.
		TestlaufBeginnen("Batchtest")
		Try
			' Excel is the fallback type, and an invalid type name fails the run before any job is
			' planned.
			Dim eTyp As eExportTypes = eExportTypes.Excel
			If Not String.IsNullOrWhiteSpace(_ExporttestTyp) AndAlso Not [Enum].TryParse(_ExporttestTyp.Trim, True, eTyp) Then
				TestlaufBeenden(False, "Unbekannter Exporttyp """ & _ExporttestTyp & """.")
				Return
			End If

			Dim oExport As New clsExport
			oExport.Eigentuemer = Me
			oExport.Application = _App
			oExport.Type = eTyp
			oExport.FileName = _BatchtestDatei
			oExport.Observations = _App.NetObjects.Functions.AllGUIDsToGUIDCollection(_App, Nothing)
			' With no observations, the run fails without touching tblWorkerItems.
			If oExport.Observations Is Nothing OrElse oExport.Observations.GUIDs.Count = 0 Then
				TestlaufBeenden(False, "Die Datenbank enthält keine Beobachtungen, die eingeplant werden könnten.")
				Return
			End If

			' Success is judged by the new rows in tblWorkerItems, counted before and after
			' planning.
			Dim nVorher As Integer = TestlaufAnzahl("tblWorkerItems")
			Dim bOk As Boolean = BatchExportAuftraegeAnlegen(oExport, eTyp)
			Dim nNeu As Integer = TestlaufAnzahl("tblWorkerItems") - nVorher

			If bOk AndAlso nNeu > 0 Then
				TestlaufBeenden(True, nNeu & " Exportaufträge (" & eTyp.ToString & ") für " & oExport.Observations.GUIDs.Count & " Beobachtungen eingeplant.")
			Else
				TestlaufBeenden(False, "Die Exportaufträge konnten nicht eingeplant werden.")
			End If
		Catch ex As Exception
			_App.ShowErrorMessage(ex, "Batchtest", True)
			TestlaufBeenden(False, ex.Message)
		End Try
	End Sub

#End Region

#Region "_Export"

	''' <summary>
	''' Sets _Export for the duration of AddWorkerItems, which takes only the type as an argument.
	''' Finally clears the field again even if AddWorkerItems throws, so the export object does not
	''' stay attached to the form.
	''' </summary>
	Friend Function BatchExportAuftraegeAnlegen(oExport As clsExport, ExportType As eExportTypes) As Boolean

		_Export = oExport

		Try

			Return AddWorkerItems(ExportType)

		Finally

			_Export = Nothing

		End Try

	End Function

#End Region

#Region "_EditDataFile"

#End Region

	Private Sub Checktest()

		' Checks the observations of the given MultiBaseCS database file with the program's data
		' check (clsCheck_MBCS, external). Findings are logged; the run fails only when the file
		' cannot be checked.
		TestlaufBeginnen("Checktest")
		Try
			If Not IO.File.Exists(_ChecktestDatei) Then
				TestlaufBeenden(False, "Die Datei " & _ChecktestDatei & " wurde nicht gefunden.")
				Return
			End If

			Dim oCheck As New clsCheck_MBCS(_App)
			oCheck.IsCheckInternDataBase = False
			oCheck.FileName = _ChecktestDatei
			If Not _ImporttestOhneFortschritt Then _Testlauf.Warten("Checktest: " & IO.Path.GetFileName(_ChecktestDatei))
			' Do_CheckData runs only if ShowAssistent returns True; either one returning False
			' fails the run.
			Dim bOk As Boolean = oCheck.ShowAssistent() AndAlso oCheck.Do_CheckData()
			_Testlauf.WartenEnde()
			If Not bOk Then
				TestlaufBeenden(False, "Die Datenbank " & _ChecktestDatei & " konnte nicht geprüft werden.")
				Return
			End If

			' Per-check counts are logged only when CheckData is a Dictionary(Of String, Integer);
			' otherwise that part is skipped.
			Dim oAnzahl As Dictionary(Of String, Integer) = TryCast(oCheck.CheckData, Dictionary(Of String, Integer))
			If oAnzahl IsNot Nothing Then
				For Each oPaar As KeyValuePair(Of String, Integer) In oAnzahl
					_Testlauf.Protokoll("Prüfung " & oPaar.Key & ": " & oPaar.Value & " Befunde")
				Next
			End If
			' Only the first 20 findings are logged as warnings, while the total goes into the
			' final message. Findings never fail the run.
			For Each oZeile As DataRow In oCheck.ErrorsTable.Rows.Cast(Of DataRow).Take(20)
				_Testlauf.Protokoll(oZeile("GUID_Daten").ToString & " " & oZeile("Fehler").ToString, eProgressLogType.Warning)
			Next
			TestlaufBeenden(True, "Datenbank " & _ChecktestDatei & " geprüft: " & oCheck.ErrorsTable.Rows.Count & " Befunde.")
		Catch ex As Exception
			_App.ShowErrorMessage(ex, "Checktest", True)
			TestlaufBeenden(False, ex.Message)
		End Try

	End Sub

	Private Sub Testlauf()

		' The general test run of clsTestKlasse on the open database.
		TestlaufBeginnen("Testlauf")
		Try
			Dim bOk As Boolean = _Testlauf.Ausfuehren(_App)
			TestlaufBeenden(bOk, If(bOk, "Alle Teile ohne Fehler.", "Mindestens ein Teil ist fehlgeschlagen."))
		Catch ex As Exception
			_App.ShowErrorMessage(ex, "Testlauf", True)
			TestlaufBeenden(False, ex.Message)
		End Try

	End Sub

	''' <summary>
	''' When the form is disposed, the cached _MapGlobal and _EditDataFile objects are disposed as
	''' well; either may be Nothing.
	''' </summary>
	Private Sub ZwischengespeicherteDialogeFreigeben(sender As Object, e As EventArgs) Handles Me.Disposed

		Call _MapGlobal?.Dispose()
		Call _EditDataFile?.Dispose()

	End Sub

#Region "Update"

	''' <summary>
	''' Checks for an update in the background without blocking the UI. The first call starts
	''' _App.Update on a thread-pool task and stores it, and a call while it is still running
	''' returns at once. A later call awaits the finished task again, which yields the stored result
	''' without running _App.Update a second time.
	''' </summary>
	Private Async Sub UpdatePruefen()

		Dim oUpdate As clsUpdate = Nothing

		' The admin setting and the user option are both checked on every call, before any task is
		' started.
		If Optionen.AdminSettings.IsNoAutoCheckUpdate OrElse Not Optionen.Options.IsCheckUpdate Then Return

		If _UpdateVorbereitung Is Nothing Then
			_UpdateVorbereitung = Task.Run(Function() _App.Update)
		ElseIf Not _UpdateVorbereitung.IsCompleted Then
			Return
		End If

		Try

			' Await rethrows an exception from _App.Update here; it is logged, and the check ends
			' without an update.
			oUpdate = Await _UpdateVorbereitung

		Catch ex As Exception

			_App?.AddErrorLog(ex.Message, cErrorSource, cErrorModul, "UpdatePruefen", 0, 0, "", False)
			Return

		End Try

		' DoUpdate runs only for a result that exists and has no error.
		If oUpdate Is Nothing OrElse oUpdate.HasError Then
		Else
			Call oUpdate.DoUpdate()
		End If

	End Sub

#End Region

#Region "Enums"

	Private Enum eBrowserType As Integer
		BrowserIntern = 1
		BrowserExtern = 2
		CopyURL = 3
	End Enum

	Private Enum eHTMLDocumentType As Integer
		Empty = 1
		NoWebConnection = 2
	End Enum

	Private Enum eKartendarstellung As Integer
		Punktgenau = 1
		TK25_256_tel_Quadrant = 2
		TK25_64_tel_Quadrant = 3
		TK25_16_tel_Quadrant = 4
		TK25_4_tel_Quadrant = 5
		TK25_Quadrant = 6
		TK25 = 7
		Arten_pro_MTB = 8
		Arten_pro_MTBQ = 9
		Funde_pro_MTB = 10
		Funde_pro_MTBQ = 11
		Zeitraum_MTB_Uni = 12
		Zeitraum_MTBQ_Uni = 13
		Zeitraum_MTB_Color = 14
		Zeitraum_MTBQ_Color = 15
	End Enum

	''' <summary>
	''' LoadUserMaps and LoadMyMaps both pass eAll to MapOptionen.
	''' </summary>
	Private Enum eMapSource As Integer
		eKarte = 1
		eEingabe = 2
		eAll = 3
	End Enum

	Private Enum eResourcen As Integer
		MultiBaseCS_Importvorlage_Beobachtungen_xlsx = 1
		MultiBaseCS_Importvorlage_Beobachtungen_mdb = 2
		MultiBaseCS_Importvorlage_BatBase_xlsx = 3
		MultiBaseCS_Importvorlage_Orte_xlsx = 4
	End Enum

	Private Enum eRibbonTabsExtented As Integer
		Hilfe = 1
		Import = 2
		Export = 3
		Extras = 4
	End Enum

	''' <summary>
	''' These values are passed to ShowTaskDialog by _Eingabe_ShowMessageSaveError, which uses the
	''' Without_Continue variant for new observations.
	''' </summary>
	Private Enum eTaskDialogType As Integer
		Dialog_Pflichtfelder = 7
		Dialog_Pflichtfelder_Without_Continue = 8
	End Enum

#End Region

End Class
