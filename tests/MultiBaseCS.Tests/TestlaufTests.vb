Imports System.IO
Imports System.Reflection
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports Xunit

''' <summary>
''' The command-line test runs (-importtest=, -exporttest=, ...): the built program is started as
''' a process on a new SQLite test database (MBCS_TEST_SQLITE) and judged by exit code, log and
''' database rows.
''' </summary>
Public Class TestlaufTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets its own folder and test
    ''' database.
    ''' </summary>
    Private ReadOnly _Ordner As String = Path.Combine(Path.GetTempPath(), "MultiBaseCS_Testlauf_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _Datenbank As String

    Public Sub New()
        Directory.CreateDirectory(_Ordner)
        _Datenbank = Path.Combine(_Ordner, "test.mbs")
    End Sub

    ''' <summary>
    ''' A recursive delete; failures are ignored, so a file still in use cannot fail the test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(_Ordner, True)
        Catch
        End Try
    End Sub

    ''' <summary>Runs the program with the switches (at most two minutes); returns exit code and output.</summary>
    Private Function Starte(Datenbank As String, ParamArray Schalter As String()) As (Code As Integer, Ausgabe As String)
        ' The program is always started through mono, with each switch quoted. For example,
        ' "-importtest=/tmp/x/beob.csv" becomes mono "<exe>" "-importtest=/tmp/x/beob.csv".
        Dim sExe As String = GetType(Global.MultiBaseCS.frmRibbon).Assembly.Location
        Dim oInfo As New ProcessStartInfo("mono", """" & sExe & """ " & String.Join(" ", Schalter.Select(Function(s) """" & s & """"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        ' MBCS_TEST_SQLITE tells the child process which database file to use; it is set for this
        ' process only.
        oInfo.EnvironmentVariables("MBCS_TEST_SQLITE") = Datenbank
        oInfo.EnvironmentVariables("MONO_IOMAP") = "all"
        Using oProzess As Process = Process.Start(oInfo)
            ' Both streams are read before waiting, so neither pipe can fill up and block the
            ' program.
            Dim tAusgabe = oProzess.StandardOutput.ReadToEndAsync()
            Dim tFehler = oProzess.StandardError.ReadToEndAsync()
            ' 120000 ms is the two-minute limit; on timeout the process is killed before the
            ' exception.
            If Not oProzess.WaitForExit(120000) Then
                oProzess.Kill()
                Throw New TimeoutException("Der Testlauf " & String.Join(" ", Schalter) & " endete nicht binnen zwei Minuten.")
            End If
            oProzess.WaitForExit()
            ' Standard output and standard error are joined into one text for the assertions and
            ' failure messages.
            Return (oProzess.ExitCode, tAusgabe.Result & tFehler.Result)
        End Using
    End Function

    Private Function Anzahl(Datenbank As String, Tabelle As String, Optional Bedingung As String = "") As Integer
        ' Each count opens its own connection and closes it in Finally, so no handle stays open
        ' while the next program run uses the file.
        Dim App As New clsApplication()
        Assert.True(App.Database.ConnectDataBase(Datenbank, False))
        Try
            Return CInt(App.NetObjects.Access.DCount(App.Database.OLEDBConnection, "*", Tabelle, Bedingung, 0, Nothing, True))
        Finally
            App.Database.DisposeConnection()
        End Try
    End Function

    Private Function Datei(Name As String, Inhalt As String) As String
        Dim sPfad As String = Path.Combine(_Ordner, Name)
        File.WriteAllText(sPfad, Inhalt)
        Return sPfad
    End Function

    <Fact>
    Public Sub Importtest_ImportiertInDieNeueDatenbankMitSQLProfil_UndEndetBeiUnlesbarerDateiMitEins()
        ' The rows are separated by semicolons and LF, with a header and two data rows.
        Dim sCsv = Datei("beob.csv", "ID_Art;Datum;Anzahl;Bemerkung" & vbLf & "101;01.05.2025;3;A" & vbLf & "102;02.05.2025;5;B" & vbLf)
        Dim r = Starte(_Datenbank, "-importtest=" & sCsv)
        Assert.True(r.Code = 0, r.Ausgabe)
        Assert.Equal(2, Anzahl(_Datenbank, "tblDaten", "Flag_LastImport = 1"))
        ' The pattern [1-9][0-9]* requires a count of at least one statement.
        Assert.Matches("SQL-Profil: [1-9][0-9]* Anweisungen", r.Ausgabe)

        Dim sFalsch = Datei("falsch.csv", "ID_Art;Datum" & vbLf & "101;kein Datum" & vbLf)
        r = Starte(_Datenbank, "-importtest=" & sFalsch)
        ' An unreadable date must end the run with code 1.
        Assert.Equal(1, r.Code)
        ' The table still holds only the first file's two rows, so the failed import wrote
        ' nothing.
        Assert.Equal(2, Anzahl(_Datenbank, "tblDaten"))
    End Sub

    <Fact>
    Public Sub Exporttest_SchreibtDieBeobachtungenAlsExcelDatei()
        Dim sCsv = Datei("beob.csv", "ID_Art;Datum;Anzahl" & vbLf & "101;01.05.2025;3" & vbLf)
        Assert.Equal(0, Starte(_Datenbank, "-importtest=" & sCsv).Code)
        Dim sZiel = Path.Combine(_Ordner, "export.xlsx")

        Dim r = Starte(_Datenbank, "-exporttest=" & sZiel)
        Assert.True(r.Code = 0, r.Ausgabe)
        Dim Kopf = File.ReadAllBytes(sZiel).Take(2).ToArray
        ' An xlsx file is a zip archive, which starts with the bytes "PK".
        Assert.Equal(New Byte() {AscW("P"c), AscW("K"c)}, Kopf)

        ' the written file imports again into another new database
        Dim sZweite = Path.Combine(_Ordner, "zweite.mbs")
        ' A new database file is created by the import itself.
        Assert.Equal(0, Starte(sZweite, "-importtest=" & sZiel).Code)
        Assert.Equal(1, Anzahl(sZweite, "tblDaten", "ID_Art = 101"))
    End Sub

    <Fact>
    Public Sub Checktest_MeldetDieBefundeDerGeprueftenDatenbank()
        Dim sGeprueft = Path.Combine(_Ordner, "geprueft.mbs")
        ' A far-future date and a negative count each trigger one finding of the check.
        Dim sCsv = Datei("fehler.csv", "ID_Art;Datum;Anzahl" & vbLf & "101;01.05.2099;-2" & vbLf)
        Assert.Equal(0, Starte(sGeprueft, "-importtest=" & sCsv).Code)

        ' The program runs on its own database and checks the other one named in the switch.
        Dim r = Starte(_Datenbank, "-checktest=" & sGeprueft)
        Assert.True(r.Code = 0, r.Ausgabe)
        Assert.Contains("Prüfung Datum: 1 Befunde", r.Ausgabe)
        Assert.Contains("Prüfung Anzahl: 1 Befunde", r.Ausgabe)
    End Sub

    <Fact>
    Public Sub Ortetest_LegtOrteAnUndLiestSieZurueck()
        ' An empty -ortetest= value with a count of 3 and the write switch creates three places
        ' named "Testlauf-Ort …".
        Dim r = Starte(_Datenbank, "-ortetest=", "-ortetest-anzahl=3", "-ortetest-schreiben")
        Assert.True(r.Code = 0, r.Ausgabe)
        Assert.Equal(3, Anzahl(_Datenbank, "tblGeometrie", "Ortsbezeichnung LIKE 'Testlauf-Ort %'"))
        ' An unknown value must end the run with code 1.
        Assert.Equal(1, Starte(_Datenbank, "-ortetest=unbekannt").Code)
    End Sub

    <Fact>
    Public Sub Batchtest_PlantDenExportAllerBeobachtungenEin()
        Dim sCsv = Datei("beob.csv", "ID_Art;Datum;Anzahl" & vbLf & "101;01.05.2025;3" & vbLf & "102;01.05.2025;4" & vbLf)
        Assert.Equal(0, Starte(_Datenbank, "-importtest=" & sCsv).Code)

        Dim r = Starte(_Datenbank, "-batchtest=" & Path.Combine(_Ordner, "batch.xlsx"))
        Assert.True(r.Code = 0, r.Ausgabe)
        ' The batch export is only queued: exactly one worker item is expected.
        Assert.Equal(1, Anzahl(_Datenbank, "tblWorkerItems"))
    End Sub

    <Fact>
    Public Sub Testlauf_EndetUndPrueftDasSchreibenEinerBeobachtung()
        ' Every module is shown once; none may log an error. The reference lists come from the stand-in server.
        Dim r As (Code As Integer, Ausgabe As String)
        ' No --refversion argument is given; the output must then report version 2.
        Using Server As New LaufenderServer()
            Environment.SetEnvironmentVariable("MULTIBASECS_REFSERVER", Server.Adresse)
            Try
                r = Starte(_Datenbank, "-testlauf")
            Finally
                Environment.SetEnvironmentVariable("MULTIBASECS_REFSERVER", Nothing)
            End Try
        End Using
        Assert.Contains("Beobachtung geschrieben, gelesen, geändert und gelöscht.", r.Ausgabe)
        Assert.Contains("Referenzlisten vom Server übernommen: Version 2.", r.Ausgabe)
        Assert.Contains("Projektionen umgerechnet.", r.Ausgabe)
        Assert.Contains("Module angezeigt.", r.Ausgabe)
        ' The exit code is checked after the message checks, so a failure still shows which steps
        ' ran.
        Assert.True(r.Code = 0, r.Ausgabe)
        Assert.Contains("ERFOLG: Testlauf", r.Ausgabe)
        ' The test observation must be gone, since the run also deletes it.
        Assert.Equal(0, Anzahl(_Datenbank, "tblDaten"))
    End Sub

    <Fact>
    Public Sub Fehlermeldung_ZeigtUrsacheUndAufrufliste()
        Dim App As New clsApplication()
        Dim Fehler As Exception = Nothing
        Try
            Try
                ' The exception is thrown in Wirf, reached through Mitte, and wrapped in an outer
                ' exception, so the log must show both the cause and the inner call list.
                Mitte()
            Catch ex As Exception
                Throw New Exception("äußerer Fehler", ex)
            End Try
        Catch ex As Exception
            Fehler = ex
        End Try
        Dim sLog = Path.Combine(App.System.LogFolder, "Error.log")
        ' The lines already in the log are counted, so only the new entry is read afterwards.
        Dim nVorher = If(File.Exists(sLog), File.ReadAllLines(sLog).Length, 0)

        ' Unattended, the dialog answers with its default button instead of waiting.
        NORNERIO.Standard.Components.clsGlobalFunctions.IstUnbeaufsichtigt = True
        ' The main form is saved and replaced with a new one for the dialog; Finally restores it
        ' and turns unattended mode off again.
        Dim oHauptfenster = Global.MultiBaseCS.mdlMain.frmRibbon
        ' MyApplication is a non-public type, so it is created with nonPublic set to True.
        Dim oAnwendung = Activator.CreateInstance(GetType(Global.MultiBaseCS.frmRibbon).Assembly.GetType("MultiBaseCS.My.MyApplication"), True)
        Try
            Global.MultiBaseCS.mdlMain.frmRibbon = New Global.MultiBaseCS.frmRibbon()
            ' ShowErrorMessage is private and returns whether the program should end; with the
            ' default button it must not.
            Dim bBeenden = CBool(oAnwendung.GetType.GetMethod("ShowErrorMessage", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oAnwendung, {Fehler}))
            Assert.False(bBeenden)
        Finally
            Global.MultiBaseCS.mdlMain.frmRibbon?.Dispose()
            Global.MultiBaseCS.mdlMain.frmRibbon = oHauptfenster
            NORNERIO.Standard.Components.clsGlobalFunctions.IstUnbeaufsichtigt = False
        End Try

        ' Skip(nVorher) keeps only the lines written by this call.
        Dim sEintrag = String.Join(vbLf, File.ReadAllLines(sLog).Skip(nVorher))
        Assert.Contains("innere Ursache", sEintrag)
        ' the call list holds every frame of the inner trace, not only its first one
        Assert.Contains("TestlaufTests.Wirf", sEintrag)
        Assert.Contains("TestlaufTests.Mitte", sEintrag)
        Assert.Contains("TestlaufTests.Fehlermeldung_ZeigtUrsacheUndAufrufliste", sEintrag)
    End Sub

    ''' <summary>
    ''' NoInlining keeps Mitte and Wirf as frames of their own, so their names appear in the stack
    ''' trace.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Shared Sub Mitte()
        Wirf()
    End Sub

    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Shared Sub Wirf()
        Throw New InvalidOperationException("innere Ursache")
    End Sub

End Class

''' <summary>The user code routines, run from the list's RunUserCode event on the open database.</summary>
Public Class UsercodeTests
    Implements IClassFixture(Of GestartetesProgramm)

    Private ReadOnly P As GestartetesProgramm

    Public Sub New(Programm As GestartetesProgramm)
        P = Programm
    End Sub

    <Fact>
    Public Sub CreateBeobachtungen_LegtFuerOrteMitDaten2018EineBeobachtung2019An()
        Dim App = P.Hauptfenster.Application
        Dim Verbindung = App.Database.OLEDBConnection
        Dim sOrt As String = "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"
        ' A new place, and an observation at it with Jahr 2018, give the routine something to
        ' continue.
        App.NetObjects.Access.ExecuteNonQuery(Verbindung, "INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung) VALUES (@p0, 'Teich')", New Dictionary(Of String, Object) From {{"@p0", sOrt}})
        App.NetObjects.Access.ExecuteNonQuery(Verbindung, "INSERT INTO tblDaten (GUID_Daten, ID_Art, GUID_Ort, Jahr) VALUES (@p0, 101, @p1, 2018)",
                                              New Dictionary(Of String, Object) From {{"@p0", "{" & Guid.NewGuid.ToString.ToUpperInvariant & "}"}, {"@p1", sOrt}})

        ' Unattended mode lets dialogs answer with their default button; it is reset in Finally
        ' for the other tests.
        NORNERIO.Standard.Components.clsGlobalFunctions.IstUnbeaufsichtigt = True
        Try
            P.Rufe("_Liste_RunUserCode", "CreateBeobachtungen")
            ' a second run finds the place complete and adds nothing
            P.Rufe("_Liste_RunUserCode", "CreateBeobachtungen")
        Finally
            NORNERIO.Standard.Components.clsGlobalFunctions.IstUnbeaufsichtigt = False
        End Try

        ' After two runs there must still be exactly one 2019 observation for the place.
        Assert.Equal(1, CInt(App.NetObjects.Access.DCount(Verbindung, "*", "tblDaten", "Jahr = 2019 AND GUID_Ort = '" & sOrt & "'", 0, Nothing, True)))
        ' the new observation belongs to a committed import record
        Assert.Equal(1, CInt(App.NetObjects.Access.DCount(Verbindung, "*", "tblImporte", "Flag_Commit = 1 AND GUID_Import IN (SELECT GUID_Import FROM tblDaten WHERE Jahr = 2019)", 0, Nothing, True)))
    End Sub

    <Fact>
    Public Sub DetectForms_SchreibtFormulareUndSteuerelementeInTblControls()
        Dim App = P.Hauptfenster.Application
        NORNERIO.Standard.Components.clsGlobalFunctions.IstUnbeaufsichtigt = True
        Try
            P.Rufe("_Liste_RunUserCode", "DetectForms")
        Finally
            NORNERIO.Standard.Components.clsGlobalFunctions.IstUnbeaufsichtigt = False
        End Try
        Dim n = CInt(App.NetObjects.Access.DCount(App.Database.OLEDBConnection, "*", "tblControls", "", 0, Nothing, True))
        Console.WriteLine("tblControls: " & n)
        ' At least one form or control must have been written to tblControls.
        Assert.True(n > 0)
    End Sub

End Class
