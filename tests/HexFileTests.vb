''' <summary>
''' Checks HexFile.LoadFile against small Intel HEX texts written to temporary files. It covers how
''' records join into blocks, little-endian words, byte sums, word totals that leave out erased
''' rows, and refusal of an unknown record type.
''' </summary>
Public Class HexFileTests
    ' One Intel HEX record; LoadFile does not read the checksum byte
    Private Shared Function Rec(ByVal Address As Integer, ByVal RecType As Integer, ByVal Data As String) As String
        ' For example Rec(8, 0, "FFFFFFFF") gives :04000800FFFFFFFF00, that is 4 data bytes at
        ' address 0008 with type 00.
        Return ":" & Hex(Data.Length \ 2).PadLeft(2, "0"c) & Hex(Address).PadLeft(4, "0"c) & Hex(RecType).PadLeft(2, "0"c) & Data & "00" & vbCrLf
    End Function

    Private Shared Function Load(ByVal Text As String) As HexFile
        Dim FileName As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(FileName, Text)
        Dim H As New HexFile
        H.LoadFile(FileName)
        Return H
    End Function

    <Fact>
    Public Sub LoadFile_SplitsBlocksOnExtendedAddressAndJumps_WordsLittleEndian_ByteSums()
        ' Records at 0 and 8 run on into one 3-word block at &H1D000000. The jump to &H20 and the
        ' new upper address &H1FC0 each start a block, giving 5 words in all.
        Dim H As HexFile = Load(Rec(0, 4, "1D00") & Rec(0, 0, "7856341200000000") & Rec(8, 0, "FFFFFFFF") &
                                Rec(&H20, 0, "01000000") & Rec(0, 4, "1FC0") & Rec(&H20, 0, "02000000") & Rec(0, 1, ""))
        Assert.True(H.IsLoaded)
        Assert.Equal({&H1D000000, &H1D000020, &H1FC00020}, H.HexRecs.Select(Function(R) R.Address).ToArray)
        Assert.Equal({&H12345678, 0, -1}, H.HexRecs(0).Words)
        Assert.Equal(&H12 + &H34 + &H56 + &H78 + 4 * 255, H.HexRecs(0).ChecksumWords)
        Assert.Equal(5, H.TotalWords)
    End Sub

    <Fact>
    Public Sub LoadFile_TakesDataAtAddressZero_PartWords_AndLineFeedEndings()
        Dim H As HexFile = Load((Rec(0, 0, "78563412AABB") & Rec(0, 1, "")).Replace(vbCr, ""))
        Assert.True(H.IsLoaded)
        Assert.Equal(0, Assert.Single(H.HexRecs).Address)
        ' Six bytes make one full word and one part word whose missing high bytes read as FF.
        Assert.Equal({&H12345678, &HFFFFBBAA}, H.HexRecs(0).Words)
    End Sub

    <Fact>
    Public Sub TotalWords_LeavesOutErasedRows()
        Dim Text As String = Rec(0, 4, "1D00")
        For i As Integer = 0 To 63 Step 4                       ' 16 words a record: one erased row, one not
            Text &= Rec(i * 4, 0, String.Concat(Enumerable.Repeat(If(i < 32, "FFFFFFFF", "00000000"), 4)))
        Next
        ' 16 records of 4 words give 64 words: the first 8 records are an erased row and the next
        ' 8 a row of zeros. The 2 words at 256 run on, so the block has 66 words and TotalWords
        ' counts 32 plus 2.
        Dim H As HexFile = Load(Text & Rec(256, 0, "0000000000000000") & Rec(0, 1, ""))
        Assert.Equal(66, H.HexRecs(0).WordCount)
        Assert.Equal(34, H.TotalWords)
    End Sub

    <Fact>
    Public Sub LoadFile_RefusesUnknownRecordType()
        UI.Run(Sub()
                   UI.Messages.Clear()
                   ' The load runs on the UI thread, so the timer records the message box it
                   ' raises.
                   Dim H As HexFile = Load(Rec(0, 4, "1D00") & Rec(0, 6, "00") & Rec(0, 1, ""))
                   Assert.False(H.IsLoaded)
                   Assert.StartsWith("Encountered unknown record type of 6", Assert.Single(UI.Messages))
               End Sub)
    End Sub
End Class
