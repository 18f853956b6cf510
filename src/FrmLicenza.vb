''' <summary>
''' Dialog that shows the request code from Licenza.GetVolumeID and offers a trial while days
''' remain, or activation with a typed key. It closes with OK when the trial is chosen or
''' Licenza.AttivaLicenza accepts the key, and with Cancel on exit. A rejected key only shows a
''' warning and keeps the dialog open.
''' </summary>
Public Class FrmLicenza

    Private Sub FrmLicenza_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.LblCodRic.Text = Licenza.GetVolumeID
        ' A negative day count disables the trial button; zero or more fills the count into the
        ' localized label.
        If Licenza.GiorniDemoRimanenti() < 0 Then
            Me.BtnAttivaDemo.Enabled = False
        Else
            Me.BtnAttivaDemo.Text = String.Format(Globale.ResMan.GetString("START_TRIAL"), Licenza.GiorniDemoRimanenti())
        End If
    End Sub

    Private Sub TxtLicenza_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtLicenza.TextChanged
        ' Replacing Text resets the caret, so the selection is saved and restored to keep typing
        ' in place.
        Dim ss As Integer = Me.TxtLicenza.SelectionStart
        Dim sl As Integer = Me.TxtLicenza.SelectionLength
        Me.TxtLicenza.Text = Me.TxtLicenza.Text.ToUpper
        Me.TxtLicenza.SelectionStart = ss
        Me.TxtLicenza.SelectionLength = sl
    End Sub

    Private Sub BtnLicenza30gg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAttivaDemo.Click
        ' Closes with OK without calling Licenza.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub BtnLicenza_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnLicenza.Click
        If Licenza.AttivaLicenza(Me.TxtLicenza.Text) Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            MessageBox.Show(Globale.ResMan.GetString("LICENSE_NOTVALID"), Globale.ResMan.GetString("ATTENTION"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub BtnEsci_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnEsci.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
End Class
