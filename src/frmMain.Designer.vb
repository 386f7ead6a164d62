<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.lstResponses = New System.Windows.Forms.ListBox()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.cboComPort = New System.Windows.Forms.ComboBox()
        Me.tmrRPC = New System.Windows.Forms.Timer(Me.components)
        Me.btnInitialise = New System.Windows.Forms.Button()
        Me.tmrStatusCheck = New System.Windows.Forms.Timer(Me.components)
        Me.txtInit = New System.Windows.Forms.TextBox()
        Me.txtDevStatus = New System.Windows.Forms.TextBox()
        Me.btnCheckStatus = New System.Windows.Forms.Button()
        Me.txtDevID = New System.Windows.Forms.TextBox()
        Me.btnDevID = New System.Windows.Forms.Button()
        Me.txtErase = New System.Windows.Forms.TextBox()
        Me.btnErase = New System.Windows.Forms.Button()
        Me.txtSerialExecutionMode = New System.Windows.Forms.TextBox()
        Me.btnSerialExecutionMode = New System.Windows.Forms.Button()
        Me.txtDownloadPE = New System.Windows.Forms.TextBox()
        Me.btnDownLoadPE = New System.Windows.Forms.Button()
        Me.txtExitProgMode = New System.Windows.Forms.TextBox()
        Me.btnExitProgMode = New System.Windows.Forms.Button()
        Me.txtDevName = New System.Windows.Forms.TextBox()
        Me.txtPE_EXEC_VERSION = New System.Windows.Forms.TextBox()
        Me.btnPE_EXEC_VERSION = New System.Windows.Forms.Button()
        Me.txtPE_Dev_ID = New System.Windows.Forms.TextBox()
        Me.btnPE_Dev_ID = New System.Windows.Forms.Button()
        Me.chkSHowRPCTraffic = New System.Windows.Forms.CheckBox()
        Me.txtBurnFile = New System.Windows.Forms.TextBox()
        Me.btnLoadBurnFile = New System.Windows.Forms.Button()
        Me.txtProgramFileStatus = New System.Windows.Forms.TextBox()
        Me.btnProgram = New System.Windows.Forms.Button()
        Me.txtPEChipErase = New System.Windows.Forms.TextBox()
        Me.btnPEChipErase = New System.Windows.Forms.Button()
        Me.lstHexFile = New System.Windows.Forms.ListBox()
        Me.txtElapsed = New System.Windows.Forms.TextBox()
        Me.txtReadElapsed = New System.Windows.Forms.TextBox()
        Me.txtReadStatus = New System.Windows.Forms.TextBox()
        Me.btnRead = New System.Windows.Forms.Button()
        Me.txtVerifyElapsed = New System.Windows.Forms.TextBox()
        Me.txtVerifyStatus = New System.Windows.Forms.TextBox()
        Me.btnVerify = New System.Windows.Forms.Button()
        Me.txtChecksumDevice = New System.Windows.Forms.TextBox()
        Me.txtChecksumFile = New System.Windows.Forms.TextBox()
        Me.btnChecksum = New System.Windows.Forms.Button()
        Me.txtLoadMMBasicStatus = New System.Windows.Forms.TextBox()
        Me.btnLoadMMBasic = New System.Windows.Forms.Button()
        Me.chkVerbose = New System.Windows.Forms.CheckBox()
        Me.tmrStatusUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblConnectStatus = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lstResponses
        '
        Me.lstResponses.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstResponses.FormattingEnabled = True
        Me.lstResponses.ItemHeight = 15
        Me.lstResponses.Location = New System.Drawing.Point(412, 85)
        Me.lstResponses.Name = "lstResponses"
        Me.lstResponses.Size = New System.Drawing.Size(370, 64)
        Me.lstResponses.TabIndex = 0
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(12, 49)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(93, 20)
        Me.btnConnect.TabIndex = 1
        Me.btnConnect.Text = "Connect"
        Me.ToolTip1.SetToolTip(Me.btnConnect, "Connect to the Micromite")
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'cboComPort
        '
        Me.cboComPort.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboComPort.FormatString = "00"
        Me.cboComPort.FormattingEnabled = True
        Me.cboComPort.Location = New System.Drawing.Point(230, 48)
        Me.cboComPort.Name = "cboComPort"
        Me.cboComPort.Size = New System.Drawing.Size(51, 23)
        Me.cboComPort.Sorted = True
        Me.cboComPort.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.cboComPort, "Comport Number")
        '
        'btnInitialise
        '
        Me.btnInitialise.Location = New System.Drawing.Point(18, 755)
        Me.btnInitialise.Name = "btnInitialise"
        Me.btnInitialise.Size = New System.Drawing.Size(93, 20)
        Me.btnInitialise.TabIndex = 4
        Me.btnInitialise.Text = "Initialise"
        Me.btnInitialise.UseVisualStyleBackColor = True
        Me.btnInitialise.Visible = False
        '
        'txtInit
        '
        Me.txtInit.Location = New System.Drawing.Point(117, 755)
        Me.txtInit.Name = "txtInit"
        Me.txtInit.Size = New System.Drawing.Size(169, 20)
        Me.txtInit.TabIndex = 5
        '
        'txtDevStatus
        '
        Me.txtDevStatus.Location = New System.Drawing.Point(117, 781)
        Me.txtDevStatus.Name = "txtDevStatus"
        Me.txtDevStatus.Size = New System.Drawing.Size(169, 20)
        Me.txtDevStatus.TabIndex = 7
        '
        'btnCheckStatus
        '
        Me.btnCheckStatus.Location = New System.Drawing.Point(18, 781)
        Me.btnCheckStatus.Name = "btnCheckStatus"
        Me.btnCheckStatus.Size = New System.Drawing.Size(93, 20)
        Me.btnCheckStatus.TabIndex = 6
        Me.btnCheckStatus.Text = "Status"
        Me.btnCheckStatus.UseVisualStyleBackColor = True
        Me.btnCheckStatus.Visible = False
        '
        'txtDevID
        '
        Me.txtDevID.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDevID.Location = New System.Drawing.Point(308, 116)
        Me.txtDevID.Name = "txtDevID"
        Me.txtDevID.Size = New System.Drawing.Size(83, 22)
        Me.txtDevID.TabIndex = 9
        '
        'btnDevID
        '
        Me.btnDevID.Location = New System.Drawing.Point(32, 705)
        Me.btnDevID.Name = "btnDevID"
        Me.btnDevID.Size = New System.Drawing.Size(93, 20)
        Me.btnDevID.TabIndex = 8
        Me.btnDevID.Text = "Dev ID"
        Me.btnDevID.UseVisualStyleBackColor = True
        Me.btnDevID.Visible = False
        '
        'txtErase
        '
        Me.txtErase.Location = New System.Drawing.Point(130, 660)
        Me.txtErase.Name = "txtErase"
        Me.txtErase.Size = New System.Drawing.Size(169, 20)
        Me.txtErase.TabIndex = 11
        Me.txtErase.Visible = False
        '
        'btnErase
        '
        Me.btnErase.Location = New System.Drawing.Point(12, 686)
        Me.btnErase.Name = "btnErase"
        Me.btnErase.Size = New System.Drawing.Size(93, 20)
        Me.btnErase.TabIndex = 10
        Me.btnErase.Text = "Erase"
        Me.btnErase.UseVisualStyleBackColor = True
        Me.btnErase.Visible = False
        '
        'txtSerialExecutionMode
        '
        Me.txtSerialExecutionMode.Location = New System.Drawing.Point(426, 712)
        Me.txtSerialExecutionMode.Name = "txtSerialExecutionMode"
        Me.txtSerialExecutionMode.Size = New System.Drawing.Size(169, 20)
        Me.txtSerialExecutionMode.TabIndex = 13
        '
        'btnSerialExecutionMode
        '
        Me.btnSerialExecutionMode.Location = New System.Drawing.Point(327, 712)
        Me.btnSerialExecutionMode.Name = "btnSerialExecutionMode"
        Me.btnSerialExecutionMode.Size = New System.Drawing.Size(93, 20)
        Me.btnSerialExecutionMode.TabIndex = 12
        Me.btnSerialExecutionMode.Text = "Ser Exec Mode"
        Me.btnSerialExecutionMode.UseVisualStyleBackColor = True
        Me.btnSerialExecutionMode.Visible = False
        '
        'txtDownloadPE
        '
        Me.txtDownloadPE.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDownloadPE.Location = New System.Drawing.Point(111, 142)
        Me.txtDownloadPE.Name = "txtDownloadPE"
        Me.txtDownloadPE.Size = New System.Drawing.Size(280, 22)
        Me.txtDownloadPE.TabIndex = 15
        '
        'btnDownLoadPE
        '
        Me.btnDownLoadPE.Location = New System.Drawing.Point(327, 738)
        Me.btnDownLoadPE.Name = "btnDownLoadPE"
        Me.btnDownLoadPE.Size = New System.Drawing.Size(93, 20)
        Me.btnDownLoadPE.TabIndex = 14
        Me.btnDownLoadPE.Text = "Download PE"
        Me.btnDownLoadPE.UseVisualStyleBackColor = True
        Me.btnDownLoadPE.Visible = False
        '
        'txtExitProgMode
        '
        Me.txtExitProgMode.Location = New System.Drawing.Point(111, 587)
        Me.txtExitProgMode.Name = "txtExitProgMode"
        Me.txtExitProgMode.Size = New System.Drawing.Size(169, 20)
        Me.txtExitProgMode.TabIndex = 17
        '
        'btnExitProgMode
        '
        Me.btnExitProgMode.Enabled = False
        Me.btnExitProgMode.Location = New System.Drawing.Point(12, 279)
        Me.btnExitProgMode.Name = "btnExitProgMode"
        Me.btnExitProgMode.Size = New System.Drawing.Size(93, 20)
        Me.btnExitProgMode.TabIndex = 16
        Me.btnExitProgMode.Text = "Exit Prog Mode"
        Me.ToolTip1.SetToolTip(Me.btnExitProgMode, "Release Target Chip from Programming Mode")
        Me.btnExitProgMode.UseVisualStyleBackColor = True
        '
        'txtDevName
        '
        Me.txtDevName.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDevName.Location = New System.Drawing.Point(111, 116)
        Me.txtDevName.Name = "txtDevName"
        Me.txtDevName.Size = New System.Drawing.Size(126, 22)
        Me.txtDevName.TabIndex = 20
        '
        'txtPE_EXEC_VERSION
        '
        Me.txtPE_EXEC_VERSION.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPE_EXEC_VERSION.Location = New System.Drawing.Point(111, 168)
        Me.txtPE_EXEC_VERSION.Name = "txtPE_EXEC_VERSION"
        Me.txtPE_EXEC_VERSION.Size = New System.Drawing.Size(280, 22)
        Me.txtPE_EXEC_VERSION.TabIndex = 22
        Me.ToolTip1.SetToolTip(Me.txtPE_EXEC_VERSION, "PE Downlaod Status Indicator")
        '
        'btnPE_EXEC_VERSION
        '
        Me.btnPE_EXEC_VERSION.Location = New System.Drawing.Point(327, 764)
        Me.btnPE_EXEC_VERSION.Name = "btnPE_EXEC_VERSION"
        Me.btnPE_EXEC_VERSION.Size = New System.Drawing.Size(93, 20)
        Me.btnPE_EXEC_VERSION.TabIndex = 21
        Me.btnPE_EXEC_VERSION.Text = "PE_EXEC_VERSION"
        Me.btnPE_EXEC_VERSION.UseVisualStyleBackColor = True
        Me.btnPE_EXEC_VERSION.Visible = False
        '
        'txtPE_Dev_ID
        '
        Me.txtPE_Dev_ID.Location = New System.Drawing.Point(426, 790)
        Me.txtPE_Dev_ID.Name = "txtPE_Dev_ID"
        Me.txtPE_Dev_ID.Size = New System.Drawing.Size(169, 20)
        Me.txtPE_Dev_ID.TabIndex = 24
        '
        'btnPE_Dev_ID
        '
        Me.btnPE_Dev_ID.Location = New System.Drawing.Point(327, 790)
        Me.btnPE_Dev_ID.Name = "btnPE_Dev_ID"
        Me.btnPE_Dev_ID.Size = New System.Drawing.Size(93, 20)
        Me.btnPE_Dev_ID.TabIndex = 23
        Me.btnPE_Dev_ID.Text = "PE_Dev_ID"
        Me.btnPE_Dev_ID.UseVisualStyleBackColor = True
        Me.btnPE_Dev_ID.Visible = False
        '
        'chkSHowRPCTraffic
        '
        Me.chkSHowRPCTraffic.AutoSize = True
        Me.chkSHowRPCTraffic.Location = New System.Drawing.Point(412, 48)
        Me.chkSHowRPCTraffic.Name = "chkSHowRPCTraffic"
        Me.chkSHowRPCTraffic.Size = New System.Drawing.Size(111, 17)
        Me.chkSHowRPCTraffic.TabIndex = 25
        Me.chkSHowRPCTraffic.Text = "Show RPC Traffic"
        Me.chkSHowRPCTraffic.UseVisualStyleBackColor = True
        '
        'txtBurnFile
        '
        Me.txtBurnFile.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBurnFile.Location = New System.Drawing.Point(111, 12)
        Me.txtBurnFile.Name = "txtBurnFile"
        Me.txtBurnFile.Size = New System.Drawing.Size(661, 23)
        Me.txtBurnFile.TabIndex = 27
        '
        'btnLoadBurnFile
        '
        Me.btnLoadBurnFile.Location = New System.Drawing.Point(12, 12)
        Me.btnLoadBurnFile.Name = "btnLoadBurnFile"
        Me.btnLoadBurnFile.Size = New System.Drawing.Size(93, 20)
        Me.btnLoadBurnFile.TabIndex = 26
        Me.btnLoadBurnFile.Text = "Load Hex File to program"
        Me.btnLoadBurnFile.UseVisualStyleBackColor = True
        '
        'txtProgramFileStatus
        '
        Me.txtProgramFileStatus.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProgramFileStatus.Location = New System.Drawing.Point(111, 220)
        Me.txtProgramFileStatus.Name = "txtProgramFileStatus"
        Me.txtProgramFileStatus.Size = New System.Drawing.Size(83, 22)
        Me.txtProgramFileStatus.TabIndex = 29
        Me.ToolTip1.SetToolTip(Me.txtProgramFileStatus, "Program percentage completed")
        '
        'btnProgram
        '
        Me.btnProgram.Enabled = False
        Me.btnProgram.Location = New System.Drawing.Point(12, 220)
        Me.btnProgram.Name = "btnProgram"
        Me.btnProgram.Size = New System.Drawing.Size(93, 20)
        Me.btnProgram.TabIndex = 28
        Me.btnProgram.Text = "Program"
        Me.ToolTip1.SetToolTip(Me.btnProgram, "Click to Program Target Chip")
        Me.btnProgram.UseVisualStyleBackColor = True
        '
        'txtPEChipErase
        '
        Me.txtPEChipErase.Location = New System.Drawing.Point(426, 816)
        Me.txtPEChipErase.Name = "txtPEChipErase"
        Me.txtPEChipErase.Size = New System.Drawing.Size(169, 20)
        Me.txtPEChipErase.TabIndex = 31
        '
        'btnPEChipErase
        '
        Me.btnPEChipErase.Location = New System.Drawing.Point(327, 816)
        Me.btnPEChipErase.Name = "btnPEChipErase"
        Me.btnPEChipErase.Size = New System.Drawing.Size(93, 20)
        Me.btnPEChipErase.TabIndex = 30
        Me.btnPEChipErase.Text = "PE_ERASE"
        Me.btnPEChipErase.UseVisualStyleBackColor = True
        Me.btnPEChipErase.Visible = False
        '
        'lstHexFile
        '
        Me.lstHexFile.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstHexFile.FormattingEnabled = True
        Me.lstHexFile.ItemHeight = 15
        Me.lstHexFile.Location = New System.Drawing.Point(412, 183)
        Me.lstHexFile.Name = "lstHexFile"
        Me.lstHexFile.Size = New System.Drawing.Size(370, 184)
        Me.lstHexFile.TabIndex = 32
        '
        'txtElapsed
        '
        Me.txtElapsed.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtElapsed.Location = New System.Drawing.Point(200, 220)
        Me.txtElapsed.Name = "txtElapsed"
        Me.txtElapsed.Size = New System.Drawing.Size(80, 22)
        Me.txtElapsed.TabIndex = 33
        Me.ToolTip1.SetToolTip(Me.txtElapsed, "Duration of program operation")
        '
        'txtReadElapsed
        '
        Me.txtReadElapsed.Location = New System.Drawing.Point(318, 686)
        Me.txtReadElapsed.Name = "txtReadElapsed"
        Me.txtReadElapsed.Size = New System.Drawing.Size(80, 20)
        Me.txtReadElapsed.TabIndex = 36
        Me.txtReadElapsed.Visible = False
        '
        'txtReadStatus
        '
        Me.txtReadStatus.Location = New System.Drawing.Point(229, 686)
        Me.txtReadStatus.Name = "txtReadStatus"
        Me.txtReadStatus.Size = New System.Drawing.Size(83, 20)
        Me.txtReadStatus.TabIndex = 35
        Me.txtReadStatus.Visible = False
        '
        'btnRead
        '
        Me.btnRead.Location = New System.Drawing.Point(130, 686)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.Size = New System.Drawing.Size(93, 20)
        Me.btnRead.TabIndex = 34
        Me.btnRead.Text = "Read"
        Me.btnRead.UseVisualStyleBackColor = True
        Me.btnRead.Visible = False
        '
        'txtVerifyElapsed
        '
        Me.txtVerifyElapsed.Location = New System.Drawing.Point(318, 712)
        Me.txtVerifyElapsed.Name = "txtVerifyElapsed"
        Me.txtVerifyElapsed.Size = New System.Drawing.Size(80, 20)
        Me.txtVerifyElapsed.TabIndex = 39
        Me.txtVerifyElapsed.Visible = False
        '
        'txtVerifyStatus
        '
        Me.txtVerifyStatus.Location = New System.Drawing.Point(229, 712)
        Me.txtVerifyStatus.Name = "txtVerifyStatus"
        Me.txtVerifyStatus.Size = New System.Drawing.Size(83, 20)
        Me.txtVerifyStatus.TabIndex = 38
        Me.txtVerifyStatus.Visible = False
        '
        'btnVerify
        '
        Me.btnVerify.Location = New System.Drawing.Point(130, 712)
        Me.btnVerify.Name = "btnVerify"
        Me.btnVerify.Size = New System.Drawing.Size(93, 20)
        Me.btnVerify.TabIndex = 37
        Me.btnVerify.Text = "Verify"
        Me.btnVerify.UseVisualStyleBackColor = True
        Me.btnVerify.Visible = False
        '
        'txtChecksumDevice
        '
        Me.txtChecksumDevice.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtChecksumDevice.Location = New System.Drawing.Point(111, 246)
        Me.txtChecksumDevice.Name = "txtChecksumDevice"
        Me.txtChecksumDevice.Size = New System.Drawing.Size(280, 22)
        Me.txtChecksumDevice.TabIndex = 42
        Me.ToolTip1.SetToolTip(Me.txtChecksumDevice, "State of Checksum Verification")
        '
        'txtChecksumFile
        '
        Me.txtChecksumFile.Location = New System.Drawing.Point(131, 686)
        Me.txtChecksumFile.Name = "txtChecksumFile"
        Me.txtChecksumFile.Size = New System.Drawing.Size(83, 20)
        Me.txtChecksumFile.TabIndex = 41
        Me.ToolTip1.SetToolTip(Me.txtChecksumFile, "Checksum Status")
        '
        'btnChecksum
        '
        Me.btnChecksum.Enabled = False
        Me.btnChecksum.Location = New System.Drawing.Point(12, 586)
        Me.btnChecksum.Name = "btnChecksum"
        Me.btnChecksum.Size = New System.Drawing.Size(93, 20)
        Me.btnChecksum.TabIndex = 40
        Me.btnChecksum.Text = "Checksum"
        Me.btnChecksum.UseVisualStyleBackColor = True
        Me.btnChecksum.Visible = False
        '
        'txtLoadMMBasicStatus
        '
        Me.txtLoadMMBasicStatus.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLoadMMBasicStatus.Location = New System.Drawing.Point(111, 85)
        Me.txtLoadMMBasicStatus.Name = "txtLoadMMBasicStatus"
        Me.txtLoadMMBasicStatus.Size = New System.Drawing.Size(280, 22)
        Me.txtLoadMMBasicStatus.TabIndex = 44
        Me.ToolTip1.SetToolTip(Me.txtLoadMMBasicStatus, "MMBasic Executive")
        '
        'btnLoadMMBasic
        '
        Me.btnLoadMMBasic.Location = New System.Drawing.Point(298, 659)
        Me.btnLoadMMBasic.Name = "btnLoadMMBasic"
        Me.btnLoadMMBasic.Size = New System.Drawing.Size(93, 20)
        Me.btnLoadMMBasic.TabIndex = 43
        Me.btnLoadMMBasic.Text = "Load MMBasic"
        Me.btnLoadMMBasic.UseVisualStyleBackColor = True
        Me.btnLoadMMBasic.Visible = False
        '
        'chkVerbose
        '
        Me.chkVerbose.AutoSize = True
        Me.chkVerbose.Location = New System.Drawing.Point(412, 160)
        Me.chkVerbose.Name = "chkVerbose"
        Me.chkVerbose.Size = New System.Drawing.Size(65, 17)
        Me.chkVerbose.TabIndex = 45
        Me.chkVerbose.Text = "Verbose"
        Me.chkVerbose.UseVisualStyleBackColor = True
        '
        'lblConnectStatus
        '
        Me.lblConnectStatus.Location = New System.Drawing.Point(114, 52)
        Me.lblConnectStatus.Name = "lblConnectStatus"
        Me.lblConnectStatus.Size = New System.Drawing.Size(80, 14)
        Me.lblConnectStatus.TabIndex = 47
        Me.lblConnectStatus.Text = "Not Connected"
        Me.lblConnectStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.lblConnectStatus, "Connect Status")
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(12, 345)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(93, 20)
        Me.btnClose.TabIndex = 49
        Me.btnClose.Text = "Close"
        Me.ToolTip1.SetToolTip(Me.btnClose, "Close Application")
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(15, 249)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(93, 14)
        Me.Label2.TabIndex = 50
        Me.Label2.Text = "Checksum Status"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.Label2, "Checksum Status")
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(9, 118)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(93, 14)
        Me.Label3.TabIndex = 51
        Me.Label3.Text = "Device"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.Label3, "Target Device")
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(243, 121)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 11)
        Me.Label4.TabIndex = 52
        Me.Label4.Text = "ID"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.Label4, "Target Device ID code")
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(9, 87)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(64, 17)
        Me.Label5.TabIndex = 53
        Me.Label5.Text = "ME  Status"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.Label5, "MMBasic Executive Status")
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(9, 144)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(93, 14)
        Me.Label6.TabIndex = 54
        Me.Label6.Text = "PE Status"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.Label6, "Programming Executive (PE) Status")
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(197, 52)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(33, 14)
        Me.Label1.TabIndex = 48
        Me.Label1.Text = "COM"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CausesValidation = False
        Me.ClientSize = New System.Drawing.Size(796, 377)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblConnectStatus)
        Me.Controls.Add(Me.chkVerbose)
        Me.Controls.Add(Me.txtLoadMMBasicStatus)
        Me.Controls.Add(Me.btnLoadMMBasic)
        Me.Controls.Add(Me.txtChecksumDevice)
        Me.Controls.Add(Me.txtChecksumFile)
        Me.Controls.Add(Me.btnChecksum)
        Me.Controls.Add(Me.txtVerifyElapsed)
        Me.Controls.Add(Me.txtVerifyStatus)
        Me.Controls.Add(Me.btnVerify)
        Me.Controls.Add(Me.txtReadElapsed)
        Me.Controls.Add(Me.txtReadStatus)
        Me.Controls.Add(Me.btnRead)
        Me.Controls.Add(Me.txtElapsed)
        Me.Controls.Add(Me.lstHexFile)
        Me.Controls.Add(Me.txtPEChipErase)
        Me.Controls.Add(Me.btnPEChipErase)
        Me.Controls.Add(Me.txtProgramFileStatus)
        Me.Controls.Add(Me.btnProgram)
        Me.Controls.Add(Me.txtBurnFile)
        Me.Controls.Add(Me.btnLoadBurnFile)
        Me.Controls.Add(Me.chkSHowRPCTraffic)
        Me.Controls.Add(Me.txtPE_Dev_ID)
        Me.Controls.Add(Me.btnPE_Dev_ID)
        Me.Controls.Add(Me.txtPE_EXEC_VERSION)
        Me.Controls.Add(Me.btnPE_EXEC_VERSION)
        Me.Controls.Add(Me.txtDevName)
        Me.Controls.Add(Me.txtExitProgMode)
        Me.Controls.Add(Me.btnExitProgMode)
        Me.Controls.Add(Me.txtDownloadPE)
        Me.Controls.Add(Me.btnDownLoadPE)
        Me.Controls.Add(Me.txtSerialExecutionMode)
        Me.Controls.Add(Me.btnSerialExecutionMode)
        Me.Controls.Add(Me.txtErase)
        Me.Controls.Add(Me.btnErase)
        Me.Controls.Add(Me.txtDevID)
        Me.Controls.Add(Me.btnDevID)
        Me.Controls.Add(Me.txtDevStatus)
        Me.Controls.Add(Me.btnCheckStatus)
        Me.Controls.Add(Me.txtInit)
        Me.Controls.Add(Me.btnInitialise)
        Me.Controls.Add(Me.cboComPort)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.lstResponses)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Text = "MMProg32RPC"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents lstResponses As System.Windows.Forms.ListBox
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents cboComPort As System.Windows.Forms.ComboBox
    Friend WithEvents tmrRPC As System.Windows.Forms.Timer
    Friend WithEvents btnInitialise As System.Windows.Forms.Button
    Friend WithEvents tmrStatusCheck As System.Windows.Forms.Timer
    Friend WithEvents txtInit As System.Windows.Forms.TextBox
    Friend WithEvents txtDevStatus As System.Windows.Forms.TextBox
    Friend WithEvents btnCheckStatus As System.Windows.Forms.Button
    Friend WithEvents txtDevID As System.Windows.Forms.TextBox
    Friend WithEvents btnDevID As System.Windows.Forms.Button
    Friend WithEvents txtErase As System.Windows.Forms.TextBox
    Friend WithEvents btnErase As System.Windows.Forms.Button
    Friend WithEvents txtSerialExecutionMode As System.Windows.Forms.TextBox
    Friend WithEvents btnSerialExecutionMode As System.Windows.Forms.Button
    Friend WithEvents txtDownloadPE As System.Windows.Forms.TextBox
    Friend WithEvents btnDownLoadPE As System.Windows.Forms.Button
    Friend WithEvents txtExitProgMode As System.Windows.Forms.TextBox
    Friend WithEvents btnExitProgMode As System.Windows.Forms.Button
    Friend WithEvents txtDevName As System.Windows.Forms.TextBox
    Friend WithEvents txtPE_EXEC_VERSION As System.Windows.Forms.TextBox
    Friend WithEvents btnPE_EXEC_VERSION As System.Windows.Forms.Button
    Friend WithEvents txtPE_Dev_ID As System.Windows.Forms.TextBox
    Friend WithEvents btnPE_Dev_ID As System.Windows.Forms.Button
    Friend WithEvents chkSHowRPCTraffic As System.Windows.Forms.CheckBox
    Friend WithEvents txtBurnFile As System.Windows.Forms.TextBox
    Friend WithEvents btnLoadBurnFile As System.Windows.Forms.Button
    Friend WithEvents txtProgramFileStatus As System.Windows.Forms.TextBox
    Friend WithEvents btnProgram As System.Windows.Forms.Button
    Friend WithEvents txtPEChipErase As System.Windows.Forms.TextBox
    Friend WithEvents btnPEChipErase As System.Windows.Forms.Button
    Friend WithEvents lstHexFile As System.Windows.Forms.ListBox
    Friend WithEvents txtElapsed As System.Windows.Forms.TextBox
    Friend WithEvents txtReadElapsed As System.Windows.Forms.TextBox
    Friend WithEvents txtReadStatus As System.Windows.Forms.TextBox
    Friend WithEvents btnRead As System.Windows.Forms.Button
    Friend WithEvents txtVerifyElapsed As System.Windows.Forms.TextBox
    Friend WithEvents txtVerifyStatus As System.Windows.Forms.TextBox
    Friend WithEvents btnVerify As System.Windows.Forms.Button
    Friend WithEvents txtChecksumDevice As System.Windows.Forms.TextBox
    Friend WithEvents txtChecksumFile As System.Windows.Forms.TextBox
    Friend WithEvents btnChecksum As System.Windows.Forms.Button
    Friend WithEvents txtLoadMMBasicStatus As System.Windows.Forms.TextBox
    Friend WithEvents btnLoadMMBasic As System.Windows.Forms.Button
    Friend WithEvents chkVerbose As System.Windows.Forms.CheckBox
    Friend WithEvents tmrStatusUpdate As System.Windows.Forms.Timer
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lblConnectStatus As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label

End Class
