Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' The tests share the program's folder and the display, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The form in this process: its placement, its settings file, the Start run and the reading of
''' the `net file` listing.
''' </summary>
Public Class frmNetFileCloseTests

    <Fact>
    Public Sub Load_TakesThePlaceFromTheSettingsFile_RaisesANegativeValueToZero_AndKeepsTheSize()
        ' The settings file is KEY:value lines between dashed lines, written in Shift-JIS, with
        ' the key FORM_HEITH spelt as the form reads it.
        Dim ini = SettingsFile(NewSettingsHome())
        Directory.CreateDirectory(Path.GetDirectoryName(ini))
        File.WriteAllText(ini, "-------------------" & vbCrLf & "FORM_WIDTH:900" & vbCrLf & "FORM_HEITH:500" & vbCrLf &
                          "FORM_TOP:-40" & vbCrLf & "FORM_LEFT:120" & vbCrLf & "-------------------" & vbCrLf, SJis)
        Using frm As New frmNetFileClose
            frm.Show()
            ' A FORM_TOP of -40 is raised to 0 and a FORM_LEFT of 120 is kept, while the 900 by
            ' 500 size in the file is not applied.
            Assert.Equal(0, frm.Top)
            Assert.Equal(120, frm.Left)
            Assert.NotEqual(900, frm.Width)
            Assert.NotEqual(500, frm.Height)
        End Using
    End Sub

    <Fact>
    Public Sub Load_WithoutASettingsFile_CentresTheForm()
        NewSettingsHome()
        Using frm As New frmNetFileClose
            frm.Show()
            Dim area = Screen.PrimaryScreen.WorkingArea
            ' The expected place is half of the working area less the form, with one pixel either
            ' way for rounding; a 1280-wide area and a 300-wide form give 490, accepting 489 to
            ' 491.
            Assert.InRange(frm.Left, (area.Width - frm.Width) \ 2 - 1, (area.Width - frm.Width) \ 2 + 1)
            Assert.InRange(frm.Top, (area.Height - frm.Height) \ 2 - 1, (area.Height - frm.Height) \ 2 + 1)
        End Using
    End Sub

    <Fact>
    Public Sub Close_WritesSizeAndPlaceToTheSettingsFile()
        Dim ini = SettingsFile(NewSettingsHome())
        Dim frm As New frmNetFileClose
        frm.Show()
        frm.Location = New Drawing.Point(70, 60)
        Dim w = frm.Width, h = frm.Height
        ' Closing writes the current size and the place set just above, so left 70 and top 60 are
        ' expected as FORM_LEFT:70 and FORM_TOP:60.
        frm.Close()
        Dim lines = File.ReadAllLines(ini, SJis)
        Assert.Contains("FORM_WIDTH:" & w, lines)
        Assert.Contains("FORM_HEITH:" & h, lines)
        Assert.Contains("FORM_TOP:60", lines)
        Assert.Contains("FORM_LEFT:70", lines)
    End Sub

    <Fact>
    Public Sub Close_WhenMinimized_LeavesNoSettingsFile()
        Dim ini = SettingsFile(NewSettingsHome())
        Directory.CreateDirectory(Path.GetDirectoryName(ini))
        ' A settings file is written beforehand, so the later check shows that closing while
        ' minimized leaves no file, even one that was already there.
        File.WriteAllText(ini, "FORM_TOP:10" & vbCrLf, SJis)
        Dim frm As New frmNetFileClose
        frm.Show()
        ' Minimizing takes the window manager that the README's test command starts.
        frm.WindowState = FormWindowState.Minimized
        ' The state change arrives from the window manager, so the loop pumps messages and waits
        ' up to 50 times 100 ms, about five seconds.
        For i = 1 To 50
            If frm.WindowState = FormWindowState.Minimized Then Exit For
            Application.DoEvents()
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal(FormWindowState.Minimized, frm.WindowState)
        frm.Close()
        Assert.False(File.Exists(ini))
    End Sub

    <Fact>
    Public Sub StartClick_WritesTheListingBatch_LogsThatItCouldNotRunIt_AndEnablesTheButtonsAgain()
        NewSettingsHome()
        ClearRunFiles()
        Dim folder = ProgramFolder()
        Using frm As New frmNetFileClose
            frm.Show()
            ' Controls are found by their names, and DirectCast throws if CmdStart is not a
            ' Button.
            Dim cmdStart = DirectCast(frm.Controls("CmdStart"), Button)
            cmdStart.PerformClick()
            ' The listing batch is expected to hold exactly a REM line and one net File command
            ' writing to the quoted tempNetFileList01Before.txt in the program folder.
            Assert.Equal({"REM net fileでファイル一覧を出力します.", "net File > """ & folder & "\tempNetFileList01Before.txt"""},
                         File.ReadAllLines(Path.Combine(folder, "batNetFileListCreate.bat"), SJis))
            ' After the failed run the log must hold the error line, both buttons must be enabled
            ' again, and lblMessage must be hidden.
            Assert.Contains("PutNetFileList.でエラーがありました.", File.ReadAllText(Path.Combine(folder, "logNetFileList.txt"), SJis))
            Assert.True(cmdStart.Enabled)
            Assert.True(frm.Controls("CmdClose").Enabled)
            Assert.False(frm.Controls("lblMessage").Visible)
        End Using
    End Sub

    ''' <summary>
    ''' Runs AnalyzeNetFile on a form with the given first listing, and returns the path of the
    ''' close batch it is to write.
    ''' </summary>
    Private Shared Function Analyze(listing As String) As String
        ' Clearing first keeps a batch left by an earlier test from making the no-batch check
        ' fail.
        ClearRunFiles()
        File.WriteAllText(Path.Combine(ProgramFolder(), "tempNetFileList01Before.txt"), listing, SJis)
        Using frm As New frmNetFileClose
            ' AnalyzeNetFile is a private instance method called by reflection with no arguments;
            ' the form is never shown, so its Load does not run first.
            GetType(frmNetFileClose).GetMethod("AnalyzeNetFile", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, Nothing)
        End Using
        Return Path.Combine(ProgramFolder(), "batNetFileListDelete.bat")
    End Function

    <Fact>
    Public Sub AnalyzeNetFile_ClosesEachListedIdInOrder_TakingOnlyNumericRowsBetweenTheDashesAndTheSuccessLine()
        ' Row 7 comes before the dashes, x6 is not numeric and 13 follows the success line, so
        ' only 5, 9 and 12 are taken, in the listing's order.
        Dim bat = Analyze(String.Join(vbCrLf, {
            "7          C:\share\early.txt     user     0",
            "ID         パス                                    ユーザー名            # ロック",
            "-------------------------------------------------------------------------------",
            "5          C:\share\a.txt     user     0",
            "x6         C:\share\b.txt     user     0",
            "9          C:\share\c.txt     user     0",
            "12         C:\share\d.txt     user     0",
            "コマンドは正常に終了しました。",
            "13         C:\share\late.txt     user     0",
            ""}))
        ' The second REM line gives the count of 3, one close command follows for each ID, and the
        ' final empty element means the file ends with a blank line.
        Assert.Equal({"REM net file <id> /close を作成する.", "REM 3 件が対象です.",
                      "net file 5 /close", "net file 9 /close", "net file 12 /close", ""},
                     File.ReadAllLines(bat, SJis))
    End Sub

    <Fact>
    Public Sub AnalyzeNetFile_WithNoEntries_WritesNoBatch()
        ' A listing holding only the no-entries message has no ID rows, so no close batch is
        ' expected.
        Dim bat = Analyze("一覧にエントリが存在しません。" & vbCrLf)
        Assert.False(File.Exists(bat))
    End Sub

End Class
