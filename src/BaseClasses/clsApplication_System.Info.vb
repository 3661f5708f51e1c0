Imports System.IO
Imports System.Reflection

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>The help menu's functions: logs, program information, components, missing species, remote support.</summary>
    Partial Public Class clsApplication_System

        ''' <summary>Shows a text in a simple read-only window.</summary>
        Friend Sub ZeigeText(Titel As String, Text As String)
            ' Builds a throwaway modal window around one read-only, docked TextBox; the Using
            ' block disposes the form, together with its child controls, once the dialog closes.
            Using frm As New Form With {.Text = Titel, .Size = New Size(800, 560), .StartPosition = FormStartPosition.CenterParent, .ShowInTaskbar = False}
                ' Word wrapping is off and the font is monospaced, so long log lines stay on one
                ' row and can be scrolled sideways.
                Dim txt As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill,
                                             .Font = New Font(FontFamily.GenericMonospace, 9), .Text = Text}
                frm.Controls.Add(txt)
                ' Shown with MainWindow as owner, so the call blocks until the user closes it and
                ' the window is centered over the main window.
                frm.ShowDialog(MainWindow)
            End Using
        End Sub

        ''' <summary>
        ''' Shared by both log viewers: Datei is a file name inside LogFolder, and Titel is used in
        ''' the message and in the window caption.
        ''' </summary>
        Private Sub ZeigeLog(Datei As String, Titel As String)
            Dim sPfad As String = Path.Combine(LogFolder, Datei)
            ' A log file that was never written counts as an empty protocol, so only an
            ' information dialog appears.
            If Not File.Exists(sPfad) Then
                _App.ShowTaskDialog(MainWindow, _App.Version.AppTitle, "Das " & Titel & " ist leer.", Microsoft.Samples.TaskDialogIcon.Information)
                Return
            End If
            Dim lZeilen As String() = File.ReadAllLines(sPfad)
            ' The newest entries first, at most 5000 lines.
            ZeigeText(Titel & " (" & sPfad & ")", String.Join(Environment.NewLine, lZeilen.Reverse.Take(5000)))
        End Sub

        Public Sub ShowErrorLog()
            ZeigeLog("Error.log", "Fehlerprotokoll")
        End Sub

        Public Sub ShowApplicationLog()
            ZeigeLog("Application.log", "Aktionsprotokoll")
        End Sub

        ''' <summary>Program, edition, version, runtime and open database.</summary>
        Public Sub ShowInfo()
            Dim sb As New Text.StringBuilder
            sb.AppendLine(_App.Version.AppTypeTextWithVersion)
            sb.AppendLine("Programmtyp: " & _App.Version.AppType.ToString & ", Edition: " & _App.Version.AppEdition.ToString)
            If _App.Version.LicenseInfo.Trim <> "" Then sb.AppendLine(_App.Version.LicenseInfo)
            ' The runtime is reported as Mono when the type Mono.Runtime can be loaded, otherwise
            ' as .NET Framework.
            sb.AppendLine("Laufzeit: " & If(Type.GetType("Mono.Runtime") IsNot Nothing, "Mono ", ".NET Framework ") & Environment.Version.ToString & ", " & Environment.OSVersion.ToString)
            sb.AppendLine("Programmordner: " & _App.Version.AppPath)
            ' The database line is added only while a connection is open; without one the dialog
            ' lists just program and runtime.
            If _App.Database.OLEDBConnection IsNot Nothing Then sb.AppendLine("Datenbank: " & _App.Database.DataBaseNameWithInstance & " (" & _App.Database.DBMSText & ")")
            _App.ShowTaskDialog(MainWindow, "Info über " & _App.Version.AppTitle, sb.ToString, Microsoft.Samples.TaskDialogIcon.Information)
        End Sub

        ''' <summary>Writes the list of the loaded program components (assemblies with versions and paths) to a text file.</summary>
        Public Sub ExportSoftwareKomponenten()
            Dim sDatei As String = _App.ShowSaveFileDialog("Softwarekomponenten exportieren", "Hilfe", "LastExportSoftwareKomponenten", "Textdateien (*.txt)|*.txt", 1, ".txt", "MultiBaseCS_Softwarekomponenten.txt")
            ' A blank file name from the save dialog ends the export before anything is written.
            If sDatei.Trim = "" Then Return
            Dim sb As New Text.StringBuilder
            sb.AppendLine(_App.Version.AppTypeTextWithVersion & " – " & Now.ToString("dd.MM.yyyy HH:mm"))
            ' Every assembly loaded in the current AppDomain is listed, sorted by its simple name.
            For Each a As Assembly In AppDomain.CurrentDomain.GetAssemblies.OrderBy(Function(x) x.GetName.Name)
                Dim sOrt As String = ""
                ' Location can throw, for example for dynamically created assemblies; such an
                ' assembly keeps an empty path instead of aborting the export.
                Try
                    sOrt = a.Location
                Catch
                End Try
                ' One tab-separated line per assembly: name, version and path.
                sb.AppendLine(a.GetName.Name & vbTab & a.GetName.Version.ToString & vbTab & sOrt)
            Next
            File.WriteAllText(sDatei, sb.ToString, Text.Encoding.UTF8)
            _App.ShowTaskDialog(MainWindow, _App.Version.AppTitle, "Die Liste der Softwarekomponenten wurde gespeichert:" & vbNewLine & sDatei, Microsoft.Samples.TaskDialogIcon.Information)
        End Sub

        ''' <summary>Opens the web form for reporting a species missing from the reference lists.</summary>
        Public Sub FehlendeArtMelden()
            ' TrimEnd removes a trailing slash from the help base, so a base ending in "/" does
            ' not produce a doubled slash before the page name.
            OeffneAdresse(HelpPathWeb.TrimEnd("/"c) & "/fehlende-art-melden.html")
        End Sub

        ''' <summary>Starts the remote-support program (TeamViewer QuickSupport in the program folder or on the system), else opens the online support page.</summary>
        Public Sub StartRemoteSupport()
            ' Tried in order: the QuickSupport file in the program folder, then the bare name
            ' "teamviewer", which the shell resolves.
            For Each sProgramm As String In {Path.Combine(_App.Version.AppPath, "TeamViewerQS.exe"), "teamviewer"}
                Try
                    ' Only the entry with a folder part is checked for existence first; a missing
                    ' file skips straight to the next candidate.
                    If sProgramm.Contains(Path.DirectorySeparatorChar) AndAlso Not File.Exists(sProgramm) Then Continue For
                    ' The first start that does not throw ends the method; a failing start is
                    ' caught, and the loop moves on to the next candidate.
                    Process.Start(New ProcessStartInfo(sProgramm) With {.UseShellExecute = True})
                    Return
                Catch
                End Try
            Next
            ' Without a remote-support program the online support page is opened.
            OeffneAdresse(HelpPathWeb.TrimEnd("/"c) & "/online-support.html")
        End Sub

        Private Sub OeffneAdresse(URL As String)
            Try
                Process.Start(New ProcessStartInfo(URL) With {.UseShellExecute = True})
            Catch ex As Exception
                ' A failure to open the address is logged and reported in a dialog instead of
                ' being passed to the caller.
                _App.AddErrorLog(ex.Message, "clsApplication_System", "System", "OeffneAdresse", 0, 0, URL, False)
                _App.ShowTaskDialog(MainWindow, _App.Version.AppTitle, "Die Seite konnte nicht geöffnet werden:" & vbNewLine & URL, Microsoft.Samples.TaskDialogIcon.Information)
            End Try
        End Sub

    End Class

    Partial Public Class clsApplication_Database

        ''' <summary>Information about the open database: system, name, table version, number of records.</summary>
        Public Sub ShowInfo()
            ' The owner window comes from the System object, because this method belongs to the
            ' database class.
            Dim oOwner As Form = _App.System.MainWindow
            ' Without a connection only a notice is shown and no counts are queried.
            If _Connection Is Nothing Then
                _App.ShowTaskDialog(oOwner, _App.Version.AppTitle, "Es besteht keine Datenbankverbindung.", Microsoft.Samples.TaskDialogIcon.Information)
                Return
            End If
            Dim sb As New Text.StringBuilder
            sb.AppendLine("Datenbank: " & DataBaseNameWithInstance)
            sb.AppendLine("Datenbanksystem: " & DBMSText)
            sb.AppendLine("Tabellenversion: " & Parameter.TableVersion)
            ' Each pair is a table name and its display label; DCount with "*" and an empty
            ' condition counts all rows of that table within the current transaction.
            For Each t In {Tuple.Create("tblDaten", "Beobachtungen"), Tuple.Create("tblGeometrie", "Orte"), Tuple.Create("tblArten", "Arten"), Tuple.Create("tblBeobachter", "Beobachter"), Tuple.Create("tblImporte", "Importe")}
                sb.AppendLine(t.Item2 & ": " & _App.NetObjects.Access.DCount(_Connection, "*", t.Item1, "", CommandTimeOut, OLEDBTransaction, False))
            Next
            _App.ShowTaskDialog(oOwner, "Datenbank-Info", sb.ToString, Microsoft.Samples.TaskDialogIcon.Information)
        End Sub

    End Class

End Namespace
