Option Strict On
Option Explicit On

Imports System.Text
Imports NORNERIO.Standard.Components

Namespace My
    
    Partial Friend Class MyApplication

        Private Function ShowErrorMessage(ByRef exc As Exception) As Boolean
            Dim trace As New StackTrace()
            Dim causeText As String = ""
            Dim callListText As String = ""
            Dim causes As New StringBuilder()
            Dim stackLines As New StringBuilder()
            Dim done As Boolean = False
            Dim current As Exception = exc
            Dim lines() As String
            Dim lastEntry As String = ""
            Try
                Dim entry As String
                Dim answer As Integer
                Dim methodName As String = trace.GetFrame(1).GetMethod().Name
                Dim className As String = trace.GetFrame(1).GetMethod().ReflectedType.FullName
                stackLines.Append(exc.StackTrace)
                Do While Not done
                    If current IsNot Nothing Then
                        If current.InnerException IsNot Nothing Then
                            If Not causes.ToString().Contains(current.InnerException.Message) Then
                                If causes.Length > 0 Then causes.Append(vbCrLf)
                                causes.Append(current.InnerException.Message)
                            End If
                            If stackLines.Length > 0 Then stackLines.Insert(0, vbCrLf)
                            stackLines.Insert(0, current.InnerException.StackTrace)
                            current = current.InnerException
                        Else
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop
                If causes.Length > 0 Then causeText = "Ursache:" & vbCrLf & causes.ToString()
                Dim ribbon As frmRibbon
                If stackLines.Length > 0 Then
                    ' Under Mono a stack trace breaks its lines with vbLf only.
                    lines = stackLines.ToString().Split({vbCrLf, vbLf}, StringSplitOptions.None)
                    stackLines.Clear()
                    For index As Integer = lines.GetUpperBound(0) To lines.GetLowerBound(0) Step -1
                        If lines(index).IndexOf("(") > 0 Then
                            entry = lines(index).ToString().Substring(1, lines(index).IndexOf("(") - 1).Trim()
                            If entry.StartsWith("bei ") Then entry = entry.Substring(4).Trim()
                            If lastEntry <> entry Then
                                If stackLines.Length > 0 Then stackLines.Append(vbCrLf)
                                stackLines.Append(entry)
                            End If
                            lastEntry = entry
                        End If
                    Next
                End If
                If stackLines.Length > 0 Then callListText = "Aufrufliste: " & vbCrLf & stackLines.ToString()
                ribbon = mdlMain.frmRibbon
                If ribbon IsNot Nothing Then
                    ribbon.UseWaitCursor = False
                    ribbon.Cursor = Cursors.Default
                End If
                Dim owner As Object = ribbon
                answer = CInt(clsGlobalFunctions.ShowTaskDialog(owner, mdlMain.Fehlertitel(), exc.Message & vbCrLf & vbCrLf & "Möchten Sie die Programmausführung fortsetzen?", Microsoft.Samples.TaskDialogIcon.Warning, causeText, Microsoft.Samples.TaskDialogCommonButtons.Yes Or Microsoft.Samples.TaskDialogCommonButtons.No, callListText, 270UI, "Falls Sie den Fehler nicht selber eingrenzen können, geben Sie bitte diese Informationen an den Anwender-Support weiter.", Microsoft.Samples.TaskDialogIcon.Information))
                If ribbon IsNot Nothing AndAlso ribbon.Application IsNot Nothing Then ribbon.Application.AddErrorLog(exc.Message, className, methodName, causes.ToString(), stackLines.ToString(), "", 0, False)
                If answer <> 6 Then
                    Return True
                End If
                Return False
            Catch ex As Exception
                Return mdlMain.IstUnbeaufsichtigterStart OrElse MessageBox.Show(exc.Message & vbCrLf & vbCrLf & "Möchten Sie die Programmausführung fortsetzen?", "Fehler", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes
            End Try
        End Function

    End Class
End Namespace
