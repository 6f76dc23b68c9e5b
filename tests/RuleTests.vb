''' <summary>
''' Checks two frmMain helpers on a form that is never shown.
''' </summary>
Public Class RuleTests
    <Fact>
    Public Sub ChecksumSumsCharacterCodes()
        Using oForm As New frmMain()
            ' The codes of C, D, 3, comma, F and F sum to 370, and 370 mod 256 is 114, &H72.
            Assert.Equal(CByte(&H72), oForm.CalcChkSum("CD3,FF"))
        End Using
    End Sub

    <Fact>
    Public Sub HexToBytesPadsStopsAndGivesNothing()
        Using oForm As New frmMain()
            Assert.Equal(New Byte() {&HA, &H1B}, oForm.HexToBytes("A1B"))
            Assert.Equal(New Byte() {&HA, &H1B}, oForm.HexToBytes("0a1bZZ2C"))
            Assert.Null(oForm.HexToBytes("ZZ"))
            Assert.Null(oForm.HexToBytes(Nothing))
        End Using
    End Sub
End Class
