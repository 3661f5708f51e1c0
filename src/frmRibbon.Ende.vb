''' <summary>
''' The end of the main window: its timers end with it, so a disposed window (with its database
''' already closed) no longer checks that database or runs its start and search routines.
''' </summary>
Partial Public Class frmRibbon

    Private Sub TimerBeenden(sender As Object, e As EventArgs) Handles Me.Disposed
        For Each oTimer As Timer In {_Timer_Connect_Database, _Timer_Start, _Timer_Background, _Timer_Description, _Timer_Suchfeld}
            oTimer?.Dispose()
        Next
    End Sub

End Class
