Imports System.Runtime.InteropServices

<Serializable()>
Public Module Win32Functions

    ' The CreateHardLink API reference:
    ' http://msdn.microsoft.com/en-us/library/windows/desktop/aa363860(v=vs.85).aspx
    'Creates a hard link between an existing file and a new file. This function is only supported on the 
    'NTFS file system, and only for files, not directories.
    '
    'Parameters
    '  lpFileName [in]
    '    The name of the new file. This parameter cannot specify the name of a directory.
    '  lpExistingFileName [in]
    '    The name of the existing file. If there is a symbolic link in the path, it is followed. 
    '  lpSecurityAttributes [in]
    '    Reserved; must be NULL.
    '
    'Return value
    'Returns nonzero if the function succeeds or 0 if it fails. To get extended error information, call GetLastError.

    <DllImport("kernel32.dll", EntryPoint:="CreateHardLink", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Function CreateHardLink(ByVal lpFileName As String, ByVal lpExistingFileName As String, ByVal lpSecurityAttributes As IntPtr) As Boolean

    End Function

    ''' <summary>
    ''' When bFailIfExists is True, an existing target makes the call return False instead of being
    ''' overwritten; the cause is then in Marshal.GetLastWin32Error.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="CopyFile", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Public Function CopyFile(ByVal lpExistingFileName As String, ByVal lpNewFileName As String, ByVal bFailIfExists As Boolean) As Boolean

    End Function

    ''' <summary>
    ''' A failure, such as a missing file, returns -1 rather than throwing, so check for it before
    ''' testing attribute bits.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="GetFileAttributes", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Public Function GetFileAttributes(ByVal lpFileName As String) As Integer

    End Function

End Module
