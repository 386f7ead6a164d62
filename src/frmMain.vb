Imports Microsoft.Win32
Public Class frmMain

    Dim RPC As RPC                              'Implements low level serial access to the Micromite
    Dim MMProg32RPC As MMProg32RPC              'Implements target chip Erase/Read/Checksum etc using the low level RPC protocol
    Dim PE As PIC32PE
    Dim BurnFile As HexFile
    Dim uMite As uMite
    Dim ComPort As String


    Private Sub btnConnect_Click(sender As System.Object, e As System.EventArgs) Handles btnConnect.Click
        'Connect to the com port and send a command to the Micromite to see if it is running the MMBasic Executive
        Dim Response As String
        Dim Resp As Integer

        If Not ComPort = "" Then
            ' The port stays open between clicks, and PortName is only set while it is closed.
            ' Choosing another COM port after connecting has no effect until the port is closed.
            If Not SerialPort1.IsOpen Then 'Open the port if it is not open
                With SerialPort1
                    .PortName = ComPort
                    .BaudRate = 38400
                    Try
                        .Open()
                    Catch
                        MsgBox(.PortName & " is already in use. Terminate the application using " & .PortName & " and try connecting again")
                        Exit Sub
                    End Try
                End With
            End If
        Else
            MsgBox("Please select a COM port first")
            Exit Sub
        End If

        lblConnectStatus.Text = "Connected"

        txtLoadMMBasicStatus.Text = ""              'Wipe the text fields
        txtInit.Text = ""
        txtDevID.Text = ""
        txtDevName.Text = ""
        txtPE_EXEC_VERSION.Text = ""
        txtPE_Dev_ID.Text = ""
        txtPEChipErase.Text = ""

        ' The executive is downloaded on every Connect. If it fails, none of the target steps
        ' below run.
        If uMite.Download Then              'Download the MMBasic Executive if it is "missing" from the uMite
            'EXECUTIVE IS RUNNING TEST
            'Send the "download command" to the Micromite.
            'If it responds with the correct message it means that the MMBasic Executive is running in the Micromite
            Response = RPC.Send("?", "")
            ' The match ignores case (CompareMethod.Text). If there is no match, the box keeps
            ' the download's progress dots and the sequence still carries on.
            If InStr(Response, "Sam Example", CompareMethod.Text) > 0 Then
                'If MMBasic Executive is running in the Micromite show an appropriate message
                txtLoadMMBasicStatus.Text = Response
            End If
        Else
            'If the download fails display an appropriate message
            txtLoadMMBasicStatus.Text = "MMBasic Executive NOT Downloaded"
            Exit Sub
        End If

        'INCREMENTAL TESTS AT EACH STAGE
        Resp = MMProg32RPC.Initialise()         'Incremental testing of each command and display of HEX status reply
        ' Shown in binary, e.g. 5 becomes "&B101".
        txtInit.Text = "&B" & Convert.ToString(Resp, 2) '(Included as a method to verify communications with the Micromite)

        Resp = MMProg32RPC.CheckStatus()
        txtDevStatus.Text = "&B" & Convert.ToString(Resp, 2)

        txtDevID.Text = ""
        txtDevName.Text = ""
        Resp = MMProg32RPC.CheckDeviceId
        ' PE.DeviceName read below depends on this assignment having been made first.
        PE.DeviceID = Resp                      'Sets the Device Name string
        ' Shown in hex, which Convert gives in lower case, e.g. 255 becomes "&Hff".
        txtDevID.Text = "&H" & Convert.ToString(Resp, 16)
        txtDevName.Text = PE.DeviceName

        txtSerialExecutionMode.Text = ""
        Resp = MMProg32RPC.SerialExecutionMode()
        txtSerialExecutionMode.Text = "&B" & Convert.ToString(Resp, 2)
        txtDownloadPE.Text = "Installing the PE, Please wait"

        Resp = MMProg32RPC.DownLoadPE
        txtDownloadPE.Text = "Verifying Correct PE Installation"
        Resp = MMProg32RPC.PE_Exec_Version
        ' &H301 is the only version accepted as a good PE install.
        If Resp = &H301 Then
            txtDownloadPE.Text = "PE installed in target - Ver " & Hex(Resp)
            txtPE_EXEC_VERSION.Text = "Ready to Program Target Device"
        Else
            txtDownloadPE.Text = "PE NOT successfuly installed in target - Ver " & Hex(Resp)
            txtPE_EXEC_VERSION.Text = ""
        End If

        ' These buttons are enabled even when the version check above failed.
        btnProgram.Enabled = True
        btnChecksum.Enabled = True
        btnExitProgMode.Enabled = True
    End Sub

    Private Sub frmMain_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Check if a valid Port is selected
        Dim regkey As RegistryKey
        ' Load opens these keys as "Software\..."; registry key names are not case sensitive, so
        ' both refer to the same key.
        Dim RegPath = "SOFTWARE\BRIBELIX\" & Application.ProductName & "\ComPort"

        If Not ComPort = "" Then
            regkey = Registry.CurrentUser.OpenSubKey(RegPath, True)
            If regkey Is Nothing Then
                regkey = Registry.CurrentUser.CreateSubKey(RegPath)
            End If
            If Not regkey Is Nothing Then ' Could not create the key? Then return
                ' Mid from position 4 skips "COM", e.g. "COM12" becomes "12", and Val turns that
                ' into 12.
                regkey.SetValue("PortNo", Val(Mid(ComPort, 4)))
                regkey.Close()     ' Flushes and then closes the KeyName
            End If
        End If

        ' The value stored is BurnFile.FileName, not the text box contents. The save is skipped
        ' when the box is empty.
        If Not txtBurnFile.Text = "" Then
            RegPath = "SOFTWARE\BRIBELIX\" & Application.ProductName & "\BurnFile"
            regkey = Registry.CurrentUser.OpenSubKey(RegPath, True)
            If regkey Is Nothing Then
                regkey = Registry.CurrentUser.CreateSubKey(RegPath)
            End If

            If Not regkey Is Nothing Then
                regkey.SetValue("FileName", BurnFile.FileName)
                regkey.Close()
            End If
        End If
    End Sub

    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        'Make up the available combo box list of available COM ports
        Dim portNames As String()
        Dim I As Integer
        Dim ComPortNo As Integer
        Dim RegPath As String
        Dim regkey As RegistryKey

        ' Get a list of serial port names.
        portNames = System.IO.Ports.SerialPort.GetPortNames()
        If portNames Is Nothing Then
            MsgBox("There are no Com Ports detected!")
            Exit Sub
        Else
            cboComPort.Items.Clear()
            For I = portNames.GetLowerBound(0) To portNames.GetUpperBound(0)

                ' Substring(3) drops the "COM" prefix and Val makes it a number, e.g. "COM12"
                ' becomes 12. The items are numbers, which the preset loop below relies on.
                cboComPort.Items.Add(Val(portNames(I).Substring(3)))

            Next
        End If
        'Recall the ComPort used from the Registry
        ComPort = ""
        'Get the value from the registry

        RegPath = "Software\BRIBELIX\" & Application.ProductName & "\ComPort"
        regkey = Registry.CurrentUser.OpenSubKey(RegPath, False)
        ComPortNo = 1
        If Not regkey Is Nothing Then ' Was there an error opening the key?
            ComPortNo = regkey.GetValue("PortNo", 1) ' Get the value they asked for
            regkey.Close() ' Flushes and then closes the KeyName
            ComPort = "Com" & ComPortNo


            'Preset the Combo Box
            For I = 0 To cboComPort.Items.Count - 1
                ' If the saved port is no longer present, nothing is selected, but ComPort still
                ' holds the saved name.
                If cboComPort.Items(I) = ComPortNo Then
                    cboComPort.SelectedIndex = I
                    Exit For
                End If
            Next
        End If


        ' These objects are created only after the port list and registry reads. Until the form is
        ' created, the checkbox handlers test Me.Created so they never touch them while they are
        ' Nothing.
        RPC = New RPC
        MMProg32RPC = New MMProg32RPC
        PE = New PIC32PE
        BurnFile = New HexFile
        uMite = New uMite

        'Create and set parameters in the RPC class
        RPC.SerialPort = Me.SerialPort1                 'Assign handles created during form initialisation
        RPC.RPCTimer = tmrRPC
        RPC.lstResponses = lstResponses

        'Create and set parameters in the MMProg32RPC class
        With MMProg32RPC
            .RPC = RPC                                  'RPC is the low level communication interface
            .tmrStatusCheck = tmrStatusCheck            'Needed for timeout alerts to end the timer
            .tmrStatusUpdate = tmrStatusUpdate          'Timer used to update the program percentage field and time elapsed field
            .PE = PE                                    'Defines the target device characteristics and the PE to be used
            .BurnFile = BurnFile                        'This is the .hex file to be programmed into the target
            .Verbose = False                            'Switches verbose mode in the class OFF or ON
            .lstVerbose = lstHexFile                    'Defines the list box used to display operations in verbose mode
        End With


        'Create and set parameters in the uMite class
        With uMite
            .SerialPort = Me.SerialPort1                ' Pass the comport to the uMite Class
            .Verbose = False                            'Switches verbose mode OFF
            .lstShowOperations = lstHexFile             'Defines the verbose list box to use
            .FileName = Application.StartupPath & "\MMBASIC.BAS"
            ' This reads MMBASIC.BAS from the application folder at startup, before any Download
            ' call uses it.
            .Load()                                     'Open the file and load it into memory ready to download
            .DownloadStatus = txtLoadMMBasicStatus      'The text box to use for reporting status

        End With

        'Set up the tool tips
        With Me.ToolTip1
            .Active = True
            ' Setting AutomaticDelay also resets AutoPopDelay, InitialDelay and ReshowDelay, so it
            ' must come before the explicit values below or it would overwrite them.
            .AutomaticDelay = 500
            .AutoPopDelay = 5000
            .InitialDelay = 500                    'Delay of 1/2 second before the tooltip appears
            .ReshowDelay = 100
            .ShowAlways = False
            .SetToolTip(Me.btnLoadMMBasic, "Click to download the MMBasic executive to the Micromite")
            .SetToolTip(Me.btnLoadBurnFile, "Click to select .HEX file to program into the target")
            .SetToolTip(Me.lblConnectStatus, "Displays connected status")
            .SetToolTip(Me.cboComPort, "Select COMPort used to communicate with the Micromite")
            .SetToolTip(Me.btnConnect, "Click to connect to the Micromite")
        End With

        'Recall the filename of the burn file from the Registry
        BurnFile.FileName = ""
        'Get the value from the registry

        RegPath = "Software\BRIBELIX\" & Application.ProductName & "\BurnFile"
        regkey = Registry.CurrentUser.OpenSubKey(RegPath, False)
        If Not regkey Is Nothing Then ' Was there an error opening the key?
            ' Defaults to "" when the value is absent.
            BurnFile.FileName = regkey.GetValue("FileName", "") ' Get the value they asked for
            regkey.Close() ' Flushes and then closes the KeyName
            txtBurnFile.Text = BurnFile.FileName

            BurnFile.LoadFile(txtBurnFile.Text)
            ' A failed load only shows a message. Program later retries with LoadFile("") when
            ' IsLoaded is False.
            If BurnFile.IsLoaded = False Then
                MsgBox(BurnFile.FileName & " " & "NOT successfully loaded")
            End If
        End If

    End Sub

    Private Sub btnInitialise_Click(sender As System.Object, e As System.EventArgs) Handles btnInitialise.Click
        Dim Resp As Long = MMProg32RPC.Initialise
        txtInit.Text = "&B" & Convert.ToString(Resp, 2)
    End Sub

    Private Sub btnCheckStatus_Click(sender As System.Object, e As System.EventArgs) Handles btnCheckStatus.Click
        Dim Resp As Long = MMProg32RPC.CheckStatus
        txtDevStatus.Text = "&B" & Convert.ToString(Resp, 2)
    End Sub

    Private Sub btnDevID_Click(sender As System.Object, e As System.EventArgs) Handles btnDevID.Click
        txtDevID.Text = ""
        txtDevName.Text = ""
        Dim Resp As Long = MMProg32RPC.CheckDeviceId
        PE.DeviceID = Resp                      'Sets the Device Name string
        txtDevID.Text = "&H" & Convert.ToString(Resp, 16)
        txtDevName.Text = PE.DeviceName
    End Sub

    Private Sub btnErase_Click(sender As System.Object, e As System.EventArgs) Handles btnErase.Click
        txtErase.Text = ""
        MMProg32RPC.EraseChip()
        txtErase.Text = "Erased"
    End Sub

    Private Sub btnSerialExecutionMode_Click(sender As System.Object, e As System.EventArgs) Handles btnSerialExecutionMode.Click
        txtSerialExecutionMode.Text = ""
        Dim Resp As Long = MMProg32RPC.SerialExecutionMode
        txtSerialExecutionMode.Text = "&B" & Convert.ToString(Resp, 2)

    End Sub

    Private Sub btnDownLoadPE_Click(sender As System.Object, e As System.EventArgs) Handles btnDownLoadPE.Click
        btnPE_EXEC_VERSION.Enabled = False
        txtPE_EXEC_VERSION.Text = ""
        Dim Resp As Long = MMProg32RPC.DownLoadPE
        txtDownloadPE.Text = "&H" & UsefulFuncs.HexWord(Resp)
        btnPE_EXEC_VERSION.Enabled = True

        Resp = MMProg32RPC.PE_Exec_Version
        ' This is the same acceptance test as in Connect, done on the hex text, so &H301 gives
        ' "301".
        If Hex(Resp) = "301" Then
            txtDownloadPE.Text = "PE Successfully Installed in Target"
        Else
            txtDownloadPE.Text = "PE NOT successfully installed in Target"
        End If

    End Sub

    Private Sub tmrRPC_Tick(sender As System.Object, e As System.EventArgs) Handles tmrRPC.Tick
        ' Stopping on the first tick makes this a one-shot timer, so Enabled reads False once one
        ' interval has passed.
        tmrRPC.Stop()
        tmrRPC.Enabled = False
    End Sub

    Private Sub tmrStatusCheck_Tick(sender As System.Object, e As System.EventArgs) Handles tmrStatusCheck.Tick
        ' This is one-shot in the same way as tmrRPC.
        tmrStatusCheck.Stop()
        tmrStatusCheck.Enabled = False
    End Sub


    Private Sub btnExitProgMode_Click(sender As System.Object, e As System.EventArgs) Handles btnExitProgMode.Click
        'Leaves the Target chip in Run mode running the downloaded program
        MMProg32RPC.ExitProgrammingMode()
        txtExitProgMode.Text = "Target is Now Running Flashed Program"

    End Sub

    Private Sub btnPE_EXEC_VERSION_Click(sender As System.Object, e As System.EventArgs) Handles btnPE_EXEC_VERSION.Click
        Dim Resp As Integer = MMProg32RPC.PE_Exec_Version
        txtPE_EXEC_VERSION.Text = "&H" & Convert.ToString(Resp, 16)
    End Sub

    Private Sub btnPE_Dev_ID_Click(sender As System.Object, e As System.EventArgs) Handles btnPE_Dev_ID.Click
        Dim Resp As Integer = MMProg32RPC.PE_GET_DEVICEID
        txtPE_Dev_ID.Text = "&H" & Convert.ToString(Resp, 16)
    End Sub

    Private Sub chkSHowRPCTraffic_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkSHowRPCTraffic.CheckedChanged
        'Operate the ShowRPCTraffic checkbox
        If Me.Created Then RPC.Verbose = chkSHowRPCTraffic.CheckState

    End Sub

    Private Sub btnLoadBurnFile_Click(sender As System.Object, e As System.EventArgs) Handles btnLoadBurnFile.Click
        If BurnFile.LoadFile("") = True Then txtBurnFile.Text = BurnFile.FileName
    End Sub

    Private Sub btnProgram_Click(sender As System.Object, e As System.EventArgs) Handles btnProgram.Click
        Dim Res As Integer
        ' Disabling blocks a second Program click while programming runs. Every exit path below
        ' re-enables it.
        btnProgram.Enabled = False
        If BurnFile.IsLoaded = False Then
            BurnFile.LoadFile("")
            txtBurnFile.Text = BurnFile.FileName
        End If
        ' IsLoaded is re-tested because the LoadFile call above may have left nothing loaded.
        If BurnFile.IsLoaded = True Then
            txtChecksumDevice.Text = ""
            Res = MMProg32RPC.ProgramChip
        Else
            MsgBox("No .hex file loaded ! Load .hex file first")
            btnProgram.Enabled = True
            Exit Sub
        End If

        ' The checksum runs right after ProgramChip, and any nonzero result is shown as a pass.
        Res = MMProg32RPC.Checksum
        If Res <> 0 Then
            txtChecksumDevice.Text = "Checksum Verified OK !"
        Else
            txtChecksumDevice.Text = "Checksum Verified BAD !"
            MsgBox("Checksum Verified BAD !")
        End If
        btnProgram.Enabled = True
    End Sub

    Private Sub btnPEChipErase_Click(sender As System.Object, e As System.EventArgs) Handles btnPEChipErase.Click
        Dim Resp As Integer = MMProg32RPC.PE_CHIP_ERASE
        txtPEChipErase.Text = "&H" & Convert.ToString(Resp, 16)
    End Sub

    Private Sub btnRead_Click(sender As System.Object, e As System.EventArgs) Handles btnRead.Click
        Dim Res As Integer
        Dim StrtTime = TimeOfDay
        txtReadElapsed.Text = "0"
        MMProg32RPC.ReadChip()
        txtReadStatus.Text = "&H" & Convert.ToString(Res, 16)

        txtReadElapsed.Text = TimeOfDay.Subtract(StrtTime).ToString

    End Sub

    Private Sub btnVerify_Click(sender As System.Object, e As System.EventArgs) Handles btnVerify.Click
        Dim Res As Boolean
        Dim StrtTime = TimeOfDay
        txtVerifyElapsed.Text = "0"
        Res = MMProg32RPC.Verify()
        txtVerifyElapsed.Text = TimeOfDay.Subtract(StrtTime).ToString
        If Res = True Then
            txtVerifyStatus.Text = "Chip failed to verify"
        Else
            txtVerifyStatus.Text = "Chip successfully verified"
        End If
    End Sub

    Private Sub btnChecksum_Click(sender As System.Object, e As System.EventArgs) Handles btnChecksum.Click
        If BurnFile.IsLoaded = True Then
            Dim StrtTime As Date
            Dim S As TimeSpan
            Dim Pass As Boolean


            StrtTime = Now
            Pass = MMProg32RPC.Checksum()
            S = Now.Subtract(StrtTime)
            txtChecksumDevice.Text = If(Pass, "Checksum Verified OK ! ", "Checksum Verified BAD ! ") & CLng(S.TotalMilliseconds) & " ms"
        Else
            MsgBox("Load File to Program first")
        End If
    End Sub

    Private Sub cboComPort_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboComPort.SelectedIndexChanged
        ' This rebuilds the port name from the numeric item, e.g. 3 becomes "COM3".
        ComPort = "COM" & cboComPort.SelectedItem
    End Sub

    Private Sub btnLoadMMBasic_Click(sender As System.Object, e As System.EventArgs) Handles btnLoadMMBasic.Click
        If uMite.Download() Then
            txtLoadMMBasicStatus.Text = "MMBasic Executive Loaded"
        Else
            txtLoadMMBasicStatus.Text = "Failed to Load MMBasic Executive"
        End If
    End Sub

    Private Sub chkVerbose_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkVerbose.CheckedChanged
        'Operate the Verbose checkbox
        If Me.Created Then
            ' Each assignment has its own Try so that a failure setting one object's Verbose does
            ' not stop the other.
            Try
                uMite.Verbose = chkVerbose.CheckState
            Catch
            End Try
            Try
                Me.MMProg32RPC.Verbose = chkVerbose.CheckState
            Catch
            End Try
        End If
    End Sub

    Private Sub tmrStatusUpdate_Tick(sender As System.Object, e As System.EventArgs) Handles tmrStatusUpdate.Tick
        Dim secs As TimeSpan
        'Updates the burnt percentage text box in the form every time the timer times out
        txtProgramFileStatus.Text = FormatPercent((Me.MMProg32RPC.WordsBurnt / Me.MMProg32RPC.BurnFile.TotalWords))
        secs = Now.Subtract(Me.MMProg32RPC.StartBurnTime)

        ' Only the Minutes and Seconds parts are shown, so a run of 1:02:05 displays as "02:05".
        txtElapsed.Text = secs.Minutes.ToString("00") & ":" & secs.Seconds.ToString("00")
    End Sub

    Private Sub btnClose_Click(sender As System.Object, e As System.EventArgs) Handles btnClose.Click
        ' Application.Exit raises FormClosing, so the port and file are written to the registry
        ' before End stops the process.
        Application.Exit()
        End
    End Sub
End Class
