<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfigCentrale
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmConfigCentrale))
        Me.FrameCentrali = New System.Windows.Forms.GroupBox()
        Me.TxtPorta = New TCS.TCSEdit2005()
        Me.TxtNumero = New TCS.TCSEdit2005()
        Me.ListaCentrali = New System.Windows.Forms.ListView()
        Me.ColNumero = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColPorta = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColDescrizione = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.LblPorta = New System.Windows.Forms.Label()
        Me.TxtDescrizione = New System.Windows.Forms.TextBox()
        Me.LblDescrizione = New System.Windows.Forms.Label()
        Me.CmdMemo = New System.Windows.Forms.Button()
        Me.CmdElimina = New System.Windows.Forms.Button()
        Me.LblNumero = New System.Windows.Forms.Label()
        Me.CmdChiudi = New System.Windows.Forms.Button()
        Me.FrameCentrali.SuspendLayout()
        Me.SuspendLayout()
        '
        'FrameCentrali
        '
        resources.ApplyResources(Me.FrameCentrali, "FrameCentrali")
        Me.FrameCentrali.Controls.Add(Me.TxtPorta)
        Me.FrameCentrali.Controls.Add(Me.TxtNumero)
        Me.FrameCentrali.Controls.Add(Me.ListaCentrali)
        Me.FrameCentrali.Controls.Add(Me.LblPorta)
        Me.FrameCentrali.Controls.Add(Me.TxtDescrizione)
        Me.FrameCentrali.Controls.Add(Me.LblDescrizione)
        Me.FrameCentrali.Controls.Add(Me.CmdMemo)
        Me.FrameCentrali.Controls.Add(Me.CmdElimina)
        Me.FrameCentrali.Controls.Add(Me.LblNumero)
        Me.FrameCentrali.Name = "FrameCentrali"
        Me.FrameCentrali.TabStop = False
        '
        'TxtPorta
        '
        resources.ApplyResources(Me.TxtPorta, "TxtPorta")
        Me.TxtPorta.CaratteriConsentiti = Nothing
        Me.TxtPorta.Name = "TxtPorta"
        Me.TxtPorta.Numerico = True
        '
        'TxtNumero
        '
        resources.ApplyResources(Me.TxtNumero, "TxtNumero")
        Me.TxtNumero.CaratteriConsentiti = Nothing
        Me.TxtNumero.Name = "TxtNumero"
        Me.TxtNumero.Numerico = True
        '
        'ListaCentrali
        '
        resources.ApplyResources(Me.ListaCentrali, "ListaCentrali")
        Me.ListaCentrali.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColNumero, Me.ColPorta, Me.ColDescrizione})
        Me.ListaCentrali.FullRowSelect = True
        Me.ListaCentrali.HideSelection = False
        Me.ListaCentrali.MultiSelect = False
        Me.ListaCentrali.Name = "ListaCentrali"
        Me.ListaCentrali.UseCompatibleStateImageBehavior = False
        Me.ListaCentrali.View = System.Windows.Forms.View.Details
        '
        'ColNumero
        '
        resources.ApplyResources(Me.ColNumero, "ColNumero")
        '
        'ColPorta
        '
        resources.ApplyResources(Me.ColPorta, "ColPorta")
        '
        'ColDescrizione
        '
        resources.ApplyResources(Me.ColDescrizione, "ColDescrizione")
        '
        'LblPorta
        '
        resources.ApplyResources(Me.LblPorta, "LblPorta")
        Me.LblPorta.Name = "LblPorta"
        '
        'TxtDescrizione
        '
        resources.ApplyResources(Me.TxtDescrizione, "TxtDescrizione")
        Me.TxtDescrizione.Name = "TxtDescrizione"
        '
        'LblDescrizione
        '
        resources.ApplyResources(Me.LblDescrizione, "LblDescrizione")
        Me.LblDescrizione.Name = "LblDescrizione"
        '
        'CmdMemo
        '
        resources.ApplyResources(Me.CmdMemo, "CmdMemo")
        Me.CmdMemo.Name = "CmdMemo"
        Me.CmdMemo.UseVisualStyleBackColor = True
        '
        'CmdElimina
        '
        resources.ApplyResources(Me.CmdElimina, "CmdElimina")
        Me.CmdElimina.Name = "CmdElimina"
        Me.CmdElimina.UseVisualStyleBackColor = True
        '
        'LblNumero
        '
        resources.ApplyResources(Me.LblNumero, "LblNumero")
        Me.LblNumero.Name = "LblNumero"
        '
        'CmdChiudi
        '
        resources.ApplyResources(Me.CmdChiudi, "CmdChiudi")
        Me.CmdChiudi.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdChiudi.Name = "CmdChiudi"
        Me.CmdChiudi.UseVisualStyleBackColor = True
        '
        'FrmConfigCentrale
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CmdChiudi)
        Me.Controls.Add(Me.FrameCentrali)
        Me.Name = "FrmConfigCentrale"
        Me.SaveList = True
        Me.SaveSize = True
        Me.FrameCentrali.ResumeLayout(False)
        Me.FrameCentrali.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents FrameCentrali As System.Windows.Forms.GroupBox
    Friend WithEvents LblNumero As System.Windows.Forms.Label
    Friend WithEvents CmdMemo As System.Windows.Forms.Button
    Friend WithEvents CmdElimina As System.Windows.Forms.Button
    Friend WithEvents CmdChiudi As System.Windows.Forms.Button
    Friend WithEvents TxtDescrizione As System.Windows.Forms.TextBox
    Friend WithEvents LblDescrizione As System.Windows.Forms.Label
    Friend WithEvents LblPorta As System.Windows.Forms.Label
    Friend WithEvents ListaCentrali As System.Windows.Forms.ListView
    Friend WithEvents ColNumero As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColPorta As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColDescrizione As System.Windows.Forms.ColumnHeader
    Friend WithEvents TxtPorta As TCS.TCSEdit2005
    Friend WithEvents TxtNumero As TCS.TCSEdit2005
End Class
