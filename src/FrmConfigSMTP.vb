Imports SW700NETClient.TCSDB

Public Class FrmConfigSMTP

    ''' <summary>
    ''' Loading fills the controls from the stored configuration before the user sees the form.
    ''' </summary>
    Private Sub FrmConfigSMTP_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        EstraiDatiConfigurazione()

    End Sub

    ''' <summary>
    ''' Reads the SMTP settings from the first EMailConfig row; if the table is empty, the controls
    ''' keep their designer values. Any error is logged rather than shown, so the form still opens.
    ''' </summary>
    Private Sub EstraiDatiConfigurazione()
        Try
            Dim rs As New Recordset(MainCn, "SELECT * FROM EMailConfig", False, True)

            If Not rs.EOF Then
                TxtEMail.Text = rs.FieldsStr("EmailMittente")
                TxtMittente.Text = rs.FieldsStr("NomeMittente")
                TxtSmtp.Text = rs.FieldsStr("Smtp")

                ' Save writes -1 for authentication on, so any non-zero value counts as on.
                ' Setting the checkbox here raises ChkServer_CheckedChanged, which enables the
                ' account and password fields.
                If rs.FieldsInt("Autenticazione") <> 0 Then
                    ChkServer.Checked = True

                    TxtAccount.Text = rs.FieldsStr("NomeAccount")
                    TxtPwd.Text = rs.FieldsStr("PasswordAccount")
                    ' Both password boxes get the stored value, so saving without editing them
                    ' passes the match check in ControllaDati.
                    TxtPwd2.Text = rs.FieldsStr("PasswordAccount")
                End If
            End If
        Catch ex As Exception
            ClTrace.PutMessage("EstraiDatiConfigurazione", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub

    Private Sub ChkServer_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkServer.CheckedChanged

        If ChkServer.Checked Then
            FrameSmtp.Enabled = True
        Else
            FrameSmtp.Enabled = False
        End If

        ' The labels and text boxes copy the frame's state, so every account field is enabled or
        ' disabled along with the checkbox.
        LblAccount.Enabled = FrameSmtp.Enabled
        LblPwd.Enabled = FrameSmtp.Enabled
        LblPwd2.Enabled = FrameSmtp.Enabled
        TxtAccount.Enabled = FrameSmtp.Enabled
        TxtPwd.Enabled = FrameSmtp.Enabled
        TxtPwd2.Enabled = FrameSmtp.Enabled

    End Sub

    Private Sub TxtEMail_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtEMail.KeyPress

        ' Each typed character is replaced by whatever KeyEmail returns for it.
        e.KeyChar = KeyEmail(e.KeyChar)

    End Sub

    Private Sub TxtMittente_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtMittente.KeyPress, _
                                                                                                                TxtAccount.KeyPress

        e.KeyChar = KeyStr(e.KeyChar)

    End Sub

    Private Sub TxtSmtp_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtSmtp.KeyPress, _
                                                                                                                TxtPwd2.KeyPress, _
                                                                                                                TxtPwd.KeyPress
        ' Setting Handled discards the space, so these fields cannot contain typed spaces. Every
        ' other key goes through KeyStr.
        If e.KeyChar = Chr(Keys.Space) Then
            e.Handled = True
        Else
            e.KeyChar = KeyStr(e.KeyChar)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when a sender address is present and, if authentication is on, the two
    ''' password boxes match. Both boxes empty passes, and so does a mismatch while authentication
    ''' is off.
    ''' </summary>
    Private Function ControllaDati() As Boolean

        Dim res As Boolean = False

        If TxtEMail.Text.Trim.Length = 0 Then
            MessageBox.Show(ResMan.GetString("SMTP_ADDR_MISS"), "Info", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            TxtEMail.Focus()
            res = False
        Else
            If ChkServer.Checked Then
                If TxtPwd.Text <> "" Or TxtPwd2.Text <> "" Then
                    If TxtPwd.Text <> TxtPwd2.Text Then
                        MessageBox.Show(ResMan.GetString("SMTP_PWD_WRONG"), "Info", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        TxtPwd.Focus()
                        res = False
                        ' Returns early so the final assignment cannot turn this failure into
                        ' success.
                        Return res
                    End If
                End If
            End If
            res = True
        End If

        Return res

    End Function

    ''' <summary>
    ''' Overwrites the first EMailConfig row, or adds a row if the table is empty. Returns False
    ''' after logging any exception, so the caller can report the failure.
    ''' </summary>
    Private Function SalvaDatiConfigurazione() As Boolean

        Dim res As Boolean = False

        Try
            Dim rs As Recordset = New Recordset(MainCn, "SELECT * FROM EMailConfig", True, True)

            If rs.EOF Then
                rs.AddNew()
            End If

            rs("EmailMittente") = TxtEMail.Text.Trim
            rs("NomeMittente") = TxtMittente.Text.Trim
            rs("Smtp") = TxtSmtp.Text.Trim
            ' With authentication off, the account and password are cleared, so stale credentials
            ' are not kept.
            If ChkServer.Checked Then
                rs("Autenticazione") = -1
                rs("NomeAccount") = TxtAccount.Text.Trim
                rs("PasswordAccount") = TxtPwd.Text.Trim
            Else
                rs("Autenticazione") = 0
                rs("NomeAccount") = ""
                rs("PasswordAccount") = ""
            End If
            ' Nothing is stored until Update runs. If it throws, res stays False.
            rs.Update()

            res = True
        Catch ex As Exception
            ClTrace.PutMessage("SalvaDatiConfigurazione", ex.Message, ClTrace.LevelEnum.Errors)
        End Try

        Return res

    End Function


    Private Sub CmdSalva_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSalva.Click

        ' Validation runs first, so invalid input never reaches the database.
        If Not ControllaDati() Then Exit Sub
        If Not SalvaDatiConfigurazione() Then
            MessageBox.Show(ResMan.GetString("SMTP_ERR"), "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show(ResMan.GetString("SMTP_SAVED"), "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The form closes only after a successful save. On failure it stays open so the user
            ' can retry.
            Me.Close()
        End If

    End Sub

    Private Sub CmdChiudi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdChiudi.Click
        Me.Close()
    End Sub

End Class
