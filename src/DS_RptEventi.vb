''' <summary>
''' Data source of the events report: the table "Eventi" with the columns FrmEventi.RiempiGriglia fills.
''' </summary>
Public Class DS_RptEventi
    Inherits DataSet

    Public Sub New()
        DataSetName = "DS_RptEventi"
        With Tables.Add("Eventi").Columns
            .Add("NumeroCentrale", GetType(Integer))
            .Add("Data", GetType(Date))
            .Add("Progressivo", GetType(Integer))
            .Add("TipoEvento", GetType(Integer))
            .Add("Numero", GetType(Integer))
            .Add("Valore", GetType(Single))
            .Add("Testo", GetType(String))
            .Add("DataTesto", GetType(String))
        End With
    End Sub

End Class
