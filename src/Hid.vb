Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles

''' <summary>
''' The Windows HID API (hid.dll) that SerialHID calls.
''' </summary>
Public Class Hid

    ''' <summary>
    ''' HidP_GetCaps returns a status code rather than a Boolean, and only this value counts as
    ''' success in GetDeviceCapabilities.
    ''' </summary>
    Private Const HIDP_STATUS_SUCCESS As Int32 = &H110000

    ''' <summary>
    ''' Sequential layout keeps the fields in the order of the native structure; the API expects
    ''' Size to hold the structure's byte size before HidD_GetAttributes is called.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure HIDD_ATTRIBUTES
        Public Size As Int32
        Public VendorID As UShort
        Public ProductID As UShort
        Public VersionNumber As UShort
    End Structure

    ''' <summary>
    ''' Five UShort fields plus the 27-element array give 32 UShorts, 64 bytes, the size
    ''' HidP_GetCaps writes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure HIDP_CAPS
        Public Usage As UShort
        Public UsagePage As UShort
        Public InputReportByteLength As UShort
        Public OutputReportByteLength As UShort
        Public FeatureReportByteLength As UShort
        ' Reserved(17), then the counts of link nodes, button, value and data index capabilities.
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=27)> Public Reserved() As UShort
    End Structure

    ''' <summary>
    ''' Public instance fields; nothing in this class assigns them, so they hold whatever a caller
    ''' stores.
    ''' </summary>
    Public DeviceAttributes As HIDD_ATTRIBUTES
    Public Capabilities As HIDP_CAPS

    Public Declare Sub HidD_GetHidGuid Lib "hid.dll" (ByRef HidGuid As System.Guid)
    Public Declare Function HidD_GetAttributes Lib "hid.dll" (ByVal HidDeviceObject As SafeFileHandle, ByRef Attributes As HIDD_ATTRIBUTES) As Boolean
    Private Declare Function HidD_GetPreparsedData Lib "hid.dll" (ByVal HidDeviceObject As SafeFileHandle, ByRef PreparsedData As IntPtr) As Boolean
    Private Declare Function HidD_FreePreparsedData Lib "hid.dll" (ByVal PreparsedData As IntPtr) As Boolean
    Private Declare Function HidP_GetCaps Lib "hid.dll" (ByVal PreparsedData As IntPtr, ByRef Capabilities As HIDP_CAPS) As Int32
    Private Declare Function HidD_GetNumInputBuffers Lib "hid.dll" (ByVal HidDeviceObject As SafeFileHandle, ByRef NumberBuffers As Int32) As Boolean
    Private Declare Function HidD_FlushQueue Lib "hid.dll" (ByVal HidDeviceObject As SafeFileHandle) As Boolean
    Private Declare Function HidD_SetOutputReport Lib "hid.dll" (ByVal HidDeviceObject As SafeFileHandle, ByVal lpReportBuffer() As Byte, ByVal ReportBufferLength As Int32) As Boolean
    Private Declare Function HidD_GetInputReport Lib "hid.dll" (ByVal HidDeviceObject As SafeFileHandle, ByVal lpReportBuffer() As Byte, ByVal ReportBufferLength As Int32) As Boolean

    ''' <summary>
    ''' Preparsed data is freed only when it was obtained; if that first call fails the zeroed caps
    ''' come back with no log, and if HidP_GetCaps fails the error is logged but caps is still
    ''' returned.
    ''' </summary>
    Public Function GetDeviceCapabilities(ByVal hidHandle As SafeFileHandle) As HIDP_CAPS
        Dim preparsedData As IntPtr
        Dim caps As New HIDP_CAPS

        If HidD_GetPreparsedData(hidHandle, preparsedData) Then
            If HidP_GetCaps(preparsedData, caps) <> HIDP_STATUS_SUCCESS Then
                Log.logMsg(LogMsg.ERRORS, "HID: failed to read the capabilities.")
            End If
            HidD_FreePreparsedData(preparsedData)
        End If
        Return caps
    End Function

    ''' <summary>
    ''' Hex gives upper-case digits without leading zeros, so PadLeft brings each to four: UsagePage
    ''' 1 and Usage 6 give "usage page [&amp;0001] usage [&amp;0006]".
    ''' </summary>
    Public Function GetHidUsage(ByVal caps As HIDP_CAPS) As String
        Return "usage page [&" & Hex(caps.UsagePage).PadLeft(4, "0"c) & "] usage [&" & Hex(caps.Usage).PadLeft(4, "0"c) & "]"
    End Function

    Public Function GetNumberOfInputBuffers(ByVal hidHandle As SafeFileHandle, ByRef numberOfInputBuffers As Int32) As Boolean
        Return HidD_GetNumInputBuffers(hidHandle, numberOfInputBuffers)
    End Function

    Public Function FlushQueue(ByVal hidHandle As SafeFileHandle) As Boolean
        Return HidD_FlushQueue(hidHandle)
    End Function

    ''' <summary>
    ''' The whole array goes to the device, and the HID API takes its first byte as the report ID,
    ''' so the array must be sized to the full output report.
    ''' </summary>
    Public Function SendOutputReportViaControlTransfer(ByVal hidHandle As SafeFileHandle, ByVal outputReportBuffer() As Byte) As Boolean
        Return HidD_SetOutputReport(hidHandle, outputReportBuffer, outputReportBuffer.Length)
    End Function

    ''' <summary>
    ''' The array's length is the requested report size, and on True the report has been written
    ''' into it in place.
    ''' </summary>
    Public Function GetInputReportViaControlTransfer(ByVal hidHandle As SafeFileHandle, ByVal inputReportBuffer() As Byte) As Boolean
        Return HidD_GetInputReport(hidHandle, inputReportBuffer, inputReportBuffer.Length)
    End Function

End Class
