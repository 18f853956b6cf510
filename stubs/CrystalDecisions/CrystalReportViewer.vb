' Stand-in for the report viewer: shows the title (Text, or else the report's file name), the
' formulas as "name = text" and the rows of the first table of the report's data source.
Imports System.Drawing
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine

Namespace CrystalDecisions.Windows.Forms

    Public Class CrystalReportViewer
        Inherits UserControl

        Private ReadOnly LblTitolo As New Label()
        Private ReadOnly TxtFormule As New TextBox()
        Private WithEvents Griglia As New DataGridView()
        Private _reportSource As Object

        Public Sub New()
            Griglia.Dock = DockStyle.Fill
            Griglia.ReadOnly = True
            Griglia.AllowUserToAddRows = False
            Griglia.AllowUserToDeleteRows = False
            Griglia.RowHeadersVisible = False
            TxtFormule.Dock = DockStyle.Top
            TxtFormule.Multiline = True
            TxtFormule.ReadOnly = True
            LblTitolo.Dock = DockStyle.Top
            LblTitolo.Font = New Font(Font.FontFamily, 12.0!, FontStyle.Bold)
            LblTitolo.Height = 30
            LblTitolo.TextAlign = ContentAlignment.MiddleLeft
            Controls.Add(Griglia)
            Controls.Add(TxtFormule)
            Controls.Add(LblTitolo)
        End Sub

        Public Property ReportSource As Object
            Get
                Return _reportSource
            End Get
            Set(ByVal value As Object)
                _reportSource = value
                Dim rpt As ReportDocument = TryCast(value, ReportDocument)
                ' A string, which the library's viewer takes as a report file path to load, is
                ' only stored here and leaves the title, formulas and grid as they were.
                If rpt Is Nothing Then Return
                LblTitolo.Text = If(String.IsNullOrEmpty(Text), IO.Path.GetFileName(Replace(rpt.FileName & "", "\", "/")), Text)
                Dim righe As New List(Of String)
                For Each f As FormulaFieldDefinition In rpt.DataDefinition.FormulaFields.Elenco
                    righe.Add(f.Nome & " = " & f.Text)
                Next
                TxtFormule.Lines = righe.ToArray()
                TxtFormule.Height = (Math.Min(righe.Count, 10) + 1) * TxtFormule.Font.Height
                TxtFormule.ScrollBars = If(righe.Count > 10, ScrollBars.Vertical, ScrollBars.None)
                TxtFormule.Visible = righe.Count > 0
                If rpt.DataSource IsNot Nothing AndAlso rpt.DataSource.Tables.Count > 0 Then
                    Griglia.DataSource = rpt.DataSource.Tables(0)
                Else
                    Griglia.DataSource = Nothing
                End If
            End Set
        End Property

        Private Sub Griglia_DataBindingComplete(ByVal sender As Object, ByVal e As DataGridViewBindingCompleteEventArgs) Handles Griglia.DataBindingComplete
            Griglia.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End Sub

    End Class

End Namespace
