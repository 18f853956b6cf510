Namespace Global.TCS
''' <summary>
''' Base form. SaveSize keeps the size of the form, SavePosition its position and SaveList the
''' column widths of its lists, per form name, from one closing to the next loading.
''' </summary>
Public Class TCSForm2008
    Inherits Form

    Public Property SaveSize As Boolean
    Public Property SavePosition As Boolean
    Public Property SaveList As Boolean

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' Settings are stored per ProductName and form Name. A missing setting gives "", which
        ' splits into one part and fails the length check, so the designer size stays.
        Dim b() As String = GetSetting(Application.ProductName, Me.Name, "Size", "").Split(";"c)
        If SaveSize And b.Length = 2 Then Me.Size = New Size(CInt(b(0)), CInt(b(1)))
        b = GetSetting(Application.ProductName, Me.Name, "Position", "").Split(";"c)
        If SavePosition And b.Length = 2 Then
            ' Without a Manual StartPosition, the form's start position would override the
            ' restored Location.
            Me.StartPosition = FormStartPosition.Manual
            Me.Location = New Point(CInt(b(0)), CInt(b(1)))
        End If
        If SaveList Then
            For Each lst As ListView In Liste(Me)
                For Each col As ColumnHeader In lst.Columns
                    ' Each width is keyed by the list's Name followed by the column index, for
                    ' example "LvEventi0". The current width is the default.
                    col.Width = CInt(GetSetting(Application.ProductName, Me.Name, lst.Name & col.Index, col.Width.ToString()))
                Next
            Next
        End If
        ' The base OnLoad runs after the restore, so Load handlers already see the saved size,
        ' position and widths.
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        ' Size and position are saved only in the Normal state, so a minimized or maximized window
        ' does not overwrite the last normal bounds. Column widths are saved in every state.
        If Me.WindowState = FormWindowState.Normal Then
            If SaveSize Then SaveSetting(Application.ProductName, Me.Name, "Size", String.Format("{0};{1}", Width, Height))
            If SavePosition Then SaveSetting(Application.ProductName, Me.Name, "Position", String.Format("{0};{1}", Left, Top))
        End If
        If SaveList Then
            For Each lst As ListView In Liste(Me)
                For Each col As ColumnHeader In lst.Columns
                    SaveSetting(Application.ProductName, Me.Name, lst.Name & col.Index, col.Width.ToString())
                Next
            Next
        End If
        MyBase.OnFormClosing(e)
    End Sub

    ''' <summary>
    ''' Searches depth first through all child controls, so lists inside panels or tabs are
    ''' included.
    ''' </summary>
    Private Function Liste(ByVal parent As Control) As List(Of ListView)
        Dim res As New List(Of ListView)
        For Each c As Control In parent.Controls
            If TypeOf c Is ListView Then res.Add(DirectCast(c, ListView))
            res.AddRange(Liste(c))
        Next
        Return res
    End Function

End Class
End Namespace
