''' <summary>
''' Edits the database path kept in application settings. When the Server setting is true, Find
''' passes the box text to Globale.MoveDBPath and leaves the box unchanged; otherwise the box takes
''' the path returned by Globale.SelectDBPath. Only Save persists the box text and asks for a
''' restart, so closing discards edits.
''' </summary>
Public Class FrmConfigDB

    Private Sub FrmConfigDB_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TxtDatabase.Text = My.Settings.DBPath
    End Sub

    Private Sub CmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdFind.Click
        If My.Settings.Server Then
            Globale.MoveDBPath(TxtDatabase.Text)
        Else
            TxtDatabase.Text = Globale.SelectDBPath(TxtDatabase.Text)
        End If
    End Sub

    Private Sub CmdChiudi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdChiudi.Click
        Close()
    End Sub

    Private Sub CmdSalva_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdSalva.Click

        My.Settings.DBPath = TxtDatabase.Text
        My.Settings.Save()

        MessageBox.Show(ResMan.GetString("APP_RESTART"), "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Close()

    End Sub

End Class
