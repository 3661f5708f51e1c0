' Provides three export commands for the ribbon form. ExportReferenzliste writes a reference
' species list to an .mdb, .xlsx or .ods file through clsReferenzEditor. ExportBriefIni copies the
' BirdBase_Brief.ini file to a chosen location. ExportData is the general entry point: it checks
' user rights, switches the visible module, and configures the shared _Export object. It then
' either collects observations from _Liste or the database or leaves collection to the export
' itself, and finally hands the job to the MultiBaseCS service or runs StartExport. The _Export
' instance is kept between calls, while _ProgressBar is finished and cleared after each ExportData
' call.
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.BaseClasses.clsGlobalFunctions
Imports NORNERIO.MultiBaseCS.Functions.RestDateTime
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports DevExpress.XtraBars.Ribbon
Imports Microsoft.Samples
Imports System.IO

Partial Public Class frmRibbon
    Inherits RibbonForm

#Region "Application"

#Region "Export Referenzliste"

    ''' <summary>
    ''' Exports one reference list category after the user has picked the target file. A zero
    ''' category returns before any dialog is shown. The method ends with an information or warning
    ''' message reporting whether Do_ExportData succeeded.
    ''' </summary>
    Public Sub ExportReferenzliste(ByVal Kategorie As eKategorie)

        Dim sKat As String

        ' sKat is only used to build the suggested file name. Categories not listed here use their
        ' enum member name, for example a member Fische would suggest "MBCS_Artenliste_Fische.mdb"
        ' when no earlier export is remembered.
        Select Case Kategorie
            Case eKategorie.Amphibien_Reptilien
                sKat = "Amphibien-Reptilien"
            Case eKategorie.Saeugetiere
                sKat = "Saeugetiere"
            Case eKategorie.Voegel
                sKat = "Voegel"
            Case 0
                Exit Sub
            Case Else
                sKat = Kategorie.ToString
        End Select

        Dim iFilterIndex As Integer

        ' Uses the extension of the last exported path stored under "LastExportReferenzliste" to
        ' preselect the file type. For example, "Liste.ODS" gives ".ods" and filter index 3. An
        ' empty or unknown value falls back to index 1 with ".mdb".
        Dim sLastExport As String = System.IO.Path.GetExtension(_App.NetObjects.Registry.Get34uFormSetting(_App.Version.AppTitle, cRegistryName, "LastExportReferenzliste", "")).Trim.ToLower
        Select Case sLastExport
            Case ".xlsx"
                iFilterIndex = 2
            Case ".ods"
                iFilterIndex = 3
            Case Else
                iFilterIndex = 1
                sLastExport = ".mdb"
        End Select
        ' The filter string lists mdb, xlsx and ods in that order, matching the 1-based indices
        ' chosen above. The default file name joins the category part and the preselected
        ' extension.
        Dim sOutFile As String = Application.ShowSaveFileDialog("Referenzliste «" & NORNERIO.MultiBaseCS.BaseClasses.clsEnums.GetEnumDescription(Kategorie) & "» exportieren",
                                                                 cRegistryName, "LastExportReferenzliste", "Microsoft Access-Datenbank (*.mdb)|*.mdb|Microsoft Excel-Dateien (*.xlsx)|*.xlsx|OpenDocument Spreadsheet (*.ods)|*.ods",
                                                                 iFilterIndex, sLastExport, "MBCS_Artenliste_" & sKat & sLastExport)
        ' An empty path means the dialog was cancelled.
        If sOutFile.Trim = "" Then Exit Sub

        ' The user can type any extension into the dialog, so the result is checked again,
        ' ignoring case. Only the three supported types continue.
        Select Case System.IO.Path.GetExtension(sOutFile).Trim.ToLower
            Case ".mdb", ".xlsx", ".ods"
            Case Else
                ZeigeMeldung("Export nicht möglich", "Bitte wählen Sie eine Datei vom Typ *.mdb, *.xlsx oder *.ods.", TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
                Exit Sub
        End Select

        Try
            ' Any existing target is removed first. Only IO and access errors are caught and
            ' reported here; any other exception from the delete propagates to the caller.
            If System.IO.File.Exists(sOutFile) Then System.IO.File.Delete(sOutFile)
        Catch ex As System.IO.IOException
            ZeigeMeldung("Export nicht möglich", "Die vorhandene Ausgabedatei konnte nicht gelöscht werden." & vbNewLine & vbNewLine & ex.Message, TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
            Exit Sub
        Catch ex As System.UnauthorizedAccessException
            ZeigeMeldung("Export nicht möglich", "Die vorhandene Ausgabedatei konnte nicht gelöscht werden." & vbNewLine & vbNewLine & ex.Message, TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
            Exit Sub
        End Try

        Dim oExport As New NORNERIO.MultiBaseCS.BaseClasses.clsReferenzEditor(_App)
        oExport.Eigentuemer = Me

        ' The option decides the source database. Parameters are re-read first so that the current
        ' connection string is used; otherwise the standard reference database is set.
        If _App.Optionen.RefListPflege.UseConnectionStringDataBase Then
            Application.Parameter.ReadParameters()
            oExport.DataBase_SetDataBasePath(Application.Parameter.ConnectionStringReferenz.Value)
        Else
            oExport.DataBase_SetDataBaseStandard()
        End If

        ' The connection is verified before the busy state starts, so a failed connection ends
        ' with a message and leaves nothing to clean up.
        If Not oExport.DataBase_IsReferenzDB() Then
            ZeigeMeldung("Export nicht möglich", "Es konnte keine Verbindung mit der MultiBaseCS Referenz-Datenbank hergestellt werden." & vbNewLine & vbNewLine & "Die Referenz-Datenbank legen Sie in den Optionen unter «Referenzlistenpflege» fest.", TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
            Exit Sub
        End If

        Dim bOK As Boolean
        ' BusyStart and BusyEnd use the same key. The Finally block ends the busy state even if
        ' Do_ExportData throws, although the exception still reaches the caller because there is
        ' no Catch.
        _App.BusyStart("ExportReferenzliste")
        Try
            ' The category is passed as its integer enum value.
            bOK = oExport.Do_ExportData(sOutFile, CInt(Kategorie))

        Finally
            _App.BusyEnd("ExportReferenzliste")

        End Try

        If bOK Then
            ZeigeMeldung("Export abgeschlossen", "Die Referenzliste «" & NORNERIO.MultiBaseCS.BaseClasses.clsEnums.GetEnumDescription(Kategorie) & "» wurde exportiert.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
        Else
            ZeigeMeldung("Export nicht erfolgreich", "Die Referenzliste «" & NORNERIO.MultiBaseCS.BaseClasses.clsEnums.GetEnumDescription(Kategorie) & "» konnte nicht exportiert werden.", TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
        End If

    End Sub

    ''' <summary>
    ''' Copies the BirdBase_Brief.ini file, but only in the standard edition. Every other edition
    ''' returns without a message.
    ''' </summary>
    Public Sub ExportBriefIni()

        Dim sOutFile As String = ""

        ' The empty eStandard case lets the standard edition continue, while Case Else exits.
        Select Case Application.Version.AppEdition
            Case NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eAppEdition.eStandard
            Case Else
                Exit Sub
        End Select


        If Not System.IO.File.Exists(Application.Version.INIFile_BirdBase_Brief_Filename) Then
            ZeigeMeldung("Keine BirdBase_Brief.ini vorhanden", "Es ist keine BirdBase_Brief.ini-Datei für einen Export vorhanden.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
            Exit Sub
        End If

        sOutFile = Application.ShowSaveFileDialog("BirdBase_Brief.ini exportieren", cRegistryName, "LastExportBriefIni", "Ini-Dateien (*.ini)|*.ini", 1, ".ini", "BirdBase_Brief.ini")
        If sOutFile.Trim = "" Then Exit Sub

        ' Failures to delete are swallowed on purpose. The File.Exists check that follows decides
        ' whether the export can go on, so a locked or protected file ends with one message.
        Try
            If File.Exists(sOutFile) Then File.Delete(sOutFile)
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
        If File.Exists(sOutFile) Then
            ZeigeMeldung("Export nicht möglich", "Eine bereits vorhandene Ausgabedatei konnte nicht gelöscht werden.", TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
            Exit Sub
        End If

        ' File.Copy is called without overwrite, which works because any existing target was
        ' removed above. Copy errors are not caught here.
        File.Copy(Application.Version.INIFile_BirdBase_Brief_Filename, sOutFile)

    End Sub


    ''' <summary>
    ''' Returns True only when StartExport reports success. It returns False when rights are
    ''' missing, the assistant is cancelled, no records are found, the job is scheduled for the
    ''' service, or an exception occurs.
    ''' </summary>
    Public Function ExportData(ByVal ExportType As eExportTypes,
                                Optional ByVal XMLExportType As eExport_XML_Beobachtungen_Type = Nothing,
                                Optional ByVal ExportBirdBaseStammdaten As Boolean = False,
                                Optional ByVal InsectisExportType As NORNERIO.MultiBaseCS.Interfaces.clsEnums.eTypeInsectis = NORNERIO.MultiBaseCS.Interfaces.clsEnums.eTypeInsectis.None,
                                Optional ByVal TableExportType As eInterfaceTableType = eInterfaceTableType.T_Beob,
                                Optional ByVal bSoftwareTest As Boolean = False,
                                Optional ByVal sTestFileName As String = "") As Boolean

        Dim bFilterItems As List(Of NORNERIO.MultiBaseCS.BaseClasses.clsBeobachtungData) = Nothing
        Dim bGUIDCollection As NORNERIO.MultiBaseCS.BaseClasses.clsGUIDCollection = Nothing
        Dim biDCollection As List(Of Integer) = Nothing

        Dim sErrMsg As String = ""
        Dim bExportOK As Boolean = False
        Dim sAction As String = ""
        Dim bNeedSelection As Boolean = False
        ' This flag is never reassigned, so JSON_Bats_FS always takes the integer-ID branches
        ' below.
        Dim bExport_ID_Mode As Boolean = True

        Try
            ' Nest-style exports require Export_Data_Nest, and CSV_BBNest and
            ' MariaDB_Nest_Observations skip the rights check at this point. All other types
            ' require Export_Data_Observations. The message shown is whatever HasRights wrote into
            ' sErrMsg.
            Select Case ExportType
                Case eExportTypes.JSON_Bats_FS, eExportTypes.JSON_Nest_Observations, eExportTypes.CSV_Nest_Observations, eExportTypes.Excel_Nest_Observations_New, eExportTypes.Excel_Insectis_Observations
                    If Not _App.User.HasRights(eUserRights.Export_Data_Nest, "", sErrMsg, "") Then
                        ZeigeMeldung("Keine Berechtigung zum Export", sErrMsg, TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
                        Return False
                    End If
                Case eExportTypes.CSV_BBNest
                Case eExportTypes.MariaDB_Nest_Observations
                Case Else
                    If Not _App.User.HasRights(eUserRights.Export_Data_Observations, "", sErrMsg, "") Then
                        ZeigeMeldung("Keine Berechtigung zum Export", sErrMsg, TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
                        Return False
                    End If
            End Select

            ' The listed types keep the current module. eBirdBase_Stammdaten switches only when
            ' master data is not being exported, and ExcelTable switches unless the table type is
            ' T_Beob. All remaining types bring Datensaetze_Kategorien to the front before
            ' exporting.
            Select Case ExportType
                Case eExportTypes.CSV_BatBase_Stammdaten,
         eExportTypes.MariaDB_Nest_Observations,
         eExportTypes.Excel_Nest_Observations,
         eExportTypes.Excel_Nest_Observations_New,
         eExportTypes.Excel_Insectis_Observations,
         eExportTypes.CSV_BBNest,
         eExportTypes.CSV_WerbeoBBS,
         eExportTypes.CSV_BatBase,
         eExportTypes.JSON_Observations,
         eExportTypes.Excel_BirdBase_Observations,
         eExportTypes.Excel_BatBase_Observations,
         eExportTypes.CSV_BirdBase,
         eExportTypes.CSV_BirdBase_Stammdaten,
         eExportTypes.CSV_BirdBase_abhDaten,
         eExportTypes.CSV_BirdBase_Eier,
         eExportTypes.XMLTable

                Case eExportTypes.eBirdBase_Stammdaten
                    If Not ExportBirdBaseStammdaten Then
                        If NavBarControlEx.SelectedPage <> eModule.Datensaetze_Kategorien Then
                            Select_Modul(eModule.Datensaetze_Kategorien, Nothing, "")
                        End If
                    End If

                Case eExportTypes.ExcelTable
                    Select Case TableExportType
                        Case eInterfaceTableType.T_Beob
                        Case Else
                            If NavBarControlEx.SelectedPage <> eModule.Datensaetze_Kategorien Then
                                Select_Modul(eModule.Datensaetze_Kategorien, Nothing, "")
                            End If
                    End Select

                Case Else
                    If NavBarControlEx.SelectedPage <> eModule.Datensaetze_Kategorien Then
                        Select_Modul(eModule.Datensaetze_Kategorien, Nothing, "")
                    End If
            End Select

            'Sollte ausgeführt werden
            If bSoftwareTest Then Select_Modul(eModule.Test, Nothing, "")

            ' The export object is created once and kept in the form field for reuse. Each call
            ' assigns its owner, application, type and progress flag again.
            If _Export Is Nothing Then
                _Export = New clsExport
            End If

            With _Export
                .Eigentuemer = Me
                .Application = _App
                .Type = ExportType
                .ShowProgress = True

                ' A software test runs without interaction: the file name is given, all list
                ' entries are the data source, and the export log form is suppressed.
                If bSoftwareTest Then
                    .FileName = sTestFileName
                    .DataSourceMode = eDataSourceMode.Liste_Alle_Eintraege
                    .IsShowExportLogsForm = False
                End If

            End With

            ' Sets the type-specific properties. When bNeedSelection is True, the
            ' record-collection block below is skipped; for example, CSV_BirdBase sets it and so
            ' gathers nothing here.
            Select Case ExportType
                Case eExportTypes.XML_Observations
                    _Export.Properties_Export_XML_Beobachtungen.Export_Type = XMLExportType

                Case eExportTypes.FELDORNI_Observations
                    _Export.Properties_Export_MBFiles.ExportType = NORNERIO.MultiBaseCS.Interfaces.clsExport_MBFiles_Properties.eExportType.FeldOrnitho

                Case eExportTypes.eBirdBase_Stammdaten
                    _Export.Properties_Export_BirdBase.Export_Stammdaten = ExportBirdBaseStammdaten
                    ' When only master data is exported, collection is skipped. Otherwise the
                    ' observations are collected below.
                    bNeedSelection = ExportBirdBaseStammdaten

                Case eExportTypes.InsectisObservationExcel
                    _Export.Properties_Export_Insectis.ExportType = InsectisExportType

                Case eExportTypes.Excel_Nest_Observations, eExportTypes.CSV_WerbeoBBS, eExportTypes.CSV_BatBase, eExportTypes.JSON_Observations, eExportTypes.Excel_BirdBase_Observations, eExportTypes.Excel_BatBase_Observations, eExportTypes.CSV_BatBase_Stammdaten, eExportTypes.CSV_BirdBase_Stammdaten, eExportTypes.CSV_BirdBase_abhDaten, eExportTypes.CSV_BirdBase_Eier
                    bNeedSelection = True

                Case eExportTypes.CSV_BirdBase
                    bNeedSelection = True

                Case eExportTypes.XMLTable
                    bNeedSelection = True

                Case eExportTypes.ExcelTable
                    _Export.Properties_Export_Table.Table_Type = TableExportType
                    bNeedSelection = True

                Case eExportTypes.Werbeo
                    ' Werbeo receives the list filter directly instead of a collected GUID set.
                    _Export.Properties_Export_REST_Werbeo.GUID_Daten_Filter = _Liste.FilterItems_List

                Case eExportTypes.MariaDB_Observations
                    ' MariaDB_Observations receives the list's WHERE clause as its SQL filter.
                    _Export.Properties_Export_CSV_BatBase.MetaSQLSyntax = _Liste.WhereClause

                Case eExportTypes.Excel_Nest_Observations_New, eExportTypes.Excel_Insectis_Observations, eExportTypes.CSV_BBNest, eExportTypes.MariaDB_Nest_Observations
                    bNeedSelection = True

            End Select

            ' For most types the assistant runs before records are collected, so the data source
            ' mode it sets is already known. Test runs skip it, and CSV_BirdBase shows it later.
            If ExportType <> eExportTypes.CSV_BirdBase Then
                If Not bSoftwareTest Then
                    If Not _Export.ShowAssistent Then Return False
                End If
            End If

            ' Collects the records according to DataSourceMode. A Nothing result aborts with
            ' False. The Finally block still closes the wait bar on these early returns.
            If Not bNeedSelection Then
                ShowWaitBar("Datensätze werden zusammengestellt... Bitte warten...")

                Select Case _Export.DataSourceMode
                    Case eDataSourceMode.Liste_Alle_Eintraege
                        bFilterItems = _Liste.FilterItems
                        If bFilterItems Is Nothing Then Return False

                    Case eDataSourceMode.ausgewaehlteBeobachtungen
                        bFilterItems = _Liste.SelectedListItems
                        If bFilterItems Is Nothing Then Return False

                    ' In database mode every record is loaded with progress reporting.
                    ' JSON_Bats_FS uses integer IDs, and all other types use GUIDs.
                    Case eDataSourceMode.Datenbank
                        Select Case ExportType
                            Case eExportTypes.JSON_Bats_FS
                                If bExport_ID_Mode Then
                                    biDCollection = _App.NetObjects.Functions.AllIDsToListOfInteger(_App, _ProgressBar)
                                    If biDCollection Is Nothing Then Return False
                                Else
                                    bGUIDCollection = _App.NetObjects.Functions.AllGUIDsToGUIDCollection(_App, _ProgressBar)
                                    If bGUIDCollection Is Nothing Then Return False
                                End If

                            Case Else
                                bGUIDCollection = _App.NetObjects.Functions.AllGUIDsToGUIDCollection(_App, _ProgressBar)
                                If bGUIDCollection Is Nothing Then Return False
                        End Select


                End Select

                ' List items are converted to strings or integers. FELDORNI_Observations stores
                ' them as parent GUIDs, and all other types store them as observation GUIDs or
                ' IDs.
                If bFilterItems IsNot Nothing Then
                    Select Case ExportType
                        Case eExportTypes.FELDORNI_Observations
                            _Export.GUID_Parents.GUIDs = (From e In bFilterItems Select s = e.ToString).ToList

                        Case eExportTypes.JSON_Bats_FS
                            If bExport_ID_Mode Then
                                _Export.Observations_IDs = (From e In bFilterItems Select e.ToInteger).ToList
                            Else
                                _Export.Observations.GUIDs = (From e In bFilterItems Select s = e.ToString).ToList
                            End If

                        Case Else
                            _Export.Observations.GUIDs = (From e In bFilterItems Select s = e.ToString).ToList

                    End Select

                End If

                ' A database GUID collection is assigned as a whole, again to parents for
                ' FELDORNI_Observations and to observations otherwise.
                If bGUIDCollection IsNot Nothing Then
                    Select Case ExportType
                        Case eExportTypes.FELDORNI_Observations
                            _Export.GUID_Parents = bGUIDCollection
                        Case Else
                            _Export.Observations = bGUIDCollection
                    End Select
                End If

                If biDCollection IsNot Nothing Then
                    _Export.Observations_IDs = biDCollection
                End If

                CloseWaitBar()

            End If

            ' CSV_BirdBase shows its assistant only at this point. Unlike the earlier call, this
            ' one also runs during software tests.
            If ExportType = eExportTypes.CSV_BirdBase Then
                If Not _Export.ShowAssistent Then Return False
            End If


            ' These three types can be handed to the MultiBaseCS service instead of running
            ' locally. In that case the method returns False whether or not scheduling succeeded,
            ' so the caller does not treat it as a finished local export.
            Select Case ExportType
                Case eExportTypes.JSON_Bats_FS
                    If _Export.Properties_Export_MBCS_MultiBaseCS.AddWorkerItems Then
                        If Not AddWorkerItems(ExportType) Then
                            ZeigeMeldung("Export nicht eingeplant", "Der Export konnte nicht für den MultiBaseCS Service konfiguriert werden.", TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
                        Else
                            ZeigeMeldung("Export eingeplant", "Der Export wurde für den MultiBaseCS Service konfiguriert und wird von diesem ausgeführt.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
                        End If
                        Return False
                    End If

                Case eExportTypes.Excel_Observations
                    If _Export.Properties_Export_Excel_Beobachtungen.AddWorkerItems Then
                        If Not AddWorkerItems(ExportType) Then
                            ZeigeMeldung("Export nicht eingeplant", "Der Export konnte nicht für den MultiBaseCS Service konfiguriert werden.", TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
                        Else
                            ZeigeMeldung("Export eingeplant", "Der Export wurde für den MultiBaseCS Service konfiguriert und wird von diesem ausgeführt.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
                        End If
                        Return False
                    End If
                Case eExportTypes.Shape_Observations
                    If _Export.Properties_Export_Shape_Beobachtungen.AddWorkerItems Then
                        If Not AddWorkerItems(ExportType) Then
                            ZeigeMeldung("Export nicht eingeplant", "Der Export konnte nicht für den MultiBaseCS Service konfiguriert werden.", TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
                        Else
                            ZeigeMeldung("Export eingeplant", "Der Export wurde für den MultiBaseCS Service konfiguriert und wird von diesem ausgeführt.", TaskDialogIcon.Information, TaskDialogCommonButtons.Ok)
                        End If
                        Return False
                    End If
            End Select

            ' StartExport writes any error text into sAction. The message is shown, but the
            ' returned value is still the result of StartExport.
            bExportOK = _Export.StartExport(sAction, bSoftwareTest)
            If Not sAction = "" Then
                ZeigeMeldung("Beim Export der Daten ist ein Fehler aufgetreten", sAction, TaskDialogIcon.Warning, TaskDialogCommonButtons.Ok)
            End If

            Return bExportOK

        Catch ex As Exception
            ' Unexpected errors are logged under the name "ExportData" and shown to the user, and
            ' the method returns False.
            _App.AddErrorLog(ex.Message, cErrorSource, cErrorModul,
                                           "ExportData", 0, 0, "", False)
            ShowErrorMessage(ex, "")
            Return False
        Finally
            ' Runs on every exit path, including the early returns. It resets the taskbar
            ' progress, closes the wait bar, and finishes and clears _ProgressBar; the
            ' null-conditional call covers runs where no progress bar was set.
            If bFilterItems IsNot Nothing Then bFilterItems = Nothing
            NORNERIO.Standard.Components.clsTaskleiste.Zustand(_App.System.MainWindow, DevExpress.Utils.Taskbar.Core.TaskbarButtonProgressMode.NoProgress)
            CloseWaitBar()
            _ProgressBar?.Finish()
            _ProgressBar = Nothing
        End Try

    End Function

#End Region

#End Region

End Class
