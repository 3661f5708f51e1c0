' Stand-in for the maker's general library: the progress model of NORNERIO.Standard.BaseClasses (ProgressService, tasks, sinks).
Namespace NORNERIO.Standard.BaseClasses

    ''' <summary>Kind of a progress log line.</summary>
    Public Enum eProgressLogType
        Info = 0
        Warning = 1
        [Error] = 2
    End Enum

    ''' <summary>Why a progress task ended.</summary>
    Public Enum eProgressTaskEnd
        Finished = 0
        Cancelled = 1
        Reset = 2
    End Enum

    ''' <summary>Receives the progress of the running tasks (e.g. a progress window).</summary>
    Public Interface IProgressSink
        Sub TaskActivated(oTask As clsProgressTask)
        Sub TaskUpdated(oTask As clsProgressTask, IsForced As Boolean)
        Sub TaskLogged(oTask As clsProgressTask, LogText As String, Type As eProgressLogType)
        Sub TaskEnded(oTask As clsProgressTask, Reason As eProgressTaskEnd)
        Sub AllTasksEnded()
        Sub WaitActivated(InfoText As String)
        Sub AllWaitsEnded()
    End Interface

    ''' <summary>What a caller can do with a running task.</summary>
    Public Interface IProgressTask
        Property Title As String
        Property InfoText As String
        Property MinValue As Integer
        Property MaxValue As Integer
        Property Value As Integer
        Property Increment As Integer
        Property IsShowMarquee As Boolean
        Property AllowCancel As Boolean
        ReadOnly Property IsCancelRequested As Boolean
        Sub PerformStep()
        Sub Refresh()
        Sub Log(LogText As String, Optional Type As eProgressLogType = eProgressLogType.Info)
        Sub Finish()
    End Interface

    ''' <summary>Start values of a task.</summary>
    Public Class clsProgressInfo
        Public Property Title As String = ""
        Public Property InfoText As String = ""
        Public Property MinValue As Integer = 0
        Public Property MaxValue As Integer = 100
        Public Property Value As Integer = 0
        Public Property Increment As Integer = 1
        Public Property IsShowMarquee As Boolean = False
        Public Property IsWithLogs As Boolean = False
        Public Property AllowCancel As Boolean = True
        Public Property CancelFrage As String = "Möchten Sie den aktuellen Vorgang abbrechen?"
    End Class

    ''' <summary>A running task; every change is reported to the active sink through ProgressService.</summary>
    Public Class clsProgressTask
        Implements IProgressTask

        Private _Title, _InfoText As String
        Private _Min, _Max, _Value, _Increment As Integer
        Private _Marquee, _AllowCancel As Boolean
        Private _CancelRequested As Boolean
        Private _Ended As Boolean

        Friend Sub New(Info As clsProgressInfo)
            _Title = If(Info.Title, "")
            _InfoText = If(Info.InfoText, "")
            _Min = Info.MinValue
            _Max = Info.MaxValue
            _Value = Info.Value
            _Increment = Info.Increment
            _Marquee = Info.IsShowMarquee
            _AllowCancel = Info.AllowCancel
            IsWithLogs = Info.IsWithLogs
            CancelFrage = If(Info.CancelFrage, "")
        End Sub

        Public ReadOnly Property IsWithLogs As Boolean
        Public ReadOnly Property CancelFrage As String
        Public ReadOnly Property IsEnded As Boolean
            Get
                Return _Ended
            End Get
        End Property

        ''' <summary>Progress in percent, 0..100 (0 while showing a marquee or when the range is empty).</summary>
        Public ReadOnly Property Percent As Double
            Get
                If _Marquee OrElse _Max <= _Min Then Return 0
                Return Math.Max(0, Math.Min(100, (_Value - _Min) * 100.0 / (_Max - _Min)))
            End Get
        End Property

        Public Property Title As String Implements IProgressTask.Title
            Get
                Return _Title
            End Get
            Set(value As String)
                _Title = If(value, "") : Changed()
            End Set
        End Property

        Public Property InfoText As String Implements IProgressTask.InfoText
            Get
                Return _InfoText
            End Get
            Set(value As String)
                _InfoText = If(value, "") : Changed()
            End Set
        End Property

        Public Property MinValue As Integer Implements IProgressTask.MinValue
            Get
                Return _Min
            End Get
            Set(value As Integer)
                _Min = value : Changed()
            End Set
        End Property

        Public Property MaxValue As Integer Implements IProgressTask.MaxValue
            Get
                Return _Max
            End Get
            Set(value As Integer)
                _Max = value : Changed()
            End Set
        End Property

        Public Property Value As Integer Implements IProgressTask.Value
            Get
                Return _Value
            End Get
            Set(value As Integer)
                _Value = value : Changed()
            End Set
        End Property

        Public Property Increment As Integer Implements IProgressTask.Increment
            Get
                Return _Increment
            End Get
            Set(value As Integer)
                _Increment = value : Changed()
            End Set
        End Property

        Public Property IsShowMarquee As Boolean Implements IProgressTask.IsShowMarquee
            Get
                Return _Marquee
            End Get
            Set(value As Boolean)
                _Marquee = value : Changed()
            End Set
        End Property

        Public Property AllowCancel As Boolean Implements IProgressTask.AllowCancel
            Get
                Return _AllowCancel
            End Get
            Set(value As Boolean)
                _AllowCancel = value : Changed()
            End Set
        End Property

        Public ReadOnly Property IsCancelRequested As Boolean Implements IProgressTask.IsCancelRequested
            Get
                ProgressService.Signal()
                Return _CancelRequested
            End Get
        End Property

        ''' <summary>Asks the task to stop (the worker sees IsCancelRequested); only when AllowCancel.</summary>
        Public Sub RequestCancel()
            If _AllowCancel Then _CancelRequested = True
        End Sub

        Public Sub PerformStep() Implements IProgressTask.PerformStep
            _Value = Math.Min(_Max, _Value + _Increment)
            Changed()
        End Sub

        Public Sub Refresh() Implements IProgressTask.Refresh
            ProgressService.Notify(Me, True)
        End Sub

        Public Sub Log(LogText As String, Optional Type As eProgressLogType = eProgressLogType.Info) Implements IProgressTask.Log
            ProgressService.NotifyLog(Me, LogText, Type)
        End Sub

        Public Sub Finish() Implements IProgressTask.Finish
            If _Ended Then Exit Sub
            ProgressService.EndTask(Me, If(_CancelRequested, eProgressTaskEnd.Cancelled, eProgressTaskEnd.Finished))
        End Sub

        Friend Sub MarkEnded()
            _Ended = True
        End Sub

        Private Sub Changed()
            ProgressService.Notify(Me, False)
        End Sub
    End Class

    ''' <summary>
    ''' Keeps the stack of sinks (the top one shows progress) and the stack of running tasks (the top one
    ''' is the active task). Tasks report every change; the time of the last report feeds the watchdog.
    ''' </summary>
    Public NotInheritable Class ProgressService

        Private Shared ReadOnly _Lock As New Object
        Private Shared ReadOnly _Sinks As New List(Of IProgressSink)
        Private Shared ReadOnly _Tasks As New List(Of clsProgressTask)
        Private Shared ReadOnly _LastSignal As Stopwatch = Stopwatch.StartNew

        Private Sub New()
        End Sub

        ''' <summary>True while at least one task runs.</summary>
        Public Shared ReadOnly Property HasTasks As Boolean
            Get
                SyncLock _Lock
                    Return _Tasks.Count > 0
                End SyncLock
            End Get
        End Property

        ''' <summary>True while the watchdog must not reset hanging tasks (e.g. during a modal question).</summary>
        Public Shared Property IsWatchdogSuspended As Boolean

        ''' <summary>Milliseconds since a task last reported (a change, a log line or a cancel check).</summary>
        Public Shared ReadOnly Property MillisecondsSinceLastSignal As Long
            Get
                Return _LastSignal.ElapsedMilliseconds
            End Get
        End Property

        ''' <summary>The sink on top of the stack, or Nothing.</summary>
        Private Shared ReadOnly Property Sink As IProgressSink
            Get
                SyncLock _Lock
                    Return If(_Sinks.Count > 0, _Sinks(_Sinks.Count - 1), Nothing)
                End SyncLock
            End Get
        End Property

        Public Shared Sub Push(oSink As IProgressSink)
            If oSink Is Nothing Then Exit Sub
            SyncLock _Lock
                _Sinks.Add(oSink)
            End SyncLock
        End Sub

        ''' <summary>Removes the sink (wherever it is in the stack).</summary>
        Public Shared Sub Pop(oSink As IProgressSink)
            SyncLock _Lock
                Dim i As Integer = _Sinks.LastIndexOf(oSink)
                If i >= 0 Then _Sinks.RemoveAt(i)
            End SyncLock
        End Sub

        ''' <summary>Starts a task, makes it the active one and reports it to the sink.</summary>
        Public Shared Function Start(Info As clsProgressInfo) As IProgressTask
            Dim t As New clsProgressTask(If(Info, New clsProgressInfo))
            SyncLock _Lock
                _Tasks.Add(t)
            End SyncLock
            Signal()
            Sink?.TaskActivated(t)
            Return t
        End Function

        ''' <summary>Ends every running task (reason Reset) and tells the sink that all ended.</summary>
        Public Shared Sub Reset()
            Dim alle As List(Of clsProgressTask)
            SyncLock _Lock
                alle = _Tasks.ToList
                _Tasks.Clear()
            End SyncLock
            If alle.Count = 0 Then Exit Sub
            Dim s As IProgressSink = Sink
            For i As Integer = alle.Count - 1 To 0 Step -1
                alle(i).MarkEnded()
                s?.TaskEnded(alle(i), eProgressTaskEnd.Reset)
            Next
            s?.AllTasksEnded()
            Signal()
        End Sub

        Friend Shared Sub Signal()
            _LastSignal.Restart()
        End Sub

        Friend Shared Sub Notify(t As clsProgressTask, IsForced As Boolean)
            Signal()
            If t.IsEnded Then Exit Sub
            Sink?.TaskUpdated(t, IsForced)
        End Sub

        Friend Shared Sub NotifyLog(t As clsProgressTask, LogText As String, Type As eProgressLogType)
            Signal()
            Sink?.TaskLogged(t, LogText, Type)
        End Sub

        Friend Shared Sub EndTask(t As clsProgressTask, Reason As eProgressTaskEnd)
            Dim leer As Boolean
            Dim naechste As clsProgressTask = Nothing
            SyncLock _Lock
                If Not _Tasks.Remove(t) Then Exit Sub
                leer = _Tasks.Count = 0
                If Not leer Then naechste = _Tasks(_Tasks.Count - 1)
            End SyncLock
            t.MarkEnded()
            Signal()
            Dim s As IProgressSink = Sink
            s?.TaskEnded(t, Reason)
            If leer Then
                s?.AllTasksEnded()
            Else
                s?.TaskActivated(naechste)
            End If
        End Sub

    End Class

End Namespace
