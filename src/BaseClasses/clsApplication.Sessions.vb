Imports System.IO
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' Sessions, import state, messages, the sign-in server tokens, the licence checks of the
    ''' server edition and the application configurations.
    ''' Sessions live in tblSessions of the open database: one row per running program, renewed by
    ''' the session timer; a row older than cSessionTimeoutMinutes counts as ended.
    ''' </summary>
    Partial Public Class clsApplication

        Private Const cSessionTimeoutMinutes As Integer = 15

#Region "Sessions"

        ''' <summary>
        ''' Whether a login on the database with that key is allowed: checks the other active
        ''' sessions of that database when it is the open one (exclusive use, running import).
        ''' Other databases cannot be looked into before connecting; they are allowed.
        ''' </summary>
        Public Function Session_CanLogIn(DataBaseKey As String) As eCanLoginStatus
            If Not IstOffeneDatenbank(DataBaseKey) Then Return eCanLoginStatus.CanLogin
            Try
                Dim dt As DataTable = AndereSitzungen()
                If dt.Select("Flag_Exclusive=1").Length > 0 Then Return eCanLoginStatus.Exclusive
                If dt.Select("Flag_Import=1").Length > 0 Then Return eCanLoginStatus.CurrentPendingImport
            Catch ex As Exception
                AddErrorLog(ex.Message, "clsApplication", "Sessions", "Session_CanLogIn", 0, 0, "", False)
            End Try
            Return eCanLoginStatus.CanLogin
        End Function

        ''' <summary>True when the key (DataSource\Catalog as frmRibbon builds it) names the open database.</summary>
        Private Function IstOffeneDatenbank(DataBaseKey As String) As Boolean
            If Database.OLEDBConnection Is Nothing Then Return False
            Return String.Equals(If(DataBaseKey, "").Trim.TrimEnd("\"c), Database.DataBaseNameWithInstance.Trim.TrimEnd("\"c), StringComparison.OrdinalIgnoreCase)
        End Function

        Private Function AndereSitzungen() As DataTable
            Return NetObjects.Access.GetDataTable(Database.OLEDBConnection,
                "SELECT ID_Session, GUID_User, Computer, Flag_Exclusive, Flag_Import, ImportText FROM tblSessions WHERE ID_Session<>@p0 AND LetzteAktivitaet>=@p1",
                New Dictionary(Of String, Object) From {{"@p0", CInt(System.ID_Session)}, {"@p1", Now.AddMinutes(-cSessionTimeoutMinutes)}},
                Database.OLEDBTransaction)
        End Function

        ''' <summary>Creates or renews the session row of this program; Exclusive marks exclusive use.</summary>
        Public Sub Session_Renew(Exclusive As Boolean)
            If Database.OLEDBConnection Is Nothing Then Return
            Try
                SessionSchreiben(Exclusive)
            Catch ex As Exception
                ' Without a session row the program still works; only the session checks are blind.
                AddErrorLog(ex.Message, "clsApplication", "Sessions", "Session_Renew", 0, 0, "", False)
            End Try
        End Sub

        Private Sub SessionSchreiben(Exclusive As Boolean)
            Dim oConn = Database.OLEDBConnection
            Dim nUpdated As Integer = 0
            If System.ID_Session <> 0 Then
                nUpdated = NetObjects.Access.ExecuteNonQuery(oConn, "UPDATE tblSessions SET LetzteAktivitaet=@p0, GUID_User=@p1, Flag_Exclusive=@p2 WHERE ID_Session=@p3",
                    New Dictionary(Of String, Object) From {{"@p0", Now}, {"@p1", If(User.GUID_User, "")}, {"@p2", If(Exclusive, 1, 0)}, {"@p3", CInt(System.ID_Session)}},
                    Database.OLEDBTransaction)
            End If
            If nUpdated <= 0 Then
                NetObjects.Access.ExecuteNonQuery(oConn, "INSERT INTO tblSessions (GUID_User, Computer, WindowsUser, Anmeldung, LetzteAktivitaet, Flag_Exclusive, Flag_Import, ImportText) VALUES (@p0, @p1, @p2, @p3, @p3, @p4, 0, '')",
                    New Dictionary(Of String, Object) From {{"@p0", If(User.GUID_User, "")}, {"@p1", Environment.MachineName}, {"@p2", Environment.UserName}, {"@p3", Now}, {"@p4", If(Exclusive, 1, 0)}},
                    Database.OLEDBTransaction)
                System.ID_Session = CInt(NetObjects.Access.ExecuteScalar(oConn, "SELECT MAX(ID_Session) FROM tblSessions WHERE Computer=@p0 AND WindowsUser=@p1",
                    New Dictionary(Of String, Object) From {{"@p0", Environment.MachineName}, {"@p1", Environment.UserName}}, Database.OLEDBTransaction))
            End If
        End Sub

        ''' <summary>Ends the session of this program (deletes its row).</summary>
        Public Sub Session_LogOff()
            If Database.OLEDBConnection Is Nothing OrElse System.ID_Session = 0 Then Return
            Try
                NetObjects.Access.ExecuteNonQuery(Database.OLEDBConnection, "DELETE FROM tblSessions WHERE ID_Session=@p0",
                    New Dictionary(Of String, Object) From {{"@p0", CInt(System.ID_Session)}}, Database.OLEDBTransaction)
            Catch ex As Exception
                AddErrorLog(ex.Message, "clsApplication", "Sessions", "Session_LogOff", 0, 0, "", False)
            End Try
            System.ID_Session = 0
        End Sub

        ''' <summary>True when this program holds the database exclusively.</summary>
        Public ReadOnly Property Session_IsExclusiveCurrentUser As Boolean
            Get
                If Database.OLEDBConnection Is Nothing OrElse System.ID_Session = 0 Then Return False
                Try
                    Return CInt(clsGlobalFunctions.NZ(NetObjects.Access.ExecuteScalar(Database.OLEDBConnection, "SELECT Flag_Exclusive FROM tblSessions WHERE ID_Session=@p0",
                        New Dictionary(Of String, Object) From {{"@p0", CInt(System.ID_Session)}}, Database.OLEDBTransaction), 0)) = 1
                Catch
                    Return False
                End Try
            End Get
        End Property

        ''' <summary>Clears the "import running" mark of this program's session.</summary>
        Public Sub Import_ResetState()
            If Database.OLEDBConnection Is Nothing OrElse System.ID_Session = 0 Then Return
            Try
                NetObjects.Access.ExecuteNonQuery(Database.OLEDBConnection, "UPDATE tblSessions SET Flag_Import=0, ImportText='' WHERE ID_Session=@p0",
                    New Dictionary(Of String, Object) From {{"@p0", CInt(System.ID_Session)}}, Database.OLEDBTransaction)
            Catch ex As Exception
                AddErrorLog(ex.Message, "clsApplication", "Sessions", "Import_ResetState", 0, 0, "", False)
            End Try
        End Sub

        ''' <summary>Text about imports running in other sessions of the open database with that key.</summary>
        Public Function Import_GetStateText(DataBaseKey As String) As String
            If Not IstOffeneDatenbank(DataBaseKey) Then Return ""
            Try
                Dim sb As New Text.StringBuilder
                For Each r As DataRow In AndereSitzungen().Select("Flag_Import=1")
                    If sb.Length > 0 Then sb.Append(vbNewLine)
                    sb.Append("Import auf " & clsGlobalFunctions.NZ(r("Computer"), "") & ": " & clsGlobalFunctions.NZ(r("ImportText"), ""))
                Next
                Return sb.ToString
            Catch
                Return ""
            End Try
        End Function

#End Region

#Region "Messages"

        ''' <summary>
        ''' Messages of the licence administration for that database. There is no licence database
        ''' in this setup, so there are none (Nothing).
        ''' </summary>
        Public Function Messages_Get(DataBaseKey As String) As Dictionary(Of Integer, String)
            Return Nothing
        End Function

        ''' <summary>Keys of the messages already shown in this run.</summary>
        Public ReadOnly Property Messages_HasShown As List(Of Integer)
            Get
                Return _Messages_HasShown
            End Get
        End Property

#End Region

#Region "Sign-in server"

        Private _AuthMeldungGezeigt As Boolean

        Public Property AuthServer_UserName As String = ""
        Public Property AuthServer_AccessToken As String = ""
        Public Property AuthServer_RefreshToken As String = ""
        ''' <summary>Expiry of the access token in ticks.</summary>
        Public Property AuthServer_AccessTokenExpires As Long

        Public ReadOnly Property AuthServer_IstAngemeldet As Boolean
            Get
                Return AuthServer_AccessToken.Trim <> "" AndAlso AuthServer_AccessTokenExpires > Now.Ticks
            End Get
        End Property

        ''' <summary>Allows the "sign-in needed" message to be shown again.</summary>
        Public Sub AuthServer_MeldungFreigeben()
            _AuthMeldungGezeigt = False
        End Sub

        ''' <summary>Tells the user once that a sign-in at the sign-in server is needed.</summary>
        Public Sub AuthServer_MeldeAnmeldungNoetig()
            If _AuthMeldungGezeigt Then Return
            _AuthMeldungGezeigt = True
            RaiseEvent ShowLicenseMessage("Für diese Funktion ist eine Anmeldung mit Ihrem " & Version.AppTitle & "-Benutzerkonto notwendig.")
            RaiseEvent AuthServer_AnmeldungGeaendert()
        End Sub

        ''' <summary>Signs out from the sign-in server.</summary>
        Public Sub AuthServer_Abmelden()
            AuthServer_AccessToken = ""
            AuthServer_RefreshToken = ""
            AuthServer_AccessTokenExpires = 0
            RaiseEvent AuthServer_AnmeldungGeaendert()
        End Sub

#End Region

#Region "Licence checks of the server edition"

        ''' <summary>
        ''' Licence check against the licence database (server edition). This setup has no licence
        ''' database, so the check fails with a message and no session id is assigned.
        ''' </summary>
        Public Function ServerCheckLicenseDataBase(ByRef ErrorMsg As String) As Boolean
            ErrorMsg = "Die Lizenzdatenbank ist nicht erreichbar. Es kann keine Lizenz für den Serverbetrieb zugewiesen werden."
            Return False
        End Function

        ''' <summary>
        ''' Licence check through the user account at the licence server; on success a session is
        ''' opened (System.ID_Session).
        ''' </summary>
        Public Function ServerCheckLicenseUserAccount(ByRef ErrorMsg As String) As Boolean
            Try
                License_Account.IsQueryLogin = False
                Dim oLicense = License_Account.HasLicense("", "")
                If oLicense.Status <> clsUserLicense.eLicenseStatus.Valid Then
                    ErrorMsg = "Für das Benutzerkonto ist keine gültige Lizenz vorhanden."
                    Return False
                End If
                If Database.OLEDBConnection IsNot Nothing Then Session_Renew(False)
                Return True
            Catch ex As Exception
                ErrorMsg = ex.Message
                Return False
            End Try
        End Function

#End Region

#Region "Application configurations"

        ''' <summary>The stored application configurations (tblApplicationConfig: ID_Config, Bezeichnung).</summary>
        Public ReadOnly Property ApplicationConfigItems As DataSet
            Get
                Return Database.GetDataset("SELECT ID_Config, Bezeichnung FROM tblApplicationConfig ORDER BY Bezeichnung")
            End Get
        End Property

        ''' <summary>Applies a stored configuration: its option values are written to the options
        ''' of the program, then ApplicationConfigApplied is raised.</summary>
        Public Sub ApplyApplicationConfig(ID_Config As Integer)
            Dim o As Object = NetObjects.Access.ExecuteScalar(Database.OLEDBConnection, "SELECT Config FROM tblApplicationConfig WHERE ID_Config=@p0",
                New Dictionary(Of String, Object) From {{"@p0", ID_Config}}, Database.OLEDBTransaction)
            Dim sXml As String = clsGlobalFunctions.NZ(o, "")
            If sXml.Trim = "" Then Throw New Exception("Die Anwendungskonfiguration " & ID_Config & " ist nicht vorhanden.")
            Optionen.FromXml(sXml)
            Optionen.Store()
            ResetOptionen()
            RaiseEvent ApplicationConfigApplied()
        End Sub

        ''' <summary>Saves the current options as an XML file.</summary>
        Public Sub SaveApplicationConfig(FileName As String)
            File.WriteAllText(FileName, Optionen.ToXml(), Text.Encoding.UTF8)
        End Sub

        ''' <summary>Loads options from an XML file written by SaveApplicationConfig.</summary>
        Public Function LoadApplicationConfig(FileName As String) As Boolean
            Try
                If Not File.Exists(FileName) Then Return False
                Optionen.FromXml(File.ReadAllText(FileName, Text.Encoding.UTF8))
                Optionen.Store()
                ResetOptionen()
                RaiseEvent ApplicationConfigApplied()
                Return True
            Catch ex As Exception
                AddErrorLog(ex.Message, "clsApplication", "Config", "LoadApplicationConfig", 0, 0, FileName, False)
                Return False
            End Try
        End Function

#End Region

    End Class

End Namespace
