' Owns the serial port and three timers, and drives reception. COM_DataReceived adds each byte to
' Rx, stops the reply timeout tmrEspera and restarts tmrByte. When tmrByte elapses after a silent
' gap, ProcesarRx handles the frame. If no byte arrives before tmrEspera elapses, the request is
' abandoned with ErrorComunicacion SinRta. tmrAlive raises Alive every two seconds. Reception
' shares the GL.Sts flags set by the send methods, so a new request can only start after one of
' these paths clears them.
Imports System.IO.Ports
Imports System.Timers
Imports System.Threading

Partial Public Class ModBus1
#Region "Timers programados y puerto serial"
    Private WithEvents tmrEspera As Timers.Timer
    Private WithEvents tmrByte As Timers.Timer
    Private WithEvents COM As SerialPort
    Private WithEvents tmrAlive As Timers.Timer
#End Region

#Region "Variables locales"
    Private ErRxCnt As Long 'Cuenta la cantidad de errores (frames perdidos)
    Private _Ocupado As Boolean
    Private LC As S_Locales
#End Region

#Region "Eventos globales"
    ''' <summary>
    ''' Each value selects the function code in PackRd; DeviceIdent is 43, the code 0x2B that it
    ''' sends.
    ''' </summary>
    Public Enum AreasModBus
        Indefinido = 0
        x0 = 1
        x1 = 2
        x3 = 3
        x4 = 4
        Wx0 = 5
        Wx4 = 6
        DeviceIdent = 43
    End Enum

    Public Enum Enu_Causa_Error
        Indefinido = 0
        CRC
        WatchDog
        PocosBytes
        UART
        SinRta
    End Enum

    Public Event ErrorComunicacion(ByVal nRxBytes As Integer, ByVal RxBytes() As Byte, ByVal Causa As Enu_Causa_Error)
    Public Event ErrorCRC(ByVal nRxBytes As Integer, ByVal RxBytes() As Byte)
    Public Event Recibido4x(ByVal data() As Int16, ByVal nRxBytes As Integer)
    Public Event Recibido0x(ByVal data() As Byte, ByVal nRxBytes As Integer)
    Public Event RtdoEscrit(ByVal Rtdo As Boolean)
    Public Event Identific(ByVal Msg As String, ByVal NextMsg As Integer)
    Public Event EscrituraExitosa(ByVal Area As AreasModBus)
    Public Event RtaCmdUsuario(ByVal data() As Byte, ByVal nRxBytes As Integer)
    Public Event WatchDog()
    Public Event Alive()
#End Region

    Public Sub New()
        COM = New SerialPort
        tmrEspera = New System.Timers.Timer
        tmrEspera.AutoReset = False
        tmrByte = New System.Timers.Timer
        ' By default, 30 ms of silence ends a frame; ProcesarRx may lengthen this interval.
        tmrByte.Interval = 30
        tmrByte.AutoReset = False
        tmrAlive = New System.Timers.Timer
        tmrAlive.Interval = 2000
        ' AutoReset keeps its default of True, so Alive repeats every 2000 ms.
        tmrAlive.Start()
        ' UltimoTxParc must exist before any send method copies four bytes into it.
        GL.Sts.UltimoTxParc = New Byte(3) {}
        Rx = New List(Of Byte)
        LC.IsDisposed = False
    End Sub

    'MODBUS RTU
    Private Sub tmrEspera_Elapsed(sender As Object, e As ElapsedEventArgs) Handles tmrEspera.Elapsed
        If GL.Sts.Comunicando = eComunicando.Detenido Then Exit Sub
        If GL.Sts.EnviandoPaq Or GL.Sts.EsperandoRta Then
            Try
                If COM.IsOpen Then
                    COM.DiscardInBuffer()
                    GL.Sts.ErrInRxBuff = False
                End If
            Catch ex As Exception

            End Try
            GL.Sts.EnviandoPaq = False
            GL.Sts.EsperandoRta = False
            GL.Sts.COM = Modelo_Sts_Comunicacion.Libre

            ' RxBytes is Nothing for this cause, so handlers must check it.
            RaiseEvent ErrorComunicacion(0, Nothing, Enu_Causa_Error.SinRta)
        End If
    End Sub

    Private Sub tmrByte_Elapsed(sender As Object, e As ElapsedEventArgs) Handles tmrByte.Elapsed
        If GL.Sts.Comunicando = eComunicando.Detenido Then Exit Sub
        ' A frame has arrived, so the reply timeout is no longer needed.
        tmrEspera.Stop()
        If LC.IsDisposed Then Exit Sub
        ' DataReceived and ProcesarRx take turns on Rx; a restart of tmrByte by a byte read
        ' meanwhile is void, since ProcesarRx drains what is left.
        SyncLock Rx
            tmrByte.Stop()
            ProcesarRx()
        End SyncLock
    End Sub

    Private Sub COM_DataReceived(sender As Object, e As SerialDataReceivedEventArgs) Handles COM.DataReceived
        If LC.IsDisposed Then Exit Sub
        SyncLock Rx
        If _Ocupado Then Exit Sub
        ' Bytes that arrive with no request pending are discarded.
        If Not (GL.Sts.EnviandoPaq Or GL.Sts.EsperandoRta) Then
            Try
                If COM.IsOpen Then
                    COM.DiscardInBuffer()
                    GL.Sts.ErrInRxBuff = False
                End If
            Catch ex As Exception

            End Try
            Exit Sub
        ElseIf GL.Sts.EsperandoRta Or GL.Sts.EnviandoPaq Then
            Try
                ' Reads one byte per event, and each byte restarts the silence timer, so a frame
                ' ends only after a full tmrByte interval with no data.
                Rx.Add(COM.ReadByte)
                tmrEspera.Stop()
                tmrByte.Start()
            Catch ex As Exception
                Try
                    tmrEspera.Stop()
                    COM.Close()
                Catch ex2 As Exception

                End Try
                ' The request ends here with a UART error, as the reply timeout no longer runs.
                GL.Sts.EnviandoPaq = False
                GL.Sts.EsperandoRta = False
                GL.Sts.COM = Modelo_Sts_Comunicacion.Libre
                RaiseEvent ErrorComunicacion(Rx.Count, Rx.ToArray, Enu_Causa_Error.UART)
            End Try
        End If
        End SyncLock
    End Sub

    Private Sub COM_ErrorReceived(sender As Object, e As SerialErrorReceivedEventArgs) Handles COM.ErrorReceived
        ' Only sets the flag; ProcesarRx checks it and discards the reply.
        GL.Sts.ErrInRxBuff = True
    End Sub

    Private Sub tmrAlive_Elapsed(sender As Object, e As ElapsedEventArgs) Handles tmrAlive.Elapsed
        If LC.IsDisposed Then
            tmrAlive.Stop()
            tmrAlive.Dispose()
            Exit Sub
        End If
        RaiseEvent Alive()
    End Sub

    Private Sub ModBus1_Recibido4x(ByVal data() As Int16, ByVal nRxBytes As Integer) Handles Me.Recibido4x
    End Sub

    Private Sub ModBus1_RtdoEscrit(ByVal Rtdo As Boolean) Handles Me.RtdoEscrit
    End Sub
End Class
