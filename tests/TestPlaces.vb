Imports System.IO
Imports System.Text

''' <summary>
''' The program's folder, and a new settings folder for each test, so that no test touches the
''' user's own.
''' </summary>
Module TestPlaces

    Public ReadOnly SJis As Encoding = Encoding.GetEncoding("Shift-JIS")

    ''' <summary>
    ''' The folder the program's assembly was loaded from, where it writes its batches and logs.
    ''' </summary>
    Public Function ProgramFolder() As String
        Return Path.GetDirectoryName(New Uri(GetType(frmNetFileClose).Assembly.CodeBase).LocalPath)
    End Function

    ''' <summary>
    ''' Points the user's application-data folder (XDG_CONFIG_HOME under Mono) at a new, empty
    ''' folder and returns it.
    ''' </summary>
    Public Function NewSettingsHome() As String
        Dim home = Path.Combine(Path.GetTempPath(), "jalnoNexTest" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(home)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home)
        Return home
    End Function

    Public Function SettingsFile(home As String) As String
        Return Path.Combine(home, "Galratec", "jalnoNex", "frmNetFileClose_frm.ini")
    End Function

    ''' <summary>
    ''' Removes the batches, listings and logs an earlier run left in the program's folder.
    ''' </summary>
    Public Sub ClearRunFiles()
        For Each f In Directory.GetFiles(ProgramFolder(), "*NetFileList*")
            File.Delete(f)
        Next
    End Sub

End Module
