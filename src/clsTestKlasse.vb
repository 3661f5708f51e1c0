' Runs a self-test of the program against the currently open database and reports every step as
' log text through events that the hosting form handles. Ausfuehren is the only entry point: it
' calls each enabled check in a fixed order and gathers their Boolean results into one. Each check
' catches or reports its own failures and returns False instead of stopping the run. The form is
' driven only through the events; module switching depends on the form's handler running
' synchronously and on its error log file.
Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.Standard.BaseClasses
Imports Microsoft.Data.SqlClient
Imports System.Console
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.BaseClasses.General
Imports NORNERIO.Standard.GIS.Core
Imports System.Text.Json.Nodes

Friend Class clsTestKlasse
    Sub New()
    End Sub

#Region "Einstellungen"
    ''' <summary>
    ''' Compile-time switches: changing one needs a rebuild, and a switch that is False leaves its
    ''' check out of Ausfuehren entirely.
    ''' </summary>
    Private Const cImportReferenzData As Boolean = True
    Private Const cExportReferenzData As Boolean = False
    Private Const cShowAllModule As Boolean = True
    Private Const cTestFunctions_Projektion As Boolean = True

    ''' <summary>
    ''' These switches and those below, apart from cTestListeSuche, only add a name to the "skipped"
    ''' log line in Ausfuehren, or in the case of cSQLite the database line; none runs a test.
    ''' </summary>
    Private Const cImportNaturgucker As Boolean = True
    Private Const cImportOrnitho As Boolean = True

    Private Const cTestCRUD_Beobachtung As Boolean = True
    Private Const cTestListeSuche As Boolean = False
    Private Const cTestMBCSService As Boolean = True
    Private Const cSQLServer As Boolean = True
    Private Const cSQLServerLocalDB As Boolean = True
    Private Const cOracle As Boolean = True
    Private Const cPostgreSQL As Boolean = True
    Private Const cSQLite As Boolean = True

    Private Const cImportDataFromRestArtenfinder As Boolean = True

#End Region


#Region "Events"
    Public Event ShowWaitBar(ByVal Caption As String)
    Public Event CloseWaitBar()
    Public Event SetFilter(ByVal FilterText As String, ByVal NoMessage As Boolean)
    Public Event InitProgressBar(ByVal IsWithMaster As Boolean, ByVal MaxValueMaster As Integer, ByVal IncrementMaster As Integer, ByVal IsShowStatusImage As Boolean, ByVal AllowCancel As Boolean, ByVal IsWithLogs As Boolean, ByVal IsShowMarquee As Boolean, ByVal CancelClick_Message As String)
    Public Event AddLogText(ByVal LogText As String, ByVal Type As eProgressLogType)
    Public Event PerformStep(ByVal Cancel As Boolean)
    Public Event PerformStepMaster(ByVal Cancel As Boolean)
    Public Event Select_Modul(ByVal Modul As ShortcutBar.eModule)
    Public Event ResetProgressBar()

#End Region

#Region "Ablauf"

    ''' <summary>Writes a line to the test log (the form logs AddLogText under "Testlauf").</summary>
    Friend Sub Protokoll(Text As String, Optional Typ As eProgressLogType = eProgressLogType.Info)
        RaiseEvent AddLogText(Text, Typ)
    End Sub

    ''' <summary>
    ''' Raises ShowWaitBar; callers should pair it with WartenEnde so the form closes the bar again.
    ''' </summary>
    Friend Sub Warten(Caption As String)
        RaiseEvent ShowWaitBar(Caption)
    End Sub

    Friend Sub WartenEnde()
        RaiseEvent CloseWaitBar()
    End Sub

    ''' <summary>
    ''' The general test run on the open database: the parts switched on above that can run here.
    ''' Parts that need a server, a service or an online account are named in the log as skipped.
    ''' False when a part failed.
    ''' </summary>
    Friend Function Ausfuehren(App As NORNERIO.MultiBaseCS.BaseClasses.clsApplication) As Boolean
        ' Starts True and is ANDed with each part's result, so a single failure makes the whole
        ' run False.
        Dim bOk As Boolean = True

        ' The part is called before "And bOk" and And does not short-circuit, so every enabled
        ' part still runs after an earlier one failed.
        If cShowAllModule Then bOk = AlleModuleZeigen(App) And bOk
        If cTestCRUD_Beobachtung Then bOk = BeobachtungSchreibenLesenLoeschen(App) And bOk
        ' The filter request is fire-and-forget with NoMessage True; it never affects the returned
        ' result.
        If cTestListeSuche Then RaiseEvent SetFilter("Testlauf", True)

        If cImportReferenzData Then bOk = ReferenzlistenVomServer(App) And bOk
        If cTestFunctions_Projektion Then bOk = ProjektionenPruefen() And bOk

        ' Skipped parts are only logged and never change bOk.
        Dim oNichtHier As New List(Of String)
        If cImportNaturgucker Then oNichtHier.Add("Import naturgucker")
        If cImportOrnitho Then oNichtHier.Add("Import ornitho")
        If cImportDataFromRestArtenfinder Then oNichtHier.Add("Import Artenfinder")
        If cTestMBCSService Then oNichtHier.Add("MultiBaseCS-Dienst")
        If cSQLServer Then oNichtHier.Add("SQL Server")
        If cSQLServerLocalDB Then oNichtHier.Add("SQL Server LocalDB")
        If cOracle Then oNichtHier.Add("Oracle")
        If cPostgreSQL Then oNichtHier.Add("PostgreSQL (Einzeltests mit -<modus>-ziel=postgresql)")
        If oNichtHier.Count > 0 Then Protokoll("Übersprungen (hier nicht verfügbar): " & String.Join(", ", oNichtHier))
        If cSQLite Then Protokoll("Datenbank des Testlaufs: " & App.Database.DBMSText & " " & App.Database.DataBasePath)

        Return bOk
    End Function

    ''' <summary>
    ''' Shows every module once. A module whose switch throws, or that writes an entry to the error
    ''' log (the form catches its own errors and logs them), fails the part.
    ''' </summary>
    Private Function AlleModuleZeigen(App As NORNERIO.MultiBaseCS.BaseClasses.clsApplication) As Boolean
        Dim bOk As Boolean = True
        For Each eModul As ShortcutBar.eModule In [Enum].GetValues(GetType(ShortcutBar.eModule))
            ' The error log is counted before each switch, so only entries written while this
            ' module was being shown count against it.
            Dim nFehler As Integer = Fehlereintraege(App)
            Try
                RaiseEvent Select_Modul(eModul)
                ' Lets the form process the switch and any resulting messages, so errors it logs
                ' are already in the file when it is counted again.
                System.Windows.Forms.Application.DoEvents()
                ' Example: 3 entries before and 4 after means this module logged an error, so it
                ' fails even though no exception reached this code.
                If Fehlereintraege(App) > nFehler Then
                    Protokoll("FEHLER beim Anzeigen des Moduls " & eModul.ToString & " (siehe Error.log).", eProgressLogType.Error)
                    bOk = False
                End If
            Catch ex As Exception
                Protokoll("FEHLER beim Anzeigen des Moduls " & eModul.ToString & ": " & ex.Message, eProgressLogType.Error)
                bOk = False
            End Try
        Next
        Protokoll("Module angezeigt" & If(bOk, ".", " (mit Fehlern)."))
        Return bOk
    End Function

    ''' <summary>The number of entries of the program's error log (each begins with its time stamp).</summary>
    Private Function Fehlereintraege(App As NORNERIO.MultiBaseCS.BaseClasses.clsApplication) As Integer
        Dim sDatei As String = IO.Path.Combine(App.System.LogFolder, "Error.log")
        ' A missing log counts as zero entries, so the first error written during the run still
        ' shows up as an increase.
        If Not IO.File.Exists(sDatei) Then Return 0
        ' Only lines that begin with a date such as "2024-01-31 " are counted, so an entry spread
        ' over several lines (a stack trace, say) counts once.
        Return IO.File.ReadLines(sDatei).Count(Function(z) System.Text.RegularExpressions.Regex.IsMatch(z, "^\d{4}-\d{2}-\d{2} "))
    End Function

    ''' <summary>
    ''' Imports the reference lists of the reference-list server (ReferenzServerURL of MultiBaseCS.ini or
    ''' MULTIBASECS_REFSERVER; the stand-in of stubs/Server) when it has a newer version, and checks them.
    ''' </summary>
    Private Function ReferenzlistenVomServer(App As NORNERIO.MultiBaseCS.BaseClasses.clsApplication) As Boolean
        Dim oReferenz = App.NetObjects.Referenz
        ' A negative result is treated as "server unreachable"; zero means nothing newer, and a
        ' positive value starts the import.
        Dim nNeu As Integer = oReferenz.HasUpdates(oReferenz.UpdateData)
        If nNeu < 0 Then
            Protokoll("FEHLER beim Referenzlistenimport: der Referenzlisten-Server ist nicht erreichbar (ReferenzServerURL / MULTIBASECS_REFSERVER).", eProgressLogType.Error)
            Return False
        End If
        ' Short-circuit order: if the import itself fails, DoCheckData is skipped; with nothing
        ' new, or after a successful import, the existing lists are still checked.
        If (nNeu > 0 AndAlso Not oReferenz.DoUpdateData("", True)) OrElse Not oReferenz.DoCheckData() Then
            Protokoll("FEHLER beim Referenzlistenimport vom Server (siehe Error.log).", eProgressLogType.Error)
            Return False
        End If
        Protokoll("Referenzlisten vom Server übernommen: Version " & oReferenz.UpdateData.ServerVersion & ".")
        Return True
    End Function

    ''' <summary>Converts a point to each known coordinate system and back (ProjNET); it must come back within about a metre.</summary>
    Private Function ProjektionenPruefen() As Boolean
        Try
            For Each nEPSG As Integer In [Enum].GetValues(GetType(NORNERIO.Standard.GIS.clsCoordinateSystems.eKnownEPSGSystems))
                ' Transform is called with EPSG 4326 (WGS 84 longitude/latitude), so the test
                ' point is 10.5° E, 52.5° N; p holds the point in the target system.
                Dim p = NORNERIO.Standard.GIS.clsCoordinateSystems.Transform(10.5, 52.5, 4326, nEPSG)
                Dim z = NORNERIO.Standard.GIS.clsCoordinateSystems.Transform(p(0), p(1), nEPSG, 4326)
                ' The tolerance is 0.00001°, about 1.1 m north–south and about 0.7 m east–west at
                ' 52.5° latitude. The first system outside it throws, which ends the loop, and
                ' that EPSG code goes to the log.
                If Math.Abs(z(0) - 10.5) > 0.00001 OrElse Math.Abs(z(1) - 52.5) > 0.00001 Then Throw New Exception("EPSG:" & nEPSG & " ergibt " & z(0) & " / " & z(1))
            Next
            Protokoll("Projektionen umgerechnet.")
            Return True
        Catch ex As Exception
            Protokoll("FEHLER bei den Projektionen: " & ex.Message, eProgressLogType.Error)
            Return False
        End Try
    End Function

    ''' <summary>Writes an observation, reads it back, changes it and deletes it again.</summary>
    Private Function BeobachtungSchreibenLesenLoeschen(App As NORNERIO.MultiBaseCS.BaseClasses.clsApplication) As Boolean
        ' A fresh GUID in upper case with braces, so the test record cannot collide with existing
        ' data and can be found again exactly.
        Dim sGUID As String = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
        Dim oVerbindung As Object = App.Database.OLEDBConnection
        Try
            ' Uses the smallest species ID in tblArten, so the observation references an existing
            ' species; an empty table gives NULL, which NZ turns into 0.
            Dim nArt As Integer = CInt(NZ(App.NetObjects.Access.DLookup(oVerbindung, "MIN(ID_Art)", "tblArten", "", 0, App.Database.OLEDBTransaction, True), 0))
            Dim oNeu As New NORNERIO.MultiBaseCS.BaseClasses.clsBeobachtung(App, sGUID)
            oNeu.Jahr = Now.Year
            oNeu.ID_Art = nArt
            oNeu.Merkmal = "Testlauf"
            ' This first Store passes True and the later update passes False; any failure is
            ' turned into an exception so the Catch logs one message.
            If Not oNeu.Store(True) Then Throw New Exception("Die Beobachtung konnte nicht gespeichert werden.")

            ' A new object built from the GUID reads the record from the database, proving the
            ' values were stored and were not just kept in memory.
            Dim oGelesen As New NORNERIO.MultiBaseCS.BaseClasses.clsBeobachtung(App, sGUID)
            If oGelesen.Merkmal <> "Testlauf" OrElse oGelesen.ID_Art <> nArt Then Throw New Exception("Die gespeicherte Beobachtung wurde nicht wieder gelesen.")
            oGelesen.Merkmal = "Testlauf geändert"
            If Not oGelesen.Store(False) Then Throw New Exception("Die Beobachtung konnte nicht geändert werden.")
            ' A third, independent read confirms that the update reached the database.
            If New NORNERIO.MultiBaseCS.BaseClasses.clsBeobachtung(App, sGUID).Merkmal <> "Testlauf geändert" Then Throw New Exception("Die Änderung fehlt beim erneuten Lesen.")

            ' The observation row lives in tblDaten and is removed there directly by GUID with a
            ' parameter.
            App.NetObjects.Access.ExecuteNonQuery(oVerbindung, "DELETE FROM tblDaten WHERE GUID_Daten = @p0",
                                                  New Dictionary(Of String, Object) From {{"@p0", sGUID}}, App.Database.OLEDBTransaction)
            ' A count other than zero after the delete means the row survived, and the part fails.
            If CInt(App.NetObjects.Access.DCount(oVerbindung, "*", "tblDaten", "GUID_Daten = '" & sGUID & "'", 0, App.Database.OLEDBTransaction, True)) <> 0 Then Throw New Exception("Die Beobachtung wurde nicht gelöscht.")

            Protokoll("Beobachtung geschrieben, gelesen, geändert und gelöscht.")
            Return True
        Catch ex As Exception
            Protokoll("FEHLER beim Schreiben und Lesen einer Beobachtung: " & ex.Message, eProgressLogType.Error)
            Return False
        End Try
    End Function

#End Region

End Class
