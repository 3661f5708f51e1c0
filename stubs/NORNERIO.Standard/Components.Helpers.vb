' Stand-in for the maker's general library: small helpers of NORNERIO.Standard.Components (taskbar state, processes, text encodings).
Imports DevExpress.Utils.Taskbar.Core

Namespace NORNERIO.Standard.Components

    ''' <summary>
    ''' Progress shown on the window's taskbar button. That is a feature of the Windows shell which this
    ''' stand-in does not drive (the platform here has none), so the calls change nothing.
    ''' </summary>
    Public NotInheritable Class clsTaskleiste

        Private Sub New()
        End Sub

        ''' <summary>Sets the progress mode of the window's taskbar button (no effect where the shell feature is missing).</summary>
        Public Shared Sub Zustand(Fenster As IWin32Window, Modus As TaskbarButtonProgressMode)
        End Sub

        ''' <summary>Sets the progress value of the window's taskbar button (no effect where the shell feature is missing).</summary>
        Public Shared Sub Fortschritt(Fenster As IWin32Window, Wert As Integer, Maximum As Integer)
        End Sub

    End Class

    ''' <summary>Starts programs and opens files, folders and web addresses.</summary>
    Public NotInheritable Class clsProzess

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Opens a file, folder or URL with its program (one argument), or starts a program with arguments.
        ''' "explorer.exe" with a folder opens the folder in the system's file manager. Returns False when nothing could be started.
        ''' </summary>
        Public Shared Function Oeffnen(Programm As String, Optional Argumente As String = "") As Boolean
            Try
                If String.IsNullOrEmpty(Argumente) Then
                    Process.Start(New ProcessStartInfo(Programm) With {.UseShellExecute = True})
                ElseIf String.Equals(IO.Path.GetFileName(Programm), "explorer.exe", StringComparison.OrdinalIgnoreCase) AndAlso
                       Environment.OSVersion.Platform = PlatformID.Unix Then
                    Process.Start(New ProcessStartInfo("xdg-open", """" & Argumente & """") With {.UseShellExecute = False})
                Else
                    Process.Start(New ProcessStartInfo(Programm, Argumente) With {.UseShellExecute = True})
                End If
                Return True
            Catch
                Return False
            End Try
        End Function

    End Class

    ''' <summary>Text encodings used for files.</summary>
    Public NotInheritable Class clsTextKodierung

        Private Sub New()
        End Sub

        ''' <summary>The Windows ANSI code page for Western European text (1252).</summary>
        Public Shared ReadOnly Property Ansi As Text.Encoding
            Get
                Try
                    Return Text.Encoding.GetEncoding(1252)
                Catch
                    Return Text.Encoding.GetEncoding("ISO-8859-1")
                End Try
            End Get
        End Property

    End Class

End Namespace

Namespace NORNERIO.Standard.BaseClasses

    ''' <summary>The version of the running program.</summary>
    Public NotInheritable Class clsProduktVersion

        Private Sub New()
        End Sub

        ''' <summary>The assembly version of the program (entry assembly).</summary>
        Public Shared ReadOnly Property Aktuell As Version
            Get
                Dim a As Reflection.Assembly = If(Reflection.Assembly.GetEntryAssembly(), Reflection.Assembly.GetExecutingAssembly())
                Return a.GetName.Version
            End Get
        End Property

    End Class

End Namespace

Namespace NORNERIO.Standard

    ''' <summary>The library's core type; the program only names it (as the alias AKCore).</summary>
    Public NotInheritable Class clsAKCore
        Private Sub New()
        End Sub
    End Class

End Namespace

Namespace NORNERIO.Standard.Components

    ''' <summary>JSON writing styles for System.Text.Json.</summary>
    Public NotInheritable Class clsJsonSchreibweise

        Private Sub New()
        End Sub

        ''' <summary>Indented JSON (one property per line), umlauts written as they are.</summary>
        Public Shared ReadOnly Property Eingerueckt As System.Text.Json.JsonSerializerOptions
            Get
                Return New System.Text.Json.JsonSerializerOptions With {
                    .WriteIndented = True,
                    .Encoder = System.Text.Encodings.Web.JavaScriptEncoder.UnsafeRelaxedJsonEscaping}
            End Get
        End Property

    End Class

End Namespace

Namespace NORNERIO.Standard.BaseClasses

    ''' <summary>The operating-system account of the running program.</summary>
    Public Class clsWindowsUserManagement

        ''' <summary>The account name of the current user (Environment.UserName).</summary>
        Public Function GetCurrentUserName() As String
            Return Environment.UserName
        End Function

    End Class

End Namespace
