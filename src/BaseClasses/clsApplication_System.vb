Imports System.IO
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.Standard.BaseClasses.Enums

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>The environment of the program: main window, folders, federal state of the open
    ''' database, session id, start-up problems and the help.</summary>
    Partial Public Class clsApplication_System

        Private ReadOnly _App As clsApplication
        Private _Bundesland As eBundeslaender

        Public Sub New(App As clsApplication)
            _App = App
        End Sub

        Public Property MainWindow As Form
        Public Property HelpPathWeb As String = ""
        ''' <summary>Problems found at start-up, as text (empty when none).</summary>
        Public Property SystemErrors As String = ""
        Public Property IsEnableTraceLog As Boolean
        ''' <summary>Id of this program's session row (tblSessions); 0 = no session.</summary>
        Public Property ID_Session As Integer
        Public Property URLBrowserPage As String = ""

        ''' <summary>The federal state of the open database; a change is stored and raises BundeslandChanged.</summary>
        Public Property Bundesland As eBundeslaender
            Get
                Return _Bundesland
            End Get
            Set(value As eBundeslaender)
                If value = _Bundesland Then Return
                _Bundesland = value
                ' kept in tblParameter, from where every connect reads it back
                _App.Database.Parameter.SetParameter(eParameter.Bundesland, CInt(value).ToString)
                _App.OnBundeslandChanged()
            End Set
        End Property

        ''' <summary>The "no browser connection" switch of the administrator settings.</summary>
        Public ReadOnly Property NoBrowserConnection As Boolean
            Get
                Return _App.Optionen.AdminSettings.IsNoBrowserConnection
            End Get
        End Property

        ''' <summary>The program type's feature set (the type of the running program).</summary>
        Public ReadOnly Property FeatureSet As eAppType
            Get
                Return _App.Version.AppType
            End Get
        End Property

        ''' <summary>Per-user data folder of the program.</summary>
        Public ReadOnly Property UserDataFolder As String
            Get
                Dim s As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), _App.Version.AppTitle)
                Directory.CreateDirectory(s)
                Return s
            End Get
        End Property

        Public ReadOnly Property LogFolder As String
            Get
                Return Path.Combine(UserDataFolder, "Logs")
            End Get
        End Property

        ''' <summary>Folder shared by all users of the computer.</summary>
        Public ReadOnly Property PublicUsersMBCSFolder As String
            Get
                Dim s As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), _App.Version.AppTitle)
                Try
                    Directory.CreateDirectory(s)
                Catch
                    s = UserDataFolder
                End Try
                Return s
            End Get
        End Property

        Public ReadOnly Property WebView2Folder As String
            Get
                Return Path.Combine(UserDataFolder, "WebView2")
            End Get
        End Property

        ''' <summary>The local copy of the reference lists (RefX file).</summary>
        Public ReadOnly Property LocalRefXFileName As String
            Get
                Return Path.Combine(UserDataFolder, "Referenzlisten.refx")
            End Get
        End Property

        ''' <summary>True when the local reference file exists, is not empty and is at most 30 days old.</summary>
        Public ReadOnly Property LocalRefXFileValid As Boolean
            Get
                Dim fi As New FileInfo(LocalRefXFileName)
                Return fi.Exists AndAlso fi.Length > 0 AndAlso fi.LastWriteTime > Now.AddDays(-30)
            End Get
        End Property

        Public Function FileExists(FileName As String) As Boolean
            Return Not String.IsNullOrWhiteSpace(FileName) AndAlso File.Exists(FileName)
        End Function

        ''' <summary>Opens the web help at the page of that context.</summary>
        Public Sub ShowHelp(HelpContext As eHelpContext, Optional Anchor As String = "")
            Dim sURL As String = HelpPathWeb.TrimEnd("/"c) & "/" & HelpContext.ToString.ToLowerInvariant & ".html" & If(If(Anchor, "").Trim <> "", "#" & Anchor.Trim, "")
            Try
                Process.Start(New ProcessStartInfo(sURL) With {.UseShellExecute = True})
            Catch ex As Exception
                _App.AddErrorLog(ex.Message, "clsApplication_System", "System", "ShowHelp", 0, 0, sURL, False)
                _App.ShowTaskDialog(MainWindow, _App.Version.AppTitle, "Die Hilfe konnte nicht geöffnet werden:" & vbNewLine & sURL, Microsoft.Samples.TaskDialogIcon.Information)
            End Try
        End Sub

    End Class

    ''' <summary>Objects kept for the whole run (e.g. the species search form).</summary>
    Public Class clsApplication_Objects

        Public Enum eObjects
            ART_SEARCH_FORM = 1
        End Enum

        Private ReadOnly _Objects As New Dictionary(Of eObjects, Object)

        Public Function Exists(Key As eObjects) As Boolean
            Dim o As Object = Nothing
            If Not _Objects.TryGetValue(Key, o) Then Return False
            If TypeOf o Is Control AndAlso DirectCast(o, Control).IsDisposed Then
                _Objects.Remove(Key)
                Return False
            End If
            Return True
        End Function

        Public Sub AddObject(Key As eObjects, Value As Object)
            _Objects(Key) = Value
        End Sub

        Public Function GetObject(Key As eObjects) As Object
            Dim o As Object = Nothing
            _Objects.TryGetValue(Key, o)
            Return o
        End Function

        Public Sub Clear()
            _Objects.Clear()
        End Sub

    End Class

    ''' <summary>The overview map of the federal state: map type and the user's map image.</summary>
    Public Class clsApplication_Map
        Public Property OverviewMap_MapType As eBundeslandMaps
        Public Property OverviewMap_ImageFile As String = ""
    End Class

End Namespace
