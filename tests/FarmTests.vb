''' <summary>
''' Tests the farm helpers against a temporary farm file with one server, CTX01 of edition
''' Enterprise, and a folder Farm holding Sales (which holds East) and HR; each test points
''' METAFRAME_FARM at it, and Dispose clears the variable and deletes the file. GetFarmVersion is
''' checked through the CurVer key under HKEY_CLASSES_ROOT: a value ending in .7 gives 45, one
''' ending in .9 gives 0, and a deleted key gives 0. With the variable cleared, ConnectToFarm gives
''' Nothing and GetServerEdition gives its error text, as for an unknown server. ScanFolders must
''' give the DNs lower-cased in the order farm, farm/sales/east, farm/sales, farm/hr.
''' </summary>
Public Class FarmTests
    Implements IDisposable

    Private ReadOnly FarmFile As String = Path.GetTempFileName()

    Public Sub New()
        File.WriteAllText(FarmFile, "<Farm><Server Name=""CTX01"" Edition=""Enterprise"" />" &
            "<Folder DN=""Farm""><Folder DN=""Farm/Sales""><Folder DN=""Farm/Sales/East"" /></Folder><Folder DN=""Farm/HR"" /></Folder></Farm>")
        Environment.SetEnvironmentVariable("METAFRAME_FARM", FarmFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("METAFRAME_FARM", Nothing)
        File.Delete(FarmFile)
    End Sub

    <Fact>
    Public Sub GetFarmVersionReadsCurVer()
        Using Key As RegistryKey = Registry.ClassesRoot.CreateSubKey("MetaFrameCOM.MetaFrameFarm\CurVer")
            Key.SetValue("", "MetaFrameCOM.MetaFrameFarm.7")
            Assert.Equal(45, GetFarmVersion())
            Key.SetValue("", "MetaFrameCOM.MetaFrameFarm.9")
            Assert.Equal(0, GetFarmVersion())
        End Using
        Registry.ClassesRoot.DeleteSubKeyTree("MetaFrameCOM.MetaFrameFarm")
        Assert.Equal(0, GetFarmVersion())
    End Sub

    <Fact>
    Public Sub ConnectToFarmGivesNothingWhenUnreachable()
        Assert.NotNull(ConnectToFarm())
        Environment.SetEnvironmentVariable("METAFRAME_FARM", Nothing)
        Assert.Null(ConnectToFarm())
        Assert.Equal("Error while getting server edition...", GetServerEdition("CTX01"))
    End Sub

    <Fact>
    Public Sub GetServerEditionOfKnownAndUnknownServers()
        Assert.Equal("Enterprise", GetServerEdition("CTX01"))
        Assert.Equal("Error while getting server edition...", GetServerEdition("CTX99"))
    End Sub

    <Fact>
    Public Sub ScanFoldersGivesEveryFolderLowerCaseOnce()
        Dim Folders As Collection = ScanFolders(ConnectToFarm().RootFolder)
        Assert.Equal({"farm", "farm/sales/east", "farm/sales", "farm/hr"}, Folders.Cast(Of String)())
    End Sub
End Class
