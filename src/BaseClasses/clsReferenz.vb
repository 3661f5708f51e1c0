Imports System.IO
Imports System.Net.Http
Imports NORNERIO.Standard.Components

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' The reference lists of the open database and their server: the server (address in
    ''' MultiBaseCS.ini "ReferenzServerURL" or env MULTIBASECS_REFSERVER) offers "version" (a
    ''' number) and "referenzlisten.refx" (the RefX file). The version imported last is the
    ''' database parameter "RefVersion".
    ''' </summary>
    Public Class clsReferenz

        Private ReadOnly _App As clsApplication

        Public Sub New(App As clsApplication)
            _App = App
        End Sub

        Public Property ShowProgress As Boolean

        ''' <summary>What the last HasUpdates found (server version).</summary>
        Public ReadOnly Property UpdateData As New clsReferenzUpdateData

        ''' <summary>True when the user's account may maintain reference lists (signed in at the sign-in server).</summary>
        Public ReadOnly Property IsUser As Boolean
            Get
                Return _App.AuthServer_IstAngemeldet
            End Get
        End Property

        Private ReadOnly Property ServerURL As String
            Get
                Return _App.Version.INIFileData.ReferenzServerURL.TrimEnd("/"c)
            End Get
        End Property

        Private Function Hole(Pfad As String) As Byte()
            Using c As New HttpClient With {.Timeout = TimeSpan.FromSeconds(30)}
                Return c.GetByteArrayAsync(ServerURL & "/" & Pfad).GetAwaiter.GetResult
            End Using
        End Function

        ''' <summary>
        ''' Number of updates the server has beyond the imported version: 0 = none, -1 = server not
        ''' reachable (or not configured), below -1 = the check failed.
        ''' </summary>
        Public Function HasUpdates(Data As clsReferenzUpdateData) As Integer
            If ServerURL = "" Then Return -1
            Dim sVersion As String
            Try
                sVersion = Text.Encoding.UTF8.GetString(Hole("version")).Trim
            Catch ex As Exception
                _App.AddApplicationLog("clsReferenz", "HasUpdates", "Referenzlisten-Server nicht erreichbar", ex.Message)
                Return -1
            End Try
            Dim nServer As Integer
            If Not Integer.TryParse(sVersion, nServer) Then Return -2
            Data.ServerVersion = nServer
            ' Time of the last successful check (the connect timer checks again after 10 days).
            If _App.Database.OLEDBConnection IsNot Nothing Then _App.Database.Parameter.SetParameter(clsEnums.eParameter.DatabaseReferenceUpdateTime, CStr(Now.Ticks))
            Dim nLokal As Integer
            Integer.TryParse(_App.Database.Parameter.GetValue("RefVersion"), nLokal)
            Return Math.Max(0, nServer - nLokal)
        End Function

        ''' <summary>Checks the reference lists of the database (species present, every species in a category 1-7).</summary>
        Public Function DoCheckData() As Boolean
            If _App.Database.OLEDBConnection Is Nothing Then Return False
            Dim nArten As Integer = _App.NetObjects.Access.DCount(_App.Database.OLEDBConnection, "*", "tblArten", "", 0, _App.Database.OLEDBTransaction, False)
            Dim nOhne As Integer = _App.NetObjects.Access.DCount(_App.Database.OLEDBConnection, "*", "tblArten", "ID_Kategorie NOT BETWEEN 1 AND 7 OR ID_Kategorie IS NULL", 0, _App.Database.OLEDBTransaction, False)
            If nArten <= 0 Then Return False
            If nOhne > 0 Then _App.AddApplicationLog("clsReferenz", "DoCheckData", "Arten ohne gültige Kategorie", CStr(nOhne))
            Return nOhne = 0
        End Function

        ''' <summary>
        ''' Downloads the RefX file and imports it into the open database (or the database of
        ''' ConnectionString); stores the server version as RefVersion.
        ''' </summary>
        Public Function DoUpdateData(ConnectionString As String, IsHidden As Boolean) As Boolean
            If Not UpdateLocalRefXFile(True) Then Return False
            Dim oApp As clsApplication = _App
            Dim bEigene As Boolean = If(ConnectionString, "").Trim <> ""
            Try
                If bEigene Then
                    oApp = New clsApplication()
                    oApp.Database.DoDataBaseChecks = False
                    Dim sFehler As String = ""
                    If Not oApp.Database.ConnectDataBaseConnectionString(ConnectionString, sFehler, False, False, False) Then Return False
                End If
                _App.RaiseImportStarted()
                With New NORNERIO.MultiBaseCS.Interfaces.clsImport_MBRef_Referenzlistenupdate(oApp)
                    .FileName = _App.System.LocalRefXFileName
                    .ShowProgress = ShowProgress AndAlso Not IsHidden
                    .UseTruncateTable = True
                    .StartImport()
                End With
                If UpdateData.ServerVersion > 0 Then oApp.Database.Parameter.SetValue("RefVersion", CStr(UpdateData.ServerVersion))
                _App.RaiseImportDone()
                Return True
            Catch ex As Exception
                _App.AddErrorLog(ex.Message, "clsReferenz", "Referenz", "DoUpdateData", 0, 0, "", False)
                Return False
            Finally
                If bEigene Then
                    oApp.Database.DisposeConnection()
                    oApp.Dispose()
                End If
            End Try
        End Function

        ''' <summary>Downloads the RefX file from the reference-list server when it is missing or old (or always with Force).</summary>
        Public Function UpdateLocalRefXFile(Optional Force As Boolean = False) As Boolean
            If Not Force AndAlso _App.System.LocalRefXFileValid Then Return True
            If ServerURL = "" Then Return False
            Try
                Dim b As Byte() = Hole("referenzlisten.refx")
                If b.Length = 0 Then Return False
                Dim sTmp As String = _App.System.LocalRefXFileName & ".tmp"
                File.WriteAllBytes(sTmp, b)
                If File.Exists(_App.System.LocalRefXFileName) Then File.Delete(_App.System.LocalRefXFileName)
                File.Move(sTmp, _App.System.LocalRefXFileName)
                Return True
            Catch ex As Exception
                _App.AddApplicationLog("clsReferenz", "UpdateLocalRefXFile", "Referenzdatei konnte nicht geladen werden", ex.Message)
                Return False
            End Try
        End Function

    End Class

    Public Class clsReferenzUpdateData
        Public Property ServerVersion As Integer
    End Class

End Namespace
