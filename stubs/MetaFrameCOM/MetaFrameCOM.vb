' Plain stand-in for the farm's COM SDK (MetaFrameCOM), which can't be had here.
' It reads the farm from the XML file whose path is in the environment variable METAFRAME_FARM:
' <Farm><Server Name="..." Edition="..." /><Folder DN="..."><Folder DN="..." /></Folder></Farm>

Public Enum MetaFrameObjectType
    MetaFrameWinFarmObject
    MetaFrameWinSrvObject
End Enum

Public Interface IMetaFrameWinServer5
    ReadOnly Property MPSEdition As String
End Interface

Public Class MetaFrameFarm
    Private FarmFile As XElement

    ''' <summary>
    ''' In this stub ObjectType is ignored here and in GetServer, and the farm comes from a file;
    ''' the real MetaFrameFarm.Initialize sets up a live farm object of the given type.
    ''' </summary>
    Public Sub Initialize(ByVal ObjectType As MetaFrameObjectType)
        Dim FileName As String = Environment.GetEnvironmentVariable("METAFRAME_FARM")
        If String.IsNullOrEmpty(FileName) OrElse Not IO.File.Exists(FileName) Then
            Throw New COMException("The farm can't be reached: METAFRAME_FARM names no farm file.")
        End If
        FarmFile = XElement.Load(FileName)
    End Sub

    Public Function GetServer(ByVal ObjectType As MetaFrameObjectType, ByVal ServerName As String) As IMetaFrameWinServer5
        For Each ServerElement As XElement In FarmFile.Elements("Server")
            If String.Equals(CStr(ServerElement.Attribute("Name")), ServerName, StringComparison.OrdinalIgnoreCase) Then
                Return New MetaFrameServer(CStr(ServerElement.Attribute("Edition")))
            End If
        Next
        Throw New COMException("The farm holds no server " & ServerName & ".")
    End Function

    ' The farm's root folder: the top-level Folder element of the farm file.
    Public ReadOnly Property RootFolder As MetaFrameFolder
        Get
            Return New MetaFrameFolder(FarmFile.Element("Folder"))
        End Get
    End Property

    Private Class MetaFrameServer
        Implements IMetaFrameWinServer5
        Private ReadOnly Edition As String

        Public Sub New(ByVal Edition As String)
            Me.Edition = Edition
        End Sub

        Public ReadOnly Property MPSEdition As String Implements IMetaFrameWinServer5.MPSEdition
            Get
                Return Edition
            End Get
        End Property
    End Class
End Class

Public Class MetaFrameFolder
    Private ReadOnly FolderElement As XElement

    Friend Sub New(ByVal FolderElement As XElement)
        Me.FolderElement = FolderElement
    End Sub

    Public ReadOnly Property FolderDN As String
        Get
            Return CStr(FolderElement.Attribute("DN"))
        End Get
    End Property

    Public ReadOnly Property SubFolders As IEnumerable(Of MetaFrameFolder)
        Get
            Return FolderElement.Elements("Folder").Select(Function(Child) New MetaFrameFolder(Child)).ToList()
        End Get
    End Property
End Class
