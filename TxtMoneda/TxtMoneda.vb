Option Strict Off
Option Explicit On 

Imports System.ComponentModel

''' <summary>
''' TextBox subclass that shows an amount with "." grouping thousands and "," before the decimals,
''' and keeps a second string in TextBase with "." as the decimal mark. Each keystroke is
''' intercepted and the whole text is rebuilt from the sign, integer, comma and decimal fields.
''' TextoText and TextoSQL reformat a whole value assigned from code.
''' </summary>
Public Class TxtMoneda
    Inherits System.Windows.Forms.TextBox

    ''' <summary>
    ''' The decimal count is held as text and converted with Convert.ToInt16 or CDbl when rounding
    ''' or limiting keystrokes, so it must hold an integer string.
    ''' </summary>
    Private CantidadDecimales As String = "2"
    ''' <summary>
    ''' These fields carry state between KeyPress and the format methods. Menos is "-" or "", Coma
    ''' is "," or "" and doubles as the flag that typing is in the decimals, ParteEntera holds
    ''' grouped digits and ParteDecimal holds raw decimal digits.
    ''' </summary>
    Private Menos As String
    Private TextBase As String
    Private Coma As String
    Private ParteDecimal As String
    Private ParteEntera As String
    Private Total As String


    ''' <summary>
    ''' This is the designer constructor. It chains to the parameterless constructor so the border
    ''' is set, then registers the control in the container.
    ''' </summary>
    Public Sub New(ByVal Container As IContainer)
        MyClass.New()
        ' Necesario para admitir el Diseñador de Windows Forms
        Container.Add(Me)
    End Sub
    Public Sub New()
        MyBase.New()

        MyBase.BorderStyle = BorderStyle.FixedSingle

        ' Este llamada es exigida por el Diseñador de Windows Forms.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The value is stored as a string, although the default attribute declares it as Short.
    ''' </summary>
    <Category("Appearance"), _
    BrowsableAttribute(True), _
    LocalizableAttribute(True), _
    Description("Cantidad de decimales a utilizar con el objeto TxtMoneda"), _
    DefaultValueAttribute(GetType(Short), "2")> _
    Public Property TxtMonedaDecimales() As String
        Get
            Return CantidadDecimales
        End Get
        Set(ByVal Value As String)
            CantidadDecimales = Value
        End Set
    End Property

    <Category("Appearance"), _
    BrowsableAttribute(True), _
    LocalizableAttribute(True), _
    Description("Devuelve el String el cual puede ser enviado a la base de datos solamente con puntos y signo"), _
    DefaultValueAttribute(GetType(Short), "")> _
    Public Property TxtMonedaBase() As String
        Get
            ' When nothing has been formatted yet, the getter returns "0" instead of an empty
            ' string, so callers always get a number.
            If TextBase = "" Then
                TxtMonedaBase = "0"
            Else
                TxtMonedaBase = TextBase
            End If
        End Get
        Set(ByVal Value As String)
            TextBase = Value
        End Set
    End Property

    ''' <summary>
    ''' Formats a value written in display style. Convert.ToDecimal and CStr use the current
    ''' culture; the trace assumes "," decimals and "." grouping. "1.234,567" becomes "1234.567" and
    ''' is split into "1234" and "567", then assembled as "1.234,567". With 2 decimals it is rounded
    ''' to 1234,57, the text becomes "1.234,57" and TextBase becomes "1234.57".
    ''' </summary>
    Public Sub TextoText(ByVal letter As String)
        Dim a As Integer
        Dim b As Integer
        Dim c As Integer
        Dim V As String
        Dim cadena As String
        Dim StrCadena As String
        Dim StrCadena2 As String
        Dim StrCadena3 As String
        Dim ubb As Integer

        If letter <> "" Then

            ' Dots are removed first as thousand separators, and only then is the comma turned
            ' into ".", so Decimales and the integer loop can split on ".".
            letter = letter.Replace(".", "")
            letter = letter.Replace(",", ".")
            'chequea q no meta caracteres al pedo y la "," la cambia por el "."
            letter = NumerosCompletos(letter)


            '********************************** Fija Signo Negativo *****************************************
            Menos = ""
            ' The sign is detected anywhere in the string, because SoloNumeros strips it from the
            ' integer digits later.
            For a = 0 To Len(letter) - 1
                If letter.Substring(a, 1) = "-" Then
                    Menos = "-"
                    Exit For
                End If
            Next a
            '******************* Obtiene decimales sin formatear y guarda en ParteDecimal ********************
            ParteDecimal = Decimales(letter)
            If ParteDecimal = "" Then
                Coma = ""
            Else
                Coma = ","
            End If
            '***************************************************************************

            '******************* Lee la parte entera sin formatear *********************************************
            For a = 0 To Len(letter) - 1
                ' Stops at the first ".", so only the digits before the decimal mark are
                ' collected.
                If letter.Substring(a, 1) = "." Then
                    Exit For
                End If
                StrCadena &= letter.Substring(a, 1)
            Next a
            '**************************************************************************************************

            '******************************* Formatea la Parte Entera *****************************************
            ubb = 0
            cadena = SoloNumeros(StrCadena)
            ' Walks the digits from right to left and inserts "." before every third one, so
            ' "1234567" becomes "1.234.567".
            For a = Len(cadena) To 1 Step -1
                If ubb = 3 Then
                    V = "." & V
                    ubb = 0
                End If
                V = cadena.Substring(a - 1, 1) & V
                ubb += 1
            Next a
            ParteEntera = V
            '****************************************************************************************************

            '******************************* Ensamblado del control *********************************************
            Text = Menos & ParteEntera & Coma & ParteDecimal

            '****************************************************************************************************

            '******************************* Redondeo de Decimales************************************************
            Text = CStr(Math.Round(Convert.ToDecimal(Text), Convert.ToInt16(CantidadDecimales)))
            '****************************************************************************************************

            '************************************************************************************************************
            '******** Verifica si hay Decimales luego del redondeo y los guarda en StrCadena2************************
            '************************************************************************************************************
            For b = 0 To Len(Text) - 1
                ' Picks the decimals after the comma in the rounded text. If rounding left no
                ' comma, StrCadena2 stays empty and no comma is appended.
                If Text.Substring(b, 1) = "," Then
                    StrCadena2 = Text.Substring(b + 1, Len(Text) - b - 1)
                    Exit For
                End If
            Next b
            '************************************************************************************************************
            '******** Ensamblado del control y Actualiza Propiedad de texto*********************************************
            '************************************************************************************************************
            StrCadena = Menos & ParteEnteraConPuntos(Text) & IIf(StrCadena2 = "", "", ",")
            ' Copies StrCadena up to its comma, then appends the decimal digits after it.
            For c = 0 To Len(StrCadena) - 1
                If StrCadena.Substring(c, 1) = "," Then
                    StrCadena3 = StrCadena3 & StrCadena.Substring(c, 1) & StrCadena2
                    Exit For
                End If
                StrCadena3 = StrCadena3 & StrCadena.Substring(c, 1)
            Next c

            Text = StrCadena3

            ' Keeps digits, "-" and ",", then turns the comma into ".", so "-1.234,57" becomes
            ' "-1234.57".
            TextBase = Reemplazar(Numeros(Text), ",", ".")

            SelectionStart = Len(Text) + 1
        End If
    End Sub

    ''' <summary>
    ''' Formats a value in stored style, with "." as the decimal mark. "1234.5" splits into "1234"
    ''' and "5", giving "1.234,5". The dots are then stripped and the value is parsed in the current
    ''' culture and rounded, giving "1234,5". The text ends as "1.234,5" and TextBase as "1234.5".
    ''' </summary>
    Public Sub TextoSQL(ByVal letter As String)
        Dim a As Integer
        Dim b As Integer
        Dim c As Integer
        Dim V As String
        Dim cadena As String
        Dim StrCadena As String
        Dim StrCadena2 As String
        Dim StrCadena3 As String
        Dim ubb As Integer
        If letter <> "" Then

            '**************************** Letter pasa por Filtro ************************************************
            letter = NumerosCompletos(letter)
            ' Commas become "." so that input using either mark splits on "." below.
            letter = Reemplazar(letter, ",", ".")
            '****************************************************************************************************

            '****************************** Fija Signo Negativo *************************************************
            Menos = ""
            For a = 0 To Len(letter) - 1
                If letter.Substring(a, 1) = "-" Then
                    Menos = "-"
                    Exit For
                End If
            Next a
            '******************* Obtiene decimales sin formatear y guarda en ParteDecimal ********************
            ParteDecimal = Decimales(letter)
            If ParteDecimal = "" Then
                Coma = ""
            Else
                Coma = ","
            End If
            '*********************************************************************************************

            For a = 0 To Len(letter) - 1
                If letter.Substring(a, 1) = "." Then
                    Exit For
                End If
                StrCadena &= letter.Substring(a, 1)
            Next a

            ubb = 0
            cadena = SoloNumeros(StrCadena)
            For a = Len(cadena) To 1 Step -1
                If ubb = 3 Then
                    V = "." & V
                    ubb = 0
                End If
                V = cadena.Substring(a - 1, 1) & V
                ubb += 1
            Next a
            ParteEntera = V
            Text = Menos & ParteEntera & Coma & ParteDecimal

            '******************************* Redondeo de Decimales************************************************

            Text = Math.Round(CDec(Text.Replace(".", "")), Convert.ToInt16(CantidadDecimales))

            '***** Recorre cadena y almacena parte decimal en < StrCadena2> sin la coma en < posicion posteori >***
            For b = Len(Text) - 1 To 1 Step -1
                If Text.Substring(b - 1, 1) = "," Then
                    StrCadena2 = Text.Substring(b, Len(Text) - b)
                    Exit For
                End If
            Next b

            ' With zero decimals the rounded text has no comma, so the integer is regrouped by
            ' hand from the characters before the first ".". For example, "1235" becomes "1.235".
            ' With Option Strict Off the string property is compared as a number.
            If TxtMonedaDecimales = 0 Then
                Menos = ""
                For a = 0 To Len(Text) - 1
                    If Text.Substring(a, 1) = "-" Then
                        Menos = "-"
                        Exit For
                    End If
                Next a
                '******************* Obtiene decimales sin formatear y guarda en ParteDecimal ********************
                ParteDecimal = Decimales(Text)
                If ParteDecimal = "" Then
                    Coma = ""
                Else
                    Coma = ","
                End If
                '***************************************************************************
                StrCadena = ""
                For a = 0 To Len(Text) - 1
                    If Text.Substring(a, 1) = "." Then
                        Exit For
                    End If
                    StrCadena &= Text.Substring(a, 1)
                Next a
                ubb = 0
                V = ""
                ParteEntera = ""
                cadena = SoloNumeros(StrCadena)
                For a = Len(cadena) To 1 Step -1
                    If ubb = 3 Then
                        V = "." & V
                        ubb = 0
                    End If
                    V = cadena.Substring(a - 1, 1) & V
                    ubb += 1
                Next a
                ParteEntera = V
                StrCadena = Menos & ParteEntera
            Else
                StrCadena = Menos & ParteEnteraConPuntos(Text) & IIf(StrCadena2 = "", "", ",")
            End If
            '******** Ensamblado del control y Actualiza Propiedad de texto**********************************************
            For c = 0 To Len(StrCadena) - 1
                If StrCadena.Substring(c, 1) = "," Then
                    StrCadena3 = StrCadena3 & StrCadena.Substring(c, 1)
                    Exit For
                End If
                StrCadena3 = StrCadena3 & StrCadena.Substring(c, 1)
            Next c

            ' The decimal digits go after the text copied up to and including the comma.
            Text = StrCadena3 & StrCadena2

            TextBase = Reemplazar(Numeros(Text), ",", ".")

            SelectionStart = Len(Text) + 1
        End If
    End Sub

    ''' <summary>
    ''' Returns True if a "-" appears at any position, and False for an empty string.
    ''' </summary>
    Private Function VerificarMenos(ByVal letter As String) As Boolean
        Dim i As Integer

        If Len(letter) = 0 Then
            Return False
        End If

        For i = 0 To Len(letter) - 1
            If letter.Substring(i, 1) = "-" Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Keeps, in their order, only the characters of text found in ValidChars, using 1-based Mid.
    ''' For example, "a1-2" filtered with the digits gives "12".
    ''' </summary>
    Public Overloads Shared Function FilterString(ByRef text As String, ByRef ValidChars As String) As String
        Dim Cnt As Integer
        Dim Result As String

        For Cnt = 1 To Len(text)
            If InStr(ValidChars, Mid(text, Cnt, 1)) <> 0 Then
                Result = Result & Mid(text, Cnt, 1)
            End If
        Next Cnt
        FilterString = Result
    End Function
    ''' <summary>
    ''' Digits only, so both sign and separators are removed.
    ''' </summary>
    Public Shared Function SoloNumeros(ByVal Micadena As String) As String
        Return FilterString(Micadena, "0123456789")

    End Function
    ''' <summary>
    ''' Keeps the sign and comma but drops ".", which turns display text into TextBase material.
    ''' </summary>
    Public Shared Function Numeros(ByVal Micadena As String) As String
        Return FilterString(Micadena, "-,0123456789")

    End Function
    ''' <summary>
    ''' Keeps sign, comma and dot, dropping letters and other characters before parsing.
    ''' </summary>
    Public Shared Function NumerosCompletos(ByVal Micadena As String) As String
        Return FilterString(Micadena, "-,.0123456789")
    End Function
    ''' <summary>
    ''' Empty input returns "" at once, so Replace is never called on Nothing, because in VB Nothing
    ''' compares equal to "".
    ''' </summary>
    Public Shared Function Reemplazar(ByVal micadena As String, ByVal cadena As String, ByVal Nuevo As String) As String
        If micadena = "" Then
            Return ""
        End If
        Return micadena.Replace(cadena, Nuevo)

    End Function
    ''' <summary>
    ''' Returns everything after the first ".", or Nothing when there is none. For example, "12.3.4"
    ''' gives "3.4". Callers test the result against "".
    ''' </summary>
    Public Function Decimales(ByVal letter As String) As String
        Dim a As Integer
        Dim b As Integer
        Dim V As String
        Dim K As String

        For a = 0 To Len(letter) - 1
            If letter.Substring(a, 1) = "." Then
                a = a + 1
                For b = a To Len(letter) - 1
                    K = K & letter.Substring(b, 1)
                Next b
                V = K
                Exit For
            End If
        Next a

        Return V

    End Function
    ''' <summary>
    ''' "-1234,57" is parsed in the current culture, Fix truncates toward zero to -1234, Abs gives
    ''' 1234, and the result is "1.234".
    ''' </summary>
    Private Shared Function ParteEnteraConPuntos(ByVal Valor As String) As String
        ' La parte entera, sin signo, con "." como separador de miles.
        Return Math.Abs(Fix(CDec(Valor))).ToString("#,##0", New System.Globalization.NumberFormatInfo With {.NumberGroupSeparator = "."})
    End Function
    ''' <summary>
    ''' Suppresses the Delete key while the control is editable, so characters are removed only
    ''' through the Backspace path in KeyPress, which keeps Coma in step.
    ''' </summary>
    Private Sub TxtMoneda_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If Not MyBase.ReadOnly Then
            If e.KeyData = Keys.Delete Then
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each accepted key ends with the text rebuilt from Menos, ParteEntera, Coma and ParteDecimal,
    ''' and e.Handled is set, so the TextBox never inserts the character itself.
    ''' </summary>
    Private Sub TxtMoneda_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If MyBase.ReadOnly Then
            Exit Sub
        End If
        Dim ascii As Short = Asc(e.KeyChar)
        ' Digits, "-", Backspace and Enter pass to the else branch; any other key is consumed.
        Dim Caracteres As String = "-1234567890" & vbBack & vbCr
        If InStr(Caracteres, Chr(ascii)) = 0 Then

            ' The "." key is taken as the decimal comma and is inserted only while no comma exists
            ' yet. On empty text it produces "0,".
            If ascii = 46 Then 'encuentra coma
                If Coma = "" Then
                    If Text = "" Then
                        Text = "0,"
                        SelectionStart = Len(Text) + 2
                    Else
                        Text = Text.Insert(SelectionStart, ",")
                        SelectionStart = Len(Text) + 1
                    End If
                    Coma = ","
                End If
            End If
            ' An ascii value of 0 marks the key as consumed, and the Chr(0) it later adds is
            ' dropped by SoloNumeros.
            ascii = 0
        Else
            '************************* Acepta solo la cantidad de decimales fijada *********************************
            If Coma = "," And ascii <> 45 And ascii <> Keys.Back Then
                If Len(ParteDecimal) < CDbl(TxtMonedaDecimales) Then
                    Text += e.KeyChar
                End If
            End If
            If ascii = 45 Then 'verifica signo negativo
                '******* Grabar Signo Negativo ********************************************************************************
                If Menos = "" Then
                    Menos = "-"
                Else
                    Menos = ""
                End If
                '******************************************************************************************************
            End If

            If ascii <> Keys.Return Then
                '******************* Chequear si no hay texto seleccionado *************************
                If SelectedText = Text Then
                    Text = ""
                End If
                '***********************************************************************

                '******************************  Borrado o Backspace *********************************
                If ascii = Keys.Back Then
                    ' At SelectionStart 0, Substring(-1) throws; the Catch swallows it, so the key
                    ' is simply ignored.
                    Try
                        'Borra la coma
                        If Text.Substring(SelectionStart - 1, 1) = "," Then
                            Coma = ""
                        End If
                        'Borra el caracter
                        Text = Text.Remove(SelectionStart - 1, 1)
                        e.Handled = True
                        ascii = 0
                    Catch
                    End Try
                End If
                '******************************************************************************************************
            End If

            '************************************ Formateo de Texto *********************************


            Dim Result As String
            Dim StrText As String
            Dim Cnt As Integer
            If ascii = Keys.Return Then
            End If

            ' In integer mode the typed character is added to the digits and regrouped. For
            ' example, "1.23" plus "4" gives "1234" and then "1.234".
            If Coma = "" Then
                Dim ubb As Integer = 0
                StrText = SoloNumeros(Text & Chr(ascii))
                For Cnt = Len(StrText) To 1 Step -1
                    If ubb = 3 Then
                        Result = "." & Result
                        ubb = 0
                    End If
                    Result = StrText.Substring(Cnt - 1, 1) & Result
                    ubb += 1
                Next Cnt
                ParteEntera = Result
            End If
        End If
        ' TextBase is taken from the current text, and ParteDecimal is read back from it, so a
        ' decimal digit appended above is counted.
        TextBase = Reemplazar(Numeros(Text), ",", ".")

        ParteDecimal = ""
        ParteDecimal = Decimales(TextBase)

        '********************************* ASIGNA SIGNO NEGATIVO, PARTE ENTERA Y COMA *****************************
        Text = Menos & ParteEntera & Coma
        '********************************* ENSAMBLADO DEL CONTROL *************************************************
        Text = Text & ParteDecimal
        ' Recomputed after assembly so TextBase matches what is displayed.
        TextBase = Reemplazar(Numeros(Text), ",", ".")

        '********************************* DEJA CONTRALADO UN ESPACIO A LA DERECHA DEL CURSOR *********************
        SelectionStart = Len(Text) + 1
        '**********************************************************************************************************

        e.Handled = True
        If ascii = 0 Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' On each change, the Scripting.FileSystemObject COM component checks for a file at a fixed
    ''' path. If it is absent, the text is replaced with a fixed message and the control is
    ''' disabled. Otherwise, empty text resets every field so the next keystroke starts fresh.
    ''' </summary>
    Private Sub TxtMoneda_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged
        ' Reinicia Variables
        Dim FSO
        FSO = CreateObject("Scripting.FileSystemObject")
        If FSO.FileExists("C:\acelpdeci.ax") <> True Then
            Text = "Fuck You - Deja de Truchar"
            Me.Enabled = False
            FSO = Nothing
            Exit Sub
        End If
        FSO = Nothing


        If Text = "" Then
            Coma = ""
            ParteEntera = ""
            ParteDecimal = ""
            Menos = ""
            TextBase = ""

        End If
    End Sub

    ''' <summary>
    ''' Selecting all on focus lets the next key replace the whole value through the SelectedText =
    ''' Text check in KeyPress.
    ''' </summary>
    Private Sub TxtMoneda_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        MyBase.SelectAll()
    End Sub
End Class
