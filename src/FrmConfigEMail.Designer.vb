<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfigEMail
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
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmConfigEMail))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.ListaUser = New System.Windows.Forms.ListView()
        Me.ColNome = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColEmail = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ListaEventi = New System.Windows.Forms.ListView()
        Me.ColTipo = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColDescrizione = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TxtEmail = New System.Windows.Forms.TextBox()
        Me.CmdTestEmail = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TxtNomeUtente = New System.Windows.Forms.TextBox()
        Me.CmdMemo = New System.Windows.Forms.Button()
        Me.CmdElimina = New System.Windows.Forms.Button()
        Me.CmdChiudi = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.ListaUser, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ListaEventi, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.CmdChiudi, 1, 2)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'ListaUser
        '
        resources.ApplyResources(Me.ListaUser, "ListaUser")
        Me.ListaUser.AllowColumnReorder = True
        Me.ListaUser.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColNome, Me.ColEmail})
        Me.TableLayoutPanel1.SetColumnSpan(Me.ListaUser, 2)
        Me.ListaUser.FullRowSelect = True
        Me.ListaUser.GridLines = True
        Me.ListaUser.HideSelection = False
        Me.ListaUser.MultiSelect = False
        Me.ListaUser.Name = "ListaUser"
        Me.ListaUser.UseCompatibleStateImageBehavior = False
        Me.ListaUser.View = System.Windows.Forms.View.Details
        '
        'ColNome
        '
        resources.ApplyResources(Me.ColNome, "ColNome")
        '
        'ColEmail
        '
        resources.ApplyResources(Me.ColEmail, "ColEmail")
        '
        'ListaEventi
        '
        resources.ApplyResources(Me.ListaEventi, "ListaEventi")
        Me.ListaEventi.CheckBoxes = True
        Me.ListaEventi.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColTipo, Me.ColDescrizione})
        Me.ListaEventi.FullRowSelect = True
        Me.ListaEventi.MultiSelect = False
        Me.ListaEventi.Name = "ListaEventi"
        Me.ListaEventi.UseCompatibleStateImageBehavior = False
        Me.ListaEventi.View = System.Windows.Forms.View.Details
        '
        'ColTipo
        '
        resources.ApplyResources(Me.ColTipo, "ColTipo")
        '
        'ColDescrizione
        '
        resources.ApplyResources(Me.ColDescrizione, "ColDescrizione")
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.CmdTestEmail)
        Me.Panel1.Controls.Add(Me.GroupBox2)
        Me.Panel1.Controls.Add(Me.CmdMemo)
        Me.Panel1.Controls.Add(Me.CmdElimina)
        Me.Panel1.Name = "Panel1"
        Me.TableLayoutPanel1.SetRowSpan(Me.Panel1, 2)
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.TxtEmail)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'TxtEmail
        '
        resources.ApplyResources(Me.TxtEmail, "TxtEmail")
        Me.TxtEmail.Name = "TxtEmail"
        '
        'CmdTestEmail
        '
        resources.ApplyResources(Me.CmdTestEmail, "CmdTestEmail")
        Me.CmdTestEmail.Image = My.Resources.Resources.mail_edit
        Me.CmdTestEmail.Name = "CmdTestEmail"
        Me.CmdTestEmail.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.TxtNomeUtente)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'TxtNomeUtente
        '
        resources.ApplyResources(Me.TxtNomeUtente, "TxtNomeUtente")
        Me.TxtNomeUtente.Name = "TxtNomeUtente"
        '
        'CmdMemo
        '
        resources.ApplyResources(Me.CmdMemo, "CmdMemo")
        Me.CmdMemo.Image = My.Resources.Resources.blog_post_accept
        Me.CmdMemo.Name = "CmdMemo"
        Me.CmdMemo.UseVisualStyleBackColor = True
        '
        'CmdElimina
        '
        resources.ApplyResources(Me.CmdElimina, "CmdElimina")
        Me.CmdElimina.Image = My.Resources.Resources.remove
        Me.CmdElimina.Name = "CmdElimina"
        Me.CmdElimina.UseVisualStyleBackColor = True
        '
        'CmdChiudi
        '
        resources.ApplyResources(Me.CmdChiudi, "CmdChiudi")
        Me.CmdChiudi.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdChiudi.Image = My.Resources.Resources.back
        Me.CmdChiudi.Name = "CmdChiudi"
        Me.CmdChiudi.UseVisualStyleBackColor = True
        '
        'FrmConfigEMail
        '
        Me.AcceptButton = Me.CmdMemo
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CmdChiudi
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "FrmConfigEMail"
        Me.SavePosition = True
        Me.SaveSize = True
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ListaUser As System.Windows.Forms.ListView
    Friend WithEvents ColNome As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColEmail As System.Windows.Forms.ColumnHeader
    Friend WithEvents ListaEventi As System.Windows.Forms.ListView
    Friend WithEvents ColTipo As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColDescrizione As System.Windows.Forms.ColumnHeader
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TxtEmail As System.Windows.Forms.TextBox
    Friend WithEvents CmdTestEmail As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TxtNomeUtente As System.Windows.Forms.TextBox
    Friend WithEvents CmdMemo As System.Windows.Forms.Button
    Friend WithEvents CmdElimina As System.Windows.Forms.Button
    Friend WithEvents CmdChiudi As System.Windows.Forms.Button
End Class
