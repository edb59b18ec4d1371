' Text box control that filters keystrokes and reads its own text as numbers, dates, bytes or an
' IPv4 address. KeyPress accepts or blocks each typed character based on the OnlyNum, IpFormat and
' EvalExpress flags. KeyDown steps the value with the arrow keys and respects MaxVal and MinVal
' while UseMaxMin is set. The read-only Value_ properties, Overflow and Underflow all parse the
' current Text on every read, so they hold no state. Most of them swap commas for periods first,
' because Val only treats a period as a decimal point.
Imports System.Windows.Forms

Public Class NumericTextBox1

    Sub About()
        Dim msg = "Numeric Text Box es una caja de texto modificada para operar " + vbCrLf
        msg += "con números, direcciones IP y mayúsculas o minúsculas" + vbCrLf + vbCrLf
        msg += "By GalleRio 1995-2015" + vbCrLf + vbCrLf
        msg += "Evaluador de expresiones matemáticas por" + vbCrLf
        msg += "Mr. John Smith" + vbCrLf
        msg += "http://www.codeproject.com/Articles/646391/A-complex-Mathematics-expression-evaluation-module" + vbCrLf

        MessageBox.Show(msg, "Numeric Text Box", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub
    ''' <summary>
    ''' CType parses with the current culture. Text that does not parse returns the current date and
    ''' time instead of raising an error.
    ''' </summary>
    Public ReadOnly Property dateValue() As Date
        Get

            Try
                Return CType(Me.Text, Date)
            Catch ex As Exception
                Return Now()
            End Try

        End Get

    End Property
    ''' <summary>
    ''' Read by KeyPress: when set, Enter evaluates the text and periods or commas are not limited
    ''' to one.
    ''' </summary>
    Private _EvalExpress As Boolean
    ''' <summary>
    ''' Permite, si es True, pulsando ENTER en el control, evaluar matemáticamente la expresión encontrada en él
    ''' (PropertyGrids de VB2005)
    ''' </summary>
    Public Property EvalExpress() As Boolean
        Get
            Return _EvalExpress
        End Get
        Set(ByVal value As Boolean)
            _EvalExpress = value
        End Set
    End Property


#Region "Valores numéricos devueltos"

    ''' <summary>
    ''' Text that is empty, has a decimal part such as "12.5", or is out of range makes Convert
    ''' throw, so the result is 0. Unlike Value_UInt16, it does not clamp.
    ''' </summary>
    Public ReadOnly Property Value_Int16() As Int16
        Get

            Try
                Return Convert.ToInt16(Me.Text)

            Catch ex As Exception
                Return 0
            End Try

        End Get
    End Property
    Public ReadOnly Property Value_UInt16() As UInt16
        Get
            Dim NewStr As String = Me.Text.Replace(",", ".")
            ' Val stops at the first character it cannot read, so "3,7abc" becomes "3.7abc" and
            ' gives 3.7, and empty text gives 0.
            Dim DoubleValue As Double = Val(NewStr)

            If DoubleValue > System.UInt16.MaxValue Then
                Return System.UInt16.MaxValue
            End If

            If DoubleValue < 0 Then
                Return 0
            End If

            ' The clamps above keep Convert from overflowing: 70000 gives 65535 and -5 gives 0.
            ' Convert rounds halves to even, so 2.5 gives 2 and 3.5 gives 4.
            Return Convert.ToUInt16(DoubleValue)

        End Get

    End Property


    Public ReadOnly Property Value_Int32() As Int32
        Get


            Try
                Return Convert.ToInt32(Me.Text)
            Catch ex As Exception
                Return 0
            End Try

        End Get
    End Property

    Public ReadOnly Property Value_UInt32() As UInt32
        Get
            Try
                Return Convert.ToUInt32(Me.Text)
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    Public ReadOnly Property Value_Int64() As Int64
        Get
            Try
                Return Convert.ToInt64(Me.Text)
            Catch ex As Exception
                Return 0
            End Try
        End Get

    End Property


    Public ReadOnly Property Value_Single() As Single
        Get
            Dim NewStr As String = Me.Text.Replace(",", ".")
            Dim DoubleValue As Double = Val(NewStr)

            ' Values beyond the Single range are clamped to its limits instead of becoming
            ' infinity when narrowed.
            If DoubleValue > System.Single.MaxValue Then
                Return System.Single.MaxValue
            End If

            If DoubleValue < System.Single.MinValue Then
                Return System.Single.MinValue
            End If

            Return Convert.ToSingle(DoubleValue)


        End Get
    End Property

    Public ReadOnly Property Value_Double() As Double
        Get

            ' Same comma handling as the other Val-based reads, but with no range check.
            Return Val(Me.Text.Replace(",", "."))

        End Get
    End Property

    Public ReadOnly Property Value_Decimal() As Decimal

        Get
            Try
                ' Invariant culture means "1,5" reads as 1.5 under any locale. However, "1,000.5"
                ' becomes "1.000.5", which has two decimal points and returns 0.
                Return Convert.ToDecimal(Me.Text.Replace(",", "."), Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                Return 0D
            End Try
        End Get

    End Property


    Public ReadOnly Property Value_Bytes() As Byte()

        Get

            ' The byte layout depends on the platform's default encoding, not on a fixed one.
            Return System.Text.Encoding.Default.GetBytes(Me.Text)

        End Get

    End Property
#End Region


    ''' <summary>
    ''' Si es true sólo admite dígitos
    ''' </summary>
    Private _OnlyNum As Boolean
    ''' <summary>
    ''' Used only in the Case Else branch of KeyPress. Digits, period, comma, Backspace, Enter and
    ''' Escape have their own cases and still get through.
    ''' </summary>
    Public Property OnlyNum() As Boolean
        Get
            Return _OnlyNum
        End Get
        Set(ByVal value As Boolean)
            _OnlyNum = value
        End Set
    End Property

    ''' <summary>
    ''' Si es true admite sólo dígitos y el punto en forma numérica, ademas del formato
    ''' de direcciones IP
    ''' </summary>
    Private _IpFormat As Boolean
    ''' <summary>
    ''' In KeyPress, allows digits and up to three periods, and blocks commas and every other
    ''' character.
    ''' </summary>
    Public Property IpFormat() As Boolean
        Get
            Return _IpFormat
        End Get
        Set(ByVal value As Boolean)
            _IpFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Si la dirección IP s válida devuelve true
    ''' </summary>
    Public ReadOnly Property IsValidIP() As Boolean

        Get

            Dim arr As String() = Split(Me.Text, ".")

            If arr.Length <> 4 Then
                Return False
            End If

            ' Each part must be digits alone, from 0 to 255; an empty part is not valid.
            For i = 0 To arr.Length - 1

                ' NumberStyles.None rejects signs and spaces, and Byte rejects anything above 255.
                ' Leading zeros such as "010" still pass.
                If Not Byte.TryParse(arr(i), Globalization.NumberStyles.None, Nothing, Nothing) Then
                    Return False
                End If

            Next

            Return True

        End Get

    End Property

    Private _ToUpper As Boolean
    Public Property ToUpper() As Boolean
        Get
            Return Me._ToUpper
        End Get
        Set(ByVal value As Boolean)
            Me._ToUpper = value
            ' Setting this True clears ToLower, so the two are never both True. Setting it False
            ' leaves ToLower as it was.
            If Me._ToUpper Then
                Me._ToLower = Not Me._ToUpper
            End If
        End Set

    End Property

    Private _ToLower As Boolean
    Public Property ToLower() As Boolean
        Get
            Return Me._ToLower
        End Get
        Set(ByVal value As Boolean)
            Me._ToLower = value
            ' Mirror of ToUpper: True here clears ToUpper.
            If Me._ToLower Then
                Me._ToUpper = Not Me._ToLower
            End If
        End Set

    End Property

    ''' <summary>
    ''' Devuelve la dirección IP expresada según Uint32
    ''' </summary>
    Public ReadOnly Property IPu32() As UInt32

        Get

            Dim arr As String() = Split(Me.Text, ".")

            Dim b(3) As Byte

            Try
                For i As Integer = 3 To 0 Step -1

                    ' Fewer than four parts give a negative index and throw, so the result is 0;
                    ' with more than four, only the last four are used. An octet such as "300" or
                    ' "" also makes CByte throw.
                    b(i) = CByte(arr(arr.Length - 1 - i))

                Next

                Return BitConverter.ToUInt32(b, 0)

            Catch ex As Exception
                Return 0
            End Try

        End Get

    End Property

    ''' <summary>
    ''' Valor máximo admitido. Sólo es && cuando UseMaxMin es = true
    ''' </summary>
    Private _MaxVal As Double
    ''' <summary>
    ''' Valor máximo admitido
    ''' </summary>
    Public Property MaxVal() As Double
        Get
            ' Only KeyDown and Overflow check this, and only when UseMaxMin is True. Typed text is
            ' never checked against it.
            Return Me._MaxVal
        End Get
        Set(ByVal value As Double)
            Me._MaxVal = value
        End Set

    End Property

    ''' <summary>
    ''' Valor mínimo admitido. Sólo es && cuando UseMaxMin es = true
    ''' </summary>
    Private _MinVal As Double
    ''' <summary>
    ''' Valor mínimo admitido
    ''' </summary>
    Public Property MinVal() As Double
        Get
            Return Me._MinVal
        End Get
        Set(ByVal value As Double)
            Me._MinVal = value
        End Set

    End Property


    ''' <summary>
    ''' Determina si se comprueban los valores máximo y mínimo
    ''' </summary>
    Private _UseMaxMin As Boolean
    ''' <summary>
    ''' Determina si se comprueban los valores máximo y mínimo
    ''' </summary>
    Public Property UseMaxMin() As Boolean
        Get
            ' Turns on the bounds in KeyDown and the Overflow and Underflow checks.
            Return Me._UseMaxMin
        End Get
        Set(ByVal value As Boolean)
            Me._UseMaxMin = value
        End Set

    End Property

    ''' <summary>
    ''' Si el valor introducido supera al máximo configurado devuelve True
    ''' </summary>
    Public ReadOnly Property Overflow() As Boolean

        Get

            If Me._UseMaxMin = False Then Return False


            Dim NewStr As String = Me.Text.Replace(",", ".")
            Dim DoubleValue As Double = Val(NewStr)

            ' The comparison is strict, so a value equal to MaxVal is not an overflow.
            If DoubleValue > Me._MaxVal Then
                Return True
            Else
                Return False
            End If

        End Get
    End Property

    ''' <summary>
    ''' Si el valor introducido es inferior al mínimo devuelve True
    ''' </summary>
    Public ReadOnly Property Underflow() As Boolean

        Get

            If Me._UseMaxMin = False Then Return False

            Dim NewStr As String = Me.Text.Replace(",", ".")
            Dim DoubleValue As Double = Val(NewStr)

            ' The comparison is strict, so a value equal to MinVal is not an underflow.
            If DoubleValue < Me._MinVal Then
                Return True
            Else
                Return False
            End If

        End Get
    End Property

    ''' <summary>
    ''' Caracter que es utilizado como separador de decimales por el control
    ''' </summary>
    Public ReadOnly Property SepDec() As String
        Get
            ' Reports the culture's separator. The readers above convert commas to periods
            ' whatever this returns.
            Return System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        End Get
    End Property


    Private Sub NumericTextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode

            Case Keys.Up

                ' Up adds 1, or 10 with Shift: "4,5" becomes 5.5.
                Dim num = Val(Me.Text.Replace(",", "."))
                If e.Shift Then num += 10 Else num += 1
                ' A step past the bound leaves the text unchanged instead of clamping. With MaxVal
                ' 100, Shift+Up on 95 would give 105, so nothing happens.
                If Me._UseMaxMin Then If num > Me._MaxVal Then Exit Select
                ' ToString uses the current culture and may write a comma. The readers turn it
                ' back into a period.
                Me.Text = num.ToString


            Case Keys.Down

                Dim num = Val(Me.Text.Replace(",", "."))
                If e.Shift Then num -= 10 Else num -= 1
                If Me._UseMaxMin Then If num < Me._MinVal Then Exit Select
                Me.Text = num.ToString

        End Select

    End Sub

    Private Sub NumericTextBox1_KeyPress(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        ' Setting e.Handled to True drops the typed character; leaving it False lets it through.
        Select Case e.KeyChar.ToString

            Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                'deja pasar el número

            Case "."

                If Me._IpFormat Then

                    ' Counts periods anywhere in the text, whatever is selected. A fourth period
                    ' is refused.
                    Dim CntStr As Integer = 0

                    For Each ch As Char In Me.Text.ToCharArray

                        If ch = "." Then CntStr += 1

                    Next

                    If CntStr >= 3 Then e.Handled = True

                Else

                    If Me._EvalExpress Then
                        Exit Sub
                    End If

                    ' Outside IP and expression modes, only one decimal separator is allowed,
                    ' whether it is a comma or a period.
                    If Me.Text.IndexOf(",") >= 0 Or Me.Text.IndexOf(".") >= 0 Then
                        e.Handled = True
                        Exit Sub
                    End If

                End If

            Case ","

                ' Blocks commas in IP mode. The later checks can only block again, never unblock.
                If Me._IpFormat Then e.Handled = True

                If Me._EvalExpress Then
                    Exit Sub
                End If

                If Me.Text.IndexOf(",") >= 0 Or Me.Text.IndexOf(".") >= 0 Then
                    e.Handled = True
                    Exit Sub
                End If

            ' Backspace falls through unfiltered, even with OnlyNum or IpFormat set.
            Case Chr(Keys.Back)

            Case Chr(Keys.Enter)

                If Me._EvalExpress Then
                    Try
                        ' The result is written back as text, with commas changed to periods so
                        ' Val can read it again. The caret is then moved to the end.
                        Dim DoubleVal As Double = Mathematical.Expression.Evaluate(Me.Text)
                        Me.Text = DoubleVal.ToString
                        Me.SelectionLength = 0
                        Me.Text = Me.Text.Replace(",", ".")
                        Me.SelectionStart = Me.Text.Length
                    Catch ex As Exception
                        ' On any evaluation failure the box shows "Error", which the numeric
                        ' readers turn into 0.
                        Me.Text = "Error"
                    End Try
                    ' Enter is consumed only in expression mode; otherwise it passes through
                    ' untouched.
                    e.Handled = True
                End If

            Case Chr(Keys.Escape) 'cualquier código que quieras

                ' Escape always clears the box, whatever the mode.
                Me.Text = ""
                e.Handled = True

            Case Else

                ' With OnlyNum or IpFormat, every character not caught by an earlier case is
                ' blocked, including the minus sign.
                If Me._OnlyNum Or Me._IpFormat Then e.Handled = True
        End Select

    End Sub

    ''' <summary>
    ''' Errors from the base getter or setter are written to debug output and swallowed. In that
    ''' case the getter returns Nothing and the setter leaves the text as it was.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Try
                Return MyBase.Text

            Catch ex As Exception
                Debug.Print(ex.Message)
                Return Nothing
            End Try

        End Get
        Set(ByVal value As String)

            Try
                MyBase.Text = value
            Catch ex As Exception
                Debug.Print(ex.Message)
            End Try

        End Set
    End Property

    Private Sub NumericTextBox1_BorderStyleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BorderStyleChanged

    End Sub

    Private Sub NumericTextBox1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp

    End Sub

    Private Sub NumericTextBox1_StyleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.StyleChanged

    End Sub
End Class
