' Drives a serial-port reader from a Windows form: it opens a port, optionally scanning ports and
' baud rates, sends binary GNetPlus commands and STX/CR text commands, and logs everything it
' receives. Bytes from SerialPort1's DataReceived event are queued with BeginInvoke to the UI
' thread, where OnDataReceived rebuilds SOH, HEAD_AD, STX and CR LF framed messages in
' m_bRxBuffer. Replies reach the waiting Query or SendGNetCmd through shared fields
' (m_bPackageBuffer with m_bIsGetPackage, m_szGNetResult with m_bIsSendGNetCmd). Unsolicited
' frames go to the On...Event handlers, which print to the text boxes. The waiting methods poll
' with Application.DoEvents, so OnDataReceived can run on the same thread while they wait, and
' m_iBusy counts that work to block closing the form.
Imports System.IO.Ports
Imports Microsoft.VisualBasic.Compatibility
Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Delegate"
    ''' <summary>
    ''' Each delegate matches one handler below, so work found on the receive path can be queued
    ''' onto the form's UI thread with BeginInvoke.
    ''' </summary>
    Private Delegate Sub OnADEventDelegate(ByVal iAddress As Integer, ByVal bBuffer() As Byte)
    Private Delegate Sub OnDataReceivedDelegate(ByVal oSender As SerialPort, ByVal e As SerialDataReceivedEventArgs)
    Private Delegate Sub OnGNetEventDelegate(ByVal szEvent As String)
    Private Delegate Sub OnGNetPlusEventDelegate(ByVal iAddress As Integer, ByVal iEvent As GNetPlusEventConstants, ByVal bBuffer() As Byte)
#End Region

#Region "Member"
    ''' <summary>
    ''' Window title with the application version appended, built once in frmMain_Load.
    ''' </summary>
    Private m_szCaption As String
    ''' <summary>
    ''' The delegates are created once as fields and reused by every BeginInvoke call.
    ''' </summary>
    Private m_oOnDataReceivedDelegate As New OnDataReceivedDelegate(AddressOf OnDataReceived)
    Private m_oOnGNetPlusEventDelegate As New OnGNetPlusEventDelegate(AddressOf OnGNetPlusEvent)
    Private m_oOnADEventDelegate As New OnADEventDelegate(AddressOf OnADEvent)
    Private m_oOnGNetEventDelegate As New OnGNetEventDelegate(AddressOf OnGNetEvent)
    ''' <summary>
    ''' Form reference used as the target of every BeginInvoke, so the queued handlers run on the
    ''' thread that owns the controls.
    ''' </summary>
    Private m_oMe As Form = Me
    ''' <summary>
    ''' Tick of the last serial read. Query sets it just before waiting, and OnDataReceived
    ''' refreshes it on each chunk read. Query's timeout is therefore counted from the most recent
    ''' incoming bytes, not from the send.
    ''' </summary>
    Private m_iRxTickCount As Integer
    ''' <summary>
    ''' Copy of the last complete GNetPlus frame that was not an event, kept for Query to read.
    ''' m_iPackageBufferCount holds its length.
    ''' </summary>
    Private m_bPackageBuffer() As Byte
    Private m_iPackageBufferCount As Integer
    ''' <summary>
    ''' Frame being assembled. Byte 0 holds the frame's start byte (SOH, HEAD_AD or STX), or 0 when
    ''' no frame is in progress, and m_iRxBufferCount counts the bytes stored so far.
    ''' </summary>
    Private m_bRxBuffer() As Byte
    Private m_iRxBufferCount As Integer
    ''' <summary>
    ''' Set by OnDataReceived when a reply frame has been copied to m_bPackageBuffer. Query clears
    ''' it before waiting and exits its wait loop when it turns True.
    ''' </summary>
    Private m_bIsGetPackage As Boolean
    ''' <summary>
    ''' True while a Query is sending and waiting. A second Query started during the DoEvents wait
    ''' returns False at once.
    ''' </summary>
    Private m_bIsSendCmd As Boolean
    ''' <summary>
    ''' True while OnDataReceived is running. A nested call made during that time returns without
    ''' reading the port.
    ''' </summary>
    Private m_bIsOnDataReceived As Boolean
    ''' <summary>
    ''' Byte 0 of m_bRxBuffer holds NUL when no frame is in progress.
    ''' </summary>
    Private Const NUL As Integer = &H0
    Private Const EVN As Integer = &H12 'Even data transfer
    ''' <summary>
    ''' Function code that marks an incoming GNetPlus frame as an unsolicited event. Such frames go
    ''' to OnGNetPlusEvent instead of being kept as a Query reply.
    ''' </summary>
    Private Const UHF_EVN As Integer = &H11 'Even data transfer
    Private Const STX As Integer = &H2 'ASCII Frame Start 
    Private Const LF As Integer = &HA 'ASCII Frame End Character
    Private Const CR As Integer = &HD 'ASCII Frame End Character
    Private Const ESC As Integer = &H1B 'ESC
    ''' <summary>
    ''' Tick of the last byte added to the CR LF line buffer, used to drop a partial line after a
    ''' pause.
    ''' </summary>
    Private m_iCrLfBufferTicks As Integer
    ''' <summary>
    ''' Bytes currently held in m_bCrLfPackageBuffer.
    ''' </summary>
    Private m_iCrLfPackageBufferLen As Integer
    ''' <summary>
    ''' Collects bytes that arrive outside any SOH, HEAD_AD or STX frame until a CR LF pair ends the
    ''' line.
    ''' </summary>
    Private m_bCrLfPackageBuffer() As Byte
    ''' <summary>
    ''' Preset and reflected polynomial for the right-shifting CRC-16 computed in GNetPlusCRC16,
    ''' both on send and on receive.
    ''' </summary>
    Private Const CRC_PRESET As Integer = &HFFFF
    Private Const CRC_POLYNOM As Integer = &HA001
    ''' <summary>
    ''' Start byte of a binary GNetPlus frame: SOH, address, function, length, data, then CRC high
    ''' and low.
    ''' </summary>
    Private Const SOH As Integer = &H1S 'Single Length Command
    Private Const ACK As Integer = &H6S
    Private Const NAK As Integer = &H15S
    ''' <summary>
    ''' Start byte of an AD frame, whose second byte gives the count of bytes that follow it.
    ''' </summary>
    Private Const HEAD_AD As Integer = &HADS
    ''' <summary>
    ''' Byte offsets inside a GNetPlus frame. The data starts at offset 4.
    ''' </summary>
    Private Const GNETPLUS_HEADER As Integer = 0
    Private Const GNETPLUS_ADDRESS As Integer = 1
    Private Const GNETPLUS_FUNCTION As Integer = 2
    Private Const GNETPLUS_LENGTH As Integer = 3
    Private Const GNETPLUS_DATA As Integer = 4
    ''' <summary>
    ''' These CRC offsets hold only for a frame with no data. In general the CRC follows the data at
    ''' GNETPLUS_DATA + length, so with 2 data bytes the frame is 8 bytes long and the CRC sits at
    ''' offsets 6 and 7.
    ''' </summary>
    Private Const GNETPLUS_CRC16_H As Integer = 4
    Private Const GNETPLUS_CRC16_L As Integer = 5
    ''' <summary>
    ''' Set by the Cancel button. It ends the wait loops in Query and SendGNetCmd and the port scan
    ''' in btnOpen_Click.
    ''' </summary>
    Private m_bIsCancel As Boolean
    ''' <summary>
    ''' Count of Query calls and port-open scans in progress. frmMain_FormClosing refuses to close
    ''' while it is not zero.
    ''' </summary>
    Private m_iBusy As Short
    ''' <summary>
    ''' Address Query puts in a frame when the caller gives no valid machine ID. Each ACK reply
    ''' replaces it with the reply's address.
    ''' </summary>
    Private m_bCurrentMachineID As Byte
    Private m_bMonitorMachineID As Byte
    ''' <summary>
    ''' Where a tag ID came from: STX text over the serial port, or hex digits typed on the
    ''' keyboard.
    ''' </summary>
    Private Enum NewTagSourceConstantas As Integer
        RS232
        Keybaord
    End Enum
    ''' <summary>
    ''' Items for cboSettings, with "Auto" first. btnOpen_Click scans every entry of
    ''' m_oBaudrateItems when the selected item's Baudrate is not positive, and otherwise tries only
    ''' the selected rate.
    ''' </summary>
    Private m_oSettingsItems() As BaudrateItem = New BaudrateItem() {New BaudrateAutoItem(True, "Auto"), New BaudrateItem(&HFFS, 19200), New BaudrateItem(&H7S, 14400), New BaudrateItem(&H6S, 9600), New BaudrateItem(&H5S, 4800), New BaudrateItem(&H4S, 2400)}
    ''' <summary>
    ''' Items for cboBaudrate, also the list scanned in auto mode. btnSetBaudrate_Click writes the
    ''' selected item's RegisterValue to the device.
    ''' </summary>
    Private m_oBaudrateItems() As BaudrateItem = New BaudrateItem() {New BaudrateItem(True, &HFFS, 19200), New BaudrateItem(&H7S, 14400), New BaudrateItem(&H6S, 9600), New BaudrateItem(&H5S, 4800), New BaudrateItem(&H4S, 2400)}
#End Region

#Region "Utility"

#Region "Dump"
    ''' <summary>
    ''' Bytes shown per dump line. The hex area is 3 characters per byte and is followed by a
    ''' 16-character ASCII column.
    ''' </summary>
    Private Const DUMP_LINE_MAX_BYTES As Integer = 16
    Private Const DUMP_8_BYTES_CAPTION As String = "=IO=  00 01 02 03 04 05 06 07  ASCII"
    Private Const DUMP_16_BYTES_CAPTION As String = "=IO=  00 01 02 03 04 05 06 07 08 09 0A 0B 0C 0D 0E 0F  ASCII"
    ''' <summary>
    ''' Formats bytes as hex-and-ASCII dump lines and appends them to txtMonitor as one message.
    ''' iMaxLength -1 dumps the whole buffer, and a larger value is clipped to the buffer length.
    ''' Each line is the 4-character header, two spaces, 16 hex pairs, then the ASCII column. Lines
    ''' after the first are indented by 6 spaces instead of the header.
    ''' </summary>
    Public Sub DumpBuffer(ByVal bBuffer() As Byte, Optional ByVal szShowHeader As String = vbNullString, Optional ByVal iMaxLength As Integer = -1)
        Dim iIndex As Integer
        Dim iNotEmptyBytes As Integer
        Dim iLastIndex As Integer
        Dim szBuf As String
        Dim szText As String
        Dim szDump As String
        Dim szEmptyLine As String
        Dim bIsFirstLine As Boolean
        Dim bAsciiBytes() As Byte
        ReDim bAsciiBytes(0 To DUMP_LINE_MAX_BYTES - 1)
        ' Any runtime error ends the dump silently, with nothing shown.
        On Error GoTo ErrorHandler

        ' The header is forced to exactly four characters: "PC" becomes "PC  " and a longer header
        ' is cut.
        If Len(szShowHeader) <> 4 Then
            szShowHeader = Microsoft.VisualBasic.Left(szShowHeader & "    ", 4)
        End If
        ' 64 spaces: 48 for the hex columns plus 16 for the ASCII column.
        szEmptyLine = Space(DUMP_LINE_MAX_BYTES * 4)
        szBuf = szEmptyLine
        szText = Space(DUMP_LINE_MAX_BYTES)
        ' With no buffer the loop does not run, and an empty message, that is just a line break,
        ' is still appended.
        If bBuffer Is Nothing Then
            iMaxLength = 0
        Else
            If iMaxLength = -1 Then
                iMaxLength = bBuffer.Length
            Else
                If iMaxLength > bBuffer.Length Then
                    iMaxLength = bBuffer.Length
                End If
            End If
        End If
        iLastIndex = iMaxLength - 1
        bIsFirstLine = True
        szDump = ""
        ' Each byte is written at column iNotEmptyBytes*3+1. &H100 is added before Hex so there is
        ' always a leading digit that Right then drops: 5 gives "105", which becomes "05".
        For iIndex = 0 To iLastIndex
            'binary data
            Mid(szBuf, ((iNotEmptyBytes) * 3) + 1, 2) = Microsoft.VisualBasic.Right(Hex(CShort(&H100S + bBuffer(iIndex))), 2)
            'char data
            If bBuffer(iIndex) < &H20S Or bBuffer(iIndex) > &H7FS Then
                ' Bytes below &H20 or above &H7F are shown as a dot in the ASCII column.
                bAsciiBytes(iNotEmptyBytes) = &H2E  '"."
            Else
                bAsciiBytes(iNotEmptyBytes) = bBuffer(iIndex)
            End If
            iNotEmptyBytes = iNotEmptyBytes + 1

            ' A line is flushed when 16 bytes are collected or the last byte is reached, so 20
            ' bytes give one line of 16 and one of 4.
            If iNotEmptyBytes > DUMP_LINE_MAX_BYTES - 1 Or iIndex = iLastIndex Then
                If iNotEmptyBytes < DUMP_LINE_MAX_BYTES Then
                    Mid(szText, 1, DUMP_LINE_MAX_BYTES) = szEmptyLine
                End If
                ' The ASCII column is decoded with the system default code page from only the
                ' bytes collected for this line.
                Mid(szText, 1, DUMP_LINE_MAX_BYTES) = System.Text.Encoding.Default.GetString(bAsciiBytes, 0, iNotEmptyBytes)
                Mid(szBuf, (DUMP_LINE_MAX_BYTES * 3) + 1, DUMP_LINE_MAX_BYTES) = szText
                ' Only the first line carries the header. Later lines use 6 spaces, the width of
                ' the header plus its two-space gap.
                If bIsFirstLine Then
                    If Len(szDump) > 0 Then
                        szDump = szDump & vbNewLine & szShowHeader & "  " & szBuf
                    Else
                        szDump = szShowHeader & "  " & szBuf
                    End If
                    bIsFirstLine = False
                Else
                    If Len(szDump) > 0 Then
                        szDump = szDump & vbNewLine & Space(6) & szBuf
                    Else
                        szDump = Space(6) & szBuf
                    End If
                End If
                ' The line buffer is blanked and the byte counter reset, so the next line starts
                ' at column 1.
                Mid(szBuf, 1, DUMP_LINE_MAX_BYTES * 4) = szEmptyLine
                iNotEmptyBytes = 0
            End If
        Next
        ' The whole dump is appended in one call, so its lines stay together in the monitor.
        ShowMonitorMsg(szDump)
ExitProc:
        Exit Sub
ErrorHandler:
        Resume ExitProc
    End Sub
#End Region

#Region "CRC"
    ''' <summary>
    ''' Bitwise CRC-16. Each byte is XORed into the low bits, then the value is shifted right 8
    ''' times, with CRC_POLYNOM XORed in whenever the bit shifted out was 1. Callers pass offset 1
    ''' and size frame length - 3, covering address through last data byte but not SOH or the two
    ''' CRC bytes. The result fits 16 bits and is sent high byte first.
    ''' </summary>
    Public Function GNetPlusCRC16(ByVal pbBuffer() As Byte, ByVal iOffset As Integer, ByVal iSize As Integer, Optional ByVal iCRCPreset As Integer = CRC_PRESET) As Integer
        Dim iIndex As Integer
        Dim iBit As Integer
        Dim iCRC As Integer
        Dim iStart As Integer
        Dim iStop As Integer
        iCRC = iCRCPreset
        iStart = iOffset
        ' With iSize 0 the stop index is below the start, the loop is skipped and the preset is
        ' returned unchanged.
        iStop = iOffset + iSize - 1
        For iIndex = iStart To iStop
            iCRC = iCRC Xor pbBuffer(iIndex)
            For iBit = 0 To 7
                If (iCRC And &H1) = 0 Then
                    ' iCRC is never negative here, so Int(iCRC / 2) is an exact right shift by one
                    ' bit.
                    iCRC = CInt(Int(iCRC / 2))
                Else
                    iCRC = CInt(Int(iCRC / 2) Xor CRC_POLYNOM)
                End If
            Next iBit
        Next
        GNetPlusCRC16 = iCRC
    End Function
#End Region

#Region "Byte"
    ''' <summary>
    ''' Returns 0 for Nothing, so callers can take a length without a separate null check.
    ''' </summary>
    Public Function BytesSize(ByVal bBuffer() As Byte) As Integer
        Dim iResult As Integer = 0
        If Not bBuffer Is Nothing Then
            iResult = bBuffer.Length
        End If
        Return iResult
    End Function
#End Region

#Region "MonitorMsg"
    ''' <summary>
    ''' Appends a line to txtMonitor. When the text grows past 20 KB (20480 characters), everything
    ''' up to the first line break at or after character 10240 is cut, keeping roughly the newer
    ''' half. If no break is found, the text is cut at 10240.
    ''' </summary>
    Private Sub ShowMonitorMsg(ByVal szMsg As String)
        Dim iStart As Integer
        Dim iBufferLen As Integer
        Dim szBuffer As String
        With txtMonitor
            szBuffer = .Text
            iBufferLen = Len(szBuffer)
            If iBufferLen > 20 * 1024 Then
                iStart = InStr(10 * 1024, szBuffer, vbNewLine, CompareMethod.Binary)
                If iStart = 0 Then
                    iStart = 10 * 1024
                End If
                ' Starting at iStart + 2 skips the CR LF pair itself, so the kept text begins on a
                ' fresh line.
                szBuffer = Mid(szBuffer, iStart + 2)
                iBufferLen = Len(szBuffer)
                .Text = szBuffer
            End If
            ' Putting the caret at the end makes the SelectedText assignments append instead of
            ' replacing text.
            .SelectionStart = iBufferLen
            .SelectedText = szMsg
            .SelectedText = vbNewLine
        End With
    End Sub
#End Region

#End Region

#Region "Shared"
    ''' <summary>
    ''' Applies the same trim-then-append as ShowMonitorMsg to both txtView and txtView2, so the two
    ''' boxes log the same text. Passing False leaves the line open for the next call, as
    ''' btnOpen_Click does with "Using ..." followed by the result.
    ''' </summary>
    Private Sub ShowMsg(ByVal szMsg As String, ByVal bIsAppendNewLine As Boolean)
        Dim iStart As Integer
        Dim iBufferLen As Integer
        Dim szBuffer As String
        With txtView
            szBuffer = .Text
            iBufferLen = Len(szBuffer)
            If iBufferLen > 20 * 1024 Then
                iStart = InStr(10 * 1024, szBuffer, vbNewLine, CompareMethod.Binary)
                If iStart = 0 Then
                    iStart = 10 * 1024
                End If
                szBuffer = Mid(szBuffer, iStart + 2)
                iBufferLen = Len(szBuffer)
                .Text = szBuffer
            End If
            .SelectionStart = iBufferLen
            .SelectedText = szMsg
            If bIsAppendNewLine Then
                .SelectedText = vbNewLine
            End If
        End With
        With txtView2
            szBuffer = .Text
            iBufferLen = Len(szBuffer)
            If iBufferLen > 20 * 1024 Then
                iStart = InStr(10 * 1024, szBuffer, vbNewLine, CompareMethod.Binary)
                If iStart = 0 Then
                    iStart = 10 * 1024
                End If
                szBuffer = Mid(szBuffer, iStart + 2)
                iBufferLen = Len(szBuffer)
                .Text = szBuffer
            End If
            .SelectionStart = iBufferLen
            .SelectedText = szMsg
            If bIsAppendNewLine Then
                .SelectedText = vbNewLine
            End If
        End With
    End Sub
    ''' <summary>
    ''' Convenience overload that always ends the line.
    ''' </summary>
    Private Sub ShowMsg(ByVal szMsg As String)
        ShowMsg(szMsg, True)
    End Sub

    ''' <summary>
    ''' Uppercase hex pairs with no separators, so {&amp;H0A, &amp;HFF} becomes "0AFF".
    ''' BitConverter.ToString throws ArgumentNullException for Nothing.
    ''' </summary>
    Public Function BytesToHex(ByVal bBuffer() As Byte) As String
        Return BitConverter.ToString(bBuffer).Replace("-", "")
    End Function
    ''' <summary>
    ''' Changing the port while one is open closes it through btnClose, which also re-enables the
    ''' selection controls.
    ''' </summary>
    Private Sub cboPort_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboPort.SelectedIndexChanged
        If SerialPort1.IsOpen Then
            btnClose.PerformClick()
        End If
    End Sub
    ''' <summary>
    ''' Logs a tag ID together with the name of its source.
    ''' </summary>
    Private Sub OnNewTag(ByVal iNewTagSource As NewTagSourceConstantas, ByVal szTagID As String)
        ShowMsg("OnNewTag(" & iNewTagSource.ToString & "): " & szTagID)
    End Sub
    ''' <summary>
    ''' Hex characters typed so far for a keyboard tag ID, or Nothing when no entry is in progress.
    ''' </summary>
    Private m_szTagID As String
    ''' <summary>
    ''' Runs when the timer restarted by the last hex keystroke elapses before a CR or LF. It
    ''' delivers what was typed as a keyboard tag and stops itself so it fires once per entry.
    ''' </summary>
    Private Sub TimerOnTagID_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerOnTagID.Tick
        TimerOnTagID.Enabled = False
        Try
            OnNewTag(NewTagSourceConstantas.Keybaord, m_szTagID)
        Catch ex As Exception
        Finally
            m_szTagID = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Collects a tag ID typed on the keyboard. Only 0-9, A-F and a-f are taken and marked handled,
    ''' and each one restarts TimerOnTagID. Other printable keys pass through untouched. CR or LF
    ''' ends the entry at once, so typing "1A2B" then Enter reports "1A2B" as a keyboard tag.
    ''' </summary>
    Private Sub frmMain_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim iKeyAscii As Integer = Asc(e.KeyChar)
        ' A CR or LF with no digits typed reports nothing, but is still marked handled.
        If iKeyAscii = CR OrElse iKeyAscii = LF Then
            Try
                If Not m_szTagID Is Nothing Then
                    OnNewTag(NewTagSourceConstantas.Keybaord, m_szTagID)
                End If
            Catch ex As Exception
            Finally
                m_szTagID = Nothing
                ' The timer is stopped so it does not fire again after the ID has already been
                ' delivered.
                TimerOnTagID.Enabled = False
            End Try
            e.Handled = True
        ElseIf iKeyAscii > &H20S Then
            Select Case iKeyAscii
                Case 48 To 57
                Case 65 To 70
                Case 97 To 102
                Case Else
                    Exit Sub
            End Select
            e.Handled = True
            m_szTagID = m_szTagID & CStr(e.KeyChar)
            ' Disabling then enabling the timer restarts its countdown from this keystroke.
            With TimerOnTagID
                .Enabled = False
                .Enabled = True
            End With
            Try
                txtView2.Focus()
            Catch ex As Exception

            End Try
        End If
    End Sub
    Private m_oTabPageMonitor As TabPage
    ''' <summary>
    ''' Prepares the form: the Monitor tab page is taken off the tab control but kept in
    ''' m_oTabPageMonitor, the caption gets the version, and the saved port, setting and baud rate
    ''' are reselected. Settings are read with GetSetting under the application title, section
    ''' "Settings".
    ''' </summary>
    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.m_oTabPageMonitor = Me.TabPageMonitor
        Me.TabControl1.TabPages.Remove(Me.m_oTabPageMonitor)
        With My.Application.Info
            With .Version
                ' With version 1.2 and revision 5 the caption ends in " V1.2R5".
                m_szCaption = Me.Text & " V" & CStr(.Major) & "." & CStr(.Minor) & "R" & CStr(.Revision)
                Me.Text = m_szCaption
            End With
            Dim szSettings As String = .Title
            ' The 16-byte caption is the one used, matching DUMP_LINE_MAX_BYTES.
            If False Then
                Me._labCaptions_4.Text = DUMP_8_BYTES_CAPTION
            Else
                Me._labCaptions_4.Text = DUMP_16_BYTES_CAPTION
            End If
            With cboPort
                Dim szCommPort As String = GetSetting(szSettings, "Settings", "CommPort", "COM1")
                Dim szPorts() As String
                Dim szPort As String
                Dim iResIdx As Integer
                Dim iBase As Integer
                ' "Auto" sits at index 0. btnOpen_Click treats index 0 as a request to try every
                ' port.
                .Items.Add("Auto")
                szPorts = System.IO.Ports.SerialPort.GetPortNames
                If Not szPorts Is Nothing Then
                    ' Exchange sort on the number after "COM", so {"COM10", "COM3"} becomes
                    ' {"COM3", "COM10"} instead of the text order that puts COM10 before COM3.
                    For iBase = 0 To szPorts.Length - 2
                        For iResIdx = iBase + 1 To szPorts.Length - 1
                            If CInt(Mid(szPorts(iBase), 4)) > CInt(Mid(szPorts(iResIdx), 4)) Then
                                szPort = szPorts(iBase)
                                szPorts(iBase) = szPorts(iResIdx)
                                szPorts(iResIdx) = szPort
                            End If
                        Next iResIdx
                    Next iBase
                    For iBase = 0 To szPorts.Length - 1
                        szPort = szPorts(iBase)
                        ' Only names starting with "COM" are listed, and the saved port is
                        ' reselected when it is among them.
                        If Not szPort Is Nothing AndAlso szPort.StartsWith("COM") Then
                            iResIdx = .Items.Add(szPort)
                            If String.Compare(szPort, szCommPort) = 0 Then
                                .SelectedIndex = iResIdx
                            End If
                        End If
                    Next iBase
                End If
                ' If the saved port is not present, "Auto" is selected.
                If .Items.Count > 0 AndAlso .SelectedIndex = -1 Then
                    .SelectedIndex = 0
                End If
            End With
            With cboSettings
                Dim iIndex As Integer
                Dim iResIdx As Integer
                Dim szRawData As String
                iIndex = 0
                ' The saved text, "Auto" by default, is compared with each item's ToString. With
                ' no match the first item is selected.
                szRawData = GetSetting(szSettings, "Settings", .Name, "Auto")
                With .Items
                    .AddRange(Me.m_oSettingsItems)
                    If Not szRawData Is Nothing Then
                        For iResIdx = 0 To .Count - 1
                            If String.Compare(.Item(iResIdx).ToString, szRawData) = 0 Then
                                iIndex = iResIdx
                                Exit For
                            End If
                        Next iResIdx
                    End If
                End With
                .SelectedIndex = iIndex
            End With
            With cboBaudrate
                Dim iIndex As Integer
                Dim iResIdx As Integer
                Dim szRawData As String
                iIndex = 0
                ' Same matching as cboSettings, defaulting to the text "19200".
                szRawData = GetSetting(szSettings, "Settings", .Name, "19200")
                With .Items
                    .AddRange(Me.m_oBaudrateItems)
                    If Not szRawData Is Nothing Then
                        For iResIdx = 0 To .Count - 1
                            If String.Compare(.Item(iResIdx).ToString, szRawData) = 0 Then
                                iIndex = iResIdx
                                Exit For
                            End If
                        Next iResIdx
                    End If
                End With
                .SelectedIndex = iIndex
            End With
        End With
    End Sub

    ''' <summary>
    ''' Closing is refused while m_iBusy is not zero, that is while a Query or port scan is still in
    ''' its DoEvents loop. Otherwise the three selections are saved, and a combo box with nothing
    ''' selected has its stored key deleted.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.m_iBusy <> 0 Then
            e.Cancel = True
            Exit Sub
        End If
        With My.Application.Info
            Dim szSettings As String = .Title
            With cboPort
                ' The port is saved as text, so "Auto" is stored as well. frmMain_Load then finds
                ' no COM name equal to it and falls back to index 0, which is "Auto".
                SaveSetting(szSettings, "Settings", "CommPort", .Text)
            End With
            With cboSettings
                If .SelectedIndex = -1 Then
                    DeleteSetting(szSettings, "Settings", .Name)
                Else
                    SaveSetting(szSettings, "Settings", .Name, .SelectedItem.ToString)
                End If
            End With
            With cboBaudrate
                If .SelectedIndex = -1 Then
                    DeleteSetting(szSettings, "Settings", .Name)
                Else
                    SaveSetting(szSettings, "Settings", .Name, .SelectedItem.ToString)
                End If
            End With
        End With
    End Sub

    Private Sub txtMonitor_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMonitor.DoubleClick
        Me.txtMonitor.Text = Nothing
        Me.txtView.Text = Nothing
    End Sub

    Private Sub txtView_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtView.DoubleClick
        Me.txtView.Text = vbNullString
        Me.txtMonitor.Text = vbNullString
    End Sub

    Private Sub cmdExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExit.Click
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Binary version query, function 1. bReply is sized to one element so Query sees a Byte array
    ''' and returns all the reply data. A trailing zero byte is dropped, and empty data counts as
    ''' failure.
    ''' </summary>
    Public Function GetVersion(ByRef szVersion As String) As Boolean
        Dim bResult As Boolean = False
        Dim bReply() As Byte
        Dim iCount As Integer
        ReDim bReply(0 To 0)
        ' Function 1 with no parameter, the current machine ID and a 1500 ms timeout.
        If Query(&H1S, bReply, Nothing, -1, 1500) Then
            iCount = BytesSize(bReply)
            If iCount > 0 Then
                If bReply(iCount - 1) = 0 Then
                    iCount = iCount - 1
                End If
                If iCount > 0 Then
                    szVersion = System.Text.Encoding.Default.GetString(bReply, 0, iCount)
                    bResult = True
                End If
            End If
        End If
        Return bResult
    End Function
#End Region

#Region "GNetPlus"
    ''' <summary>
    ''' Sent by SetAutoMode as a single data byte: Command is 0 and Auto is 1.
    ''' </summary>
    Public Enum AutoMode As Byte
        Command
        Auto
    End Enum
    ''' <summary>
    ''' Values of the first data byte that OnGNetPlusEvent treats as tag insert and tag removal.
    ''' </summary>
    Public Enum GNetPlusEventConstants As Integer
        CardInsert = &H49
        CardRemove = &H52
    End Enum
    ''' <summary>
    ''' Sends function &amp;H3F with the mode byte as data. True only on an ACK reply.
    ''' </summary>
    Public Function SetAutoMode(ByVal bAutoMode As AutoMode) As Boolean
        Return Me.Query(&H3FS, Nothing, bAutoMode, -1, 1500)
    End Function
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Function HexToBytes(ByVal szHex As String) As Byte()
        Dim bResult() As Byte = Nothing
        Dim iLen As Integer
        Dim iBinaryLen As Integer
        Dim iStart As Integer
        Dim iStop As Integer
        Dim bByte As Byte
        Dim iValue As Integer
        If Not szHex Is Nothing Then
            iLen = szHex.Length
            ' Padding to an even length ensures every high digit has a low digit after it at
            ' iStart + 1.
            If (iLen And 1) = 1 Then
                szHex = "0" & szHex
            End If
            bResult = System.Text.Encoding.Default.GetBytes(szHex)
            iLen = bResult.Length
            iBinaryLen = 0
            iStart = 0
            iStop = iLen - 1
            ' Writing output byte iBinaryLen in place is possible because it always trails iStart
            ' by at least half, so no unread character is overwritten.
            While iStart <= iStop
                iValue = bResult(iStart)
                'binary data
                Select Case iValue
                    ' Digit values come from subtracting the character code offset: &H30 for
                    ' '0'-'9', &H37 for 'A'-'F' (so 'A', &H41, gives 10) and &H57 for 'a'-'f'.
                    Case &H30S To &H39S
                        iValue = iValue - &H30S
                    Case &H41S To &H46S
                        iValue = iValue - &H37S
                    Case &H61S To &H66S
                        iValue = iValue - &H57S
                    Case Else
                        Exit While
                End Select
                ' The low digit is decoded with the same three ranges and OR-ed under the high
                ' digit shifted left by 4.
                bByte = bResult(iStart + 1)
                Select Case bByte
                    Case &H30S To &H39S
                        bResult(iBinaryLen) = CByte((iValue << 4) Or (bResult(iStart + 1) - &H30S))
                    Case &H41S To &H46S
                        bResult(iBinaryLen) = CByte((iValue << 4) Or (bResult(iStart + 1) - &H37S))
                    Case &H61S To &H66S
                        bResult(iBinaryLen) = CByte((iValue << 4) Or (bResult(iStart + 1) - &H57S))
                    Case Else
                        Exit While
                End Select
                iBinaryLen = iBinaryLen + 1
                iStart = iStart + 2
            End While
            If iBinaryLen > 0 Then
                ReDim Preserve bResult(0 To iBinaryLen - 1)
            Else
                bResult = Nothing
            End If
        End If
        Return bResult
    End Function
    ''' <summary>
    ''' Sent as the second data byte of SaveKey: sectors 0 to 15 plus two common key slots.
    ''' </summary>
    Public Enum SaveKeySector As Byte
        Sector00 = &H0S
        Sector01 = &H1S
        Sector02 = &H2S
        Sector03 = &H3S
        Sector04 = &H4S
        Sector05 = &H5S
        Sector06 = &H6S
        Sector07 = &H7S
        Sector08 = &H8S
        Sector09 = &H9S
        Sector10 = &HAS
        Sector11 = &HBS
        Sector12 = &HCS
        Sector13 = &HDS
        Sector14 = &HES
        Sector15 = &HFS
        CommonKey0 = &HF0S
        CommonKey1 = &HF1S
    End Enum
    ''' <summary>
    ''' Sent as the first data byte of SaveKey.
    ''' </summary>
    Public Enum KeyType As Byte
        KeyA = &H60S
        KeyB = &H61S
    End Enum
    ''' <summary>
    ''' Stores a 6-byte key given as exactly 12 hex characters; any other length returns False
    ''' without sending. "0000" is put in front so HexToBytes yields 8 bytes, and the first two are
    ''' then overwritten with key type and sector. KeyA, Sector01 and "FFFFFFFFFFFF" send 60 01 FF
    ''' FF FF FF FF FF with function &amp;H2B.
    ''' </summary>
    Public Function SaveKey(ByVal bSector As SaveKeySector, ByVal bKeyType As KeyType, ByVal szKey As String) As Boolean
        Dim bBuffer() As Byte
        Dim bResult As Boolean = False
        If Not szKey Is Nothing AndAlso szKey.Length = 12 Then
            bBuffer = HexToBytes("0000" & szKey)
            bBuffer(0) = bKeyType
            bBuffer(1) = bSector
            bResult = Me.Query(&H2BS, Nothing, bBuffer, -1, 1500)
        End If
        Return bResult
    End Function
#End Region

#Region "SerialPort"
    ''' <summary>
    ''' SerialPort raises DataReceived on a thread other than the UI thread. BeginInvoke queues
    ''' OnDataReceived onto the form's thread and returns without waiting, so the receive buffers
    ''' and controls are only touched there.
    ''' </summary>
    Private Sub SerialPort1_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
        Me.m_oMe.BeginInvoke(Me.m_oOnDataReceivedDelegate, New Object() {sender, e})
    End Sub
    ''' <summary>
    ''' Reads every available byte in chunks and feeds each byte to a framing state machine keyed on
    ''' m_bRxBuffer(0). SOH frames are CRC-checked and routed either to OnGNetPlusEvent or to Query,
    ''' HEAD_AD frames go to OnADEvent, and STX text ending in CR goes to SendGNetCmd or
    ''' OnGNetEvent. Other bytes are gathered into CR LF lines. Partial frames stay in the shared
    ''' buffers between calls.
    ''' </summary>
    Private Sub OnDataReceived(ByVal oSender As SerialPort, ByVal e As SerialDataReceivedEventArgs)
        Dim bBuffer() As Byte = Nothing
        Dim iLength As Integer
        Dim iIndex As Integer
        Dim iCRC16 As Integer
        Dim iCount As Integer
        Dim iDataLen As Integer
        Dim iEvent As Integer
        Dim bData() As Byte
        ' The guard is cleared in Finally, so an exception during parsing does not block later
        ' calls.
        If Not Me.m_bIsOnDataReceived Then
            Me.m_bIsOnDataReceived = True
            Try
                With oSender
                    iLength = .BytesToRead
                    Do While iLength > 0
                        m_iRxTickCount = System.Environment.TickCount
                        ' The chunk buffer is reused and only reallocated when a larger chunk
                        ' arrives.
                        If bBuffer Is Nothing OrElse iLength > bBuffer.Length Then
                            ReDim bBuffer(0 To iLength - 1)
                        End If
                        If .Read(bBuffer, 0, iLength) = 0 Then
                            Exit Do
                        End If
                        ' Only the first iLength bytes are dumped, even if the reused buffer is
                        ' longer.
                        DumpBuffer(bBuffer, "DEV ", iLength)
                        ' The frame buffer is grown to the current count plus this chunk plus 16
                        ' spare bytes before any byte is stored. ReDim Preserve keeps a partial
                        ' frame across chunks.
                        If m_bRxBuffer Is Nothing OrElse m_iRxBufferCount + iLength > m_bRxBuffer.Length Then
                            ReDim Preserve m_bRxBuffer(0 To m_iRxBufferCount + iLength + 15)
                        End If
                        For iIndex = 0 To iLength - 1
                            ' SOH frame in progress: each byte is appended. Once the length byte
                            ' is present (count above 3) the frame is complete at 6 + length
                            ' bytes: SOH, address, function, length, data, CRC high, CRC low. A
                            ' length of 2 therefore completes at 8 bytes.
                            If Me.m_bRxBuffer(0) = SOH Then
                                Me.m_bRxBuffer(Me.m_iRxBufferCount) = bBuffer(iIndex)
                                Me.m_iRxBufferCount = Me.m_iRxBufferCount + 1
                                If Me.m_iRxBufferCount > 3 Then
                                    If Me.m_iRxBufferCount >= 6 + m_bRxBuffer(GNETPLUS_LENGTH) Then
                                        ' The CRC covers address through last data byte and is
                                        ' compared with the last two bytes read big-endian. A
                                        ' frame that fails the check is dropped without notice,
                                        ' and the state still resets below.
                                        iCRC16 = GNetPlusCRC16(Me.m_bRxBuffer, 1, Me.m_iRxBufferCount - 3, CRC_PRESET)
                                        If iCRC16 = Me.m_bRxBuffer(Me.m_iRxBufferCount - 2) * &H100 + Me.m_bRxBuffer(Me.m_iRxBufferCount - 1) Then
                                            ' Event frames go to OnGNetPlusEvent with the address,
                                            ' the first data byte as the event code and a copy of
                                            ' the data. With no data, the event is 0 and the data
                                            ' is Nothing.
                                            If Me.m_bRxBuffer(GNETPLUS_FUNCTION) = UHF_EVN Then
                                                iCount = Me.m_bRxBuffer(GNETPLUS_LENGTH)
                                                If GNETPLUS_DATA + iCount > Me.m_bRxBuffer.Length Then
                                                    iCount = Me.m_bRxBuffer.Length - GNETPLUS_DATA
                                                End If
                                                bData = Nothing
                                                iEvent = 0
                                                If iCount > 0 Then
                                                    iEvent = Me.m_bRxBuffer(GNETPLUS_DATA)
                                                    ReDim bData(0 To iCount - 1)
                                                    Array.Copy(Me.m_bRxBuffer, GNETPLUS_DATA, bData, 0, iCount)
                                                End If
                                                Me.m_oMe.BeginInvoke(Me.m_oOnGNetPlusEventDelegate, New Object() {CInt(Me.m_bRxBuffer(GNETPLUS_ADDRESS)), CType(iEvent, GNetPlusEventConstants), bData})
                                            Else
                                                ' Any other valid frame becomes the pending reply.
                                                ' m_bIsGetPackage is set only after the copy and
                                                ' count are in place, because Query reads the buffer
                                                ' as soon as it sees the flag.
                                                If Me.m_bPackageBuffer Is Nothing OrElse Me.m_iRxBufferCount > Me.m_bPackageBuffer.Length Then
                                                    ReDim Me.m_bPackageBuffer(0 To Me.m_iRxBufferCount - 1)
                                                End If
                                                Array.Copy(Me.m_bRxBuffer, Me.m_bPackageBuffer, Me.m_iRxBufferCount)
                                                Me.m_iPackageBufferCount = Me.m_iRxBufferCount
                                                Me.m_bIsGetPackage = True
                                            End If
                                        End If
                                        ' Resetting byte 0 to 0 returns the state machine to
                                        ' searching for a start byte.
                                        Me.m_bRxBuffer(0) = 0
                                        Me.m_iRxBufferCount = 0
                                    End If
                                End If
                            ElseIf Me.m_bRxBuffer(0) = HEAD_AD Then
                                Me.m_bRxBuffer(Me.m_iRxBufferCount) = bBuffer(iIndex)
                                Me.m_iRxBufferCount = Me.m_iRxBufferCount + 1
                                iDataLen = Me.m_bRxBuffer(1)
                                If iDataLen = &HFF Then
                                    iDataLen = 0
                                End If

                                If Me.m_iRxBufferCount >= 2 + iDataLen Then
                                    bData = New Byte(0 To Me.m_iRxBufferCount - 1) {}
                                    Array.Copy(Me.m_bRxBuffer, 0, bData, 0, Me.m_iRxBufferCount)
                                    Me.m_oMe.BeginInvoke(Me.m_oOnADEventDelegate, New Object() {CInt(Me.m_bRxBuffer(1)), bData})
                                    Me.m_bRxBuffer(0) = 0
                                    Me.m_iRxBufferCount = 0
                                End If
                            ElseIf bBuffer(iIndex) = SOH Then
                                Me.m_bRxBuffer(0) = SOH
                                Me.m_iRxBufferCount = 1
                            ElseIf bBuffer(iIndex) = HEAD_AD Then
                                Me.m_bRxBuffer(0) = HEAD_AD
                                Me.m_iRxBufferCount = 1
                            ElseIf bBuffer(iIndex) = STX Then
                                Me.m_bRxBuffer(0) = STX
                                Me.m_iRxBufferCount = 1
                            ElseIf Me.m_bRxBuffer(0) = STX Then
                                If bBuffer(iIndex) = CR Then
                                    If Me.m_iRxBufferCount > 1 Then
                                        Dim szResult As String
                                        szResult = System.Text.Encoding.Default.GetString(Me.m_bRxBuffer, 1, Me.m_iRxBufferCount - 1)
                                        ' When SendGNetCmd is waiting, the text becomes its reply
                                        ' and clearing the flag ends its wait. Otherwise the text
                                        ' is reported as an unsolicited event.
                                        If Me.m_bIsSendGNetCmd Then
                                            Me.m_bIsSendGNetCmd = False
                                            Me.m_szGNetResult = szResult
                                        Else
                                            Me.m_oMe.BeginInvoke(Me.m_oOnGNetEventDelegate, New Object() {szResult})
                                        End If
                                    End If
                                    Me.m_bRxBuffer(0) = 0
                                    Me.m_iRxBufferCount = 0
                                Else
                                    Me.m_bRxBuffer(Me.m_iRxBufferCount) = bBuffer(iIndex)
                                    Me.m_iRxBufferCount = Me.m_iRxBufferCount + 1
                                End If
                            ElseIf bBuffer(iIndex) = ESC Then
                                Me.m_oMe.BeginInvoke(Me.m_oOnGNetEventDelegate, New Object() {"" & Chr(ESC)})
                            ElseIf Me.m_bRxBuffer(0) = NUL Then
                                If Me.m_bCrLfPackageBuffer Is Nothing OrElse Environment.TickCount - Me.m_iCrLfBufferTicks > 50 OrElse _
                                Me.m_iCrLfPackageBufferLen >= Me.m_bCrLfPackageBuffer.Length Then
                                    ' Bytes collected before a gap of over 50 ms are dropped.
                                    If Environment.TickCount - Me.m_iCrLfBufferTicks > 50 Then
                                        Me.m_iCrLfPackageBufferLen = 0
                                    End If
                                    ReDim Preserve Me.m_bCrLfPackageBuffer(0 To Me.m_iCrLfPackageBufferLen + 16)
                                End If
                                ' The tick is updated after the gap test, so the gap is measured
                                ' between consecutive bytes.
                                Me.m_iCrLfBufferTicks = Environment.TickCount
                                Me.m_bCrLfPackageBuffer(Me.m_iCrLfPackageBufferLen) = bBuffer(iIndex)
                                Me.m_iCrLfPackageBufferLen = Me.m_iCrLfPackageBufferLen + 1
                                ' On LF after CR the text before the pair is passed straight to
                                ' OnCrLfPackageEvent, since this already runs on the UI thread.
                                ' "OK" CR LF gives "OK". A bare CR LF, or an LF not preceded by
                                ' CR, is dropped.
                                If bBuffer(iIndex) = LF Then
                                    If Me.m_iCrLfPackageBufferLen > 2 Then
                                        If Me.m_bCrLfPackageBuffer(Me.m_iCrLfPackageBufferLen - 2) = CR Then
                                            Dim szEvent As String
                                            szEvent = System.Text.Encoding.Default.GetString(Me.m_bCrLfPackageBuffer, 0, Me.m_iCrLfPackageBufferLen - 2)
                                            Try
                                                OnCrLfPackageEvent(szEvent)
                                            Catch ex As Exception

                                            End Try
                                        End If
                                    End If
                                    Me.m_iCrLfPackageBufferLen = 0
                                ElseIf Me.m_iCrLfPackageBufferLen >= 2 AndAlso _
                                Me.m_bCrLfPackageBuffer(Me.m_iCrLfPackageBufferLen - 2) = CR Then
                                    ' A CR followed by any byte other than LF discards the
                                    ' collected line, including that byte.
                                    Me.m_iCrLfPackageBufferLen = 0
                                End If
                            End If
                        Next
                        ' The 1 ms pause lets further bytes arrive, so a frame split across chunks
                        ' is usually finished within the same call.
                        System.Threading.Thread.Sleep(1)
                        iLength = .BytesToRead
                    Loop
                End With
            Catch ex As Exception
            Finally
                Me.m_bIsOnDataReceived = False
            End Try
        End If
    End Sub
#End Region

#Region "Event"
    ''' <summary>
    ''' Handles GNetPlus event data. For insert (&amp;H49) and remove (&amp;H52) the layout is:
    ''' code, id, type as a signed byte, 3-byte big-endian value, UID length, UID, and an optional
    ''' extra byte. Data 49 01 FE 00 01 02 04 A1 B2 C3 D4 gives id 1, type -2, iDate 258, UID
    ''' "A1B2C3D4" and iRemoveTagRet -1. Other event codes are handled case by case below.
    ''' </summary>
    Private Sub OnGNetPlusEvent(ByVal iAddress As Integer, ByVal iEvent As GNetPlusEventConstants, ByVal bBuffer() As Byte)
        Dim iCount As Integer
        Dim iUIDLen As Integer
        Dim iDate As Integer
        Dim bUID() As Byte
        Dim iRemoveTagRet As Integer
        Dim oTagInfo As TagInfo
        If Not bBuffer Is Nothing Then
            iCount = bBuffer.Length
            If iCount > 0 Then
                Select Case bBuffer(0)
                    Case &H49S, &H52S
                        ' An event of 7 bytes or fewer, or one with a UID length of 0, is dropped.
                        If bBuffer.Length > 7 Then
                            iUIDLen = bBuffer(6)
                        End If
                        If iUIDLen > 0 Then
                            Dim iId As Integer
                            Dim iType As Integer
                            bUID = Nothing
                            iId = bBuffer(1)
                            iType = bBuffer(2)
                            ' A type byte above &H7F is read as negative, so &HFE becomes -2.
                            If iType > &H7FS Then
                                iType = iType - &H100S
                            End If
                            ' Bytes 3 to 5 are combined big-endian: 00 01 02 gives &H000102 = 258.
                            iDate = (CInt(bBuffer(3)) << 16) Or (CInt(bBuffer(4)) << 8) Or bBuffer(5)
                            iRemoveTagRet = -1
                            If iUIDLen > 0 Then
                                ' The UID length is clamped to the bytes actually present: a
                                ' declared 8 with only 4 bytes after offset 7 copies 4.
                                If 7 + iUIDLen > bBuffer.Length Then
                                    iUIDLen = bBuffer.Length - 7
                                End If
                                ReDim bUID(0 To iUIDLen - 1)
                                Array.Copy(bBuffer, 7, bUID, 0, iUIDLen)
                            End If
                            ' The byte after the UID, when present, becomes iRemoveTagRet, which
                            ' stays -1 otherwise.
                            If 7 + iUIDLen < bBuffer.Length Then
                                iRemoveTagRet = bBuffer(7 + iUIDLen)
                            End If
                            ' Exceptions from the logging handlers are swallowed so one bad event
                            ' does not stop later ones.
                            oTagInfo = New TagInfo(iAddress, iId, iType, iDate, BytesToHex(bUID), iRemoveTagRet)
                            Try
                                If bBuffer(0) = &H49S Then
                                    OnNewTag(oTagInfo)
                                Else
                                    OnRemoveTag(oTagInfo)
                                End If
                            Catch ex As Exception

                            End Try
                            oTagInfo = Nothing
                        End If
                    ' A three-byte &H53 event logs its second byte.
                    Case &H53S
                        If iCount = 3 Then
                            Try
                                ShowMsg("OnSersorEvent " & CStr(bBuffer(1)))
                            Catch ex As Exception

                            End Try
                        End If
                    Case &H44S
                        If iCount = 8 Then
                            Dim iCID As Integer
                            Dim iPOST_BAT As Integer 'dealing for handheld
                            Dim iDATE_EVENT As Integer 'dealing for handheld
                            iCID = bBuffer(1)
                            Select Case iCID
                                Case &H0S
                                    If bBuffer(1) = &H6S AndAlso bBuffer(2) = &H0S Then
                                        iPOST_BAT = (bBuffer(3) << 8) Or bBuffer(4)
                                        iDATE_EVENT = (bBuffer(5) << 8) Or bBuffer(6)
                                        Try
                                            If True Then
                                                ShowMsg("OnDeviceEvent " & CStr(iCID) & ", " & _
                                                iPOST_BAT.ToString("X").PadLeft(8, "0"))
                                            End If
                                        Catch ex As Exception

                                        End Try
                                    End If
                            End Select
                        End If

                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' Logs a tag event using TagInfo's own text form.
    ''' </summary>
    Private Sub OnNewTag(ByVal oTagInfo As TagInfo)
        ShowMsg("New Tag: " & oTagInfo.ToString)
    End Sub
    Private Sub OnRemoveTag(ByVal oTagInfo As TagInfo)
        ShowMsg("Remove Tag: " & oTagInfo.ToString)
    End Sub

    ''' <summary>
    ''' Set after a UID is shown, so the next block line is preceded once by a column heading.
    ''' </summary>
    Private m_bIsShowHead As Boolean = False

    ''' <summary>
    ''' Handles a complete AD frame: byte 1 is the count and byte 2 the first byte after it. Count
    ''' &amp;HFF logs an end marker. Count &amp;H11 logs a 16-byte block, and a count above 2 with
    ''' byte 2 = &amp;H30 logs a reversed UID. Any exception, such as a frame too short for the
    ''' indexes used, is swallowed.
    ''' </summary>
    Private Sub OnADEvent(ByVal iAddress As Integer, ByVal bBuffer() As Byte)
        Dim iDataLen As Integer
        Dim bArr() As Byte
        Dim szByteData As String
        Dim bUID() As Byte
        Try
            iDataLen = bBuffer(1)
            If iDataLen = &HFF Then
                ShowMsg("ADEvent: End Of Package")
            ElseIf iDataLen = &H11 Then
                ReDim bArr(0 To iDataLen - 2)
                Array.Copy(bBuffer, 3, bArr, 0, iDataLen - 1)
                For n As Integer = 0 To 15
                    Select Case bArr(n)
                        Case &H20S To &H7FS
                        Case Else
                            bArr(n) = Asc(".")
                    End Select
                Next
                szByteData = System.Text.Encoding.Default.GetString(bArr)
                If m_bIsShowHead Then
                    ShowMsg("         Block No: ========Block Binary Data=======: ===ASCII Data===")
                    m_bIsShowHead = False
                End If
                ShowMsg("ADEvent: Block " & Format(bBuffer(2), "00") & ": " & _
                BitConverter.ToString(bBuffer, 3, iDataLen - 1).Replace("-", "") & ": " & szByteData)
            ElseIf iDataLen > 2 Then
                ' AD 05 30 01 02 03 04 copies the 4 bytes after &H30 and reverses them, logging
                ' UID "04030201".
                Dim bCommand As Byte = bBuffer(2)
                If bCommand = &H30S Then
                    ReDim bUID(0 To iDataLen - 2)
                    Array.Copy(bBuffer, 3, bUID, 0, iDataLen - 1)
                    Array.Reverse(bUID)
                    ShowMsg(vbNewLine & "ADEvent: UID(Big Endian): " & BitConverter.ToString(bUID, 0, bUID.Length).Replace("-", ""))
                    m_bIsShowHead = True
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' A lone ESC is logged as card removal. Text that IsNumeric accepts with an "&amp;H" prefix,
    ''' such as "04A1B2", is reported as an RS232 tag, and anything else is logged as a GNet event.
    ''' </summary>
    Private Sub OnGNetEvent(ByVal szEvent As String)
        If szEvent = "" & Chr(ESC) Then
            ShowMsg("GNetEvent: Card Remove")
        ElseIf IsNumeric("&H" & szEvent) Then
            Try
                OnNewTag(NewTagSourceConstantas.RS232, szEvent)
            Catch ex As Exception

            End Try
        Else
            ShowMsg("GNetEvent: " & szEvent)
        End If
    End Sub
    ''' <summary>
    ''' Logs a CR LF terminated line without its terminator.
    ''' </summary>
    Private Sub OnCrLfPackageEvent(ByVal szEvent As String)
        ShowMsg("Event: " & szEvent)
    End Sub
#End Region

#Region "Query"
    ''' <summary>
    ''' Sends one GNetPlus command and waits for the reply. It returns True only when a valid reply
    ''' with function ACK arrives. vParam and vReply are read by the type the caller passes: Byte
    ''' array, Byte, Short or Integer. Any other parameter type sends no data. If another Query is
    ''' still waiting, it returns False at once without sending.
    ''' </summary>
    Public Function Query(ByVal bFunction As Byte, _
    Optional ByRef vReply As Object = Nothing, _
    Optional ByVal vParam As Object = Nothing, _
    Optional ByVal iMachineID As Integer = -1, _
    Optional ByVal dwTimeout As Integer = 1500) As Boolean

        Dim bResult As Boolean = False
        Dim bBuffer() As Byte = Nothing
        Dim bParam() As Byte = Nothing
        Dim iCount As Integer
        Dim iCRC16 As Integer
        Dim iIndex As Integer
        Dim iValue As Integer
        Dim iParamLen As Integer
        Dim iBufferLen As Integer
        ' m_iBusy is counted even when the call is rejected by the guard, and decremented at the
        ' end in every case, so closing stays blocked for the whole call.
        m_iBusy = m_iBusy + 1S
        If Not m_bIsSendCmd Then
            m_bIsSendCmd = True
            Try
                ' Short and Integer parameters are split big-endian, with Int flooring so negative
                ' values keep two's-complement bytes. 1000 as a Short sends 03 E8, and -2 sends FF
                ' FE.
                If Not IsNothing(vParam) Then
                    Select Case VarType(vParam)
                        Case VariantType.Array Or VariantType.Byte
                            bParam = CType(vParam, Byte())
                        Case VariantType.Byte
                            ReDim bParam(0 To 0)
                            bParam(0) = CByte(vParam)
                        Case VariantType.Short
                            iValue = CShort(vParam)
                            ReDim bParam(0 To 1)
                            For iIndex = 0 To 1
                                bParam(1 - iIndex) = CByte(iValue And &HFFS)
                                iValue = CInt(Int(iValue / &H100S))
                            Next iIndex
                        Case VariantType.Integer
                            iValue = CInt(vParam)
                            ReDim bParam(0 To 3)
                            For iIndex = 0 To 3
                                bParam(3 - iIndex) = CByte(iValue And &HFFS)
                                iValue = CInt(Int(iValue / &H100S))
                            Next iIndex
                    End Select
                End If

                iParamLen = BytesSize(bParam)
                ' Frame size is 4 header bytes plus the data plus 2 CRC bytes, so one parameter
                ' byte gives a 7-byte frame.
                iBufferLen = GNETPLUS_DATA + 2 + iParamLen
                ReDim bBuffer(0 To iBufferLen - 1)

                bBuffer(GNETPLUS_HEADER) = SOH

                ' An ID from 0 to 255 is used as given. -1, or any value out of range, falls back
                ' to m_bCurrentMachineID.
                Select Case iMachineID
                    Case 0 To 255
                        bBuffer(GNETPLUS_ADDRESS) = CByte(iMachineID)
                    Case Else
                        bBuffer(GNETPLUS_ADDRESS) = Me.m_bCurrentMachineID
                End Select
                bBuffer(GNETPLUS_FUNCTION) = bFunction
                ' CByte throws OverflowException for more than 255 data bytes, and the Catch below
                ' turns that into a False result.
                bBuffer(GNETPLUS_LENGTH) = CByte(iParamLen)
                If iParamLen > 0 Then
                    Array.Copy(bParam, 0, bBuffer, GNETPLUS_DATA, iParamLen)
                End If

                ' Same CRC span and byte order that OnDataReceived checks on incoming frames.
                iCRC16 = GNetPlusCRC16(bBuffer, 1, iBufferLen - 3)
                bBuffer(GNETPLUS_DATA + iParamLen) = CByte(Int(iCRC16 / &H100S) And &HFFS)
                bBuffer(GNETPLUS_DATA + iParamLen + 1) = CByte(iCRC16 And &HFFS)

                m_bIsCancel = False
                With Me.SerialPort1
                    If .IsOpen Then
                        ' Unread bytes in the driver's buffer are dropped before sending, so they
                        ' cannot be parsed as this reply.
                        .DiscardInBuffer()
                        DumpBuffer(bBuffer, "PC  ")
                        .Write(bBuffer, 0, bBuffer.Length)
                        iCount = 0
                        ' Cleared before the wait, so a frame completed earlier is not taken as
                        ' this reply.
                        Me.m_bIsGetPackage = False
                        m_iRxTickCount = System.Environment.TickCount
                        ' DoEvents is what lets the queued OnDataReceived calls run on this same
                        ' UI thread, so without it no reply could be assembled during the wait.
                        ' The wait ends on a reply, on Cancel, or when dwTimeout ms pass with no
                        ' incoming bytes.
                        Do While Math.Abs(System.Environment.TickCount - m_iRxTickCount) < dwTimeout And Not m_bIsCancel
                            System.Threading.Thread.Sleep(1)
                            System.Windows.Forms.Application.DoEvents()
                            If Me.m_bIsGetPackage Then
                                Exit Do
                            End If
                        Loop

                        If Me.m_bIsGetPackage Then
                            ' Only an ACK counts as success, and its address becomes the default
                            ' address for later calls.
                            If Me.m_bPackageBuffer(GNETPLUS_FUNCTION) = ACK Then
                                m_bCurrentMachineID = Me.m_bPackageBuffer(GNETPLUS_ADDRESS)
                                bResult = True
                            End If
                            ' Reply data is decoded by the type of vReply. A Byte array gets a
                            ' copy of all data bytes and a Byte gets the first data byte. A Short
                            ' takes up to 2 leading bytes and an Integer up to 4, both big-endian,
                            ' so data &H01 &H02 read as a Short gives &H0102. Data from a non-ACK
                            ' reply is decoded too, but is then reset below.
                            If Me.m_bPackageBuffer(GNETPLUS_LENGTH) > 0 Then
                                Select Case VarType(vReply)
                                    Case VariantType.Array Or VariantType.Byte
                                        ReDim bBuffer(0 To Me.m_bPackageBuffer(GNETPLUS_LENGTH) - 1)
                                        Array.Copy(Me.m_bPackageBuffer, GNETPLUS_DATA, bBuffer, 0, CInt(Me.m_bPackageBuffer(GNETPLUS_LENGTH)))
                                        vReply = VB6.CopyArray(bBuffer)
                                    Case VariantType.Byte
                                        vReply = Me.m_bPackageBuffer(GNETPLUS_DATA)
                                    Case VariantType.Short
                                        iCount = CInt(Me.m_bPackageBuffer(GNETPLUS_LENGTH))
                                        If iCount > 0 Then
                                            If iCount > 2 Then
                                                iCount = 2
                                            End If
                                            iValue = 0
                                            For iIndex = GNETPLUS_DATA To GNETPLUS_DATA + iCount - 1
                                                iValue = iValue * &H100S + CInt(Me.m_bPackageBuffer(iIndex))
                                            Next iIndex
                                            vReply = CShort(iValue)
                                        End If
                                    Case VariantType.Integer
                                        iCount = CInt(Me.m_bPackageBuffer(GNETPLUS_LENGTH))
                                        If iCount > 0 Then
                                            If iCount > 4 Then
                                                iCount = 4
                                            End If
                                            iValue = 0
                                            For iIndex = GNETPLUS_DATA To GNETPLUS_DATA + iCount - 1
                                                iValue = iValue * &H100S + CInt(Me.m_bPackageBuffer(iIndex))
                                            Next iIndex
                                            vReply = iValue
                                        End If
                                End Select
                            End If
                        Else
                            'Reply timeout (DataReceived or Receive buffer not ready)
                        End If
                    End If
                End With
                ' On failure vReply is reset by its type, to Nothing for an array and zero
                ' otherwise, so a failed call leaves no reply data in it.
                If Not bResult Then
                    Select Case VarType(vReply)
                        Case VariantType.Array Or VariantType.Byte
                            vReply = Nothing
                        Case VariantType.Byte
                            vReply = CByte(0)
                        Case VariantType.Short
                            vReply = CShort(0)
                        Case VariantType.Integer
                            vReply = CInt(0)
                    End Select
                End If
            Catch ex As Exception

            End Try
            ' Reached after normal completion and after a swallowed exception alike, so the guard
            ' never stays set.
            Me.m_bIsSendCmd = False
        End If
        m_iBusy = m_iBusy - 1S
        Return bResult
    End Function
#End Region

#Region "CurrentMachineID"
    Public Property CurrentMachineID() As Byte
        Get
            Return m_bCurrentMachineID
        End Get
        Set(ByVal Value As Byte)
            m_bCurrentMachineID = Value
        End Set
    End Property
#End Region

#Region "Port"
    ''' <summary>
    ''' Opens 8N1 with no handshake and 1 s read and write timeouts, and raises DataReceived for
    ''' every byte received. An open failure is swallowed and shows up as a False result after the
    ''' 250 ms pause. If the port is already open, nothing is changed and False is returned.
    ''' </summary>
    Private Function OpenPort(ByVal szPortName As String, ByVal iBaudrate As Integer) As Boolean
        Dim bResult As Boolean
        With SerialPort1
            If Not .IsOpen Then
                .PortName = szPortName
                .BaudRate = iBaudrate
                .Parity = Parity.None
                .DataBits = 8
                .StopBits = StopBits.One
                .Handshake = Handshake.None
                .ReadTimeout = 1000
                .WriteTimeout = 1000
                .ReceivedBytesThreshold = 1
                Try
                    .Open()
                Catch ex As Exception

                End Try
                System.Threading.Thread.Sleep(250)
                bResult = .IsOpen
            End If
        End With
        Return bResult
    End Function
    ''' <summary>
    ''' Only sets the flag. The loops in Query, SendGNetCmd and btnOpen_Click notice it on their
    ''' next pass.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        m_bIsCancel = True
    End Sub
    ''' <summary>
    ''' True while btnOpen_Click runs, so a second click delivered through DoEvents does nothing.
    ''' </summary>
    Private m_bIsOpenPort As Boolean
    ''' <summary>
    ''' Tries each candidate port with each candidate baud rate until one works, and leaves that
    ''' port open. With several combinations, each opened port must answer the "V" text command to
    ''' count. A single combination counts as found as soon as the port opens. A port that cannot be
    ''' opened skips its remaining rates.
    ''' </summary>
    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        Dim bResult As Boolean
        Dim iIndex As Integer
        Dim szPorts() As String
        Dim bShowInfo As Boolean
        Dim iBaudIdx As Integer
        Dim oBaudrateItems() As BaudrateItem
        Dim oBaudrateItem As BaudrateItem
        Dim szPort As String
        Dim szVersion As String
        If Not m_bIsOpenPort Then
            m_bIsOpenPort = True
            With Me.btnCancel
                .Visible = True
                .BringToFront()
            End With
            Me.m_iBusy = Me.m_iBusy + 1S
            Try
                If Not SerialPort1.IsOpen Then
                    bResult = False
                    With Me.cboPort
                        ' Index 0 is "Auto", which scans every port the system reports, unsorted.
                        If .SelectedIndex > 0 Then
                            szPorts = New String() {.Text}
                        Else
                            szPorts = System.IO.Ports.SerialPort.GetPortNames
                        End If
                    End With
                    If Not szPorts Is Nothing AndAlso szPorts.Length > 0 Then
                        With Me.cboSettings
                            If .SelectedIndex = -1 Then
                                .SelectedIndex = 0
                            End If
                            oBaudrateItem = CType(.SelectedItem, BaudrateItem)
                            ' A positive Baudrate tries only the selected rate. Otherwise the
                            ' whole m_oBaudrateItems list is scanned.
                            If oBaudrateItem.Baudrate > 0 Then
                                oBaudrateItems = New BaudrateItem() {oBaudrateItem}
                            Else
                                oBaudrateItems = Me.m_oBaudrateItems
                            End If
                        End With

                        m_bIsCancel = False
                        bShowInfo = True
                        ' One port and one rate means no messages and no version probe.
                        If szPorts.Length = 1 AndAlso oBaudrateItems.Length = 1 Then
                            bShowInfo = False
                        End If
                        For iIndex = 0 To szPorts.Length - 1
                            szPort = szPorts(iIndex)
                            System.Windows.Forms.Application.DoEvents()
                            If m_bIsCancel Then
                                bResult = False
                                Exit For
                            End If
                            If bShowInfo Then
                                ShowMsg("Open " & szPort & "...")
                            End If
                            For iBaudIdx = 0 To oBaudrateItems.Length - 1
                                System.Windows.Forms.Application.DoEvents()
                                If m_bIsCancel Then
                                    bResult = False
                                    Exit For
                                End If
                                oBaudrateItem = oBaudrateItems(iBaudIdx)
                                If bShowInfo Then
                                    ShowMsg("   Using " & oBaudrateItem.ToString & "... ", False)
                                End If
                                bResult = OpenPort(szPort, oBaudrateItem.Baudrate)
                                szVersion = Nothing
                                If bResult Then
                                    If bShowInfo Then
                                        ' Parameterless overload: the text command "V", not the
                                        ' binary query.
                                        szVersion = GetVersion()
                                        If szVersion Is Nothing Then
                                            bResult = False
                                        End If
                                    End If
                                Else
                                    If bShowInfo Then
                                        ShowMsg("Cann't open!")
                                    End If
                                    ' Leaves only the baud-rate loop, moving on to the next port.
                                    Exit For
                                End If
                                If bResult Then
                                    If bShowInfo Then
                                        ShowMsg("Device Version: " & szVersion)
                                    End If
                                    Exit For
                                Else
                                    If bShowInfo Then
                                        ShowMsg("Not Found")
                                    End If
                                End If
                                ' Reached only after a failed probe, so the next attempt starts
                                ' with the port closed.
                                ClosePort()
                            Next iBaudIdx
                            If bResult Then
                                Exit For
                            End If
                        Next iIndex

                        ' On success the port stays open and the selectors are disabled until
                        ' btnClose_Click.
                        If bResult Then
                            ShowMsg("Port Open OK")
                            Me.btnOpen.Visible = False
                            Me.cboPort.Enabled = False
                            Me.cboSettings.Enabled = False
                        Else
                            If m_bIsCancel Then
                                ShowMsg("Port Open NG (User Cancel)")
                            Else
                                ShowMsg("Port Open NG")
                            End If
                        End If
                    End If

                End If
            Catch ex As Exception

            End Try
            With Me.btnCancel
                .Visible = False
            End With
            System.Windows.Forms.Application.DoEvents()
            Me.m_iBusy = Me.m_iBusy - 1S
            m_bIsOpenPort = False
        End If
    End Sub
    ''' <summary>
    ''' True when the port is closed afterwards, including when it was never open. The 250 ms pause
    ''' gives the driver time to release the port.
    ''' </summary>
    Private Function ClosePort() As Boolean
        Dim bResult As Boolean
        With SerialPort1
            If .IsOpen Then
                .Close()
                System.Threading.Thread.Sleep(250)
            End If
            If Not .IsOpen Then
                bResult = True
            End If
        End With
        Return bResult
    End Function
    ''' <summary>
    ''' Restores the selection controls and the Open button only when the close succeeded.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        If ClosePort() Then
            ShowMsg("Port is close!")
            Me.cboPort.Enabled = True
            Me.cboSettings.Enabled = True
            With Me.btnOpen
                .Visible = True
                .BringToFront()
            End With
        End If
    End Sub
#End Region

#Region "GNetCmd"
    ''' <summary>
    ''' True while SendGNetCmd waits. OnDataReceived clears it when STX text arrives and stores the
    ''' text in m_szGNetResult.
    ''' </summary>
    Private m_bIsSendGNetCmd As Boolean
    Private m_szGNetResult As String
    ''' <summary>
    ''' True after a SendGNetCmd wait that ended without a reply.
    ''' </summary>
    Private m_bIsGNetTimeout As Boolean

    ''' <summary>
    ''' Sum of character codes modulo 256 over the first lngLen characters, where 0 or a negative
    ''' length means the whole string. "AB" gives 65 + 66 = 131 = &amp;H83, and an empty string
    ''' gives 0.
    ''' </summary>
    Public Function CalcChkSum(ByVal strData As String, Optional ByVal lngLen As Integer = 0) As Byte
        Dim bCalcChkSum As Byte
        Dim iSum As Integer
        Dim iStart As Integer
        Dim iStop As Integer
        If lngLen <= 0 Then lngLen = Len(strData)
        If lngLen > 0 Then
            iStop = lngLen
            For iStart = 1 To iStop
                iSum = (iSum + Asc(Mid(strData, iStart, 1))) And 255
            Next
            bCalcChkSum = CByte(iSum)
        End If
        CalcChkSum = bCalcChkSum
    End Function

    ''' <summary>
    ''' Sends STX, the command, an optional two-digit checksum and CR, then waits up to iCMDTimeout
    ''' ms. It returns the reply text, without STX and CR, or Nothing on timeout, cancel, a closed
    ''' port or an error. m_bIsCancel is read here but not cleared, so a flag left set by Cancel
    ''' ends the wait at once.
    ''' </summary>
    Public Function SendGNetCmd(ByVal szCMD As String, Optional ByVal bTxChkSum As Boolean = False, Optional ByVal bRxChkSum As Boolean = False, Optional ByVal iCMDTimeout As Integer = 3000) As String
        Dim bBuffer() As Byte
        Dim iTickCount As Integer
        Dim szCmdTx As String
        Dim szResult As String = Nothing
        m_bIsGNetTimeout = False
        Try
            With Me.SerialPort1
                If .IsOpen Then
                    .DiscardInBuffer()
                    If bTxChkSum Then
                        ' Adding &H100 before Hex keeps two digits after Right: a sum of &H0F
                        ' becomes "10F", so "0F" is appended.
                        szCmdTx = szCMD & Microsoft.VisualBasic.Right(Hex(CShort(CalcChkSum(szCMD) + &H100S)), 2)
                    Else
                        szCmdTx = szCMD
                    End If
                    bBuffer = System.Text.Encoding.Default.GetBytes(Chr(STX) & szCmdTx & vbCr)
                    Me.m_szGNetResult = Nothing
                    ' The flag is set before Write, so a reply parsed during the wait is routed
                    ' here and not to OnGNetEvent.
                    Me.m_bIsSendGNetCmd = True
                    .Write(bBuffer, 0, bBuffer.Length)
                    DumpBuffer(bBuffer, "PC  ")
                    iTickCount = System.Environment.TickCount
                    Me.m_bIsGNetTimeout = True
                    Do
                        ' OnDataReceived clearing the flag means a reply has been stored in
                        ' m_szGNetResult.
                        If Not Me.m_bIsSendGNetCmd Then
                            Me.m_bIsGNetTimeout = False
                            szResult = Me.m_szGNetResult
                            Exit Do
                            'Exit, if ack reply.
                        Else
                            System.Windows.Forms.Application.DoEvents()
                            System.Threading.Thread.Sleep(1)
                            If m_bIsCancel Then
                                szResult = Nothing
                                Exit Do
                            End If
                        End If
                    Loop While Math.Abs(System.Environment.TickCount - iTickCount) <= iCMDTimeout
                End If
            End With
        Catch ex As Exception

        End Try
        ' After a timeout, cancel or error, the next STX text is an event again, not this reply.
        Me.m_bIsSendGNetCmd = False
        Return szResult
    End Function
    ''' <summary>
    ''' Clears only the text box that was double-clicked. The separate DoubleClick handlers for
    ''' txtView and txtMonitor also clear both of those.
    ''' </summary>
    Private Sub txtView_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtView.MouseDoubleClick, txtMonitor.MouseDoubleClick, txtView2.DoubleClick
        With CType(sender, TextBox)
            .Text = Nothing
        End With
    End Sub
    ''' <summary>
    ''' A reply counts only if it starts with "A". A leading "A," or "A" is removed, so "A,1.23"
    ''' gives "1.23".
    ''' </summary>
    Private Function GetVersion() As String
        Dim szResult As String
        szResult = SendGNetCmd("V", False, False, 3000)
        If Not szResult Is Nothing AndAlso szResult.StartsWith("A") Then
            If szResult.StartsWith("A,") Then
                szResult = Mid(szResult, 3)
            Else
                szResult = Mid(szResult, 2)
            End If
        Else
            szResult = Nothing
        End If
        Return szResult
    End Function
    ''' <summary>
    ''' Sends "C", the two-digit hex address, a comma and the two-digit hex value, followed by a
    ''' checksum. Address &amp;HD1 with value &amp;H06 sends "CD1,06" plus "5B", since C, D, 1,
    ''' comma, 0 and 6 sum to &amp;H15B. Success means the reply starts with "A".
    ''' </summary>
    Private Function SetRegister(ByVal bAddress As Byte, ByVal bValue As Byte) As Boolean
        Dim bResult As Boolean = False
        Dim szAddress As String
        Dim szRegisterValue As String
        Dim szResult As String
        szAddress = bAddress.ToString("X").PadLeft(2, "0")
        szRegisterValue = bValue.ToString("X").PadLeft(2, "0")
        szResult = SendGNetCmd("C" & szAddress & "," & szRegisterValue, True, False, 3000)
        If Not szResult Is Nothing AndAlso szResult.StartsWith("A") Then
            bResult = True
        End If
        Return bResult
    End Function

#End Region

#Region "GUI"
    ''' <summary>
    ''' Uses the text "V" command, the same probe btnOpen_Click uses.
    ''' </summary>
    Private Sub btnGetVersion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetVersion.Click
        Dim szVersion As String
        szVersion = GetVersion()
        If Not szVersion Is Nothing Then
            ShowMsg("Get Version OK: " & szVersion)
        Else
            ShowMsg("Get Version Fail")
        End If
    End Sub

    ''' <summary>
    ''' Writes &amp;HFF to register &amp;HD3. btnRS232_Click writes &amp;H00 to the same register.
    ''' </summary>
    Private Sub btnOneWire_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOneWire.Click
        If SetRegister(&HD3S, &HFFS) Then
            ShowMsg("Set One Wire Mode OK")
        Else
            ShowMsg("Set One Wire Mode Fail")
        End If
    End Sub

    Private Sub btnRS232_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRS232.Click
        If SetRegister(&HD3S, &H0S) Then
            ShowMsg("Set RS232 Mode OK")
        Else
            ShowMsg("Set RS232 Mode Fail")
        End If
    End Sub

    ''' <summary>
    ''' Writes the selected item's RegisterValue to register &amp;HD1. The open port keeps its
    ''' current rate.
    ''' </summary>
    Private Sub btnSetBaudrate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetBaudrate.Click
        Dim oBaudrateItem As BaudrateItem
        oBaudrateItem = CType(Me.cboBaudrate.SelectedItem, BaudrateItem)
        If Not oBaudrateItem Is Nothing Then
            If SetRegister(&HD1S, oBaudrateItem.RegisterValue) Then
                ShowMsg("Set Baudrate OK! New baudrate will be used on the next time power on.")
            Else
                ShowMsg("Set Baudrate Fail")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes &amp;HFF to register &amp;H88. btnLSBFirst_Click writes &amp;H00 to the same
    ''' register.
    ''' </summary>
    Private Sub btnMSBFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMSBFirst.Click
        If SetRegister(&H88S, &HFFS) Then
            ShowMsg("Set Output Order to MSB First OK")
        Else
            ShowMsg("Set Output Order to MSB First Fail")
        End If
    End Sub

    Private Sub btnLSBFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLSBFirst.Click
        If SetRegister(&H88S, &H0S) Then
            ShowMsg("Set Output Order to LSB First OK")
        Else
            ShowMsg("Set Output Order to LSB First Fail")
        End If
    End Sub
#End Region

End Class
