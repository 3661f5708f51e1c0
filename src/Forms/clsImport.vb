Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Interfaces.clsEnums
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.Interfaces

    ''' <summary>
    ''' Import engine. Observations come from an Excel file (.xlsx, first sheet, first row = column
    ''' names), a CSV file, a Shape file, an online portal (CSV from the portal server), an XML file
    ''' or a MultiBaseCS exchange database (.mbs/.mbce/.mbcex, its tblDaten); columns whose
    ''' names match a column of tblDaten (of tblGeometrie for a file of places) are taken over. Every run writes one tblImporte record;
    ''' the imported rows carry its GUID_Import and Flag_LastImport = 1. Reference list files
    ''' (a SQLite file) update the reference tables the database has.
    ''' </summary>
    Public Class clsImport

        ''' <summary>One error of a run.</summary>
        Public Class clsImportError
            Public Property ErrorMsg As String = ""
            Public Sub New(Msg As String)
                ErrorMsg = Msg
            End Sub
        End Class

        Public Class clsImport_MBCS_Properties
            ''' <summary>Kept for the MultiBaseCS import types; the rows are always stored as observations.</summary>
            Public Property ImportStorageAsDataset As Boolean = True
        End Class

        Public Class clsImport_Insectis_Properties
            Public Property Type As eTypeInsectis
        End Class

        Public Class clsImport_Table_Properties
            Public Property Table_Type As eInterfaceTableType
        End Class

        ''' <summary>
        ''' The engine opens no message box itself; the host window handles these events to show the
        ''' wait bar and the messages, and only ShowAssistent and WaehleDatei open their own
        ''' dialogs.
        ''' </summary>
        Public Event ShowWaitBar(Caption As String)
        Public Event CloseWaitBar()
        Public Event ShowMsgBox_Info(Hauptanweisung As String, InfoText As String)
        Public Event ShowMsgBox_Error(Hauptanweisung As String, ErrorText As String)

        ''' <summary>
        ''' Owner window of the modal dialogs shown by ShowAssistent and WaehleDatei.
        ''' </summary>
        Public Property Eigentuemer As Form
        Public Property Application As clsApplication
        ''' <summary>
        ''' Type chooses the path: the two reference list types go to ImportiereReferenzen, the
        ''' portal types get a portal URL in place of a file, and all other types read files into
        ''' tblDaten or tblGeometrie.
        ''' </summary>
        Public Property Type As eImportTypes
        ''' <summary>
        ''' These three flags are read only in Meldungen; ShowImportStat adds the skipped and faulty
        ''' row counts to the success message.
        ''' </summary>
        Public Property ShowImportErrors As Boolean = True
        Public Property ShowImportStat As Boolean = True
        Public Property ShowImportResultMsgBox As Boolean = True
        ''' <summary>Stops at the first faulty row and rolls the whole run back.</summary>
        Public Property FailOnError As Boolean = True
        ''' <summary>
        ''' With False, StartImport writes outside a transaction, so rows written before a stop stay
        ''' in the database, together with the tblImporte record whose Flag_Commit is still False.
        ''' </summary>
        Public Property UseTransaction As Boolean = True
        ''' <summary>
        ''' FileNames wins over FileName whenever it has at least one entry (see Dateien).
        ''' </summary>
        Public Property FileName As String = ""
        Public Property FileNames As String()
        Public ReadOnly Property Properties_Import_MBCS_MultiBaseCS As New clsImport_MBCS_Properties
        Public ReadOnly Property Properties_Import_Insectis As New clsImport_Insectis_Properties
        Public ReadOnly Property Properties_Import_Table As New clsImport_Table_Properties
        ''' <summary>
        ''' Set only by ShowAssistent; StartImport does not reset it.
        ''' </summary>
        Public ReadOnly Property IsCanceled As Boolean
        ''' <summary>
        ''' Cleared at the start of each StartImport; it holds both the row errors and the message
        ''' of any exception that ends a run.
        ''' </summary>
        Public ReadOnly Property ImportErrors As New List(Of clsImportError)
        ''' <summary>Number of observations written by the last run.</summary>
        Public ReadOnly Property ImportedCount As Integer
        ''' <summary>
        ''' Rows whose key was already in the target table; reset by StartImport and reported by
        ''' Meldungen.
        ''' </summary>
        Private _Uebersprungen As Integer

        ''' <summary>
        ''' Returns a one-element array with FileName when FileNames is empty, so the result can be
        ''' {""}; callers test every entry for blank rather than the array length.
        ''' </summary>
        Private Function Dateien() As String()
            If FileNames IsNot Nothing AndAlso FileNames.Length > 0 Then Return FileNames
            Return {FileName}
        End Function

        ''' <summary>
        ''' Both reference types skip the file choice and the column preview and are written by
        ''' ImportiereReferenzen.
        ''' </summary>
        Private Function IstReferenzImport() As Boolean
            Return Type = eImportTypes.Referenzlisten OrElse Type = eImportTypes.eImportTypeReferenceListUpdate
        End Function

        ''' <summary>
        ''' Shows which columns of the file are taken over; False when the user cancels. Without a
        ''' window to show it on (test run) it returns True at once.
        ''' </summary>
        Public Function ShowAssistent() As Boolean
            If Application Is Nothing Then Return False
            ' Portal imports read the portal on the portal server of the settings.
            If Portal() <> "" AndAlso Dateien().All(Function(d) If(d, "").Trim = "") Then
                Dim Server = Application.Version.INIFileData.PortalServerURL.TrimEnd("/"c)
                If Server = "" Then
                    RaiseEvent ShowMsgBox_Error("Kein Portal-Server eingerichtet", "Die Adresse der Online-Portale fehlt (PortalServerURL in MultiBaseCS.ini oder MULTIBASECS_PORTALSERVER).")
                    _IsCanceled = True
                    Return False
                End If
                FileName = Server & "/portal/" & Portal()
            End If
            ' Types whose file the main window does not ask for (e.g. the universal import) choose it here.
            If Not IstReferenzImport() AndAlso Dateien().All(Function(d) If(d, "").Trim = "") AndAlso Not WaehleDatei() Then
                _IsCanceled = True
                Return False
            End If
            ' Reference imports and test runs return before the preview, so their files are not
            ' read here.
            If IstReferenzImport() OrElse Application.TestLauf OrElse Application.TestLaufUnbeaufsichtigt Then Return True
            Dim Zeilen As New List(Of String)
            Try
                ' Each file is read in full here for the preview and read again by
                ' ImportiereBeobachtungen.
                For Each Datei In Dateien()
                    Dim dt = LeseDatei(Datei)
                    ' The file's columns are split by whether Ziel holds their name: a place file
                    ' is matched against tblGeometrie, any other file against tblDaten.
                    Dim Ziel = DbColumns(Application, If(IstOrtsdatei(dt), "tblGeometrie", "tblDaten"))
                    Dim Treffer = dt.Columns.Cast(Of DataColumn).Where(Function(c) Ziel.Contains(c.ColumnName)).Select(Function(c) c.ColumnName).ToList
                    Dim Rest = dt.Columns.Cast(Of DataColumn).Where(Function(c) Not Ziel.Contains(c.ColumnName)).Select(Function(c) c.ColumnName).ToList
                    Zeilen.Add(IO.Path.GetFileName(Datei) & ": " & dt.Rows.Count & " Zeilen")
                    Zeilen.Add("  übernommen: " & If(Treffer.Count = 0, "-", String.Join(", ", Treffer)))
                    If Rest.Count > 0 Then Zeilen.Add("  nicht zugeordnet: " & String.Join(", ", Rest))
                Next
            Catch ex As Exception
                RaiseEvent ShowMsgBox_Error("Die Datei kann nicht gelesen werden", ex.Message)
                Return False
            End Try
            Using f As New Form
                Dim Felder = InitDialog(f, "Import", 520, 360, "Importieren")
                AddField(Felder, "Folgende Daten werden importiert:", New TextBox With {.Multiline = True, .ReadOnly = True, .Height = 240,
                                                                                        .ScrollBars = ScrollBars.Vertical, .Text = String.Join(vbCrLf, Zeilen)})
                ' The OK handler sets DialogResult, which closes the modal form; closing it any
                ' other way counts as a cancel.
                AddHandler OkButton(f).Click, Sub() f.DialogResult = DialogResult.OK
                If f.ShowDialog(Eigentuemer) <> DialogResult.OK Then
                    _IsCanceled = True
                    Return False
                End If
            End Using
            Return True
        End Function

        ''' <summary>Asks for the file to import (Excel, CSV, Shape or a MultiBaseCS database); False on cancel.</summary>
        Private Function WaehleDatei() As Boolean
            Using f As New Form
                Dim Felder = InitDialog(f, "Import", 480, 150, "Weiter")
                Dim txtDatei = AddField(Felder, "Datei mit Beobachtungen oder Orten (*.xlsx, *.csv, *.shp, *.mbs):", New TextBox)
                Dim btnDatei As New Button With {.Text = "Durchsuchen...", .AutoSize = True}
                Felder.Controls.Add(btnDatei)
                AddHandler btnDatei.Click,
                    Sub()
                        Using dlg As New OpenFileDialog With {.Filter = "Microsoft Excel-Dateien (*.xlsx)|*.xlsx|CSV-Dateien (*.csv;*.txt)|*.csv;*.txt|Shape-Dateien (*.shp)|*.shp|MultiBaseCS-Datenbanken (*.mbs)|*.mbs|Alle Dateien (*.*)|*.*", .CheckFileExists = True}
                            If dlg.ShowDialog(f) = DialogResult.OK Then txtDatei.Text = dlg.FileName
                        End Using
                    End Sub
                ' OK closes the dialog only when the typed path exists; otherwise the click does
                ' nothing and the dialog stays open.
                AddHandler OkButton(f).Click, Sub() If IO.File.Exists(txtDatei.Text.Trim) Then f.DialogResult = DialogResult.OK
                If f.ShowDialog(Eigentuemer) <> DialogResult.OK Then Return False
                ' FileNames is cleared so that Dateien returns just the chosen file.
                FileName = txtDatei.Text.Trim
                FileNames = Nothing
            End Using
            Return True
        End Function

        ''' <summary>Name of the online portal of the import type on the portal server ("" = a file import).</summary>
        Private Function Portal() As String
            ' Any type not listed returns "", which makes it a file import.
            Select Case Type
                Case eImportTypes.eImportTypeNaturgucker : Return "naturgucker"
                Case eImportTypes.eImportTypeOrnitho : Return "ornitho"
                Case eImportTypes.eImportTypeArtenfinder : Return "artenfinder"
                Case eImportTypes.eImportTypeWerBeo : Return "werbeo"
                Case eImportTypes.eImportTypeInsektenPortale : Return "insekten"
                Case eImportTypes.eImportTypeMultiBaseCSCloud : Return "multibasecs-cloud"
                Case eImportTypes.eImportTypeMultiBaseCS_Online : Return "multibasecs-online"
            End Select
            Return ""
        End Function

        ''' <summary>
        ''' A URL is tested before the extension, so a portal address is always read as CSV.
        ''' </summary>
        Private Shared Function LeseDatei(Datei As String) As DataTable
            If Datei.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse Datei.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then Return ReadCsvUrl(Datei)
            ' The extension is compared in lower case, so ".XLSX" and ".xlsx" are the same.
            Select Case IO.Path.GetExtension(Datei).ToLowerInvariant
                Case ".xlsx", ".xlsm"
                    Return ReadExcel(Datei)
                Case ".csv", ".txt"
                    Return ReadCsv(Datei)
                ' Database files give only their tblDaten table.
                Case ".mbs", ".db", ".sqlite", ".mbce", ".mbcex"
                    Return ReadSQLiteTable(Datei, "tblDaten")
                Case ".xml"
                    Return ReadXml(Datei)
                Case ".shp"
                    Return ReadShape(Datei)
                Case ".mdb", ".accdb"
                    ' These exceptions reach the caller: ShowAssistent shows them in an error box,
                    ' while in ImportiereBeobachtungen they fall outside the per-row Try and end
                    ' the whole run in StartImport's Catch.
                    Throw New NotSupportedException("Microsoft Access-Datenbanken (.mdb, .accdb) werden über den Access-Datenbanktreiber (OLE DB) von Windows gelesen; er steht hier nicht zur Verfügung.")
                Case Else
                    Throw New NotSupportedException("Das Dateiformat " & IO.Path.GetExtension(Datei) & " wird nicht unterstützt.")
            End Select
        End Function

        ''' <summary>Runs the import of all files in one transaction (if UseTransaction).</summary>
        Public Function StartImport() As eImportResult
            ImportErrors.Clear()
            _ImportedCount = 0
            _Uebersprungen = 0
            ' Without an application the run fails before any event is raised or message shown.
            If Application Is Nothing Then Return eImportResult.eImportFailed
            ' A local copy that is set False once the transaction has ended normally, so the Catch
            ' does not end it a second time if CloseWaitBar handlers or Meldungen throw.
            Dim Transaktion As Boolean = UseTransaction
            RaiseEvent ShowWaitBar("Daten werden importiert... Bitte warten...")
            Try
                If Transaktion Then DbBeginTransaction(Application)
                Dim Ok As Boolean
                If IstReferenzImport() Then
                    ' Only the first file is used and the tables are not emptied first.
                    Ok = ImportiereReferenzen(Dateien()(0), False)
                Else
                    Ok = ImportiereBeobachtungen()
                End If
                ' The transaction is ended with the run's result, the same call the Catch makes
                ' with False.
                If Transaktion Then DbEndTransaction(Ok)
                Transaktion = False
                RaiseEvent CloseWaitBar()
                Meldungen(Ok)
                Return If(Ok, eImportResult.eImportSucceed, eImportResult.eImportFailed)
            Catch ex As Exception
                If Transaktion Then DbEndTransaction(False)
                RaiseEvent CloseWaitBar()
                ImportErrors.Add(New clsImportError(ex.Message))
                Meldungen(False)
                Return eImportResult.eImportFailed
            End Try
        End Function

        ''' <summary>
        ''' The error box lists at most 20 messages; with 25 errors it shows 20 lines and then "...
        ''' (25 Fehler)". The success box appears only for observation imports.
        ''' </summary>
        Private Sub Meldungen(Ok As Boolean)
            If ShowImportErrors AndAlso ImportErrors.Count > 0 Then
                RaiseEvent ShowMsgBox_Error("Fehler beim Import", String.Join(vbCrLf, ImportErrors.Take(20).Select(Function(e) e.ErrorMsg)) &
                                            If(ImportErrors.Count > 20, vbCrLf & "... (" & ImportErrors.Count & " Fehler)", ""))
            End If
            If Ok AndAlso ShowImportResultMsgBox AndAlso Not IstReferenzImport() Then
                RaiseEvent ShowMsgBox_Info("Import abgeschlossen", ImportedCount & " Beobachtungen wurden importiert." &
                                           If(ShowImportStat AndAlso _Uebersprungen > 0, vbCrLf & _Uebersprungen & " Beobachtungen waren schon vorhanden und wurden übersprungen.", "") &
                                           If(ShowImportStat AndAlso ImportErrors.Count > 0, vbCrLf & ImportErrors.Count & " Zeilen wurden wegen Fehlern übersprungen.", ""))
            End If
        End Sub

        ''' <summary>A file of places (the place template: Ortsbezeichnung, no species, no observation key) goes to tblGeometrie.</summary>
        Private Shared Function IstOrtsdatei(dt As DataTable) As Boolean
            ' Columns Ortsbezeichnung, X and Y make a place file; adding ID_Art or GUID_Daten
            ' makes it an observation file.
            Return dt.Columns.Contains("Ortsbezeichnung") AndAlso Not dt.Columns.Contains("ID_Art") AndAlso Not dt.Columns.Contains("GUID_Daten")
        End Function

        ''' <summary>
        ''' The queries with WHERE 1=0 return no rows but the columns with their data types, which
        ''' later decide how Umwandeln converts each value; ID_Daten is left out of the observation
        ''' columns so the database assigns it.
        ''' </summary>
        Private Function ImportiereBeobachtungen() As Boolean
            Dim Ziel As DataTable = DbQuery(Application, "SELECT * FROM tblDaten WHERE 1=0")
            Dim Spalten = Ziel.Columns.Cast(Of DataColumn).Where(Function(c) Not c.ColumnName.Equals("ID_Daten", StringComparison.OrdinalIgnoreCase)).ToList
            Dim HatLastImport = Ziel.Columns.Contains("Flag_LastImport")
            Dim OrtsSpalten = DbQuery(Application, "SELECT * FROM tblGeometrie WHERE 1=0").Columns.Cast(Of DataColumn).ToList

            ' The tblImporte record is stored before any row with Flag_Commit False and is set
            ' True only after every file is done, so a record still False marks a run that did not
            ' reach its end; its GUID_Import is handed to each row after this Store.
            Dim Import As New BaseClasses.clsImport(Application) With {
                .ID_Importtyp = CInt(Type), .DateImport = Now, .Flag_Commit = False,
                .FileName = String.Join(";", Dateien().Select(Function(d) IO.Path.GetFileName(d)))}
            ' The user's GUID is optional: any error while reading it leaves GUID_User unset.
            Try
                Import.GUID_User = CStr(If(Application.User.GUID_User, ""))
            Catch
            End Try
            Import.Store()

            ' The previous run's marker is cleared before this run's rows set it to 1, so only the
            ' rows of the latest run carry Flag_LastImport = 1.
            If HatLastImport Then DbExecute(Application, "UPDATE tblDaten SET Flag_LastImport=0 WHERE Flag_LastImport<>0")

            For Each Datei In Dateien()
                Dim Quelle = LeseDatei(Datei)
                Dim Orte = IstOrtsdatei(Quelle)
                ' The counter starts at 1 and is increased before each row, so the first data row
                ' is reported as row 2, the spreadsheet row below the header.
                Dim Zeilennummer As Integer = 1
                For Each Zeile As DataRow In Quelle.Rows
                    Zeilennummer += 1
                    Try
                        If Orte Then
                            ' Place rows get no Flag_LastImport and are keyed by GUID_Ort.
                            If SchreibeZeile(Zeile, OrtsSpalten, False, Import.GUID_Import, "tblGeometrie", "GUID_Ort") Then _ImportedCount += 1
                        ElseIf SchreibeZeile(Zeile, Spalten, HatLastImport, Import.GUID_Import) Then
                            _ImportedCount += 1
                        End If
                    Catch ex As Exception
                        ImportErrors.Add(New clsImportError(IO.Path.GetFileName(Datei) & ", Zeile " & Zeilennummer & ": " & ex.Message))
                        If FailOnError Then Return False
                    End Try
                Next
            Next

            ' Reached only when no row stopped the run.
            Import.Flag_Commit = True
            Import.Store()
            Return True
        End Function

        ''' <summary>Inserts one source row (an observation, or a place of tblGeometrie); False when its key is already in the database.</summary>
        Private Function SchreibeZeile(Zeile As DataRow, Spalten As List(Of DataColumn), HatLastImport As Boolean, GUID_Import As String,
                                       Optional Tabelle As String = "tblDaten", Optional Schluessel As String = "GUID_Daten") As Boolean
            ' Case-insensitive keys, so a file column "guid_daten" and the key "GUID_Daten" are
            ' the same entry.
            Dim Werte As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For Each c In Spalten
                ' Target columns missing from the file and empty cells are both left out, so the
                ' database fills them itself.
                If Not Zeile.Table.Columns.Contains(c.ColumnName) Then Continue For
                Dim v = Zeile(c.ColumnName)
                If v Is DBNull.Value OrElse v Is Nothing Then Continue For
                Werte(c.ColumnName) = Umwandeln(v, c.DataType, c.ColumnName)
            Next
            ' A row with no usable value returns False and is counted neither as imported nor as
            ' skipped.
            If Werte.Count = 0 Then Return False
            Dim Guid_Daten As String = If(Werte.ContainsKey(Schluessel), CStr(Werte(Schluessel)), "")
            ' A row with a key already in the table counts as skipped; a row without a key gets a
            ' new one, "{" plus an upper-case GUID plus "}", when the target has the key column.
            If Guid_Daten <> "" Then
                If CInt(If(DbScalar(Application, "SELECT COUNT(*) FROM " & Tabelle & " WHERE " & Schluessel & "=@g", "@g", Guid_Daten), 0)) > 0 Then
                    _Uebersprungen += 1
                    Return False
                End If
            ElseIf Spalten.Any(Function(c) c.ColumnName.Equals(Schluessel, StringComparison.OrdinalIgnoreCase)) Then
                Werte(Schluessel) = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
            End If
            ' GUID_Import and Flag_LastImport overwrite any value the file brings for these
            ' columns.
            If Spalten.Any(Function(c) c.ColumnName.Equals("GUID_Import", StringComparison.OrdinalIgnoreCase)) Then Werte("GUID_Import") = GUID_Import
            If HatLastImport Then Werte("Flag_LastImport") = 1

            ' The parameter list alternates name and value; three values give "@p0", v0, "@p1",
            ' v1, "@p2", v2 and VALUES (@p0, @p1, @p2).
            Dim Namen = Werte.Keys.ToList
            Dim Parameter As New List(Of Object)
            For i = 0 To Namen.Count - 1
                Parameter.Add("@p" & i) : Parameter.Add(Werte(Namen(i)))
            Next
            DbExecute(Application, "INSERT INTO " & Tabelle & " (" & String.Join(", ", Namen) & ") VALUES (" &
                      String.Join(", ", Enumerable.Range(0, Namen.Count).Select(Function(i) "@p" & i)) & ")", Parameter.ToArray)
            Return True
        End Function

        ''' <summary>Converts a file value to the type of the target column (numbers and dates in German or invariant notation).</summary>
        Friend Shared Function Umwandeln(v As Object, Ziel As Type, Spalte As String) As Object
            If Ziel Is GetType(Object) OrElse Ziel Is v.GetType Then Return v
            ' Only text is trimmed and parsed; values of other types are converted directly.
            Dim s As String = If(TypeOf v Is String, CStr(v).Trim, Nothing)
            Try
                If Ziel Is GetType(String) Then
                    ' Dates become "yyyy-MM-dd HH:mm:ss" and doubles use the invariant culture, so
                    ' 3.5 becomes "3.5" and not "3,5".
                    If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss")
                    If TypeOf v Is Double Then Return CDbl(v).ToString(Globalization.CultureInfo.InvariantCulture)
                    Return v.ToString
                End If
                If Ziel Is GetType(Date) Then
                    If s Is Nothing Then
                        ' A double is taken as an Excel serial day number.
                        If TypeOf v Is Double Then Return Date.FromOADate(CDbl(v))
                        Return Convert.ToDateTime(v)
                    End If
                    Dim d As Date
                    ' The German culture is tried first and the invariant one only when it fails;
                    ' text neither can read raises a FormatException.
                    If Date.TryParse(s, Globalization.CultureInfo.GetCultureInfo("de-DE"), Globalization.DateTimeStyles.None, d) OrElse
                       Date.TryParse(s, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return d
                    Throw New FormatException()
                End If
                If Ziel Is GetType(Boolean) Then
                    ' "1", "true", "ja" and "wahr" in any case give True; any other text, "0" or
                    ' "nein" included, gives False and never an error.
                    If s IsNot Nothing Then Return s = "1" OrElse s.ToLower = "true" OrElse s.ToLower = "ja" OrElse s.ToLower = "wahr"
                    Return Convert.ToBoolean(v)
                End If
                ' Numeric text is read in invariant notation first, then German: "1.234" gives
                ' 1.234, while "2,5" fails invariant (Float allows no thousands separator) and
                ' gives 2.5 in German; ChangeType then rounds 2.5 into an Integer column as 2.
                If s IsNot Nothing Then
                    Dim d As Double
                    If Not Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) AndAlso
                       Not Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.GetCultureInfo("de-DE"), d) Then Throw New FormatException()
                    v = d
                End If
                Return Convert.ChangeType(v, Ziel, Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Throw New FormatException("Der Wert """ & v.ToString & """ passt nicht in das Feld " & Spalte & ".")
            End Try
        End Function

        ''' <summary>
        ''' Reference list update from a SQLite file: every table of the file whose name starts with
        ''' "tbl" and that the database has (except observations and imports) is taken over; rows are
        ''' replaced by key (first column) or, with Truncate, the table is emptied first.
        ''' </summary>
        Friend Function ImportiereReferenzen(Datei As String, Truncate As Boolean) As Boolean
            If Not IO.File.Exists(Datei) Then
                ImportErrors.Add(New clsImportError("Die Referenzlisten-Datei " & Datei & " wurde nicht gefunden."))
                Return False
            End If
            ' These tables are never written, even when the file has them.
            Dim Ausgenommen As String() = {"tblDaten", "tblImporte", "tblUser", "tblParameter", "tblWorkerItems"}
            Dim Tabellen As New List(Of String)
            Using con = OpenSQLite(Datei)
                Using cmd = con.CreateCommand()
                    ' SQLite's LIKE ignores ASCII case, so "TBL..." names are found too.
                    cmd.CommandText = "SELECT name FROM sqlite_master WHERE type='table' AND name LIKE 'tbl%'"
                    Using r = cmd.ExecuteReader()
                        While r.Read()
                            Tabellen.Add(r.GetString(0))
                        End While
                    End Using
                End Using
            End Using
            For Each Tabelle In Tabellen
                If Ausgenommen.Contains(Tabelle, StringComparer.OrdinalIgnoreCase) Then Continue For
                ' A table the database lacks yields no columns and is skipped; only columns
                ' present in both file and database are copied.
                Dim Ziel = DbColumns(Application, Tabelle)
                If Ziel.Count = 0 Then Continue For
                Dim Quelle = ReadSQLiteTable(Datei, Tabelle)
                Dim Spalten = Quelle.Columns.Cast(Of DataColumn).Where(Function(c) Ziel.Contains(c.ColumnName)).Select(Function(c) c.ColumnName).ToList
                If Spalten.Count = 0 Then Continue For
                ' With Truncate the table is emptied once; otherwise each row first deletes the
                ' database row with the same value in the first shared column, so that value is
                ' the key, and which column it is depends on the column order of the file.
                If Truncate Then DbExecute(Application, "DELETE FROM " & Tabelle)
                For Each Zeile As DataRow In Quelle.Rows
                    If Not Truncate Then DbExecute(Application, "DELETE FROM " & Tabelle & " WHERE " & Spalten(0) & "=@k", "@k", Zeile(Spalten(0)))
                    Dim Parameter As New List(Of Object)
                    For i = 0 To Spalten.Count - 1
                        Parameter.Add("@p" & i) : Parameter.Add(Zeile(Spalten(i)))
                    Next
                    ' Same parameter pattern as SchreibeZeile, but values are inserted as read,
                    ' without Umwandeln.
                    DbExecute(Application, "INSERT INTO " & Tabelle & " (" & String.Join(", ", Spalten) & ") VALUES (" &
                              String.Join(", ", Enumerable.Range(0, Spalten.Count).Select(Function(i) "@p" & i)) & ")", Parameter.ToArray)
                Next
            Next
            ' True even when no table was taken over.
            Return True
        End Function

    End Class

    ''' <summary>Reference list update from a .mbrefx file into the database of Application.</summary>
    Public Class clsImport_MBRef_Referenzlistenupdate

        Private ReadOnly _App As clsApplication

        Public Property FileName As String = ""
        Public Property ShowProgress As Boolean = False
        ''' <summary>Empties each reference table before filling it.</summary>
        Public Property UseTruncateTable As Boolean = False

        Public Sub New(oApp As clsApplication)
            _App = oApp
        End Sub

        Public Function StartImport() As Boolean
            ' Calls ImportiereReferenzen directly, so UseTruncateTable applies here, unlike
            ' clsImport.StartImport, which always passes False.
            Dim Engine As New clsImport With {.Application = _App, .Type = eImportTypes.Referenzlisten, .FileName = FileName}
            DbBeginTransaction(_App)
            Dim Ok As Boolean = False
            ' Finally ends the transaction even when an exception escapes; Ok is still False then,
            ' and the exception goes on to the caller. Only the Boolean is returned; the engine's
            ' error list stays in this method.
            Try
                Ok = Engine.ImportiereReferenzen(FileName, UseTruncateTable)
            Finally
                DbEndTransaction(Ok)
            End Try
            Return Ok
        End Function

    End Class

    ''' <summary>Prepares MultiBaseCS exchange files for the import.</summary>
    Public Class clsMbceUmwandlung

        ''' <summary>
        ''' Returns the paths to import: every file must exist and be a SQLite database (.mbs, or a
        ''' .mbce/.mbcex exchange file that is one). Nothing (after a message) when one is not.
        ''' </summary>
        Public Shared Function BereiteImportVor(Eigentuemer As Form, AppTitle As String, Dateien As String()) As String()
            ' Nothing in gives Nothing out, with no message.
            If Dateien Is Nothing Then Return Nothing
            For Each Datei In Dateien
                Dim Fehler As String = ""
                If Not IO.File.Exists(Datei) Then
                    Fehler = "Die Datei " & Datei & " wurde nicht gefunden."
                ElseIf Not {".mbs", ".mbce", ".mbcex", ".db"}.Contains(IO.Path.GetExtension(Datei).ToLowerInvariant) Then
                    Continue For
                Else
                    ' The first 16 bytes are read and the first 15 compared with the SQLite header
                    ' text; a shorter file leaves zero bytes in the buffer and so fails the test.
                    Dim Kopf(15) As Byte
                    Using fs = IO.File.OpenRead(Datei)
                        fs.Read(Kopf, 0, 16)
                    End Using
                    If System.Text.Encoding.ASCII.GetString(Kopf, 0, 15) <> "SQLite format 3" Then Fehler = "Die Datei " & Datei & " ist keine MultiBaseCS-Datenbank."
                End If
                If Fehler <> "" Then
                    ' the program's dialog of the main window (the only caller), else the library's
                    Dim oApp = TryCast(Eigentuemer, Global.MultiBaseCS.frmRibbon)?.Application
                    If oApp IsNot Nothing Then oApp.ShowTaskDialog(Eigentuemer, AppTitle, Fehler, Microsoft.Samples.TaskDialogIcon.Warning) Else NORNERIO.Standard.Components.clsGlobalFunctions.ShowTaskDialog(Eigentuemer, AppTitle, Fehler, Microsoft.Samples.TaskDialogIcon.Warning)
                    ' The first faulty file ends the loop, and Nothing rejects the whole set.
                    Return Nothing
                End If
            Next
            ' The same array comes back unchanged.
            Return Dateien
        End Function

    End Class

End Namespace
