''' <summary>
''' Loads an Intel HEX file into blocks of 32-bit words and works out how many of those words carry
''' data. LoadFile takes a path, or asks for one through GetFileName, then reads the whole text and
''' walks its records in order. A data record whose low 16-bit address follows on from the previous
''' record is appended to the current HexRecs entry; any other data record opens a new entry at the
''' full address formed with the latest extended linear address. Each word's bytes are also summed
''' into that entry's ChecksumWords, and after the walk TotalWords is computed from the blocks. The
''' return value and IsLoaded both tell whether an end-of-file record was reached.
''' </summary>
Public Class HexFile
    ''' <summary>
    ''' One block of consecutive data: Address is the full address of its first byte, WordCount is
    ''' the number of filled entries in Words, and ChecksumWords is the sum of every byte placed in
    ''' Words, padding included.
    ''' </summary>
    Public Structure structHexRecs
        Dim Address As Integer
        Dim WordCount As Integer
        Dim ChecksumWords As Integer
        Dim ChecksumWordsIn As Integer
        Dim Words() As Integer
        Dim WordsIn() As Integer
    End Structure
    Public HexRecs() As structHexRecs
    Private devcfg(4) As Integer
    Private mvarFileName As String, mvarIsLoaded As Boolean = False, mvarLoadAddress As Integer, mvarLoadSegment As Integer, mvarNumWords As Integer, mvarTotalWords As Integer
    Public Property FileName() As String
        Get
            Return mvarFileName
        End Get
        Set(ByVal Value As String)
            mvarFileName = Value
        End Set
    End Property
    Public Property IsLoaded() As Boolean
        Get
            Return mvarIsLoaded
        End Get
        Set(ByVal Value As Boolean)
            mvarIsLoaded = Value
        End Set
    End Property
    Public Property LoadAddress() As Integer
        Get
            Return mvarLoadAddress
        End Get
        Set(ByVal Value As Integer)
            mvarLoadAddress = Value
        End Set
    End Property
    Public Property LoadSegment() As Integer
        Get
            Return mvarLoadSegment
        End Get
        Set(ByVal Value As Integer)
            mvarLoadSegment = Value
        End Set
    End Property
    Public Property NumWords() As Integer
        Get
            Return mvarNumWords
        End Get
        Set(ByVal Value As Integer)
            mvarNumWords = Value
        End Set
    End Property
    Public Property TotalWords() As Integer
        Get
            Return mvarTotalWords
        End Get
        Set(ByVal Value As Integer)
            mvarTotalWords = Value
        End Set
    End Property
    Public Function LoadFile(ByVal InFile As String) As Boolean
        Dim HiExtAddr As Integer, RecLen As Short, FullAddr As Integer, LastAddr As Integer, LastLen As Short, RecType As Short
        Dim LoadStr As String, TheFileStr As String, FileLines() As String
        Dim RecStr As String, tmp() As String, tmp2() As Integer, i As Integer, j As Integer, Nr As Integer
        Dim k As Integer, l As Integer, doWrite As Boolean, LoadAddr As Integer
        If InFile = "" Then
            LoadStr = GetFileName("Hex Files(*.hex)|*.hex|")
            ' A cancelled dialog returns here before any field changes, so the previous load is
            ' kept.
            If LoadStr.Length < 1 Then Return False
        Else
            LoadStr = InFile
        End If
        mvarFileName = LoadStr
        ' Each file read starts afresh, so only its own blocks are kept.
        HexRecs = Nothing
        mvarIsLoaded = False
        TheFileStr = My.Computer.FileSystem.ReadAllText(mvarFileName)
        TheFileStr = Replace(TheFileStr, vbLf, "")
        ' Only line feeds are removed; each piece after splitting on the colon still ends with the
        ' checksum byte and any carriage return, which the fixed offsets below never reach. The
        ' shortest record, the end-of-file record, is ten digits when no carriage return follows.
        FileLines = TheFileStr.Split(":"c)
        TheFileStr = ""
        Nr = 0
        doWrite = True
        ReDim tmp(4), tmp2(4)
        For i = FileLines.GetLowerBound(0) To FileLines.GetUpperBound(0)
            ' Pieces of fewer than ten characters, such as the empty text before the first colon,
            ' are skipped.
            If FileLines(i).Length >= 10 Then
                RecLen = Val("&H" & FileLines(i).Substring(0, 2))
                RecType = Val("&H" & FileLines(i).Substring(6, 2))
                ' The mask keeps the low address within 0 to 65535.
                LoadAddr = Val("&H" & FileLines(i).Substring(2, 4)) And 65535
                ' Takes exactly RecLen bytes of data, two hex digits each, from just after the
                ' type field, so the checksum byte is left out.
                LoadStr = FileLines(i).Substring(8, RecLen * 2)
                Select Case RecType
                    Case 0
                        ' A part word at the end of a record is filled with erased bytes, &HFF.
                        LoadStr = LoadStr.PadRight(((RecLen + 3) \ 4) * 8, "F"c)
                        ' With an extended address of &H10000 and a low address of &H0200, the
                        ' full address is &H10200.
                        FullAddr = HiExtAddr Or LoadAddr
                        ' Only the low 16 bits are compared. The first data record always opens a
                        ' block. After an extended address record, LastLen of -1 makes the next
                        ' data record normally open a new block even if its low address matches.
                        If HexRecs Is Nothing OrElse LoadAddr <> (LastAddr + LastLen) Then
                            If HexRecs Is Nothing Then
                                Nr = 0
                                ReDim HexRecs(Nr)
                            Else
                                Nr += 1
                                ReDim Preserve HexRecs(Nr)
                            End If
                            ' A new block starts empty at the full address, and its Words is still
                            ' Nothing, so the sizing below creates it fresh.
                            With HexRecs(Nr)
                                .WordCount = 0
                                .Address = FullAddr
                                .ChecksumWords = 0
                            End With
                        End If
                        With HexRecs(Nr)
                            If .Words Is Nothing Then
                                ' RecLen 16 gives 4 words, read at hex offsets 0, 8, 16 and 24; RecLen
                                ' 6 gives 2, the second ending in two erased bytes.
                                ReDim .Words((RecLen + 3) \ 4 - 1)
                            Else
                                ' Grows Words by this record's word count and keeps what earlier
                                ' records put in.
                                ReDim Preserve .Words(.WordCount - 1 + (RecLen + 3) \ 4)
                            End If
                        End With
                        ' These fix the address the next record must have to extend this block:
                        ' &H0010 with 16 bytes expects &H0020.
                        LastAddr = LoadAddr
                        LastLen = RecLen

                        ' Each step of 8 hex digits takes four bytes as one word; the padded tail
                        ' supplies the last part word.
                        For j = 0 To (RecLen * 2) - 1 Step 8   ' Get the next word
                            RecStr = LoadStr.Substring(j, 8)
                            tmp(3) = RecStr.Substring(6, 2) : tmp2(3) = Val("&H" & tmp(3))
                            tmp(2) = RecStr.Substring(4, 2) : tmp2(2) = Val("&H" & tmp(2))
                            tmp(1) = RecStr.Substring(2, 2) : tmp2(1) = Val("&H" & tmp(1))
                            tmp(0) = RecStr.Substring(0, 2) : tmp2(0) = Val("&H" & tmp(0))
                            ' Bytes are taken little-endian, so the digits "11223344" give
                            ' &H44332211, and four &HFF bytes give -1.
                            tmp2(4) = tmp2(3) << 24 Or tmp2(2) << 16 Or tmp2(1) << 8 Or tmp2(0)
                            With HexRecs(Nr)
                                .Words(.WordCount) = tmp2(4)
                                ' Padding bytes count here as 255 each.
                                .ChecksumWords += (.Words(.WordCount) And 255)
                                .ChecksumWords += ((.Words(.WordCount) >> 8) And 255)
                                .ChecksumWords += ((.Words(.WordCount) >> 16) And 255)
                                .ChecksumWords += ((.Words(.WordCount) >> 24) And 255)
                            End With

                            HexRecs(Nr).WordCount += 1
                        Next
                    Case 1
                        ' Only an end-of-file record sets the loaded flag. Any records after it
                        ' are ignored, and a file without one returns False.
                        mvarIsLoaded = True
                        Exit For
                    ' Types 2, 3 and 5 only show their number; parsing goes on, and they do not
                    ' change the extended address.
                    Case 2
                        MsgBox("2")
                    Case 3
                        MsgBox("3")
                    Case 4
                        ' The two data bytes become the upper 16 bits: data "0001" gives &H10000,
                        ' which later data records combine with their low address.
                        HiExtAddr = Val("&H" & LoadStr) << 16
                        LastLen = -1
                    Case 5
                        MsgBox("5")
                    Case Else
                        ' An unknown type stops the load at once and returns False, leaving any
                        ' blocks read so far in HexRecs and IsLoaded False.
                        MsgBox("Encountered unknown record type of " & RecType.ToString & vbCrLf & mvarFileName & " may be corrupted")
                        Return False
                End Select
            End If
        Next


        ' TotalWords counts words in rows of 32: a full row counts only if at least one of its
        ' words is not -1, and a short tail always counts. A block of 70 words whose first row is
        ' fully erased gives 32 plus 6, which is 38.
        mvarTotalWords = 0
        If HexRecs IsNot Nothing Then
            For i = HexRecs.GetLowerBound(0) To HexRecs.GetUpperBound(0)
                ' Get number of words
                k = HexRecs(i).WordCount Mod 32
                j = HexRecs(i).WordCount \ 32            ' Get number of full rows
                If j > 0 Then
                    For l = 0 To (j * 32) - 1 Step 32
                        ' Reset for each row; any word other than -1 marks the row as holding
                        ' data.
                        doWrite = True
                        For m As Integer = 0 To 31
                            If HexRecs(i).Words(l + m) <> -1 Then doWrite = False
                        Next

                        If doWrite = False Then
                            mvarTotalWords += 32
                        End If
                    Next
                End If
                If (k > 0) Then mvarTotalWords += k
            Next
        End If
        ' HexRecs may hold blocks even when this is False.
        Return mvarIsLoaded
    End Function

    ''' <summary>
    ''' Shows an open dialog whose filter is FileSpec followed by an all-files entry, so FileSpec
    ''' must end in a bar; returns the chosen path, or an empty string if the dialog is not
    ''' confirmed.
    ''' </summary>
    Private Function GetFileName(ByVal FileSpec As String) As String
        Dim CommDiag As OpenFileDialog
        Dim FN As String
        CommDiag = New OpenFileDialog()
        With CommDiag
            .Title = "Open File Dialog"
            If .InitialDirectory = "" Then .InitialDirectory = "C:\"
            .Filter = FileSpec & "All files(*.*)|*.*"
            .FilterIndex = 0
            .RestoreDirectory = True
            FN = ""
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                FN = .FileName
            End If
        End With
        GetFileName = FN
    End Function
End Class
