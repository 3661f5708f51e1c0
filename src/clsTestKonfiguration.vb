' Supplies connection strings, file paths and account data for test runs. Each value is looked up
' by name in three places, in order: settings read from up to two ini files, an environment
' variable derived from the name, and a built-in default. Some of those defaults depend on the
' machine name. The ini files are read on first access and cached for the rest of the process, and
' the file beside the assembly overrides the one in the user's local application data folder.
' Account values default to empty, and the two SQL Server login values throw a message that says
' where to put them.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Reflection

''' <summary>
''' All members are Shared, so the cached settings are common to the whole process.
''' </summary>
Friend NotInheritable Class clsTestKonfiguration
    ' Verbindungszeichenfolgen für SQL-Server und Oracle

    Private Const cSQLServer_Vorgabe As String = "Provider=SQLOLEDB.1;Password=<Kennwort>;User ID=MultiBaseCS_HomeUser;Initial Catalog=MultiBaseCS_TestDatenbank;Data Source=localhost\MULTIBASECS"
    Private Const cLocalDB_Datenbank As String = "MultiBaseCS_Testdatenbank"
    Private Const cLocalDB_Vorgabe As String = "Provider=SQLNCLI11.1;Data Source=(LocalDb)\MSSQLLocalDB;Integrated Security=SSPI;Initial Catalog=MultiBaseCS_Testdatenbank;AttachDBFilename=C:\Users\Public\melrevik GmbH\MultiBaseCS\LocalDB\MultiBaseCS_Testdatenbank.mdf"

    ''' <summary>
    ''' NachRechner picks one of each pair by machine name. These two settings have no default for
    ''' other machines, so they come out empty unless an ini file or environment variable sets them.
    ''' </summary>
    Private Const cOracle_Ares As String = "Provider=OraOLEDB.Oracle.1;Password=<Kennwort>;User ID=C##MultiBaseCS_Test;Data Source=127.0.0.1:1521/ORCLCDB"
    Private Const cOracle_Zeus As String = "Provider=OraOLEDB.Oracle.1;Password=<Kennwort>;User ID=C##MultiBaseCS_Test;Data Source=localhost:1521/ORCLCDB"

    Private Const cPostgreSQL_Ares As String = "Provider=Npgsql;Host=127.0.0.1;Port=5432;Database=multibasecs_test;Password=<Kennwort>;Username=multibasecs"
    Private Const cPostgreSQL_Zeus As String = "Provider=Npgsql;Host=localhost;Port=5432;Database=MultiBaseCS_Test;Password=<Kennwort>;Username=MultiBaseCS"

    ' weitere Einstellungen

    Private Const cExportMBS_Vorgabe As String = "D:\Softwaretest\MultiBaseCS_Softwaretest.mbs"
    ''' <summary>
    ''' For export and import files, the first known machine gets its own path, while the second and
    ''' any other machine use the general default.
    ''' </summary>
    Private Const cExportMBS_Ares As String = "D:\Temp\MultiBaseCS_Softwaretest.mbs"
    Private Const cImportWolf_Vorgabe As String = "D:\Projekte\MultiBaseCS Testdaten\MultiBaseCS MBCE\Testdaten Wolf.mbs"
    Private Const cImportWolf_Ares As String = "D:\MultiBaseCS Testdaten\MultiBaseCS MBCE\Testdaten Wolf.mbs"
    Private Const cImportLibellen_Vorgabe As String = "D:\Projekte\MultiBaseCS Testdaten\MultiBaseCS MBCE\MultiBaseCS_Libellen.mbs"
    Private Const cImportLibellen_Ares As String = "D:\MultiBaseCS Testdaten\MultiBaseCS MBCE\MultiBaseCS_Libellen.mbs"

    ''' <summary>
    ''' Shared ReadOnly rather than Const because the temp folder is only known at run time and
    ''' differs per user.
    ''' </summary>
    Private Shared ReadOnly cSQLite_Vorgabe As String = Path.Combine(Path.GetTempPath(), "MultiBaseCS_Testdatenbank.mbs")

    ''' <summary>
    ''' Nothing until first read through Eintraege; afterwards it holds the merged ini settings, so
    ''' later edits to the files are not seen by this process.
    ''' </summary>
    Private Shared _Eintraege As Dictionary(Of String, String)

    Friend Shared ReadOnly Property SQLServer As String
        Get
            Return Wert("SQLServer", cSQLServer_Vorgabe)
        End Get
    End Property
    Friend Shared ReadOnly Property SQLite As String
        Get
            Return Wert("SQLite", cSQLite_Vorgabe)
        End Get
    End Property
    Friend Shared ReadOnly Property LocalDB As String
        Get
            Return Wert("LocalDB", cLocalDB_Vorgabe)
        End Get
    End Property
    Friend Shared ReadOnly Property Oracle As String
        Get
            ' A value set in an ini file or environment variable takes precedence over the
            ' machine-based default.
            Return Wert("Oracle", NachRechner(cOracle_Ares, cOracle_Zeus))
        End Get
    End Property
    Friend Shared ReadOnly Property PostgreSQL As String
        Get
            Return Wert("PostgreSQL", NachRechner(cPostgreSQL_Ares, cPostgreSQL_Zeus))
        End Get
    End Property

    Friend Shared ReadOnly Property ExportMBS As String
        Get
            Return Wert("ExportMBS", NachRechner(cExportMBS_Ares, cExportMBS_Vorgabe, cExportMBS_Vorgabe))
        End Get
    End Property
    Friend Shared ReadOnly Property ImportWolf As String
        Get
            Return Wert("ImportWolf", NachRechner(cImportWolf_Ares, cImportWolf_Vorgabe, cImportWolf_Vorgabe))
        End Get
    End Property
    Friend Shared ReadOnly Property ImportLibellen As String
        Get
            Return Wert("ImportLibellen", NachRechner(cImportLibellen_Ares, cImportLibellen_Vorgabe, cImportLibellen_Vorgabe))
        End Get
    End Property

#Region "Lizenzdaten"

    ' die Zugangsdaten für die Onlinedienste

    Friend Shared ReadOnly Property CloudBenutzer As String
        ' Zugang zum Cloudkonto.
        ' Nur zum Test freigegeben unter www.dropbox.com

        Get
            Return Zugang("CloudBenutzer")
        End Get
    End Property
    Friend Shared ReadOnly Property CloudKennwort As String
        ' Zugang zum Cloudkonto.
        ' Nur zum Test freigegeben unter www.dropbox.com

        Get
            Return Zugang("CloudKennwort")
        End Get
    End Property
    Friend Shared ReadOnly Property OnlineSpeicher As String
        ' der Ordner in der Cloud
        ' nur zum Test freigegeben unter www.dropbox.com

        Get
            Return Zugang("OnlineSpeicher")
        End Get
    End Property

    Friend Shared ReadOnly Property BatlasBenutzer As String
        ' Zugang zum Batlaslizenzkonto.
        ' Nur zum Test freigegeben unter www.batlas.info

        Get
            Return Zugang("BatlasBenutzer")
        End Get
    End Property

    Friend Shared ReadOnly Property BatlasKennwort As String
        ' Zugang zum Batlaslizenzkonto.
        ' Nur zum Test freigegeben unter www.batlas.info

        Get
            Return Zugang("BatlasKennwort")
        End Get
    End Property

    Friend Shared ReadOnly Property NaturguckerBenutzer As String
        ' Zugang zum Naturguckerlizenzkonto.
        ' Nur zum Test freigegeben unter www.naturgucker.de

        Get
            Return Zugang("NaturguckerBenutzer")
        End Get
    End Property

    Friend Shared ReadOnly Property NaturguckerKennwort As String
        ' Zugang zum Naturguckerlizenzkonto.
        ' Nur zum Test freigegeben unter www.naturgucker.de

        Get
            Return Zugang("NaturguckerKennwort")
        End Get
    End Property

    Friend Shared ReadOnly Property OrnithoBenutzer As String
        ' Zugang zum Ornithologenlizenzkonto.
        ' Nur zum Test freigegeben unter www.ornitho.de

        Get
            Return Zugang("OrnithoBenutzer")
        End Get
    End Property

    Friend Shared ReadOnly Property OrnithoKennwort As String
        ' Zugang zum Ornithologenlizenzkonto.
        ' Nur zum Test freigegeben unter www.ornitho.de

        Get
            Return Zugang("OrnithoKennwort")
        End Get
    End Property

    Friend Shared ReadOnly Property ArtenfinderBenutzer As String
        ' Zugang zum Artenfinderlizenzkonto.
        ' Nur zum Test freigegeben unter www.Artenfinder.ch

        Get
            Return Zugang("ArtenfinderBenutzer")
        End Get
    End Property

    Friend Shared ReadOnly Property ArtenfinderKennwort As String
        ' Zugang zum Artenfinderlizenzkonto.
        ' Nur zum Test freigegeben unter www.Artenfinder.ch

        Get
            Return Zugang("ArtenfinderKennwort")
        End Get
    End Property

    Friend Shared ReadOnly Property SQLServerLogin As String
        ' Zugang zum SQL-Server ausserhalb der HomeOffice-Umgebung

        Get
            ' Pflichtwert turns a missing value into an exception instead of an empty string, so a
            ' test stops with an explanation rather than trying an empty login.
            Return Pflichtwert("SQLServerLogin", Zugang("SQLServerLogin"))
        End Get
    End Property

    Friend Shared ReadOnly Property SQLServerKennwort As String
        ' Kennwort zum SQL-Server ausserhalb der HomeOffice-Umgebung

        Get
            Return Pflichtwert("SQLServerKennwort", Zugang("SQLServerKennwort"))
        End Get
    End Property

    ''' <summary>
    ''' Returns the value unchanged unless it is Nothing, empty or whitespace; in that case it
    ''' throws InvalidOperationException with the text from FehlermeldungFehlt.
    ''' </summary>
    Friend Shared Function Pflichtwert(name As String, wert As String) As String
        If Not String.IsNullOrWhiteSpace(wert) Then
            Return wert
        End If

        Throw New InvalidOperationException(FehlermeldungFehlt(name))
    End Function

    ''' <summary>
    ''' Builds a message naming the missing setting, the current machine, both ini file paths and
    ''' the environment variable to set.
    ''' </summary>
    Friend Shared Function FehlermeldungFehlt(name As String) As String
        Return "Für den Testlauf fehlt die Einstellung " & name & " auf dem Rechner " & Environment.MachineName & "." & Environment.NewLine &
            Environment.NewLine &
            "Hinterlegen Sie den Wert in der Datei " & DateiPfadBenutzer() & "," & Environment.NewLine &
            "in der Datei " & DateiPfad() & Environment.NewLine &
            "oder in der Umgebungsvariable " & Umgebungsname(name) & "."
    End Function

    ''' <summary>
    ''' Lookup order is ini entry, then environment variable, then vorgabe. A blank ini entry counts
    ''' as missing, e.g. a line Oracle= with nothing after it lets the environment variable or the
    ''' default apply.
    ''' </summary>
    Private Shared Function Wert(name As String, vorgabe As String) As String
        Dim sWert As String = Nothing

        If Eintraege.TryGetValue(name, sWert) AndAlso Not String.IsNullOrWhiteSpace(sWert) Then
            Return sWert
        End If

        sWert = Environment.GetEnvironmentVariable(Umgebungsname(name))
        If Not String.IsNullOrWhiteSpace(sWert) Then
            Return sWert
        End If

        Return vorgabe
    End Function

    Private Shared Function Umgebungsname(name As String) As String
        ' Upper-cases the name with the invariant culture and puts a fixed prefix in front, e.g.
        ' CloudBenutzer maps to the prefix followed by CLOUDBENUTZER.
        Return "MBCS_TEST_" & name.ToUpperInvariant()
    End Function

    Private Shared Function Zugang(name As String) As String
        ' Accounts have no built-in default, so missing values come back as an empty string.
        Return Wert(name, "")
    End Function

    ''' <summary>
    ''' Lets callers read any setting by name, with the same lookup and empty default as the account
    ''' properties.
    ''' </summary>
    Friend Shared Function Zugangsdatum(name As String) As String
        Return Zugang(name)
    End Function

#End Region

    ''' <summary>
    ''' Compares the trimmed, lower-cased machine name, so case and surrounding spaces do not
    ''' matter; sonstige covers every other machine and is empty when omitted.
    ''' </summary>
    Private Shared Function NachRechner(ares As String, zeus As String, Optional sonstige As String = "") As String
        Dim strName As String = Environment.MachineName.Trim().ToLowerInvariant()

        Select Case strName
            Case "ares"
                Return ares
            Case "zeus"
                Return zeus
            Case Else
                Return sonstige
        End Select
    End Function

    Private Shared Function DateiPfad() As String
        ' The folder containing the executing assembly's file.
        Dim sOrdner As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)

        Return Path.Combine(sOrdner, "MultiBaseCS.Testlauf.ini")
    End Function

    Private Shared Function DateiPfadBenutzer() As String
        ' A per-user file in a fixed subfolder of the local application data folder.
        Return Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
            "melrevik",
            "MultiBaseCS.Testlauf.ini")
    End Function

    Private Shared ReadOnly Property Eintraege As Dictionary(Of String, String)
        Get
            ' Both files are loaded on first use. An empty dictionary is cached as well, so
            ' missing files are not searched for again.
            If _Eintraege Is Nothing Then
                _Eintraege = DateiLesen()
            End If

            Return _Eintraege
        End Get
    End Property

    Private Shared Function DateiLesen() As Dictionary(Of String, String)
        ' aus beiden ini-Dateien lesen: die Datei im Softwareverzeichnis überschreibt die in der Benutzerdatei hinterlegten Werte

        Dim oWerte As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        ' Order matters: the file beside the assembly is read second, so its entries replace
        ' same-named entries from the user file. Keys compare case-insensitively, so SQLite and
        ' sqlite in a file address the same setting.
        DateiLesenIn(oWerte, DateiPfadBenutzer())
        DateiLesenIn(oWerte, DateiPfad())
        Return oWerte
    End Function

    Private Shared Sub DateiLesenIn(oWerte As Dictionary(Of String, String), sDatei As String)
        ' ini-Datei mit den individuellen Zugangsparametern einlesen, wenn vorhanden

        Try
            ' A missing file is not an error; it simply adds no values.
            If File.Exists(sDatei) = False Then
                Exit Sub
            End If

            For Each sZeile As String In File.ReadAllLines(sDatei)
                Dim sText As String = sZeile.Trim()
                Dim intTrenner As Integer
                Dim sName As String
                Dim sWert As String

                If sText.Length = 0 Then
                    Continue For
                End If

                If sText.StartsWith(";") OrElse sText.StartsWith("#") Then
                    Continue For
                End If

                ' Section headers are skipped, so keys from all sections end up in one flat list
                ' and a later duplicate overwrites an earlier one.
                If sText.StartsWith("[") Then
                    Continue For
                End If

                intTrenner = sText.IndexOf("="c)
                ' Lines without = or starting with it are ignored.
                If intTrenner <= 0 Then
                    Continue For
                End If

                sName = sText.Substring(0, intTrenner).Trim()
                ' Splitting at the first = keeps any further = signs in the value, which
                ' connection strings need, e.g. a=b=c gives name a and value b=c.
                sWert = sText.Substring(intTrenner + 1).Trim()

                If sName.Length > 0 Then
                    oWerte(sName) = sWert
                End If
            Next
        Catch ex As Exception
            ' Any read failure is rethrown with the file path in the message, and the original
            ' exception is kept as the inner exception.
            Throw New InvalidOperationException("Die Datei " & sDatei & " kann nicht gelesen werden.", ex)
        End Try
    End Sub

End Class
