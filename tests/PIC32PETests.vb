''' <summary>
''' Sets DeviceID with revision bits in 31..28, which are masked off, then an ID missing from the
''' table, which leaves the PE unloaded. Run first makes UI copy PIC32PE.hex beside the host.
''' </summary>
Public Class PIC32PETests
    <Fact>
    Public Sub DeviceID_IgnoresRevisionBits_AndLoadsPE_UnknownIDLeavesItUnloaded()
        UI.Run(Sub()
                   Dim PE As New PIC32PE
                   PE.DeviceID = &HA6610053
                   Assert.Equal("PIC32MX170F256B", PE.DeviceName)
                   Assert.True(PE.IsLoaded)
                   Assert.Equal(8, PE.PE_SIZE)
                   Assert.Equal(&H3C1DA000, PE.GetOpcode(0))
                   PE.DeviceID = &H6620053
                   Assert.Equal("Unknown device ID", PE.DeviceName)
                   Assert.False(PE.IsLoaded)
               End Sub)
    End Sub
End Class
