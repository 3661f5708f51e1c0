' Adapts progress service callbacks to the user interface through two IProgressSink
' implementations. clsProgressSinkStart passes every callback on to a dialog sink that has no
' owner window. clsProgressSinkRibbon also forwards to a dialog sink, and mirrors the running task
' on the main window's taskbar button. It shows a waiting message through caller-supplied
' delegates, but only while no task is running. It keeps a single BusyStart/BusyEnd pair around
' the whole period of tasks or waits. An optional watchdog on Application.Idle resets the service
' once tasks have sent no signal for 30 seconds.
Imports System.ServiceProcess
Imports DevExpress.Utils.Taskbar.Core
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.Components.Forms.DevEx
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.MultiBaseCS.BaseClasses

''' <summary>Übersetzt den Progress-Service in DevExpress-Komponenten der Main-Form.
''' Routine für die Start-Form - enthält keine Ribbon-Bestandteile</summary>
Public Class clsProgressSinkStart
    Implements IProgressSink

    Private ReadOnly _Anzeige As clsProgressSinkDialog

    Public Sub New()
        ' No owner window is passed, because the start form has no main window to attach the
        ' dialog to.
        _Anzeige = New clsProgressSinkDialog(Nothing, True)
    End Sub

    Public Sub TaskActivated(oTask As clsProgressTask) Implements IProgressSink.TaskActivated
        _Anzeige.TaskActivated(oTask)
    End Sub

    Public Sub TaskUpdated(oTask As clsProgressTask, IsForced As Boolean) Implements IProgressSink.TaskUpdated
        _Anzeige.TaskUpdated(oTask, IsForced)
    End Sub

    Public Sub TaskLogged(oTask As clsProgressTask, LogText As String, Type As eProgressLogType) Implements IProgressSink.TaskLogged
        _Anzeige.TaskLogged(oTask, LogText, Type)
    End Sub

    Public Sub TaskEnded(oTask As clsProgressTask, Reason As eProgressTaskEnd) Implements IProgressSink.TaskEnded
        _Anzeige.TaskEnded(oTask, Reason)
    End Sub

    Public Sub AllTasksEnded() Implements IProgressSink.AllTasksEnded
        _Anzeige.AllTasksEnded()
    End Sub

    Public Sub WaitActivated(InfoText As String) Implements IProgressSink.WaitActivated
        _Anzeige.WaitActivated(InfoText)
    End Sub

    Public Sub AllWaitsEnded() Implements IProgressSink.AllWaitsEnded
        _Anzeige.AllWaitsEnded()
    End Sub
End Class


''' <summary>Übersetzt den Progress-Service in DevExpress-Komponenten der Main-Form</summary>
Public Class clsProgressSinkRibbon
    Implements IProgressSink

    ''' <summary>
    ''' 30 * 1000 gives 30,000 ms, the longest silence the watchdog tolerates while tasks exist.
    ''' </summary>
    Private Const cWachhundMs As Long = 30 * 1000 ' 30 s.

    Private ReadOnly _Anzeige As clsProgressSinkDialog
    Private ReadOnly _App As clsApplication
    Private ReadOnly _MainWindow As System.Windows.Forms.IWin32Window

    Private ReadOnly _ZeigeWarten As Action(Of String)
    Private ReadOnly _SchliesseWarten As Action

    ''' <summary>
    ''' Set only after the show delegate returns without an exception, so the close delegate is
    ''' never called for a message that was never shown.
    ''' </summary>
    Private _WartenSichtbar As Boolean = False
    ''' <summary>
    ''' Holds the pending wait text. An empty value means no wait is active, and AllTasksEnded
    ''' relies on this to decide between ending the busy state and showing the wait.
    ''' </summary>
    Private _Warten As String = ""
    ''' <summary>
    ''' Makes sure BusyStart and BusyEnd are called at most once each per busy period, however many
    ''' tasks or waits overlap.
    ''' </summary>
    Private _IstBeschaeftigt As Boolean = False
    Private _WachhundLaeuft As Boolean = False
    ''' <summary>
    ''' -1 means nothing determinate is shown, so the first percentage always gets through the
    ''' change check in SetzeTaskleiste.
    ''' </summary>
    Private _TaskleisteProzent As Integer = -1
    Private _TaskleisteLaufend As Boolean = False

    Public Sub New(oOwner As System.Windows.Forms.IWin32Window, oApp As clsApplication, ZeigeWarten As Action(Of String), SchliesseWarten As Action)
        _Anzeige = New clsProgressSinkDialog(oOwner, False)
        _App = oApp
        _MainWindow = oOwner
        _ZeigeWarten = ZeigeWarten
        _SchliesseWarten = SchliesseWarten
    End Sub

    ''' <summary>
    ''' Returns early when nothing changes, so the shared static Idle event never gets the handler
    ''' twice. While it is active, that event keeps a reference to this instance.
    ''' </summary>
    Public Sub WachhundAktiv(bAn As Boolean)
        If bAn = _WachhundLaeuft Then Exit Sub
        If bAn Then
            AddHandler System.Windows.Forms.Application.Idle, AddressOf Anwendung_Leerlauf
        Else
            RemoveHandler System.Windows.Forms.Application.Idle, AddressOf Anwendung_Leerlauf
        End If
        _WachhundLaeuft = bAn
    End Sub

    ''' <summary>
    ''' Runs each time the message queue empties. Example: tasks exist, the watchdog is not
    ''' suspended, and the last signal was 31,000 ms ago; 31,000 is not below 30,000, so the service
    ''' is reset.
    ''' </summary>
    Private Sub Anwendung_Leerlauf(sender As Object, e As System.EventArgs)
        If Not ProgressService.HasTasks Then Exit Sub
        If ProgressService.IsWatchdogSuspended Then Exit Sub
        If ProgressService.MillisecondsSinceLastSignal < cWachhundMs Then Exit Sub
        ProgressService.Reset()
    End Sub

    ''' <summary>
    ''' A new task first starts the busy state, then hides any wait message, because a running task
    ''' takes precedence over waits.
    ''' </summary>
    Public Sub TaskActivated(oTask As clsProgressTask) Implements IProgressSink.TaskActivated
        BeschaeftigtStart()
        WartenAusblenden()
        _Anzeige.TaskActivated(oTask)
        SetzeTaskleiste(oTask)
    End Sub

    Public Sub TaskUpdated(oTask As clsProgressTask, IsForced As Boolean) Implements IProgressSink.TaskUpdated
        _Anzeige.TaskUpdated(oTask, IsForced)
        SetzeTaskleiste(oTask)
    End Sub

    Public Sub TaskLogged(oTask As clsProgressTask, LogText As String, Type As eProgressLogType) Implements IProgressSink.TaskLogged
        _Anzeige.TaskLogged(oTask, LogText, Type)
    End Sub

    Public Sub TaskEnded(oTask As clsProgressTask, Reason As eProgressTaskEnd) Implements IProgressSink.TaskEnded
        _Anzeige.TaskEnded(oTask, Reason)
    End Sub

    ''' <summary>
    ''' If a wait arrived while tasks were running, _Warten still holds its text. The busy state
    ''' then continues and the deferred wait message is shown now; otherwise the busy state ends
    ''' here.
    ''' </summary>
    Public Sub AllTasksEnded() Implements IProgressSink.AllTasksEnded
        _Anzeige.AllTasksEnded()
        LoescheTaskleiste()
        If _Warten = "" Then BeschaeftigtEnde()
        If _Warten.Trim <> "" Then WartenEinblenden(_Warten)
    End Sub

    ''' <summary>
    ''' Nothing becomes an empty string. The busy state starts even when the message itself is
    ''' deferred.
    ''' </summary>
    Public Sub WaitActivated(InfoText As String) Implements IProgressSink.WaitActivated
        _Warten = If(InfoText, "")
        BeschaeftigtStart()
        If ProgressService.HasTasks Then Exit Sub ' Falls die Warten erst auf was laufendes folgen, erst nach dem Laufenden anzeigen
        WartenEinblenden(_Warten)
    End Sub

    ''' <summary>
    ''' While tasks are still running, the busy state stays on; AllTasksEnded ends it later, since
    ''' _Warten is now empty.
    ''' </summary>
    Public Sub AllWaitsEnded() Implements IProgressSink.AllWaitsEnded
        _Warten = ""
        WartenAusblenden()
        If Not ProgressService.HasTasks Then BeschaeftigtEnde()
    End Sub

    ''' <summary>
    ''' Exceptions from the delegate are swallowed, and the visible flag is then left false.
    ''' </summary>
    Private Sub WartenEinblenden(sText As String)
        If _ZeigeWarten Is Nothing Then Exit Sub
        Try
            _ZeigeWarten.Invoke(sText)
            _WartenSichtbar = True
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The flag is cleared before the close delegate runs, so a failing close is not retried on the
    ''' next call.
    ''' </summary>
    Private Sub WartenAusblenden()
        If Not _WartenSichtbar Then Exit Sub
        _WartenSichtbar = False
        If _SchliesseWarten Is Nothing Then Exit Sub
        Try
            _SchliesseWarten.Invoke()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Updates the taskbar only when the state actually changes. A marquee task switches to
    ''' indeterminate mode once. Otherwise CInt turns Percent into a whole number, which is sent as
    ''' a value out of 100. Example: 43 followed by 43 skips the second call, but 43 right after a
    ''' marquee is still sent because _TaskleisteLaufend is true.
    ''' </summary>
    Private Sub SetzeTaskleiste(oTask As clsProgressTask)
        If _MainWindow Is Nothing Then Exit Sub
        If oTask Is Nothing Then Exit Sub
        Try
            If oTask.IsShowMarquee Then
                If _TaskleisteLaufend Then Exit Sub
                _TaskleisteLaufend = True
                ' Clearing the stored percentage ensures that the first determinate value after
                ' the marquee is always sent.
                _TaskleisteProzent = -1
                clsTaskleiste.Zustand(_MainWindow, TaskbarButtonProgressMode.Indeterminate)
            Else
                Dim val As Integer = CInt(oTask.Percent)
                If Not _TaskleisteLaufend AndAlso val = _TaskleisteProzent Then Exit Sub
                _TaskleisteLaufend = False
                _TaskleisteProzent = val
                clsTaskleiste.Fortschritt(_MainWindow, val, 100)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The fields are reset before the window check, so the next task starts from a clean state
    ''' even without a main window.
    ''' </summary>
    Private Sub LoescheTaskleiste()
        _TaskleisteProzent = -1
        _TaskleisteLaufend = False
        If _MainWindow Is Nothing Then Exit Sub
        Try
            clsTaskleiste.Zustand(_MainWindow, TaskbarButtonProgressMode.NoProgress)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The "ProgressBar" key must match the one in BeschaeftigtEnde so that both calls refer to the
    ''' same busy entry.
    ''' </summary>
    Private Sub BeschaeftigtStart()
        If _IstBeschaeftigt Then Exit Sub
        _IstBeschaeftigt = True
        _App?.BusyStart("ProgressBar")
    End Sub

    Private Sub BeschaeftigtEnde()
        If Not _IstBeschaeftigt Then Exit Sub
        _IstBeschaeftigt = False
        _App?.BusyEnd("ProgressBar")
    End Sub

End Class
