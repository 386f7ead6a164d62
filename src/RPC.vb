' Sends a named command over a serial port as the text line "code,args" and returns the payload of
' the reply line, which must echo the same code. The caller must first set an open SerialPort and
' a Windows Forms timer, and also a ListBox when Verbose is on, because every sent and received
' line is then logged there. Timeout records whether the last Send gave up waiting, so callers can
' tell a timeout from an empty reply.
Option Explicit On
Imports System.IO.Ports
Public Class RPC
    Private mvarSerialPort As SerialPort
    Private mvarRPCTimer As Windows.Forms.Timer
    Private mvarTimeout As Boolean
    Private mvarlstResponses As ListBox
    Private mvarVerbose As Boolean

    Public Property Verbose() As Boolean
        Get
            Verbose = mvarVerbose
        End Get
        Set(ByVal value As Boolean)
            mvarVerbose = value
        End Set
    End Property

    Public Property SerialPort() As SerialPort
        Get
            SerialPort = mvarSerialPort
        End Get
        Set(ByVal value As SerialPort)
            mvarSerialPort = value
        End Set
    End Property
    Public Property RPCTimer() As Windows.Forms.Timer
        Get
            RPCTimer = mvarRPCTimer
        End Get
        Set(ByVal value As Windows.Forms.Timer)
            mvarRPCTimer = value
        End Set
    End Property

    Public Property Timeout() As Boolean
        Get
            Timeout = mvarTimeout
        End Get
        Set(ByVal value As Boolean)
            mvarTimeout = value
        End Set
    End Property

    Public Property lstResponses() As ListBox
        Get
            lstResponses = mvarlstResponses
        End Get
        Set(ByVal Value As ListBox)
            mvarlstResponses = Value
        End Set
    End Property


    Public Function Send(ByVal cmd As String, ByVal Args As String) As String
        Dim tmp As String
        Dim retcmd As String
        Dim sdelay As DateTime
        Dim rdelay As TimeSpan

        If mvarSerialPort.IsOpen = False Then
            MsgBox("Select COM port first")
            Return -1
        End If

        ' Known names match after trimming and upper-casing and become codes 1 to 10; any other
        ' text is sent unchanged, so the reply must then echo that exact text.
        Select Case UCase(Trim(cmd))
            Case "XFERFASTDATA"
                cmd = 1
            Case "XFERDATA32"
                cmd = 2
            Case "XFERDATA"
                cmd = 3
            Case "SENDCOMMAND"
                cmd = 4
            Case "XFERINSTRUCTION"
                cmd = 5
            Case "INITIALISE"
                cmd = 6
            Case "SETMODE"
                cmd = 7
            Case "EXITPROGMODE"
                cmd = 8
            Case "CLOCK"
                cmd = 9
            Case "?"
                cmd = 10

        End Select
        ' For example, Send("clock", "5") writes "9,5" followed by CRLF.
        tmp = cmd.ToString & "," & Args & vbCrLf
        If Verbose Then
            With mvarlstResponses
                .Items.Add("S:" & tmp)
                .SelectedIndex = .Items.Count - 1
            End With
        End If

        sdelay = Now()
        mvarTimeout = False
        With mvarSerialPort
            .Write(tmp)
            .ReadTimeout = 500
            Try
                ' The first line that arrives is discarded; if none comes within 500 ms, or the
                ' read fails, Send returns an empty string with Timeout set.
                .ReadLine()
            Catch ex As Exception
                MsgBox("RPC Timeout, restart program")
                mvarTimeout = True
                Return ""
            End Try

            tmp = ""
            ' The loop has no clock of its own and ends only when Enabled turns False, so the
            ' timer is meant to switch itself off after 5000 ms.
            mvarRPCTimer.Interval = 5000
            mvarRPCTimer.Enabled = True
            Do
                ' DoEvents keeps the form responsive and lets the timer's tick run while reply
                ' text accumulates.
                Application.DoEvents()
                ' Mono's ReadExisting waits for data and throws once ReadTimeout passes without any,
                ' so it is called only when data is there.
                If .BytesToRead > 0 Then tmp = tmp & .ReadExisting
                If mvarRPCTimer.Enabled = False Then
                    tmp = "RPC Timeout" & vbCrLf
                    mvarTimeout = True
                    Exit Do
                End If
            Loop Until InStr(tmp, vbCrLf) <> 0
            mvarRPCTimer.Enabled = False
        End With

        rdelay = Now.Subtract(sdelay)

        ' Only the text before the first CRLF is kept; after a timeout this is "RPC Timeout".
        tmp = Mid(tmp, 1, InStr(1, tmp, vbCrLf) - 1)
        tmp = Trim(tmp)

        If Verbose Then
            With mvarlstResponses
                .Items.Add("R:" & CLng(rdelay.TotalMilliseconds).ToString & ":" & tmp)
                .SelectedIndex = .Items.Count - 1
            End With
        End If

        If mvarTimeout = False Then
            If InStr(1, tmp, ",") < 1 Then
                retcmd = "-1"
            Else
                retcmd = Trim(Mid(tmp, 1, InStr(1, tmp, ",") - 1))
            End If

            ' A reply "9,OK" to code 9 gives retcmd "9", so "OK" is returned; a mismatch shows
            ' both codes and returns an empty string.
            If retcmd = CStr(cmd) Then
                tmp = Mid(tmp, InStr(1, tmp, ",") + 1)
                Return tmp
            Else
                MsgBox("RPC Sync failure, CMD sent was " & cmd & " CMD returned was " & retcmd)
                Return ""
            End If
        Else
            Return ""
        End If

    End Function

End Class
