Public Class frmNetFileClose
    ''' <summary>
    ''' Re-entrancy guard for CmdStart_Click: it is set while a run is in progress, so a second
    ''' click during the run returns at once.
    ''' </summary>
    Private mbolEvents As Boolean = False
    Private mbolShown As Boolean = False
    ''' <summary>
    ''' Set only by the "/S:AUTO" start-up path. It stops FormClosing from saving window settings
    ''' and makes GetFileLog use a timestamped log name.
    ''' </summary>
    Private mbolAutoRun As Boolean = False
    ''' <summary>
    ''' Collects the error text from PutNetFileList and AnalyzeNetFile during one run.
    ''' CmdStart_Click clears it first and writes it out through putErrorLog only when it is not
    ''' empty.
    ''' </summary>
    Private mLogErrorMessage As String = ""

    Private Sub frmNetFileClose_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' An auto-run keeps its window hidden and minimised, so its settings are not saved over
        ' the ones stored from normal interactive use.
        If mbolAutoRun Then
        Else
            basCommForm.pGetSaveFormSetting(basComm.eGetSave.eSave, Me, False, False, True, False, False, False)
        End If
    End Sub

    Private Sub frmNetFileClose_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sW As String = System.Diagnostics.Process.GetCurrentProcess().ProcessName

        ' Looks for other processes with the same name. If another copy of the program is already
        ' running, this one hides itself, closes and exits before restoring any saved settings.
        If System.Diagnostics.Process.GetProcessesByName(sW).Length > 1 Then
            Me.Visible = False
            Me.Close()
            Me.Dispose()
            Exit Sub
        End If

        basCommForm.pGetSaveFormSetting(basComm.eGetSave.eGet, Me, False, False, True, False, False, False)
        Me.lblMessage.Visible = False
    End Sub

    Private Sub frmNetFileClose_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Shown is handled only once per form, and not at all by a second copy that Load closed.
        If mbolShown OrElse Me.IsDisposed Then
            'すでに起動済み
            Exit Sub
        Else
            mbolShown = True
        End If
        Dim sarg As String() = System.Environment.GetCommandLineArgs
        Dim sArg1 As String = ""
        ' GetCommandLineArgs puts the program path in element 0, so a length of 2 means exactly
        ' one user argument. Any other count leaves the form open for manual use.
        If sarg.Length = 0 Then
            Exit Sub
        ElseIf sarg.Length = 2 Then
            ' The switch is compared in upper case, so "/s:auto" also starts an auto-run.
            sArg1 = sarg(1).ToUpper
            Select Case sArg1
                Case "/S:AUTO"
                    mbolAutoRun = True
                    Me.Visible = False
                    Me.WindowState = FormWindowState.Minimized
                    ' Runs the whole job synchronously and then closes the form. An unattended
                    ' start therefore exits without any user input.
                    CmdStart_Click(sender, e)
                    Me.Close()
                Case Else
                    Exit Sub
            End Select
        End If
    End Sub

    Private Sub CmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdClose.Click
        Me.Close()
    End Sub

    Private Sub CmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdStart.Click
        If mbolEvents Then
            Exit Sub
        Else
            mbolEvents = True
        End If
        ' Buttons are disabled while the batch files run, and enabled again at the end on every
        ' path.
        basCommForm.pEnabledCommandBoutton(Me, False, False, True)
        basCommForm.pShowMessageLabel(Me, Me.lblMessage, True, "Net File(処理前)を実行中です.")
        mLogErrorMessage = ""
        basComm.pRetVal = PutNetFileList(True)
        ' If the "before" listing could not be produced, the close step and the "after" listing
        ' are both skipped. AnalyzeNetFile's result is overwritten and does not stop the "after"
        ' listing.
        If basComm.pRetVal = basComm.eRetCode.failed Then
        Else
            basCommForm.pShowMessageLabel(Me, Me.lblMessage, True, "Net File <id> /closeを実行中です.")
            basComm.pRetVal = AnalyzeNetFile()
            basCommForm.pShowMessageLabel(Me, Me.lblMessage, True, "Net File(処理後)を実行中です.")
            basComm.pRetVal = PutNetFileList(False)
        End If
        If mLogErrorMessage.Length = 0 Then
        Else
            putErrorLog()
        End If
        basCommForm.pShowMessageLabel(Me, Me.lblMessage, False, "net Fileを実行中です.")
        basCommForm.pEnabledCommandBoutton(Me, True, False, True)

        mbolEvents = False
    End Sub
    ''' <summary>
    ''' Before and after listings go to separate files next to the executable. AnalyzeNetFile reads
    ''' only the "Before" file.
    ''' </summary>
    Private Function GetTempFileToNetFileList(bolBefore As Boolean) As String
        Dim sPath As String = "tempNetFileList.txt"
        Dim sFilePath As String = basFile.pGetPath2Exe
        If bolBefore Then
            sPath = "tempNetFileList01Before.txt"
        Else

            sPath = "tempNetFileList02After.txt"
        End If
        sPath = basFile.pAdd_PathFile(sFilePath, sPath)
        Return sPath
    End Function
    Private Function GetFileLog() As String
        Dim sPath As String = "logNetFileList.txt"
        Dim sFilePath As String = basFile.pGetPath2Exe
        If mbolAutoRun = False Then
            sPath = "logNetFileList.txt"
        Else

            ' An auto-run writes a new log named with a 14-digit yyyyMMddHHmmss stamp. An
            ' interactive run rewrites the single fixed log each time.
            sPath = "logNetFileList" & Format(Now, "yyyyMMddHHmmss") & ".txt"
        End If
        sPath = basFile.pAdd_PathFile(sFilePath, sPath)
        Return sPath
    End Function
    Private Function GetFileBat(bolDelete As Boolean) As String
        Dim sPath As String = "batNetFileList.bat"
        Dim sFilePath As String = basFile.pGetPath2Exe
        If bolDelete = False Then
            sPath = "batNetFileListCreate.bat"
        Else
            sPath = "batNetFileListDelete.bat"
        End If
        sPath = basFile.pAdd_PathFile(sFilePath, sPath)
        Return sPath
    End Function
    Private Function PutNetFileList(bolBefore As Boolean) As basComm.eRetCode
        Dim parmRetVal As basComm.eRetCode = basComm.eRetCode.failed
        Dim sFileNFL As String = GetTempFileToNetFileList(bolBefore)
        ' The batch name is picked by Not bolBefore. The "after" listing therefore reuses the
        ' Delete batch name that AnalyzeNetFile left behind, and deletes that batch first.
        Dim sFileBat As String = GetFileBat(Not bolBefore)

        Dim sExec As String = ""
        Dim bolErr As Boolean = False

        Try
            ' A leftover file is deleted and checked again. If it still exists after the delete,
            ' the file is treated as in use, and nothing is run for this listing.
            basComm.pRetVal = basFile.pChk_File(sFileBat)
            If basComm.pRetVal = basComm.eRetCode.failed Then
            Else
                basFile.pFileDelete(sFileBat)
                basComm.pRetVal = basFile.pChk_File(sFileBat)
                If basComm.pRetVal = basComm.eRetCode.ok Then
                    Dim sW As String = ""
                    sW = "------------------------------------------------"
                    sW = sW & vbCrLf & "PutNetFileList.でエラーがありました."
                    sW = sW & vbCrLf & " " & sFileBat & "が使用中のようです."
                    sW = sW & vbCrLf & "のエラーがありました."
                    basComm.pMojiAdd(mLogErrorMessage, sW, True)
                    bolErr = True
                End If
            End If
            basComm.pRetVal = basFile.pChk_File(sFileNFL)
            If basComm.pRetVal = basComm.eRetCode.failed Then
            Else
                basFile.pFileDelete(sFileNFL)
                basComm.pRetVal = basFile.pChk_File(sFileNFL)
                If basComm.pRetVal = basComm.eRetCode.ok Then
                    Dim sW As String = ""
                    sW = "------------------------------------------------"
                    sW = sW & vbCrLf & "PutNetFileList.でエラーがありました."
                    sW = sW & vbCrLf & " " & sFileNFL & "が使用中のようです."
                    sW = sW & vbCrLf & "のエラーがありました."
                    basComm.pMojiAdd(mLogErrorMessage, sW, True)
                    bolErr = True
                End If
            End If
            If bolErr = False Then
                ' The batch is written in Shift-JIS and redirects "net file" output into the
                ' listing file. The path is quoted so that folders with spaces still work.
                Dim objStreamWriter As New System.IO.StreamWriter(sFileBat, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
                sExec = "net File > """ & sFileNFL & """"
                objStreamWriter.WriteLine("REM net fileでファイル一覧を出力します.")
                objStreamWriter.WriteLine(sExec)
                objStreamWriter.Close()
                Dim psExec As New System.Diagnostics.Process
                psExec.StartInfo.FileName = sFileBat
                ' The "RunAs" verb asks for elevation. WaitForExit makes sure the listing file is
                ' complete before the caller goes on.
                psExec.StartInfo.Verb = "RunAs"
                psExec.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                psExec.Start()
                psExec.WaitForExit()
                psExec.Close()
                basFile.pFileDelete(sFileBat)
                parmRetVal = basComm.eRetCode.ok
            End If

        Catch ex As Exception
            Dim sW As String = ""
            sW = "------------------------------------------------"
            sW = sW & vbCrLf & "PutNetFileList.でエラーがありました."
            sW = sW & vbCrLf & " " & ex.Message
            sW = sW & vbCrLf & "のエラーがありました."
            basComm.pMojiAdd(mLogErrorMessage, sW, True)
        End Try
        Return parmRetVal
    End Function
    Private Function AnalyzeNetFile() As basComm.eRetCode
        Dim parmRetVal As basComm.eRetCode = basComm.eRetCode.failed
        Dim sFileNFL As String = GetTempFileToNetFileList(True)
        Dim sFileBat As String = GetFileBat(True)
        Dim sExec As String = ""
        Dim sR As String = ""
        Dim iPos As Integer = 0
        Dim bolExec As Boolean = False
        Dim bolDetail As Boolean = False
        Dim sData As String() = Nothing
        Dim sIDList As String() = Nothing

        ' lngI is the index of the last collected ID. It stays -1 when the listing has no open
        ' files, and in that case no batch is written or run.
        Dim lngI As Long = -1
        Dim lngJ As Long = 0

        ReDim sIDList(0)

        Try
            Dim objStreamReader As New System.IO.StreamReader(sFileNFL, System.Text.Encoding.GetEncoding("Shift-JIS"))
            Do
                sR = objStreamReader.ReadLine()
                ' At end of file ReadLine returns Nothing, which VB treats as equal to "".
                ' Continue Do then jumps to the Loop Until test, and that test ends the loop.
                If sR = "" Then
                    Continue Do
                End If
                If sR.ToUpper.StartsWith("REM") Then
                    Continue Do
                End If
                '一覧にエントリが存在しません.
                If sR.IndexOf("一覧にエントリが存在しません") > -1 Then
                    '管理共有HDDの場合は，存在することがある.
                    Exit Do
                End If
                ' Only lines after the dashed separator and before the completion message are
                ' treated as entries. This skips the column header lines.
                If sR.IndexOf("---------------") > -1 Then
                    bolDetail = True
                    Continue Do
                End If
                If sR.IndexOf("コマンドは正常に終了しました") > -1 Then
                    bolDetail = False
                    Continue Do
                End If
                If bolDetail Then
                    sData = sR.Split(" ")
                    ' A detail line such as "12 C:\share\a.txt user 0" splits into "12",
                    ' "C:\share\a.txt", and so on. Because "12" is all digits, it is kept as an
                    ' ID. Lines that start with a space give an empty first field and are skipped.
                    If sData.Length > 1 AndAlso sData(0).Length > 0 AndAlso sData(0).All(AddressOf Char.IsDigit) Then
                        lngI += 1
                        ' The ID array grows by one element for each match, and sIDList(0) holds
                        ' the first ID.
                        ReDim Preserve sIDList(lngI)
                        sIDList(lngI) = sData(0)
                    End If
                End If
            Loop Until sR Is Nothing
            objStreamReader.Close()
            If lngI = -1 Then
            Else
                Dim objStreamWriter As New System.IO.StreamWriter(sFileBat, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
                objStreamWriter.WriteLine("REM net file <id> /close を作成する.")
                ' The count uses a grouped format, so 1234 IDs appear as "1,234". lngI + 1 is used
                ' because lngI is zero-based.
                objStreamWriter.WriteLine("REM " & (lngI + 1).ToString("#,##0") & " 件が対象です.")
                For lngJ = 0 To lngI

                    ' One close command is written per collected ID, all run from the same batch,
                    ' in the order the IDs appeared in the listing.
                    objStreamWriter.WriteLine("net file " & sIDList(lngJ) & " /close")
                Next
                objStreamWriter.WriteLine(sExec)
                objStreamWriter.Close()
                Dim psExec As New System.Diagnostics.Process
                psExec.StartInfo.FileName = sFileBat
                psExec.StartInfo.Verb = "RunAs"
                psExec.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                psExec.Start()
                psExec.WaitForExit()
                psExec.Close()
                ' The Delete batch is left in place here. The next PutNetFileList(False) call
                ' removes it before writing its own batch under that name.
                parmRetVal = basComm.eRetCode.ok
            End If

        Catch ex As Exception
            Dim sW As String = ""
            sW = "------------------------------------------------"
            sW = sW & vbCrLf & "AnalyzeNetFile.でエラーがありました."
            sW = sW & vbCrLf & " " & ex.Message
            sW = sW & vbCrLf & "のエラーがありました."
            basComm.pMojiAdd(mLogErrorMessage, sW, True)
        End Try
        Return parmRetVal
    End Function
    Private Sub putErrorLog()
        Dim sFileLog As String = GetFileLog()
        Try

            ' The log is overwritten, not appended. The program name and time are written as
            ' header lines, followed by all the collected error blocks.
            Dim objStreamWriter As New System.IO.StreamWriter(sFileLog, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
            objStreamWriter.WriteLine("")
            objStreamWriter.WriteLine("#" & basFile.pGetAppExeName)
            objStreamWriter.WriteLine("#" & Format(Now, "yyyy/MM/dd HH:mm:ss"))
            objStreamWriter.WriteLine("")
            objStreamWriter.WriteLine(mLogErrorMessage)
            objStreamWriter.Close()
        Catch ex As Exception
        End Try
    End Sub
End Class
