' Runs a Windows Forms tool that finds a USB HID device by vendor ID and product ID range, opens
' handles to it, and sends one output report built from the settings chosen in the combo boxes. A
' click on cmdFindDevice runs FindTheHid. It walks the HID device paths, keeps the first match,
' registers this window for device notifications and opens an overlapped read handle and a write
' handle. A click on cmdOnce runs ReadAndWriteToDevice, which searches again if needed and then
' calls ExchangeInputAndOutputReports. WndProc forwards WM_DEVICECHANGE to OnDeviceChange, which
' closes and zeroes the shared handle fields and clears MyDeviceDetected so the next exchange
' starts a fresh search. Code on other threads reaches lstResults only through MyMarshalToForm and
' AccessForm.
Imports System.Threading
Imports System.Runtime.InteropServices

Friend Class frmMain

    ''' <summary>
    ''' Form returned by DefInstance. It is set by the constructor or the setter, and replaced when
    ''' the held form has been disposed.
    ''' </summary>
    Private Shared m_vb6FormDefInstance As frmMain
    ''' <summary>
    ''' True only while DefInstance's getter runs New, so the constructor takes the default slot for
    ''' that instance.
    ''' </summary>
    Private Shared m_InitializingDefInstance As Boolean

    ''' <summary>
    ''' Registration handle filled by RegisterForDeviceNotifications. FindTheHid passes it to
    ''' StopReceivingDeviceNotifications before registering again, and Shutdown passes it on close.
    ''' </summary>
    Private DeviceNotificationHandle As IntPtr
    ''' <summary>
    ''' Set True in FindTheHid when the GENERIC_READ open of a matched device returns
    ''' INVALID_HANDLE_VALUE.
    ''' </summary>
    Private ExclusiveAccess As Boolean
    ''' <summary>
    ''' Handle opened with zero access rights so attributes and capabilities can be queried. It
    ''' stays open for the matched device, and 0 means none is held, which the close paths test
    ''' before calling CloseHandle.
    ''' </summary>
    Private HIDHandle As Integer

    Private HIDUsage As String

    ''' <summary>
    ''' True while a matching device has been found. FindTheHid, OnDeviceChange and DeviceHasChanged
    ''' clear it, and ReadAndWriteToDevice searches again whenever it is False.
    ''' </summary>
    Private MyDeviceDetected As Boolean
    ''' <summary>
    ''' Path of the matched device. It is used to open ReadHandle and WriteHandle, and
    ''' OnDeviceChange matches arrival and removal messages against it.
    ''' </summary>
    Private MyDevicePathName As String
    Private MyHID As Hid = New Hid()
    ''' <summary>
    ''' Opened with GENERIC_READ and FILE_FLAG_OVERLAPPED, while WriteHandle is opened with
    ''' GENERIC_WRITE and no flags. Both are reset to 0 when handles are released.
    ''' </summary>
    Private ReadHandle As Integer
    Private WriteHandle As Integer
    ''' <summary>
    ''' Keeps a removal message from being logged twice. FindTheHid resets it to False each time it
    ''' matches a device.
    ''' </summary>
    Private RemoveMessageSent As Boolean

    Private MyDebugging As Debugging = New Debugging() 'For debug.write and error handling
    Private MyDeviceManagement As DeviceManagement = New DeviceManagement()
    ''' <summary>
    ''' Set to this form in frmMain_Load. OnDeviceChange clears detection through it, and FindTheHid
    ''' registers notifications with its window handle.
    ''' </summary>
    Friend frmMy As frmMain

    '  Enums
    Public Enum VALNEMEX_PRODUCT_ID_TYP As Integer
        ''' <summary>
        ''' The four IDs form the block &amp;H816 to &amp;H819. FindTheHid's range test relies on
        ''' PID_CDC_ONLY being the lowest and PID_HID the highest.
        ''' </summary>
        PID_HID = &H819
        PID_CDC = &H818
        PID_HID_ONLY = &H817
        PID_CDC_ONLY = &H816
    End Enum

    Public Enum VALNEMEX_VENDOR_ID_TYP As Integer
        ''' <summary>
        ''' FindTheHid compares vendor IDs with the hex value typed in txtVendorID rather than with
        ''' this constant. Typing "16D0" yields the same number.
        ''' </summary>
        VALNEMEX_VID = &H16D0
    End Enum

    ''' <summary>
    ''' Fills HidGuid with the HID device interface class GUID, which FindTheHid uses both to
    ''' enumerate devices and to register for notifications.
    ''' </summary>
    Public Declare Sub HidD_GetHidGuid Lib "HID.dll" (ByRef HidGuid As System.Guid)

    ''' <summary>
    ''' A new form becomes the default instance only if none exists and either DefInstance is
    ''' creating it or this type declares the entry point. The empty Catch turns a failed reflection
    ''' lookup into leaving the slot unset.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                Try
                    'For the start-up form, the first instance created is the default instance.
                    If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
                        m_vb6FormDefInstance = Me
                    End If
                Catch
                End Try
            End If
        End If
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Lazily creates the default form, and creates a new one if the held form was disposed. The
    ''' flag pair around New lets the constructor store the instance.
    ''' </summary>
    Public Shared Property DefInstance() As frmMain
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New frmMain
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As frmMain)
            m_vb6FormDefInstance = Value
        End Set
    End Property

    ''' <summary>
    ''' Handles only arrival and complete-removal events. An arrival is logged only when
    ''' DeviceNameMatch reports that the message concerns MyDevicePathName. Any complete removal
    ''' releases all three handles, but only a matching removal logs, hides cmdOnce and empties
    ''' cboProductId.
    ''' </summary>
    Friend Sub OnDeviceChange(ByVal m As Message)
        Try
            If m.WParam.ToInt32 = DeviceManagement.DBT_DEVICEARRIVAL Then 'Device arrival
                If MyDeviceManagement.DeviceNameMatch(m, MyDevicePathName) Then
                    lstResults.Items.Add("ADMITTO erkannt.") 'VALNEMEX
                End If
            ElseIf m.WParam.ToInt32 = DeviceManagement.DBT_DEVICEREMOVECOMPLETE Then
                'The device was disconnected from the computer.

                If MyDeviceManagement.DeviceNameMatch(m, MyDevicePathName) Then
                    'VALNEMEX
                    If Not RemoveMessageSent Then 'VALNEMEX
                        ' Logged once per detection, because RemoveMessageSent stays True until
                        ' FindTheHid matches a device again.
                        lstResults.Items.Add("ADMITTO wurde entfernt.") 'VALNEMEX dokumentieren
                        RemoveMessageSent = True
                    End If

                    'The device caused DBT_DEVICEREMOVECOMPLETE. Set MyDeviceDetected=False so on the next call to FindTheHid the
                    'application will look for a device containing MyDevicePathName. When the device is found 
                    'it again becomes available to the host.

                    Admitto_Config.frmMain.DefInstance.cmdOnce.Hide() 'VALNEMEX
                    ' Emptying the product list and hiding cmdOnce make the user search again
                    ' before another send.
                    Admitto_Config.frmMain.DefInstance.cboProductId.Items.Clear() 'VALNEMEX

                    'Close open handles to the device.
                    If (HIDHandle <> 0) Then
                        FileIOApiDeclarations.CloseHandle(HIDHandle)
                    End If
                    If (ReadHandle <> 0) Then
                        FileIOApiDeclarations.CloseHandle(ReadHandle)
                    End If
                    If (WriteHandle <> 0) Then
                        FileIOApiDeclarations.CloseHandle(WriteHandle)
                    End If
                    ' Cleared through frmMy, which frmMain_Load binds to this instance, so
                    ' ReadAndWriteToDevice calls FindTheHid next time.
                    frmMy.MyDeviceDetected = False
                Else
                    ' For a removal that does not match MyDevicePathName, the handles are
                    ' closed as well, so the next ReadAndWriteToDevice runs FindTheHid again.
                    If (HIDHandle <> 0) Then
                        FileIOApiDeclarations.CloseHandle(HIDHandle)
                    End If
                    If (ReadHandle <> 0) Then
                        FileIOApiDeclarations.CloseHandle(ReadHandle)
                    End If
                    If (WriteHandle <> 0) Then
                        FileIOApiDeclarations.CloseHandle(WriteHandle)
                    End If
                    frmMy.MyDeviceDetected = False
                End If
                ' Zeroing after CloseHandle keeps Shutdown and later removals from closing the
                ' same handle values again.
                HIDHandle = 0
                ReadHandle = 0
                WriteHandle = 0
            End If
            ' Runs for every WM_DEVICECHANGE that reaches this method, including events other than
            ' arrival and removal.
            ScrollToBottomOfListBox()
        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when a device with the typed vendor ID and a product ID between &amp;H816 and
    ''' &amp;H819 is found. It then fills cboProductId, registers for notifications, reads
    ''' capabilities and opens the read and write handles. If an exception is passed to
    ''' HandleException, it returns False unless MyDeviceDetected was already copied into
    ''' ReturnValue.
    ''' </summary>
    Private Function FindTheHid() As Boolean
        Dim ReturnValue As Boolean

        Try
            ' Upper bound 127 gives 128 path slots, so the search loop examines at most 128
            ' entries.
            Dim DevicePathName(127) As String
            Dim HidGuid As System.Guid

            Dim deviceInfo As Boolean
            Dim MemberIndex As Integer
            Dim MySecurityAttributes As FileIOApiDeclarations.SECURITY_ATTRIBUTES
            Dim Result As Boolean
            Dim MyVendorID As Short 'VALNEMEX
            Dim MyProductID As Short 'VALNEMEX
            Dim Index As Integer

            'Initialize GUID incase cant get a GUID
            HidGuid = Guid.Empty

            deviceInfo = False 'VALNEMEX
            MyDeviceDetected = False

            'Initialise the security attributes structure
            MySecurityAttributes.lpSecurityDescriptor = 0
            ' CInt(True) is -1. The API only tests for nonzero, so the handle is inheritable.
            MySecurityAttributes.bInheritHandle = CInt(True)

            ' Len of the structure gives the byte size the API expects in nLength.
            MySecurityAttributes.nLength = Len(MySecurityAttributes)

            ' Each search starts from an empty result list.
            lstResults.Items.Clear() 'VALNEMEX

            ' Only the vendor ID is used for matching. The product ID comes back as 0 and the
            ' range test below replaces it.
            GetVendorAndProductIDsFromTextBoxes(MyVendorID, MyProductID) 'VALNEMEX

            'Get the Guid of the HID class.
            HidD_GetHidGuid(HidGuid)

            ' Fills DevicePathName with HID interface paths, and returns True if any were found.
            Result = MyDeviceManagement.FindDeviceFromGuid(HidGuid, DevicePathName)

            'Find out if a device is plugged in with the specified GUID.
            If (Result = True) Then 'VALNEMEX
                MemberIndex = 0
                ' Stops at the first matching device or after slot 127. A handle that opens but
                ' does not match is closed before the next index, so only the matched device's
                ' HIDHandle survives.
                Do
                    'Open a handle to the device.
                    HIDHandle = FileIOApiDeclarations.CreateFile(DevicePathName(MemberIndex), 0, CoreApiDeclarations.FILE_SHARE_READ Or CoreApiDeclarations.FILE_SHARE_WRITE, MySecurityAttributes, CoreApiDeclarations.OPEN_EXISTING, 0, 0)
                    'VALNEMEX
                    Admitto_Config.frmMain.DefInstance.cboProductId.Items.Clear()

                    ' A handle opened with zero access can still be used for HidD_GetAttributes,
                    ' so devices already held by the system for input can be identified here.
                    If HIDHandle <> CoreApiDeclarations.INVALID_HANDLE_VALUE Then
                        'Set the Size property of DeviceAttributes to the number of bytes in the structure.
                        MyHID.DeviceAttributes.Size = Marshal.SizeOf(MyHID.DeviceAttributes)

                        ' Retrieve an information structure about the device.

                        deviceInfo = HidApiDeclarations.HidD_GetAttributes(HIDHandle, MyHID.DeviceAttributes)
                        If (deviceInfo = True) Then

                            ' The vendor ID comes from the text box. The product ID must fall
                            ' within 0x816 to 0x819, the four VALNEMEX_PRODUCT_ID_TYP values.
                            If (MyHID.DeviceAttributes.VendorID = MyVendorID) And (MyHID.DeviceAttributes.ProductID <= VALNEMEX_PRODUCT_ID_TYP.PID_HID) And (MyHID.DeviceAttributes.ProductID >= VALNEMEX_PRODUCT_ID_TYP.PID_CDC_ONLY) Then
                                ' cmdOnce starts hidden from InitializeDisplay and is shown only
                                ' after a device in the range is matched.
                                Admitto_Config.frmMain.DefInstance.cmdOnce.Show()
                                RemoveMessageSent = False 'VALNEMEX

                                If MyHID.DeviceAttributes.ProductID = VALNEMEX_PRODUCT_ID_TYP.PID_HID Then
                                    ' StrDup pads the hex ID to four digits. Hex(PID_HID) is
                                    ' "819", which gets one "0" and becomes
                                    ' "0819-HID-ADMITTO".
                                    Admitto_Config.frmMain.DefInstance.cboProductId.Items.Insert(Index, StrDup(4 - Hex(VALNEMEX_PRODUCT_ID_TYP.PID_HID).Length, "0") + Hex(VALNEMEX_PRODUCT_ID_TYP.PID_HID) + "-HID-ADMITTO")
                                    lstResults.Items.Add("Es wurde ein ADMITTO  mit HID-Steuerkanal gefunden:")

                                ElseIf MyHID.DeviceAttributes.ProductID = VALNEMEX_PRODUCT_ID_TYP.PID_CDC Then
                                    Admitto_Config.frmMain.DefInstance.cboProductId.Items.Insert(Index, StrDup(4 - Hex(VALNEMEX_PRODUCT_ID_TYP.PID_CDC).Length, "0") + Hex(VALNEMEX_PRODUCT_ID_TYP.PID_CDC) + "-CDC-ADMITTO")
                                    lstResults.Items.Add("Es wurde ein ADMITTO mit HID-Steuerkanal gefunden:")

                                ElseIf MyHID.DeviceAttributes.ProductID = VALNEMEX_PRODUCT_ID_TYP.PID_CDC_ONLY Then
                                    Admitto_Config.frmMain.DefInstance.cboProductId.Items.Insert(Index, StrDup(4 - Hex(VALNEMEX_PRODUCT_ID_TYP.PID_CDC_ONLY).Length, "0") + Hex(VALNEMEX_PRODUCT_ID_TYP.PID_CDC_ONLY) + "-CDC-ONLY-ADMITTO")
                                    lstResults.Items.Add("Es wurde ein CDC-ADMITTO ohne HID-Steuerkanal gefunden:")

                                ElseIf MyHID.DeviceAttributes.ProductID = VALNEMEX_PRODUCT_ID_TYP.PID_HID_ONLY Then
                                    Admitto_Config.frmMain.DefInstance.cboProductId.Items.Insert(Index, StrDup(4 - Hex(VALNEMEX_PRODUCT_ID_TYP.PID_HID_ONLY).Length, "0") + Hex(VALNEMEX_PRODUCT_ID_TYP.PID_HID_ONLY) + "- ADMITTO ohne Steuerkanal")
                                    lstResults.Items.Add("Es wurde ein HID-ADMITTO ohne HID-Steuerkanal gefunden:")
                                Else
                                    Admitto_Config.frmMain.DefInstance.cboProductId.Items.Insert(Index, StrDup(4 - Hex(MyHID.DeviceAttributes.ProductID).Length, "0") + Hex(MyHID.DeviceAttributes.ProductID) + "-kein valnemex-ADMITTO")
                                    lstResults.Items.Add("Kein valnemex HID-Device gefunden:")
                                End If

                                ' Since the list was cleared in this pass and the loop ends on
                                ' this match, the new entry is at index 0 and becomes the
                                ' selection.
                                Admitto_Config.frmMain.DefInstance.cboProductId.SelectedIndex = 0
                                Index = Index + 1
                                ScrollToBottomOfListBox()

                                MyDeviceDetected = True 'VALNEMEX
                                ' The path kept here is what OnDeviceChange later compares with,
                                ' and what the read and write opens below use.
                                MyDevicePathName = DevicePathName(MemberIndex)
                            Else
                                MyDeviceDetected = False
                                ' Non-matching devices are closed right away, so a later match is
                                ' not mixed up with another device's handle.
                                FileIOApiDeclarations.CloseHandle(HIDHandle)
                            End If
                        Else
                            MyDeviceDetected = False
                            FileIOApiDeclarations.CloseHandle(HIDHandle)
                        End If
                    End If

                    MemberIndex = MemberIndex + 1
                Loop Until (MyDeviceDetected = True) Or (MemberIndex = UBound(DevicePathName) + 1)
            End If

            'Register to receive device notifications.
            If (MyDeviceDetected) Then
                ' Ends the registration of an earlier search before a new one is made.
                MyDeviceManagement.StopReceivingDeviceNotifications(DeviceNotificationHandle)
                ' Registers with frmMy's window handle, so device messages come back through
                ' WndProc to OnDeviceChange.
                Dim Result2 As Boolean = MyDeviceManagement.RegisterForDeviceNotifications(MyDevicePathName, frmMy.Handle, HidGuid, DeviceNotificationHandle)
                ' Capabilities read here give the report lengths that
                ' ExchangeInputAndOutputReports uses to size its buffers.
                MyHID.Capabilities = MyHID.GetDeviceCapabilities(HIDHandle)
                If (Result2 = True) Then
                    HIDUsage = MyHID.GetHIDUsage(MyHID.Capabilities)
                    GetInputReportBufferSize()

                    ' If this open fails, the device is reported as configured as a system
                    ' keyboard, and WriteHandle is not opened.
                    ReadHandle = FileIOApiDeclarations.CreateFile(MyDevicePathName, CoreApiDeclarations.GENERIC_READ, CoreApiDeclarations.FILE_SHARE_READ Or CoreApiDeclarations.FILE_SHARE_WRITE, MySecurityAttributes, CoreApiDeclarations.OPEN_EXISTING, CoreApiDeclarations.FILE_FLAG_OVERLAPPED, 0)

                    ' Worked case: ReadHandle holds INVALID_HANDLE_VALUE, so
                    ' ExchangeInputAndOutputReports fails its handle test and logs that
                    ' configuration failed.
                    If ReadHandle = CoreApiDeclarations.INVALID_HANDLE_VALUE Then
                        ExclusiveAccess = True
                        lstResults.Items.Add("Der ADMITTO ist als System Keyboard konfiguriert.")
                        lstResults.Items.Add("Zur Konfiguration bitte den HID-Steuerkanal aktivieren.")
                        lstResults.Items.Add("")
                        ScrollToBottomOfListBox() 'VALNEMEX

                    Else
                        ' The write handle has no overlapped flag, so writes through it are
                        ' synchronous.
                        WriteHandle = FileIOApiDeclarations.CreateFile(MyDevicePathName, CoreApiDeclarations.GENERIC_WRITE, CoreApiDeclarations.FILE_SHARE_READ Or CoreApiDeclarations.FILE_SHARE_WRITE, MySecurityAttributes, CoreApiDeclarations.OPEN_EXISTING, 0, 0)
                        ' Flushing discards input reports queued before this session, so later
                        ' reads start from new data.
                        MyHID.FlushQueue(ReadHandle)
                    End If

                End If
            Else
                lstResults.Items.Add("Kein valnemex HID-Device gefunden.") 'VALNEMEX Zeile
                ' cmdOnce may have been disabled by a click that led here, so it is enabled again
                ' when nothing was found.
                cmdOnce.Enabled = True
                ScrollToBottomOfListBox() 'VALNEMEX
            End If

            ' The result mirrors MyDeviceDetected, which ReadAndWriteToDevice stores back into the
            ' same field.
            ReturnValue = MyDeviceDetected

            Return ReturnValue
        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Runs on the UI thread when called through MyMarshalToForm. An action string not listed is
    ''' ignored, and formText is used only by "AddItemToListBox".
    ''' </summary>
    Private Sub AccessForm(ByVal action As String, ByVal formText As String)
        Try
            'perform actions on the form here
            Select Case action
                Case "AddItemToListBox"
                    'VALNEMEX
                    lstResults.Items.Add(formText)
                Case "EnableCmdOnce"
                    cmdOnce.Enabled = True
                Case "ScrollToBottomOfListBox"
                    ' Selecting the last item scrolls it into view. An empty list gives -1, which
                    ' clears the selection.
                    lstResults.SelectedIndex = lstResults.Items.Count - 1 'VALNEMEX
            End Select
        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try

    End Sub

    Private Sub cmdFindDevice_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdFindDevice.Click
        Try
            FindTheHid()
        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Disables cmdOnce first, so repeated clicks cannot start overlapping exchanges while the
    ''' device is being used.
    ''' </summary>
    Private Sub cmdOnce_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOnce.Click
        Try
            cmdOnce.Enabled = False
            ReadAndWriteToDevice()
        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Releases the notification registration and all three handles, and clears detection. The next
    ''' ReadAndWriteToDevice then searches again with the current vendor ID text.
    ''' </summary>
    Private Sub DeviceHasChanged()
        Try
            'A device has been connected or disconnected.

            If (MyDeviceDetected = True) Then
                'The device is present.
                MyDeviceManagement.StopReceivingDeviceNotifications(DeviceNotificationHandle)
                FileIOApiDeclarations.CloseHandle(HIDHandle)
                FileIOApiDeclarations.CloseHandle(ReadHandle)
                FileIOApiDeclarations.CloseHandle(WriteHandle)
                HIDHandle = 0
                ReadHandle = 0
                WriteHandle = 0
            End If

            MyDeviceDetected = False
        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Packs the combo box choices into one output report and writes it over the control channel,
    ''' then logs bytes 1 to 8 in hex. If either handle holds INVALID_HANDLE_VALUE, nothing is sent
    ''' and a failure is logged instead.
    ''' </summary>
    Private Sub ExchangeInputAndOutputReports()
        Try
            Dim Buffer As Byte()
            Dim ByteArray As Byte()
            Dim HexString As String
            Dim Index As Integer 'VALNEMEX
            Dim Ok As Boolean = False

            'Don't try to access the device if it hasn't been detected.
            'The user must click Find...

            If (ReadHandle <> CoreApiDeclarations.INVALID_HANDLE_VALUE) And (WriteHandle <> CoreApiDeclarations.INVALID_HANDLE_VALUE) Then

                ' Write a report to the device:
                If (MyHID.Capabilities.OutputReportByteLength > 0) Then
                    ' Bytes 0 to 8 are written below, so the report must be at least 9 bytes long.
                    ' A shorter length throws IndexOutOfRangeException, which goes to
                    ' HandleException.
                    ReDim ByteArray(MyHID.Capabilities.OutputReportByteLength - 1)
                    ByteArray(0) = 0 'The Report ID. If the device does not use numbered reports, set to 0.
                    ' cboOpMode index 0 sets bit 0 and cboBootloader index 1 adds 2. For example,
                    ' index 0 and index 1 give byte 1 = 3, while index 1 and index 0 give 0.
                    If CByte(cboOpMode.SelectedIndex) = 0 Then
                        ByteArray(1) = 1
                    Else
                        ByteArray(1) = 0
                    End If
                    Dim myByte As Byte
                    If CByte(cboBootloader.SelectedIndex) = 0 Then
                        myByte = 0
                    Else
                        myByte = 2
                    End If
                    ByteArray(1) = ByteArray(1) + myByte

                    ' Bytes 2 and 3 start from the combo indices, so the item order in
                    ' InitializeDisplay fixes the numbers sent.
                    ByteArray(2) = CByte(cboBaudrate.SelectedIndex)
                    ByteArray(3) = CByte(cboDatabits.SelectedIndex)
                    If CByte(cboStopbits.SelectedIndex) = 0 Then
                        myByte = 0
                    Else
                        myByte = 4
                    End If
                    ' Worked example for byte 3: "8 Datenbits" (index 3), "2 Stopbits" (+4) and
                    ' "Even Parity" (+24) give 3 + 4 + 24 = 31, logged as "1F".
                    ByteArray(3) = ByteArray(3) + myByte

                    If CByte(cboParity.SelectedIndex) = 0 Then
                        myByte = 0 '0x00
                    ElseIf CByte(cboParity.SelectedIndex) = 1 Then
                        myByte = 8 '0x08
                    ElseIf CByte(cboParity.SelectedIndex) = 2 Then
                        myByte = 24
                    ElseIf CByte(cboParity.SelectedIndex) = 3 Then
                        myByte = 40
                    Else
                        myByte = 56
                    End If
                    ByteArray(3) = ByteArray(3) + myByte

                    If CByte(cboIfType.SelectedIndex) = 0 Then
                        myByte = 0
                    Else
                        myByte = 1
                    End If
                    ' Byte 4 is 0 for cboIfType index 0 and 1 for any other index. Byte 5 is the
                    ' cboSprache index (0 "de", 1 "us", 2 "fr"), and bytes 6 to 8 stay 0.
                    ByteArray(4) = myByte
                    myByte = CByte(cboSprache.SelectedIndex)
                    ByteArray(5) = myByte 'International character set: Sprache

                    ByteArray(6) = 0
                    ByteArray(7) = 0
                    ByteArray(8) = 0

                    'Write the output report to the device using control transfers.
                    Dim myOutputReportViaControlTransfer As New Hid.OutputReportViaControlTransfer
                    ' Returns True when the write through the control channel succeeds, which
                    ' selects the branch that logs the sent bytes.
                    Ok = myOutputReportViaControlTransfer.Write(ByteArray, WriteHandle) 'senden über den Steuerkanal an den ADMITTO

                    'Display the result of the attempted write.
                    If (Ok = True) Then
                        lstResults.Items.Add("") 'VALNEMEX result messages to the ListBox lstResults
                        lstResults.Items.Add("Folgende Parameter wurden an den ADMITTO übertragen")
                        lstResults.Items.Add("Output Report Data:") 'VALNEMEX
                        ' Byte 0, the report ID, is not shown. Each value is padded to two hex
                        ' digits, so 3 becomes "03" and 31 becomes "1F".
                        For Index = 1 To 8 Step 1
                            If Len(Hex(ByteArray(Index))) < 2 Then
                                HexString = "0" + (Hex(ByteArray(Index)))
                            Else
                                HexString = Hex(ByteArray(Index))
                            End If
                            lstResults.Items.Add(" " + HexString)
                        Next Index
                    Else
                        lstResults.Items.Add("") 'VALNEMEX result messages to the ListBox lstResults
                        lstResults.Items.Add("Fehler beim Übertragen der Parameter an den ADMITTO.")
                    End If
                Else
                    lstResults.Items.Add("") 'VALNEMEX result messages to the ListBox lstResults
                    lstResults.Items.Add("Das HID Gerät hat keinen Steuerkanal.")
                End If
                ' One-second pause after the write. It runs on the thread that raised the click or
                ' timer tick.
                Thread.Sleep(1000)
                Ok = False

                If (MyHID.Capabilities.InputReportByteLength > 0) Then
                    ' The buffer takes the device's full input report length, report ID included.
                    ReDim Buffer(MyHID.Capabilities.InputReportByteLength - 1)

                    ScrollToBottomOfListBox()

                    ' cmdOnce was disabled at the start of the click. It is enabled again
                    ' here, in the two failure branches below, at the no-device path in
                    ' FindTheHid, or through AccessForm "EnableCmdOnce".
                    cmdOnce.Enabled = True
                Else
                    lstResults.Items.Add("") 'VALNEMEX result messages to the ListBox lstResults
                    lstResults.Items.Add("Fehler beim Übertragen der Parameter an den ADMITTO.")
                    lstResults.Items.Add("Der ADMITTO unterstützt kein USB Input report.")
                    cmdOnce.Enabled = True
                End If
            Else
                lstResults.Items.Add("") 'VALNEMEX result messages to the ListBox lstResults
                ' Reached when FindTheHid's GENERIC_READ open failed, leaving INVALID_HANDLE_VALUE
                ' in ReadHandle.
                lstResults.Items.Add("Die Konfiguration über den Steuerkanal ist fehlgeschlagen.")
                lstResults.Items.Add("Das Gerät ist möglicherweise als System Keyboard ohne Steuerkanal konfiguriert.")
                lstResults.Items.Add("")
                cmdOnce.Enabled = True

            End If
            ScrollToBottomOfListBox() 'VALNEMEX

        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Closing the form releases the device handles and the notification registration through
    ''' Shutdown.
    ''' </summary>
    Private Sub frmMain_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Closed
        Try
            Shutdown()
        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Startup fills the combo boxes only after frmMy is bound and the default instance is shown.
    ''' </summary>
    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            frmMy = Me ' VALNEMEX frmMy has to be bound to this instance before the device search
            frmMain.DefInstance.Show() ' VALNEMEX 

            Startup()

        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Queries through HIDHandle, so it must come after FindTheHid has opened that handle.
    ''' </summary>
    Private Sub GetInputReportBufferSize()
        Try

            Dim NumberOfInputBuffers As Int32

            ' Get the number of input buffers.
            MyHID.GetNumberOfInputBuffers(HIDHandle, NumberOfInputBuffers)

        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Completion callback for a read started through ReadInputReportDelegate. It expects that
    ''' delegate as ar.AsyncState, and EndInvoke fills MyDeviceDetected, ByteArray and Success. It
    ''' may run off the UI thread, so every form update goes through MyMarshalToForm.
    ''' </summary>
    Private Sub GetInputReportData(ByVal ar As System.IAsyncResult)
        Try
            Dim ByteArray As Byte()
            Dim Success As Boolean
            Dim HexString As String
            Dim Index As Int32

            ByteArray = Nothing

            'Get the delegate that was passed into this procedure
            Dim wrk As ReadInputReportDelegate = CType(ar.AsyncState, ReadInputReportDelegate)
            'Get the results of the read
            wrk.EndInvoke(MyDeviceDetected, ByteArray, Success, ar)

            ' A failed or incomplete read logs one failure line, and ByteArray is not indexed.
            If ((ar.IsCompleted) And (Success)) Then
                'the read attempt has completed. Display the results.
                MyMarshalToForm("AddItemToListBox", "An Input report has been read.")

                'Display the report data.
                MyMarshalToForm("AddItemToListBox", " Input Report ID: " + CStr(ByteArray(0)))
                MyMarshalToForm("AddItemToListBox", " Input Report Data:")
                ' Starts at 1 because byte 0 holds the report ID, shown separately above.
                For Index = 1 To UBound(ByteArray)  'index 0 is the Report ID
                    If Len(Hex(ByteArray(Index))) < 2 Then
                        HexString = "0" + (Hex(ByteArray(Index)))
                    Else
                        HexString = Hex(ByteArray(Index))
                    End If
                    MyMarshalToForm("AddItemToListBox", " " + HexString)
                Next Index
            Else
                MyMarshalToForm("AddItemToListBox", "The attempt to read an Input report has failed.")
            End If
            MyMarshalToForm("ScrollToBottomOfListBox", "")
            ' Enables cmdOnce again whether the read succeeded or not.
            MyMarshalToForm("EnableCmdOnce", "") ' allow user to request another report

        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The "&amp;h" prefix makes Val parse the text as hex. For example, "16D0" becomes 5840, which
    ''' CShort narrows to a Short for the comparison in FindTheHid.
    ''' </summary>
    Private Sub GetVendorAndProductIDsFromTextBoxes(ByRef myVendorID As Short, ByRef myProductID As Short) 'VALNEMEX
        Try
            myVendorID = CShort(Val("&h" & txtVendorID.Text))

            ' The product ID is always set to 0 here.
            myProductID = CShort(Val("&h" & 0)) 'VALNEMEX force to scan to hidonly

        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each list's insertion order sets the index that ExchangeInputAndOutputReports packs into the
    ''' report, so reordering items changes the bytes sent.
    ''' </summary>
    Private Sub InitializeDisplay()

        Try
            Admitto_Config.frmMain.DefInstance.cboBaudrate.Items.Insert(0, "9600")
            Admitto_Config.frmMain.DefInstance.cboBaudrate.Items.Insert(1, "19200")
            Admitto_Config.frmMain.DefInstance.cboBaudrate.Items.Insert(2, "38400")
            Admitto_Config.frmMain.DefInstance.cboBaudrate.Items.Insert(3, "57600")
            Admitto_Config.frmMain.DefInstance.cboBaudrate.Items.Insert(4, "115200")

            Admitto_Config.frmMain.DefInstance.cboDatabits.Items.Insert(0, "5 Datenbits")
            Admitto_Config.frmMain.DefInstance.cboDatabits.Items.Insert(1, "6 Datenbits")
            Admitto_Config.frmMain.DefInstance.cboDatabits.Items.Insert(2, "7 Datenbits")
            Admitto_Config.frmMain.DefInstance.cboDatabits.Items.Insert(3, "8 Datenbits")

            Admitto_Config.frmMain.DefInstance.cboStopbits.Items.Insert(0, "1 Stopbit")
            Admitto_Config.frmMain.DefInstance.cboStopbits.Items.Insert(1, "2 Stopbits")

            Admitto_Config.frmMain.DefInstance.cboParity.Items.Insert(0, "No Parity")
            Admitto_Config.frmMain.DefInstance.cboParity.Items.Insert(1, "Odd Parity")
            Admitto_Config.frmMain.DefInstance.cboParity.Items.Insert(2, "Even Parity")
            Admitto_Config.frmMain.DefInstance.cboParity.Items.Insert(3, "Mark Parity")
            Admitto_Config.frmMain.DefInstance.cboParity.Items.Insert(4, "Space Parity")

            Admitto_Config.frmMain.DefInstance.cboSprache.Items.Insert(0, "de")
            Admitto_Config.frmMain.DefInstance.cboSprache.Items.Insert(1, "us")
            Admitto_Config.frmMain.DefInstance.cboSprache.Items.Insert(2, "fr")

            Admitto_Config.frmMain.DefInstance.cboOpMode.Items.Insert(0, "CDC-Mode")
            Admitto_Config.frmMain.DefInstance.cboOpMode.Items.Insert(1, "HID-Mode")

            Admitto_Config.frmMain.DefInstance.cboBootloader.Items.Insert(0, "Bootloader inaktiv")
            Admitto_Config.frmMain.DefInstance.cboBootloader.Items.Insert(1, "BL aktiv - Admitto-FW-Update")

            Admitto_Config.frmMain.DefInstance.cboIfType.Items.Insert(0, "Hupe deaktiviert")
            Admitto_Config.frmMain.DefInstance.cboIfType.Items.Insert(1, "Hupe aktiviert")
            Admitto_Config.frmMain.DefInstance.cboBaudrate.SelectedIndex = 0
            ' Index 3 is "8 Datenbits". The other defaults select the first entry of each list.
            Admitto_Config.frmMain.DefInstance.cboDatabits.SelectedIndex = 3
            Admitto_Config.frmMain.DefInstance.cboStopbits.SelectedIndex = 0
            Admitto_Config.frmMain.DefInstance.cboParity.SelectedIndex = 0
            Admitto_Config.frmMain.DefInstance.cboSprache.SelectedIndex = 0
            Admitto_Config.frmMain.DefInstance.cboOpMode.SelectedIndex = 0
            Admitto_Config.frmMain.DefInstance.cboBootloader.SelectedIndex = 0
            Admitto_Config.frmMain.DefInstance.cboIfType.SelectedIndex = 0
            ' cmdOnce stays hidden until FindTheHid matches a device.
            Admitto_Config.frmMain.DefInstance.cmdOnce.Hide() 'VALNEMEX

        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Invoke blocks until AccessForm has run on the UI thread. The argument array must follow
    ''' AccessForm's parameter order: action first, then text.
    ''' </summary>
    Private Sub MyMarshalToForm(ByVal action As String, ByVal textToDisplay As String)
        'Because the call occurs on a different thread, Invoke will be required
        'to marshal back to the user interface thread.    
        'Declare a Delegate
        Dim MyDelegate As MarshalToForm
        'Declare an array to hold the arguments to be passed to AccessForm
        Dim MyStringArray(1) As Object
        'Add the action verb and the text to the array.
        MyStringArray(0) = action 'VALNEMEX
        MyStringArray(1) = textToDisplay
        'create an instance of the delegate with the address of the function AccessForm. 
        MyDelegate = New MarshalToForm(AddressOf AccessForm)

        'Use the Invoke method to execute AccessForm
        Me.Invoke(MyDelegate, MyStringArray)
    End Sub

    ''' <summary>
    ''' Searches only when no device is held, then exchanges reports only if a device is now
    ''' detected. Each stage is followed by a 500 ms pause on the calling thread.
    ''' </summary>
    Private Sub ReadAndWriteToDevice()
        Try
            'If the device hasn't been detected, was removed, or timed out on a previous attempt
            'to access it, look for the device.
            If MyDeviceDetected = False Then
                MyDeviceDetected = FindTheHid()
                Thread.Sleep(500)
            End If

            If (MyDeviceDetected = True) Then

                ExchangeInputAndOutputReports()
                Thread.Sleep(500)
            End If

        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Once more than 1000 items exist, it removes 800 at index 1, keeping the first line. For
    ''' example, 1001 items become 201.
    ''' </summary>
    Private Sub ScrollToBottomOfListBox()
        Try
            lstResults.SelectedIndex = lstResults.Items.Count - 1
            If lstResults.Items.Count > 1000 Then
                For i As Integer = 1 To 800
                    lstResults.Items.RemoveAt(1)
                Next
            End If

        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for 8 input buffers on HIDHandle, then queries the count again through
    ''' GetInputReportBufferSize.
    ''' </summary>
    Private Sub SetInputReportBufferSize()
        Try

            Dim NumberOfInputBuffers As Int32

            'Set the number of input buffers.
            NumberOfInputBuffers = 8
            MyHID.SetNumberOfInputBuffers(HIDHandle, NumberOfInputBuffers)
            GetInputReportBufferSize()

        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles are closed only when nonzero, which covers both never-opened handles and handles
    ''' already zeroed by OnDeviceChange or DeviceHasChanged.
    ''' </summary>
    Private Sub Shutdown()
        Try
            'Perform any necessary cleanup before closing the application.

            'Close open handles to the device.
            If (HIDHandle <> 0) Then
                FileIOApiDeclarations.CloseHandle(HIDHandle)
            End If
            If (ReadHandle <> 0) Then
                FileIOApiDeclarations.CloseHandle(ReadHandle)
            End If
            If (WriteHandle <> 0) Then
                FileIOApiDeclarations.CloseHandle(WriteHandle)
            End If

            'Stop receiving notifications about device removal
            MyDeviceManagement.StopReceivingDeviceNotifications(DeviceNotificationHandle)
        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' A fresh Hid object replaces the field initializer's instance. The timer stays disabled, and
    ''' if enabled it would call ReadAndWriteToDevice every 1000 ms.
    ''' </summary>
    Private Sub Startup()
        Try
            MyHID = New Hid()
            InitializeDisplay()

            tmrContinuousDataCollect.Enabled = False
            tmrContinuousDataCollect.Interval = 1000

        Catch ex As Exception
            HandleException(Me.Name, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Adds directly to lstResults without marshaling, so callers must be on the UI thread.
    ''' </summary>
    Sub AddItemsToLstResults(ByRef ItemsToAdd As String)
        lstResults.Items.Add(ItemsToAdd)
    End Sub

    Private Sub tmrContinuousDataCollect_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrContinuousDataCollect.Tick
        Try
            ReadAndWriteToDevice()
        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only if wired up elsewhere.
    ''' </summary>
    Private Sub txtProductID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            DeviceHasChanged()
        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Any edit of the vendor ID drops the current device, so the next send searches with the new
    ''' ID.
    ''' </summary>
    Private Sub txtVendorID_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtVendorID.TextChanged
        Try
            DeviceHasChanged()
        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Device-change messages are handled before the base class processes them. Every message, that
    ''' one included, still reaches MyBase.WndProc.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        Try
            If m.Msg = CoreApiDeclarations.WM_DEVICECHANGE Then
                OnDeviceChange(m)
            End If
            MyBase.WndProc(m)

        Catch ex As Exception
            HandleException(Me.Name, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shared, so any code can report an exception with a module name of its choice. The Try has no
    ''' Catch, so a failure while building the message propagates to the caller.
    ''' </summary>
    Public Shared Sub HandleException(ByVal moduleName As String, ByVal e As Exception)
        Try
            Dim MessageString, Title As String
            MessageString = "Exception: " + e.Message + ControlChars.NewLine + "Module: " + moduleName + ControlChars.NewLine + "Method: " + e.TargetSite.Name
            Title = "Unexpected Exception"
            MessageBox.Show(MessageString, Title, MessageBoxButtons.OK)
        Finally
        End Try
    End Sub

    Private Sub lstResults_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstResults.SelectedIndexChanged

    End Sub

    Private Sub GroupBoxSettings_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBoxSettings.Enter

    End Sub

    Private Sub lblInterface_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblInterface.Click

    End Sub

    Private Sub cboSprache_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSprache.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Matches AccessForm's signature so MyMarshalToForm can pass it to Invoke.
    ''' </summary>
    Private Delegate Sub MarshalToForm(ByVal action As String, ByVal textToAdd As String)
    ''' <summary>
    ''' The three ByRef parameters are the values GetInputReportData receives back through
    ''' EndInvoke.
    ''' </summary>
    Private Delegate Sub ReadInputReportDelegate(ByVal readHandle As Int32, ByVal hidHandle As Int32, ByVal writeHandle As Int32, ByRef myDeviceDetected As Boolean, ByRef readBuffer As Byte(), ByRef success As Boolean)
End Class
