' Adds to the main ribbon form the actions behind its data-check, chart, map, maintenance,
' database-setup and export commands. Most methods follow one pattern: a guard on rights or state,
' then a modal assistant or dialog, and the action only after it returns OK. The data check hands
' its result tables to the shared _Auswertungen view and switches to the analysis module. The
' chart-series helpers share _ChartSerie and the series combo with the analysis view, and the
' Textbaustein export writes database rows to an XML file.
Imports System.IO
Imports System.Xml
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Controls.DevEx
Imports NORNERIO.Standard.WebTile.Provider
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.Interfaces
Imports NORNERIO.MultiBaseCS.UserControls
Imports DevExpress.Utils.Taskbar.Core
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Repository
Imports MultiBaseCS.DevEx
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.Samples

Partial Public Class frmRibbon
  Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Member"

#End Region

#Region "private Methods"

  ' Datencheck (intern und extern)
  Private Sub DoCheckData(ByVal IsCheckInternDataBase As Boolean)

    Dim objCheckData As clsCheck_MBCS = Nothing
    Dim strTitle As String = ""

    ' The analysis module is initialised before the assistant opens, so a failed initialisation
    ' cancels the check before anything is shown.
    If Not Init_Modul(ShortcutBar.eModule.Auswertungen, True) Then Exit Sub

    objCheckData = New clsCheck_MBCS(_App)
    objCheckData.IsCheckInternDataBase = IsCheckInternDataBase
    ' Cancelling the assistant ends the check here, and no earlier results in _Auswertungen are
    ' touched.
    If Not objCheckData.ShowAssistent() Then Exit Sub

    If IsCheckInternDataBase Then

      ' The two list-based modes need the records module initialised so that _Liste holds the
      ' current filter or selection. The whole-database mode reads nothing from _Liste, so it
      ' skips that step. A mode not handled here leaves strTitle empty.
      Select Case objCheckData.DatasourceModus_Intern

        Case eDataSourceMode.Liste_Alle_Eintraege
          If Not Init_Modul(ShortcutBar.eModule.Datensaetze_Kategorien, True) Then Exit Sub
          objCheckData.Datasource_DataSourceMode = eDataSourceMode.Liste_Alle_Eintraege
          objCheckData.QueryString = _Liste.WhereClause
          objCheckData.IDs_Daten = _App.NetObjects.Functions.BeobachtungDataToIDList(_App, _Liste.FilterItems)
          strTitle = "Beobachtungen prüfen: Aktueller Filter"

        Case eDataSourceMode.Datenbank
          objCheckData.Datasource_DataSourceMode = eDataSourceMode.Datenbank
          objCheckData.QueryString = "Gesamte Datenbank"
          strTitle = "Beobachtungen prüfen: Gesamte Datenbank"

        Case eDataSourceMode.ausgewaehlteBeobachtungen
          If Not Init_Modul(ShortcutBar.eModule.Datensaetze_Kategorien, True) Then Exit Sub
          objCheckData.Datasource_DataSourceMode = eDataSourceMode.ausgewaehlteBeobachtungen
          objCheckData.QueryString = "Ausgewählte Elemente"
          objCheckData.IDs_Daten = _App.NetObjects.Functions.BeobachtungDataToIDList(_App, _Liste.SelectedListItems)
          strTitle = "Beobachtungen prüfen: Ausgewählte Beobachtungen"

      End Select

    Else ' extern

      ' For external checks the title names the file if there is one, otherwise the online storage
      ' ID, otherwise a generic text.
      If objCheckData.FileName.Trim <> "" Then
        strTitle = "Datenbank prüfen: Dateiname: " & IO.Path.GetFileName(objCheckData.FileName)
      ElseIf objCheckData.MBCSStorage_ID_Storage.Trim <> "" Then
        strTitle = "Datenbank prüfen: MultiBaseCS Onlinespeicher: " & objCheckData.MBCSStorage_ID_Storage
      Else
        strTitle = "Datenbank prüfen"
      End If

    End If

    ' Only a successful check replaces the error tables and check data held by _Auswertungen.
    If Not objCheckData.Do_CheckData Then Exit Sub

    _Auswertungen.ErrorsTable = objCheckData.ErrorsTable
    _Auswertungen.ErrorsTableJoined = objCheckData.ErrorsTableJoined
    _Auswertungen.CheckData = objCheckData.CheckData
    If IsCheckInternDataBase Then
      _Auswertungen.DoShowTable(eAnalysisType.Internal_CheckData, strTitle)
    Else
      _Auswertungen.DoShowTable(eAnalysisType.External_CheckData, strTitle)
    End If
    ' The module is selected with ": title" as a suffix only when the analysis set a title. The
    ' header below always appends ": ", even when the title is empty.
    If _Auswertungen.Title.Trim <> "" Then
      Select_Modul(ShortcutBar.eModule.Auswertungen,, ": " & _Auswertungen.Title.Trim)
    Else
      Select_Modul(ShortcutBar.eModule.Auswertungen)
    End If
    Me.HeaderText = NavBarControlEx.Get_ModulName(ShortcutBar.eModule.Auswertungen) & ": " & _Auswertungen.Title.Trim

  End Sub

  ' Lade ComboBox mit Datenreihen aus Auswertung in TabChart
  Private Sub SetChartSeries()

    Dim xi As Integer
    Dim xt As Integer
    Dim objRepositoryItemComboBox As RepositoryItemComboBox
    Dim blnNoIsBusy As Boolean = False

    ' A missing ribbon or series combo, or a combo whose editor is not a RepositoryItemComboBox,
    ' leaves the series list and _ChartSerie unchanged.
    If _MainRibbon Is Nothing OrElse _MainRibbon.Auswertung_ChartSeriesCombo Is Nothing Then Exit Sub

    objRepositoryItemComboBox = TryCast(_MainRibbon.Auswertung_ChartSeriesCombo.Edit, RepositoryItemComboBox)
    If objRepositoryItemComboBox Is Nothing Then Exit Sub

    objRepositoryItemComboBox.Items.Clear()

    If _Auswertungen IsNot Nothing Then

      ' Labels are 1-based and _ChartSerie is 0-based. With 3 series the items are "Datenreihe 1"
      ' to "Datenreihe 3", the last is selected, and _ChartSerie becomes 2. If CountSeries is 0
      ' the list stays empty and _ChartSerie keeps its old value.
      xt = _Auswertungen.CountSeries

      For xi = 1 To xt
        objRepositoryItemComboBox.Items.Add("Datenreihe " & xi)
      Next xi

      If objRepositoryItemComboBox.Items.Count > 0 Then
        ' _NoIsBusyInfo is held True only while EditValue is set from code, and is reset right
        ' after.
        _NoIsBusyInfo = True
        _MainRibbon.Auswertung_ChartSeriesCombo.EditValue = objRepositoryItemComboBox.Items(objRepositoryItemComboBox.Items.Count - 1)
        _ChartSerie = objRepositoryItemComboBox.Items.Count - 1
        _NoIsBusyInfo = False
      End If

    Else

      ' With no analysis present, one default entry is offered and selected, and it maps to series
      ' index 0.
      objRepositoryItemComboBox.Items.Add("Datenreihe 1")
      _NoIsBusyInfo = True
      _MainRibbon.Auswertung_ChartSeriesCombo.EditValue = "Datenreihe 1"
      _ChartSerie = 0
      _NoIsBusyInfo = False

    End If

  End Sub

  ' Datenreihe für Chart wechseln
  Private Sub ChangeChartSerie()

    Dim objRepositoryItemComboBox As RepositoryItemComboBox
    Dim intIndex As Integer

    If _Auswertungen Is Nothing Then Exit Sub
    If _MainRibbon Is Nothing OrElse _MainRibbon.Auswertung_ChartSeriesCombo Is Nothing Then Exit Sub

    objRepositoryItemComboBox = TryCast(_MainRibbon.Auswertung_ChartSeriesCombo.Edit, RepositoryItemComboBox)
    If objRepositoryItemComboBox IsNot Nothing Then
      ' The combo's text value is mapped back to its position in the item list. If the value is
      ' not found, IndexOf gives -1 and the previous _ChartSerie is kept.
      intIndex = objRepositoryItemComboBox.Items.IndexOf(_MainRibbon.Auswertung_ChartSeriesCombo.EditValue)
      If Not intIndex < 0 Then _ChartSerie = intIndex
    End If

    ' RefreshButtons runs even when the index could not be read, so the ribbon always reflects the
    ' current state.
    _App?.AddApplicationLog(cRegistryName, "ChangeChartSerie", "Do: RefreshButtons", "")
    RefreshButtons()

  End Sub

  Private Sub DatenSammeln()
    DatenPruefen()
  End Sub

  Private Sub DatenPruefen()
    DatenSpeichern()
  End Sub

  Private Sub DatenSpeichern()
    Dim intWert As Integer = 5
    intWert = CInt(intWert / 0)
  End Sub

  ' Progress ist aktiv
  Private Function CheckProgress() As Boolean

    ' A running task counts as either an open progress bar or a pending task in ProgressService.
    ' While the notice is shown the taskbar button is set to Paused, then back to Normal. True
    ' tells the caller that something is still running.
    If _ProgressBar IsNot Nothing OrElse ProgressService.HasTasks Then
      clsTaskleiste.Zustand(_App.System.MainWindow, TaskbarButtonProgressMode.Paused)
      ZeigeMeldung("Ein Vorgang läuft noch", cMsgProgressHinweis, TaskDialogIcon.Information)
      clsTaskleiste.Zustand(_App.System.MainWindow, TaskbarButtonProgressMode.Normal)
      Return True
    Else
      Return False
    End If

  End Function

  Private Sub AddWebTileServer_DevEx(ByVal sender As Object, ByVal e As ItemClickEventArgs)

    If _WebTileKarte Is Nothing OrElse e.Item Is Nothing Then Exit Sub
    ' The provider to switch to travels in the clicked item's Tag. Items whose Tag is not a
    ' WebTileProvider are ignored.
    If Not TypeOf e.Item.Tag Is WebTileProvider Then Exit Sub

    _WebTileKarte.SetMapProvider(CType(e.Item.Tag, WebTileProvider))

  End Sub

  ' Kartenauswahl DevEx / Ereignis Popup
  Private Sub WebTileKarte_Kartenauswahl_Popup(sender As Object, e As EventArgs)

    If _WebTileKarte Is Nothing OrElse
       _WebTileKarte.MapProvider Is Nothing Then Exit Sub

    ' The active provider's Kennung is passed as a string so the ribbon can update the check marks
    ' of its map-provider entries to match it.
    _MainRibbon.UpdateWebTileKartenChecks(_WebTileKarte.MapProvider.Kennung.ToString)

  End Sub

  Private Sub ApplyApplicationConfig()

    ' The form is created outside the Try, and the Finally disposes it on every path out,
    ' including each Exit Sub.
    Dim oFrm As frmInputItem = New frmInputItem

    Dim objDS As DataSet
    Dim intIDConfig As Integer

    Try
      objDS = _App.ApplicationConfigItems

      With oFrm
        .Title = _App.Version.AppTitle
        .HeaderText = "Anwendungskonfiguration laden"
        .Caption = "Bitte wählen Sie eine Anwendungskonfiguration aus."
        .IsDropDownList = True
        .ClearItems()
        ' Tag 0 stands for "no selection". It is added first and preselected, so confirming
        ' without choosing applies nothing. Rows with a null ID_Config also get tag 0 through NZ.
        .AddItem("- keine Auswahl -", 0)
        For Each dr As DataRow In objDS.Tables(0).Rows
          .AddItem(CStr(NZ(dr!Bezeichnung, "")), NZ(dr!ID_Config, 0))
        Next
        .SelectedTag = 0
      End With

      If Not oFrm.ShowDialog(Me) = DialogResult.OK Then
        Exit Sub
      End If

      ' A cancelled dialog, a non-numeric tag or tag 0 all end without applying a configuration.
      If Not IsNumber(oFrm.SelectedTag) Then
        Exit Sub
      End If

      intIDConfig = CInt(oFrm.SelectedTag)
      If intIDConfig = 0 Then
        Exit Sub
      End If

      _App.ApplyApplicationConfig(intIDConfig)

    Finally
      If oFrm IsNot Nothing Then oFrm.Dispose()
    End Try

  End Sub

  ' Datenpflege(n)
  Private Sub DoDienstprogramme()

    Dim blnReturn As Boolean = False
    Dim objDataMaintenance As clsDataMaintenance = Nothing

    Using frmDataMaintenance = New NORNERIO.MultiBaseCS.Assistents.DevEx.frmDatenpflege(_App)

      If Not frmDataMaintenance.ShowDialog(Me) = DialogResult.OK Then
        Exit Sub
      End If

      ' Every Exclude flag is cleared and the work-item list emptied, then only the items ticked
      ' in the dialog are enabled. IsDoAllWorkItems = False makes DoWork run just those.
      objDataMaintenance = New clsDataMaintenance(_App)
      With objDataMaintenance
        .Eigentuemer = Me
        .Exclude_BatBase = False
        .Exclude_BatBase_Korrekturinformationen = False
        .Exclude_BirdBase = False
        .Exclude_BirdBase_Druckstatus = False
        .Exclude_BirdBase_Korrekturinformationen = False
        .Exclude_RefreshIndizes = False
        .Exclude_ReduceTransactionProtokoll = False
        .ClearWorkItems()
        ' The maintenance run happens inside the Using block, because WorkItems is read from the
        ' dialog before it is disposed.
        For Each WorkItem In frmDataMaintenance.WorkItems
          .SetWorkItemEnabled(WorkItem, True)
        Next
        .IsShowProgress = True
        .IsDoAllWorkItems = False
        blnReturn = .DoWork()
      End With

    End Using

    ' objDataMaintenance is still Nothing when the dialog was cancelled, so only a run that
    ' actually started is disposed here.
    If objDataMaintenance Is Nothing Then Exit Sub

    objDataMaintenance.Dispose()

  End Sub

  ' Artensuche Referenz
  Private Sub ArtensucheReferenz(Optional ByVal nKategorie As eKategorie = eKategorie.Alle)

    ' The chosen category is stored first. RefreshButtons can then show it, and it is kept even if
    ' no reference view exists.
    Select Case nKategorie
      Case eKategorie.Alle
        _KategorieArtensucheReferenzPflege = eKategorie.Alle
      Case Else
        _KategorieArtensucheReferenzPflege = nKategorie
    End Select

    RefreshButtons()

    ' DoEvents processes pending window messages so the refreshed ribbon is drawn before the
    ' search starts.
    System.Windows.Forms.Application.DoEvents()

    If _Referenzpflege Is Nothing Then Exit Sub

    _Referenzpflege.SearchArt(_KategorieArtensucheReferenzPflege)

  End Sub

  ' Taxa anlegen
  Private Sub CreateMissingSpecies()

    Using Assi As frmCreateMissingSpecies = New frmCreateMissingSpecies()
      Assi.Application = _App
      ' The assistant does all the work itself. Its dialog result only decides whether the method
      ' ends early, and nothing follows either way.
      If Assi.ShowDialog(Me) <> DialogResult.OK Then
        Exit Sub
      End If
    End Using

  End Sub

  ' Neue Serverdatenbank initialisieren
  Private Sub DoInitDataBase()

    ' UserGroup is compared by its enum order, so any group ranked below DatabaseAdmin is refused
    ' before the assistant opens.
    If _App.User.UserGroup < eUserGroup.DatabaseAdmin Then
      ZeigeMeldung("Keine Berechtigung", "Sie besitzen keine Rechte zum Initialisieren von Server-Datenbanken.", TaskDialogIcon.Warning)
      Exit Sub
    End If

    Using frmInitDB = New NORNERIO.MultiBaseCS.Assistents.DevEx.frmAssiInitDataBase(_App)
      If Not frmInitDB.ShowDialog(Me) = DialogResult.OK Then
        Exit Sub
      End If
    End Using

  End Sub

  ' Datenbank anlegen
  Private Sub DoCreateDataBase(ByVal DataBaseType As eCreateDataBaseType)

    Dim ServiceController As ServiceProcess.ServiceController
    Dim svc As Server = Nothing
    Dim blnMsSqlServer = False

    ' Only the SQL Server variant needs DatabaseAdmin rights. The LocalDB variant has no rights
    ' check.
    Select Case DataBaseType
      Case eCreateDataBaseType.MSSQLServerDB
        If _App.User.UserGroup < eUserGroup.DatabaseAdmin Then
          ZeigeMeldung("Keine Berechtigung", "Sie besitzen keine Rechte zum Anlegen von neuen SQL Server-Datenbanken.", TaskDialogIcon.Warning)
          Exit Sub
        End If
    End Select

    Select Case DataBaseType

      Case eCreateDataBaseType.MSSQLServerDB

        ' The service display name is compared trimmed and case-insensitively. Finding the service
        ' alone is not enough, the connection below must work too.
        ' The service list is read inside the Try: where there are no Windows services (Mono) it
        ' throws, and that counts as no instance as well.
        Try
        ' blnMsSqlServer is set True only by a matching service name. The state check below can
        ' only clear it.
        For Each ServiceController In ServiceProcess.ServiceController.GetServices()
          If ServiceController.DisplayName.Trim.ToUpper <> "SQL Server (MultiBaseCS)".Trim.ToUpper Then Continue For
          blnMsSqlServer = True
          Exit For
        Next
          ' The instance is addressed as "<machine name>\MultiBaseCS" and reached with SQL Server
          ' authentication using the sa login.
          svc = New Server(System.Environment.MachineName & "\MultiBaseCS")
          With svc.ConnectionContext
            .LoginSecure = False
            .Login = "sa"
            .Password = "<SA_PASSWORD>"
          End With
          If svc.State <> SqlSmoState.Existing Then
            blnMsSqlServer = False
          End If
        Catch ex As Exception
          blnMsSqlServer = False
        End Try
        If Not blnMsSqlServer Then
          ZeigeMeldung("Keine lokale SQL Server-Instanz gefunden",
                       "Neue MultiBaseCS Datenbanken können nur auf einer lokalen SQL Server-Instanz mit dem Namen »MultiBaseCS« angelegt werden.",
                       TaskDialogIcon.Warning)
          Exit Sub
        End If

        ' A local instance is not enough: the current connection must also be a SQL Server
        ' database, otherwise creation is refused.
        Select Case _App.Database.DBMS
          Case Enums.eDBMS.SQLServer
          Case Else
            ZeigeMeldung("Datenbank kann nicht angelegt werden",
                         "Um neue MultiBaseCS Datenbanken anlegen zu können, müssen Sie mit einer bereits vorhandenen SQL Server-Datenbank auf dem lokalen SQL Server verbunden sein.",
                         TaskDialogIcon.Warning)
            Exit Sub
        End Select

      Case eCreateDataBaseType.LocalDB

        ' LocalDB is assumed present, and the flag is cleared when the MSSQLLocalDB server object
        ' is not in the Existing state or throws.
        blnMsSqlServer = True
        Try
          svc = New Server("(LocalDB)\MSSQLLocalDB")
          With svc.ConnectionContext
            .LoginSecure = False
          End With
          If svc.State <> SqlSmoState.Existing Then
            blnMsSqlServer = False
          End If
        Catch ex As Exception
          blnMsSqlServer = False
        End Try
        If Not blnMsSqlServer Then
          ZeigeMeldung("SQL Server Express (LocalDB) nicht installiert",
                       "Neue MultiBaseCS Datenbanken (LocalDB) können nur bei installiertem SQL Server Express (LocalDB) angelegt werden.",
                       TaskDialogIcon.Warning)
          Exit Sub
        End If

    End Select

    ' The assistant opens only after the checks for the chosen database type have passed. Its
    ' result is not evaluated.
    Using Assi As frmCreateDataBase = New frmCreateDataBase(_App)
      Assi.DataBaseType = DataBaseType
      Assi.ShowDialog(Me)
    End Using

  End Sub


#End Region

#Region "public Methods"

  ''' <summary>
  ''' Export der Textbausteine
  ''' </summary>
  Public Sub ExportTextbausteine()

    Dim pdt As DataSet

    Dim strFilePath As String = ""

    ' nur wenn es sich um eine gruen CS Datenbank handelt
    If Application.Version.AppEdition <> eAppEdition.green Then Exit Sub

    ' Daten laden 
    pdt = Application.Database.GetDataset("SELECT * FROM tblTextbausteine ORDER BY ID_Brieftyp, ID_Sort")

    ' sind Daten vorhanden
    If pdt.Tables(0).Rows.Count = 0 Then
      ZeigeMeldung("Keine Textbausteine vorhanden",
                   "Es sind keine Textbausteine für einen Export vorhanden.",
                   TaskDialogIcon.Warning)
      Exit Sub
    End If

    ' Dialog anzeigen
    strFilePath = Application.ShowSaveFileDialog("Textbausteine exportieren", cRegistryName, "LastExportTextbausteine", "Extensible Markup Language-Dateien (*.xml)|*.xml", 1, ".xml", "")
    If strFilePath.Trim = "" Then Exit Sub

    ' sicherstellen, dass bei Überschreiben die alte Datei nicht weiterverwendet wird
    If File.Exists(strFilePath) Then File.Delete(strFilePath)
    If File.Exists(strFilePath) Then
      ZeigeMeldung("Export nicht möglich", "Eine bereits vorhandene Ausgabedatei konnte nicht gelöscht werden.",
                   TaskDialogIcon.Error)
      Exit Sub
    End If

    ' The writer encodes in UTF-8 with 4-space indentation. Disposing it at the end of the Using
    ' block closes the file after the root element is ended.
    Using Writer = New XmlTextWriter(strFilePath, System.Text.Encoding.UTF8)

      With Writer
        .Formatting = Xml.Formatting.Indented
        .Indentation = 4
        .WriteStartDocument()
        .WriteStartElement("MBCS_MasterData")
        .WriteAttributeString("xmlns:xsi", "https://www.w3.org/2001/XMLSchema-instance")
      End With

      For Each row As DataRow In pdt.Tables(0).Rows

        ' Rows without a GUID are left out of the export completely, while empty text fields of
        ' exported rows are written as "".
        If NZ(row("GUID_Textbaustein"), "").ToString.Trim = "" Then Continue For

        Writer.WriteStartElement("Textbaustein")
        ' The GUID goes through FormatGUID_Std so that all rows use one GUID format.
        WriteXMLElement(Writer, "GUID_Textbaustein", FormatGUID_Std(row("GUID_Textbaustein").ToString))
        WriteXMLElement(Writer, "Bezeichnung", NZ(row("Bezeichnung"), ""))
        WriteXMLElement(Writer, "ID_Brieftyp", NZ(row("ID_Brieftyp"), 0))
        WriteXMLElement(Writer, "ID_Sort", NZ(row("ID_Sort"), 0))
        WriteXMLElement(Writer, "Content_German", NZ(row("Content_German"), ""))
        WriteXMLElement(Writer, "Content_English", NZ(row("Content_English"), ""))
        WriteXMLElement(Writer, "Content_French", NZ(row("Content_French"), ""))
        WriteXMLElement(Writer, "Content_Spanish", NZ(row("Content_Spanish"), ""))
        ' Each flag is written as "1" for any non-zero value and "0" for zero or null, so the file
        ' holds only 0/1 values.
        WriteXMLElement(Writer, "Flag_Visible", IIf(NZ(row("Flag_Visible"), 0), "1", "0"))
        WriteXMLElement(Writer, "Flag_Bold", IIf(NZ(row("Flag_Bold"), 0), "1", "0"))
        WriteXMLElement(Writer, "Flag_Italic", IIf(NZ(row("Flag_Italic"), 0), "1", "0"))
        WriteXMLElement(Writer, "Flag_Underline", IIf(NZ(row("Flag_Underline"), 0), "1", "0"))
        Writer.WriteEndElement()

      Next

      ' This closes the MBCS_MasterData root element that was opened before the loop.
      Writer.WriteEndElement()

    End Using

  End Sub

#End Region

End Class
