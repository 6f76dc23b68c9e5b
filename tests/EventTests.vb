''' <summary>
''' Checks how frmMain reports what the reader sends unasked. Each test opens COM1 through FormTest,
''' pushes bytes into the port with ReaderInput as if the reader had sent them, and waits for the
''' matching line in txtView2. ReaderInput queues the bytes and raises DataReceived on a pool
''' thread, so every check waits with WaitForLine instead of reading the text at once. Keyboard tags
''' bypass the port: TypeKeys feeds characters to txtView2 as window messages. The last two tests
''' cover the monitor pane and clearing the view.
''' </summary>
Public Class EventTests
    Inherits FormTest

    <Fact>
    Public Sub TextEventsShow()
        Dim oForm As frmMain = OpenForm()
        ' Framed as STX … CR, the reader's RS232 tag output; the expected tag is the text between
        ' the two.
        oForm.SerialPort1.ReaderInput("02 30 41 31 42 32 43 33 44 0D")
        WaitForLine(oForm, "OnNewTag(RS232): 0A1B2C3D")
        oForm.SerialPort1.ReaderInput("02 48 45 4C 4C 4F 0D")
        WaitForLine(oForm, "GNetEvent: HELLO")
        ' A lone ESC byte with no frame around it.
        oForm.SerialPort1.ReaderInput("1B")
        WaitForLine(oForm, "GNetEvent: Card Remove")
        ' Text without STX and ended by CR LF shows as a plain event.
        oForm.SerialPort1.ReaderInput("74 65 78 74 0D 0A")
        WaitForLine(oForm, "Event: text")
    End Sub

    <Fact>
    Public Sub GNetPlusEventsShow()
        Dim oForm As frmMain = OpenForm()
        ' A bad CRC is dropped, and the good frame after it still shows.
        oForm.SerialPort1.ReaderInput("01 01 11 0C 49 05 FE 01 02 03 04 11 22 33 44 00 02 63")
        oForm.SerialPort1.ReaderInput("01 01 11 0C 49 05 FE 01 02 03 04 11 22 33 44 00 02 62")
        WaitForLine(oForm, "New Tag: 11223344,66.051,-2")
        oForm.SerialPort1.ReaderInput("01 01 11 0C 52 05 FE 01 02 03 04 11 22 33 44 00 26 46")
        WaitForLine(oForm, "Remove Tag: 11223344,66.051,-2")
        oForm.SerialPort1.ReaderInput("01 01 11 03 53 07 00 AC 0F")
        WaitForLine(oForm, "OnSersorEvent 7")
        ' Exactly one New Tag line shows that the rejected frame added nothing.
        Assert.Single(oForm.txtView2.Lines.Where(Function(szLine) szLine.StartsWith("New Tag")))
    End Sub

    <Fact>
    Public Sub ADEventsShow()
        Dim oForm As frmMain = OpenForm()
        ' The last four bytes appear reversed in the expected UID: 04 03 02 01 shows as 01020304.
        oForm.SerialPort1.ReaderInput("AD 05 30 04 03 02 01")
        WaitForLine(oForm, "ADEvent: UID(Big Endian): 01020304")
        oForm.SerialPort1.ReaderInput("AD 11 01 41 42 43 44 45 46 47 48 49 4A 4B 4C 4D 4E 4F 00")
        ' A header line comes before the block, and the ASCII column shows the 00 byte as a dot.
        WaitForLine(oForm, "         Block No: ========Block Binary Data=======: ===ASCII Data===" & vbNewLine & "ADEvent: Block 01: 4142434445464748494A4B4C4D4E4F00: ABCDEFGHIJKLMNO.")
        oForm.SerialPort1.ReaderInput("AD FF")
        WaitForLine(oForm, "ADEvent: End Of Package")
    End Sub

    <Fact>
    Public Sub KeyboardTagShows()
        Dim oForm As frmMain = ShowForm()
        ' The CR ends the first tag at once.
        TypeKeys(oForm.txtView2, "0A1B" & vbCr)
        WaitForLine(oForm, "OnNewTag(Keybaord): 0A1B")
        ' Without a CR, "c3" is held back and not echoed; its tag line comes later, within
        ' WaitForLine's 5 seconds.
        TypeKeys(oForm.txtView2, "c3")
        Assert.DoesNotContain("c3", oForm.txtView2.Text)
        WaitForLine(oForm, "OnNewTag(Keybaord): c3")
        TypeKeys(oForm.txtView2, "x")
        ' After that, typed text reaches the view again, on the line after the tag.
        Assert.EndsWith("c3" & vbNewLine & "x", oForm.txtView2.Text)
    End Sub

    ''' <summary>
    ''' Hands each character to the control as the system does when a key is typed into it.
    ''' </summary>
    Private Shared Sub TypeKeys(ByVal oControl As Control, ByVal szKeys As String)
        Const WM_CHAR As Integer = &H102
        ' WndProc is protected, so reflection reaches it; a WM_CHAR message runs the control's own
        ' key handling as if the key were typed.
        Dim oWndProc As Reflection.MethodInfo = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each chKey As Char In szKeys
            oWndProc.Invoke(oControl, New Object() {Message.Create(oControl.Handle, WM_CHAR, New IntPtr(AscW(chKey)), IntPtr.Zero)})
        Next
    End Sub

    <Fact>
    Public Sub MonitorShowsCommandAndAnswer()
        Dim oForm As frmMain = OpenForm()
        oForm.btnGetVersion.PerformClick()
        ' PC lines are bytes written and DEV lines bytes received: hex, then a printable column
        ' where control bytes show as dots.
        Assert.Contains("PC    02 56 0D", oForm.txtMonitor.Text)
        Assert.Contains("DEV   02 41 2C 53 54 41 4E 44 49 4E 20 31 2E 30 0D    .A,STANDIN 1.0.", oForm.txtMonitor.Text)
    End Sub

    <Fact>
    Public Sub DoubleClickEmptiesMessageView()
        Dim oForm As frmMain = OpenForm()
        ' OnDoubleClick is protected, hence the reflection.
        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oForm.txtView2, New Object() {New MouseEventArgs(MouseButtons.Left, 2, 10, 10, 0)})
        Assert.Equal("", oForm.txtView2.Text)
    End Sub
End Class
