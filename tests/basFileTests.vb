Imports System.IO
Imports Xunit

''' <summary>
''' The file helpers of basFile: counting and listing files.
''' </summary>
Public Class basFileTests

    ''' <summary>
    ''' A new folder holding the given files (paths relative to it, "/" between folders).
    ''' </summary>
    Private Shared Function NewFolder(ParamArray files() As String) As String
        ' A GUID in the folder name gives each call a folder of its own under the temp path, so no
        ' test sees another's files; nothing here deletes it afterwards.
        Dim root = Path.Combine(Path.GetTempPath(), "jalnoNexFiles" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(root)
        For Each f In files
            Dim full = Path.Combine(root, f)
            ' The parent folder of each file is made first, so a name such as sub/b.txt gets its
            ' subfolder; each file holds its own relative name as text.
            Directory.CreateDirectory(Path.GetDirectoryName(full))
            File.WriteAllText(full, f)
        Next
        Return root
    End Function

    <Fact>
    Public Sub FileCount_CountsEachMatchingFile()
        Dim root = NewFolder("a.txt", "b.txt", "c.txt", "d.csv")
        ' Of the four files only the three ending in txt count, so d.csv is left out and the
        ' expected count is 3 as a Long.
        Assert.Equal(3L, basFile.pGetPath2FileCount(root, "txt", False))
    End Sub

    <Fact>
    Public Sub FullNameList_KeepsTheFilesOfEveryExtension()
        Dim root = NewFolder("a.txt", "b.csv")
        Dim files() As String = Nothing
        ' The extensions are given as one comma-separated list, and a file of any one of them is
        ' expected in the result.
        Assert.Equal(basComm.eRetCode.ok, basFile.pGetPath2FileFullNameListNet(root, files, 0, False, "txt,csv,log"))
        ' Sorting both sides makes the check independent of the order in which the helper returns
        ' the paths.
        Assert.Equal({Path.Combine(root, "a.txt"), Path.Combine(root, "b.csv")}, files.OrderBy(Function(f) f))
    End Sub

    <Fact>
    Public Sub EnumerateFiles_WithAPattern_SearchesEverySubfolder()
        Dim root = NewFolder("a.txt", "sub/b.txt", "sub/c.csv")
        Dim files As New List(Of String)
        ' With the pattern *.txt, sub/b.txt from the subfolder is expected and sub/c.csv is not.
        Assert.Equal(basComm.eRetCode.ok, basFile.pGetPath2FileFullNameListNetEnumerateFiles(root, files, 0, True, "*.txt"))
        Assert.Equal({Path.Combine(root, "a.txt"), Path.Combine(root, "sub", "b.txt")}, files.OrderBy(Function(f) f))
    End Sub

    <Fact>
    Public Sub FileLists_AfterAStoppedSearch_ANewSearchRunsAgain()
        Dim root = NewFolder("a.txt")
        Dim infFiles() As basFile.pinfFile = Nothing
        ' A stop flag left True before each call must not stop the new search: the single file is
        ' still expected in the list.
        basFile.pStopFileSerch = True
        Assert.Equal(basComm.eRetCode.ok, basFile.pGetPath2FileList(root, infFiles, 0, False, "txt", False, False))
        Assert.Equal("a.txt", infFiles.Single().Name)
        basFile.pStopFileSerch = True
        Assert.Equal(basComm.eRetCode.ok, basFile.pGetPath2MatchFileList(root, infFiles, 0, False, "*.txt", False, False))
        Assert.Equal("a.txt", infFiles.Single().Name)
    End Sub

    <Fact>
    Public Sub PathList_OfAFolderWithoutSubfolders_IsFailed()
        Dim paths() As String = Nothing
        ' A folder holding only a file and no subfolder is expected to give failed rather than ok
        ' with an empty list.
        Assert.Equal(basComm.eRetCode.failed, basFile.pGetPath2PathList(NewFolder("a.txt"), paths, False))
    End Sub

End Class
