Option Strict Off
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles
Imports Remote_Ctrl.FileIO

''' <summary>
''' Finds the relay board by VID and PID, exchanges HID reports through a FileStream on the device
''' handle, polls status on a timer, and raises readStatus or readRelePosition depending on the
''' record type.
''' </summary>
Public Class SerialHID

    Dim MyHid As New Hid
    Dim MyDeviceManagement As New HidDeviceManagement

    ''' <summary>
    ''' This holds the result of the last operation. OnDataCollect reads it after calling
    ''' SendOutputReports and ReadInputReports, so those calls must keep setting it.
    ''' </summary>
    Dim success As Boolean = False

    '***************

    Shared tmrReadTimeout As System.Timers.Timer
    ''' <summary>
    ''' While True, OnDataCollect sends no command in that cycle.
    ''' </summary>
    Private transferInProgress As Boolean = False

    Private deviceNotificationHandle As IntPtr
    Shared tmrContinuousDataCollect As System.Timers.Timer


    Private exclusiveAccess As Boolean
    Dim fileStreamdevicedata As FileStream

    Private hidHandle As SafeFileHandle
    Private hidUsage As String
    Private myDeviceDetected As Boolean = False
    Private myDevicePathName As String

    Private writeHandle As SafeFileHandle

    'Events
    Public Event ThreadCompleteHex(ByVal sender As Object, ByVal bufferRX() As Byte)
    Public Event ThreadConnectionLost(ByVal sender As Object, ByVal status As String)
    Public Event readStatus(ByVal sender As Object, ByVal bufferRX() As Byte)
    Public Event readRelePosition(ByVal sender As Object, ByVal bufferRX() As Byte)

    ''' <summary>
    ''' When True, reports go via control transfers instead of the stream.
    ''' </summary>
    Private UseControlTransfersOnly As Boolean = False
    Private currentAsyncResult As System.IAsyncResult
    Private Const MODULE_NAME As String = "SerialHID"

    Private comBuffer() As Byte = Nothing
    Private comBufferRx() As Byte = Nothing

    ''' <summary>
    ''' Kept between polls, so error logs where no valid length was parsed show the previous length.
    ''' </summary>
    Dim bytesNr As Integer

    '*****************************

    Public Sub New()

        'Set the data collect interval
        tmrContinuousDataCollect = New System.Timers.Timer(DATA_COLLECT)
        ' Both timers are Shared, so constructing another SerialHID replaces them for every
        ' instance.
        tmrContinuousDataCollect.Stop()
        ' The interval comes from the registry, with a default of 500 ms.
        tmrContinuousDataCollect.Interval = RegistryHelper.registryRead("UsbPort", "DataCollect", DATA_COLLECT)
        AddHandler tmrContinuousDataCollect.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf OnDataCollect)
        Log.logMsg(LogMsg.DEBUG, "HID: data collect intervall mSec [" & tmrContinuousDataCollect.Interval.ToString & "].")

        tmrReadTimeout = New System.Timers.Timer(5000)             '5 secs
        tmrReadTimeout.Stop()
        AddHandler tmrReadTimeout.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf OnReadTimeout)

    End Sub

    Private Sub GetInputReportBufferSize()
        '   Retrieves the number of input reports the host can store.

        Dim numberOfInputBuffers As Int32

        Try

            'Get the number of input buffers:
            MyHid.GetNumberOfInputBuffers(hidHandle, numberOfInputBuffers)

        Catch ex As Exception
            DisplayException(MODULE_NAME, MethodBase.GetCurrentMethod.Name, ex)
            Throw
        End Try
    End Sub

    Private Sub GetInputReportData(ByVal ar As System.IAsyncResult)
        '   Retrieves an Input report from an interrupt IN pipe.

        Dim byteNr As Integer
        Dim myBuffer() As Byte = Nothing
        Dim reportByte As String
        Dim valueString As String

        Try

            'The Completion routine passes a pointer to an AsyncState object to identify this read request.
            'An application can cast the IAsyncResult.AsyncState property to a Byte array, and pass the buffer to the ReadFile's lpBuffer parameter. 
            myBuffer = CType(ar.AsyncState, Byte())

            ' Completions from any other read request are not decoded. The UI updates below and
            ' the reset of transferInProgress still run for them.
            If (ar Is currentAsyncResult) Then

                fileStreamdevicedata.EndRead(ar)
                tmrReadTimeout.Stop()

                '   If IsCompleted is True, myBuffer contains the report.
                '   Report ID is byte 0, report data is greater or equal to byte 1.
                If ar.IsCompleted Then
                    valueString = ""
                    ' Starts at 1 because byte 0 is the report ID.
                    For byteNr = 1 To UBound(myBuffer)
                        reportByte = String.Format("{0:X2} ", myBuffer(byteNr))
                        valueString = valueString + reportByte
                    Next
                    frmMain.MyMarshalToForm("AddItemToListBox", "Input Report ID: [" & String.Format("{0:X2} ", myBuffer(0)) & "] Data: [" & valueString & "]")
                    frmMain.MyMarshalToForm("TextBoxSelectionStart", "")
                Else
                    frmMain.MyMarshalToForm("AddItemToListBox", "The attempt to read an Input report has failed.")
                End If
            End If

            frmMain.MyMarshalToForm("ScrollToBottomOfListBox", "")
            frmMain.MyMarshalToForm("EnableCmdOnce", "")

            transferInProgress = False

        Catch ex As Exception
            DisplayException(MODULE_NAME, MethodBase.GetCurrentMethod.Name, ex)
            Throw
        End Try
    End Sub

    Private Sub CloseCommunications()

        ' The stream is closed before the handle, because the stream wraps that handle.
        If fileStreamdevicedata IsNot Nothing Then
            fileStreamdevicedata.Close()
        End If
        'The next line is necessary for the BeginRead methods to release the file handle:
        If ((hidHandle Is Nothing) = False) Then
            If (hidHandle.IsInvalid = False) Then
                hidHandle.Close()
            End If
        End If

        myDeviceDetected = False
        Log.logMsg(LogMsg.ERRORS, "HID: communications closed.")

    End Sub

    Private Function BufferToMsg(ByVal buffer() As Byte) As String
        '****************************************
        ' Convert received char in text message
        'KEY:  the buffer received by the COM port
        'VALUE: a string
        '****************************************
        Dim index As Short
        Dim utf8 As New System.Text.UTF8Encoding
        Dim msg() As Byte = {0}

        ' The scan starts after the report ID. With no CR, the out-of-range exception is swallowed
        ' and every byte after byte 0 is kept. A CR at index 1 gives an empty string. For example,
        ' {id, 'O', 'K', 13} gives "OK".
        index = 1
        Try
            'Search for the position of the chr(13) terminator
            While (buffer(index) <> 13)
                index += 1S
            End While
        Catch ex As Exception
        End Try
        'Trim the string deleting the chr 13
        Array.Resize(msg, index - 1S)
        System.Buffer.BlockCopy(buffer, 1, msg, 0, index - 1S)
        'Transform char into string
        BufferToMsg = utf8.GetString(msg)
    End Function

    ''' <summary>
    ''' PIDs are compared as decimal text produced by CStr, so ProductID entries must be decimal
    ''' strings. An empty ProductID list matches nothing.
    ''' </summary>
    Private Function checkProductID(ByVal pid As String) As Boolean
        Dim index As Integer

        For index = 0 To ProductID.GetLength(0) - 1
            If pid = ProductID(index) Then
                Return True
            End If
        Next

        Return False

    End Function


    Public Function FindTheHid() As Boolean
        '   Uses a series of API calls to locate a HID-class device by its Vendor ID and Product ID.

        Dim DevicePathName(127) As String
        Dim detailData() As Byte = Nothing
        Dim hidGuid As System.Guid
        Dim memberIndex As Integer
        Dim outputReportBuffer() As Byte = Nothing
        Dim Result As Boolean

        Try

            'Do not use try/catch when debugging with Visual Studio if "Thrown" is enabled under DebugExceptions.
            '------------------------------------------------------------------------------------------------------

            myDeviceDetected = False

            'Use the GUID to retrieve information about attached HID devices.
            hidGuid = New System.Guid
            Hid.HidD_GetHidGuid(hidGuid)

            '-Fills an array with the device path of each attached HID-class device.
            Result = MyDeviceManagement.FindDeviceFromGuid(hidGuid, DevicePathName)

            If Result Then
                '-The HID's device path contains the device's Vendor ID and Product ID.
                '	Compare the VID and PID of each device against the expected ones.

                memberIndex = 0

                Do
                    ' Access 0 lets HidD_GetAttributes query devices that refuse read/write opens.
                    ' The handle is reopened with read/write access once the board is found.
                    hidHandle = CreateFile(DevicePathName(memberIndex), 0, FILE_SHARE_READ Or FILE_SHARE_WRITE, System.IntPtr.Zero, OPEN_EXISTING, 0, 0&)
                    If Not hidHandle.IsInvalid Then
                        MyHid.DeviceAttributes.Size = Marshal.SizeOf(MyHid.DeviceAttributes)
                        success = Hid.HidD_GetAttributes(hidHandle, MyHid.DeviceAttributes)
                        If success Then
                            ' checkProductID is always called, because And does not
                            ' short-circuit.
                            If MyHid.DeviceAttributes.VendorID = VENDOR_ID And checkProductID(CStr(MyHid.DeviceAttributes.ProductID)) Then
                                myDeviceDetected = True
                                myDevicePathName = DevicePathName(memberIndex)
                                Log.logMsg(LogMsg.DEBUG, "HID: Remote_Rele unit board detected VID[&" & Hex(VENDOR_ID).PadLeft(4, "0"c) & "] PID[&" & Hex(MyHid.DeviceAttributes.ProductID).PadLeft(4, "0"c) & "][&" & Hex(MyHid.DeviceAttributes.VersionNumber).PadLeft(4, "0"c) & "].")
                            Else
                                'It's not a match so close the handle.
                                myDeviceDetected = False
                                ' Only the matching device's handle is left open. The loop stops
                                ' at the first match, or after all 128 path slots.
                                hidHandle.Close()
                            End If
                        Else
                            Log.logMsg(LogMsg.ERRORS, "HID: Error in filling HIDD_ATTRIBUTES structure.")
                            myDeviceDetected = False
                            hidHandle.Close()
                        End If
                    End If

                    memberIndex = memberIndex + 1

                Loop Until ((myDeviceDetected = True) Or (memberIndex = DevicePathName.Length))
            Else
                '   There were no devices with the GUID.
            End If

            '   Registration for Device Notifications
            '-------------------------------------

            '   Request to receive a notification when a device is attached or removed.
            '   (BeginInvoke or Invoke is required to access form controls from this procedure.)

            If (myDeviceDetected = True) Then
                ' This result overwrites success, and the reopen below runs only when success is
                ' True. If registration fails, the board still counts as detected but keeps the
                ' zero-access handle and gets no stream.
                success = MyDeviceManagement.RegisterForDeviceNotifications(myDevicePathName, frmConnectRemoteCtrl.Handle, hidGuid, deviceNotificationHandle)
            End If

            '   Learn about the device (using the device's capabilities).
            '   Collect information about the HID's ability to 
            '	send and receive reports.
            '----------------------------------------------------

            If (myDeviceDetected = True) Then

                MyHid.Capabilities = MyHid.GetDeviceCapabilities(hidHandle)


                If (success = True) Then

                    hidUsage = MyHid.GetHidUsage(MyHid.Capabilities)

                    ' Get the Input report buffer size.
                    GetInputReportBufferSize()

                    '   Close and reopen the device with read and write access.
                    '------------------------------------------------------------------------------------------------

                    hidHandle.Close()
                    ' An invalid handle here means the device cannot be opened for read/write. It
                    ' is flagged as exclusive, and no stream is created.
                    hidHandle = CreateFile(myDevicePathName, GENERIC_READ Or GENERIC_WRITE, FILE_SHARE_READ Or FILE_SHARE_WRITE, System.IntPtr.Zero, OPEN_EXISTING, 0, 0&)

                    If (hidHandle.IsInvalid = True) Then
                        exclusiveAccess = True
                        Log.logMsg(LogMsg.DEBUG, "HID: The device is a system [" & hidUsage & "].")
                        Log.logMsg(LogMsg.DEBUG, "HID: Applications can access Feature reports only.")
                    Else

                        If (MyHid.Capabilities.InputReportByteLength > 0) Then

                            ' The FileStream is created with isAsync False to match the handle,
                            ' which was opened without overlapped I/O. It exists only when the
                            ' device has Input reports, and writes also go through it.
                            Array.Resize(detailData, MyHid.Capabilities.InputReportByteLength)
                            'Set the size of the Input report buffer. 
                            'Read an Input report from the device using the file stream. This shares the same
                            'file object used to write the Output reports.
                            fileStreamdevicedata = New System.IO.FileStream(hidHandle, FileAccess.ReadWrite, detailData.Length, False)
                        End If

                        If (MyHid.Capabilities.OutputReportByteLength > 0) Then
                            '   Set the size of the Output report buffer.
                            Array.Resize(outputReportBuffer, MyHid.Capabilities.OutputReportByteLength)
                        End If

                        '   Flush any queued Input reports.
                        '-------------------------------------------------

                        MyHid.FlushQueue(hidHandle)

                    End If
                End If


            End If

            If (myDeviceDetected = False) Then

                Log.logMsg(LogMsg.WARNING, "HID: Remote_Rele unit board NOT FOUND.")
            End If


        Catch ex As Exception
            DisplayException(MODULE_NAME, MethodBase.GetCurrentMethod.Name, ex)
            Throw
        End Try

        FindTheHid = myDeviceDetected

    End Function

    ''' <summary>
    ''' The caller passes the command without a report ID. It is copied in after a leading 0 byte,
    ''' which serves as the report ID, and the buffer is padded to OutputReportByteLength. For
    ''' example, with a 65-byte report, ":01" plus CR becomes {0, ':', '0', '1', 13, 0, ...}. Input
    ''' longer than OutputReportByteLength - 1 makes BlockCopy throw before the Try, so the caller
    ''' gets the exception.
    ''' </summary>
    Public Function SendOutputReports(ByVal outputReportBuffer As Byte()) As Boolean
        '   Sends data to the HID using either an interrupt OUT pipe or control transfers.
        '   Sending data by control transfer requires WindowsXP or later.

        Dim reportBuffer() As Byte = Nothing

        'convert the report[] in reportBuffer
        Array.Resize(reportBuffer, CInt(MyHid.Capabilities.OutputReportByteLength))
        System.Buffer.BlockCopy(outputReportBuffer, 0, reportBuffer, 1, outputReportBuffer.Count)

        outputReportBuffer(0) = &H0                            'Dummy ID byte."(SWM 5 bytes)"                                    

        tmrReadTimeout.Start()

        Try
            success = False
            If hidHandle.IsInvalid = False Then

                If (MyHid.Capabilities.OutputReportByteLength > 0) Then
                    ''Make sure that the Output buffer is <= the OutputReportByteLength.
                    Array.Resize(reportBuffer, CInt(MyHid.Capabilities.OutputReportByteLength))

                    If (UseControlTransfersOnly = True) Then
                        success = MyHid.SendOutputReportViaControlTransfer(hidHandle, reportBuffer)
                    Else
                        If (fileStreamdevicedata.CanWrite = True) Then
                            fileStreamdevicedata.Write(reportBuffer, 0, reportBuffer.Length)
                            success = True
                        End If
                    End If

                    If (success = True) Then
                    Else
                        ' After a failed send the stream and handle are closed, so later sends
                        ' return False and log nothing.
                        CloseCommunications()
                        Log.logMsg(LogMsg.ERRORS, "HID: SWM unit failed to send command.")
                    End If

                Else
                    Log.logMsg(LogMsg.ERRORS, "HID: doesn't have an Output report.")
                End If
            End If
        Catch ex As Exception
            ' Any exception during the write is reported as the board being removed.
            RaiseEvent ThreadConnectionLost(Me, "HID writing device removed")
            success = False
        End Try

        tmrReadTimeout.Stop()

        SendOutputReports = success

    End Function

    Public Function ReadInputReports(ByVal [async] As Boolean) As Array
        '   Retrieves an Input report from the device using either an interrupt IN pipe or control transfers.

        Dim data() As Byte = Nothing

        Try
            success = False
            ' An invalid handle, or a device with no Input report, returns Nothing with success
            ' False.
            If hidHandle.IsInvalid = False Then
                success = False

                If (MyHid.Capabilities.InputReportByteLength > 0) Then

                    Array.Resize(data, CInt(MyHid.Capabilities.InputReportByteLength))

                    If (UseControlTransfersOnly = True) Then
                        success = MyHid.GetInputReportViaControlTransfer(hidHandle, data)
                    Else
                        Dim asyncResult As System.IAsyncResult = Nothing
                        transferInProgress = True
                        tmrReadTimeout.Start()

                        ' A synchronous read blocks until the board sends a report. The timeout
                        ' timer only logs.
                        If (fileStreamdevicedata.CanRead = True) Then
                            If ([async] = True) Then
                            Else
                                ' Read an Input report from the device.
                                fileStreamdevicedata.Read(data, 0, data.Length)
                                transferInProgress = False
                            End If
                            success = True
                        End If

                        tmrReadTimeout.Stop()
                    End If

                    If (success = True) Then
                        'Read successful
                    Else
                        Log.logMsg(LogMsg.ERRORS, "HID: failed to read.")
                    End If

                End If
            End If
        Catch ex As Exception
            ' Any exception during the read is reported as the board being removed.
            transferInProgress = False
            RaiseEvent ThreadConnectionLost(Me, "HID reading device removed")
            success = False
        End Try

        tmrReadTimeout.Stop()

        ReadInputReports = data
    End Function

    Public Sub resumeRX()
        ' Resetting eventNr releases the wait loop in OnDataCollect.
        eventNr = 0         'disable stack event

        tmrContinuousDataCollect.Start()                         'restart data collect finished RX
        tmrContinuousDataCollect.Enabled = True
    End Sub

    Public Sub pauseRX()
        tmrContinuousDataCollect.Stop()
        tmrContinuousDataCollect.Enabled = False
    End Sub

    Public Sub ClosePort()
        CloseCommunications()
    End Sub

    Public Sub OnDeviceChange(ByVal m As Message)
        ' ------------------------------------------------------------------------------------------
        '   Detects whether the attached or removed device is the relay board.
        ' ------------------------------------------------------------------------------------------

        '-------------------------------------------------------------------------------------------
        '***********************************************************************************************************************************************************
        'WM_DEVICECHANGE
        'Notifies an application of a change to the hardware configuration of a device or the computer.
        'This message is the same for both the system-level and the application-level functions.

        'Device management uses the WM_DEVICECHANGE message 
        'to notify an application when a device has been inserted or removed from the system.

        Try

            '   WParam contains DBT_DEVICE ARRIVAL if a device has been inserted.
            '   WParam contains DBT_DEVICE REMOVAL_COMPLETE if a device has been removed.

            If (m.WParam.ToInt32 = DBT_DEVICE_ARRIVAL) Then

                '   Find out if the device that was inserted is the one we want.
                '	(The device path is not case sensitive.)

                If (MyDeviceManagement.DeviceNameMatch(m, myDevicePathName) = True) Then
                    Log.logMsg(LogMsg.DEBUG, "HID: 1 RCtrl unit board detected.")
                    Exit Sub
                End If

            ElseIf (m.WParam.ToInt32 = DBT_DEVICE_REMOVE_COMPLETE) Then

                '   If the device that was removed is the one we want,
                '   set myDeviceDetected to False so the next access attempt will first search for the device.

                '   Find out if the device that was removed is the one we want.
                '   (The device path is not case sensitive.)
                If (MyDeviceManagement.DeviceNameMatch(m, myDevicePathName) = True) Then
                    Log.logMsg(LogMsg.DEBUG, "HID: 2 RCtrl unit board removed.")

                    ' Only the flag is cleared. The handle and stream stay open until ClosePort.
                    myDeviceDetected = False
                    Exit Sub
                End If

            ElseIf (m.WParam.ToInt32() = 7) Then
                '   A device has been changed.
                FindTheHid()
                ' Any change notification rescans all attached HID devices.
                If myDeviceDetected = True Then
                    Log.logMsg(LogMsg.DEBUG, "HID: 4 RCTl has been changed.")
                Else
                    Log.logMsg(LogMsg.DEBUG, "HID: 3 A device has been changed.")
                End If
            End If

        Catch ex As Exception
            DisplayException(MODULE_NAME, MethodBase.GetCurrentMethod.Name, ex)
            Throw
        End Try

    End Sub

    Public ReadOnly Property boardDetected() As Integer
        Get

        End Get
    End Property

    Private Sub OnDataCollect(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)
        '*********************************************************************************************
        ' Callback function to collect systematic data from the controller.
        ' After the timer, fire, re-start it so it run contiously for the data collection.
        '*********************************************************************************************

        tmrContinuousDataCollect.Stop()     'close cycle data collect intervall

        ' Sized before polling so that the stop test after the Try can index bytes 3 and 4 even
        ' when no report is read in this cycle.
        Array.Resize(comBuffer, CInt(MyHid.Capabilities.InputReportByteLength))

        Try
            '------------- serial commands ------------- 
            If transferInProgress = False Then

                'request the board status
                SendOutputReports(CommonFunctions.StrToByteArray(CMD_ReadStatus))
                ' success is the shared field set by the call just made. A failed send or read
                ' exits without restarting the timer, so polling stays stopped until resumeRX.
                If success = False Then
                    Exit Sub
                End If
                comBuffer = ReadInputReports(False)
                If success = False Then
                    Log.logMsg(LogMsg.ERRORS, "HID: collect data ERROR device not connected.")
                    Exit Sub
                End If

                'get the first part of the Hex string
                If comBuffer(1) = AscW(":") Then
                    'get data len
                    bytesNr = CInt(comBuffer(3) + (comBuffer(4) * 256))

                    ' check if last char is CR
                    If comBuffer(bytesNr + 4) = 13 Then
                        ' bytesNr is a little-endian length taken from report bytes 3 and 4. For
                        ' example, 0x10 and 0x00 give 16, so the CR must sit at index 20 and 20
                        ' bytes (indexes 1 to 20) are copied. ReDim Preserve keeps any bytes left
                        ' from an earlier, longer record.
                        ReDim Preserve comBufferRx(bytesNr + 4)
                        ' The copy starts at report byte 1, so only the report ID is dropped.
                        ' comBufferRx(0) holds the ':' and comBufferRx(1) holds the record type
                        ' that myThreadCompleteHex switches on.
                        Array.Copy(comBuffer, 1, comBufferRx, 0, bytesNr + 4)   'remove first char ":"
                        myThreadCompleteHex(comBufferRx)
                    Else
                        Log.logMsg(LogMsg.ERRORS, "HID: collect data ERROR CR not found bytes received [" & bytesNr.ToString & "].")
                    End If

                Else
                    Log.logMsg(LogMsg.ERRORS, "HID: collect data ERROR ':' not found bytes received [" & bytesNr.ToString & "].")
                End If

            End If

        Catch ex As Exception
            DisplayException(MODULE_NAME, MethodBase.GetCurrentMethod.Name, ex)
        End Try

        'wait until the event stack is empty
        While (eventNr >= 1)
            ' This blocks the timer thread until eventNr drops below 1, so a new cycle never
            ' starts while raised events are still counted. resumeRX resets eventNr to 0.
            Application.DoEvents()
        End While

        'stop processing
        If comBuffer(3) = 0 And comBuffer(4) = 0 Then
            ' A zero data length ends polling. The timer is not restarted, and only resumeRX
            ' starts it again.
            Log.logMsg(LogMsg.ERRORS, "HID: stop collecting data.")
        Else
            tmrContinuousDataCollect.Start()     'restart data collect
        End If

    End Sub

    Private Sub myThreadCompleteHex(ByVal bufferRX As Byte())
        ' Record type 1 raises readStatus and type 2 raises readRelePosition. Any other type is
        ' only logged.
        Select Case bufferRX(1)
            Case &H1S
                Raise(readStatusEvent, New Object() {Me, bufferRX})
            Case &H2S
                Raise(readRelePositionEvent, New Object() {Me, bufferRX})
            Case Else
                Log.logMsg(LogMsg.ERRORS, "HID: Wrong record type [" & bufferRX(1).ToString & "].")
        End Select
    End Sub
    ''' <summary>
    ''' This only logs. It does not cancel a blocked read or write. It fires only when a transfer
    ''' takes longer than 5 seconds, because the callers stop the timer after each transfer.
    ''' </summary>
    Private Sub OnReadTimeout(ByVal source As Object, ByVal e As System.Timers.ElapsedEventArgs)

        tmrReadTimeout.Stop()
        Log.logMsg(LogMsg.ERRORS, "HID: timeout.")

    End Sub

    ''' <summary>
    ''' Each handler runs on the thread of its target when that target is a control that needs
    ''' marshalling. BeginInvoke queues the call and returns, so the poll does not wait for the
    ''' form. Handlers with no synchronizing target run directly on the timer thread.
    ''' </summary>
    Public Shared Sub Raise(ByVal [event] As [Delegate], ByVal data() As Object)
        If [event] IsNot Nothing Then
            For Each handler As [Delegate] In [event].GetInvocationList()
                Dim syncer As System.ComponentModel.ISynchronizeInvoke = _
                                           TryCast(handler.Target, System.ComponentModel.ISynchronizeInvoke)
                If syncer IsNot Nothing AndAlso syncer.InvokeRequired Then
                    syncer.BeginInvoke(handler, data)
                Else
                    handler.DynamicInvoke(data)
                End If
            Next

        End If
    End Sub

End Class
