''' <summary>
''' Return codes, value conversions and system look-ups shared by the form and the other common
''' modules.
''' </summary>
Module basComm

    Public Enum eRetCode
        ok
        failed
    End Enum

    Public Enum eGetSave
        eGet
        eSave
    End Enum

    Public Enum eOsVersion
        winXP
        other
    End Enum

    Public Structure pinfOs
        Dim OSver As eOsVersion
    End Structure

    ''' <summary>
    ''' Holds the result of the last call that a caller wants to test.
    ''' </summary>
    Public pRetVal As eRetCode = eRetCode.failed

    ''' <summary>
    ''' Appends strText to rText. With bolNewLine a line break separates it from text already there.
    ''' </summary>
    Public Sub pMojiAdd(ByRef rText As String, ByVal strText As String, ByVal bolNewLine As Boolean)
        If bolNewLine And rText <> "" Then rText = rText & vbCrLf
        rText = rText & strText
    End Sub

    ''' <summary>
    ''' The value as text; strDefault for Nothing or DBNull. bolTrim also trims the text.
    ''' </summary>
    Public Function pIn2String(ByVal objValue As Object, ByVal bolTrim As Boolean, ByVal strDefault As String) As String
        If IsNull(objValue, False) Then Return strDefault
        If bolTrim Then Return Trim(objValue.ToString)
        Return objValue.ToString
    End Function

    ''' <summary>
    ''' The value as a number; 0 where it is not numeric, e.g. "1.0.0.0".
    ''' </summary>
    Public Function pcNumeric(ByVal objValue As Object) As Double
        If IsNumeric(objValue) Then Return CDbl(objValue)
        Return 0
    End Function

    Public Function pIn2Number(ByVal objValue As Object) As Double
        Return pcNumeric(objValue)
    End Function

    ''' <summary>
    ''' True for Nothing or DBNull; with bolSpace also for "".
    ''' </summary>
    Public Function IsNull(ByVal objValue As Object, ByVal bolSpace As Boolean) As Boolean
        If objValue Is Nothing OrElse IsDBNull(objValue) Then Return True
        Return bolSpace AndAlso objValue.ToString = ""
    End Function

    ''' <summary>
    ''' The length in characters, which the callers take as the position of the last character.
    ''' </summary>
    Public Function LenB(ByVal strText As String) As Integer
        Return Len(strText)
    End Function

    ''' <summary>
    ''' Windows NT 5.1 and 5.2 count as XP; any other system as other.
    ''' </summary>
    Public Function pGetOSVersionInfo(ByRef rInfOs As pinfOs) As eRetCode
        With Environment.OSVersion
            If .Platform = PlatformID.Win32NT And .Version.Major = 5 And (.Version.Minor = 1 Or .Version.Minor = 2) Then
                rInfOs.OSver = eOsVersion.winXP
            Else
                rInfOs.OSver = eOsVersion.other
            End If
        End With
        Return eRetCode.ok
    End Function

    Public Function pGetUserName() As String
        Return Environment.UserName
    End Function

    ''' <summary>
    ''' The program's settings folder.
    ''' </summary>
    Public Function pPath2GalratecAppSettingDataRoute() As String
        Return pGetPath2GalratecAppSettingExeRoute()
    End Function

End Module
