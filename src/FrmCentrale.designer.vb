<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCentrale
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
        Dim AGaugeLabel1 As System.Windows.Forms.AGaugeLabel = New System.Windows.Forms.AGaugeLabel()
        Dim AGaugeLabel2 As System.Windows.Forms.AGaugeLabel = New System.Windows.Forms.AGaugeLabel()
        Dim AGaugeRange5 As System.Windows.Forms.AGaugeRange = New System.Windows.Forms.AGaugeRange()
        Dim AGaugeRange6 As System.Windows.Forms.AGaugeRange = New System.Windows.Forms.AGaugeRange()
        Dim AGaugeRange7 As System.Windows.Forms.AGaugeRange = New System.Windows.Forms.AGaugeRange()
        Dim AGaugeRange8 As System.Windows.Forms.AGaugeRange = New System.Windows.Forms.AGaugeRange()
        Me.BarraStato = New System.Windows.Forms.StatusStrip()
        Me.LblStato = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LblErrori = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Pannello = New System.Windows.Forms.FlowLayoutPanel()
        Me.IndicatoreDemo = New System.Windows.Forms.AGauge()
        Me.BarraStato.SuspendLayout()
        Me.Pannello.SuspendLayout()
        Me.SuspendLayout()
        '
        'BarraStato
        '
        Me.BarraStato.Font = New System.Drawing.Font("Segoe UI", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BarraStato.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LblStato, Me.LblErrori})
        Me.BarraStato.Location = New System.Drawing.Point(0, 249)
        Me.BarraStato.Name = "BarraStato"
        Me.BarraStato.Size = New System.Drawing.Size(746, 41)
        Me.BarraStato.TabIndex = 200
        '
        'LblStato
        '
        Me.LblStato.AutoSize = False
        Me.LblStato.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.LblStato.Name = "LblStato"
        Me.LblStato.Size = New System.Drawing.Size(150, 36)
        Me.LblStato.Text = "OFFLINE"
        Me.LblStato.ToolTipText = "Line status"
        '
        'LblErrori
        '
        Me.LblErrori.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.LblErrori.Name = "LblErrori"
        Me.LblErrori.Size = New System.Drawing.Size(581, 36)
        Me.LblErrori.Spring = True
        Me.LblErrori.ToolTipText = "Number of alarms and faults"
        '
        'Pannello
        '
        Me.Pannello.AutoScroll = True
        Me.Pannello.Controls.Add(Me.IndicatoreDemo)
        Me.Pannello.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pannello.Location = New System.Drawing.Point(0, 0)
        Me.Pannello.Name = "Pannello"
        Me.Pannello.Size = New System.Drawing.Size(746, 249)
        Me.Pannello.TabIndex = 201
        '
        'IndicatoreDemo
        '
        Me.IndicatoreDemo.BaseArcColor = System.Drawing.Color.Gray
        Me.IndicatoreDemo.BaseArcRadius = 79
        Me.IndicatoreDemo.BaseArcStart = 135
        Me.IndicatoreDemo.BaseArcSweep = 270
        Me.IndicatoreDemo.BaseArcWidth = 2
        Me.IndicatoreDemo.Center = New System.Drawing.Point(85, 90)
        Me.IndicatoreDemo.Disabilitato = False
        AGaugeLabel1.BackColor = System.Drawing.Color.White
        AGaugeLabel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        AGaugeLabel1.Color = System.Drawing.SystemColors.WindowText
        AGaugeLabel1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        AGaugeLabel1.InBasso = True
        AGaugeLabel1.Name = "LblDidascalia"
        AGaugeLabel1.Position = New System.Drawing.Point(35, 200)
        AGaugeLabel1.Size = New System.Drawing.Size(100, 30)
        AGaugeLabel1.Text = "aa"
        AGaugeLabel1.UM = Nothing
        AGaugeLabel2.BackColor = System.Drawing.SystemColors.Control
        AGaugeLabel2.BorderStyle = System.Windows.Forms.BorderStyle.None
        AGaugeLabel2.Color = System.Drawing.SystemColors.WindowText
        AGaugeLabel2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        AGaugeLabel2.InBasso = False
        AGaugeLabel2.Name = "LblValore"
        AGaugeLabel2.Position = New System.Drawing.Point(35, 115)
        AGaugeLabel2.Size = New System.Drawing.Size(90, 30)
        AGaugeLabel2.Text = ""
        AGaugeLabel2.UM = Nothing
        Me.IndicatoreDemo.GaugeLabels.Add(AGaugeLabel1)
        Me.IndicatoreDemo.GaugeLabels.Add(AGaugeLabel2)
        AGaugeRange5.Color = System.Drawing.Color.Lime
        AGaugeRange5.EndValue = 300.0!
        AGaugeRange5.InnerRadius = 67
        AGaugeRange5.InRange = True
        AGaugeRange5.Name = "RangeNormal"
        AGaugeRange5.OuterRadius = 77
        AGaugeRange5.StartValue = 0.0!
        AGaugeRange6.Color = System.Drawing.Color.Yellow
        AGaugeRange6.EndValue = 500.0!
        AGaugeRange6.InnerRadius = 67
        AGaugeRange6.InRange = False
        AGaugeRange6.Name = "RangePreAlarm1"
        AGaugeRange6.OuterRadius = 77
        AGaugeRange6.StartValue = 300.0!
        AGaugeRange7.Color = System.Drawing.Color.DarkOrange
        AGaugeRange7.EndValue = 800.0!
        AGaugeRange7.InnerRadius = 67
        AGaugeRange7.InRange = False
        AGaugeRange7.Name = "RangePreAlarm2"
        AGaugeRange7.OuterRadius = 77
        AGaugeRange7.StartValue = 500.0!
        AGaugeRange8.Color = System.Drawing.Color.Red
        AGaugeRange8.EndValue = 1000.0!
        AGaugeRange8.InnerRadius = 67
        AGaugeRange8.InRange = False
        AGaugeRange8.Name = "RangeAlarm"
        AGaugeRange8.OuterRadius = 77
        AGaugeRange8.StartValue = 800.0!
        Me.IndicatoreDemo.GaugeRanges.Add(AGaugeRange5)
        Me.IndicatoreDemo.GaugeRanges.Add(AGaugeRange6)
        Me.IndicatoreDemo.GaugeRanges.Add(AGaugeRange7)
        Me.IndicatoreDemo.GaugeRanges.Add(AGaugeRange8)
        Me.IndicatoreDemo.InAllarme = False
        Me.IndicatoreDemo.InManomissione = False
        Me.IndicatoreDemo.Location = New System.Drawing.Point(0, 0)
        Me.IndicatoreDemo.Margin = New System.Windows.Forms.Padding(0)
        Me.IndicatoreDemo.MaxValue = 1000.0!
        Me.IndicatoreDemo.MinValue = 0.0!
        Me.IndicatoreDemo.Name = "IndicatoreDemo"
        Me.IndicatoreDemo.NeedleColor1 = System.Windows.Forms.AGaugeNeedleColor.Gray
        Me.IndicatoreDemo.NeedleColor2 = System.Drawing.Color.DimGray
        Me.IndicatoreDemo.NeedleRadius = 79
        Me.IndicatoreDemo.NeedleType = System.Windows.Forms.NeedleType.Advance
        Me.IndicatoreDemo.NeedleWidth = 2
        Me.IndicatoreDemo.NumeriVisibili = False
        Me.IndicatoreDemo.ScaleLinesInterColor = System.Drawing.Color.Black
        Me.IndicatoreDemo.ScaleLinesInterInnerRadius = 73
        Me.IndicatoreDemo.ScaleLinesInterOuterRadius = 80
        Me.IndicatoreDemo.ScaleLinesInterWidth = 1
        Me.IndicatoreDemo.ScaleLinesMajorColor = System.Drawing.Color.Black
        Me.IndicatoreDemo.ScaleLinesMajorInnerRadius = 70
        Me.IndicatoreDemo.ScaleLinesMajorOuterRadius = 80
        Me.IndicatoreDemo.ScaleLinesMajorStepValue = 100.0!
        Me.IndicatoreDemo.ScaleLinesMajorWidth = 2
        Me.IndicatoreDemo.ScaleLinesMinorColor = System.Drawing.Color.Gray
        Me.IndicatoreDemo.ScaleLinesMinorInnerRadius = 75
        Me.IndicatoreDemo.ScaleLinesMinorOuterRadius = 80
        Me.IndicatoreDemo.ScaleLinesMinorTicks = 9
        Me.IndicatoreDemo.ScaleLinesMinorWidth = 1
        Me.IndicatoreDemo.ScaleNumbersColor = System.Drawing.Color.Black
        Me.IndicatoreDemo.ScaleNumbersFormat = Nothing
        Me.IndicatoreDemo.ScaleNumbersRadius = 94
        Me.IndicatoreDemo.ScaleNumbersRotation = 0
        Me.IndicatoreDemo.ScaleNumbersStartScaleLine = 0
        Me.IndicatoreDemo.ScaleNumbersStepScaleLines = 1
        Me.IndicatoreDemo.Sintetico = False
        Me.IndicatoreDemo.Size = New System.Drawing.Size(170, 180)
        Me.IndicatoreDemo.TabIndex = 202
        Me.IndicatoreDemo.Value = 0.0!
        '
        'FrmCentrale
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(746, 290)
        Me.Controls.Add(Me.Pannello)
        Me.Controls.Add(Me.BarraStato)
        Me.Name = "FrmCentrale"
        Me.SaveSize = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "SW700"
        Me.BarraStato.ResumeLayout(False)
        Me.BarraStato.PerformLayout()
        Me.Pannello.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BarraStato As System.Windows.Forms.StatusStrip
    Friend WithEvents LblStato As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents LblErrori As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Pannello As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents IndicatoreDemo As System.Windows.Forms.AGauge
End Class
