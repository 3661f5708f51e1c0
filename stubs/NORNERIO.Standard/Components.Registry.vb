' Stand-in for the maker's general library: NORNERIO.Standard.Components.clsRegistry (settings in the user's registry,
' HKEY_CURRENT_USER\Software\NORNERIO\<App>\...; under Mono the registry is kept in files).
Imports Microsoft.Win32

Namespace NORNERIO.Standard.Components

    Public Class clsRegistry

        Private Const cRoot As String = "Software\NORNERIO"

        Private Shared Function KeyPath(App As String, Bereich As String, Section As String) As String
            Dim p As String = cRoot & "\" & Clean(App) & "\" & Bereich
            If Not String.IsNullOrEmpty(Section) Then p &= "\" & Clean(Section)
            Return p
        End Function

        Private Shared Function Clean(s As String) As String
            Return If(s, "").Trim.Replace("/", "_")
        End Function

        Private Shared Function Lesen(Path As String, Key As String, DefaultValue As Object) As String
            Dim d As String = If(DefaultValue Is Nothing OrElse TypeOf DefaultValue Is DBNull, "", CStr(DefaultValue))
            Try
                Using k As RegistryKey = Registry.CurrentUser.OpenSubKey(Path)
                    If k Is Nothing Then Return d
                    Dim v As Object = k.GetValue(Key)
                    If v Is Nothing Then Return d
                    Return CStr(v)
                End Using
            Catch
                Return d
            End Try
        End Function

        Private Shared Sub Schreiben(Path As String, Key As String, Value As Object)
            Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(Path)
                k.SetValue(Key, If(Value Is Nothing OrElse TypeOf Value Is DBNull, "", CStr(Value)), RegistryValueKind.String)
            End Using
        End Sub

        ''' <summary>A setting of a form or control (Section = its name); DefaultValue when not stored.</summary>
        Public Function Get34uFormSetting(App As String, Section As String, Key As String, Optional DefaultValue As Object = "") As String
            Return Lesen(KeyPath(App, "Forms", Section), Key, DefaultValue)
        End Function

        Public Sub Save34uFormSetting(App As String, Section As String, Key As String, Value As Object)
            Schreiben(KeyPath(App, "Forms", Section), Key, Value)
        End Sub

        ''' <summary>A setting of the application (Section = a topic such as "Fenster"); DefaultValue when not stored.</summary>
        Public Function Get34uAppSetting(App As String, Section As String, Key As String, Optional DefaultValue As Object = "") As String
            Return Lesen(KeyPath(App, "Settings", Section), Key, DefaultValue)
        End Function

        Public Sub Save34uAppSetting(App As String, Section As String, Key As String, Value As Object)
            Schreiben(KeyPath(App, "Settings", Section), Key, Value)
        End Sub

    End Class

End Namespace
