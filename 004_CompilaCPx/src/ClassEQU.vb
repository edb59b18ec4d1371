Namespace Global.ClassEQU

    ''' <summary>
    ''' Tablas de EQU del compilador: la del usuario ([SECTION EQU] del fuente) y la de los EQU
    ''' fijos del descriptor (FEqu, área SM). Los nombres se comparan sin distinguir mayúsculas.
    ''' </summary>
    Public Class ClassEQU

        Public Enum E_Talla
            BOOL
            [BYTE]
            INT
            LNG
            SNG
            TEXTO
        End Enum

        Public Enum Area_de_EQU
            Indefinido
            NoDef
            Cte
            Texto
            V
            M
            I
            Q
            AI
            AQ
            SM
            TP
            CT
        End Enum

        Public Enum Tipo_de_EQU
            Indefinido
            INMEDIATO
            D_Entrada
            D_Salida
            R_Entrada
            R_Salida
        End Enum

        Public Structure Modelo_EQU
            Dim Nombre As String
            Dim Variable As String
            Dim Desc As String
            Dim Area As Area_de_EQU
            Dim ModbusArea As Tipo_de_EQU
            Dim Talla As E_Talla
            Dim Direc As Integer
            Dim nBit As Integer
            Dim NumBytes As Integer
            Dim Valor As Double
            Dim IsBool As Boolean
            Dim IsCte As Boolean
            Dim IsLbl As Boolean
        End Structure

        Private Usr As New List(Of Modelo_EQU)
        Private Fix As New List(Of Modelo_EQU)

        Public ReadOnly Property Count As Integer
            Get
                Return Usr.Count
            End Get
        End Property

        Public ReadOnly Property CountF As Integer
            Get
                Return Fix.Count
            End Get
        End Property

        Public ReadOnly Property NombreEQU(ByVal i As Integer) As String
            Get
                Return Usr(i).Nombre
            End Get
        End Property

        Public ReadOnly Property NombreEQUF(ByVal i As Integer) As String
            Get
                Return Fix(i).Nombre
            End Get
        End Property

        Public ReadOnly Property EquArea(ByVal i As Integer) As Area_de_EQU
            Get
                Return Usr(i).Area
            End Get
        End Property

        ''' <summary>
        ''' Un nombre ya declarado se reemplaza con la nueva declaración.
        ''' </summary>
        Public Sub AddEQU(ByVal Nombre As String, ByVal EQ As Modelo_EQU)
            Agrega(Usr, Nombre, EQ)
        End Sub

        Public Sub AddEQUFx(ByVal Nombre As String, ByVal EQ As Modelo_EQU)
            Agrega(Fix, Nombre, EQ)
        End Sub

        Private Sub Agrega(ByVal Tabla As List(Of Modelo_EQU), ByVal Nombre As String, ByVal EQ As Modelo_EQU)
            EQ.Nombre = Nombre
            Dim i As Integer = Tabla.FindIndex(Function(e) String.Equals(e.Nombre, Nombre, StringComparison.OrdinalIgnoreCase))
            If i >= 0 Then Tabla(i) = EQ Else Tabla.Add(EQ)
        End Sub

        Public Sub EQUClear()
            Usr.Clear()
        End Sub

        Public Sub EQUFxClear()
            Fix.Clear()
        End Sub

        ''' <summary>
        ''' Busca por nombre, primero entre los del usuario y luego entre los fijos. Si no lo halla
        ''' devuelve un Modelo_EQU vacío (Variable = Nothing).
        ''' </summary>
        Public Function BuscaEQU(ByVal Nombre As String) As Modelo_EQU
            For Each Tabla As List(Of Modelo_EQU) In {Usr, Fix}
                For Each e As Modelo_EQU In Tabla
                    If String.Equals(e.Nombre, Nombre, StringComparison.OrdinalIgnoreCase) Then Return e
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Busca el EQU de registro (no de bit) declarado en esa dirección del área; vacío si no hay.
        ''' </summary>
        Public Function BuscaEQU(ByVal Direc As Integer, ByVal Area As Area_de_EQU) As Modelo_EQU
            For Each Tabla As List(Of Modelo_EQU) In {Usr, Fix}
                For Each e As Modelo_EQU In Tabla
                    If e.Area = Area And e.Direc = Direc And Not e.IsBool Then Return e
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Dirección de la palabra del EQU en la memoria plana (áreas V, M, I, Q, AI, AQ, SM, TP, CT una tras
        ''' otra); Largos son los tamaños de esas áreas en ese orden.
        ''' </summary>
        Public Shared Function DirPlana(ByVal EQ As Modelo_EQU, ByVal ParamArray Largos() As Integer) As Integer
            Dim D As Integer = EQ.Direc
            For k As Integer = 0 To EQ.Area - Area_de_EQU.V - 1
                D += Largos(k)
            Next
            Return D
        End Function

    End Class

End Namespace
