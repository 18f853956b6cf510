<System.Runtime.Remoting.Contexts.Synchronization()> _
Public Class CE700Proto
    Public Const STX As Byte = &HFF
    Public Const ETX As Byte = 3
    Public Const EOT As Byte = 4
    Public Const ACK As Byte = 6
    Public Const NAK As Byte = &H15
    Dim NewProto As Boolean
    Private Function ReadCom() As Integer
        Try
            Return Porta.ReadByte
        Catch ex As Exception
            Return -1
        End Try
    End Function
    Private Porta As System.IO.Ports.SerialPort

    Private SendBuf(1000) As Byte
    Public Sub SendPacket(ByVal dest As Byte, ByVal msg As String, ByVal sz As Integer)
        Porta.DiscardInBuffer()
        SendBuf(0) = STX
        SendBuf(1) = dest
        SendBuf(2) = CByte(sz)
        Dim cs As Byte = SendBuf(1) Xor SendBuf(2)
        Dim st As Integer = 3
        For i As Integer = 0 To sz - 1
            SendBuf(st) = CByte(Asc(msg.Chars(i)))
            cs = cs Xor SendBuf(st)
            st += 1
        Next
        SendBuf(st) = cs
        st += 1
        Porta.Write(SendBuf, 0, st)
    End Sub

    Private Sub SendACKorNAK(ByVal dest As Byte, ByVal Tipo As Byte)
        SendPacket(dest, Chr(Tipo), 1)
    End Sub

    Private Function WaitForPacket(ByRef dest As Byte, ByRef buf As String, ByRef sz As Integer) As Integer
        Dim ch As Integer
        Dim it As Integer = 0
        Do
            it += 1
            If it > 50 Then Return -2
            ch = ReadCom()
            If ch < 0 Then Return -3
        Loop While ch <> STX
        ch = ReadCom()
        If ch < 0 Then Return -5
        dest = CByte(ch)
        Dim cs As Byte = CByte(ch)
        ch = ReadCom()
        If ch < 0 Then Return -6
        If ch > sz Then Return -7
        sz = ch
        cs = CByte(cs Xor ch)
        buf = ""
        For it = 1 To sz
            ch = ReadCom()
            If ch < 0 Then Return -8
            buf += Chr(ch)
            cs = CByte(cs Xor ch)
        Next
        ch = ReadCom()
        If ch < 0 Then Return -9
        If cs <> ch Then Return -10
        Return 0
    End Function

    Public Function Selecting(ByVal dest As Byte, ByRef buf As String, ByVal sz As Integer, ByVal maxlen As Integer) _
        As Integer
        If Porta Is Nothing Then Return -1
        If Not Porta.IsOpen Then Return -1
        dest = 1
        Dim i As String = buf.Chars(0)
        SendPacket(dest, buf, sz)
        sz = maxlen
        Dim e As Integer = WaitForPacket(dest, buf, maxlen)
        If e = 0 Then If dest <> 0 Then Return -12
        Return e
    End Function

    Public Sub New(ByVal p As IO.Ports.SerialPort, ByVal np As Boolean)
        Porta = p
        NewProto = np
    End Sub

End Class
