Imports System.Globalization
Imports System.Threading
Imports NumericTextBox

' NumericTextBox1 on a shown form; typed characters reach it as the WM_CHAR messages a user's keys
' produce (the base text box inserts what the control lets through), and Up/Down as WinForms raises
' KeyDown, with the modifiers in KeyData.
Public Class NumericTextBoxTests
    Implements IDisposable

    ''' <summary>
    ''' The subclass exists only to reach the protected members WndProc, OnKeyDown and OnKeyPress
    ''' from the tests.
    ''' </summary>
    Private Class Caja
        Inherits NumericTextBox1
        Sub Teclea(s As String)
            For Each ch In s
                ' &H102 is WM_CHAR with the character code as wParam; going through WndProc lets
                ' both the control's filter and the base insertion act on it, as real typing
                ' would.
                Dim m = Message.Create(Handle, &H102, New IntPtr(AscW(ch)), IntPtr.Zero)
                WndProc(m)
            Next
        End Sub
        Sub Escribe(s As String)
            ' Clearing the text first puts the caret at 0, so every Escribe starts from an empty
            ' box.
            Text = ""
            Teclea(s)
        End Sub
        Sub Tecla(k As Keys)
            ' This calls the handler directly, so only the control's own KeyDown logic runs and no
            ' character is inserted.
            OnKeyDown(New KeyEventArgs(k))
        End Sub
        ''' <summary>
        ''' True means the control's KeyPress handler marked the key as handled, that is, rejected
        ''' it.
        ''' </summary>
        Function Rechaza(ch As Char) As Boolean
            Dim e As New KeyPressEventArgs(ch)
            OnKeyPress(e)
            Return e.Handled
        End Function
    End Class

    Private ReadOnly Frm As New Form
    Private ReadOnly C As New Caja
    ''' <summary>
    ''' The thread culture is saved before any test changes it through Idioma, and Dispose restores
    ''' it.
    ''' </summary>
    Private ReadOnly Cultura As CultureInfo = Thread.CurrentThread.CurrentCulture

    Public Sub New()
        Frm.Controls.Add(C)
        ' Showing the form creates the handle that Teclea puts into each message.
        Frm.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Thread.CurrentThread.CurrentCulture = Cultura
        Frm.Dispose()
    End Sub

    Private Shared Sub Idioma(nombre As String)
        Thread.CurrentThread.CurrentCulture = New CultureInfo(nombre)
    End Sub

    <Fact>
    Public Sub Teclas_OnlyNum_Punto_Coma_Esc()
        C.Escribe("12ab-3")
        Assert.Equal("12ab-3", C.Text)                    ' sin OnlyNum pasa todo
        C.OnlyNum = True
        C.Escribe("12ab-3 4")
        ' With OnlyNum set, the letters, the minus sign and the space are all dropped.
        Assert.Equal("1234", C.Text)
        Assert.False(C.Rechaza(ChrW(8)))                  ' Backspace sigue pasando con OnlyNum
        C.Escribe("1.5.2,7")
        ' The first '.' is kept, and the later '.' and ',' are dropped, which leaves 1.527.
        Assert.Equal("1.527", C.Text)                     ' un solo separador decimal
        C.Escribe("3,5.1,")
        ' Here the first separator is the comma, so later separators of either kind are dropped.
        Assert.Equal("3,51", C.Text)
        C.Teclea(ChrW(27))
        Assert.Equal("", C.Text)                          ' Esc borra
        C.OnlyNum = False
        C.EvalExpress = True                              ' una expresión lleva varios decimales
        C.Escribe("1.5+2,5*0.1")
        Assert.Equal("1.5+2,5*0.1", C.Text)
        C.Teclea(ChrW(27))
        Assert.Equal("", C.Text)
    End Sub

    <Fact>
    Public Sub Teclas_IpFormat_IsValidIP_IPu32()
        C.IpFormat = True
        C.OnlyNum = True
        C.Escribe("19,2.168.1a.10.5")
        ' The comma and the 'a' are dropped, which gives 192.168.1.10.5; the fourth dot is then
        ' dropped too, which leaves 192.168.1.105.
        Assert.Equal("192.168.1.105", C.Text)            ' coma fuera, cuarto punto tragado
        C.Escribe("192.168.1.10")
        Assert.True(C.IsValidIP)
        ' The octets 192, 168, 1 and 10 are C0, A8, 01 and 0A, with the first octet as the highest
        ' byte.
        Assert.Equal(&HC0A8010AUI, C.IPu32)
        C.Text = "10.0.0.255"
        Assert.True(C.IsValidIP)
        ' The octets 10, 0, 0 and 255 give 0A 00 00 FF.
        Assert.Equal(&HA0000FFUI, C.IPu32)
        ' An octet above 255, three or five octets, an empty text, a trailing dot and a non-digit
        ' inside an octet are all invalid.
        For Each mal In {"192.168.1.256", "10.0.0", "1.2.3.4.5", "", "192.168.1.", "1a.2.3.4"}
            C.Text = mal
            Assert.False(C.IsValidIP, mal)
        Next
        ' Invalid addresses give 0 instead of a partial value.
        For Each mal In {"192.168.1.256", "10.0.0"}
            C.Text = mal
            Assert.Equal(0UI, C.IPu32)
        Next
    End Sub

    <Fact>
    Public Sub Flechas_Pasos_Dentro_De_MaxVal_MinVal()
        C.Text = "5"
        C.Tecla(Keys.Up)
        Assert.Equal("6", C.Text)
        C.Tecla(Keys.Up Or Keys.Shift)                    ' Mayús: pasos de 10
        Assert.Equal("16", C.Text)
        C.Tecla(Keys.Down Or Keys.Shift)
        C.Tecla(Keys.Down)
        ' From 16, one Shift+Down gives 6 and one Down gives 5.
        Assert.Equal("5", C.Text)
        C.UseMaxMin = True
        C.MaxVal = 7
        C.MinVal = 4
        C.Tecla(Keys.Up Or Keys.Shift)                    ' pasaría el máximo: no se da
        Assert.Equal("5", C.Text)
        C.Tecla(Keys.Up) : C.Tecla(Keys.Up) : C.Tecla(Keys.Up)
        ' The first two presses reach 7, and the third is refused at the maximum.
        Assert.Equal("7", C.Text)
        For i = 1 To 5 : C.Tecla(Keys.Down) : Next
        ' Five presses from 7 stop at the minimum of 4.
        Assert.Equal("4", C.Text)
        C.Tecla(Keys.Left)
        ' Left is not a step key, so the value is unchanged.
        Assert.Equal("4", C.Text)
    End Sub

    <Fact>
    Public Sub Flechas_Con_Decimales_En_Cultura_De_Coma()
        Idioma("es-ES")
        C.Escribe("2,5")
        C.Tecla(Keys.Up)
        ' In es-ES the comma is the decimal separator, and the result keeps it.
        Assert.Equal("3,5", C.Text)
        C.Tecla(Keys.Up)
        Assert.Equal("4,5", C.Text)
        C.Tecla(Keys.Down Or Keys.Shift)
        ' Shift+Down takes away 10: 4,5 − 10 = −5,5.
        Assert.Equal("-5,5", C.Text)
        Assert.Equal(-5.5, C.Value_Double)
    End Sub

    <Fact>
    Public Sub Enter_Con_EvalExpress()
        C.Escribe("1+2" & vbCr)
        ' The carriage return is not inserted, and the text is left as typed.
        Assert.Equal("1+2", C.Text)                       ' sin EvalExpress Enter no evalúa
        C.EvalExpress = True
        ' A trailing operator, letters, an open parenthesis and an empty text all give "Error";
        ' 10-4*3 = -2 shows that multiplication is done first.
        For Each caso In {({"(1+2)*3.5", "10.5"}), ({"7/2", "3.5"}), ({"10-4*3", "-2"}), ({"2,5*2", "5"}),
                          ({"2+", "Error"}), ({"abc", "Error"}), ({"(1", "Error"}), ({"", "Error"})}
            C.Escribe(caso(0) & vbCr)
            Assert.Equal(caso(1), C.Text)
        Next
        Idioma("es-ES")                                   ' el resultado queda con punto
        C.Escribe("1,25+1.25" & vbCr)
        ' The comma and the point are both read as decimal separators: 1,25 + 1.25 = 2.5.
        Assert.Equal("2.5", C.Text)
        Assert.Equal(2.5, C.Value_Double)
    End Sub

    <Fact>
    Public Sub Lecturas_Value()
        C.Text = "1234"
        Assert.Equal(1234S, C.Value_Int16)
        Assert.Equal(1234US, C.Value_UInt16)
        Assert.Equal(1234, C.Value_Int32)
        Assert.Equal(1234UI, C.Value_UInt32)
        Assert.Equal(1234L, C.Value_Int64)
        Assert.Equal(1234D, C.Value_Decimal)
        Assert.Equal(1234.0F, C.Value_Single)
        Assert.Equal(1234.0, C.Value_Double)
        ' Value_Bytes gives the character codes of the text, so '1' to '4' are 49 to 52.
        Assert.Equal(New Byte() {49, 50, 51, 52}, C.Value_Bytes)
        For Each nombre In {"en-US", "es-ES"}            ' coma o punto: el mismo decimal
            Idioma(nombre)
            For Each t In {"3,7", "3.7"}
                C.Text = t
                Assert.Equal(3.7, C.Value_Double)
                Assert.Equal(3.7F, C.Value_Single)
                Assert.Equal(3.7D, C.Value_Decimal)
                ' The test expects 3.7 to round to 4 for UInt16, while Int32 gives 0.
                Assert.Equal(4US, C.Value_UInt16)
                Assert.Equal(0, C.Value_Int32)
            Next
        Next
        C.Text = "-70000"
        Assert.Equal(0S, C.Value_Int16)                   ' fuera de rango o no numérico: 0
        Assert.Equal(0US, C.Value_UInt16)
        Assert.Equal(-70000, C.Value_Int32)
        Assert.Equal(0UI, C.Value_UInt32)
        C.Text = "70000"
        ' Above its range UInt16 clamps to its maximum, whereas Int16 and UInt32 above give 0 for
        ' -70000.
        Assert.Equal(UShort.MaxValue, C.Value_UInt16)
        C.Text = "1e40"
        ' 1e40 is beyond Single's range and clamps to Single.MaxValue.
        Assert.Equal(Single.MaxValue, C.Value_Single)
        C.Text = "abc"
        Assert.Equal(0L, C.Value_Int64)
        Assert.Equal(0D, C.Value_Decimal)
        Assert.Equal(0.0, C.Value_Double)
    End Sub

    <Fact>
    Public Sub Overflow_Underflow()
        C.MaxVal = 10
        C.MinVal = -5
        C.Text = "99"
        Assert.False(C.Overflow)                          ' sin UseMaxMin nunca
        C.Text = "-99"
        Assert.False(C.Underflow)
        C.UseMaxMin = True
        ' UseMaxMin now applies the MinVal of -5 to the -99 already in the box.
        Assert.True(C.Underflow)
        Assert.False(C.Overflow)
        C.Text = "-5"
        ' The limits are inclusive: -5 and 10 are neither underflow nor overflow.
        Assert.False(C.Underflow)
        C.Text = "10"
        Assert.False(C.Overflow)
        C.Text = "10,5"
        ' 10,5 is read as 10.5, which is above MaxVal.
        Assert.True(C.Overflow)
        Assert.False(C.Underflow)
    End Sub
End Class
