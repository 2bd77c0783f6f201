''' <summary>
''' Checks TalvozoLibHwnd against real processes: renamed copies of sleep and marker-writing scripts
''' from TestProcesses, and xmessage windows counted through xwininfo. One shared instance serves
''' all four tests, and each test uses its own process names and scripts so that one test's
''' processes never match another's.
''' </summary>
Public Class TalvozoLibHwndTests
    Private ReadOnly lib_hwnd As New TalvozoLibHwnd

    <Fact>
    Sub start_program_starts_one_copy_unless_told_otherwise()
        Dim script As String = MakeScript("zl_start.sh")
        ' A path that does not exist must return without an exception, because the test goes
        ' straight on to start the real script.
        lib_hwnd.start_program(script & ".missing", "zl_start")
        lib_hwnd.start_program(script, "zl_start")
        Assert.True(Ran(script))
        Dim p As Process = StartCopy("zl_start")
        Try
            lib_hwnd.start_program(script, "zl_start")
            ' While a zl_start process runs, the script must not start; five tries give the marker
            ' about half a second (5 × 100 ms) to appear.
            Assert.False(Ran(script, 5))
            ' A third argument of False starts the program even though a copy is already running.
            lib_hwnd.start_program(script, "zl_start", False)
            Assert.True(Ran(script))
        Finally
            EndAll(p)
        End Try
    End Sub

    <Fact>
    Sub restart_program_check_starts_only_while_the_control_file_exists()
        Dim script As String = MakeScript("zl_restart.sh")
        lib_hwnd.restart_program_check(script, script & ".control", "zl_restart")
        ' MakeScript deleted the control file, so nothing may start yet.
        Assert.False(Ran(script, 5))
        IO.File.WriteAllText(script & ".control", "")
        lib_hwnd.restart_program_check(script, script & ".control", "zl_restart")
        Assert.True(Ran(script))
        ' With the control path left out, the program starts without any file check.
        lib_hwnd.restart_program_check(script, , "zl_restart")
        Assert.True(Ran(script))
    End Sub

    <Fact>
    Sub stop_program_kills_every_process_of_that_name_and_no_other()
        Dim a As Process = StartCopy("zl_stop"), b As Process = StartCopy("zl_stop"), other As Process = StartCopy("zl_stop_other")
        Try
            lib_hwnd.stop_program("zl_stop")
            Assert.True(a.WaitForExit(5000) AndAlso b.WaitForExit(5000))
            ' zl_stop_other shares a prefix with zl_stop but is not an exact name match, so it
            ' must still be running.
            Assert.False(other.HasExited)
        Finally
            EndAll(a, b, other)
        End Try
    End Sub

    <Fact>
    Sub close_hwnd_closes_only_the_dialog_with_that_title()
        ' The other window comes first in the window tree.
        Dim other As Process = Process.Start("xmessage", "-title zl_close_hwnd other"), dialog As Process = Nothing
        Try
            Assert.True(WaitFor(Function() WindowsTitled("zl_close_hwnd") = 1))
            ' Both windows share the title prefix, and -name #32770 gives only this window that
            ' instance name.
            dialog = Process.Start("xmessage", "-name #32770 -title zl_close_hwnd dialog")
            Assert.True(WaitFor(Function() WindowsTitled("zl_close_hwnd") = 2))
            lib_hwnd.close_hwnd("zl_close_hwnd")
            Assert.True(dialog.WaitForExit(5000))
            ' Half a second after the call, the earlier window must still be open.
            Assert.False(other.WaitForExit(500))
            ' A title that matches no window must return without an exception.
            lib_hwnd.close_hwnd("zl_no_such_title")
        Finally
            EndAll(dialog, other)
        End Try
    End Sub
End Class
