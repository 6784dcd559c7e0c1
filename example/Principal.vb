Imports System.Windows.Forms

Module Principal

    Sub Main()
        Dim Moneda As New TxtMoneda.TxtMoneda()
        Dim Conta As New TextConta.TxtConta()
        ' Places the account box ten pixels under the currency box so the two controls do not
        ' overlap.
        Conta.Top = Moneda.Bottom + 10
        Dim Formulario As New Form()
        Formulario.Controls.Add(Moneda)
        Formulario.Controls.Add(Conta)
        Application.Run(Formulario)
    End Sub

End Module
