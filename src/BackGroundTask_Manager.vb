''' <summary>
''' Runs the work step of each initialized plugin every five seconds, one step at a time.
''' </summary>
Public Class BackGroundTask_Manager
    Implements IDisposable

    Public Plugins As New List(Of BackGroundTask_Plugin)
    ''' <summary>
    ''' Timers.Timer raises Elapsed on a thread-pool thread and restarts by itself every 5000 ms, so
    ''' a new tick can arrive while the previous pass is still running Do_Work.
    ''' </summary>
    Private WithEvents WorkTimer As New Timers.Timer(5000)

    Public Sub Start()
        WorkTimer.Start()
    End Sub

    Private Sub WorkTimer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles WorkTimer.Elapsed
        ' If an earlier tick still holds the lock, this tick is dropped rather than queued, so
        ' work steps of the plugins never run side by side.
        If Not Threading.Monitor.TryEnter(Plugins) Then Return
        Try
            For Each p In Plugins
                If p.status = BackGroundTask_Plugin.BackGroundTaskPluginStatusENUM.initialized Then p.Do_Work()
            Next
        Finally
            Threading.Monitor.Exit(Plugins)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        WorkTimer.Dispose()
        ' Taking the same lock makes Dispose wait for a pass already in progress before the
        ' plugins are disposed.
        SyncLock Plugins
            For Each p In Plugins
                p.Dispose()
            Next
        End SyncLock
    End Sub
End Class
