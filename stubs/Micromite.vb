' Stand-in for two devices, not part of the program: the Micromite board running MMBasic, and the
' PIC32 target on its ICSP pins. It opens a pseudo-terminal, links it under the COM port's name in
' the working folder, and answers what the program sends the way MMBasic, the executive that
' uMite uploads and the target would, for the calls the program makes. It keeps the target's
' flash, so that what is read back or summed is what was programmed. It is no MMBasic
' interpreter and no MIPS emulator, and the PE it loads is carried, not executed.
' Run: mono MicromiteStandIn.exe [PortName [DeviceID in hex]], in the program's folder.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading

Public Class Micromite
    <DllImport("libc")> Private Shared Function grantpt(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function unlockpt(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function ptsname_r(ByVal fd As Integer, ByVal buf As Byte(), ByVal buflen As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function symlink(ByVal target As String, ByVal linkpath As String) As Integer
    End Function
    <DllImport("libc")> Private Shared Function tcgetattr(ByVal fd As Integer, ByVal termios As Byte()) As Integer
    End Function
    <DllImport("libc")> Private Shared Sub cfmakeraw(ByVal termios As Byte())
    End Sub
    <DllImport("libc")> Private Shared Function tcsetattr(ByVal fd As Integer, ByVal actions As Integer, ByVal termios As Byte()) As Integer
    End Function

    ' TAP instructions and MCHP commands, as MMProg32RPC sends them
    Private Const MTAP_IDCODE As Integer = 1, MTAP_SW_MTAP As Integer = 4, MTAP_SW_ETAP As Integer = 5
    Private Const MTAP_COMMAND As Integer = 7, ETAP_DATA As Integer = 9, ETAP_CONTROL As Integer = 10
    Private Const ETAP_EJTAGBOOT As Integer = 12
    Private Const PrAcc As Integer = &H40000, RowSize As Integer = 32

    Public DeviceID As Integer = &H6610053                 ' PIC32MX170F256B
    Public ReadOnly Flash As New Dictionary(Of Integer, Integer) ' physical address -> word; absent is erased
    Public ReadOnly Steps As New List(Of String)
    Private ReadOnly Program As New List(Of String)
    Private ReadOnly Replies As New Queue(Of Integer)       ' PE replies waiting behind PrAcc
    Private ReadOnly Fast As New List(Of Integer)           ' FASTDATA words of the block or command in hand
    Private mvarMaster As FileStream, mvarSlave As FileStream
    Private mvarLine As String = "", mvarAutoSave As Boolean, mvarRunning As Boolean
    Private mvarTap As Integer = MTAP_SW_MTAP, mvarIR As Integer, mvarLastFast As Integer
    Private mvarEjtagBoot As Boolean, mvarDebugMode As Boolean, mvarPELoaded As Boolean, mvarPERunning As Boolean

    Public Shared Sub Main(ByVal Args() As String)
        Dim Board As New Micromite
        If Args.Length > 1 Then Board.DeviceID = CInt(Val("&H" & Args(1)))
        Board.Open(If(Args.Length > 0, Args(0), "COM0"))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Makes the pseudo-terminal, links it as PortName in the working folder and starts answering.
    ''' </summary>
    Public Sub Open(ByVal PortName As String)
        Dim Name(127) As Byte, Termios(255) As Byte
        Dim LinkPath As String = Path.Combine(Environment.CurrentDirectory, PortName)
        mvarMaster = New FileStream("/dev/ptmx", FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
        Dim Fd As Integer = mvarMaster.SafeFileHandle.DangerousGetHandle().ToInt32()
        grantpt(Fd)
        unlockpt(Fd)
        ptsname_r(Fd, Name, Name.Length)
        Dim SlavePath As String = Text.Encoding.ASCII.GetString(Name).TrimEnd(Chr(0))
        ' Kept open so that reads go on while the program has the port closed
        mvarSlave = New FileStream(SlavePath, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
        Fd = mvarSlave.SafeFileHandle.DangerousGetHandle().ToInt32()
        tcgetattr(Fd, Termios)
        cfmakeraw(Termios)
        tcsetattr(Fd, 0, Termios)
        File.Delete(LinkPath)
        symlink(SlavePath, LinkPath)
        Log("Micromite stand-in on " & LinkPath & " -> " & SlavePath & ", target ID &H" & Hex(DeviceID))
        Dim Reader As New Thread(AddressOf Run)
        Reader.IsBackground = True
        Reader.Start()
    End Sub

    Public Sub Close()
        mvarMaster.Dispose()
        mvarSlave.Dispose()
    End Sub

    Private Sub Run()
        Dim Buf(255) As Byte, N As Integer
        Try
            Do
                N = mvarMaster.Read(Buf, 0, Buf.Length)
                For i As Integer = 0 To N - 1
                    Take(ChrW(Buf(i)))
                Next
            Loop While N > 0
        Catch ex As Exception
            ' Closed
        End Try
    End Sub

    Private Sub Log(ByVal S As String)
        SyncLock Steps
            Steps.Add(S)
        End SyncLock
        Console.WriteLine(S)
    End Sub

    Private Sub Send(ByVal S As String)
        Dim Bytes() As Byte = Text.Encoding.ASCII.GetBytes(S)
        mvarMaster.Write(Bytes, 0, Bytes.Length)
        mvarMaster.Flush()
    End Sub

#Region "MMBasic console and the uploaded executive"
    Private Sub Take(ByVal C As Char)
        Select Case C
            Case ChrW(3)                                    ' Ctrl+C stops the running program
                mvarRunning = False
                mvarAutoSave = False
                mvarLine = ""
                Send(vbCrLf & "> ")
            Case ChrW(26)                                   ' Ctrl+Z ends AUTOSAVE
                If mvarAutoSave Then
                    mvarAutoSave = False
                    Log("Upload saved: " & Program.Count & " lines")
                    Send(vbCrLf & "> ")
                End If
            Case ControlChars.Cr
                Dim Line As String = mvarLine
                mvarLine = ""
                Send(Line & vbCrLf)
                If mvarRunning Then
                    Send(Execute(Line))
                ElseIf mvarAutoSave Then
                    Program.Add(Line)
                Else
                    Select Case UCase(Trim(Line))
                        Case "NEW"
                            Program.Clear()
                        Case "AUTOSAVE"
                            mvarAutoSave = True
                            Return
                        Case "RUN"
                            mvarRunning = True
                            Log("RUN: executive started")
                            Return
                    End Select
                    Send("> ")
                End If
            Case ControlChars.Lf
            Case Else
                mvarLine &= C
        End Select
    End Sub

    ' MMBasic prints a space before a number that is not negative
    Private Shared Function Num(ByVal Value As Integer) As String
        Return If(Value < 0, "", " ") & Value.ToString
    End Function

    ''' <summary>
    ''' One "RP,A1,A2" line of the executive's Input, answered as its Main prints it.
    ''' </summary>
    Private Function Execute(ByVal Line As String) As String
        Dim A() As String = Line.Split(","c)
        Dim RP As Integer = Val(A(0)), A1 As Integer, A2 As Integer
        If A.Length > 1 Then A1 = Val(A(1))
        If A.Length > 2 Then A2 = Val(A(2))
        Dim Word As Integer = (A1 << 16) Or (A2 And &HFFFF)
        Select Case RP
            Case 1
                Word = FastData(Word)
            Case 2
                Word = Data32(Word)
            Case 3
                Return Num(RP) & "," & Num(Data(A1)) & vbCrLf
            Case 4
                Command(A1)
            Case 5
                If Not mvarDebugMode Then Return "XferInstruction - Timeout Error" & vbCrLf & Num(RP) & ", 0, 0" & vbCrLf
                Word = &HC000 Or PrAcc
            Case 6
                ResetTarget("ICSP entered (MCHP key sent)")
            Case 7
                If A1 = 31 Then mvarTap = MTAP_SW_MTAP
            Case 8
                ResetTarget("Target released from programming mode: running the flashed program")
            Case 9
                Return Num(RP) & ", 0" & vbCrLf
            Case 10
                Dim At As Integer = Program.IndexOf("If RP=10 Then")
                If At < 0 Then Return ""
                Dim Parts() As String = Program(At + 1).Split(Chr(34))
                Return Num(RP) & "," & Parts(Parts.Length - 2) & vbCrLf
            Case Else
                Return ""
        End Select
        If RP = 1 OrElse RP = 2 OrElse RP = 5 Then
            Return Num(RP) & "," & Num((Word >> 16) And &HFFFF) & "," & Num(Word And &HFFFF) & vbCrLf
        End If
        Return Num(RP) & ", 0" & vbCrLf
    End Function
#End Region

#Region "PIC32 target"
    Private Sub ResetTarget(ByVal Why As String)
        mvarTap = MTAP_SW_MTAP
        mvarEjtagBoot = False
        mvarDebugMode = False
        mvarPELoaded = False
        mvarPERunning = False
        Replies.Clear()
        Fast.Clear()
        Log(Why)
    End Sub

    Private Sub Command(ByVal IR As Integer)
        Select Case IR
            Case MTAP_SW_MTAP, MTAP_SW_ETAP
                mvarTap = IR
            Case Else
                mvarIR = IR
                If mvarTap = MTAP_SW_ETAP AndAlso IR = ETAP_EJTAGBOOT Then mvarEjtagBoot = True
        End Select
    End Sub

    ''' <summary>
    ''' An 8-bit MCHP command on MTAP_COMMAND; the reply is the MCHP status: CPS (not protected)
    ''' and CFGRDY, with FCBUSY clear as every erase here is done at once.
    ''' </summary>
    Private Function Data(ByVal Cmd As Integer) As Integer
        If mvarTap <> MTAP_SW_MTAP OrElse mvarIR <> MTAP_COMMAND Then Return 0
        Select Case Cmd
            Case &HFC
                Flash.Clear()
                Log("Flash erased (MCHP_ERASE)")
            Case &HD1
                Log("Reset asserted")
            Case &HD0
                mvarDebugMode = mvarEjtagBoot
                Log("Reset de-asserted" & If(mvarDebugMode, ": CPU in debug mode (EJTAGBOOT)", ""))
        End Select
        Return &H88
    End Function

    Private Function Data32(ByVal Word As Integer) As Integer
        If mvarTap = MTAP_SW_MTAP Then
            If mvarIR <> MTAP_IDCODE Then Return 0
            Log("Device selected: IDCODE &H" & Hex(DeviceID))
            Return DeviceID
        End If
        Select Case mvarIR
            Case ETAP_DATA
                If Replies.Count > 0 Then Return Replies.Peek
            Case ETAP_CONTROL
                Dim Control As Integer = &HC000 Or If(Replies.Count > 0, PrAcc, 0)
                ' Writing PrAcc as 0 completes the access, so the reply is taken
                If Replies.Count > 0 AndAlso (Word And PrAcc) = 0 Then Replies.Dequeue()
                Return Control
        End Select
        Return 0
    End Function

    ''' <summary>
    ''' A FASTDATA word: first the RAM loader's stream, then, once the PE runs, PE commands.
    ''' Returns what the register held before.
    ''' </summary>
    Private Function FastData(ByVal Word As Integer) As Integer
        FastData = mvarLastFast
        mvarLastFast = Word
        If Not mvarDebugMode Then Exit Function
        Fast.Add(Word)
        If Not mvarPERunning Then
            ' The loader takes an address and a size, then that many words; a size of 0 starts
            ' again and &HDEAD0000 jumps to the PE.
            If Fast.Count = 2 AndAlso (Word = 0 OrElse Word = &HDEAD0000) Then
                mvarPERunning = Word <> 0 AndAlso mvarPELoaded
                If mvarPERunning Then Log("PE started at &HA0000900")
                Fast.Clear()
            ElseIf Fast.Count > 2 AndAlso Fast.Count = Fast(1) + 2 Then
                mvarPELoaded = Fast(0) = &HA0000900
                Log("RAM loader received " & Fast(1) & " PE words at &H" & Hex(Fast(0)))
                Fast.Clear()
            End If
            Exit Function
        End If
        Dim Op As Integer = (Fast(0) >> 16) And &HFFFF, Need As Integer
        Select Case Op
            Case 0
                Need = 2 + RowSize
            Case 1, 4
                Need = 2
            Case 3, 12
                Need = 3
            Case 7, 10
                Need = 1
            Case Else
                Fast.Clear()
                Exit Function
        End Select
        If Fast.Count < Need Then Exit Function
        Dim Address As Integer = If(Need > 1, Fast(1), 0)
        Dim Header As Integer = Op << 16
        If Op = 7 Then Header = Header Or &H301                        ' EXEC_VERSION
        If Op = 10 Then Header = Header Or ((DeviceID >> 12) And &HFFFF) ' GET_DEVICEID
        ' Programming outside the flash fails: the status, the low half, is not 0
        If (Op = 0 OrElse Op = 3) AndAlso Not InFlash(Address) Then Header = Header Or 1
        Replies.Enqueue(Header)
        Select Case Op
            Case 0                                          ' ROW_PROGRAM
                For i As Integer = 0 To RowSize - 1
                    ProgramWord(Address + 4 * i, Fast(2 + i))
                Next
                Log(If(InFlash(Address), "Programmed", "Refused") & " a row of " & RowSize & " words at &H" & Hex(Address))
            Case 1                                          ' READ
                For i As Integer = 0 To (Fast(0) And &HFFFF) - 1
                    Replies.Enqueue(ReadWord(Address + 4 * i))
                Next
            Case 3                                          ' WORD_PROGRAM
                ProgramWord(Address, Fast(2))
                Log("Programmed a word at &H" & Hex(Address))
            Case 4                                          ' CHIP_ERASE
                Flash.Clear()
                Log("Flash erased (PE CHIP_ERASE)")
            Case 12                                         ' GET_CHECKSUM: the sum of the bytes
                Dim Sum As Integer = 0
                For i As Integer = 0 To Fast(2) \ 4 - 1
                    Dim W As Integer = ReadWord(Address + 4 * i)
                    Sum += (W And 255) + ((W >> 8) And 255) + ((W >> 16) And 255) + ((W >> 24) And 255)
                Next
                Replies.Enqueue(Sum)
        End Select
        Fast.Clear()
    End Function

    Private Function ReadWord(ByVal Address As Integer) As Integer
        Dim W As Integer
        If Flash.TryGetValue(Address And &H1FFFFFFF, W) Then Return W
        Return -1
    End Function

    ' Flash bits can only be cleared by programming
    Private Sub ProgramWord(ByVal Address As Integer, ByVal Word As Integer)
        If InFlash(Address) Then Flash(Address And &H1FFFFFFF) = ReadWord(Address) And Word
    End Sub

    ' The 256 KB program flash and the 3 KB boot flash of the PIC32MX170F256B
    Private Shared Function InFlash(ByVal Address As Integer) As Boolean
        Dim A As Integer = Address And &H1FFFFFFF
        Return (A >= &H1D000000 AndAlso A < &H1D040000) OrElse (A >= &H1FC00000 AndAlso A < &H1FC00C00)
    End Function
#End Region
End Class
