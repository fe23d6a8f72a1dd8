Imports System.Runtime.InteropServices

''' <summary>
''' Device change codes that WM_DEVICECHANGE carries in WParam.
''' </summary>
Public Module DeviceChange
    Public Const DBT_DEVICE_ARRIVAL As Int32 = &H8000
    Public Const DBT_DEVICE_REMOVE_COMPLETE As Int32 = &H8004
End Module

''' <summary>
''' The Windows device installation (setupapi.dll) and notification (user32.dll) API: lists the
''' paths of the devices of an interface class and asks for WM_DEVICECHANGE about them.
''' </summary>
Public Class HidDeviceManagement

    Private Const DIGCF_PRESENT As Int32 = &H2
    Private Const DIGCF_DEVICEINTERFACE As Int32 = &H10
    Private Const DBT_DEVTYP_DEVICEINTERFACE As Int32 = 5
    Private Const DEVICE_NOTIFY_WINDOW_HANDLE As Int32 = 0

    <StructLayout(LayoutKind.Sequential)> _
    Private Structure SP_DEVICE_INTERFACE_DATA
        Public cbSize As Int32
        Public InterfaceClassGuid As System.Guid
        Public Flags As Int32
        Public Reserved As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Private Structure DEV_BROADCAST_DEVICEINTERFACE
        Public dbcc_size As Int32
        Public dbcc_devicetype As Int32
        Public dbcc_reserved As Int32
        Public dbcc_classguid As System.Guid
        Public dbcc_name As Int16
    End Structure

    Private Declare Auto Function SetupDiGetClassDevs Lib "setupapi.dll" (ByRef ClassGuid As System.Guid, ByVal Enumerator As IntPtr, ByVal hwndParent As IntPtr, ByVal Flags As Int32) As IntPtr
    Private Declare Function SetupDiEnumDeviceInterfaces Lib "setupapi.dll" (ByVal DeviceInfoSet As IntPtr, ByVal DeviceInfoData As IntPtr, ByRef InterfaceClassGuid As System.Guid, ByVal MemberIndex As Int32, ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA) As Boolean
    Private Declare Auto Function SetupDiGetDeviceInterfaceDetail Lib "setupapi.dll" (ByVal DeviceInfoSet As IntPtr, ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA, ByVal DeviceInterfaceDetailData As IntPtr, ByVal DeviceInterfaceDetailDataSize As Int32, ByRef RequiredSize As Int32, ByVal DeviceInfoData As IntPtr) As Boolean
    Private Declare Function SetupDiDestroyDeviceInfoList Lib "setupapi.dll" (ByVal DeviceInfoSet As IntPtr) As Int32
    Private Declare Auto Function RegisterDeviceNotification Lib "user32.dll" (ByVal hRecipient As IntPtr, ByVal NotificationFilter As IntPtr, ByVal Flags As Int32) As IntPtr

    ''' <summary>
    ''' Fills devicePathName with the path of each present device of the class; True when there is one.
    ''' </summary>
    Public Function FindDeviceFromGuid(ByVal myGuid As System.Guid, ByRef devicePathName() As String) As Boolean
        Dim deviceInfoSet As IntPtr = SetupDiGetClassDevs(myGuid, IntPtr.Zero, IntPtr.Zero, DIGCF_PRESENT Or DIGCF_DEVICEINTERFACE)
        Dim interfaceData As New SP_DEVICE_INTERFACE_DATA
        Dim memberIndex As Int32 = 0
        Dim bufferSize As Int32
        Dim detailDataBuffer As IntPtr

        interfaceData.cbSize = Marshal.SizeOf(interfaceData)
        Do While memberIndex < devicePathName.Length AndAlso SetupDiEnumDeviceInterfaces(deviceInfoSet, IntPtr.Zero, myGuid, memberIndex, interfaceData)
            ' The first call only asks for the size of the detail data.
            SetupDiGetDeviceInterfaceDetail(deviceInfoSet, interfaceData, IntPtr.Zero, 0, bufferSize, IntPtr.Zero)
            detailDataBuffer = Marshal.AllocHGlobal(bufferSize)
            ' cbSize of SP_DEVICE_INTERFACE_DETAIL_DATA: 8 on 64 bits, 4 plus one character on 32.
            Marshal.WriteInt32(detailDataBuffer, If(IntPtr.Size = 8, 8, 4 + Marshal.SystemDefaultCharSize))
            If SetupDiGetDeviceInterfaceDetail(deviceInfoSet, interfaceData, detailDataBuffer, bufferSize, bufferSize, IntPtr.Zero) Then
                devicePathName(memberIndex) = Marshal.PtrToStringAuto(New IntPtr(detailDataBuffer.ToInt64 + 4))
            End If
            Marshal.FreeHGlobal(detailDataBuffer)
            memberIndex += 1
        Loop
        SetupDiDestroyDeviceInfoList(deviceInfoSet)

        Return memberIndex > 0
    End Function

    Public Function RegisterForDeviceNotifications(ByVal devicePathName As String, ByVal formHandle As IntPtr, ByVal classGuid As System.Guid, ByRef deviceNotificationHandle As IntPtr) As Boolean
        Dim broadcastInterface As New DEV_BROADCAST_DEVICEINTERFACE
        Dim buffer As IntPtr

        broadcastInterface.dbcc_size = Marshal.SizeOf(broadcastInterface)
        broadcastInterface.dbcc_devicetype = DBT_DEVTYP_DEVICEINTERFACE
        broadcastInterface.dbcc_classguid = classGuid
        buffer = Marshal.AllocHGlobal(broadcastInterface.dbcc_size)
        Marshal.StructureToPtr(broadcastInterface, buffer, False)
        deviceNotificationHandle = RegisterDeviceNotification(formHandle, buffer, DEVICE_NOTIFY_WINDOW_HANDLE)
        Marshal.FreeHGlobal(buffer)

        Return deviceNotificationHandle <> IntPtr.Zero
    End Function

    ''' <summary>
    ''' True when the message names a device interface whose path is mydevicePathName, in any case.
    ''' </summary>
    Public Function DeviceNameMatch(ByVal m As Message, ByVal mydevicePathName As String) As Boolean
        If m.LParam = IntPtr.Zero OrElse Marshal.ReadInt32(m.LParam, 4) <> DBT_DEVTYP_DEVICEINTERFACE Then Return False
        ' dbcc_name follows the size, type, reserved and class GUID fields.
        Dim deviceName As String = Marshal.PtrToStringAuto(New IntPtr(m.LParam.ToInt64 + 28))
        Return String.Compare(deviceName, mydevicePathName, True) = 0
    End Function

End Class
