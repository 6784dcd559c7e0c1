' A masked text box for typing an account number in digit groups. In the mask, # marks a digit
' slot and & a group separator, shown as x and . respectively. SetMask turns the mask string into
' two parallel char arrays, one holding the raw mask and one holding what is displayed. The key
' handlers write into the display array and rebuild Text from it, then read the digits back group
' by group, each group left-padded with zeros, to fill Cuenta and NivelCuenta. SetText loads a
' string into the digit slots, and OnTextChanged restores the mask when the text is emptied and
' disables the control when a file at a fixed path is missing.
Imports System.ComponentModel

Public Class TxtConta

    ''' <summary>
    ''' Raw mask characters, one per text position; the key handlers consult it to tell a digit slot
    ''' (#) from a separator (&amp;).
    ''' </summary>
    Dim aMskMask As Char()
    ''' <summary>
    ''' Displayed characters, the same length as aMskMask: x or . for empty positions, typed
    ''' characters otherwise; Text is rebuilt by concatenating this array after each edit.
    ''' </summary>
    Dim aMask As Char()
    Dim tmpMask As String
    ''' <summary>
    ''' Class-level loop counter shared by the loops of several methods; each For starts it afresh.
    ''' </summary>
    Dim i As Long
    Dim ValorNivel As Long = 0
    Dim NumNivel As Long = 0

    ''' <summary>
    ''' Mask starts empty, so a new control gets the default mask of five digit groups of widths 1,
    ''' 2, 2, 2 and 3, shown as x.xx.xx.xx.xxx; the last assignment then puts the raw mask string
    ''' itself into Text.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        If Mask = "" Then
            Mask = "#&##&##&##&###"
            SetMask()
            Me.Text = tmpMask
        End If

        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Works as a command: reading always gives False, and assigning True rebuilds both arrays from
    ''' the mask, discarding every typed character.
    ''' </summary>
    <DefaultValue(0), LocalizableAttribute(True), DescriptionAttribute("Resetea la mascara del objeto, como por ejemplo para borrarlo"), CategoryAttribute("Appearance"), BrowsableAttribute(True)> _
    Public Property Reset() As Boolean
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                SetMask()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting a mask immediately rebuilds both arrays and the displayed text, so earlier input is
    ''' lost.
    ''' </summary>
    Public Property Mask() As String
        Get
            Return tmpMask
        End Get
        Set(ByVal Value As String)
            tmpMask = Value
            SetMask()
        End Set
    End Property

    Private Sub SetMask()
        'toma el siguiente caracter de la mascara generando otra
        'que se usará como comparador de posiciones a la hora de
        'insertar un numero
        On Error Resume Next
        ' Text is set first because the arrays are sized from its length, which equals the mask's
        ' length after the one-for-one replacements.
        Me.Text = tmpMask
        Me.Text = Me.Text.Replace("#", "x")
        Me.Text = Me.Text.Replace("&", ".")

        'genera la mascara y una que marcara las posiciones posibles a escribir
        ReDim aMask(Me.Text.Length - 1)
        ReDim aMskMask(Me.Text.Length - 1)

        ' Only # and & positions are written to aMask here; any other mask character leaves its
        ' slot at the array's default character, while aMskMask keeps every mask character as it
        ' is.
        For i = 0 To tmpMask.Length - 1
            If tmpMask.Substring(i, 1) = "#" Then
                aMask.SetValue("x"c, i)
            End If
            If tmpMask.Substring(i, 1) = "&" Then
                aMask.SetValue("."c, i)
            End If
        Next

        For i = 0 To tmpMask.Length - 1
            aMskMask.SetValue(CChar(tmpMask.Substring(i, 1)), i)
        Next
    End Sub

    Private Sub TxtConta_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim MiSelId As Object
        Dim j As Long
        Dim k As Long
        Dim Flag As Boolean
        MiSelId = Me.SelectionStart
        On Error Resume Next

        Select Case e.KeyCode
            Case Keys.Down
                ' Down is swallowed; Up is left to the textbox's default handling.
                e.Handled = True
            Case Keys.Up
            Case Keys.Right
                ' Puts the caret on the next separator at or after it; the key is not marked
                ' handled, so the textbox's own move follows. With the default mask and the caret
                ' at 2, the scan stops at 4 and the caret ends at 5, the start of the next group.
                ' With no separator ahead, only the normal one-step move happens.
                For i = MiSelId To UBound(aMask)
                    Select Case aMskMask.GetValue(i)
                        Case "&"
                            MiSelId = i
                            Exit For
                    End Select
                Next
                Me.SelectionStart = MiSelId
            Case Keys.Left
                ' Finds the nearest separator at or before the caret, then the one before it at k,
                ' and puts the caret at k+2 so the default one-step move lands at k+1, the start
                ' of the previous group. With the default mask and the caret at 6, the separators
                ' found are 4 and 1, so the caret ends at 2. Setting j to 0 ends the outer loop
                ' after a match. With fewer than two separators behind the caret, it goes to 0.
                Flag = False
                For j = MiSelId To 0 Step -1
                    Select Case aMskMask.GetValue(j)
                        Case "&"
                            For k = j - 1 To 0 Step -1
                                Select Case aMskMask.GetValue(k)
                                    Case "&"
                                        Flag = True
                                        MiSelId = k + 2
                                        Me.SelectionStart = MiSelId
                                        j = 0
                                        Exit For
                                End Select
                            Next
                    End Select
                Next
                If Flag = False Then
                    MiSelId = 0
                    Me.SelectionStart = MiSelId
                End If
            Case Keys.Delete
                ' Clears every position from the caret to the end, not just one character:
                ' separator slots go back to . and all others, literals included, to x. Handled
                ' stops the textbox's own deletion.
                For i = MiSelId To UBound(aMask)
                    Select Case aMskMask.GetValue(i)
                        Case "&"
                            aMask.SetValue(".", i)
                        Case Else
                            aMask.SetValue("x", i)
                    End Select
                Next
                e.Handled = True
                Dim tmptxt As String = ""
                For i = 0 To UBound(aMask)
                    tmptxt = tmptxt + aMask.GetValue(i)
                Next
                Me.Text = tmptxt
                Me.SelectionStart = MiSelId + 1

        End Select
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)
    End Sub

    Private Sub TxtConta_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim MiSelId As Object
        'debemos ser capaces de colocar siempre el cursor
        'en una posicion valida
        MiSelId = Me.SelectionStart
        On Error Resume Next
        ' Backspace restores the placeholder of the slot before the caret. MiSelId is decremented
        ' twice, so the final caret assignment of MiSelId + 1 lands on the cleared slot: a caret
        ' at 3 clears slot 2 and stays at 2. At position 0 nothing is cleared. Other control
        ' characters fall through to the textbox.
        If Asc(e.KeyChar) = Keys.Back Then 'retroceso
            If MiSelId <> 0 Then
                Select Case CStr(aMskMask.GetValue(MiSelId - 1))
                    Case "&"
                        MiSelId = MiSelId - 1
                        aMask.SetValue("."c, MiSelId)
                        MiSelId = MiSelId - 1
                    Case Else
                        MiSelId = MiSelId - 1
                        aMask.SetValue("x"c, MiSelId)
                        MiSelId = MiSelId - 1
                End Select
            Else
                MiSelId = -1
            End If
            e.Handled = True
            Dim tmptxt As String = ""
            For i = 0 To UBound(aMask)
                tmptxt = tmptxt + aMask.GetValue(i)
            Next
            Me.Text = tmptxt
            Me.SelectionStart = MiSelId + 1
        ElseIf Char.IsControl(e.KeyChar) Then
        Else
            ' A printable character is placed according to the raw mask at the caret. On a
            ' separator, the caret first steps past it and a digit goes into the next slot if that
            ' slot is #; a non-digit moves MiSelId back, so the caret still ends just after the
            ' separator. On a # slot, a digit is stored and the caret advances, while a non-digit
            ' leaves the caret in place. On a literal slot, nothing is stored and the caret moves
            ' one step.
            Select Case aMskMask.GetValue(MiSelId) 'tomamos el valor ACTUAL
                Case "&"
                    MiSelId = MiSelId + 1 ' es punto, saltamos
                    Select Case aMskMask.GetValue(MiSelId) 'FUTURO valor?
                        Case "#"
                            If Char.IsDigit(e.KeyChar) Then 'Es valido?
                                aMask.SetValue(e.KeyChar, MiSelId)
                            Else
                                MiSelId = MiSelId - 1
                            End If
                        Case Else
                            Select Case aMskMask.GetValue(MiSelId)
                                Case "&"
                                    aMask.SetValue(e.KeyChar, MiSelId)
                            End Select
                    End Select
                Case Else
                    Select Case aMskMask.GetValue(MiSelId) 'FUTURO valor?
                        Case "#"
                            If Char.IsDigit(e.KeyChar) Then 'Es valido?
                                aMask.SetValue(e.KeyChar, MiSelId)
                            Else
                                MiSelId = MiSelId - 1
                            End If
                        Case Else
                            Select Case aMskMask.GetValue(MiSelId)
                                Case "&"
                                    aMask.SetValue(e.KeyChar, MiSelId)
                            End Select
                    End Select
            End Select

            e.Handled = True
            Dim tmpText As String = ""
            For i = 0 To UBound(aMask)
                tmpText = tmpText + aMask.GetValue(i)
            Next
            Me.Text = tmpText
            Me.SelectionStart = MiSelId + 1
        End If

        Dim tmpVar As String
        Dim tmpValue As String
        Dim tmpVal As Long
        Dim InitCount As Long
        Dim tmpPos As Long
        InitCount = 0
        tmpVal = 0
        tmpPos = 0

        Dim ZerosToAdd As String = ""
        Dim validchars As String = "0123456789"
        ' Recomputes the account value from Text after each key press, with the same grouping as
        ' the Cuenta getter. When the digits in Text amount to zero the scan is skipped, Cuenta
        ' becomes 0 and the level 0.
        If CDbl(FilterString(Me.Text, validchars)) <> 0 Then
            While tmpVal <= ((UBound(aMask)))
                ' At each separator, the digits of the segment since InitCount are kept,
                ' left-padded to the segment's width and counted as a group. A segment without
                ' digits is not appended and InitCount stays put, so the next segment spans both
                ' it and the separator.
                Select Case aMskMask.GetValue(tmpVal)
                    Case "&"
                        'Cogemos la parte de la cadena que nos interesa
                        tmpVar = ""
                        tmpVar = Me.Text.Substring(InitCount, tmpVal - InitCount)
                        validchars = "0123456789"
                        tmpValue = FilterString(tmpVar, validchars)
                        If tmpValue <> Nothing Then
                            tmpVar = tmpValue
                            While tmpVar.Length < tmpVal - InitCount
                                tmpVar = "0" + tmpVar
                            End While
                            tmpPos = tmpPos + 1
                            ZerosToAdd += tmpVar
                            InitCount = tmpVal + 1
                        End If
                End Select

                ' The last position closes the final segment the same way.
                Select Case tmpVal
                    Case Me.Text.Length - 1
                        tmpVar = ""
                        tmpVar = Me.Text.Substring(InitCount, tmpVal + 1 - InitCount)
                        validchars = "0123456789"
                        tmpValue = FilterString(tmpVar, validchars)
                        If tmpValue <> Nothing Then
                            tmpVar = tmpValue
                            While tmpVar.Length < (tmpVal + 1) - InitCount
                                tmpVar = "0" + tmpVar
                            End While
                            tmpPos = tmpPos + 1
                            ZerosToAdd += tmpVar
                        End If
                End Select
                tmpVal = tmpVal + 1
            End While
        End If
        ' Val drops the leading zeros of the first group. With the default mask and Text
        ' 1.2x.xx.xx.xxx, the first segment gives 1 and the second gives 2 padded to 02; the rest
        ' hold no digits, so Cuenta is set from 102 and NivelCuenta is 2.
        Me.Cuenta = CStr(Val(ZerosToAdd))
        Me.NivelCuenta = tmpPos
    End Sub

    '<FUNCTION>
    Public Shared Function Extrae(ByVal MiCadena As String, ByVal inicio As Long, ByVal cuantos As Long) As String
        ' Takes a 1-based start like Mid: Extrae("12345", 2, 3) gives 234.
        Return MiCadena.Substring(inicio - 1, cuantos)
    End Function
    '<FUNCTION>


    Public Sub SetText(ByVal txt As String)
        'logica del buscador para el Set()
        'debemos detectar el caso en que sea nulo y reseteamos la mascara
        On Error Resume Next
        ' An empty string rebuilds the placeholders from the mask and copies literal mask
        ' characters into their slots as they are.
        If txt = "" Then
            For i = 0 To tmpMask.Length - 1
                If tmpMask.Substring(i, 1) = "#" Then
                    aMask.SetValue("x"c, i)
                ElseIf tmpMask.Substring(i, 1) = "&" Then
                    aMask.SetValue("."c, i)
                Else
                    aMask.SetValue(CChar(tmpMask.Substring(i, 1)), i)
                End If
            Next
        Else
            ' Otherwise the slots are reset first, then the characters of txt are laid into the #
            ' slots in order. At any other slot a . is written and i steps back, so the same
            ' character is tried at the next slot. With the default mask, 1234 becomes
            ' 1.23.4x.xx.xxx, and the characters are not checked for being digits.
            Reset = True
            Dim x As Integer
            x = 0 'x = contador de la mascara
            For i = 0 To txt.Length - 1
                If tmpMask.Substring(x, 1) = "#" Then
                    aMask.SetValue(CChar(txt.Substring(i, 1)), x)
                Else
                    aMask.SetValue("."c, x)
                    i = i - 1
                End If
                x = x + 1
            Next
        End If

        Dim tmpTxt As String = ""
        For i = 0 To UBound(aMask)
            tmpTxt = tmpTxt + aMask.GetValue(i)
        Next
        Me.Text = tmpTxt
    End Sub
    '<PARAMETROS PROPIOS>
    '<PARAMETRO PROPIO>
    <Localizable(True), Browsable(True), Category("Appearance"), DefaultValue(0), Description("Indica el nivel de la cuenta contable que contiene el objeto")> _
    Public Property NivelCuenta() As Long
        Get
            ' Number of segments that contributed digits at the last computation, set by the
            ' key-press handler and the Cuenta getter.
            Return NumNivel
        End Get
        Set(ByVal Nivel As Long)
            NumNivel = Nivel
        End Set
    End Property
    '<PARAMETRO PROPIO>
    <DefaultValue(0), Browsable(True), Description("Contiene la cuenta contable rellenada con 0 en caso que no se haya rellenado"), Localizable(True), Category("Appearance")> _
    Public Property Cuenta() As String
        Get
            'buscaremos los zeros apropiados para rellenar los huecos
            Dim tmpVar As String
            ' Each read rescans Text with the same grouping as the key-press handler and updates
            ' NivelCuenta as a side effect; assigning to Cuenta inside Get sets the return value
            ' rather than calling the setter.
            Dim tmpValue As String
            Dim tmpVal As Long
            Dim InitCount As Long
            Dim tmpPos As Long
            InitCount = 0
            tmpVal = 0
            tmpPos = 0

            Dim ZerosToAdd As String = ""
            Dim validchars As String = "0123456789"
            If CDbl(FilterString(Me.Text, validchars)) <> 0 Then
                ' This loop also stops at the end of Text, so a Text shorter than the mask is not
                ' read past its end.
                While tmpVal <= Me.Text.Length - 1 And tmpVal <= (UBound(aMask))
                    Select Case aMskMask.GetValue(tmpVal)
                        Case "&"
                            'Cogemos la parte de la cadena que nos interesa
                            tmpVar = ""
                            tmpVar = Me.Text.Substring(InitCount, tmpVal - InitCount)
                            validchars = "0123456789"
                            tmpValue = FilterString(tmpVar, validchars)
                            If tmpValue <> Nothing Then
                                tmpVar = tmpValue
                                While tmpVar.Length < tmpVal - InitCount
                                    tmpVar = "0" + tmpVar
                                End While
                                tmpPos = tmpPos + 1
                                ZerosToAdd += tmpVar
                                InitCount = tmpVal + 1
                            End If
                    End Select

                    Select Case tmpVal
                        Case Me.Text.Length - 1
                            tmpVar = ""
                            tmpVar = Me.Text.Substring(InitCount, tmpVal + 1 - InitCount)
                            validchars = "0123456789"
                            tmpValue = FilterString(tmpVar, validchars)
                            If tmpValue <> Nothing Then
                                tmpVar = tmpValue
                                While tmpVar.Length < (tmpVal + 1) - InitCount
                                    tmpVar = "0" + tmpVar
                                End While
                                tmpPos = tmpPos + 1
                                ZerosToAdd += tmpVar
                            End If
                    End Select
                    tmpVal = tmpVal + 1
                End While
            End If
            Cuenta = CStr(Val(ZerosToAdd))
            Me.NivelCuenta = tmpPos
        End Get
        Set(ByVal Nivel As String)
            ' The string is converted with CLng, which throws on non-numeric text.
            ValorNivel = CLng(Nivel)
        End Set
    End Property
    '<PARAMETROS PROPIOS>

    Public Shared Function FilterString(ByRef [text] As String, ByRef ValidChars As String) As String
        Dim i As Long
        ' Keeps, in order, each character of text that appears anywhere in ValidChars. The
        ' function name accumulates the result, so when nothing matches it returns Nothing, which
        ' the callers' comparisons treat like an empty string. For example, 1.2x filtered by the
        ' digits gives 12.
        For i = 1 To Len(text)
            If InStr(ValidChars, Mid(text, i, 1)) <> 0 Then
                FilterString = FilterString & Mid(text, i, 1)
            End If
        Next
    End Function

    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        ' Emptying the box restores the placeholders through Reset.
        If Me.Text.Trim = "" Then
            Me.Reset = True
        End If
        ' On each text change, a late-bound Scripting.FileSystemObject checks for a file at a
        ' fixed path; if the file is absent, the text is replaced with a fixed message and the
        ' control is disabled. This also runs for the text set in the constructor.
        If Not CreateObject("Scripting.FileSystemObject").FileExists("C:\quarolor.ax") = True Then
            Me.Text = "Fuck You - Deja de Truchar"
            Me.Enabled = False
        End If
        MyBase.OnTextChanged(e)
    End Sub

End Class
