' Closes workspace modules of the ribbon form, builds the header status text and drives the
' overview map and filter dialogs. CloseModul checks whether the module may close, stores its data
' and refuses while an import is running. It then moves away from the module's page if it is
' shown, disposes its control and hides its pane. The Bundesland setter and ChangeMapType write
' the map type into Optionen.MapViewSettings, and MapOptionen copies that type to _App.Map and
' pushes it to the _Eingabe and _Karte controls. ShowFilterAssistent runs a query builder dialog
' and passes the resulting SQL to the list, places or master-data module.
Option Explicit On
Option Strict On

Imports System.IO
Imports NORNERIO.MultiBaseCS
Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports NORNERIO.MultiBaseCS.UserControls.DevEx

Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums

Imports DevExpress.XtraNavBar
Imports DevExpress.XtraEditors

Partial Public Class frmRibbon
		Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Member"

#End Region

#Region "Properties Controls"

#End Region

#Region "Methods private"

   ''' <summary>
   ''' A value of -1 for nModul means the page selected in NavBarControlEx. The steps run in a fixed
   ''' order: closability check, optional data store, running-import guard, page switch, then
   ''' disposal. A failure at any of the first three steps leaves the module open and untouched.
   ''' </summary>
   Public Sub CloseModul(Optional ByVal nModul As eModule = CType(-1, eModule), Optional ByVal IsSelectLastModul As Boolean = True, Optional ByVal IsStoreModulData As Boolean = True)
      ' Wenn kein Modul übergeben wurde
      If nModul = CType(-1, eModule) Then nModul = NavBarControlEx.SelectedPage
      ' Get_ModulCanClose returns False for Fehler and for any module not listed there, so those
      ' modules are never closed here.
      If Not Get_ModulCanClose(nModul) Then Return
      If IsStoreModulData Then
         ' When StoreModulData returns False, closing stops and the module stays open with its
         ' data.
         If Not StoreModulData(nModul) Then Return
      End If

      ' This guard runs after the data store, so the data may already be saved when a running
      ' import (IsDoWork) blocks the close.
      Select Case nModul
         Case eModule.ImportBewegungsdaten
            If _ImportBirdBase IsNot Nothing Then
               If _ImportBirdBase.IsDoWork Then
                  ' Der Import läuft gerade!
                  Return
               End If
            End If
      End Select

      ' The page is switched to eModule.Fehler first, so the control disposed below is no longer
      ' the selected page.
      If NavBarControlEx.SelectedPage = nModul Then
         ' Suche vorherig angezeigte Seite
         Select_Modul(eModule.Fehler, Nothing, "")
      End If

      ' Each branch disposes the module's control and sets its field to Nothing, which the Is
      ' Nothing checks in this class read as "closed". Panes are handled three ways: hidden
      ' always, hidden only when an instance existed, or hidden only when the matching
      ' AddInSettings flag does not pin the module.
      Select Case nModul
         Case eModule.Abfragegenerator
            If Not _Abfragegenerator Is Nothing Then
               _Abfragegenerator.Dispose()
               _Abfragegenerator = Nothing
            End If
            ' The Abfragegenerator, PrintRing and Wizard panes are hidden even when no instance
            ' exists.
            NavBarControlEx.HidePane(eModule.Abfragegenerator)
         Case eModule.PrintRing
            NavBarControlEx.HidePane(eModule.PrintRing)
         Case eModule.BatBase
            If Not _BatBase Is Nothing Then
               _BatBase.Dispose()
               _BatBase = Nothing
               ' With IsShowModul_BatBase set, the pane stays visible as a pinned module after its
               ' control is disposed.
               If Not Optionen.AddInSettings.IsShowModul_BatBase Then NavBarControlEx.HidePane(eModule.BatBase)
            End If
         Case eModule.BirdBase
            If Not _BirdBase Is Nothing Then
               _BirdBase.Dispose()
               _BirdBase = Nothing
            End If
         Case eModule.Briefe
            If Not _Briefe Is Nothing Then
               _Briefe.Dispose()
               _Briefe = Nothing
               NavBarControlEx.HidePane(eModule.Briefe)
            End If
         Case eModule.EingabeRapidfeuer
            If Not _Eingabe Is Nothing Then
               _Eingabe.Dispose()
               _Eingabe = Nothing
            End If
         Case eModule.Erweiterungen
            If Not _Zusatzmodule Is Nothing Then
               ' Remove_Modul detaches the control from its host panel before Dispose. The same
               ' pattern is used for Gruppenansicht and MonitoringWolf.
               Remove_Modul(eModule.Erweiterungen, _Zusatzmodule)
               _Zusatzmodule.Dispose()
               _Zusatzmodule = Nothing
               If Not Optionen.AddInSettings.IsShowModul_Erweiterungen Then NavBarControlEx.HidePane(eModule.Erweiterungen)
            End If
         Case eModule.Wizard
            NavBarControlEx.HidePane(eModule.Wizard)
         Case eModule.Fischkataster
            NavBarControlEx.HidePane(eModule.Fischkataster)
         Case eModule.Kartenexport
            If Not _ExportMap Is Nothing Then
               _ExportMap.Dispose()
               _ExportMap = Nothing
               NavBarControlEx.HidePane(eModule.Kartenexport)
            End If
         Case eModule.FFHMonitoring
            If Not _FFHMonitoring Is Nothing Then
               _FFHMonitoring.Dispose()
               _FFHMonitoring = Nothing
               If Not Optionen.AddInSettings.IsShowModul_Monitoring Then NavBarControlEx.HidePane(eModule.FFHMonitoring)
            End If
         Case eModule.BilderUndDokumente
            If Not _FileManager Is Nothing Then
               _FileManager.Dispose()
               _FileManager = Nothing
               NavBarControlEx.HidePane(eModule.BilderUndDokumente)
            End If
         Case eModule.Fischkataster
            If Not _Fischkataster Is Nothing Then
               Remove_Modul(eModule.Fischkataster, _Fischkataster)
               _Fischkataster.Dispose()
               _Fischkataster = Nothing
               If Not Optionen.AddInSettings.IsShowModul_Fischkataster Then NavBarControlEx.HidePane(eModule.Fischkataster)
            End If
         Case eModule.Gruppenansicht
            If Not _Gruppe Is Nothing Then
               Remove_Modul(eModule.Gruppenansicht, _Gruppe)
               _Gruppe.Dispose()
               _Gruppe = Nothing
               If Not Optionen.AddInSettings.IsShowModul_Gruppenansicht Then NavBarControlEx.HidePane(eModule.Gruppenansicht)
            End If
         Case eModule.Importe
            If Not _Importe Is Nothing Then
               _Importe.Dispose()
               _Importe = Nothing
               NavBarControlEx.HidePane(eModule.Importe)
            End If
         Case eModule.ImportBewegungsdaten
            If Not _ImportBirdBase Is Nothing Then
               _ImportBirdBase.Dispose()
               _ImportBirdBase = Nothing
               NavBarControlEx.HidePane(eModule.ImportBewegungsdaten)
            End If
         Case eModule.Karte
            If Not _Karte Is Nothing Then
               _Karte.Dispose()
               _Karte = Nothing
               If Not Optionen.AddInSettings.IsShowModul_Karte Then NavBarControlEx.HidePane(eModule.Karte) ' Wenn True, wird es unter den angeheftenen Modulen angezeigt
            End If
         Case eModule.Korrekturliste
            If Not _KorrekturElemente Is Nothing Then
               _KorrekturElemente.Dispose()
               _KorrekturElemente = Nothing
               NavBarControlEx.HidePane(eModule.Korrekturliste)
            End If
         ' Datensaetze_Kategorien, BirdBase, EingabeRapidfeuer and WebTileKarte only dispose their
         ' control, and their panes are left as they are.
         Case eModule.Datensaetze_Kategorien
            If Not _Liste Is Nothing Then
               _Liste.Dispose()
               _Liste = Nothing
            End If
         Case eModule.MonitoringWolf
            If Not _MonitoringWolf Is Nothing Then
               Remove_Modul(eModule.MonitoringWolf, _MonitoringWolf)
               _MonitoringWolf.Dispose()
               _MonitoringWolf = Nothing
               If Not Optionen.AddInSettings.IsShowModul_MonitoringWolf Then NavBarControlEx.HidePane(eModule.MonitoringWolf)
            End If
         Case eModule.OrteUndGebiete
            If Not _OrteUndGebiete Is Nothing Then
               _OrteUndGebiete.Dispose()
               _OrteUndGebiete = Nothing
               If Not Optionen.AddInSettings.IsShowModul_OrteUndGebiete Then NavBarControlEx.HidePane(eModule.OrteUndGebiete)
            End If
         Case eModule.Referenzlistenpflege
            If Not _Referenzpflege Is Nothing Then
               _Referenzpflege.Dispose()
               _Referenzpflege = Nothing
               NavBarControlEx.HidePane(eModule.Referenzlistenpflege)
            End If
         Case eModule.Regionen
            If Not _Regionen Is Nothing Then
               _Regionen.Dispose()
               _Regionen = Nothing
               NavBarControlEx.HidePane(eModule.Regionen)
            End If
         Case eModule.Stammdaten
            If Not _Stammdaten Is Nothing Then
               _Stammdaten.Dispose()
               _Stammdaten = Nothing
               NavBarControlEx.HidePane(eModule.Stammdaten)
            End If
         Case eModule.WebTileKarte
            If Not _WebTileKarte Is Nothing Then
               _WebTileKarte.Dispose()
               _WebTileKarte = Nothing
            End If
      End Select

   End Sub

   ''' <summary>
   ''' Builds the header text only for BirdBase and BatBase. For example, 3 errors and a check that
   ''' has not run give "3 Fehler vorhanden, Fehlerprüfung nicht durchgeführt". Any other page
   ''' clears the header. A missing module instance returns early and leaves the previous header
   ''' text in place.
   ''' </summary>
   Private Sub RefreshHeaderModulDescription()
      Dim Text As String = ""
      Select Case NavBarControlEx.SelectedPage
         Case eModule.BirdBase
            If _BirdBase Is Nothing Then Return
            If _BirdBase.CountErrors > 0 Then
               Text = _BirdBase.CountErrors & " Fehler vorhanden"
            End If
            If Not _BirdBase.Flag_KorrekturDataValid Then
               ' The comma separator is added only when an error count already stands in the text.
               If Not Text.Trim = "" Then Text &= ", "
               Text &= "Fehlerprüfung nicht durchgeführt"
            End If
         Case eModule.BatBase
            If _BatBase Is Nothing Then Return
            If _BatBase.CountErrors > 0 Then
               Text = _BatBase.CountErrors & " Fehler vorhanden"
            End If
            If Not _BatBase.IsKorrekturDataValid Then
               If Not Text.Trim = "" Then Text &= ", "
               Text &= "Fehlerprüfung nicht durchgeführt"
            End If
      End Select

      HeaderDescription = Text
   End Sub

   ''' <summary>
   ''' Finds the host panel by the name "Panel_Modul_" followed by the module's integer enum value,
   ''' searching nested controls. Only the first match is used. If no panel is found, or the control
   ''' is not a direct child of it, nothing changes.
   ''' </summary>
   Private Sub Remove_Modul(ByVal Modul As eModule, oControl As Control)
      Dim oControlList As Control() = PanelModule.Controls.Find("Panel_Modul_" & CInt(Modul), True)
      If oControlList.Length = 0 Then Return
      If oControlList(0).Controls.Contains(oControl) Then
         oControlList(0).Controls.Remove(oControl)
      End If
   End Sub

   ''' <summary>
   ''' Lists every module that CloseModul may close. Fehler is named explicitly and all others fall
   ''' to Case Else, so both return False.
   ''' </summary>
   Private Function Get_ModulCanClose(ByVal Modul As eModule) As Boolean
      Select Case Modul
         Case eModule.Fehler
            Get_ModulCanClose = False
         Case eModule.Datensaetze_Kategorien, eModule.Abfragegenerator,
            eModule.PrintRing, eModule.Fischkataster, eModule.Karte, eModule.WebTileKarte, eModule.EingabeRapidfeuer, eModule.Gruppenansicht,
            eModule.Wizard, eModule.BirdBase, eModule.BatBase, eModule.Stammdaten, eModule.Regionen, eModule.Briefe,
            eModule.Erweiterungen, eModule.ImportBewegungsdaten, eModule.MonitoringWolf, eModule.Importe, eModule.BilderUndDokumente,
            eModule.Kartenexport, eModule.OrteUndGebiete, eModule.FFHMonitoring, eModule.Referenzlistenpflege, eModule.Korrekturliste,
            eModule.Fischkataster
            Get_ModulCanClose = True
         Case Else
            Get_ModulCanClose = False
      End Select
   End Function

   ''' <summary>
   ''' The setter persists all of Optionen via Store right away, so each map type change is saved
   ''' before the map is redrawn.
   ''' </summary>
   Private Property BundeslandMapType As eBundeslandMaps
      Get
         Return Optionen.MapViewSettings.MapType
      End Get
      Set(value As eBundeslandMaps)
         Optionen.MapViewSettings.MapType = value
         Optionen.Store()
      End Set
   End Property

   ''' <summary>
   ''' The setter runs in this order: store the state, drop the global map, apply map options
   ''' without drawing, mark find points for refresh, and update or drop the Karte module. It then
   ''' refreshes the input details and finally swaps between the Brandenburg and police map types.
   ''' </summary>
   Private Property Bundesland As eBundeslaender
      Get
         Bundesland = _App.System.Bundesland
      End Get
      Set(value As eBundeslaender)
         _App.System.Bundesland = value
         If Not _MapGlobal Is Nothing Then
            _MapGlobal.Dispose()
            _MapGlobal = Nothing
         End If

         ' Called with bRefreshMap False, MapOptionen copies the stored type to _App.Map and sets
         ' the raster on _Karte without drawing. The later swap compares against that copied type.
         MapOptionen("", eMapSource.eAll, False, False)
         _RefreshFundpunkte = True

         ' Only a Karte page that is shown keeps its control and is redrawn. On any other page the
         ' Karte control is disposed.
         Select Case NavBarControlEx.SelectedPage
            Case eModule.Karte
               If Not _Karte Is Nothing Then
                  _Karte.Visible = True
                  _Karte.RefreshMap(False)
                  Exit Select
               End If
            Case Else
               If Not _Karte Is Nothing Then
                  _Karte.Dispose()
                  _Karte = Nothing
               End If
         End Select

         ' This call relies on _Eingabe being set whenever the EingabeRapidfeuer page is selected.
         Select Case NavBarControlEx.SelectedPage
            Case eModule.EingabeRapidfeuer
               _Eingabe.RefreshDetailInfos()
         End Select


         ' Runs after MapOptionen and the map refresh above. The four Brandenburg map types swap
         ' to their police counterparts for the Mecklenburg-Vorpommern police state, and back for
         ' any other state. Other types, such as a custom map, stay as they are. A swapped type is
         ' applied and drawn by MapOptionen again.
         If _App.System.Bundesland = eBundeslaender.Mecklenburg_Vorpommern_Polizeiliche_LS Then
            ' _App.Map.OverviewMap_MapType holds the type that MapOptionen copied from the options
            ' earlier in this setter.
            Select Case _App.Map.OverviewMap_MapType
               Case eBundeslandMaps.DTK_Brandenburg
                  Optionen.MapViewSettings.MapType = eBundeslandMaps.DTK_MV_Poli
               Case eBundeslandMaps.DOP20_s_w_Brandenburg
                  Optionen.MapViewSettings.MapType = eBundeslandMaps.DOP20_s_w_MV_Poli
               Case eBundeslandMaps.DOP20_RGB_Brandenburg
                  Optionen.MapViewSettings.MapType = eBundeslandMaps.DOP20_RGB_Poli
               Case eBundeslandMaps.DLM_Brandenburg
                  Optionen.MapViewSettings.MapType = eBundeslandMaps.DLM_MV_Poli
            End Select
         Else
            Select Case _App.Map.OverviewMap_MapType
               Case eBundeslandMaps.DTK_MV_Poli
                  Optionen.MapViewSettings.MapType = eBundeslandMaps.DTK_Brandenburg
               Case eBundeslandMaps.DOP20_s_w_MV_Poli
                  Optionen.MapViewSettings.MapType = eBundeslandMaps.DOP20_s_w_Brandenburg
               Case eBundeslandMaps.DOP20_RGB_Poli
                  Optionen.MapViewSettings.MapType = eBundeslandMaps.DOP20_RGB_Brandenburg
               Case eBundeslandMaps.DLM_MV_Poli
                  Optionen.MapViewSettings.MapType = eBundeslandMaps.DLM_Brandenburg
            End Select
         End If
         ' Only MapViewSettings is stored here, not the whole Optionen as in the BundeslandMapType
         ' setter.
         Optionen.MapViewSettings.Store()
         ' A second pass with drawing runs only when the swap changed the type. For example,
         ' DTK_Brandenburg under the Mecklenburg-Vorpommern police state becomes DTK_MV_Poli, the
         ' types differ, and MapOptionen redraws.
         If Optionen.MapViewSettings.MapType <> _App.Map.OverviewMap_MapType Then MapOptionen("", eMapSource.eAll, True, False)
      End Set
   End Property

   ''' <summary>
   ''' Returns the result of _Karte.RefreshMap when a redraw is asked for and the Karte control
   ''' exists. Otherwise it returns True without a redraw, and False when a redraw was asked for but
   ''' could not run or an exception occurred. The wait cursor is reset in Finally on every path.
   ''' </summary>
   Private Function MapOptionen(sMapFile As String, nMapSource As eMapSource, bRefreshMap As Boolean, bSetApplication As Boolean) As Boolean
      Try
         UseWaitCursor = True
         Cursor = Cursors.WaitCursor

         Dim bResult As Boolean

         ' This copy happens before a custom file is applied. When sMapFile is given, _App.Map
         ' keeps the earlier type in this call, while the raster choice below reads the option
         ' already switched to Benutzerdefinierte_Karte.
         _App.Map.OverviewMap_MapType = Optionen.MapViewSettings.MapType

         If sMapFile <> "" Then
            _App.Map.OverviewMap_ImageFile = sMapFile
            Optionen.MapViewSettings.MapType = eBundeslandMaps.Benutzerdefinierte_Karte
            Optionen.MapViewSettings.Store()
         End If

         ' An empty sMapFile clears any custom image file held in _App.Map.
         If sMapFile = "" And _App.Map.OverviewMap_ImageFile <> "" Then
            _App.Map.OverviewMap_ImageFile = ""
         End If

         ' eAll reaches both the input control and the map control. eEingabe and eKarte each reach
         ' only one of them.
         If nMapSource = eMapSource.eAll Or nMapSource = eMapSource.eEingabe Then
            If Not _Eingabe Is Nothing Then
               ' Options von Main an Eingabe zuweisen
               If bSetApplication Then _Eingabe.Application = _App
               _Eingabe.RefreshMap()
               _Eingabe.Refresh()
            End If
         End If

         If nMapSource = eMapSource.eAll Or nMapSource = eMapSource.eKarte Then
            If Not _Karte Is Nothing Then
               With _Karte
                  If bSetApplication Then .Application = _App
                  .IsShowRaster = Optionen.AppSettings.IsShowTK25Gitter
                  ' Both DLM types use the UTM grid, a custom map depends on its projection file,
                  ' and every other type uses eESRI_PRJ.
                  Select Case Optionen.MapViewSettings.MapType
                     Case eBundeslandMaps.DLM_MV_Poli
                        .RasterType = eRasterType.eUTM
                     Case eBundeslandMaps.DLM_Brandenburg
                        .RasterType = eRasterType.eUTM
                     Case eBundeslandMaps.Benutzerdefinierte_Karte
                        .RasterType = eRasterType.eESRI_PRJ
                        ' When the custom file is missing, the raster stays at the eESRI_PRJ set
                        ' just above.
                        If File.Exists(_App.Map.OverviewMap_ImageFile) Then
                           ' The custom map file is read as an ESRI .prj description. The UTM
                           ' zones 32N and 33N (ETRS89 or WGS 84) switch the grid to UTM; any other
                           ' system, or an unreadable or missing file, keeps eESRI_PRJ.
                           _App.NetObjects.CoordSys.FromESRIPRJFile(_App.Map.OverviewMap_ImageFile)
                           Select Case _App.NetObjects.CoordSys.EPSG
                              Case 25832, 25833, 32632, 32633
                                 .RasterType = eRasterType.eUTM
                              Case Else
                                 .RasterType = eRasterType.eESRI_PRJ
                           End Select
                        End If
                     Case Else
                        .RasterType = eRasterType.eESRI_PRJ
                  End Select
                  ' The refresh result is returned directly, and the Finally block still runs
                  ' before the method exits.
                  If bRefreshMap Then
                     bResult = .RefreshMap(False)
                     Return bResult
                  End If
               End With
            End If
         End If

         ' Reaching this line with bRefreshMap set means no Karte redraw ran, so False reports
         ' that nothing was drawn.
         If bRefreshMap Then Return False
         Return True

      Catch ex As Exception
         ' Exceptions are written to the error log rather than rethrown, and the caller only sees
         ' False.
         _App.AddErrorLog(ex.Message, cErrorSource, cErrorModul, "MapOptionen", 0, 0, "", False)
         Return False
      Finally
         ' _UserMaps takes the passed file name on every exit, including exceptions.
         _UserMaps = sMapFile

         Cursor = Cursors.Default
         UseWaitCursor = False
      End Try
   End Function

   ''' <summary>
   ''' Only the four Brandenburg base types are handled, and any other value is ignored. Under the
   ''' police state each base type maps to its police variant, for example DOP20_RGB_Brandenburg to
   ''' DOP20_RGB_Poli. If the target type is already set, the method returns without a store or a
   ''' redraw. Otherwise the BundeslandMapType setter saves the options and MapOptionen redraws.
   ''' </summary>
   Private Sub ChangeMapType(Karte As eBundeslandMaps)
      Select Case Karte
         Case eBundeslandMaps.DTK_Brandenburg
            If _App.System.Bundesland = eBundeslaender.Mecklenburg_Vorpommern_Polizeiliche_LS Then
               If BundeslandMapType = eBundeslandMaps.DTK_MV_Poli Then Return
               BundeslandMapType = eBundeslandMaps.DTK_MV_Poli
            Else
               If BundeslandMapType = eBundeslandMaps.DTK_Brandenburg Then Return
               BundeslandMapType = eBundeslandMaps.DTK_Brandenburg
            End If
            MapOptionen("", eMapSource.eAll, True, False)
         Case eBundeslandMaps.DOP20_s_w_Brandenburg
            If _App.System.Bundesland = eBundeslaender.Mecklenburg_Vorpommern_Polizeiliche_LS Then
               If BundeslandMapType = eBundeslandMaps.DOP20_s_w_MV_Poli Then Return
               BundeslandMapType = eBundeslandMaps.DOP20_s_w_MV_Poli
            Else
               If BundeslandMapType = eBundeslandMaps.DOP20_s_w_Brandenburg Then Return
               BundeslandMapType = eBundeslandMaps.DOP20_s_w_Brandenburg
            End If
            MapOptionen("", eMapSource.eAll, True, False)
         Case eBundeslandMaps.DOP20_RGB_Brandenburg
            If _App.System.Bundesland = eBundeslaender.Mecklenburg_Vorpommern_Polizeiliche_LS Then
               If BundeslandMapType = eBundeslandMaps.DOP20_RGB_Poli Then Return
               BundeslandMapType = eBundeslandMaps.DOP20_RGB_Poli
            Else
               If BundeslandMapType = eBundeslandMaps.DOP20_RGB_Brandenburg Then Return
               BundeslandMapType = eBundeslandMaps.DOP20_RGB_Brandenburg
            End If
            MapOptionen("", eMapSource.eAll, True, False)
         Case eBundeslandMaps.DLM_Brandenburg
            If _App.System.Bundesland = eBundeslaender.Mecklenburg_Vorpommern_Polizeiliche_LS Then
               If BundeslandMapType = eBundeslandMaps.DLM_MV_Poli Then Return
               BundeslandMapType = eBundeslandMaps.DLM_MV_Poli
            Else
               If BundeslandMapType = eBundeslandMaps.DLM_Brandenburg Then Return
               BundeslandMapType = eBundeslandMaps.DLM_Brandenburg
            End If
            MapOptionen("", eMapSource.eAll, True, False)
      End Select
   End Sub

   ''' <summary>
   ''' The dialog sits in a Using block, so each early Return in the Select still disposes it. An
   ''' empty ResultQuery, or a result other than OK, leaves every filter unchanged.
   ''' </summary>
   Private Sub ShowFilterAssistent(Modul As eModule)
      Dim Abfrage As String
      Using frmQueryBuilder As New Forms.DevEx.frmQueryBuilder
         With frmQueryBuilder
            .Application = _App
            Select Case Modul
               Case eModule.Datensaetze_Kategorien
                  If _Liste Is Nothing Then Return
                  .FilterEntity = CType(eFilterEntity.Beobachtungen, eFilterEntity)
                  If .ShowDialog(Me) = DialogResult.OK Then
                     Abfrage = .ResultQuery
                     ' eSQL filter mode applies the whole query to the observation list.
                     If Abfrage <> "" Then _Liste.SetFilter(clsBeobachtungenList.eFilterModus.eSQL, Abfrage, "", "", False)
                  End If

               Case eModule.OrteUndGebiete
                  If _OrteUndGebiete Is Nothing Then Return
                  ' The place filter dialog opens only when the places module shows its SQL
                  ' display type.
                  If Not _OrteUndGebiete.DisplayType = eOrteDisplayType.SQL Then Return
                  .FilterEntity = CType(eFilterEntity.Orte, eFilterEntity)
                  If .ShowDialog(Me) = DialogResult.OK Then
                     Abfrage = .ResultQuery
                     If Abfrage <> "" Then OrteFilterAusAssistentSetzen(Abfrage)
                  End If

               Case eModule.Stammdaten
                  If _Stammdaten Is Nothing Then Return
                  Select Case _Stammdaten.Type
                     ' The range ABD_Pirsch To Laichhabitat covers every enum value between those
                     ' two members. The SQL filter panel is switched on for these types, and the
                     ' buttons are refreshed only when its state actually changes.
                     Case eMasterData.RL_Gewässer, eMasterData.Land, eMasterData.ABD_Pirsch To eMasterData.Laichhabitat
                        If Not _Stammdaten.IsShowSQLFilter Then
                           _Stammdaten.IsShowSQLFilter = True
                           RefreshButtons()
                        End If
                  End Select

                  Select Case _Stammdaten.Type
                     ' Land uses the LS_Befahrung filter entity, and the other listed master-data
                     ' types use Stammdaten. Any type outside these lists gets no dialog.
                     Case eMasterData.RL_Gewässer, eMasterData.ABD_Pirsch To eMasterData.Laichhabitat
                        .FilterEntity = CType(eFilterEntity.Stammdaten, eFilterEntity)
                        If .ShowDialog(Me) = DialogResult.OK Then
                           Abfrage = .ResultQuery
                           If Abfrage <> "" Then FilterAusAssistentSetzen(Abfrage)
                        End If
                     Case eMasterData.Land
                        .FilterEntity = CType(eFilterEntity.LS_Befahrung, eFilterEntity)
                        If .ShowDialog(Me) = DialogResult.OK Then
                           Abfrage = .ResultQuery
                           If Abfrage <> "" Then FilterAusAssistentSetzen(Abfrage)
                        End If
                  End Select


               Case eModule.BatBase
                  If _Liste Is Nothing Then Return
                  .FilterEntity = CType(eFilterEntity.Fledermäuse, eFilterEntity)
                  If .ShowDialog(Me) = DialogResult.OK Then
                     Abfrage = .ResultQuery
                     ' The bat filter passes two combined modes (eSQL_W Or eSQL_F) to _Liste.
                     If Abfrage <> "" Then _Liste.SetFilter(clsBeobachtungenList.eFilterModus.eSQL_W Or clsBeobachtungenList.eFilterModus.eSQL_F, Abfrage, "", "", False)
                  End If

               Case eModule.BirdBase
                  If _Liste Is Nothing Then Return
                  .FilterEntity = CType(eFilterEntity.Vögel, eFilterEntity)
                  If .ShowDialog(Me) = DialogResult.OK Then
                     Abfrage = .ResultQuery
                     ' The bird filter passes the modes eSQL_A Or eSQL_V to _Liste.
                     If Abfrage <> "" Then _Liste.SetFilter(clsBeobachtungenList.eFilterModus.eSQL_A Or clsBeobachtungenList.eFilterModus.eSQL_V, Abfrage, "", "", False)
                  End If
            End Select
         End With
      End Using

   End Sub

   ''' <summary>
   ''' Setzt den Filter basierte auf den Angaben in Abfrage
   ''' </summary>
   ''' <param name="Abfrage"></param>
   ''' <remarks></remarks>
   Private Sub FilterAusAssistentSetzen(ByVal Abfrage As String)
      ' The filter text is stored only after _Stammdaten.SetFilter accepts the query. A query the
      ' module rejects leaves the previous filter text and buttons as they were.
      If _Stammdaten Is Nothing Then Return
      If Not _Stammdaten.SetFilter(Abfrage) Then Return
        ' The WHERE check ignores case and leading spaces, and a matching query is stored as
        ' given. For example, "Art = 5" is stored as "WHERE Art = 5", while " where Art = 5" is
        ' kept with its leading space.
        If Abfrage.TrimStart().StartsWith("WHERE", StringComparison.OrdinalIgnoreCase) Then
            _Stammdaten.FilterText = Abfrage
        Else
            _Stammdaten.FilterText = "WHERE " & Abfrage
        End If
        RefreshButtons()
    End Sub

   ''' <summary>
   ''' Uses the same rules as FilterAusAssistentSetzen, applied to the places module. Its filter
   ''' text changes only when SetFilter accepts the query, and the WHERE prefix is added only when
   ''' it is missing.
   ''' </summary>
   Private Sub OrteFilterAusAssistentSetzen(ByVal Abfrage As String)
      If _OrteUndGebiete Is Nothing Then Return
      If Not _OrteUndGebiete.SetFilter(Abfrage) Then Return
      If Abfrage.TrimStart().StartsWith("WHERE", StringComparison.OrdinalIgnoreCase) Then
         _OrteUndGebiete.FilterText = Abfrage
      Else
         _OrteUndGebiete.FilterText = "WHERE " & Abfrage
      End If
      RefreshButtons()
   End Sub

#End Region

End Class
