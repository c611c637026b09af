''' <summary>
''' The HID.dll calls and structures, in the Windows SDK's layout. The HidD_ calls return a
''' one-byte BOOLEAN.
''' </summary>
Friend Module HidApiDeclarations

    ''' <summary>
    ''' Marshalled in declaration order, so the three Short fields follow the Integer at bytes 4, 6
    ''' and 8. The Integer's alignment pads the structure to 12 bytes.
    ''' </summary>
    Public Structure HIDD_ATTRIBUTES
        Dim Size As Integer
        Dim VendorID As Short
        Dim ProductID As Short
        Dim VersionNumber As Short
    End Structure

    ''' <summary>
    ''' The fields total 32 Shorts, or 64 bytes. Usage comes before UsagePage, the reverse of how
    ''' GetHIDUsage combines them: for usage page 1 and usage 6 it computes 1 * 256 + 6 = &amp;H106.
    ''' </summary>
    Public Structure HIDP_CAPS
        Dim Usage As Short
        Dim UsagePage As Short
        Dim InputReportByteLength As Short
        Dim OutputReportByteLength As Short
        Dim FeatureReportByteLength As Short
        ''' <summary>
        ''' ByValArray with SizeConst 17 places 17 Shorts inline, so NumberLinkCollectionNodes and
        ''' the counts after it fall at their SDK offsets.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=17)> Dim Reserved() As Short
        Dim NumberLinkCollectionNodes As Short
        Dim NumberInputButtonCaps As Short
        Dim NumberInputValueCaps As Short
        Dim NumberInputDataIndices As Short
        Dim NumberOutputButtonCaps As Short
        Dim NumberOutputValueCaps As Short
        Dim NumberOutputDataIndices As Short
        Dim NumberFeatureButtonCaps As Short
        Dim NumberFeatureValueCaps As Short
        Dim NumberFeatureDataIndices As Short
    End Structure

    ''' <summary>
    ''' U1 reads only the one returned byte; the default four-byte Boolean marshalling would also
    ''' read the bytes above it.
    ''' </summary>
    Public Declare Function HidD_GetAttributes Lib "HID.dll" (ByVal HidDeviceObject As Integer, ByRef Attributes As HIDD_ATTRIBUTES) As <MarshalAs(UnmanagedType.U1)> Boolean

    ''' <summary>
    ''' The pointer returned here must be given back through HidD_FreePreparsedData, as
    ''' GetDeviceCapabilities does once HidP_GetCaps has read it.
    ''' </summary>
    Public Declare Function HidD_GetPreparsedData Lib "HID.dll" (ByVal HidDeviceObject As Integer, ByRef PreparsedData As IntPtr) As <MarshalAs(UnmanagedType.U1)> Boolean

    Public Declare Function HidD_FreePreparsedData Lib "HID.dll" (ByVal PreparsedData As IntPtr) As <MarshalAs(UnmanagedType.U1)> Boolean

    ''' <summary>
    ''' Returns a status code, not a BOOLEAN, so the result stays an Integer without U1.
    ''' </summary>
    Public Declare Function HidP_GetCaps Lib "HID.dll" (ByVal PreparsedData As IntPtr, ByRef Capabilities As HIDP_CAPS) As Integer

    Public Declare Function HidD_GetNumInputBuffers Lib "HID.dll" (ByVal HidDeviceObject As Integer, ByRef NumberBuffers As Integer) As <MarshalAs(UnmanagedType.U1)> Boolean

    Public Declare Function HidD_SetNumInputBuffers Lib "HID.dll" (ByVal HidDeviceObject As Integer, ByVal NumberBuffers As Integer) As <MarshalAs(UnmanagedType.U1)> Boolean

    Public Declare Function HidD_FlushQueue Lib "HID.dll" (ByVal HidDeviceObject As Integer) As <MarshalAs(UnmanagedType.U1)> Boolean

    ''' <summary>
    ''' The byte array is passed as a pointer to its first element, and ReportBufferLength tells the
    ''' call how many bytes to send.
    ''' </summary>
    Public Declare Function HidD_SetOutputReport Lib "HID.dll" (ByVal HidDeviceObject As Integer, ByVal ReportBuffer() As Byte, ByVal ReportBufferLength As Integer) As <MarshalAs(UnmanagedType.U1)> Boolean

End Module
