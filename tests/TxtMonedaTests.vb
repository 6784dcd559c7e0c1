Imports Xunit

Public Class TxtMonedaTests

    <Fact>
    Public Sub FiltrosConservanSoloSusCaracteres()
        ' The result keeps the input's order, not the order of the valid characters.
        Assert.Equal("ac", TxtMoneda.TxtMoneda.FilterString("abcd", "ca"))
        ' For this input SoloNumeros keeps digits only, Numeros also keeps the sign and comma, and
        ' NumerosCompletos keeps the dot as well.
        Assert.Equal("1234", TxtMoneda.TxtMoneda.SoloNumeros("-1.23,4x"))
        Assert.Equal("-123,4", TxtMoneda.TxtMoneda.Numeros("-1.23,4x"))
        Assert.Equal("-1.23,4", TxtMoneda.TxtMoneda.NumerosCompletos("-1.23,4x"))
        Assert.Null(TxtMoneda.TxtMoneda.SoloNumeros("abc"))
    End Sub

    <Fact>
    Public Sub ReemplazarDevuelveVacioSinTexto()
        Assert.Equal("12.5", TxtMoneda.TxtMoneda.Reemplazar("12,5", ",", "."))
        ' A Nothing input comes back as an empty string rather than Nothing.
        Assert.Equal("", TxtMoneda.TxtMoneda.Reemplazar(Nothing, ",", "."))
    End Sub

    <Fact>
    Public Sub DecimalesTomaLoQueSigueAlPrimerPunto()
        Dim Caja As New TxtMoneda.TxtMoneda()
        ' Everything after the first dot is returned, later dots included; with no dot the result
        ' is Nothing.
        Assert.Equal("56.7", Caja.Decimales("1234.56.7"))
        Assert.Null(Caja.Decimales("1234"))
    End Sub

    <Fact>
    Public Sub TeclearSinLicenciaRechaza()
        Dim Caja As New TxtMoneda.TxtMoneda()
        ' The default decimal count is exposed as the string "2".
        Assert.Equal("2", Caja.TxtMonedaDecimales)
        Teclear(Caja, "5"c)
        AssertRechazada(Caja)
    End Sub

    <Fact>
    Public Sub TextoTextSinLicenciaRechaza()
        Dim Caja As New TxtMoneda.TxtMoneda()
        ' The call throws, yet the box still ends with the refusal text and disabled.
        Assert.Throws(Of FormatException)(Sub() Caja.TextoText("1.234,56"))
        AssertRechazada(Caja)
    End Sub

    <Fact>
    Public Sub TextoSQLSinLicenciaRechaza()
        Dim Caja As New TxtMoneda.TxtMoneda()
        Assert.Throws(Of InvalidCastException)(Sub() Caja.TextoSQL("1234.56"))
        AssertRechazada(Caja)
    End Sub

End Class
