' Drives a board over a serial port so that it replaces its stored program with the text in Lines
' and then runs it. Download follows a fixed sequence: Ctrl-C, NEW, CPU 48, AUTOSAVE, the program
' lines, Ctrl-Z and RUN. Between stages it waits for the '>' prompt and gives up with a message
' box when the prompt does not come. Before calling Download, the caller must assign SerialPort
' and DownloadStatus, and also lstShowOperations when Verbose is set, because each is used without
' a null check. The constructor fills Lines with a default program, and progress shows as dots
' appended to DownloadStatus.
Imports System.IO.Ports

Public Class uMite

    ' Variables
    Private mvarFileName As String
    ''' <summary>
    ''' Set to False by the constructor and to True by Load; Download neither reads nor changes it.
    ''' </summary>
    Private mvarIsLoaded As Boolean
    ''' <summary>
    ''' Touched only when mvarVerbose is True: Download clears it at the start, appends each reply,
    ''' and sets SelectedIndex to the last item so the newest reply stays in view.
    ''' </summary>
    Private mvarlstShowOperations As ListBox
    Private mvarVerbose As Boolean
    Private mvarSerialPort As SerialPort
    ''' <summary>
    ''' Download overwrites its text with "Downloading ." and then appends one dot per completed
    ''' stage, plus one for each non-empty program line whose index is a multiple of 32.
    ''' </summary>
    Private mvarDownloadStatus As TextBox
    ''' <summary>
    ''' Program text that Download sends one element at a time; callers may replace the
    ''' constructor's default. CR and LF characters are removed before sending, and elements left
    ''' empty are skipped.
    ''' </summary>
    Public Lines() As String

    ' Public Properties
    Public Property FileName() As String
        Get
            Return mvarFileName
        End Get
        Set(ByVal value As String)
            mvarFileName = value
        End Set
    End Property
    Public ReadOnly Property IsLoaded() As Boolean
        Get
            Return mvarIsLoaded
        End Get
    End Property
    Public Property lstShowOperations() As ListBox
        Get
            Return mvarlstShowOperations
        End Get
        Set(ByVal value As ListBox)
            mvarlstShowOperations = value
        End Set
    End Property
    Public Property Verbose() As Boolean
        Get
            Return mvarVerbose
        End Get
        Set(ByVal value As Boolean)
            mvarVerbose = value
        End Set
    End Property
    Public Property SerialPort() As SerialPort
        Get
            Return mvarSerialPort
        End Get
        Set(ByVal value As SerialPort)
            mvarSerialPort = value
        End Set
    End Property
    Public Property DownloadStatus() As TextBox
        Get
            Return mvarDownloadStatus
        End Get
        Set(ByVal value As TextBox)
            mvarDownloadStatus = value
        End Set
    End Property

    ' Public Functions
    Public Function Load()
        ' Reads nothing and only marks the object loaded, so the result is always True; it is
        ' returned as Object because the function declares no type.
        mvarIsLoaded = True
        Return mvarIsLoaded
    End Function

    Public Function Download() As Boolean

        Dim S As String
        ' False is the result of every early Exit Function; only running through to the RUN stage
        ' returns True.
        Download = False
        If mvarVerbose Then
            mvarlstShowOperations.Items.Clear()
        End If
        mvarDownloadStatus.Text = "Downloading ."
        ' Each ReadChar may wait up to 100 ms. This timeout stays in force through the NEW stage,
        ' until the CPU 48 stage raises it to 2000 ms for every later read.
        mvarSerialPort.ReadTimeout = 100
        Dim loops = 10
        S = ""
        Try
            ' Ctrl-C goes out first. If the port cannot be written, the exception is caught, a
            ' message is shown and Download returns False before any read is attempted.
            mvarSerialPort.Write(Chr(3))
        Catch ex As Exception
            MsgBox("Unable to access Serial Port")
            Download = False
            Exit Function
        End Try
        ' Reads single characters until one is '>'. A read timeout sets loops to -1 and ends the
        ' loop with S still holding the last character received, or "", so the check below fails.
        ' This first wait has no character limit.
        Do
            Sleep(10)
            Try
                S = Chr(mvarSerialPort.ReadChar())
            Catch ex As Exception
                loops = -1
            End Try
            If S = ">" Then
                Exit Do
            End If
        Loop While loops > 0
        ' Without the prompt the board is not ready, even when other characters came.
        If S <> ">" Then
            MsgBox("Couldn't put uMite into download mode")
            Exit Function
        End If
        If mvarVerbose Then
            mvarlstShowOperations.Items.Add(S)
            mvarlstShowOperations.SelectedIndex = mvarlstShowOperations.Items.Count - 1
        End If

        mvarDownloadStatus.Text = mvarDownloadStatus.Text + "."
        loops = 500
        S = ""
        ' Clears the board's current program. ReadLine consumes the first reply line before the
        ' character-by-character wait for the prompt begins.
        mvarSerialPort.Write("NEW" + vbCrLf)
        Sleep(100)
        S = mvarSerialPort.ReadLine()
        ' Reads until the '>' prompt, a read timeout, or 500 other characters.
        Do
            ' Any gap longer than the 100 ms timeout ends this wait at once, even if fewer than
            ' 500 characters have arrived.
            Sleep(10)
            Try
                S = Chr(mvarSerialPort.ReadChar())
            Catch ex As Exception
                loops = -1
            End Try
            If S = ">" Then
                Exit Do
            End If
            loops -= 1
        Loop While loops > 0
        If S <> ">" Then
            MsgBox("Couldn't put uMite into download mode")
            Exit Function
        End If
        If mvarVerbose Then
            mvarlstShowOperations.Items.Add(S)
            mvarlstShowOperations.SelectedIndex = mvarlstShowOperations.Items.Count - 1
        End If

        mvarDownloadStatus.Text = mvarDownloadStatus.Text + "."
        loops = 500
        S = ""

        ' ReadTimeout is raised to 2000 ms so the reply line has time to arrive; a timeout on that
        ' line aborts with a message naming this stage.
        mvarSerialPort.Write("CPU 48" + vbCrLf)
        mvarSerialPort.ReadTimeout = 2000
        Try
            S = mvarSerialPort.ReadLine()
        Catch ex As Exception
            MsgBox("Unable to issue CPU 48 statement")
            Exit Function
        End Try
        If mvarVerbose Then
            mvarlstShowOperations.Items.Add(S)
            mvarlstShowOperations.SelectedIndex = mvarlstShowOperations.Items.Count - 1
        End If
        Do
            Sleep(10)
            Try
                S = Chr(mvarSerialPort.ReadChar())
            Catch ex As Exception
                loops = -1
            End Try
            If S = ">" Then
                Exit Do
            End If
            loops -= 1
        Loop While loops > 0
        ' S equals '>' only if the loop above exited on the prompt, so a run that used up all 500
        ' characters also fails here.
        If S <> ">" Then
            MsgBox("Couldn't put uMite into download mode")
            Exit Function
        End If
        If mvarVerbose Then
            mvarlstShowOperations.Items.Add(S)
            mvarlstShowOperations.SelectedIndex = mvarlstShowOperations.Items.Count - 1
        End If

        mvarDownloadStatus.Text = mvarDownloadStatus.Text + "."
        ' The program lines follow this command. A single reply line is read first, and a timeout
        ' on it aborts before anything is sent.
        mvarSerialPort.Write("AUTOSAVE" + vbCrLf)
        mvarSerialPort.ReadTimeout = 2000
        Try
            S = mvarSerialPort.ReadLine()
        Catch ex As Exception
            MsgBox("Unable to enter AUTOSAVE mode")
            Exit Function
        End Try
        If mvarVerbose Then
            mvarlstShowOperations.Items.Add(S)
            mvarlstShowOperations.SelectedIndex = mvarlstShowOperations.Items.Count - 1
        End If
        ' Reuses loops as the array index. Example: for a 100-element Lines with no blank entries,
        ' dots are added at indexes 0, 32, 64 and 96, four in all; a blank entry at 32 would skip
        ' that dot. Each line sent waits for one reply line, which keeps the host in step with the
        ' board.
        For loops = Lines.GetLowerBound(0) To Lines.GetUpperBound(0)
            S = Lines(loops)
            ' Stripping both characters leaves the vbCrLf appended below as the only terminator,
            ' so "End Sub" & vbCr becomes "End Sub" before sending, and an element holding only
            ' vbCrLf is skipped.
            S = S.Replace(vbLf, "")
            S = S.Replace(vbCr, "")
            If S <> "" Then
                mvarSerialPort.Write(S + vbCrLf)
                Sleep(10)
                S = mvarSerialPort.ReadLine()
                If mvarVerbose Then
                    mvarlstShowOperations.Items.Add(S)
                    mvarlstShowOperations.SelectedIndex = mvarlstShowOperations.Items.Count - 1
                End If
                If loops Mod 32 = 0 Then
                    mvarDownloadStatus.Text = mvarDownloadStatus.Text + "."
                End If
            End If
        Next
        mvarDownloadStatus.Text = mvarDownloadStatus.Text + "."
        loops = 500
        S = ""
        ' Ctrl-Z ends the AUTOSAVE input. With the 2000 ms timeout still set, one reply line and
        ' then up to 500 characters are read while looking for the prompt.
        mvarSerialPort.Write(Chr(26))   ' Control Z
        mvarSerialPort.ReadTimeout = 2000
        Try
            S = mvarSerialPort.ReadLine()
        Catch ex As Exception
            MsgBox("Unable to exit AUTOSAVE mode")
            Exit Function
        End Try
        If mvarVerbose Then
            mvarlstShowOperations.Items.Add(S)
            mvarlstShowOperations.SelectedIndex = mvarlstShowOperations.Items.Count - 1
        End If
        Do
            Sleep(10)
            Try
                S = Chr(mvarSerialPort.ReadChar())
            Catch ex As Exception
                loops = -1
            End Try
            If S = ">" Then
                Exit Do
            End If
            loops -= 1
        Loop While loops > 0
        ' The prompt after Ctrl-Z is the only confirmation that the sent lines were accepted, so
        ' failing here reports that autosave did not complete.
        If S <> ">" Then
            MsgBox("Couldn't Autosave downloaded code")
            Exit Function
        End If
        If mvarVerbose Then
            mvarlstShowOperations.Items.Add(S)
            mvarlstShowOperations.SelectedIndex = mvarlstShowOperations.Items.Count - 1
        End If

        mvarDownloadStatus.Text = mvarDownloadStatus.Text + "."
        loops = 50
        S = ""

        ' Starts the program. Only one reply line is read, and no prompt is awaited before success
        ' is returned.
        mvarSerialPort.Write("RUN" + vbCrLf)
        Sleep(100)
        S = mvarSerialPort.ReadLine()
        If mvarVerbose Then
            mvarlstShowOperations.Items.Add(S)
            mvarlstShowOperations.SelectedIndex = mvarlstShowOperations.Items.Count - 1
        End If
        Return True

    End Function

    ' Constructor
    Public Sub New()

        ' Default program for the board's BASIC. Main sets pin 5 as input and pins 6 and 7 as
        ' outputs with pin 7 high. It then loops, reading RP,A(1),A(2),A(3) with Input and
        ' dispatching on RP from 1 to 10. Each branch calls one routine and prints RP followed by
        ' its results, separated by commas, or &H0 when the routine returns nothing. The routines
        ' switch pin 5 between output and input for data bits and pulse pin 6 once per bit. S5
        ' repeats S2 until bit &H4 of E is set or Timer passes 500, and on timeout it prints a
        ' message and zeroes C and D.
        Lines = {"CPU 48", "Main", "End", "Sub Main", "SetPin 5,DIN", _
                 "SetPin 6,DOUT", "SetPin 7,DOUT", "Pin(7)=1", "Local R1", "Local RP", "Local A(128)", _
                 "Local Hout,Lout", "Do", "Do", "Input """", RP,A(1),A(2),A(3)", _
                 "If RP=1 Then", "S1 A(1),A(2),Hout,Lout", "Print RP;"","";Hout;"","";Lout", "Exit Do", "EndIf", _
                 "If RP=2 Then", "S2 A(1),A(2),Hout,Lout", "Print RP;"","";Hout;"","";Lout", "Exit Do", "EndIf", _
                 "If RP=3 Then", "R1=F3(A(1),A(2))", "Print RP;"","";R1", "Exit Do", "EndIf", _
                 "If RP=4 Then", "S4 A(1),A(2)", "Print RP;"","";&H0", "Exit Do", "EndIf", _
                 "If RP=5 Then", "S5 A(1),A(2),Hout,Lout", "Print RP;"","";Hout;"","";Lout", "Exit Do", "EndIf", _
                 "If RP=6 Then", "S6", "Print RP;"","";&H0", "Exit Do", "EndIf", _
                 "If RP=7 Then", "S7 A(1)", "Print RP;"","";&H0", "Exit Do", "EndIf", _
                 "If RP=8 Then", "S8", "Print RP;"","";&H0", "Exit Do", "EndIf", _
                "If RP=9 Then", "R1=S9(A(1),A(2))", "Print RP;"","";R1", "Exit Do", "EndIf", _
                "If RP=10 Then", "Print RP;"","";""MExec (c) Sam Example 2014""", "Exit Do", "EndIf", _
                "Loop", "Loop", "End Sub", "End", _
    "Sub S6()", "SetPin 5, DOUT", "Pin(5)=0", "Pin(6)=0", "Pin(7)=0: Pause 100", "Pulse 7,.01", "Send8Bits(&H4d)", "Send8Bits(&H43)", "Send8Bits(&H48)", "Send8Bits(&H50)", "Pin(7)=1", "Pause 1", "End Sub", _
    "Sub S8()", "S7(&B11111,5)", "Pin(7)=0", "Pin(6)=0", "Pulse 6,.01", "Pin(7)=1", "End Sub", _
    "Sub Send8Bits(Byte)",  "Local I,M", "Pin(6)=0", "M=&H80", "For I=0 To 7", "Pin(5)=Byte And M", "Pulse 6,.01", "M=M\2", "Next I", "End Sub", _
    "Sub S7(A,B)",  "If B<1 Then B=6", "Local I,J,K", "J=&H1" _
,"SetPin 5,DOUT","Pin(6)=0","For I=&H0 To B-1","Pin(5)=0:Pulse 6,.01", "Pin(5)=(A And J)", "Pulse 6,.01", "Pulse 6,.01", "Pulse 6,.01", "J=J*2", "Next I", "End Sub", _
        "Sub S4(A,B)", "Local I,M", _
"SetPin 5,DOUT" _
,"Pin(5)=0:Pulse 6,.01" _
,"Pin(5)=1:Pulse 6,.01","Pulse 6,.01","Pulse 6,.01" _
,"SetPin 5,DOUT" _
,"Pin(5)=0:Pulse 6,.01" _
,"Pin(5)=1:Pulse 6,.01","Pulse 6,.01","Pulse 6,.01" _
,"SetPin 5,DOUT" _
,"Pin(5)=0:Pulse 6,.01" _
,"Pin(5)=0:Pulse 6,.01","Pulse 6,.01","Pulse 6,.01" _
,"SetPin 5,DOUT" _
,"Pin(5)=0:Pulse 6,.01" _
,"Pin(5)=0:Pulse 6,.01","Pulse 6,.01","Pulse 6,.01" _
,"M=&H1" _
,"For I=0 To B-2" _
,"SetPin 5,DOUT" _
,"Pin(5)=(A And M):Pulse 6,.01" _
,"Pin(5)=0:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01","Pulse 6,.01" _
,"M=M*2" _
,"Next I" _
,"SetPin 5,DOUT" _
,"Pin(5)=(A And &H80):Pulse 6,.01" _
,"Pin(5)=1:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01","Pulse 6,.01" _
,"SetPin 5,DOUT" _
,"Pin(5)=0:Pulse 6,.01" _
,"Pin(5)=1:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01","Pulse 6,.01" _
,"SetPin 5,DOUT" _
,"Pin(5)=0:Pulse 6,.01" _
,"Pin(5)=0:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01","Pulse 6,.01" _
 ,"End Sub" _
       ,"Function F3(A As Long,B As Long)" _
       ,"Dim I,C,K,L,M" _
       ,"SetPin 5,DOUT" _
       ,"Pin(5)=0:Pulse 6,.01" _
       ,"Pin(5)=1:Pulse 6,.01" _
       ,"SetPin 5,DIN" _
       ,"Pulse 6,.01","Pulse 6,.01" _
       ,"SetPin 5,DOUT" _
       ,"Pin(5)=0:Pulse 6,.01" _
       ,"Pin(5)=0:Pulse 6,.01" _
       ,"SetPin 5,DIN" _
       ,"Pulse 6,.01","Pulse 6,.01" _
       ,"SetPin 5,DOUT" _
       ,"Pin(5)=0:Pulse 6,.01" _
       ,"Pin(5)=0:Pulse 6,.01" _
       ,"SetPin 5,DIN:Pulse 6,.01" _
       ,"C=Pin(5)" _
       ,"Pulse 6,.01" _
       ,"M=&H1" _
       ,"For K=0 To B-2" _
       ,"SetPin 5,DOUT" _
       ,"Pin(5)=(A And M):Pulse 6,.01" _
       ,"Pin(5)=0:Pulse 6,.01" _
       ,"SetPin 5,DIN:Pulse 6,.01" _
       ,"I=Pin(5)" _
       ,"Pulse 6,.01" _
       ,"M=M*2" _
       ,"C=C Or (I*M)" _
       ,"Next K" _
       ,"F3=C" _
       ,"SetPin 5,DOUT" _
       ,"Pin(5)=(A And M):Pulse 6,.01" _
       ,"Pin(5)=1:Pulse 6,.01" _
       ,"SetPin 5,DIN:Pulse 6,.01" _
       ,"Pulse 6,.01" _
       ,"SetPin 5,DOUT" _
       ,"Pin(5)=0:Pulse 6,.01" _
       ,"Pin(5)=1:Pulse 6,.01" _
       ,"SetPin 5,DIN" _
       ,"Pulse 6,.01","Pulse 6,.01" _
       ,"SetPin 5,DOUT" _
       ,"Pin(5)=0:Pulse 6,.01" _
       ,"Pin(5)=0:Pulse 6,.01" _
       ,"SetPin 5,DIN" _
       ,"Pulse 6,.01","Pulse 6,.01" _
       ,"End Function" _
,"Sub S2(A, B, C, D)",  "Local I,E,K,L,M" _
,"SetPin 5,DOUT" _
,"Pin(5)=0:Pulse 6,.01" _
,"Pin(5)=1:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01","Pulse 6,.01" _
,"SetPin 5,DOUT" _
,"Pin(5)=0:Pulse 6,.01","Pin(5)=0:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01","Pulse 6,.01" _
,"SetPin 5,DOUT" _
,"Pin(5)=0:Pulse 6,.01","Pin(5)=0:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01" _
,"E=Pin(5)" _
,"Pulse 6,.01" _
,"M=&H1" _
,"For K=0 To 14" _
,"SetPin 5,DOUT" _
,"Pin(5)=(B And M):Pulse 6,.01" _
,"Pin(5)=0:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01" _
,"I=Pin(5)" _
,"Pulse 6,.01" _
,"M=M*2" _
,"E=(E Or (I*M))" _
,"Next K" _
,"D=E" _
,"SetPin 5,DOUT" _
,"Pin(5)=(B And &H8000):Pulse 6,.01" _
,"Pin(5)=0:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01" _
,"E=Pin(5)" _
,"Pulse 6,.01" _
,"M=&H1" _
,"For K=0 To 14" _
,"SetPin 5,DOUT" _
,"Pin(5)=(A And M):Pulse 6,.01" _
,"Pin(5)=0:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01" _
,"I=Pin(5)" _
,"Pulse 6,.01" _
,"M=M*2" _
,"E=E Or (I*M)" _
,"Next K" _
,"C=E" _
,"SetPin 5,DOUT" _
,"Pin(5)=(A And &H8000):Pulse 6,.01" _
,"Pin(5)=1:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01","Pulse 6,.01" _
,"SetPin 5,DOUT" _
,"Pin(5)=0:Pulse 6,.01" _
,"Pin(5)=1:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01","Pulse 6,.01" _
,"SetPin 5,DOUT" _
,"Pin(5)=0:Pulse 6,.01" _
,"Pin(5)=0:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01","Pulse 6,.01" _
,"End Sub" _
,"Sub S1(A, B, C, D)", "Local I,E,K,L,M" _
,"SetPin 5,DOUT" _
,"Pin(5)=0:Pulse 6,.01:Pin(5)=1:Pulse 6,.01" _
,"Pulse 6,.01","Pulse 6,.01" _
,"Pin(5)=0:Pulse 6,.01:Pin(5)=0:Pulse 6,.01" _
,"Pulse 6,.01","Pulse 6,.01" _
,"Pin(5)=0:Pulse 6,.01" _
,"Pin(5)=0:Pulse 6,.01" _
,"Pulse 6,.01","Pulse 6,.01" _
,"Pin(5)=0:Pulse 6,.01" _
,"Pin(5)=0:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01" _
,"E=Pin(5)" _
,"Pulse 6,.01" _
,"M=&H1" _
,"For K=0 To 14" _
,"SetPin 5,DOUT:Pin(5)=(B And M):Pulse 6,.01" _
,"Pin(5)=0:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01" _
,"I=Pin(5)" _
,"Pulse 6,.01" _
,"M=M*2" _
,"E=E Or (I*M)" _
,"Next K" _
,"D=E" _
,"SetPin 5,DOUT:Pin(5)=(B And &H8000):Pulse 6,.01" _
,"Pin(5)=0" _
,"Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01" _
,"E=Pin(5)" _
,"Pulse 6,.01" _
,"M=&H1" _
,"For K=0 To 14" _
,"SetPin 5,DOUT:Pin(5)=(A And M):Pulse 6,.01" _
,"Pin(5)=0:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01" _
,"I=Pin(5)" _
,"Pulse 6,.01" _
,"M=M*2" _
,"E=E Or (I*M)" _
,"Next K" _
,"C=E" _
,"SetPin 5,DOUT" _
,"Pin(5)=(A And &H8000):Pulse 6,.01" _
,"Pin(5)=1:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01","Pulse 6,.01" _
,"SetPin 5,DOUT" _
,"Pin(5)=0:Pulse 6,.01" _
,"Pin(5)=1:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01","Pulse 6,.01" _
,"SetPin 5,DOUT" _
,"Pin(5)=0:Pulse 6,.01" _
,"Pin(5)=0:Pulse 6,.01" _
,"SetPin 5,DIN" _
,"Pulse 6,.01","Pulse 6,.01" _
,"End Sub" _
,"Sub S5(A,B,C,D)",  "Local E,F", "Local L,G" _
,"S4(&H0A,5)" _
,"G=&H0" _
,"L=Timer" _
,"Do" _
,"If Timer-L>500 Then","G=1","Print ""XferInstruction - Timeout Error""","Exit Do", "EndIf" _
,"S2(&H4,&HC000,E,F)" _
,"Loop While ((E And &H4)=0)" _
,"If G=0 Then" _
,"S4(&H09,5)" _
,"S2(A,B,E,F)" _
,"S4(&H0A,5)" _
,"S2(&H0,&HC000,C,D)","Else" _
,"C=&H0","D=&H0","EndIf","End Sub" _
    ,"Function S9(A,B)" _
    ,"SetPin 5,DOUT" _
    ,"Pin(5)=A:Pulse 6,.01" _
    ,"Pin(5)=B:Pulse 6,.01" _
    ,"SetPin 5,DIN:Pulse 6,.01" _
    ,"S9=Pin(5)" _
    ,"Pulse 6,.01" _
,"End Function"}

        ' Set initial property values
        mvarIsLoaded = False
    End Sub

End Class
