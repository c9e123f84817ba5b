''' <summary>
''' Ends the process with exit code 0 after a random delay of 1 to 4999 ms, counted from
''' ScheduleExit; Dispose releases the timer, so disposing before it elapses prevents the exit.
''' </summary>
Friend NotInheritable Class RandomExitTimer
    Implements IDisposable

    Private _timer As System.Timers.Timer

    Public Sub ScheduleExit()
        Dim rnd As Random = New Random()
        Me._timer = New System.Timers.Timer(rnd.Next(1, 5000))
        AddHandler Me._timer.Elapsed, AddressOf Me.OnTimerElapsed
        Me._timer.Start()
    End Sub

    Private Sub OnTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Environment.Exit(0)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Me._timer IsNot Nothing Then
            Me._timer.Dispose()
        End If
    End Sub
End Class
