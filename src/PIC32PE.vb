''' <summary>
''' The target device and the Programming Executive (PE) to be loaded into its RAM. Setting
''' DeviceID selects the device; once a known device is set, the PE is read from the Intel HEX
''' file PIC32PE.hex in the program's folder.
''' </summary>
Public Class PIC32PE
    ' The 28-pin PIC32MX1xx/2xx parts, which are programmed in rows of 32 words. The IDs are
    ' given without the silicon revision held in bits 31..28.
    Private Shared ReadOnly Devices As New Dictionary(Of Integer, String) From {
        {&H4A07053, "PIC32MX110F016B"}, {&H4A06053, "PIC32MX120F032B"},
        {&H4D07053, "PIC32MX130F064B"}, {&H4D06053, "PIC32MX150F128B"},
        {&H6610053, "PIC32MX170F256B"}, {&H4A01053, "PIC32MX210F016B"},
        {&H4A00053, "PIC32MX220F032B"}, {&H4D01053, "PIC32MX230F064B"},
        {&H4D00053, "PIC32MX250F128B"}, {&H6600053, "PIC32MX270F256B"}}

    Private mvarDeviceID As Integer, mvarDeviceName As String = "", mvarIsLoaded As Boolean = False
    Private mvarOpcodes() As Integer = {}

    Public Property DeviceID() As Integer
        Get
            Return mvarDeviceID
        End Get
        Set(ByVal Value As Integer)
            Dim PEFile As String = Application.StartupPath & "\PIC32PE.hex"
            Dim Opcodes As New List(Of Integer)
            mvarDeviceID = Value
            mvarIsLoaded = False
            If Not Devices.TryGetValue(Value And &HFFFFFFF, mvarDeviceName) Then
                mvarDeviceName = "Unknown device ID"
            ElseIf My.Computer.FileSystem.FileExists(PEFile) Then
                Dim PE As New HexFile
                mvarIsLoaded = PE.LoadFile(PEFile)
                If mvarIsLoaded Then
                    For Each Rec As HexFile.structHexRecs In PE.HexRecs
                        Opcodes.AddRange(Rec.Words)
                    Next
                End If
            End If
            mvarOpcodes = Opcodes.ToArray
        End Set
    End Property
    Public ReadOnly Property DeviceName() As String
        Get
            Return mvarDeviceName
        End Get
    End Property
    Public ReadOnly Property IsLoaded() As Boolean
        Get
            Return mvarIsLoaded
        End Get
    End Property
    ''' <summary>
    ''' The RAM address that the RAM loader jumps to once the PE is in place.
    ''' </summary>
    Public ReadOnly Property PE_ADDRESS() As Integer
        Get
            Return &HA0000900
        End Get
    End Property
    Public ReadOnly Property PE_SIZE() As Integer
        Get
            Return mvarOpcodes.Length
        End Get
    End Property
    ''' <summary>
    ''' Words in one flash row.
    ''' </summary>
    Public ReadOnly Property RowSize() As Integer
        Get
            Return 32
        End Get
    End Property
    Public Function GetOpcode(ByVal Index As Integer) As Integer
        Return mvarOpcodes(Index)
    End Function
End Class
