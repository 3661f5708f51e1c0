' Stand-in for the FTP server the Insectis export is uploaded to: any sign-in, passive mode, uploads (STOR) only.
' Started beside the HTTP services by Server.exe --ftpport <port> [--ftpdir <folder>]; each uploaded file is stored in the folder.
' The program reaches it through FtpServerURL= / MULTIBASECS_FTPSERVER (ftp://127.0.0.1:<port>).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Namespace Global.StandInServer

    Public Module Ftp

        ''' <summary>Listens on 127.0.0.1:Port; each client is served on its own thread.</summary>
        Public Sub Starte(Port As Integer, Ordner As String)
            Directory.CreateDirectory(Ordner)
            Dim Listener As New TcpListener(IPAddress.Loopback, Port)
            Listener.Start()
            Dim t As New Thread(Sub()
                                    Do
                                        Dim Client = Listener.AcceptTcpClient()
                                        Dim s As New Thread(Sub() Bediene(Client, Ordner)) With {.IsBackground = True}
                                        s.Start()
                                    Loop
                                End Sub) With {.IsBackground = True}
            t.Start()
        End Sub

        Private Sub Bediene(Client As TcpClient, Ordner As String)
            Dim Daten As TcpListener = Nothing
            Try
                Using Verbindung = Client, Strom = Client.GetStream(), r As New StreamReader(Strom, Encoding.UTF8), w As New StreamWriter(Strom, New UTF8Encoding(False)) With {.AutoFlush = True, .NewLine = vbCrLf}
                    w.WriteLine("220 Stand-in FTP server")
                    Do
                        Dim Zeile = r.ReadLine()
                        If Zeile Is Nothing Then Exit Do
                        Dim Teile = Zeile.Split({" "c}, 2)
                        Dim Befehl = Teile(0).ToUpperInvariant, Argument = If(Teile.Length > 1, Teile(1), "")
                        Select Case Befehl
                            Case "USER" : w.WriteLine("331 Password required")
                            Case "PASS" : w.WriteLine("230 Logged in")
                            Case "PWD" : w.WriteLine("257 ""/"" is the current directory")
                            ' CWD answers 250 but changes nothing. Every STOR below stores its
                            ' file directly in Ordner under the argument's bare file name,
                            ' whatever directory was named. A real FTP server stores the file
                            ' relative to the current working directory.
                            Case "CWD" : w.WriteLine("250 Directory changed")
                            Case "TYPE" : w.WriteLine("200 Type set")
                            Case "PASV", "EPSV"
                                Daten = New TcpListener(IPAddress.Loopback, 0)
                                Daten.Start()
                                Dim p = CType(Daten.LocalEndpoint, IPEndPoint).Port
                                w.WriteLine(If(Befehl = "PASV", "227 Entering Passive Mode (127,0,0,1," & (p \ 256) & "," & (p Mod 256) & ")",
                                                                "229 Entering Extended Passive Mode (|||" & p & "|)"))
                            Case "STOR"
                                If Daten Is Nothing Then w.WriteLine("425 Use PASV first") : Continue Do
                                w.WriteLine("150 Opening data connection")
                                Dim Datei = Path.Combine(Ordner, Path.GetFileName(Argument))
                                Using d = Daten.AcceptTcpClient(), f = File.Create(Datei)
                                    d.GetStream().CopyTo(f)
                                End Using
                                Daten.Stop() : Daten = Nothing
                                Console.WriteLine("FTP STOR " & Datei)
                                w.WriteLine("226 Transfer complete")
                            Case "QUIT"
                                w.WriteLine("221 Goodbye")
                                Exit Do
                            Case Else : w.WriteLine("502 Command not implemented")
                        End Select
                    Loop
                End Using
            Catch ex As Exception
                Console.WriteLine("FTP error: " & ex.Message)
            Finally
                Daten?.Stop()
            End Try
        End Sub

    End Module

End Namespace
