Public Class AvvioTest

    <Fact>
    Public Sub Client_LoadConfigCaricaCentraliESensoriDalDatabase()
        NuovoDb()
        Impostazioni("Server") = False
        Try
            Assert.Equal(16, Globale.TipiEvento.Count)
            Assert.True(Globale.TipiEvento(E_ALARM).Ha_Sensore)
            Assert.False(Globale.TipiEvento(E_AVVIO).Ha_Sensore)
            Globale.MainCn.Execute("INSERT INTO Centrali (NumeroCentrale, Descrizione, Porta, Online) VALUES (2, 'Reparto', 5, 0)")
            Globale.MainCn.Execute("INSERT INTO Sensori (NumeroCentrale, NumeroSensore, Nome, Unita, Tipo, FsMin, FsMax, Soglia0, Soglia1, Soglia2, AbilFlag) VALUES (2, 3, 'CO', 'ppm', 0, 0, 300, 50, 100, 200, 1)")
            Rispondi(Sub() Globale.LoadConfig())
            Assert.Equal("", String.Join("|", Messaggi))
            Dim c As ClCentrale = Globale.Centrali(2)
            Assert.Equal("Reparto", c.Descrizione)
            Assert.Equal(5, c.NrPorta)
            Assert.True(c.Sensori(2).Configurato)
            Assert.Equal("CO", c.Sensori(2).Nome)
            Assert.Equal(200.0F, c.Sensori(2).Soglie(2))
            Assert.False(c.Sensori(0).Configurato)
            c.Chiudi()
        Finally
            Impostazioni("Server") = True
        End Try
    End Sub

End Class
