' Configures how a map layer in _Karte is drawn and turns a free-text search into a record shown
' by the active module. ShowFundpunktProperties reads Optionen.MapViewSettings and, keyed by the
' display kind, sets _Karte's map type, precision and raster type. It also sets the layer's start
' years, icon gradient, size and colour. SearchData classifies the trimmed text as a GUID, a
' positive integer ID or plain text, and rejects GUIDs whose record status is deleted, hidden or
' missing. It then hands the value to whichever of _Eingabe, _BatBase or _BirdBase belongs to the
' selected navigation page. Both methods work on the form's shared fields and return early when
' the field they need is Nothing.
Imports NORNERIO.Standard.Components.clsGlobalFunctions
Imports Microsoft.Web.WebView2.WinForms
Imports NetTopologySuite.Algorithm
Imports Microsoft.Web.WebView2.Core
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.GIS.Core
Imports NORNERIO.Standard.BaseClasses.Forms
Imports DevExpress.XtraBars
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Components.pnlLader
Imports DevExpress.XtraEditors
Imports DevExpress.XtraNavBar
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraBars.Docking
Imports DevExpress.Utils
Imports DevExpress.XtraTreeList
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.Standard.BaseClasses.Exceptions
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Smo.Agent
Imports NORNERIO.MultiBaseCS.BaseClasses.clsTables
Imports DevExpress.XtraGrid.Views.Layout
Imports Microsoft.SqlServer.Management.Common
Imports NORNERIO.MultiBaseCS.BaseClasses.clsOptionen
Imports System.Runtime.InteropServices
Imports NORNERIO.MultiBaseCS.Forms.BirdBase
Imports NORNERIO.Standard.RessourcenFiles
Imports NetTopologySuite.Geometries
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports Microsoft.Samples

Partial Public Class frmRibbon
	Inherits DevExpress.XtraBars.Ribbon.RibbonForm

	''' <summary>
	''' Zeigt in der Fundpunktkarte die ggf. benötigten Ebenen und Spalten an
	''' </summary>
	''' <param name="nPointColor">0= Standardfarbe, >0 Definiert Farbe </param>
	Private Sub ShowFundpunktProperties(ByVal MapType As eKartendarstellung, ByVal sLayer As String, Optional ByVal nPointColor As eFundpunkte = CType(1001, eFundpunkte))
		' Both guards come before any LayerProperties access, so a missing map or an empty layer
		' name leaves every setting untouched.
		If _Karte Is Nothing Then
			Return
		ElseIf sLayer = "" Then
			Return
		End If

		' The three period start years are stored as one pipe-joined string, e.g. 1990, 2000 and
		' 2010 become "1990|2000|2010"; this runs for every display kind, not only the period
		' ones.
		_Karte.LayerProperties(sLayer).Startjahre = Optionen.MapViewSettings.Zeitraum_Jahr_1 & "|" & Optionen.MapViewSettings.Zeitraum_Jahr_2 & "|" & Optionen.MapViewSettings.Zeitraum_Jahr_3

		' Point-style kinds (Punktgenau and the TK25 subdivisions) all map to MultiPoints, and the
		' MTB and MTBQ variants of each count or period kind share one map type; a kind not listed
		' leaves _Karte.MapType as it was.
		Select Case MapType
			Case eKartendarstellung.Punktgenau, eKartendarstellung.TK25_256_tel_Quadrant, eKartendarstellung.TK25_64_tel_Quadrant, eKartendarstellung.TK25_16_tel_Quadrant, eKartendarstellung.TK25_4_tel_Quadrant, eKartendarstellung.TK25_Quadrant, eKartendarstellung.TK25
				_Karte.MapType = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMapType.MultiPoints
			Case eKartendarstellung.Funde_pro_MTB
				_Karte.MapType = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMapType.ValuesPerSquare
			Case eKartendarstellung.Arten_pro_MTB
				_Karte.MapType = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMapType.SpeciesPerSquare
			Case eKartendarstellung.Funde_pro_MTBQ
				_Karte.MapType = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMapType.ValuesPerSquare
			Case eKartendarstellung.Arten_pro_MTBQ
				_Karte.MapType = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMapType.SpeciesPerSquare
			Case eKartendarstellung.Zeitraum_MTB_Uni
				_Karte.MapType = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMapType.TimeSpanPerSquare
			Case eKartendarstellung.Zeitraum_MTBQ_Uni
				_Karte.MapType = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMapType.TimeSpanPerSquare
			Case eKartendarstellung.Zeitraum_MTB_Color
				_Karte.MapType = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMapType.TimeSpanPerSquare_1
			Case eKartendarstellung.Zeitraum_MTBQ_Color
				_Karte.MapType = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMapType.TimeSpanPerSquare_1
		End Select

		' Only the seven point-style kinds get a gradient, each from the setting whose suffix
		' matches its subdivision, so TK25_16_tel_Quadrant uses PointVerlauf_16 and plain TK25
		' uses PointVerlauf_1.
		Select Case MapType
			Case eKartendarstellung.Punktgenau
				_Karte.LayerProperties(sLayer).Icon_Verlauf = Optionen.MapViewSettings.PointVerlauf_0
			Case eKartendarstellung.TK25_256_tel_Quadrant
				_Karte.LayerProperties(sLayer).Icon_Verlauf = Optionen.MapViewSettings.PointVerlauf_256
			Case eKartendarstellung.TK25_64_tel_Quadrant
				_Karte.LayerProperties(sLayer).Icon_Verlauf = Optionen.MapViewSettings.PointVerlauf_64
			Case eKartendarstellung.TK25_16_tel_Quadrant
				_Karte.LayerProperties(sLayer).Icon_Verlauf = Optionen.MapViewSettings.PointVerlauf_16
			Case eKartendarstellung.TK25_4_tel_Quadrant
				_Karte.LayerProperties(sLayer).Icon_Verlauf = Optionen.MapViewSettings.PointVerlauf_4
			Case eKartendarstellung.TK25_Quadrant
				_Karte.LayerProperties(sLayer).Icon_Verlauf = Optionen.MapViewSettings.PointVerlauf_2
			Case eKartendarstellung.TK25
				_Karte.LayerProperties(sLayer).Icon_Verlauf = Optionen.MapViewSettings.PointVerlauf_1
		End Select

		' Point-style kinds take their own PointSize setting, the Uni period kinds reuse
		' MapDiagramSize cast to eFundpunkteSize, and the Color period kinds set five per-period
		' sizes (0 to 4) instead of Icon_Groesse; the species and record count kinds set no size
		' here.
		Select Case MapType
			Case eKartendarstellung.Punktgenau
				_Karte.LayerProperties(sLayer).Icon_Groesse = CType(Optionen.MapViewSettings.PointSize_0, eFundpunkteSize)
			Case eKartendarstellung.TK25_256_tel_Quadrant
				_Karte.LayerProperties(sLayer).Icon_Groesse = CType(Optionen.MapViewSettings.PointSize_256, eFundpunkteSize)
			Case eKartendarstellung.TK25_64_tel_Quadrant
				_Karte.LayerProperties(sLayer).Icon_Groesse = CType(Optionen.MapViewSettings.PointSize_64, eFundpunkteSize)
			Case eKartendarstellung.TK25_16_tel_Quadrant
				_Karte.LayerProperties(sLayer).Icon_Groesse = CType(Optionen.MapViewSettings.PointSize_16, eFundpunkteSize)
			Case eKartendarstellung.TK25_4_tel_Quadrant
				_Karte.LayerProperties(sLayer).Icon_Groesse = CType(Optionen.MapViewSettings.PointSize_4, eFundpunkteSize)
			Case eKartendarstellung.TK25_Quadrant
				_Karte.LayerProperties(sLayer).Icon_Groesse = CType(Optionen.MapViewSettings.PointSize_2, eFundpunkteSize)
			Case eKartendarstellung.TK25
				_Karte.LayerProperties(sLayer).Icon_Groesse = CType(Optionen.MapViewSettings.PointSize_1, eFundpunkteSize)
			Case eKartendarstellung.Arten_pro_MTB
				'Diagramme und Rasters verwenden die MapDiagramSize
			Case eKartendarstellung.Arten_pro_MTBQ
				'Diagramme und Rasters verwenden die MapDiagramSize
			Case eKartendarstellung.Funde_pro_MTB
				'Diagramme und Rasters verwenden die MapDiagramSize
			Case eKartendarstellung.Funde_pro_MTBQ
				'Diagramme und Rasters verwenden die MapDiagramSize
			Case eKartendarstellung.Zeitraum_MTB_Uni
				_Karte.LayerProperties(sLayer).Icon_Groesse = CType(Optionen.MapViewSettings.MapDiagramSize, eFundpunkteSize)
			Case eKartendarstellung.Zeitraum_MTBQ_Uni
				_Karte.LayerProperties(sLayer).Icon_Groesse = CType(Optionen.MapViewSettings.MapDiagramSize, eFundpunkteSize)
			Case eKartendarstellung.Zeitraum_MTB_Color
				_Karte.LayerProperties(sLayer).Zeitraum_1_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_1
				_Karte.LayerProperties(sLayer).Zeitraum_2_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_2
				_Karte.LayerProperties(sLayer).Zeitraum_3_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_3
				_Karte.LayerProperties(sLayer).Zeitraum_4_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_4
				_Karte.LayerProperties(sLayer).Zeitraum_0_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_0
			Case eKartendarstellung.Zeitraum_MTBQ_Color
				_Karte.LayerProperties(sLayer).Zeitraum_1_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_1
				_Karte.LayerProperties(sLayer).Zeitraum_2_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_2
				_Karte.LayerProperties(sLayer).Zeitraum_3_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_3
				_Karte.LayerProperties(sLayer).Zeitraum_4_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_4
				_Karte.LayerProperties(sLayer).Zeitraum_0_Icon_Groesse = Optionen.MapViewSettings.Zeitraum_PointSize_0
		End Select

		' The default argument is 1001, which is greater than 0, so this explicit-colour branch
		' runs unless the caller passes 0 or less; only then are the colours from MapViewSettings
		' used.
		If nPointColor > 0 Then
			Select Case MapType
				Case eKartendarstellung.Punktgenau
					_Karte.LayerProperties(sLayer).Icon_Farbe = nPointColor
				Case eKartendarstellung.TK25_256_tel_Quadrant
					_Karte.LayerProperties(sLayer).Icon_Farbe = nPointColor
				Case eKartendarstellung.TK25_64_tel_Quadrant
					_Karte.LayerProperties(sLayer).Icon_Farbe = nPointColor
				Case eKartendarstellung.TK25_16_tel_Quadrant
					_Karte.LayerProperties(sLayer).Icon_Farbe = nPointColor
				Case eKartendarstellung.TK25_4_tel_Quadrant
					_Karte.LayerProperties(sLayer).Icon_Farbe = nPointColor
				Case eKartendarstellung.TK25_Quadrant
					_Karte.LayerProperties(sLayer).Icon_Farbe = nPointColor
				Case eKartendarstellung.TK25
					_Karte.LayerProperties(sLayer).Icon_Farbe = nPointColor
				' The Uni period kinds fall through without a colour, and the Color period and
				' count kinds are not listed, so an explicit colour never reaches them.
				Case eKartendarstellung.Zeitraum_MTB_Uni
				Case eKartendarstellung.Zeitraum_MTBQ_Uni
			End Select
		Else
			Select Case MapType
				Case eKartendarstellung.Punktgenau
					_Karte.LayerProperties(sLayer).Icon_Farbe = Optionen.MapViewSettings.PointColor_0
				Case eKartendarstellung.TK25_256_tel_Quadrant
					_Karte.LayerProperties(sLayer).Icon_Farbe = Optionen.MapViewSettings.PointColor_256
				Case eKartendarstellung.TK25_64_tel_Quadrant
					_Karte.LayerProperties(sLayer).Icon_Farbe = Optionen.MapViewSettings.PointColor_64
				Case eKartendarstellung.TK25_16_tel_Quadrant
					_Karte.LayerProperties(sLayer).Icon_Farbe = Optionen.MapViewSettings.PointColor_16
				Case eKartendarstellung.TK25_4_tel_Quadrant
					_Karte.LayerProperties(sLayer).Icon_Farbe = Optionen.MapViewSettings.PointColor_4
				Case eKartendarstellung.TK25_Quadrant
					_Karte.LayerProperties(sLayer).Icon_Farbe = Optionen.MapViewSettings.PointColor_2
				Case eKartendarstellung.TK25
					_Karte.LayerProperties(sLayer).Icon_Farbe = Optionen.MapViewSettings.PointColor_1
				' With no explicit colour each Color period kind gets five per-period colours,
				' while the Uni period and count kinds again receive no colour.
				Case eKartendarstellung.Zeitraum_MTB_Color
					_Karte.LayerProperties(sLayer).Zeitraum_1_Icon = Optionen.MapViewSettings.Zeitraum_Color_1
					_Karte.LayerProperties(sLayer).Zeitraum_2_Icon = Optionen.MapViewSettings.Zeitraum_Color_2
					_Karte.LayerProperties(sLayer).Zeitraum_3_Icon = Optionen.MapViewSettings.Zeitraum_Color_3
					_Karte.LayerProperties(sLayer).Zeitraum_4_Icon = Optionen.MapViewSettings.Zeitraum_Color_4
					_Karte.LayerProperties(sLayer).Zeitraum_0_Icon = Optionen.MapViewSettings.Zeitraum_Color_0
				Case eKartendarstellung.Zeitraum_MTBQ_Color
					_Karte.LayerProperties(sLayer).Zeitraum_1_Icon = Optionen.MapViewSettings.Zeitraum_Color_1
					_Karte.LayerProperties(sLayer).Zeitraum_2_Icon = Optionen.MapViewSettings.Zeitraum_Color_2
					_Karte.LayerProperties(sLayer).Zeitraum_3_Icon = Optionen.MapViewSettings.Zeitraum_Color_3
					_Karte.LayerProperties(sLayer).Zeitraum_4_Icon = Optionen.MapViewSettings.Zeitraum_Color_4
					_Karte.LayerProperties(sLayer).Zeitraum_0_Icon = Optionen.MapViewSettings.Zeitraum_Color_0
			End Select
		End If

		' Grid kinds get rising values from 1 for Punktgenau to 6 for TK25_Quadrant, with 8 for
		' TK25; every MTB kind reuses TK25's 8 and every MTBQ kind reuses TK25_Quadrant's 6.
		Select Case MapType
			Case eKartendarstellung.Punktgenau
				_Karte.Genauigkeit = 1
			Case eKartendarstellung.TK25_256_tel_Quadrant
				_Karte.Genauigkeit = 2
			Case eKartendarstellung.TK25_64_tel_Quadrant
				_Karte.Genauigkeit = 3
			Case eKartendarstellung.TK25_16_tel_Quadrant
				_Karte.Genauigkeit = 4
			Case eKartendarstellung.TK25_4_tel_Quadrant
				_Karte.Genauigkeit = 5
			Case eKartendarstellung.TK25_Quadrant
				_Karte.Genauigkeit = 6
			Case eKartendarstellung.TK25
				_Karte.Genauigkeit = 8
			Case eKartendarstellung.Arten_pro_MTB
				_Karte.Genauigkeit = 8
			Case eKartendarstellung.Arten_pro_MTBQ
				_Karte.Genauigkeit = 6
			Case eKartendarstellung.Funde_pro_MTB
				_Karte.Genauigkeit = 8
			Case eKartendarstellung.Funde_pro_MTBQ
				_Karte.Genauigkeit = 6
			Case eKartendarstellung.Zeitraum_MTB_Uni
				_Karte.Genauigkeit = 8
			Case eKartendarstellung.Zeitraum_MTBQ_Uni
				_Karte.Genauigkeit = 6
			Case eKartendarstellung.Zeitraum_MTB_Color
				_Karte.Genauigkeit = 8
			Case eKartendarstellung.Zeitraum_MTBQ_Color
				_Karte.Genauigkeit = 6
		End Select

		' Raster style depends on the globally chosen state map, not on the MapType argument:
		' Bavaria and NRW use Transparented, any other value Gray.
		Select Case Optionen.MapViewSettings.MapType
			Case eBundeslandMaps.Bavaria
				_Karte.RasterType = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eRasterType.Transparented
			Case eBundeslandMaps.NRW
				_Karte.RasterType = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eRasterType.Transparented
			Case Else
				_Karte.RasterType = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eRasterType.Gray
		End Select
	End Sub

	''' <summary>
	''' Wertet eine Suchanfrage aus und lässt die Daten anzeigen. 
	''' Die Suche selbst wird von den einzelnene Anwendungen ausgeführt.
	''' </summary>
	Private Function SearchData(ByVal SearchText As String) As Boolean
		' A Nothing argument is treated like an empty string, so it returns False just below
		' without any message.
		Dim sSearchValue As String = If(SearchText, "").Trim
		Dim nID As Integer = 0
		Dim bIsID As Boolean
		Dim bIsGUID As Boolean
		Dim sAnzeige As String
		Dim sSuche As String

		If sSearchValue = "" Then Return False

		' A string that GUID_Empty flags is not treated as a GUID, and a GUID is never also tried
		' as an ID.
		bIsGUID = IsGUID(sSearchValue) AndAlso Not GUID_Empty(sSearchValue)
		' NumberStyles.None rejects signs, separators and decimals, and nID must be above zero, so
		' "42" is an ID while "-42", "4,2" and "0" are not; such text stays plain search text.
		bIsID = Not bIsGUID AndAlso Integer.TryParse(sSearchValue, Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, nID) AndAlso nID > 0

		' The GUID status check runs before the module switch, so a deleted, hidden or missing
		' GUID stops the search for every module, BirdBase included; any other status continues.
		If bIsGUID Then
			Select Case _App.NetObjects.Functions.GetStatus_Daten(sSearchValue, _App)
				Case eDataStatus.Deleted
					ZeigeMeldung("Beobachtung gelöscht", "Die gesuchte Beobachtung wurde bereits gelöscht.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
					Return False
				Case eDataStatus.Hidden
					ZeigeMeldung("Beobachtung im Papierkorb", "Die gesuchte Beobachtung befindet sich im Papierkorb.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
					Return False
				Case eDataStatus.Missing
					ZeigeMeldung("Nichts gefunden", "Zu den eingegebenen Suchkriterien wurden keine Daten gefunden.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
					Return False
			End Select
		End If

		' Only the three listed pages handle searches; any other selected page reaches the final
		' Return False without a message.
		Select Case NavBarControlEx.SelectedPage
			Case eModule.EingabeRapidfeuer
				' Returns False silently when the input module is not loaded.
				If _Eingabe Is Nothing Then Return False

				If bIsGUID Then
					' Success is judged by reading GUID_Daten back after the setter runs and
					' comparing it with the typed GUID, so a setter that refuses the value yields
					' False with no message here.
					_Eingabe.GUID_Daten = FormatGUID_Std(sSearchValue)
					Return GUID_Equal(If(_Eingabe.GUID_Daten, ""), sSearchValue)
				End If

				If bIsID Then
					' Deleted, Hidden and Missing stop the search here. Every other status goes to
					' Case Else and loads the ID.
					Select Case _App.NetObjects.Functions.GetStatus_Daten(nID, _App)
						Case eDataStatus.Deleted
							ZeigeMeldung("Beobachtung gelöscht", "Die gesuchte Beobachtung wurde bereits gelöscht.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
							Return False
						Case eDataStatus.Hidden
							ZeigeMeldung("Beobachtung im Papierkorb", "Die gesuchte Beobachtung befindet sich im Papierkorb.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
							Return False
						Case eDataStatus.Missing
							ZeigeMeldung("Nichts gefunden", "Zu den eingegebenen Suchkriterien wurden keine Daten gefunden.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
							Return False
						Case Else
							' As on the GUID path, the ID is written and then read back to confirm
							' it took effect.
							_Eingabe.ID_Daten = nID
							Return _Eingabe.ID_Daten = nID
					End Select
				End If

				' Reached only by plain text, because the input module accepts nothing but GUIDs
				' and positive IDs.
				ZeigeMeldung("Ungültiger Suchbegriff", "Bitte eine ID (ganze Zahl) oder eine GUID eingeben.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
				Return False
			Case eModule.BatBase
				If _BatBase Is Nothing Then Return False

				' Plain text is used directly as a ring number; a GUID or ID is first resolved to
				' the Ringnummer column of its tblDaten row, with NZ turning a null result into an
				' empty string.
				sAnzeige = sSearchValue
				If bIsGUID Then
					' FormatGUID receives the database's DBMS, so the GUID literal in the
					' criterion is formatted for the connected database.
					sAnzeige = CStr(NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "Ringnummer", "tblDaten", "GUID_Daten = " & FormatGUID(sSearchValue, _App.Database.DBMS, ",", True), 0, Nothing, True), ""))
				ElseIf bIsID Then
					sAnzeige = CStr(NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "Ringnummer", "tblDaten", "ID_Daten = " & nID, 0, Nothing, True), ""))
				End If
				sAnzeige = If(sAnzeige, "").Trim
				' An empty or null lookup result ends the search with a not-found message before
				' _BatBase is touched.
				If sAnzeige = "" Then
					ZeigeMeldung("Nichts gefunden", "Zu den eingegebenen Suchkriterien wurden keine Daten gefunden.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
					Return False
				End If

				' The ring number shown before the search is kept so the outcome can be told apart
				' after the new one is assigned.
				sSuche = If(_BatBase.Ringnummer, "").Trim
				_BatBase.Ringnummer = sAnzeige

				' Reading Ringnummer back decides the result, ignoring case. The new value means
				' success, an unchanged non-empty previous value returns False without a message,
				' and anything else shows not found. For example, with "A12" shown and "B7"
				' searched, a read-back of "A12" gives a silent False.
				Dim sGefunden As String = If(_BatBase.Ringnummer, "").Trim
				If String.Equals(sGefunden, sAnzeige, StringComparison.OrdinalIgnoreCase) Then Return True
				If sSuche <> "" AndAlso String.Equals(sGefunden, sSuche, StringComparison.OrdinalIgnoreCase) Then Return False

				ZeigeMeldung("Nichts gefunden", "Zu den eingegebenen Suchkriterien wurden keine Daten gefunden.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
				Return False
			Case eModule.BirdBase
				If _BirdBase Is Nothing Then Return False
				' BirdBase gets the trimmed raw text, whatever its kind, and does the matching
				' itself; only a False result produces the message.
				If _BirdBase.SearchItem(sSearchValue) Then Return True

				ZeigeMeldung("Nichts gefunden", "Zu den eingegebenen Suchkriterien wurden keine Daten gefunden.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
				Return False
		End Select

		' Reached only when the selected page is none of the three handled modules.
		Return False
	End Function

End Class
