Imports Xunit

Public Class TxtContaTests

    <Fact>
    Public Sub FiltrosYExtrae()
        Assert.Equal("403", TextConta.TxtConta.FilterString("4.03x", "0123456789"))
        ' With no matching character the result is Nothing, not an empty string.
        Assert.Null(TextConta.TxtConta.FilterString("x.xx", "0123456789"))
        ' Extrae counts from 1, so start 2 with length 3 takes "030".
        Assert.Equal("030", TextConta.TxtConta.Extrae("4030100", 2, 3))
    End Sub

    <Fact>
    Public Sub NuevaCajaSinLicenciaRechaza()
        Dim Caja As New TextConta.TxtConta()
        AssertRechazada(Caja)
        Assert.Equal("#&##&##&##&###", Caja.Mask)
        ' The refusal text has no digits, so Cuenta reads "0" and the level stays 0.
        Assert.Equal("0", Caja.Cuenta)
        Assert.Equal(0L, Caja.NivelCuenta)
    End Sub

    <Fact>
    Public Sub SetTextTeclearYResetSinLicenciaRechazan()
        Dim Caja As New TextConta.TxtConta()
        Dim Avisos As Integer = 0
        AddHandler Caja.TextChanged, Sub() Avisos += 1
        Caja.SetText("40301")
        AssertRechazada(Caja)
        ' SetText writes Text, which raises TextChanged and runs the marker-file check.
        Assert.NotEqual(0, Avisos)
        Teclear(Caja, "4"c)
        AssertRechazada(Caja)
        Caja.Reset = True
        AssertRechazada(Caja)
    End Sub

End Class
