Imports System.IO
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.Components
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums

Namespace Global.NORNERIO.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' Logs of the application: the application log and the error log are text files in the
    ''' program's log folder (System.LogFolder); the test-run log also goes to the console; the
    ''' user login log is a table of the open database (tblUserLoginLog).
    ''' </summary>
    Partial Public Class clsApplication

        Private Shared ReadOnly _LogLock As New Object

        Private Sub SchreibeLog(Datei As String, Zeile As String)
            Try
                SyncLock _LogLock
                    Directory.CreateDirectory(System.LogFolder)
                    File.AppendAllText(Path.Combine(System.LogFolder, Datei), Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & vbTab & Zeile & Environment.NewLine)
                End SyncLock
            Catch
                ' A log that cannot be written must not stop the program.
            End Try
        End Sub

        Public Sub AddApplicationLog(Source As String, Method As String, Action As String, Detail As String)
            SchreibeLog("Application.log", String.Join(vbTab, Source, Method, Action, Detail))
        End Sub

        Public Sub AddApplicationLog(Source As String, Method As String, EntryType As eLogEntryType, Detail As String)
            SchreibeLog("Application.log", String.Join(vbTab, Source, Method, EntryType.ToString, Detail))
        End Sub

        ''' <summary>Error log entry: message, source, module, method, error number, line, detail, and
        ''' whether the user was shown a message.</summary>
        Public Sub AddErrorLog(Message As String, Source As String, Modul As String, Method As String, ErrNumber As Integer, ErrLine As Integer, Detail As String, IsShown As Boolean)
            SchreibeLog("Error.log", String.Join(vbTab, Source, Modul, Method, ErrNumber.ToString, ErrLine.ToString, Message, Detail.Replace(vbCrLf, " | ").Replace(vbLf, " | ")))
        End Sub

        ''' <summary>Error log entry with inner causes, call list and debug information.</summary>
        Public Sub AddErrorLog(Message As String, ClassName As String, MethodName As String, Causes As String, CallList As String, DebugInfo As String, ErrNumber As Integer, IsShown As Boolean)
            SchreibeLog("Error.log", String.Join(vbTab, ClassName, MethodName, ErrNumber.ToString, Message,
                                                  Causes.Replace(vbCrLf, " | ").Replace(vbLf, " | "),
                                                  DebugInfo.Replace(vbCrLf, " | ").Replace(vbLf, " | "),
                                                  CallList.Replace(vbCrLf, " | ").Replace(vbLf, " | ")))
        End Sub

        ''' <summary>Text log of a category (e.g. "Testlauf"): a file per category, and the console.</summary>
        Public Sub AddTextLog(Category As String, Text As String, Detail As String)
            Dim sZeile As String = Text & If(Detail.Trim <> "", " " & Detail, "")
            SchreibeLog(If(Category.Trim = "", "Text", Category.Trim) & ".log", sZeile)
            Try
                Console.WriteLine("[" & Category & "] " & sZeile)
            Catch
            End Try
        End Sub

        ''' <summary>Writes a login or logout of a user into tblUserLoginLog of the open database.</summary>
        Public Sub AddUserLoginLog(GUID_User As String, Action As eUserLoginAction)
            If Database.OLEDBConnection Is Nothing Then Return
            Try
                NetObjects.Access.ExecuteNonQuery(Database.OLEDBConnection,
                    "INSERT INTO tblUserLoginLog (GUID_User, ID_Aktion, Zeitpunkt, Computer, WindowsUser) VALUES (@p0, @p1, @p2, @p3, @p4)",
                    New Dictionary(Of String, Object) From {{"@p0", If(GUID_User, "")}, {"@p1", CInt(Action)}, {"@p2", Now},
                                                            {"@p3", Environment.MachineName}, {"@p4", Environment.UserName}},
                    Database.OLEDBTransaction)
            Catch ex As Exception
                AddErrorLog(ex.Message, "clsApplication", "Logs", "AddUserLoginLog", 0, 0, "", False)
            End Try
        End Sub

        ''' <summary>The message of an exception followed by the messages of its inner exceptions.</summary>
        Public Function MeldungMitUrsachen(ex As Exception) As String
            Dim sb As New Text.StringBuilder(ex.Message)
            Dim oInner As Exception = ex.InnerException
            Do While oInner IsNot Nothing
                If Not sb.ToString.Contains(oInner.Message) Then
                    sb.Append(vbNewLine & vbNewLine & "Ursache: " & oInner.Message)
                End If
                oInner = oInner.InnerException
            Loop
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Shows an error (or in an unattended run writes it to the test log and the error log).
        ''' </summary>
        Public Sub ShowErrorMessage(ex As Exception, DebugInfo As String, Unbeaufsichtigt As Boolean)
            Dim sText As String = MeldungMitUrsachen(ex)
            AddErrorLog(ex.Message, If(ex.TargetSite?.DeclaringType?.FullName, ""), If(ex.TargetSite?.Name, ""), sText, If(ex.StackTrace, ""), If(DebugInfo, ""), 0, Not Unbeaufsichtigt)
            If Unbeaufsichtigt OrElse TestLaufUnbeaufsichtigt Then
                AddTextLog("Testlauf", "FEHLER: " & sText.Replace(vbNewLine, " "), If(DebugInfo, ""))
            Else
                ShowTaskDialog(System.MainWindow, Version.AppTypeTextWithVersion, ex.Message, Global.Microsoft.Samples.TaskDialogIcon.Warning,
                               sText & If(If(DebugInfo, "").Trim <> "", vbNewLine & vbNewLine & DebugInfo, ""),
                               Global.Microsoft.Samples.TaskDialogCommonButtons.Ok, If(ex.StackTrace, ""), 300UI, "", Global.Microsoft.Samples.TaskDialogIcon.Information)
            End If
        End Sub

    End Class

End Namespace
