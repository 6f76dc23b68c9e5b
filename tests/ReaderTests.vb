''' <summary>
''' Checks the commands frmMain sends to the reader and their effect. The reader answers ASCII
''' commands (STX text CR) and binary SOH frames. It prints each register it sets, each mode and
''' each key to the console, which FormTest keeps in ReaderConsole, so tests read that text to see
''' what arrived. A tag fed through ReaderInput then shows how the registers change the reader's
''' output.
''' </summary>
Public Class ReaderTests
    Inherits FormTest

    <Fact>
    Public Sub VersionShowsReaderVersion()
        Dim oForm As frmMain = OpenForm()
        oForm.btnGetVersion.PerformClick()
        Assert.EndsWith("Get Version OK: STANDIN 1.0" & vbNewLine, oForm.txtView2.Text)
    End Sub

    <Fact>
    Public Sub VersionAtWrongSpeedFails()
        Dim oForm As frmMain = ShowForm()
        oForm.cboPort.SelectedItem = "COM1"
        ' Index 3 is 9600 while the reader runs at 19200. Choosing a speed opens without a query,
        ' so the open succeeds and only the version command, which the reader ignores, fails.
        oForm.cboSettings.SelectedIndex = 3
        oForm.btnOpen.PerformClick()
        oForm.btnGetVersion.PerformClick()
        Assert.EndsWith("Port Open OK" & vbNewLine & "Get Version Fail" & vbNewLine, oForm.txtView2.Text)
    End Sub

    <Fact>
    Public Sub OutputInterfaceDecidesWhereTagsGo()
        Dim oForm As frmMain = OpenForm()
        oForm.btnOneWire.PerformClick()
        Assert.EndsWith("Set One Wire Mode OK" & vbNewLine, oForm.txtView2.Text)
        Assert.Contains("register D3 = FF", ReaderConsole)
        oForm.SerialPort1.ReaderInput("tag 0A1B2C3D")
        ' With 1-Wire output nothing reaches the port, so there is no line to wait for; the pause
        ' gives a DataReceived handler time to run, had it been raised.
        Pump(300)
        Assert.Contains("1-Wire: 0A1B2C3D", ReaderConsole)
        Assert.DoesNotContain("OnNewTag", oForm.txtView2.Text)

        oForm.btnRS232.PerformClick()
        Assert.EndsWith("Set RS232 Mode OK" & vbNewLine, oForm.txtView2.Text)
        Assert.Contains("register D3 = 00", ReaderConsole)
        oForm.SerialPort1.ReaderInput("tag 0A1B2C3D")
        WaitForLine(oForm, "OnNewTag(RS232): 0A1B2C3D")
    End Sub

    <Fact>
    Public Sub OutputOrderReversesTagBytes()
        Dim oForm As frmMain = OpenForm()
        ' Register 88 at 00 makes the reader reverse the tag bytes: 0A1B2C3D arrives as 3D2C1B0A.
        oForm.btnLSBFirst.PerformClick()
        Assert.EndsWith("Set Output Order to LSB First OK" & vbNewLine, oForm.txtView2.Text)
        Assert.Contains("register 88 = 00", ReaderConsole)
        oForm.SerialPort1.ReaderInput("tag 0A1B2C3D")
        WaitForLine(oForm, "OnNewTag(RS232): 3D2C1B0A")

        oForm.btnMSBFirst.PerformClick()
        Assert.EndsWith("Set Output Order to MSB First OK" & vbNewLine, oForm.txtView2.Text)
        Assert.Contains("register 88 = FF", ReaderConsole)
        oForm.SerialPort1.ReaderInput("tag 0A1B2C3D")
        WaitForLine(oForm, "OnNewTag(RS232): 0A1B2C3D")
    End Sub

    <Fact>
    Public Sub SetBaudrateWritesRegister()
        Dim oForm As frmMain = OpenForm()
        ' Index 3 is 4800.
        oForm.cboBaudrate.SelectedIndex = 3
        oForm.btnSetBaudrate.PerformClick()
        Assert.Contains("register D1 = 05", ReaderConsole)
        Assert.EndsWith("Set Baudrate OK! New baudrate will be used on the next time power on." & vbNewLine, oForm.txtView2.Text)
    End Sub

    <Fact>
    Public Sub BinaryCallsReachReader()
        Dim oForm As frmMain = OpenForm()
        Dim szVersion As String = Nothing
        Assert.True(oForm.GetVersion(szVersion))
        Assert.Equal("STANDIN 1.0", szVersion)
        ' The reply frame carries the reader's address, 1, which the form is expected to keep.
        Assert.Equal(CByte(1), oForm.CurrentMachineID)
        Assert.True(oForm.SetAutoMode(frmMain.AutoMode.Auto))
        Assert.Contains("mode = 01", ReaderConsole)
        Assert.True(oForm.SaveKey(frmMain.SaveKeySector.Sector01, frmMain.KeyType.KeyB, "A0A1A2A3A4A5"))
        ' The eight data bytes are two bytes ahead of the six key bytes.
        Assert.Contains("key = 6101A0A1A2A3A4A5", ReaderConsole)
        Dim szMonitor As String = oForm.txtMonitor.Text
        ' A three-byte key is refused before anything is written, so the monitor text stays the
        ' same.
        Assert.False(oForm.SaveKey(frmMain.SaveKeySector.Sector01, frmMain.KeyType.KeyB, "A0A1A2"))
        Assert.Equal(szMonitor, oForm.txtMonitor.Text)
    End Sub
End Class
