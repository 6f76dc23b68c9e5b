' Stand-in for System.IO.Ports.SerialPort and the 1-Wire tag reader on its far end. Mono's
' SerialPort cannot serve this program: setting ReceivedBytesThreshold throws
' NotImplementedException, Open on a pseudo-terminal fails with "Inappropriate ioctl for device",
' and DataReceived is never raised. Nor is there a reader here, it is a device. So this class is
' both: the port COM1 and a plain reader behind it, which answers the program's commands and sends
' what is typed at its console while a port is open:
'   tag HEX       outputs a tag as the reader's registers say: over RS232 as STX HEX CR (its bytes
'                 reversed when the order is LSB first), or on the 1-Wire bus, printed here only
'   HEX bytes     any other line is sent to the port as those bytes ("1B" is ESC, for example)
' It has only the members the program calls, and ReaderInput, which takes one such line.
Namespace Global.System.IO.Ports

    Public Class SerialPort
        Inherits System.ComponentModel.Component

        Private Const READER_PORT As String = "COM1"
        Private Const READER_VERSION As String = "STANDIN 1.0"
        Private Const READER_ADDRESS As Byte = 1
        Private Const STX As Byte = &H2
        Private Const CR As Byte = &HD
        Private Const SOH As Byte = &H1
        Private Const ACK As Byte = &H6
        Private Const NAK As Byte = &H15
        Private Const REGISTER_INTERFACE As Integer = &HD3
        Private Const REGISTER_ORDER As Integer = &H88
        Private Const REGISTER_BAUDRATE As Integer = &HD1

        Private Shared s_oOpenPort As SerialPort
        Private Shared s_oConsoleThread As System.Threading.Thread

        Private ReadOnly m_oRxQueue As New Queue(Of Byte)
        Private m_bIsOpen As Boolean
        Private m_iReaderBaudrate As Integer
        Private ReadOnly m_bRegisters(0 To 255) As Byte

        Public Event DataReceived As SerialDataReceivedEventHandler

        Public Property PortName As String
        Public Property BaudRate As Integer
        Public Property Parity As Parity
        Public Property DataBits As Integer
        Public Property StopBits As StopBits
        Public Property Handshake As Handshake
        Public Property ReadTimeout As Integer
        Public Property WriteTimeout As Integer
        Public Property ReceivedBytesThreshold As Integer

        Public Sub New(ByVal oContainer As System.ComponentModel.IContainer)
            oContainer.Add(Me)
            ' RS232 output, MSB first, 19200.
            m_bRegisters(REGISTER_INTERFACE) = &H0
            m_bRegisters(REGISTER_ORDER) = &HFF
            m_bRegisters(REGISTER_BAUDRATE) = &HFF
        End Sub

        Public Shared Function GetPortNames() As String()
            Return New String() {READER_PORT}
        End Function

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return m_bIsOpen
            End Get
        End Property

        ''' <summary>
        ''' Opens COM1 and no other name. The reader's speed is read here: READER_BAUDRATE, or 19200.
        ''' </summary>
        Public Sub Open()
            If m_bIsOpen Then
                Throw New InvalidOperationException("The port is already open.")
            End If
            If PortName <> READER_PORT Then
                Throw New System.IO.IOException("The port '" & PortName & "' does not exist.")
            End If
            m_iReaderBaudrate = CInt(If(Environment.GetEnvironmentVariable("READER_BAUDRATE"), "19200"))
            m_bIsOpen = True
            s_oOpenPort = Me
            If s_oConsoleThread Is Nothing Then
                s_oConsoleThread = New System.Threading.Thread(AddressOf ReadConsole)
                s_oConsoleThread.IsBackground = True
                s_oConsoleThread.Start()
            End If
        End Sub

        Public Sub Close()
            m_bIsOpen = False
            If s_oOpenPort Is Me Then
                s_oOpenPort = Nothing
            End If
        End Sub

        Public ReadOnly Property BytesToRead As Integer
            Get
                SyncLock m_oRxQueue
                    Return m_oRxQueue.Count
                End SyncLock
            End Get
        End Property

        Public Sub DiscardInBuffer()
            SyncLock m_oRxQueue
                m_oRxQueue.Clear()
            End SyncLock
        End Sub

        ''' <summary>
        ''' Takes up to iCount waiting bytes and returns how many it took.
        ''' </summary>
        Public Function Read(ByVal bBuffer() As Byte, ByVal iOffset As Integer, ByVal iCount As Integer) As Integer
            Dim iRead As Integer = 0
            SyncLock m_oRxQueue
                Do While iRead < iCount AndAlso m_oRxQueue.Count > 0
                    bBuffer(iOffset + iRead) = m_oRxQueue.Dequeue()
                    iRead = iRead + 1
                Loop
            End SyncLock
            Return iRead
        End Function

        ''' <summary>
        ''' The reader hears a command only at its own speed. Each Write of the program holds one
        ''' whole command: an ASCII one (STX text CR) or a binary frame (SOH ...).
        ''' </summary>
        Public Sub Write(ByVal bBuffer() As Byte, ByVal iOffset As Integer, ByVal iCount As Integer)
            If Not m_bIsOpen Then
                Throw New InvalidOperationException("The port is closed.")
            End If
            If BaudRate <> m_iReaderBaudrate OrElse iCount < 1 Then
                Exit Sub
            End If
            Dim bCommand(0 To iCount - 1) As Byte
            Array.Copy(bBuffer, iOffset, bCommand, 0, iCount)
            If bCommand(0) = STX AndAlso bCommand(iCount - 1) = CR Then
                Send(System.Text.Encoding.ASCII.GetBytes(Chr(STX) & AnswerText(System.Text.Encoding.ASCII.GetString(bCommand, 1, iCount - 2)) & Chr(CR)))
            ElseIf bCommand(0) = SOH Then
                AnswerFrame(bCommand)
            End If
        End Sub

        ''' <summary>
        ''' "V" gives the version. "C" address "," value and a checksum, all hex, sets a register;
        ''' the checksum is the sum of the command's character codes mod 256.
        ''' </summary>
        Private Function AnswerText(ByVal szCommand As String) As String
            If szCommand = "V" Then
                Return "A," & READER_VERSION
            End If
            If szCommand.Length = 8 AndAlso szCommand.StartsWith("C") AndAlso szCommand.Substring(3, 1) = "," Then
                Dim iSum As Integer = 0
                For Each chChar As Char In szCommand.Substring(0, 6)
                    iSum = (iSum + AscW(chChar)) And &HFF
                Next
                Dim bCommand() As Byte = HexBytes(szCommand.Substring(1, 2) & szCommand.Substring(4, 4))
                If bCommand(2) = iSum Then
                    m_bRegisters(bCommand(0)) = bCommand(1)
                    Console.WriteLine("register " & szCommand.Substring(1, 2) & " = " & szCommand.Substring(4, 2))
                    Return "A"
                End If
            End If
            Return "N"
        End Function

        ''' <summary>
        ''' A frame is SOH, address, function, length, data, CRC high, CRC low. A frame with a bad
        ''' CRC gets no answer; the answer comes from the reader's own address.
        ''' </summary>
        Private Sub AnswerFrame(ByVal bFrame() As Byte)
            If bFrame.Length < 6 OrElse bFrame.Length <> 6 + bFrame(3) Then
                Exit Sub
            End If
            Dim iCRC As Integer = CRC16(bFrame, 1, bFrame.Length - 3)
            If iCRC <> (CInt(bFrame(bFrame.Length - 2)) << 8 Or bFrame(bFrame.Length - 1)) Then
                Exit Sub
            End If
            Dim bData(0 To bFrame(3) - 1) As Byte
            Array.Copy(bFrame, 4, bData, 0, bData.Length)
            Dim bAnswer As Byte = ACK
            Dim bReply() As Byte = New Byte() {}
            Select Case bFrame(2)
                Case &H1
                    bReply = System.Text.Encoding.ASCII.GetBytes(READER_VERSION & Chr(0))
                Case &H3F
                    If bData.Length = 1 Then
                        Console.WriteLine("mode = " & BitConverter.ToString(bData))
                    Else
                        bAnswer = NAK
                    End If
                Case &H2B
                    If bData.Length = 8 Then
                        Console.WriteLine("key = " & BitConverter.ToString(bData).Replace("-", ""))
                    Else
                        bAnswer = NAK
                    End If
                Case Else
                    bAnswer = NAK
            End Select
            Dim bOut(0 To 5 + bReply.Length) As Byte
            bOut(0) = SOH
            bOut(1) = READER_ADDRESS
            bOut(2) = bAnswer
            bOut(3) = CByte(bReply.Length)
            Array.Copy(bReply, 0, bOut, 4, bReply.Length)
            iCRC = CRC16(bOut, 1, bOut.Length - 3)
            bOut(bOut.Length - 2) = CByte(iCRC >> 8)
            bOut(bOut.Length - 1) = CByte(iCRC And &HFF)
            Send(bOut)
        End Sub

        ''' <summary>
        ''' CRC-16, reflected polynomial &amp;HA001, preset &amp;HFFFF.
        ''' </summary>
        Private Shared Function CRC16(ByVal bBuffer() As Byte, ByVal iOffset As Integer, ByVal iCount As Integer) As Integer
            Dim iCRC As Integer = &HFFFF
            For iIndex As Integer = iOffset To iOffset + iCount - 1
                iCRC = iCRC Xor bBuffer(iIndex)
                For iBit As Integer = 0 To 7
                    If (iCRC And 1) = 1 Then
                        iCRC = (iCRC >> 1) Xor &HA001
                    Else
                        iCRC = iCRC >> 1
                    End If
                Next
            Next
            Return iCRC
        End Function

        ''' <summary>
        ''' One line of the reader's console: "tag HEX", or hex bytes to send as they are.
        ''' </summary>
        Public Sub ReaderInput(ByVal szLine As String)
            If szLine.StartsWith("tag ") Then
                Dim bTag() As Byte = HexBytes(szLine.Substring(4))
                If m_bRegisters(REGISTER_ORDER) = 0 Then
                    Array.Reverse(bTag)
                End If
                Dim szTag As String = BitConverter.ToString(bTag).Replace("-", "")
                If m_bRegisters(REGISTER_INTERFACE) = &HFF Then
                    Console.WriteLine("1-Wire: " & szTag)
                Else
                    Send(System.Text.Encoding.ASCII.GetBytes(Chr(STX) & szTag & Chr(CR)))
                End If
            Else
                Send(HexBytes(szLine))
            End If
        End Sub

        Private Shared Function HexBytes(ByVal szHex As String) As Byte()
            szHex = szHex.Replace(" ", "")
            Dim bResult(0 To szHex.Length \ 2 - 1) As Byte
            For iIndex As Integer = 0 To bResult.Length - 1
                bResult(iIndex) = Convert.ToByte(szHex.Substring(iIndex * 2, 2), 16)
            Next
            Return bResult
        End Function

        ''' <summary>
        ''' Queues what the reader sends and raises DataReceived on a worker thread, as a real port
        ''' does.
        ''' </summary>
        Private Sub Send(ByVal bBytes() As Byte)
            SyncLock m_oRxQueue
                For Each bByte As Byte In bBytes
                    m_oRxQueue.Enqueue(bByte)
                Next
            End SyncLock
            System.Threading.ThreadPool.QueueUserWorkItem(Sub(oState) RaiseEvent DataReceived(Me, Nothing))
        End Sub

        Private Shared Sub ReadConsole()
            Dim szLine As String = Console.ReadLine()
            Do Until szLine Is Nothing
                Dim oPort As SerialPort = s_oOpenPort
                If Not oPort Is Nothing Then
                    Try
                        oPort.ReaderInput(szLine.Trim())
                    Catch ex As Exception
                        Console.WriteLine(ex.Message)
                    End Try
                End If
                szLine = Console.ReadLine()
            Loop
        End Sub

    End Class

End Namespace
