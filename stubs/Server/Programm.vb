' Stand-in for the two internet services MultiBaseCS calls: the reference-list server and the update server.
' Listens on 127.0.0.1 only. Start: mono Server.exe [--port 8765] [--version 1.0.0] [--url <download address>] [--refversion 2]
' The program reaches it through MultiBaseCS.ini beside the exe (ReferenzServerURL=http://127.0.0.1:8765,
' UpdateServerURL=http://127.0.0.1:8765) or the environment variables MULTIBASECS_REFSERVER / MULTIBASECS_UPDATESERVER.
'   GET /latest               -> {"version":"<--version>","url":"<--url>"}   (update server)
'   GET /version              -> <--refversion>                              (reference-list server)
'   GET /referenzlisten.refx  -> SQLite file with tblArten and tblRefVersion (built at start)
'   GET/POST /portal/<name>   -> the online portals (Portale.vb); the program reaches them through PortalServerURL= / MULTIBASECS_PORTALSERVER
' With --ftpport <port> [--ftpdir <folder>] it also stands in for the FTP server of the Insectis export (Ftp.vb).
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Data.SQLite

Namespace Global.StandInServer

    Public Module Programm

        ' Species the server's list adds to the shipped base list: ID_Art, ID_Kategorie, ID_Gruppe, German, scientific name, family.
        Private ReadOnly NeueArten As Object()() = {
            New Object() {106, 1, 8, "Feuersalamander", "Salamandra salamandra", "Salamandridae"},
            New Object() {204, 2, 10, "Flussbarsch", "Perca fluviatilis", "Percidae"},
            New Object() {306, 3, 70, "Feldhase", "Lepus europaeus", "Leporidae"},
            New Object() {405, 4, 20, "Rotkehlchen", "Erithacus rubecula", "Muscicapidae"},
            New Object() {506, 5, 45, "Zitronenfalter", "Gonepteryx rhamni", "Pieridae"},
            New Object() {605, 6, 3, "Stieleiche", "Quercus robur", "Fagaceae"},
            New Object() {704, 7, 1, "Hallimasch", "Armillaria mellea", "Physalacriaceae"}}

        Public Function Main(args As String()) As Integer
            Dim Port As Integer = 8765, Version As String = "1.0.0", DownloadURL As String = "", RefVersion As Integer = 2
            Dim FtpPort As Integer = 0, FtpOrdner As String = Path.Combine(Path.GetTempPath(), "StandInServer_FTP")
            For i = 0 To args.Length - 2
                Select Case args(i).ToLowerInvariant
                    Case "--port" : Port = CInt(args(i + 1))
                    Case "--version" : Version = args(i + 1)
                    Case "--url" : DownloadURL = args(i + 1)
                    Case "--refversion" : RefVersion = CInt(args(i + 1))
                    Case "--ftpport" : FtpPort = CInt(args(i + 1))
                    Case "--ftpdir" : FtpOrdner = args(i + 1)
                End Select
            Next

            Dim RefX As Byte() = BaueReferenzliste(RefVersion)
            Dim Latest As String = "{""version"":""" & Json(Version) & """,""url"":""" & Json(DownloadURL) & """}"
            Dim Adresse As String = "http://127.0.0.1:" & Port & "/"

            If FtpPort > 0 Then Ftp.Starte(FtpPort, FtpOrdner)
            Using Listener As New HttpListener
                Listener.Prefixes.Add(Adresse)
                Listener.Start()
                Console.WriteLine("Stand-in server on " & Adresse & " (update version " & Version & ", reference lists version " & RefVersion & ")")
                Console.Out.Flush()
                Do
                    Dim c As HttpListenerContext = Listener.GetContext()
                    Try
                        Dim Pfad As String = c.Request.Url.AbsolutePath.TrimEnd("/"c).ToLowerInvariant
                        Dim Status As Integer = 200, Antwort As Byte() = Nothing, Typ As String = "text/plain; charset=utf-8"
                        If Pfad.StartsWith("/portal/") Then
                            Antwort = Portale.Bediene(c.Request, Pfad, Status) : Typ = "text/csv; charset=utf-8"
                        ElseIf c.Request.HttpMethod <> "GET" Then
                            Status = 405
                        ElseIf Pfad = "/latest" Then
                            Antwort = Encoding.UTF8.GetBytes(Latest) : Typ = "application/json; charset=utf-8"
                        ElseIf Pfad = "/version" Then
                            Antwort = Encoding.UTF8.GetBytes(CStr(RefVersion))
                        ElseIf Pfad = "/referenzlisten.refx" Then
                            Antwort = RefX : Typ = "application/octet-stream"
                        Else
                            Status = 404
                        End If
                        If Antwort Is Nothing Then Antwort = Encoding.UTF8.GetBytes(Status & If(Status = 404, " Not Found", " Method Not Allowed"))
                        c.Response.StatusCode = Status
                        c.Response.ContentType = Typ
                        c.Response.ContentLength64 = Antwort.Length
                        c.Response.OutputStream.Write(Antwort, 0, Antwort.Length)
                        Console.WriteLine(c.Request.HttpMethod & " " & c.Request.Url.AbsolutePath & " -> " & Status)
                    Catch ex As Exception
                        Console.WriteLine("Error: " & ex.Message)
                    Finally
                        c.Response.Close()
                    End Try
                Loop
            End Using
        End Function

        ''' <summary>
        ''' Builds the RefX file (a SQLite database): tblArten with the shipped base species and the server's
        ''' own, and tblRefVersion with the served version. Returns its bytes.
        ''' </summary>
        Private Function BaueReferenzliste(RefVersion As Integer) As Byte()
            Dim Datei As String = Path.Combine(Path.GetTempPath(), "StandInServer_" & Guid.NewGuid.ToString("N") & ".refx")
            Try
                Using con As New SQLiteConnection("Data Source=" & Datei & ";Pooling=False")
                    con.Open()
                    Ausfuehren(con, "CREATE TABLE tblArten (ID_Art INTEGER NOT NULL PRIMARY KEY, ID_Kategorie INTEGER NOT NULL, ID_Gruppe INTEGER NOT NULL DEFAULT 0, " &
                                    "Art_Deutsch TEXT, Art_Wissenschaftlich TEXT NOT NULL, Familie TEXT, SystemCode TEXT, ID_TaxaStatus INTEGER DEFAULT 0)")
                    Ausfuehren(con, "CREATE TABLE tblRefVersion (ID_Version INTEGER NOT NULL PRIMARY KEY, Bezeichnung TEXT, Datum DATETIME)")
                    Using s = GetType(Programm).Assembly.GetManifestResourceStream("RefData.sql"), r As New StreamReader(s, Encoding.UTF8)
                        Dim Zeile As String = r.ReadLine()
                        While Zeile IsNot Nothing
                            If Zeile.StartsWith("INSERT INTO tblArten ", StringComparison.OrdinalIgnoreCase) Then Ausfuehren(con, Zeile)
                            Zeile = r.ReadLine()
                        End While
                    End Using
                    For Each a In NeueArten
                        Ausfuehren(con, "INSERT OR REPLACE INTO tblArten (ID_Art, ID_Kategorie, ID_Gruppe, Art_Deutsch, Art_Wissenschaftlich, Familie, SystemCode, ID_TaxaStatus) " &
                                        "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, 0)", a(0), a(1), a(2), a(3), a(4), a(5), CStr(a(0)))
                    Next
                    Ausfuehren(con, "INSERT INTO tblRefVersion (ID_Version, Bezeichnung, Datum) VALUES (@p0, @p1, @p2)",
                               RefVersion, "Referenzlisten (Stand-in-Server)", Now.ToString("yyyy-MM-dd HH:mm:ss"))
                End Using
                Return File.ReadAllBytes(Datei)
            Finally
                File.Delete(Datei)
            End Try
        End Function

        Private Sub Ausfuehren(con As SQLiteConnection, Sql As String, ParamArray Werte As Object())
            Using cmd = con.CreateCommand()
                cmd.CommandText = Sql
                For i = 0 To Werte.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, Werte(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Private Function Json(s As String) As String
            Return s.Replace("\", "\\").Replace("""", "\""")
        End Function

    End Module

End Namespace
