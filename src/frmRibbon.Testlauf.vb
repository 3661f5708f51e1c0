Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components

''' <summary>
''' Frame of the command-line test runs (Importtest, Exporttest, ... in frmRibbon.Benutzerkarten.vb): the test
''' database, the log, the SQL profile of a SQLite connection, the time limit and the exit code.
''' </summary>
Partial Public Class frmRibbon
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Private _SQLProfil As clsSQLProfil
    Private _TestlaufWaechter As Threading.Timer
    Private _TestlaufName As String = ""
    Private _TestlaufBeginn As Date

    ''' <summary>
    ''' The SQLite database of the test runs (clsTestKonfiguration.SQLite). A missing file is
    ''' created empty, so the connection gives it the program's schema.
    ''' </summary>
    Private Function SQLiteTestdatenbank() As String
        Dim sDatei As String = clsTestKonfiguration.SQLite
        If Not IO.File.Exists(sDatei) Then
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(sDatei)))
            IO.File.WriteAllBytes(sDatei, {})
        End If
        Return sDatei
    End Function

    ''' <summary>
    ''' Starts a test run on the open database: the test class whose events reach this form, the
    ''' SQL profile (SQLite only) and the watchdog of -&lt;modus&gt;-minuten=.
    ''' </summary>
    Private Sub TestlaufBeginnen(Name As String)
        _TestlaufName = Name
        _TestlaufBeginn = Now
        _App.TestLaufUnbeaufsichtigt = True
        _Testlauf = New clsTestKlasse

        _Testlauf.Protokoll(Name & " beginnt: " & _App.Database.DBMSText & " " &
                            If(_App.Database.DataBasePath.Trim <> "", _App.Database.DataBasePath, _App.Database.DataBaseName) &
                            If(_ImporttestMinuten > 0, ", Zeitlimit " & _ImporttestMinuten & " Minuten", ""))

        _SQLProfil = New clsSQLProfil(_App.Database.OLEDBConnection)
        If Not _SQLProfil.IstAktiv Then
            _SQLProfil.Dispose()
            _SQLProfil = Nothing
        End If

        If _ImporttestMinuten > 0 Then
            _TestlaufWaechter = New Threading.Timer(AddressOf TestlaufZeitUeberschritten, Nothing, CLng(_ImporttestMinuten) * 60000L, Threading.Timeout.Infinite)
        End If
    End Sub

    ''' <summary>Runs on a pool thread when the time limit is over: logs and ends with exit code 1.</summary>
    Private Sub TestlaufZeitUeberschritten(State As Object)
        _App.AddTextLog("Testlauf", "ABBRUCH: " & _TestlaufName & " hat das Zeitlimit von " & _ImporttestMinuten & " Minuten überschritten.", "")
        If _SQLProfil IsNot Nothing Then _App.AddTextLog("Testlauf", "SQL-Profil: " & _SQLProfil.LaufendeAnweisung(), "")
        SQLProfilProtokollieren()
        Environment.Exit(1)
    End Sub

    ''' <summary>Writes the summary of the SQL profile (count, time, the costliest statements) to the test log.</summary>
    Private Sub SQLProfilProtokollieren()
        If _SQLProfil Is Nothing Then Return
        _SQLProfil.Abschliessen()
        _App.AddTextLog("Testlauf", "SQL-Profil: " & _SQLProfil.Anweisungen & " Anweisungen, " & _SQLProfil.Sekunden.ToString("N3") & " s", "")
        _App.AddTextLog("Testlauf", "SQL-Profil nach Dauer:", "")
        For Each sZeile As String In _SQLProfil.Rangliste(10)
            _App.AddTextLog("Testlauf", sZeile, "")
        Next
        _App.AddTextLog("Testlauf", "SQL-Profil nach Anzahl:", "")
        For Each sZeile As String In _SQLProfil.RanglisteNachAnzahl(5)
            _App.AddTextLog("Testlauf", sZeile, "")
        Next
    End Sub

    ''' <summary>
    ''' Ends the test run: result and SQL profile to the log, then the process ends with exit code 0
    ''' (success) or 1.
    ''' </summary>
    Private Sub TestlaufBeenden(Erfolg As Boolean, Meldung As String)
        _TestlaufWaechter?.Dispose()
        _Testlauf?.WartenEnde()
        SQLProfilProtokollieren()
        _App.AddTextLog("Testlauf", If(Erfolg, "ERFOLG: ", "FEHLGESCHLAGEN: ") & _TestlaufName & ": " & Meldung &
                        " (" & Now.Subtract(_TestlaufBeginn).TotalSeconds.ToString("N1") & " s)", "")
        Try
            _SQLProfil?.Dispose()
            _App.Database.DisposeConnection()
        Catch
        End Try
        Environment.Exit(If(Erfolg, 0, 1))
    End Sub

    ''' <summary>
    ''' Imports a file of observations with the program's import engine (clsImport), without
    ''' dialogs; its messages reach the log through the _Import events. -importtest-ohnebulk writes
    ''' each row on its own instead of in one transaction. True when the import succeeded.
    ''' </summary>
    Private Function TestlaufImport(Datei As String) As Boolean
        Try
            _Import = New NORNERIO.MultiBaseCS.Interfaces.clsImport
            _Import.Eigentuemer = Me
            _Import.Application = _App
            _Import.Type = clsEnums.eImportTypes.eImportTypeMultiBaseCS
            _Import.FileName = Datei
            _Import.ShowImportResultMsgBox = False
            _Import.UseTransaction = Not _ImporttestOhneBulk
            If Not _Import.ShowAssistent() Then Return False
            Dim bOk As Boolean = (_Import.StartImport() = clsEnums.eImportResult.eImportSucceed)
            _Testlauf.Protokoll("Import: " & _Import.ImportedCount & " Beobachtungen geschrieben, " & _Import.ImportErrors.Count & " Fehler.")
            Return bOk
        Finally
            _Import = Nothing
        End Try
    End Function

    ''' <summary>The number of rows of a table of the open database.</summary>
    Private Function TestlaufAnzahl(Tabelle As String) As Integer
        Return CInt(NZ(_App.NetObjects.Access.DCount(_App.Database.OLEDBConnection, "*", Tabelle, "", 0, _App.Database.OLEDBTransaction, True), 0))
    End Function

End Class
