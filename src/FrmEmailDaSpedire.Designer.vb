<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEmailDaSpedire
    Inherits TCS.TCSForm2008

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEmailDaSpedire))
        Me.ListaEmail = New System.Windows.Forms.ListView()
        Me.ColUtente = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColDest = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColMsg = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColSog = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColTent = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CmdChiudi = New System.Windows.Forms.Button()
        Me.CmdSpedisci = New System.Windows.Forms.Button()
        Me.CmdElimina = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ListaEmail
        '
        resources.ApplyResources(Me.ListaEmail, "ListaEmail")
        Me.ListaEmail.AllowColumnReorder = True
        Me.ListaEmail.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColUtente, Me.ColDest, Me.ColMsg, Me.ColSog, Me.ColTent})
        Me.ListaEmail.FullRowSelect = True
        Me.ListaEmail.GridLines = True
        Me.ListaEmail.HideSelection = False
        Me.ListaEmail.MultiSelect = False
        Me.ListaEmail.Name = "ListaEmail"
        Me.ListaEmail.UseCompatibleStateImageBehavior = False
        Me.ListaEmail.View = System.Windows.Forms.View.Details
        '
        'ColUtente
        '
        resources.ApplyResources(Me.ColUtente, "ColUtente")
        '
        'ColDest
        '
        resources.ApplyResources(Me.ColDest, "ColDest")
        '
        'ColMsg
        '
        resources.ApplyResources(Me.ColMsg, "ColMsg")
        '
        'ColSog
        '
        resources.ApplyResources(Me.ColSog, "ColSog")
        '
        'ColTent
        '
        resources.ApplyResources(Me.ColTent, "ColTent")
        '
        'CmdChiudi
        '
        resources.ApplyResources(Me.CmdChiudi, "CmdChiudi")
        Me.CmdChiudi.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdChiudi.Image = My.Resources.Resources.back
        Me.CmdChiudi.Name = "CmdChiudi"
        Me.CmdChiudi.UseVisualStyleBackColor = True
        '
        'CmdSpedisci
        '
        resources.ApplyResources(Me.CmdSpedisci, "CmdSpedisci")
        Me.CmdSpedisci.Image = My.Resources.Resources.repeat
        Me.CmdSpedisci.Name = "CmdSpedisci"
        Me.CmdSpedisci.UseVisualStyleBackColor = True
        '
        'CmdElimina
        '
        resources.ApplyResources(Me.CmdElimina, "CmdElimina")
        Me.CmdElimina.Image = My.Resources.Resources.remove
        Me.CmdElimina.Name = "CmdElimina"
        Me.CmdElimina.UseVisualStyleBackColor = True
        '
        'FrmEmailDaSpedire
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CmdChiudi
        Me.Controls.Add(Me.CmdChiudi)
        Me.Controls.Add(Me.CmdSpedisci)
        Me.Controls.Add(Me.CmdElimina)
        Me.Controls.Add(Me.ListaEmail)
        Me.Name = "FrmEmailDaSpedire"
        Me.SaveList = True
        Me.SaveSize = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CmdChiudi As System.Windows.Forms.Button
    Friend WithEvents CmdSpedisci As System.Windows.Forms.Button
    Friend WithEvents CmdElimina As System.Windows.Forms.Button
    Friend WithEvents ListaEmail As System.Windows.Forms.ListView
    Friend WithEvents ColUtente As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColDest As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColMsg As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColSog As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColTent As System.Windows.Forms.ColumnHeader
End Class
