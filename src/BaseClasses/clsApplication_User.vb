Imports System.Security.Cryptography
Imports NORNERIO.Standard.Components
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.Standard.BaseClasses.Enums

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' The signed-in user of the open database (tblUser: GUID_User, ID_User, Login, UserName,
    ''' Password = SHA-256 of "GUID_User|password" in hex, ID_UserGroup, MaxListe, ChangePWD,
    ''' WindowsLogin, UserSQL, Flag_Deleted) and his rights (group, plus tblUserRights for the
    ''' group User).
    ''' </summary>
    Public Class clsApplication_User

        Private ReadOnly _App As clsApplication

        Public Sub New(App As clsApplication)
            _App = App
        End Sub

        Public ReadOnly Property GUID_User As String = ""
        Public ReadOnly Property ID_User As Integer
        Public ReadOnly Property Login As String = ""
        Public ReadOnly Property UserName As String = ""
        Public ReadOnly Property UserGroup As eUserGroup
        ''' <summary>Row limit of lists for this user; 0 = no limit.</summary>
        Public ReadOnly Property MaxListe As Integer
        ''' <summary>The user must change his password now.</summary>
        Public ReadOnly Property ChangePWD As Boolean
        Private _UserSQL As String = ""

        Public ReadOnly Property IsLoggedIn As Boolean
            Get
                Return _GUID_User <> ""
            End Get
        End Property

        Friend Shared Function PasswortHash(GUID_User As String, Passwort As String) As String
            Using sha As SHA256 = SHA256.Create()
                Dim b = sha.ComputeHash(Text.Encoding.UTF8.GetBytes(clsGlobalFunctions.FormatGUID_Std(GUID_User) & "|" & If(Passwort, "")))
                Return String.Concat(b.Select(Function(x) x.ToString("x2")))
            End Using
        End Function

        Private Function Lese(Where As String, Wert As Object) As DataRow
            If _App.Database.OLEDBConnection Is Nothing Then Return Nothing
            If Not _App.NetObjects.Access.ExistTable(_App.Database.OLEDBConnection, "tblUser", _App.Database.OLEDBTransaction, False) Then Return Nothing
            Dim dt As DataTable = _App.NetObjects.Access.GetDataTable(_App.Database.OLEDBConnection,
                "SELECT * FROM tblUser WHERE Flag_Deleted=0 AND " & Where & " ORDER BY ID_User",
                New Dictionary(Of String, Object) From {{"@p0", Wert}}, _App.Database.OLEDBTransaction)
            If dt.Rows.Count = 0 Then Return Nothing
            Return dt.Rows(0)
        End Function

        Private Sub Uebernehmen(r As DataRow)
            If r Is Nothing Then
                _GUID_User = "" : _ID_User = 0 : _Login = "" : _UserName = "" : _UserGroup = Nothing : _MaxListe = 0 : _ChangePWD = False : _UserSQL = ""
            Else
                _GUID_User = CStr(clsGlobalFunctions.NZ(r("GUID_User"), ""))
                _ID_User = CInt(clsGlobalFunctions.NZ(r("ID_User"), 0))
                _Login = CStr(clsGlobalFunctions.NZ(r("Login"), ""))
                _UserName = CStr(clsGlobalFunctions.NZ(r("UserName"), ""))
                _UserGroup = CType(CInt(clsGlobalFunctions.NZ(r("ID_UserGroup"), 0)), eUserGroup)
                _MaxListe = CInt(clsGlobalFunctions.NZ(r("MaxListe"), 0))
                _ChangePWD = CInt(clsGlobalFunctions.NZ(r("ChangePWD"), 0)) <> 0
                _UserSQL = CStr(clsGlobalFunctions.NZ(r("UserSQL"), ""))
            End If
            _App.OnUserChanged()
        End Sub

        ''' <summary>Signs in the user whose WindowsLogin is that Windows account ("DOMAIN\name" or "name").</summary>
        Public Function LoginWindowsUser(WindowsUserName As String, Password As String, ID_Domain As Integer) As Boolean
            Dim sName As String = If(WindowsUserName, "").Trim
            If sName = "" Then Return False
            Dim r As DataRow = Lese("lower(WindowsLogin)=lower(@p0)", sName)
            If r Is Nothing AndAlso sName.Contains("\") Then r = Lese("lower(WindowsLogin)=lower(@p0)", sName.Substring(sName.LastIndexOf("\"c) + 1))
            If r Is Nothing Then Return False
            Uebernehmen(r)
            Return True
        End Function

        ''' <summary>Signs in with login name and password; False when they do not match.</summary>
        Public Function LoginUser(UserName As String, Password As String) As Boolean
            Dim r As DataRow = Lese("lower(Login)=lower(@p0)", If(UserName, "").Trim)
            If r Is Nothing Then Return False
            Dim sGespeichert As String = CStr(clsGlobalFunctions.NZ(r("Password"), ""))
            If Not String.Equals(sGespeichert, PasswortHash(CStr(r("GUID_User")), Password), StringComparison.OrdinalIgnoreCase) Then Return False
            Uebernehmen(r)
            Return True
        End Function

        ''' <summary>Changes the current user's password (old one must match) and clears ChangePWD.</summary>
        Public Function ChangePassword(OldPassword As String, NewPassword As String) As Boolean
            If Not IsLoggedIn Then Return False
            Dim r As DataRow = Lese("GUID_User=@p0", _GUID_User)
            If r Is Nothing Then Return False
            If Not String.Equals(CStr(clsGlobalFunctions.NZ(r("Password"), "")), PasswortHash(_GUID_User, OldPassword), StringComparison.OrdinalIgnoreCase) Then Return False
            _App.NetObjects.Access.ExecuteNonQuery(_App.Database.OLEDBConnection, "UPDATE tblUser SET Password=@p0, ChangePWD=0 WHERE GUID_User=@p1",
                New Dictionary(Of String, Object) From {{"@p0", PasswortHash(_GUID_User, NewPassword)}, {"@p1", _GUID_User}}, _App.Database.OLEDBTransaction)
            _ChangePWD = False
            Return True
        End Function

        ''' <summary>The users of the database for the user management (GUID_User, Login, UserName, ID_UserGroup, WindowsLogin).</summary>
        Public Function GetUsers() As DataTable
            Return _App.NetObjects.Access.GetDataTable(_App.Database.OLEDBConnection,
                "SELECT GUID_User, Login, UserName, ID_UserGroup, WindowsLogin FROM tblUser WHERE Flag_Deleted=0 ORDER BY ID_User", Nothing, _App.Database.OLEDBTransaction)
        End Function

        ''' <summary>
        ''' Stores the changed rows of GetUsers: a new user gets an empty password that he must change
        ''' at his first login; a removed user is marked deleted.
        ''' </summary>
        Public Sub StoreUsers(Users As DataTable)
            Dim Sql As String = ""
            For Each r As DataRow In Users.Rows
                Dim p As New Dictionary(Of String, Object)
                Select Case r.RowState
                    Case DataRowState.Added
                        If CStr(clsGlobalFunctions.NZ(r("Login"), "")).Trim = "" Then Continue For
                        Dim sGUID As String = Guid.NewGuid.ToString("B").ToUpperInvariant
                        Sql = "INSERT INTO tblUser (GUID_User, Login, UserName, Password, ID_UserGroup, MaxListe, ChangePWD, WindowsLogin, UserSQL, Flag_Deleted) VALUES (@p4, @p0, @p1, @p5, @p2, 0, 1, @p3, '', 0)"
                        p("@p5") = PasswortHash(sGUID, "")
                        r("GUID_User") = sGUID
                    Case DataRowState.Modified
                        Sql = "UPDATE tblUser SET Login=@p0, UserName=@p1, ID_UserGroup=@p2, WindowsLogin=@p3 WHERE GUID_User=@p4"
                    Case DataRowState.Deleted
                        _App.NetObjects.Access.ExecuteNonQuery(_App.Database.OLEDBConnection, "UPDATE tblUser SET Flag_Deleted=1 WHERE GUID_User=@p0",
                            New Dictionary(Of String, Object) From {{"@p0", r("GUID_User", DataRowVersion.Original)}}, _App.Database.OLEDBTransaction)
                        Continue For
                    Case Else
                        Continue For
                End Select
                p("@p0") = CStr(r("Login")).Trim : p("@p1") = r("UserName") : p("@p2") = clsGlobalFunctions.NZ(r("ID_UserGroup"), CInt(eUserGroup.User))
                p("@p3") = r("WindowsLogin") : p("@p4") = r("GUID_User")
                _App.NetObjects.Access.ExecuteNonQuery(_App.Database.OLEDBConnection, Sql, p, _App.Database.OLEDBTransaction)
            Next
            Users.AcceptChanges()
            Refresh()
        End Sub

        ''' <summary>Loads the first database administrator as the current user (databases without login).</summary>
        Public Sub LoadAdmin()
            Uebernehmen(Lese("ID_UserGroup>=@p0", CInt(eUserGroup.DatabaseAdmin)))
            ' No login was asked, so no password change either.
            _ChangePWD = False
        End Sub

        ''' <summary>Reads the current user's data again.</summary>
        Public Sub Refresh()
            If Not IsLoggedIn Then Return
            Dim bChange As Boolean = _ChangePWD
            Uebernehmen(Lese("GUID_User=@p0", _GUID_User))
            _ChangePWD = _ChangePWD AndAlso bChange
        End Sub

        ''' <summary>
        ''' Whether the user has a right: administrators and the central editors have all rights,
        ''' guests none, users those listed for them in tblUserRights. ErrorMsg gets the reason.
        ''' </summary>
        Public Function HasRights(Right As eUserRights, Optional Info As String = "", Optional ByRef ErrorMsg As String = "", Optional Detail As String = "") As Boolean
            Dim bOK As Boolean
            Select Case _UserGroup
                Case eUserGroup.DatabaseAdmin, eUserGroup.ZH
                    bOK = True
                Case eUserGroup.Gast
                    bOK = False
                Case Else
                    bOK = IsLoggedIn AndAlso _App.Database.OLEDBConnection IsNot Nothing AndAlso
                          CInt(clsGlobalFunctions.NZ(_App.NetObjects.Access.ExecuteScalar(_App.Database.OLEDBConnection,
                              "SELECT COUNT(*) FROM tblUserRights WHERE GUID_User=@p0 AND ID_Right=@p1",
                              New Dictionary(Of String, Object) From {{"@p0", _GUID_User}, {"@p1", CInt(Right)}}, _App.Database.OLEDBTransaction), 0)) > 0
            End Select
            If Not bOK Then ErrorMsg = "Sie besitzen keine Berechtigung für diese Funktion (" & Right.ToString & ")." & If(If(Info, "").Trim <> "", " " & Info.Trim, "")
            Return bOK
        End Function

        ''' <summary>
        ''' The restriction of the observation list for this user as a WHERE fragment (without
        ''' WHERE): his own SQL filter (tblUser.UserSQL) unless DisableUserSQL; only protected
        ''' records when OnlyProtected; and for users below the central editors no internal
        ''' (NoIntern) and no false (NoFalse) records. "" when nothing applies.
        ''' </summary>
        Public Function UserWhereClause(DisableUserSQL As Boolean, OnlyProtected As Boolean, NoIntern As Boolean, NoFalse As Boolean, Bundesland As Object) As String
            Dim l As New List(Of String)
            If Not DisableUserSQL AndAlso _UserSQL.Trim <> "" Then l.Add("(" & _UserSQL.Trim & ")")
            If OnlyProtected Then l.Add("tblDaten.Flag_Geschuetzt=1")
            If _UserGroup < eUserGroup.ZH Then
                If NoIntern Then l.Add("tblDaten.Flag_Intern=0")
                If NoFalse Then l.Add("tblDaten.Flag_Falsch=0")
            End If
            Return String.Join(" AND ", l)
        End Function

    End Class

    ''' <summary>Rights of the program installation (not of the database user).</summary>
    Public Class clsApplication_UserRights

        Private ReadOnly _App As clsApplication

        Public Sub New(App As clsApplication)
            _App = App
        End Sub

        ''' <summary>Connections to server database systems (PostgreSQL, Oracle) are allowed.</summary>
        Public Property AllowOtherSQLConnection As Boolean = True

        ''' <summary>Places of BatBase may be edited: database administrators and central editors.</summary>
        Public ReadOnly Property AllowEditBatBaseOrte As Boolean
            Get
                Return _App.User.UserGroup >= eUserGroup.ZH
            End Get
        End Property

        ''' <summary>Places of BirdBase may be edited: database administrators and central editors.</summary>
        Public ReadOnly Property AllowEditBirdBaseOrte As Boolean
            Get
                Return _App.User.UserGroup >= eUserGroup.ZH
            End Get
        End Property

    End Class

End Namespace
