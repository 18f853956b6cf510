Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data

Public Class Reports

    ''' <summary>
    ''' Apre a video un report basato su un dataset
    ''' </summary>
    ''' <param name="NomeReport">Nome del file report</param>
    ''' <param name="TitoloFinestra">Titolo nella finestra</param>
    ''' <param name="Stampante">Stampante al quale di attestare il report</param>
    ''' <param name="Orientamento">Orientazione della pagina</param>
    ''' <param name="ds">Dataset con le fonti dati</param>
    ''' <param name="Formulas">(Se necessario) array di strutture [Nome,Valore] di formule da passare al report</param>
    Public Shared Function AVideoDaDataset _
        (ByVal NomeReport As String, ByVal TitoloFinestra As String, ByVal Stampante As String, ByVal Orientamento As PaperOrientation, _
        ByVal ds As DataSet, _
        Optional ByVal Formulas As Formula() = Nothing _
        ) As Boolean

        Using frm As New FrmReport()
            frm.NomeReport = NomeReport
            frm.Titolo = TitoloFinestra
            frm.Formulas = Formulas
            frm.Ds = ds
            frm.Orientamento = Orientamento
            frm.ShowDialog()
        End Using

        Return True

    End Function


    ''' <summary>
    ''' Apre a video un report
    ''' </summary>
    ''' <param name="NomeReport">Nome del file report</param>
    ''' <param name="TitoloFinestra">Titolo nella finestra</param>
    ''' <param name="StrSelectionFormula">Filtro dati di tipo formula stringa</param>
    ''' <param name="Orientamento">Orientazione della pagina</param>
    ''' <param name="Formulas">(Se necessario) array di strutture [Nome,Valore] di formule da passare al report</param>
    Public Shared Sub AVideo _
        (ByVal NomeReport As String, ByVal TitoloFinestra As String, ByVal StrSelectionFormula As String, ByVal Orientamento As PaperOrientation, _
        Optional ByVal Formulas As Formula() = Nothing _
        )

        Using frm As New FrmReport()
            frm.NomeReport = NomeReport
            frm.Titolo = TitoloFinestra
            frm.Formulas = Formulas
            frm.SelectionFormula = StrSelectionFormula
            frm.Orientamento = Orientamento
            frm.ShowDialog()
        End Using

    End Sub


    ''' <summary>
    ''' Invia in stampa un report
    ''' </summary>
    ''' <param name="NomeReport">Nome del file report</param>
    ''' <param name="TitoloFinestra">Titolo nella finestra</param>
    ''' <param name="Stampante">Stampante al quale di attestare il report</param>
    ''' <param name="StrSelectionFormula">Filtro dati di tipo formula stringa</param>
    ''' <param name="Orientamento">Orientazione della pagina</param>
    ''' <param name="NrCopie">Nr.Copie</param>
    ''' <param name="Formulas">(Se necessario) array di strutture [Nome,Valore] di formule da passare al report</param>
    Public Shared Function InStampa _
        (ByVal NomeReport As String, ByVal TitoloFinestra As String, ByVal Stampante As String, ByVal StrSelectionFormula As String, ByVal Orientamento As PaperOrientation, _
        Optional ByVal NrCopie As Integer = 1, _
        Optional ByVal Formulas As Formula() = Nothing _
        ) As Boolean

        Try


            Using myReportDocument As New ReportDocument()
                myReportDocument.Load(Application.StartupPath & "\" & NomeReport)
                myReportDocument.DataDefinition.RecordSelectionFormula = StrSelectionFormula

                'Set the new Database connection Information
                Dim CrConnectionInfo As New ConnectionInfo()
                CrConnectionInfo.DatabaseName = MainCn.Db.Database
                CrConnectionInfo.Type = ConnectionInfoType.CRQE
                CrConnectionInfo.IntegratedSecurity = False

                ''Setup the logon to each of the tables in the report.
                For Each table As Table In myReportDocument.Database.Tables
                    table.LogOnInfo.ConnectionInfo = CrConnectionInfo
                    table.ApplyLogOnInfo(table.LogOnInfo)
                Next

                ' Load the parameters
                If Formulas IsNot Nothing Then
                    For i = 0 To UBound(Formulas)
                        myReportDocument.DataDefinition.FormulaFields(Formulas(i).Nome).Text = Formulas(i).Valore
                    Next
                End If

                'Total number of copies
                myReportDocument.PrintOptions.PrinterName = Stampante
                myReportDocument.PrintOptions.PaperOrientation = Orientamento
                myReportDocument.PrintToPrinter(NrCopie, True, 0, 0)
                myReportDocument.Close()
            End Using

            Return True

        Catch ex As Exception

            ClTrace.PutMessage( _
            "InStampa", ex.Message, ClTrace.LevelEnum.Errors)
            Return False

        End Try


    End Function
End Class
