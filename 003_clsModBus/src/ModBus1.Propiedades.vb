' Exposes serial settings, timers and last-reply information as properties. The setters for port,
' baud rate, parity and stop bits only record the value and raise NuevaCfg. The next send method
' then closes the port so that CfgCom reopens it with the new values. The getters read the stored
' settings, not the open port.
Imports System.IO.Ports
Partial Public Class ModBus1

    Public Property TiempoByte() As Double
        Get
            Return tmrByte.Interval
        End Get
        Set(ByVal value As Double)
            ' System.Timers.Timer rejects an interval of zero, so only values above zero are
            ' usable; negative values are ignored here.
            If value < 0 Then Exit Property
            tmrByte.Interval = value
        End Set
    End Property

    Public Property Baudios() As Integer
        Get
            Return GL.COM.Baudios
        End Get
        Set(ByVal value As Integer)
            GL.COM.Baudios = value
            GL.Sts.NuevaCfg = True
        End Set
    End Property

    Public Property PuertoN() As String
        Get
            Return "COM" & GL.COM.Puerto
        End Get
        Set(ByVal value As String)
            ' Takes the number from the first digit onward, so "COM12" and "Port 12" both give 12.
            ' A string without digits, or an empty one, changes nothing.
            For ct As Integer = 0 To value.Length - 1
                If IsNumeric(value(ct)) Then
                    GL.COM.Puerto = Val(value.Substring(ct))
                    GL.Sts.NuevaCfg = True
                    Exit Property
                End If
            Next
        End Set
    End Property

    Public Property Puerto() As Integer
        Get
            Return GL.COM.Puerto
        End Get
        Set(ByVal value As Integer)
            GL.COM.Puerto = value
            GL.Sts.NuevaCfg = True
        End Set
    End Property

    Public ReadOnly Property Puertos() As String()
        Get
            ' The port list is read again from the system on every get.
            GL.COM.Puertos = SerialPort.GetPortNames
            Return GL.COM.Puertos
        End Get
    End Property

    Public ReadOnly Property PuertoAbierto() As Boolean
        Get
            Try
                Return COM.IsOpen
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    Public Property Paridad() As Parity
        Get
            Try
                Return GL.COM.Paridad
            Catch ex As Exception
                Return Parity.None
            End Try
        End Get
        Set(ByVal value As Parity)
            GL.COM.Paridad = value
            GL.Sts.NuevaCfg = True
        End Set
    End Property

    Public Property StopBits() As Integer
        Get
            Try
                Return GL.COM.StopBits
            Catch ex As Exception
                Return 1
            End Try
        End Get
        Set(ByVal value As Integer)
            GL.COM.StopBits = value
            GL.Sts.NuevaCfg = True
        End Set
    End Property

    ''' <summary>
    ''' Exposes the count of requests still without a valid reply, and lets callers reset it.
    ''' </summary>
    Public Property ErrRxCnt() As Long
        Get
            Return ErRxCnt
        End Get
        Set(ByVal value As Long)
            ErRxCnt = value
        End Set
    End Property

    Public ReadOnly Property IdEnRespuesta As Byte
        Get
            Return LC.ID_Rta
        End Get
    End Property

    Public ReadOnly Property CmdEnRespuesta As Byte
        Get
            Return LC.CMD_Rta
        End Get
    End Property

    Public ReadOnly Property UltErr As S_LastErr
        Get
            Return LC.LastErr
        End Get
    End Property
End Class
