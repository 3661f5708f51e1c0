Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Interfaces.clsEnums
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.Interfaces

    ''' <summary>Field list of a file export; ToText gives it as JSON (for worker items).</summary>
    Public Class clsExportFieldList
        Inherits List(Of String)

        Public Function ToText(Eingerueckt As Boolean) As String
            Return System.Text.Json.JsonSerializer.Serialize(Me.ToList, New System.Text.Json.JsonSerializerOptions With {.WriteIndented = Eingerueckt})
        End Function
    End Class

    Public Class clsExport_MBFiles_Properties
        Public Enum eExportType As Integer
            Standard = 0
            FeldOrnitho = 1
        End Enum
        Public Property ExportType As eExportType = eExportType.Standard
    End Class

    Public Class clsExport_MBCS_Properties
        Public Property AddWorkerItems As Boolean
        Public Property CreateIndexes As Boolean = True
        Public Property ExportReferences As Boolean = True
        Public Property Remove_Bemerkung As Boolean
        Public Property Remove_Beobachter As Boolean
        Public Property Remove_Bestimmer As Boolean
        Public Property Remove_Ortsbezeichnung As Boolean
        Public Property IsUseVerwendung As Boolean
        Public Property IsExportBehoerdenintern As Boolean
        Public Property ExportDocuments_ToFile As Boolean
        Public Property ExportDocuments_FileName As String = ""
        Public Property ExportKorrekturElemente As Boolean
        Public Property LockStatus_Beobachtungen As Boolean
        Public Property LockStatus_OrteUndGebiete As Boolean
        Public Property LockStatus_Beobachter As Boolean
        Public Property LockStatus_Herkunft As Boolean
        Public Property Remove_Zusatzfelder_IDUF As New List(Of Integer)
        Public Property Remove_Zusatzfelder_UserItems As New List(Of String)
        Public Property ExportDeleted_Beobachtungen As Boolean
        Public Property ExportDeleted_Masterdata As Boolean
        Public Property FFH_ExportData As Boolean
        Public Property FFH_ExportBeobachtungen As Boolean
        Public Property FFH_ExportSelectedOrte As Boolean
        Public Property FFH_Zeitraum_Start As Integer
        Public Property FFH_Zeitraum_Ende As Integer
        Public Property FFH_Bundesland As Integer
        Public Property FFH_Arten As New List(Of Integer)
        Public Property FFH_LRT As New List(Of Integer)
        Public Property MasterData_OnlyUsed_Atlas As Boolean = True
        Public Property MasterData_OnlyUsed_Beobachter As Boolean = True
        Public Property MasterData_OnlyUsed_Herkunft As Boolean = True
        Public Property MasterData_OnlyUsed_OrteUndGebiete As Boolean = True
        Public Property MasterData_OnlyUsed_Sammlung As Boolean = True
        Public Property MasterData_OnlyUsed_Regionen As Boolean = True
        Public Property MasterData_OnlyUsed_Literatur As Boolean = True
    End Class

    ''' <summary>Settings of the Excel and Shape observation exports.</summary>
    Public Class clsExport_Beobachtungen_Properties
        Public Property AddWorkerItems As Boolean
        Public Property IsUseVerwendung As Boolean
        Public Property IsExportBehoerdenintern As Boolean
        Public Property IsUseHerausgabe As Boolean
        ''' <summary>Columns of tblDaten to export (empty = all).</summary>
        Public Property ShapeFieldList As New clsExportFieldList
        Public Property FehlendeGenauigkeit As Integer
        Public Property Genauigkeit As Integer
        Public Property Geopackage_LayerName As String = ""
    End Class

    Public Class clsExport_XML_Properties
        Public Property Export_Type As eExport_XML_Beobachtungen_Type
    End Class

    Public Class clsExport_BirdBase_Properties
        Public Property Export_Stammdaten As Boolean
    End Class

    Public Class clsExport_Insectis_Properties
        Public Property ExportType As eTypeInsectis
    End Class

    Public Class clsExport_Table_Properties
        Public Property Table_Type As eInterfaceTableType
    End Class

    Public Class clsExport_REST_Werbeo_Properties
        Public Property GUID_Daten_Filter As List(Of String)
    End Class

    Public Class clsExport_CSV_BatBase_Properties
        Public Property MetaSQLSyntax As String = ""
    End Class

    ''' <summary>
    ''' Export engine for observations (rows of tblDaten): by the export type's file family it
    ''' writes Excel (.xlsx), CSV (;), JSON, XML or a point Shape file (WGS 84). The records are
    ''' Observations (GUIDs), Observations_IDs or GUID_Parents (observations of those places);
    ''' none given means the whole database.
    ''' </summary>
    Public Class clsExport

        Private Enum eFormat
            Keins
            Excel
            Csv
            Json
            Xml
            Shape
        End Enum

        Public Event ShowWaitBar(Caption As String)
        Public Event CloseWaitBar()

        Public Property Eigentuemer As Form
        Public Property Application As clsApplication
        Public Property Type As eExportTypes
        Public Property ShowProgress As Boolean
        Public Property FileName As String = ""
        Public Property DataSourceMode As eDataSourceMode = eDataSourceMode.Liste_Alle_Eintraege
        Public Property IsShowExportLogsForm As Boolean = True
        ''' <summary>Coordinate system asked for (passed on to worker items); this export writes the stored WGS 84 coordinates (4326).</summary>
        Public Property EPSG As Integer = 4326
        Public Property GUID_Parents As New clsGUIDCollection
        Public Property Observations As New clsGUIDCollection
        Public Property Observations_IDs As New List(Of Integer)

        ''' <summary>False hides the choice of records in the assistant (the caller gives them).</summary>
        Friend Property ZeigeQuelle As Boolean = True

        Public ReadOnly Property Properties_Export_XML_Beobachtungen As New clsExport_XML_Properties
        Public ReadOnly Property Properties_Export_MBFiles As New clsExport_MBFiles_Properties
        Public ReadOnly Property Properties_Export_BirdBase As New clsExport_BirdBase_Properties
        Public ReadOnly Property Properties_Export_Insectis As New clsExport_Insectis_Properties
        Public ReadOnly Property Properties_Export_Table As New clsExport_Table_Properties
        Public ReadOnly Property Properties_Export_REST_Werbeo As New clsExport_REST_Werbeo_Properties
        Public ReadOnly Property Properties_Export_CSV_BatBase As New clsExport_CSV_BatBase_Properties
        Public ReadOnly Property Properties_Export_MBCS_MultiBaseCS As New clsExport_MBCS_Properties
        Public ReadOnly Property Properties_Export_Excel_Beobachtungen As New clsExport_Beobachtungen_Properties
        Public ReadOnly Property Properties_Export_Shape_Beobachtungen As New clsExport_Beobachtungen_Properties

        Private Function Format() As eFormat
            Select Case Type
                Case eExportTypes.MultiBaseCS, eExportTypes.Werbeo, eExportTypes.FTP_Insectis, eExportTypes.Sorter,
                     eExportTypes.MariaDB_Observations, eExportTypes.MariaDB_Nest_Observations
                    Return eFormat.Keins
            End Select
            Dim Name As String = Type.ToString
            If Name.StartsWith("Shape") Then Return eFormat.Shape
            If Name.StartsWith("JSON") Then Return eFormat.Json
            If Name.StartsWith("XML") Then Return eFormat.Xml
            If Name.StartsWith("CSV") Then Return eFormat.Csv
            If Name.Contains("Excel") Then Return eFormat.Excel
            If Name.StartsWith("FELDORNI") OrElse Name.StartsWith("eBirdBase") Then Return eFormat.Csv
            Return eFormat.Keins
        End Function

        Private Function Dateifilter() As String
            Select Case Format()
                Case eFormat.Excel : Return "Microsoft Excel-Dateien (*.xlsx)|*.xlsx"
                Case eFormat.Csv : Return "CSV-Dateien (*.csv)|*.csv"
                Case eFormat.Json : Return "JSON-Dateien (*.json)|*.json"
                Case eFormat.Xml : Return "XML-Dateien (*.xml)|*.xml"
                Case eFormat.Shape : Return "Shape-Dateien (*.shp)|*.shp"
            End Select
            Return "Alle Dateien (*.*)|*.*"
        End Function

        ''' <summary>Asks for the target file and the records; False on cancel. A set FileName in a test run needs no dialog.</summary>
        Public Function ShowAssistent() As Boolean
            If Application Is Nothing Then Return False
            If Application.TestLauf OrElse Application.TestLaufUnbeaufsichtigt Then Return FileName <> ""
            Dim Quellen As eDataSourceMode() = {eDataSourceMode.Liste_Alle_Eintraege, eDataSourceMode.ausgewaehlteBeobachtungen, eDataSourceMode.Datenbank}
            Using f As New Form
                Dim Felder = InitDialog(f, "Export", 480, 230, "Exportieren")
                Dim txtDatei = AddField(Felder, "Zieldatei:", New TextBox With {.Text = FileName})
                Dim btnDatei As New Button With {.Text = "Durchsuchen...", .AutoSize = True}
                Felder.Controls.Add(btnDatei)
                Dim cboQuelle = AddField(Felder, "Datensätze:", New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
                cboQuelle.Items.AddRange({"Alle Einträge der Liste", "Ausgewählte Beobachtungen", "Gesamte Datenbank"})
                cboQuelle.SelectedIndex = Math.Max(0, Array.IndexOf(Quellen, DataSourceMode))
                cboQuelle.Enabled = ZeigeQuelle
                AddHandler btnDatei.Click,
                    Sub()
                        Using dlg As New SaveFileDialog With {.Filter = Dateifilter(), .FileName = txtDatei.Text, .OverwritePrompt = True}
                            If dlg.ShowDialog(f) = DialogResult.OK Then txtDatei.Text = dlg.FileName
                        End Using
                    End Sub
                AddHandler OkButton(f).Click, Sub() If txtDatei.Text.Trim <> "" Then f.DialogResult = DialogResult.OK
                If f.ShowDialog(Eigentuemer) <> DialogResult.OK Then Return False
                FileName = txtDatei.Text.Trim
                DataSourceMode = Quellen(cboQuelle.SelectedIndex)
            End Using
            Return True
        End Function

        ''' <summary>The observations to export, with the chosen columns.</summary>
        Private Function LeseDaten(Felder As List(Of String)) As DataTable
            Dim Sql As String = "SELECT * FROM tblDaten"
            Dim Bedingung As String = ""
            Dim Parameter As New List(Of Object)
            Dim Schluessel As IEnumerable(Of Object) = Nothing
            Dim Feld As String = ""
            If Observations IsNot Nothing AndAlso Observations.GUIDs.Count > 0 Then
                Schluessel = Observations.GUIDs : Feld = "GUID_Daten"
            ElseIf Observations_IDs IsNot Nothing AndAlso Observations_IDs.Count > 0 Then
                Schluessel = Observations_IDs.Cast(Of Object) : Feld = "ID_Daten"
            ElseIf GUID_Parents IsNot Nothing AndAlso GUID_Parents.GUIDs.Count > 0 Then
                Schluessel = GUID_Parents.GUIDs : Feld = "GUID_Ort"
            End If
            Dim Ergebnis As DataTable = Nothing
            If Schluessel Is Nothing Then
                Ergebnis = DbQuery(Application, Sql)
            Else
                ' In blocks of 500 parameters.
                Dim Liste = Schluessel.ToList
                For i = 0 To Liste.Count - 1 Step 500
                    Dim Teil = Liste.Skip(i).Take(500).ToList
                    Dim p As New List(Of Object)
                    For j = 0 To Teil.Count - 1
                        p.Add("@k" & j) : p.Add(Teil(j))
                    Next
                    Dim dt = DbQuery(Application, Sql & " WHERE " & Feld & " IN (" & String.Join(",", Enumerable.Range(0, Teil.Count).Select(Function(j) "@k" & j)) & ")", p.ToArray)
                    If Ergebnis Is Nothing Then Ergebnis = dt Else Ergebnis.Merge(dt)
                Next
            End If
            If Felder IsNot Nothing AndAlso Felder.Count > 0 Then
                Dim Behalten = Felder.Where(Function(n) Ergebnis.Columns.Contains(n)).ToList
                If Behalten.Count > 0 Then Ergebnis = Ergebnis.DefaultView.ToTable(False, Behalten.ToArray)
            End If
            Ergebnis.TableName = "Beobachtung"
            Return Ergebnis
        End Function

        ''' <summary>Writes the file; sAction gets the reason when nothing could be written.</summary>
        Public Function StartExport(ByRef sAction As String, IsTest As Boolean) As Boolean
            sAction = ""
            If Application Is Nothing Then sAction = "Keine Datenbank geöffnet." : Return False
            If Format() = eFormat.Keins Then
                sAction = "Der Exporttyp " & Type.ToString & " wird in dieser Version nicht unterstützt."
                Return False
            End If
            If FileName.Trim = "" Then sAction = "Es wurde keine Zieldatei angegeben." : Return False
            RaiseEvent ShowWaitBar("Daten werden exportiert... Bitte warten...")
            Try
                Dim Felder As List(Of String) = Nothing
                If Format() = eFormat.Shape Then
                    Felder = Properties_Export_Shape_Beobachtungen.ShapeFieldList
                ElseIf Format() = eFormat.Excel Then
                    Felder = Properties_Export_Excel_Beobachtungen.ShapeFieldList
                End If
                Dim Daten = LeseDaten(Felder)
                ' The writers need their own file extension.
                Dim Endung As String = IO.Path.GetExtension(FileName).ToLowerInvariant
                If Format() = eFormat.Excel AndAlso Endung <> ".xlsx" AndAlso Endung <> ".xlsm" Then FileName = IO.Path.ChangeExtension(FileName, ".xlsx")
                If Format() = eFormat.Shape AndAlso Endung <> ".shp" Then FileName = IO.Path.ChangeExtension(FileName, ".shp")
                Dim Ordner = IO.Path.GetDirectoryName(IO.Path.GetFullPath(FileName))
                If Not IO.Directory.Exists(Ordner) Then IO.Directory.CreateDirectory(Ordner)
                Select Case Format()
                    Case eFormat.Excel : WriteExcel(Daten, FileName)
                    Case eFormat.Csv : WriteCsv(Daten, FileName)
                    Case eFormat.Json : WriteJson(Daten, FileName)
                    Case eFormat.Xml : WriteXml(Daten, FileName)
                    Case eFormat.Shape
                        If Not Daten.Columns.Contains("xWGS84") OrElse Not Daten.Columns.Contains("yWGS84") Then
                            sAction = "Für den Shape-Export werden die Felder xWGS84 und yWGS84 benötigt."
                            Return False
                        End If
                        If WriteShape(Daten, FileName, "xWGS84", "yWGS84") = 0 Then
                            sAction = "Keine der Beobachtungen hat Koordinaten; es wurde keine Shape-Datei geschrieben."
                            Return False
                        End If
                End Select
                Return True
            Catch ex As Exception
                sAction = ex.Message
                Return False
            Finally
                RaiseEvent CloseWaitBar()
            End Try
        End Function

    End Class

End Namespace
