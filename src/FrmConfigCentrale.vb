' Lets the user list, add, update and delete rows of the Centrali table, each holding a station
' number, a port and a description. The list view is reloaded from the database on load and after
' every save or delete. Selecting a row copies its values into the edit boxes. Save writes the
' boxes back to the row keyed by that number. Any save or delete sets _Modifiche, which makes
' closing show a restart notice.
Imports SW700NETClient.Conv

Public Class FrmConfigCentrale

    ''' <summary>
    ''' Set only after a save or delete completes; CmdChiudi_Click reads it to decide whether to ask
    ''' for a restart.
    ''' </summary>
    Dim _Modifiche As Boolean = False

    Private Sub FrmConfigCentrale_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        RiempiLista()

    End Sub

    Private Sub RiempiLista()
        Try

            ' If opening the recordset throws, the list keeps its old rows and the error is only
            ' traced.
            Using rs As New TCSDB.Recordset(MainCn, "SELECT * FROM Centrali ORDER BY NumeroCentrale", False, True)

                ListaCentrali.Items.Clear()

                While Not rs.EOF
                    ' Column order is number, then port (subitem 1), then description (subitem 2).
                    ' ListaCentrali_SelectedIndexChanged reads these same indices, so they must
                    ' stay in step.
                    With ListaCentrali.Items.Add(String.Format("{0}", rs.FieldsInt("NumeroCentrale")))
                        .SubItems.Add(String.Format("{0}", rs.FieldsInt("Porta")))
                        .SubItems.Add(rs.FieldsStr("Descrizione"))
                    End With
                    rs.MoveNext()
                End While
            End Using

            Globale.ColoraLista(ListaCentrali)

        Catch ex As Exception
            ClTrace.PutMessage("RiempiLista", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub

    Private Sub ListaCentrali_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListaCentrali.SelectedIndexChanged
        Try
            ' The event also fires when the selection is cleared; the boxes then keep their last
            ' values.
            If ListaCentrali.SelectedIndices.Count = 0 Then Exit Sub

            TxtNumero.Text = ListaCentrali.SelectedItems(0).Text
            TxtPorta.Text = ListaCentrali.SelectedItems(0).SubItems(1).Text
            TxtDescrizione.Text = ListaCentrali.SelectedItems(0).SubItems(2).Text
        Catch ex As Exception
            ClTrace.PutMessage("ListaCentrali_SelectedIndexChanged", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub

    Private Sub CmdElimina_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdElimina.Click
        Try
            If ListaCentrali.SelectedIndices.Count = 0 Then
                MessageBox.Show(ResMan.GetString("NO_SEL_ITEM"), ResMan.GetString("ATTENTION"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' The number comes from the selected list row, not from TxtNumero, so unsaved edits in
            ' the box do not change what is deleted.
            Dim Numero As Integer = ToInt32(ListaCentrali.SelectedItems(0).Text)

            If MessageBox.Show(String.Format(ResMan.GetString("STATION_DEL"), Numero), ResMan.GetString("QUESTION"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub

            ' Removes the station and every Eventi and Sensori row carrying the same number, each
            ' as a separate statement.
            MainCn.Execute(String.Format("DELETE FROM Centrali WHERE NumeroCentrale = {0}", Numero))
            MainCn.Execute(String.Format("DELETE FROM Eventi WHERE NumeroCentrale = {0}", Numero))
            MainCn.Execute(String.Format("DELETE FROM Sensori WHERE NumeroCentrale = {0}", Numero))
            _Modifiche = True

            RiempiLista()
        Catch ex As Exception
            ClTrace.PutMessage("CmdElimina_Click", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub

    Private Sub CmdMemo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdMemo.Click
        Try
            ' Number and port must both convert to values above zero, so "0" or "-3" is rejected
            ' before anything is written.
            If Not ToInt32(TxtNumero.Text) > 0 Then
                MessageBox.Show(ResMan.GetString("STATION_NOTVALID"), ResMan.GetString("ATTENTION"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                TxtNumero.Focus()
                Exit Sub
            End If

            If Not ToInt32(TxtPorta.Text) > 0 Then
                MessageBox.Show(ResMan.GetString("COMPORT_NOTVALID"), ResMan.GetString("ATTENTION"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                TxtPorta.Focus()
                Exit Sub
            End If

            Dim Numero As Integer = ToInt32(TxtNumero.Text)
            ' Acts as an upsert. If no row has this number, AddNew creates one; otherwise the
            ' existing row is overwritten. Online is reset to 0 on every save.
            Using rs As New TCSDB.Recordset(MainCn, String.Format("SELECT * FROM Centrali WHERE NumeroCentrale = {0}", Numero), True, True)
                If rs.EOF Then rs.AddNew()

                rs("NumeroCentrale") = Numero
                rs("Porta") = ToInt32(TxtPorta.Text)
                rs("Descrizione") = TxtDescrizione.Text
                rs("Online") = 0
                rs.Update()

                _Modifiche = True
            End Using

            RiempiLista()
        Catch ex As Exception
            ClTrace.PutMessage("CmdMemo_Click", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub

    Private Sub CmdChiudi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdChiudi.Click
        If _Modifiche Then
            MessageBox.Show(ResMan.GetString("APP_RESTART"), "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        Me.Close()
    End Sub

End Class
