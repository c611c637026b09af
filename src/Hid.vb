''' <summary>
''' The attributes and capabilities of one HID device, and the HID.dll calls on its handles.
''' </summary>
Friend Class Hid

    ' Fields, not properties, so that callers can set their members.
    Public DeviceAttributes As HIDD_ATTRIBUTES
    Public Capabilities As HIDP_CAPS

    ''' <summary>
    ''' Sends an output report over the control pipe rather than the interrupt pipe.
    ''' </summary>
    Friend Class OutputReportViaControlTransfer

        ''' <summary>
        ''' reportBuffer holds the report ID in byte 0; its length must equal the device's
        ''' OutputReportByteLength.
        ''' </summary>
        Public Function Write(ByVal reportBuffer() As Byte, ByVal deviceHandle As Integer) As Boolean
            Return HidD_SetOutputReport(deviceHandle, reportBuffer, reportBuffer.Length)
        End Function
    End Class

    ''' <summary>
    ''' Reads the report lengths and the top-level usage from the device's preparsed data. On
    ''' failure every member stays 0.
    ''' </summary>
    Public Function GetDeviceCapabilities(ByVal hidHandle As Integer) As HIDP_CAPS
        Dim PreparsedData As IntPtr
        Dim MyCapabilities As HIDP_CAPS

        If HidD_GetPreparsedData(hidHandle, PreparsedData) Then
            HidP_GetCaps(PreparsedData, MyCapabilities)
            HidD_FreePreparsedData(PreparsedData)
        End If
        Return MyCapabilities
    End Function

    ''' <summary>
    ''' Names the top-level usage, for example "Keyboard" for usage page 1, usage 6.
    ''' </summary>
    Public Function GetHIDUsage(ByVal MyCapabilities As HIDP_CAPS) As String
        Dim Usage As Integer = MyCapabilities.UsagePage * 256 + MyCapabilities.Usage

        If Usage = &H102 Then Return "Mouse"
        If Usage = &H106 Then Return "Keyboard"
        Return "Usage page " & Hex(MyCapabilities.UsagePage) & ", usage " & Hex(MyCapabilities.Usage)
    End Function

    Public Function GetNumberOfInputBuffers(ByVal hidDeviceObject As Integer, ByRef numberOfInputBuffers As Integer) As Boolean
        Return HidD_GetNumInputBuffers(hidDeviceObject, numberOfInputBuffers)
    End Function

    Public Function SetNumberOfInputBuffers(ByVal hidDeviceObject As Integer, ByVal numberOfInputBuffers As Integer) As Boolean
        Return HidD_SetNumInputBuffers(hidDeviceObject, numberOfInputBuffers)
    End Function

    ''' <summary>
    ''' Discards the input reports that the device has queued.
    ''' </summary>
    Public Function FlushQueue(ByVal hidHandle As Integer) As Boolean
        Return HidD_FlushQueue(hidHandle)
    End Function

End Class
