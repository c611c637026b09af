Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents tmrContinuousDataCollect As System.Windows.Forms.Timer
    Public WithEvents cmdOnce As System.Windows.Forms.Button
    Public WithEvents GroupBoxSendData As System.Windows.Forms.GroupBox
    Public WithEvents GroupBoxHidSettings As System.Windows.Forms.GroupBox
    Public WithEvents tmrDelay As System.Windows.Forms.Timer
    Public WithEvents lstResults As System.Windows.Forms.ListBox
    Friend WithEvents GroupBoxDeviceIdentifiers As System.Windows.Forms.GroupBox
    Friend WithEvents lblVendorID As System.Windows.Forms.Label
    Friend WithEvents txtVendorID As System.Windows.Forms.TextBox
    Friend WithEvents lblProductID As System.Windows.Forms.Label
    Public WithEvents cboDatabits As System.Windows.Forms.ComboBox
    Public WithEvents cboBaudrate As System.Windows.Forms.ComboBox
    Public WithEvents cboStopbits As System.Windows.Forms.ComboBox
    Public WithEvents cboParity As System.Windows.Forms.ComboBox
    Public WithEvents cboBootloader As System.Windows.Forms.ComboBox
    Friend WithEvents lblBaudrate As System.Windows.Forms.Label
    Friend WithEvents lblParity As System.Windows.Forms.Label
    Friend WithEvents lblStopbits As System.Windows.Forms.Label
    Friend WithEvents lblAnzBit As System.Windows.Forms.Label
    Public WithEvents GroupBoxSettings As System.Windows.Forms.GroupBox
    Friend WithEvents lblBootMode As System.Windows.Forms.Label
    Friend WithEvents lblOpMode As System.Windows.Forms.Label
    Public WithEvents cboOpMode As System.Windows.Forms.ComboBox
    Public WithEvents cboProductId As System.Windows.Forms.ComboBox
    Friend WithEvents lblInterface As System.Windows.Forms.Label
    Public WithEvents cboIfType As System.Windows.Forms.ComboBox
    Friend WithEvents lblSprache As System.Windows.Forms.Label
    Public WithEvents cboSprache As System.Windows.Forms.ComboBox
    Friend WithEvents cmdFindDevice As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrContinuousDataCollect = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBoxSendData = New System.Windows.Forms.GroupBox
        Me.cmdFindDevice = New System.Windows.Forms.Button
        Me.cmdOnce = New System.Windows.Forms.Button
        Me.GroupBoxHidSettings = New System.Windows.Forms.GroupBox
        Me.lblSprache = New System.Windows.Forms.Label
        Me.cboSprache = New System.Windows.Forms.ComboBox
        Me.lblParity = New System.Windows.Forms.Label
        Me.lblStopbits = New System.Windows.Forms.Label
        Me.lblAnzBit = New System.Windows.Forms.Label
        Me.lblBaudrate = New System.Windows.Forms.Label
        Me.cboParity = New System.Windows.Forms.ComboBox
        Me.cboStopbits = New System.Windows.Forms.ComboBox
        Me.cboDatabits = New System.Windows.Forms.ComboBox
        Me.cboBaudrate = New System.Windows.Forms.ComboBox
        Me.cboBootloader = New System.Windows.Forms.ComboBox
        Me.tmrDelay = New System.Windows.Forms.Timer(Me.components)
        Me.lstResults = New System.Windows.Forms.ListBox
        Me.GroupBoxDeviceIdentifiers = New System.Windows.Forms.GroupBox
        Me.cboProductId = New System.Windows.Forms.ComboBox
        Me.lblProductID = New System.Windows.Forms.Label
        Me.txtVendorID = New System.Windows.Forms.TextBox
        Me.lblVendorID = New System.Windows.Forms.Label
        Me.GroupBoxSettings = New System.Windows.Forms.GroupBox
        Me.cboIfType = New System.Windows.Forms.ComboBox
        Me.lblInterface = New System.Windows.Forms.Label
        Me.lblOpMode = New System.Windows.Forms.Label
        Me.lblBootMode = New System.Windows.Forms.Label
        Me.cboOpMode = New System.Windows.Forms.ComboBox
        Me.GroupBoxSendData.SuspendLayout()
        Me.GroupBoxHidSettings.SuspendLayout()
        Me.GroupBoxDeviceIdentifiers.SuspendLayout()
        Me.GroupBoxSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'tmrContinuousDataCollect
        '
        Me.tmrContinuousDataCollect.Interval = 1
        '
        'GroupBoxSendData
        '
        Me.GroupBoxSendData.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBoxSendData.Controls.Add(Me.cmdFindDevice)
        Me.GroupBoxSendData.Controls.Add(Me.cmdOnce)
        Me.GroupBoxSendData.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxSendData.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupBoxSendData.Location = New System.Drawing.Point(12, 110)
        Me.GroupBoxSendData.Name = "GroupBoxSendData"
        Me.GroupBoxSendData.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBoxSendData.Size = New System.Drawing.Size(293, 224)
        Me.GroupBoxSendData.TabIndex = 7
        Me.GroupBoxSendData.TabStop = False
        Me.GroupBoxSendData.Text = "ADMITTO"
        '
        'cmdFindDevice
        '
        Me.cmdFindDevice.Location = New System.Drawing.Point(9, 24)
        Me.cmdFindDevice.Name = "cmdFindDevice"
        Me.cmdFindDevice.Size = New System.Drawing.Size(278, 87)
        Me.cmdFindDevice.TabIndex = 11
        Me.cmdFindDevice.Text = "Suche ADMITTO"
        Me.cmdFindDevice.UseMnemonic = False
        '
        'cmdOnce
        '
        Me.cmdOnce.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOnce.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOnce.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOnce.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOnce.Location = New System.Drawing.Point(9, 121)
        Me.cmdOnce.Name = "cmdOnce"
        Me.cmdOnce.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOnce.Size = New System.Drawing.Size(278, 92)
        Me.cmdOnce.TabIndex = 8
        Me.cmdOnce.Text = "Sende Parameter an ADMITTO"
        Me.cmdOnce.UseVisualStyleBackColor = False
        '
        'GroupBoxHidSettings
        '
        Me.GroupBoxHidSettings.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.GroupBoxHidSettings.Controls.Add(Me.lblSprache)
        Me.GroupBoxHidSettings.Controls.Add(Me.cboSprache)
        Me.GroupBoxHidSettings.Controls.Add(Me.lblParity)
        Me.GroupBoxHidSettings.Controls.Add(Me.lblStopbits)
        Me.GroupBoxHidSettings.Controls.Add(Me.lblAnzBit)
        Me.GroupBoxHidSettings.Controls.Add(Me.lblBaudrate)
        Me.GroupBoxHidSettings.Controls.Add(Me.cboParity)
        Me.GroupBoxHidSettings.Controls.Add(Me.cboStopbits)
        Me.GroupBoxHidSettings.Controls.Add(Me.cboDatabits)
        Me.GroupBoxHidSettings.Controls.Add(Me.cboBaudrate)
        Me.GroupBoxHidSettings.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxHidSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupBoxHidSettings.Location = New System.Drawing.Point(311, 159)
        Me.GroupBoxHidSettings.Name = "GroupBoxHidSettings"
        Me.GroupBoxHidSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBoxHidSettings.Size = New System.Drawing.Size(307, 175)
        Me.GroupBoxHidSettings.TabIndex = 1
        Me.GroupBoxHidSettings.TabStop = False
        Me.GroupBoxHidSettings.Text = "PRIMO Interface-Parameter (nur für den HID-Mode!)"
        '
        'lblSprache
        '
        Me.lblSprache.Location = New System.Drawing.Point(7, 139)
        Me.lblSprache.Name = "lblSprache"
        Me.lblSprache.Size = New System.Drawing.Size(100, 23)
        Me.lblSprache.TabIndex = 15
        Me.lblSprache.Text = "Sprache:"
        '
        'cboSprache
        '
        Me.cboSprache.BackColor = System.Drawing.SystemColors.Window
        Me.cboSprache.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboSprache.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSprache.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboSprache.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboSprache.Location = New System.Drawing.Point(145, 136)
        Me.cboSprache.Name = "cboSprache"
        Me.cboSprache.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboSprache.Size = New System.Drawing.Size(156, 22)
        Me.cboSprache.TabIndex = 14
        '
        'lblParity
        '
        Me.lblParity.Location = New System.Drawing.Point(6, 111)
        Me.lblParity.Name = "lblParity"
        Me.lblParity.Size = New System.Drawing.Size(100, 23)
        Me.lblParity.TabIndex = 13
        Me.lblParity.Text = "Parität:"
        '
        'lblStopbits
        '
        Me.lblStopbits.Location = New System.Drawing.Point(6, 83)
        Me.lblStopbits.Name = "lblStopbits"
        Me.lblStopbits.Size = New System.Drawing.Size(100, 23)
        Me.lblStopbits.TabIndex = 12
        Me.lblStopbits.Text = "Anzahl Stopbits:"
        '
        'lblAnzBit
        '
        Me.lblAnzBit.Location = New System.Drawing.Point(7, 55)
        Me.lblAnzBit.Name = "lblAnzBit"
        Me.lblAnzBit.Size = New System.Drawing.Size(100, 23)
        Me.lblAnzBit.TabIndex = 11
        Me.lblAnzBit.Text = "Anzahl Datenbits:"
        '
        'lblBaudrate
        '
        Me.lblBaudrate.Location = New System.Drawing.Point(6, 28)
        Me.lblBaudrate.Name = "lblBaudrate"
        Me.lblBaudrate.Size = New System.Drawing.Size(100, 23)
        Me.lblBaudrate.TabIndex = 10
        Me.lblBaudrate.Text = "Baudrate:"
        '
        'cboParity
        '
        Me.cboParity.BackColor = System.Drawing.SystemColors.Window
        Me.cboParity.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboParity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboParity.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboParity.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboParity.Location = New System.Drawing.Point(145, 108)
        Me.cboParity.Name = "cboParity"
        Me.cboParity.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboParity.Size = New System.Drawing.Size(156, 22)
        Me.cboParity.TabIndex = 5
        '
        'cboStopbits
        '
        Me.cboStopbits.BackColor = System.Drawing.SystemColors.Window
        Me.cboStopbits.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboStopbits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStopbits.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboStopbits.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboStopbits.Location = New System.Drawing.Point(145, 80)
        Me.cboStopbits.Name = "cboStopbits"
        Me.cboStopbits.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboStopbits.Size = New System.Drawing.Size(156, 22)
        Me.cboStopbits.TabIndex = 4
        '
        'cboDatabits
        '
        Me.cboDatabits.BackColor = System.Drawing.SystemColors.Window
        Me.cboDatabits.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboDatabits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDatabits.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDatabits.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboDatabits.Location = New System.Drawing.Point(145, 52)
        Me.cboDatabits.Name = "cboDatabits"
        Me.cboDatabits.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboDatabits.Size = New System.Drawing.Size(156, 22)
        Me.cboDatabits.TabIndex = 3
        '
        'cboBaudrate
        '
        Me.cboBaudrate.BackColor = System.Drawing.SystemColors.Window
        Me.cboBaudrate.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboBaudrate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBaudrate.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboBaudrate.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboBaudrate.Location = New System.Drawing.Point(145, 25)
        Me.cboBaudrate.Name = "cboBaudrate"
        Me.cboBaudrate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboBaudrate.Size = New System.Drawing.Size(156, 22)
        Me.cboBaudrate.TabIndex = 2
        '
        'cboBootloader
        '
        Me.cboBootloader.BackColor = System.Drawing.SystemColors.Window
        Me.cboBootloader.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboBootloader.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBootloader.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboBootloader.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboBootloader.Location = New System.Drawing.Point(146, 62)
        Me.cboBootloader.Name = "cboBootloader"
        Me.cboBootloader.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboBootloader.Size = New System.Drawing.Size(155, 22)
        Me.cboBootloader.TabIndex = 6
        '
        'tmrDelay
        '
        Me.tmrDelay.Interval = 1
        '
        'lstResults
        '
        Me.lstResults.BackColor = System.Drawing.SystemColors.Window
        Me.lstResults.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstResults.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstResults.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstResults.HorizontalScrollbar = True
        Me.lstResults.ItemHeight = 14
        Me.lstResults.Location = New System.Drawing.Point(12, 349)
        Me.lstResults.Name = "lstResults"
        Me.lstResults.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstResults.Size = New System.Drawing.Size(606, 200)
        Me.lstResults.TabIndex = 0
        '
        'GroupBoxDeviceIdentifiers
        '
        Me.GroupBoxDeviceIdentifiers.Controls.Add(Me.cboProductId)
        Me.GroupBoxDeviceIdentifiers.Controls.Add(Me.lblProductID)
        Me.GroupBoxDeviceIdentifiers.Controls.Add(Me.txtVendorID)
        Me.GroupBoxDeviceIdentifiers.Controls.Add(Me.lblVendorID)
        Me.GroupBoxDeviceIdentifiers.Location = New System.Drawing.Point(12, 12)
        Me.GroupBoxDeviceIdentifiers.Name = "GroupBoxDeviceIdentifiers"
        Me.GroupBoxDeviceIdentifiers.Size = New System.Drawing.Size(293, 92)
        Me.GroupBoxDeviceIdentifiers.TabIndex = 10
        Me.GroupBoxDeviceIdentifiers.TabStop = False
        Me.GroupBoxDeviceIdentifiers.Text = "USB Kennungen"
        '
        'cboProductId
        '
        Me.cboProductId.BackColor = System.Drawing.SystemColors.Window
        Me.cboProductId.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboProductId.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProductId.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboProductId.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboProductId.Location = New System.Drawing.Point(98, 62)
        Me.cboProductId.Name = "cboProductId"
        Me.cboProductId.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboProductId.Size = New System.Drawing.Size(189, 22)
        Me.cboProductId.TabIndex = 8
        '
        'lblProductID
        '
        Me.lblProductID.Location = New System.Drawing.Point(6, 67)
        Me.lblProductID.Name = "lblProductID"
        Me.lblProductID.Size = New System.Drawing.Size(112, 23)
        Me.lblProductID.TabIndex = 2
        Me.lblProductID.Text = "Product ID (hex):"
        '
        'txtVendorID
        '
        Me.txtVendorID.Location = New System.Drawing.Point(98, 24)
        Me.txtVendorID.Name = "txtVendorID"
        Me.txtVendorID.Size = New System.Drawing.Size(189, 20)
        Me.txtVendorID.TabIndex = 1
        Me.txtVendorID.Text = "16D0"
        '
        'lblVendorID
        '
        Me.lblVendorID.Location = New System.Drawing.Point(6, 27)
        Me.lblVendorID.Name = "lblVendorID"
        Me.lblVendorID.Size = New System.Drawing.Size(112, 23)
        Me.lblVendorID.TabIndex = 0
        Me.lblVendorID.Text = "Vendor ID (hex):"
        '
        'GroupBoxSettings
        '
        Me.GroupBoxSettings.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.GroupBoxSettings.Controls.Add(Me.cboIfType)
        Me.GroupBoxSettings.Controls.Add(Me.lblInterface)
        Me.GroupBoxSettings.Controls.Add(Me.lblOpMode)
        Me.GroupBoxSettings.Controls.Add(Me.lblBootMode)
        Me.GroupBoxSettings.Controls.Add(Me.cboBootloader)
        Me.GroupBoxSettings.Controls.Add(Me.cboOpMode)
        Me.GroupBoxSettings.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupBoxSettings.Location = New System.Drawing.Point(311, 12)
        Me.GroupBoxSettings.Name = "GroupBoxSettings"
        Me.GroupBoxSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBoxSettings.Size = New System.Drawing.Size(307, 141)
        Me.GroupBoxSettings.TabIndex = 11
        Me.GroupBoxSettings.TabStop = False
        Me.GroupBoxSettings.Text = "ADMITTO Interface-Parameter "
        '
        'cboIfType
        '
        Me.cboIfType.BackColor = System.Drawing.SystemColors.Window
        Me.cboIfType.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboIfType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboIfType.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboIfType.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboIfType.Location = New System.Drawing.Point(145, 105)
        Me.cboIfType.Name = "cboIfType"
        Me.cboIfType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboIfType.Size = New System.Drawing.Size(156, 22)
        Me.cboIfType.TabIndex = 2
        '
        'lblInterface
        '
        Me.lblInterface.Location = New System.Drawing.Point(7, 100)
        Me.lblInterface.Name = "lblInterface"
        Me.lblInterface.Size = New System.Drawing.Size(122, 29)
        Me.lblInterface.TabIndex = 10
        Me.lblInterface.Text = "Hupe auf ADMITTO-Interface"
        '
        'lblOpMode
        '
        Me.lblOpMode.Location = New System.Drawing.Point(7, 24)
        Me.lblOpMode.Name = "lblOpMode"
        Me.lblOpMode.Size = New System.Drawing.Size(133, 22)
        Me.lblOpMode.TabIndex = 12
        Me.lblOpMode.Text = "Betriebsmode:"
        '
        'lblBootMode
        '
        Me.lblBootMode.Location = New System.Drawing.Point(7, 56)
        Me.lblBootMode.Name = "lblBootMode"
        Me.lblBootMode.Size = New System.Drawing.Size(133, 34)
        Me.lblBootMode.TabIndex = 11
        Me.lblBootMode.Text = "Bootloader aktivieren:      (für Firmware-Update)"
        '
        'cboOpMode
        '
        Me.cboOpMode.BackColor = System.Drawing.SystemColors.Window
        Me.cboOpMode.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboOpMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOpMode.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboOpMode.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboOpMode.Location = New System.Drawing.Point(146, 22)
        Me.cboOpMode.Name = "cboOpMode"
        Me.cboOpMode.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboOpMode.Size = New System.Drawing.Size(155, 22)
        Me.cboOpMode.TabIndex = 7
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(630, 556)
        Me.Controls.Add(Me.GroupBoxSettings)
        Me.Controls.Add(Me.GroupBoxDeviceIdentifiers)
        Me.Controls.Add(Me.GroupBoxSendData)
        Me.Controls.Add(Me.GroupBoxHidSettings)
        Me.Controls.Add(Me.lstResults)
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(21, 28)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "valnemex - Admitto-Konfigurator 68308E 19.07.2019"
        Me.GroupBoxSendData.ResumeLayout(False)
        Me.GroupBoxHidSettings.ResumeLayout(False)
        Me.GroupBoxDeviceIdentifiers.ResumeLayout(False)
        Me.GroupBoxDeviceIdentifiers.PerformLayout()
        Me.GroupBoxSettings.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
