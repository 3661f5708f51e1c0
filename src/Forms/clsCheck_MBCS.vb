Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' Data check of observations: of the open database (all, or the IDs_Daten given) or of an
    ''' external MultiBaseCS database file. Found: unknown species, dates in the future, counts below
    ''' zero, coordinates outside WGS 84. Result: ErrorsTable (GUID_Daten, Pruefung, Fehler),
    ''' ErrorsTableJoined (the same with the observation's fields) and CheckData (count per check).
    ''' </summary>
    Public Class clsCheck_MBCS

        ''' <summary>
        ''' All reads of the open database go through this application object.
        ''' </summary>
        Private ReadOnly _App As clsApplication

        Public Property IsCheckInternDataBase As Boolean = True
        ''' <summary>The records chosen in the assistant (internal check).</summary>
        Public Property DatasourceModus_Intern As eDataSourceMode = eDataSourceMode.Datenbank
        ''' <summary>
        ''' Do_CheckData filters by this mode, not by DatasourceModus_Intern, which ShowAssistent
        ''' sets.
        ''' </summary>
        Public Property Datasource_DataSourceMode As eDataSourceMode = eDataSourceMode.Datenbank
        Public Property QueryString As String = ""
        ''' <summary>
        ''' The list is used only when Datasource_DataSourceMode is not Datenbank and the table has
        ''' an ID_Daten column.
        ''' </summary>
        Public Property IDs_Daten As List(Of Integer)
        ''' <summary>The database file of an external check.</summary>
        Public Property FileName As String = ""
        Public Property MBCSStorage_ID_Storage As String = ""
        Public Property ErrorsTable As DataTable
        Public Property ErrorsTableJoined As DataTable
        ''' <summary>Dictionary(Of String, Integer): number of findings per check.</summary>
        Public Property CheckData As Object

        Public Sub New(oApp As clsApplication)
            _App = oApp
        End Sub

        ''' <summary>Asks for the records (internal) or the file (external); False on cancel.</summary>
        Public Function ShowAssistent() As Boolean
            ' Test runs show no dialogs: an internal check always goes ahead, and an external one
            ' only when FileName is already set.
            If _App.TestLauf OrElse _App.TestLaufUnbeaufsichtigt Then Return IsCheckInternDataBase OrElse FileName <> ""
            If Not IsCheckInternDataBase Then
                Using dlg As New OpenFileDialog With {.Title = "Datenbank prüfen", .Filter = "MultiBaseCS-Datenbanken (*.mbs)|*.mbs", .CheckFileExists = True}
                    If dlg.ShowDialog() <> DialogResult.OK Then Return False
                    FileName = dlg.FileName
                End Using
                Return True
            End If
            ' Quellen is indexed by the combo box position, so its order must stay in step with
            ' the three item texts below.
            Dim Quellen As eDataSourceMode() = {eDataSourceMode.Liste_Alle_Eintraege, eDataSourceMode.ausgewaehlteBeobachtungen, eDataSourceMode.Datenbank}
            Using f As New Form
                Dim Felder = InitDialog(f, "Beobachtungen prüfen", 380, 150, "Prüfen")
                Dim cbo = AddField(Felder, "Zu prüfende Beobachtungen:", New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
                cbo.Items.AddRange({"Aktueller Filter der Liste", "Ausgewählte Beobachtungen", "Gesamte Datenbank"})
                cbo.SelectedIndex = 2
                ' Setting DialogResult closes the modal form with OK.
                AddHandler OkButton(f).Click, Sub() f.DialogResult = DialogResult.OK
                If f.ShowDialog() <> DialogResult.OK Then Return False
                DatasourceModus_Intern = Quellen(cbo.SelectedIndex)
            End Using
            Return True
        End Function

        ''' <summary>Runs the checks; False when the data could not be read.</summary>
        Public Function Do_CheckData() As Boolean
            Dim Daten As DataTable
            Dim Arten As HashSet(Of String) = Nothing
            Try
                If IsCheckInternDataBase Then
                    ' All rows are read first and then narrowed in memory.
                    Daten = DbQuery(_App, "SELECT * FROM tblDaten")
                    If Datasource_DataSourceMode <> eDataSourceMode.Datenbank AndAlso IDs_Daten IsNot Nothing AndAlso Daten.Columns.Contains("ID_Daten") Then
                        Dim Nur As New HashSet(Of Integer)(IDs_Daten)
                        ' The rows are copied to a list because rows cannot be removed while the
                        ' collection itself is being enumerated. Rows without an ID_Daten are
                        ' dropped too.
                        For Each r In Daten.Rows.Cast(Of DataRow).ToList
                            If r.IsNull("ID_Daten") OrElse Not Nur.Contains(Convert.ToInt32(r("ID_Daten"))) Then Daten.Rows.Remove(r)
                        Next
                    End If
                    ' Without tblArten, Arten stays Nothing and the species check is skipped for
                    ' every record.
                    If DbHasTable(_App, "tblArten") Then Arten = New HashSet(Of String)(DbQuery(_App, "SELECT ID_Art FROM tblArten").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))
                Else
                    If Not IO.File.Exists(FileName) Then Return False
                    Daten = ReadSQLiteTable(FileName, "tblDaten")
                    Dim ArtenDatei = ReadSQLiteTable(FileName, "tblArten")
                    If ArtenDatei.Columns.Contains("ID_Art") Then Arten = New HashSet(Of String)(ArtenDatei.Rows.Cast(Of DataRow).Select(Function(r) r("ID_Art").ToString))
                End If
                ' the recycle bin (Flag_Deleted = 1) is not checked
                If Daten.Columns.Contains("Flag_Deleted") Then Daten.Select("Flag_Deleted = 1").ToList.ForEach(AddressOf Daten.Rows.Remove)
            Catch ex As Exception
                ' Any read failure is logged and ends the check with False, leaving the result
                ' properties of an earlier run as they were.
                _App.AddErrorLog(ex.Message, "MultiBaseCS", "clsCheck_MBCS", "Do_CheckData", 0, 0, "", False)
                Return False
            End Try

            ' Each finding gets one row, so a record with three problems gives three rows.
            Dim Fehler As New DataTable("Fehler")
            Fehler.Columns.Add("GUID_Daten", GetType(String))
            Fehler.Columns.Add("Pruefung", GetType(String))
            Fehler.Columns.Add("Fehler", GetType(String))
            ' The clone copies the three result columns. Data columns are then added unless the
            ' name is taken, so the data's GUID_Daten fills the first column.
            Dim Verbunden As DataTable = Fehler.Clone
            For Each c As DataColumn In Daten.Columns
                If Not Verbunden.Columns.Contains(c.ColumnName) Then Verbunden.Columns.Add(c.ColumnName, c.DataType)
            Next
            ' The keys are the check names (Art, Datum, Anzahl, Koordinaten); checks without
            ' findings do not appear.
            Dim Anzahl As New Dictionary(Of String, Integer)

            For Each r As DataRow In Daten.Rows
                Dim Befunde As New List(Of String())
                ' Species are compared as text. Null and 0 are not checked.
                If Arten IsNot Nothing AndAlso Daten.Columns.Contains("ID_Art") AndAlso Not r.IsNull("ID_Art") AndAlso
                   r("ID_Art").ToString <> "0" AndAlso Not Arten.Contains(r("ID_Art").ToString) Then
                    Befunde.Add({"Art", "Die Art " & r("ID_Art").ToString & " fehlt in der Artenliste."})
                End If
                If Daten.Columns.Contains("Datum") AndAlso Not r.IsNull("Datum") Then
                    Dim d As Date
                    ' Unparseable dates are skipped. Only the day is compared, so today's date is
                    ' not a finding.
                    If Date.TryParse(r("Datum").ToString, d) AndAlso d.Date > Date.Today Then Befunde.Add({"Datum", "Das Datum " & d.ToShortDateString & " liegt in der Zukunft."})
                End If
                ' IsNumeric guards the conversion, so non-numeric text is not reported.
                If Daten.Columns.Contains("Anzahl") AndAlso Not r.IsNull("Anzahl") AndAlso IsNumeric(r("Anzahl")) AndAlso Convert.ToDouble(r("Anzahl")) < 0 Then
                    Befunde.Add({"Anzahl", "Die Anzahl ist negativ."})
                End If
                If Daten.Columns.Contains("xWGS84") AndAlso Daten.Columns.Contains("yWGS84") AndAlso Not r.IsNull("xWGS84") AndAlso Not r.IsNull("yWGS84") Then
                    Dim x = Convert.ToDouble(r("xWGS84")), y = Convert.ToDouble(r("yWGS84"))
                    ' Only values beyond the range count: x = 181 is a finding, x = 180 is not.
                    If Math.Abs(x) > 180 OrElse Math.Abs(y) > 90 Then Befunde.Add({"Koordinaten", "Die Koordinaten liegen außerhalb von WGS 84."})
                End If
                For Each b In Befunde
                    ' Without a GUID_Daten column, the finding is stored with an empty key.
                    Dim g = If(Daten.Columns.Contains("GUID_Daten"), r("GUID_Daten").ToString, "")
                    Fehler.Rows.Add(g, b(0), b(1))
                    Dim v = Verbunden.NewRow
                    For Each c As DataColumn In Daten.Columns
                        v(c.ColumnName) = r(c)
                    Next
                    v("Pruefung") = b(0) : v("Fehler") = b(1)
                    Verbunden.Rows.Add(v)
                    ' Adds one to the check's count, for example 2 after two Datum findings.
                    Anzahl(b(0)) = If(Anzahl.ContainsKey(b(0)), Anzahl(b(0)), 0) + 1
                Next
            Next
            ' The results are replaced only here, once every record has been checked.
            ErrorsTable = Fehler
            ErrorsTableJoined = Verbunden
            CheckData = Anzahl
            Return True
        End Function

    End Class

End Namespace
