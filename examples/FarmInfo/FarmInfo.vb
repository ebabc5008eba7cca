' Example: connects to the farm, prints the farm SDK's version, the edition of each server
' named on the command line and the folder DNs under the farm's root folder.
Module FarmInfo
    Sub Main(ByVal Args() As String)
        Console.WriteLine("Farm version: " & GetFarmVersion())
        Dim Farm As MetaFrameCOM.MetaFrameFarm = ConnectToFarm()
        For Each ServerName As String In Args
            Console.WriteLine(ServerName & ": " & GetServerEdition(ServerName))
        Next
        If Farm Is Nothing Then
            Console.WriteLine("The farm can't be reached.")
            Return
        End If
        For Each FolderDN As String In ScanFolders(Farm.RootFolder)
            Console.WriteLine(FolderDN)
        Next
    End Sub
End Module
