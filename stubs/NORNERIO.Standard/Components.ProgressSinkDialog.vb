' Stand-in for the maker's general library: the progress window (NORNERIO.Standard.Components.Forms.DevEx.clsProgressSinkDialog).
Imports NORNERIO.Standard.BaseClasses

Namespace NORNERIO.Standard.Components.Forms.DevEx

    ''' <summary>
    ''' Shows the active task in a small non-modal window: title, info text, progress bar (or marquee),
    ''' the log lines when the task keeps logs, and a cancel button when the task allows it.
    ''' Calls from other threads are passed to the window's thread.
    ''' </summary>
    Public Class clsProgressSinkDialog
        Implements IProgressSink

        Private ReadOnly _Owner As IWin32Window
        Private ReadOnly _IsStart As Boolean
        Private _Form As Form
        Private _Title, _Info As Label
        Private _Bar As ProgressBar
        Private _Logs As ListBox
        Private _Cancel As Button
        Private _Task As clsProgressTask
        Private ReadOnly _Sync As Threading.SynchronizationContext = Threading.SynchronizationContext.Current
        Private ReadOnly _Thread As Integer = Threading.Thread.CurrentThread.ManagedThreadId

        ''' <param name="IsStart">True for the sink used while the program starts (the window then stays on top, without owner).</param>
        Public Sub New(Owner As IWin32Window, IsStart As Boolean)
            _Owner = Owner
            _IsStart = IsStart
        End Sub

        ''' <summary>Runs the call on the thread that created the sink when called from another thread (returns True then).</summary>
        Private Function Invoke(a As Action) As Boolean
            If _Form IsNot Nothing AndAlso Not _Form.IsDisposed AndAlso _Form.IsHandleCreated AndAlso _Form.InvokeRequired Then
                _Form.BeginInvoke(a)
                Return True
            End If
            If _Sync IsNot Nothing AndAlso Threading.Thread.CurrentThread.ManagedThreadId <> _Thread Then
                _Sync.Post(Sub(o) a(), Nothing)
                Return True
            End If
            Return False
        End Function

        Private Sub EnsureForm()
            If _Form IsNot Nothing AndAlso Not _Form.IsDisposed Then Exit Sub
            _Form = New Form With {.FormBorderStyle = FormBorderStyle.FixedToolWindow, .ShowInTaskbar = False, .ControlBox = False,
                                   .Size = New Size(420, 150), .StartPosition = FormStartPosition.CenterScreen, .TopMost = _IsStart, .Text = "Fortschritt"}
            _Title = New Label With {.Dock = DockStyle.Top, .Height = 22, .Font = New Font(SystemFonts.DefaultFont, FontStyle.Bold)}
            _Info = New Label With {.Dock = DockStyle.Top, .Height = 20}
            _Bar = New ProgressBar With {.Dock = DockStyle.Top, .Height = 20, .Minimum = 0, .Maximum = 100}
            _Logs = New ListBox With {.Dock = DockStyle.Fill, .Visible = False}
            _Cancel = New Button With {.Text = "Abbrechen", .Dock = DockStyle.Bottom}
            AddHandler _Cancel.Click, AddressOf Cancel_Click
            _Form.Controls.Add(_Logs)
            _Form.Controls.Add(_Cancel)
            _Form.Controls.Add(_Bar)
            _Form.Controls.Add(_Info)
            _Form.Controls.Add(_Title)
            _Form.Padding = New Padding(8)
            If _Owner IsNot Nothing AndAlso Not _IsStart Then
                _Form.StartPosition = FormStartPosition.CenterParent
                _Form.Show(_Owner)
            Else
                _Form.Show()
            End If
        End Sub

        Private Sub Cancel_Click(sender As Object, e As EventArgs)
            If _Task Is Nothing OrElse Not _Task.AllowCancel Then Exit Sub
            If _Task.CancelFrage <> "" AndAlso Not Components.clsGlobalFunctions.IstUnbeaufsichtigt AndAlso
               MessageBox.Show(_Form, _Task.CancelFrage, _Form.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
            _Task.RequestCancel()
            _Cancel.Enabled = False
        End Sub

        Private Sub Show(oTask As clsProgressTask)
            _Task = oTask
            EnsureForm()
            _Title.Text = oTask.Title
            _Info.Text = oTask.InfoText
            _Bar.Style = If(oTask.IsShowMarquee, ProgressBarStyle.Marquee, ProgressBarStyle.Continuous)
            If Not oTask.IsShowMarquee Then _Bar.Value = CInt(oTask.Percent)
            _Cancel.Visible = oTask.AllowCancel
            _Cancel.Enabled = oTask.AllowCancel AndAlso Not oTask.IsCancelRequested
            If oTask.IsWithLogs AndAlso Not _Logs.Visible Then
                _Logs.Visible = True
                _Form.Height = 320
            End If
        End Sub

        Public Sub TaskActivated(oTask As clsProgressTask) Implements IProgressSink.TaskActivated
            If Invoke(Sub() TaskActivated(oTask)) Then Exit Sub
            Show(oTask)
        End Sub

        Public Sub TaskUpdated(oTask As clsProgressTask, IsForced As Boolean) Implements IProgressSink.TaskUpdated
            If Invoke(Sub() TaskUpdated(oTask, IsForced)) Then Exit Sub
            If oTask IsNot _Task AndAlso _Task IsNot Nothing Then Exit Sub
            Show(oTask)
            If IsForced Then _Form.Refresh()
        End Sub

        Public Sub TaskLogged(oTask As clsProgressTask, LogText As String, Type As eProgressLogType) Implements IProgressSink.TaskLogged
            If Invoke(Sub() TaskLogged(oTask, LogText, Type)) Then Exit Sub
            EnsureForm()
            Dim prefix As String = If(Type = eProgressLogType.Error, "Fehler: ", If(Type = eProgressLogType.Warning, "Warnung: ", ""))
            _Logs.Items.Add(prefix & LogText)
            _Logs.TopIndex = _Logs.Items.Count - 1
        End Sub

        Public Sub TaskEnded(oTask As clsProgressTask, Reason As eProgressTaskEnd) Implements IProgressSink.TaskEnded
            If Invoke(Sub() TaskEnded(oTask, Reason)) Then Exit Sub
            If oTask Is _Task Then _Task = Nothing
        End Sub

        Public Sub AllTasksEnded() Implements IProgressSink.AllTasksEnded
            If Invoke(Sub() AllTasksEnded()) Then Exit Sub
            _Task = Nothing
            If _Form IsNot Nothing AndAlso Not _Form.IsDisposed Then _Form.Close() : _Form.Dispose()
            _Form = Nothing
        End Sub

        ''' <summary>A wait without progress: the window shows the text with a marquee.</summary>
        Public Sub WaitActivated(InfoText As String) Implements IProgressSink.WaitActivated
            If Invoke(Sub() WaitActivated(InfoText)) Then Exit Sub
            If _Task IsNot Nothing Then Exit Sub
            EnsureForm()
            _Title.Text = "Bitte warten..."
            _Info.Text = If(InfoText, "")
            _Bar.Style = ProgressBarStyle.Marquee
            _Cancel.Visible = False
        End Sub

        Public Sub AllWaitsEnded() Implements IProgressSink.AllWaitsEnded
            If Invoke(Sub() AllWaitsEnded()) Then Exit Sub
            If _Task IsNot Nothing Then Exit Sub
            AllTasksEnded()
        End Sub

    End Class

End Namespace
