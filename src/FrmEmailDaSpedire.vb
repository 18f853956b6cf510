''' <summary>
''' Lists the InvioEmail records whose attempt count is above 50 and lets the user reset or delete
''' the selected one. Loading the form fills the list, and each row keeps its record Id in Tag. Both
''' buttons read that Id from the first selected item to build their SQL, then refill the list.
''' Database errors in the buttons are logged through ClTrace and not shown to the user.
''' </summary>
Public Class FrmEmailDaSpedire

    Private Sub FrmEmailDaSpedire_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        RiempiListaEmail()
    End Sub

    Private Sub RiempiListaEmail()
        Dim Riga As ListViewItem
        ListaEmail.Items.Clear()

        ' The filter is strict, so a row with 51 attempts appears but one with exactly 50 does
        ' not.
        Using Rs As New TCSDB.Recordset(MainCn, "SELECT * FROM InvioEmail WHERE NrTentativi > 50 ORDER BY Id", False, True)
            While Not Rs.EOF
                Riga = ListaEmail.Items.Add(Rs.FieldsStr("Utente"))
                Riga.SubItems.Add(Rs.FieldsStr("IndirizzoEMail"))
                Riga.SubItems.Add(Rs.FieldsStr("Messaggio"))
                Riga.SubItems.Add(Rs.FieldsStr("Soggetto"))
                Riga.SubItems.Add(Rs.FieldsStr("NrTentativi"))
                ' The handlers read this Id back to target the record.
                Riga.Tag = Rs.FieldsInt("Id")

                Rs.MoveNext()
            End While
        End Using

        ColoraLista(ListaEmail)
    End Sub

    Private Sub ListaEmail_ColumnReordered(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnReorderedEventArgs) Handles ListaEmail.ColumnReordered
        ColoraLista(ListaEmail)
    End Sub

    Private Sub CmdSpedisci_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSpedisci.Click
        ' Only SelectedItems(0) is acted on below, even if more rows are selected.
        If ListaEmail.SelectedItems.Count = 0 Then
            MessageBox.Show(ResMan.GetString("EMAIL_SELECT_ITEM"), "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Try
            ' A count of 0 falls below the filter in RiempiListaEmail, so the refill removes the
            ' row from view.
            MainCn.Execute(String.Format("UPDATE InvioEMail SET NrTentativi = 0 WHERE Id = {0}", CInt(ListaEmail.SelectedItems(0).Tag)))
            RiempiListaEmail()
        Catch ex As Exception
            ClTrace.PutMessage("CmdSpedisci_Click", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub

    Private Sub CmdElimina_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdElimina.Click
        If ListaEmail.SelectedItems.Count = 0 Then
            MessageBox.Show(ResMan.GetString("EMAIL_SELECT_ITEM"), "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Try
            ' The refill then drops the deleted row from the list.
            MainCn.Execute(String.Format("DELETE * FROM InvioEMail WHERE Id = {0}", CInt(ListaEmail.SelectedItems(0).Tag)))
            RiempiListaEmail()
        Catch ex As Exception
            ClTrace.PutMessage("CmdElimina_Click", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub
End Class
