' Gathers the program's file-system helpers: name checks and cleaning, path splitting, read-only
' attributes, standard folder lookups, file and folder listing, copy, move and delete, INI access
' through two kernel32 calls, drive lists and text saving. Most helpers report through the shared
' eRetCode values instead of throwing, and many swallow exceptions or show a message box. The
' listing routines share one pattern: parse an extension list, grow the caller's array with ReDim
' Preserve and fill each slot from pGetFileInfo. The public pStopFileSerch flag lets another part
' of the program end a running recursive search. The INI helpers cache the file path in
' miniFileName on first use.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.IO

Module basFile

  ''' <summary>
  ''' Receives results that the module does not check, such as the OS lookup in pGetPath2AppData and
  ''' each recursive listing call.
  ''' </summary>
  Private mRetVal As eRetCode = eRetCode.failed

  ''' <summary>
  ''' Holds everything pGetFileInfo collects for one file; the listing routines store one per match
  ''' in the arrays they return.
  ''' </summary>
  Public Structure pinfFile
    ''' <summary>
    ''' Is ok only when the FileInfo part of pGetFileInfo finished; the version fields are filled on
    ''' their own and can be empty even when this is ok.
    ''' </summary>
    Dim retCode As eRetCode

    Dim Attributes As Integer
    Dim FullName As String
    Dim Name As String
    Dim Extend As String
    ''' <summary>
    ''' Takes FileInfo.Length, widened from Long.
    ''' </summary>
    Dim Size As Double
    Dim Type As Integer
    Dim IsReadOnly As Boolean
    Dim DateAccess As Date
    Dim DateCreate As Date
    Dim DateWrite As Date
    ''' <summary>
    ''' Is the drive root plus the first folder below it, e.g. "C:\data" for "C:\data\sub\f.txt".
    ''' </summary>
    Dim FolderTop As String

    ''' <summary>
    ''' Is set only after the file-version fields and FileVersionStr were filled without an
    ''' exception.
    ''' </summary>
    Public bolGetFileVerInfo As Boolean
    Dim FileVersion As String
    Dim FileMajorPart As String
    Dim FileMinorPart As String
    Dim FilePrivatePart As String
    Dim FileBuildPart As String
    Dim FileVersionStr As String

    Dim PrivateBuild As String
    Dim SpecialBuild As String
    Dim FileDescription As String
    Dim LegalCopyright As String
    Dim CompanyName As String
    Dim Comments As String
    Dim InternalName As String
    Dim Language As String
    Dim LegalTrademarks As String
    Dim OriginalFilename As String

    ''' <summary>
    ''' Is set only after every product field was read; any failure in the version block leaves it
    ''' False.
    ''' </summary>
    Public bolGetProductInfo As Boolean
    Dim ProductName As String
    Dim ProductVersion As String
    Dim ProductMajorPart As String
    Dim ProductMinorPart As String
    Dim ProductPrivatePart As String
    Dim ProductBuildPart As String
    Dim ProductVersionStr As String


  End Structure
  ''' <summary>
  ''' Is cleared at the start of each top-level pGetPath2FileList or pGetPath2MatchFileList call;
  ''' setting it True during a search makes the loops exit after the current file or folder.
  ''' </summary>
  Public pStopFileSerch As Boolean = False

  ''' <summary>
  ''' Is empty until the first INI read or write, which stores the result of pGetIniFileNameFull
  ''' here for every later call.
  ''' </summary>
  Private miniFileName As String = ""

  ''' <summary>
  ''' The A-suffixed entry point passes strings in the system ANSI code page; it returns zero when
  ''' the write fails.
  ''' </summary>
  Public Declare Function WritePrivateProfileString Lib "KERNEL32.DLL" Alias "WritePrivateProfileStringA" _
  (ByVal lpAppName As String,
   ByVal lpKeyName As String,
   ByVal lpString As String,
   ByVal lpFileName As String) As Integer

  ''' <summary>
  ''' Copies the value, or lpDefault when the key is missing, into the caller's preallocated buffer
  ''' of nSize characters, ending it with a null character.
  ''' </summary>
  Public Declare Function GetPrivateProfileString Lib "KERNEL32.DLL" Alias "GetPrivateProfileStringA" _
  (ByVal lpAppName As String,
   ByVal lpKeyName As String,
   ByVal lpDefault As String,
   ByVal lpReturnedString As String,
   ByVal nSize As Integer,
   ByVal lpFileName As String) As IntPtr

  ''' <summary>
  ''' Returns ok when strFile contains none of the characters the platform forbids in file names;
  ''' otherwise returns failed and, if asked, first shows a critical message box listing the
  ''' reserved characters.
  ''' </summary>
  Public Function pChkFileName2InvalidChar(strFile As String, Optional bolPutMessage As Boolean = False) As eRetCode

    Dim InvalidChars() As Char = IO.Path.GetInvalidFileNameChars()
    Dim strMsg As String = ""

    If strFile.IndexOfAny(InvalidChars) < 0 Then
      Return eRetCode.ok
    End If
    If bolPutMessage Then
      strMsg = "設定名に使えない文字が含まれています."
      strMsg = strMsg & vbCrLf & "\ / : * ? "" < > | "
      strMsg = strMsg & vbCrLf & "は使えません"
      MsgBox(strMsg, vbCritical, "確認")
    End If
    Return eRetCode.failed
  End Function

  ''' <summary>
  ''' Keeps every character but turns each forbidden one into its full-width form through StrConv
  ''' with vbWide, so the name stays readable and valid.
  ''' </summary>
  Public Function pReplaceInvalidChar(strIn As String) As String

    Dim strName As String
    Dim invalidChars() As Char


    strName = strIn

    invalidChars = IO.Path.GetInvalidFileNameChars()

    Dim strExtend As String

    strExtend = pGetFileName2ExtendNameNet(strIn)

    For i As Integer = 0 To invalidChars.Length - 1
      ' Each pass replaces every occurrence of one forbidden character, so a name such as "a:b?c"
      ' leaves with full-width colon and question mark.
      strName = Replace(strName, invalidChars(i).ToString(), StrConv(invalidChars(i).ToString(), vbWide))
    Next

    ' The extension test matches any extension containing "xls" (xls, xlsx, xlsm), and for those
    ' square brackets are widened as well.
    If strExtend.ToLower.IndexOf("xls") > -1 Then

      strName = Replace(strName, "[", StrConv("[", vbWide))
      strName = Replace(strName, "]", StrConv("]", vbWide))
    End If

    Return strName
  End Function
  ''' <summary>
  ''' Unlike pReplaceInvalidChar, it first removes quote, brackets, colon, backslash, question mark,
  ''' slash and asterisk outright, then widens whatever forbidden characters remain, such as &lt;
  ''' &gt; and |.
  ''' </summary>
  Public Function pReplaceInvalidCharA(strName As String) As String

    Dim inv() As Char = IO.Path.GetInvalidFileNameChars()
    Dim strReplace As String
    Dim i As Integer = 0
    Dim strOne As String = ""

    strReplace = strName

    ' A name with no forbidden character comes back unchanged, even if it contains square
    ' brackets.
    If strName.IndexOfAny(inv) < 0 Then Return strName

    Try
      ' These removals run before the widening loop, so by then the widening Replace finds none of
      ' these characters left.
      strReplace = Replace(strReplace, """", "")
      strReplace = Replace(strReplace, "[", "")
      strReplace = Replace(strReplace, "]", "")
      strReplace = Replace(strReplace, ":", "")
      strReplace = Replace(strReplace, "\", "")
      strReplace = Replace(strReplace, "?", "")
      strReplace = Replace(strReplace, "/", "")
      strReplace = Replace(strReplace, "*", "")

      ' The test is made on the original strName, so only characters that were present there are
      ' widened; an exception returns whatever replacements were already made.
      For i = 0 To inv.Length - 1
        strOne = inv(i).ToString()
        If strName.IndexOf(strOne) > -1 Then
          strReplace = Replace(strReplace, strOne, StrConv(strOne, vbWide))
        End If
      Next

    Catch ex As Exception
    End Try

    Return strReplace


  End Function

  ''' <summary>
  ''' ファイルのReadOnly属性チェック
  ''' </summary>
  ''' <param name="strfile"></param>
  ''' <returns></returns>
  Public Function pChkFile2ReadOnly(strfile As String) As eRetCode

    ' Returns ok only when the file exists and has the ReadOnly bit; a missing file and a writable
    ' file both give failed.
    pChkFile2ReadOnly = eRetCode.failed
    If File.Exists(strfile) Then

      '現在のファイル属性情報取得
      Dim curFileAttributes As FileAttributes = File.GetAttributes(strfile)

      'ReadOnly属性が付加されているかどうかチェック
      If (curFileAttributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
        pChkFile2ReadOnly = eRetCode.ok
      End If

    End If

  End Function

  ''' <summary>
  ''' ファイル：ReadOnly属性解除
  ''' </summary>
  ''' <param name="strFile"></param>
  ''' <returns></returns>
  Public Function pFile2SetNotReadOnly(strFile As String) As eRetCode

    ' Clears only the ReadOnly bit and keeps the other attributes; returns ok only when the bit
    ' was set and was cleared, so a file that is already writable returns failed.
    pFile2SetNotReadOnly = eRetCode.failed

    If File.Exists(strFile) Then

      Dim curFileAttributes As FileAttributes = File.GetAttributes(strFile)
      If (curFileAttributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then

        Try
          curFileAttributes = curFileAttributes And Not FileAttributes.ReadOnly
          File.SetAttributes(strFile, curFileAttributes)
          pFile2SetNotReadOnly = eRetCode.ok

        Catch ex As Exception
        End Try
      End If
    End If

  End Function

  ''' <summary>
  ''' ファイル：ReadOnly属性設定
  ''' </summary>
  ''' <param name="strFile"></param>
  ''' <returns></returns>
  Public Function pFile2SetReadOnly(strFile As String) As eRetCode

    ' Mirror of pFile2SetNotReadOnly: ok only when the bit was missing and has now been set; an
    ' already read-only or missing file gives failed.
    pFile2SetReadOnly = eRetCode.failed

    If File.Exists(strFile) Then

      Dim curFileAttributes As FileAttributes = File.GetAttributes(strFile)
      If (curFileAttributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
      Else

        Try
          curFileAttributes = curFileAttributes Or FileAttributes.ReadOnly
          File.SetAttributes(strFile, curFileAttributes)
          pFile2SetReadOnly = eRetCode.ok
        Catch ex As Exception
        End Try
      End If
    End If

  End Function

  ''' <summary>
  ''' Both this and the next function return the same per-program settings folder as
  ''' pGetPath2GalratecAppSettingExeRoute and create it if needed.
  ''' </summary>
  Public Function pGetPath2AppDataRoamingGalratecAppExeRoute() As String
    pGetPath2AppDataRoamingGalratecAppExeRoute = pGetPath2GalratecAppSettingExeRoute()
  End Function

  Public Function pGetPath2GalratecAppExeRoute() As String
    pGetPath2GalratecAppExeRoute = pGetPath2GalratecAppSettingExeRoute()
  End Function

  Public Function pGetApp2RouteName() As String

    pGetApp2RouteName = pGetApp2RouteExecuteName()

  End Function

  Public Function pAppPath() As String

    Dim strAppPath As String = ""
    strAppPath = System.IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase)
    ' Mid from position 7 drops "file:\"; a bare drive such as "C:" gets a trailing backslash so
    ' it names the drive root.
    If InStr(LCase(strAppPath), "file:\", vbBinaryCompare) = 1 Then
      strAppPath = Mid(strAppPath, 7)
      If Right(strAppPath, 1) = ":" Then strAppPath = strAppPath & "\"
      ' A result with no colon comes from a network location, e.g. "server\share", and is turned
      ' into the UNC form "\\server\share".
      If strAppPath.IndexOf(":") > -1 Then
      Else
        strAppPath = "\\" & strAppPath
      End If
    ElseIf InStr(LCase(strAppPath), "file:/", vbBinaryCompare) = 1 Then
      ' Mono gives "file:/app" for "file:///app/x.exe"; "/app" is the folder.
      strAppPath = Mid(strAppPath, 6)
    End If

    Return strAppPath


  End Function

  ''' <summary>
  ''' 実行中のプログラム存在パスを返します 
  ''' </summary>
  ''' <returns></returns>
  Public Function pGetAppPath() As String

    pGetAppPath = pAppPath()

  End Function

  Public Function pGetPath2Exe() As String

    pGetPath2Exe = pAppPath()

  End Function

  ''' <summary>
  ''' パスとファイル名の組み合わせ
  ''' </summary>
  ''' <param name="strPath"></param>
  ''' <param name="strFile"></param>
  ''' <returns></returns>
  Public Function pAdd_PathFile(strPath As String, strFile As String) As String


    ' Adds a backslash only when strPath does not already end with one, so "C:\a" and "C:\a\" both
    ' give "C:\a\f.txt"; an empty path gives "\f.txt".
    Dim strWork As String = ""

    'ワークに末尾の1字取得（パス末尾に、"\"が有るか確認>>有ればそのままで処理する）
    strWork = Right(strPath, 1)

    '受けたパスが"\"で終わっているか確認
    If strWork = "\" Then
      Return strPath & strFile
    End If

    '受けたパスが"\"で終わっていない場合(\が付けて返す)
    Return strPath & "\" & strFile

  End Function

  ''' <summary>
  ''' パスとファイル名の組み合わせ
  ''' </summary>
  ''' <param name="strPath"></param>
  ''' <param name="strFile"></param>
  ''' <returns></returns>
  Public Function pAdd_PathFileNet(strPath As String, strFile As String) As String

    ' Path.Combine returns strFile alone when strFile is already rooted, unlike pAdd_PathFile,
    ' which always concatenates.
    Return Path.Combine(strPath, strFile)

  End Function

  Public Function pChk_File(strFile As String) As eRetCode

    If File.Exists(strFile) Then
      pChk_File = eRetCode.ok
    Else
      pChk_File = eRetCode.failed
    End If

  End Function

  ''' <summary>
  ''' Returns ok when the file exists but cannot be renamed, which is taken to mean another process
  ''' holds it; failed means it is missing or could be renamed and renamed back.
  ''' </summary>
  Public Function pChk_FileUsing(strFileFull As String) As eRetCode
    Dim infFile = New FileInfo(strFileFull)
    Dim strF As String = strFileFull
    If infFile.Exists = False Then
      Return basComm.eRetCode.failed
    End If

    Try
      ' Renames to the name plus "_BK_" and a timestamp, then renames back; a file that another
      ' process has open makes MoveTo throw, which lands in the Catch.
      infFile.MoveTo(Path.Combine(infFile.DirectoryName, infFile.Name & "_BK_" & Format(Now, "yyyyMMddhhmmss")))
      infFile.MoveTo(Path.Combine(infFile.DirectoryName, strF))
      ' Both renames succeeded, so the file is treated as not in use.
      Return basComm.eRetCode.failed
    Catch ex As Exception
      Return basComm.eRetCode.ok
    End Try

  End Function

  Public Function pChk_Folder(strFoloder As String) As eRetCode

    If Directory.Exists(strFoloder) Then
      pChk_Folder = eRetCode.ok
    Else
      pChk_Folder = eRetCode.failed
    End If

  End Function

  ''' <summary>
  ''' Looks only for "&lt;name&gt;.lnk" on the current user's desktop folder and does not open the
  ''' shortcut.
  ''' </summary>
  Public Function pChk_ShortcutMyApp(strShotCutNameJPN As String) As eRetCode
    pChk_ShortcutMyApp = eRetCode.failed
    Dim strFile As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), strShotCutNameJPN & ".lnk")
    pChk_ShortcutMyApp = pChk_File(strFile)
  End Function

  Public Sub pCreateFolder(strFolder As String)
    pCreatePath(strFolder)
  End Sub

  ''' <summary>
  ''' Matches the extension without its dot and ignores case, so "EXE" gives ok but ".exe" gives
  ''' failed; the first two Case lists keep the ok result and everything else is failed.
  ''' </summary>
  Public Function pChkExecuteExtend(strExtend As String) As eRetCode

    Dim strEx As String

    strEx = strExtend.ToLower

    pChkExecuteExtend = eRetCode.ok

    Select Case strEx

      Case "exe", "com", "bat", "cmd"

      Case "vbs", "vbe", "js", "jse", "wsf", "wsh", "msc", "jar", "hta", "ps1"

      Case Else
        pChkExecuteExtend = eRetCode.failed
    End Select

  End Function


  ''' <summary>
  ''' Directory.CreateDirectory also creates any missing parent folders; a failure is swallowed, so
  ''' callers must not assume the folder exists afterwards.
  ''' </summary>
  Public Sub pCreatePath(strPath As String)
    If Directory.Exists(strPath) Then
    Else
      Try
        Directory.CreateDirectory(strPath)
      Catch ex As Exception
      End Try
    End If
  End Sub

  ''' <summary>
  ''' On an OS reported as XP the data root is a folder named after the user under the program
  ''' folder; otherwise it is the roaming ApplicationData folder.
  ''' </summary>
  Public Function pGetPath2AppData() As String

    Dim infOsVer As pinfOs = New pinfOs

    mRetVal = pGetOSVersionInfo(infOsVer)

    If infOsVer.OSver = eOsVersion.winXP Then
      Return pAdd_PathFile(pAppPath, pGetUserName)

    Else
      Return System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    End If

  End Function

  Public Function pGetPath2DeskTop() As String

    Return System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)

  End Function


  Public Function pGetPath2MyDocuments() As String

    Return System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
  End Function

  Public Function pGetPath2MyPictures() As String

    Return System.Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
  End Function

  Public Function pGetPath2Temp() As String

    Return System.IO.Path.GetTempPath()
  End Function


  Public Function pGetFileName2ExtendName(FileName As String) As String


    ' GetExtension includes the dot, and Mid from 2 drops it: "a.txt" gives "txt", and a name
    ' without an extension gives "".
    Return Mid(System.IO.Path.GetExtension(FileName), 2)
  End Function

  ''' <summary>
  ''' The following Net helpers wrap the Path methods and return the input unchanged when Path
  ''' throws, for example on characters not allowed in a path.
  ''' </summary>
  Public Function pGetFilePathName2FileNameNet(strFileFull As String) As String
    Try
      Return Path.GetFileName(strFileFull)
    Catch ex As Exception
      Return strFileFull
    End Try
  End Function

  Public Function pGetFilePathName2PathNameNet(strFileFull As String) As String
    Try
      Return Path.GetDirectoryName(strFileFull)
    Catch ex As Exception
      Return strFileFull
    End Try
  End Function

  Public Function pGetFileName2NoExtendNet(strFileFull As String) As String
    Try
      Return Path.GetFileNameWithoutExtension(strFileFull)
    Catch ex As Exception
      Return strFileFull
    End Try
  End Function


  ''' <summary>
  ''' Returns the extension without its dot, "" when there is none, or the whole input if Path
  ''' throws.
  ''' </summary>
  Public Function pGetFileName2ExtendNameNet(strFileFull As String) As String

    Dim strEx As String

    Try

      strEx = Path.GetExtension(strFileFull)

      ' InStr returns 1 only when the dot is the first character, which is how GetExtension
      ' returns a non-empty extension.
      If InStr(strEx, ".", vbBinaryCompare) = 1 Then

        strEx = Mid(strEx, 2, Len(strEx))

      End If

      Return strEx

    Catch ex As Exception
      Return strFileFull
    End Try

  End Function

  ''' <summary>
  ''' Gives the name of the folder holding the file: "C:\a\b\f.txt" gives "b".
  ''' </summary>
  Public Function pGetFilePathName2LastPathNameNet(strFileFull As String) As String
    Dim strPathLast As String
    Try
      strPathLast = Path.GetDirectoryName(strFileFull)
      strPathLast = Path.GetFileName(strPathLast)
      Return strPathLast
    Catch ex As Exception
      Return strFileFull
    End Try
  End Function

  Public Function pGetFilePathName2FileName(ByVal filePathName As String) As String

    Return Path.GetFileName(filePathName)

  End Function

  ''' <summary>
  ''' Builds a fixed subfolder under the data root from pGetPath2AppData and creates it; if creation
  ''' fails a message box is shown but the path is still returned.
  ''' </summary>
  Public Function pGetPath2Galratec() As String
    Dim strFolder As String = ""
    Dim strMsg As String = ""
    strFolder = pGetPath2AppData() & "\Galratec"

    If Directory.Exists(strFolder) Then
    Else

      '新規作成
      Try
        Directory.CreateDirectory(strFolder)
      Catch ex As Exception
        strMsg = "pGetPath2Nasubyで処理エラーがありました."
        strMsg = strMsg & vbCrLf & " " & ex.Message
        strMsg = strMsg & vbCrLf & "のエラーがありました."
        MsgBox(strMsg, vbCritical, "確認")
      End Try

    End If

    Return strFolder
  End Function

  ''' <summary>
  ''' Gives "&lt;data root&gt;\&lt;fixed subfolder&gt;\&lt;exe name without extension&gt;", creating
  ''' the folder on every call.
  ''' </summary>
  Public Function pGetPath2GalratecAppSettingExeRoute() As String

    Dim strRet As String = ""

    strRet = pGetPath2AppData() & "\Galratec\" & pGetApp2RouteExecuteName()
    pCreatePath(strRet)

    Return strRet


  End Function

  Public Function pGetPath2AppTemp() As String

    Dim strRet As String = ""

    ' GetTempPath already ends with "\", giving "...\Temp\Galratec\<exe name>".
    strRet = pGetPath2Temp() & "Galratec\" & pGetApp2RouteExecuteName()
    pCreatePath(strRet)

    Return strRet


  End Function

  Public Function pGetPath2SendTo() As String

    Return System.Environment.GetFolderPath(Environment.SpecialFolder.SendTo)

  End Function

  Public Function pGetPath2InternetCache() As String
    Return System.Environment.GetFolderPath(Environment.SpecialFolder.InternetCache)
  End Function

  ''' <summary>
  ''' For a folder path returns its own last name; for a file path returns the name of its
  ''' containing folder.
  ''' </summary>
  Public Function pGetFilePathName2LastPathName(ByVal filePathName As String) As String


    '最終パス名取得する

    Dim result As String
    Dim PathName As String
    Dim lngAttr As Integer

    On Error Resume Next


    ' Under On Error Resume Next a missing path leaves lngAttr at 0 and takes the file branch;
    ' only an attribute value of exactly vbDirectory takes the folder branch.
    lngAttr = GetAttr(filePathName)

    If lngAttr = vbDirectory Then
      Return pGetFilePathName2FileName(filePathName)


    Else
      PathName = pGetFilePathName2PathName(filePathName)

      result = pGetFilePathName2FileName(PathName)

      Return result

    End If


  End Function

  ''' <summary>
  ''' Scans for the last backslash by hand instead of calling Path: "C:\dir\f.txt" gives "C:\dir",
  ''' "C:\f.txt" gives "C:\", and a string with no backslash comes back unchanged.
  ''' </summary>
  Public Function pGetFilePathName2PathName(ByVal filePathName As String) As String

    Dim result As String
    Dim i, pos As Integer

    Dim temp As String

    temp = filePathName
    result = temp
    i = 1
    pos = -1
    ' InStr is 1-based and returns 0 when nothing more is found; pos keeps the last hit, and the
    ' loop stops when the backslash is the final character.
    Do
      i = InStr(i, temp, "\")
      If i <> 0 Then
        pos = i
        i = i + 1
        If i > Len(temp) Then Exit Do
      Else
        Exit Do
      End If
    Loop
    If pos <> -1 Then
      result = Mid(temp, 1, pos - 1)
      ' Cutting at the only backslash of "C:\f.txt" leaves "C:", so a backslash is added back to
      ' keep a drive root.
      If InStr(result, "\") = 0 Then result = result & "\"
    End If

    Return result


  End Function

  ''' <summary>
  ''' Takes the file name from Assembly.Location, so it is the running assembly's file name; an
  ''' exception leaves "".
  ''' </summary>
  Public Function pGetAppExeName() As String

    Dim strAppPath As String = ""
    Try
      strAppPath = System.IO.Path.GetFileName(Reflection.Assembly.GetExecutingAssembly().Location)
    Catch ex As Exception

    End Try
    pGetAppExeName = strAppPath
  End Function


  ''' <summary>
  ''' Cuts at the last dot, so "a.b.c" gives "a.b" and a name with no dot comes back unchanged.
  ''' </summary>
  Public Function pGetFileName2NoExtend(FileName As String) As String

    Dim strFileName As String
    Dim i As Integer

    Dim bolEscape As Boolean

    Dim nCounter As Integer = 0

    strFileName = FileName

    ' Trace for "a.b.c": i=2, strFileName becomes "a"; the next dot is at 4, so the loop repeats
    ' and sets "a.b"; with no dot after 4 the loop ends.
    i = InStr(FileName, ".")

    If i = 0 Then

    Else

      Do Until bolEscape

        strFileName = Mid(FileName, 1, i - 1)

        If Len(FileName) < (i + 1) Then
          bolEscape = True
        Else
          If InStr((i + 1), FileName, ".") = 0 Then
            bolEscape = True
          Else
            i = InStr((i + 1), FileName, ".")

          End If
        End If

        nCounter += 1
        ' Caps the loop at ten million passes so it always ends.
        If nCounter > 10000000 Then
          Exit Do
        End If

      Loop

    End If

    Return strFileName

  End Function

  Public Function pGetApp2RouteExecuteName() As String

    Return pGetFileName2NoExtend(pGetAppExeName())

  End Function

  ''' <summary>
  ''' Process.Start opens the file with its associated program or runs it; an empty string does
  ''' nothing, and a failure is shown as a critical message box.
  ''' </summary>
  Public Sub pExecuteFile(strFile As String)

    Dim sterr As String = ""

    If strFile = "" Then
    Else

      Try
        Process.Start(strFile)
      Catch ex As Exception
        sterr = "pExecuteFile.でエラーがありました."
        sterr = sterr & vbCrLf & " " & ex.Message
        sterr = sterr & vbCrLf & "のエラーがありました."
        MsgBox(sterr, vbCritical)
      End Try

    End If

  End Sub

  ''' <summary>
  ''' Opens a folder or file through the shell; if that throws, the C: drive root is opened instead.
  ''' </summary>
  Public Sub pOpenExploer(strPath As String)

    If strPath = "" Then
    Else
      Try
        Process.Start(strPath)
      Catch ex As Exception
        ' This call has no handler of its own, so a failure here reaches the caller.
        Process.Start("C:\")
      End Try
    End If

  End Sub


  Public Declare Function SHObjectProperties Lib "shell32.dll" _
  (ByVal hwnd As UInt32,
   ByVal shopObjectType As UInt32,
   <MarshalAs(UnmanagedType.LPWStr)> ByVal pszObjectName As String,
   <MarshalAs(UnmanagedType.LPWStr)> ByVal pszPropertyPage As String) As Boolean

  ''' <summary>
  ''' SHOP_FILEPATH tells SHObjectProperties that the name is a file or folder path; the printer and
  ''' volume values are alternatives the API accepts.
  ''' </summary>
  Private Const SHOP_PRINTERNAME As Int32 = &H1
  Private Const SHOP_FILEPATH As Int32 = &H2
  Private Const SHOP_VOLUMEGUID As Int32 = &H4

  Public Sub pOpenFileProperties(strFile As String)

    Dim sterr As String = ""

    Try
      ' Opens the shell Properties sheet for strFile; a False return or an exception is reported
      ' with a message box.
      If (SHObjectProperties(IntPtr.Zero, SHOP_FILEPATH, strFile, String.Empty)) Then

      Else
        sterr = "pOpenFileProperties.でエラーがありました."
        MsgBox(sterr, vbCritical)

      End If

    Catch ex As Exception
      sterr = "pExecuteFile.でエラーがありました."
      sterr = sterr & vbCrLf & " " & ex.Message
      sterr = sterr & vbCrLf & "のエラーがありました."
      MsgBox(sterr, vbCritical)
    End Try


  End Sub
  ''' <summary>
  ''' Fills a pinfFile in two separate Try blocks: basic file data first, then version resources.
  ''' FullName is always set; a missing file returns retCode failed with the other fields at their
  ''' defaults.
  ''' </summary>
  Public Function pGetFileInfo(strFile As String, Optional bolWait As Boolean = False) As pinfFile

    Dim utlExt As String

    Dim wkPath As String = ""
    Dim wkName As String = ""
    Dim wkValue As String = ""
    Dim wkDrive As String = ""

    Dim intWork As Integer = 0

    pGetFileInfo = New pinfFile

    ' utlExt is computed here but not read further down.
    utlExt = UCase(pGetFileName2ExtendName(strFile))

    pGetFileInfo.retCode = eRetCode.failed
    pGetFileInfo.FullName = strFile


    If File.Exists(strFile) Then

      'ファイル情報取得
      Try

        Dim infFile As System.IO.FileInfo = New System.IO.FileInfo(strFile)

        ' Each of these properties can throw, for example on access denied; the Catch then leaves
        ' retCode failed with whatever fields were already set.
        pGetFileInfo.Size = infFile.Length
        pGetFileInfo.Name = infFile.Name
        pGetFileInfo.DateAccess = infFile.LastAccessTime
        pGetFileInfo.DateCreate = infFile.CreationTime
        pGetFileInfo.DateWrite = infFile.LastWriteTime
        pGetFileInfo.IsReadOnly = infFile.IsReadOnly
        pGetFileInfo.Attributes = infFile.Attributes

        ' Extend is stored lower-case without the dot, e.g. ".TXT" becomes "txt"; the listing
        ' filters compare against this form.
        If IsNull(infFile.Extension, True) = False Then
          pGetFileInfo.Extend = LCase(infFile.Extension)
          If Left(pGetFileInfo.Extend, 1) = "." Then
            pGetFileInfo.Extend = Mid(pGetFileInfo.Extend, 2)
          End If
        Else
          pGetFileInfo.Extend = ""
        End If

        ' For "C:\data\f.txt" the root is "C:\", wkPath is "data\f.txt" and the first backslash is
        ' at index 4, so FolderTop is "C:\data"; for "C:\f.txt" there is no backslash and
        ' FolderTop is the root "C:\".
        wkDrive = System.IO.Path.GetPathRoot(pGetFileInfo.FullName)
        wkPath = pGetFileInfo.FullName.Replace(wkDrive, "")
        intWork = wkPath.IndexOf("\")
        If intWork = -1 Then
          pGetFileInfo.FolderTop = wkDrive
        Else
          pGetFileInfo.FolderTop = wkDrive & wkPath.Substring(0, intWork)
        End If

        pGetFileInfo.retCode = eRetCode.ok

      Catch ex As Exception

      End Try

      'バージョン情報取得
      Dim fvi As System.Diagnostics.FileVersionInfo
      Try
        ' GetVersionInfo also works for files with no version resource; their fields come back
        ' empty, which pIn2String stores with "" as the fallback.
        fvi = System.Diagnostics.FileVersionInfo.GetVersionInfo(strFile)

        pGetFileInfo.FileVersion = pIn2String(fvi.FileVersion, False, "")
        pGetFileInfo.FileMajorPart = pIn2String(fvi.FileMajorPart, False, "")
        pGetFileInfo.FileMinorPart = pIn2String(fvi.FileMinorPart, False, "")
        pGetFileInfo.FilePrivatePart = pIn2String(fvi.FilePrivatePart, False, "")
        pGetFileInfo.FileBuildPart = pIn2String(fvi.FileBuildPart, False, "")

        ' FileVersionStr is built only when FileVersion is not empty, by joining the pIn2Number
        ' results of FileVersion, FileMajorPart and FileMinorPart with dots.
        If pGetFileInfo.FileVersion.Length = 0 Then
          pGetFileInfo.FileVersionStr = ""
        Else
          pGetFileInfo.FileVersionStr = pIn2Number(pGetFileInfo.FileVersion).ToString("0") & "." &
                              pIn2Number(pGetFileInfo.FileMajorPart).ToString("0") & "." &
                              pIn2Number(pGetFileInfo.FileMinorPart).ToString("0")
        End If

        pGetFileInfo.bolGetFileVerInfo = True

        pGetFileInfo.PrivateBuild = pIn2String(fvi.PrivateBuild, False, "")
        pGetFileInfo.SpecialBuild = pIn2String(fvi.SpecialBuild, False, "")
        pGetFileInfo.FileDescription = pIn2String(fvi.FileDescription, False, "")
        pGetFileInfo.LegalCopyright = pIn2String(fvi.LegalCopyright, False, "")
        pGetFileInfo.CompanyName = pIn2String(fvi.CompanyName, False, "")
        pGetFileInfo.Comments = pIn2String(fvi.Comments, False, "")
        pGetFileInfo.InternalName = pIn2String(fvi.InternalName, False, "")
        pGetFileInfo.Language = pIn2String(fvi.Language, False, "")
        pGetFileInfo.LegalTrademarks = pIn2String(fvi.LegalTrademarks, False, "")
        pGetFileInfo.OriginalFilename = pIn2String(fvi.OriginalFilename, False, "")

        pGetFileInfo.ProductName = pIn2String(fvi.ProductName, False, "")
        pGetFileInfo.ProductVersion = pIn2String(fvi.ProductVersion, False, "")
        pGetFileInfo.ProductMajorPart = pIn2String(fvi.ProductMajorPart, False, "")
        pGetFileInfo.ProductMinorPart = pIn2String(fvi.ProductMinorPart, False, "")
        pGetFileInfo.ProductPrivatePart = pIn2String(fvi.ProductPrivatePart, False, "")
        pGetFileInfo.ProductBuildPart = pIn2String(fvi.ProductBuildPart, False, "")

        If pGetFileInfo.ProductVersion.Length = 0 Then
          pGetFileInfo.ProductVersionStr = ""
        Else
          pGetFileInfo.ProductVersionStr = pIn2Number(pGetFileInfo.ProductVersion).ToString("0") & "." &
                                pIn2Number(pGetFileInfo.ProductMajorPart).ToString("0") & "." &
                                pIn2Number(pGetFileInfo.ProductMinorPart).ToString("0")
        End If

        pGetFileInfo.bolGetProductInfo = True

      Catch

      End Try

    End If

    ' The optional 20 ms pause after each file slows long listings down; the listing routines pass
    ' their bolWaitMode here.
    If bolWait Then
      Threading.Thread.Sleep(20)
    End If

  End Function

  ''' <summary>
  ''' strExtend is given without the dot, so "txt" searches "*.txt"; an empty strExtend searches
  ''' "*.", and any exception returns 0.
  ''' </summary>
  Public Function pGetPath2FileCount(strPath As String, strExtend As String, bolSubFolder As Boolean) As Long
    pGetPath2FileCount = 0
    Dim strFiles() As String = Nothing
    Try
      If bolSubFolder Then
        strFiles = System.IO.Directory.GetFiles(strPath, "*." & strExtend, System.IO.SearchOption.AllDirectories)
      Else
        strFiles = System.IO.Directory.GetFiles(strPath, "*." & strExtend, System.IO.SearchOption.TopDirectoryOnly)
      End If
      ' A failed search leaves 0.
      pGetPath2FileCount = strFiles.Length
    Catch ex As Exception

    End Try
  End Function


  ''' <summary>
  ''' Builds one "*.&lt;ext&gt;" pattern per comma-separated entry, runs each over strPath and
  ''' appends pGetFileInfo results to rInfFiles. Returns ok when at least one pattern found files; a
  ''' pattern that throws shows a message box and the loop goes on.
  ''' </summary>
  Public Function pGetPath2FileListNet(strPath As String,
                                       ByRef rInfFiles() As pinfFile,
                                       ByRef rTimeSecond As Double,
                                       Optional bolSubFolder As Boolean = False,
                                       Optional strExtend As String = "",
                                       Optional bolSaiki As Boolean = False,
                                       Optional bolWaitMode As Boolean = True,
                                       Optional lblMessage As Object = Nothing,
                                       Optional datWhere As Date = Nothing
                                       ) As eRetCode
    Dim rCode As eRetCode = eRetCode.failed
    Dim intF As Integer = 0
    Dim intF2 As Integer = 0
    Dim intF3 As Integer = 0
    Dim strExtends() As String = Nothing
    Dim strExtendTitles() As String = Nothing
    Dim strFiles() As String = Nothing
    ' No extension list means one "*.*" search; "txt,csv" gives "*.txt" and "*.csv", and a
    ' trailing comma is trimmed first.
    If strExtend = "" Then
      ReDim strExtends(0)
      strExtends(0) = "*.*"
    Else
      If Mid(strExtend, LenB(strExtend), 1) = "," Then
        strExtend = Mid(strExtend, 1, LenB(strExtend) - 1)
      End If
      strExtendTitles = Split(strExtend, ",")
      ReDim strExtends(UBound(strExtendTitles))
      For intF = 0 To UBound(strExtendTitles)
        strExtends(intF) = "*." & strExtendTitles(intF)
      Next
    End If

    ' An empty entry, as in "txt,,csv", becomes "*." and is skipped; a file matching two patterns
    ' is listed twice.
    For intF = 0 To UBound(strExtends)
      If strExtends(intF) = "*." Then
        Continue For
      End If
      Try
        If bolSubFolder Then
          strFiles = System.IO.Directory.GetFiles(strPath, strExtends(intF), System.IO.SearchOption.AllDirectories)
        Else
          strFiles = System.IO.Directory.GetFiles(strPath, strExtends(intF), System.IO.SearchOption.TopDirectoryOnly)
        End If
        If strFiles.Length = 0 Then
          Continue For
        End If

        ' intF3 is the next free slot: after 3 txt files it is 3, so 2 csv files resize the array
        ' to upper bound 4 and fill slots 3 and 4. The first resize starts at 0, so earlier
        ' contents of the caller's array are overwritten.
        ReDim Preserve rInfFiles(intF3 + UBound(strFiles))
        For intF2 = 0 To UBound(strFiles)
          rInfFiles(intF3 + intF2) = pGetFileInfo(strFiles(intF2))
        Next
        intF3 = intF3 + (UBound(strFiles) + 1)
        rCode = eRetCode.ok
      Catch ex As Exception
        Dim sterr As String = ""
        sterr = "pGetPath2FileListNet.でエラーがありました."
        sterr = sterr & vbCrLf & " " & ex.Message
        sterr = sterr & vbCrLf & "のエラーがありました."
        MessageBox.Show(sterr, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End Try
    Next

    Return (rCode)
  End Function
  ''' <summary>
  ''' Same pattern handling and error reporting as pGetPath2FileListNet, but returns only the full
  ''' path strings, which is much cheaper than calling pGetFileInfo for each one.
  ''' </summary>
  Public Function pGetPath2FileFullNameListNet(strPath As String,
                                       ByRef rfileFull() As String,
                                       ByRef rTimeSecond As Double,
                                       Optional bolSubFolder As Boolean = False,
                                       Optional strExtend As String = "",
                                       Optional bolSaiki As Boolean = False,
                                       Optional bolWaitMode As Boolean = True,
                                       Optional lblMessage As Object = Nothing,
                                       Optional datWhere As Date = Nothing
                                       ) As eRetCode
    Dim rCode As eRetCode = eRetCode.failed
    Dim intF As Integer = 0
    Dim intF2 As Integer = 0
    Dim intF3 As Integer = 0
    Dim strExtends() As String = Nothing
    Dim strExtendTitles() As String = Nothing
    Dim strFiles() As String = Nothing
    If strExtend = "" Then
      ReDim strExtends(0)
      strExtends(0) = "*.*"
    Else
      If Mid(strExtend, LenB(strExtend), 1) = "," Then
        strExtend = Mid(strExtend, 1, LenB(strExtend) - 1)
      End If
      strExtendTitles = Split(strExtend, ",")
      ReDim strExtends(UBound(strExtendTitles))
      For intF = 0 To UBound(strExtendTitles)
        strExtends(intF) = "*." & strExtendTitles(intF)
      Next
    End If

    For intF = 0 To UBound(strExtends)
      If strExtends(intF) = "*." Then
        Continue For
      End If
      Try
        If bolSubFolder Then
          strFiles = System.IO.Directory.GetFiles(strPath, strExtends(intF), System.IO.SearchOption.AllDirectories)
        Else
          strFiles = System.IO.Directory.GetFiles(strPath, strExtends(intF), System.IO.SearchOption.TopDirectoryOnly)
        End If
        If strFiles.Length = 0 Then
          Continue For
        End If
        ' Array.Copy puts the new block at offset intF3; e.g. 3 earlier paths plus 2 new ones give
        ' upper bound 4 with the new paths in slots 3 and 4.
        ReDim Preserve rfileFull(intF3 + UBound(strFiles))
        Array.Copy(strFiles, 0, rfileFull, intF3, strFiles.Length)
        intF3 = intF3 + strFiles.Length
        rCode = eRetCode.ok
      Catch ex As Exception
        Dim sterr As String = ""
        sterr = "pGetPath2FileFullNameListNet.でエラーがありました."
        sterr = sterr & vbCrLf & " " & ex.Message
        sterr = sterr & vbCrLf & "のエラーがありました."
        MessageBox.Show(sterr, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End Try
    Next

    Return (rCode)
  End Function

  ''' <summary>
  ''' Appends matching paths to the caller's list in two phases: files directly in strPath, then,
  ''' when bolSubFolder is set, each first-level subfolder searched in full. The list must exist
  ''' beforehand, because the results are added to it.
  ''' </summary>
  Public Function pGetPath2FileFullNameListNetEnumerateFiles(strPath As String,
                                       ByRef rfileFull As List(Of String),
                                       ByRef rTimeSecond As Double,
                                       Optional bolSubFolder As Boolean = False,
                                       Optional strExtend As String = "",
                                       Optional bolSaiki As Boolean = False,
                                       Optional bolWaitMode As Boolean = True,
                                       Optional lblMessage As Object = Nothing,
                                       Optional datWhere As Date = Nothing
                                       ) As eRetCode
    Dim rCode As eRetCode = eRetCode.failed
    Dim intF As Integer = 0
    Dim intF2 As Integer = 0
    Dim longF3 As Long = 0
    Dim intF4 As Integer = 0
    Dim strExtends() As String = Nothing
    Dim strExtendTitles() As String = Nothing
    Dim enumFileTopFolder As IEnumerable(Of String) = Nothing
    Dim strFiles() As String = Nothing
    Dim infF As pinfFile = New pinfFile
    Dim dblF As Double = 0
    Dim timeSerching As Double = 0

    Dim bolMessage As Boolean = False
    Dim bolVisible As Boolean = False
    Dim strVisible As String = ""
    Dim sterr As String = ""

    ' The entries are used exactly as passed, so the caller must supply patterns such as "*.txt";
    ' no list means "*", which matches every file.
    If strExtend = "" Then
      ReDim strExtends(0)
      strExtends(0) = "*"
    Else
      If Mid(strExtend, LenB(strExtend), 1) = "," Then
        strExtend = Mid(strExtend, 1, LenB(strExtend) - 1)
      End If
      strExtendTitles = Split(strExtend, ",")
      ReDim strExtends(UBound(strExtendTitles))
      For intF = 0 To UBound(strExtendTitles)
        strExtends(intF) = strExtendTitles(intF)
      Next
    End If
    ' lblMessage is late-bound, so any object with visible and text members works; its original
    ' state is saved here and restored before every return.
    If IsNothing(lblMessage) Then
    Else
      bolMessage = True
      bolVisible = lblMessage.visible
      lblMessage.visible = True
      strVisible = lblMessage.text
      Application.DoEvents()
    End If

    'トップディレクトリ検索
    Try
      ' Both branches search only the top folder here; subfolders are handled by the second phase
      ' below, so no file is counted twice.
      For intF = 0 To strExtends.Length - 1
        If bolSubFolder = False Then
          strFiles = System.IO.Directory.GetFiles(strPath, strExtends(intF), System.IO.SearchOption.TopDirectoryOnly)
        Else
          strFiles = System.IO.Directory.GetFiles(strPath, strExtends(intF), System.IO.SearchOption.TopDirectoryOnly)
        End If
        If strFiles.Length = 0 Then
          Continue For
        End If
        For intF2 = 0 To strFiles.Length - 1
          rfileFull.Add(strFiles(intF2))
        Next
      Next

      rCode = eRetCode.ok

    Catch ex As Exception
      sterr = "pGetPath2FileFullNameListNetEnumerateFiles.TopFolder.でエラーがありました."
      sterr = sterr & vbCrLf & " " & ex.Message
      sterr = sterr & vbCrLf & "のエラーがありました."
      MessageBox.Show(sterr, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Try

    If bolSubFolder = False Then
      If bolMessage Then lblMessage.visible = bolVisible : lblMessage.text = strVisible
      Return (rCode)
    End If

    'サブフォルダ検索
    Try
      For intF = 0 To strExtends.Length - 1
        ' Each first-level folder is searched with AllDirectories in its own Try, so one folder
        ' that cannot be read is skipped without stopping the others.
        enumFileTopFolder = System.IO.Directory.EnumerateDirectories(strPath, "*", System.IO.SearchOption.TopDirectoryOnly)

        For Each folderTop As String In enumFileTopFolder
          Try
            If bolMessage Then
              lblMessage.text = "[..\" & pGetFilePathName2FileNameNet(folderTop) & "]処理中..."
              lblMessage.visible = True
              Application.DoEvents()
            End If

            ' The label shows the folder name before the search and the match count, formatted
            ' like "1,234", afterwards; DoEvents lets the form repaint during the long call.
            strFiles = System.IO.Directory.GetFiles(folderTop, strExtends(intF), System.IO.SearchOption.AllDirectories)
            If strFiles.Length = 0 Then
              Continue For
            End If
            If bolMessage Then
              lblMessage.text = "[..\" & pGetFilePathName2FileNameNet(folderTop) & "]-(" & strFiles.Length.ToString("#,##0") & ")"
              lblMessage.visible = True
              Application.DoEvents()
            End If

            For longF3 = 0 To strFiles.Length - 1
              rfileFull.Add(strFiles(longF3))

            Next

          Catch ex As Exception

          End Try

        Next folderTop

      Next

      rCode = eRetCode.ok

    Catch ex As Exception
      sterr = "pGetPath2FileFullNameListNetEnumerateFiles.SubFolder.でエラーがありました."
      sterr = sterr & vbCrLf & " " & ex.Message
      sterr = sterr & vbCrLf & "のエラーがありました."
      MessageBox.Show(sterr, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Try

    If bolMessage Then
      lblMessage.visible = bolVisible
      lblMessage.text = strVisible
      Application.DoEvents()
    End If
    Return (rCode)
  End Function
  ''' <summary>
  ''' Recursive listing: collects files of strPath into the local infFiles, recurses into subfolders
  ''' with bolSaiki=True using infFiles as their output, then copies infFiles into rInfFiles.
  ''' Entries in strExtend are compared against pinfFile.Extend, so they are given without dots,
  ''' e.g. "txt,csv".
  ''' </summary>
  Public Function pGetPath2FileList(strPath As String,
                                    ByRef rInfFiles() As pinfFile,
                                    ByRef rTimeSecond As Double,
                                    Optional bolSubFolder As Boolean = False,
                                    Optional strExtend As String = "",
                                    Optional bolSaiki As Boolean = False,
                                    Optional bolWaitMode As Boolean = True,
                                    Optional lblMessage As Object = Nothing,
                                    Optional datWhere As Date = Nothing
                                    ) As eRetCode

    Dim strPathFile As String = ""

    Dim intCntF As Integer = 0
    Dim intCntFA As Integer = 0
    Dim infFiles() As pinfFile
    Dim infFile As pinfFile = New pinfFile
    Dim lngUBoundA As Integer = -1
    Dim lngUBound As Integer = 0

    Dim strExtends() As String
    Dim bolExtend As Boolean = False
    Dim bolFinePut As Boolean = False
    Dim dtIn As Date = Nothing
    Dim dtOut As Date = Nothing

    Dim dblSecond As Double = 0

    Dim bolDatWhere As Boolean = False
    Dim datNow As Date = Now
    Dim datNowDate As Date = CDate("00:00:00")
    Dim bolMesssage As Boolean = False

    ' A stop request ends the recursive calls here; the top-level call clears it below.
    If bolSaiki AndAlso pStopFileSerch Then
      Return eRetCode.failed
    End If

    If IsNothing(lblMessage) Then
    Else
      bolMesssage = True
      lblMessage.Text = "Serch : " & strPath
      lblMessage.refresh()
      Application.DoEvents()
    End If
    ' A Date is never Nothing, so IsNothing is always False here; the date filter is turned off
    ' when datWhere is the default Date value, which equals CDate("00:00:00").
    If IsNothing(datWhere) Then
    Else
      bolDatWhere = True
      datNow = datWhere.Date
      If datNowDate = datNow Then bolDatWhere = False
    End If
    ReDim infFiles(0)

    ReDim strExtends(0)

    rTimeSecond = 0


    ' strExtend is lower-cased so it matches the lower-case Extend that pGetFileInfo stores.
    If strExtend = "" Then
    Else
      strExtend = LCase(strExtend)
      bolExtend = True
      strExtends = Split(strExtend, ",")
    End If

    lngUBoundA = -1

    ' Only the top-level call resets the output array, starts the timer and clears the stop flag;
    ' recursive calls append to what their caller passed.
    If bolSaiki = False Then
      ReDim rInfFiles(0)
      dtIn = Now
      pStopFileSerch = False
      Application.DoEvents()
    End If


    Try
      'ファイル

      Dim files() As String = System.IO.Directory.GetFiles(strPath)
      For intCntF = 0 To UBound(files)
        strPathFile = files(intCntF)
        infFile = pGetFileInfo(strPathFile, bolWaitMode)

        If infFile.retCode = eRetCode.failed Then
        Else

          bolFinePut = False

          If bolExtend = False Then
            bolFinePut = True
          Else
            ' An exact match on one entry is enough, so "txt" keeps "a.txt" but not "a.text".
            For intCntFA = 0 To UBound(strExtends)
              If infFile.Extend = strExtends(intCntFA) Then
                bolFinePut = True
                Exit For
              End If
            Next
          End If

          ' With the filter on, only files whose last write date is on or before datWhere's date
          ' are kept.
          If bolFinePut And bolDatWhere Then
            If infFile.DateWrite.Date > datNow.Date Then
              bolFinePut = False
            End If
          End If


          If bolFinePut Then
            lngUBoundA += 1
            ReDim Preserve infFiles(lngUBoundA)
            infFiles(lngUBoundA) = infFile

            ' The label is updated for stored files 0, 10, 20 and so on, to limit UI work on large
            ' folders.
            If lngUBoundA Mod 10 = 0 Then
              If bolMesssage Then
                lblMessage.Text = "Files : " & strPathFile
              End If

            End If
          End If


        End If

        ' The stop flag is checked after every file, so a stop request ends the loop after at most
        ' one more pGetFileInfo call.
        If pStopFileSerch Then
          Exit For

        End If
      Next intCntF
    Catch ex As Exception

    End Try

    'フォルダ
    If bolSubFolder Then
      Try

        For Each dirIn As String In System.IO.Directory.GetDirectories(strPath)
          Dim attr As System.IO.FileAttributes = System.IO.File.GetAttributes(dirIn)
          If (attr And System.IO.FileAttributes.Directory) = System.IO.FileAttributes.Directory Then
            'サブ・フォルダーのとき、サブ・フォルダーを再帰的に開く 
            mRetVal = pGetPath2FileList(dirIn, infFiles, dblSecond, bolSubFolder, strExtend, True, bolWaitMode, lblMessage, datWhere)
            ' The recursive call has appended its matches to infFiles, so lngUBoundA jumps to the
            ' new upper bound, e.g. from 1 to 4 when a subfolder adds 3 files.
            If mRetVal = eRetCode.ok Then
              lngUBoundA = UBound(infFiles)
            End If

          Else
            Dim files2() As String = System.IO.Directory.GetFiles(dirIn)
            For intCntF = 0 To UBound(files2)
              strPathFile = files2(intCntF)
              infFile = pGetFileInfo(strPathFile, bolWaitMode)

              If infFile.retCode = eRetCode.ok Then

                bolFinePut = False

                If bolExtend = False Then
                  bolFinePut = True
                Else
                  For intCntFA = 0 To UBound(strExtends)
                    If infFile.Extend = strExtends(intCntFA) Then
                      bolFinePut = True
                      Exit For
                    End If
                  Next
                End If


                If (bolFinePut And bolDatWhere) Then
                  If infFile.DateWrite.Date > datNow Then
                    bolFinePut = False
                  End If
                End If

                If bolFinePut Then
                  lngUBoundA += 1
                  ReDim Preserve infFiles(lngUBoundA)
                  infFiles(lngUBoundA) = infFile
                End If

              End If

              If pStopFileSerch Then
                Exit For

              End If
            Next intCntF
          End If


          If pStopFileSerch Then
            Exit For
          End If
        Next

      Catch ex As Exception

      End Try

    End If

    ' Merges the local results into rInfFiles: a top-level call writes from slot 0; a recursive
    ' call appends after the caller's entries, or writes from 0 when slot 0 is still the empty
    ' placeholder made by ReDim infFiles(0).
    If lngUBoundA >= 0 Then

      If bolSaiki = False Then
        lngUBound = -1

      Else
        Try
          ' An empty Name marks the placeholder, since pGetFileInfo sets Name for every stored
          ' file.
          If rInfFiles(0).Name = "" Then
            lngUBound = -1
          Else
            lngUBound = UBound(rInfFiles)
          End If

        Catch ex As Exception

        End Try

      End If

      For intCntF = 0 To lngUBoundA
        lngUBound += 1
        ReDim Preserve rInfFiles(lngUBound)
        rInfFiles(lngUBound) = infFiles(intCntF)

      Next intCntF

    End If

    ' rTimeSecond is whole seconds from DateDiff, e.g. 0 for a scan under one second, and only the
    ' top-level call sets it.
    If bolSaiki = False Then
      dtOut = Now
      rTimeSecond = DateDiff(DateInterval.Second, dtIn, dtOut)
    End If
    If bolSaiki = True Then
      If lngUBoundA >= 0 Then
        Return eRetCode.ok
      Else
        Return eRetCode.failed
      End If
    Else
      ' A stopped top-level search returns failed even though rInfFiles already holds the files
      ' found before the stop.
      If pStopFileSerch Then
        Return eRetCode.failed
      End If
      If lngUBoundA >= 0 Then
        Return eRetCode.ok
      Else
        Return eRetCode.failed
      End If
    End If

  End Function

  ''' <summary>
  ''' Same recursive structure, merge rules, date filter and stop handling as pGetPath2FileList, but
  ''' files are chosen by the wildcard strMatchFile given to Directory.GetFiles, e.g. "report*.csv",
  ''' instead of an extension list.
  ''' </summary>
  Public Function pGetPath2MatchFileList(strPath As String,
                                    ByRef rInfFiles() As pinfFile,
                                    ByRef rTimeSecond As Double,
                                    Optional bolSubFolder As Boolean = False,
                                    Optional strMatchFile As String = "",
                                    Optional bolSaiki As Boolean = False,
                                    Optional bolWaitMode As Boolean = True,
                                    Optional lblMessage As Object = Nothing,
                                    Optional datWhere As Date = Nothing
                                    ) As eRetCode

    Dim strPathFile As String = ""

    Dim intCntF As Integer = 0
    Dim intCntFA As Integer = 0
    Dim infFiles() As pinfFile
    Dim infFile As pinfFile = New pinfFile
    Dim lngUBoundA As Integer = -1
    Dim lngUBound As Integer = 0

    Dim bolFinePut As Boolean = False
    Dim dtIn As Date = Nothing
    Dim dtOut As Date = Nothing

    Dim dblSecond As Double = 0

    Dim bolDatWhere As Boolean = False
    Dim datNow As Date = Now
    Dim datNowDate As Date = CDate("00:00:00")

    If bolSaiki AndAlso pStopFileSerch Then
      Return eRetCode.failed
    End If

    If IsNothing(lblMessage) Then
    Else
      lblMessage.Text = "Serch : " & strPath
      lblMessage.refresh()
      Application.DoEvents()
    End If
    If IsNothing(datWhere) Then
    Else
      bolDatWhere = True
      datNow = datWhere.Date
      If datNowDate = datNow Then bolDatWhere = False
    End If


    ReDim infFiles(0)
    rTimeSecond = 0

    lngUBoundA = -1

    If bolSaiki = False Then
      ReDim rInfFiles(0)
      dtIn = Now
      pStopFileSerch = False
      Application.DoEvents()
    End If


    ' Any pGetFileInfo result with retCode ok is kept, so the pattern alone decides the match
    ' before the date filter.
    Try
      'ファイル

      Dim files() As String = System.IO.Directory.GetFiles(strPath, strMatchFile)
      For intCntF = 0 To UBound(files)
        strPathFile = files(intCntF)
        infFile = pGetFileInfo(strPathFile, bolWaitMode)

        bolFinePut = False
        If infFile.retCode = eRetCode.ok Then
          bolFinePut = True
        End If

        If bolFinePut And bolDatWhere Then
          If infFile.DateWrite.Date > datNow.Date Then
            bolFinePut = False
          End If
        End If

        If bolFinePut Then
          lngUBoundA += 1
          ReDim Preserve infFiles(lngUBoundA)
          infFiles(lngUBoundA) = infFile
        End If

        If pStopFileSerch Then
          Exit For

        End If
      Next intCntF
    Catch ex As Exception

    End Try

    'フォルダ
    If bolSubFolder Then
      Try

        For Each dirIn As String In System.IO.Directory.GetDirectories(strPath)
          Dim attr As System.IO.FileAttributes = System.IO.File.GetAttributes(dirIn)
          If (attr And System.IO.FileAttributes.Directory) = System.IO.FileAttributes.Directory Then
            'サブ・フォルダーのとき、サブ・フォルダーを再帰的に開く 
            mRetVal = pGetPath2MatchFileList(dirIn, infFiles, dblSecond, bolSubFolder, strMatchFile, True, bolWaitMode, lblMessage, datWhere)
            If mRetVal = eRetCode.ok Then
              lngUBoundA = UBound(infFiles)
            End If

          Else
            Dim files2() As String = System.IO.Directory.GetFiles(dirIn, strMatchFile)
            For intCntF = 0 To UBound(files2)
              strPathFile = files2(intCntF)
              infFile = pGetFileInfo(strPathFile, bolWaitMode)

              If infFile.retCode = eRetCode.ok Then
                bolFinePut = True

                If bolFinePut And bolDatWhere Then
                  If infFile.DateWrite.Date > datNow Then
                    bolFinePut = False
                  End If
                End If

                If bolFinePut Then
                  lngUBoundA += 1
                  ReDim Preserve infFiles(lngUBoundA)
                  infFiles(lngUBoundA) = infFile
                End If
              End If

              If pStopFileSerch Then
                Exit For

              End If
            Next intCntF
          End If


          If pStopFileSerch Then
            Exit For

          End If

        Next


      Catch ex As Exception

      End Try

    End If



    If lngUBoundA >= 0 Then

      If bolSaiki = False Then
        lngUBound = -1

      Else
        Try
          If rInfFiles(0).Name = "" Then
            lngUBound = -1
          Else
            lngUBound = UBound(rInfFiles)
          End If

        Catch ex As Exception

        End Try

      End If

      For intCntF = 0 To lngUBoundA
        lngUBound += 1
        ReDim Preserve rInfFiles(lngUBound)
        rInfFiles(lngUBound) = infFiles(intCntF)

      Next intCntF

    End If

    If bolSaiki = False Then
      dtOut = Now
      rTimeSecond = DateDiff(DateInterval.Second, dtIn, dtOut)
    End If
    If bolSaiki = True Then
      If lngUBoundA >= 0 Then
        Return eRetCode.ok
      Else
        Return eRetCode.failed
      End If
    Else
      If pStopFileSerch Then
        Return eRetCode.failed
      End If
      If lngUBoundA >= 0 Then
        Return eRetCode.ok
      Else
        Return eRetCode.failed
      End If
    End If

  End Function


  ''' <summary>
  ''' Lists folders below strPathRoot into rPath depth-first: with A (containing A1) and B below the
  ''' root, the result is A, A\A1, B. bolMoto=True appends to the existing array instead of
  ''' resetting it.
  ''' </summary>
  Public Function pGetPath2PathList(strPathRoot As String,
                        ByRef rPath() As String,
                        bolMoto As Boolean,
                        Optional bolGetSubPath As Boolean = False
                        ) As eRetCode

    pGetPath2PathList = eRetCode.ok

    Dim lngUBound As Integer = -1
    Dim lngCntF As Integer = 0

    ' Recursive calls pass bolMoto=True, so they continue after the last entry of the shared
    ' array.
    If bolMoto Then
      lngUBound = UBound(rPath)
    Else
      ReDim rPath(0)
      lngUBound = -1
    End If

    Try
      For Each strSubPath As String In System.IO.Directory.GetDirectories(strPathRoot)
        lngUBound += 1

        ReDim Preserve rPath(lngUBound)
        rPath(lngUBound) = strSubPath

        If bolGetSubPath Then
          ' After the recursion lngUBound is read back from the array, because the call may have
          ' added many entries.
          pGetPath2PathList(strSubPath, rPath, True, True)
          lngUBound = UBound(rPath)
        End If
      Next
    Catch ex As Exception

    End Try


    ' Only a top-level call that found no folders returns failed; an access error part-way leaves
    ' the entries collected so far.
    If bolMoto = False Then
      If lngUBound = -1 Then
        pGetPath2PathList = eRetCode.failed
      End If
    End If

    Return pGetPath2PathList

  End Function

  ''' <summary>
  ''' Builds "&lt;exe name without extension&gt;.ini" in pPath2GalratecAppSettingDataRoute and
  ''' creates that folder if needed.
  ''' </summary>
  Public Function pGetIniFileNameFull() As String

    Dim strPath As String = pPath2GalratecAppSettingDataRoute
    Dim strFile As String = pGetApp2RouteExecuteName() & ".ini"

    pCreatePath(strPath)
    Return pAdd_PathFile(strPath, strFile)

  End Function

  ''' <summary>
  ''' Reads one key from the cached INI file; a missing key returns "", since the default is empty.
  ''' </summary>
  Public Function pAPIGetIni(strSectionName As String, strKeyName As String) As String

    ' 255 spaces give the API a writable buffer of that length; longer values are cut to fit.
    Dim strBuffer As String = Space(255)
    Dim strDefault As String = ""
    Dim intWork As Integer = 0

    If miniFileName = "" Then miniFileName = pGetIniFileNameFull()

    intWork = GetPrivateProfileString(strSectionName, strKeyName, strDefault, strBuffer, Len(strBuffer), miniFileName)

    ' The API ends the value with a null character, so the text before the first vbNullChar is the
    ' value, e.g. "abc" from "abc" followed by a null and padding.
    If strBuffer <> "" Then
      strBuffer = Left(strBuffer, InStr(strBuffer, vbNullChar) - 1)
    End If

    Return strBuffer

  End Function

  ''' <summary>
  ''' WritePrivateProfileString creates the file, section or key as needed; a zero return is mapped
  ''' to failed.
  ''' </summary>
  Public Function pAPISaveIni(strSectionName As String, strKeyName As String, strData As String) As eRetCode

    Dim intWork As Integer = 0


    If miniFileName = "" Then miniFileName = pGetIniFileNameFull()

    intWork = WritePrivateProfileString(strSectionName, strKeyName, strData, miniFileName)
    If intWork = 0 Then Return eRetCode.failed

    Return eRetCode.ok

  End Function

  ''' <summary>
  ''' Never overwrites: an existing destination returns failed at once, and any copy exception also
  ''' returns failed.
  ''' </summary>
  Public Function pFileCopy(strfileFrom As String, strFileTo As String) As eRetCode

    Try
      pRetVal = pChk_File(strFileTo)
      If pRetVal = eRetCode.ok Then
        'コピーする先にファイルが存在する場合
        Return eRetCode.failed
      Else
        System.IO.File.Copy(strfileFrom, strFileTo)
        Return eRetCode.ok
      End If

    Catch

      Return eRetCode.failed

    End Try

  End Function

  ''' <summary>
  ''' Deletes an existing destination first and ignores the delete result; if the delete failed,
  ''' File.Copy without overwrite throws and the function returns failed.
  ''' </summary>
  Public Function pFileDeleteCopy(strfileFrom As String, strFileTo As String) As eRetCode

    pRetVal = pChk_File(strFileTo)
    If pRetVal = eRetCode.ok Then
      'コピーする先にファイルが存在する場合;削除
      pRetVal = pFileDelete(strFileTo)
    End If


    Try

      System.IO.File.Copy(strfileFrom, strFileTo)
      Return eRetCode.ok

    Catch

      Return eRetCode.failed

    End Try

  End Function

  ''' <summary>
  ''' A missing file returns failed without touching rErrMsg; otherwise the result and any error
  ''' text come from pFileDelete.
  ''' </summary>
  Public Function pFileChkDelete(strFile As String,
                   Optional ByRef rErrMsg As String = "") As eRetCode

    pFileChkDelete = eRetCode.failed

    pFileChkDelete = pChk_File(strFile)

    If pFileChkDelete = eRetCode.failed Then
      Exit Function
    End If

    pFileChkDelete = pFileDelete(strFile, rErrMsg)

  End Function

  ''' <summary>
  ''' rErrMsg receives the exception text so callers can show why the delete failed.
  ''' </summary>
  Public Function pFileDelete(strfile As String,
                   Optional ByRef rErrMsg As String = "") As eRetCode

    Try
      System.IO.File.Delete(strfile)
      Return eRetCode.ok

    Catch ex As Exception
      rErrMsg = ex.Message
      Return eRetCode.failed

    End Try

  End Function

  ''' <summary>
  ''' Moves the file to the Recycle Bin; AllDialogs shows the shell confirmation and progress
  ''' dialogs, and a cancelled dialog throws, which returns failed.
  ''' </summary>
  Public Function pFileDeleteDustBox(strfile As String) As eRetCode

    Try
      My.Computer.FileSystem.DeleteFile(strfile, FileIO.UIOption.AllDialogs, FileIO.RecycleOption.SendToRecycleBin)

      Return eRetCode.ok

    Catch

      Return eRetCode.failed

    End Try

  End Function

  ''' <summary>
  ''' Deletes only the files directly in strPath; a file that fails turns the result to failed but
  ''' the loop continues with the rest.
  ''' </summary>
  Public Function pFolderFileDelete(strPath As String) As eRetCode
    pFolderFileDelete = eRetCode.ok
    ' GetFiles is outside the Try, so a missing or unreadable folder throws to the caller.
    Dim files As String() = System.IO.Directory.GetFiles(strPath)
    For Each fileOne As String In files

      Try
        'ファイルの削除 
        System.IO.File.Delete(fileOne)
      Catch ex As Exception
        pFolderFileDelete = eRetCode.failed
      End Try

    Next fileOne
  End Function

  ''' <summary>
  ''' Refuses an existing destination the same way pFileCopy does; File.Move also fails when the
  ''' source is missing.
  ''' </summary>
  Public Function pFileMove(strfileFrom As String, strFileTo As String) As eRetCode

    Try
      pRetVal = pChk_File(strFileTo)
      If pRetVal = eRetCode.ok Then
        '移動先にファイルが存在する場合
        Return eRetCode.failed
      Else
        System.IO.File.Move(strfileFrom, strFileTo)
        Return eRetCode.ok
      End If

    Catch

      Return eRetCode.failed

    End Try

  End Function

  ''' <summary>
  ''' The VB Rename statement renames a file or folder; any error returns failed.
  ''' </summary>
  Public Function pFileRename(strfileFrom As String, strFileTo As String) As eRetCode

    pFileRename = eRetCode.failed
    Try
      Rename(strfileFrom, strFileTo)
      pFileRename = eRetCode.ok
    Catch

    End Try

  End Function

  ''' <summary>
  ''' The True argument deletes the folder together with all its contents.
  ''' </summary>
  Public Function pFolderDelete(strFolder As String) As eRetCode

    Try
      Directory.Delete(strFolder, True)
      Return eRetCode.ok

    Catch

      Return eRetCode.failed

    End Try

  End Function


  ''' <summary>
  ''' Copies the three time stamps from a pinfFile, such as one from pGetFileInfo, onto strFileFull;
  ''' a time still at the default Date value is skipped, so callers can set only some of them.
  ''' </summary>
  Public Function pSetFile2FileDateTimeInfo(strFileFull As String, pinfF As pinfFile) As eRetCode

    Dim datBase As Date = Nothing
    Try

      If pinfF.DateCreate = datBase Then
      Else
        File.SetCreationTime(strFileFull, pinfF.DateCreate)
      End If

      If pinfF.DateWrite = datBase Then
      Else
        File.SetLastWriteTime(strFileFull, pinfF.DateWrite)
      End If

      If pinfF.DateAccess = datBase Then
      Else
        File.SetLastAccessTime(strFileFull, pinfF.DateAccess)
      End If

      pSetFile2FileDateTimeInfo = eRetCode.ok

    Catch ex As Exception
      pSetFile2FileDateTimeInfo = eRetCode.failed

    End Try

  End Function

#Region "drive関連"
  ''' <summary>
  ''' Returns the root names of fixed drives, e.g. "C:\" and "D:\"; slot 0 starts as "C" and is
  ''' overwritten by the first fixed drive, so the plain "C" remains only when none is found.
  ''' </summary>
  Public Function pGetHDDDriveList() As String()

    Dim Info_Drive As System.IO.DriveInfo() = System.IO.DriveInfo.GetDrives()
    Dim strDriveName As String = ""
    Dim lngDriveTotalSize As Long = 0
    Dim strDriveList() As String = Nothing
    Dim intUboundCnt As Integer = -1

    '一覧　ドライブ情報を取得.
    ReDim strDriveList(0)
    strDriveList(0) = "C"
    Try

      For Each item As System.IO.DriveInfo In Info_Drive
        strDriveName = Mid(item.Name, 1, 1)
        pRetVal = pDriveExists(strDriveName)

        If pRetVal = eRetCode.failed Then
          Continue For
        End If

        Select Case item.DriveType

          Case System.IO.DriveType.CDRom

          Case System.IO.DriveType.Fixed
            Try

              ' TotalSize throws for a drive that is not ready, and the Catch then skips it, so
              ' only drives that answer are listed.
              lngDriveTotalSize = item.TotalSize '総容量
              intUboundCnt = intUboundCnt + 1
              ReDim Preserve strDriveList(intUboundCnt)
              strDriveList(intUboundCnt) = item.Name

            Catch ex As Exception

            End Try

          Case System.IO.DriveType.Network

          Case System.IO.DriveType.NoRootDirectory

          Case System.IO.DriveType.Ram

          Case System.IO.DriveType.Removable

          Case System.IO.DriveType.Unknown

        End Select

      Next
    Catch ex As Exception

    End Try

    Return strDriveList

  End Function


  ''' <summary>
  ''' Compares only the first letter, ignoring case, against the logical drive list, so "d" and
  ''' "D:\" both match drive D; an empty string gives failed.
  ''' </summary>
  Public Function pDriveExists(strDrive As String) As eRetCode

    Dim rootDirs() As String = System.IO.Directory.GetLogicalDrives()

    Dim intCnt As Integer = 0
    pDriveExists = eRetCode.failed

    strDrive = UCase(strDrive)
    For intCnt = 0 To UBound(rootDirs)
      If strDrive = UCase(Mid(rootDirs(intCnt), 1, 1)) Then
        pDriveExists = eRetCode.ok
        Exit For
      End If
    Next intCnt

  End Function
#End Region

  ''' <summary>
  ''' Sets creation, last-write and last-access times to the same value; any failure returns failed.
  ''' </summary>
  Public Function pSetFileDateTime(strFileFull As String, datDate As Date) As eRetCode

    Try

      File.SetCreationTime(strFileFull, datDate)
      File.SetLastWriteTime(strFileFull, datDate)
      File.SetLastAccessTime(strFileFull, datDate)
      Return eRetCode.ok

    Catch ex As Exception
      Return eRetCode.failed

    End Try

  End Function

  ''' <summary>
  ''' Writes strText plus a line break in Shift-JIS, creating the folder first; without bolAppend an
  ''' existing file is deleted, and a delete that leaves the file in place returns failed.
  ''' </summary>
  Public Function pSaveFileText(strFileFull As String, strText As String, bolAppend As Boolean) As eRetCode

    Dim strExplain As String = ""
    Dim strMsg As String = ""
    Dim i As Integer = 0
    Dim dblSecond As Double = 0
    Dim strPath As String = ""

    strPath = pGetFilePathName2PathName(strFileFull)
    pCreatePath(strPath)

    If bolAppend = False Then
      If File.Exists(strFileFull) Then
        File.Delete(strFileFull)
        If File.Exists(strFileFull) Then
          Return eRetCode.failed

        End If
      End If
    End If

    ' The writer is created outside the Try, so errors opening the file reach the caller instead
    ' of the message box below.
    Dim sw As StreamWriter = New StreamWriter(strFileFull, bolAppend, System.Text.Encoding.GetEncoding("Shift-JIS"))

    Try
      sw.WriteLine(strText)
      sw.Close()

    Catch ex As MissingMethodException
      strExplain = ex.Message

    Catch ex As Exception
      strExplain = ex.Message

    End Try

    If strExplain <> "" Then
      strExplain = "保存に失敗しました." & vbCrLf & strExplain
      MsgBox(strExplain, vbCritical, "確認")
      Return eRetCode.failed

    End If

    Return eRetCode.ok

  End Function

  ''' <summary>
  ''' Uses Assembly.Location with the hand-written pGetFilePathName2PathName, whereas pAppPath works
  ''' from CodeBase; an exception returns "".
  ''' </summary>
  Public Function pGetExePath() As String
    Dim strAppPath As String = ""
    Try
      strAppPath = pGetFilePathName2PathName(Reflection.Assembly.GetExecutingAssembly().Location)
    Catch ex As Exception
    End Try
    pGetExePath = strAppPath
  End Function


End Module
