''' <summary>
''' Estado global de la comunicación que ModBus1 comparte entre sus partes (GL.Sts y GL.COM).
''' </summary>
Friend Module ModuleGL
    Friend Enum eComunicando
        Detenido
        Comunicando
    End Enum

    Friend Enum Modelo_Sts_Comunicacion
        Libre
        EnviandoUsrCmd
        EnviandoEscrit
        EsperandoRtdoEsc
        EnviandoInterr
        EsperandoLectura
        EsperandoIdent
    End Enum

    Friend Structure S_Sts
        ''' <summary>
        ''' PackRd copies the first 4 bytes of each request here, and ProcesarRx searches the
        ''' received buffer for them to find the echo.
        ''' </summary>
        Dim UltimoTxParc As Byte()
        Dim UltimoTxLen As Integer
        Dim UltimoTxCRC As UInt16
        Dim EnviandoPaq, EsperandoRta, ErrInRxBuff, NuevaCfg, EnvioPendiente As Boolean
        Dim Comunicando As eComunicando
        ''' <summary>
        ''' COM selects which event ProcesarRx raises for a valid reply, and is set back to Libre
        ''' before that event fires.
        ''' </summary>
        Dim COM, COM_Ultimo_Evento As Modelo_Sts_Comunicacion
    End Structure

    Friend Structure S_COM
        Dim Baudios, Puerto As Integer
        Dim Puertos As String()
        Dim Paridad As IO.Ports.Parity
        Dim StopBits As Integer
    End Structure

    Friend Structure S_GL
        Dim Sts As S_Sts
        Dim COM As S_COM
    End Structure

    Friend GL As S_GL
End Module
