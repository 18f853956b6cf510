<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfigDB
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmConfigDB))
        Me.TxtDatabase = New System.Windows.Forms.TextBox()
        Me.LblDatabase = New System.Windows.Forms.Label()
        Me.CmdFind = New System.Windows.Forms.Button()
        Me.CmdSalva = New System.Windows.Forms.Button()
        Me.CmdChiudi = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TxtDatabase
        '
        resources.ApplyResources(Me.TxtDatabase, "TxtDatabase")
        Me.TxtDatabase.Name = "TxtDatabase"
        '
        'LblDatabase
        '
        resources.ApplyResources(Me.LblDatabase, "LblDatabase")
        Me.LblDatabase.Name = "LblDatabase"
        '
        'CmdFind
        '
        resources.ApplyResources(Me.CmdFind, "CmdFind")
        Me.CmdFind.Name = "CmdFind"
        Me.CmdFind.UseVisualStyleBackColor = True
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
        'FrmConfigDB
        '
        Me.AcceptButton = Me.CmdSalva
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CmdChiudi
        Me.Controls.Add(Me.CmdFind)
        Me.Controls.Add(Me.TxtDatabase)
        Me.Controls.Add(Me.LblDatabase)
        Me.Controls.Add(Me.CmdSalva)
        Me.Controls.Add(Me.CmdChiudi)
        Me.Name = "FrmConfigDB"
        Me.SaveSize = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CmdSalva As System.Windows.Forms.Button
    Friend WithEvents CmdChiudi As System.Windows.Forms.Button
    Friend WithEvents TxtDatabase As System.Windows.Forms.TextBox
    Friend WithEvents LblDatabase As System.Windows.Forms.Label
    Friend WithEvents CmdFind As System.Windows.Forms.Button
End Class
