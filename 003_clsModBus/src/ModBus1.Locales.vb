' Holds the instance's private state: last reply's ID and function, disposal flag, last error.
Imports System.IO.Ports
Partial Public Class ModBus1
#Region "Configuracion de la Comunicación"
    Private Structure S_Locales
        Dim ID_Rta As Byte
        Dim CMD_Rta As Byte
        Dim IsDisposed As Boolean
        Dim LastErr As S_LastErr
    End Structure
#End Region

End Class
