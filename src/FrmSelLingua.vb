''' <summary>
''' Lets the user pick the Lingua setting. On load, the combo shows the saved index, or index 1 when
''' the setting is -1. Saving stores the index, persists the settings, shows a restart notice in
''' Italian (0) or English (1) and closes the form.
''' </summary>
Public Class FrmSelLingua

    Private Sub FrmSelLingua_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim s As Integer = My.Settings.Lingua
        If s = -1 Then s = 1
        CmbLingua.SelectedIndex = s
    End Sub

    Private Sub CmdSalva_Click(sender As Object, e As EventArgs) Handles CmdSalva.Click
        My.Settings.Lingua = CmbLingua.SelectedIndex
        My.Settings.Save()
        Select Case My.Settings.Lingua
            Case 0
                MessageBox.Show("Riavviare il programma per rendere attive le modifiche.", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Case 1
                MessageBox.Show("Restart application to make changes effective.", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Select

        Me.Close()
    End Sub
End Class
