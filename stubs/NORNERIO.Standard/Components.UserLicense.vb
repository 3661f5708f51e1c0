' Stand-in for the maker's general library: NORNERIO.Standard.Components.clsUserLicense (asks the licence/sign-in server).
Imports System.Net
Imports System.Text.RegularExpressions

Namespace NORNERIO.Standard.Components

    ''' <summary>
    ''' Checks a user account at the licence/sign-in server (ServerUrl, a JSON POST of user and password).
    ''' Only the server's answer "valid" grants a licence; no answer, an error or any other answer does not.
    ''' </summary>
    Public Class clsUserLicense

        Public Enum eLicenseStatus
            Unknown = 0
            Valid = 1
            Invalid = 2
            Expired = 3
            NoConnection = 4
        End Enum

        Public Structure udtLicenseData
            Public Status As eLicenseStatus
            Public Message As String
        End Structure

        ''' <summary>Address of the licence server; default from the environment variable LICENSE_SERVER_URL, else http://127.0.0.1:8471/license.</summary>
        Public Shared Property ServerUrl As String = If(Environment.GetEnvironmentVariable("LICENSE_SERVER_URL"), "http://127.0.0.1:8471/license")

        ''' <summary>False when the check must not ask the user for sign-in data.</summary>
        Public Property IsQueryLogin As Boolean = True
        Public Property Username As String = ""
        Public Property AccessToken As String = ""
        Public Property RefreshToken As String = ""

        Private Shared Function Json(s As String) As String
            Return """" & If(s, "").Replace("\", "\\").Replace("""", "\""") & """"
        End Function

        Private Shared Function Feld(Antwort As String, Name As String) As String
            Dim m As Match = Regex.Match(Antwort, """" & Name & """\s*:\s*""((?:[^""\\]|\\.)*)""", RegexOptions.IgnoreCase)
            Return If(m.Success, Regex.Unescape(m.Groups(1).Value), "")
        End Function

        ''' <summary>Asks the server for the licence of the user (empty user: the user signed in last).</summary>
        Public Function HasLicense(User As String, Password As String) As udtLicenseData
            Dim r As New udtLicenseData With {.Status = eLicenseStatus.Unknown, .Message = ""}
            Dim benutzer As String = If(String.IsNullOrEmpty(User), Username, User)
            Try
                Dim req As HttpWebRequest = CType(WebRequest.Create(ServerUrl), HttpWebRequest)
                req.Method = "POST"
                req.ContentType = "application/json"
                req.Timeout = 10000
                Dim body As Byte() = Text.Encoding.UTF8.GetBytes("{""user"":" & Json(benutzer) & ",""password"":" & Json(Password) & ",""refreshToken"":" & Json(RefreshToken) & "}")
                Using s = req.GetRequestStream()
                    s.Write(body, 0, body.Length)
                End Using
                Dim antwort As String
                Using resp = CType(req.GetResponse(), HttpWebResponse), rd As New IO.StreamReader(resp.GetResponseStream())
                    antwort = rd.ReadToEnd()
                End Using
                r.Message = Feld(antwort, "message")
                Select Case Feld(antwort, "status").ToLowerInvariant
                    Case "valid"
                        r.Status = eLicenseStatus.Valid
                        Dim u As String = Feld(antwort, "username")
                        Username = If(u <> "", u, benutzer)
                        AccessToken = Feld(antwort, "accessToken")
                        RefreshToken = Feld(antwort, "refreshToken")
                    Case "expired" : r.Status = eLicenseStatus.Expired
                    Case Else : r.Status = eLicenseStatus.Invalid
                End Select
            Catch ex As WebException When ex.Response IsNot Nothing
                r.Status = eLicenseStatus.Invalid
                r.Message = ex.Message
            Catch ex As Exception
                r.Status = eLicenseStatus.NoConnection
                r.Message = ex.Message
            End Try
            Return r
        End Function

    End Class

End Namespace
