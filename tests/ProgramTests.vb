Imports System.IO
Imports System.Threading
Imports Xunit

''' <summary>
''' The program in a process of its own: the single-copy check and the unattended /S:AUTO run.
''' </summary>
Public Class ProgramTests

    ''' <summary>
    ''' Starts the program with its settings in home. With viaNamedRuntime it is started as the
    ''' README starts it, through a copy of the Mono runtime named jalnoNex, so that each copy sees
    ''' the other by name; else as `mono jalnoNex.exe`.
    ''' </summary>
    Private Shared Function StartProgram(home As String, viaNamedRuntime As Boolean, ParamArray args() As String) As Process
        Dim folder = ProgramFolder()
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(folder, "jalnoNex.exe") & """ " & String.Join(" ", args)) With {.UseShellExecute = False, .WorkingDirectory = folder}
        If viaNamedRuntime Then
            psi.FileName = Path.Combine(folder, "jalnoNex")
            If Not File.Exists(psi.FileName) Then File.Copy(Process.GetCurrentProcess().MainModule.FileName, psi.FileName)
        End If
        psi.EnvironmentVariables("XDG_CONFIG_HOME") = home
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(psi)
    End Function

    ''' <summary>
    ''' Waits until the form's Load has made the settings folder, then a little for Shown.
    ''' </summary>
    Private Shared Sub WaitUntilLoaded(home As String, p As Process)
        Dim folder = Path.GetDirectoryName(SettingsFile(home))
        For i = 1 To 600
            If Directory.Exists(folder) Or p.HasExited Then Exit For
            Thread.Sleep(100)
        Next
        Thread.Sleep(2000)
    End Sub

    <Fact>
    Public Sub SecondCopy_ClosesItself_WhileTheFirstStaysOpen()
        Dim home = NewSettingsHome()
        Dim first = StartProgram(home, True)
        Try
            WaitUntilLoaded(home, first)
            Dim second = StartProgram(home, True)
            Assert.True(second.WaitForExit(60000), "the second copy stayed open")
            ClearRunFiles()
            Dim secondAuto = StartProgram(home, True, "/S:AUTO")
            Assert.True(secondAuto.WaitForExit(60000), "the second /S:AUTO copy stayed open")
            Assert.Empty(Directory.GetFiles(ProgramFolder(), "*NetFileList*"))
            Assert.False(first.HasExited, "the first copy closed")
        Finally
            If Not first.HasExited Then first.Kill()
            first.WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub AutoSwitch_RunsUnattended_WritesAStampedLog_AndClosesWithoutSavingSettings()
        Dim home = NewSettingsHome()
        ClearRunFiles()
        Dim p = StartProgram(home, False, "/S:AUTO")
        Assert.True(p.WaitForExit(60000), "the program did not close by itself")
        Dim logs = Directory.GetFiles(ProgramFolder(), "logNetFileList*.txt")
        Assert.Single(logs)
        Assert.Matches("logNetFileList\d{14}\.txt$", logs(0))
        Assert.Contains("PutNetFileList.でエラーがありました.", File.ReadAllText(logs(0), SJis))
        Assert.False(File.Exists(SettingsFile(home)))
    End Sub

    <Fact>
    Public Sub AnotherSwitch_LeavesTheWindowOpen()
        Dim home = NewSettingsHome()
        Dim p = StartProgram(home, False, "/S:MANUAL")
        Try
            WaitUntilLoaded(home, p)
            Assert.False(p.HasExited)
        Finally
            If Not p.HasExited Then p.Kill()
            p.WaitForExit()
        End Try
    End Sub

End Class
