' Splits an export's observation selection into batches and turns each batch into a stored worker
' item with its own numbered output file and string properties for the worker. AddWorkerItems
' walks the GUID list first and then the integer ID list, sharing one running file counter. It
' hands each new item to SetWorkerItemProperties before storing it. Both methods read the form's
' shared _Export and _App state, so those must be filled before AddWorkerItems runs.
' ExportHerausgabeassistent separately runs the Herausgabe process after checking that no progress
' bar is open and that the user holds the matching right, reusing one clsHerausgabe instance
' across calls.
Imports System.IO
Imports System.Net.Sockets
Imports System.ServiceProcess
Imports System.Text.Json
Imports System.Threading.Thread
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.Standard
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Controls
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.Standard.BaseClasses.MessageChannel
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Navigation

Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Es werden eine Reihe von WorkerItems hinzugefügt, damit die Exportdaten auf mehrere Prozesse verteilt werden können
    ''' </summary>
    Private Function AddWorkerItems(ByVal ExportType As clsEnums.eExportTypes) As Boolean
        Dim oWorkerItem As clsWorkerItem
        Dim MaxRowsPerFile As Integer = 50000
        Dim ObservationsGUIDs As List(Of String)
        Dim ObservationsIDs As List(Of Integer)
        Dim i As Integer
        Dim ii As Integer
        Dim FileNumber As Integer = 0
        Dim FileName As String = ""
        Dim AllesOK As Boolean = True

        MaxRowsPerFile = Application.Optionen.Options.WorkerItem_SplitterRows
        ' A step of zero would make the batching loops below never advance, and a negative step
        ' would make them never run, so any value below 1 falls back to 50000.
        If MaxRowsPerFile < 1 Then MaxRowsPerFile = 50000

        ' False is returned only when both lists are empty, and then no item is stored; if just
        ' one list is empty, its loop below simply runs zero times.
        If _Export.Observations.GUIDs.Count = 0 AndAlso
            _Export.Observations_IDs.Count = 0 Then Return False

        ' Example with 120000 GUIDs and 50000 rows per file: i takes 0, 50000 and 100000, ii
        ' becomes 50000, 50000 and 20000 through Math.Min, so GetRange never reads past the end of
        ' the list.
        For i = 0 To _Export.Observations.GUIDs.Count - 1 Step MaxRowsPerFile
            ii = Math.Min(MaxRowsPerFile, _Export.Observations.GUIDs.Count - i)
            ObservationsGUIDs = _Export.Observations.GUIDs.GetRange(i, ii)
            ' FileNumber is not reset between the two loops, so ID batches are numbered after the
            ' GUID batches; with three GUID batches the first ID batch gets number 4.
            FileNumber += 1
            ' Numbers 1 to 9 are padded to two digits and larger numbers are used as they are, so
            ' data.xlsx becomes data_03.xlsx or data_12.xlsx in the same directory; from 100 on
            ' the suffix has three digits.
            If FileNumber > 9 Then
                FileName = Path.Combine(Path.GetDirectoryName(_Export.FileName), Path.GetFileNameWithoutExtension(_Export.FileName) & "_" & FileNumber & Path.GetExtension(_Export.FileName))
            Else
                FileName = Path.Combine(Path.GetDirectoryName(_Export.FileName), Path.GetFileNameWithoutExtension(_Export.FileName) & "_0" & FileNumber & Path.GetExtension(_Export.FileName))
            End If
            oWorkerItem = New clsWorkerItem(Application)
            oWorkerItem.FileName = FileName

            ' Export types not listed here leave ID_WorkerTyp unset at this point, and
            ' SetWorkerItemProperties selects on that value.
            Select Case ExportType
                Case clsEnums.eExportTypes.MultiBaseCS
                    oWorkerItem.ID_WorkerTyp = clsEnums.eWorkerItemType.MultiBaseCS
                Case clsEnums.eExportTypes.Excel, clsEnums.eExportTypes.Excel_Observations
                    oWorkerItem.ID_WorkerTyp = clsEnums.eWorkerItemType.Excel
                Case clsEnums.eExportTypes.ShapeGIS, clsEnums.eExportTypes.Shape_Observations
                    oWorkerItem.ID_WorkerTyp = clsEnums.eWorkerItemType.Shape
            End Select

            ' The batch is attached under the Beobachtungen table as GUIDs; the second loop
            ' attaches its batches as integer IDs instead.
            oWorkerItem.AddGUIDs(clsTables.eTables.Beobachtungen, ObservationsGUIDs)
            ' This must follow the assignment of ID_WorkerTyp, since the properties written depend
            ' on it, and FileNumber decides whether the first-file-only settings are written.
            SetWorkerItemProperties(oWorkerItem, FileNumber)
            ' The non-short-circuit And keeps calling Store for every later item even after one
            ' fails; the result is False as soon as any Store returned False.
            AllesOK = AllesOK And oWorkerItem.Store()
        Next

        For i = 0 To _Export.Observations_IDs.Count - 1 Step MaxRowsPerFile
            ii = Math.Min(MaxRowsPerFile, _Export.Observations_IDs.Count - i)
            ObservationsIDs = _Export.Observations_IDs.GetRange(i, ii)
            FileNumber += 1
            If FileNumber > 9 Then
                FileName = Path.Combine(Path.GetDirectoryName(_Export.FileName), Path.GetFileNameWithoutExtension(_Export.FileName) & "_" & FileNumber & Path.GetExtension(_Export.FileName))
            Else
                FileName = Path.Combine(Path.GetDirectoryName(_Export.FileName), Path.GetFileNameWithoutExtension(_Export.FileName) & "_0" & FileNumber & Path.GetExtension(_Export.FileName))
            End If
            oWorkerItem = New clsWorkerItem(Application)
            oWorkerItem.FileName = FileName

            ' For ID batches only the MultiBaseCS export type is mapped to a worker type.
            Select Case ExportType
                Case clsEnums.eExportTypes.MultiBaseCS
                    oWorkerItem.ID_WorkerTyp = clsEnums.eWorkerItemType.MultiBaseCS
            End Select

            ' Same batch handling as the GUID loop above, but the batch is handed over with
            ' AddIDs.
            oWorkerItem.AddIDs(clsTables.eTables.Beobachtungen, ObservationsIDs)
            SetWorkerItemProperties(oWorkerItem, FileNumber)
            AllesOK = AllesOK And oWorkerItem.Store()
        Next

        Return AllesOK
    End Function


    Private Sub SetWorkerItemProperties(ByRef oWorkerItem As clsWorkerItem, ByVal FileNumber As Integer)
        ' Flags are written as "1" or "0" strings via IIf, and lists are serialized to JSON only
        ' when they hold entries, so a missing key stands for an empty list.
        Dim JsonData As String = ""

        ' Only the three worker types below get properties; any other ID_WorkerTyp leaves the item
        ' unchanged.
        Select Case oWorkerItem.ID_WorkerTyp
            Case clsEnums.eWorkerItemType.MultiBaseCS
                With oWorkerItem
                    .AddPropertyItem("CreateIndexes", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.CreateIndexes, "1", "0"))
                    .AddPropertyItem("ExportReferences", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.ExportReferences, "1", "0"))

                    '21.08.2025 Neu:
                    .AddPropertyItem("Remove_Bemerkung", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.Remove_Bemerkung, "1", "0"))
                    .AddPropertyItem("Remove_Beobachter", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.Remove_Beobachter, "1", "0"))
                    .AddPropertyItem("Remove_Bestimmer", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.Remove_Bestimmer, "1", "0"))
                    .AddPropertyItem("Remove_Ortsbezeichnung", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.Remove_Ortsbezeichnung, "1", "0"))
                    .AddPropertyItem("IsUseVerwendung", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.IsUseVerwendung, "1", "0"))
                    .AddPropertyItem("IsExportBehoerdenintern", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.IsExportBehoerdenintern, "1", "0"))
                    .AddPropertyItem("ExportDocuments_ToFile", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.ExportDocuments_ToFile, "1", "0"))
                    .AddPropertyItem("ExportDocuments_FileName", _Export.Properties_Export_MBCS_MultiBaseCS.ExportDocuments_FileName)
                    .AddPropertyItem("ExportKorrekturElemente", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.ExportKorrekturElemente, "1", "0"))

                    .AddPropertyItem("LockStatus_Beobachtungen", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.LockStatus_Beobachtungen, "1", "0"))
                    .AddPropertyItem("LockStatus_OrteUndGebiete", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.LockStatus_OrteUndGebiete, "1", "0"))
                    .AddPropertyItem("LockStatus_Beobachter", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.LockStatus_Beobachter, "1", "0"))
                    .AddPropertyItem("LockStatus_Herkunft", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.LockStatus_Herkunft, "1", "0"))

                    ' Both Remove_Zusatzfelder lists are serialized with the
                    ' clsJsonSchreibweise.Eingerueckt options and added for every file of the
                    ' export, not only the first.
                    If _Export.Properties_Export_MBCS_MultiBaseCS.Remove_Zusatzfelder_IDUF.Count > 0 Then
                        JsonData = JsonSerializer.Serialize(_Export.Properties_Export_MBCS_MultiBaseCS.Remove_Zusatzfelder_IDUF, clsJsonSchreibweise.Eingerueckt)
                        .AddPropertyItem("Remove_Zusatzfelder_IDUF", JsonData)
                    End If
                    If _Export.Properties_Export_MBCS_MultiBaseCS.Remove_Zusatzfelder_UserItems.Count > 0 Then
                        JsonData = JsonSerializer.Serialize(_Export.Properties_Export_MBCS_MultiBaseCS.Remove_Zusatzfelder_UserItems, clsJsonSchreibweise.Eingerueckt)
                        .AddPropertyItem("Remove_Zusatzfelder_UserItems", JsonData)
                    End If
                End With

                ' Deleted-record, FFH and master-data settings come from the export only for file
                ' number 1; if the GUID list is empty, the first ID batch is number 1 and gets
                ' them.
                If FileNumber = 1 Then
                    With oWorkerItem
                        .AddPropertyItem("ExportDeleted_Beobachtungen", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.ExportDeleted_Beobachtungen, "1", "0"))
                        .AddPropertyItem("ExportDeleted_Masterdata", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.ExportDeleted_Masterdata, "1", "0"))
                        .AddPropertyItem("FFH_ExportData", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.FFH_ExportData, "1", "0"))
                        .AddPropertyItem("FFH_ExportBeobachtungen", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.FFH_ExportBeobachtungen, "1", "0"))
                        .AddPropertyItem("FFH_ExportSelectedOrte", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.FFH_ExportSelectedOrte, "1", "0"))
                        .AddPropertyItem("FFH_Zeitraum_Ende", _Export.Properties_Export_MBCS_MultiBaseCS.FFH_Zeitraum_Ende)
                        .AddPropertyItem("FFH_Zeitraum_Start", _Export.Properties_Export_MBCS_MultiBaseCS.FFH_Zeitraum_Start)
                        ' The FFH_Bundesland value is converted to its integer and stored as that
                        ' number's text.
                        .AddPropertyItem("FFH_Bundesland", CStr(CInt(_Export.Properties_Export_MBCS_MultiBaseCS.FFH_Bundesland)))
                        .AddPropertyItem("MasterData_OnlyUsed_Atlas", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.MasterData_OnlyUsed_Atlas, "1", "0"))
                        .AddPropertyItem("MasterData_OnlyUsed_Beobachter", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.MasterData_OnlyUsed_Beobachter, "1", "0"))
                        .AddPropertyItem("MasterData_OnlyUsed_Herkunft", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.MasterData_OnlyUsed_Herkunft, "1", "0"))
                        .AddPropertyItem("MasterData_OnlyUsed_OrteUndGebiete", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.MasterData_OnlyUsed_OrteUndGebiete, "1", "0"))
                        .AddPropertyItem("MasterData_OnlyUsed_Sammlung", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.MasterData_OnlyUsed_Sammlung, "1", "0"))
                        .AddPropertyItem("MasterData_OnlyUsed_Regionen", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.MasterData_OnlyUsed_Regionen, "1", "0"))
                        .AddPropertyItem("MasterData_OnlyUsed_Literatur", IIf(_Export.Properties_Export_MBCS_MultiBaseCS.MasterData_OnlyUsed_Literatur, "1", "0"))

                        If _Export.Properties_Export_MBCS_MultiBaseCS.FFH_Arten.Count > 0 Then
                            JsonData = JsonSerializer.Serialize(_Export.Properties_Export_MBCS_MultiBaseCS.FFH_Arten, clsJsonSchreibweise.Eingerueckt)
                            .AddPropertyItem("FFH_Arten", JsonData)
                        End If
                        If _Export.Properties_Export_MBCS_MultiBaseCS.FFH_LRT.Count > 0 Then
                            JsonData = JsonSerializer.Serialize(_Export.Properties_Export_MBCS_MultiBaseCS.FFH_LRT, clsJsonSchreibweise.Eingerueckt)
                            .AddPropertyItem("FFH_LRT", JsonData)
                        End If
                        ' These GUID lists come from the application object rather than from
                        ' _Export, and like the FFH lists they are attached to the first file
                        ' only.
                        If _App.GUID_Beobachter_Export.Count > 0 Then
                            JsonData = JsonSerializer.Serialize(_App.GUID_Beobachter_Export, clsJsonSchreibweise.Eingerueckt)
                            .AddPropertyItem("GUID_Beobachter_Export", JsonData)
                        End If
                        If _App.GUID_Atlas_Export.Count > 0 Then
                            JsonData = JsonSerializer.Serialize(_App.GUID_Atlas_Export, clsJsonSchreibweise.Eingerueckt)
                            .AddPropertyItem("GUID_Atlas_Export", JsonData)
                        End If
                        If _App.GUID_Orte_Export.Count > 0 Then
                            JsonData = JsonSerializer.Serialize(_App.GUID_Orte_Export, clsJsonSchreibweise.Eingerueckt)
                            .AddPropertyItem("GUID_Orte_Export", JsonData)
                        End If
                        If _App.GUID_Herkunft_Export.Count > 0 Then
                            JsonData = JsonSerializer.Serialize(_App.GUID_Herkunft_Export, clsJsonSchreibweise.Eingerueckt)
                            .AddPropertyItem("GUID_Herkunft_Export", JsonData)
                        End If
                        If _App.GUID_Sammlung_Export.Count > 0 Then
                            JsonData = JsonSerializer.Serialize(_App.GUID_Sammlung_Export, clsJsonSchreibweise.Eingerueckt)
                            .AddPropertyItem("GUID_Sammlung_Export", JsonData)
                        End If
                        If _App.GUID_Regionen_Export.Count > 0 Then
                            JsonData = JsonSerializer.Serialize(_App.GUID_Regionen_Export, clsJsonSchreibweise.Eingerueckt)
                            .AddPropertyItem("GUID_Regionen_Export", JsonData)
                        End If
                        If _App.GUID_Literatur_Export.Count > 0 Then
                            JsonData = JsonSerializer.Serialize(_App.GUID_Literatur_Export, clsJsonSchreibweise.Eingerueckt)
                            .AddPropertyItem("GUID_Literatur_Export", JsonData)
                        End If
                    End With
                Else
                    ' Later files get fixed values instead: deleted records and FFH data off, and
                    ' every MasterData_OnlyUsed flag set to 1; FFH_ExportBeobachtungen,
                    ' FFH_ExportSelectedOrte, the date range, FFH_Bundesland and all JSON lists
                    ' are left out entirely.
                    With oWorkerItem
                        .AddPropertyItem("ExportDeleted_Beobachtungen", "0")
                        .AddPropertyItem("ExportDeleted_Masterdata", "0")
                        .AddPropertyItem("FFH_ExportData", "0")
                        .AddPropertyItem("MasterData_OnlyUsed_Atlas", "1")
                        .AddPropertyItem("MasterData_OnlyUsed_Beobachter", "1")
                        .AddPropertyItem("MasterData_OnlyUsed_Herkunft", "1")
                        .AddPropertyItem("MasterData_OnlyUsed_OrteUndGebiete", "1")
                        .AddPropertyItem("MasterData_OnlyUsed_Sammlung", "1")
                        .AddPropertyItem("MasterData_OnlyUsed_Regionen", "1")
                        .AddPropertyItem("MasterData_OnlyUsed_Literatur", "1")
                    End With
                End If

            Case clsEnums.eWorkerItemType.Excel
                With oWorkerItem
                    .AddPropertyItem("IsUseVerwendung", IIf(_Export.Properties_Export_Excel_Beobachtungen.IsUseVerwendung, "1", "0"))
                    .AddPropertyItem("IsExportBehoerdenintern", IIf(_Export.Properties_Export_Excel_Beobachtungen.IsExportBehoerdenintern, "1", "0"))
                    .AddPropertyItem("IsUseHerausgabe", IIf(_Export.Properties_Export_Excel_Beobachtungen.IsUseHerausgabe, "1", "0"))
                    ' EPSG is taken from the export itself, not from the Excel property set; the
                    ' Shape branch does the same.
                    .AddPropertyItem("EPSG", _Export.EPSG)
                End With

                ' The Excel field list is read from the ShapeFieldList member of the Excel
                ' property set and stored under the key ExcelFieldList.
                JsonData = _Export.Properties_Export_Excel_Beobachtungen.ShapeFieldList.ToText(True)
                oWorkerItem.AddPropertyItem("ExcelFieldList", JsonData)

            Case clsEnums.eWorkerItemType.Shape
                With oWorkerItem
                    .AddPropertyItem("IsUseVerwendung", IIf(_Export.Properties_Export_Shape_Beobachtungen.IsUseVerwendung, "1", "0"))
                    .AddPropertyItem("IsExportBehoerdenintern", IIf(_Export.Properties_Export_Shape_Beobachtungen.IsExportBehoerdenintern, "1", "0"))
                    .AddPropertyItem("IsUseHerausgabe", IIf(_Export.Properties_Export_Shape_Beobachtungen.IsUseHerausgabe, "1", "0"))
                    ' Both accuracy settings are converted to their integer values and stored as
                    ' that number's text.
                    .AddPropertyItem("FehlendeGenauigkeit", CStr(CInt(_Export.Properties_Export_Shape_Beobachtungen.FehlendeGenauigkeit)))
                    .AddPropertyItem("Genauigkeit", CStr(CInt(_Export.Properties_Export_Shape_Beobachtungen.Genauigkeit)))
                    .AddPropertyItem("Geopackage_LayerName", _Export.Properties_Export_Shape_Beobachtungen.Geopackage_LayerName)
                    .AddPropertyItem("EPSG", _Export.EPSG)
                End With

                ' The Shape branch stores its field list under ShapeFieldList, using the same
                ' ToText(True) call as the Excel branch.
                JsonData = _Export.Properties_Export_Shape_Beobachtungen.ShapeFieldList.ToText(True)
                oWorkerItem.AddPropertyItem("ShapeFieldList", JsonData)
        End Select

    End Sub


    ''' <summary>
    ''' Herausgabeassistent starten
    ''' </summary>
    Private Sub ExportHerausgabeassistent()
        Dim Meldung As String = ""
        Dim AllesOK As Boolean

        ' A non-null _ProgressBar means another operation is still running, so the method shows a
        ' notice and stops before checking rights or starting anything.
        If _ProgressBar IsNot Nothing Then
            ZeigeMeldung("Ein Vorgang läuft noch", cMsgProgressHinweis, Microsoft.Samples.TaskDialogIcon.Information, Microsoft.Samples.TaskDialogCommonButtons.Ok)
            Return
        End If

        ' Meldung is handed to HasRights and then shown as the text of the warning when the check
        ' fails.
        If _App.User.HasRights(clsEnums.eUserRights.Beobachtung_Herausgabe, "", Meldung, "") = False Then
            ZeigeMeldung("Keine Berechtigung zur Herausgabe", Meldung, Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
        Else
            ' The clsHerausgabe object is created on first use and kept in _Herausgabe, so later
            ' calls reuse the same instance.
            If _Herausgabe Is Nothing Then
                _Herausgabe = New clsHerausgabe(_App)
            End If

            ' Eigentuemer and Application are assigned again on every call, before Start runs.
            With _Herausgabe
                .Eigentuemer = Me
                .Application = _App
                AllesOK = .Start
                ' When Start returns False the method leaves without any message, so the check
                ' below only ever sees the success case.
                If AllesOK = False Then Exit Sub
            End With

            If AllesOK = True Then
                ZeigeMeldung("Herausgabe abgeschlossen", "Die Herausgabe wurde erfolgreich abgeschlossen.", Microsoft.Samples.TaskDialogIcon.Information, Microsoft.Samples.TaskDialogCommonButtons.Ok)
            End If

        End If
    End Sub


End Class
