Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading.Tasks
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports Xunit

''' <summary>The stand-in server of stubs/Server started as a process on a free port of 127.0.0.1; stopped on Dispose.</summary>
Public Class LaufenderServer
    Implements IDisposable

    Public ReadOnly Adresse As String
    Private ReadOnly Prozess As Process

    Public Sub New(ParamArray Argumente As String())
        ' Port 0 lets the system choose an unused loopback port; the listener is stopped right
        ' away so the server process can bind that same port.
        Dim Frei As New TcpListener(IPAddress.Loopback, 0)
        Frei.Start()
        Dim Port As Integer = CType(Frei.LocalEndpoint, IPEndPoint).Port
        Frei.Stop()
        Adresse = "http://127.0.0.1:" & Port
        Dim Exe As String = GetType(Global.StandInServer.Programm).Assembly.Location
        ' Under Mono the assembly cannot be started by itself, so the mono executable is run with
        ' the quoted assembly path as its first argument. For example, with port 5000 and the
        ' arguments "--refversion 3", the command line is mono "<path>" --port 5000 --refversion
        ' 3.
        Dim UnterMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing
        Dim Zeile As String = If(UnterMono, """" & Exe & """ ", "") & "--port " & Port & " " & String.Join(" ", Argumente)
        Prozess = Process.Start(New ProcessStartInfo(If(UnterMono, "mono", Exe), Zeile) With {.UseShellExecute = False, .RedirectStandardOutput = True, .CreateNoWindow = True})
        ' The server writes one line once it listens (nothing when it ended), then one per request.
        Dim Bereit As String = Prozess.StandardOutput.ReadLine()
        ' Draining the rest of the output in the background keeps the redirected pipe from filling
        ' with the per-request lines, which would block the server.
        Prozess.StandardOutput.ReadToEndAsync()
        ' Nothing means the output closed before any line was written, so the process has ended.
        ' Dispose runs before the throw so the caller never receives a half-built object with a
        ' live process.
        If Bereit Is Nothing OrElse Not Bereit.StartsWith("Stand-in server on") Then
            Dispose()
            Throw New InvalidOperationException("The stand-in server did not start: " & Bereit)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill is called only on a running process; the wait is capped at five seconds so Dispose
        ' cannot hang.
        If Not Prozess.HasExited Then Prozess.Kill()
        Prozess.WaitForExit(5000)
        Prozess.Dispose()
    End Sub

End Class

Public Class ServerTests
    Implements IClassFixture(Of GestartetesProgramm)

    ''' <summary>
    ''' The class fixture gives every test of this class the same started program, so database
    ''' changes made by one test are visible to the others.
    ''' </summary>
    Private ReadOnly P As GestartetesProgramm

    Public Sub New(Programm As GestartetesProgramm)
        P = Programm
    End Sub

    <Fact>
    Public Sub Referenzlisten_VomServerGeladenUndInDieDatenbankUebernommen()
        Dim App = P.Hauptfenster.Application
        ' the stand-in's list adds the Rotkehlchen (405) to the shipped species
        Dim Rotkehlchen = Function() CInt(App.NetObjects.Access.DCount(App.Database.OLEDBConnection, "*", "tblArten", "ID_Art = 405 AND Art_Deutsch = 'Rotkehlchen'", 0, Nothing, True))
        ' The precondition that the species is absent makes the later count of 1 evidence that the
        ' import added it.
        Assert.Equal(0, Rotkehlchen())
        Using Server As New LaufenderServer("--refversion", "3")
            Environment.SetEnvironmentVariable("MULTIBASECS_REFSERVER", Server.Adresse)
            Try
                P.Hauptfenster.ImportReferenzData(False)
            Finally
                ' The variable is cleared in Finally, so later tests in the same process never
                ' reach the address of a server that has been stopped.
                Environment.SetEnvironmentVariable("MULTIBASECS_REFSERVER", Nothing)
            End Try
        End Using
        Assert.Equal(1, Rotkehlchen())
        Assert.Equal("3", App.Database.Parameter.GetValue("RefVersion"))
        ' The ID_Version values in tblRefVersion must sum to 3, the version this server was
        ' started with.
        Assert.Equal(3, CInt(App.Database.ExecuteScalar("SELECT SUM(ID_Version) FROM tblRefVersion")))
        Assert.True(App.NetObjects.Referenz.DoCheckData())
    End Sub

    <Fact>
    Public Sub Referenzlisten_VomServerInEineAndereDatenbankUebernommen()
        Dim App = P.Hauptfenster.Application
        ' A GUID in the file name gives each run its own target database in the temp folder.
        Dim Ziel As String = Path.Combine(Path.GetTempPath(), "MultiBaseCS_Ziel_" & Guid.NewGuid.ToString("N") & ".mbs")
        ' another MultiBaseCS database: a copy of the program's, without the server's Rotkehlchen
        File.Copy(P.Datei, Ziel)
        ' Each call opens and closes its own connection with Pooling=False, so no pooled
        ' connection keeps the copied file open when File.Delete runs at the end.
        Dim Fuehre = Function(Sql As String) As Object
                         Using con As New System.Data.SQLite.SQLiteConnection("Data Source=" & Ziel & ";Pooling=False"), cmd = con.CreateCommand()
                             con.Open()
                             cmd.CommandText = Sql
                             Return cmd.ExecuteScalar()
                         End Using
                     End Function
        ' The copy of the program's database may already contain 405 from the other test, so 405
        ' is deleted first to give the import something to add.
        Fuehre("DELETE FROM tblArten WHERE ID_Art = 405")
        Using Server As New LaufenderServer("--refversion", "4")
            Environment.SetEnvironmentVariable("MULTIBASECS_REFSERVER", Server.Adresse)
            Try
                ' without a local reference file it is fetched from the server first
                If File.Exists(App.System.LocalRefXFileName) Then File.Delete(App.System.LocalRefXFileName)
                App.RaiseImportReferenzData("Data Source=" & Ziel)
            Finally
                Environment.SetEnvironmentVariable("MULTIBASECS_REFSERVER", Nothing)
            End Try
        End Using
        ' SQLite returns COUNT(*) as a 64-bit integer, hence the comparison with 1L.
        Assert.Equal(1L, CLng(Fuehre("SELECT COUNT(*) FROM tblArten WHERE ID_Art = 405 AND Art_Deutsch = 'Rotkehlchen'")))
        File.Delete(Ziel)
    End Sub

    <Fact>
    Public Sub Referenzlistenpruefung_MeldetAktuellOderNichtErreichbar()
        Dim App = P.Hauptfenster.Application
        ' An empty criterion counts every row of tblArten.
        Dim nArten = Function() CInt(App.NetObjects.Access.DCount(App.Database.OLEDBConnection, "*", "tblArten", "", 0, Nothing, True))
        Dim Vorher = nArten()
        Try
            ' a server whose version is not newer than the imported one: nothing to load
            Using Server As New LaufenderServer("--refversion", "0")
                Environment.SetEnvironmentVariable("MULTIBASECS_REFSERVER", Server.Adresse)
                ' The messages shown while button 9530 is clicked must report that the lists are
                ' current, because a server version of 0 is not newer than any imported version.
                Assert.Contains("Referenzlisten sind aktuell", Meldungen(Sub() P.Klicke(9530)))
            End Using
            ' no server at that address any more
            Assert.Contains("Referenzlisten konnten nicht geprüft werden", Meldungen(Sub() P.Klicke(9530)))
        Finally
            Environment.SetEnvironmentVariable("MULTIBASECS_REFSERVER", Nothing)
        End Try
        ' Neither outcome may change the number of species.
        Assert.Equal(Vorher, nArten())
    End Sub

    <Fact>
    Public Sub Updatepruefung_SiehtDieVersionDesServers()
        Dim App = P.Hauptfenster.Application
        Using Server As New LaufenderServer("--version", "99.1.2")
            Environment.SetEnvironmentVariable("MULTIBASECS_UPDATESERVER", Server.Adresse)
            Try
                ' The option is turned on so that UpdatePruefen starts the check. The running
                ' check is then read from the private field _UpdateVorbereitung as a Task.
                App.Optionen.Options.IsCheckUpdate = True
                P.Rufe("UpdatePruefen")
                Dim Pruefung = CType(P.Feld("_UpdateVorbereitung"), Task(Of clsUpdate))
                ' The wait is bounded at 30 seconds, so a server that never answers fails the test
                ' instead of blocking it.
                Assert.True(Pruefung.Wait(30000))
                Assert.False(Pruefung.Result.HasError)
                Assert.Equal("99.1.2", Pruefung.Result.NewVersion)
                ' The test expects 99.1.2 to rank above the running program's version.
                Assert.True(Pruefung.Result.IsNewer)
            Finally
                Environment.SetEnvironmentVariable("MULTIBASECS_UPDATESERVER", Nothing)
            End Try
        End Using
    End Sub

End Class
