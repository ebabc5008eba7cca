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
    End Sub
End Class
