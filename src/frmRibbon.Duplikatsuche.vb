Imports System.IO
Imports System.Text
Imports DevExpress.XtraBars.Ribbon
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Controls.DevEx
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.DevEx
Imports NORNERIO.MultiBaseCS.Assistents.DevEx
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.Forms.DevEx
Imports NORNERIO.MultiBaseCS.UserControls.DevEx
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar

Partial Public Class frmRibbon
  Inherits RibbonForm

  ''' <summary>
  ''' Sucht nach Duplikaten, bei denen das ausgewählte Feld und ggf. die Koordinaten übereinstimmen.
  ''' </summary>
  ''' <remarks>Nach dem Ausführen werden die Fundpunkte aller Duplikate in der Tabelle "tblDatenDuplikate" gespeichert
  ''' </remarks>
  Public Sub SearchDuplicate()
    Using AssiSearchDuplicate As New frmAssiSearchDuplicate(_App)
      Dim Sql As String
      Dim SqlSelect As StringBuilder
      Dim FieldNames As Collection
      Dim Felder As String
      Dim FeldnameWithoutAlias As String
      Dim iFelder As Integer
      Dim RecCount As Integer
      Dim DS As System.Data.DataSet

      Dim SQLFilter As String
      Dim Wert As Object
      Dim FieldType As String
      Dim FeldName As String
      Dim RoundCoords As Integer
      Dim Koordinate As Decimal
      Dim X1 As Decimal
      Dim X2 As Decimal

      SqlSelect = New StringBuilder
      Dim lCount As Integer = 0
      RoundCoords = -1

      ' Cancelling the wizard leaves before anything is deleted, so the previous results in
      ' tblDatenDuplikate stay as they are.
      If AssiSearchDuplicate.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
      FieldNames = AssiSearchDuplicate.SearchFields
      SQLFilter = AssiSearchDuplicate.SQLFilter.Trim
      RoundCoords = AssiSearchDuplicate.RoundCoords
      ' SearchFields is a VB Collection, so the loop below indexes it from 1 to Count.
      If FieldNames Is Nothing Then Exit Sub
      iFelder = FieldNames.Count
      ' The chosen fields are joined into one comma list. For example, Artname and xWGS84 give
      ' "Artname,xWGS84".
      For i = 1 To iFelder
        If SqlSelect.Length > 0 Then SqlSelect.Append(",")
        SqlSelect.Append(FieldNames(i).ToString)
      Next
      Me.ShowWaitBar("Duplikatsuche wird vorbereitet... Bitte warten...")

      ' Two copies of the list are kept. Felder is the SELECT list, where the AS aliases keep
      ' plain column names that the row loop later reads back. FeldnameWithoutAlias goes into
      ' GROUP BY, where an AS alias would be invalid.
      Felder = SqlSelect.ToString
      FeldnameWithoutAlias = SqlSelect.ToString

      ' Replace matches substrings anywhere in the joined list, so every occurrence of xWGS84,
      ' yWGS84 or Bemerkung is wrapped. A DBMS not listed here gets no rewriting at all.
      Select Case _App.Database.DBMS
        Case eDBMS.SQLServer
          'Koordinaten NIE runden, Genauigkeit auf 10 Stellen fuellen
          If RoundCoords = -1 Then
            Felder = Felder.Replace("xWGS84", "CONVERT(DECIMAL(18,10),xWGS84) AS xWGS84")
            Felder = Felder.Replace("yWGS84", "CONVERT(DECIMAL(18,10),yWGS84) AS yWGS84")
            FeldnameWithoutAlias = FeldnameWithoutAlias.Replace("xWGS84", "CONVERT(DECIMAL(18,10),xWGS84)")
            FeldnameWithoutAlias = FeldnameWithoutAlias.Replace("yWGS84", "CONVERT(DECIMAL(18,10),yWGS84)")
          Else
            ' With RoundCoords = 4, xWGS84 becomes ROUND(CONVERT(DECIMAL(18,10),xWGS84),4) AS
            ' xWGS84. Points that round to the same four decimals then fall into one group.
            Felder = Felder.Replace("xWGS84", "ROUND(CONVERT(DECIMAL(18,10),xWGS84)," & RoundCoords & ") AS xWGS84")
            Felder = Felder.Replace("yWGS84", "ROUND(CONVERT(DECIMAL(18,10),yWGS84)," & RoundCoords & ") AS yWGS84")
            FeldnameWithoutAlias = FeldnameWithoutAlias.Replace("xWGS84", "ROUND(CONVERT(DECIMAL(18,10),xWGS84)," & RoundCoords & ")")
            FeldnameWithoutAlias = FeldnameWithoutAlias.Replace("yWGS84", "ROUND(CONVERT(DECIMAL(18,10),yWGS84)," & RoundCoords & ")")
          End If

          ' Each branch casts Bemerkung to a character type. The per-group conditions built later
          ' use the same cast, so grouping and matching compare the same text.
          Felder = Felder.Replace("Bemerkung", "CONVERT(VARCHAR(MAX), Bemerkung) AS Bemerkung")
          FeldnameWithoutAlias = FeldnameWithoutAlias.Replace("Bemerkung", "CONVERT(VARCHAR(MAX), Bemerkung)")

        Case eDBMS.Oracle
          ' Unlike SQL Server, Oracle and PostgreSQL apply no DECIMAL conversion. Coordinates are
          ' only changed when RoundCoords is 0 or more.
          If RoundCoords > -1 Then
            Felder = Felder.Replace("xWGS84", "ROUND(xWGS84," & RoundCoords & ") AS xWGS84")
            Felder = Felder.Replace("yWGS84", "ROUND(yWGS84," & RoundCoords & ") AS yWGS84")
            FeldnameWithoutAlias = FeldnameWithoutAlias.Replace("xWGS84", "ROUND(xWGS84," & RoundCoords & ")")
            FeldnameWithoutAlias = FeldnameWithoutAlias.Replace("yWGS84", "ROUND(yWGS84," & RoundCoords & ")")
          End If
          'Oracle
          Felder = Felder.Replace("Bemerkung", "CAST(Bemerkung AS VARCHAR2(4000)) AS Bemerkung")
          FeldnameWithoutAlias = FeldnameWithoutAlias.Replace("Bemerkung", "CAST(Bemerkung AS VARCHAR2(4000))")

        Case eDBMS.PostgreSQL
          If RoundCoords > -1 Then
            Felder = Felder.Replace("xWGS84", "ROUND(xWGS84," & RoundCoords & ") AS xWGS84")
            Felder = Felder.Replace("yWGS84", "ROUND(yWGS84," & RoundCoords & ") AS yWGS84")
            FeldnameWithoutAlias = FeldnameWithoutAlias.Replace("xWGS84", "ROUND(xWGS84," & RoundCoords & ")")
            FeldnameWithoutAlias = FeldnameWithoutAlias.Replace("yWGS84", "ROUND(yWGS84," & RoundCoords & ")")
          End If
          'Postgresql
          Felder = Felder.Replace("Bemerkung", "Bemerkung::varchar(4000) AS Bemerkung")
          FeldnameWithoutAlias = FeldnameWithoutAlias.Replace("Bemerkung", "Bemerkung::varchar(4000)")

      End Select

      ' A leading "where " in any letter case is removed, because the filter is appended after AND
      ' in both queries. For example, "WHERE Jahr=2020" becomes "Jahr=2020".
      If SQLFilter.ToLower.StartsWith("where ") Then
        SQLFilter = SQLFilter.Substring(6)
      End If

      SqlSelect.Clear()
      ' Records with a tblDetails row where ID_UF=128 and Wert='1' are left out. Each INSERT below
      ' repeats this exclusion, so counted groups and stored rows come from the same base set.
      SqlSelect.Append("WHERE NOT tblDaten.GUID_Daten IN (SELECT GUID_Daten FROM tblDetails WHERE ID_UF=128 AND Wert='1') ")
      If SQLFilter.Trim <> "" Then SqlSelect.Append("AND (" & SQLFilter & ")")

      ' With Artname,xWGS84 and no rounding on SQL Server, this yields SELECT COUNT(ID_Daten) AS
      ' Anzahl_Daten, Artname,CONVERT(DECIMAL(18,10),xWGS84) AS xWGS84 FROM tblDaten WHERE … GROUP
      ' BY Artname,CONVERT(DECIMAL(18,10),xWGS84) HAVING ((COUNT(ID_Daten)) > 1). Each result row
      ' is one group of at least two records.
      Sql = "SELECT COUNT(ID_Daten) AS Anzahl_Daten, " & Felder &
            " FROM tblDaten " & SqlSelect.ToString &
            " GROUP BY " & FeldnameWithoutAlias &
            " HAVING ((COUNT(ID_Daten)) > 1)"

      ' Only the current user's earlier results are removed before the new search starts. Other
      ' users' rows in tblDatenDuplikate are untouched.
      _App.NetObjects.Access.DeleteRows(_App.Database.OLEDBConnection, "tblDatenDuplikate", "ID_User=" & _App.User.ID_User, 1000, 0, Nothing, Nothing, False, True, False)
      ' All candidate groups are loaded into memory at once. Their row count becomes the progress
      ' bar maximum.
      DS = _App.NetObjects.Access.GetDataSet(_App.Database.OLEDBConnection, Sql, _App.Database.CommandTimeOut, False, _App.Database.OLEDBTransaction, False, 0)
      Me.CloseWaitBar()

      Call InitProgress(False, _App.Version.AppTitle, 0, DS.Tables(0).Rows.Count, 0, 1, False, "Duplikatsuche wird durchgeführt... Bitte warten...", False, 0, 100, 1, False, True, "Möchten Sie den aktuellen Vorgang abbrechen?", _NewProgress)

      For Each mRow As DataRow In DS.Tables(0).Rows
        ' Cancelling exits the Sub at once. Groups inserted so far stay in tblDatenDuplikate, and
        ' the list switch at the end does not happen. The Using block still disposes the wizard.
        If Not _ProgressBar Is Nothing Then
          _ProgressBar.PerformStep()
          If _ProgressBar.IsCancelRequested Then
            Me.CloseWaitBar()
            Me.CloseProgressBar()
            Exit Sub
          End If
        End If
        ' The builder is reused to form a WHERE clause that matches every record of this group. It
        ' holds one "condition AND " per grouped column.
        SqlSelect.Clear()
        For Spalte As Integer = 0 To DS.Tables(0).Columns.Count - 1
          FieldType = DS.Tables(0).Columns(Spalte).DataType.FullName
          FeldName = DS.Tables(0).Columns(Spalte).ColumnName
          ' The count column is skipped. Every other column carries its alias, which is the raw
          ' field name the conditions need.
          If FeldName.ToUpper <> "Anzahl_Daten".ToUpper Then
            ' A NULL group value needs IS NULL, because = NULL never matches in SQL.
            If IsDBNull(mRow(FeldName)) Then
              SqlSelect.Append(FeldName & " IS NULL AND ")
            Else
              ' Wert holds the text form of the value. The DateTime case re-reads the original
              ' typed value instead.
              Wert = mRow(FeldName).ToString

              Select Case FeldName.Trim.ToUpper
                Case "Bemerkung".ToUpper
                  ' Bemerkung is compared case-insensitively with UPPER on both sides, and single
                  ' quotes are doubled. For example, Bach's becomes 'BACH''S'. The cast matches
                  ' the one used in the grouping query.
                  Select Case _App.Database.DBMS
                    Case eDBMS.Oracle
                      SqlSelect.Append("UPPER(CAST(Bemerkung AS VARCHAR2(4000))) = '" & Wert.ToString.Replace("'", "''").ToUpper & "' AND ")
                    Case eDBMS.PostgreSQL
                      SqlSelect.Append("UPPER(Bemerkung::varchar(4000)) = '" & Wert.ToString.Replace("'", "''").ToUpper & "' AND ")
                    Case eDBMS.SQLServer
                      SqlSelect.Append("UPPER(CONVERT(VARCHAR(MAX), Bemerkung)) = '" & Wert.ToString.Replace("'", "''").ToUpper & "' AND ")
                    Case Else
                      SqlSelect.Append("UPPER(Bemerkung) = '" & Wert.ToString.Replace("'", "''").ToUpper & "' AND ")
                  End Select

                ' Coordinates are matched by a range rather than by equality, because the grouped
                ' value went through DECIMAL conversion or ROUND. For example, 8.1234567891 gives
                ' the bounds 8.1234567791 and 8.1234567991.
                Case "xWGS84".ToUpper, "yWGS84".ToUpper
                  Koordinate = clsGlobalFunctions.NZ(mRow(FeldName), 0)
                  X1 = Koordinate - 0.00000001
                  X2 = Koordinate + 0.00000001
                  If RoundCoords = -1 Then
                    ' Decimal.ToString follows the current culture, so a decimal comma is turned
                    ' into the point that SQL expects.
                    SqlSelect.Append(FeldName & " >= " & X1.ToString.Replace(",", ".") & " AND ")
                    SqlSelect.Append(FeldName & " <= " & X2.ToString.Replace(",", ".") & " AND ")
                  Else
                    ' With rounding, the column is wrapped in the same ROUND, so it is compared
                    ' against the rounded group value.
                    SqlSelect.Append("ROUND(" & FeldName & "," & RoundCoords & ") >= " & X1.ToString.Replace(",", ".") & " AND ")
                    SqlSelect.Append("ROUND(" & FeldName & "," & RoundCoords & ") <= " & X2.ToString.Replace(",", ".") & " AND ")
                  End If

                Case Else
                  ' The literal format is chosen from the .NET type of the result column. Types
                  ' not listed here, such as Double or Boolean, add no condition, so that column
                  ' does not narrow the INSERT.
                  Select Case FieldType.ToString.ToUpper
                    Case "System.Int".ToUpper
                      SqlSelect.Append(FeldName & " = " & CStr(Wert) & " AND ")
                    Case "System.Int16".ToUpper
                      SqlSelect.Append(FeldName & " = " & CStr(Wert) & " AND ")
                    Case "System.Int32".ToUpper
                      SqlSelect.Append(FeldName & " = " & CStr(Wert) & " AND ")
                    Case "System.Int64".ToUpper
                      SqlSelect.Append(FeldName & " = " & CStr(Wert) & " AND ")
                    Case "System.Byte".ToUpper
                      SqlSelect.Append(FeldName & " = " & CStr(Wert) & " AND ")
                    Case "System.Guid".ToUpper
                      ' The GUID literal comes from FormatGUID for the current DBMS. Oracle and
                      ' the fallback compare it against UPPER of the column.
                      Select Case _App.Database.DBMS
                        Case eDBMS.Oracle
                          SqlSelect.Append("UPPER(" & FeldName & ") = " & clsGlobalFunctions.FormatGUID(CStr(Wert), _App.Database.DBMS, ",", True) & " AND ")
                        Case eDBMS.PostgreSQL
                          SqlSelect.Append(FeldName & " = " & clsGlobalFunctions.FormatGUID(CStr(Wert), _App.Database.DBMS, ",", True) & " AND ")
                        Case eDBMS.SQLServer
                          SqlSelect.Append(FeldName & " = " & clsGlobalFunctions.FormatGUID(CStr(Wert), _App.Database.DBMS, ",", True) & " AND ")
                        Case Else
                          SqlSelect.Append("UPPER(" & FeldName & ") = " & clsGlobalFunctions.FormatGUID(CStr(Wert), _App.Database.DBMS, ",", True) & " AND ")
                      End Select
                    Case "System.String".ToUpper
                      ' Strings compare case-insensitively, with quotes doubled as for Bemerkung.
                      SqlSelect.Append("UPPER(" & FeldName & ") = '" & Wert.ToString.Replace("'", "''").ToUpper & "' AND ")
                    Case "System.DateTime".ToUpper
                      ' The date is re-read as a typed value and formatted for the connection by
                      ' FormatDate, instead of using the culture-dependent ToString text.
                      Wert = mRow(FeldName)
                      Wert = clsGlobalFunctions.FormatDate(CType(Wert, Date), _App.Database.OLEDBConnection, True)
                      SqlSelect.Append(FeldName & " = " & CStr(Wert) & " AND ")

                    Case "System.Decimal".ToUpper
                      ' Decimal text is culture formatted, so a comma is replaced by a point.
                      SqlSelect.Append(FeldName & " = " & CStr(Wert).Replace(",", ".") & " AND ")
                  End Select
              End Select
            End If
          End If
        Next
        ' Each condition ends with " AND ", which is five characters. If fewer characters were
        ' written, no column produced a condition; the group is skipped without using up a number.
        If SqlSelect.Length < 5 Then Continue For
        ' The final " AND " is cut off.
        Sql = SqlSelect.ToString.Substring(0, SqlSelect.Length - 5)
        ' Groups are numbered from 1 in result order. All records of one group receive the same
        ' number as the third inserted value.
        lCount += 1
        'Store duplicates
        Sql = "INSERT INTO tblDatenDuplikate " &
                "SELECT tblDaten.GUID_Daten," & _App.User.ID_User & "," & lCount &
                " FROM tblDaten WHERE " & Sql &
                  If(SQLFilter.Trim <> "", " AND (" & SQLFilter & ")", "") &
                  " AND NOT tblDaten.GUID_Daten IN (SELECT GUID_Daten FROM tblDetails WHERE ID_UF=128 AND Wert='1')" &
                  " AND NOT tblDaten.GUID_Daten IN " &
                  "(SELECT GUID_Item FROM tblLockStatus WHERE ID_Entity=1 AND ID_Locktype>0)"


        ' Each group gets its own INSERT of GUID, user ID and group number. Besides the user
        ' filter and the tblDetails exclusion, it also leaves out records with a tblLockStatus
        ' entry where ID_Entity=1 and ID_Locktype>0. A group can therefore store fewer rows than
        ' it counted.
        RecCount = _App.Database.Execute(Sql)
      Next

    End Using
    ' This point is reached only after all groups have been processed, and it closes both the wait
    ' bar and the progress bar.
    Me.CloseWaitBar()
    Me.CloseProgressBar()
    ' If switching to Datensaetze_Kategorien fails, the results stay stored but are not shown.
    If StoreAndSelect_Modul(eModule.Datensaetze_Kategorien) = False Then Exit Sub
    ' The list is filtered to the stored duplicates and ordered by tblDatenDuplikate.ID_Duplikat
    ' ascending.
    If Not _Liste Is Nothing Then _Liste.SetFilter(clsBeobachtungenList.eFilterModus.filt_Rubrik_Duplikate, "", "ORDER BY tblDatenDuplikate.ID_Duplikat ASC", "", False)

  End Sub

  ''' <summary>
  ''' The options dialog opens at the given section, and after a change the options are reapplied
  ''' across the form. The function returns False by default when storing module data fails or the
  ''' dialog reports no change, and True otherwise.
  ''' </summary>
  Private Function ShowOptionen(nSection As clsOptionen.eOptionSection, Optional bShowServerName As Boolean = False) As Boolean
    Dim bChange As Boolean

    ' The current module's data is stored first. If that fails, the dialog never opens.
    If StoreModulData(NavBarControlEx.SelectedPage) = False Then Exit Function

    Using OptionsMap As New frmOptions
      With OptionsMap
        .Application = _App
        .Owner = Me
        .ShowServerName = bShowServerName
        .Section = nSection
        bChange = .ShowDialogEx(Me)
      End With

      If bChange = False Then
        Exit Function
      End If

      ' The application-level options are reset before the form's own, and then applied again.
      ' Both map modules are closed afterwards.
      _App.ResetOptionen()
      ResetOptionen()
      SetOptionenToApplication(True)
      NavBarControlEx.CheckButtons()
      RefreshButtons()
      CloseModul(eModule.WebTileKarte, True, False)
      CloseModul(eModule.Karte, True, False)
      ' In any edition other than Vollversion, the VerwaltungsFlaechen pane is hidden again after
      ' the buttons are rechecked.
      If _App.Version.AppEdition <> clsEnums.eAppEdition.Vollversion Then NavBarControlEx.HidePane(eModule.VerwaltungsFlaechen)

      ' Map setting changes mark the points for refresh, but only an open Karte page redraws
      ' immediately.
      If OptionsMap.ChangeMapSettings Then
        _RefreshFundpunkte = True
        If NavBarControlEx.SelectedPage = eModule.Karte Then
          If Not _Karte Is Nothing Then _Karte.RefreshMap(False)
        End If
      End If
      ' VB's And evaluates both sides here. That does no harm, because the left side does not
      ' touch _Eingabe.
      If OptionsMap.RefreshArtenliste And Not _Eingabe Is Nothing Then _Eingabe.ReLoadCombos()
    End Using

    RefreshStatusBar("")
    RefreshButtons()

    Return True
  End Function

  ''' <summary>
  ''' The count shown matches the selected page: tblDaten or tblGeometrie. Other pages do nothing.
  ''' If _App is Nothing, 0 is shown. The "#,###0" format uses the culture's group separator, so
  ''' 12345 appears as 12.345 under German settings.
  ''' </summary>
  Private Sub StatusStripEx_DoubleClick(sender As Object, e As EventArgs)
    Dim AnzahlDatensaetze As Integer = 0

    Select Case NavBarControlEx.SelectedPage
      Case eModule.Datensaetze_Kategorien
        If Not _App Is Nothing Then AnzahlDatensaetze = _App.NetObjects.Access.DCount(_App.Database.OLEDBConnection, "*", "tblDaten", "", _App.Database.CommandTimeOut, _App.Database.OLEDBTransaction, True)
        Call ZeigeMeldung("Anzahl Beobachtungen", "Die Datenbank enthält " & AnzahlDatensaetze.ToString("#,###0") & " Beobachtungen.", Microsoft.Samples.TaskDialogIcon.Information, Microsoft.Samples.TaskDialogCommonButtons.Ok)
      Case eModule.OrteUndGebiete
        If Not _App Is Nothing Then AnzahlDatensaetze = _App.NetObjects.Access.DCount(_App.Database.OLEDBConnection, "*", "tblGeometrie", "", _App.Database.CommandTimeOut, _App.Database.OLEDBTransaction, True)
        Call ZeigeMeldung("Anzahl Orte", "Die Datenbank enthält " & AnzahlDatensaetze.ToString("#,###0") & " Orte.", Microsoft.Samples.TaskDialogIcon.Information, Microsoft.Samples.TaskDialogCommonButtons.Ok)
    End Select
  End Sub

  Private Sub RefreshExplorer()
    If Not _Explorer Is Nothing Then _Explorer.Aktualisieren()
  End Sub
  Private Sub EditIniFile()
    ' Only the DatabaseAdmin group may edit the configuration file. Everyone else gets a warning,
    ' and the editor does not open.
    If Me.Application.User.UserGroup <> clsEnums.eUserGroup.DatabaseAdmin Then
      Call ZeigeMeldung("Keine Berechtigung", "Nur Datenbankadministratoren dürfen die Konfigurationsdatei bearbeiten.", Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
      Exit Sub
    End If

    Using Frm As New frmEditIniFile(Me.Application)
      Frm.ShowDialog(Me)
    End Using

  End Sub
  Private Sub OpenFolder_AllUsersMultiBaseCS()
    Dim AppFolder As String = _App.System.PublicUsersMBCSFolder
    ' Explorer is started only if the folder exists; otherwise nothing happens and no message is
    ' shown.
    If Directory.Exists(AppFolder) Then clsProzess.Oeffnen("explorer.exe", AppFolder)
  End Sub
  Private Sub OpenFolder_BilderUndDokumente()
    Dim PicturePath As String = _App.Parameter.PicturePath.Value
    ' The picture path is opened under the same rule: if it does not exist, the call silently does
    ' nothing.
    If Directory.Exists(PicturePath) Then clsProzess.Oeffnen("explorer.exe", PicturePath)
  End Sub

  ''' <summary>
  ''' The dialog starts at the last export path read from the registry, and the chosen path is
  ''' written back before exporting.
  ''' </summary>
  Private Sub SaveApplicationConfig()
    Dim Dlg As SaveFileDialog = New SaveFileDialog
    Dim XMLFileName As String = ""
    With Dlg
      .Filter = "Extensible Markup Language-Dateien (*.xml)|*.xml"
      .FilterIndex = 1
      XMLFileName = _App.NetObjects.Registry.Get34uFormSetting(_App.Version.AppTitle, cRegistryName, "LastExportXMLApplicationConfig", "")
      If XMLFileName.Trim <> "" Then
        .InitialDirectory = IO.Path.GetDirectoryName(XMLFileName)
        .FileName = IO.Path.GetFileName(XMLFileName)
      End If
      .Title = "Anwendungskonfiguration exportieren"
      .CheckPathExists = True
      .RestoreDirectory = True
      .DefaultExt = "*.xml"
      If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        XMLFileName = .FileName
      Else
        Return
      End If
      If XMLFileName = "" Then Return
    End With
    ' The path is saved even if the export below does not happen.
    _App.NetObjects.Registry.Save34uFormSetting(_App.Version.AppTitle, cRegistryName, "LastExportXMLApplicationConfig", XMLFileName)
    Try
      ' An existing file is deleted so the export writes a fresh one. An IOException is swallowed,
      ' and the File.Exists check after it detects the failure.
      If File.Exists(XMLFileName) Then File.Delete(XMLFileName)
    Catch ex As IOException
    End Try
    If File.Exists(XMLFileName) Then
      ZeigeMeldung("Export nicht möglich", "Die bereits vorhandene Datei konnte nicht gelöscht werden.", Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
      Exit Sub
    Else
      Me.Application.SaveApplicationConfig(XMLFileName)
    End If
  End Sub
  ''' <summary>
  ''' The initial directory comes from the last import path in the registry. The chosen path is
  ''' saved right after the dialog, before it is checked or loaded.
  ''' </summary>
  Private Sub LoadApplicationConfig()
    Dim Dlg As OpenFileDialog = New OpenFileDialog
    Dim XMLFileName As String = ""
    With Dlg
      If _App.NetObjects.Registry.Get34uFormSetting(_App.Version.AppTitle, cRegistryName, "LastImportXMLApplicationConfig", "").Trim <> "" Then .InitialDirectory = IO.Path.GetDirectoryName(_App.NetObjects.Registry.Get34uFormSetting(_App.Version.AppTitle, cRegistryName, "LastImportXMLApplicationConfig", ""))
      .Filter = "Extensible Markup Language-Dateien (*.xml)|*.xml"
      .FilterIndex = 1
      .Title = "Anwendungskonfiguration laden"
      .CheckPathExists = True
      .RestoreDirectory = False
      .CheckFileExists = True
      .Multiselect = False
      If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        XMLFileName = .FileName
      Else
        ' Cancelled
        Return
      End If
      _App.NetObjects.Registry.Save34uFormSetting(_App.Version.AppTitle, cRegistryName, "LastImportXMLApplicationConfig", XMLFileName)
    End With

    ' If the file is gone by now, the method exits without a message.
    If File.Exists(XMLFileName) = False Then Exit Sub
    ' A False result from LoadApplicationConfig produces a warning.
    If Me.Application.LoadApplicationConfig(XMLFileName) = False Then
      ZeigeMeldung("Laden fehlgeschlagen", "Die Anwendungskonfiguration konnte nicht geladen werden.", Microsoft.Samples.TaskDialogIcon.Warning, Microsoft.Samples.TaskDialogCommonButtons.Ok)
      Exit Sub
    End If

  End Sub

  Private Sub ShowFixWindowsSize()
    Dim Rect As Rectangle

    Using fForm As New NORNERIO.Standard.Components.Forms.DevEx.frmFormSize(Me)
      If fForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        ' --> Get current screen and calculate centered location
        Rect = Windows.Forms.Screen.FromControl(Me).WorkingArea
        ' The form is centered in the working area of its current screen, and CInt rounds .5 to
        ' even. For example, a width of 1920 and a form width of 1201 give 359.5, which becomes a
        ' Left of 360.
        Me.Location = New Point(CInt(Rect.Left + (Rect.Right - Rect.Left - Me.Width) / 2), CInt(Rect.Top + (Rect.Bottom - Rect.Top - Me.Height) / 2))
      End If
    End Using
  End Sub

  ''' <summary>
  ''' Database names are mapped to connection strings after trimming, ignoring case. An empty name
  ''' gives "", and oracle or postgres/postgresql read values through
  ''' clsTestKonfiguration.Pflichtwert. Any other name becomes the catalog of an OLE DB SQL Server
  ''' string for the MULTIBASECS instance on this machine.
  ''' </summary>
  Private Function ErmittleZielverbindung(Datenbankname As String) As String

    If Datenbankname.Trim = "" Then Return ""

    Select Case Datenbankname.Trim.ToLower
      Case "sqlite"
        ' The SQLite test database of clsTestKonfiguration (created empty when missing).
        ErmittleZielverbindung = SQLiteTestdatenbank()
      Case "oracle"
        ErmittleZielverbindung = clsTestKonfiguration.Pflichtwert("Oracle", clsTestKonfiguration.Oracle)
      Case "postgresql", "postgres"
        ErmittleZielverbindung = clsTestKonfiguration.Pflichtwert("PostgreSQL", clsTestKonfiguration.PostgreSQL)
      Case Else
        ErmittleZielverbindung = "Provider=SQLOLEDB.1;Password=YOUR_PASSWORD;User ID=MultiBaseCS_HomeUser;Initial Catalog=" & Datenbankname.Trim & ";Data Source=" & System.Environment.MachineName & "\MULTIBASECS"
    End Select

  End Function

End Class
