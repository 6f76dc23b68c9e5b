''' <summary>
''' Checks opening and closing COM1 through the form's buttons and combos, reading each step off
''' txtView2. With Auto speed the form queries the version at each speed in cboSettings' order. The
''' reader answers only at the speed named by READER_BAUDRATE, or 19200 when it is unset, so tests
''' set that variable before ShowForm to steer the scan.
''' </summary>
Public Class PortTests
    Inherits FormTest

    <Fact>
    Public Sub OpenAutoFindsReader()
        Dim oForm As frmMain = ShowForm()
        oForm.cboPort.SelectedIndex = 0
        oForm.cboSettings.SelectedIndex = 0
        oForm.btnOpen.PerformClick()
        ' Index 0 is Auto in both combos, and the reader's default 19200 answers on the first try.
        Assert.Equal("Open COM1..." & vbNewLine & "   Using 19200... Device Version: STANDIN 1.0" & vbNewLine & "Port Open OK" & vbNewLine, oForm.txtView2.Text)
        Assert.False(oForm.btnOpen.Visible)
        Assert.False(oForm.cboPort.Enabled)
        Assert.False(oForm.cboSettings.Enabled)
    End Sub

    <Fact>
    Public Sub OpenAutoTriesEachSpeed()
        ' The reader ignores writes at any other speed, so 19200 and 14400 give Not Found.
        Environment.SetEnvironmentVariable("READER_BAUDRATE", "9600")
        Dim oForm As frmMain = ShowForm()
        oForm.cboSettings.SelectedIndex = 0
        oForm.btnOpen.PerformClick()
        Assert.Contains("   Using 19200... Not Found" & vbNewLine & "   Using 14400... Not Found" & vbNewLine & "   Using 9600... Device Version: STANDIN 1.0" & vbNewLine & "Port Open OK", oForm.txtView2.Text)
    End Sub

    <Fact>
    Public Sub CancelStopsScanAndClosingIsRefusedMeanwhile()
        ' 1200 is in no list, so no speed answers and the scan runs until cancelled.
        Environment.SetEnvironmentVariable("READER_BAUDRATE", "1200")
        Dim oForm As frmMain = ShowForm()
        Dim bIsClosingRefused As Boolean
        Dim oTimer As New Timer() With {.Interval = 500}
        ' Tick runs on the UI thread while the scan is still inside PerformClick, so the scan must
        ' pump messages; Close is expected to leave the form shown.
        AddHandler oTimer.Tick, Sub()
                                    oTimer.Stop()
                                    oForm.Close()
                                    bIsClosingRefused = oForm.Visible AndAlso Not oForm.IsDisposed
                                    oForm.btnCancel.PerformClick()
                                End Sub
        oTimer.Start()
        oForm.btnOpen.PerformClick()
        Assert.True(bIsClosingRefused)
        Assert.EndsWith("Not Found" & vbNewLine & "Port Open NG (User Cancel)" & vbNewLine, oForm.txtView2.Text)
        ' Cancel comes during the 19200 try, before 14400 is reached.
        Assert.DoesNotContain("14400", oForm.txtView2.Text)
        Assert.True(oForm.btnOpen.Visible)
    End Sub

    <Fact>
    Public Sub CloseClosesPort()
        Dim oForm As frmMain = OpenForm()
        oForm.btnClose.PerformClick()
        Assert.EndsWith("Port is close!" & vbNewLine, oForm.txtView2.Text)
        Assert.False(oForm.SerialPort1.IsOpen)
        Assert.True(oForm.btnOpen.Visible)
        Assert.True(oForm.cboPort.Enabled)
        Assert.True(oForm.cboSettings.Enabled)
    End Sub

    <Fact>
    Public Sub ChoosingAnotherPortClosesPort()
        Dim oForm As frmMain = OpenForm()
        ' Moving to Auto while the port is open closes it.
        oForm.cboPort.SelectedIndex = 0
        Assert.EndsWith("Port is close!" & vbNewLine, oForm.txtView2.Text)
        Assert.False(oForm.SerialPort1.IsOpen)
    End Sub
End Class
