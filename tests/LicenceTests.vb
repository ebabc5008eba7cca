''' <summary>
''' Tests the licence checks inside a fresh temporary folder made the current directory for each
''' test, then restored and deleted, so the licence file fase.sydarex is written there.
''' CheckLicence's timer polls every 200 ms and closes only forms with a private msgbox_text field,
''' so IL can return while its messages are recorded in order. With no file, IL("FASE50") gives
''' False after one message starting "Cannot find license file!", Li() equals ILm14, liv() is False
''' and LiF() is empty. The file text "1,2,3,4" gives one corruption message, and passing True as
''' well gives two messages, the second "Test version expired". Vl accepts "1,2,3,25", where 25 = 6
''' Xor 31, and rejects "1,2,3,6".
''' </summary>
Public Class LicenceTests
    Implements IDisposable

    Private ReadOnly OldDirectory As String = Environment.CurrentDirectory
    Private ReadOnly WorkDirectory As String = Path.Combine(Path.GetTempPath(), "fenleren-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(WorkDirectory)
        Environment.CurrentDirectory = WorkDirectory
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = OldDirectory
        Directory.Delete(WorkDirectory, True)
    End Sub

    ' Runs IL while a timer closes each "License Manager" message box, and gives IL's answer and the texts shown.
    Private Shared Function CheckLicence(ByVal Check As Func(Of Boolean), ByVal Shown As List(Of String)) As Boolean
        Using Closer As New Timer With {.Interval = 200}
            AddHandler Closer.Tick, Sub()
                                        For Each OpenForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                            Dim TextField As FieldInfo = OpenForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                            If TextField IsNot Nothing Then
                                                Shown.Add(CStr(TextField.GetValue(OpenForm)))
                                                OpenForm.Close()
                                            End If
                                        Next
                                    End Sub
            Closer.Start()
            Return Check()
        End Using
    End Function

    <Fact>
    Public Sub ILRefusesWithoutLicenceFileCorruptFileAndExpiredTestVersion()
        Dim Shown As New List(Of String)
        Assert.False(CheckLicence(Function() IL("FASE50"), Shown))
        Assert.StartsWith("Cannot find license file!", Assert.Single(Shown))
        Assert.Equal(ILm14, Li())
        Assert.False(liv())
        Assert.Equal("", LiF())

        Shown.Clear()
        File.WriteAllText("fase.sydarex", "1,2,3,4")
        Assert.False(CheckLicence(Function() IL("FASE50"), Shown))
        Assert.Equal("License file corrupted, contact support.", Assert.Single(Shown))

        Shown.Clear()
        Assert.False(CheckLicence(Function() IL("FASE50", True), Shown))
        Assert.Equal(2, Shown.Count)
        Assert.Equal("Test version expired", Shown(1))
    End Sub

    <Fact>
    Public Sub VlChecksTheChecksum()
        Assert.True(Vl("1,2,3," & (6 Xor 31)))
        Assert.False(Vl("1,2,3,6"))
    End Sub
End Class
