Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Forms

Namespace Global.NORNERIO.MultiBaseCS.Assistents

    ''' <summary>Database move assistant: copies the open database file (consistently, via the SQLite backup) into a chosen folder.</summary>
    Public Module mdlUmzugsassistent

        Public Sub StartUmzugsassistent(oApp As clsApplication)
            ' A missing DataBasePath becomes "", so the check below treats it like a database that
            ' is not a file.
            Dim Quelle As String = CStr(If(oApp.Database.DataBasePath, ""))
            ' Only a SQLite connection offers BackupDatabase. Any other provider gives Nothing
            ' here and ends in the information dialog.
            Dim con = TryCast(oApp.Database.OLEDBConnection, System.Data.SQLite.SQLiteConnection)
            If con Is Nothing OrElse Quelle = "" Then
                oApp.ShowTaskDialog(oApp.System.MainWindow, "Umzug der Datenbank", "Der Umzug ist nur für Datenbankdateien (SQLite) möglich. Serverdatenbanken werden mit den Werkzeugen des Datenbankservers umgezogen.",
                                   Microsoft.Samples.TaskDialogIcon.Information)
                Return
            End If
            Using dlg As New FolderBrowserDialog With {.Description = "Zielordner für die Datenbank " & IO.Path.GetFileName(Quelle)}
                If dlg.ShowDialog(oApp.System.MainWindow) <> DialogResult.OK Then Return
                Dim Ziel As String = IO.Path.Combine(dlg.SelectedPath, IO.Path.GetFileName(Quelle))
                ' Full paths are compared without regard to case. Without this check, choosing the
                ' database's own folder would have the Delete below remove the open file before
                ' the copy.
                If IO.Path.GetFullPath(Ziel).Equals(IO.Path.GetFullPath(Quelle), StringComparison.OrdinalIgnoreCase) Then
                    oApp.ShowTaskDialog(oApp.System.MainWindow, "Umzug der Datenbank", "Der Zielordner ist der Ordner der geöffneten Datenbank.", Microsoft.Samples.TaskDialogIcon.Warning)
                    Return
                End If
                ' An existing target is kept unless the answer is Yes. No, or closing the dialog,
                ' returns without touching it.
                If IO.File.Exists(Ziel) AndAlso oApp.ShowTaskDialog(oApp.System.MainWindow, "Umzug der Datenbank", "Die Datei " & Ziel & " ist schon vorhanden. Überschreiben?",
                                                                    Microsoft.Samples.TaskDialogIcon.Information, "", Microsoft.Samples.TaskDialogCommonButtons.Yes Or Microsoft.Samples.TaskDialogCommonButtons.No) <> NORNERIO.Standard.Components.clsGlobalFunctions.AKTaskDialogCommonButtons.Yes Then Return
                Try
                    ' The old target is removed first, so the new connection opens an empty
                    ' database file.
                    If IO.File.Exists(Ziel) Then IO.File.Delete(Ziel)
                    Using ZielCon As New System.Data.SQLite.SQLiteConnection("Data Source=" & Ziel)
                        ZielCon.Open()
                        ' The "main" schema of the open connection is copied into the "main"
                        ' schema of the target. -1 copies all pages in one step, with no progress
                        ' callback and no retry delay. The result is a consistent copy while the
                        ' source stays open.
                        con.BackupDatabase(ZielCon, "main", "main", -1, Nothing, 0)
                    End Using
                    oApp.ShowTaskDialog(oApp.System.MainWindow, "Umzug der Datenbank", "Die Datenbank wurde nach " & Ziel & " kopiert. Öffnen Sie sie auf dem neuen Rechner über »Datenbank öffnen«.",
                                       Microsoft.Samples.TaskDialogIcon.Information)
                Catch ex As Exception
                    ' The target path goes into the error log with the message, so a failed copy
                    ' can be traced to its folder.
                    oApp.AddErrorLog(ex.Message, "MultiBaseCS", "mdlUmzugsassistent", "StartUmzugsassistent", 0, 0, Ziel, False)
                    oApp.ShowTaskDialog(oApp.System.MainWindow, "Umzug der Datenbank", "Die Datenbank konnte nicht kopiert werden: " & ex.Message, Microsoft.Samples.TaskDialogIcon.Warning)
                End Try
            End Using
        End Sub

    End Module

End Namespace
