' Watches and controls processes by name. TalvozoLibPID records the PIDs of a program's processes
' at one moment. Later it kills processes of that name that have run past a minute limit and are
' not in that record. TalvozoLibHwnd closes a dialog by title, starts a program when none with its
' name runs or when a control file exists, and kills processes by name. Callers take the array
' from getStartPIDBrowser first and pass it to checkRunTimePID, and the classes share no state.
Imports System.Runtime.InteropServices

Public Class TalvozoLibPID
    'Get PID from browser
    Function getStartPIDBrowser(Optional ByVal prog_name As String = "Browser") As Integer()
        Dim browser_pid(1) As Integer
        Dim browser_proc() As Process = Process.GetProcessesByName(prog_name)
        If (browser_proc.Length > 0) Then
            Dim x As Integer = 0
            ' ReDim makes the array one element longer than the process list, so its last slot
            ' stays 0, and with no processes the result is two zeros.
            ReDim Preserve browser_pid(browser_proc.Length)
            Do
                browser_pid(x) = browser_proc(x).Id()
                x = x + 1
            Loop Until x >= browser_proc.Length
        End If

        Return browser_pid
    End Function
    'get run time PID
    Private Function returnPIDLifeTime(ByVal start_time As Date) As Long
        ' DateDiff counts whole minutes, not minute boundaries crossed, so 10:14:59 to
        ' 10:15:00 gives 0.
        Return DateDiff(DateInterval.Minute, start_time, Now)
    End Function

    ''' <summary>
    ''' Linear search that tests the first element before the length check, so the array must hold
    ''' at least one element, as getStartPIDBrowser's result always does.
    ''' </summary>
    Private Function comparePID(ByVal checkPID As Integer, ByVal browser_start_PID_VALUE() As Integer)

        Dim x As Integer = 0
        Do
            If (checkPID = browser_start_PID_VALUE(x)) Then
                Return True
            End If
            x = x + 1
        Loop Until x >= browser_start_PID_VALUE.Length

        Return False
    End Function

    Function checkRunTimePID(ByVal browser_start_PID_VALUE() As Integer, Optional ByVal check_time As Integer = 15, Optional ByVal prog_name As String = "Browser") As Boolean
        checkRunTimePID = False
        Dim browser_proc() As Process = Process.GetProcessesByName(prog_name)
        If (browser_proc.Length > 0) Then
            Dim x As Integer = 0
            Do
                ' A process that exits during the check is passed over.
                Try
                    ' With the default check_time of 15, returnPIDLifeTime must give 16 or more
                    ' for the process to be a candidate for killing.
                    If (returnPIDLifeTime(browser_proc(x).StartTime()) > check_time) Then
                        ' The empty Then branch leaves processes whose PID was recorded at start
                        ' alone, so only unrecorded ones reach Kill.
                        If (comparePID(browser_proc(x).Id(), browser_start_PID_VALUE) = True) Then
                        Else
                            browser_proc(x).Kill()
                            ' Once any process has been killed the result is True and stays True
                            ' for the rest of the loop.
                            checkRunTimePID = True
                        End If
                    End If
                Catch ex As InvalidOperationException
                Catch ex As ComponentModel.Win32Exception
                End Try
                x = x + 1
            Loop Until x >= browser_proc.Length
        End If
        Return checkRunTimePID
    End Function
    Function check_live(Optional ByVal prog_name As String = "TalvozoBrowser") As Boolean
        Dim browser_proc() As Process = Process.GetProcessesByName(prog_name)
        If (browser_proc.Length > 0) Then
            Return True
        End If
        Return False
    End Function

End Class
Public Class TalvozoLibHwnd
    Private Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal Msg As UInteger, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr

    ' Close House keeping window
    Public Sub close_hwnd(Optional ByVal hwnd_name As String = "Browser.exe")
        Const WM_CLOSE As Integer = &H10
        ' #32770 is the Windows dialog box class, so only a dialog with exactly this title
        ' matches, and at most one window is closed per call.
        Dim i As IntPtr = FindWindow("#32770", hwnd_name)
        If i = 0 Then
            Exit Sub
        Else
            ' WM_CLOSE asks the window to close, and the window itself decides how to respond.
            SendMessage(i, WM_CLOSE, 0, 0)
        End If
    End Sub


    ' Restart program when Controll file is exists
    Public Sub restart_program_check(ByVal prog_path As String, Optional ByVal control_file_path As String = Nothing, Optional ByVal prog_name As String = "TalvozoBrowser")
        ' With no control file path the program is started unconditionally, and with one only
        ' while that file exists; either way one_copy is True.
        If Not control_file_path = Nothing Then
            If IO.File.Exists(control_file_path) Then
                start_program(prog_path, prog_name, True)
            End If
        Else
            start_program(prog_path, prog_name, True)
        End If
    End Sub


    ' star Application
    Public Sub start_program(ByVal prog_path As String, Optional ByVal prog_name As String = "TalvozoBrowser", Optional ByVal one_copy As Boolean = True)
        Dim pPrograme() As Process = Process.GetProcessesByName(prog_name)
        If one_copy = True Then
            ' The running check is by process name, not path, so any process sharing the name
            ' blocks the start.
            If pPrograme.Length = 0 Then
                If IO.File.Exists(prog_path) Then
                    Shell(prog_path, vbMinimizedFocus)
                End If
            End If
        Else
            ' Without one_copy the program is launched even when copies run, and the path is not
            ' checked first.
            Shell(prog_path, vbMinimizedFocus)
        End If
    End Sub



    ' stop Application by procces name 
    Public Sub stop_program(Optional ByVal prog_name As String = "TalvozoBrowser")
        Dim pPrograme() As Process = Process.GetProcessesByName(prog_name)
        If Not pPrograme.Length = 0 Then
            Dim i As Integer
            For i = 0 To pPrograme.Length - 1
                ' Kills every process with this name, not only those this library started. One
                ' that exits before its turn is passed over.
                Try
                    ' Any process of this name is targeted, including ones running as another
                    ' user.
                    pPrograme(i).Kill()
                Catch ex As InvalidOperationException
                Catch ex As ComponentModel.Win32Exception
                End Try
            Next

        End If

    End Sub

End Class
