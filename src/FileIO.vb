Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles

''' <summary>
''' The Windows file API that opens the HID device.
''' </summary>
Public Module FileIO

    ''' <summary>
    ''' Share flags let other handles keep reading and writing the device while this one is open.
    ''' </summary>
    Public Const FILE_SHARE_READ As Int32 = &H1
    Public Const FILE_SHARE_WRITE As Int32 = &H2
    ''' <summary>
    ''' In Visual Basic &amp;H80000000 is a negative Int32, but the bit pattern passed to the API is
    ''' unchanged.
    ''' </summary>
    Public Const GENERIC_READ As Int32 = &H80000000
    Public Const GENERIC_WRITE As Int32 = &H40000000
    Public Const OPEN_EXISTING As Int32 = 3

    Public Declare Auto Function CreateFile Lib "kernel32" (ByVal lpFileName As String, ByVal dwDesiredAccess As Int32, ByVal dwShareMode As Int32, ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As Int32, ByVal dwFlagsAndAttributes As Int32, ByVal hTemplateFile As IntPtr) As SafeFileHandle

End Module
