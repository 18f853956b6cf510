<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSelLingua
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSelLingua))
        Me.CmbLingua = New System.Windows.Forms.ComboBox()
        Me.LblLingua = New System.Windows.Forms.Label()
        Me.CmdSalva = New System.Windows.Forms.Button()
        Me.CmdChiudi = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'CmbLingua
        '
        resources.ApplyResources(Me.CmbLingua, "CmbLingua")
        Me.CmbLingua.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbLingua.FormattingEnabled = True
        Me.CmbLingua.Items.AddRange(New Object() {resources.GetString("CmbLingua.Items"), resources.GetString("CmbLingua.Items1")})
        Me.CmbLingua.Name = "CmbLingua"
        '
        'LblLingua
        '
        resources.ApplyResources(Me.LblLingua, "LblLingua")
        Me.LblLingua.Name = "LblLingua"
        '
        'CmdSalva
        '
        resources.ApplyResources(Me.CmdSalva, "CmdSalva")
        Me.CmdSalva.Image = My.Resources.Resources.accept
        Me.CmdSalva.Name = "CmdSalva"
        Me.CmdSalva.UseVisualStyleBackColor = True
        '
        'CmdChiudi
        '
        resources.ApplyResources(Me.CmdChiudi, "CmdChiudi")
        Me.CmdChiudi.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdChiudi.Image = My.Resources.Resources.back
        Me.CmdChiudi.Name = "CmdChiudi"
        Me.CmdChiudi.UseVisualStyleBackColor = True
        '
        'FrmSelLingua
        '
        Me.AcceptButton = Me.CmdSalva
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CmdChiudi
        Me.Controls.Add(Me.CmbLingua)
        Me.Controls.Add(Me.LblLingua)
        Me.Controls.Add(Me.CmdSalva)
        Me.Controls.Add(Me.CmdChiudi)
        Me.Name = "FrmSelLingua"
        Me.SaveSize = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CmdSalva As System.Windows.Forms.Button
    Friend WithEvents CmdChiudi As System.Windows.Forms.Button
    Friend WithEvents CmbLingua As System.Windows.Forms.ComboBox
    Friend WithEvents LblLingua As System.Windows.Forms.Label
End Class
