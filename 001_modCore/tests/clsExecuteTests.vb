Imports System.Threading
Imports modCore.modExecute

''' <summary>
''' Running commands and opening web sites, through the stand-in for kernel32 and shell32.
''' </summary>
Public Class clsExecuteTests
    ''' <summary>
    ''' Kept in a field rather than a local so that the lambda run on the worker thread and the test
    ''' thread use the same variable, whose process handle and running flag the test polls.
    ''' </summary>
    Protected mtShell As udtShellAndWait

    ''' <summary>
    ''' Builds a folder under the temp directory from a random name, so each call gets its own empty
    ''' folder; the other test classes call it too.
    ''' </summary>
    Public Shared Function NewFolder() As String
        Dim strFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(strFolder)
        Return strFolder
    End Function

    <Fact>
    Public Sub ShellAndWaitWaitsAndLogs()
        Dim strFolder As String = NewFolder()
        Dim strOut As String = IO.Path.Combine(strFolder, "out.txt"), strLog As String = IO.Path.Combine(strFolder, "log.txt")
        ' The command goes through a shell (sleep, ';' and a redirect), so out.txt only holds
        ' "done" once the whole command has finished; the one-second sleep is why the duration
        ' must be at least 0.9 s.
        Dim tShell As New udtShellAndWait With {.sCommand = "sleep 1; echo done > '" & strOut & "'", .lMilliseconds = 100, .bLogFile = True, .sLogFile = strLog}
        Assert.True(ShellAndWait(tShell))
        Assert.Equal("done", IO.File.ReadAllText(strOut).Trim())
        Assert.False(tShell.bShellAndWaitRunning)
        ' The upper bound of 30 s only keeps a hung command from passing as success.
        Assert.InRange(tShell.dDiff.TotalSeconds, 0.9, 30)
        ' One line: start, finish, duration as hh.mm.ss, command
        Assert.Equal(Format(tShell.dStart, "General Date") & ", " & Format(tShell.dFinish, "General Date") & ", " & tShell.dDiff.ToString("hh\.mm\.ss") & " " & tShell.sCommand & Environment.NewLine, IO.File.ReadAllText(strLog))
        ' A log past lMaxSize is deleted before the next entry
        tShell.lMaxSize = 10
        ' The log written above is already longer than 10 bytes, so this run must start a new log:
        ' it ends with the new command and no longer holds the first command's text.
        tShell.sCommand = "true"
        Assert.True(ShellAndWait(tShell))
        Assert.EndsWith(" true" & Environment.NewLine, IO.File.ReadAllText(strLog))
        Assert.DoesNotContain("done", IO.File.ReadAllText(strLog))
    End Sub

    <Fact>
    Public Sub ShellAndWaitTerminateEndsTheCommand()
        Dim strOut As String = IO.Path.Combine(NewFolder(), "out.txt")
        ' Three seconds of sleep leave time to end the command before it writes its file.
        mtShell = New udtShellAndWait With {.sCommand = "sleep 3; echo done > '" & strOut & "'", .lMilliseconds = 100}
        Dim thrWait As New Thread(Sub() ShellAndWait(mtShell))
        thrWait.Start()
        ' Waits up to 5 s until ShellAndWait, on the other thread, has filled in a process handle;
        ' there is nothing to terminate before that.
        SpinWait.SpinUntil(Function() mtShell.tProcess.hProcess <> 0, 5000)
        Assert.True(mtShell.bShellAndWaitRunning)
        Assert.True(ShellAndWaitTerminate(mtShell))
        ' Ending the process must also let the waiting call return, within 2 s.
        Assert.True(thrWait.Join(2000))
        ' Sleeping past the command's own 3 s shows that the echo never ran.
        Thread.Sleep(3000)
        Assert.False(IO.File.Exists(strOut))
    End Sub

    <Fact>
    Public Sub ConnectToWebSiteOpensTheBrowserFound()
        Dim strFolder As String = NewFolder()
        Dim strBrowser As String = IO.Path.Combine(strFolder, "browser"), strURL As String = IO.Path.Combine(strFolder, "url.txt")
        ' Writes an executable script that records its first argument in url.txt, so the test can
        ' see which URL was handed over.
        IO.File.WriteAllText(strBrowser, "#!/bin/sh" & vbLf & "echo ""$1"" > '" & strURL & "'" & vbLf)
        Process.Start("chmod", "+x " & strBrowser).WaitForExit()
        ' The test expects GetBrowserExe to return the BROWSER variable as it stands, and an empty
        ' string once it is unset.
        Environment.SetEnvironmentVariable("BROWSER", strBrowser)
        Try
            Assert.Equal(strBrowser, GetBrowserExe())
            Using frm As New Form
                Assert.True(ConnectToWebSite(frm, GetBrowserExe(), "http://localhost/page"))
                ' The script runs in its own process, so the test waits for a complete line, which
                ' echo ends with a line feed, before reading the file.
                Assert.True(SpinWait.SpinUntil(Function() IO.File.Exists(strURL) AndAlso IO.File.ReadAllText(strURL).Contains(vbLf), 5000))
                Assert.Equal("http://localhost/page", IO.File.ReadAllText(strURL).Trim())
                ' A path to a file that does not exist must give False rather than throw.
                Assert.False(ConnectToWebSite(frm, IO.Path.Combine(strFolder, "none"), "http://localhost/page"))
            End Using
            Environment.SetEnvironmentVariable("BROWSER", Nothing)
            Assert.Equal("", GetBrowserExe())
        Finally
            ' Clears BROWSER even when an assertion fails, so later tests in the same process
            ' don't inherit it.
            Environment.SetEnvironmentVariable("BROWSER", Nothing)
        End Try
    End Sub
End Class
