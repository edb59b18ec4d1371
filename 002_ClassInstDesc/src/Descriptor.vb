''' <summary>
''' Descriptor de instrucciones de un modelo de PLC: lee el archivo .DSC (formato en README.md,
''' "Instruction descriptor (.DSC)") y deja los parámetros de compilación en ParaCmpl y las
''' instrucciones en Inst, cada una con sus variantes por clave "NOMBRE__TIPO,TIPO,".
''' </summary>
Public Class Descriptor

    ''' <summary>
    ''' Los nombres son los de la clave CPU del fuente; el valor es el código de modelo (-1 = ninguno).
    ''' </summary>
    Enum Modelo_Modelos_PLC As Integer
        CP121 = 121
        GSM = 1101
    End Enum

    Structure s_Param_compil
        Dim LineaInicioCodigo As Integer
        Dim InicioCodigoArchivo As Integer
        Dim MaxBytecompilado As Integer
        Dim ModeloPLC As String
        Dim BaudiosProg As Integer
        Dim BaudiosMon As Integer
        Dim BIOS As Integer         '-1 = sin ROM
        Dim AreaV As Integer
        Dim AreaM As Integer
        Dim AreaI As Integer
        Dim AreaQ As Integer
        Dim AreaAI As Integer
        Dim AreaAQ As Integer
        Dim AreaSM As Integer
        Dim AreaTP As Integer
        Dim AreaCT As Integer
        Dim OffsetJumps As Integer
        Dim DecTP As Integer        'Exponente: constantes de TP por 10^DecTP
        Dim Radix As Integer        'Dirección de bit = (dirección << (2 + Radix)) + bit
        Dim MaxHidArg As Integer
        Dim MenuExt As Integer
        Dim UseModbusExp As Boolean
        Dim FEqu As String          'nombreÇsmN¨tipo¨desc|...
    End Structure

    Public ParaCmpl As s_Param_compil
    Public Inst As Dictionary(Of String, ClassInstruccion)

    Public Sub New()
        ParaCmpl.BIOS = -1
        ParaCmpl.FEqu = ""
        Inst = New Dictionary(Of String, ClassInstruccion)(StringComparer.OrdinalIgnoreCase)
    End Sub

    ''' <summary>
    ''' Carga el .DSC. Devuelve False si falta el archivo o hay una línea que no se entiende; en ese
    ''' caso ParaCmpl e Inst quedan como estaban.
    ''' </summary>
    Public Function CargaDescriptor(ByVal Arch As String) As Boolean
        If Not IO.File.Exists(Arch) Then Return False
        Dim P As New s_Param_compil
        P.BIOS = -1
        P.FEqu = ""
        Dim Ins As New Dictionary(Of String, ClassInstruccion)(StringComparer.OrdinalIgnoreCase)
        Dim Sec As String = ""
        Dim I As ClassInstruccion = Nothing
        Dim Caja As ValueType = P   'ValueType: un Object copiaría la estructura en cada SetValue
        Try
            For Each L As String In IO.File.ReadAllLines(Arch)
                L = L.Trim
                If L = "" Or L.StartsWith(";") Then Continue For
                If L.StartsWith("[") And L.EndsWith("]") Then
                    Sec = L.Substring(1, L.Length - 2).Trim.ToUpper
                    If Sec.StartsWith("INSTRUCCION ") Then
                        I = New ClassInstruccion
                        I.Nombre = Sec.Substring(12).Trim
                        Ins.Add(I.Nombre, I)
                    ElseIf Sec <> "PARAMETROS" And Sec <> "FEQU" Then
                        Return False
                    End If
                    Continue For
                End If
                Dim k As Integer = L.IndexOf("=")
                If k < 1 Then Return False
                Dim Clave As String = L.Substring(0, k).Trim
                Dim Valor As String = L.Substring(k + 1).Trim
                Select Case Sec
                    Case "PARAMETROS"
                        Dim F As Reflection.FieldInfo = GetType(s_Param_compil).GetField(Clave, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
                        If F Is Nothing OrElse F.Name = "FEqu" Then Return False
                        If F.FieldType Is GetType(String) Then
                            F.SetValue(Caja, Valor)
                        ElseIf F.FieldType Is GetType(Boolean) Then
                            F.SetValue(Caja, CBool(Valor))
                        Else
                            If Not IsNumeric(Valor) And Not Valor.StartsWith("&H", StringComparison.OrdinalIgnoreCase) Then Return False
                            F.SetValue(Caja, CInt(Val(Valor)))
                        End If
                    Case "FEQU"
                        Dim c() As String = Split(Valor, ",", 3)
                        If c.Length < 2 Then Return False
                        P.FEqu = P.FEqu & Clave & "Ç" & c(0).Trim.ToLower & "¨" & c(1).Trim & "¨" & If(c.Length > 2, c(2).Trim, "") & "|"
                    Case Else
                        If I Is Nothing Then Return False
                        Select Case Clave.ToUpper
                            Case "GRUPO" : I.Grupo = [Enum].Parse(GetType(ClassSubInstruccion.E_Grupo), Valor, True)
                            Case "FLAGS" : I.FLAGS = [Enum].Parse(GetType(ClassSubInstruccion.E_FLAGS), Valor, True)
                            Case "DESC" : I.Descripcion = Valor
                            Case "VARIANTE" : If Not AgregaVariante(I, Valor) Then Return False
                            Case Else : Return False
                        End Select
                End Select
            Next
        Catch ex As Exception
            Debug.Print(ex.Message)
            Return False
        End Try
        ParaCmpl = CType(Caja, s_Param_compil)
        ParaCmpl.FEqu = P.FEqu
        Inst = Ins
        Return True
    End Function

    ''' <summary>
    ''' "opcode | TIPO [LimInf LimSup [OffsetAdd]] [OCULTO] | ...": agrega la variante con clave
    ''' NOMBRE__TIPO,TIPO, (NOMBRE__ sin argumentos). Toma los flags y el grupo de la instrucción.
    ''' </summary>
    Private Function AgregaVariante(ByVal I As ClassInstruccion, ByVal Valor As String) As Boolean
        Dim Partes() As String = Split(Valor, "|")
        If Not IsNumeric(Partes(0)) And Not Partes(0).Trim.StartsWith("&H", StringComparison.OrdinalIgnoreCase) Then Return False
        Dim S As New ClassSubInstruccion
        S.OpC = CUShort(Val(Partes(0)))
        S.NombreRaiz = I.Nombre
        S.Flags = I.FLAGS
        S.Grupo = I.Grupo
        S.Descripcion = I.Descripcion
        Dim Args As New List(Of ClassSubInstruccion.S_arg)
        Dim Clave As String = I.Nombre & "__"
        For n As Integer = 1 To Partes.Length - 1
            Dim t() As String = Partes(n).Trim.ToUpper.Split(New Char() {" "c, vbTab}, StringSplitOptions.RemoveEmptyEntries)
            If t.Length = 0 OrElse IsNumeric(t(0)) Then Return False
            Dim A As New ClassSubInstruccion.S_arg
            A.TipoVariable = [Enum].Parse(GetType(ClassSubInstruccion.E_TipoVariable), t(0), True)
            A.IsHide = (t(t.Length - 1) = "OCULTO")
            Dim Nums As Integer = t.Length - 1 - If(A.IsHide, 1, 0)
            If Nums = 1 Or Nums > 3 Then Return False
            If Nums >= 2 Then A.LimInf = KillComma(t(1)) : A.LimSup = KillComma(t(2))
            If Nums = 3 Then A.OffsetAdd = CShort(t(3))
            Args.Add(A)
            Clave = Clave & E_TipoVariable(A.TipoVariable) & ","
        Next
        S.Argumentos = Args
        S.Nombre = Clave
        I.SubInstr.Add(Clave, S)
        Return True
    End Function

    ''' <summary>
    ''' Nombre del tipo tal como va en las claves de las variantes (en mayúsculas).
    ''' </summary>
    Public Function E_TipoVariable(ByVal t As ClassSubInstruccion.E_TipoVariable) As String
        Return [Enum].GetName(GetType(ClassSubInstruccion.E_TipoVariable), t).ToUpper
    End Function

    ''' <summary>
    ''' Número de un texto con coma o punto decimal, sin depender de la cultura ("2,5" da 2.5).
    ''' </summary>
    Public Function KillComma(ByVal s As String) As Double
        Return Val(s.Replace(",", "."))
    End Function

    ''' <summary>
    ''' Código del modelo cargado (ParaCmpl.ModeloPLC), o -1 si no es un modelo conocido.
    ''' </summary>
    Public ReadOnly Property ModeloPLC_Cargado() As Integer
        Get
            Dim M As Modelo_Modelos_PLC
            If ParaCmpl.ModeloPLC <> "" AndAlso [Enum].IsDefined(GetType(Modelo_Modelos_PLC), ParaCmpl.ModeloPLC) Then
                M = [Enum].Parse(GetType(Modelo_Modelos_PLC), ParaCmpl.ModeloPLC)
                Return M
            End If
            Return -1
        End Get
    End Property

    ''' <summary>
    ''' Entradas fijas (SM) para el descompilador, en el mismo formato que ParaCmpl.FEqu.
    ''' </summary>
    Public ReadOnly Property CadenaFEqu() As String
        Get
            Return ParaCmpl.FEqu
        End Get
    End Property

End Class
