' Shared Windows Forms helpers. They fill and copy ListBox, CheckedListBox and ComboBox items with
' optional duplicate checks, read screen and form sizes, and save or restore a form's size and
' position in a per-form key:value text file. They also keep list contents in a text file, add or
' remove the app in the current user's Run registry key, and start processes elevated. pMsgBoxXy
' places a message box near the mouse cursor through a one-shot CBT hook: it writes the target
' position to mlngX and mlngY, installs the hook, and MsgBoxXyCBTHookProc reads those fields when
' the box activates, then unhooks. Call pGetSaveFormSetting with eGet when the form loads and with
' eSave when it closes, pair pControlRedrawOff with pControlRedrawOn, and position the message
' label before the stop button.
Imports System.IO
Imports jalnoNex.basFile
Module basCommForm
    ''' <summary>
    ''' Separator between key and value on each line of the form settings file. The key matched on
    ''' load includes this character, as in "FORM_TOP:".
    ''' </summary>
    Const mKEY_KUGI As String = ":"
    ''' <summary>
    ''' Target pixel position of the next message box. pMsgBoxXy sets it just before installing the
    ''' hook, and MsgBoxXyCBTHookProc reads it, so it must be set before the hook fires.
    ''' </summary>
    Private mlngX As Long = 0
    Private mlngY As Long = 0
    ''' <summary>
    ''' Handle returned by SetWindowsHookEx in pMsgBoxXy. The hook procedure passes it to
    ''' UnhookWindowsHookEx, so a new pMsgBoxXy call overwrites it.
    ''' </summary>
    Private mlngHandleToHookProc As Long
    Private mAssembly As System.Reflection.Assembly
    'Set formatting.
    Public pDATAGRIDVIEW_FORMAT_NUMBER = "0.#"
    Public pDATAGRIDVIEW_DATE = "yyyy/MM/dd HH:mm:ss"

    ''' <summary>
    ''' Height and width pair returned by the size helpers below, in pixels.
    ''' </summary>
    Public Structure pinfWH
        Dim h As Integer
        Dim w As Integer
    End Structure
    ' This structure stores the cursor's position.
    Private Structure pinfPOINTAPI
        Dim x As Integer
        Dim y As Integer
    End Structure
    ' This structure stores the desktop's working area.
    Public Structure infRect
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure
    ''' <summary>
    ''' Fills the structure with the cursor position in screen pixels. A return of 0 means failure.
    ''' </summary>
    Private Declare Function GetCursorPos Lib "user32" (ByRef lpPoint As pinfPOINTAPI) As Integer
    ''' <summary>
    ''' Signature of a Windows hook procedure. The hook code comes first, and for HCBT_ACTIVATE
    ''' wParam carries the handle of the window being activated.
    ''' </summary>
    Private Delegate Function CBTHookProc(ByVal nCode As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    ' Kept here so the delegate handed to SetWindowsHookEx is not collected while the hook is set.
    Private mCBTHookProc As CBTHookProc = AddressOf MsgBoxXyCBTHookProc
    ''' <summary>
    ''' hMod 0 together with the current thread id installs a thread-local hook, so only windows
    ''' created on this UI thread reach the hook procedure.
    ''' </summary>
    Private Declare Function SetWindowsHookEx Lib "user32.dll" Alias "SetWindowsHookExA" (ByVal idHook As Integer, ByVal lpfn As CBTHookProc, ByVal hMod As Integer, ByVal dwThreadId As Integer) As Integer
    Private Declare Function GetCurrentThreadId Lib "kernel32.dll" () As Integer
    Private Declare Function SetWindowPos Lib "user32.dll" (ByVal hWnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Private Declare Function UnhookWindowsHookEx Lib "user32.dll" (ByVal hHook As Integer) As Integer
    ''' <summary>
    ''' Full bounds of the primary screen, including any taskbar area. The WorkingArea-based helpers
    ''' further down exclude it.
    ''' </summary>
    Public Function pGetPrimaryScreenWH() As pinfWH
        pGetPrimaryScreenWH.h = Screen.PrimaryScreen.Bounds.Height
        pGetPrimaryScreenWH.w = Screen.PrimaryScreen.Bounds.Width
    End Function
    ''' <summary>
    ''' Bounds of the screen that holds the form, so on multi-monitor setups the result follows the
    ''' monitor the form is on.
    ''' </summary>
    Public Function pGetDisplayScreenWH(ByVal objF As Form) As pinfWH
        pGetDisplayScreenWH.h = Screen.GetBounds(objF).Height
        pGetDisplayScreenWH.w = Screen.GetBounds(objF).Width
    End Function
    ''' <summary>
    ''' Same screen as pGetDisplayScreenWH, but only its working area, which leaves out docked
    ''' taskbars.
    ''' </summary>
    Public Function pGetDisplayWorkingScreenWH(ByVal objF As Form) As pinfWH
        pGetDisplayWorkingScreenWH.h = Screen.GetWorkingArea(objF).Height
        pGetDisplayWorkingScreenWH.w = Screen.GetWorkingArea(objF).Width
    End Function
    Public Function pGetFormClientSize(ByVal objF As Form) As pinfWH
        With objF.ClientSize
            pGetFormClientSize.h = .Height
            pGetFormClientSize.w = .Width
        End With
    End Function
    'pGetScreenAreaXy()
    ' Purpose:  Get the screen's working area.
    ' Inputs:
    '           rlngSx - Start X value.
    '           rlngSy - Start Y value.
    '           rlngEx - End X value.
    '           rlngEy - End Y value.
    ' Returns:  Nothing, but output value at rlngSx, rlngSy, rlngEx, rlngEy variables.
    ' Notes:    -
    Private Declare Function SystemParametersInfo Lib "USER32" Alias "SystemParametersInfoA" (ByVal uAction As Integer, ByVal uParam As Integer, ByRef lpvParam As infRect, ByVal fuWinIni As Integer) As Integer
    Private Const SPI_GETWORKAREA = 48
    ''' <summary>
    ''' The outputs are absolute coordinates of the primary work area, not a width and height. For a
    ''' 1920x1080 screen with a 40-pixel taskbar at the bottom, it gives Sx=0, Sy=0, Ex=1920,
    ''' Ey=1040.
    ''' </summary>
    Public Sub pGetScreenAreaXy(ByRef rlngSx As Integer, ByRef rlngSy As Integer, ByRef rlngEx As Integer, ByRef rlngEy As Integer)
        Dim r As New infRect, lngRet As Integer
        ' The outputs are zeroed first, so a failed API call or an exception leaves all four at 0
        ' rather than at the caller's old values.
        rlngSx = 0 : rlngSy = 0 : rlngEx = 0 : rlngEy = 0
        Try
            lngRet = SystemParametersInfo(SPI_GETWORKAREA, 0, r, 0)
            ' SystemParametersInfo returns 0 on failure. The rectangle is then not trusted and the
            ' zeros stand.
            If lngRet = 0 Then Exit Sub
            rlngSx = r.Left
            rlngSy = r.Top
            rlngEx = r.Right
            rlngEy = r.Bottom

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns ok when the combo's current text matches one of its items, and failed on no match or
    ''' empty text. Each item is uppercased before comparing. With bolUpper the text is uppercased
    ''' too, so "abc" matches the item "ABC".
    ''' </summary>
    Public Function pChkCurrText2ComboBoxItems(ByVal objCmb As ComboBox, Optional ByVal bolUpper As Boolean = False) As eRetCode
        Dim strText As String = pIn2String(objCmb.Text, False, "")
        Dim strT2 As String = ""
        Dim lngCnt As Integer = 0
        Dim bolFind As Boolean = False
        If strText.Length = 0 Then Return eRetCode.failed
        If bolUpper Then
            strT2 = UCase(strText)
        Else
            strT2 = strText
        End If
        For lngCnt = 0 To objCmb.Items.Count - 1
            ' UCase is applied to the item object itself, so each item is converted through its
            ' string form before comparing.
            If strT2 = UCase(objCmb.Items(lngCnt)) Then
                bolFind = True : Exit For
            End If
        Next
        If bolFind Then
            pChkCurrText2ComboBoxItems = eRetCode.ok
        Else
            pChkCurrText2ComboBoxItems = eRetCode.failed
        End If
        Exit Function
    End Function
    ''' <summary>
    ''' Adds one entry or a multi-line block to a ListBox. Without bolCRLF it can prefix a time,
    ''' skip an existing identical entry, select the entry and append a timestamp line. With bolCRLF
    ''' each line becomes an item, with no duplicate check or selection except bolLastSelected.
    ''' </summary>
    Public Sub pAddListBoxItem(ByVal strText As String, ByRef objLst As ListBox, Optional ByVal bolFindChk As Boolean = True, Optional ByVal bolPutTime As Boolean = False, Optional ByVal bolSelected As Boolean = True, Optional ByVal bolTimeHeader As Boolean = False, Optional ByVal bolLastSelected As Boolean = False, Optional ByVal bolCRLF As Boolean = False, Optional ByVal bolBeginUpdate As Boolean = True)
        '------------------------------------------------------------------------------------
        'bolBeginUpdateを利用が便利です．
        '       pAddListBoxItem()の前にBeginUpdate　pAddListBoxItem()の後にEndUpdate
        '------------------------------------------------------------------------------------
        Dim idx As Integer = 0
        Dim bolFind As Boolean = False
        Dim a As String()
        Dim head As Boolean = False
        ReDim a(0)
        ' BeginUpdate here is matched by EndUpdate at the end only when bolBeginUpdate is true.
        ' Callers that pass False can batch many calls under one BeginUpdate/EndUpdate of their
        ' own.
        If bolBeginUpdate Then objLst.BeginUpdate()
        If bolCRLF Then

            If InStr(strText, vbCrLf) = 0 Then
                objLst.Items.Add(strText)
            Else
                a = Split(strText, vbCrLf)
                ' When the block starts with a tab, every following line gets a tab prefix too.
                ' For example, a tab, "A", CRLF, "B" gives two items, a tab plus "A" and a tab
                ' plus "B", so continuation lines stay indented.
                If InStr(strText, vbTab) = 1 Then head = True
                For idx = 0 To UBound(a)
                    If head = False Then
                        objLst.Items.Add(a(idx))
                    Else
                        If idx = 0 Then
                            objLst.Items.Add(a(idx))
                        Else
                            objLst.Items.Add(vbTab & a(idx))
                        End If
                    End If
                Next
            End If
        Else
            ' The time prefix is added before the duplicate search, so the same message sent in a
            ' later second no longer matches its earlier entry.
            If bolTimeHeader = True Then strText = Format(Now, "HH:mm:ss") & " : " & strText
            If objLst.Items.Count = 0 Then
            Else
                If bolFindChk = True Then
                    For idx = 0 To objLst.Items.Count - 1
                        ' On a match the text is not added again. Only the existing entry is
                        ' selected, if bolSelected is set.
                        If objLst.Items(idx) = strText Then
                            bolFind = True
                            If bolSelected Then
                                objLst.SelectedIndex = idx
                            End If
                            Exit For
                        End If
                    Next
                End If
            End If
            If bolFind = False Then
                '追加
                objLst.Items.Add(strText)
                If bolSelected Then
                    ' In a sorted list the new item is not at the end, so it is found again by
                    ' text to select it. The first equal entry wins.
                    If objLst.Sorted = False Then
                        objLst.SelectedIndex = objLst.Items.Count - 1
                    Else
                        'Sortedだったら，先頭に行ってしまうので
                        For idx = 0 To objLst.Items.Count - 1
                            If objLst.Items(idx) = strText Then
                                objLst.SelectedIndex = idx
                                Exit For
                            End If
                        Next
                    End If

                End If
                ' The timestamp goes in as a separate item after the text. It always becomes the
                ' selection, whatever bolSelected says.
                If bolPutTime = True Then
                    objLst.Items.Add("--" & Now.ToString)
                    objLst.SelectedIndex = objLst.Items.Count - 1
                End If
            End If
        End If
        ' Runs after everything above, so the last item is selected even when a duplicate was
        ' found or bolSelected chose another row.
        If bolLastSelected Then
            objLst.SelectedIndex = objLst.Items.Count - 1
        End If
        If bolBeginUpdate Then
            objLst.EndUpdate()
            objLst.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Same add, duplicate-check and select logic as the single-line path of pAddListBoxItem, for a
    ''' CheckedListBox. There is no multi-line mode and no BeginUpdate/EndUpdate. New items are
    ''' added unchecked.
    ''' </summary>
    Public Sub pAddCheckedListBoxItem(ByVal strText As String, ByRef objLst As CheckedListBox, Optional ByVal bolFindChk As Boolean = True, Optional ByVal bolPutTime As Boolean = False, Optional ByVal bolSelected As Boolean = True, Optional ByVal bolTimeHeader As Boolean = False, Optional ByVal bolLastSelected As Boolean = False)
        Dim lngCnt As Integer = 0
        Dim bolFind As Boolean = False

        If bolTimeHeader = True Then strText = Format(Now, "HH:mm:ss") & " : " & strText
        If objLst.Items.Count = 0 Then
        Else
            If bolFindChk = True Then
                For lngCnt = 0 To objLst.Items.Count - 1
                    If objLst.Items(lngCnt) = strText Then
                        bolFind = True
                        If bolSelected Then
                            objLst.SelectedIndex = lngCnt
                        End If
                        Exit For
                    End If
                Next
            End If
        End If
        If bolFind = False Then
            '追加
            objLst.Items.Add(strText)
            If bolSelected Then
                If objLst.Sorted = False Then
                    objLst.SelectedIndex = objLst.Items.Count - 1
                Else
                    'Sortedだったら，先頭に行ってしまうので
                    For lngCnt = 0 To objLst.Items.Count - 1
                        If objLst.Items(lngCnt) = strText Then
                            objLst.SelectedIndex = lngCnt
                            Exit For
                        End If
                    Next
                End If

            End If
            If bolPutTime = True Then
                objLst.Items.Add("--" & Now.ToString)
                objLst.SelectedIndex = objLst.Items.Count - 1
            End If
        End If

        If bolLastSelected Then
            objLst.SelectedIndex = objLst.Items.Count - 1
        End If
    End Sub
    ''' <summary>
    ''' Adds strText unless an item with the same ToString text exists. With bolSelected the found
    ''' or new item becomes SelectedIndex. Setting SelectedIndex raises the combo's selection
    ''' events, so handlers run during this call.
    ''' </summary>
    Public Sub pAddComboBoxItem(ByVal strText As String, ByRef objCmb As ComboBox, Optional ByVal bolFindChk As Boolean = True, Optional ByVal bolSelected As Boolean = False, Optional ByVal bolTimeHeader As Boolean = False)
        '値が存在しない場合は，追加
        '値が存在した場合は無視
        Dim lngCnt As Integer = 0
        Dim bolFind As Boolean = False

        If objCmb.Items.Count = 0 Then
        Else
            If bolFindChk = True Then
                For lngCnt = 0 To objCmb.Items.Count - 1
                    ' Compares by ToString, so non-string items match on their display text.
                    If objCmb.Items(lngCnt).ToString = strText Then
                        bolFind = True
                        If bolSelected Then
                            objCmb.SelectedIndex = lngCnt
                        End If
                        Exit For
                    End If
                Next
            End If
        End If
        If bolFind = False Then
            '追加
            objCmb.Items.Add(strText)
            If bolSelected Then
                objCmb.SelectedIndex = objCmb.Items.Count - 1
            End If
        End If
    End Sub
    ''' <summary>
    ''' Replaces the target's items with the string form of each source item. An exception stops the
    ''' copy part way and is swallowed, leaving the target partly filled.
    ''' </summary>
    Public Sub pComboBox2ComboBox(ByVal objCmbFrom As ComboBox, ByVal objCmbTo As ComboBox)
        Dim lngCnt As Integer = 0

        Try
            objCmbTo.Items.Clear()
            For lngCnt = 0 To objCmbFrom.Items.Count - 1
                objCmbTo.Items.Add(objCmbFrom.Items(lngCnt).ToString)
            Next

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Clears the list and copies the combo's items as strings. When bolAddSpace is False, items
    ''' for which pIn2String returns an empty string are skipped.
    ''' </summary>
    Public Sub pComboBox2ListBox(ByVal objCmbFrom As ComboBox, ByVal objListTo As ListBox, Optional ByVal bolAddSpace As Boolean = True)
        'bolAddSpace :space を認める
        '            :False 空白はスキップ
        Dim lngCnt As Integer = 0
        Dim strText As String = ""

        Try
            objListTo.Items.Clear()
            For lngCnt = 0 To objCmbFrom.Items.Count - 1
                If bolAddSpace = True Then
                    objListTo.Items.Add(objCmbFrom.Items(lngCnt).ToString)
                Else
                    ' pIn2String only decides whether to skip. The item's own ToString text, not
                    ' the pIn2String result, is what gets added.
                    strText = pIn2String(objCmbFrom.Items(lngCnt).ToString, False, "")
                    If strText <> "" Then
                        objListTo.Items.Add(objCmbFrom.Items(lngCnt).ToString)
                    End If
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Mirror of pComboBox2ListBox, from ListBox to ComboBox, with the same skip rule for
    ''' bolAddSpace=False.
    ''' </summary>
    Public Sub pListBox2ComboBox(ByVal objListFrom As ListBox, ByVal objCmbTo As ComboBox, Optional ByVal bolAddSpace As Boolean = True)
        'bolAddSpace :space を認める
        '            :False 空白はスキップ
        Dim lngCnt As Integer = 0
        Dim strText As String = ""

        Try
            objCmbTo.Items.Clear()
            For lngCnt = 0 To objListFrom.Items.Count - 1
                If bolAddSpace = True Then
                    objCmbTo.Items.Add(objListFrom.Items(lngCnt).ToString)
                Else
                    strText = pIn2String(objListFrom.Items(lngCnt).ToString, False, "")
                    If strText <> "" Then
                        objCmbTo.Items.Add(objListFrom.Items(lngCnt).ToString)
                    End If
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Selects the first item whose text equals strIn exactly. Empty input, as judged by
    ''' pIn2String, or no match leaves the current selection unchanged.
    ''' </summary>
    Public Sub pComboBox2SelectIndex(ByVal objCmb As ComboBox, ByVal strIn As String)
        Dim strText As String = ""
        Dim lngCnt As Integer = 0
        Try
            If pIn2String(strIn, False, "") = "" Then
                Exit Sub
            End If
            For lngCnt = 0 To objCmb.Items.Count - 1
                If objCmb.Items(lngCnt).ToString = strIn Then
                    objCmb.SelectedIndex = lngCnt
                    Exit For
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Enables or disables the form's buttons and sets a wait cursor while they are off. Only
    ''' direct children of the form and buttons directly inside a top-level Panel are reached.
    ''' Buttons in other containers or nested panels stay as they are.
    ''' </summary>
    Public Sub pEnabledCommandBoutton(ByVal objF As Form, ByVal bolOn As Boolean, Optional ByVal bolTagCheck As Boolean = False, Optional ByVal bolPanelBt As Boolean = True)
        Dim C As Control
        Dim C2 As Control
        For Each C In objF.Controls
            ' With bolTagCheck, a control whose Tag is non-empty is left alone. A tagged Panel is
            ' skipped with all its buttons.
            If bolTagCheck And pIn2String(C.Tag, False, "") <> "" Then
            Else
                ' Matching is on the exact runtime type name, so classes derived from Button or
                ' Panel do not match.
                If C.GetType.Name = "Button" Then
                    C.Enabled = bolOn
                ElseIf C.GetType.Name = "Panel" Then
                    If bolPanelBt = True Then
                        For Each C2 In C.Controls
                            If C2.GetType.Name = "Button" Then
                                If bolTagCheck And pIn2String(C2.Tag, False, "") <> "" Then
                                Else
                                    C2.Enabled = bolOn
                                End If
                            End If
                        Next
                    Else
                        ' With bolPanelBt False the whole Panel is enabled or disabled, which also
                        ' affects every control inside it.
                        C.Enabled = bolOn
                    End If
                End If
            End If
        Next
        ' Cursor.Current only lasts until the next message processing, so the wait cursor is a
        ' short visual cue.
        If bolOn = False Then
            Cursor.Current = Cursors.WaitCursor
        Else
            Cursor.Current = Cursors.Default
        End If
    End Sub
    ''' <summary>
    ''' Replaces the combo's items with the list's item strings. There is no Try here, so exceptions
    ''' reach the caller.
    ''' </summary>
    Public Sub pSetListBox2ComboBox(ByVal objLst As ListBox, ByVal objCmb As ComboBox)
        Dim lngCnt As Integer = 0
        objCmb.Items.Clear()
        For lngCnt = 0 To objLst.Items.Count - 1
            objCmb.Items.Add(objLst.Items(lngCnt).ToString)
        Next
    End Sub
    ''' <summary>
    ''' Replaces the target list's items with the source's item strings. Selection and sorting of
    ''' the target follow its own settings.
    ''' </summary>
    Public Sub pSetListBox2ListBox(ByVal objLstFrom As ListBox, ByVal objLstTo As ListBox)
        Dim lngCnt As Integer = 0
        objLstTo.Items.Clear()
        For lngCnt = 0 To objLstFrom.Items.Count - 1
            objLstTo.Items.Add(objLstFrom.Items(lngCnt).ToString)
        Next
    End Sub
    ''' <summary>
    ''' Restores the form's width, height, top and left from a Shift-JIS text file in the app
    ''' settings folder, or saves them to it. eGet returns failed only when the file does not exist,
    ''' after applying default placement. Read errors show a message box but still return ok.
    ''' </summary>
    Public Function pGetSaveFormSetting(ByVal bolGet As eGetSave, ByVal objF As Form, Optional ByVal bolSetWidthHeight As Boolean = True, Optional ByVal bolSetTagName As Boolean = False, Optional ByVal bolSetTopLeft As Boolean = True, Optional ByVal bolSetYZero As Boolean = False, Optional ByVal bolSetXZero As Boolean = False, Optional ByVal bolSetFirstFormWH As Boolean = False) As eRetCode
        '画面取得は，Load([form])にて，
        '             [form]_Load()にて，
        '                   pGetSaveFormSetting(bolGet.eGet,Me)
        '             終了時は，pGetSaveFormSetting(bolGet.eSave,Me)
        '                       下記処理の前にif bolSetTagName = true then me.tag="[検索キー]"を入れておくこと．
        'bolSetWidthHeight : サイズを残す．
        'bolSetTopLeft : 画面表示の左上の位置を残す．
        'bolSetYZero : Trueの時，Y軸は0
        'bolSetFirstFormWH : Trueの時，初回は最大
        pGetSaveFormSetting = eRetCode.failed

        Dim strMSG As String = ""
        Dim strTextLine As String = ""
        Dim lngFind As Integer = 0
        Dim dblValue As Double = 0
        Dim strPath As String = ""
        Dim strStroke As String
        Dim strFile As String = ""
        '共通部品フォルダ取得
        strPath = pGetPath2GalratecAppSettingExeRoute()
        '共通部品フォルダ作成
        pCreatePath(strPath)
        '画面情報ファイル名
        If bolSetTagName = False Then
            strFile = strPath & "\" & objF.Name & "_frm.ini"
        ElseIf IsNull(objF.Tag, True) Then
            strFile = strPath & "\" & objF.Name & "_frm.ini"
        Else
            strFile = strPath & "\" & objF.Name & "_" & objF.Tag & "_frm.ini"
        End If
        Try
            '---------取得
            If bolGet = eGetSave.eGet Then
                If File.Exists(strFile) = False Then
                    'ファイル無し
                    '---画面の標準表示
                    Try
                        ' Sizes the form to the whole primary working area when no saved file
                        ' exists.
                        If bolSetFirstFormWH Then
                            With objF
                                .Width = Screen.PrimaryScreen.WorkingArea.Width
                                .Height = Screen.PrimaryScreen.WorkingArea.Height
                            End With
                        End If
                        If bolSetTopLeft Then
                            With objF
                                ' Centers the form in the primary working area. For a 1920x1040
                                ' area and an 800x600 form, Left=(1920-800)/2=560 and
                                ' Top=(1040-600)/2=220.
                                .Left = (Screen.PrimaryScreen.WorkingArea.Width - .Width) / 2
                                .Top = (Screen.PrimaryScreen.WorkingArea.Height - .Height) / 2
                            End With
                        Else
                            If bolSetXZero Then
                                objF.Left = 0
                            End If
                            If bolSetYZero Then
                                objF.Top = 0
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                    ' failed here tells the caller this is a first run with defaults applied.
                    pGetSaveFormSetting = eRetCode.failed
                Else
                    'ファイルの読み込み
                    Try
                        Dim sr As New StreamReader(strFile, System.Text.Encoding.GetEncoding("Shift-JIS"))
                        Do
                            '１行読込
                            strTextLine = sr.ReadLine
                            ' ReadLine returns Nothing at the end of the file, which compares
                            ' equal to "" here, so blank lines and the end of the file are both
                            ' skipped. The Loop Until test then stops the loop.
                            If strTextLine <> "" Then
                                '":"を探す．
                                lngFind = InStr(strTextLine, mKEY_KUGI)
                                'キーが見つかった時，数値があれば取得
                                If lngFind > 0 Then
                                    ' The key keeps its colon. For "FORM_WIDTH:800" InStr gives
                                    ' 11, strStroke is "FORM_WIDTH:" and pcNumeric gets "800".
                                    ' Lines without a colon, such as the dashed separators, are
                                    ' ignored.
                                    strStroke = Mid(strTextLine, 1, lngFind)
                                    dblValue = pcNumeric(Mid(strTextLine, lngFind + 1))
                                    '画面の構成---------------------------------------
                                    Select Case strStroke
                                        Case "FORM_WIDTH:"
                                            If bolSetWidthHeight Then
                                                ' A saved size is applied only if it is more than
                                                ' half the current size. Loading "FORM_WIDTH:300"
                                                ' into an 800-pixel-wide form keeps 800.
                                                If dblValue > objF.Width / 2 Then
                                                    objF.Width = CInt(dblValue)
                                                End If
                                            End If
                                        ' The key must be spelled exactly as the save branch
                                        ' writes it, so a change to one spelling must be made in
                                        ' both places.
                                        Case "FORM_HEITH:"
                                            If bolSetWidthHeight Then
                                                If dblValue > objF.Height / 2 Then
                                                    objF.Height = CInt(dblValue)
                                                End If
                                            End If
                                        Case "FORM_TOP:"
                                            If bolSetYZero Then
                                                objF.Top = 0
                                            ElseIf bolSetTopLeft Then
                                                ' Negative saved positions are clamped to 0. A form
                                                ' saved partly off the top-left edge therefore
                                                ' reopens at the edge.
                                                If dblValue < 0 Then dblValue = 0
                                                objF.Top = CInt(dblValue)
                                            End If
                                        Case "FORM_LEFT:"
                                            If bolSetXZero Then
                                                objF.Left = 0
                                            ElseIf bolSetTopLeft Then
                                                If dblValue < 0 Then dblValue = 0
                                                objF.Left = CInt(dblValue)
                                            End If
                                    End Select
                                End If
                            End If
                        Loop Until strTextLine Is Nothing
                        sr.Close()
                    Catch ex As Exception
                        strMSG = "ファイルからのデータ取得エラー"
                    End Try

                    ' ok is returned even when the read failed part way. Values applied before the
                    ' error stay on the form.
                    pGetSaveFormSetting = eRetCode.ok
                End If
            Else
                '---------保存
                If File.Exists(strFile) = True Then
                    ' When the old file cannot be removed, the function returns ok without
                    ' writing, so the previous settings remain.
                    File.Delete(strFile)
                    If File.Exists(strFile) = True Then
                        pGetSaveFormSetting = eRetCode.ok
                        Exit Function
                    End If
                End If
                ' A minimized form is not written, because its position then would not be a usable
                ' restore position. The old file has already been deleted, so the next load uses
                ' defaults.
                If objF.WindowState <> FormWindowState.Minimized Then
                    Dim sw As New StreamWriter(strFile, False, System.Text.Encoding.GetEncoding("Shift-JIS"))
                    Try

                        sw.WriteLine("-------------------")
                        sw.Write("FORM_WIDTH:" & objF.Width.ToString & vbCrLf)
                        sw.Write("FORM_HEITH:" & objF.Height.ToString & vbCrLf)
                        sw.Write("FORM_TOP:" & objF.Top.ToString & vbCrLf)
                        sw.Write("FORM_LEFT:" & objF.Left.ToString & vbCrLf)
                        sw.WriteLine("-------------------")
                        sw.Close()

                    Catch exMisM As MissingMethodException
                        strMSG = exMisM.Message
                    Catch ex As Exception
                        strMSG = ex.Message
                    End Try
                End If
                pGetSaveFormSetting = eRetCode.ok
            End If
        Catch ex As Exception

        End Try
        ' Any message from a read or write error is shown as a modal message box before returning.
        If strMSG <> "" Then
            strMSG = "画面情報読み込み/保存に失敗しました." & vbCrLf & strMSG
            MsgBox(strMSG, MsgBoxStyle.Critical, "確認")
        End If
        Exit Function
    End Function
    ''' <summary>
    ''' eGet replaces the list's items with the non-empty lines of strFile and selects the first
    ''' one. eSave rewrites strFile with one line per item. Both use the StreamReader/StreamWriter
    ''' default encoding, which is UTF-8, unlike the Shift-JIS form settings file.
    ''' </summary>
    Public Function pGetSaveLstBox2File(ByVal bolGetSave As eGetSave, ByVal objListBox As ListBox, ByVal strFile As String) As eRetCode
        Dim lngCnt As Integer = 0
        Dim strText As String = ""

        If bolGetSave = eGetSave.eGet Then
            '取得
            objListBox.Items.Clear()
            ' A missing file counts as success with an empty list, because the list was already
            ' cleared above.
            If File.Exists(strFile) = False Then
                Return eRetCode.ok
            End If
            Dim sr As New StreamReader(strFile)
            Try
                Do
                    '行がなくなるまで処理を繰り返す
                    strText = sr.ReadLine()
                    If strText <> "" Then
                        ' Each line goes through the duplicate check of pAddListBoxItem, so
                        ' repeated lines in the file load as one item.
                        pAddListBoxItem(strText, objListBox, True, False, True, False, False, False, True)
                    End If
                Loop Until strText Is Nothing
                sr.Close()

            Catch ex As Exception

            End Try
            If objListBox.Items.Count > 0 Then
                objListBox.SelectedIndex = 0
            End If
            Return eRetCode.ok
        End If
        '保存
        If File.Exists(strFile) = True Then
            Try
                File.Delete(strFile)
            Catch ex As Exception

            End Try
            ' When the old file cannot be deleted, failed is returned and nothing is written.
            If File.Exists(strFile) = True Then
                pGetSaveLstBox2File = eRetCode.failed
                Exit Function
            End If
        End If
        ' Write errors are swallowed and ok is still returned, so a partly written file is
        ' possible.
        Dim sw As New StreamWriter(strFile)
        Try
            For lngCnt = 0 To objListBox.Items.Count - 1
                'ファイルへ記録
                sw.WriteLine(objListBox.Items(lngCnt).ToString)
            Next
            sw.Close()
        Catch ex As Exception

        End Try
        pGetSaveLstBox2File = eRetCode.ok
        Exit Function

    End Function
    ''' <summary>
    ''' Returns ok when the current user's Run key holds a value named after
    ''' Application.ProductName, and failed otherwise. The path stored in the value is not compared
    ''' with the current executable.
    ''' </summary>
    Public Function pChkRegKey2AutoStart() As eRetCode
        Dim regkey As Microsoft.Win32.RegistryKey
        regkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey( _
                "Software\Microsoft\Windows\CurrentVersion\Run", True)
        pChkRegKey2AutoStart = eRetCode.ok
        Try
            Dim regValue As String
            ' GetValue returns Nothing for a missing value, and calling ToString on it throws.
            ' That exception is what turns a missing entry into failed.
            regValue = regkey.GetValue(Application.ProductName).ToString
        Catch ex As Exception
            pChkRegKey2AutoStart = eRetCode.failed
        End Try

        regkey.Close()
    End Function

    ''' <summary>
    ''' Writes the running executable's full path under the product name in the current user's Run
    ''' key, so Windows starts it at logon. Running it again overwrites the existing value. An error
    ''' shows a message box and returns failed.
    ''' </summary>
    Public Function pREGSet2AutoRun() As eRetCode
        pREGSet2AutoRun = eRetCode.ok
        Dim regkey As Microsoft.Win32.RegistryKey
        regkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey( _
                "Software\Microsoft\Windows\CurrentVersion\Run", True)
        'レジストの登録
        Try
            Dim regValue As String
            'アプリケーションのパス
            regValue = Application.ExecutablePath
            'レジストへの登録
            regkey.SetValue(Application.ProductName, regValue)
        Catch ex As Exception
            pREGSet2AutoRun = eRetCode.failed
            '戻り値
            Dim msg As String = "レジスト登録エラーがありました."
            msg &= vbCrLf
            msg &= ex.Message
            msg &= "のエラーがありました."
            MsgBox(msg, MsgBoxStyle.Critical, "確認")
        End Try
        'レジストを閉じる
        regkey.Close()
    End Function
    ''' <summary>
    ''' Removes the product-name value from the Run key. DeleteValue throws when the value is
    ''' absent, so removing an entry that is not there returns failed and shows the error box.
    ''' </summary>
    Public Function pREGDel2AutoRun() As eRetCode
        pREGDel2AutoRun = eRetCode.ok
        Dim regkey As Microsoft.Win32.RegistryKey
        regkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey( _
                "Software\Microsoft\Windows\CurrentVersion\Run", True)

        Try
            '値を削除する
            regkey.DeleteValue(Application.ProductName)
        Catch ex As Exception
            pREGDel2AutoRun = eRetCode.failed
            '戻り値
            Dim msg As String = "レジスト解除エラーがありました."
            msg &= vbCrLf
            msg &= ex.Message
            msg &= "のエラーがありました."
            MsgBox(msg, MsgBoxStyle.Critical, "確認")
        End Try

        'レジストを閉じる
        regkey.Close()
    End Function
    ''' <summary>
    ''' Working-area width of the primary screen, or 0 if reading it throws. pGetScreenHeight below
    ''' does the same for height.
    ''' </summary>
    Public Function pGetScreenWidth() As Integer
        Try
            pGetScreenWidth = Screen.PrimaryScreen.WorkingArea.Width
        Catch ex As Exception
            pGetScreenWidth = 0
        End Try
    End Function
    Public Function pGetScreenHeight() As Integer
        Try
            pGetScreenHeight = Screen.PrimaryScreen.WorkingArea.Height
        Catch ex As Exception
            pGetScreenHeight = 0
        End Try
    End Function
    ''' <summary>
    ''' Empties the Text of TextBox controls placed directly on the form. Boxes inside panels or
    ''' group boxes, and classes derived from TextBox, are not touched.
    ''' </summary>
    Public Sub pFormClearControlText(ByVal objF As Form)
        Dim objc As Control = Nothing
        Try
            For Each objc In objF.Controls
                Select Case objc.GetType.Name
                    Case "TextBox"
                    Case Else
                        Continue For
                End Select
                objc.Text = ""
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Shows a MsgBox near the mouse cursor and returns its result. The target position is computed
    ''' in units of 15 per pixel, offset by half or a whole of a typical box size, clamped to 0 and
    ''' converted back to pixels. A thread-local CBT hook then moves the box there as it activates.
    ''' </summary>
    Public Function pMsgBoxXy(ByVal strMsg As String, ByVal intBt As Integer, ByVal strTitle As String) As Integer
        Dim lngHandle As Long = 0
        'VBのPOINTに格納
        Dim pt As pinfPOINTAPI
        Dim stPt As Long = 0
        Dim xx As Long = 0
        Dim yy As Long = 0
        'マウスカーソルの位置を取得
        lngHandle = GetCursorPos(pt)
        ' Scales pixels by 15 so the fixed box sizes below (3735 by 1537.5, with their halves) can
        ' be used in the same units.
        xx = pt.x * 15  'dp >> pt
        yy = pt.y * 15
        '点と点との間の距離(通常のMsgBoxの幅と高さ：3735,1537.5)
        If xx > Screen.PrimaryScreen.Bounds.Width / 2 Then
            'マウス座標が画面中心より右.
            '右側に収まらないなら左側.
            If xx + 1867.5 > Screen.PrimaryScreen.Bounds.Width Then mlngX = xx - 3735 Else mlngX = xx - 1867.5
        Else
            'マウス座標が画面中心より左
            mlngX = xx - 1867.5
        End If
        ' Left and top are clamped at 0. For a cursor at y=20 pixels, yy=300, which is in the
        ' upper half, so mlngY=300-1768.5 is negative and becomes 0.
        If mlngX < 0 Then mlngX = 0
        If yy > Screen.PrimaryScreen.Bounds.Height / 2 Then
            'マウス座標が画面中心より下
            '下側に収まらないなら上側.
            If yy + 1375.5 > Screen.PrimaryScreen.Bounds.Height Then mlngY = yy - 1768.5 Else mlngY = yy - 1375.5
        Else
            'マウス座標が画面中心より上
            mlngY = yy - 1768.5
        End If
        If mlngY < 0 Then mlngY = 0
        '単位を変換
        mlngX = mlngX / 15
        ' Both coordinates are divided by 15 back to pixels. Assignment to Long rounds the
        ' fraction, so 2632.5/15 gives 175.
        mlngY = mlngY / 15
        ' WH_CBT (5) on this thread; the hook procedure moves the box and unhooks itself.
        mlngHandleToHookProc = SetWindowsHookEx(5, mCBTHookProc, 0, GetCurrentThreadId())
        '表示するMsgBox
        Return MsgBox(strMsg, intBt, strTitle)
    End Function
    '-----------------------
    '   ＣＢＴフック中の処理を扱う関数。  WH_CBTフックプロシージャ' 
    '   フックを開始した時点で、この手続きは１回呼び出される。(フックされていることの確認)    ' 
    '   nCode　フックコード（フックされていることを示す:5 HCBT_ACTIVATE）    ' 
    '   wParam　メッセージのWPARAM定数。HWND（ウィンドウまたはダイアログボックスのハンドル）    ' 
    '   lParam　メッセージのLPARAM定数。（アクティブ化されているウインドウのハンドル）' 
    '-----------------------
    Private Function MsgBoxXyCBTHookProc(ByVal nCode As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
        ' Runs for each CBT event on this thread while the hook is set. Only the HCBT_ACTIVATE of
        ' the first window activated after pMsgBoxXy installed it, which is the message box, is
        ' acted on. Other events pass through unchanged.
        Const HCBT_ACTIVATE As Integer = 5
        Const HWND_TOPMOST As Integer = -1
        Const SWP_NOZORDER As Integer = 4
        Const SWP_NOSIZE As Integer = 1
        ' The first activation moves the box and removes the hook, so later windows on the thread
        ' are not moved.
        If nCode = HCBT_ACTIVATE Then
            'もしもフックのアクティブ化なら' 以下の処理を行う。
            'メッセージウィンドウの位置を変更'SetWindowPos関数 
            'hWnd:（ウィンドウハンドル）
            'hWndInsertAfter:0（重ねあわせ(Z　オーダー)　$HWNDTOP）
            'X:mlngX（先頭のフォームのクライアント領域の左端からの横方向座標）
            'Y:mlngY（先頭のフォームのクライアント領域の上端からの縦方向座標）
            'SWP_NOSIZE:1（サイズ変更を行わない）
            'SWP_NOZORDER:4（Zオーダーを変更しない）
            'lFlags:（使用方法の定数を加算する）
            Dim lnghWnd As Long
            ' wParam is the handle of the activating window. SWP_NOSIZE and SWP_NOZORDER make the
            ' width, height and insert-after arguments ignored, so only x and y take effect.
            lnghWnd = SetWindowPos(wParam, 0, mlngX, _
                mlngY, 0, 0, _
                SWP_NOSIZE + SWP_NOZORDER)
            'ダイヤログ表示なので' フックを解除する。'UnhookWindowsHookEx関数
            Dim lngRet As Long
            ' The hook unhooks itself here. Without this line every later dialog on the thread
            ' would also be moved to mlngX and mlngY.
            lngRet = UnhookWindowsHookEx(mlngHandleToHookProc)
        End If
        ' Returning 0 lets the activation go ahead, so the box still opens normally.
        Return 0    '（他のフックプロシージャに渡す）
    End Function
    ''' <summary>
    ''' Replaces the combo's items with the names of the installed font families, in the order
    ''' InstalledFontCollection.Families gives them.
    ''' </summary>
    Public Sub pSetFontName2CombBox(ByVal objCmb As ComboBox)

        'インストールされているフォントコレクションを取得する
        Dim fc As New System.Drawing.Text.InstalledFontCollection()
        'FontFamilyオブジェクトの配列を取得する
        Dim aryFonts As System.Drawing.FontFamily() = fc.Families
        objCmb.Items.Clear()
        'すべてのフォント名を表示する
        For Each f As System.Drawing.FontFamily In aryFonts
            objCmb.Items.Add(f.Name)
        Next

    End Sub
    ''' <summary>
    ''' Shows or hides a status label over the form and sets the wait cursor to match. When shown,
    ''' it is centered horizontally at one third of the form height. For a 600x450 form and a 200x30
    ''' label, Left=300-100=200 and Top=150-15=135.
    ''' </summary>
    Public Sub pShowMessageLabel(ByVal objF As Form, ByVal objlbl As Label, ByVal bolVisible As Boolean, Optional ByVal strMsg As String = "")
        If bolVisible Then
            objlbl.Left = (objF.Width / 2) - (objlbl.Width / 2)
            objlbl.Top = (objF.Height / 3) - (objlbl.Height / 2)
            objlbl.BringToFront()
            If strMsg <> "" Then
                objlbl.Text = strMsg
            End If
        End If
        ' The cursor is changed and DoEvents runs so the label paints at once, even when the
        ' caller then starts long work on the UI thread.
        pMouseCursorWait(bolVisible)
        objlbl.Visible = bolVisible
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Places the stop button centered horizontally, half a label height below objLbl. For a label
    ''' at Top 135 and Height 30, the button Top is 135+30+15=180. objLbl should already be
    ''' positioned, for example by pShowMessageLabel.
    ''' </summary>
    Public Sub pShowSoptBotton(ByVal objF As Form, ByVal objCmd As Button, ByVal objLbl As Label, ByVal bolVisible As Boolean)
        If bolVisible Then
            objCmd.Left = (objF.Width / 2) - (objCmd.Width / 2)
            objCmd.Top = objLbl.Top + objLbl.Height + (objLbl.Height / 2)
            objCmd.Enabled = True
            objCmd.BringToFront()
        End If
        objCmd.Visible = bolVisible
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Sets or clears the wait cursor, then runs DoEvents so the change shows at once. DoEvents can
    ''' also run other queued events, such as clicks, during the call.
    ''' </summary>
    Public Sub pMouseCursorWait(ByVal bolTrue As Boolean)
        If bolTrue Then
            Cursor.Current = Cursors.WaitCursor
        Else
            Cursor.Current = Cursors.Default
        End If
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' WM_SETREDRAW. A wParam of 0 stops the control from repainting and 1 resumes it.
    ''' </summary>
    Private Const WM_SETREDRAW As Integer = &HB
    ''' <summary>
    ''' Stops repainting of a control that has a window handle, so many item changes do not flicker.
    ''' Each call must be matched by pControlRedrawOn, or the control stays frozen. Controls without
    ''' a handle are skipped.
    ''' </summary>
    Public Sub pControlRedrawOff(ByVal objCnt As System.Windows.Forms.Control)
        '再描画停止
        Try
            If objCnt.IsHandleCreated Then
                Dim m As Message = Message.Create(objCnt.Handle, WM_SETREDRAW, IntPtr.Zero, IntPtr.Zero)
                Dim window As NativeWindow = NativeWindow.FromHandle(objCnt.Handle)
                window.DefWndProc(m)
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Sub pControlRedrawOn(ByVal objCnt As System.Windows.Forms.Control)
        '再描画開始
        Try
            If objCnt.IsHandleCreated Then
                Dim m As Message = _
                            Message.Create(objCnt.Handle, WM_SETREDRAW, New IntPtr(1), IntPtr.Zero)
                Dim window As NativeWindow = NativeWindow.FromHandle(objCnt.Handle)
                window.DefWndProc(m)
                ' Painting requests while redraw was off were dropped, so the control is
                ' invalidated and refreshed to show its current content.
                objCnt.Invalidate()
                objCnt.Refresh()
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' With bolFit, column widths follow the headers, row heights follow the cells and header sizes
    ''' are automatic. Otherwise all four are set to fixed sizes the user can adjust, which keeps
    ''' large grids from recalculating on every change.
    ''' </summary>
    Public Sub pDataGridViewAutoFit(ByVal objGrid As DataGridView, ByVal bolFit As Boolean)

        If bolFit Then
            objGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.ColumnHeader
            '行の高さを自動調節
            objGrid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
            '行ヘッダの幅を自動調節
            objGrid.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.AutoSizeToFirstHeader
            '列ヘッダの高さを自動調節
            objGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Else
            objGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            objGrid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
            objGrid.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.EnableResizing
            objGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.EnableResizing
        End If
    End Sub
    ''' <summary>
    ''' Starts strFileName with the "runas" verb so Windows asks for elevation. It returns False
    ''' when a Win32Exception is raised, for example when the user declines the elevation prompt,
    ''' and True otherwise. A missing file throws FileNotFoundException before anything starts.
    ''' </summary>
    Public Function pExecuteElevated(ByVal strFileName As String, ByVal strArguments As String, ByVal objParentForm As System.Windows.Forms.Form, ByVal bolWaitExit As Boolean) As Boolean

        ' You should add the confirmation that this file type
        ' is accepted by this program to prevent injection attacks.
        If Not System.IO.File.Exists(strFileName) Then _
                    Throw New System.IO.FileNotFoundException

        Dim psi As New System.Diagnostics.ProcessStartInfo
        ' A verb such as "runas" only takes effect through the shell, so UseShellExecute must stay
        ' True.
        psi.UseShellExecute = True
        psi.FileName = strFileName
        psi.Verb = "runas"
        psi.Arguments = strArguments
        ' With a parent form, a launch failure shows the system error dialog owned by that form.
        If Not objParentForm Is Nothing Then
            psi.ErrorDialog = True
            psi.ErrorDialogParentHandle = objParentForm.Handle
        End If

        Try
            Dim p As System.Diagnostics.Process =
                System.Diagnostics.Process.Start(psi)
            'プロセスが終了するまで待機する
            If bolWaitExit Then
                ' Waiting blocks the calling thread until the child exits. Called from the UI
                ' thread, the form does not respond in the meantime.
                p.WaitForExit()
            End If
        Catch ex As System.ComponentModel.Win32Exception
            ' Only Win32Exception is turned into False. Other exceptions from Start or WaitForExit
            ' reach the caller.
            Return False
        End Try

        Return True

    End Function
End Module
