Imports MetaFrameCOM
Imports System.Runtime.InteropServices
Imports System.Net.Sockets
Imports System.IO
Imports System.Net

Public Module FenleRen

    ''' <summary>
    ''' Bare file name for WriteLineToLog; that method always places it in the user's My Documents
    ''' folder, so changing this value renames the log without moving it.
    ''' </summary>
    Public LogFileFileName As String = "fase_log.txt"

    ''' <summary>
    ''' Mirrors the native SHELLEXECUTEINFO layout field for field, so the field order and types
    ''' must stay as they are for ShellExecuteEx to read the structure correctly.
    ''' </summary>
    Private Structure ShellExecuteInfo
        Public cbSize As Integer
        Public fMask As Integer
        Public hwnd As IntPtr
        <MarshalAs(UnmanagedType.LPTStr)> Public lpVerb As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpFile As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpParameters As String
        <MarshalAs(UnmanagedType.LPTStr)> Public lpDirectory As String
        Public nShow As Integer
        Public hInstApp As IntPtr
        Public lpIDList As IntPtr
        <MarshalAs(UnmanagedType.LPTStr)> Public lpClass As String
        Public hkeyClass As IntPtr
        Public dwHotKey As Integer
        Public hIcon As IntPtr
        Public hProcess As IntPtr
    End Structure

    ''' <summary>
    ''' SW_SHOW and SEE_MASK_INVOKEIDLIST values passed to ShellExecuteEx by GtShowProperties; the
    ''' mask lets the shell run a verb such as "properties" that the file's type does not register
    ''' itself.
    ''' </summary>
    Public Const Sw_Show As Short = 5
    Public Const See_Mask_InvokeIdList As Short = &HC

    <DllImport("Shell32", _
    CharSet:=CharSet.Auto, _
    SetLastError:=True)> _
    Private Function ShellExecuteEx(ByRef lpExecInfo As ShellExecuteInfo) As Boolean
    End Function


    Public Const Lvm_First As Integer = &H1000
    ''' <summary>
    ''' LVM_GETCOUNTPERPAGE works out to &amp;H1000 + 40 = &amp;H1028 and is sent by
    ''' GtGetVisibleItemsCount.
    ''' </summary>
    Public Const Lvm_GetCountPerPage As Integer = Lvm_First + 40

    <DllImport("User32", _
        CharSet:=CharSet.Auto, _
        SetLastError:=True)> _
        Public Function SendMessage( _
            ByVal hwnd As IntPtr, _
            ByVal msg As Integer, _
            ByVal wParam As Integer, _
            ByVal lParam As Integer) As Integer
    End Function


    ''' <summary>
    ''' For WM_CHANGEUISTATE, the UIS_ action goes in the low word of wParam and the UISF_ flags go
    ''' in the high word; WordConverter.MakeLong can build that value.
    ''' </summary>
    Public Const WM_CHANGEUISTATE As Integer = &H127

    Public Const UIS_SET As Integer = 1
    Public Const UIS_CLEAR As Integer = 2

    Public Const UISF_HIDEFOCUS As Short = &H1
    Public Const UISF_HIDEACCEL As Short = &H2
    Public Const UISF_ACTIVE As Short = &H4

    ''' <summary>
    ''' Relative path, so it resolves against the process's current directory. IL replaces it with
    ''' the file picked when Shift is held.
    ''' </summary>
    Private lF As String = "fase.sydarex"

    ''' <summary>
    ''' Licence fields that IL fills from the decoded file and that Li formats. The defaults below
    ''' are what Li would show before a successful load, but Li shows them only when Lv is True.
    ''' </summary>
    Private lMv As String = ""
    Private lD As String = "1-2000 (month-year)"
    Private lMo As Integer = 1
    Private lY As Integer = 2000
    Private lN As String = ""
    Private lC As String = ""
    Private lA As String = ""
    Private lFa As String = ""
    Private lE As String = ""
    Private lR As String = ""

    ''' <summary>
    ''' Shared licence state: IL sets it, and Li and liv read it, so IL must run first or every
    ''' caller sees an unlicensed result.
    ''' </summary>
    Private Lv As Boolean = False

    Private iLm1 As String = ".NET framework version error, error code 807."
    Private iLm2 As String = ".NET framework version error, error code 806."
    Private iLm3 As String = "This is a Beta version and may contain bugs! " & vbCrLf & "Report any bugs on www.sydarex.example/forum!"
    Private iLm4 As String = "Test version expired"
    Private iLm5 As String = "Sydarex License File (*.sydarex)|*.sydarex"
    Private iLm6 As String = "License file corrupted, contact support."
    Private iLm7 As String = "The license is not for this product/version." & vbCrLf & "Visit www.sydarex.example to obtain the correct license."
    Private iLm8 As String = "License expired!"
    Private iLm9 As String = "Cannot find license file!" & vbCrLf & "Go to www.sydarex.example to obtain a license!" & vbCrLf & "The software will now run with limited functionality."
    ''' <summary>
    ''' Placeholders {0} to {6} receive lD, lN, lC, lFa, lE, lR and lMv, in the argument order Li
    ''' uses.
    ''' </summary>
    Private iLm11 As String = "License is valid; Date: {0}" & vbCrLf & " Name: {1}" & vbCrLf & " Company: {2}" & vbCrLf & " Farm: {3}" & vbCrLf & " Email: {4}" & vbCrLf & " License Date: {5}" & vbCrLf & " Product: {6}"
    Private iLm12 As String = "Select license file"
    Private iLm13 As String = "License is valid; Date: {0} Name: {1} Company: {2} Farm: {3} Email: {4} License Date: {5} Product: {6}"

    Public ILm14 As String = "Unlicensed - get a license at www.sydarex.example"

    Private iLm15 As String = "Cannot find license file!" & vbCrLf & "Go to options, settings, license or www.sydarex.example to obtain a license!" & vbCrLf & "The software will now run with limited functionality."

    Private Declare Auto Function GetWindowLong Lib "user32.dll" Alias "GetWindowLong" (ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer

    ''' <summary>
    ''' Reads the default value under the farm class's CurVer registry key and maps the version
    ''' suffix: .1 to .4 give 2, .5 gives 3, .6 gives 4, .7 gives 45 and .8 gives 5. Any other
    ''' suffix gives 0.
    ''' </summary>
    Public Function GetFarmVersion() As Integer
        Try
            ' If the key is absent, GetValue returns Nothing and ToString throws; the Catch turns
            ' that into 0, the same as an unknown version.
            Dim MfpVersion As String = My.Computer.Registry.GetValue("HKEY_CLASSES_ROOT\MetaFrameCOM.MetaFrameFarm\CurVer", "", Nothing).ToString.ToLower
            If MfpVersion = "MetaFrameCOM.MetaFrameFarm.1".ToLower Then
                Return 2
            ElseIf MfpVersion = "MetaFrameCOM.MetaFrameFarm.2".ToLower Then
                Return 2
            ElseIf MfpVersion = "MetaFrameCOM.MetaFrameFarm.3".ToLower Then
                Return 2
            ElseIf MfpVersion = "MetaFrameCOM.MetaFrameFarm.4".ToLower Then
                Return 2
            ElseIf MfpVersion = "MetaFrameCOM.MetaFrameFarm.5".ToLower Then
                Return 3
            ElseIf MfpVersion = "MetaFrameCOM.MetaFrameFarm.6".ToLower Then
                Return 4
            ElseIf MfpVersion = "MetaFrameCOM.MetaFrameFarm.7".ToLower Then
                Return 45
            ElseIf MfpVersion = "MetaFrameCOM.MetaFrameFarm.8".ToLower Then
                Return 5
            Else
                Return 0
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Has no declared return type, so it returns Object: either the server's MPSEdition or the
    ''' error text. A farm that fails to connect arrives here as Nothing, so GetServer throws and
    ''' the error text is returned.
    ''' </summary>
    Public Function GetServerEdition(ByVal ServerName As String)
        Try
            Dim farm As MetaFrameCOM.MetaFrameFarm = ConnectToFarm()
            Dim srv As IMetaFrameWinServer5 = farm.GetServer(MetaFrameObjectType.MetaFrameWinSrvObject, ServerName)
            Return srv.MPSEdition
        Catch ex As Exception
            Return "Error while getting server edition..."
        End Try

    End Function

    ''' <summary>
    ''' Returns Nothing when Initialize raises a COMException, and callers must check for that. The
    ''' constructor sits outside the Try, so its exceptions reach the caller.
    ''' </summary>
    Public Function ConnectToFarm() As MetaFrameCOM.MetaFrameFarm
        Dim farm As New MetaFrameCOM.MetaFrameFarm()
        Try
            farm.Initialize(MetaFrameObjectType.MetaFrameWinFarmObject)
        Catch ex As System.Runtime.InteropServices.COMException
            farm = Nothing
        End Try
        Return farm
    End Function
    ''' <summary>
    ''' Walks depth-first, so every descendant of a subfolder is added before the subfolder itself.
    ''' Keys and values are the lower-cased folder DN.
    ''' </summary>
    Public Sub ScanSubFolders(ByVal ParentFolder As MetaFrameCOM.MetaFrameFolder, ByVal FolderCollection As Collection)
        Dim MySubFolder As MetaFrameCOM.MetaFrameFolder
        For Each MySubFolder In ParentFolder.SubFolders
            ScanSubFolders(MySubFolder, FolderCollection)
            ' Collection.Add throws on a duplicate key, so this check keeps a DN that has already
            ' been seen from raising an error.
            If Not FolderCollection.Contains(MySubFolder.FolderDN) Then
                FolderCollection.Add(MySubFolder.FolderDN.ToLower, MySubFolder.FolderDN.ToLower)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the root's DN first, followed by all nested folder DNs as ScanSubFolders collects
    ''' them, each lower-cased.
    ''' </summary>
    Public Function ScanFolders(ByVal RootFolder As MetaFrameCOM.MetaFrameFolder) As Collection
        Dim FolderCollection As New Collection()
        FolderCollection.Add(RootFolder.FolderDN.ToLower, RootFolder.FolderDN.ToLower)
        ScanSubFolders(RootFolder, FolderCollection)
        Return (FolderCollection)
    End Function

    ''' <summary>
    ''' Runs several gates in order: future access times on the system drive's top-level entries,
    ''' the test-version expiry, the file checksum, decoding, the product name and the licence
    ''' expiry. Any failed gate shows a message and returns False. Only a file that passes every
    ''' gate and does not carry the placeholder name leaves Lv True.
    ''' </summary>
    Public Function IL(ByVal ProductName As String, Optional ByVal TestVersion As Boolean = False, Optional ByVal TestVersionExpYear As Integer = 2008, Optional ByVal TestVersionExpMonth As Integer = 12) As Boolean
        Dim LicenseCheckSum As System.Int32

        ' Reset first so that a failed call clears any licence loaded by an earlier call; Li and
        ' liv depend on this.
        Lv = False

        Dim di1 As New IO.DirectoryInfo(System.Environment.GetEnvironmentVariable("SystemDrive") & "\")

        For Each DirForHax As DirectoryInfo In di1.GetDirectories("*.*", SearchOption.TopDirectoryOnly)
            ' A last access time later than the current clock means the clock is behind an earlier
            ' recorded time, so the check stops at the first such entry. Holding Shift also shows
            ' which entry tripped it.
            If DirForHax.LastAccessTime > Now Then
                MsgBox(iLm1, MsgBoxStyle.Exclamation, "License Manager")
                If My.Computer.Keyboard.ShiftKeyDown Then
                    MsgBox(DirForHax.Name)
                End If
                Return (False)
            End If
        Next

        For Each FileForHax As FileInfo In di1.GetFiles("*.*", SearchOption.TopDirectoryOnly)
            If FileForHax.LastAccessTime > Now Then
                MsgBox(iLm2, MsgBoxStyle.Exclamation, "License Manager")
                If My.Computer.Keyboard.ShiftKeyDown Then
                    MsgBox(FileForHax.Name)
                End If
                Return (False)
            End If
        Next

        If TestVersion Then
            MsgBox(iLm3, MsgBoxStyle.Exclamation, "License Manager")
            ' The test build runs through month TestVersionExpMonth of TestVersionExpYear. With
            ' the defaults it is rejected in any later year, or in the same year once the month is
            ' past 12.
            Select Case Now.Year
                Case Is > TestVersionExpYear
                    MsgBox(iLm4, MsgBoxStyle.Exclamation, "License Manager")
                    Return (False)
                Case TestVersionExpYear
                    If Now.Month > TestVersionExpMonth Then
                        MsgBox(iLm4, MsgBoxStyle.Exclamation, "License Manager")
                        Return (False)
                    End If
            End Select
        End If

        Dim oFileDialog5 As OpenFileDialog
        Dim InputString As String
        Dim BuffPos As Integer

        Dim aLicenseString() As String = {"", 1}
        Dim byArray() As Byte

        ' Holding Shift while IL starts lets the user choose another licence file; cancelling
        ' keeps the current lF.
        If My.Computer.Keyboard.ShiftKeyDown Then
            oFileDialog5 = New OpenFileDialog
            With oFileDialog5
                .Filter = iLm5
                .InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
                .RestoreDirectory = False
                .Title = iLm12
                .ValidateNames = True
                .Multiselect = False
                .FileName = ""
            End With

            If oFileDialog5.ShowDialog = DialogResult.OK Then
                lF = oFileDialog5.FileName
            End If

        End If

        If File.Exists(lF) Then

            Dim sr As StreamReader

            Try
                sr = New StreamReader(lF)
                InputString = sr.ReadToEnd()
                sr.Close()
                ' The file is a comma-separated list of numbers: every value except the last is a
                ' byte, and the last is the checksum.
                aLicenseString = InputString.Split(",")
            Catch myException As Exception
                MsgBox(iLm6, MsgBoxStyle.Exclamation, "License Manager")
                Return (False)
            End Try

            ' Sized to the number of values, so the final slot, matching the checksum, is never
            ' filled by the loop. Each value must fit in a Byte, or the conversion throws outside
            ' any Try.
            ReDim byArray(UBound(aLicenseString))

            For BuffPos = 0 To UBound(aLicenseString) - 1
                byArray(BuffPos) = Val(aLicenseString(BuffPos))
                LicenseCheckSum += Val(aLicenseString(BuffPos))
                ' Masking on each step keeps a running byte sum, for example 200 + 100 = 300, and
                ' 300 And &HFF = 44.
                LicenseCheckSum = LicenseCheckSum And &HFF
            Next

            ' The last value XOR 31 must equal the byte sum. For the values 10,20,30 the sum is
            ' 60, so the last value must be 35, because 35 Xor 31 = 60.
            If (LicenseCheckSum <> (Val(aLicenseString(UBound(aLicenseString))) Xor 31)) Then
                MsgBox(iLm6, MsgBoxStyle.Exclamation, "License Manager")
                Return (False)
            End If

            ' Starts with a space, so the first decoded field (the product) carries a leading
            ' space, which is why later comparisons Trim it.
            InputString = " "

            ' Plaintext character i is byte i XOR byte i+800, so the list needs at least 1600 byte
            ' values; fewer raise an out-of-range error here.
            For BuffPos = 0 To 799
                InputString = InputString & Chr(byArray(BuffPos + 800) Xor byArray(BuffPos))
            Next

            ' Expects at least ten "|"-separated fields in the order product, date text, expiry
            ' month, expiry year, name, company, email, farm and licence date. Non-numeric month
            ' or year text makes CInt throw.
            aLicenseString = InputString.Split("|")

            lMv = aLicenseString(0)
            lD = aLicenseString(1)
            lMo = CInt(aLicenseString(2))
            lY = CInt(aLicenseString(3))
            lN = aLicenseString(4)
            lC = aLicenseString(5)
            lA = aLicenseString(6)
            lE = aLicenseString(7)
            lFa = aLicenseString(8)
            lR = aLicenseString(9)

            ' Older product spellings are normalised to the short codes before the comparison with
            ' ProductName, which is case-insensitive and ignores surrounding spaces.
            If lMv.Trim.ToLower = "pau4.0.1.6" Then
                lMv = "FASE40"
            End If

            If lMv.Trim.ToLower = "pau4.5.1.6" Then
                lMv = "FASE45"
            End If


            If lMv.Trim.ToLower = "fase4.0" Then
                lMv = "FASE40"
            End If

            If lMv.Trim.ToLower = "fase4.5" Then
                lMv = "FASE45"
            End If

            If lMv.Trim.ToLower = "fase5.0" Then
                lMv = "FASE50"
            End If

            If ProductName.Trim.ToLower <> lMv.Trim.ToLower Then
                MsgBox(iLm7, MsgBoxStyle.Exclamation, "License Manager")
                If My.Computer.Keyboard.ShiftKeyDown Then
                    MsgBox("Productname: " & ProductName.Trim.Trim & vbCrLf & "Licensename: " & lMv.Trim.ToLower)
                End If
                Return (False)
            End If

            ' Valid through month lMo of year lY: with lMo = 6 the licence fails from month 7 of
            ' that year, and in every later year.
            Select Case Now.Year
                Case Is > lY
                    MsgBox(iLm8, MsgBoxStyle.Exclamation, "License Manager")
                    Return (False)
                Case lY
                    If Now.Month > lMo Then
                        MsgBox(iLm8, MsgBoxStyle.Exclamation, "License Manager")
                        Return (False)
                    End If
            End Select

            ' A file whose name field is the placeholder value passes every check but still leaves
            ' the program unlicensed.
            If lN.Trim.ToLower = "sample person" Then
                Lv = False
            Else
                Lv = True
            End If


        Else
            ' Only the message differs when no file exists; Lv stays False, so IL returns False.
            If ProductName = "FCOM" Then
                MsgBox(iLm15, MsgBoxStyle.Exclamation, "License Manager")
            Else
                MsgBox(iLm9, MsgBoxStyle.Exclamation, "License Manager")
            End If

        End If
        Return (Lv)
    End Function

    ''' <summary>
    ''' Returns the licence summary on several lines or on one, or the unlicensed text when IL has
    ''' not set Lv.
    ''' </summary>
    Public Function Li(Optional ByVal MultiLine As Boolean = False) As String

        If Lv Then
            If MultiLine Then
                Return (String.Format(iLm11, lD, lN, lC, lFa, lE, lR, lMv))
            Else
                Return (String.Format(iLm13, lD, lN, lC, lFa, lE, lR, lMv))
            End If
        Else
            Return (ILm14)
        End If

    End Function

    ''' <summary>
    ''' Applies the same checksum rule as IL to a string without decoding it. An empty string splits
    ''' into one empty value, so the sum is 0 while Val("") Xor 31 is 31, and the result is False.
    ''' </summary>
    Public Function Vl(ByVal LicenseString As String) As Boolean
        Dim LicenseCheckSum As System.Int32
        Dim BuffPos As Integer
        Dim aLicenseString() As String = LicenseString.Split(",")
        Dim byArray(UBound(aLicenseString)) As Byte

        For BuffPos = 0 To UBound(aLicenseString) - 1
            byArray(BuffPos) = Val(aLicenseString(BuffPos))
            LicenseCheckSum += Val(aLicenseString(BuffPos))
            LicenseCheckSum = LicenseCheckSum And &HFF
        Next
        If (LicenseCheckSum = (Val(aLicenseString(UBound(aLicenseString))) Xor 31)) Then
            Return (True)
        Else
            Return (False)
        End If


    End Function

    ''' <summary>
    ''' Reports the Lv result of the last IL call.
    ''' </summary>
    Public Function liv() As Boolean
        Return (Lv)
    End Function

    ''' <summary>
    ''' Returns the farm field from the last decoded licence, and is empty until IL decodes one.
    ''' </summary>
    Public Function LiF() As String
        Return (lFa)
    End Function

    ''' <summary>
    ''' Prefixes the current time in the culture's default format. AppendText creates the file when
    ''' it is missing.
    ''' </summary>
    Public Sub WriteLineToLog(ByVal LineToWrite As String)
        LineToWrite = Now & " -- " & LineToWrite
        Using LogFile As StreamWriter = IO.File.AppendText(My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\" & LogFileFileName)
            LogFile.WriteLine(LineToWrite)
            LogFile.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Sums file lengths, recursing into subfolders when asked. An exception in a folder, such as
    ''' access denied, ends that folder's scan and keeps the partial total; subfolders have their
    ''' own Try, so each fails separately.
    ''' </summary>
    Public Function GtGetFolderSize(ByVal Path As String, Optional ByVal IncludeSubFolders As Boolean = True) As Long
        Dim dirRootInfo As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Path)
        Dim FsoFile As System.IO.FileInfo
        Dim FsoSubDir As System.IO.DirectoryInfo
        Dim FolderSize As Long
        Try
            For Each FsoFile In dirRootInfo.GetFiles()
                FolderSize += FsoFile.Length
            Next

            If (IncludeSubFolders = True) Then
                For Each FsoSubDir In dirRootInfo.GetDirectories()
                    FolderSize += GtGetFolderSize(FsoSubDir.FullName, True)
                Next
            End If
        Catch myExeption As Exception

        End Try
        Return (FolderSize)
    End Function

    ''' <summary>
    ''' Deletes files, then subfolders, then the folder itself, because DirectoryInfo.Delete without
    ''' recursion needs an empty folder. It keeps going after failures and returns False if any item
    ''' was left.
    ''' </summary>
    Public Function GtDeleteFolderRecursive(ByVal ObjDir As System.IO.DirectoryInfo) As Boolean

        GtDeleteFolderRecursive = True

        Dim ObjFile As System.IO.FileInfo
        For Each ObjFile In ObjDir.GetFiles()
            Try
                ' Clearing attributes first allows read-only files to be deleted.
                ObjFile.Attributes = System.IO.FileAttributes.Normal
                System.IO.File.Delete(ObjFile.FullName)
            Catch ex As Exception
                GtDeleteFolderRecursive = False
            End Try
        Next

        Dim ObjSubDir As System.IO.DirectoryInfo
        For Each ObjSubDir In ObjDir.GetDirectories()
            If (Not GtDeleteFolderRecursive(ObjSubDir)) Then
                GtDeleteFolderRecursive = False
            End If
        Next

        ' Fails, and is caught, if an earlier file or subfolder could not be removed, because the
        ' folder is not empty.
        Try
            ObjDir.Attributes = System.IO.FileAttributes.Normal
            ObjDir.Delete()
        Catch ex As Exception
            GtDeleteFolderRecursive = False
        End Try

    End Function

    ''' <summary>
    ''' Returns Object holding a Boolean. It creates the tree depth-first and copies each folder's
    ''' files after its subfolders. Only copy failures are caught; errors from listing or creating
    ''' folders reach the caller.
    ''' </summary>
    Public Function GtRecursiveCopyFiles(ByVal SourceDir As String, ByVal DestDir As String, ByVal OverWrite As Boolean)
        '***************************************************************************************
        'Procedure  : GtRecursiveCopyFiles
        'Description: Copy Files and Directories recursivly
        'Arguments  : ByVal SourceDir As String, ByVal DestDir As String, ByVal OverWrite As Boolean -
        'Returns    : Boolean -
        '***************************************************************************************

        Dim DirList() As String, FileList() As String
        Dim Idx As Integer
        Dim ParentDir As String, CurFile As String
        Dim Pos As Integer

        GtRecursiveCopyFiles = True

        ' Make sure last character is a "\"
        If Not SourceDir.EndsWith(Path.DirectorySeparatorChar) Then
            SourceDir &= Path.DirectorySeparatorChar
        End If
        If Not DestDir.EndsWith(Path.DirectorySeparatorChar) Then
            DestDir &= Path.DirectorySeparatorChar
        End If

        ' First, create all of the directories
        DirList = Directory.GetDirectories(SourceDir)
        ' GetDirectories returns entries without a trailing separator, so the text after the last
        ' separator is the folder's own name; for "C:\src\logs" that is "logs".
        For Idx = 0 To DirList.GetUpperBound(0)
            ' Get name of current directory
            Pos = DirList(Idx).LastIndexOf(Path.DirectorySeparatorChar)
            ParentDir = DirList(Idx).Substring(Pos + 1, DirList(Idx).Length - (Pos + 1))
            Directory.CreateDirectory(DestDir & ParentDir)
            ' Since we know the folder is there, copy files from it
            If (Not GtRecursiveCopyFiles(DirList(Idx), DestDir & ParentDir, OverWrite)) Then
                GtRecursiveCopyFiles = False
            End If
        Next

        ' Then, copy files from the current directory
        FileList = Directory.GetFiles(SourceDir)
        For Idx = 0 To FileList.GetUpperBound(0)
            Pos = FileList(Idx).LastIndexOf(Path.DirectorySeparatorChar)
            CurFile = FileList(Idx).Substring(Pos + 1, FileList(Idx).Length - (Pos + 1))
            ' With OverWrite False, an existing target file makes Copy throw, so the result
            ' becomes False while the other files are still copied.
            Try
                File.Copy(FileList(Idx), DestDir & CurFile, OverWrite)
            Catch myException As Exception
                GtRecursiveCopyFiles = False
            End Try
        Next

    End Function

    ''' <summary>
    ''' When the network is unavailable, no Return runs and the function yields the Boolean default,
    ''' False.
    ''' </summary>
    Public Function GtPing(ByVal HostName As String) As Boolean
        Try
            If My.Computer.Network.IsAvailable = True Then
                If My.Computer.Network.Ping(HostName) Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch myException As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Resolves the host, connects over IPv4 TCP to its first address and reports whether the
    ''' connection was made. Any error yields False, and the socket is always closed in Finally.
    ''' </summary>
    Public Function GtScanPort(ByVal Host As String, ByVal Port As Integer) As Boolean
        Dim tmpSocket As Socket = Nothing
        Dim tmpIPe As IPEndPoint
        Dim tmpResult As Boolean = False
        Try
            tmpSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            tmpIPe = New IPEndPoint(Dns.GetHostEntry(Host).AddressList(0), Port)
            tmpSocket.Connect(tmpIPe)
            With tmpSocket
                .ReceiveTimeout = 1000 '1 second
                .SendTimeout = 1000 '1 second
            End With
            tmpResult = tmpSocket.Connected
        Catch myException As Exception
        Finally
            If tmpSocket IsNot Nothing Then tmpSocket.Close()
        End Try
        Return tmpResult
    End Function


    ''' <summary>
    ''' Any response that arrives without an exception counts as available; WebRequest raises for
    ''' HTTP error statuses, so those give False. The Uri is built outside the Try, so a malformed
    ''' address throws to the caller.
    ''' </summary>
    Public Function GtWebSiteIsAvailable(ByVal linkText As String) As Boolean
        Dim webAddr As New Uri(linkText)
        Dim httpReq As System.Net.WebRequest
        Dim httpRes As System.Net.WebResponse
        Try
            httpReq = System.Net.WebRequest.Create(webAddr)
            httpRes = httpReq.GetResponse()
            httpRes.Close()
            GtWebSiteIsAvailable = True
        Catch myException As Exception
            GtWebSiteIsAvailable = False
        End Try
        httpRes = Nothing
        httpReq = Nothing
        webAddr = Nothing
    End Function

    ''' <summary>
    ''' Asks the shell to run the "properties" verb on the path, which opens its Properties dialog.
    ''' The result is the ShellExecuteEx success flag, returned as Object.
    ''' </summary>
    Public Function GtShowProperties(ByVal FsoName As String, ByVal hWndOwner As Long)
        Dim shInfo As New ShellExecuteInfo
        With shInfo
            ' ShellExecuteEx requires cbSize to hold the marshalled size of the structure.
            .cbSize = Marshal.SizeOf(shInfo)
            .lpVerb = "properties"
            .lpFile = FsoName
            .nShow = Sw_Show
            .fMask = See_Mask_InvokeIdList
        End With
        Return ShellExecuteEx(shInfo)
    End Function

    ''' <summary>
    ''' Returns how many items fit fully in the visible area of a list or details view, as reported
    ''' by the control.
    ''' </summary>
    Public Function GtGetVisibleItemsCount(ByRef listView As System.Windows.Forms.ListView) As Integer
        Return SendMessage(listView.Handle, Lvm_GetCountPerPage, 0, 0)
    End Function

    Public Function GtvScrollBarsVisable(ByRef MyListView As System.Windows.Forms.ListView) As Boolean
        ' Index -16 is GWL_STYLE and &H200000 is WS_VSCROLL, so this tests whether the vertical
        ' scroll bar style bit is set.
        If (GetWindowLong(MyListView.Handle, -16) And &H200000) <> 0 Then
            Return True
        Else
            Return False
        End If
    End Function

End Module

''' <summary>
''' IComparer for ListView.ListViewItemSorter. The caller sets SortColumn and Order and then sorts,
''' and Compare reads both on every call.
''' </summary>
Public Class ListViewColumnSorter
    Implements System.Collections.IComparer
    Private ColumnToSort As Integer
    Private OrderOfSort As SortOrder
    Private ObjectCompare As System.Collections.CaseInsensitiveComparer

    Public Sub New()
        ' Initialize the column to '0'.
        ColumnToSort = 0

        ' Initialize the sort order to 'none'.
        OrderOfSort = SortOrder.None

        ' Initialize the CaseInsensitiveComparer object.
        ObjectCompare = New System.Collections.CaseInsensitiveComparer
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        ' Compares sub-item text case-insensitively. Every item must have a sub-item at
        ' SortColumn, or SubItems throws. Descending negates the result, and None makes all items
        ' equal.
        Dim compareResult As Integer
        Dim listviewX As ListViewItem
        Dim listviewY As ListViewItem

        ' Cast the objects to be compared to ListViewItem objects.
        listviewX = CType(x, ListViewItem)
        listviewY = CType(y, ListViewItem)

        ' Compare the two items.
        compareResult = ObjectCompare.Compare(listviewX.SubItems(ColumnToSort).Text, listviewY.SubItems(ColumnToSort).Text)

        ' Calculate the correct return value based on the object 
        ' comparison.
        If (OrderOfSort = SortOrder.Ascending) Then
            Return compareResult
        ElseIf (OrderOfSort = SortOrder.Descending) Then
            Return (-compareResult)
        Else
            ' Return '0' to indicate that they are equal.
            Return 0
        End If

    End Function

    Public Property SortColumn() As Integer
        Set(ByVal Value As Integer)
            ColumnToSort = Value
        End Set
        Get
            Return ColumnToSort
        End Get
    End Property

    Public Property Order() As SortOrder
        Set(ByVal Value As SortOrder)
            OrderOfSort = Value
        End Set
        Get
            Return OrderOfSort
        End Get
    End Property
End Class

Public Class WordConverter
    ' Supporting structure.
    <StructLayout(LayoutKind.Explicit)> Private Structure DWord
        ''' <summary>
        ''' LoWord shares offset 0 with LongValue, so on little-endian Windows it is the low 16
        ''' bits. MakeLong(&amp;H1234, &amp;H5678) gives &amp;H56781234.
        ''' </summary>
        <FieldOffset(0)> Public LongValue As Integer
        <FieldOffset(0)> Public LoWord As Short
        <FieldOffset(2)> Public HiWord As Short
    End Structure
    ''' <summary>
    ''' One shared buffer serves every call, and each call overwrites it before reading.
    ''' </summary>
    Private Shared m_DWord As DWord

    Public Shared Function MakeLong(ByVal LoWord As Short, _
     ByVal HiWord As Short) As Integer
        m_DWord.LoWord = LoWord
        m_DWord.HiWord = HiWord
        Return (m_DWord.LongValue)
    End Function

    ''' <summary>
    ''' CShort throws OverflowException outside -32768 to 32767, so 40000 fails here; pass the
    ''' wrapped Short value instead.
    ''' </summary>
    Public Shared Function MakeLong(ByVal LoWord As Integer, _
     ByVal HiWord As Integer) As Integer
        Return (MakeLong(CShort(LoWord), CShort(HiWord)))
    End Function

    Public Shared Function LoWord(ByVal LongValue As Integer) As Short
        m_DWord.LongValue = LongValue
        Return (m_DWord.LoWord)
    End Function

    ''' <summary>
    ''' The result is signed: HiWord(&amp;HFFFF0000) returns -1, not 65535.
    ''' </summary>
    Public Shared Function HiWord(ByVal LongValue As Integer) As Short
        m_DWord.LongValue = LongValue
        Return (m_DWord.HiWord)
    End Function
End Class
