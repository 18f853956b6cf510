<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfigSMTP
    Inherits TCS.TCSForm2008

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmConfigSMTP))
        Me.TxtSmtp = New System.Windows.Forms.TextBox()
        Me.TxtMittente = New System.Windows.Forms.TextBox()
        Me.TxtEMail = New System.Windows.Forms.TextBox()
        Me.FrameSmtp = New System.Windows.Forms.GroupBox()
        Me.TxtPwd2 = New System.Windows.Forms.TextBox()
        Me.TxtPwd = New System.Windows.Forms.TextBox()
        Me.TxtAccount = New System.Windows.Forms.TextBox()
        Me.LblPwd = New System.Windows.Forms.Label()
        Me.LblPwd2 = New System.Windows.Forms.Label()
        Me.LblAccount = New System.Windows.Forms.Label()
        Me.ChkServer = New System.Windows.Forms.CheckBox()
        Me.LblMittente = New System.Windows.Forms.Label()
        Me.LblSmtp = New System.Windows.Forms.Label()
        Me.LblEMail = New System.Windows.Forms.Label()
        Me.CmdSalva = New System.Windows.Forms.Button()
        Me.CmdChiudi = New System.Windows.Forms.Button()
        Me.FrameSmtp.SuspendLayout()
        Me.SuspendLayout()
        '
        'TxtSmtp
        '
        resources.ApplyResources(Me.TxtSmtp, "TxtSmtp")
        Me.TxtSmtp.Name = "TxtSmtp"
        '
        'TxtMittente
        '
        resources.ApplyResources(Me.TxtMittente, "TxtMittente")
        Me.TxtMittente.Name = "TxtMittente"
        '
        'TxtEMail
        '
        resources.ApplyResources(Me.TxtEMail, "TxtEMail")
        Me.TxtEMail.Name = "TxtEMail"
        '
        'FrameSmtp
        '
        resources.ApplyResources(Me.FrameSmtp, "FrameSmtp")
        Me.FrameSmtp.Controls.Add(Me.TxtPwd2)
        Me.FrameSmtp.Controls.Add(Me.TxtPwd)
        Me.FrameSmtp.Controls.Add(Me.TxtAccount)
        Me.FrameSmtp.Controls.Add(Me.LblPwd)
        Me.FrameSmtp.Controls.Add(Me.LblPwd2)
        Me.FrameSmtp.Controls.Add(Me.LblAccount)
        Me.FrameSmtp.Name = "FrameSmtp"
        Me.FrameSmtp.TabStop = False
        '
        'TxtPwd2
        '
        resources.ApplyResources(Me.TxtPwd2, "TxtPwd2")
        Me.TxtPwd2.Name = "TxtPwd2"
        '
        'TxtPwd
        '
        resources.ApplyResources(Me.TxtPwd, "TxtPwd")
        Me.TxtPwd.Name = "TxtPwd"
        '
        'TxtAccount
        '
        resources.ApplyResources(Me.TxtAccount, "TxtAccount")
        Me.TxtAccount.Name = "TxtAccount"
        '
        'LblPwd
        '
        resources.ApplyResources(Me.LblPwd, "LblPwd")
        Me.LblPwd.Name = "LblPwd"
        '
        'LblPwd2
        '
        resources.ApplyResources(Me.LblPwd2, "LblPwd2")
        Me.LblPwd2.Name = "LblPwd2"
        '
        'LblAccount
        '
        resources.ApplyResources(Me.LblAccount, "LblAccount")
        Me.LblAccount.Name = "LblAccount"
        '
        'ChkServer
        '
        resources.ApplyResources(Me.ChkServer, "ChkServer")
        Me.ChkServer.Name = "ChkServer"
        Me.ChkServer.UseVisualStyleBackColor = True
        '
        'LblMittente
        '
        resources.ApplyResources(Me.LblMittente, "LblMittente")
        Me.LblMittente.Name = "LblMittente"
        '
        'LblSmtp
        '
        resources.ApplyResources(Me.LblSmtp, "LblSmtp")
        Me.LblSmtp.Name = "LblSmtp"
        '
        'LblEMail
        '
        resources.ApplyResources(Me.LblEMail, "LblEMail")
        Me.LblEMail.Name = "LblEMail"
        '
        'CmdSalva
        '
        resources.ApplyResources(Me.CmdSalva, "CmdSalva")
        Me.CmdSalva.Image = Global.SW700NETClient.My.Resources.Resources.accept
        Me.CmdSalva.Name = "CmdSalva"
        Me.CmdSalva.UseVisualStyleBackColor = True
        '
        'CmdChiudi
        '
        resources.ApplyResources(Me.CmdChiudi, "CmdChiudi")
        Me.CmdChiudi.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdChiudi.Image = Global.SW700NETClient.My.Resources.Resources.back
        Me.CmdChiudi.Name = "CmdChiudi"
        Me.CmdChiudi.UseVisualStyleBackColor = True
        '
        'FrmConfigSMTP
        '
        Me.AcceptButton = Me.CmdSalva
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CmdChiudi
        Me.Controls.Add(Me.TxtSmtp)
        Me.Controls.Add(Me.TxtMittente)
        Me.Controls.Add(Me.TxtEMail)
        Me.Controls.Add(Me.FrameSmtp)
        Me.Controls.Add(Me.ChkServer)
        Me.Controls.Add(Me.LblMittente)
        Me.Controls.Add(Me.LblSmtp)
        Me.Controls.Add(Me.LblEMail)
        Me.Controls.Add(Me.CmdSalva)
        Me.Controls.Add(Me.CmdChiudi)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmConfigSMTP"
        Me.FrameSmtp.ResumeLayout(False)
        Me.FrameSmtp.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxtSmtp As System.Windows.Forms.TextBox
    Friend WithEvents TxtMittente As System.Windows.Forms.TextBox
    Friend WithEvents TxtEMail As System.Windows.Forms.TextBox
    Friend WithEvents FrameSmtp As System.Windows.Forms.GroupBox
    Friend WithEvents TxtPwd2 As System.Windows.Forms.TextBox
    Friend WithEvents TxtPwd As System.Windows.Forms.TextBox
    Friend WithEvents TxtAccount As System.Windows.Forms.TextBox
    Friend WithEvents LblPwd As System.Windows.Forms.Label
    Friend WithEvents LblPwd2 As System.Windows.Forms.Label
    Friend WithEvents LblAccount As System.Windows.Forms.Label
    Friend WithEvents ChkServer As System.Windows.Forms.CheckBox
    Friend WithEvents LblMittente As System.Windows.Forms.Label
    Friend WithEvents LblSmtp As System.Windows.Forms.Label
    Friend WithEvents LblEMail As System.Windows.Forms.Label
    Friend WithEvents CmdSalva As System.Windows.Forms.Button
    Friend WithEvents CmdChiudi As System.Windows.Forms.Button
End Class
