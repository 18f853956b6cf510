' Collects timestamped trace messages in a shared in-memory queue of at most 1000 entries, which
' GetMessage drains oldest first and returns "" when empty. Each message can also be appended to
' LogRays.txt under LogPath. Messages at Errors level are shown in a message box as well. A single
' lock on the queue serialises all of this across threads.
Imports System.IO
Public Class ClTrace
    Private Shared Coda As New System.Collections.Generic.Queue(Of String)
    Public Shared LogPath As String = ""
    Public Shared TraceLevel As LevelEnum
    Public Shared LogToFile As Boolean

    Public Shared Sub PutMessage(ByVal location As String, ByVal msg As String, ByVal level As LevelEnum)
        msg = String.Format("{0}: {1}", location, msg)
        SyncLock Coda
            Dim s As String = System.String.Format("[{0}] {1}", Date.Now, msg)
            ' Every message is queued whatever its level; only the file write checks TraceLevel.
            Coda.Enqueue(s)
            If (LogToFile And LogPath <> "") Then
                Try
                    ' Lower enum values are more severe: with TraceLevel at Warnings, Errors and
                    ' Warnings are written and Verbose is not.
                    If (level <= TraceLevel) Then
                        Using writer As New StreamWriter(LogPath + "\LogRays.txt", True)
                            writer.WriteLine(s)
                            writer.Close()
                        End Using
                    End If
                Catch ex As Exception
                    ' do nothing...
                End Try
            End If
            If (level = LevelEnum.Errors) Then
                ' Shown while the lock is held, so other callers of PutMessage or GetMessage wait
                ' until it is dismissed.
                MessageBox.Show(s, "Errore", MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            End If
            ' One removal per insert caps the queue: at 1001 entries the oldest is dropped,
            ' leaving 1000.
            If (Coda.Count > 1000) Then
                Coda.Dequeue()
            End If
        End SyncLock
    End Sub

    Public Shared Function GetMessage() As String
        SyncLock Coda
            If (Coda.Count = 0) Then Return ""
            Return Coda.Dequeue()
        End SyncLock

    End Function

    Public Enum LevelEnum
        None
        Errors
        Warnings
        Verbose
        Pedantic
    End Enum
End Class
