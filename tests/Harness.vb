''' <summary>
''' Starts frmMain as the program does, with no saved settings, and pumps its messages while a
''' test waits. Each test gets its own reader, since the reader stands behind the form's port, and
''' what the reader prints on its console is kept in ReaderConsole.
''' </summary>
Public MustInherit Class FormTest
    Implements IDisposable

    Private ReadOnly m_oForms As New List(Of frmMain)
    Private ReadOnly m_oConsole As New IO.StringWriter()
    Private ReadOnly m_oOldConsole As IO.TextWriter = Console.Out

    Protected Sub New()
        ClearSettings()
        Console.SetOut(m_oConsole)
    End Sub

    Protected Shared ReadOnly Property SettingsTitle As String
        Get
            Return Global.OneWireReaderConfigure.My.MyProject.Application.Info.Title
        End Get
    End Property

    Protected ReadOnly Property ReaderConsole As String
        Get
            Return m_oConsole.ToString()
        End Get
    End Property

    Friend Function ShowForm() As frmMain
        Dim oForm As New frmMain()
        m_oForms.Add(oForm)
        oForm.Show()
        Application.DoEvents()
        Return oForm
    End Function

    ''' <summary>
    ''' Opens COM1 at 19200 as a user who picks both: the port opens without a version query.
    ''' </summary>
    Friend Function OpenForm() As frmMain
        Dim oForm As frmMain = ShowForm()
        oForm.cboPort.SelectedItem = "COM1"
        oForm.cboSettings.SelectedIndex = 1
        oForm.btnOpen.PerformClick()
        Assert.Contains("Port Open OK", oForm.txtView2.Text)
        Return oForm
    End Function

    Protected Shared Function WaitFor(ByVal fCondition As Func(Of Boolean)) As Boolean
        Dim oWatch As Stopwatch = Stopwatch.StartNew()
        Do Until fCondition()
            If oWatch.ElapsedMilliseconds > 5000 Then
                Return False
            End If
            Pump(5)
        Loop
        Return True
    End Function

    Protected Shared Sub Pump(ByVal iMilliseconds As Integer)
        Dim oWatch As Stopwatch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(1)
        Loop While oWatch.ElapsedMilliseconds < iMilliseconds
    End Sub

    Friend Shared Sub WaitForLine(ByVal oForm As frmMain, ByVal szLine As String)
        Assert.True(WaitFor(Function() oForm.txtView2.Text.Contains(szLine & vbNewLine)), "no line '" & szLine & "' in:" & vbNewLine & oForm.txtView2.Text)
    End Sub

    Private Shared Sub ClearSettings()
        Try
            DeleteSetting(SettingsTitle)
        Catch ex As ArgumentException
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each oForm As frmMain In m_oForms
            If Not oForm.IsDisposed Then
                oForm.Dispose()
            End If
        Next
        Environment.SetEnvironmentVariable("READER_BAUDRATE", Nothing)
        Console.SetOut(m_oOldConsole)
        ClearSettings()
    End Sub
End Class
