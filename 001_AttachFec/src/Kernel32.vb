Imports System.Text
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles

''' <summary>
''' The kernel32 pipe calls Form1 makes, in the shapes its calls need. WriteFile and ReadFile
''' answer nonzero on success, so their result comes back as a SafeFileHandle that IsInvalid
''' tests. Names, attributes and templates are pointers, so Nothing reaches the native side as
''' null.
''' </summary>
Public Module Kernel32

    ''' <summary>
    ''' Integer fields, so that Len(sa) gives its size.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure SECURITY_ATTRIBUTES
        ''' <summary>
        ''' Set to the structure's size before a call; with three 4-byte fields that size is 12.
        ''' </summary>
        Public nLength As Integer
        Public lpSecurityDescriptor As Integer
        ''' <summary>
        ''' Nonzero lets child processes inherit the handle the call creates; zero keeps the handle
        ''' to this process.
        ''' </summary>
        Public bInheritHandle As Integer
    End Structure

    ''' <summary>
    ''' A share mode of zero lets no other open of the same pipe or file succeed while this handle
    ''' stays open.
    ''' </summary>
    Public Enum EFileShare As Integer
        FILE_SHARE_NONE = 0
    End Enum

    Public Enum ECreationDisposition As Integer
        ''' <summary>
        ''' With this disposition CreateFile fails, rather than creating anything, when no instance
        ''' of the named pipe exists.
        ''' </summary>
        OPEN_EXISTING = 3
    End Enum

    Public Enum EFileAttributes As Integer
        ''' <summary>
        ''' No overlapped flag is combined with this value, so reads and writes on the resulting
        ''' handle block until they finish.
        ''' </summary>
        FILE_ATTRIBUTE_NORMAL = &H80
    End Enum

    ''' <summary>
    ''' Answers True once a pipe instance can be opened within nTimeOut milliseconds; SetLastError
    ''' keeps the cause of a False readable through Marshal.GetLastWin32Error.
    ''' </summary>
    <DllImport("kernel32", CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function WaitNamedPipe(ByVal lpNamedPipeName As String, ByVal nTimeOut As Integer) As Boolean
    End Function

    ''' <summary>
    ''' With CharSet.Ansi the name, such as \\.\pipe\NOSUCHFEC.ipc, goes out as single-byte text; a
    ''' failed open gives a handle whose IsInvalid is True.
    ''' </summary>
    <DllImport("kernel32", CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function CreateFile(ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As EFileShare, _
                               ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As ECreationDisposition, _
                               ByVal dwFlagsAndAttributes As EFileAttributes, ByVal hTemplateFile As IntPtr) As SafeFileHandle
    End Function

    <DllImport("kernel32", CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function WriteFile(ByVal hFile As SafeFileHandle, ByVal lpBuffer As StringBuilder, ByVal nNumberOfBytesToWrite As Integer, _
                              ByRef lpNumberOfBytesWritten As Integer, ByRef lpOverlapped As NativeOverlapped) As SafeFileHandle
    End Function

    <DllImport("kernel32", CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function ReadFile(ByVal hFile As SafeFileHandle, ByVal lpBuffer As StringBuilder, ByVal nNumberOfBytesToRead As Integer, _
                             ByRef lpNumberOfBytesRead As Integer, ByRef lpOverlapped As NativeOverlapped) As SafeFileHandle
    End Function

    ''' <summary>
    ''' lpBytesRead and lpBytesLeftThisMessage go by value, so passing 0 sends null pointers and
    ''' only lpTotalBytesAvail comes back filled.
    ''' </summary>
    <DllImport("kernel32", CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function PeekNamedPipe(ByVal hNamedPipe As SafeFileHandle, ByVal lpBuffer As StringBuilder, ByVal nBufferSize As Integer, _
                                  ByVal lpBytesRead As Integer, ByRef lpTotalBytesAvail As Integer, ByVal lpBytesLeftThisMessage As Integer) As Boolean
    End Function

    ''' <summary>
    ''' IntPtr.Zero as lpName makes an unnamed event; the handle comes back as a bare Integer, not a
    ''' SafeHandle.
    ''' </summary>
    <DllImport("kernel32", CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function CreateEvent(ByRef lpEventAttributes As SECURITY_ATTRIBUTES, ByVal bManualReset As Boolean, _
                                ByVal bInitialState As Boolean, ByVal lpName As IntPtr) As Integer
    End Function

    <DllImport("kernel32", SetLastError:=True)> _
    Public Function CloseHandle(ByVal hObject As SafeFileHandle) As Boolean
    End Function

End Module
