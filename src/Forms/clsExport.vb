Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Interfaces.clsEnums
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.Interfaces

    ''' <summary>Field list of a file export; ToText gives it as JSON (for worker items).</summary>
    Public Class clsExportFieldList
        Inherits List(Of String)

        ''' <summary>
        ''' Serializes a plain list copy as a JSON array of strings, so {"GUID_Daten","Jahr"}
        ''' becomes ["GUID_Daten","Jahr"]. The array is spread over indented lines when Eingerueckt
        ''' is True.
        ''' </summary>
        Public Function ToText(Eingerueckt As Boolean) As String
            Return System.Text.Json.JsonSerializer.Serialize(Me.ToList, New System.Text.Json.JsonSerializerOptions With {.WriteIndented = Eingerueckt})
        End Function
    End Class

    Public Class clsExport_MBFiles_Properties
        ''' <summary>
        ''' The integer values are fixed explicitly, so stored or passed values keep their meaning
        ''' if members are reordered.
        ''' </summary>
        Public Enum eExportType As Integer
            Standard = 0
            FeldOrnitho = 1
        End Enum
        Public Property ExportType As eExportType = eExportType.Standard
    End Class

    Public Class clsExport_MBCS_Properties
        ''' <summary>
        ''' ShowAssistent sets this only for the JSON_Bats_FS type. StartExport reads none of these
        ''' settings.
        ''' </summary>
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
        ''' <summary>
        ''' Set by ShowAssistent when the service checkbox is ticked for Excel_Observations or
        ''' Shape_Observations respectively.
        ''' </summary>
        Public Property AddWorkerItems As Boolean
        Public Property IsUseVerwendung As Boolean
        Public Property IsExportBehoerdenintern As Boolean
        Public Property IsUseHerausgabe As Boolean
        ''' <summary>Columns of tblDaten to export (empty = all).</summary>
        Public Property ShapeFieldList As New clsExportFieldList
        ''' <summary>
        ''' Only ShapeFieldList and Geopackage_LayerName are read by StartExport.
        ''' </summary>
        Public Property FehlendeGenauigkeit As Integer
        Public Property Genauigkeit As Integer
        ''' <summary>
        ''' Read from the Shape settings object for GeoPackage files; empty gives the layer
        ''' "Beobachtungen".
        ''' </summary>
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
    ''' writes Excel (.xlsx), CSV (;), JSON, XML, a point Shape file or GeoPackage (WGS 84), KML, GPX, GML or a
    ''' MultiBaseCS exchange file (.mbs), or uploads them as CSV to an online portal or as Excel to the
    ''' FTP server (Insectis); Access files need Windows and MariaDB a server, both are refused with a message. The records are
    ''' Observations (GUIDs), Observations_IDs or GUID_Parents (observations of those places);
    ''' none given means the whole database.
    ''' </summary>
    Public Class clsExport

        ''' <summary>
        ''' The file family drives the save dialog filter, the forced file extension and the writer
        ''' StartExport calls. Keins, Access and MariaDB make StartExport stop with a message.
        ''' </summary>
        Private Enum eFormat
            Keins
            Excel
            Csv
            Json
            Xml
            Shape
            Mbs
            Portal
            Kml
            Gpx
            Gml
            Access
            GeoPackage
            Ftp
            MariaDB
        End Enum

        ''' <summary>Name of the online portal of the export type on the portal server ("" = no portal).</summary>
        Private Function Portal() As String
            ' Format checks this first, so a portal type is uploaded even if its name would match
            ' a file family. Any other type gives "".
            Select Case Type
                Case eExportTypes.Naturgucker : Return "naturgucker"
                Case eExportTypes.Ornitho : Return "ornitho"
                Case eExportTypes.Werbeo : Return "werbeo"
                Case eExportTypes.MultiBaseCSCloud : Return "multibasecs-cloud"
                Case eExportTypes.MultiBaseCS_Online : Return "multibasecs-online"
                Case eExportTypes.Coleokat : Return "coleokat"
                Case eExportTypes.Batlas : Return "batlas"
            End Select
            Return ""
        End Function

        ''' <summary>
        ''' Raised only after all checks in StartExport pass. Returns before that point raise
        ''' neither event.
        ''' </summary>
        Public Event ShowWaitBar(Caption As String)
        Public Event CloseWaitBar()

        ''' <summary>
        ''' Owner window of the assistant dialog.
        ''' </summary>
        Public Property Eigentuemer As Form
        Public Property Application As clsApplication
        Public Property Type As eExportTypes
        Public Property ShowProgress As Boolean
        ''' <summary>
        ''' A local path, or for portal and FTP exports the URL that ShowAssistent builds from the
        ''' settings.
        ''' </summary>
        Public Property FileName As String = ""
        ''' <summary>
        ''' Chosen in the assistant. LeseDaten picks its records from the three collections below,
        ''' not from this value.
        ''' </summary>
        Public Property DataSourceMode As eDataSourceMode = eDataSourceMode.Liste_Alle_Eintraege
        Public Property IsShowExportLogsForm As Boolean = True
        ''' <summary>Coordinate system asked for (passed on to worker items); this export writes the stored WGS 84 coordinates (4326).</summary>
        Public Property EPSG As Integer = 4326
        ''' <summary>
        ''' LeseDaten uses only the first non-empty one in this order: Observations, then
        ''' Observations_IDs, then GUID_Parents.
        ''' </summary>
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

        ''' <summary>
        ''' Explicit types are matched first and then prefixes of the enum member name. Order
        ''' matters: Importvorlage_Access_Beobachtungen is caught as Access before the
        ''' Contains("Excel") test, while Importvorlage_Excel_Orte falls through to Excel.
        ''' </summary>
        Private Function Format() As eFormat
            If Portal() <> "" Then Return eFormat.Portal
            Select Case Type
                Case eExportTypes.MultiBaseCS
                    Return eFormat.Mbs
                Case eExportTypes.KML : Return eFormat.Kml
                Case eExportTypes.GPX : Return eFormat.Gpx
                Case eExportTypes.GML : Return eFormat.Gml
                Case eExportTypes.Access_Observations, eExportTypes.Importvorlage_Access_Beobachtungen : Return eFormat.Access
                Case eExportTypes.GeoPackage : Return eFormat.GeoPackage
                Case eExportTypes.FTP_Insectis : Return eFormat.Ftp
                Case eExportTypes.MariaDB_Observations, eExportTypes.MariaDB_Nest_Observations : Return eFormat.MariaDB
                Case eExportTypes.Sorter
                    ' The code names no file or target for this type (only Alt+A calls it).
                    Return eFormat.Keins
            End Select
            ' The enum member name, for example Shape_Observations, which starts with Shape and so
            ' gives Shape.
            Dim Name As String = Type.ToString
            If Name.StartsWith("Shape") Then Return eFormat.Shape
            If Name.StartsWith("JSON") Then Return eFormat.Json
            If Name.StartsWith("XML") Then Return eFormat.Xml
            If Name.StartsWith("CSV") Then Return eFormat.Csv
            If Name.Contains("Excel") Then Return eFormat.Excel
            ' These names are written as CSV files.
            If Name.StartsWith("FELDORNI") OrElse Name.StartsWith("eBirdBase") Then Return eFormat.Csv
            Return eFormat.Keins
        End Function

        ''' <summary>
        ''' Filter for the SaveFileDialog; formats without their own entry offer all files.
        ''' </summary>
        Private Function Dateifilter() As String
            Select Case Format()
                Case eFormat.Excel : Return "Microsoft Excel-Dateien (*.xlsx)|*.xlsx"
                Case eFormat.Csv : Return "CSV-Dateien (*.csv)|*.csv"
                Case eFormat.Json : Return "JSON-Dateien (*.json)|*.json"
                Case eFormat.Xml : Return "XML-Dateien (*.xml)|*.xml"
                Case eFormat.Shape : Return "Shape-Dateien (*.shp)|*.shp"
                Case eFormat.Mbs : Return "MultiBaseCS-Datenbanken (*.mbs)|*.mbs"
                Case eFormat.Kml : Return "KML-Dateien (*.kml)|*.kml"
                Case eFormat.Gpx : Return "GPX-Dateien (*.gpx)|*.gpx"
                Case eFormat.Gml : Return "GML-Dateien (*.gml)|*.gml"
                Case eFormat.GeoPackage : Return "GeoPackage-Dateien (*.gpkg)|*.gpkg"
            End Select
            Return "Alle Dateien (*.*)|*.*"
        End Function

        ''' <summary>Asks for the target file and the records; False on cancel. A set FileName in a test run needs no dialog.</summary>
        Public Function ShowAssistent() As Boolean
            ' Without an open application the assistant ends as cancelled.
            If Application Is Nothing Then Return False
            ' Access files, MariaDB databases and unknown types are not written here; StartExport says why.
            If Format() = eFormat.Access OrElse Format() = eFormat.MariaDB OrElse Format() = eFormat.Keins Then Return True
            ' A portal export goes to its portal on the portal server of the settings.
            If Format() = eFormat.Portal Then
                ' A server value "S/" becomes "S/portal/" plus the portal name. An empty setting
                ' leaves FileName empty, which StartExport reports.
                Dim Server = Application.Version.INIFileData.PortalServerURL.TrimEnd("/"c)
                FileName = If(Server = "", "", Server & "/portal/" & Portal())
            ElseIf Format() = eFormat.Ftp Then
                ' The Insectis export goes as an Excel file to the FTP server of the settings.
                Dim Server = Application.Version.INIFileData.FtpServerURL.TrimEnd("/"c)
                ' The file name carries the local time to the second, so each run writes a new
                ' file on the server.
                FileName = If(Server = "", "", Server & "/Insectis_" & Now.ToString("yyyyMMdd_HHmmss") & ".xlsx")
            ElseIf FileName.Contains("://") Then
                ' A URL left over from an earlier online export is dropped so it is not used as a
                ' local path.
                FileName = ""
            End If
            ' Test runs show no dialog and succeed only when a target is already set.
            If Application.TestLauf OrElse Application.TestLaufUnbeaufsichtigt Then Return FileName <> ""
            ' Its order matches the combo box items, so the selected index maps back to the mode.
            Dim Quellen As eDataSourceMode() = {eDataSourceMode.Liste_Alle_Eintraege, eDataSourceMode.ausgewaehlteBeobachtungen, eDataSourceMode.Datenbank}
            Using f As New Form
                Dim Felder = InitDialog(f, "Export", 480, 230, "Exportieren")
                Dim Online = Format() = eFormat.Portal OrElse Format() = eFormat.Ftp
                Dim txtDatei = AddField(Felder, If(Online, If(Format() = eFormat.Ftp, "FTP-Server:", "Portal:"), "Zieldatei:"), New TextBox With {.Text = FileName, .ReadOnly = Online})
                Dim btnDatei As New Button With {.Text = "Durchsuchen...", .AutoSize = True, .Visible = Not Online}
                Felder.Controls.Add(btnDatei)
                Dim cboQuelle = AddField(Felder, "Datensätze:", New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList})
                cboQuelle.Items.AddRange({"Alle Einträge der Liste", "Ausgewählte Beobachtungen", "Gesamte Datenbank"})
                ' A mode not in the list gives IndexOf -1, which Math.Max turns into the first
                ' item.
                cboQuelle.SelectedIndex = Math.Max(0, Array.IndexOf(Quellen, DataSourceMode))
                cboQuelle.Enabled = ZeigeQuelle
                ' Excel, Shape and bat JSON exports can be handed to the MultiBaseCS service as jobs.
                Dim Auftrag = Type = eExportTypes.Excel_Observations OrElse Type = eExportTypes.Shape_Observations OrElse Type = eExportTypes.JSON_Bats_FS
                Dim chkService = New CheckBox With {.Text = "Als Auftrag an den MultiBaseCS Service übergeben", .AutoSize = True, .Visible = Auftrag}
                Felder.Controls.Add(chkService)
                AddHandler btnDatei.Click,
                    Sub()
                        Using dlg As New SaveFileDialog With {.Filter = Dateifilter(), .FileName = txtDatei.Text, .OverwritePrompt = True}
                            If dlg.ShowDialog(f) = DialogResult.OK Then txtDatei.Text = dlg.FileName
                        End Using
                    End Sub
                ' The dialog closes with OK only when a name was typed or the target is online.
                ' Otherwise a click on OK leaves it open.
                AddHandler OkButton(f).Click, Sub() If txtDatei.Text.Trim <> "" OrElse Online Then f.DialogResult = DialogResult.OK
                If f.ShowDialog(Eigentuemer) <> DialogResult.OK Then Return False
                FileName = txtDatei.Text.Trim
                DataSourceMode = Quellen(cboQuelle.SelectedIndex)
                If Auftrag Then
                    ' All three flags are assigned, so the two not matching the type are reset to
                    ' False.
                    Properties_Export_Excel_Beobachtungen.AddWorkerItems = chkService.Checked AndAlso Type = eExportTypes.Excel_Observations
                    Properties_Export_Shape_Beobachtungen.AddWorkerItems = chkService.Checked AndAlso Type = eExportTypes.Shape_Observations
                    Properties_Export_MBCS_MultiBaseCS.AddWorkerItems = chkService.Checked AndAlso Type = eExportTypes.JSON_Bats_FS
                End If
            End Using
            Return True
        End Function

        ''' <summary>The observations to export, with the chosen columns.</summary>
        Private Function LeseDaten(Felder As List(Of String)) As DataTable
            ' Every column of tblDaten is read and narrowed below.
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
            ' No keys given means the whole table.
            If Schluessel Is Nothing Then
                Ergebnis = DbQuery(Application, Sql)
            Else
                ' In blocks of 500 parameters.
                Dim Liste = Schluessel.ToList
                ' Keys go in blocks of at most 500 parameters. For 1200 keys there are three
                ' queries with 500, 500 and 200 parameters, merged into the first result.
                For i = 0 To Liste.Count - 1 Step 500
                    Dim Teil = Liste.Skip(i).Take(500).ToList
                    Dim p As New List(Of Object)
                    For j = 0 To Teil.Count - 1
                        p.Add("@k" & j) : p.Add(Teil(j))
                    Next
                    ' Parameters are named @k0, @k1 and so on within each block, and the IN list
                    ' uses the same names.
                    Dim dt = DbQuery(Application, Sql & " WHERE " & Feld & " IN (" & String.Join(",", Enumerable.Range(0, Teil.Count).Select(Function(j) "@k" & j)) & ")", p.ToArray)
                    If Ergebnis Is Nothing Then Ergebnis = dt Else Ergebnis.Merge(dt)
                Next
            End If
            If Felder IsNot Nothing AndAlso Felder.Count > 0 Then
                ' Chosen columns that tblDaten lacks are dropped. The remaining ones keep the
                ' caller's order.
                Dim Behalten = Felder.Where(Function(n) Ergebnis.Columns.Contains(n)).ToList
                ' If none of the chosen columns exists, all columns are kept. Passing False keeps
                ' duplicate rows.
                If Behalten.Count > 0 Then Ergebnis = Ergebnis.DefaultView.ToTable(False, Behalten.ToArray)
            End If
            Ergebnis.TableName = "Beobachtung"
            Return Ergebnis
        End Function

        ''' <summary>Writes the file; sAction gets the reason when nothing could be written.</summary>
        Public Function StartExport(ByRef sAction As String, IsTest As Boolean) As Boolean
            ' The checks below run in a fixed order, and each one leaves its own message in
            ' sAction.
            sAction = ""
            If Application Is Nothing Then sAction = "Keine Datenbank geöffnet." : Return False
            If Format() = eFormat.Access Then
                sAction = "Microsoft Access-Datenbanken (.mdb, .accdb) werden über den Access-Datenbanktreiber (OLE DB) von Windows geschrieben; er steht hier nicht zur Verfügung."
                Return False
            End If
            If Format() = eFormat.MariaDB Then
                sAction = "Der Export in eine MariaDB-Datenbank braucht einen MariaDB-Server; es wurde keiner gefunden."
                Return False
            End If
            If Format() = eFormat.Keins Then
                sAction = "Der Exporttyp " & Type.ToString & " wird in dieser Version nicht unterstützt."
                Return False
            End If
            ' The portal and FTP checks come first so an online target gets a more precise message
            ' than "no target file".
            If Format() = eFormat.Portal AndAlso FileName.Trim = "" Then sAction = "Die Adresse der Online-Portale fehlt (PortalServerURL in MultiBaseCS.ini oder MULTIBASECS_PORTALSERVER)." : Return False
            If Format() = eFormat.Ftp AndAlso FileName.Trim = "" Then sAction = "Die Adresse des FTP-Servers fehlt (FtpServerURL in MultiBaseCS.ini oder MULTIBASECS_FTPSERVER)." : Return False
            If FileName.Trim = "" Then sAction = "Es wurde keine Zieldatei angegeben." : Return False
            RaiseEvent ShowWaitBar("Daten werden exportiert... Bitte warten...")
            Try
                Dim Felder As List(Of String) = Nothing
                ' Shape and GeoPackage share the Shape settings and Excel uses its own. All other
                ' formats export every column.
                If Format() = eFormat.Shape OrElse Format() = eFormat.GeoPackage Then
                    Felder = Properties_Export_Shape_Beobachtungen.ShapeFieldList
                ElseIf Format() = eFormat.Excel Then
                    Felder = Properties_Export_Excel_Beobachtungen.ShapeFieldList
                End If
                ' The data is read first even for import templates, which then replace it.
                Dim Daten = LeseDaten(Felder)
                ' An import template is the header of the table its import fills.
                If Type.ToString.StartsWith("Importvorlage") Then
                    ' WHERE 1=0 gives the table's columns with no rows, so the template is just a
                    ' header.
                    Daten = DbQuery(Application, If(Type = eExportTypes.Importvorlage_Excel_Orte, "SELECT * FROM tblGeometrie WHERE 1=0", "SELECT * FROM tblDaten WHERE 1=0"))
                    For Each Intern In {"ID_Daten", "GUID_Import", "Flag_LastImport"}
                        If Daten.Columns.Contains(Intern) Then Daten.Columns.Remove(Intern)
                    Next
                End If
                ' Online exports get no extension fixing and no folder creation.
                If Format() = eFormat.Portal Then
                    UploadCsv(Daten, FileName)
                    Return True
                End If
                If Format() = eFormat.Ftp Then
                    UploadExcel(Daten, FileName)
                    Return True
                End If
                ' The writers need their own file extension.
                Dim Endung As String = IO.Path.GetExtension(FileName).ToLowerInvariant
                If Format() = eFormat.Excel AndAlso Endung <> ".xlsx" AndAlso Endung <> ".xlsm" Then FileName = IO.Path.ChangeExtension(FileName, ".xlsx")
                If Format() = eFormat.Shape AndAlso Endung <> ".shp" Then FileName = IO.Path.ChangeExtension(FileName, ".shp")
                If Format() = eFormat.GeoPackage AndAlso Endung <> ".gpkg" Then FileName = IO.Path.ChangeExtension(FileName, ".gpkg")
                If Format() = eFormat.Mbs AndAlso Endung <> ".mbs" AndAlso Endung <> ".mbce" AndAlso Endung <> ".mbcex" Then FileName = IO.Path.ChangeExtension(FileName, ".mbs")
                ' The extension comes from the enum name: Kml gives ".kml", Gpx ".gpx", Gml
                ' ".gml".
                If (Format() = eFormat.Kml OrElse Format() = eFormat.Gpx OrElse Format() = eFormat.Gml) AndAlso Endung <> "." & Format().ToString.ToLowerInvariant Then FileName = IO.Path.ChangeExtension(FileName, "." & Format().ToString.ToLowerInvariant)
                ' GetFullPath resolves a relative name against the current directory first, so the
                ' folder created is the one the writer will use.
                Dim Ordner = IO.Path.GetDirectoryName(IO.Path.GetFullPath(FileName))
                If Not IO.Directory.Exists(Ordner) Then IO.Directory.CreateDirectory(Ordner)
                Select Case Format()
                    Case eFormat.Excel : WriteExcel(Daten, FileName)
                    Case eFormat.Csv : WriteCsv(Daten, FileName)
                    Case eFormat.Json : WriteJson(Daten, FileName)
                    Case eFormat.Xml : WriteXml(Daten, FileName)
                    Case eFormat.Mbs : WriteSQLite(Daten, FileName, "tblDaten")
                    Case eFormat.Kml, eFormat.Gpx, eFormat.Gml
                        ' A result of 0 is reported as no coordinates, and the export counts as
                        ' failed.
                        If WriteGeoXml(Daten, FileName, Format().ToString.ToLowerInvariant) = 0 Then
                            sAction = "Keine der Beobachtungen hat Koordinaten; es wurde keine Datei geschrieben."
                            Return False
                        End If
                    Case eFormat.Shape, eFormat.GeoPackage
                        Dim Art = If(Format() = eFormat.Shape, "Shape", "GeoPackage")
                        ' The columns may be missing because the ShapeFieldList left them out.
                        If Not Daten.Columns.Contains("xWGS84") OrElse Not Daten.Columns.Contains("yWGS84") Then
                            sAction = "Für den " & Art & "-Export werden die Felder xWGS84 und yWGS84 benötigt."
                            Return False
                        End If
                        Dim Ebene = If(Properties_Export_Shape_Beobachtungen.Geopackage_LayerName = "", "Beobachtungen", Properties_Export_Shape_Beobachtungen.Geopackage_LayerName)
                        ' The layer name is passed only to the GeoPackage writer.
                        If If(Format() = eFormat.Shape, WriteShape(Daten, FileName, "xWGS84", "yWGS84"), WriteGeoPackage(Daten, FileName, Ebene, "xWGS84", "yWGS84")) = 0 Then
                            sAction = "Keine der Beobachtungen hat Koordinaten; es wurde keine " & Art & "-Datei geschrieben."
                            Return False
                        End If
                End Select
                Return True
            Catch ex As Exception
                ' The exception text is what the caller gets as the reason.
                sAction = ex.Message
                Return False
            Finally
                ' Runs on every exit from the Try block, including the early Returns inside it, so
                ' CloseWaitBar always follows ShowWaitBar.
                RaiseEvent CloseWaitBar()
            End Try
        End Function

    End Class

End Namespace
