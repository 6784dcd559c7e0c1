Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

Public Module Comun
    ' The refusal text both boxes set when their licence marker is missing.
    Public Const Rechazo As String = "Fuck You - Deja de Truchar"

    ' Hands a key to the box as a form would, through Control.OnKeyPress.
    Public Sub Teclear(ByVal Caja As Control, ByVal Tecla As Char)
        GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(Caja, New Object() {New KeyPressEventArgs(Tecla)})
    End Sub

    Public Sub AssertRechazada(ByVal Caja As Control)
        Assert.Equal(Rechazo, Caja.Text)
        Assert.False(Caja.Enabled)
    End Sub
End Module
