' Describes a controller instruction set. A ClassInstruccion keeps one root definition in a
' private structure: name, alias, opcode, flag bits, group, argument descriptors, drawing mode and
' icon. Its SubInstr dictionary holds ClassSubInstruccion variants keyed by string, which carry
' the same kind of definition without the drawing data. Nearly every property reads or writes one
' field of the private structure, while the flag properties test, set or clear single bits of
' FLAGS. CantArgs walks the variants to find the widest one, and the icon is held as an Image but
' exchanged as PNG Base64 text.
Imports System.IO
Imports System.ComponentModel
Imports System.ComponentModel.TypeConverter
Imports GAKLib.ConnectLib.Serial.Serial
Imports GAKLib

''' <summary>
''' Root instruction whose own Arg list is separate from the argument lists of its SubInstr entries,
''' so CantArgs reports only the variants and never looks at Instruccion.Arg.
''' </summary>
Public Class ClassInstruccion

    ''' <summary>
    ''' Value type: copying it copies the fields, but the Arg list is a reference shared between the
    ''' copies.
    ''' </summary>
    Structure S_Local
        Dim Nombre As String
        Dim AliasName As String          'Alias
        Dim NombreRaiz As String         'Instruccion a la que pertenece, no necesaria.
        Dim OPc As UInt16
        Dim ArgsNum As UInt16    'Para tiempo de Ejecucion/Definicion
        Dim Arg As List(Of S_arg)
        Dim Descripcion As String
        Dim PreLoadInst As UInt16 'Codigo de inst precargada
        Dim FLAGS As ClassSubInstruccion.E_FLAGS
        Dim Grupo As ClassSubInstruccion.E_Grupo
        Dim DrawAs As Integer
    End Structure

    Structure S_arg
        Dim LimInf As Single     'Limite Inferior del argumento, puede ser en %
        Dim LimSup As Single
        Dim OffsetAdd As Int16   'Cuanto suma al argumento
        Dim BytesNum As UInt16   'Cuantos bytes ocupa
        Dim TipoVariable As ClassSubInstruccion.E_TipoVariable    'Si es Dig/Byte/Int/Long/Float/Hex8/Hex16/Hex32/Carácter/Label
        Dim OffsetAuto As Boolean
        Dim Desc As String
    End Structure


    ''' <summary>
    ''' Keys are chosen by callers; the dictionary rejects a duplicate key on Add, and looking up a
    ''' missing key throws KeyNotFoundException.
    ''' </summary>
    Public SubInstr As Dictionary(Of String, ClassSubInstruccion)

    Private Instruccion As S_Local

    ''' <summary>
    ''' Both collections exist from construction, so on a fresh instance the counts return zero and
    ''' the indexer returns defaults instead of failing on Nothing.
    ''' </summary>
    Public Sub New()
        Instruccion.Arg = New List(Of S_arg)
        SubInstr = New Dictionary(Of String, ClassSubInstruccion)
    End Sub

#Region "Lect/escribe el arreglo"

    Public Property PreLoadInst() As UInt16
        Get
            PreLoadInst = Instruccion.PreLoadInst
        End Get
        Set(ByVal value As UInt16)
            Instruccion.PreLoadInst = value
        End Set
    End Property

    ''' <summary>
    ''' The getter converts the masked value to Boolean, so &amp;H1000 gives True and 0 gives False.
    ''' The setter touches only that bit, e.g. FLAGS = &amp;H0801 set to True becomes &amp;H1801,
    ''' and set back to False returns to &amp;H0801.
    ''' </summary>
    Public Property EjecucionIncondicional() As Boolean
        Get
            EjecucionIncondicional = Instruccion.FLAGS And ClassSubInstruccion.E_FLAGS.Incondicional
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Instruccion.FLAGS = Instruccion.FLAGS Or ClassSubInstruccion.E_FLAGS.Incondicional
            Else
                Instruccion.FLAGS = Instruccion.FLAGS And Not ClassSubInstruccion.E_FLAGS.Incondicional
            End If
        End Set
    End Property

    ''' <summary>
    ''' Assigning Count to UInt16 is a checked conversion, so more than 65535 entries raises
    ''' OverflowException.
    ''' </summary>
    Public ReadOnly Property CantSubs() As UInt16
        Get
            CantSubs = SubInstr.Count
        End Get
    End Property

    ''' <summary>
    ''' Maximum of NumArgs over all variants, e.g. variants with 1, 3 and 2 arguments give 3; with
    ''' no variants the result is 0.
    ''' </summary>
    Public ReadOnly Property CantArgs() As UInt16
        Get
            Dim i As UInt16 = 0
            Dim tmpkeyval As KeyValuePair(Of String, ClassSubInstruccion)

            For Each tmpkeyval In SubInstr
                If tmpkeyval.Value.NumArgs > i Then i = tmpkeyval.Value.NumArgs
            Next

            CantArgs = i
        End Get
    End Property

    Public Property OpC() As UInt16
        Get
            OpC = Instruccion.OPc
        End Get
        Set(ByVal value As UInt16)
            Instruccion.OPc = value
        End Set
    End Property

    Public Property NombreRaiz() As String
        Get
            NombreRaiz = Instruccion.NombreRaiz
        End Get
        Set(ByVal value As String)
            Instruccion.NombreRaiz = value
        End Set
    End Property

    Public Property AliasName() As String
        Get
            AliasName = Instruccion.AliasName
        End Get
        Set(ByVal value As String)
            Instruccion.AliasName = value
        End Set
    End Property

    Public Property Nombre() As String
        Get
            Nombre = Instruccion.Nombre
        End Get
        Set(ByVal value As String)
            Instruccion.Nombre = value
        End Set
    End Property

    ''' <summary>
    ''' The getter hands back a copy of the structure, so changing its fields changes nothing here
    ''' until the copy is assigned back through the setter, although its Arg list is the same list
    ''' object.
    ''' </summary>
    Public Property Inst() As S_Local
        Get
            Inst = Instruccion
        End Get
        Set(ByVal value As S_Local)
            Instruccion = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the given list itself rather than a copy, so later edits made by the
    ''' caller are seen here.
    ''' </summary>
    Public Property Argumentos() As List(Of S_arg)
        Get
            Argumentos = Instruccion.Arg
        End Get
        Set(ByVal value As List(Of S_arg))
            Instruccion.Arg = value
            ' ArgsNum is refreshed only here and through Inst. Adding items to the returned list
            ' leaves it unchanged, and the default indexer keeps using the old count. Assigning
            ' Nothing fails on Count after the field has already been replaced.
            Instruccion.ArgsNum = Instruccion.Arg.Count
        End Set
    End Property

    ''' <summary>
    ''' Bounds are checked against ArgsNum, not the list count. An index at or past it returns a
    ''' zeroed S_arg and a write is silently dropped; a negative index passes the check and the list
    ''' throws.
    ''' </summary>
    Default Public Property Argumento(ByVal Ix As Integer) As S_arg
        Get
            If Ix < Instruccion.ArgsNum Then
                Argumento = Instruccion.Arg(Ix)
            End If
        End Get
        Set(ByVal value As S_arg)
            If Ix < Instruccion.ArgsNum Then
                ' The whole element must be replaced because S_arg is a structure and List
                ' indexing returns copies.
                Instruccion.Arg(Ix) = value
            End If
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Descripcion = Instruccion.Descripcion
        End Get
        Set(ByVal value As String)
            Instruccion.Descripcion = value
        End Set
    End Property

    'Banderas
    Public Property FLAGS As ClassSubInstruccion.E_FLAGS
        Get
            FLAGS = Instruccion.FLAGS
        End Get
        Set(ByVal value As ClassSubInstruccion.E_FLAGS)
            Instruccion.FLAGS = value
        End Set
    End Property

    Public Property Grupo As ClassSubInstruccion.E_Grupo
        Get
            Grupo = Instruccion.Grupo
        End Get
        Set(ByVal value As ClassSubInstruccion.E_Grupo)
            Instruccion.Grupo = value
        End Set
    End Property

    'Imagen en Base64
    Private _Imagen As Image

    Public Property Imagen() As Image
        Get
            Imagen = _Imagen
        End Get
        Set(ByVal value As Image)
            _Imagen = value
        End Set
    End Property

    ''' <summary>
    ''' The getter re-encodes on every call, and an absent image or a failed save gives an empty
    ''' string. The setter maps an empty string to Nothing, and text that is not valid Base64 throws
    ''' from Convert.FromBase64String.
    ''' </summary>
    Public Property ImagenBase64() As String
        Get
            ImagenBase64 = ImageToBase64(_Imagen, Drawing.Imaging.ImageFormat.Png)
        End Get
        Set(ByVal value As String)
            _Imagen = Base64ToImage(value)
        End Set
    End Property

    Public Property DrawAs() As Integer
        Get
            DrawAs = Instruccion.DrawAs
        End Get
        Set(ByVal value As Integer)
            Instruccion.DrawAs = value
        End Set
    End Property

#End Region

#Region "Otras Propiedades"

    'Se puede Combinar otra inst
    Public ReadOnly Property OR_able() As Boolean
        Get
            ' True when bit &H800 is set, whatever other bits are present.
            OR_able = (Instruccion.FLAGS And ClassSubInstruccion.E_FLAGS.Is_LDR_ORable) <> 0
        End Get
    End Property

#End Region

#Region "Imagen/Base64"

    'Funcion para format de imagen y Base64 -> Imagen??
    Private Function ImageToBase64(image As Image, format As System.Drawing.Imaging.ImageFormat) As String
        ' An empty result doubles as "no image", which Base64ToImage maps back to Nothing, so the
        ' round trip preserves absence.
        If IsNothing(image) Then
            Return ""
        End If

        Dim ms As New MemoryStream()

        ' Convert Image to byte[]

        Dim imageBytes() As Byte
        Try
            image.Save(ms, format)
            imageBytes = ms.ToArray()
        Catch ex As Exception
            ' Errors are only written to debug output, so callers cannot tell a failed save from a
            ' missing image.
            Debug.Print(ex.Message)
            Return ""
        End Try


        ' Convert byte[] to Base64 String

        Return Convert.ToBase64String(imageBytes)
    End Function

    Private Function Base64ToImage(base64String As String) As Image
        ' Convert Base64 String to byte[]

        If base64String = "" Then
            Return Nothing
        End If

        Dim imageBytes() As Byte = Convert.FromBase64String(base64String)
        ' The stream is left open because Image.FromStream requires it to stay open for the
        ' lifetime of the returned image.
        Dim ms As New MemoryStream(imageBytes, 0, imageBytes.Length)

        ' Convert byte[] to Image
        ms.Write(imageBytes, 0, imageBytes.Length)
        Return Image.FromStream(ms, True)
    End Function

#End Region

End Class


''' <summary>
''' Variant of an instruction, held in a ClassInstruccion's SubInstr; it also hosts the enums both
''' classes share.
''' </summary>
Public Class ClassSubInstruccion

    ''' <summary>
    ''' Bit values combine with Or and are tested with And. TP_0d at &amp;H10000 exceeds 16 bits, so
    ''' any storage of this field must keep the Integer width.
    ''' </summary>
    Enum E_FLAGS
        NO = &H0
        Is_Jump = &H1
        Is_Ret = &H2
        Is_End = &H4
        Is_Call = &H8
        Is_Tp = &H10
        Is_Ct = &H20
        Is_LDR_Out = &H100
        Is_LDR_Trans = &H200
        Is_LDR_STot = &H400
        Is_LDR_ORable = &H800
        Incondicional = &H1000
        Hide_LDR_Menu = &H2000
        HasHiddenArg = &H4000
        Acepta_CTE_Decimal = &H8000
        TP_0d = &H10000
        ' Nombres que usa el compilador para los mismos bits (sin GetName sobre E_FLAGS).
        F_JMP = Is_Jump
        ''' <summary>
        ''' These aliases repeat existing values, so ToString or Enum.GetName on such a value may
        ''' return either name.
        ''' </summary>
        F_RET = Is_Ret
        F_END = Is_End
        F_CALL = Is_Call
        PtoDec = TP_0d      'Constante de TP sin decimales: no se escala por 10^DecTP
    End Enum

    ''' <summary>
    ''' UNCLASIFIED is 0, so a new definition's Grupo starts there until it is set.
    ''' </summary>
    Enum E_Grupo
        UNCLASIFIED
        Bit_Logic           'Bit Logic instructions
        Move
        Compare
        Logical_Oper
        Shift_Rotate
        Convert
        Numeric
        Program_Control
        Interrupt
        Clock
        Comunications       'Comunications instructions
        Counter
        Timer
        PID
        HMI
        SBR
        CADENA              'Acepta argumentos de texto entre comillas
    End Enum

    ''' <summary>
    ''' Members after No take implicit consecutive values 1 to 11, so inserting one renumbers every
    ''' later member and changes the meaning of any number already stored.
    ''' </summary>
    Enum E_TipoVariable
        No = 0
        BOOL          'Primer NIBBLE
        [BYTE]          'Segundo Nibble (1 Byte en total)
        Int            'Tres Nibbles (2 Bytes)
        Lng              'Cuatro Nibbles (4 Bytes)
        Sng              'Ocho Nibbles (8 Bytes)
        C8              'Un Byte humano
        C16             'Dos Bytes Concatenados
        C32
        Cf              'Un carácter
        JUMPTO          'Es un Label,
        TEXTO          'Es una String, (Cadena de texto)
    End Enum

    ''' <summary>
    ''' Same layout as ClassInstruccion.S_Local minus DrawAs; the two structures are distinct types
    ''' and do not convert into each other.
    ''' </summary>
    Structure S_Local
        Dim Nombre As String
        Dim AliasName As String          'Defino un nombre corto para mostrar, 
        Dim NombreRaiz As String         'Instruccion a la que pertenece, no necesaria.
        Dim OPc As UInt16        'Operation Code O sea Unica
        ''' <summary>
        ''' Set only by the Argumentos and Inst setters, while NumArgs reads the live list count
        ''' instead.
        ''' </summary>
        Dim ArgsNum As UInt16    'RA Interna y Consulta NO Persistente
        Dim Arg As List(Of S_arg) 'RA Interna y Persistente.
        Dim Descripcion As String
        Dim PreLoadInst As UInt16 'Codigo de inst precargada
        Dim FLAGS As E_FLAGS
        Dim Grupo As E_Grupo
    End Structure

    ''' <summary>
    ''' Differs from ClassInstruccion.S_arg by IsHide, so a list of one cannot be assigned where the
    ''' other is expected.
    ''' </summary>
    Structure S_arg
        Dim LimInf As Single     'Limite Inferior del argumento, puede ser en %
        Dim LimSup As Single     'limite Superior del argumento, puede ser en %
        Dim OffsetAdd As Int16   'Cuanto suma al argumento
        Dim BytesNum As UInt16   'Cuantos bytes ocupa
        Dim TipoVariable As E_TipoVariable     'Si es Dig/Byte/Int/Long/Float/Hex8/Hex16/Hex32/Carácter/Label
        Dim OffsetAuto As Boolean
        Dim IsHide As Boolean
        Dim Desc As String
    End Structure


    ''' <summary>
    ''' The only state in the class; every property reads or writes this structure.
    ''' </summary>
    Private Instruccion As S_Local

    ''' <summary>
    ''' Only the list is created here; the strings stay Nothing and the numbers and flags stay zero
    ''' until assigned.
    ''' </summary>
    Public Sub New()
        Instruccion.Arg = New List(Of S_arg)
    End Sub

#Region "Lect/escribe el arreglo"

    Public Property PreLoadInst() As UInt16
        Get
            PreLoadInst = Instruccion.PreLoadInst
        End Get
        Set(ByVal value As UInt16)
            Instruccion.PreLoadInst = value
        End Set
    End Property

    ''' <summary>
    ''' Same single-bit behaviour as the root class: other flag bits are kept when this one is set
    ''' or cleared.
    ''' </summary>
    Public Property EjecucionIncondicional() As Boolean
        Get
            EjecucionIncondicional = Instruccion.FLAGS And E_FLAGS.Incondicional
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Instruccion.FLAGS = Instruccion.FLAGS Or E_FLAGS.Incondicional
            Else
                Instruccion.FLAGS = Instruccion.FLAGS And Not E_FLAGS.Incondicional
            End If
        End Set
    End Property

    ''' <summary>
    ''' Counts the list directly, so unlike the default indexer it sees items added through
    ''' Argumentos without reassignment. The conversion to UInt16 is checked.
    ''' </summary>
    Public ReadOnly Property NumArgs() As UInt16
        Get
            NumArgs = Instruccion.Arg.Count
        End Get
    End Property

    Public Property OpC() As UInt16
        Get
            OpC = Instruccion.OPc
        End Get
        Set(ByVal value As UInt16)
            Instruccion.OPc = value
        End Set
    End Property

    Public Property NombreRaiz() As String
        Get
            NombreRaiz = Instruccion.NombreRaiz
        End Get
        Set(ByVal value As String)
            Instruccion.NombreRaiz = value
        End Set
    End Property

    Public Property AliasName() As String
        Get
            AliasName = Instruccion.AliasName
        End Get
        Set(ByVal value As String)
            Instruccion.AliasName = value
        End Set
    End Property

    Public Property Nombre() As String
        Get
            Nombre = Instruccion.Nombre
        End Get
        Set(ByVal value As String)
            Instruccion.Nombre = value
        End Set
    End Property

    Public Property Inst() As S_Local
        Get
            Inst = Instruccion
        End Get
        Set(ByVal value As S_Local)
            Instruccion = value
        End Set
    End Property

    Public Property Argumentos() As List(Of S_arg)
        Get
            Argumentos = Instruccion.Arg
        End Get
        Set(ByVal value As List(Of S_arg))
            Instruccion.Arg = value
            Instruccion.ArgsNum = Instruccion.Arg.Count
        End Set
    End Property

    ''' <summary>
    ''' Same ArgsNum check as the root class's indexer: past the stored count a read returns a
    ''' zeroed S_arg and a write is dropped.
    ''' </summary>
    Default Public Property Argumento(ByVal Ix As Integer) As S_arg
        Get
            If Ix < Instruccion.ArgsNum Then
                Argumento = Instruccion.Arg(Ix)
            End If
        End Get
        Set(ByVal value As S_arg)
            If Ix < Instruccion.ArgsNum Then
                Instruccion.Arg(Ix) = value
            End If
        End Set
    End Property

    Public Property Descripcion() As String
        Get
            Descripcion = Instruccion.Descripcion
        End Get
        Set(ByVal value As String)
            Instruccion.Descripcion = value
        End Set
    End Property

    'Banderas
    Public Property Flags As E_FLAGS
        Get
            Flags = Instruccion.FLAGS
        End Get
        Set(ByVal value As E_FLAGS)
            Instruccion.FLAGS = value
        End Set
    End Property

    Public Property Grupo As E_Grupo
        Get
            Grupo = Instruccion.Grupo
        End Get
        Set(ByVal value As E_Grupo)
            Instruccion.Grupo = value
        End Set
    End Property

#End Region

End Class
