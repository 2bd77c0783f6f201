' Watches one program through the library: snapshot, start, check, close the dialog, stop.
Module Program
    Sub Main(ByVal args() As String)
        If args.Length < 2 Then
            Console.WriteLine("usage: mono Example.exe PROGRAM_PATH PROCESS_NAME [CONTROL_FILE]")
            Exit Sub
        End If
        Dim prog_path As String = args(0)
        Dim prog_name As String = args(1)
        Dim control_file_path As String = Nothing
        If args.Length > 2 Then control_file_path = args(2)

        Dim lib_pid As New TalvozoLibPID
        Dim lib_hwnd As New TalvozoLibHwnd
        Dim start_pid() As Integer = lib_pid.getStartPIDBrowser(prog_name)
        lib_hwnd.restart_program_check(prog_path, control_file_path, prog_name)
        Console.WriteLine("check_live after restart_program_check: " & lib_pid.check_live(prog_name))
        lib_hwnd.close_hwnd()
        Console.WriteLine("checkRunTimePID: " & lib_pid.checkRunTimePID(start_pid, , prog_name))
        lib_hwnd.stop_program(prog_name)
        ' Kill does not wait for the process to end.
        Threading.Thread.Sleep(1000)
        Console.WriteLine("check_live after stop_program: " & lib_pid.check_live(prog_name))
    End Sub
End Module
