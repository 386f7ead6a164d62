''' <summary>
''' The program's jobs through frmMain's default instance, with the Micromite stand-in on COM0.
''' </summary>
Public Class FormTests
    ''' <summary>
    ''' Micromite logs from its reader thread under a lock on Steps, so the slice is taken under
    ''' that same lock. Only the entries logged after the earlier count Count come back.
    ''' </summary>
    Private Shared Function StepsSince(ByVal Count As Integer) As List(Of String)
        SyncLock UI.Board.Steps
            Return UI.Board.Steps.Skip(Count).ToList
        End SyncLock
    End Function

    <Fact>
    Public Sub Start_ShowsRememberedFile_AndCloseSavesFileAndPortForTheNextStart()
        UI.Run(Sub()
                   Dim F As frmMain = UI.Start(UI.Sample, Nothing)
                   Assert.Equal(UI.Sample, F.txtBurnFile.Text)
                   Assert.True(UI.Part(Of HexFile)(F, "BurnFile").IsLoaded)
                   F.cboComPort.SelectedIndex = 0
                   F.Close()
                   ' Show, unlike Start, leaves the registry alone, so the reopened form reads
                   ' back the file and port index that Close saved.
                   F = UI.Show()
                   Assert.Equal(UI.Sample, F.txtBurnFile.Text)
                   Assert.Equal(0, F.cboComPort.SelectedIndex)
                   Assert.Empty(UI.Messages)
                   F.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub LoadHexFile_ReplacesTheRememberedFile()
        UI.Run(Sub()
                   Dim F As frmMain = UI.Start(UI.Sample, Nothing)
                   ' The UI timer types NextFile into the open file dialog and clicks its open
                   ' button, which lets the click below finish.
                   UI.NextFile = UI.Data("second.hex")
                   F.btnLoadBurnFile.PerformClick()
                   Assert.Equal(UI.NextFile, F.txtBurnFile.Text)
                   Dim Recs() As HexFile.structHexRecs = UI.Part(Of HexFile)(F, "BurnFile").HexRecs
                   Assert.Equal(&H1D001000, Assert.Single(Recs).Address)
                   F.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub Connect_UploadsExecutive_ShowsBannerDeviceAndPE()
        UI.Run(Sub()
                   Dim F As frmMain = UI.Start(UI.Sample, Nothing)
                   UI.Connect(F)
                   Assert.Empty(UI.Messages)
                   ' For RP 10 the board returns the quoted text on the uploaded program's line
                   ' after If RP=10 Then, so the banner comes from the executive's own source. The
                   ' ID is the board's default IDCODE, and 301 is the low half of its EXEC_VERSION
                   ' reply.
                   Assert.Equal("MExec (c) Sam Example 2014", F.txtLoadMMBasicStatus.Text)
                   Assert.Equal("PIC32MX170F256B", F.txtDevName.Text)
                   Assert.Equal("&H6610053", F.txtDevID.Text)
                   Assert.Equal("PE installed in target - Ver 301", F.txtDownloadPE.Text)
                   Assert.Equal("Ready to Program Target Device", F.txtPE_EXEC_VERSION.Text)
                   Assert.True(F.btnProgram.Enabled AndAlso F.btnExitProgMode.Enabled)
                   F.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub Connect_WithNoPortChosen_AsksForOneAndSendsNothing()
        UI.Run(Sub()
                   Dim F As frmMain = UI.Start(UI.Sample, Nothing)
                   ' Start gave no PortNo, so no port is selected. The board logs each reset,
                   ' erase and RAM transfer, and an empty slice shows that none took place.
                   Dim Before As Integer = UI.Board.Steps.Count
                   F.btnConnect.PerformClick()
                   Assert.Equal("Please select a COM port first", Assert.Single(UI.Messages))
                   Assert.Equal("Not Connected", F.lblConnectStatus.Text)
                   Assert.Empty(StepsSince(Before))
                   F.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub Program_WritesTheFileIntoFlash_AndChecksumsIt_ThenReadAndVerifyMatch()
        UI.Run(Sub()
                   Dim F As frmMain = UI.Start(UI.Sample, Nothing)
                   UI.Connect(F)
                   ' The first block's byte sum lies between &H8000 and &HFFFF, so the reply
                   ' that carries it has an empty high half
                   F.btnProgram.PerformClick()
                   Assert.Empty(UI.Messages)
                   Assert.StartsWith("100", F.txtProgramFileStatus.Text)
                   Assert.Equal("Checksum Verified OK !", F.txtChecksumDevice.Text)
                   Assert.Contains("Programming 32 Words at &H1D000000", F.lstHexFile.Items.Cast(Of String))
                   Dim Recs() As HexFile.structHexRecs = UI.Part(Of HexFile)(F, "BurnFile").HexRecs
                   ' Board.Flash is keyed by physical address, and its indexer throws for a word
                   ' never programmed. After an erase a word reads -1, and ANDing that with the
                   ' programmed value leaves the value itself.
                   For Each R As HexFile.structHexRecs In Recs
                       For i As Integer = 0 To R.WordCount - 1
                           Assert.Equal(R.Words(i), UI.Board.Flash(R.Address + 4 * i))
                       Next
                   Next
                   ' These handlers are raised directly because the form hides their buttons.
                   ' Afterwards block 2's WordsIn must equal its Words.
                   UI.Handle(F, "btnRead_Click")
                   UI.Handle(F, "btnVerify_Click")
                   Assert.Equal(Recs(2).Words, Recs(2).WordsIn)
                   Assert.Equal("Chip successfully verified", F.txtVerifyStatus.Text)
                   ' The board sums the bytes of the words it holds, so this passes only if Flash
                   ' still holds what was programmed.
                   UI.Handle(F, "btnChecksum_Click")
                   Assert.StartsWith("Checksum Verified OK !", F.txtChecksumDevice.Text)
                   F.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub Program_RowOutsideTheFlash_IsReported()
        UI.Run(Sub()
                   Dim F As frmMain = UI.Start(UI.Data("beyond.hex"), Nothing)
                   UI.Connect(F)
                   ' For a row that InFlash rejects, the board queues the ROW_PROGRAM reply with 1
                   ' in its low half and stores nothing. The row failure must come before the
                   ' checksum mismatch.
                   F.btnProgram.PerformClick()
                   Assert.Equal({"Row_Program Failue ", "Checksum Verified BAD !"}, UI.Messages)
                   F.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub Download_WithVerboseNeverSet_UploadsTheExecutive()
        UI.Run(Sub()
                   Dim F As frmMain = UI.Start(UI.Sample, Nothing)
                   UI.Connect(F)
                   ' The fresh uMite reuses the port that Connect opened. Only SerialPort and
                   ' DownloadStatus are set, so the verbose setting keeps its default.
                   Dim Upload As New uMite With {.SerialPort = F.SerialPort1, .DownloadStatus = F.txtLoadMMBasicStatus}
                   Assert.True(Upload.Download())
                   F.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub ExitProgMode_ReleasesTheTarget()
        UI.Run(Sub()
                   Dim F As frmMain = UI.Start(UI.Sample, Nothing)
                   UI.Connect(F)
                   Dim Before As Integer = UI.Board.Steps.Count
                   ' RP 8 resets the board's target state and logs exactly one release step.
                   F.btnExitProgMode.PerformClick()
                   Assert.StartsWith("Target released", Assert.Single(StepsSince(Before)))
                   Assert.Equal("Target is Now Running Flashed Program", F.txtExitProgMode.Text)
                   F.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub ShowRPCTraffic_ListsSentAndReceivedLines()
        UI.Run(Sub()
                   Dim F As frmMain = UI.Start(UI.Sample, Nothing)
                   ' This is checked before connecting so the connect traffic is listed. A sent
                   ' line keeps its CrLf after S:, and the RP 10 reply must end with the banner.
                   F.chkSHowRPCTraffic.Checked = True
                   UI.Connect(F)
                   Dim Lines As List(Of String) = F.lstResponses.Items.Cast(Of String).ToList
                   Assert.Contains("S:10," & vbCrLf, Lines)
                   Assert.Contains(Lines, Function(L) L.StartsWith("R:") AndAlso L.EndsWith(":10,MExec (c) Sam Example 2014"))
                   F.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub Verbose_ListsTheUploadsReplies()
        UI.Run(Sub()
                   Dim F As frmMain = UI.Start(UI.Sample, Nothing)
                   ' While AUTOSAVE is on, the board echoes each uploaded line followed by CrLf.
                   ' The expected item keeps the carriage return.
                   F.chkVerbose.Checked = True
                   UI.Connect(F)
                   Assert.Contains("Sub Main" & vbCr, F.lstHexFile.Items.Cast(Of String))
                   F.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub Send_ReplyForAnotherCommand_IsASyncFailure()
        UI.Run(Sub()
                   Dim F As frmMain = UI.Start(UI.Sample, Nothing)
                   UI.Connect(F)
                   ' Leaving programming mode resets the board's target, which clears debug mode.
                   F.btnExitProgMode.PerformClick()
                   ' Out of debug mode the executive prints its XferInstruction timeout line first
                   Assert.Equal(0, UI.Part(Of MMProg32RPC)(F, "MMProg32RPC").XferInstruction(0))
                   Assert.Equal("RPC Sync failure, CMD sent was 5 CMD returned was -1", Assert.Single(UI.Messages))
                   F.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub Send_NoReply_TimesOut()
        UI.Run(Sub()
                   Dim F As frmMain = UI.Start(UI.Sample, Nothing)
                   UI.Connect(F)
                   ' Ctrl+C stops the executive, so the board only echoes
                   F.SerialPort1.Write(Chr(3))
                   ' The wait lets the board's CrLf and prompt arrive so that discarding clears
                   ' them. Initialise then gets only an echo and a prompt, never a numbered reply,
                   ' so it times out with 0 and no message box.
                   Threading.Thread.Sleep(200)
                   F.SerialPort1.DiscardInBuffer()
                   Assert.Equal(0, UI.Part(Of MMProg32RPC)(F, "MMProg32RPC").Initialise())
                   Assert.True(UI.Part(Of RPC)(F, "RPC").Timeout)
                   Assert.Empty(UI.Messages)
                   F.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub Connect_UnknownDevice_LeavesPEUnloaded()
        ' Board is shared by every test, hence the Finally. PIC32PE keeps the low 28 bits, so
        ' &HF4A07054 becomes &H4A07054, which is not in its table and no PE opcodes are read.
        UI.Board.DeviceID = &HF4A07054
        Try
            UI.Run(Sub()
                       Dim F As frmMain = UI.Start(UI.Sample, Nothing)
                       Dim Before As Integer = UI.Board.Steps.Count
                       UI.Connect(F)
                       ' The high half has bit 15 set
                       Assert.Equal("&Hf4a07054", F.txtDevID.Text)
                       Assert.Equal("Unknown device ID", F.txtDevName.Text)
                       Assert.Equal("No Device Selected", UI.Messages(0))
                       ' The PE's replies are awaited until PrAcc is set; the control register
                       ' reads &H0000C000 while it is not
                       Assert.Equal("GetPEResponse Timeout", UI.Messages(1))
                       Assert.StartsWith("PE NOT successfuly installed", F.txtDownloadPE.Text)
                       ' The board logs PE started only when a full block has reached &HA0000900
                       ' and &HDEAD0000 follows, so its absence shows the PE never ran.
                       Assert.DoesNotContain(StepsSince(Before), Function(S) S.StartsWith("PE started"))
                       F.Close()
                   End Sub)
        Finally
            UI.Board.DeviceID = &H6610053
        End Try
    End Sub
End Class
