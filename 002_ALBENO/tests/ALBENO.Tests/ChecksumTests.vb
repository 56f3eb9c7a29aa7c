Imports Xunit

Public Class ChecksumTests

    ''' <summary>
    ''' A light-location row is kept only when its K matches the CRC16 chain over its hashed fields,
    ''' so both halves must keep their values: CRC16 is the reflected CRC-16 of polynomial &amp;HA001
    ''' (from &amp;HFFFF over "123456789" it gives the CRC-16/MODBUS check value &amp;H4B37), and the
    ''' first dusk row of LightLocFile carries K 3580.
    ''' </summary>
    <Fact>
    Public Sub RowChecksumIsCrc16OverTheHashedFields()
        Dim crc As Integer = &HFFFF
        For Each c As Char In "123456789"
            crc = ALBENO.modPublic.CRC16(crc, CShort(AscW(c)))
        Next
        Assert.Equal(&H4B37, crc)
        Assert.Equal(3580, LightLocFile.K(New Date(2020, 6, 10, 4, 52, 0), 10, {140, 135, 128, 118, 103, 83, 61, 40, 27}))
    End Sub

    ''' <summary>The fields of a row are cut at its commas; a line with no comma is one whole field.</summary>
    <Fact>
    Public Sub ALineWithNoCommaIsOneField()
        Assert.Equal("Index", ALBENO.modPublic.GetSubString("Index", 1S))
    End Sub
End Class
