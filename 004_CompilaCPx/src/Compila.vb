' Compiles a sectioned PLC source into a byte image and saves it for the selected PLC model.
' LoadDescriptor fills Desc with the instruction table, area sizes and fixed EQUs. LoadFuente
' reads header keys, EQU declarations, hex IO bytes, menu data and numbered program lines into LC.
' Compilar then runs ParseLine, InstByArg (falling back to CastFrom), CHKMAX and CheckAddress on
' each line, writes opcode and operand bytes into LC.Compilado, patches label jumps, appends menu
' and IO bytes, and saves through clsCP121. Precompila and Intellic reuse the same parsing for
' editor colouring and hints. UltimoError is shared by all of them: helpers set NumLinea to -1 to
' flag a failure, and callers test it right after each call.
Imports GAKLib.GAKLibCLS
Imports ClassPLC
Imports ClassEQU
Imports ClassStrMenu
Imports ClassInstDesc
Imports System.Runtime.InteropServices

''' <summary>
''' One instance keeps the loaded source, the image buffer, label lists and UltimoError between
''' calls, so it works on one source at a time and every public method reads or changes that shared
''' state.
''' </summary>
Public Class Compila

#Region "Estructuras, Enums , delegados, eventos"
    ''' <summary>
    ''' Tags the section of the source file that LoadFuente is reading; each value matches one
    ''' bracketed header such as "[SECTION EQU]", and lines are routed by the current tag until the
    ''' next header.
    ''' </summary>
    Public Enum E_SecPrg
        DESCRIPTION
        SECTION_EQU
        SECTION_IO
        SECTION_MENU
        SECTION_MENUITEMS
        SECTION_PROGRAM
    End Enum

#Region "Delegados y Eventos"
    ''' <summary>
    ''' Raised for progress text and for every error or warning found while loading or compiling;
    ''' line errors carry a "Lin_&lt;line&gt;_&lt;tab&gt;:" prefix and warnings a "/!\" prefix, so a
    ''' listener can tell them apart by text.
    ''' </summary>
    Public Event MsgCmpl(ByVal Msg As String)
#End Region

#Region "Estructuras"
    ''' <summary>
    ''' Plain copy of the nine area sizes, filled by TamañoAreas from Desc.ParaCmpl; changing it
    ''' does not change the descriptor.
    ''' </summary>
    Public Structure s_AreasSize
        Dim AreaV As Integer
        Dim AreaM As Integer
        Dim AreaI As Integer
        Dim AreaQ As Integer
        Dim AreaAI As Integer
        Dim AreaAQ As Integer
        Dim AreaSM As Integer
        Dim AreaTP As Integer
        Dim AreaCT As Integer
    End Structure

    ''' <summary>
    ''' Last message produced by any step; NumLinea doubles as a flag, where -1 set by a helper
    ''' means the current argument failed.
    ''' </summary>
    Public Structure Modelo_Ultimo_Error
        Dim Msg As String
        Dim NumLinea As Integer
        Dim IsWarning As Boolean
    End Structure
    ''' <summary>
    ''' Shared by every method: InstByArg, AnalArg and Constantes_IEC61131 write it, Compilar reads
    ''' and clears Msg after reporting, and CastFrom sets IsWarning, which Compilar reports once and
    ''' then resets.
    ''' </summary>
    Public UltimoError As Modelo_Ultimo_Error

    Private Structure Param_compil
        Dim LineaInicioCodigo As Integer
        Dim InicioCodigoArchivo As Integer
        Dim MaxBytecompilado As Integer
        Dim ModeloPLC As String
        Dim BaudiosProg As Integer
        Dim BaudiosMon As Integer
        Dim AreaV As Integer
        Dim AreaM As Integer
        Dim AreaI As Integer
        Dim AreaQ As Integer
        Dim AreaAI As Integer
        Dim AreaAQ As Integer
        Dim AreaSM As Integer
    End Structure

#End Region

#End Region

#Region "Clases"
    ''' <summary>
    ''' Source of the instruction dictionary and of every compile parameter (area sizes, offsets,
    ''' limits); most properties of this class just read Desc.ParaCmpl.
    ''' </summary>
    Public Desc As New Descriptor 'Constructor de descritor


#End Region

#Region "Variables"

    ''' <summary>
    ''' Declared WithEvents so ClsMenu_Dame_EQU_de can answer its address lookups; it receives menu
    ''' and menu-item data from LoadFuente and produces the menu bytes in Compilar.
    ''' </summary>
    Public WithEvents ClsMenu As New MnStr
    Private WithEvents CP121 As clsCP121

    ''' <summary>
    ''' Holds the user EQU names loaded from the source and, in a separate list, the fixed EQUs
    ''' built by FixedEQUAdd; name lookups during compilation go through BuscaEnEQU to this object.
    ''' </summary>
    Public EQU As New ClassEQU.ClassEQU
    Dim xrfLin As New List(Of Integer)
    Dim xrfTab As New List(Of Integer)
    ''' <summary>
    ''' LC is a structure field, so code edits its members in place; New must allocate Compilado and
    ''' DemCom before any compile or LoadFuente call writes them.
    ''' </summary>
    Private LC As Locales
    ''' <summary>
    ''' Receives one upper-case mnemonic per compiled instruction line; Compilar clears it at start
    ''' and AnalisisUsoInstrucciones counts it afterwards.
    ''' </summary>
    Dim VectStdInstAnal As New ArrayList
    ''' <summary>
    ''' Resolves every user-facing message by key (for example "vb_excede"); most messages are
    ''' formatted with String.Format, so the stored texts hold the placeholders.
    ''' </summary>
    Private resources As New System.ComponentModel.ComponentResourceManager(GetType(Compila))

    Public Sub New()
        ' Program image buffer of 32768 bytes, allocated once per instance; Compilar never clears
        ' or resizes it, so bytes past CompiladoBytes can hold data from an earlier compile, and
        ' opcode, operand, menu and IO bytes together must fit this length.
        LC.Compilado = New Byte(32767) {}
        ' Two response-delay bytes, filled from DEMCOM1 and DEMCOM2 by LoadFuente and passed to
        ' clsCP121 when saving a "CP12" model.
        LC.DemCom = New Byte(1) {}
    End Sub

    ''' <summary>
    ''' Colour class of a span returned by Precompila; ErrLin spans the whole line first, and later
    ''' spans of other classes are appended on top of it.
    ''' </summary>
    Enum E_GrupoColores
        Texto
        KeyWord
        Variable
        Cte
        Cadena
        Coment
        Label
        ErrLin
    End Enum

    ''' <summary>
    ''' One coloured span: Comienzo is the character index in the line and Largo the length in
    ''' characters.
    ''' </summary>
    Public Structure S_ArgumentosDelPrecompilado
        Dim Comienzo As Integer
        Dim Largo As Integer
        Dim GrpColor As E_GrupoColores
    End Structure

    ''' <summary>
    ''' Result of Precompila: NewLineText is the re-formatted line, CommentStartAt the index of the
    ''' first comment marker (or the code length when there is none), and LstOfSntx the spans in the
    ''' order they were added.
    ''' </summary>
    Public Structure PreCompilaRta
        Dim IsOK As Boolean
        Dim InstIndex As Integer
        Dim NewLineText As String
        Dim LineLength As Integer
        Dim CommentStartAt As Integer
        Dim CommentStr As String
        Dim LstOfSntx As List(Of S_ArgumentosDelPrecompilado)
    End Structure

    ''' <summary>
    ''' Result of InstByArg and CHKMAX: SI is the matched instruction variant or Nothing, EQs holds
    ''' one entry per written argument in source order, and Rto/Msg carry range and count failures.
    ''' </summary>
    Public Structure S_InstByArg
        Dim SI As ClassSubInstruccion
        Dim EQs As List(Of ClassEQU.ClassEQU.Modelo_EQU)
        Dim Rto As Boolean
        Dim Msg As String
    End Structure
    Dim MatInstUsed

    ''' <summary>
    ''' Overlapping view of eight bytes: Compilar stores a value through Word0, Sng0 or Byte0..Byte5
    ''' and reads Byte0 upward to emit it; on a little-endian machine Word0 = &amp;H1234 leaves
    ''' Byte0 = &amp;H34 and Byte1 = &amp;H12, so operands are written low byte first.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit)>
    Public Structure Modelo_Union
        <FieldOffset(0)> Dim Byte0 As Byte
        <FieldOffset(1)> Dim Byte1 As Byte
        <FieldOffset(2)> Dim Byte2 As Byte
        <FieldOffset(3)> Dim Byte3 As Byte
        <FieldOffset(4)> Dim Byte4 As Byte
        <FieldOffset(5)> Dim Byte5 As Byte
        <FieldOffset(6)> Dim Byte6 As Byte
        <FieldOffset(7)> Dim Byte7 As Byte

        <FieldOffset(0)> Dim Short0 As Short
        <FieldOffset(1)> Dim Short1 As Short
        <FieldOffset(2)> Dim Short2 As Short
        <FieldOffset(3)> Dim Short3 As Short

        <FieldOffset(0)> Dim uShrt0 As UShort
        <FieldOffset(1)> Dim uShrt1 As UShort
        <FieldOffset(2)> Dim uShrt2 As UShort
        <FieldOffset(3)> Dim uShrt3 As UShort

        <FieldOffset(0)> Dim Word0 As Int32
        <FieldOffset(1)> Dim Word1 As Int32

        <FieldOffset(0)> Dim uWord0 As UInt32
        <FieldOffset(1)> Dim uWord1 As UInt32

        <FieldOffset(0)> Dim Sng0 As Single
        <FieldOffset(1)> Dim Sng1 As Single

        <FieldOffset(0)> Dim Lng As Int64
        <FieldOffset(0)> Dim uLng As UInt64

        <FieldOffset(0)> Dim Doble As Double
    End Structure

#Region "Enumeradores y estructuras para el tratamiento de saltos"
    ''' <summary>
    ''' A label definition: Address is the offset in LC.Compilado where the labelled instruction's
    ''' opcode is written, NumLinea and NumTab come from the source line prefix.
    ''' </summary>
    Private Structure Modelo_labels
        Dim Nombre As String
        Dim NumLinea As Integer
        Dim NumTab As Integer
        Dim Address As UInt16
    End Structure
    ''' <summary>
    ''' A jump operand waiting for its label: Address is the offset of the operand bytes themselves,
    ''' which the patch pass reads and rewrites in place.
    ''' </summary>
    Private Structure Modelo_Jumps
        Dim Nombre As String
        Dim NumLinea As Integer
        Dim NumTab As Integer
        Dim Address As UInt16
    End Structure
    ''' <summary>
    ''' Both lists are Nothing until Compilar creates them, so TotJumps and TotLabel throw if read
    ''' before the first compile.
    ''' </summary>
    Private Structure Modelo_Saltos
        Public Labels As List(Of Modelo_labels)
        Public Jumps As List(Of Modelo_Jumps)

        Public ReadOnly Property TotJumps As Integer
            Get
                Return Jumps.Count
            End Get
        End Property

        Public ReadOnly Property TotLabel As Integer
            Get
                Return Labels.Count
            End Get
        End Property
    End Structure
    ''' <summary>
    ''' J, C, R and E tag entries made for F_JMP, F_CALL, F_RET and F_END instructions respectively,
    ''' used only by the call balance scan at the end of Compilar.
    ''' </summary>
    Private Enum Tipo_de_Salto
        J
        C
        R
        E
    End Enum
    ''' <summary>
    ''' Direcc is the image offset just after the opcode of the tagged instruction.
    ''' </summary>
    Private Structure Modelo_Acumulacion_Saltos
        Dim Tipo As Tipo_de_Salto
        Dim Direcc As Integer
    End Structure
#End Region

    ''' <summary>
    ''' All per-source and per-compile state; LoadFuente fills the file, port and source fields,
    ''' Compilar fills the image fields.
    ''' </summary>
    Private Structure Locales
        Dim ArchivoDescriptorInst As String
        Dim ArchivoFuente As String
        Dim ArchivoCompilado As String
        ''' <summary>
        ''' One element per line of the program section; empty source lines leave Lin as Nothing,
        ''' which VB compares equal to "", so Compilar skips them.
        ''' </summary>
        Dim Fuente() As S_ModeloFte

        ''' <summary>
        ''' Bytes decoded from the hex lines of the IO section; read back in 10-byte records by Exp
        ''' and appended after the menu when UseModbusExp is set.
        ''' </summary>
        Dim Exps() As Byte
        Dim InstruccionesDescriptas As Integer
        Dim Lbl As Modelo_Saltos

        ''' <summary>
        ''' Number of hidden arguments handed out in the current compile; reset to 0 by Compilar and
        ''' checked against MaxHidArg by CHKMAX.
        ''' </summary>
        Dim CntHiden As Integer
        Dim IdPLC As Byte

        ''' <summary>
        ''' Program image; CompiladoBytes is the count of program bytes in it, not counting appended
        ''' menu and IO blocks.
        ''' </summary>
        Dim Compilado() As Byte
        Dim CompiladoBytes As Integer
        Dim CompiladoLineas As Integer
        Dim Esta_Compilado As Boolean
        ''' <summary>
        ''' Each byte is the low 8 bits of the ini value, so a value of 300 is stored as 44.
        ''' </summary>
        Dim DemCom() As Byte

        Dim StpCOM2 As String
        Dim ParCOM2 As String
        Dim BaudCom2 As Integer
        Dim PassProg As Integer
    End Structure

    ''' <summary>
    ''' Result of CheckAddress: Offset is where the operand's area starts in the flat memory map,
    ''' Rtdo tells whether the address fits.
    ''' </summary>
    Private Structure S_CheckAddress
        Dim Offset As Integer
        Dim Rtdo As Boolean
    End Structure

    ''' <summary>
    ''' LoadFuente cuts each program line at fixed columns: characters 0-4 give nLin, 5-7 give nTab
    ''' and text starts at 9.
    ''' </summary>
    Private Structure S_ModeloFte
        Dim Lin As String
        Dim nTab As Integer ' Es= Tab * 4 + espacio
        Dim nLin As Integer
    End Structure

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Takes the assembly named "CompilaCPx" among those loaded and returns the text between
    ''' "Version=" and the next comma of its full name; returns "0" when that assembly is not
    ''' loaded.
    ''' </summary>
    Public ReadOnly Property Version_compilador() As String
        Get
            For Each Li As System.Reflection.Assembly In My.Application.Info.LoadedAssemblies
                If Li.GetName.Name = "CompilaCPx" Then
                    Dim pos As Integer = Li.FullName.IndexOf("Version")
                    pos = Li.FullName.IndexOf("=", pos)
                    Dim Rto As String = Li.FullName.Substring(pos + 1)
                    Dim Ar() As String = Split(Rto, ",")
                    Return Ar(0)
                End If
            Next
            Return "0"
        End Get
    End Property

#Region "Crofiguracion de los parametros del COM2"
    ''' <summary>
    ''' Paridad del COM2 para Guardar Binario
    ''' </summary>
    Public Property ParidadCOM2() As String
        Get
            Return LC.ParCOM2
        End Get
        Set(ByVal value As String)
            LC.ParCOM2 = value
        End Set
    End Property

    ''' <summary>
    ''' The setter lowers and trims the text before storing it; it is passed unchanged to clsCP121
    ''' for "CP12" models.
    ''' </summary>
    Public Property StopBitsCOM2() As String
        Get
            Return LC.StpCOM2
        End Get
        Set(ByVal value As String)
            ' A Nothing value makes Trim throw, and the catch stores "n" instead of failing.
            Try
                value = value.Trim.ToLower
            Catch ex As Exception
                value = "n"
            End Try

            LC.StpCOM2 = value
        End Set
    End Property
    Public Property BaudiosCOM2() As Integer
        Get
            Return LC.BaudCom2
        End Get
        Set(ByVal value As Integer)
            LC.BaudCom2 = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Devuelve el nombre del archivo binario compilado (Debe indicarse luego de ejecutarse la compilación
    ''' </summary>
    Public ReadOnly Property ArchivoCompilado() As String
        Get
            Return LC.ArchivoCompilado
        End Get
    End Property
    Public ReadOnly Property ArchivoFuente() As String
        Get
            Return LC.ArchivoFuente
        End Get
    End Property

    ''' <summary>
    ''' Indica en que linea del fuente (comenzando por el 0) comieza el primer codigo.
    ''' </summary>
    Public ReadOnly Property LineaInicioCodigo() As Integer
        Get
            Return Desc.ParaCmpl.LineaInicioCodigo
        End Get
    End Property

    ''' <summary>
    ''' Devuelve el lugar (desplazamiento en el archivo) donde comienza en realidad la programación del PLC. Esto es necesario porque cuando se escriben los archivos de programa, se colocan dos bytes (2 Enteros) calve DUMY y la cantidad de bytes de programa (BytesProg%)
    ''' </summary>
    Public ReadOnly Property InicioCodigoArchivo() As Integer
        Get
            Return Desc.ParaCmpl.InicioCodigoArchivo
        End Get
    End Property

    ''' <summary>
    ''' Returns record Index of LC.Exps as a new 10-byte array starting at byte Index*10; a start at
    ''' or past the end gives Nothing. A partial last record makes Array.Copy throw before copying,
    ''' which is swallowed, so with 25 bytes Exp(2) returns ten zero bytes. LC.Exps stays Nothing
    ''' until LoadFuente runs.
    ''' </summary>
    Default Public ReadOnly Property Exp(ByVal Index As Integer) As Byte()
        Get
            Index = Index * 10
            If Index >= LC.Exps.Length Then Return Nothing
            Dim Ret(9) As Byte
            Try
                Array.Copy(LC.Exps, Index, Ret, 0, 10)
            Catch ex As Exception

            End Try
            Return Ret
        End Get
    End Property

    Public Property IdPLC() As Byte
        Get
            Return LC.IdPLC
        End Get
        Set(ByVal value As Byte)
            LC.IdPLC = value
        End Set
    End Property
    Public ReadOnly Property BytesCompilados() As Integer
        Get
            Return LC.CompiladoBytes
        End Get
    End Property
    Public ReadOnly Property MaxCompilado() As Integer
        Get
            Return Desc.ParaCmpl.MaxBytecompilado
        End Get
    End Property
    Public Property EstaCompilado() As Boolean
        Get
            Return LC.Esta_Compilado
        End Get
        Set(ByVal value As Boolean)
            LC.Esta_Compilado = False
        End Set
    End Property
    Public ReadOnly Property Instkeys() As List(Of String)
        Get
            Return Desc.Inst.Keys.ToList
        End Get
    End Property
    Public ReadOnly Property InstDict() As Dictionary(Of String, ClassInstruccion)
        Get
            Return Desc.Inst
        End Get
    End Property

    Public ReadOnly Property TamañoAreaV() As Integer
        Get
            Return Desc.ParaCmpl.AreaV
        End Get
    End Property
    Public ReadOnly Property TamañoAreaAI() As Integer
        Get
            Return Desc.ParaCmpl.AreaAI
        End Get
    End Property
    Public ReadOnly Property TamañoAreaAQ() As Integer
        Get
            Return Desc.ParaCmpl.AreaAQ
        End Get
    End Property
    Public ReadOnly Property TamañoAreaCT() As Integer
        Get
            Return Desc.ParaCmpl.AreaCT
        End Get
    End Property
    Public ReadOnly Property TamañoAreaI() As Integer
        Get
            Return Desc.ParaCmpl.AreaI
        End Get
    End Property
    Public ReadOnly Property TamañoAreaM() As Integer
        Get
            Return Desc.ParaCmpl.AreaM
        End Get
    End Property
    Public ReadOnly Property TamañoAreaQ() As Integer
        Get
            Return Desc.ParaCmpl.AreaQ
        End Get
    End Property
    Public ReadOnly Property TamañoAreaSM() As Integer
        Get
            Return Desc.ParaCmpl.AreaSM
        End Get
    End Property
    Public ReadOnly Property TamañoAreaTP() As Integer
        Get
            Return Desc.ParaCmpl.AreaTP
        End Get
    End Property

    Public Property BaudiosProg() As Integer
        Get
            Return Desc.ParaCmpl.BaudiosProg
        End Get
        Set(ByVal value As Integer)
            ' The parameters are read into a local, changed and assigned back as a whole; a
            ' structure obtained by value cannot be edited member by member in place. The same
            ' pattern is used by BaudiosMon and TipoPLC.
            Dim c As Descriptor.s_Param_compil = Desc.ParaCmpl
            c.BaudiosProg = value
            Desc.ParaCmpl = c
        End Set
    End Property
    Public Property BaudiosMon() As Integer
        Get
            Return Desc.ParaCmpl.BaudiosMon
        End Get
        Set(ByVal value As Integer)
            Dim c As Descriptor.s_Param_compil = Desc.ParaCmpl
            c.BaudiosMon = value
            Desc.ParaCmpl = c
        End Set
    End Property

    Public Property TipoPLC() As String
        Get
            Return Desc.ParaCmpl.ModeloPLC
        End Get
        Set(ByVal value As String)
            Dim c As Descriptor.s_Param_compil = Desc.ParaCmpl
            c.ModeloPLC = value
            Desc.ParaCmpl = c
        End Set
    End Property


    ''' <summary>
    ''' -1 sin BIOS(System).ROM cargado
    ''' </summary>
    Public ReadOnly Property BIOS() As Integer
        Get
            Return Desc.ParaCmpl.BIOS
        End Get
    End Property

    Public ReadOnly Property ListaEQUs() As String()
        Get
            Dim Ret(EQU.Count - 1) As String
            For i As Integer = 0 To EQU.Count - 1
                Ret(i) = EQU.NombreEQU(i)
            Next
            Return Ret
        End Get
    End Property

    ''' <summary>
    ''' SM is answered from the fixed EQU list only, because FixedEQUAdd places every fixed EQU in
    ''' the SM area; any other area filters the user EQUs by their recorded area.
    ''' </summary>
    Public ReadOnly Property EQUsDelArea(ByVal Area As ClassEQU.ClassEQU.Area_de_EQU) As List(Of String)
        Get
            Dim Ret As New List(Of String)
            If Area = ClassEQU.ClassEQU.Area_de_EQU.SM Then
                For i As Integer = 0 To EQU.CountF - 1
                    Ret.Add(EQU.NombreEQUF(i))
                Next
            Else
                For i As Integer = 0 To EQU.Count - 1
                    If EQU.EquArea(i) = Area Then
                        Ret.Add(EQU.NombreEQU(i))
                    End If

                Next
            End If
            Return Ret
        End Get
    End Property



    Public ReadOnly Property Version() As String
        Get
            Dim R As String = My.Application.Info.Version.Major.ToString
            R = R & "." & My.Application.Info.Version.Minor.ToString
            R = R & "." & My.Application.Info.Version.Build.ToString
            R = R & "." & My.Application.Info.Version.Revision.ToString
            Return R
        End Get
    End Property

#End Region

#Region "Metodos"

#Region "Compilacion"
    ''' <summary>
    ''' Moves non-empty strings toward the front in place, keeping the array length, so empty
    ''' strings end up at the tail; e.g. {"LD","","","V1"} becomes {"LD","V1","",""}. Callers skip
    ''' the trailing empty entries themselves.
    ''' </summary>
    Private Function CompactaArray(ByVal Ar() As String) As Array
        For i As Integer = 0 To UBound(Ar)
            If Ar(i) <> "" Then
            Else
                'Posicion vacia: traiga el siguiente texto
                For j As Integer = i To UBound(Ar)
                    If Ar(j) <> "" Then
                        Ar(i) = Ar(j)
                        Ar(j) = ""
                        Exit For
                    End If
                Next
            End If
        Next
        Return Ar
    End Function

    ''' <summary>
    ''' Splits one source line into tokens: tabs and commas become spaces, a line starting with ";",
    ''' "'" or "(*" returns Nothing, and a trailing comment is cut. Comment markers are cut before
    ''' quoted text is found, so a ";" or "'" inside quotes ends the line there. A quoted string
    ''' stays one token, quotes included; e.g. `MSG "A B"` gives MSG and "A B".
    ''' </summary>
    Friend Function ParseLine(ByVal Txt As String) As Array
        'Reemplace tabulaciones por espacios
        Txt = Txt.Replace(vbTab, " ")

        ' Commas become separators so "LD V1,V2" and "LD V1 V2" produce the same tokens.
        Txt = Txt.Replace(",", " ")

        Txt = Txt.Trim
        If Txt.StartsWith(";") Or Txt.StartsWith("'") Or Txt.StartsWith("(*") Then Return Nothing

        'Elimine el comentario del final 
        Dim pSemiComa As Integer = Txt.IndexOf(";")
        ' Only a marker found at index 2 or later is cut here; a marker at index 0 was already
        ' handled by the StartsWith test above.
        If pSemiComa > 1 Then Txt = Txt.Remove(pSemiComa)

        pSemiComa = Txt.IndexOf("'")
        If pSemiComa > 1 Then Txt = Txt.Remove(pSemiComa)
        pSemiComa = Txt.IndexOf("(*")
        If pSemiComa > 1 Then Txt = Txt.Remove(pSemiComa)

        'Si hay cadena parse por "
        Dim StrMsg As String = ""
        ' iPC and iPC2 are the first and second double-quote positions; a quote at index 0 is not
        ' treated as a string start.
        Dim iPC, iPC2 As Integer
        '20121017: NO SE ADMITEN COMILLAS SIMPLES
        iPC = Txt.IndexOf(Chr(34))

        'Si es <> de -1 hay cadena (Al menos 2 cadenas)
        If iPC > 0 Then
            '20121017: Cierre con la misma comilla que se abrió
            iPC2 = Txt.IndexOf(Chr(34), iPC + 1)

            If iPC2 > iPC Then 'está < -1 si encontró la segunda
                StrMsg = Txt.Substring(iPC + 0, iPC2 - iPC + 1)
                ' Spaces inside the string are swapped for Chr(1) so the split below keeps the
                ' string as one token; they are restored after compaction.
                StrMsg = StrMsg.Replace(" ", Chr(1)) 'El token es chr(1)
                Txt = Txt.Remove(iPC, iPC2 - iPC + 1)
                Txt = Txt.Insert(iPC, StrMsg)
            End If
        Else
            iPC2 = -1
        End If

        ' Splitting on single spaces leaves empty entries for repeated spaces, which CompactaArray
        ' moves to the end.
        Dim ln() As String = Txt.Split(New [Char]() {" "c})
        'Compacte 
        ln = CompactaArray(ln)
        'Finalmente restituya los espacios de la cadena
        If iPC2 > iPC Then
            For i As Integer = 0 To ln.Length - 1
                ln(i) = ln(i).Replace(Chr(1), " ")
            Next
        End If

        Return ln
    End Function

#Region "Debug (trace)"
    ''' <summary>
    ''' Writes one listing row: tab as 3 digits, line as 5 digits, image address plus OffsetJumps in
    ''' hex, then the bytes as 16-bit words with the high byte first, the source padded to column 46
    ''' and the instruction name at column 98. E.g. nTab 2, nLin 15, IP &amp;H10 and OffsetJumps 0
    ''' start the row "002_00015: 0010  ".
    ''' </summary>
    Private Sub DbgFile(ByRef Fl As IO.StreamWriter, ByVal IP As Integer, ByVal nBytes As Integer, ByVal Code As S_ModeloFte, ByVal InstNm As String, ByVal Msg As String)
        Dim R As String = ""
        Dim st As String
        st = Code.nTab.ToString("D3")
        R = R & st & "_"
        st = Code.nLin.ToString("D5")
        R = R & st & ": "
        st = (IP + Desc.ParaCmpl.OffsetJumps).ToString("X4")
        R = R & st & "  "
        If nBytes > 0 Then
            ' Bytes are taken in pairs and printed high byte first, so the opcode stored as 34 12
            ' appears as "1234".
            For i As Integer = 0 To nBytes - 1 Step 2
                st = LC.Compilado(IP + i + 1).ToString("X2")
                R = R & st
                st = LC.Compilado(IP + i + 0).ToString("X2")
                R = R & st & " "
            Next
        End If
        ' Pads with spaces and then cuts to exactly 46 characters, which aligns the source column
        ' on every row even when many bytes were printed.
        R = R & Space(46)
        R = R.Substring(0, 46)
        Code.Lin = Code.Lin.Trim
        R = R & Code.Lin
        'Condensados de arg
        If R.Length > 97 Then
            ' Long source text gets four spaces instead of padding, so the name column shifts
            ' right on those rows only.
            R = R & "    "
        Else
            R = R & Space(98 - R.Length)
        End If

        R = R & InstNm
        If Msg <> "" Then
            R = R & Space(9) & Msg & vbCrLf
        Else
            R = R & vbCrLf
        End If
        Fl.Write(R)
    End Sub
#End Region

#Region "Pre Compilacion"
    'Agrega tabulaciones para separar comentario de linea (Para salida de texto)
    Private Function LineaMasComentario(ByVal Ins As String, ByVal Com As String, ByVal nCol As Integer, ByVal nTab As Integer)
        ' Computes how many tabs move the comment to column nCol, counting each tab as four
        ' columns. E.g. Ins of 10 chars, nCol 20, nTab 0: T = 20-10-0-1 = 9, not a multiple of 4
        ' so T = 13, the check 20-10-3 stays positive, and 13\4 = 3 tabs are added. Code already
        ' past nCol gets one tab, or nothing when the comment is empty.
        If Ins.Length < nCol Then
            Dim T As Integer = nCol - Ins.Length - (nTab) - 1 + nTab * 4
            Dim NoMulT4 As Boolean = ((T Mod 4) <> 0)
            If NoMulT4 Then T = T + 4
            If ((nCol - Ins.Length - (T \ 4)) < 0) Then T = T - 4
            Dim St As String = ""
            For j As Integer = 1 To (T \ 4)
                St = St & vbTab
            Next
            Return Ins & St & Com
        Else
            If Com.Length = 0 Then Return Ins
            Return Ins & vbTab & Com
        End If
    End Function

#End Region

    ''' <summary>
    ''' Returns False for a missing file without touching Desc; otherwise the fixed EQUs are rebuilt
    ''' from the new parameters even when CargaDescriptor reports failure, and that result is
    ''' returned.
    ''' </summary>
    Public Function LoadDescriptor(ByVal Arch As String) As Boolean
        If Not IO.File.Exists(Arch) Then Return False

        ' Fixed EQUs come from Desc.ParaCmpl.FEqu, so they are added only after the descriptor is
        ' loaded.
        Dim rto As Boolean = Desc.CargaDescriptor(Arch)
        FixedEQUAdd()
        Return rto
    End Function

    ''' <summary>
    ''' Builds a text table of how often each mnemonic was compiled in the last Compilar run, most
    ''' used first; returns "" when nothing was compiled.
    ''' </summary>
    Public Function AnalisisUsoInstrucciones() As String
        If VectStdInstAnal.Count = 0 Then
            Return ""
        End If

        Dim Inst, Qty As ArrayList, tmp As ArrayList
        Dim i, j As Integer
        Dim mxQty As Integer
        Dim cnt, mxInst, tStr As String
        Dim tP As Integer
        Inst = New ArrayList
        Qty = New ArrayList
        ' Works on a clone so VectStdInstAnal stays intact; each round takes the last remaining
        ' name, counts its copies, then removes them all, until the clone is empty. E.g. {LD, OUT,
        ' LD} gives LD 2, then OUT 1.
        tmp = VectStdInstAnal.Clone
        Do
            mxQty = 1
            mxInst = tmp.Item(tmp.Count - 1)
            For i = tmp.Count - 2 To 0 Step -1
                If tmp.Item(i) = mxInst Then mxQty = mxQty + 1
            Next

            Inst.Add(mxInst)
            Qty.Add(mxQty)
            For i = tmp.Count - 1 To 0 Step -1
                If tmp.Item(i) = mxInst Then tmp.RemoveAt(i)
            Next
            If tmp.Count = 0 Then Exit Do
        Loop
        '---ordene descendente
        mxQty = Qty.Item(0)
        j = 1
        ' Swaps whenever a later count is larger than the current one, which leaves counts in
        ' descending order; items with equal counts are not ordered among themselves.
        For i = 0 To Qty.Count - 1
            For j = i To Qty.Count - 1
                If Qty.Item(j) > Qty.Item(i) Then
                    tStr = Inst.Item(i)
                    tP = Qty.Item(i)
                    Inst.Item(i) = Inst.Item(j)
                    Qty.Item(i) = Qty.Item(j)
                    Inst.Item(j) = tStr
                    Qty.Item(j) = tP
                End If
            Next
        Next

        ' Names shorter than 4 characters get three tabs, longer than 7 one tab, others two, so
        ' counts line up; e.g. "LD" gives "LD" + 3 tabs + "2".
        Dim stF As String
        Dim stI As String = Inst.Item(0).ToString
        If stI.Length < 4 Then
            stF = vbTab & vbTab & vbTab
        ElseIf stI.Length > 7 Then
            stF = vbTab
        Else
            stF = vbTab & vbTab
        End If
        cnt = stI & stF & Qty.Item(0)

        For i = 1 To Qty.Count - 1
            stI = Inst.Item(i).ToString

            If stI.Length < 4 Then
                stF = vbTab & vbTab & vbTab
            ElseIf stI.Length > 7 Then
                stF = vbTab
            Else
                stF = vbTab & vbTab
            End If
            cnt = cnt & vbCrLf & stI & stF & Qty.Item(i)
        Next
        Inst = Nothing
        Qty = Nothing
        tmp = Nothing
        Return cnt
    End Function

    ''' <summary>
    ''' Public entry point; NoMenu skips building and appending the menu bytes.
    ''' </summary>
    Public Function CompilarAhora(ByVal CreaDbg As Boolean, Optional ByVal NoMenu As Boolean = False) As Boolean
        Return Compilar(CreaDbg, NoMenu)
    End Function

#Region "Acceso interno"

#Region "Cast's"
    ''' <summary>
    ''' Tries to find a variant of Inst when the exact signature Fir is missing, possibly resizing
    ''' constant arguments in R.EQs. Fir looks like "NAME__T1,T2,"; its trailing comma leaves an
    ''' empty last element, so ar.Length is the argument count plus one.
    ''' </summary>
    Private Function CastFrom(ByVal Inst As ClassInstruccion, ByVal Fir As String, ByVal R As S_InstByArg) As S_InstByArg
        Dim Sig As String = Nothing
        ' Splitting on "__" and then "," keeps only the type list; e.g. "X__C16,INT," gives
        ' {"C16","INT",""}.
        Dim ar() As String = Split(Fir, "__")
        ar = Split(ar(1), ",")
        ' Zero or one argument: a lone 16-bit constant may still match a 32-bit constant variant,
        ' so "X__C16," is retried as "X__C32,".
        If ar.Length < 3 Then
            'Solo hay uno o cero argumentos... aver que pasa
            If ar(0) = "C16" Then
                Fir = Fir.Replace("C16,", "C32,")
                Inst.SubInstr.TryGetValue(Fir, R.SI)
            End If
            Return R
        End If

        'Algoritmo para definir que hacer
        'ar(0)="C" con ar(1)<>"C" 
        ' Si el segundo arg es un valor numerico -con constante- El casting se hace automático.
        ' Si el segundo arg es una cadena de texto, el casting se hace automático
        ' Si el segundo arg es una referencia a memorio (V,M, etc) --> debe dar ERROR
        If ar.Length = 3 Then
            ' Two arguments with a constant first and a non-constant second: the constant is
            ' re-typed to match the second argument, and a SNG constant is returned unchanged.
            If (ar(0).StartsWith("C")) And Not ar(1).StartsWith("C") Then

                ' R.EQs(0) is the constant; arg is a copy written back to R.EQs after the size
                ' change.
                If R.EQs(0).Talla = ClassEQU.ClassEQU.E_Talla.SNG Then Return R
                'Puedo tener 
                'bit, byte, int, long, float->entero(float por constante puede no ser entera, por ejemplo 0.123, 0.001, etc)

                Dim arg As ClassEQU.ClassEQU.Modelo_EQU = R.EQs(0) ' ( YA SABEMOS QUE ES UN ARG CTE Y DE TIPO DEL CMD (NO SE NECESITA ANALIZAR)

                If ar(1) = [Enum].GetName(GetType(ClassSubInstruccion.E_TipoVariable), ClassSubInstruccion.E_TipoVariable.BOOL).ToUpper Then
                    ' conviertase a Int  
                End If
                ' An INT partner needs the constant to fit 16 bits, e.g. 40000 is refused here; it
                ' then becomes a 2-byte C16 constant.
                If ar(1) = [Enum].GetName(GetType(ClassSubInstruccion.E_TipoVariable), ClassSubInstruccion.E_TipoVariable.INT).ToUpper Then
                    If R.EQs(0).Valor < -32768 Or R.EQs(0).Valor > 32767 Then Return R
                    Sig = [Enum].GetName(GetType(ClassSubInstruccion.E_TipoVariable), ClassSubInstruccion.E_TipoVariable.C16).ToUpper
                    arg.NumBytes = 2
                End If
                If ar(1) = [Enum].GetName(GetType(ClassSubInstruccion.E_TipoVariable), ClassSubInstruccion.E_TipoVariable.LNG).ToUpper Then
                    Sig = [Enum].GetName(GetType(ClassSubInstruccion.E_TipoVariable), ClassSubInstruccion.E_TipoVariable.C32).ToUpper
                    arg.NumBytes = 4
                End If
                If ar(1) = [Enum].GetName(GetType(ClassSubInstruccion.E_TipoVariable), ClassSubInstruccion.E_TipoVariable.SNG).ToUpper Then
                    Sig = [Enum].GetName(GetType(ClassSubInstruccion.E_TipoVariable), ClassSubInstruccion.E_TipoVariable.CF).ToUpper
                    arg.NumBytes = 4 : arg.Talla = ClassEQU.ClassEQU.E_Talla.SNG
                End If

                ' Rewrites the signature with the new constant type, e.g. "MOV__C16,LNG," becomes
                ' "MOV__C32,LNG,", and looks that variant up.
                Fir = Fir.Replace(ar(0), Sig)
                R.EQs(0) = arg
                Inst.SubInstr.TryGetValue(Fir, R.SI)
                Return R
            End If
            'Casting Automático INT con LNG

            If ar(0) = "INT" And ar(1) = "LNG" Then
                ' INT and LNG operands together fall back to the INT,INT variant; finding it
                ' raises a warning through UltimoError instead of an error, and not finding it
                ' clears Rto.
                Sig = Inst.Nombre & "__INT,INT,"
                Inst.SubInstr.TryGetValue(Sig, R.SI)
                If IsNothing(R.SI) Then
                    R.Rto = False
                    R.Msg = ""
                Else
                    UltimoError.Msg = String.Format(resources.GetString("vb_castCopiaran"), R.EQs(0).Nombre, R.EQs(1).Nombre)
                    UltimoError.IsWarning = True
                End If
                Return R
            End If

            'Casting Automático LNG con INT
            If ar(1) = "INT" And ar(0) = "LNG" Then
                Sig = Inst.Nombre & "__INT,INT,"
                Inst.SubInstr.TryGetValue(Sig, R.SI)
                If IsNothing(R.SI) Then
                    R.Rto = False
                    R.Msg = ""
                Else
                    UltimoError.Msg = String.Format(resources.GetString("vb_castCopiaran1ro"), R.EQs(0).Nombre, R.EQs(1).Nombre)
                    UltimoError.IsWarning = True
                End If
                Return R
            End If
        Else
            ' Three or more arguments: PtosCte keeps the index of each non-SNG constant and -1 for
            ' everything else, and every variant of Inst is tried in dictionary order.
            Dim PtosCte As New List(Of Integer)

            For i As Integer = 0 To R.EQs.Count - 1

                If R.EQs(i).IsCte Then
                    If R.EQs(i).Talla = ClassEQU.ClassEQU.E_Talla.SNG Then
                        PtosCte.Add(-1)
                    Else
                        PtosCte.Add(i)
                    End If
                Else
                    PtosCte.Add(-1)
                End If
            Next

            ' For each variant the signature is rebuilt from its own type list, checking that each
            ' C position holds a constant within that type's range; the first variant that passes
            ' and exists is taken.
            For Each Sig In Inst.SubInstr.Keys
                Sig = Sig.ToUpper
                ar = Split(Sig, "__")
                ar = Split(ar(1), ",")
                Sig = Inst.Nombre & "__"
                Dim BsVr As Boolean = True

                ' C8 needs 0..255, C16 -32768..32767 and C32 the 32-bit range; a passing constant
                ' records 1, 2 or 4 bytes in PtosCte. Non-constant type names are copied as they
                ' are, and an empty name ends the list.
                For i As Integer = 0 To ar.Length - 1
                    If ar(i).StartsWith("CF") Then
                        If R.EQs(i).IsCte = False Then
                            BsVr = False
                            Exit For
                        Else
                            Sig = Sig & ar(i)
                            PtosCte.Item(i) = 4
                        End If
                    Else
                        If ar(i).StartsWith("C") Then
                            If Not R.EQs(i).IsCte Then
                                BsVr = False
                                Exit For
                            End If
                            Select Case ar(i)

                                Case Desc.E_TipoVariable(ClassSubInstruccion.E_TipoVariable.C8).ToUpper
                                    If R.EQs(i).Valor < 0 Or R.EQs(i).Valor > 255 Then
                                        BsVr = False
                                        Exit For
                                    Else
                                        PtosCte.Item(i) = 1
                                        Sig = Sig & Desc.E_TipoVariable(ClassSubInstruccion.E_TipoVariable.C8).ToUpper
                                    End If

                                Case Desc.E_TipoVariable(ClassSubInstruccion.E_TipoVariable.C16).ToUpper
                                    If R.EQs(i).Valor < -32768 Or R.EQs(i).Valor > 32767 Then
                                        BsVr = False
                                        Exit For
                                    Else
                                        PtosCte.Item(i) = 2
                                        Sig = Sig & Desc.E_TipoVariable(ClassSubInstruccion.E_TipoVariable.C16).ToUpper
                                    End If

                                Case Desc.E_TipoVariable(ClassSubInstruccion.E_TipoVariable.C32).ToUpper
                                    If R.EQs(i).Valor < -2147483648 Or R.EQs(i).Valor > 2147483647 Then
                                        BsVr = False
                                        Exit For
                                    Else
                                        PtosCte.Item(i) = 4
                                        Sig = Sig & Desc.E_TipoVariable(ClassSubInstruccion.E_TipoVariable.C32).ToUpper
                                    End If

                            End Select
                        Else
                            If ar(i) = "" Then Exit For
                            Sig = Sig & ar(i)
                        End If
                    End If
                    Sig = Sig & ","
                Next i

                ' On a match, each constant recorded in PtosCte gets that byte count and the
                ' matching size before the result is returned.
                If BsVr Then
                    Inst.SubInstr.TryGetValue(Sig, R.SI)
                    If IsNothing(R.SI) Then Continue For
                    For i As Integer = 0 To PtosCte.Count - 1
                        If PtosCte.Item(i) > 0 Then
                            Dim arr As ClassEQU.ClassEQU.Modelo_EQU = R.EQs.Item(i)
                            arr.NumBytes = PtosCte.Item(i)
                            Select Case PtosCte.Item(i)
                                Case 1 : arr.Talla = ClassEQU.ClassEQU.E_Talla.BYTE
                                Case 2 : arr.Talla = ClassEQU.ClassEQU.E_Talla.INT
                                Case 4 : arr.Talla = ClassEQU.ClassEQU.E_Talla.LNG
                            End Select
                            R.EQs.Item(i) = arr
                        End If
                    Next

                    Return R
                End If

            Next
            Return R
        End If
        Return R

    End Function
#End Region

    ''' <summary>
    ''' Turns the argument tokens of one line into operand records and finds the instruction variant
    ''' whose signature matches them. Arg1st is the index of the first argument token in Arg. A
    ''' failure leaves R.SI as Nothing with the reason in UltimoError.Msg or R.Msg.
    ''' </summary>
    Private Function InstByArg(ByVal Arg() As String, ByVal Inst As ClassInstruccion, ByVal Arg1st As Integer) As S_InstByArg
        Dim R As S_InstByArg
        R.EQs = New List(Of ClassEQU.ClassEQU.Modelo_EQU)
        R.Rto = True
        R.Msg = ""
        R.SI = Nothing

        '#Detección del macro 
        Dim HdeArg As Boolean = False
        Dim TallaCte As ClassEQU.ClassEQU.E_Talla = -1
        Dim NomAux As String = Nothing
        UltimoError.NumLinea = 0
        ' No argument tokens: a variant with one hidden argument lets the mnemonic slot stand in
        ' for it (Arg1st is moved back by one), a variant with no arguments is returned at once,
        ' and anything else is a missing-argument error.
        If Arg.Length - Arg1st <= 0 Then
            For Each SI As String In Inst.SubInstr.Keys
                Inst.SubInstr.TryGetValue(SI, R.SI)
                If Not IsNothing(R.SI) Then
                    If R.SI.Argumentos.Count = 1 Then
                        Dim ty As ClassSubInstruccion.S_arg = R.SI.Argumentos.Item(0)
                        If ty.IsHide Then
                            HdeArg = True
                            Arg1st = Arg1st - 1
                            Exit For
                        End If
                    Else
                        If R.SI.Argumentos.Count = 0 Then Return R
                    End If
                End If
            Next
            If Not HdeArg Then
                UltimoError.Msg = resources.GetString("vb_falatanArgumentos") & Inst.Nombre & "'"
                R.Rto = False
                R.SI = Nothing
                Return R
            End If
        End If

        ' Empty tokens are the tail left by CompactaArray and are skipped.
        For i As Integer = Arg1st + 0 To Arg.Length - 1
            If Arg(i) = "" Then Continue For
            Dim ArgOrg As String = Arg(i)
            TallaCte = -1 ' Each argument's size is its own.
            ' A token starting with "." that is not numeric alone but is after prefixing "0" is
            ' taken as a SNG constant.
            If Not IsNumeric(Arg(i)) And Arg(i).StartsWith(".") Then
                If IsNumeric("0" & Arg(i)) Then
                    Arg(i) = "0" & Arg(i)
                    TallaCte = ClassEQU.ClassEQU.E_Talla.SNG
                End If
            End If
            ' Typed literals such as DI#16#FF become plain decimal text here and fix TallaCte;
            ' UltimoError.NumLinea = -1 signals a bad literal.
            Arg(i) = Constantes_IEC61131(Arg(i), TallaCte, ArgOrg)
            If UltimoError.NumLinea = -1 Then
                R.Msg = UltimoError.Msg
                R.Rto = False
                R.SI = Nothing
                Return R
            End If
            Dim EQ As ClassEQU.ClassEQU.Modelo_EQU
            ' A number becomes an immediate constant; a size given by a typed literal wins,
            ' otherwise the value decides it.
            If IsNumeric(Arg(i)) Then
                EQ = Nothing
                EQ.Area = ClassEQU.ClassEQU.Area_de_EQU.Cte
                EQ.Direc = 0
                EQ.ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.INMEDIATO
                EQ.nBit = 0
                NomAux = ArgOrg
                EQ.Valor = Desc.KillComma(Arg(i))
                EQ.Variable = ""
                EQ.IsBool = False
                EQ.IsCte = True
                EQ.IsLbl = False
                With Desc
                    'NO HAY CASTING en INMADIATO 

                    If Not TallaCte = -1 Then
                        EQ.Talla = TallaCte
                        Select Case TallaCte
                            Case ClassEQU.ClassEQU.E_Talla.INT : EQ.NumBytes = 2
                            Case ClassEQU.ClassEQU.E_Talla.LNG, ClassEQU.ClassEQU.E_Talla.SNG : EQ.NumBytes = 4
                        End Select
                    Else
                        ' Value-based sizing: a decimal point or a value beyond 32 bits gives SNG
                        ' with 4 bytes, beyond 16 bits gives LNG with 4 bytes, else INT with 2
                        ' bytes; e.g. "40000" is LNG and "100" is INT.
                        If Arg(i).Contains(".") Then
                            EQ.Talla = ClassEQU.ClassEQU.E_Talla.SNG : EQ.NumBytes = 4
                        ElseIf (Arg(i) > 2147483647) Or Arg(i) < -2147483648 Then
                            EQ.Talla = ClassEQU.ClassEQU.E_Talla.SNG : EQ.NumBytes = 4
                        ElseIf (Arg(i) > 32767) Or Arg(i) < -32768 Then
                            EQ.Talla = ClassEQU.ClassEQU.E_Talla.LNG : EQ.NumBytes = 4
                        Else
                            EQ.Talla = ClassEQU.ClassEQU.E_Talla.INT : EQ.NumBytes = 2
                        End If
                    End If
                End With

            ElseIf (Arg(i).StartsWith(Chr(34)) And Arg(i).EndsWith(Chr(34))) Then
                ' Quoted text is accepted only by instructions whose Grupo is CADENA; any other
                ' instruction fails the whole line here.
                If Not Inst.Grupo = ClassSubInstruccion.E_Grupo.CADENA Then
                    R.Rto = False
                    R.SI = Nothing
                    R.EQs = Nothing
                    R.Msg = String.Format(resources.GetString("vb_arg_text"), Inst.Nombre, Arg(i))
                    UltimoError.Msg = R.Msg
                    UltimoError.NumLinea = -1
                    UltimoError.IsWarning = False
                    Return R
                End If
                EQ = Nothing
                EQ.Area = ClassEQU.ClassEQU.Area_de_EQU.Texto
                EQ.Direc = 0
                EQ.ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.INMEDIATO
                EQ.nBit = 0
                NomAux = ArgOrg.Replace(Chr(34), "")
                ' Text is padded with spaces and cut to exactly 6 characters, so "AB" is stored as
                ' "AB" plus four spaces and always takes 6 bytes.
                EQ.Valor = 0 : EQ.Variable = NomAux : EQ.Variable = EQ.Variable & "      " : EQ.Variable = EQ.Variable.Substring(0, 6) : EQ.NumBytes = 6
                EQ.Talla = ClassEQU.ClassEQU.E_Talla.TEXTO
                EQ.IsBool = False
                EQ.IsCte = True
                EQ.IsLbl = False

            Else
                ' A hidden-argument slot holds the mnemonic, so it is not looked up as an EQU
                ' name.
                If HdeArg Then
                    EQ = Nothing
                Else
                    EQ = BuscaEnEQU(Arg(i))
                End If

                ' Not an EQU name: the token is parsed as a direct address (V10, M5.3, #100 ...)
                ' by AnalArg.
                If IsNothing(EQ.Variable) Then
                    EQ = Nothing
                    EQ = AnalArg(Arg(i)) : NomAux = ArgOrg
                    If UltimoError.NumLinea = -1 Then
                        'ERR: (NO VALIDA ARG) VER SI ES UN ARG PENDIENTE DE DECLARACION (UNA CTE NO EMITIO ERR) 
                        'Un label o un text por ejemplo
                        If (Inst.FLAGS And (ClassSubInstruccion.E_FLAGS.F_JMP Or ClassSubInstruccion.E_FLAGS.F_CALL)) = 0 And Arg1st > 0 Then
                            ' Exit Function returns the function's own unassigned result, whose SI
                            ' is Nothing, so the caller reports the line with the message AnalArg
                            ' left.
                            Exit Function
                        End If
                        EQ.Area = ClassEQU.ClassEQU.Area_de_EQU.NoDef
                        EQ.Direc = 0
                        EQ.ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.Indefinido
                        EQ.nBit = 0
                        EQ.Valor = 0
                        EQ.Variable = ""
                        EQ.IsBool = False
                        EQ.IsCte = False
                        NomAux = ArgOrg 'EN CASOS QUE DEBAN MIRARSE EL NOMBRE YA QUE AQUI SE PUEDE TENER NOMBRE EVENTUALMENTE DE LABEL A ASIGNAR
                        EQ.NumBytes = 2 'Valor de ejemplo.
                        ' For a hidden argument the size comes from the type of the variant's
                        ' single argument; for any other unresolved name the token is kept as a
                        ' label to be resolved after all lines are compiled.
                        If HdeArg Then
                            ' Dentro de esta logica se caza el codigo del arg oculto para dejarlo fijo en una tabla, con su valor hardcodeado
                            EQ.IsLbl = False

                            Dim t As ClassSubInstruccion.S_arg = R.SI.Argumentos.Item(0)
                            Select Case t.TipoVariable
                                Case ClassSubInstruccion.E_TipoVariable.BYTE
                                    EQ.Talla = ClassEQU.ClassEQU.E_Talla.BYTE

                                Case ClassSubInstruccion.E_TipoVariable.INT
                                    EQ.Talla = ClassEQU.ClassEQU.E_Talla.INT

                                Case ClassSubInstruccion.E_TipoVariable.LNG
                                    EQ.Talla = ClassEQU.ClassEQU.E_Talla.LNG

                            End Select
                        Else
                            EQ.IsLbl = True
                        End If
                    End If
                Else
                    NomAux = ArgOrg
                End If
            End If


            ' When either Is_Tp or Is_Ct is set, the first argument's address becomes a
            ' constant. The next two constants may be scaled below.
            If (Inst.FLAGS And (ClassSubInstruccion.E_FLAGS.Is_Tp Or ClassSubInstruccion.E_FLAGS.Is_Ct)) Then
                ' The address of the first argument becomes its constant value.
                If i = Arg1st Then
                    EQ.IsCte = True
                    EQ.Valor = EQ.Direc
                End If
                ' Scaling example: with DecTP = 1 and no PtoDec flag, a preset of 5 is stored as
                ' 50.
                If i = Arg1st + 1 Or i = Arg1st + 2 Then
                    If EQ.IsCte And (Inst.FLAGS And ClassSubInstruccion.E_FLAGS.Acepta_CTE_Decimal) Then
                        EQ.Talla = ClassEQU.ClassEQU.E_Talla.INT
                        EQ.NumBytes = 2

                        If Inst.FLAGS And ClassSubInstruccion.E_FLAGS.PtoDec Then
                            'No hacen falta
                        Else
                            EQ.Valor = EQ.Valor * 10 ^ Desc.ParaCmpl.DecTP
                        End If
                    End If
                End If
            End If


            EQ.Nombre = NomAux
            R.EQs.Add(EQ)
        Next

        ' Builds the signature used as the variant key, e.g. an INT variable and a small constant
        ' give "NAME__INT,C16,"; it is upper-cased before the lookup.
        Dim Fir As String = "__"

        For i As Integer = 0 To R.EQs.Count - 1
            Dim y As ClassEQU.ClassEQU.Modelo_EQU = R.EQs(i)
            If y.IsBool Then
                Fir = Fir & Desc.E_TipoVariable(ClassSubInstruccion.E_TipoVariable.BOOL) & ","
            Else
                If y.IsCte Then
                    ' Constants map to their constant type names; BOOL and INT sizes both map to
                    ' the 16-bit constant type.
                    Select Case y.Talla
                        Case ClassEQU.ClassEQU.E_Talla.BOOL
                            Fir = Fir & Desc.E_TipoVariable(ClassSubInstruccion.E_TipoVariable.C16) & ","
                        Case ClassEQU.ClassEQU.E_Talla.INT
                            Fir = Fir & Desc.E_TipoVariable(ClassSubInstruccion.E_TipoVariable.C16) & ","
                        Case ClassEQU.ClassEQU.E_Talla.LNG
                            Fir = Fir & Desc.E_TipoVariable(ClassSubInstruccion.E_TipoVariable.C32) & ","
                        Case ClassEQU.ClassEQU.E_Talla.SNG
                            Fir = Fir & Desc.E_TipoVariable(ClassSubInstruccion.E_TipoVariable.CF) & ","
                        Case ClassEQU.ClassEQU.E_Talla.BYTE
                        Case ClassEQU.ClassEQU.E_Talla.TEXTO
                            Fir = Fir & Desc.E_TipoVariable(ClassSubInstruccion.E_TipoVariable.TEXTO) & ","
                    End Select
                Else
                    ' A label is typed by the JUMPTO entry whatever its size.
                    If y.IsLbl Then
                        Fir = Fir & Desc.E_TipoVariable(ClassSubInstruccion.E_TipoVariable.JUMPTO) & ","
                        Select Case y.Talla
                            Case ClassEQU.ClassEQU.E_Talla.BOOL
                            Case ClassEQU.ClassEQU.E_Talla.INT
                            Case ClassEQU.ClassEQU.E_Talla.LNG
                            Case ClassEQU.ClassEQU.E_Talla.SNG
                        End Select
                    Else
                        Select Case y.Talla
                            Case ClassEQU.ClassEQU.E_Talla.BOOL
                                Fir = Fir & Desc.E_TipoVariable(ClassSubInstruccion.E_TipoVariable.BOOL) & ","
                            Case ClassEQU.ClassEQU.E_Talla.INT
                                Fir = Fir & Desc.E_TipoVariable(ClassSubInstruccion.E_TipoVariable.INT) & ","
                            Case ClassEQU.ClassEQU.E_Talla.LNG
                                Fir = Fir & Desc.E_TipoVariable(ClassSubInstruccion.E_TipoVariable.LNG) & ","
                            Case ClassEQU.ClassEQU.E_Talla.SNG
                                Fir = Fir & Desc.E_TipoVariable(ClassSubInstruccion.E_TipoVariable.SNG) & ","
                        End Select
                    End If
                End If
            End If
        Next
        ' The instruction name is put in front of the type list, and the full key is upper-cased
        ' so it matches the stored variant keys.
        Fir = Inst.Nombre & Fir
        Fir = Fir.ToUpper
        Inst.SubInstr.TryGetValue(Fir, R.SI)
        If IsNothing(R.SI) Then
            'Apruebe el CASTING:
            R = CastFrom(Inst, Fir, R)
            ' Still no variant after casting: the message lists each argument's name and size (or
            ' "Label") so the user can see which combination was rejected.
            If IsNothing(R.SI) Then
                'ERR:No se halla la variante......
                UltimoError.Msg = ""
                Dim cnt As Integer = 0
                For Each eq As ClassEQU.ClassEQU.Modelo_EQU In R.EQs
                    Dim st As String
                    If eq.IsLbl Then
                        st = "Label"
                    Else
                        st = [Enum].GetName(GetType(ClassEQU.ClassEQU.E_Talla), eq.Talla)
                    End If
                    UltimoError.Msg = UltimoError.Msg & "'" & R.EQs(cnt).Nombre & "' (" & st & "), "
                    cnt = cnt + 1
                Next
                UltimoError.Msg = "No se halla la variante " & Fir & " de la instrucción " & Inst.Nombre & " con los argumentos " & UltimoError.Msg
            End If
        End If
        Return R

    End Function

    ''' <summary>
    ''' Converts IEC 61131-style typed literals to decimal text: "di#" prefixes give LNG and "i#"
    ''' prefixes give INT. E.g. "DI#16#FF" gives "255" and "I#16#FFFF" gives "-1" as a 16-bit value.
    ''' A conversion failure sets NumLinea to -1 and returns Nothing. Text that is already numeric
    ''' or has no known prefix comes back unchanged.
    ''' </summary>
    Private Function Constantes_IEC61131(ByVal Arg As String, ByRef Talla As ClassEQU.ClassEQU.E_Talla, ByRef ArgOrg As String) As String

        If Not IsNumeric(Arg) Then
            ' The prefix checks run in sequence, but once one converts the text to decimal the
            ' later prefixes no longer match, so only one conversion applies; the plain "di#"
            ' check comes after the more specific ones.
            If Arg.ToLower.StartsWith("di#16#") Then
                Dim HexStr As String = "&h" & Arg.Substring(6)
                If IsNumeric(HexStr) Then
                    Dim x As Integer
                    Try
                        x = Convert.ToInt32(Arg.Substring(6), 16)
                        Arg = x.ToString
                    Catch ex As Exception
                        UltimoError.NumLinea = -1
                        UltimoError.Msg = ArgOrg & ": " & ex.Message
                        UltimoError.IsWarning = False
                        Return Nothing
                    End Try
                    Talla = ClassEQU.ClassEQU.E_Talla.LNG
                End If
            End If

            ' For octal the text is rewritten with the "&o" prefix and only test-converted; the
            ' returned text keeps that prefix.
            If Arg.ToLower.StartsWith("di#8#") Then
                Dim OctStr As String = "&o" & Arg.Substring(5)
                If IsNumeric(OctStr) Then
                    Arg = OctStr
                    Dim Ent As Integer
                    Try
                        Ent = CInt(Arg)
                    Catch ex As Exception
                        UltimoError.NumLinea = -1
                        UltimoError.Msg = ArgOrg & ": " & ex.Message
                        UltimoError.IsWarning = False

                        Return Nothing
                    End Try
                    Talla = ClassEQU.ClassEQU.E_Talla.LNG
                End If
            End If

            If Arg.ToLower.StartsWith("di#2#") Then
                Dim BinStr As String = Arg.Substring(5)
                If IsNumeric(BinStr) Then

                    Dim x As Integer
                    Try
                        x = Convert.ToInt32(BinStr, 2)
                        Arg = x.ToString
                    Catch ex As Exception
                        UltimoError.NumLinea = -1
                        UltimoError.Msg = ArgOrg & ": " & ex.Message
                        UltimoError.IsWarning = False
                        Return Nothing
                    End Try
                    Talla = ClassEQU.ClassEQU.E_Talla.LNG
                End If
            End If

            ' Plain "DI#123" keeps the decimal digits and only checks that they fit a 32-bit
            ' Integer.
            If Arg.ToLower.StartsWith("di#") Then
                If IsNumeric(Arg.Substring(3)) Then
                    Arg = Arg.Substring(3)
                    Dim Ent As Integer
                    Try
                        Ent = CInt(Arg)
                    Catch ex As Exception
                        UltimoError.NumLinea = -1
                        UltimoError.Msg = ArgOrg & ": " & ex.Message
                        UltimoError.IsWarning = False
                        Return Nothing
                    End Try
                    Talla = ClassEQU.ClassEQU.E_Talla.LNG
                End If
            End If

            ' The 16-bit variants mirror the DI# branches but convert to Short, so digits beyond
            ' 16 bits raise the overflow that is reported as an error.
            If Arg.ToLower.StartsWith("i#16#") Then
                Dim HexStr As String = "&h" & Arg.Substring(5)
                If IsNumeric(HexStr) Then

                    Dim x As Short
                    Try

                        x = Convert.ToInt16(Arg.Substring(5), 16)
                        Arg = x.ToString

                    Catch ex As Exception
                        UltimoError.NumLinea = -1
                        UltimoError.Msg = ArgOrg & ": " & ex.Message
                        UltimoError.IsWarning = False
                        Return Nothing
                    End Try
                    Talla = ClassEQU.ClassEQU.E_Talla.INT
                End If
            End If

            If Arg.ToLower.StartsWith("i#8#") Then
                Dim OctStr As String = "&o" & Arg.Substring(4)
                If IsNumeric(OctStr) Then
                    Arg = OctStr
                    Dim Corto As Short
                    Try
                        Corto = CShort(Arg)
                    Catch ex As Exception
                        UltimoError.NumLinea = -1
                        UltimoError.Msg = ArgOrg & ": " & ex.Message
                        UltimoError.IsWarning = False
                        Return Nothing
                    End Try
                    Talla = ClassEQU.ClassEQU.E_Talla.INT
                End If
            End If

            If Arg.ToLower.StartsWith("i#2#") Then
                Dim BinStr As String = Arg.Substring(4)
                If IsNumeric(4) Then


                    Dim Ent As Short
                    Try
                        Ent = Convert.ToInt16(BinStr, 2)
                        Arg = Ent.ToString
                    Catch ex As Exception
                        UltimoError.NumLinea = -1
                        UltimoError.Msg = ArgOrg & ": " & ex.Message
                        UltimoError.IsWarning = False
                        Return Nothing
                    End Try
                    Talla = ClassEQU.ClassEQU.E_Talla.INT
                End If
            End If

            ' Plain "I#123" must fit a Short; "I#40000" fails with the overflow message.
            If Arg.ToLower.StartsWith("i#") Then
                If IsNumeric(Arg.Substring(2)) Then
                    Arg = Arg.Substring(2)
                    Dim Ent As Short
                    Try
                        Ent = CShort(Arg)

                    Catch ex As Exception
                        UltimoError.NumLinea = -1
                        UltimoError.Msg = ArgOrg & ": " & ex.Message
                        UltimoError.IsWarning = False
                        Return Nothing
                    End Try
                    Talla = ClassEQU.ClassEQU.E_Talla.INT
                End If

            End If

        End If
        Return Arg
    End Function


    ''' <summary>
    ''' Verfica que no se excedan los límites da las áreas y ajusta los números de los EQU's al número final dentro del área y lo guarda en el mismo EQU.
    ''' </summary>
    ''' <param name="PC"></param>
    ''' <returns>Devuelve el registro PC con la/s instacia/s del comando, correctamente armadas (del SUBSET)</returns>
    Private Function CHKMAX(ByVal PC As S_InstByArg) As S_InstByArg

        ' Precondition: PC.SI is set. More operands than the variant declares fail at once, before
        ' any range check.
        If PC.EQs.Count > PC.SI.Argumentos.Count Then
            PC.Rto = False
            PC.Msg = String.Format(resources.GetString("vb_demasiadosArgumentos"), PC.EQs.Count.ToString, PC.SI.NombreRaiz, PC.SI.Argumentos.Count.ToString)
            Return PC
        End If

        PC.Rto = True
        PC.Msg = ""
        With Desc.ParaCmpl

            ' TotalMem is the last flat address across all nine areas; a limit of -4 in the
            ' descriptor stands for it.
            Dim TotalMem As Integer = .AreaV + .AreaM + .AreaI + .AreaQ + .AreaAI + .AreaAQ + .AreaSM + .AreaTP + .AreaCT - 1
            Dim LimInf, LimSup As Single
            For i As Integer = 0 To PC.EQs.Count - 1
                If PC.EQs.Item(i).IsCte Then

                    ' Descriptor limits -2 and -3 stand for the CT and TP area sizes, so a counter
                    ' or timer number is checked against the configured count; e.g. LimSup -3 with
                    ' AreaTP 32 rejects 40.
                    If PC.SI.Argumentos(i).LimInf = -2 Then
                        LimInf = .AreaCT
                    ElseIf PC.SI.Argumentos(i).LimInf = -3 Then
                        LimInf = .AreaTP
                    ElseIf PC.SI.Argumentos(i).LimInf = -4 Then
                        LimInf = TotalMem
                    Else
                        LimInf = PC.SI.Argumentos(i).LimInf
                    End If

                    If PC.SI.Argumentos(i).LimSup = -2 Then
                        LimSup = .AreaCT
                    ElseIf PC.SI.Argumentos(i).LimSup = -3 Then
                        LimSup = .AreaTP
                    ElseIf PC.SI.Argumentos(i).LimSup = -4 Then
                        LimSup = TotalMem
                    Else
                        LimSup = PC.SI.Argumentos(i).LimSup
                    End If
                    ' A range failure adds a message and keeps checking the other operands, so one
                    ' call can report several arguments.
                    If PC.EQs.Item(i).Valor < LimInf Or PC.EQs.Item(i).Valor > LimSup Then
                        PC.Rto = False
                        PC.Msg = PC.Msg & String.Format(resources.GetString("vb_argumentoRango"), (i + 1).ToString, LimInf.ToString, LimSup.ToString) & vbCrLf
                    End If
                    Dim c As ClassEQU.ClassEQU.Modelo_EQU = PC.EQs.Item(i)
                    ' OffsetAdd from the descriptor is added after the range check, so the check
                    ' uses the value as written by the user.
                    c.Valor = c.Valor + PC.SI.Argumentos(i).OffsetAdd
                    PC.EQs.Item(i) = c
                Else

                    ' Bit operand: its byte address is made absolute by adding the sizes of the
                    ' areas before it, in the order V, M, I, Q, AI, AQ, SM, TP, CT, then shifted
                    ' to make room for the bit number.
                    If PC.EQs.Item(i).IsBool Then
                        Select Case PC.EQs.Item(i).Talla
                            Case ClassEQU.ClassEQU.E_Talla.BYTE
                            Case ClassEQU.ClassEQU.E_Talla.BOOL
                            Case ClassEQU.ClassEQU.E_Talla.INT
                            Case ClassEQU.ClassEQU.E_Talla.LNG
                            Case ClassEQU.ClassEQU.E_Talla.SNG
                        End Select
                        ' The byte part must lie inside its area, as for any other operand.
                        If Not CheckAddress(PC.EQs.Item(i), 0).Rtdo Then
                            PC.Rto = False
                            PC.Msg = PC.Msg & String.Format(resources.GetString("vb_excede"), (i + 1).ToString) & vbCrLf
                        End If

                        ' The bit value is still computed when the address check failed; the line
                        ' is rejected through Rto anyway.
                        Dim cEQ As ClassEQU.ClassEQU.Modelo_EQU = PC.EQs.Item(i)
                        With cEQ
                            Select Case .Area
                                Case ClassEQU.ClassEQU.Area_de_EQU.V
                                    .Direc = .Direc + 0
                                Case ClassEQU.ClassEQU.Area_de_EQU.M
                                    .Direc = .Direc + Desc.ParaCmpl.AreaV
                                Case ClassEQU.ClassEQU.Area_de_EQU.I
                                    .Direc = .Direc + (Desc.ParaCmpl.AreaV + Desc.ParaCmpl.AreaM)
                                Case ClassEQU.ClassEQU.Area_de_EQU.Q
                                    .Direc = .Direc + (Desc.ParaCmpl.AreaV + Desc.ParaCmpl.AreaM + Desc.ParaCmpl.AreaI)
                                Case ClassEQU.ClassEQU.Area_de_EQU.AI
                                    .Direc = .Direc + (Desc.ParaCmpl.AreaV + Desc.ParaCmpl.AreaM + Desc.ParaCmpl.AreaI + Desc.ParaCmpl.AreaQ)
                                Case ClassEQU.ClassEQU.Area_de_EQU.AQ
                                    .Direc = .Direc + (Desc.ParaCmpl.AreaV + Desc.ParaCmpl.AreaM + Desc.ParaCmpl.AreaI + Desc.ParaCmpl.AreaQ + Desc.ParaCmpl.AreaAI)
                                Case ClassEQU.ClassEQU.Area_de_EQU.SM
                                    .Direc = .Direc + (Desc.ParaCmpl.AreaV + Desc.ParaCmpl.AreaM + Desc.ParaCmpl.AreaI + Desc.ParaCmpl.AreaQ + Desc.ParaCmpl.AreaAI + Desc.ParaCmpl.AreaAQ)
                                Case ClassEQU.ClassEQU.Area_de_EQU.TP
                                    .Direc = .Direc + (Desc.ParaCmpl.AreaV + Desc.ParaCmpl.AreaM + Desc.ParaCmpl.AreaI + Desc.ParaCmpl.AreaQ + Desc.ParaCmpl.AreaAI + Desc.ParaCmpl.AreaAQ + Desc.ParaCmpl.AreaSM)
                                Case ClassEQU.ClassEQU.Area_de_EQU.CT
                                    .Direc = .Direc + (Desc.ParaCmpl.AreaV + Desc.ParaCmpl.AreaM + Desc.ParaCmpl.AreaI + Desc.ParaCmpl.AreaQ + Desc.ParaCmpl.AreaAI + Desc.ParaCmpl.AreaAQ + Desc.ParaCmpl.AreaSM + Desc.ParaCmpl.AreaTP)
                            End Select


                            ' Example with AreaV 100 and Radix 1: M5.3 gives 5 + 100 = 105,
                            ' shifted left by 3 to 840, plus bit 3 = 843; with Radix 0 the shift
                            ' is 2.
                            .Direc = .Direc << (2 + 1 * Desc.ParaCmpl.Radix)
                            .Valor = .nBit
                            .Valor = .Valor + .Direc
                        End With
                        PC.EQs.Item(i) = cEQ
                    Else
                        If PC.EQs.Item(i).IsLbl Then
                            Select Case PC.EQs.Item(i).Talla
                                Case ClassEQU.ClassEQU.E_Talla.BYTE
                                Case ClassEQU.ClassEQU.E_Talla.BOOL
                                Case ClassEQU.ClassEQU.E_Talla.INT
                                Case ClassEQU.ClassEQU.E_Talla.LNG
                                Case ClassEQU.ClassEQU.E_Talla.SNG
                            End Select
                        Else
                            Select Case PC.EQs.Item(i).Talla
                                Case ClassEQU.ClassEQU.E_Talla.BYTE

                                Case ClassEQU.ClassEQU.E_Talla.BOOL
                                    ' Hidden arguments get consecutive numbers 0, 1, 2 ... across
                                    ' the whole compile; with MaxHidArg 2 the third one gets 2,
                                    ' the counter reaches 3 and the line fails.
                                    If PC.SI.Argumentos.Item(i).IsHide Then
                                        Dim cPT As ClassEQU.ClassEQU.Modelo_EQU = PC.EQs.Item(i)
                                        cPT.Valor = LC.CntHiden
                                        PC.EQs.Item(i) = cPT
                                        LC.CntHiden = LC.CntHiden + 1
                                        If LC.CntHiden > Desc.ParaCmpl.MaxHidArg Then
                                            PC.Rto = False
                                            PC.Msg = PC.Msg & String.Format(resources.GetString("vb_soloHasta"), Desc.ParaCmpl.MaxHidArg.ToString) & vbCrLf
                                        End If
                                    Else
                                        ' A word operand used as BOOL size is relocated and
                                        ' shifted the same way as a bit operand, with its own nBit
                                        ' added.
                                        Dim Rt As S_CheckAddress = CheckAddress(PC.EQs.Item(i), 0)
                                        If Rt.Rtdo Then
                                            Dim cEQ As ClassEQU.ClassEQU.Modelo_EQU = PC.EQs.Item(i)
                                            cEQ.Valor = cEQ.Valor + Rt.Offset
                                            cEQ.Valor = cEQ.Valor << (2 + 1 * Desc.ParaCmpl.Radix)

                                            cEQ.Valor = cEQ.Valor + cEQ.nBit
                                            PC.EQs.Item(i) = cEQ
                                        Else
                                            PC.Rto = False
                                            PC.Msg = PC.Msg & String.Format(resources.GetString("vb_excede"), (i + 1).ToString) & vbCrLf
                                        End If
                                    End If

                                Case ClassEQU.ClassEQU.E_Talla.INT
                                    If PC.SI.Argumentos.Item(i).IsHide Then
                                        Dim cPT As ClassEQU.ClassEQU.Modelo_EQU = PC.EQs.Item(i)
                                        cPT.Valor = LC.CntHiden
                                        PC.EQs.Item(i) = cPT
                                        LC.CntHiden = LC.CntHiden + 1
                                        If LC.CntHiden > Desc.ParaCmpl.MaxHidArg Then
                                            PC.Rto = False
                                            PC.Msg = PC.Msg & String.Format(resources.GetString("vb_soloHasta"), Desc.ParaCmpl.MaxHidArg.ToString) & vbCrLf
                                        End If
                                    Else
                                        Dim Rt As S_CheckAddress = CheckAddress(PC.EQs.Item(i), 0)
                                        If Rt.Rtdo Then
                                            Dim cEQ As ClassEQU.ClassEQU.Modelo_EQU = PC.EQs.Item(i)
                                            cEQ.Valor = cEQ.Valor + Rt.Offset
                                            PC.EQs.Item(i) = cEQ
                                        Else
                                            PC.Rto = False
                                            PC.Msg = PC.Msg & String.Format(resources.GetString("vb_excede"), (i + 1).ToString) & vbCrLf
                                        End If
                                    End If

                                Case ClassEQU.ClassEQU.E_Talla.LNG
                                    If PC.SI.Argumentos.Item(i).IsHide Then
                                        Dim cPT As ClassEQU.ClassEQU.Modelo_EQU = PC.EQs.Item(i)
                                        cPT.Valor = LC.CntHiden
                                        PC.EQs.Item(i) = cPT
                                        LC.CntHiden = LC.CntHiden + 1
                                        If LC.CntHiden > Desc.ParaCmpl.MaxHidArg Then
                                            PC.Rto = False
                                            PC.Msg = PC.Msg & String.Format(resources.GetString("vb_soloHasta"), Desc.ParaCmpl.MaxHidArg.ToString) & vbCrLf
                                        End If
                                    Else
                                        ' LNG and SNG operands call CheckAddress with size 1, so
                                        ' the last address of an area is refused; with AreaV 100,
                                        ' V99 is valid for INT but not for LNG.
                                        Dim Rt As S_CheckAddress = CheckAddress(PC.EQs.Item(i), 1)
                                        If Rt.Rtdo Then
                                            Dim cEQ As ClassEQU.ClassEQU.Modelo_EQU = PC.EQs.Item(i)
                                            cEQ.Valor = cEQ.Valor + Rt.Offset
                                            PC.EQs.Item(i) = cEQ
                                        Else
                                            PC.Rto = False
                                            PC.Msg = PC.Msg & String.Format(resources.GetString("vb_excede"), (i + 1).ToString) & vbCrLf
                                        End If
                                    End If

                                Case ClassEQU.ClassEQU.E_Talla.SNG
                                    If PC.SI.Argumentos.Item(i).IsHide Then
                                        Dim cPT As ClassEQU.ClassEQU.Modelo_EQU = PC.EQs.Item(i)
                                        cPT.Valor = LC.CntHiden
                                        PC.EQs.Item(i) = cPT
                                        LC.CntHiden = LC.CntHiden + 1
                                        If LC.CntHiden > Desc.ParaCmpl.MaxHidArg Then
                                            PC.Rto = False
                                            PC.Msg = PC.Msg & String.Format(resources.GetString("vb_soloHasta"), Desc.ParaCmpl.MaxHidArg.ToString) & vbCrLf
                                        End If

                                    Else
                                        Dim Rt As S_CheckAddress = CheckAddress(PC.EQs.Item(i), 1)
                                        If Rt.Rtdo Then
                                            Dim cEQ As ClassEQU.ClassEQU.Modelo_EQU = PC.EQs.Item(i)
                                            cEQ.Valor = cEQ.Valor + Rt.Offset
                                            PC.EQs.Item(i) = cEQ
                                        Else
                                            PC.Rto = False
                                            PC.Msg = PC.Msg & String.Format(resources.GetString("vb_excede"), (i + 1).ToString) & vbCrLf
                                        End If
                                    End If
                            End Select
                        End If
                    End If
                End If
            Next
        End With
        Return PC

    End Function
    ''' <summary>
    ''' Checks that EQ.Direc lies inside its area and returns where that area starts in the flat
    ''' map. Sz shrinks the usable end, e.g. AreaM 50 with Sz 1 accepts M0..M48. Indefinido is
    ''' checked against the total size with offset 0; Cte and NoDef always fail.
    ''' </summary>
    Private Function CheckAddress(ByVal EQ As ClassEQU.ClassEQU.Modelo_EQU, ByVal Sz As Integer) As S_CheckAddress
        Dim R As S_CheckAddress
        R.Offset = 0
        R.Rtdo = True
        With Desc.ParaCmpl
            Select Case EQ.Area
                Case ClassEQU.ClassEQU.Area_de_EQU.V
                    ' V is the first area, so its offset stays 0.
                    If EQ.Direc >= (.AreaV) - Sz Then R.Rtdo = False
                Case ClassEQU.ClassEQU.Area_de_EQU.M
                    R.Offset = .AreaV
                    If EQ.Direc >= (.AreaM) - Sz Then R.Rtdo = False
                Case ClassEQU.ClassEQU.Area_de_EQU.I
                    R.Offset = .AreaV + .AreaM
                    If EQ.Direc >= (.AreaI) - Sz Then R.Rtdo = False
                Case ClassEQU.ClassEQU.Area_de_EQU.Q
                    R.Offset = .AreaV + .AreaM + .AreaI
                    If EQ.Direc >= (.AreaQ) - Sz Then R.Rtdo = False
                Case ClassEQU.ClassEQU.Area_de_EQU.AI
                    R.Offset = .AreaV + .AreaM + .AreaI + .AreaQ
                    If EQ.Direc >= (.AreaAI) - Sz Then R.Rtdo = False
                Case ClassEQU.ClassEQU.Area_de_EQU.AQ
                    R.Offset = .AreaV + .AreaM + .AreaI + .AreaQ + .AreaAI
                    If EQ.Direc >= (.AreaAQ) - Sz Then R.Rtdo = False
                Case ClassEQU.ClassEQU.Area_de_EQU.SM
                    R.Offset = .AreaV + .AreaM + .AreaI + .AreaQ + .AreaAI + .AreaAQ
                    If EQ.Direc >= (.AreaSM) - Sz Then R.Rtdo = False
                Case ClassEQU.ClassEQU.Area_de_EQU.TP
                    R.Offset = .AreaV + .AreaM + .AreaI + .AreaQ + .AreaAI + .AreaAQ + .AreaSM
                    If EQ.Direc >= (.AreaTP) - Sz Then R.Rtdo = False
                Case ClassEQU.ClassEQU.Area_de_EQU.CT
                    R.Offset = .AreaV + .AreaM + .AreaI + .AreaQ + .AreaAI + .AreaAQ + .AreaSM + .AreaTP
                    If EQ.Direc >= (.AreaCT) - Sz Then R.Rtdo = False
                ' Indefinido addresses are already flat, so only the overall end of memory is
                ' checked.
                Case ClassEQU.ClassEQU.Area_de_EQU.Indefinido
                    If EQ.Direc >= (.AreaV + .AreaM + .AreaI + .AreaQ + .AreaAI + .AreaAQ + .AreaSM + .AreaTP + .AreaCT) Then R.Rtdo = False
                Case ClassEQU.ClassEQU.Area_de_EQU.Cte
                    R.Rtdo = False
                Case ClassEQU.ClassEQU.Area_de_EQU.NoDef
                    R.Rtdo = False
            End Select
        End With

        Return R
    End Function

    ''' <summary>
    ''' Two passes over LC.Fuente: the first emits opcode and operand bytes line by line and records
    ''' labels, label operands and call/return/jump/end positions; the second, run only when the
    ''' first had no errors, patches label addresses into the image. Menu and IO bytes are then
    ''' appended and the file is saved. Returns False on any first-pass error or unresolved label.
    ''' </summary>
    Private Function Compilar(ByVal CreaDbg As Boolean, Optional ByVal NoMenu As Boolean = False) As Boolean
        Dim ArchDbg As String
        Dim Dbg As IO.StreamWriter = Nothing
        Dim Dir As Integer = 0
        Dim MsgExcede As String = ""
        Dim ListaSaltos As New List(Of Modelo_Acumulacion_Saltos)
        VectStdInstAnal.Clear()

        RaiseEvent MsgCmpl(resources.GetString("vb_compilando"))
        RaiseEvent MsgCmpl(resources.GetString("vb_recavandoDatos"))
        ' Without a loaded source nothing is compiled and no debug file is opened.
        If IsNothing(LC.Fuente) Then Return False
        RaiseEvent MsgCmpl(" " & LC.Fuente.Length.ToString & resources.GetString("vb_lineas"))

        If CreaDbg Then
            RaiseEvent MsgCmpl(resources.GetString("vb_debugActivado"))
            ' The listing goes to cmpl.dbg in the source file's folder, overwritten each time,
            ' using the system default encoding.
            ArchDbg = IO.Path.GetDirectoryName(LC.ArchivoFuente) & "\cmpl.dbg"
            Dbg = New IO.StreamWriter(ArchDbg, False, System.Text.Encoding.Default)

            Dbg.WriteLine(Now.ToString)
            Dbg.WriteLine("PLC: " & Desc.ParaCmpl.ModeloPLC & "   ROM: " & Desc.ParaCmpl.BIOS.ToString)
            Dbg.WriteLine("")
            Dbg.WriteLine("Tab  Lin   Dir   OPC  Arg                     Código                                             Inst")
            Dbg.WriteLine("---------------------------------------------------------------------------------------------------------------")
        End If

        ' p is the next write offset in LC.Compilado and ss the index of the mnemonic token (0, or
        ' 1 when a label comes first).
        Dim p As Integer
        Dim Pile As S_InstByArg
        Dim ss As Integer 'SubNdx
        Dim SnglVl As Boolean
        Dim nErr As Integer = 0
        Dim C() As Byte
        Dim z As Modelo_Union

        ' Labels, jumps and the hidden-argument counter start empty each compile; the image buffer
        ' itself is not cleared.
        With LC
            .Lbl.Labels = New List(Of Modelo_labels)
            .Lbl.Jumps = New List(Of Modelo_Jumps)
            .CompiladoLineas = 0
            .CntHiden = 0

            RaiseEvent MsgCmpl(resources.GetString("vb_procesandoLineas"))

            ' Errors do not stop this loop: each failing line is reported, counted in nErr and
            ' skipped, so one compile lists every bad line.
            For i As Integer = 0 To UBound(.Fuente)
                If .Fuente(i).Lin = "" Then
                Else
                    Dim ParseO() As String = ParseLine(.Fuente(i).Lin)
                    If IsNothing(ParseO) Then Continue For
                    If ParseO(0).Length = 0 Then Continue For
                    SnglVl = False
                    Dim Inst As ClassInstruccion = Nothing
                    ' A first token that is not an instruction must be a label followed by an
                    ' instruction, e.g. "LOOP LD V1".
                    Desc.Inst.TryGetValue(ParseO(0).ToUpper, Inst)
                    If IsNothing(Inst) Then
                        '<--- Esto es un un label / llamada a etiqueta / Variable
                        'Si no hay más de una columna (cod) o el segundo codigo no es una instruccion definida
                        If ParseO.Length < 2 Then
                            'Registre la linea que dio error (referencia al fuente)
                            'Registre el Msg

                            UltimoError.NumLinea = i + 1
                            ' The prefix shows the line number from the source column (plus 1) and
                            ' the tab value, matching how other messages locate a line.
                            UltimoError.Msg = "Lin_" & LC.Fuente(i).nLin + 1 & "_" & LC.Fuente(i).nTab & ": "
                            UltimoError.Msg = UltimoError.Msg & String.Format(resources.GetString("vb_invalidInstruccion"), ParseO(0))
                            RaiseEvent MsgCmpl(UltimoError.Msg)
                            If CreaDbg Then DbgFile(Dbg, p, 0, LC.Fuente(i), "", UltimoError.Msg)
                            UltimoError.Msg = ""
                            nErr = nErr + 1
                            Continue For
                        End If
                        ' Label line: the label's address is the current p, i.e. the offset where
                        ' this line's opcode is about to be written.
                        Desc.Inst.TryGetValue(ParseO(1).ToUpper, Inst)
                        If IsNothing(Inst) Then

                            UltimoError.NumLinea = i + 1
                            UltimoError.Msg = "Lin_" & LC.Fuente(i).nLin + 1 & "_" & LC.Fuente(i).nTab & ": "
                            UltimoError.Msg = UltimoError.Msg & ": No se ha hallado `" & ParseO(1) & "´ como instrucción, etiqueta '" & ParseO(0) & "'"

                            RaiseEvent MsgCmpl(UltimoError.Msg)
                            If CreaDbg Then DbgFile(Dbg, p, 0, LC.Fuente(i), "", UltimoError.Msg)
                            UltimoError.Msg = ""
                            nErr = nErr + 1
                            Continue For
                        Else
                            SnglVl = True
                            ss = 1
                            Dim Etq As Modelo_labels
                            Etq.Nombre = ParseO(0).ToUpper
                            Etq.NumLinea = LC.Fuente(i).nLin
                            Etq.NumTab = LC.Fuente(i).nTab
                            Etq.Address = p
                            .Lbl.Labels.Add(Etq)
                            VectStdInstAnal.Add(ParseO(1).ToUpper)
                        End If

                    Else
                        SnglVl = True
                        ss = 0
                        VectStdInstAnal.Add(ParseO(0).ToUpper)

                    End If

                    ' Arguments start right after the mnemonic, at token index ss + 1.
                    If SnglVl Then
                        'Si es una instruccion unica: Trabaje en los argumentos
                        Pile = InstByArg(ParseO, Inst, ss + 1)
                    Else
                        Pile.SI = Nothing
                        UltimoError.Msg = "instrucción `" & ParseO(0) & "´ no hallada"
                    End If

                    If IsNothing(Pile.SI) Then
                        UltimoError.NumLinea = LC.Fuente(i).nLin + 1
                        UltimoError.Msg = "Lin_" & LC.Fuente(i).nLin + 1 & "_" & LC.Fuente(i).nTab & ": Err: " & UltimoError.Msg
                        RaiseEvent MsgCmpl(UltimoError.Msg)
                        If CreaDbg Then DbgFile(Dbg, p, 0, LC.Fuente(i), "", UltimoError.Msg)
                        UltimoError.Msg = ""
                        nErr = nErr + 1
                        Continue For
                    End If

                    ' Warnings from CastFrom are reported and cleared, but the line is still
                    ' compiled.
                    If UltimoError.IsWarning Then
                        UltimoError.IsWarning = False
                        UltimoError.NumLinea = i + 1
                        UltimoError.Msg = "/!\Lin_" & LC.Fuente(i).nLin + 1 & "_" & LC.Fuente(i).nTab & ": " & UltimoError.Msg
                        RaiseEvent MsgCmpl(UltimoError.Msg)
                        If CreaDbg Then DbgFile(Dbg, p, 0, LC.Fuente(i), "", UltimoError.Msg)
                        UltimoError.Msg = ""
                    End If

                    ' Once p passes MaxBytecompilado - 2 no more code is emitted; the message and
                    ' the error count are added once, and later lines are skipped silently. E.g.
                    ' with a maximum of 1000 an opcode may still start at 998.
                    If p > Desc.ParaCmpl.MaxBytecompilado - 2 Then
                        If MsgExcede.Length = 0 Then
                            MsgExcede = String.Format(resources.GetString("vb_programaExcede"), LC.CompiladoLineas.ToString)
                            UltimoError.Msg = "Lin_" & LC.Fuente(i).nLin + 1 & "_" & LC.Fuente(i).nTab & ": " & MsgExcede
                            UltimoError.NumLinea = LC.CompiladoLineas
                            RaiseEvent MsgCmpl(UltimoError.Msg)
                            If CreaDbg Then DbgFile(Dbg, p, 0, LC.Fuente(i), "", UltimoError.Msg)
                            UltimoError.Msg = ""
                            nErr = nErr + 1
                        End If
                        Continue For ' Si sigue la rutina de compilacion trabaje con el siguiente codigo. 
                    End If

                    ' Only the first two bytes of the opcode are stored, low byte first.
                    C = BitConverter.GetBytes(Pile.SI.OpC)
                    .Compilado(p + 1) = C(1)
                    .Compilado(p + 0) = C(0)
                    'Defina llamadas, retornos y saltos (solo), para rastreo de los labels posteriormente
                    Dir = p

                    ' The opcode takes 2 bytes; p now points at the first operand.
                    p = p + 2
                    .CompiladoLineas = .CompiladoLineas + 1


                    ' Only a flag value equal to exactly F_CALL, F_RET, F_JMP or F_END is
                    ' recorded; Direcc is the offset after the opcode.
                    Select Case Pile.SI.Flags
                        Case ClassSubInstruccion.E_FLAGS.F_CALL
                            Dim AcuSltC As New Modelo_Acumulacion_Saltos
                            AcuSltC.Tipo = Tipo_de_Salto.C
                            AcuSltC.Direcc = p
                            ListaSaltos.Add(AcuSltC)
                        Case ClassSubInstruccion.E_FLAGS.F_RET
                            Dim AcuSltC As New Modelo_Acumulacion_Saltos
                            AcuSltC.Tipo = Tipo_de_Salto.R
                            AcuSltC.Direcc = p
                            ListaSaltos.Add(AcuSltC)
                        Case ClassSubInstruccion.E_FLAGS.F_JMP
                            Dim AcuSltC As New Modelo_Acumulacion_Saltos
                            AcuSltC.Tipo = Tipo_de_Salto.J
                            AcuSltC.Direcc = p
                            ListaSaltos.Add(AcuSltC)
                        Case ClassSubInstruccion.E_FLAGS.F_END
                            Dim AcuSltC As New Modelo_Acumulacion_Saltos
                            AcuSltC.Tipo = Tipo_de_Salto.E
                            AcuSltC.Direcc = p
                            ListaSaltos.Add(AcuSltC)
                    End Select

                    'Si sin argumentos al final
                    If Pile.SI.Argumentos.Count = 0 Then
                        ' An instruction without operands is complete after its 2-byte opcode.
                        If CreaDbg Then DbgFile(Dbg, Dir, 2, LC.Fuente(i), Pile.SI.Nombre, "")
                        Continue For
                    End If

                    'Controle que los valores estén en rango
                    Pile = CHKMAX(Pile)
                    ' A range or address failure leaves the opcode already written and p advanced,
                    ' but nErr makes Compilar return False before saving.
                    If Not Pile.Rto Then
                        'Aqui tambien se sigue
                        UltimoError.NumLinea = i + 1 - Desc.ParaCmpl.LineaInicioCodigo
                        UltimoError.Msg = "Lin_" & LC.Fuente(i).nLin + 1 & "_" & LC.Fuente(i).nTab & ": Err: " & Pile.Msg
                        RaiseEvent MsgCmpl(UltimoError.Msg)
                        If CreaDbg Then DbgFile(Dbg, Dir, 2, LC.Fuente(i), "", UltimoError.Msg)
                        nErr = nErr + 1
                        UltimoError.Msg = ""
                        Continue For
                    End If

                    ' q counts this instruction's bytes for the listing, starting with the 2
                    ' opcode bytes.
                    Dim q As Integer = 2
                    For ctI As Integer = 0 To Pile.EQs.Count - 1
                        ' A label operand records the offset where its bytes are about to be
                        ' written; the placeholder value 0 written there is later increased by the
                        ' label's address.
                        If Pile.EQs(ctI).IsLbl Then
                            Dim Lp As Modelo_Jumps
                            Lp.Nombre = Pile.EQs(ctI).Nombre.ToUpper
                            Lp.NumLinea = LC.Fuente(i).nLin
                            Lp.NumTab = LC.Fuente(i).nTab
                            Lp.Address = p
                            .Lbl.Jumps.Add(Lp)
                        Else
                            'Cte no Lbl
                        End If

                        ' A SNG constant is stored as float bits, text as its 6 ASCII bytes, and
                        ' everything else as the low 32 bits of Valor.
                        If Pile.EQs.Item(ctI).IsCte And Pile.EQs.Item(ctI).Talla = ClassEQU.ClassEQU.E_Talla.SNG Then
                            z.Sng0 = Pile.EQs.Item(ctI).Valor
                        ElseIf Pile.EQs.Item(ctI).IsCte And Pile.EQs.Item(ctI).Talla = ClassEQU.ClassEQU.E_Talla.TEXTO Then
                            'LOGICA DE GRABACION DEL String
                            Dim tmp() As Byte = System.Text.Encoding.ASCII.GetBytes(Pile.EQs.Item(ctI).Variable)
                            ' Text constants were padded to 6 characters in InstByArg, so these
                            ' six bytes exist.
                            z.Byte0 = tmp(0)
                            z.Byte1 = tmp(1)
                            z.Byte2 = tmp(2)
                            z.Byte3 = tmp(3)
                            z.Byte4 = tmp(4)
                            z.Byte5 = tmp(5)

                        Else

                            z.Word0 = Pile.EQs.Item(ctI).Valor
                        End If
                        q = q + Pile.EQs.Item(ctI).NumBytes


                        ' Writes the NumBytes low-order bytes of the value, low byte first; e.g.
                        ' &H1234 in 2 bytes gives 34 12. A size other than 1, 2, 4 or 6 writes
                        ' nothing.
                        Select Case Pile.EQs.Item(ctI).NumBytes
                            Case 1
                                .Compilado(p) = z.Byte0 : p = p + 1
                            Case 2
                                .Compilado(p) = z.Byte0 : p = p + 1
                                .Compilado(p) = z.Byte1 : p = p + 1
                            Case 4
                                .Compilado(p) = z.Byte0 : p = p + 1
                                .Compilado(p) = z.Byte1 : p = p + 1
                                .Compilado(p) = z.Byte2 : p = p + 1
                                .Compilado(p) = z.Byte3 : p = p + 1
                            Case 6
                                .Compilado(p) = z.Byte0 : p = p + 1
                                .Compilado(p) = z.Byte1 : p = p + 1
                                .Compilado(p) = z.Byte2 : p = p + 1
                                .Compilado(p) = z.Byte3 : p = p + 1
                                .Compilado(p) = z.Byte4 : p = p + 1
                                .Compilado(p) = z.Byte5 : p = p + 1
                        End Select
                    Next

                    If CreaDbg Then DbgFile(Dbg, Dir, q, LC.Fuente(i), Pile.SI.Nombre, "")

                End If

            Next
            ' Program size in bytes; the menu and IO blocks are placed right after this offset.
            LC.CompiladoBytes = p
        End With

        If CreaDbg Then
            Dbg.WriteLine("---------------------------------------------------------------------------------------------------------------")
        End If
        ' Any first-pass error ends here: the total is reported, the listing closed, and no object
        ' file is written.
        If nErr > 0 Then
            RaiseEvent MsgCmpl(resources.GetString("vb_totalErrores") & nErr.ToString)
            If CreaDbg Then
                Dbg.WriteLine(resources.GetString("vb_totalErrores") & nErr.ToString)
                Dbg.Close()
            End If
            Return False
        Else
            RaiseEvent MsgCmpl(resources.GetString("vb_procesandoSaltos"))

            RaiseEvent MsgCmpl(" " & LC.Lbl.TotJumps.ToString & resources.GetString("vb_saltosLlamadas"))
            RaiseEvent MsgCmpl(" " & LC.Lbl.TotLabel.ToString & resources.GetString("vb_etiquetas"))

            'Deteccion de etiquetas repetidas:
            For i As Integer = 0 To LC.Lbl.TotLabel - 2
                ' Compares every pair of labels by upper-case name and reports each later copy; a
                ' name defined three times gives three messages (pairs 1-2, 1-3, 2-3).
                For j As Integer = i + 1 To LC.Lbl.TotLabel - 1
                    If LC.Lbl.Labels.Item(i).Nombre = LC.Lbl.Labels.Item(j).Nombre Then
                        If LC.Lbl.Labels.Item(j).Nombre <> "" Then
                            UltimoError.Msg = "(X)Lin_" & LC.Lbl.Labels.Item(j).NumLinea + 1 & "_" & LC.Lbl.Labels.Item(j).NumTab & ": " & "Etiqueta repetida '" & LC.Lbl.Labels.Item(j).Nombre & "'"
                            UltimoError.NumLinea = LC.Lbl.Labels.Item(j).NumLinea
                            RaiseEvent MsgCmpl(UltimoError.Msg)
                            nErr = nErr + 1
                            If CreaDbg Then Dbg.WriteLine(UltimoError.Msg)
                        End If
                    End If
                Next j
            Next i


            Dim Found As Boolean
            ' Each jump takes the first label with the same name in definition order.
            For j As Integer = 0 To LC.Lbl.TotJumps - 1
                For i As Integer = 0 To LC.Lbl.TotLabel - 1
                    '1 Compose saltos:
                    '----1a detecte labels dentro del vector
                    'Busque el label y si existe coloquele la direcc desplazada, reemplazando los bytes en Compilados

                    If LC.Lbl.Jumps.Item(j).Nombre = LC.Lbl.Labels.Item(i).Nombre Then
                        ' The 16-bit operand is read low byte first, the label address and
                        ' OffsetJumps are added, and the sum is written back; e.g. operand 0,
                        ' label at &H40 and OffsetJumps &H10 give &H50, stored as 50 00.
                        Dim L, H As Byte
                        L = LC.Compilado(LC.Lbl.Jumps.Item(j).Address)
                        H = LC.Compilado((LC.Lbl.Jumps.Item(j).Address) + 1)
                        Dim W As UInt16 = L + (H * 256)
                        W = W + LC.Lbl.Labels.Item(i).Address
                        W = W + Desc.ParaCmpl.OffsetJumps
                        H = W \ 256
                        L = W And &HFF
                        Found = True
                        LC.Compilado(LC.Lbl.Jumps.Item(j).Address) = L
                        LC.Compilado(LC.Lbl.Jumps.Item(j).Address + 1) = H

                        '--Coherencia dentro del mismo bloque de TAbs
                        If LC.Lbl.Jumps.Item(j).NumTab > LC.Lbl.Labels.Item(i).NumTab Then
                            ' A jump at a deeper tab level than its label, or at the same level on
                            ' a later or equal line, only raises a warning.
                            Dim msg As String = "/!\Lin_" & LC.Lbl.Jumps.Item(j).NumLinea + 1 & "_" & LC.Lbl.Jumps.Item(j).NumTab & ": (" & LC.Lbl.Jumps.Item(j).Nombre & ") " & resources.GetString("vb_saltoAtras")
                            RaiseEvent MsgCmpl(msg)
                            If CreaDbg Then Dbg.WriteLine("/!\" & LC.Lbl.Jumps.Item(j).Nombre & ": " & resources.GetString("vb_saltoAtras"))
                            'No genere error. Si salto atras reprodusco el error original de la app
                        Else

                            '--Coherencia dentro del mismo bloque de TAbs
                            If LC.Lbl.Jumps.Item(j).NumTab = LC.Lbl.Labels.Item(i).NumTab Then
                                If LC.Lbl.Jumps.Item(j).NumLinea >= LC.Lbl.Labels.Item(i).NumLinea Then
                                    Dim msg As String = "/!\Lin_" & LC.Lbl.Jumps.Item(j).NumLinea + 1 & "_" & LC.Lbl.Jumps.Item(j).NumTab & ": (" & LC.Lbl.Jumps.Item(j).Nombre & ") " & resources.GetString("vb_saltoAtras")
                                    RaiseEvent MsgCmpl(msg)
                                    If CreaDbg Then Dbg.WriteLine("/!\" & LC.Lbl.Jumps.Item(j).Nombre & ": " & resources.GetString("vb_saltoAtras"))
                                    'No genere error. Si salto atras reprodusco el error original de la app
                                Else
                                    'OK: Salto adelante en linea adelante Tab mayor (se sigue buscando)
                                End If
                            End If
                        End If
                        Exit For

                    End If
                Next
                '2 Detecte direccionamientos indefinidos. Si luego de buscar un JP no aparece la etiq, salga con error
                If Not Found Then
                    ' The first jump with no matching label stops the compile with an error; later
                    ' jumps are not checked.
                    UltimoError.NumLinea = LC.Lbl.Jumps.Item(j).NumLinea + 1
                    UltimoError.Msg = resources.GetString("vb_noHallado") & LC.Lbl.Jumps.Item(j).Nombre
                    RaiseEvent MsgCmpl("Lin_" & (LC.Lbl.Jumps.Item(j).NumLinea + 1) & "_" & LC.Lbl.Jumps.Item(j).NumTab & resources.GetString("vb_saltoNoHallado") & LC.Lbl.Jumps.Item(j).Nombre & resources.GetString("vb_linea") & UltimoError.NumLinea.ToString)
                    nErr = nErr + 1
                    If CreaDbg Then
                        Dbg.WriteLine(UltimoError.Msg)
                        Dbg.Close()
                    End If
                    Return False
                Else
                    Found = False
                End If

            Next

            ' The listing is closed here, so menu, IO and save messages go only to MsgCmpl.
            If CreaDbg Then Dbg.Close()

            Dim DtCall As New Modelo_Acumulacion_Saltos, DtRet As New Modelo_Acumulacion_Saltos
            Dim CntCall As Integer
            ' Scans call balance, looking at the entry before j: E resets CntCall, and C adds one
            ' and then searches forward for the next E, which resets it. Messages go only to
            ' UltimoError, without MsgCmpl, nErr or stopping the compile; j is an index into
            ' ListaSaltos, not a source line.
            For j As Integer = 1 To ListaSaltos.Count - 2
                DtCall = ListaSaltos.Item(j - 1)
                Select Case DtCall.Tipo
                    Case Tipo_de_Salto.E
                        CntCall = 0
                    Case Tipo_de_Salto.R

                    Case Tipo_de_Salto.J

                    Case Tipo_de_Salto.C
                        CntCall = CntCall + 1
                        'Busque un END a partir de la llamada:
                        For i As Integer = j To ListaSaltos.Count - 1
                            DtRet = ListaSaltos.Item(i)
                            Select Case DtRet.Tipo
                                Case Tipo_de_Salto.C

                                Case Tipo_de_Salto.E
                                    CntCall = 0
                                    Exit For
                                Case Tipo_de_Salto.J

                                Case Tipo_de_Salto.R

                            End Select
                        Next
                        If CntCall < 0 Then
                            UltimoError.Msg = String.Format(resources.GetString("vb_retornoExtra"), j.ToString)
                            UltimoError.NumLinea = j
                        ElseIf CntCall > 0 Then
                            UltimoError.Msg = String.Format(resources.GetString("vb_llamadaExtra"), j.ToString)
                        Else

                        End If
                End Select

            Next
        End If


        'Menu: Pasos Compilados del Menu
        Dim TotBytMenuCmpl As Integer = 0
        ' The menu compiler needs the current area sizes and EQUs to resolve its variables; its
        ' bytes are copied right after the program.
        If Not NoMenu Then
            RaiseEvent MsgCmpl(resources.GetString("vb_menu"))
            With ClsMenu
                'Actualice longitudes desde los parametros de compilacion
                .LargoAI = Desc.ParaCmpl.AreaAI
                .LargoAQ = Desc.ParaCmpl.AreaAQ
                .LargoCT = Desc.ParaCmpl.AreaCT
                .LargoI = Desc.ParaCmpl.AreaI
                .LargoM = Desc.ParaCmpl.AreaM
                .LargoQ = Desc.ParaCmpl.AreaQ
                .LargoSM = Desc.ParaCmpl.AreaSM
                .LargoTP = Desc.ParaCmpl.AreaTP
                .LargoV = Desc.ParaCmpl.AreaV
                .MenuExt = Desc.ParaCmpl.MenuExt
                .EQUs = EQU
                If .Compila Then
                    Dim Menu() As Byte = .CompiledMenuBytes
                    Array.Copy(Menu, 0, LC.Compilado, LC.CompiladoBytes, Menu.Length)
                    TotBytMenuCmpl = Menu.Length
                    ' The menu length is rounded up to an even count for placing the next block
                    ' and for the saved size, e.g. 13 bytes count as 14.
                    If (TotBytMenuCmpl And 1) = 1 Then TotBytMenuCmpl = TotBytMenuCmpl + 1
                    RaiseEvent MsgCmpl(resources.GetString("vb_menuDots") & Menu.Length.ToString & " bytes")
                Else
                    RaiseEvent MsgCmpl(String.Format(resources.GetString("vb_sinMenuError"), .UltimoError))
                End If
            End With


        End If

        'Experto
        Dim ExpSz As Integer = 0
        ' IO bytes from LC.Exps go after the padded menu block; a menu failure only reports a
        ' message and leaves TotBytMenuCmpl at 0.
        If Desc.ParaCmpl.UseModbusExp Then
            ExpSz = LC.Exps.Length
            RaiseEvent MsgCmpl(resources.GetString("vb_Exp"))
            If ExpSz > 0 Then
                ' Array.Copy needs the program, menu and IO blocks to fit the 32768-byte buffer.
                Array.Copy(LC.Exps, 0, LC.Compilado, LC.CompiladoBytes + TotBytMenuCmpl, LC.Exps.Length)
                RaiseEvent MsgCmpl(resources.GetString("vb_ExpDots") & ExpSz.ToString & " bytes")
            End If
        End If

        LC.Esta_Compilado = True
        ' The object file sits next to the source with the same name and extension ".obj".
        LC.ArchivoCompilado = IO.Path.GetDirectoryName(LC.ArchivoFuente) & "\" & IO.Path.GetFileNameWithoutExtension(LC.ArchivoFuente) & ".obj"
        Dim Mod_str As String
        ' Only the first four characters of the model name choose the save format.
        If Desc.ParaCmpl.ModeloPLC.Length >= 4 Then
            Mod_str = Desc.ParaCmpl.ModeloPLC.Substring(0, 4)
        Else
            Mod_str = Desc.ParaCmpl.ModeloPLC
        End If

        'Salvado de archivo

        CP121 = New clsCP121
        ' "GSM" has three characters, so that branch runs only when the model name is exactly
        ' "GSM"; any other model saves nothing, yet the method still returns True.
        Select Case Mod_str
            Case "CP12"
                ' The "CP12" branch passes the port settings read from the source header; IO bytes
                ' are flagged only when UseModbusExp is set and LC.Exps is not empty.
                CP121.ModPLC = Desc.ModeloPLC_Cargado 'Esto solo es válido para los PLC's. regular.

                CP121.RomReq = Desc.ParaCmpl.BIOS
                CP121.BaudiosCOM2 = BaudiosCOM2
                CP121.DemoraRtaCom(0) = LC.DemCom(0)
                CP121.DemoraRtaCom(1) = LC.DemCom(1)


                CP121.ParidadCOM2 = LC.ParCOM2
                CP121.StopBitsCOM2 = LC.StpCOM2
                CP121.OffsetJumps = Desc.ParaCmpl.OffsetJumps
                CP121.PassProg = LC.PassProg
                CP121.SaveAsBin121(LC.CompiladoBytes, TotBytMenuCmpl, ExpSz, Desc.ParaCmpl.UseModbusExp And LC.Exps.Length > 0, LC.CompiladoLineas, LC.Compilado, LC.IdPLC, LC.ArchivoCompilado)
            ' The "GSM" branch uses fixed port settings (9600 baud, parity "n", 1 stop bit, delays
            ' 10 and 10, OffsetJumps 16) and never flags IO bytes.
            Case "GSM"
                CP121.ModPLC = Descriptor.Modelo_Modelos_PLC.GSM 'Esto solo es válido para los PLC's. regular.
                CP121.RomReq = Desc.ParaCmpl.BIOS
                CP121.BaudiosCOM2 = 9600
                CP121.DemoraRtaCom(0) = 10
                CP121.DemoraRtaCom(1) = 10

                CP121.ParidadCOM2 = "n"
                CP121.StopBitsCOM2 = 1
                CP121.OffsetJumps = 16
                CP121.PassProg = LC.PassProg
                CP121.SaveAsBin121(LC.CompiladoBytes, TotBytMenuCmpl, ExpSz, False, LC.CompiladoLineas, LC.Compilado, LC.IdPLC, LC.ArchivoCompilado)

        End Select
        ' CP121 is set to Nothing after saving, so its event handlers are active only during the
        ' save call.
        CP121 = Nothing

        UltimoError.Msg = String.Format(resources.GetString("vb_lineasCompiladas"), LC.CompiladoLineas.ToString, LC.CompiladoBytes.ToString)
        RaiseEvent MsgCmpl(resources.GetString("vb_totalCompilado") & LC.CompiladoBytes.ToString & " bytes")

        ' Exceeding MaxBytecompilado is only reported here; the file is already saved and True is
        ' returned.
        If LC.CompiladoBytes > Desc.ParaCmpl.MaxBytecompilado Then RaiseEvent MsgCmpl(String.Format(resources.GetString("vb_excedeMaximo"), Desc.ParaCmpl.MaxBytecompilado))

        Return True

    End Function

#End Region

#Region "Acceso publico"

#Region "Intellic . PreCompila o FastPreCompila"

    ''' <summary>
    ''' Returns the names of every variant of the instruction whose key equals the trimmed,
    ''' upper-cased text, one per line, or "" when there is no exact match.
    ''' </summary>
    Public Function BuscarInstruccion(ByVal Bu As String) As String
        If IsNothing(Bu) Then Return ""
        If Bu = "" Then Return ""
        Bu = Bu.Trim
        Bu = Bu.ToUpper

        ' The loop stops at the first equal key, so the result is the same as a direct dictionary
        ' lookup.
        For Each I As String In Desc.Inst.Keys
            If Bu <> I Then Continue For
            Dim St As String = ""
            For Each SI As ClassSubInstruccion In Desc.Inst(I).SubInstr.Values
                St = St & SI.Nombre & vbCrLf
            Next
            Return St
        Next
        Return ""
    End Function

    'Devuelve SOLO  la instruccion descripta, no devuelve instancias el argumento.
    Public Function Intellic(ByVal Ln As String) As String
        ' R(0) marks the first token as an instruction and R(1) the second; a hit on the second
        ' means the first token is a label, so "label" is prefixed to the description.
        Dim R(1) As Boolean
        Dim Ar() As String = ParseLine(Ln)
        Dim IT As ClassInstruccion = Nothing
        Dim IT2 As ClassInstruccion = Nothing
        If IsNothing(Ar) Then Return ""
        Desc.Inst.TryGetValue(Ar(0).ToUpper, IT)
        If Not IsNothing(IT) Then R(0) = True
        If Ar.Length > 1 Then
            Desc.Inst.TryGetValue(Ar(1).ToUpper, IT2)
            If Not IsNothing(IT2) Then R(1) = True
        End If
        'Maneje instrucciones sin codigo:=({0,1},1)

        If R(0) And R(1) Then Return resources.GetString("vb_instruccionArgumento")
        ' "ç" in a description stands for a line break in the stored text.
        If R(0) Then
            Return IT.Descripcion.Replace("ç", vbCrLf)
        End If
        If R(1) Then
            Dim st As String = IT2.Descripcion.Replace("ç", vbCrLf)
            st = "label    " & st
            Return st
        End If
        Return ""
    End Function

#Region "I.      /!\ PreCompila"
    'Usese BuscaEnEQU(String) para saber si algo es una variable del sistema
    ''' <summary>
    ''' Reemplaza una nueva linea, esta el codigo de instruccion identificado, no lo demás.
    ''' Llenado de varios campos de informacion acerca de la linea original encontrado.
    ''' NO GENERA HASH DE INSTRUCCIONES
    ''' Permite buscar etiquetas, labels, numeros EQU's y detectar los componentes (elementos) que lo componen y si la estructura de argumentos es incorrecta. 
    ''' </summary>
    ''' <param name="Linea"></param>
    ''' <param name="Num">Numero de linea del fuente</param>
    ''' <returns>Entre otras cosas se compone el codigo componentes y errores que contuviere cada linea.. etc </returns>
    Public Function Precompila(ByVal Linea As String, ByVal Num As Integer, Optional ByVal Fast As Boolean = False) As PreCompilaRta
        ' The whole line is first marked ErrLin; later spans for keywords, labels and comments are
        ' appended to the same list.
        Dim R As PreCompilaRta
        Dim l As String = Linea.TrimEnd
        UltimoError.NumLinea = Num
        R.IsOK = False
        R.LstOfSntx = New List(Of S_ArgumentosDelPrecompilado)
        Dim Arg As S_ArgumentosDelPrecompilado
        Arg.Comienzo = 0
        Arg.GrpColor = E_GrupoColores.ErrLin
        Arg.Largo = Linea.Length
        R.LstOfSntx.Add(Arg)

        ' A comment line is accepted as is, with one Coment span over the whole line.
        If l.TrimStart.StartsWith(";") Or l.TrimStart.StartsWith("'") Or l.TrimStart.StartsWith("(*") Then
            R.NewLineText = Linea
            R.IsOK = True
            Arg.GrpColor = E_GrupoColores.Coment
            R.LstOfSntx.Add(Arg)
            R.LineLength = Linea.Length
            Return R
        End If

        ' A blank line is valid and gets one Texto span.
        If l = "" Then
            R.NewLineText = Linea
            R.LineLength = 0
            R.IsOK = True
            Arg.GrpColor = E_GrupoColores.Texto
            R.LstOfSntx.Add(Arg)
            Return R
        End If
        'Analice Linea...
        'Obtenga la parte que no contiene COMENTARIOS

        Dim Com As String = ""

        ' Detecte que ninguna parte de la linea contenga caracteres de comentario
        ' Si hay más de uno obtenga el que inicia más adelante en la linea.
        Dim sCom As Integer
        Dim iCmnt As Integer
        Dim vxC As ArrayList = New ArrayList
        Dim Lcom As ArrayList = New ArrayList
        Dim T, Li As Integer

        ' Finds the earliest of the three comment markers; e.g. in "LD V1 ; a ' b" the ";" at
        ' index 6 wins. Without any marker, CommentStartAt is the code length.
        Li = l.IndexOf(";")
        T = l.IndexOf("'")
        sCom = l.IndexOf("(*")
        If Li >= 0 Then
            Lcom.Add(Li)
            vxC.Add(";")
        End If
        If T >= 0 Then
            Lcom.Add(T)
            vxC.Add("'")
        End If
        If sCom >= 0 Then
            Lcom.Add(sCom)
            vxC.Add("(*")
        End If

        If Lcom.Count = 0 Then
            iCmnt = -1
            R.CommentStr = ""
            R.CommentStartAt = l.Length
        Else
            iCmnt = Lcom.Item(0)
            R.CommentStr = vxC.Item(0)
            R.CommentStartAt = iCmnt
        End If

        For i As Integer = 1 To Lcom.Count - 1
            If Lcom.Item(i) < iCmnt Then
                iCmnt = Lcom.Item(i)
                R.CommentStr = vxC.Item(i)
                R.CommentStartAt = iCmnt
            End If
        Next
        ' Com keeps the marker and the comment text; l keeps only the code part, so the indexes
        ' still match Linea.
        Dim iComent As Integer = R.CommentStartAt
        Com = l.Substring(iComent, l.Length - iComent).Trim
        l = l.Substring(0, iComent).TrimEnd

        ' Counts the tabs between the last letter or digit of the code and the comment start;
        ' LineaMasComentario uses that count to keep the comment column.
        Dim iEspERR As Integer
        If Com <> "" Then
            For i As Integer = iComent To 0 Step -1
                'Esta línea selecciona exactamente el inicio del último elemento de la instruccion.
                'Si NO se quiere el ultimo hay que quitar ESTA LINEA
                If Linea(i) = vbTab Then iEspERR = iEspERR + 1
                ' Stops at the last letter or digit of the code, so only the whitespace in front
                ' of the comment is scanned.
                If Char.IsLetterOrDigit(Linea(i)) Then Exit For
            Next
        End If

        ' A line whose code part is empty after removing the comment returns with only the ErrLin
        ' span.
        Dim ln() As String = ParseLine(l)
        If IsNothing(ln) Then
            'linea con solo comentarios
            Return R
        End If

        Dim vIf(1) As Boolean 'vF, vIf,vFor
        Dim Rt As String = Nothing
        Dim nF As Integer

        ' "°" is removed from the first two tokens before they are looked up as instructions.
        Dim iTmp As Integer = ln(0).IndexOf("°")
        If iTmp <> -1 Then
            ln(0) = ln(0).Replace("°", "")
        End If

        ' Decides whether the first token (instruction line) or the second (label line) is the
        ' instruction; nF records which one.
        If Desc.Inst.ContainsKey(ln(0).ToUpper) Then
            vIf(0) = True
            nF = 0
            ln(0) = ln(0).ToUpper
            Rt = ln(0)
        End If

        If ln.GetUpperBound(0) > 0 Then
            iTmp = ln(1).IndexOf("°")
            If iTmp <> -1 Then
                ln(1) = ln(1).Replace("°", "")
            End If
            If Desc.Inst.ContainsKey(ln(1).ToUpper) Then
                vIf(1) = True
                nF = 1
                ln(1) = ln(1).ToUpper
                Rt = ln(1)
            End If
        End If
        ' Two instruction names on one line are rejected.
        If vIf(0) And vIf(1) Then
            UltimoError.Msg = resources.GetString("vb_instruccionReservadas")        'ERR: Dos instruciones reservadas en la misma linea
            Return R
        End If
        Dim Rto As S_InstByArg

        'Decida si hay error:
        If vIf(0) = True Then
            ' Fast mode only adds the keyword span; NewLineText is never set here, so the end of
            ' the method returns the original line unchanged.
            If Fast Then
                For i As Integer = 0 To ln.Length - 1
                    If i = 0 Then
                        l = l.Substring(0, l.ToUpper.IndexOf(ln(0)))
                        Arg.Largo = Rt.Length
                        Arg.Comienzo = l.Length
                        Arg.GrpColor = E_GrupoColores.KeyWord
                        R.LstOfSntx.Add(Arg)
                        l = l & Rt & " "
                    Else
                        l = l & ln(i)
                        If i < ln.Length - 1 Then l = l & ", "
                    End If
                    l = l & vbTab & Com
                Next
                R.IsOK = True
            Else
                ' Full mode runs the same argument analysis as Compilar; a line it cannot resolve
                ' returns with IsOK False.
                Rto = InstByArg(ln, Desc.Inst.Item(ln(0)), 1)
                If IsNothing(Rto.SI) Then Return R
                R.InstIndex = nF
                ' l becomes the indentation in front of the keyword, so the keyword span starts at
                ' that column and the line is rebuilt from there.
                l = l.Substring(0, l.ToUpper.IndexOf(ln(0)))
                Arg.Largo = Rt.Length
                Arg.Comienzo = l.Length
                Arg.GrpColor = E_GrupoColores.KeyWord
                R.LstOfSntx.Add(Arg)
                l = l & Rt & " "
                ' Without arguments the line is just the keyword plus the aligned comment.
                If Rto.SI.Argumentos.Count = 0 Then
                    R.NewLineText = LineaMasComentario(l, Com, iComent, iEspERR)
                    R.IsOK = True
                    R.NewLineText = R.NewLineText.TrimEnd
                Else
                    ' Rebuilds the line with exactly as many arguments as the variant declares,
                    ' joined by ", ", then aligns the comment.
                    If Rto.SI.Argumentos.Count > 1 Then
                        Dim es As ClassEQU.ClassEQU.Modelo_EQU
                        For i As Integer = 1 To Rto.SI.Argumentos.Count
                            es = BuscaEnEQU(ln(i))
                            If Not IsNothing(es) Then
                            End If
                            l = l & ln(i) & ", "
                        Next
                        l = l.Substring(0, l.Length - 2)
                        l = LineaMasComentario(l, Com, iComent, iEspERR)
                        l = l.TrimEnd
                    Else
                        Dim es As ClassEQU.ClassEQU.Modelo_EQU
                        es = BuscaEnEQU(ln(1))
                        If Not IsNothing(es) Then
                            l = l & ln(1)
                        Else
                            l = l & ln(1)
                        End If
                        l = LineaMasComentario(l, Com, iComent, iEspERR)
                    End If
                    R.NewLineText = l
                    R.IsOK = True
                End If
            End If
        End If

        'Si hay un control de macro delimitador '

        If vIf(1) Then
            ' Label line: arguments start at token 2, after the label and the mnemonic.
            Rto = InstByArg(ln, Desc.Inst.Item(ln(1)), 2)
            If IsNothing(Rto.SI) Then
                UltimoError.Msg = resources.GetString("vb_faltanArgumentos")
                Return R
            End If
            R.InstIndex = nF
            ' The search for the mnemonic starts after the label's length, so a label whose text
            ' contains the mnemonic is not mistaken for it.
            l = l.Substring(0, l.ToUpper.IndexOf(ln(1), ln(0).Length))
            Arg.Largo = Rt.Length
            Arg.Comienzo = l.Length
            Arg.GrpColor = E_GrupoColores.KeyWord
            R.LstOfSntx.Add(Arg)
            ' The label span covers the text in front of the keyword, without trailing spaces.
            Arg.Largo = l.TrimEnd.Length
            Arg.Comienzo = 0
            Arg.GrpColor = E_GrupoColores.Label
            R.LstOfSntx.Add(Arg)
            l = l & Rt & " "
            If Rto.SI.Argumentos.Count = 0 Then
                R.NewLineText = LineaMasComentario(l, Com, iComent, iEspERR)
                R.IsOK = True
            Else
                If Rto.SI.Argumentos.Count > 1 Then
                    Dim es As ClassEQU.ClassEQU.Modelo_EQU
                    For i As Integer = 2 To Rto.SI.Argumentos.Count + 2 - 1
                        es = BuscaEnEQU(ln(i))
                        If Not IsNothing(es) Then
                        End If
                        l = l & ln(i) & ", "
                    Next

                    l = l.Substring(0, l.Length - 2)
                    l = LineaMasComentario(l, Com, iComent, iEspERR)
                Else
                    Dim es As ClassEQU.ClassEQU.Modelo_EQU
                    es = BuscaEnEQU(ln(2))
                    If Not IsNothing(es) Then
                        l = l & ln(2)
                    Else
                        l = l & ln(2)
                    End If
                    l = LineaMasComentario(l, Com, iComent, iEspERR)
                End If
                R.NewLineText = l
                R.IsOK = True
            End If
        End If

        ' A failed line keeps its original text and length, and UltimoError.Msg tells the editor
        ' why.
        If Not R.IsOK Then
            UltimoError.Msg = resources.GetString("vb_instruccionInvalida")
            If IsNothing(R.NewLineText) Then
                R.LineLength = Linea.Length
                R.NewLineText = Linea
            End If
            Return R
        Else
            ' LineLength is measured on the text actually returned, rebuilt or original.
            If IsNothing(R.NewLineText) Then
                R.LineLength = Linea.Length
                R.NewLineText = Linea
            Else
                R.LineLength = R.NewLineText.Length
            End If
            ' The comment span is placed at the first occurrence of its marker in the returned
            ' text.
            If R.CommentStr <> "" Then
                Arg.Comienzo = R.NewLineText.IndexOf(R.CommentStr)
                Arg.GrpColor = E_GrupoColores.Coment
                Arg.Largo = Com.Length
                R.LstOfSntx.Add(Arg)
            End If
            Return R
        End If

    End Function

#End Region
    '#Nota:2 Determina sintaxis correcta de estructuras de control
#End Region


    ''' <summary>
    ''' Parses a direct address or number such as V10, M5.3, AI2, SM4, TP1, CT0, #100 or 250 into an
    ''' operand record. Text after "¨" gives an optional type (int, bool, lng, sng) and a
    ''' description. Unknown text sets UltimoError.NumLinea to -1 and returns the defaults.
    ''' </summary>
    Private Function AnalArg(ByVal Arg As String) As ClassEQU.ClassEQU.Modelo_EQU
        UltimoError.Msg = ""
        UltimoError.NumLinea = 0
        Dim R As New ClassEQU.ClassEQU.Modelo_EQU

        '----Separo componentes extra sin afectar el string chequeado
        Dim es() As String = Split(Arg, "¨") '¨ separador de linea
        ' Only the part before the first "¨" is validated and parsed as the address.
        Arg = es(0)

        '--------------------------------------------
        'Valide el Arg propiamente dicho:
        '---------------------------------------------
        Dim Bsvl As Boolean = True
        ' Validation: a known first character followed by numeric text, or a two-letter prefix
        ' (ai, aq, sm, tp, ct) followed by numeric text. Because MyIsNumeric accepts one ".",
        ' "M5.3" passes.
        If Arg.Length < 2 Then
            Bsvl = False
        Else
            ' A single a, s, t or c followed by digits passes this check but matches no area
            ' branch below, so it ends in the error branch.
            Select Case Arg.Substring(0, 1).ToLower
                Case "a", "i", "m", "q", "s", "v", "t", "c", "#"
                    If Not MyIsNumeric(Arg.Substring(1)) Then
                        Select Case Arg.Substring(0, 2).ToLower
                            Case "ai", "aq", "sm", "tp", "ct"
                                If Arg.Length = 2 Then Bsvl = False
                                If Not MyIsNumeric(Arg.Substring(2)) Then Bsvl = False
                            Case Else
                                Bsvl = False
                        End Select
                    End If
                Case Else
                    Bsvl = False
            End Select
        End If


        ' Defaults before the area branches: Val of the text, NoDef area, 2 bytes, INT unless a
        ' type was given after "¨".
        With R
            .Valor = Val(es(0))
            .Area = ClassEQU.ClassEQU.Area_de_EQU.NoDef

            .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.Indefinido
            .Variable = es(0).Trim
            .IsCte = False
            .IsLbl = False
            .NumBytes = 2
            ' Type names are compared in lower case only; an unknown type leaves Talla at its
            ' default.
            If es.Length > 1 Then

                Select Case es(1)
                    Case "int"
                        .Talla = ClassEQU.ClassEQU.E_Talla.INT
                    Case "bool"
                        .Talla = ClassEQU.ClassEQU.E_Talla.BOOL
                    Case "lng"
                        .Talla = ClassEQU.ClassEQU.E_Talla.LNG
                    Case "sng"
                        .Talla = ClassEQU.ClassEQU.E_Talla.SNG
                End Select
            Else
                .Talla = ClassEQU.ClassEQU.E_Talla.INT
            End If

            If es.Length > 2 Then
                .Desc = es(2).Replace("&", " ")
            End If


            If Arg.ToLower.StartsWith("ai") And Bsvl Then
                .Area = ClassEQU.ClassEQU.Area_de_EQU.AI
                es = Split(Arg.Substring(2, Arg.Length - 2), ".")
                .Valor = CUInt(es(0))
                If es.Length > 1 Then
                    .IsBool = True
                    .nBit = es(1)
                    .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.D_Entrada
                    .Talla = ClassEQU.ClassEQU.E_Talla.BOOL
                Else
                    .IsBool = False
                    .nBit = 0
                    .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.R_Entrada
                End If
                .Direc = Fix(Val(Arg.Substring(2, Arg.Length - 2)))
            ElseIf Arg.ToLower.StartsWith("aq") And Bsvl Then
                .Area = ClassEQU.ClassEQU.Area_de_EQU.AQ
                es = Split(Arg.Substring(2, Arg.Length - 2), ".")
                .Valor = CUInt(es(0))
                If es.Length > 1 Then
                    .IsBool = True
                    .nBit = es(1)
                    .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.D_Salida
                    .Talla = ClassEQU.ClassEQU.E_Talla.BOOL
                Else
                    .IsBool = False
                    .nBit = 0
                    .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.R_Salida
                End If
                .Direc = Fix(Val(Arg.Substring(2, Arg.Length - 2)))
            ElseIf Arg.ToLower.StartsWith("i") And Bsvl Then
                .Area = ClassEQU.ClassEQU.Area_de_EQU.I
                .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.D_Entrada
                es = Split(Arg.Substring(1, Arg.Length - 1), ".")
                .Valor = CUInt(es(0))
                .Direc = es(0)
                If es.Length > 1 Then
                    If es(1) = "" Then .nBit = 0 Else .nBit = es(1)
                    .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.D_Salida
                    .IsBool = True
                    .Talla = ClassEQU.ClassEQU.E_Talla.BOOL
                Else
                    .nBit = 0
                    .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.R_Salida
                    .IsBool = False
                End If
            ElseIf Arg.ToLower.StartsWith("m") And Bsvl Then
                .Area = ClassEQU.ClassEQU.Area_de_EQU.M
                es = Split(Arg.Substring(1, Arg.Length - 1), ".")
                .Valor = CUInt(es(0))
                .Direc = es(0)
                If es.Length > 1 Then
                    .nBit = es(1)
                    .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.D_Salida
                    .IsBool = True
                    .Talla = ClassEQU.ClassEQU.E_Talla.BOOL
                Else
                    .nBit = 0
                    .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.R_Salida
                    .IsBool = False
                End If
            ElseIf Arg.ToLower.StartsWith("q") And Bsvl Then
                .Area = ClassEQU.ClassEQU.Area_de_EQU.Q
                es = Split(Arg.Substring(1, Arg.Length - 1), ".")
                .Valor = CUInt(es(0))
                .Direc = es(0)
                If es.Length > 1 Then
                    Try : .nBit = es(1) : Catch ex As Exception : End Try
                    .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.D_Salida
                    .IsBool = True
                    .Talla = ClassEQU.ClassEQU.E_Talla.BOOL
                Else
                    .nBit = 0
                    .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.R_Salida
                    .IsBool = False
                End If
            ElseIf Arg.ToLower.StartsWith("sm") And Bsvl Then
                .Area = ClassEQU.ClassEQU.Area_de_EQU.SM
                es = Split(Arg.Substring(2, Arg.Length - 2), ".")
                .Valor = CUInt(es(0))
                If es.Length > 1 Then
                    .IsBool = True
                    .nBit = es(1)
                    .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.D_Salida
                    .Talla = ClassEQU.ClassEQU.E_Talla.BOOL
                Else
                    .IsBool = False
                    .nBit = 0
                    .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.R_Entrada
                End If
                .Direc = Fix(Val(Arg.Substring(2, Arg.Length - 2)))
            ElseIf Arg.ToLower.StartsWith("v") And Bsvl Then
                .Area = ClassEQU.ClassEQU.Area_de_EQU.V
                es = Split(Arg.Substring(1, Arg.Length - 1), ".")
                .Valor = CUInt(es(0))
                If es.Length > 1 Then
                    .IsBool = True
                    .nBit = es(1)
                    .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.D_Salida
                    .Talla = ClassEQU.ClassEQU.E_Talla.BOOL
                Else
                    .IsBool = False
                    .nBit = 0
                    .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.R_Salida
                End If
                .Direc = Fix(Val(Arg.Substring(1, Arg.Length - 1)))
            ElseIf Arg.ToLower.StartsWith("tp") And Bsvl Then
                .Area = ClassEQU.ClassEQU.Area_de_EQU.TP
                .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.R_Entrada
                .IsBool = False
                .nBit = 0
                .Direc = Fix(Val(Arg.Substring(2, Arg.Length - 2)))
                .Valor = .Direc
            ElseIf Arg.ToLower.StartsWith("ct") And Bsvl Then
                .Area = ClassEQU.ClassEQU.Area_de_EQU.CT
                .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.R_Entrada
                .nBit = 0
                .Direc = Fix(Val(Arg.Substring(2, Arg.Length - 2)))
                .Valor = .Direc
            ElseIf Arg.ToLower.StartsWith("#") And Bsvl Then
                .Area = ClassEQU.ClassEQU.Area_de_EQU.Cte
                .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.INMEDIATO
                .IsBool = False
                .nBit = 0
                .Direc = 0
                .IsCte = True
                .Valor = Fix(Val(Arg.Substring(1, Arg.Length - 1)))
                .Talla = TallaPorValor(.Valor)

                Select Case .Talla
                    Case ClassEQU.ClassEQU.E_Talla.BYTE : .NumBytes = 1
                    Case ClassEQU.ClassEQU.E_Talla.INT, ClassEQU.ClassEQU.E_Talla.BOOL
                    Case Else
                        .NumBytes = 4
                End Select

            Else
                ' A plain number becomes a constant whose value is also stored as Direc.
                .Area = ClassEQU.ClassEQU.Area_de_EQU.Cte
                .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.Indefinido

                If MyIsNumeric(Arg) Then
                    .Valor = Val(Arg)
                    .ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.INMEDIATO
                    .nBit = 0
                    .IsBool = False
                    .Direc = Val(Arg)
                    .Talla = TallaPorValor(.Valor)

                    Select Case .Talla
                        Case ClassEQU.ClassEQU.E_Talla.BYTE : .NumBytes = 1
                        Case ClassEQU.ClassEQU.E_Talla.INT, ClassEQU.ClassEQU.E_Talla.BOOL
                        Case Else : .NumBytes = 4
                    End Select
                Else
                    ' The error text names the rejected operand; callers check
                    ' UltimoError.NumLinea = -1 or UltimoError.Msg to detect it.
                    UltimoError.Msg = resources.GetString("vb_definicionVarNoValida") & Arg & "'"
                    UltimoError.NumLinea = -1
                End If
            End If
        End With
        Return R
    End Function

    ''' <summary>
    ''' Only digits, one sign ('+' or '-') and one '.' or one ',' are allowed. An empty string counts
    ''' as numeric.
    ''' </summary>
    Function MyIsNumeric(ByVal Num As String) As Boolean
        ' Counts signs, dots and commas and rejects any other character; the position of a sign is
        ' not checked. E.g. "1,5" and "5-" pass, while "1.2.3", "+-1" and "1.2,3" fail.
        Dim nP, ps, nM, ms As Integer
        ps = 0
        nP = 0
        ms = 0
        nM = 0
        Dim Bsvl As Boolean = True
        For Each c As Char In Num
            Select Case c
                Case "+"c
                    ms = ms + 1
                Case "-"c
                    nM = nM + 1
                Case "0"c To "9"c
                Case "."c
                    nP = nP + 1
                Case ","c
                    ps = ps + 1
                Case Else
                    Bsvl = False
            End Select
        Next

        If ms > 1 Then Bsvl = False
        If nM > 1 Then Bsvl = False
        If nP > 1 Then Bsvl = False
        If ps > 1 Then Bsvl = False
        If ms > 0 And nM > 0 Then Bsvl = False
        If nP > 0 And ps > 0 Then Bsvl = False

        Return Bsvl
    End Function

    ''' <summary>
    ''' Picks a size from a value: within -32768..32767 gives INT, beyond that but within 32 bits
    ''' gives LNG, and beyond 32 bits (within Single range) gives SNG. E.g. 300 gives INT, 40000 LNG
    ''' and 5e9 SNG.
    ''' </summary>
    Private Function TallaPorValor(ByVal V As Double) As ClassEQU.ClassEQU.E_Talla
        If (V < Single.MinValue) Or (V > Single.MaxValue) Then
            Return ClassEQU.ClassEQU.E_Talla.INT
        End If
        ' Values past the 32-bit range are sized as SNG.
        If (V < -2147483648) Or (V > 2147483647) Then
            Return ClassEQU.ClassEQU.E_Talla.SNG
        End If

        If (V < -32768) Or (V > 32767) Then
            Return ClassEQU.ClassEQU.E_Talla.LNG
        End If

        If (V < 0) Or (V > 255) Then
            Return ClassEQU.ClassEQU.E_Talla.INT
        End If
        Return ClassEQU.ClassEQU.E_Talla.INT
    End Function

    ''' <summary>
    ''' Adds one EQU from a declaration line: token 0 is the name and token 2 the address, parsed by
    ''' AnalArg; the second token is not examined. A comment line counts as success and declares
    ''' nothing; fewer than three tokens fail.
    ''' </summary>
    Private Function GetEQU(ByVal L As String) As Boolean
        Dim Ar() As String = ParseLine(L)
        If IsNothing(Ar) Then Return True ' A comment-only line declares nothing.
        If Ar.Length < 3 Then
            Return False
        End If

        ' The name is set after AnalArg because AnalArg builds a fresh record.
        Dim EQ As ClassEQU.ClassEQU.Modelo_EQU = AnalArg(Ar(2))
        EQ.Nombre = Ar(0)
        ' On failure NumLinea is reset to 0 so the -1 flag from AnalArg does not carry into later
        ' calls, while Msg keeps the reason.
        If UltimoError.Msg <> "" Then
            UltimoError.NumLinea = 0
            Return False
        Else

            'Esta simplemente agregada
            'en el ingreso debe verificarse el conjunto de campos validos para esa lista.
            EQU.AddEQU(Ar(0), EQ)

            Return True
        End If
    End Function

#Region "Anal Array String to Compilate => LoadToMem"

    ''' <summary>
    ''' Carga el Array a compilar en la memoria de compilación(LC)
    ''' </summary>
    ''' <param name="Arch"></param>
    Public Function LoadFuente(ByVal Arch As String) As Boolean
        ' A missing file returns False before any state changes.
        If Not IO.File.Exists(Arch) Then Return False
        LC.ArchivoFuente = Arch
        ' Header keys are read through clsIni from the same file, independently of the
        ' line-by-line read below.
        Dim Datos As New clsIni
        Datos.IniFile = Arch
        Dim ArF As IO.StreamReader = New IO.StreamReader(Arch, System.Text.Encoding.Default)
        Dim S As String
        Dim cLinDes As Integer
        Dim Pos As Integer
        Dim iSec As Integer = 0
        Dim VecProg As New List(Of Byte)

        ' Default CPU is "CP121"; assigning TipoPLC writes the model into Desc.ParaCmpl.
        TipoPLC = Datos.GetIni("DESCRIPTION", "CPU", "CP121")
        LC.IdPLC = Datos.GetIni("DESCRIPTION", "ID", "1")
        ' Only the low 8 bits of each delay are kept, so they fit one byte each.
        LC.DemCom(0) = CByte(Datos.GetIni("DESCRIPTION", "DEMCOM1", 0) And 255)
        LC.DemCom(1) = CByte(Datos.GetIni("DESCRIPTION", "DEMCOM2", 0) And 255)
        LC.BaudCom2 = Datos.GetIni("DESCRIPTION", "BUDCOM2", 9600)
        LC.StpCOM2 = Datos.GetIni("DESCRIPTION", "STPCOM2", "1")
        LC.ParCOM2 = Datos.GetIni("DESCRIPTION", "PARCOM2", "n")
        LC.PassProg = Datos.GetIni("DESCRIPTION", "PassProg", 0)

        '-------------------------------------------------------------
        Do While Not ArF.EndOfStream
            S = ArF.ReadLine
            cLinDes = cLinDes + (S.Length + 2)
            ' Headers are matched as whole lines, case-insensitively and without trimming, so a
            ' header with trailing spaces is read as an ordinary line of the current section.
            Select Case S.ToUpper
                Case "[DESCRIPTION]"
                    iSec = E_SecPrg.DESCRIPTION
                    Pos = 0
                ' Starting the EQU section clears the user EQUs and rebuilds the fixed ones from
                ' the loaded descriptor.
                Case "[SECTION EQU]"
                    Pos = 0
                    iSec = E_SecPrg.SECTION_EQU
                    EQU.EQUClear()
                    FixedEQUAdd()
                Case "[SECTION IO]"
                    Pos = 0
                    iSec = E_SecPrg.SECTION_IO
                Case "[SECTION MENU]"
                    Pos = 0
                    iSec = E_SecPrg.SECTION_MENU
                Case "[SECTION MENUITEMS]"
                    Pos = 0
                    iSec = E_SecPrg.SECTION_MENUITEMS
                    ClsMenu.ClearItems()

                Case "[SECTION PROGRAM]"
                    ' The program section takes the rest of the file at once, so any header after
                    ' it is read as a program line. Lines are split on LF after CRLF pairs are
                    ' turned into LF.
                    S = ArF.ReadToEnd
                    S = S.Replace(vbCrLf, vbLf)
                    Dim Ar() As String = Split(S, vbLf)
                    ReDim LC.Fuente(0 To Ar.Length - 1)
                    For Pos = 0 To Ar.Length - 1
                        If Ar(Pos) <> "" Then
                            Debug.Print(Ar(Pos))
                            LC.Fuente(Pos).nLin = Ar(Pos).Substring(0, 5)
                            LC.Fuente(Pos).nTab = Ar(Pos).Substring(5, 3)
                            LC.Fuente(Pos).Lin = Ar(Pos).Substring(9)
                        End If
                    Next
                Case Else
                    Select Case iSec
                        Case E_SecPrg.DESCRIPTION
                        Case E_SecPrg.SECTION_EQU
                            ' A bad declaration is reported and loading goes on; LoadFuente still
                            ' returns True.
                            If Not GetEQU(S) Then
                                UltimoError.NumLinea = Pos
                                RaiseEvent MsgCmpl("(X) Error declaración variable: '" & S & "'")
                                UltimoError.Msg = "Error en programa"
                                Beep()
                            End If
                        Case E_SecPrg.SECTION_IO
                            ' Each pair of hex digits becomes one byte, e.g. "0A1F" gives &H0A and
                            ' &H1F; each line needs an even length, since Substring throws on a
                            ' single last digit.
                            For Pos = 0 To S.Length - 1 Step 2
                                VecProg.Add(CByte("&H" & S.Substring(Pos, 2)))
                            Next
                        Case E_SecPrg.SECTION_MENU
                            ' The menu line needs three tab-separated fields: supervisor password,
                            ' admin password and the EQU name of the menu variable.
                            Dim A() As String = Split(S, vbTab)
                            ClsMenu.PassSuper = A(0)
                            ClsMenu.PassAdmin = A(1)
                            ClsMenu.PntVar = BuscaEnEQU(A(2))
                        Case E_SecPrg.SECTION_MENUITEMS
                            ' Five extra tabs make sure the five fields below exist even when the
                            ' line has fewer, so missing ones read as "".
                            S = S & vbTab & vbTab & vbTab & vbTab & vbTab
                            Dim A() As String = Split(S, vbTab)
                            Dim Mi As ClassStrMenu.MnStr.S_MenuItem
                            Mi.Msg = A(0)
                            Mi.Level = A(1)
                            Mi.Var = A(2)
                            Mi.MaxVal = A(3)
                            ' A non-numeric Punto becomes 128 for the text "Var" and -1 for
                            ' anything else.
                            If Not IsNumeric(A(4)) Then
                                If A(4) = "Var" Then
                                    A(4) = 128
                                Else
                                    A(4) = -1
                                End If
                            End If
                            Mi.Punto = A(4)
                            ClsMenu.AddItem(Mi)
                    End Select
            End Select
        Loop
        ArF.Close()
        Datos = Nothing
        ' With no IO lines this is an empty array, so Compilar appends no IO bytes.
        LC.Exps = VecProg.ToArray()
        Return True
    End Function
#End Region

#End Region

#Region "EQU"

    ''' <summary>
    ''' Rebuilds the fixed EQU list from Desc.ParaCmpl.FEqu, whose entries are separated by "|";
    ''' each entry is "name Ç address ¨ type ¨ description". All fixed EQUs are placed in the SM
    ''' area.
    ''' </summary>
    Friend Sub FixedEQUAdd()
        EQU.EQUFxClear()

        Dim EQUFx() As String = Split(Desc.ParaCmpl.FEqu, "|")
        Dim EQUTok() As String

        Dim sNom As String
        Dim sTmp As String

        Dim tEQU As ClassEQU.ClassEQU.Modelo_EQU

        ' Entries are read as EQUFx(i - 1) for i from 1, so the text after the last "|" is not
        ' read; "A|B|" yields A and B.
        For i As Integer = 1 To EQUFx.Length - 1
            tEQU = Nothing
            EQUTok = Split(EQUFx(i - 1), "Ç")

            sNom = EQUTok(0)
            tEQU.Nombre = sNom
            ' The address part may carry a type (dig, lng, sng; anything else gives INT) and a
            ' description whose "&" become spaces.
            EQUTok = Split(EQUTok(1), "¨")
            Debug.Print(EQUTok.Length)
            tEQU.NumBytes = 2
            If EQUTok.Length > 1 Then
                Select Case EQUTok(1).ToLower
                    Case "dig"
                        tEQU.Talla = ClassEQU.ClassEQU.E_Talla.BOOL
                    Case "lng"
                        tEQU.Talla = ClassEQU.ClassEQU.E_Talla.LNG
                    Case "sng"
                        tEQU.Talla = ClassEQU.ClassEQU.E_Talla.SNG
                    Case Else
                        tEQU.Talla = ClassEQU.ClassEQU.E_Talla.INT
                End Select
            End If
            If EQUTok.Length > 2 Then
                EQUTok(2) = EQUTok(2).Replace("&", " ")
                tEQU.Desc = EQUTok(2)
            End If
            tEQU.Area = ClassEQU.ClassEQU.Area_de_EQU.SM
            ' The address has a two-character prefix; "SM12.3" gives address 12, bit 3 and a BOOL
            ' operand, "SM12" a word at 12.
            If EQUTok(0).IndexOf(".") > -1 Then
                tEQU.IsBool = True
                tEQU.nBit = Val(EQUTok(0).Substring(EQUTok(0).IndexOf(".") + 1)) + 0
                sTmp = EQUTok(0).Substring(2)
                sTmp = sTmp.Substring(0, sTmp.IndexOf("."))
                tEQU.Valor = Val(sTmp)
                tEQU.Direc = tEQU.Valor
                tEQU.ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.D_Entrada
            Else
                tEQU.IsBool = False
                tEQU.nBit = 0
                tEQU.Valor = Val(EQUTok(0).Substring(2))
                tEQU.Direc = tEQU.Valor
                tEQU.ModbusArea = ClassEQU.ClassEQU.Tipo_de_EQU.R_Entrada
            End If
            ' Variable holds the address as text, which keeps it non-Nothing so lookups treat the
            ' entry as found.
            tEQU.Variable = tEQU.Valor
            EQU.AddEQUFx(sNom, tEQU)
        Next

    End Sub
    Public Sub EquClear()
        EQU.EQUClear()
    End Sub
    ''' <summary>
    ''' Adds one declaration line to the user EQUs; returns False with UltimoError.Msg set when the
    ''' address is invalid.
    ''' </summary>
    Public Function EquAdd(ByVal L As String) As Boolean
        Return GetEQU(L)
    End Function

    ''' <summary>
    ''' Name lookup used by compilation, precompilation and menu loading; a miss is detected by
    ''' callers through a Nothing Variable.
    ''' </summary>
    Public Function BuscaEnEQU(ByVal V As String) As ClassEQU.ClassEQU.Modelo_EQU
        Return EQU.BuscaEQU(V)
    End Function
    ''' <summary>
    ''' Maps a flat address back to its area and local address by subtracting area sizes in order V,
    ''' M, I, Q, AI, AQ, SM, TP, CT. E.g. AreaV 100 and AreaM 50: address 120 gives M20. Past all
    ''' areas gives NoDef with the address unchanged.
    ''' </summary>
    Public Function EQU_por_Dir(ByVal Direc As Integer) As ClassEQU.ClassEQU.Modelo_EQU

        Dim pArea As ClassEQU.ClassEQU.Area_de_EQU

        ''Buscarlo...
        Dim d As Integer = Direc - Desc.ParaCmpl.AreaV
        ' A negative remainder means the address falls in the area just subtracted, so that size
        ' is added back to get the local address.
        If d < 0 Then
            pArea = ClassEQU.ClassEQU.Area_de_EQU.V
            d = Direc
        Else
            d = d - Desc.ParaCmpl.AreaM
            If d < 0 Then
                pArea = ClassEQU.ClassEQU.Area_de_EQU.M
                d = d + Desc.ParaCmpl.AreaM
            Else
                d = d - Desc.ParaCmpl.AreaI
                If d < 0 Then
                    pArea = ClassEQU.ClassEQU.Area_de_EQU.I
                    d = d + Desc.ParaCmpl.AreaI
                Else
                    d = d - Desc.ParaCmpl.AreaQ
                    If d < 0 Then
                        pArea = ClassEQU.ClassEQU.Area_de_EQU.Q
                        d = d + Desc.ParaCmpl.AreaQ
                    Else
                        d = d - Desc.ParaCmpl.AreaAI
                        If d < 0 Then
                            pArea = ClassEQU.ClassEQU.Area_de_EQU.AI
                            d = d + Desc.ParaCmpl.AreaAI
                        Else
                            d = d - Desc.ParaCmpl.AreaAQ
                            If d < 0 Then
                                pArea = ClassEQU.ClassEQU.Area_de_EQU.AQ
                                d = d + Desc.ParaCmpl.AreaAQ
                            Else
                                d = d - Desc.ParaCmpl.AreaSM
                                If d < 0 Then
                                    pArea = ClassEQU.ClassEQU.Area_de_EQU.SM
                                    d = d + Desc.ParaCmpl.AreaSM
                                Else
                                    d = d - Desc.ParaCmpl.AreaTP
                                    If d < 0 Then
                                        pArea = ClassEQU.ClassEQU.Area_de_EQU.TP
                                        d = d + Desc.ParaCmpl.AreaTP
                                    Else
                                        d = d - Desc.ParaCmpl.AreaCT
                                        If d < 0 Then
                                            pArea = ClassEQU.ClassEQU.Area_de_EQU.CT
                                            d = d + Desc.ParaCmpl.AreaCT
                                        Else
                                            pArea = ClassEQU.ClassEQU.Area_de_EQU.NoDef
                                            d = Direc
                                        End If
                                    End If

                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Dim Rto As ClassEQU.ClassEQU.Modelo_EQU = EQU.BuscaEQU(d, pArea)
        ' No EQU at that address: a default INT operand is built and named by area prefix plus
        ' number, e.g. "m20"; a NoDef address gets no name.
        If IsNothing(Rto.Variable) Then
            Rto = Nothing
            Rto.Direc = d
            Rto.IsBool = False
            Rto.IsCte = False
            Rto.IsLbl = False
            Rto.nBit = 0
            Rto.NumBytes = 2
            Rto.Talla = ClassEQU.ClassEQU.E_Talla.INT
            Rto.Valor = Rto.Direc
            Rto.Area = pArea
            Select Case Rto.Area
                Case ClassEQU.ClassEQU.Area_de_EQU.V : Rto.Variable = "v" & d.ToString
                Case ClassEQU.ClassEQU.Area_de_EQU.M : Rto.Variable = "m" & d.ToString
                Case ClassEQU.ClassEQU.Area_de_EQU.I : Rto.Variable = "i" & d.ToString
                Case ClassEQU.ClassEQU.Area_de_EQU.Q : Rto.Variable = "q" & d.ToString
                Case ClassEQU.ClassEQU.Area_de_EQU.AI : Rto.Variable = "ai" & d.ToString
                Case ClassEQU.ClassEQU.Area_de_EQU.AQ : Rto.Variable = "aq" & d.ToString
                Case ClassEQU.ClassEQU.Area_de_EQU.SM : Rto.Variable = "sm" & d.ToString
                Case ClassEQU.ClassEQU.Area_de_EQU.TP : Rto.Variable = "tp" & d.ToString
                Case ClassEQU.ClassEQU.Area_de_EQU.CT : Rto.Variable = "ct" & d.ToString
                Case ClassEQU.ClassEQU.Area_de_EQU.Cte
            End Select
            Return Rto
        Else
            Return Rto
        End If
    End Function
    ''' <summary>
    ''' With no EQUs loaded this returns an empty array, since Dim Ar(-1) has no elements.
    ''' </summary>
    Public Function ListadoNombresEQU() As String()
        Dim Ar(EQU.Count - 1) As String
        For i As Integer = 0 To EQU.Count - 1
            Ar(i) = EQU.NombreEQU(i)
        Next
        Return Ar
    End Function
    Public Function ListadoNombresEQUsFijos() As String()
        Dim Ar(EQU.CountF - 1) As String
        For i As Integer = 0 To EQU.CountF - 1
            Ar(i) = EQU.NombreEQUF(i)
        Next
        Return Ar
    End Function
    ''' <summary>
    ''' Copy of the current area sizes; call it again after loading another descriptor.
    ''' </summary>
    Public Function TamañoAreas() As s_AreasSize
        Dim R As New s_AreasSize
        With Desc.ParaCmpl
            R.AreaAI = .AreaAI
            R.AreaAQ = .AreaAQ
            R.AreaCT = .AreaCT
            R.AreaI = .AreaI
            R.AreaM = .AreaM
            R.AreaQ = .AreaQ
            R.AreaSM = .AreaSM
            R.AreaTP = .AreaTP
            R.AreaV = .AreaV
        End With
        Return R
    End Function

#End Region

#End Region

#Region "Miscelaneas"
    ''' <summary>
    ''' Enum.GetName returns Nothing for a number that is not a defined model.
    ''' </summary>
    Public Function Nombre_del_modelo(ByVal Modelo As Integer) As String
        Return [Enum].GetName(GetType(Descriptor.Modelo_Modelos_PLC), Modelo)
    End Function
#End Region

#Region "Manejo de menu"

    ''' <summary>
    ''' Reads only the ROM key of the header; "0" when it is missing.
    ''' </summary>
    Public Function DetectaVersBIOS(ByVal Fte As String) As String
        Dim INI As New clsIni
        INI.IniFile = Fte
        Return INI.GetIni("DESCRIPTION", "ROM", "0")
    End Function

    ''' <summary>
    ''' Compares the CPU key with the model enum names exactly and case-sensitively; no match
    ''' returns -1.
    ''' </summary>
    Public Function DetectaModeloPLC(ByVal Fte As String) As Descriptor.Modelo_Modelos_PLC
        'Catch TIPOPLC
        Dim INI As New clsIni
        INI.IniFile = Fte

        Dim Modelo As String
        Modelo = INI.GetIni("DESCRIPTION", "CPU", "NoEs")

        Dim cnt As Integer = 0
        ' GetValues and GetNames list members in the same order, so cnt pairs each name with its
        ' value.
        Dim Valores() As Descriptor.Modelo_Modelos_PLC = [Enum].GetValues(GetType(Descriptor.Modelo_Modelos_PLC))
        For Each mS As String In [Enum].GetNames(GetType(Descriptor.Modelo_Modelos_PLC))
            If Modelo = mS Then
                Return Valores(cnt)
            End If
            cnt = cnt + 1
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Maps each model name to its number; enum names are distinct, so Add never meets a duplicate
    ''' key.
    ''' </summary>
    Public Function DiccionarioModelosReconocibles() As Dictionary(Of String, Integer)
        Dim R As New Dictionary(Of String, Integer)
        Dim Models() As String = [Enum].GetNames(GetType(Descriptor.Modelo_Modelos_PLC))
        Dim Values() As Descriptor.Modelo_Modelos_PLC = [Enum].GetValues(GetType(Descriptor.Modelo_Modelos_PLC))

        For i As Integer = 0 To Models.Length - 1
            R.Add(Models(i), Values(i))
        Next
        Return R
    End Function
    ''' <summary>
    ''' Same names as the dictionary keys, in enum order.
    ''' </summary>
    Public Function ListaModelosReconocibles() As String()
        Return [Enum].GetNames(GetType(Descriptor.Modelo_Modelos_PLC))
    End Function
#End Region

#End Region

#Region "IdEventos"
    ''' <summary>
    ''' ClsMenu raises this with a flat address while building the menu and reads the answer from
    ''' EQU_a_pedido.
    ''' </summary>
    Private Sub ClsMenu_Dame_EQU_de(ByVal Direcc As Integer) Handles ClsMenu.Dame_EQU_de
        ' The lock on ClsMenu keeps two requests from overwriting EQU_a_pedido before it is read.
        SyncLock ClsMenu
            ClsMenu.EQU_a_pedido = EQU_por_Dir(Direcc)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Answers clsCP121's request for a model name during saving.
    ''' </summary>
    Private Sub CP121_Nombre_del_modelo(ByVal Modelo As Integer) Handles CP121.Nombre_del_modelo
        CP121.NombreModelo = [Enum].GetName(GetType(Descriptor.Modelo_Modelos_PLC), Modelo)
    End Sub

    ''' <summary>
    ''' Packs the first two parts of the compiler version as major*100 + minor; e.g. parts 4 and 12
    ''' give 412.
    ''' </summary>
    Private Sub CP121_Version_del_compilador() Handles CP121.Version_del_compilador
        Dim Ar() As String = Split(Version_compilador, ".")
        CP121.VersionCompilador = CInt(Ar(0)) * 100 + CInt(Ar(1))
    End Sub

#End Region

End Class
