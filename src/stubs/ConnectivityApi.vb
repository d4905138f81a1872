' Stand-in for the phone maker's PC Connectivity API (ConnAPI, CONADeviceManagement,
' CONAFileSystem, CONADefinitions), which talks to a phone, a device this machine does not have.
' It serves one phone whose memory is the folder named by the environment variable NX_PHONE_DIR:
' the phone path \\E:\NetcastXpress\Show is the folder E/NetcastXpress/Show below it. The file
' work is done for real. With no such folder, no phone is connected.

Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Sequential layout makes Marshal.StructureToPtr and PtrToStructure place each field in
''' declaration order at the caller's pointer, which is how the functions below hand results back.
''' </summary>
Public Module CONADefinitions

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)> _
    Public Structure CONAPI_DEVICE
        ''' <summary>
        ''' Marshalled as a pointer to a Unicode string, so StructureToPtr puts an unmanaged copy of
        ''' the text in the caller's buffer.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPWStr)> Public pstrSerialNumber As String
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure CONAPI_FILE_INFO
        Public dlFileSize As Long
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure CONAPI_FOLDER_INFO2
        Public dlFreeMemory As Long
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure CONAPI_FOLDER_CONTENT
        Public iSize As Integer
        ''' <summary>
        ''' CONAGetFolderInfo points this at a CONAPI_FOLDER_INFO2 block that it allocates with
        ''' AllocHGlobal on each call.
        ''' </summary>
        Public pFolderInfo As IntPtr
    End Structure

End Module

Public Module ConnAPI

    ''' <summary>
    ''' Each function here returns one of these two codes: 0 for success, -1 for a refused call or a
    ''' caught error.
    ''' </summary>
    Friend Const CONA_OK As Integer = 0
    Friend Const ECONA_FAILED As Integer = -1

    ' The phone's memory, or Nothing while no phone is connected.
    Friend Function PhoneRoot() As String
        ' The variable is read again on every call, so setting or clearing NX_PHONE_DIR connects
        ' or disconnects the phone at once, with no other state to reset.
        Dim root As String = Environment.GetEnvironmentVariable("NX_PHONE_DIR")
        ' An unset variable, an empty one and a missing folder all mean no phone, and callers test
        ' for Nothing.
        If String.IsNullOrEmpty(root) OrElse Not Directory.Exists(root) Then Return Nothing
        ' An absolute root makes PhonePath results absolute, which the drive-root prefix match in
        ' CONAGetFolderInfo relies on.
        Return Path.GetFullPath(root)
    End Function

    Friend Function SerialNumber() As String
        ' Built from the root path's hash and padded to 15 digits: a hash of -1234 gives
        ' "000000000001234". Each caller in this file checks PhoneRoot before calling this.
        Return Math.Abs(PhoneRoot().GetHashCode()).ToString("D15")
    End Function

    ' \\E:\NetcastXpress with name Show gives <root>/E/NetcastXpress/Show.
    Friend Function PhonePath(ByVal phonePathName As String, ByVal name As String) As String
        ' Path and name are joined, split on both slash kinds, and empty pieces are dropped:
        ' "\\E:\NetcastXpress" with "Show" gives {"E:", "NetcastXpress", "Show"}.
        Dim parts() As String = (phonePathName & "\" & name).Split(New Char() {"\"c, "/"c}, StringSplitOptions.RemoveEmptyEntries)
        ' Only the first piece loses its trailing colon, so "E:" becomes the folder "E".
        If parts.Length > 0 Then parts(0) = parts(0).TrimEnd(":"c)
        ' Rejoined with this system's separator below the root, the trace gives
        ' <root>/E/NetcastXpress/Show.
        Return Path.Combine(PhoneRoot(), String.Join(Path.DirectorySeparatorChar.ToString, parts))
    End Function

    ''' <summary>
    ''' There is nothing to set up, so this succeeds whatever the arguments.
    ''' </summary>
    Public Function CONAInitialize(ByVal version As Integer, ByVal appName As String, ByVal reserved As Object) As Integer
        Return CONA_OK
    End Function

    Public Function CONAUninitialize(ByVal reserved As Integer) As Integer
        Return CONA_OK
    End Function

End Module

Public Module CONADeviceManagement

    ''' <summary>
    ''' Counts the handles issued: the first open gets 1, the next 2, and closing never gives a
    ''' number back.
    ''' </summary>
    Private m_openDM As Integer = 0

    Public Function CONAOpenDM(ByRef hDMHandle As Integer) As Integer
        m_openDM += 1
        hDMHandle = m_openDM
        Return CONA_OK
    End Function

    Public Function CONACloseDM(ByVal hDMHandle As Integer) As Integer
        ' Any positive handle is accepted without being matched against the ones issued.
        If hDMHandle <= 0 Then Return ECONA_FAILED
        Return CONA_OK
    End Function

    Public Function CONAGetDeviceCount(ByVal hDMHandle As Integer, ByRef count As Integer) As Integer
        ' The count is 1 or 0, depending on whether the phone folder exists at the moment of the
        ' call.
        count = If(PhoneRoot() Is Nothing, 0, 1)
        Return CONA_OK
    End Function

    ' Writes the one phone's record into the caller's buffer.
    Public Function CONAGetDevices(ByVal hDMHandle As Integer, ByVal count As Integer, ByVal buffer As IntPtr) As Integer
        ' The caller's buffer must hold one CONAPI_DEVICE. A count below 1, or no phone, fails
        ' before anything is written.
        If PhoneRoot() Is Nothing OrElse count < 1 Then Return ECONA_FAILED
        Dim device As CONAPI_DEVICE
        device.pstrSerialNumber = SerialNumber()
        Marshal.StructureToPtr(device, buffer, False)
        Return CONA_OK
    End Function

End Module

Public Module CONAFileSystem

    ''' <summary>
    ''' The handles now open. Ready looks a handle up here, so a handle that was closed or never
    ''' issued fails.
    ''' </summary>
    Private m_openFS As New List(Of Integer)
    Private m_lastFS As Integer = 0

    Public Function CONAOpenFS(ByVal serial As String, ByRef media As Integer, ByRef hFS As Integer, ByRef deviceID As Integer) As Integer
        ' The serial must match the current folder's serial, so a serial read before NX_PHONE_DIR
        ' changed is refused.
        If PhoneRoot() Is Nothing OrElse serial <> SerialNumber() Then Return ECONA_FAILED
        m_lastFS += 1
        hFS = m_lastFS
        m_openFS.Add(hFS)
        deviceID = 1
        Return CONA_OK
    End Function

    Public Function CONACloseFS(ByVal hFS As Integer) As Integer
        ' Remove returns False for a handle that is not open, so closing a handle a second time
        ' fails.
        Return If(m_openFS.Remove(hFS), CONA_OK, ECONA_FAILED)
    End Function

    Private Function Ready(ByVal hFS As Integer) As Boolean
        ' Both are needed: removing the phone folder makes every call fail, even on an open
        ' handle.
        Return m_openFS.Contains(hFS) AndAlso PhoneRoot() IsNot Nothing
    End Function

    Public Function CONACreateFolder(ByVal hFS As Integer, ByVal folderName As String, ByVal targetPath As String) As Integer
        If Not Ready(hFS) Then Return ECONA_FAILED
        Try
            ' CreateDirectory also makes missing parent folders, and it succeeds when the folder
            ' already exists.
            Directory.CreateDirectory(PhonePath(targetPath, folderName))
            Return CONA_OK
        Catch
            Return ECONA_FAILED
        End Try
    End Function

    ' Options 0 deletes an empty folder only; any other value deletes its files too.
    Public Function CONADeleteFolder(ByVal hFS As Integer, ByVal folderName As String, ByVal options As Integer, ByVal targetPath As String) As Integer
        If Not Ready(hFS) Then Return ECONA_FAILED
        Try
            ' A non-empty folder with options 0, or a missing folder, throws here and becomes a
            ' failure.
            Directory.Delete(PhonePath(targetPath, folderName), options <> 0)
            Return CONA_OK
        Catch
            Return ECONA_FAILED
        End Try
    End Function

    Public Function CONADeleteFile(ByVal hFS As Integer, ByVal fileName As String, ByVal targetPath As String) As Integer
        Dim target As String
        If Not Ready(hFS) Then Return ECONA_FAILED
        target = PhonePath(targetPath, fileName)
        ' A missing file is reported as a failure; File.Delete alone would pass over it silently.
        If Not File.Exists(target) Then Return ECONA_FAILED
        File.Delete(target)
        Return CONA_OK
    End Function

    ' Option 4 copies from this computer to the phone and 16 overwrites; the source is the file
    ' itself or the folder that holds fileName.
    Public Function CONACopyFile(ByVal hFS As Integer, ByVal options As Integer, ByVal fileName As String, ByVal sourcePath As String, ByVal targetPath As String) As Integer
        Dim source As String = sourcePath
        ' Bit 4 is required: options 16 alone is refused, and 20 (4 + 16) copies with overwrite.
        If Not Ready(hFS) Or (options And 4) = 0 Then Return ECONA_FAILED
        ' When sourcePath is not itself a file, it is taken as the folder that holds fileName.
        If Not File.Exists(source) Then source = Path.Combine(sourcePath, fileName)
        Try
            ' With bit 16 clear, an existing target throws. A missing target folder also throws.
            ' Both report failure.
            File.Copy(source, PhonePath(targetPath, fileName), (options And 16) <> 0)
            Return CONA_OK
        Catch
            Return ECONA_FAILED
        End Try
    End Function

    Public Function CONAGetFileInfo(ByVal hFS As Integer, ByVal fileName As String, ByVal fileInfo As IntPtr, ByVal targetPath As String) As Integer
        Dim info As CONAPI_FILE_INFO
        If Not Ready(hFS) Then Return ECONA_FAILED
        Dim target As New FileInfo(PhonePath(targetPath, fileName))
        ' A missing file fails without touching the caller's buffer.
        If Not target.Exists Then Return ECONA_FAILED
        info.dlFileSize = target.Length
        Marshal.StructureToPtr(info, fileInfo, False)
        Return CONA_OK
    End Function

    ''' <summary>
    ''' CONAGetFileInfo allocates nothing, so there is nothing to release here.
    ''' </summary>
    Public Function CONAFreeFileInfoStructure(ByVal fileInfo As IntPtr) As Integer
        Return CONA_OK
    End Function

    ' Fills the caller's folder content with the free space of the drive that holds the folder.
    Public Function CONAGetFolderInfo(ByVal hFS As Integer, ByVal options As Integer, ByVal folderName As String, ByVal targetPath As String, ByVal content As IntPtr, ByVal notify As Object) As Integer
        Dim folder As String
        Dim info As CONAPI_FOLDER_INFO2
        Dim folderContent As CONAPI_FOLDER_CONTENT
        ' Holds the longest drive root matched so far. It starts empty so that the first matching
        ' root always wins.
        Dim mount As String = ""
        If Not Ready(hFS) Then Return ECONA_FAILED
        folder = PhonePath(targetPath, folderName)
        If Not Directory.Exists(folder) Then Return ECONA_FAILED
        ' The drive whose root is the longest prefix of the folder path supplies the free space:
        ' for /tmp/x, a mount at /tmp beats /. With no match, dlFreeMemory stays 0.
        For Each drive As DriveInfo In DriveInfo.GetDrives()
            If folder.StartsWith(drive.RootDirectory.FullName) And drive.RootDirectory.FullName.Length > mount.Length Then
                mount = drive.RootDirectory.FullName
                info.dlFreeMemory = drive.AvailableFreeSpace
            End If
        Next
        ' The caller's iSize is read back and kept; only pFolderInfo is replaced.
        folderContent = CType(Marshal.PtrToStructure(content, GetType(CONAPI_FOLDER_CONTENT)), CONAPI_FOLDER_CONTENT)
        ' A new unmanaged block is allocated on each call, and the caller receives it.
        folderContent.pFolderInfo = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(CONAPI_FOLDER_INFO2)))
        Marshal.StructureToPtr(info, folderContent.pFolderInfo, False)
        Marshal.StructureToPtr(folderContent, content, False)
        Return CONA_OK
    End Function

End Module
