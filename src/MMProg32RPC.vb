Public Class MMProg32RPC
    Private Const MTAP_COMMAND As Integer = &H7
    Private Const MTAP_SW_MTAP As Integer = &H4
    Private Const MTAP_SW_ETAP As Integer = &H5
    Private Const MTAP_IDCODE As Integer = &H1 '/* JTAG Device Identification Register (R) */

    Private Const MCHP_STATUS As Integer = &H0       '/* nvm Status Register (R) */
    Private Const MCHP_ASSERT_RST As Integer = &HD1 '/* Assert device reset */
    Private Const MCHP_DE_ASSERT_RST As Integer = &HD0 '/* De-assert device reset */
    Private Const MCHP_ERASE As Integer = &HFC       '/* Erase Flash Device (W) */
    Private Const MCHP_FLASH_ENABLE As Integer = &HFE '/* Enable Flash Controller */
    Private Const MCHP_FLASH_DISABLE As Integer = &HFD '/* Disable Flash Controller */

    Private Const ETAP_ADDRESS As Integer = &H08 '/* Memory Address Register (W) */
    Private Const ETAP_DATA As Integer = &H09 '/* Memory Data Register (R/W) */
    Private Const ETAP_CONTROL As Integer = &H0A '/* Control Register (R/W) */
    Private Const ETAP_EJTAGBOOT As Integer = &H0C '/* Force DMA Boot Vector (R/W) */

    Const ETAP_FASTDATA As Integer = 14 '/* Data Register for Fastdata access (R/W) */
    Const CPS As Integer = &H80 '/* Code Protect */
    Const NVMERR As Integer = &H20             '/* Flash Controller Error Bit */
    Const CFGRDY As Integer = &H8   '/* Device Configuration Register Read bitmask */
    Const FCBUSY As Integer = &H4                    '/* Flash Controller Busy Bit */
    Const FAEN As Integer = &H2  '/* Flash Availability bit (enable/flash ready) */
    Const DEVRST As Integer = 1 '/* Device reset selection bit (1-> part reset) */


#Region "TAP Instructions"


    ' Reset Mode
    ' Reset the TAP by shifting it through 
    ' SetMode 31, 6

    'The following are the values to load into the IR when switching to the 32 bit instruction register
    ' MTAP Command Mode - D 0x4 assert this for 5 bits using SendCommand, then send 7 as TAP command
    ' Send TAP_SW_MTAP D 0x4
    ' Send TAP_SW_ETAP D 0x5


#End Region
#Region "Property Declarations"

    Const ROW_PROGRAM As Integer = 0
    Const READ As Integer = 1
    Const PROGRAM As Integer = 2
    Const WORD_PROGRAM As Integer = 3
    Const CHIP_ERASE As Integer = 4
    Const PAGE_ERASE As Integer = 5
    Const BLANK_CHECK As Integer = 6
    Const EXEC_VERSION As Integer = 7
    Const GET_CRC As Integer = 8
    Const PROGRAM_CLUSTER As Integer = 9
    Const GET_DEVICEID As Integer = 10
    Const CHANGE_CFG As Integer = 11
    Const GET_CHECKSUM As Integer = 12
    Const QUAD_WORD_PGRM As Integer = 13

    Private mvarRPC As RPC
    Private mvartmrStatusCheck As System.Windows.Forms.Timer

    Private mvarPE As PIC32PE
    Private mvarBurnFile As HexFile
    Public Property BurnFile() As HexFile
        Get
            Return mvarBurnFile
        End Get
        Set(ByVal Value As HexFile)
            mvarBurnFile = Value
        End Set
    End Property
    Public Property PE() As PIC32PE
        Get
            Return mvarPE
        End Get
        Set(ByVal Value As PIC32PE)
            mvarPE = Value
        End Set
    End Property
    Public Property RPC() As RPC
        Get
            Return mvarRPC
        End Get
        Set(ByVal Value As RPC)
            mvarRPC = Value
        End Set
    End Property
    Public Property tmrStatusCheck() As System.Windows.Forms.Timer
        Get
            Return mvartmrStatusCheck
        End Get
        Set(ByVal Value As System.Windows.Forms.Timer)
            mvartmrStatusCheck = Value
        End Set
    End Property

    Private mvarBurnFileName As String
    Public Property BurnFileName() As String
        Get
            BurnFileName = mvarBurnFileName
        End Get
        Set(ByVal Value As String)
            mvarBurnFileName = Value
        End Set
    End Property
    Private mvarTimeout As Boolean
    Public Property Timeout() As Boolean
        Get
            Timeout = mvarTimeout
        End Get
        Set(ByVal Value As Boolean)
            mvarTimeout = Value
        End Set
    End Property
    Private mvarVerbose As Boolean
    Public Property Verbose() As Boolean
        Get
            Verbose = mvarVerbose
        End Get
        Set(ByVal Value As Boolean)
            mvarVerbose = Value
        End Set
    End Property
    Private mvarlstVerbose As System.Windows.Forms.ListBox
    Public Property lstVerbose() As System.Windows.Forms.ListBox
        Get
            lstVerbose = mvarlstVerbose
        End Get
        Set(ByVal Value As System.Windows.Forms.ListBox)
            mvarlstVerbose = Value
        End Set
    End Property

    Private mvartmrStatusUpdate As Timer
    Public Property tmrStatusUpdate() As Timer
        Get
            tmrStatusUpdate = mvartmrStatusUpdate
        End Get
        Set(ByVal Value As Timer)
            mvartmrStatusUpdate = Value
        End Set
    End Property
    ' Report time burn started to UI
    Private mvarStartBurnTime As Date
    Public ReadOnly Property StartBurnTime() As Date
        Get
            StartBurnTime = mvarStartBurnTime
        End Get
    End Property

    Private mvarWordsBurnt As Integer
    Public ReadOnly Property WordsBurnt() As Integer
        Get
            WordsBurnt = mvarWordsBurnt
        End Get
    End Property
#End Region
#Region "Read IDCODE from Device"
    Public Function Initialise() As Integer
        Dim rResponse As String
        Dim rValue As Integer
        rResponse = mvarRPC.Send("Initialise", "")
        rValue = Val(rResponse)
        Initialise = rValue
    End Function

    '' Set TAP controller mode
    '' inputs - Mode 31 for reset, 3 for Data Register Access, 2 for Instruction Register Access, 12 for ShiftIR
    '' Nos Bits - For ShiftIR this is the number of bits to transfer
    Public Function SetMode(ByVal mode As Integer, ByVal numbits As Integer) As Long
        Dim rResponse As String
        Dim rValue As Long
        rResponse = mvarRPC.Send("SetMode", mode.ToString & "," & Str(numbits))
        rValue = Val(rResponse)
        SetMode = rValue
    End Function


#End Region
    Public Function ExitProgrammingMode() As Integer
        Dim rResponse As String
        Dim rValue As Integer

        rResponse = RPC.Send("ExitProgMode", "")
        rValue = Val(rResponse)
        ExitProgrammingMode = rValue
    End Function
#Region "Get Program Status"
    Function CheckStatus() As Long
        '' Check MCHP status
        Dim result As Long

        SetMode(31, 6)
        SendCommand(MTAP_SW_MTAP, 5)
        SendCommand(MTAP_COMMAND, 5)
        '' Send SStatusCheck Command with a timeout
        mvartmrStatusCheck.Interval = 500
        mvartmrStatusCheck.Enabled = True
        Do
            result = XferData(MCHP_STATUS, 8)
            If mvartmrStatusCheck.Enabled = False Then
                mvarTimeout = True
                Exit Do
            End If
            ' Loop until the Status register is = 8 in this manner
        Loop Until (result And (CFGRDY + FCBUSY)) = CFGRDY
        mvartmrStatusCheck.Enabled = False
        result = ReadMCHPStatus()
        CheckStatus = result

    End Function


#End Region
#Region "Commands to change PE sequence"
    Public Function CheckDeviceId() As Long

        SendCommand(MTAP_IDCODE, 5)
        CheckDeviceId = XferData(0, 32)

    End Function


    Public Function EraseChip() As Long
        Dim result As Long

        '' Select the MCHP TAP
        SendCommand(MTAP_SW_MTAP, 5)
        '' Set MCHP in Command Mode
        SendCommand(MTAP_COMMAND, 5)
        result = XferData(MCHP_ERASE, 8)
        Threading.Thread.Sleep(10)
        ' Send SStatusCheck Command with a timeout
        mvartmrStatusCheck.Interval = 500
        mvartmrStatusCheck.Enabled = True
        mvarTimeout = False
        Do
            result = XferData(MCHP_STATUS, 8)

            If mvartmrStatusCheck.Enabled = False Then
                mvarTimeout = True
                Exit Do

            End If
        Loop Until (result And (CFGRDY + FCBUSY)) = CFGRDY
        mvartmrStatusCheck.Enabled = False

        End Function

    Public Function SerialExecutionMode() As Long
        Dim result As Long

        '' Select the MCHP TAP
        SendCommand(MTAP_SW_MTAP, 5)
        '' Set MCHP in Command Mode
        SendCommand(MTAP_COMMAND, 5)
        Threading.Thread.Sleep(10)
        result = XferData(MCHP_STATUS, 8)
        ' A clear CPS bit means protection is on. The function returns 0 before reset is ever
        ' asserted.
        If (result And CPS) = 0 Then 'Test for code protection ON
            MsgBox("Code Protection is in force, you MUST Erase the chip first")
            Return 0
        End If
        ' The EJTAGBOOT instruction is sent while reset is held and before it is released. Keep
        ' this order: assert, ETAP EJTAGBOOT, back to MTAP, then de-assert.
        result = XferData(MCHP_ASSERT_RST, 8)  ' Assert reset
        SendCommand(MTAP_SW_ETAP, 5)
        SendCommand(ETAP_EJTAGBOOT, 5)
        SendCommand(MTAP_SW_MTAP, 5)
        SendCommand(MTAP_COMMAND, 5)
        result = XferData(MCHP_DE_ASSERT_RST, 8)  ' De-assert the reset line
        result = XferData(MCHP_FLASH_ENABLE, 8)  ' Enable Flash Controller
        Sleep(10)
        result = XferData(MCHP_STATUS, 8)
        ' The function leaves ETAP selected, ready for the RAM loader and Fastdata transfers.
        SendCommand(MTAP_SW_ETAP, 5)
        Return result
    End Function

#End Region


    ''' <summary>
    ''' Program a PIC32 device's RAM using ETAP
    ''' We require the instructions and data to be in an array
    ''' We use Fastdata to communicate with the chip
    ''' </summary>
    Public Function DownLoadPE() As Long
        Dim i As Integer
        Dim lResult As Integer

        If PE.IsLoaded = True Then
            ' Show the progress of the download
            frmMain.txtPE_EXEC_VERSION.Text = frmMain.txtPE_EXEC_VERSION.Text & "1"
            SendCommand(MTAP_SW_ETAP, 5) 'Select TAPs
            lResult = XferData(0, 32)

            lResult = XferInstruction(&H3C04BF88)
            lResult = XferInstruction(&H34842000)
            lResult = XferInstruction(&H3C05001F)
            lResult = XferInstruction(&H34A50040)
            lResult = XferInstruction(&HAC850000)
            frmMain.txtPE_EXEC_VERSION.Text = frmMain.txtPE_EXEC_VERSION.Text & "2"

            lResult = XferInstruction(&H34050800)
            lResult = XferInstruction(&HAC850010)
            frmMain.txtPE_EXEC_VERSION.Text = frmMain.txtPE_EXEC_VERSION.Text & "3"

            lResult = XferInstruction(&H8C850040)
            lResult = XferInstruction(&HAC850020)
            lResult = XferInstruction(&HAC850030)
            frmMain.txtPE_EXEC_VERSION.Text = frmMain.txtPE_EXEC_VERSION.Text & "4"

            lResult = XferInstruction(&H3C04A000)
            lResult = XferInstruction(&H34840800)

            ' Loader code, written into RAM one word at a time
            Dim ProgramData(20) As Integer

            ProgramData(0) = &H3C07DEAD
            ProgramData(1) = &H3C06FF20
            ProgramData(2) = &H3C05FF20
            ProgramData(3) = &H8CC40000
            ProgramData(4) = &H8CC30000
            ProgramData(5) = &H1067000B
            ProgramData(6) = &H0
            ProgramData(7) = &H1060FFFB
            ProgramData(8) = &H0
            ProgramData(9) = &H8CA20000
            ProgramData(10) = &H2463FFFF
            ProgramData(11) = &HAC820000
            ProgramData(12) = &H24840004
            ProgramData(13) = &H1460FFFB
            ProgramData(14) = &H0
            ProgramData(15) = &H1000FFF3
            ProgramData(16) = &H0
            ProgramData(17) = &H3C02A000
            ProgramData(18) = &H34420900
            ProgramData(19) = &H400008
            ProgramData(20) = &H0
            frmMain.txtPE_EXEC_VERSION.Text = frmMain.txtPE_EXEC_VERSION.Text & "5"

            ' ProgramData(20) has 21 entries (0 to 20). Each word is split across two
            ' instructions: its high half is ORed into &H3C060000 and its low half into
            ' &H34C60000. For example, &H3C07DEAD gives &H3C063C07 and &H34C6DEAD. Each word is
            ' followed by the same two fixed instructions.
            For i = ProgramData.GetLowerBound(0) To ProgramData.GetUpperBound(0)
                lResult = XferInstruction(&H3C060000 Or ((ProgramData(i) >> 16) And &HFFFF))
                lResult = XferInstruction(&H34C60000 Or (ProgramData(i) And &HFFFF))
                lResult = XferInstruction(&HAC860000)
                lResult = XferInstruction(&H24840004)
                ' A dot is added at i = 0, 8 and 16, so 3 dots for 21 words.
                If i Mod 8 = 0 Then
                    frmMain.txtPE_EXEC_VERSION.Text = frmMain.txtPE_EXEC_VERSION.Text & "."
                End If
            Next
            frmMain.txtPE_EXEC_VERSION.Text = frmMain.txtPE_EXEC_VERSION.Text & "6"

            lResult = XferInstruction(&H3C19A000)
            lResult = XferInstruction(&H37390800)
            lResult = XferInstruction(&H3200008)
            lResult = XferInstruction(0)
            frmMain.txtPE_EXEC_VERSION.Text = frmMain.txtPE_EXEC_VERSION.Text & "7"

            ' Send the PE itself through the Fastdata register
            SendCommand(MTAP_SW_ETAP, 5)
            SendCommand(ETAP_FASTDATA, 5)
            ' The Fastdata stream is the address, then the size, then exactly PE_SIZE opcodes.
            lResult = XferFastData(PE.PE_ADDRESS)
            lResult = XferFastData(PE.PE_SIZE)
            frmMain.txtPE_EXEC_VERSION.Text = frmMain.txtPE_EXEC_VERSION.Text & "."
            For i = 0 To PE.PE_SIZE - 1
                lResult = XferFastData(PE.GetOpcode(i))
                If i Mod 16 = 0 Then
                    frmMain.txtPE_EXEC_VERSION.Text = frmMain.txtPE_EXEC_VERSION.Text & "."
                End If
            Next
            frmMain.txtPE_EXEC_VERSION.Text = frmMain.txtPE_EXEC_VERSION.Text & "8"

            lResult = XferFastData(0)
            lResult = XferFastData(&HDEAD0000)
            ' This is a fixed 2 s pause; nothing polls for readiness here.
            Threading.Thread.Sleep(2000)
        Else
            MsgBox("No Device Selected")
        End If
        ' When no PE is loaded, lResult keeps its default 0, so 0 is returned.
        Return lResult
    End Function

    Public Function ReadMCHPStatus() As Long
        SendCommand(MTAP_SW_MTAP, 5)
        SendCommand(MTAP_COMMAND, 5)
        ReadMCHPStatus = XferData(MCHP_STATUS, 8)
    End Function

#Region "ETAP commands to chip"

#Region "ETAP PE related commands"


    ''' <summary>
    ''' See if the PE has been programmed correctly before leaving or returning to ETAP communication
    ''' </summary>
    Public Function GetPEResponse() As Integer

        Dim lResult As Integer
        SendCommand(ETAP_CONTROL, 5)
        ' The wait is up to 5000 ms, compared with 500 ms for the MCHP status polls.
        mvartmrStatusCheck.Interval = 5000
        mvartmrStatusCheck.Enabled = True
        mvarTimeout = False
        Do
            If mvartmrStatusCheck.Enabled = False Then
                lResult = 0
                mvarTimeout = True
                Exit Do
            End If

            ' This lets pending window messages, including the Forms timer's Tick, be processed
            ' while the UI thread waits here.
            Application.DoEvents()

            ' The control register is written with &H4C000 on each pass. The loop exits only once
            ' bit &H40000 is set in the reply or the timer has been turned off.
            lResult = XferData(&H4C000, 32)
            ' Only loop if the serial exec bit is not set
        Loop While (lResult And &H40000) = 0
        mvartmrStatusCheck.Enabled = False
        '' We should have left the loop because of the serial exec bit not because of a TIMEOUT
        If mvarTimeout = False Then
            SendCommand(ETAP_DATA, 5)
            ' Xfer 32 bits to the chip
            lResult = XferData(&H0, 32)

            'now we need to put the chip back into the same state
            SendCommand(ETAP_CONTROL, 5)
            ' &HC000 is &H4C000 without bit &H40000. It is written back after the data word has
            ' been read.
            XferData(&HC000, 32)
            GetPEResponse = lResult
        Else
            MsgBox("GetPEResponse Timeout")
            ' A timeout returns 0. Callers cannot tell this from a genuine zero reply, except by
            ' the message box shown.
            GetPEResponse = 0
        End If

    End Function


    Public Function PE_Exec_Version() As Integer

        'This should only be called once the PE is loaded already

        Dim CtrlReg As Integer
        Dim lResult As Integer

        SendCommand(MTAP_SW_ETAP, 5)

        SendCommand(ETAP_FASTDATA, 5)
        ' A command word carries its opcode in the upper 16 bits, so 7 << 16 is &H70000.
        lResult = XferFastData(EXEC_VERSION << 16)

        CtrlReg = GetPEResponse()
        ' Error report if the PE is not set correctly
        If (CtrlReg >> 16 And 255 And EXEC_VERSION) <> EXEC_VERSION Then
            MsgBox("PE has not been downloaded correctly" & vbCrLf & _
         "Restart Program to try again")
        End If
        ' Might be cleaner to add error than have a higher level routine act on the zero result.
        ' There may be occasions when a legitimate response of zero is required as the get up and go 
        ' STATUS for example.
        Return CtrlReg And &HFFFF

    End Function


    Public Function PE_GET_DEVICEID() As Long

        Dim CtrlReg As Integer
        Dim lResult As Integer
        Dim ConfDeviceID As Integer
        ConfDeviceID = GET_DEVICEID

        ' Lower byte returned is device version.
        SendCommand(ETAP_FASTDATA, 5)
        lResult = XferFastData(ConfDeviceID << 16)
        CtrlReg = GetPEResponse()
        ' Error report if the PE is not set correctly
        ConfDeviceID = (CtrlReg >> 16) And &HFF ' move to required segment
        If ConfDeviceID <> GET_DEVICEID Then
            MsgBox("PE has not been downloaded correctly" & vbCrLf & "Restart Program to try again")
        End If
        ' Might be cleaner to add error than have a higher level routine act on the zero result.
        ' There may be occasions when a legitimate response of zero is required as the get up and go 
        ' STATUS for example.
        Return CtrlReg And &HFFFF
    End Function

    Public Function PE_CHIP_ERASE()
        Dim CtrlReg As Integer
        Dim lResult As Integer

        SendCommand(MTAP_SW_ETAP, 5)
        SendCommand(ETAP_FASTDATA, 5)
        lResult = XferFastData(CHIP_ERASE << 16)

        ' Xfer the address
        lResult = XferFastData(&H1D000000)

        CtrlReg = GetPEResponse()

        ' Error report if the PE is not set correctly
        If (CtrlReg >> 16 And 255 And CHIP_ERASE) <> CHIP_ERASE Then
            MsgBox("PE has not been downloaded correctly" & vbCrLf & _
         "Restart Program to try again")
        End If
        ' Might be cleaner to add error than have a higher level routine act on the zero result.
        ' There may be occasions when a legitimate response of zero is required as the get up and go 
        ' STATUS for example.
        Return ((CtrlReg >> 16) And &HFFFF)
    End Function

    Public Function PE_READ(ByVal Address As Integer, ByVal Count As Integer, _
                            ByRef Buffer() As Integer) As Integer

        Static sProcedure As String
        sProcedure = System.Reflection.MethodBase.GetCurrentMethod().Name

        Dim ConfRead As Integer
        Dim CtrlReg As Integer

        ConfRead = READ

        SendCommand(ETAP_FASTDATA, 5)

        ' Count is ORed into the low 16 bits, so it must stay below 65536. For example, 4096 gives
        ' &H11000.
        XferFastData((ConfRead << 16) Or Count)

        XferFastData(Address)

        CtrlReg = GetPEResponse()
        ConfRead = (CtrlReg >> 16) And &HFF

        ' Error report if the PE is not set correctly
        If ConfRead <> READ Then
            MsgBox(sProcedure & " did NOT execute correctly")
        End If

        ' Every word costs a full control-register handshake, including its 5 s timeout. Buffer
        ' must hold at least Count entries.
        For Index As Long = 0 To Count - 1
            Buffer(Index) = GetPEResponse
        Next Index
        Return CtrlReg And &HFFFF
    End Function

#Region "Program Functions"
    Function ProgramChip() As Integer
        Dim lStartAddress As Integer
        Dim lWordsThisLine As Integer
        Dim lAddressesThisLine As Integer
        Dim lLoop As Integer
        Dim lLoop1 As Integer
        Dim lLoop2 As Integer
        Dim lResult As Integer
        Dim lIdentical As Boolean

        Const lNumberOfWordsInHexFile As Integer = 32
        ' lData has indices 0 to 32, so PE.RowSize must not exceed 33.
        Dim lData(lNumberOfWordsInHexFile) As Integer
        Dim lSLRvalue As Integer

        frmMain.lstHexFile.Items.Clear()
        frmMain.txtElapsed.Text = "0"
        ' The status timer runs at 2 s only while programming; it is stopped after the last
        ' record, or when the erase fails.
        mvartmrStatusUpdate.Interval = 2000
        mvartmrStatusUpdate.Enabled = True
        mvartmrStatusUpdate.Start()

        ' Erase the chip - erases user flash memory

        lResult = EraseChip()
        lSLRvalue = PE_CHIP_ERASE() '' Erases user flash memory
        ' PE_CHIP_ERASE returns the upper 16 bits of its reply. Anything other than 4 there is
        ' taken as a failed erase.
        If lSLRvalue <> CHIP_ERASE Then
            MsgBox("Unable to erase Target Device !")
            frmMain.txtPEChipErase.Text = "Unable to erase Target Device !"
            ProgramChip = -1
            mvartmrStatusUpdate.Enabled = False
            ' Returns -1 when the erase check fails. Otherwise the function value is never
            ' assigned, so it returns 0.
            Return ProgramChip
        End If
        frmMain.txtPEChipErase.Text = "Target chip Erased"

        ' Start Burn File
        mvarStartBurnTime = Now

        With mvarBurnFile
            mvarWordsBurnt = 0
            For lLoop = .HexRecs.GetLowerBound(0) To .HexRecs.GetUpperBound(0)
                ' adjust for the next writing instruction
                lStartAddress = .HexRecs(lLoop).Address
                ' Get remainder after whole rows
                lWordsThisLine = .HexRecs(lLoop).WordCount Mod PE.RowSize
                ' Get number of whole rows
                lAddressesThisLine = .HexRecs(lLoop).WordCount \ PE.RowSize
                lLoop2 = 0
                ' Check for whole rows
                If lAddressesThisLine > 0 Then
                    For lLoop2 = 0 To ((lAddressesThisLine * 32) - 1) _
                      Step PE.RowSize
                        lIdentical = True
                        For lLoop1 = 0 To PE.RowSize - 1
                            lData(lLoop1) = .HexRecs(lLoop).Words(lLoop2 + lLoop1)
                            ' -1 is &HFFFFFFFF. A row made only of that value is not sent, but the
                            ' address still moves on by a full row.
                            If lData(lLoop1) <> -1 Then
                                lIdentical = False ' look for non blank file
                            End If
                        Next
                        If lIdentical = False Then ' program if not blank
                            frmMain.lstHexFile.Items.Add _
                              ("Programming " & PE.RowSize.ToString & " Words at &H" & HexWord(lStartAddress))
                            frmMain.lstHexFile.SelectedIndex = frmMain.lstHexFile.Items.Count - 1
                            lResult = PE_ROW_PROGRAM(lStartAddress, lData, _
                               PE.RowSize)
                            lStartAddress = lStartAddress + PE.RowSize * 4 ' 4 bytes per word
                            mvarWordsBurnt = mvarWordsBurnt + PE.RowSize
                            ' The low half of the reply is the PE's status, 0 for a good row.
                            If (lResult And &HFFFF) <> 0 Then
                                MsgBox("Row_Program Failue ")
                            End If
                        Else
                            ' Blank row -- next address
                            lIdentical = True
                            lStartAddress = lStartAddress + PE.RowSize * 4 ' bytes per address
                        End If
                    Next
                End If
                ' Check for remainder
                If lWordsThisLine > 0 Then
                    frmMain.lstHexFile.Items.Add("Programming " & lWordsThisLine.ToString & " Words at &H" & HexWord(lStartAddress))
                    frmMain.lstHexFile.SelectedIndex = frmMain.lstHexFile.Items.Count - 1
                    For lLoop1 = 0 To lWordsThisLine - 1
                        ' lLoop2 still holds what the row loop left behind, which is one step past
                        ' its last row. For example, 2 rows of 32 leave 64, so the remainder
                        ' starts right after the whole rows. With no whole rows it is 0 from the
                        ' assignment above.
                        lResult = PE_WORD_PROGRAM(lStartAddress, .HexRecs(lLoop).Words(lLoop2 + lLoop1))
                        lStartAddress = lStartAddress + 4
                    Next
                    mvarWordsBurnt = mvarWordsBurnt + lWordsThisLine
                End If
            Next
        End With
        mvartmrStatusUpdate.Stop()
        mvartmrStatusUpdate.Interval = 2000
        mvartmrStatusUpdate.Enabled = False

        frmMain.txtProgramFileStatus.Text = FormatPercent(WordsBurnt / BurnFile.TotalWords)

    End Function
#End Region

#Region "Read CRC Checksum of Program Code"

    Public Function PE_CHECKSUM(ByVal Address As Integer, ByVal Length As Integer) As Integer
        Dim CtrlReg As Integer
        Dim lResult As Integer

        SendCommand(ETAP_FASTDATA, 5)

        lResult = XferFastData(GET_CHECKSUM << 16)

        lResult = XferFastData(Address)

        lResult = XferFastData(Length)

        ' For lengths above 32768 bytes, an extra 10 ms pause is added before polling.
        If (Length > 32768) Then Sleep(10)

        ' The first response carries the echoed opcode and status. The second, read below, is the
        ' checksum itself.
        CtrlReg = GetPEResponse()

        ' Error report if the PE is not set correctly
        If (CtrlReg >> 16 And 255 And GET_CHECKSUM) <> GET_CHECKSUM Then
            MsgBox("PE has not been downloaded correctly" & vbCrLf & _
         "Restart Program to try again")
        End If
        CtrlReg = GetPEResponse()

        Return CtrlReg

    End Function

    Public Function Checksum() As Boolean

        ' This function goes through the AddressBlock file and calls a PE function to check the Checksum
        ' Then assess whether there is a difference between the expected Checksum and the Flash Checksum
        Dim lLoop As Integer
        Dim lAddress As Integer
        Dim lLength As Integer
        Dim lReadValue As Integer
        Dim lCheckSumOK As Boolean = True

        With mvarBurnFile

            ' Get checksum for each region
            For lLoop = .HexRecs.GetLowerBound(0) To .HexRecs.GetUpperBound(0)
                lAddress = .HexRecs(lLoop).Address ' Set start address for the next read
                lLength = .HexRecs(lLoop).WordCount
                ' For example, 70 words become 280 bytes.
                lReadValue = PE_CHECKSUM(lAddress, lLength * 4) '' Convert length to number of bytes
                .HexRecs(lLoop).ChecksumWordsIn = lReadValue ' Save the returned value from the PE
            Next

            lCheckSumOK = True      ' Check all regions
            ' Every record is compared, even after a mismatch has been found.
            For lLoop = .HexRecs.GetLowerBound(0) To .HexRecs.GetUpperBound(0)
                If .HexRecs(lLoop).ChecksumWordsIn <> .HexRecs(lLoop).ChecksumWords Then
                    lCheckSumOK = False
                End If
            Next
        End With
        Return lCheckSumOK
    End Function

#End Region

#Region "Read Chip Execution Code"

    Public Function ReadChip() As Integer
        ' READs through all the regions
        Dim lAddress As Integer
        Dim lLength As Integer
        Dim lReadValue As Integer
        ' The upper bound is 4096, so 4097 entries, which is enough for a full 4096-word block.
        Dim lWordArray(4096) As Integer
        Dim lTotalNoWords As Integer
        Dim i As Integer
        Dim ii As Integer
        lTotalNoWords = 0

        With mvarBurnFile
            For i = .HexRecs.GetLowerBound(0) To .HexRecs.GetUpperBound(0)
                lAddress = .HexRecs(i).Address
                lLength = .HexRecs(i).WordCount
                frmMain.txtReadStatus.Text = HexWord(lAddress)

                frmMain.lstHexFile.Items.Add("Read " & lLength & "(&H" & HexInt16(lLength) & ") Words starting at &H" & HexWord(lAddress))
                frmMain.lstHexFile.SelectedIndex = frmMain.lstHexFile.Items.Count - 1
                ReDim .HexRecs(i).WordsIn(lLength - 1)
                Dim k As Integer  '  to rebuild the .WordsIn array
                k = 0
                ' For example, 10000 words give y = 2 blocks (8192 words) and z = 1808. Exactly
                ' 4096 words also take this path, ending with a PE_READ of Count 0.
                If lLength > 4095 Then
                    Dim j As Integer
                    Dim z As Integer
                    Dim y As Integer
                    z = lLength Mod 4096 ' Check for remaining words to be read after the whole blocks
                    y = lLength \ 4096 ' Number of whole 4096 word blocks
                    ' Get all of the 4096 blocks one at a time
                    For j = 0 To y - 1 '
                        lReadValue = PE_READ(lAddress, 4096, lWordArray)
                        ' Store read words in HexRecs(i).WordsIn
                        For ii = 0 To 4095
                            .HexRecs(i).WordsIn(k) = lWordArray(ii)
                            k = k + 1 ' WordsIn incrementer for actual words read
                        Next
                        frmMain.lstHexFile.Items.Add(("Read 4096 words from &H" &
                                                   HexWord(lAddress)))
                        frmMain.lstHexFile.SelectedIndex =
                        frmMain.lstHexFile.Items.Count - 1
                        ' Each block moves the byte address on by 4096 words × 4 = &H4000.
                        lAddress = lAddress + 4096 * 4 ' &H4000 bytes added to address at each iteration
                    Next
                    '' Finish off with the z less than 4095 words
                    lReadValue = PE_READ(lAddress, z, lWordArray)

                    For ii = 0 To z - 1 '' Scan through the remaining words and add to "WordsIn"
                        .HexRecs(i).WordsIn(k) = lWordArray(ii)
                        k = k + 1
                    Next
                    frmMain.lstHexFile.Items.Add("Read " & z & " words from &H" &
                                                HexWord(lAddress))
                    frmMain.lstHexFile.SelectedIndex =
                        frmMain.lstHexFile.Items.Count - 1
                    lAddress = lAddress + z
                Else
                    lReadValue = PE_READ(lAddress, lLength, lWordArray)
                    For ii = 0 To lLength - 1
                        .HexRecs(i).WordsIn(k) = lWordArray(ii)
                        k = k + 1
                    Next
                    frmMain.lstHexFile.Items.Add("Read " & lLength & " words from &H" &
                                                HexWord(lAddress))
                    frmMain.lstHexFile.SelectedIndex =
                    frmMain.lstHexFile.Items.Count - 1
                    lAddress = lAddress + lLength
                End If
                lTotalNoWords = lTotalNoWords + lLength
            Next
        End With
        frmMain.lstHexFile.Items.Add("Read " & lTotalNoWords & "(&H" &
                                    HexInt16(lTotalNoWords) & ") Words read in")

        frmMain.lstHexFile.SelectedIndex = frmMain.lstHexFile.Items.Count - 1

    End Function
#End Region

#Region "Verify all programmed words"

    ' Compare values written to values read back

    Public Function Verify() As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim lVerificationOK As Boolean = False

        With mvarBurnFile
            For i = .HexRecs.GetLowerBound(0) To .HexRecs.GetUpperBound(0)
                With .HexRecs(i)
                    For j = .Words.GetLowerBound(0) To .Words.GetUpperBound(0)
                        ' Returns True when any word differs and False when all match. WordsIn
                        ' must be at least as long as Words, which ReadChip ensures.
                        If .Words(j) <> .WordsIn(j) Then
                            MsgBox("Address " & (.Address + j) & " is not properly programmed")
                            lVerificationOK = True
                        End If
                    Next
                End With
            Next
        End With
        Return lVerificationOK

    End Function

#End Region

#End Region

#End Region

#Region "PIC ETAP Programming Functions"

#Region "Cannot separate Row from Word program as each are downloaded as a word"

#Region "PE_WORD_PROGRAM"
    Public Function PE_WORD_PROGRAM(ByVal Address As Integer, ByVal Data As Integer) As Integer
        Static sProcedure As String
        sProcedure = System.Reflection.MethodBase.GetCurrentMethod().Name

        Dim ConfWordWrite As Integer
        ConfWordWrite = WORD_PROGRAM

        Dim CtrlReg As Integer
        Dim lResult As Integer

        SendCommand(ETAP_FASTDATA, 5)

        lResult = XferFastData(ConfWordWrite << 16)

        lResult = XferFastData(Address)

        lResult = XferFastData(Data)

        CtrlReg = GetPEResponse()
        ConfWordWrite = CtrlReg >> 16 And 255

        ' Error report if the PE is not set correctly
        If ConfWordWrite <> WORD_PROGRAM Then
            MsgBox(sProcedure & " did NOT execute correctly")
        End If
        Return CtrlReg And &HFFFF
    End Function
#End Region

#Region "PE_PROGRAM"
    Function PE_PROGRAM(ByVal Address As Integer, ByVal Data() As Integer, ByVal Count As Integer) As Integer
        Static sProcedure As String
        sProcedure = System.Reflection.MethodBase.GetCurrentMethod().Name

        Dim ConfProgram As Integer
        Dim CtrlReg As Integer
        Dim lResult As Integer

        ConfProgram = PROGRAM

        SendCommand(ETAP_FASTDATA, 5)

        lResult = XferFastData(ConfProgram << 16)

        lResult = XferFastData(Address)

        ' Unlike the row program below, a word count follows the address, then exactly Count data
        ' words.
        lResult = XferFastData(Count)
        ' Loop here to xmit and load the whole buffer
        ' Don't check for correct result until end of loop and programming complete.
        For Index As Integer = 0 To Count - 1
            lResult = XferFastData(Data(Index))
        Next Index

        CtrlReg = GetPEResponse()
        ConfProgram = CtrlReg >> 16 And 255

        ' Error report if the PE is not set correctly
        If ConfProgram <> PROGRAM Then
            MsgBox(sProcedure & " did NOT execute correctly")
        End If
        Return CtrlReg And &HFFFF
    End Function
#End Region

#Region "ROW_PROGRAM does not work with thicker PIC32 (512 words per row)"

#Region "PE_ROW_PROGRAM will not work for thicker PIC32 (512 words per row)"
    Function PE_ROW_PROGRAM(ByVal Address As Integer, ByVal Data() As Integer, ByVal Count As Integer) As Integer
        Static sProcedure As String
        sProcedure = System.Reflection.MethodBase.GetCurrentMethod().Name

        Dim ConfProgram As Integer
        Dim CtrlReg As Integer
        Dim lResult As Integer

        ConfProgram = ROW_PROGRAM

        SendCommand(ETAP_FASTDATA, 5)

        lResult = XferFastData(ConfProgram << 16)

        ' No count is sent; exactly Count data words follow the address.
        lResult = XferFastData(Address)

        ' Loop here to xmit and load the whole buffer for a Row Program
        ' Don't check for correct result until end of loop and programming complete.
        For Index As Integer = 0 To Count - 1
            lResult = XferFastData(Data(Index))
        Next Index

        CtrlReg = GetPEResponse()
        ConfProgram = CtrlReg >> 16 And 255

        ' Error report if the PE is not set correctly
        If ConfProgram <> ROW_PROGRAM Then
            MsgBox(sProcedure & " did NOT execute correctly")
        End If
        Return CtrlReg And &HFFFF
    End Function
#End Region

#End Region

#End Region


#End Region
#Region "ETAP Commands to PIC32"


#Region "Send Instruction to PIC32"
    Public Function XferInstruction(ByVal Instruction As Integer) As Integer
        Dim sLoval As String
        Dim sHival As String
        Dim sResponse As String
        Dim lValue As Integer
        ' split the 32 bit instruction into two 16 bit values
        sLoval = Str(Instruction And &HFFFF)
        sHival = Str(Instruction >> 16 And &HFFFF)

        ' Send the two strings to the MMProg32RPC DLL
        sResponse = RPC.Send("XferInstruction", sHival & "," & sLoval)

        'The command has been executed to return two 16 bit values 
        ' We need to sort out the response with the highest bit first.
        If InStr(sResponse, ",") > 0 Then '' The usual case where both words are transmitted
            'We have a legal response with two values in the array
            sHival = Mid(sResponse, 1, InStr(sResponse, ",") - 1)
        Else
            'We have an error in communicating with the chip
            sHival = "0"
            sLoval = "0"
        End If
        sHival = Hex(Val(sHival))
        sLoval = Mid(sResponse, InStr(sResponse, ",") + 1)
        sLoval = Hex(Val(sLoval))
        ' Pad out the return value
        sLoval = New String("0", 4 - sLoval.Length) & sLoval
        sResponse = "&H" & sHival & sLoval ' Reassemble the value
        lValue = Val(sResponse)
        Return lValue
    End Function
#End Region

#Region "Send Data to PIC32"
    Public Function XferData(ByVal Command As Integer, ByVal NumBits As Integer) _
                  As Long

        Dim sResult As String       ' Result as a string for assembly of data

        Dim sHighWord As String
        Dim sLowWord As String

        ' Any count of 17 or more always sends a full 32 bits as two 16-bit halves.
        If NumBits < 17 Then  'as 16 bits plus sign bit
            sResult = RPC.Send("XferData", Command.ToString & "," _
                              & NumBits.ToString)
            ' Response value is put in one variable
            XferData = Val(sResult)
        Else
            Dim lResult As Integer
            sLowWord = (Command And &HFFFF).ToString
            sHighWord = ((Command >> 16) And &HFFFF).ToString
            sResult = RPC.Send("XferData32", sHighWord & "," _
                              & sLowWord)
            ' Split the result into High and Low words
            sHighWord = Mid(sResult, 1, InStr(sResult, ",") - 1)
            sHighWord = Hex(Val(sHighWord))
            ' We need to sort out the response with the highest bit first.
            sLowWord = Mid(sResult, InStr(sResult, ",") + 1)
            sLowWord = Hex(Val(sLowWord))
            ' Pad out the return value
            sLowWord = New String("0", 4 - sLowWord.Length) & sLowWord
            ' Each half comes back as a decimal string; both are turned into hex and the low half
            ' is padded to four digits before joining. For example, high 4660 and low 5 become
            ' "1234" and "0005", giving "&H12340005". Without the padding this would be "&H12345",
            ' which shifts the high half down.
            sResult = "&H" & sHighWord & sLowWord ' Reassemble the value
            ' Val reads a value that fits in four hex digits, such as "&H0C000", as a 16-bit
            ' Short, so the digits are converted as one 32-bit word.
            lResult = Convert.ToInt32(Mid(sResult, 3), 16)
            Return lResult
        End If
    End Function

#End Region
#End Region
#Region "Lightweight Subroutines directly call funcions"

#Region "ETAP Send Command to PIC32"
    Public Sub SendCommand(ByVal Command As Integer, ByVal NumBits As Integer)
        Dim sValue As String
        '' Ignoring the Value passed back at the moment
        sValue = RPC.Send("SendCommand", Str(Command) &
                         "," & Str(NumBits))
    End Sub
#End Region

#End Region
#Region "Special TDI and IDCODE FNs"

#Region "ETAP Send Data to ETAP Fastdata Register"

    ''' <summary>
    ''' Get the PE to return fast data
    ''' </summary>
    Public Function XferFastData(ByVal Command As Integer) As Integer
        Static sProcedure As String
        sProcedure = System.Reflection.MethodBase.GetCurrentMethod().Name

        Dim sLoval As String
        Dim sHival As String
        Dim sResponse As String
        Dim lValue As Integer
        ' split the 32 bit value into two 16 bit values
        sLoval = Str(Command And &HFFFF)
        sHival = Str(Command >> 16 And &HFFFF)

        ' Send the two strings to the MMProg32RPC DLL
        sResponse = RPC.Send(sProcedure, sHival & "," & sLoval)

        'The command has been executed to return two 16 bit values
        ' We need to sort out the response with the highest bit first.
        Try
            ' If the reply has no comma, InStr gives 0 and the length becomes -1, so Mid throws.
            ' The Catch then shows the message and returns 0 as the value.
            sHival = Mid(sResponse, 1, InStr(sResponse, ",") - 1)
        Catch
            MsgBox(sProcedure & " Fatal Error")
            Return 0
        End Try
        sHival = Hex(Val(sHival))
        sLoval = Mid(sResponse, InStr(sResponse, ",") + 1)
        sLoval = Hex(Val(sLoval))
        ' Pad out the return value
        sLoval = New String("0", 4 - sLoval.Length) & sLoval
        sResponse = "&H" & sHival & sLoval ' Reassemble the value
        lValue = Val(sResponse)
        Return lValue
    End Function
#End Region


    Public Function Clock(ByVal TDI, ByVal TMS) As Long
        Dim sValue As String
        Dim lValue As Long
        ' Any nonzero TDI or TMS is sent as 1, and only bit 0 of the reply is kept.
        If TDI <> 0 Then TDI = 1
        If TMS <> 0 Then TMS = 1
        sValue = mvarRPC.Send("Clock", Str(TDI) & "," _
                              & Str(TMS))
        lValue = Val(sValue) And &H1
        Clock = lValue

    End Function

#End Region

End Class
