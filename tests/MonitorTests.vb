Imports System.IO.Ports
Imports Nodo_GSM_Prog

' Monitor (frmMonitor, clsMonitor, FormBigMon) contra el sustituto del nodo (stubs/nodo.sh) en un
' par pty, o contra un nodo que la prueba misma atiende. El extremo del programa es ./COM<n> en el
' directorio de trabajo; abrirlo con DTR pide MONO_CONFIG (lo pone test.sh con nodo.sh).
Public Class MonitorTests
    Private Shared Sub Nodo(Args As String)
        NodoFixture.Bash(NodoFixture.Script & " " & Args)
    End Sub

    Private Shared Function Esperar(c As Func(Of Boolean), Optional ms As Integer = 10000) As Boolean
        Dim sw = Stopwatch.StartNew
        Do Until c() OrElse sw.ElapsedMilliseconds > ms
            Application.DoEvents() : Threading.Thread.Sleep(5)
        Loop
        Return c()
    End Function

    ' Abre el monitor y agrega los ítems como el usuario: {dirección, tipo, bit}.
    Private Shared Function Monitor(ParamArray Items()() As Integer) As frmMonitor
        Dim f As New frmMonitor
        f.Show()
        For Each it In Items
            CType(f.Controls("nmDir"), NumericUpDown).Value = it(0)
            CType(f.Controls("cbTipo"), ComboBox).SelectedIndex = it(1)
            CType(f.Controls("nmBit"), NumericUpDown).Value = it(2)
            CType(f.Controls("cmdAgregar"), Button).PerformClick()
        Next
        Return f
    End Function

    Private Shared Function Valor(f As frmMonitor, Fila As Integer) As String
        Return CType(f.Controls("lvItems"), ListView).Items(Fila).SubItems(4).Text
    End Function

    Private Shared Function MB(f As frmMonitor) As clsModBus.ModBus1
        Return GetType(frmMonitor).GetField("_MB", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
    End Function

    <Fact>
    Public Sub Monitor_LeeEscribeYElDisplaySigue()
        Nodo("start 1 41")
        Dim f = Monitor({10, 1, 0}, {20, 2, 0}, {30, 3, 0}, {40, 0, 3})
        Try
            f.Iniciar("COM41", 9600, 1)
            Assert.True(Esperar(Function() Valor(f, 3) = "0"), Valor(f, 3))
            CType(f.Controls("lvItems"), ListView).Items(2).Selected = True
            CType(f.Controls("cmdDisplay"), Button).PerformClick()
            Dim Big As Form = f.OwnedForms(0), Fila As NumericUpDown = Big.Controls("nmRow"), Disp As Control = Big.Controls("lbDisp")
            Assert.Equal(2D, Fila.Value)

            f.Escribir(0, -1234)    ' Wr4x
            Assert.True(Esperar(Function() Valor(f, 0) = "-1234"), Valor(f, 0))
            f.Escribir(1, -100000)  ' Wr4xBytes, dos registros
            Assert.True(Esperar(Function() Valor(f, 1) = "-100000"), Valor(f, 1))
            f.Escribir(2, 2.5D)     ' Wr4xBytes con un Single
            Assert.True(Esperar(Function() Valor(f, 2) = (2.5F).ToString AndAlso Disp.Text = Valor(f, 2)), Disp.Text)
            f.Escribir(3, 1)        ' Wr4xBit, bit 3
            Assert.True(Esperar(Function() Valor(f, 3) = "1"), Valor(f, 3))

            Fila.Value = 1     ' el display pasa a la fila 1 mientras sigue el sondeo
            Assert.True(Esperar(Function() Disp.Text = "-100000"), Disp.Text)

            CType(f.Controls("cmdDetener"), Button).PerformClick()
            Assert.False(MB(f).PuertoAbierto)
        Finally
            f.Close()
            Nodo("stop 41")
        End Try
    End Sub

    ' Sin respuesta (el nodo atiende otro ID) la escritura se descarta y los ítems quedan marcados
    ' tras los reintentos; sin el nodo, el puerto no se puede abrir.
    <Fact>
    Public Sub Monitor_MarcaErroresTrasReintentos()
        Nodo("start 1 42")
        Dim f = Monitor({10, 1, 0}, {11, 0, 2})
        Try
            f.Iniciar("COM42", 9600, 5)
            f.Escribir(0, 7)
            Assert.True(Esperar(Function() Valor(f, 0) = "Error al escribir (SinRta)"), Valor(f, 0))
            Assert.True(Esperar(Function() Valor(f, 0) = "Error (SinRta)" AndAlso Valor(f, 1) = "Error (SinRta)"), Valor(f, 1))
            Assert.Equal(Drawing.Color.Red, CType(f.Controls("lvItems"), ListView).Items(1).ForeColor)
            CType(f.Controls("cmdDetener"), Button).PerformClick()
            Nodo("stop 42")
            f.Iniciar("COM42", 9600, 1)
            Assert.True(Esperar(Function() Valor(f, 1) = "Error (puerto no disponible)"), Valor(f, 1))
        Finally
            f.Close()
            Nodo("stop 42")
        End Try
    End Sub

    ' La prueba hace de nodo: responde con el CRC dañado las tres primeras lecturas de la dirección
    ' 10 y todas las de la 20. Cada respuesta lleva cuántas lecturas de esa dirección llegaron.
    <Fact>
    Public Sub Monitor_ReintentaTrasErrorDeCRC()
        Dim Dev = IO.Path.Combine(IO.Path.GetTempPath(), "mondev" & Process.GetCurrentProcess.Id)
        IO.File.Delete("COM43")
        Dim Socat = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=" & IO.Path.GetFullPath("COM43") & " pty,raw,echo=0,link=" & Dev) With {
                                  .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Dim Cuenta As New Dictionary(Of Integer, Integer) From {{10, 0}, {20, 0}}
        Dim P As New SerialPort(Dev, 9600), Fin As Boolean
        Dim Atiende As New Threading.Thread(
            Sub()
                Dim crc As New ModBusCom.clsCRC16, Q(7) As Byte
                Do Until Fin
                    If P.BytesToRead < 8 Then Threading.Thread.Sleep(2) : Continue Do
                    P.Read(Q, 0, 8)
                    Dim d As Integer = Q(3) + 1
                    Cuenta(d) += 1
                    Dim R As Byte() = {Q(0), 3, 2, 0, CByte(Cuenta(d)), 0, 0}
                    Dim c As UInt16 = crc.CRC16(R, 5, 0)
                    R(5) = c >> 8 : R(6) = c And &HFF
                    If d = 20 OrElse Cuenta(d) <= 3 Then R(6) = R(6) Xor &HFF
                    P.Write(R, 0, R.Length)
                Loop
            End Sub)
        Dim f As frmMonitor = Nothing
        Try
            Assert.True(Esperar(Function() IO.File.Exists(Dev) AndAlso IO.File.Exists("COM43"), 3000))
            P.Open() : Atiende.Start()
            f = Monitor({10, 1, 0}, {20, 1, 0})
            f.Iniciar("COM43", 9600, 1)
            Assert.True(Esperar(Function() Valor(f, 1) <> ""), Valor(f, 1))
            Assert.Equal("4", Valor(f, 0))
            Assert.Equal("Error (CRC)", Valor(f, 1))
            Assert.Equal(4, Cuenta(20))
        Finally
            If f IsNot Nothing Then f.Close()
            Fin = True : If Atiende.IsAlive Then Atiende.Join(1000)
            Socat.Kill() : P.Dispose()
        End Try
    End Sub
End Class
