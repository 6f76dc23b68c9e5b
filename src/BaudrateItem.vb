''' <summary>
''' A speed the combos offer: the baud rate and the value the reader's baud rate register takes
''' for it. ToString gives the speed in digits, the text the combos show and the settings keep. The
''' IsDefault argument marks the list's default entry, and nothing reads it back.
''' </summary>
Public Class BaudrateItem
    Public ReadOnly RegisterValue As Byte
    Public ReadOnly Baudrate As Integer

    Public Sub New(ByVal bRegisterValue As Byte, ByVal iBaudrate As Integer)
        Me.New(False, bRegisterValue, iBaudrate)
    End Sub

    Public Sub New(ByVal bIsDefault As Boolean, ByVal bRegisterValue As Byte, ByVal iBaudrate As Integer)
        RegisterValue = bRegisterValue
        Baudrate = iBaudrate
    End Sub

    Overrides Function ToString() As String
        Return CStr(Baudrate)
    End Function

End Class

''' <summary>
''' The Auto entry: its Baudrate is 0, so btnOpen_Click tries every speed, and ToString gives its
''' text.
''' </summary>
Public Class BaudrateAutoItem
    Inherits BaudrateItem
    Private ReadOnly m_szText As String

    Public Sub New(ByVal bIsDefault As Boolean, ByVal szText As String)
        MyBase.New(bIsDefault, 0, 0)
        m_szText = szText
    End Sub

    Overrides Function ToString() As String
        Return m_szText
    End Function

End Class
