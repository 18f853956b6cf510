' Extends SerialPort with string-based reads and writes that swallow exceptions. When
' EnableDebugging is True, the text sent or received is raised through the CaratteriInviati and
' CaratteriRicevuti events. The Shadows members only replace the base ones when they are called
' through an ObdavioCom reference.
Imports System.IO.Ports

Public Class ObdavioCom
    Inherits SerialPort

    Public EnableDebugging As Boolean

    Public Event CaratteriInviati(sender As ObdavioCom, str As String)
    Public Event CaratteriRicevuti(sender As ObdavioCom, str As String)

    Public Shadows Function ReadExisting() As String
        Dim str As String = ""

        Try
            ' Reads byte by byte until the input buffer is empty, turning each byte into one
            ' character with Chr. If an exception occurs, the bytes read so far are returned and
            ' no event is raised.
            While BytesToRead > 0
                str = str & Chr(ReadByte())
            End While
            If EnableDebugging Then RaiseEvent CaratteriRicevuti(Me, str)
        Catch ex As Exception
        End Try

        Return str
    End Function

    Public Shadows Function ReadLine() As String
        Try
            Dim str As String = MyBase.ReadLine
            If EnableDebugging Then RaiseEvent CaratteriRicevuti(Me, str)
            Return str
        Catch ex As Exception
            ' Any failure, including a read timeout, returns "", which cannot be told apart from
            ' an empty line.
            Return ""
        End Try
    End Function


    Public Function Write(msg As String) As Boolean
        Dim i As Integer
        ' bin(500) gives indices 0 to 500, so messages longer than 501 characters throw inside the
        ' loop and the function returns False.
        Dim bin(500) As Byte

        Try
            For i = 0 To Len(msg) - 1
                ' Asc converts each character to its code, and CByte throws if that code does not
                ' fit in a byte. Either failure makes Write return False.
                bin(i) = CByte(Asc(msg.Chars(i)))
            Next
            MyBase.Write(bin, 0, Len(msg))
            If EnableDebugging Then RaiseEvent CaratteriInviati(Me, msg)
        Catch ex As Exception
            Write = False
            Exit Function
        End Try

        Write = True
    End Function

End Class
