Public Class FrmRemote

    Private _nCen As Integer
    Public Property NCen() As Integer
        Get
            Return _nCen
        End Get
        Set(ByVal Value As Integer)
            _nCen = Value
        End Set
    End Property

    Public Delegate Sub AggiornaRemoto(ByVal riga0 As String, ByVal riga1 As String)
    Private myDelegate As AggiornaRemoto

    Private Sub FrmRemote_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' NCen must be set before the form loads. While Remote is set the panel's worker reads the
        ' display instead of polling the sensors.
        Me.Text = String.Format("{0} - {1}", Me.Text, Centrali(NCen).Descrizione)
        myDelegate = New AggiornaRemoto(AddressOf AggiornaRemotoMethod)
        AddHandler Centrali(NCen).EventoAggiornaRemoto, AddressOf EventoAggiornaRemoto
        Centrali(NCen).Remote = True
    End Sub

    Private Sub EventoAggiornaRemoto(ByVal riga0 As String, ByVal riga1 As String)
        ' The event arrives on the panel's thread, so the rows are shown through Invoke.
        Try
            Me.Invoke(myDelegate, New Object() {riga0, riga1})
        Catch ex As Exception
        End Try
    End Sub

    Private Sub AggiornaRemotoMethod(ByVal riga0 As String, ByVal riga1 As String)
        LblRiga0.Text = riga0
        LblRiga1.Text = riga1
    End Sub

    Private Sub FrmRemote_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' The worker sends the key once and clears RemoteKey.
        Centrali(NCen).RemoteKey = Asc(e.KeyChar)
        e.Handled = True
    End Sub

    Private Sub FrmRemote_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Centrali(NCen).Remote = False
        RemoveHandler Centrali(NCen).EventoAggiornaRemoto, AddressOf EventoAggiornaRemoto
    End Sub

    Private Sub CmdChiudi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdChiudi.Click
        Me.Close()
    End Sub

End Class
