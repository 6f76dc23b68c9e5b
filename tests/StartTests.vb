<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The assembly attribute above runs every test one at a time: FormTest swaps Console.Out and
''' clears shared settings, and SerialPort keeps the open port in a shared field.
''' </summary>
Public Class StartTests
    Inherits FormTest

    <Fact>
    Public Sub StartShowsVersionMessageTabAndLists()
        Dim oForm As frmMain = ShowForm()
        Assert.Matches("^1-Wire Reader Configure V\d+\.\d+R\d+$", oForm.Text)
        ' At start only the message tab is shown.
        Assert.Equal(New TabPage() {oForm.TabPageMessage}, oForm.TabControl1.TabPages.Cast(Of TabPage)())
        Assert.Equal(New String() {"Auto", "COM1"}, oForm.cboPort.Items.Cast(Of Object).Select(Function(o) o.ToString()))
        Assert.Equal(New String() {"Auto", "19200", "14400", "9600", "4800", "2400"}, oForm.cboSettings.Items.Cast(Of Object).Select(Function(o) o.ToString()))
        Assert.Equal(New String() {"19200", "14400", "9600", "4800", "2400"}, oForm.cboBaudrate.Items.Cast(Of Object).Select(Function(o) o.ToString()))
        Assert.Equal("19200", oForm.cboBaudrate.Text)
    End Sub

    <Fact>
    Public Sub SavedChoicesAreChosenAtNextStart()
        ' Values are stored as item texts under the Settings section and matched against the lists
        ' at start.
        SaveSetting(SettingsTitle, "Settings", "CommPort", "Auto")
        SaveSetting(SettingsTitle, "Settings", "cboSettings", "9600")
        SaveSetting(SettingsTitle, "Settings", "cboBaudrate", "4800")
        Dim oForm As frmMain = ShowForm()
        Assert.Equal("Auto", oForm.cboPort.Text)
        Assert.Equal("9600", oForm.cboSettings.Text)
        Assert.Equal("4800", oForm.cboBaudrate.Text)
    End Sub

    <Fact>
    Public Sub ClosingSavesChoices()
        Dim oForm As frmMain = ShowForm()
        oForm.cboSettings.SelectedIndex = 3
        oForm.cboBaudrate.SelectedIndex = 4
        oForm.Close()
        ' No port was picked, yet COM1 is saved: with no saved settings the port combo starts on
        ' COM1.
        Assert.Equal("COM1", GetSetting(SettingsTitle, "Settings", "CommPort"))
        Assert.Equal("9600", GetSetting(SettingsTitle, "Settings", "cboSettings"))
        Assert.Equal("2400", GetSetting(SettingsTitle, "Settings", "cboBaudrate"))
    End Sub

    <Fact>
    Public Sub ExitDisposesForm()
        Dim oForm As frmMain = ShowForm()
        ' Exit is expected to dispose the form, not just hide it.
        oForm.cmdExit.PerformClick()
        Assert.True(oForm.IsDisposed)
    End Sub
End Class
