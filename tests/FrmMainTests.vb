''' <summary>
''' Runs each job of frmMain as the program does, through frmMain.DefInstance and its
''' buttons, on a devices folder of the test's own that the stand-in in stubs/ serves.
''' </summary>
Public Class FrmMainTests
    Implements IDisposable

    ''' <summary>
    ''' A random name under the temp folder, so each test instance gets a devices folder of its own.
    ''' </summary>
    Private ReadOnly Devices As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Friend ReadOnly Form As frmMain

    ''' <summary>
    ''' HID_DEVICES is set before the form is obtained and shown.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Devices)
        Environment.SetEnvironmentVariable("HID_DEVICES", Devices)
        Form = frmMain.DefInstance
        Form.Show()
    End Sub

    ''' <summary>
    ''' Close is skipped when a test has already closed the form, as
    ''' Close_ReleasesTheDeviceAndItsNotifications does.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then Form.Close()
        Directory.Delete(Devices, True)
    End Sub

    ''' <summary>
    ''' Plugs in a device whose file starts with firstLine; returns its path.
    ''' </summary>
    Private Function Plug(ByVal name As String, ByVal firstLine As String) As String
        ' The first line describes the device. Reports the device receives are appended after it,
        ' which is what Received reads back.
        Dim DevicePath As String = Path.Combine(Devices, name)
        File.WriteAllText(DevicePath, firstLine & vbLf)
        Return DevicePath
    End Function

    ''' <summary>
    ''' The output reports the device received, one a line.
    ''' </summary>
    Private Function Received(ByVal devicePath As String) As String()
        ' Skip(1) drops the description line, so an untouched device yields an empty array.
        Return File.ReadAllLines(devicePath).Skip(1).ToArray()
    End Function

    ''' <summary>
    ''' readlink returns the number of bytes written, or -1 on failure, and writes no terminating
    ''' zero.
    ''' </summary>
    Private Declare Function readlink Lib "libc" (<MarshalAs(UnmanagedType.LPStr)> ByVal path As String, ByVal buffer As Byte(), ByVal size As IntPtr) As IntPtr

    ''' <summary>
    ''' What this process's open file descriptors point to.
    ''' </summary>
    Private Function OpenDescriptors() As String()
        Return Directory.GetFiles("/proc/self/fd").Select(
            Function(descriptor)
                Dim Target(4095) As Byte
                ' Math.Max turns a -1 failure into a length of 0, giving an empty string instead
                ' of an exception. A target is either a file path or a name such as
                ' anon_inode:inotify.
                Return Text.Encoding.UTF8.GetString(Target, 0, Math.Max(0, readlink(descriptor, Target, New IntPtr(4096)).ToInt32()))
            End Function).ToArray()
    End Function

    Private Function Results() As String()
        Return Form.lstResults.Items.Cast(Of String)().ToArray()
    End Function

    ''' <summary>
    ''' Pumps the form's messages until lstResults holds line count times, for at most seconds.
    ''' </summary>
    Private Function WaitFor(ByVal line As String, Optional ByVal count As Integer = 1, Optional ByVal seconds As Double = 5) As Boolean
        ' Application.DoEvents lets the form handle queued messages, so notifications can add
        ' their lines while the test waits.
        Dim Deadline As Date = Date.Now.AddSeconds(seconds)
        Do Until Results().Count(Function(item) item = line) >= count OrElse Date.Now > Deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        ' Checks once more after the loop, so a line added just at the deadline still counts. A
        ' count of 2 waits for the second occurrence.
        Return Results().Count(Function(item) item = line) >= count
    End Function

    <Fact>
    Public Sub Start_FillsEveryComboWithItsDefaultAndHidesSend()
        Assert.Equal("valnemex - Admitto-Konfigurator 68308E 19.07.2019", Form.Text)
        Assert.Equal({"9600", "19200", "38400", "57600", "115200"}, Form.cboBaudrate.Items.Cast(Of String)())
        Assert.Equal("9600", Form.cboBaudrate.Text)
        Assert.Equal(4, Form.cboDatabits.Items.Count)
        Assert.Equal("8 Datenbits", Form.cboDatabits.Text)
        Assert.Equal(2, Form.cboStopbits.Items.Count)
        Assert.Equal("1 Stopbit", Form.cboStopbits.Text)
        Assert.Equal(5, Form.cboParity.Items.Count)
        Assert.Equal("No Parity", Form.cboParity.Text)
        Assert.Equal({"de", "us", "fr"}, Form.cboSprache.Items.Cast(Of String)())
        Assert.Equal("de", Form.cboSprache.Text)
        Assert.Equal({"CDC-Mode", "HID-Mode"}, Form.cboOpMode.Items.Cast(Of String)())
        Assert.Equal("CDC-Mode", Form.cboOpMode.Text)
        Assert.Equal({"Bootloader inaktiv", "BL aktiv - Admitto-FW-Update"}, Form.cboBootloader.Items.Cast(Of String)())
        Assert.Equal("Bootloader inaktiv", Form.cboBootloader.Text)
        Assert.Equal({"Hupe deaktiviert", "Hupe aktiviert"}, Form.cboIfType.Items.Cast(Of String)())
        Assert.Equal("Hupe deaktiviert", Form.cboIfType.Text)
        Assert.False(Form.cmdOnce.Visible)
    End Sub

    <Fact>
    Public Sub Find_PassesOverOtherDevicesAndFindsTheAdmitto()
        ' The name prefixes make the other device sort first, so the search has to pass over it.
        Plug("a-mouse", "046D C52B 8 0")
        Plug("b-admitto", "16D0 0819 9 9")

        Form.cmdFindDevice.PerformClick()

        Assert.Equal("0819-HID-ADMITTO", Form.cboProductId.Text)
        Assert.Equal({"Es wurde ein ADMITTO  mit HID-Steuerkanal gefunden:"}, Results())
        Assert.True(Form.cmdOnce.Visible)
    End Sub

    <Theory>
    <InlineData("0818", "0818-CDC-ADMITTO", "Es wurde ein ADMITTO mit HID-Steuerkanal gefunden:")>
    <InlineData("0817", "0817- ADMITTO ohne Steuerkanal", "Es wurde ein HID-ADMITTO ohne HID-Steuerkanal gefunden:")>
    <InlineData("0816", "0816-CDC-ONLY-ADMITTO", "Es wurde ein CDC-ADMITTO ohne HID-Steuerkanal gefunden:")>
    Public Sub Find_NamesEachProductId(ByVal productId As String, ByVal entry As String, ByVal message As String)
        Plug("admitto", "16D0 " & productId & " 9 9")

        Form.cmdFindDevice.PerformClick()

        Assert.Equal(entry, Form.cboProductId.Text)
        Assert.Equal({message}, Results())
    End Sub

    ''' <summary>
    ''' One case uses an unknown product id with the default vendor. The other uses an emptied
    ''' vendor id field with a matching device.
    ''' </summary>
    <Theory>
    <InlineData("16D0", "16D0 0820 9 9")>
    <InlineData("", "16D0 0819 9 9")>
    Public Sub Find_WithoutMatchingDevice_SaysNoneFound(ByVal vendorId As String, ByVal firstLine As String)
        Plug("device", firstLine)
        Form.txtVendorID.Text = vendorId

        Form.cmdFindDevice.PerformClick()

        Assert.Equal({"Kein valnemex HID-Device gefunden."}, Results())
        Assert.False(Form.cmdOnce.Visible)
    End Sub

    <Fact>
    Public Sub Find_DeviceHeldAsKeyboard_AsksForTheControlChannel()
        ' The trailing word keyboard marks a device held as a keyboard.
        Plug("admitto", "16D0 0819 9 9 keyboard")

        Form.cmdFindDevice.PerformClick()

        Assert.Contains("Der ADMITTO ist als System Keyboard konfiguriert.", Results())
        Assert.Contains("Zur Konfiguration bitte den HID-Steuerkanal aktivieren.", Results())
    End Sub

    <Fact>
    Public Sub Send_WritesTheDefaultParametersToTheDevice()
        Dim Admitto As String = Plug("admitto", "16D0 0819 9 9")
        Form.cmdFindDevice.PerformClick()

        Form.cmdOnce.PerformClick()

        ' The device receives report ID 00 followed by 8 data bytes. The list shows only the 8
        ' data bytes, one per line, after its first two lines.
        Assert.Equal({"00 01 00 03 00 00 00 00 00"}, Received(Admitto))
        Assert.Equal({"Folgende Parameter wurden an den ADMITTO übertragen", "Output Report Data:", " 01", " 00", " 03", " 00", " 00", " 00", " 00", " 00"}, Results().Skip(2).ToArray())
    End Sub

    <Fact>
    Public Sub Send_PacksEveryOtherChoiceIntoTheReport()
        Dim Admitto As String = Plug("admitto", "16D0 0819 9 9")
        Form.cmdFindDevice.PerformClick()
        Form.cboOpMode.Text = "HID-Mode"
        Form.cboBootloader.Text = "BL aktiv - Admitto-FW-Update"
        Form.cboBaudrate.Text = "115200"
        Form.cboStopbits.Text = "2 Stopbits"
        Form.cboParity.Text = "Even Parity"
        Form.cboIfType.Text = "Hupe aktiviert"
        Form.cboSprache.Text = "fr"

        Form.cmdOnce.PerformClick()

        ' Compared with the default report 00 01 00 03 00 00 00 00 00, bytes 1 to 5 change and
        ' bytes 6 to 8 stay 00.
        Assert.Equal({"00 02 04 1F 01 02 00 00 00"}, Received(Admitto))
    End Sub

    <Theory>
    <InlineData("16D0 0819 9 0", "Das HID Gerät hat keinen Steuerkanal.", "")>
    <InlineData("16D0 0819 0 9", "Der ADMITTO unterstützt kein USB Input report.", "00 01 00 03 00 00 00 00 00")>
    <InlineData("16D0 0819 9 9 keyboard", "Die Konfiguration über den Steuerkanal ist fehlgeschlagen.", "")>
    Public Sub Send_ToADeviceThatCannotTakeIt_SaysWhy(ByVal firstLine As String, ByVal message As String, ByVal report As String)
        ' An empty report means the device received nothing, since String.Join over no lines gives
        ' "". In every case the send button stays enabled afterwards.
        Dim Admitto As String = Plug("admitto", firstLine)
        Form.cmdFindDevice.PerformClick()

        Form.cmdOnce.PerformClick()

        Assert.Contains(message, Results())
        Assert.Equal(report, String.Join(vbLf, Received(Admitto)))
        Assert.True(Form.cmdOnce.Enabled)
    End Sub

    <Fact>
    Public Sub Send_AfterTheDeviceWasUnplugged_Fails()
        Dim Admitto As String = Plug("admitto", "16D0 0819 9 9")
        Form.cmdFindDevice.PerformClick()
        ' Deleting the file between search and send unplugs the device.
        File.Delete(Admitto)

        Form.cmdOnce.PerformClick()

        Assert.Contains("Fehler beim Übertragen der Parameter an den ADMITTO.", Results())
    End Sub

    <Fact>
    Public Sub Unplug_IsToldOnceAndHidesSend_PlugIsTold()
        Dim Admitto As String = Plug("admitto", "16D0 0819 9 9")
        Form.cmdFindDevice.PerformClick()

        ' Deleting the file is noticed without any button press; WaitFor pumps messages until the
        ' removal line appears.
        File.Delete(Admitto)
        Assert.True(WaitFor("ADMITTO wurde entfernt."))
        Assert.False(Form.cmdOnce.Visible)
        Assert.Empty(Form.cboProductId.Items)
        Plug("admitto", "16D0 0819 9 9")
        Assert.True(WaitFor("ADMITTO erkannt."))

        ' Unplugged and plugged in again without a new search.
        File.Delete(Admitto)
        Plug("admitto", "16D0 0819 9 9")
        Assert.True(WaitFor("ADMITTO erkannt.", 2))
        Assert.Equal(1, Results().Count(Function(line) line = "ADMITTO wurde entfernt."))
    End Sub

    <Fact>
    Public Sub UnplugAnotherDevice_IsNotToldAndSendStillReachesTheAdmitto()
        Dim Mouse As String = Plug("a-mouse", "046D C52B 8 0")
        Dim Admitto As String = Plug("b-admitto", "16D0 0819 9 9")
        Form.cmdFindDevice.PerformClick()

        File.Delete(Mouse)

        ' Waits just 1 second: WaitFor returns False on timeout, which is the expected result
        ' here.
        Assert.False(WaitFor("ADMITTO wurde entfernt.", 1, 1))
        Assert.True(Form.cmdOnce.Visible)
        Form.cmdOnce.PerformClick()
        Assert.Equal({"00 01 00 03 00 00 00 00 00"}, Received(Admitto))
    End Sub

    <Fact>
    Public Sub ChangedVendorId_StopsNotificationsAndSendSearchesWithIt()
        Dim Admitto As String = Plug("admitto", "16D0 0819 9 9")
        Form.cmdFindDevice.PerformClick()

        Form.txtVendorID.Text = "1234"
        ' Editing the vendor id alone closes the inotify instance.
        Assert.DoesNotContain("anon_inode:inotify", OpenDescriptors())
        Form.cmdOnce.PerformClick()
        Assert.Contains("Kein valnemex HID-Device gefunden.", Results())
        ' With the wrong vendor id the device gets no report.
        Assert.Empty(Received(Admitto))

        Form.txtVendorID.Text = "16D0"
        Form.cmdOnce.PerformClick()
        Assert.Equal({"00 01 00 03 00 00 00 00 00"}, Received(Admitto))
    End Sub

    <Fact>
    Public Sub Close_ReleasesTheDeviceAndItsNotifications()
        Dim Admitto As String = Plug("admitto", "16D0 0819 9 9")
        Form.cmdFindDevice.PerformClick()
        ' After a search the process holds both the device file and an inotify instance, and
        ' closing the form must release both.
        Assert.Contains(Admitto, OpenDescriptors())
        Assert.Contains("anon_inode:inotify", OpenDescriptors())

        Form.Close()

        Assert.True(Form.IsDisposed)
        Assert.DoesNotContain(Admitto, OpenDescriptors())
        Assert.DoesNotContain("anon_inode:inotify", OpenDescriptors())
    End Sub
End Class
