''' <summary>
''' Checks TalvozoLibPID's process lookups on renamed copies of sleep, using one shared instance
''' across the three tests.
''' </summary>
Public Class TalvozoLibPIDTests
    Private ReadOnly lib_pid As New TalvozoLibPID

    <Fact>
    Sub getStartPIDBrowser_gives_the_ids_and_a_trailing_zero()
        ' With no process of that name, the expected result is {0, 0}.
        Assert.Equal(New Integer() {0, 0}, lib_pid.getStartPIDBrowser("zl_getpid"))
        Dim a As Process = StartCopy("zl_getpid"), b As Process = StartCopy("zl_getpid")
        Try
            Dim ids() As Integer = lib_pid.getStartPIDBrowser("zl_getpid")
            ' The ids come back in no fixed order, so sorting puts the 0 first and the two ids in
            ' ascending order.
            Array.Sort(ids)
            Assert.Equal(New Integer() {0, Math.Min(a.Id, b.Id), Math.Max(a.Id, b.Id)}, ids)
        Finally
            EndAll(a, b)
        End Try
    End Sub

    <Fact>
    Sub checkRunTimePID_kills_only_processes_started_after_the_snapshot()
        Dim before As Process = StartCopy("zl_runtime"), after As Process = Nothing
        Try
            Dim snapshot() As Integer = lib_pid.getStartPIDBrowser("zl_runtime")
            after = StartCopy("zl_runtime")
            ' With the default second argument, the call must return False, and the later process
            ' is left alone.
            Assert.False(lib_pid.checkRunTimePID(snapshot, , "zl_runtime"))
            ' Passing -1 must make the call return True and kill the process started after the
            ' snapshot.
            Assert.True(lib_pid.checkRunTimePID(snapshot, -1, "zl_runtime"))
            Assert.True(after.WaitForExit(5000))
            ' The process that was already in the snapshot must still be running.
            Assert.False(before.HasExited)
        Finally
            EndAll(before, after)
        End Try
    End Sub

    <Fact>
    Sub check_live_tells_whether_a_process_of_that_name_runs()
        Assert.False(lib_pid.check_live("zl_live"))
        Dim p As Process = StartCopy("zl_live")
        Try
            Assert.True(lib_pid.check_live("zl_live"))
        Finally
            EndAll(p)
        End Try
    End Sub
End Class
