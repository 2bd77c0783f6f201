' Starts what the tests watch: copies of sleep under names that only the tests use, and
' scripts that leave a marker file when they run.
Module TestProcesses
    Function StartCopy(ByVal name As String) As Process
        Dim copy As String = IO.Path.Combine(IO.Path.GetTempPath(), name)
        If Not IO.File.Exists(copy) Then IO.File.Copy("/bin/sleep", copy)
        Dim p As Process = Process.Start(copy, "60")
        ' Just after Process.Start the child may not show under its own name yet.
        WaitFor(Function() Process.GetProcessById(p.Id).ProcessName = name)
        Return p
    End Function

    Sub EndAll(ByVal ParamArray procs() As Process)
        For Each p As Process In procs
            If p IsNot Nothing AndAlso Not p.HasExited Then p.Kill()
        Next
    End Sub

    Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal tries As Integer = 50) As Boolean
        For i As Integer = 1 To tries
            If condition() Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function

    ' The script, its marker and its control file take the test's own name; an earlier run's go.
    Function MakeScript(ByVal name As String) As String
        Dim script As String = IO.Path.Combine(IO.Path.GetTempPath(), name)
        IO.File.Delete(script & ".ran")
        IO.File.Delete(script & ".control")
        IO.File.WriteAllText(script, "#!/bin/sh" & vbLf & "touch " & script & ".ran" & vbLf)
        Process.Start("chmod", "+x " & script).WaitForExit()
        Return script
    End Function

    ' True when the script ran since the last look.
    Function Ran(ByVal script As String, Optional ByVal tries As Integer = 50) As Boolean
        If Not WaitFor(Function() IO.File.Exists(script & ".ran"), tries) Then Return False
        IO.File.Delete(script & ".ran")
        Return True
    End Function

    Function WindowsTitled(ByVal title As String) As Integer
        Dim xwininfo As New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(xwininfo)
            Return Split(p.StandardOutput.ReadToEnd(), """" & title & """:").Length - 1
        End Using
    End Function
End Module
