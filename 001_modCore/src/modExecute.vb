''' <summary>
''' Starts external programs and waits for them, ends them by force, and opens a browser, all
''' through Windows API calls declared here. ShellAndWait fills the start fields of a caller-owned
''' udtShellAndWait and launches its command line with CreateProcessA. It then polls the process
''' handle, keeping the message loop running, until the handle is signaled, closes the handles and
''' can append a timing line to a log. ShellAndWaitTerminate works from the process handle that
''' ShellAndWait stored in the same structure, so it can be reached from an event handler that runs
''' during that wait's DoEvents, while the handle is still open. Both log writers first let
''' KillLogFileIfTooBig delete an oversized log, so the log restarts instead of growing without
''' bound. GetBrowserExe finds the program associated with .HTM files, and ConnectToWebSite hands a
''' URL to a program such as that one.
''' </summary>
Public Module modExecute

    'Stop Infinite
    Private Declare Function WaitForSingleObject Lib "kernel32" _
                                        (ByVal hHandle As Long, _
                                        ByVal dwmilliseconds As Long) As Long
    Private Declare Function CreateProcessA Lib "kernel32" _
            (ByVal lpApplicationName As Long, _
            ByVal lpCommandLine As String, _
            ByVal lpProcessAttributes As Long, _
            ByVal lpThreadAttributes As Long, _
            ByVal bInheritHandles As Long, _
            ByVal dwCreationFlags As Long, _
            ByVal lpEnvironment As Long, _
            ByVal lpCurrentDirectory As Long, _
            ByRef lpStartupInfo As STARTUPINFO, _
            ByRef lpProcessInformation As PROCESS_INFORMATION) As Long

    Private Declare Function CloseHandle Lib "kernel32" _
            (ByVal hObject As Long) As Long

    Public Declare Function TerminateProcess Lib "kernel32" _
             (ByVal hProcess As Long, _
              ByVal uExitCode As Long) As Long

    Public Declare Function ShellExecute Lib "shell32.dll" _
                        Alias "ShellExecuteA" _
                        (ByVal hwnd As Long, _
                         ByVal lpOperation As String, _
                         ByVal lpFile As String, _
                         ByVal lpParameters As String, _
                         ByVal lpDirectory As String, _
                         ByVal nShowCmd As Long) As Long

    Public Declare Function FindExecutable Lib "shell32.dll" _
             Alias "FindExecutableA" _
             (ByVal lpFile As String, _
             ByVal lpDirectory As String, _
             ByVal lpResult As String) As Long

    ''' <summary>
    ''' Log size limit in bytes used when lMaxSize is 0: 20 * 1024 = 20480.
    ''' </summary>
    Private Const mclMaxDefault As Long = 20 * 1024
    ''' <summary>
    ''' Wait slice in milliseconds used when lMilliseconds is zero or negative; the message loop
    ''' runs between slices.
    ''' </summary>
    Private Const mclMillisecondsDefault As Long = 1000

    Private Const NORMAL_PRIORITY_CLASS = &H20&
    Private Const INFINITE = -1&
    ''' <summary>
    ''' WaitForSingleObject returns this when the interval passes and the process is still running.
    ''' </summary>
    Private Const WAIT_TIMEOUT = &H102&

    ''' <summary>
    ''' To wait on a controlled program
    ''' </summary>
    Public Structure udtShellAndWait

        'Before Required
        Public sCommand As String
        ''' <summary>
        ''' True from just before CreateProcessA until both handles are closed, so code run by the
        ''' DoEvents during the wait can tell that a program is still running.
        ''' </summary>
        Public bShellAndWaitRunning As Boolean
        Public bNoTerminate As Boolean
        Public lMilliseconds As Long

        'Before Optional
        Public bLogFile As Boolean
        Public sLogFile As String
        ''' <summary>
        ''' A value of 0 makes KillLogFileIfTooBig use mclMaxDefault.
        ''' </summary>
        Public lMaxSize As Long

        'Required To Be Preset Internally
        Public dStart As Date
        ''' <summary>
        ''' Set by ShellAndWait only after the wait ends; dDiff is dFinish minus dStart.
        ''' </summary>
        Public dFinish As Date
        Public dDiff As TimeSpan

        'After Used For Terminating Process
        Public bTerminated As Boolean
        Public dTerminated As Date

        ''' <summary>
        ''' Filled by CreateProcessA; hProcess is the handle that ShellAndWaitTerminate ends.
        ''' </summary>
        Public tProcess As PROCESS_INFORMATION
        Public tStart As STARTUPINFO

    End Structure

    Public Structure PROCESS_INFORMATION
        Dim hProcess As Long
        Dim hThread As Long
        Dim dwProcessID As Long
        Dim dwThreadID As Long
    End Structure
    Public Structure STARTUPINFO
        Dim cb As Long
        Dim lpReserved As String
        Dim lpDesktop As String
        Dim lpTitle As String
        Dim dwX As Long
        Dim dwY As Long
        Dim dwXSize As Long
        Dim dwYSize As Long
        Dim dwXCountChars As Long
        Dim dwYCountChars As Long
        Dim dwFillAttribute As Long
        Dim dwFlags As Long
        Dim wShowWindow As Integer
        Dim cbReserved2 As Integer
        Dim lpReserved2 As Long
        Dim hStdInput As Long
        Dim hStdOutput As Long
        Dim hStdError As Long
    End Structure
    ''' <summary>
    ''' Wait For A Program With Logging Options
    ''' </summary>
    Public Function ShellAndWait(ByRef tShellAndWait As udtShellAndWait) As Boolean

        Dim lRetVal As Long
        Dim lMS As Long

        'Initialize
        tShellAndWait.dStart = Now
        tShellAndWait.bTerminated = False
        tShellAndWait.dTerminated = Nothing

        ' Each wait slice uses this local value, so an lMilliseconds of 0 or -5 becomes 1000 ms.
        lMS = tShellAndWait.lMilliseconds

        'Optional Default Just In Case
        If lMS <= 0 Then
            lMS = mclMillisecondsDefault
        End If
        'If No Terminate Then Infinity
        If tShellAndWait.bNoTerminate Then
            tShellAndWait.lMilliseconds = INFINITE
        End If

        'Can Increment Any Complex Import And Class Object
        tShellAndWait.bShellAndWaitRunning = True

        'Set managed size Structure  
        tShellAndWait.tStart.cb = Len(tShellAndWait.tStart)

        ' No application name is passed, so the first token of sCommand names the program; handles
        ' are inheritable, and the null environment and directory make the child use the caller's.
        lRetVal = CreateProcessA(0, tShellAndWait.sCommand, 0, 0, 1,
                         NORMAL_PRIORITY_CLASS, 0,
                         0, tShellAndWait.tStart, tShellAndWait.tProcess)

        ' Each pass waits at most lMS ms. On a timeout, DoEvents lets the form repaint and handle
        ' events, then the loop waits again. Any other result, whether the process ended or the
        ' wait failed, ends the loop.
        Do
            lRetVal = WaitForSingleObject(tShellAndWait.tProcess.hProcess, lMS)
            ' still running?
            If lRetVal = WAIT_TIMEOUT Then
                Application.DoEvents()
            End If
            'When complete, close the process handle
        Loop Until lRetVal <> WAIT_TIMEOUT

        ' CreateProcessA hands back a thread handle as well, and it must be closed too, or it
        ' stays open for the life of this program.
        Call CloseHandle(tShellAndWait.tProcess.hThread)
        'Close Process Handle - As Process Already Terminated
        lRetVal = CloseHandle(tShellAndWait.tProcess.hProcess)

        'Reset Success
        If lRetVal Then ShellAndWait = True

        'Can Increment Any Complex Import And Class Object
        tShellAndWait.bShellAndWaitRunning = False

        ' An error in the logging below jumps to the end and leaves the result that was already
        ' set.
        On Error GoTo Terminate
        tShellAndWait.dFinish = Now
        tShellAndWait.dDiff = tShellAndWait.dFinish - tShellAndWait.dStart
        If tShellAndWait.bLogFile Then
            ' Runs before the file is opened for append, so a log over the limit is deleted and
            ' this line starts a new file.
            Call KillLogFileIfTooBig(tShellAndWait)
            Dim oFS As System.IO.StreamWriter
            oFS = My.Computer.FileSystem.OpenTextFileWriter(tShellAndWait.sLogFile, True)
            ' Example: start and finish in General Date format, then a run of 1 h 2 min 3 s
            ' written as 01.02.03, then the command.
            oFS.WriteLine(Format(tShellAndWait.dStart, "General Date") + ", " + Format(tShellAndWait.dFinish, "General Date") + ", " + tShellAndWait.dDiff.ToString("hh\.mm\.ss") + " " + tShellAndWait.sCommand)
            oFS.Close()
        End If
Terminate:
    End Function

    ''' <summary>
    '''To Kill Process
    ''' </summary>
    Public Function ShellAndWaitTerminate(ByVal tShellAndWait As udtShellAndWait) As Boolean
        Dim lRetVal As Long

        ' Uses the handle stored by ShellAndWait; a nonzero result means the termination was
        ' accepted.
        lRetVal = TerminateProcess(tShellAndWait.tProcess.hProcess, 0)
        ' was there an error?
        If lRetVal Then
            'program terminated, so close the process handle
            lRetVal = CloseHandle(tShellAndWait.tProcess.hProcess)
            tShellAndWait.bTerminated = True
            tShellAndWait.dTerminated = Now
            ShellAndWaitTerminate = True
        End If

        ' The log entry below is written whether or not the termination succeeded.
        On Error GoTo Terminate
        If tShellAndWait.bLogFile Then
            Call KillLogFileIfTooBig(tShellAndWait)
            Dim oFS As System.IO.StreamWriter
            oFS = My.Computer.FileSystem.OpenTextFileWriter(tShellAndWait.sLogFile, True)
            ' Records the current time, then dTerminated, which stays at its earlier value when
            ' TerminateProcess failed.
            oFS.WriteLine(Format(Now, "General Date") + ", " + Format(tShellAndWait.dTerminated, "General Date") + ", Forced Termination")
            oFS.Close()
        End If
Terminate:
    End Function

    ''' <summary>
    ''' Deletes the log when it is larger than lMaxSize bytes, or 20480 bytes when lMaxSize is 0,
    ''' and returns True only after a delete. A missing file makes FileInfo.Length throw, which
    ''' jumps to the end and returns False.
    ''' </summary>
    Private Function KillLogFileIfTooBig(ByVal tShellAndWait As udtShellAndWait) As Boolean
        Dim oFI As System.IO.FileInfo
        Dim lMaxSize As Long

        If tShellAndWait.bLogFile Then

            'Reset Setting To Default If None Entered
            If tShellAndWait.lMaxSize = 0 Then
                lMaxSize = mclMaxDefault
            Else
                lMaxSize = tShellAndWait.lMaxSize
            End If
            On Error GoTo Terminate

            oFI = New System.IO.FileInfo(tShellAndWait.sLogFile)

            ' For example, 25000 > 20480 deletes the file, while a file of exactly 20480 bytes is
            ' kept.
            If (oFI.Length > lMaxSize) Then
                Kill(tShellAndWait.sLogFile)
                KillLogFileIfTooBig = True
            End If

        End If
Terminate:
    End Function

    ''' <summary>
    ''' Opens sURL with the program in sBrowserExec, passing the URL as its parameters; show command
    ''' 1 opens a normal window. ShellExecute returns a value above 32 on success, so any result of
    ''' 32 or less gives False.
    ''' </summary>
    Public Function ConnectToWebSite(ByVal frm As Form, ByVal sBrowserExec As String, ByVal sURL As String) As Boolean
        Dim lRetVal As Long, sOperation As String
        Dim sDir As String

        sDir = ""
        ConnectToWebSite = False
        sOperation = "open"
        lRetVal = ShellExecute(frm.Handle, sOperation, sBrowserExec, sURL, sDir, 1)
        If lRetVal > 32 Then ConnectToWebSite = True
    End Function

    ''' <summary>
    ''' Writes a small .HTM file next to the executable, asks Windows which program opens it, then
    ''' deletes the file; returns that program's path, or "" when none is found.
    ''' </summary>
    Public Function GetBrowserExe() As String
        Dim lRetVal As Long, sResult As String, sHtmFile As String, sDirectory As String
        sResult = New String(Chr(0), 255)
        sDirectory = ""
        ' FindExecutable writes into this string, so it needs a 255-character buffer allocated
        ' before the call.
        sResult = Space$(255)
        ' FindExecutable looks up the association of an existing file, so this file is written
        ' first; it is overwritten on each call.
        sHtmFile = Application.StartupPath & "\temphtm.HTM"
        Dim oFS As System.IO.StreamWriter
        oFS = My.Computer.FileSystem.OpenTextFileWriter(sHtmFile, False)
        oFS.Write("<HTML> <\HTML>")
        oFS.Close()

        lRetVal = FindExecutable(sHtmFile, sDirectory, sResult)
        ' FindExecutable returns a value above 32 on success. The path ends at the Chr(0) it
        ' writes, and Trim drops the space padding around it.
        If lRetVal <= 32 Or String.IsNullOrEmpty(sResult) Then
            GetBrowserExe = ""
        Else
            GetBrowserExe = Trim(Split(sResult, Chr(0))(0))
        End If
        ' The temporary file is deleted on both success and failure.
        Kill(sHtmFile)
    End Function

End Module
