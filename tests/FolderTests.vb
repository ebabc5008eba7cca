''' <summary>
''' Tests the folder helpers on a tree built fresh for each test under a unique temporary folder,
''' which Dispose deletes: src holds a.txt (3 bytes), sub/b.txt (5) and sub/deep/c.txt (2). Tree
''' turns each file into its relative path joined to its content, sorted, so two trees compare equal
''' only with the same files and texts. Expected sizes are 3 + 5 + 2 = 10 with subfolders and 3
''' without. A copy with True as the third argument reproduces the tree, and copying again with
''' False onto the files still in the destination gives False. The log test uses a unique
''' LogFileFileName in My Documents, expects lines of timestamp, " -- " and text, and restores the
''' name in Finally.
''' </summary>
Public Class FolderTests
    Implements IDisposable

    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "fenleren-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Source As String = Path.Combine(Root, "src")

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Source, "sub", "deep"))
        File.WriteAllText(Path.Combine(Source, "a.txt"), "aaa")
        File.WriteAllText(Path.Combine(Source, "sub", "b.txt"), "bbbbb")
        File.WriteAllText(Path.Combine(Source, "sub", "deep", "c.txt"), "cc")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
    End Sub

    Private Shared Function Tree(ByVal Folder As String) As String()
        Return Directory.GetFiles(Folder, "*", SearchOption.AllDirectories).Select(Function(F) F.Substring(Folder.Length) & "=" & File.ReadAllText(F)).OrderBy(Function(F) F).ToArray()
    End Function

    <Fact>
    Public Sub GtRecursiveCopyFilesKeepsTheTreeShape()
        Dim Destination As String = Path.Combine(Root, "dst")
        Assert.True(GtRecursiveCopyFiles(Source, Destination, True))
        Assert.Equal(Tree(Source), Tree(Destination))
        File.Delete(Path.Combine(Destination, "a.txt"))
        Assert.False(GtRecursiveCopyFiles(Source, Destination, False))
    End Sub

    <Fact>
    Public Sub GtGetFolderSizeWithAndWithoutSubFolders()
        Assert.Equal(10L, GtGetFolderSize(Source))
        Assert.Equal(3L, GtGetFolderSize(Source, False))
    End Sub

    <Fact>
    Public Sub GtDeleteFolderRecursiveRemovesTheTree()
        Assert.True(GtDeleteFolderRecursive(New DirectoryInfo(Source)))
        Assert.False(Directory.Exists(Source))
    End Sub

    <Fact>
    Public Sub WriteLineToLogAppendsATimestampedLineInMyDocuments()
        Dim OldName As String = LogFileFileName
        LogFileFileName = "fenleren-test-" & Guid.NewGuid().ToString("N") & ".txt"
        Dim LogFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), LogFileFileName)
        Try
            WriteLineToLog("first")
            WriteLineToLog("second")
            Dim Lines() As String = File.ReadAllLines(LogFile)
            Assert.Equal(2, Lines.Length)
            Dim Parts() As String = Lines(1).Split({" -- "}, StringSplitOptions.None)
            Assert.Equal("second", Parts(1))
            Assert.InRange(DateTime.Parse(Parts(0)), Now.AddMinutes(-1), Now.AddMinutes(1))
        Finally
            File.Delete(LogFile)
            LogFileFileName = OldName
        End Try
    End Sub
End Class
