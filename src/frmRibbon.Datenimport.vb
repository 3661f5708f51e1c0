' Runs one data import from the ribbon form. ImportData checks rights and database state for the
' chosen import type, builds a clsImport object with error, statistics and transaction settings,
' and gets the source file or files from the argument, an open-file dialog or the Tag value. It
' then prepares database files with clsMbceUmwandlung.BereiteImportVor, starts the import and
' refreshes the affected modules. The last file chosen for each import type is stored in the
' registry and its folder is reused as the dialog's start folder. The form field _Import holds the
' import object only during one call, and the Finally block releases it on every exit.
Option Strict Off
Option Explicit On

Imports NORNERIO.MultiBaseCS
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.Interfaces.clsEnums
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Components
Imports DevExpress.XtraNavBar
Imports DevExpress.Utils
Imports DevExpress.Data.Helpers
Imports Microsoft.Data.SqlClient

Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Returns False when a check fails, a dialog is cancelled, preparation returns Nothing, the
    ''' import fails or an exception occurs. It returns True on success, or when ShowAssistent
    ''' returns False. For reference list updates it returns the CBool of StartImport instead.
    ''' FileName is used directly for reference list updates when it names an existing file, and for
    ''' single database imports when it is non-empty. Tag is read only by the Insectis and table
    ''' import types.
    ''' </summary>
    Public Function ImportData(ByVal ImportType As eImportTypes, Optional ByVal FileName As String = "", Optional ByVal Tag As Object = Nothing, Optional bShowImportResultMsgBox As Boolean = True) As Boolean

        Dim dlgOpen As OpenFileDialog = Nothing
        Dim errMsg As String = ""
        Dim regKey As String
        Dim sFileName As String

        ' The stored value is a full file name saved under "FileDialogImport_" plus the numeric
        ' value of the type. An enum value of 7, for example, gives the key "FileDialogImport_7".
        regKey = _App.NetObjects.Registry.Get34uFormSetting(_App.Version.AppTitle, cRegistryName, "FileDialogImport_" & CInt(ImportType), "")
        ' A passed file name takes precedence over the stored one when choosing the dialog's start
        ' folder.
        If FileName <> "" Then
            regKey = FileName
        End If
        If regKey <> "" Then
            ' Only the folder is kept in regKey. For example, "D:\Import\data.xml" gives
            ' "D:\Import" as InitialDirectory for the dialogs below.
            Dim fInfo As New IO.FileInfo(regKey)
            regKey = fInfo.DirectoryName
            sFileName = fInfo.Name
        End If

        ' Everything from here on runs the Finally block, so early returns also end the busy state
        ' and restore the cursor.
        Try
            Select Case ImportType
                Case eImportTypes.eImportTypeReferenceListUpdate
                    ' On SQLite, SQL Server and PostgreSQL a reference list update needs no import
                    ' right; on any other DBMS it does.
                    Select Case _App.Database.DBMS
                        Case eDBMS.SQLite, eDBMS.SQLServer, eDBMS.PostgreSQL
                        Case Else
                            If Not _App.User.HasRights(eUserRights.eRightDatenImportieren) Then
                                ZeigeMeldung("Keine Berechtigung", "Sie besitzen keine Berechtigung, Referenzlisten zu importieren.")
                                Return False
                            End If
                    End Select


                ' Table imports skip every permission and size check.
                Case eImportTypes.eImportTableToMultiBaseCS

                Case Else

                    ' The checks run in this order: size limit, editable file database, import
                    ' right. The first one that fails shows its message and ends the call with
                    ' False.
                    If _App.Version.IsLimitReached Then
                        ZeigeMeldung("Maximale Datenbankgröße erreicht", "Ihre Datenbank hat die maximal zulässige Datenbankgröße erreicht." & vbNewLine & vbNewLine & "Sie können keine weiteren Daten in diese Datenbank importieren.")
                        Return False
                    End If

                    If Not _App.CanEditFileDataBase Then
                        ZeigeMeldung("Import nicht möglich", "Dateibasierte Datenbanken können nicht bearbeitet werden." & vbNewLine & vbNewLine & "Bitte nutzen Sie für den Import eine SQL Server-, PostgreSQL- oder Oracle-Datenbank.")
                        Return False
                    End If

                    If Not _App.User.HasRights(eUserRights.eRightDatenImportieren) Then
                        ZeigeMeldung("Keine Berechtigung", "Sie besitzen keine Berechtigung, Daten zu importieren.")
                        Return False
                    End If
            End Select

            ' Each call creates a fresh import object with these defaults; the Select below then
            ' overrides them per type. UseTransaction is not set here, so it keeps the value
            ' clsImport starts with unless a case sets it to False.
            _Import = New NORNERIO.MultiBaseCS.Interfaces.clsImport
            With _Import
                .Eigentuemer = Me
                .Application = _App
                .Type = ImportType
                .ShowImportErrors = True
                .ShowImportStat = True
                .ShowImportResultMsgBox = bShowImportResultMsgBox
                .FailOnError = True

            End With

            ' Types not named in any case keep the defaults set just above.
            Select Case _Import.Type
                Case eImportTypes.eImportTypeFadaTNL, eImportTypes.eImportTypeFFHMonitoringBB, eImportTypes.eImportTypeFediOBSBB,
                     eImportTypes.eImportTypeFFHMonitoringNI, eImportTypes.eImportTypeFFHMonitoringST, eImportTypes.eImportTypeFFHMonitoringBW

                    _Import.FailOnError = True
                    _Import.ShowImportErrors = True

                ' Reference list updates and table imports run without a transaction, without
                ' statistics and without error display, and continue past errors.
                Case eImportTypes.eImportTypeReferenceListUpdate, eImportTypes.eImportTableToMultiBaseCS
                    _Import.FailOnError = False
                    _Import.UseTransaction = False
                    _Import.ShowImportStat = False
                    _Import.ShowImportErrors = False

                Case eImportTypes.eImportTypeFaunaMV_RL, eImportTypes.eImportTypeFaunaBB_RL, eImportTypes.eImportTypeInsectis,
                     eImportTypes.eImportTypeARTeFACTBW, eImportTypes.eImportTypeARTeFACTNI, eImportTypes.eImportTypeARTeFACT_ARTeFACT_2018,
                     eImportTypes.eImportTypeMessdaten, eImportTypes.eImportTypeGeoDB,
                     eImportTypes.eImportTypeFFHMonitoringBY, eImportTypes.eImportTypeFaunaBB_EfE

                    _Import.FailOnError = True
                    _Import.ShowImportErrors = True
                    _Import.ShowImportStat = True

                Case eImportTypes.eImportTypeFloraMV, eImportTypes.eImportTypePAST, eImportTypes.eImportTypeArtenlisteSB,
                     eImportTypes.eImportTypeXLData
                    _Import.FailOnError = False
                    _Import.ShowImportErrors = True
                    _Import.ShowImportStat = True

                ' For single and MBDB database imports the storage is not imported as a dataset.
                Case eImportTypes.eImportTypeMultiBaseCS, eImportTypes.eImportTypeFediOBSBB_MBDB
                    _Import.Properties_Import_MBCS_MultiBaseCS.ImportStorageAsDataset = False

                Case eImportTypes.eImportTypeMultiBaseCS_list
                    _Import.UseTransaction = False
                Case eImportTypes.eImportTypeFauna_BBodo, eImportTypes.eImportTypeFauna_BW_1
                    _Import.FailOnError = False
                    _Import.UseTransaction = False

            End Select


            ' The start check is made only for transactional imports. Types that set
            ' UseTransaction to False above bypass it.
            If _Import.UseTransaction Then
                If Not _App.Import_CanStart Then
                    ZeigeMeldung("Import kann nicht gestartet werden", "Auf Ihrer Datenbank kann derzeit kein Import gestartet werden." & vbNewLine & vbNewLine &
                                                                       "Bitte prüfen Sie, ob weitere Benutzer an der Datenbank angemeldet sind oder bereits ein anderer Import läuft.")
                    Return False
                End If
            End If

            ' The splash screen is hidden before any file dialog can be shown.
            SplashSetVisible(False)

            Select Case ImportType
                Case eImportTypes.eImportTypeReferenceListUpdate
                    ' The dialog appears only when FileName does not name an existing file; an
                    ' existing one skips straight to the import.
                    If Not IO.File.Exists(FileName) Then
                        If (dlgOpen Is Nothing) Then
                            dlgOpen = New OpenFileDialog()
                        End If
                        With dlgOpen
                            ' The start folder comes from the local reference file's location, not
                            ' from regKey.
                            .InitialDirectory = IO.Path.GetDirectoryName(Application.System.LocalRefXFileName)
                            .Filter = "MultiBaseCS Referenzlistenupdates (*.mbrefx)|*.mbrefx"
                            .FilterIndex = 1
                            .Title = "MultiBaseCS-Referenzlistenupdate importieren"
                            .CheckPathExists = True
                            .CheckFileExists = True
                            .RestoreDirectory = False
                            .Multiselect = False

                            If .ShowDialog(Me) <> DialogResult.OK Then
                                Return False
                            End If
                            ' The full file name is saved; the folder is extracted from it again
                            ' on the next call.
                            _App.NetObjects.Registry.Save34uFormSetting(_App.Version.AppTitle, cRegistryName, "FileDialogImport_" & CInt(ImportType), .FileName)

                            FileName = .FileName
                        End With
                    End If

                    ' This path starts the import at once and returns its result. It bypasses the
                    ' preparation, extension check, ShowAssistent and module refresh further down.
                    If System.IO.File.Exists(FileName) Then
                        UseWaitCursor = True
                        Cursor = Cursors.WaitCursor
                        _Import.FileName = FileName
                        Return CBool(_Import.StartImport())
                    End If
                ' Several database files may be chosen; all of them go to FileNames.
                Case eImportTypes.eImportTypeMultiBaseCS_list
                    If (dlgOpen Is Nothing) Then
                        dlgOpen = New OpenFileDialog()
                    End If
                    With dlgOpen
                        .InitialDirectory = regKey
                        .Filter = cImportFilterMBCS
                        .FilterIndex = 1
                        .Title = "MultiBaseCS-Datenbanken importieren"
                        .CheckPathExists = True
                        .CheckFileExists = True
                        .RestoreDirectory = False
                        .Multiselect = True

                        If .ShowDialog(Me) <> DialogResult.OK Then
                            Return False
                        End If
                        ' With multiple selection, FileName is the first selected file, so only
                        ' that file's folder is remembered.
                        _App.NetObjects.Registry.Save34uFormSetting(_App.Version.AppTitle, cRegistryName, "FileDialogImport_" & CInt(ImportType), .FileName)

                        _Import.FileNames = .FileNames
                    End With
                Case eImportTypes.eImportTypeMultiBaseCS
                    ' A passed file name skips the dialog, and the registry entry is not updated.
                    If FileName <> "" Then
                        _Import.FileName = FileName
                    Else
                        If (dlgOpen Is Nothing) Then
                            dlgOpen = New OpenFileDialog()
                        End If
                        With dlgOpen
                            .InitialDirectory = regKey
                            .Filter = cImportFilterMBCS
                            .FilterIndex = 1
                            .Title = "MultiBaseCS-Datenbank importieren"
                            .CheckPathExists = True
                            .CheckFileExists = True
                            .RestoreDirectory = False
                            .Multiselect = False

                            If .ShowDialog(Me) <> DialogResult.OK Then
                                Return False
                            End If
                            _App.NetObjects.Registry.Save34uFormSetting(_App.Version.AppTitle, cRegistryName, "FileDialogImport_" & CInt(ImportType), .FileName)

                            _Import.FileName = .FileName
                        End With
                    End If
                Case eImportTypes.eImportTypeFediOBSBB
                    If (dlgOpen Is Nothing) Then
                        dlgOpen = New OpenFileDialog()
                    End If
                    With dlgOpen
                        .InitialDirectory = regKey
                        .Filter = "Microsoft Excel-Dateien (*.xlsx)|*.xlsx"
                        .FilterIndex = 1
                        .Title = "Microsoft Excel-Datei importieren"
                        .CheckPathExists = True
                        .CheckFileExists = True
                        .RestoreDirectory = False
                        .DefaultExt = "xlsx"
                        .Multiselect = False

                        If .ShowDialog(Me) <> DialogResult.OK Then
                            Return False
                        End If
                        _App.NetObjects.Registry.Save34uFormSetting(_App.Version.AppTitle, cRegistryName, "FileDialogImport_" & CInt(ImportType), .FileName)

                        _Import.FileName = .FileName
                    End With
                ' Image and document files are imported; both extensions in the filter are
                ' accepted.
                Case eImportTypes.eImportTypeDatei_MultiBaseCS
                    If (dlgOpen Is Nothing) Then
                        dlgOpen = New OpenFileDialog()
                    End If
                    With dlgOpen
                        .InitialDirectory = regKey
                        .Filter = "MultiBaseCS Bilder und Dokumente-Dateien (*.mbfilesx;*.mbfiles)|*.mbfilesx;*.mbfiles"
                        .FilterIndex = 1
                        .Title = "MultiBaseCS Bilder & Dokumente-Datei importieren"
                        .CheckPathExists = True
                        .CheckFileExists = True
                        .RestoreDirectory = False
                        .DefaultExt = "mbfiles"
                        .Multiselect = False

                        If .ShowDialog(Me) <> DialogResult.OK Then
                            Return False
                        End If
                        _App.NetObjects.Registry.Save34uFormSetting(_App.Version.AppTitle, cRegistryName, "FileDialogImport_" & CInt(ImportType), .FileName)

                        _Import.FileName = .FileName
                    End With
                Case eImportTypes.eImportTypeInsectis
                    ' Tag is cast to the Insectis subtype without a dialog. A Tag of Nothing
                    ' converts to the enum's zero value.
                    _Import.Properties_Import_Insectis.Type = CType(Tag, eTypeInsectis)
                Case eImportTypes.eImportTableToMultiBaseCS
                    ' Tag selects the table type in the same way; no file is chosen here.
                    _Import.Properties_Import_Table.Table_Type = CType(Tag, eInterfaceTableType)
                Case eImportTypes.eImportTypeFFHMonitoringBW
                    If (dlgOpen Is Nothing) Then
                        dlgOpen = New OpenFileDialog()
                    End If
                    With dlgOpen
                        .InitialDirectory = regKey
                        .Filter = "Microsoft Access-Datenbanken (*.mdb, *.accdb)|*.mdb;*.accdb"
                        .FilterIndex = 1
                        .Title = "FFH-Monitoring Bewertungen importieren"
                        .CheckPathExists = True
                        .CheckFileExists = True
                        .RestoreDirectory = False
                        .Multiselect = False

                        If .ShowDialog(Me) <> DialogResult.OK Then
                            Return False
                        End If
                        _App.NetObjects.Registry.Save34uFormSetting(_App.Version.AppTitle, cRegistryName, "FileDialogImport_" & CInt(ImportType), .FileName)

                        _Import.FileName = .FileName

                    End With
                ' Several XML files may be selected; as above, only the first one's folder is
                ' stored.
                Case eImportTypes.eImportTypeFFHMonitoringBY
                    If (dlgOpen Is Nothing) Then
                        dlgOpen = New OpenFileDialog()
                    End If
                    With dlgOpen
                        .InitialDirectory = regKey
                        .Filter = "Extensible Markup Language-Dateien (*.xml)|*.xml"
                        .FilterIndex = 1
                        .Title = "FFH-Monitoring Daten importieren"
                        .CheckPathExists = True
                        .CheckFileExists = True
                        .RestoreDirectory = False
                        .DefaultExt = "xml"
                        .Multiselect = True

                        If .ShowDialog(Me) <> DialogResult.OK Then
                            Return False
                        End If

                        _App.NetObjects.Registry.Save34uFormSetting(_App.Version.AppTitle, cRegistryName, "FileDialogImport_" & CInt(ImportType), .FileName)

                        _Import.FileNames = .FileNames

                    End With
                Case eImportTypes.eImportTypeFloraMV
                    If (dlgOpen Is Nothing) Then
                        dlgOpen = New OpenFileDialog()
                    End If
                    With dlgOpen
                        .InitialDirectory = regKey
                        .Filter = "Extensible Markup Language-Dateien (*.xml)|*.xml"
                        .FilterIndex = 1
                        .Title = "FloraMV Daten importieren"
                        .CheckPathExists = True
                        .CheckFileExists = True
                        .RestoreDirectory = False
                        .DefaultExt = "xml"
                        .Multiselect = False

                        If .ShowDialog(Me) <> DialogResult.OK Then
                            Return False
                        End If
                        _App.NetObjects.Registry.Save34uFormSetting(_App.Version.AppTitle, cRegistryName, "FileDialogImport_" & CInt(ImportType), .FileName)

                        _Import.FileName = .FileName

                    End With
                ' FlorWin has no case in the settings Select above, so it runs with the default
                ' settings.
                Case eImportTypes.eImportTypeFlorWin
                    If (dlgOpen Is Nothing) Then
                        dlgOpen = New OpenFileDialog()
                    End If
                    With dlgOpen
                        .InitialDirectory = regKey
                        .Filter = "Extensible Markup Language-Dateien (*.xml)|*.xml"
                        .FilterIndex = 1
                        .Title = "FlorWin Daten importieren"
                        .CheckPathExists = True
                        .CheckFileExists = True
                        .RestoreDirectory = False
                        .DefaultExt = "xml"
                        .Multiselect = False

                        If .ShowDialog(Me) <> DialogResult.OK Then
                            Return False
                        End If

                        _App.NetObjects.Registry.Save34uFormSetting(_App.Version.AppTitle, cRegistryName, "FileDialogImport_" & CInt(ImportType), .FileName)

                        _Import.FileName = .FileName

                    End With

            End Select

            ' Chosen database files are passed through clsMbceUmwandlung.BereiteImportVor. A
            ' Nothing result aborts with False; otherwise the returned paths replace the chosen
            ' ones.
            Select Case ImportType
                Case eImportTypes.eImportTypeMultiBaseCS
                    ' The single file is wrapped in a one-element array, and the first returned
                    ' path becomes the import file.
                    Dim strPath As String() = clsMbceUmwandlung.BereiteImportVor(Me, _App.Version.AppTitle, New String() {_Import.FileName})

                    If strPath Is Nothing Then
                        Return False
                    End If
                    _Import.FileName = strPath(0)

                Case eImportTypes.eImportTypeMultiBaseCS_list
                    ' When no files were set, preparation is skipped for the list type.
                    If _Import.FileNames IsNot Nothing Then
                        Dim strPath As String() = clsMbceUmwandlung.BereiteImportVor(Me, _App.Version.AppTitle, _Import.FileNames)

                        If strPath Is Nothing Then
                            Return False
                        End If
                        _Import.FileNames = strPath
                    End If
            End Select

            ' Stays eImportNone unless StartImport below assigns a result.
            Dim lngImportResult As eImportResult = eImportResult.eImportNone

            Select Case ImportType
                Case eImportTypes.eImportTypeMultiBaseCS, eImportTypes.eImportTypeMBCS
                    ' The extension decides the final type. "C:\Db\Link.UDL" gives ".udl" and
                    ' switches to eImportTypeMBCS; any other extension, such as ".mbdb", gives
                    ' eImportTypeMultiBaseCS.
                    Dim sExt As String = IO.Path.GetExtension(_Import.FileName).Trim.ToLower()

                    Select Case sExt
                        Case ".udl"
                            _Import.Type = eImportTypes.eImportTypeMBCS
                        Case Else
                            _Import.Type = eImportTypes.eImportTypeMultiBaseCS
                    End Select
            End Select

            ' When ShowAssistent returns False, the method reports True without calling
            ' StartImport.
            If Not _Import.ShowAssistent Then
                Return True
            End If

            ' The import runs here; its result selects one of the three branches below.
            lngImportResult = _Import.StartImport

            Select Case lngImportResult
                Case eImportResult.eImportSucceed

                    ' Each module field is refreshed only if it has been created; unopened modules
                    ' are Nothing.
                    If _Importe IsNot Nothing Then
                        _Importe.RefreshData(True)
                    End If
                    If _OrteUndGebiete IsNot Nothing Then
                        _OrteUndGebiete.RefreshData()
                    End If

                    ' Counts tblDaten rows with Flag_LastImport=1, using the current connection
                    ' and transaction. The query module is selected only when at least one such
                    ' row exists.
                    If _App.NetObjects.Access.DCount(_App.Database.OLEDBConnection, "*", "tblDaten", "Flag_LastImport=1", _App.Database.CommandTimeOut, _App.Database.OLEDBTransaction) > 0 Then
                        Select_Modul(UserControls.ShortcutBar.eModule.Abfragegenerator)

                        ' The filter is applied only if the module switch actually took effect.
                        If NavBarControlEx.SelectedPage = UserControls.ShortcutBar.eModule.Abfragegenerator Then
                            ' The list module may not be open yet (an import from the start page): it is initialised first.
                            If Not Init_Modul(UserControls.ShortcutBar.eModule.Datensaetze_Kategorien, True) Then Return True
                            ' Sets the list to the import filter mode; the three empty strings
                            ' leave the other filter values blank.
                            _Liste.SetFilter(clsBeobachtungenList.eFilterModus.eFilterModusImport, "", "", "")
                        End If
                    End If
                    Return True
                Case eImportResult.eImportFailed
                    ' A cancelled import returns False without an error dialog.
                    If Not _Import.IsCanceled Then
                        If _Import.ImportErrors.Count > 0 Then
                            If errMsg = "" Then
                                ' Only the message of the last recorded import error is shown;
                                ' earlier entries are not included.
                                errMsg = _Import.ImportErrors.Item(_Import.ImportErrors.Count - 1).ErrorMsg
                            Else
                                errMsg = errMsg & vbNewLine & vbNewLine & _Import.ImportErrors.Item(_Import.ImportErrors.Count - 1).ErrorMsg
                            End If
                        End If
                        ' The dialog is shown even when ImportErrors is empty, in which case the
                        ' detail text stays blank.
                        _App.ShowTaskDialog(Me, _App.Version.AppTypeTextWithVersion, "Beim Import der MultiBaseCS-Datenbank ist ein Fehler aufgetreten.", , errMsg)
                    End If
                    Return False
                Case Else
                    Return False
            End Select
        Catch ex As Exception
            ' Any exception from the checks, dialogs, preparation or import is shown as a message
            ' and turns into False.
            ShowErrorMessage(ex)
            Return False
        Finally
            ' The field is cleared so no import object outlives the call.
            If _Import IsNot Nothing Then
                _Import = Nothing
            End If
            If dlgOpen IsNot Nothing Then
                dlgOpen.Dispose()
            End If
            ' BusyEnd("Import") runs on every exit from the Try block, including the early
            ' permission returns.
            _App.BusyEnd("Import")
            ' The cursor is reset on every exit, even on paths that never set the wait cursor.
            UseWaitCursor = False
            Cursor = Cursors.Default
        End Try
    End Function

    Private Sub Ext_FFHBW_GetIDKBSLRT()
        Dim strSQL As String = ""
        Dim sFit As String = ""
    End Sub
End Class
