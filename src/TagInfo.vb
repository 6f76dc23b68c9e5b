' Holds one tag reading whose fields are set once by the constructor and stay read-only, and
' renders it as a comma-separated line of EPC, frequency and RSSI.
Imports Microsoft.VisualBasic
Imports System

Public Class TagInfo
    Public ReadOnly Address As Integer
    Public ReadOnly Index As Integer
    Public ReadOnly RSSI As Integer
    Public ReadOnly FrequencyKHz As Integer
    Public ReadOnly EPC As String
    Public ReadOnly ChannelNumber As Integer

    Public Sub New(ByVal iAddress As Integer, ByVal iIndex As Integer, ByVal iRSSI As Integer, ByVal iFrequencyKHz As Integer, ByVal szEPC As String, ByVal iChannelNumber As Integer)
        Address = iAddress
        Index = iIndex
        RSSI = iRSSI
        FrequencyKHz = iFrequencyKHz
        EPC = szEPC
        ChannelNumber = iChannelNumber
    End Sub

    Overrides Function ToString() As String
        Dim SB As New System.Text.StringBuilder
        SB.Append(EPC)
        SB.Append(",")
        ' The / operator divides as Double, so a FrequencyKHz of 915250 gives 915.25, which the
        ' "0.000" format writes as "915.250" using the current culture's decimal separator.
        SB.Append(Format(FrequencyKHz / 1000, "0.000"))
        SB.Append(",")
        SB.Append(CStr(RSSI))
        Return SB.ToString
    End Function

End Class
