Imports System.IO
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.Standard.BaseClasses.Enums

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>Version, type and edition of the running program, its folder and its INI file.</summary>
    Public Class clsApplication_Version

        Private ReadOnly _App As clsApplication
        Private _AppPath As String = ""
        Private _INIFileData As clsINIFileData

        Public Sub New(App As clsApplication)
            _App = App
            _AppPath = AppDomain.CurrentDomain.BaseDirectory
        End Sub

        Public Property AppType As eAppType
        Public Property AppEdition As eAppEdition
        Public Property CanChangeAppEdition As Boolean
        Public Property Version_Major As Integer
        Public Property Version_Minor As Integer
        Public Property Version_Build As Integer
        Public Property LicenseServerID As Integer
        Public Property LicenseInfo As String = ""

        Public ReadOnly Property AppTitle As String
            Get
                Return "MultiBaseCS"
            End Get
        End Property

        ''' <summary>The program folder (ends without a separator).</summary>
        Public Property AppPath As String
            Get
                Return _AppPath
            End Get
            Set(value As String)
                _AppPath = If(value, "").TrimEnd(Path.DirectorySeparatorChar, "\"c, "/"c)
                _INIFileData = Nothing
            End Set
        End Property

        ''' <summary>"Major.Minor.Build".</summary>
        Public ReadOnly Property Version As String
            Get
                Return Version_Major & "." & Version_Minor & "." & Version_Build
            End Get
        End Property

        Public ReadOnly Property AppTypeTextWithVersion As String
            Get
                Return AppTitle & " " & Version
            End Get
        End Property

        ''' <summary>True for a development build (AppType Entwicklung).</summary>
        Public ReadOnly Property Entwicklung As Boolean
            Get
                Return AppType = eAppType.Entwicklung
            End Get
        End Property

        ''' <summary>No record limit applies in this edition.</summary>
        Public ReadOnly Property IsLimitReached As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>Folder for local database files of the current user.</summary>
        Public ReadOnly Property LocalDBPath As String
            Get
                Dim s As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), AppTitle, "LocalDB")
                Directory.CreateDirectory(s)
                Return s
            End Get
        End Property

        ''' <summary>The letter template BirdBase_Brief.ini in the program folder.</summary>
        Public ReadOnly Property INIFile_BirdBase_Brief_Filename As String
            Get
                Return Path.Combine(AppPath, "BirdBase_Brief.ini")
            End Get
        End Property

        ''' <summary>Full path of the program's INI file (MultiBaseCS.ini in the program folder).</summary>
        Public ReadOnly Property INIFileName As String
            Get
                Return Path.Combine(AppPath, AppTitle & ".ini")
            End Get
        End Property

        ''' <summary>The settings of MultiBaseCS.ini in the program folder (read once).</summary>
        Public ReadOnly Property INIFileData As clsINIFileData
            Get
                If _INIFileData Is Nothing Then _INIFileData = New clsINIFileData(INIFileName)
                Return _INIFileData
            End Get
        End Property

    End Class

    ''' <summary>Key=value lines of the program's INI file (sections are ignored).</summary>
    Public Class clsINIFileData

        Private ReadOnly _Werte As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(FileName As String)
            If Not File.Exists(FileName) Then Return
            For Each sZeile As String In File.ReadAllLines(FileName)
                Dim s As String = sZeile.Trim
                If s = "" OrElse s.StartsWith(";") OrElse s.StartsWith("#") OrElse s.StartsWith("[") Then Continue For
                Dim n As Integer = s.IndexOf("="c)
                If n > 0 Then _Werte(s.Substring(0, n).Trim) = s.Substring(n + 1).Trim
            Next
        End Sub

        Private Function Wert(Key As String) As String
            Dim s As String = ""
            If _Werte.TryGetValue(Key, s) Then Return s
            Return ""
        End Function

        ''' <summary>A server address: the environment variable first (tests and runs point it at this machine), else the INI key.</summary>
        Private Function Adresse(Umgebung As String, Key As String) As String
            Dim s As String = Environment.GetEnvironmentVariable(Umgebung)
            If Not String.IsNullOrWhiteSpace(s) Then Return s.Trim
            Return Wert(Key)
        End Function

        ''' <summary>Database (file path or connection string) used when none is given.</summary>
        Public ReadOnly Property Default_ConnectionString_DataBase As String
            Get
                Return Wert("Default_ConnectionString_DataBase")
            End Get
        End Property

        ''' <summary>Address of the update server (env MULTIBASECS_UPDATESERVER first).</summary>
        Public ReadOnly Property UpdateServerURL As String
            Get
                Dim s As String = Environment.GetEnvironmentVariable("MULTIBASECS_UPDATESERVER")
                If Not String.IsNullOrWhiteSpace(s) Then Return s.Trim
                Return Wert("UpdateServerURL")
            End Get
        End Property

        ''' <summary>Address of the reference-list server (RefX file download).</summary>
        Public ReadOnly Property ReferenzServerURL As String
            Get
                Return Adresse("MULTIBASECS_REFSERVER", "ReferenzServerURL")
            End Get
        End Property

        ''' <summary>Address of the server of the online portals (env MULTIBASECS_PORTALSERVER first); each portal is &lt;address&gt;/portal/&lt;name&gt;.</summary>
        Public ReadOnly Property PortalServerURL As String
            Get
                Return Adresse("MULTIBASECS_PORTALSERVER", "PortalServerURL")
            End Get
        End Property

        ''' <summary>Address of the FTP server the Insectis export is uploaded to (env MULTIBASECS_FTPSERVER first), e.g. ftp://127.0.0.1:2121.</summary>
        Public ReadOnly Property FtpServerURL As String
            Get
                Return Adresse("MULTIBASECS_FTPSERVER", "FtpServerURL")
            End Get
        End Property

    End Class

End Namespace
