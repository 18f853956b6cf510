<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmRemote
    Inherits TCS.TCSForm2008

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmRemote))
        Me.LblRiga0 = New System.Windows.Forms.Label()
        Me.LblRiga1 = New System.Windows.Forms.Label()
        Me.CmdChiudi = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LblRiga0
        '
        resources.ApplyResources(Me.LblRiga0, "LblRiga0")
        Me.LblRiga0.BackColor = System.Drawing.Color.DarkOliveGreen
        Me.LblRiga0.ForeColor = System.Drawing.Color.White
        Me.LblRiga0.Name = "LblRiga0"
        '
        'LblRiga1
        '
        resources.ApplyResources(Me.LblRiga1, "LblRiga1")
        Me.LblRiga1.BackColor = System.Drawing.Color.DarkOliveGreen
        Me.LblRiga1.ForeColor = System.Drawing.Color.White
        Me.LblRiga1.Name = "LblRiga1"
        '
        'CmdChiudi
        '
        resources.ApplyResources(Me.CmdChiudi, "CmdChiudi")
        Me.CmdChiudi.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdChiudi.Image = My.Resources.Resources.back
        Me.CmdChiudi.Name = "CmdChiudi"
        Me.CmdChiudi.TabStop = False
        Me.CmdChiudi.UseVisualStyleBackColor = True
        '
        'FrmRemote
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LblRiga0)
        Me.Controls.Add(Me.LblRiga1)
        Me.Controls.Add(Me.CmdChiudi)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmRemote"
        Me.SaveSize = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LblRiga0 As System.Windows.Forms.Label
    Friend WithEvents LblRiga1 As System.Windows.Forms.Label
    Friend WithEvents CmdChiudi As System.Windows.Forms.Button
End Class
