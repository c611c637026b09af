''' <summary>
''' Lists the devices of an interface class through setupapi, and asks user32 to tell a window
''' of their arrival and removal.
''' </summary>
Friend Class DeviceManagement

    Public Const DBT_DEVICEARRIVAL As Integer = &H8000
    Public Const DBT_DEVICEREMOVECOMPLETE As Integer = &H8004
    Private Const DBT_DEVTYP_DEVICEINTERFACE As Integer = 5
    Private Const DEVICE_NOTIFY_WINDOW_HANDLE As Integer = 0
    Private Const DIGCF_PRESENT As Integer = &H2
    Private Const DIGCF_DEVICEINTERFACE As Integer = &H10

    Private Structure SP_DEVICE_INTERFACE_DATA
        Dim cbSize As Integer
        Dim InterfaceClassGuid As Guid
        Dim Flags As Integer
        Dim Reserved As IntPtr
    End Structure

    ''' <summary>
    ''' The name that follows the fixed part has a variable length; one character is declared.
    ''' </summary>
    Private Structure DEV_BROADCAST_DEVICEINTERFACE
        Dim dbcc_size As Integer
        Dim dbcc_devicetype As Integer
        Dim dbcc_reserved As Integer
        Dim dbcc_classguid As Guid
        Dim dbcc_name As Short
    End Structure

    Private Declare Auto Function SetupDiGetClassDevs Lib "setupapi.dll" (ByRef ClassGuid As Guid, ByVal Enumerator As IntPtr, ByVal hwndParent As IntPtr, ByVal Flags As Integer) As IntPtr
    Private Declare Function SetupDiEnumDeviceInterfaces Lib "setupapi.dll" (ByVal DeviceInfoSet As IntPtr, ByVal DeviceInfoData As IntPtr, ByRef InterfaceClassGuid As Guid, ByVal MemberIndex As Integer, ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA) As Boolean
    Private Declare Auto Function SetupDiGetDeviceInterfaceDetail Lib "setupapi.dll" (ByVal DeviceInfoSet As IntPtr, ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA, ByVal DeviceInterfaceDetailData As IntPtr, ByVal DeviceInterfaceDetailDataSize As Integer, ByRef RequiredSize As Integer, ByVal DeviceInfoData As IntPtr) As Boolean
    Private Declare Function SetupDiDestroyDeviceInfoList Lib "setupapi.dll" (ByVal DeviceInfoSet As IntPtr) As Boolean
    Private Declare Auto Function RegisterDeviceNotification Lib "user32.dll" (ByVal hRecipient As IntPtr, ByVal NotificationFilter As IntPtr, ByVal Flags As Integer) As IntPtr
    Private Declare Function UnregisterDeviceNotification Lib "user32.dll" (ByVal Handle As IntPtr) As Boolean

    ''' <summary>
    ''' Fills devicePathName from index 0 with the paths of the present devices of the class
    ''' myGuid. Returns True when at least one was found.
    ''' </summary>
    Public Function FindDeviceFromGuid(ByVal myGuid As Guid, ByRef devicePathName() As String) As Boolean
        Dim DeviceFound As Boolean = False
        Dim MemberIndex As Integer = 0
        Dim BufferSize As Integer
        Dim DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA
        Dim DeviceInfoSet As IntPtr = SetupDiGetClassDevs(myGuid, IntPtr.Zero, IntPtr.Zero, DIGCF_PRESENT Or DIGCF_DEVICEINTERFACE)

        DeviceInterfaceData.cbSize = Marshal.SizeOf(DeviceInterfaceData)
        Do While SetupDiEnumDeviceInterfaces(DeviceInfoSet, IntPtr.Zero, myGuid, MemberIndex, DeviceInterfaceData)
            ' The first call only tells the size of SP_DEVICE_INTERFACE_DETAIL_DATA.
            SetupDiGetDeviceInterfaceDetail(DeviceInfoSet, DeviceInterfaceData, IntPtr.Zero, 0, BufferSize, IntPtr.Zero)
            Dim DetailDataBuffer As IntPtr = Marshal.AllocHGlobal(BufferSize)

            ' cbSize is the size of the structure's fixed part; the path follows it at byte 4.
            Marshal.WriteInt32(DetailDataBuffer, If(IntPtr.Size = 8, 8, 4 + Marshal.SystemDefaultCharSize))
            If SetupDiGetDeviceInterfaceDetail(DeviceInfoSet, DeviceInterfaceData, DetailDataBuffer, BufferSize, BufferSize, IntPtr.Zero) Then
                devicePathName(MemberIndex) = Marshal.PtrToStringAuto(IntPtr.Add(DetailDataBuffer, 4))
                DeviceFound = True
            End If
            Marshal.FreeHGlobal(DetailDataBuffer)
            MemberIndex += 1
        Loop
        SetupDiDestroyDeviceInfoList(DeviceInfoSet)

        Return DeviceFound
    End Function

    ''' <summary>
    ''' Asks for WM_DEVICECHANGE messages to formHandle when a device of the class classGuid
    ''' arrives or is removed.
    ''' </summary>
    Public Function RegisterForDeviceNotifications(ByVal devicePathName As String, ByVal formHandle As IntPtr, ByVal classGuid As Guid, ByRef deviceNotificationHandle As IntPtr) As Boolean
        Dim DevBroadcastDeviceInterface As DEV_BROADCAST_DEVICEINTERFACE
        Dim Size As Integer = Marshal.SizeOf(DevBroadcastDeviceInterface)
        Dim DevBroadcastDeviceInterfaceBuffer As IntPtr = Marshal.AllocHGlobal(Size)

        DevBroadcastDeviceInterface.dbcc_size = Size
        DevBroadcastDeviceInterface.dbcc_devicetype = DBT_DEVTYP_DEVICEINTERFACE
        DevBroadcastDeviceInterface.dbcc_classguid = classGuid
        Marshal.StructureToPtr(DevBroadcastDeviceInterface, DevBroadcastDeviceInterfaceBuffer, False)
        deviceNotificationHandle = RegisterDeviceNotification(formHandle, DevBroadcastDeviceInterfaceBuffer, DEVICE_NOTIFY_WINDOW_HANDLE)
        Marshal.FreeHGlobal(DevBroadcastDeviceInterfaceBuffer)

        Return deviceNotificationHandle <> IntPtr.Zero
    End Function

    Public Sub StopReceivingDeviceNotifications(ByVal deviceNotificationHandle As IntPtr)
        UnregisterDeviceNotification(deviceNotificationHandle)
    End Sub

    ''' <summary>
    ''' True when the WM_DEVICECHANGE message m names the device mydevicePathName, in any case.
    ''' </summary>
    Public Function DeviceNameMatch(ByVal m As Message, ByVal mydevicePathName As String) As Boolean
        ' Every broadcast starts with a header of size and device type; only a device
        ' interface carries a name.
        If Marshal.ReadInt32(m.LParam, 4) <> DBT_DEVTYP_DEVICEINTERFACE Then
            Return False
        End If
        Dim DeviceNameString As String = Marshal.PtrToStringAuto(IntPtr.Add(m.LParam, Marshal.OffsetOf(GetType(DEV_BROADCAST_DEVICEINTERFACE), "dbcc_name").ToInt32))

        Return String.Compare(DeviceNameString, mydevicePathName, True) = 0
    End Function

End Class
