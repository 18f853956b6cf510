Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

''' <summary>
''' The caller sets these public fields after creating the form and before it loads. Load reads them
''' only once.
''' </summary>
Public Class FrmReport
    Public NomeReport As String
    Public Titolo As String
    Public Formulas As Formula()
    Public Ds As DataSet
    Public SelectionFormula As String
    Public Orientamento As PaperOrientation
    Private Rpt As ReportDocument

    ''' <summary>
    ''' The report is made as Reports.InStampa does; with Ds the dataset is its data source,
    ''' otherwise its tables log on to the main database.
    ''' </summary>
    Private Sub FrmReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Text = Titolo
            Rpt = New ReportDocument()
            ' NomeReport is a file name relative to the application's folder.
            Rpt.Load(Application.StartupPath & "\" & NomeReport)
            Rpt.DataDefinition.RecordSelectionFormula = SelectionFormula
            ' With a DataSet, the report reads its tables from it. Otherwise each table is given
            ' only the main database's name, with integrated security off.
            If Ds IsNot Nothing Then
                Rpt.SetDataSource(Ds)
            Else
                Dim CrConnectionInfo As New ConnectionInfo()
                CrConnectionInfo.DatabaseName = MainCn.Db.Database
                CrConnectionInfo.Type = ConnectionInfoType.CRQE
                CrConnectionInfo.IntegratedSecurity = False
                For Each table As Table In Rpt.Database.Tables
                    table.LogOnInfo.ConnectionInfo = CrConnectionInfo
                    table.ApplyLogOnInfo(table.LogOnInfo)
                Next
            End If
            ' Each Formula's Nome must name a formula field of the report. Any exception in these
            ' steps is logged through ClTrace and leaves the viewer without a report.
            If Formulas IsNot Nothing Then
                ' An empty array gives UBound −1, so the loop does not run.
                For i = 0 To UBound(Formulas)
                    Rpt.DataDefinition.FormulaFields(Formulas(i).Nome).Text = Formulas(i).Valore
                Next
            End If
            Rpt.PrintOptions.PaperOrientation = Orientamento
            Viewer.Text = Titolo
            Viewer.ReportSource = Rpt
        Catch ex As Exception
            ClTrace.PutMessage("FrmReport_Load", ex.Message, ClTrace.LevelEnum.Errors)
        End Try
    End Sub

    Private Sub FrmReport_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' The window has no Close button: Esc closes it, as it does the other dialogs.
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub FrmReport_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Rpt stays Nothing only if Load failed before creating it. Otherwise the report document
        ' is closed and disposed with the form.
        If Rpt IsNot Nothing Then
            Rpt.Close()
            Rpt.Dispose()
        End If
    End Sub

End Class
