''' <summary>
''' Maintains the users who receive e-mail and the event types each one is enabled for, stored in
''' the EMail and EventiAbilitati tables. On load it fills one list with users and addresses, and
''' another with event types numbered from 1. Selecting a user copies the name and address into the
''' text boxes and checks that user's stored events. Saving validates the input, inserts or updates
''' the EMail row, replaces the user's EventiAbilitati rows with the checked events, then reloads
''' the list and reselects that user. Errors are sent to ClTrace and not rethrown.
''' </summary>
Public Class FrmConfigEMail

    Private Sub FrmConfigEMail_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TxtNomeUtente.Text = ""
        TxtEmail.Text = ""
        EstraiDatiUtenti()
        EstraiEventi()
    End Sub

    ''' <summary>
    ''' Rebuilds ListaUser from scratch, with the user name as item text and the address as subitem
    ''' 1, which EstraiDettaglioUtente reads back.
    ''' </summary>
    Private Sub EstraiDatiUtenti()

        Try
            Using rs As New TCSDB.Recordset(MainCn, "SELECT * FROM EMail ORDER BY Utente", False, True)
                ListaUser.Items.Clear()
                Do Until rs.EOF
                    Dim it As ListViewItem = ListaUser.Items.Add(rs.FieldsStr("Utente"))
                    it.SubItems.Add(rs.FieldsStr("EMail"))
                    rs.MoveNext()
                Loop
            End Using

            Globale.ColoraLista(ListaUser)

        Catch ex As Exception
            ClTrace.PutMessage("EstraiDatiUtenti", ex.Message, ClTrace.LevelEnum.Errors)
        End Try

    End Sub

    Private Sub EstraiEventi()

        Try
            ListaEventi.Items.Clear()
            ' TipiEvento is read from index 1 to Count, and each item's text is that index as a
            ' string. With three types the items are "1", "2" and "3". Saved TipoEvento values are
            ' matched against these texts.
            For i As Integer = 1 To Globale.TipiEvento.Count
                Dim it As ListViewItem = ListaEventi.Items.Add(i.ToString())
                it.SubItems.Add(Globale.TipiEvento(i).Descrizione)
            Next

            Globale.ColoraLista(ListaEventi)

        Catch ex As Exception
            ClTrace.PutMessage("EstraiEventi", ex.Message, ClTrace.LevelEnum.Errors)
        End Try

    End Sub


    Private Sub ListaUser_ColumnReordered(sender As Object, e As ColumnReorderedEventArgs) Handles ListaUser.ColumnReordered
        Globale.ColoraLista(ListaUser)
    End Sub

    ''' <summary>
    ''' The handler only loads details when an item is selected. This matters because the event also
    ''' fires when a selection is cleared.
    ''' </summary>
    Private Sub ListaUser_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListaUser.SelectedIndexChanged
        If ListaUser.Items.Count > 0 Then
            If ListaUser.SelectedItems.Count = 0 Then Exit Sub
            EstraiDettaglioUtente()
        End If
    End Sub

    Private Sub EstraiDettaglioUtente()

        Try
            ' The text boxes are filled from the list row rather than from the database, so only
            ' the enabled events are queried.
            TxtNomeUtente.Text = ListaUser.SelectedItems(0).Text
            TxtEmail.Text = ListaUser.SelectedItems(0).SubItems(1).Text
            ' Doubling single quotes keeps a name such as O'Neil inside the SQL string literal as
            ' O''Neil.
            Using rs As New TCSDB.Recordset(MainCn, String.Format("SELECT * FROM EventiAbilitati WHERE Utente = '{0}' ORDER BY TipoEvento", TxtNomeUtente.Text.Replace("'", "''")), False, True)
                ' The old checks are cleared first, so events from the previously selected user do
                ' not remain checked.
                AzzeraSelezioneEventi()
                Do Until rs.EOF
                    For Each it As ListViewItem In ListaEventi.Items
                        ' Each row is matched as text. TipoEvento 3 checks the item whose text is
                        ' "3". Rows with no matching item are skipped.
                        If it.Text = rs.FieldsStr("TipoEvento") Then
                            it.Checked = True
                            Exit For
                        End If
                    Next

                    rs.MoveNext()
                Loop
            End Using


        Catch ex As Exception
            ClTrace.PutMessage("EstraiDettaglioUtente", ex.Message, ClTrace.LevelEnum.Errors)
        End Try

    End Sub

    Private Sub AzzeraSelezioneEventi()
        ' Unchecking an item removes it from CheckedItems. Walking backwards keeps the remaining
        ' indexes valid, whereas a forward loop would skip items.
        For i As Integer = ListaEventi.CheckedItems.Count - 1 To 0 Step -1
            ListaEventi.CheckedItems(i).Checked = False
        Next
    End Sub

    Private Sub TxtNomeUtente_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtNomeUtente.KeyPress
        e.KeyChar = KeyStr(e.KeyChar)
    End Sub

    Private Sub TxtEmail_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtEmail.KeyPress
        ' Spaces are swallowed by marking the key handled. Every other key goes through KeyStr, as
        ' in the name box.
        If e.KeyChar = " " Then
            e.Handled = True
        Else
            e.KeyChar = KeyStr(e.KeyChar)
        End If
    End Sub

    Private Sub CmdTestEmail_Click(sender As Object, e As EventArgs) Handles CmdTestEmail.Click
        EMailEngine.TestEMail(TxtEmail.Text.Trim(), TxtNomeUtente.Text.Trim(), ResMan.GetString("EMAIL_TEST"), ResMan.GetString("EMAIL_MSG"))
    End Sub

    Private Sub CmdMemo_Click(sender As Object, e As EventArgs) Handles CmdMemo.Click
        ' The data is saved only after validation passes. The list is reloaded and the user
        ' reselected even when the save reports failure.
        If Not ControllaDati() Then Exit Sub

        If SalvaDatiUtente() Then
            MessageBox.Show(ResMan.GetString("EMAIL_SAVED"), "Info")
        End If

        SelezionaUtenteEsaminato()

    End Sub

    Private Function ControllaDati() As Boolean

        Try
            If TxtNomeUtente.Text.Trim() = "" Then
                MessageBox.Show(ResMan.GetString("EMAIL_NAME_MISS"), "Info", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                TxtNomeUtente.Focus()
                Return False
            End If

            If TxtEmail.Text.Trim() = "" Then
                MessageBox.Show(ResMan.GetString("EMAIL_ADDR_MISS"), "Info", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                TxtEmail.Focus()
                Return False
            End If

            ' A trimmed name that matches an existing user means the save will overwrite that
            ' user. Answering Yes proceeds, and No returns focus to the name box.
            For Each it As ListViewItem In ListaUser.Items
                If it.Text = TxtNomeUtente.Text.Trim() Then
                    If MessageBox.Show(String.Format(ResMan.GetString("EMAIL_UPDATE"), TxtNomeUtente.Text), ResMan.GetString("QUESTION"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        Exit For
                    Else
                        TxtNomeUtente.Focus()
                        Return False
                    End If
                End If
            Next

            Return True

        Catch ex As Exception
            ClTrace.PutMessage("ControllaDati", ex.Message, ClTrace.LevelEnum.Errors)
            Return False

        End Try
    End Function

    Private Function SalvaDatiUtente() As Boolean

        Try
            ' This acts as an upsert. If no row exists for the name, AddNew creates one, and the
            ' same assignments then fill either the new or the existing row.
            Using rs As New TCSDB.Recordset(MainCn, String.Format("SELECT * FROM EMail WHERE Utente = '{0}'", TxtNomeUtente.Text.Replace("'", "''").Trim()), True, True)

                If rs.EOF Then rs.AddNew()

                rs("Utente") = TxtNomeUtente.Text.Trim()
                rs("EMail") = TxtEmail.Text.Trim()
                rs.Update()
            End Using

            ' The user's enabled events are fully replaced. Deleting every old row first means
            ' that unchecked events disappear and re-checked ones are not duplicated.
            MainCn.Execute(String.Format("DELETE FROM EventiAbilitati WHERE Utente = '{0}'", TxtNomeUtente.Text.Replace("'", "''").Trim()))

            Using rs As New TCSDB.Recordset(MainCn, String.Format("SELECT * FROM EventiAbilitati WHERE Utente = '{0}'", TxtNomeUtente.Text.Replace("'", "''").Trim()), True, True)

                For Each it As ListViewItem In ListaEventi.CheckedItems
                    rs.AddNew()
                    rs("Utente") = TxtNomeUtente.Text.Trim()
                    ' The item text is the event index from EstraiEventi, so it converts to a
                    ' number. For example, "2" is stored as 2.
                    rs("TipoEvento") = CLng(it.Text)
                    rs.Update()
                Next
            End Using

            Return True

        Catch ex As Exception
            ClTrace.PutMessage("SalvaDatiUtente", ex.Message, ClTrace.LevelEnum.Errors)
            Return False

        End Try

    End Function

    Private Sub SelezionaUtenteEsaminato()

        ' The list is reloaded first so that a newly added user is present. Selecting that user
        ' then raises SelectedIndexChanged, which reloads the checks from what was just saved.
        EstraiDatiUtenti()

        Try
            For Each it As ListViewItem In ListaUser.Items
                If it.Text = TxtNomeUtente.Text.Trim() Then
                    it.Selected = True
                    it.EnsureVisible()
                    Exit For
                End If
            Next

        Catch ex As Exception
            ClTrace.PutMessage("SelezionaUtenteEsaminato", ex.Message, ClTrace.LevelEnum.Errors)
        End Try

    End Sub

    Private Sub CmdElimina_Click(sender As Object, e As EventArgs) Handles CmdElimina.Click

        Try

            If ListaUser.SelectedItems.Count = 0 Then Exit Sub

            If MessageBox.Show(String.Format(ResMan.GetString("EMAIL_DELETE"), ListaUser.SelectedItems(0).Text),
                                             ResMan.GetString("QUESTION"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If

            ' Both the user row and that user's enabled events are removed, so no orphaned
            ' EventiAbilitati rows remain. The text boxes and checks are left as they were.
            MainCn.Execute(String.Format("DELETE FROM EMail WHERE Utente='{0}'", ListaUser.SelectedItems(0).Text.Replace("'", "''")))
            MainCn.Execute(String.Format("DELETE FROM EventiAbilitati WHERE Utente='{0}'", ListaUser.SelectedItems(0).Text.Replace("'", "''")))

            EstraiDatiUtenti()

        Catch ex As Exception
            ClTrace.PutMessage("CmdElimina_Click", ex.Message, ClTrace.LevelEnum.Errors)
        End Try

    End Sub

    Private Sub CmdChiudi_Click(sender As Object, e As EventArgs) Handles CmdChiudi.Click
        Me.Close()
    End Sub
End Class
