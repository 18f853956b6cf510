Imports SW700NETClient.Conv

Public Class ConversioniTest

    <Fact>
    Public Sub ToInt32_LeggeSegnoECifreFinoAlPrimoCarattereNonNumerico()
        ' ToInt32 reads an optional sign and the digits up to the first non-digit, so "-12ab"
        ' gives -12. A text with no digits, a lone sign, or a number too large for Int32 gives 0
        ' instead of throwing. ToUInt32 also gives 0 for a negative text.
        Assert.Equal(-12, Conversions.ToInt32("-12ab"))
        Assert.Equal(0, Conversions.ToInt32("abc"))
        Assert.Equal(0, Conversions.ToInt32("-"))
        Assert.Equal(0, Conversions.ToInt32("99999999999"))
        Assert.Equal(0UI, Conversions.ToUInt32("-5"))
    End Sub

    <Fact>
    Public Sub Date2AccessDate_OraPrimaPoiMeseGiornoAnno()
        ' The Access date literal puts the time before month/day/year, with no zero padding.
        ' CDate2Str gives day/month/two-digit year.
        Assert.Equal("#7:5:9 3/14/2024#", Date2AccessDate(New Date(2024, 3, 14, 7, 5, 9)))
        Assert.Equal("14/03/24", CDate2Str(New Date(2024, 3, 14)))
    End Sub

    <Fact>
    Public Sub SelectComboElement_PrimoConIlTagOppureNessuno()
        Using cmb As New ComboBox()
            cmb.Items.Add(New Elemento(-1, "Tutti"))
            cmb.Items.Add(New Elemento(3, "tre"))
            cmb.Items.Add(New Elemento(3, "altro tre"))
            Elemento.SelectComboElement(cmb, 3)
            ' The first item whose tag matches is selected (index 1, not 2). A tag that no item
            ' has clears the selection to -1.
            Assert.Equal(1, cmb.SelectedIndex)
            Elemento.SelectComboElement(cmb, 7)
            Assert.Equal(-1, cmb.SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub Licenza_DateInEsadecimaleAndataERitorno()
        ' Date2Hex and Hex2Date must invert each other for the same date.
        Assert.Equal("0135295F", Licenza.Date2Hex(New Date(2026, 12, 15)))
        Assert.Equal(New Date(2026, 12, 15), Licenza.Hex2Date("0135295F"))
    End Sub

End Class
