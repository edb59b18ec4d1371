Imports System.IO
Imports System.Runtime.CompilerServices
Imports CompilaCPx

' Compila (004): the compiler driven as the program drives it, on the shipped descriptors and samples
' (005_NodoGSMProg/src), each run in a temp folder of its own.
Public Class CompilaTests

    ''' <summary>
    ''' CallerFilePath supplies the compile-time path of this source file, so the two
    ''' GetDirectoryName calls climb from the file to its folder's parent, and the descriptors and
    ''' samples are found there whatever the working directory is.
    ''' </summary>
    Private Shared Function Src(nombre As String, <CallerFilePath> Optional f As String = "") As String
        Return Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(f)), "005_NodoGSMProg", "src", nombre)
    End Function

    ''' <summary>
    ''' Each call makes a fresh folder named with a 32-digit GUID, so the .obj and cmpl.dbg that
    ''' compiling writes beside a source never meet another test's files.
    ''' </summary>
    Private Shared Function Carpeta() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "cmpl_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>Compila with the model's descriptor and a copy of the source loaded; Msgs gets MsgCmpl.</summary>
    Private Shared Function Prepara(modelo As String, fuente As String, Msgs As List(Of String)) As Compila
        ' The handler is attached before anything loads, so messages raised while loading also
        ' reach Msgs; the tests that expect Msgs empty after Prepara depend on that.
        Dim C As New Compila
        AddHandler C.MsgCmpl, Sub(m) Msgs.Add(m)
        Assert.True(C.LoadDescriptor(Src(modelo & "_ROM_100.DSC")))
        Assert.True(C.LoadFuente(fuente))
        Return C
    End Function

    ''' <summary>
    ''' The sample is copied because the compiler writes its .obj and cmpl.dbg next to the source,
    ''' and the tests read them back from the copy's folder.
    ''' </summary>
    Private Shared Function Ejemplo(modelo As String) As String
        Dim f As String = Path.Combine(Carpeta(), "Ejemplo_" & modelo & ".prg")
        File.Copy(Src(Path.Combine("Ejemplos", "Ejemplo_" & modelo & ".prg")), f)
        Return f
    End Function

    ''' <summary>A CP121 source with only [DESCRIPTION] and these program lines (tab 0).</summary>
    Private Shared Function Fuente(ParamArray lineas() As String) As String
        ' Each program line gets an eight-digit prefix: the five-digit index, then 000, the tab.
        ' The third line becomes "00002000 BMOV v0, v10, 100", which the compiler reports as
        ' Lin_3_0.
        Dim f As String = Path.Combine(Carpeta(), "prueba.prg")
        Dim L As New List(Of String) From {"[DESCRIPTION]", "CPU=CP121", "ID=3", "[SECTION PROGRAM]"}
        For i As Integer = 0 To lineas.Length - 1
            L.Add(i.ToString("D5") & "000 " & lineas(i))
        Next
        File.WriteAllLines(f, L)
        Return f
    End Function

    ''' <summary>
    ''' The value is read low byte first: bytes E8 03 give 232 + 3·256 = 1000, the menu maximum
    ''' checked further down.
    ''' </summary>
    Private Shared Function U16(b() As Byte, i As Integer) As Integer
        Return b(i) + 256 * b(i + 1)
    End Function

    <Fact>
    Public Sub LoadDescriptor_CargaParametrosYEqusFijos()
        Dim C As New Compila
        ' A descriptor that doesn't load returns False, and the next line shows the same object
        ' still loads a good one.
        Assert.False(C.LoadDescriptor(Src("NO_ROM_100.DSC")))
        Assert.True(C.LoadDescriptor(Src("CP121_ROM_100.DSC")))
        Assert.Equal("CP121", C.TipoPLC)
        Assert.Equal(100, C.BIOS)
        Assert.Equal(4096, C.MaxCompilado)
        Assert.Equal(256, C.TamañoAreas.AreaV)
        Assert.Equal(16, C.TamañoAreaTP)
        Assert.Contains("MOV", C.Instkeys)
        ' The fixed entries come from FEqu: sm0.0 is bit 0 of SM byte 0, sm1 a register.
        Assert.Contains("PRIMER_CICLO", C.ListadoNombresEQUsFijos)
        Dim pc = C.BuscaEnEQU("PRIMER_CICLO")
        Assert.True(pc.IsBool)
        Assert.Equal(ClassEQU.ClassEQU.Area_de_EQU.SM, pc.Area)
        Dim seg = C.BuscaEnEQU("SEGUNDOS")
        Assert.False(seg.IsBool)
        Assert.Equal(1, seg.Direc)
        Assert.Equal("Segundos del reloj", seg.Desc)
    End Sub

    <Fact>
    Public Sub LoadFuente_LeeDescripcionEquMenuEIO_YDetectaModelo()
        Dim Msgs As New List(Of String)
        Dim prg As String = Ejemplo("CP121")
        Dim C As New Compila
        ' This runs on a Compila with no descriptor loaded, so model detection reads only the
        ' source's [DESCRIPTION].
        Assert.Equal(ClassInstDesc.Descriptor.Modelo_Modelos_PLC.CP121, C.DetectaModeloPLC(prg))
        Assert.Equal(ClassInstDesc.Descriptor.Modelo_Modelos_PLC.GSM, C.DetectaModeloPLC(Ejemplo("GSM")))
        Assert.Equal("1.00", C.DetectaVersBIOS(prg))
        Assert.Equal({"CP121", "GSM"}, C.ListaModelosReconocibles)
        ' An unknown CPU and a missing ROM key.
        Dim otro As String = Path.Combine(Carpeta(), "otro.prg")
        File.WriteAllLines(otro, {"[DESCRIPTION]", "CPU=cp121"})
        ' CPU=cp121 isn't recognized, so the CPU comparison is case-sensitive; a missing ROM key
        ' gives "0".
        Assert.Equal(-1, CInt(C.DetectaModeloPLC(otro)))
        Assert.Equal("0", C.DetectaVersBIOS(otro))
        Assert.Equal("CP121", C.Nombre_del_modelo(121))

        ' C is replaced by a prepared instance; the earlier one had no handler and no descriptor.
        C = Prepara("CP121", prg, Msgs)
        Assert.Equal(CByte(1), C.IdPLC)
        Assert.Equal(19200, C.BaudiosCOM2)
        Assert.Equal("e", C.ParidadCOM2)
        Assert.Equal("1", C.StopBitsCOM2)
        Assert.Equal({"PANTALLA", "NIVEL", "CONSIGNA", "TOTAL", "PARCIAL", "CAUDAL", "CAUDAL_MAX", "MARCHA", "PARADA", "BOMBA", "ALARMA", "T_ARRANQUE"}, C.ListaEQUs)
        ' [SECTION IO] comes back in 10-byte blocks.
        Assert.Equal(New Byte() {1, 2, 3, 4, 5, 6, 7, 8, 9, 10}, C(0))
        Assert.Equal(CByte(&H14), C(1)(9))
        Assert.Null(C(2))
        Assert.Empty(Msgs)
        ' A comment line among the declarations declares nothing.
        File.WriteAllLines(otro, {"[DESCRIPTION]", "CPU=CP121", "[SECTION EQU]", "; niveles", "N EQU v1"})
        ' Loading a second source on the same object replaces the EQU list rather than appending
        ' to it.
        Assert.True(C.LoadFuente(otro))
        Assert.Equal({"N"}, C.ListaEQUs)
        Assert.Empty(Msgs)
    End Sub

    <Fact>
    Public Sub CompilarAhora_CP121_EscribeObjYListado()
        Dim Msgs As New List(Of String)
        Dim prg As String = Ejemplo("CP121")
        Dim C As Compila = Prepara("CP121", prg, Msgs)
        Assert.Equal("", C.AnalisisUsoInstrucciones)
        ' True turns on the debug listing; the GSM test passes False and checks that no cmpl.dbg
        ' appears.
        Assert.True(C.CompilarAhora(True))
        Assert.True(C.EstaCompilado)
        Assert.Equal(143, C.BytesCompilados)
        ' UltimoError also carries the summary when compiling succeeds. The count is 28 lines
        ' against the 31 read.
        Assert.Equal("28 líneas compiladas, 143 bytes", C.UltimoError.Msg)
        ' The line starting "/!\" is a warning: it is reported in order among the progress
        ' messages, and the compile still succeeds.
        Assert.Equal({"Compilando...", "Recabando datos...", " 31 líneas", "Listado de depuración (cmpl.dbg) activado", "Procesando líneas...",
                      "/!\Lin_21_0: Casting automático: se copiarán valores de 16 bits entre 'NIVEL' (INT) y 'TOTAL' (LNG)",
                      "Procesando saltos...", " 2 saltos y llamadas", " 3 etiquetas", "Compilando menú...", "Menú: 78 bytes",
                      "Bloques IO (Modbus expandido)...", "Bloques IO: 20 bytes", "Total compilado: 143 bytes"}, Msgs)
        Assert.StartsWith("MOV" & vbTab & vbTab & vbTab & "9" & vbCrLf & "TON" & vbTab & vbTab & vbTab & "2", C.AnalisisUsoInstrucciones)

        ' Header, code, menu, IO blocks.
        Assert.EndsWith("\Ejemplo_CP121.obj", C.ArchivoCompilado)
        Dim b() As Byte = File.ReadAllBytes(Path.ChangeExtension(prg, ".obj"))
        ' The file is a 16-byte header, then code, menu and IO blocks: 16 + 143 + 78 + 20 = 257.
        Assert.Equal(16 + 143 + 78 + 20, b.Length)
        ' The first header word, low byte first, must equal clsCRC16.CRC16 called on the whole
        ' file with length b.Length and 2.
        Assert.Equal(New ModBusCom.clsCRC16().CRC16(b, CUShort(b.Length), 2), CUShort(U16(b, 0)))
        ' Byte 2 is IdPLC (the GSM test sets 7 and reads it back) and word 4 is BaudiosCOM2. Word
        ' 8 is the file length. Word 12 is 78 + 20 = 98, the menu plus the IO blocks; the GSM
        ' file, which has no IO blocks, gives its menu size of 58 there. Word 14 equals BIOS.
        Assert.Equal({1, 2, 19200, 10, 20, b.Length, 98, 100}, {b(2), b(3), U16(b, 4), b(6), b(7), U16(b, 8), U16(b, 12), U16(b, 14)})  ' compiler 1.0
        Dim d As Integer = U16(b, 10)
        ' Word 10 packs the date as years since 1980 in bits 9 and up, the month in bits 5–8 and
        ' the day in bits 0–4.
        Assert.Equal(Today, New Date(1980 + (d >> 9), (d >> 5) And 15, d And 31))
        Assert.Equal(New Byte() {1, 1, 0, &H14}, b.Skip(16).Take(4).ToArray)                ' LD MARCHA: i0.0 as bit address
        ' Menu: passwords 1234 and 4321, PANTALLA at v0, 4 items; the first "Nivel", level 1, 1 decimal, v10 INT, max 1000.
        Dim m() As Byte = b.Skip(16 + 143).Take(78).ToArray
        ' The menu starts with two password words, then PANTALLA's address word, then the item
        ' count in byte 6.
        Assert.Equal({1234, 4321, 0, 4}, {U16(m, 0), U16(m, 2), U16(m, 4), m(6)})
        ' An item is a length byte and the name ("Nivel", 5), then 9 bytes: level, decimals,
        ' address word, a byte that reads 2 in both items checked, the maximum word (1000) and two
        ' zero bytes.
        Assert.Equal(New Byte() {5, &H4E, &H69, &H76, &H65, &H6C, 1, 1, 10, 0, 2, &HE8, 3, 0, 0}, m.Skip(7).Take(15).ToArray)
        ' The last item names flat address 300 (m44, asked through Dame_EQU_de): no decimals (255).
        Assert.Equal(New Byte() {2, 255, &H2C, 1, 2, &HF, &H27, 0, 0}, m.Skip(m.Length - 9).Take(9).ToArray)
        Assert.Equal(Enumerable.Range(1, 20).Select(Function(x) CByte(x)), b.Skip(16 + 143 + 78))

        ' The listing: the CALL and JMP slots hold their label's address (OffsetJumps = header size),
        ' where the file holds that label's opcode.
        Dim dbg() As String = File.ReadAllLines(Path.Combine(Path.GetDirectoryName(prg), "cmpl.dbg"))
        Assert.Equal("PLC: CP121   ROM: 100", dbg(1))
        ' The address is the 4 hex digits after the 11-character "NNN_NNNNN: " prefix, so
        ' "000_00019: 0068" gives 0x68 = 104.
        Dim Dir = Function(txt As String) Convert.ToInt32(dbg.First(Function(l) l.Contains(txt)).Substring(11, 4), 16)
        ' The listing addresses already include the 16-byte header, so they are file offsets. The
        ' word two bytes past the CALL is SUB1's address, and reading the file at that address
        ' gives SUB1's MOV opcode, 0x0201.
        Assert.Equal(Dir("SUB1" & vbTab & "MOV"), U16(b, Dir("CALL__JUMPTO,") + 2))
        Assert.Equal(Dir("FIN" & vbTab & "END"), U16(b, Dir("JMP__JUMPTO,") + 2))
        Assert.Equal(&H201, U16(b, Dir("SUB1" & vbTab & "MOV")))
        Assert.Contains(dbg, Function(l) l.StartsWith("000_00019: 0068  0206 0000 3FC0 001E") And l.EndsWith("MOV__CF,SNG,"))
    End Sub

    <Fact>
    Public Sub CompilarAhora_GSM_UsaComFijoYSinBloquesIO()
        Dim Msgs As New List(Of String)
        Dim prg As String = Ejemplo("GSM")
        Dim C As Compila = Prepara("GSM", prg, Msgs)
        ' Set after loading, this overrides the source's ID; b(2) reads back 7.
        C.IdPLC = 7
        Assert.True(C.CompilarAhora(False))
        Assert.Equal("Total compilado: 145 bytes", Msgs.Last)
        Assert.Contains("Menú: 58 bytes", Msgs)
        Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(prg), "cmpl.dbg")))
        ' The GSM branch writes 9600 n 1 and delays of 10 whatever the source says, and no IO blocks.
        Dim b() As Byte = File.ReadAllBytes(Path.ChangeExtension(prg, ".obj"))
        ' Word 12 is 58, the menu size alone, because the GSM branch writes no IO blocks.
        Assert.Equal({7, 0, 9600, 10, 10, 16 + 145 + 58, 58}, {b(2), b(3), U16(b, 4), b(6), b(7), b.Length, U16(b, 12)})
        ' The menu's second item is the fixed NIVEL_SENAL (sm4: after V, M, I, Q, AI, AQ = 348).
        Dim m() As Byte = b.Skip(16 + 145).ToArray
        Assert.Equal({1111, 2222, 0, 3}, {U16(m, 0), U16(m, 2), U16(m, 4), m(6)})
        ' Offset 30 is 7 header bytes, the first 15-byte item, the second item's length byte and
        ' 5-character name, then level and decimals. 348 is the flat SM base, 256 + 64 + 8 + 8 + 8
        ' + 4, and sm4 gives 352.
        Assert.Equal(348 + 4, U16(m, 7 + 15 + 1 + 5 + 2))
    End Sub

    <Fact>
    Public Sub FuenteConErrores_ReportaLineasYNoEscribeObj()
        Dim Msgs As New List(Of String)
        Dim prg As String = Fuente("LD" & vbTab & "i0.0", "FOO", "BMOV v0, v10, 100", "MOV v300, v10", "LD v1", "END")
        Dim C As Compila = Prepara("CP121", prg, Msgs)
        Assert.False(C.CompilarAhora(True))
        Assert.Contains("Lin_2_0: instrucción 'FOO' no válida", Msgs)
        ' These error messages end in vbCrLf and Contains compares whole strings, so the line
        ' break is part of the expected text.
        Assert.Contains("Lin_3_0: Err: Argumento 3 fuera de rango (1 a 64)" & vbCrLf, Msgs)
        Assert.Contains("Lin_4_0: Err: El argumento 1 excede su área de memoria" & vbCrLf, Msgs)
        Assert.Contains(Msgs, Function(s) s.StartsWith("Lin_5_0: Err: No se halla la variante LD__INT, de la instrucción LD con los argumentos 'v1' (INT), "))
        Assert.Equal("Total de errores: 4", Msgs.Last)
        ' A failed compile writes no .obj but still writes the listing, whose last lines include
        ' the error total.
        Assert.False(File.Exists(Path.ChangeExtension(prg, ".obj")))
        Assert.Contains(File.ReadAllLines(Path.Combine(Path.GetDirectoryName(prg), "cmpl.dbg")), Function(l) l = "Total de errores: 4")

        ' A jump to a label that is not there: only once every line compiles.
        Msgs.Clear()
        prg = Fuente("LD i0.0", "JMP NADA", "END")
        C = Prepara("CP121", prg, Msgs)
        Assert.False(C.CompilarAhora(False))
        Assert.Contains("Lin_2_0: salto a etiqueta no hallada 'NADA', línea 2", Msgs)
        Assert.Equal(2, C.UltimoError.NumLinea)
        Assert.False(File.Exists(Path.ChangeExtension(prg, ".obj")))

        ' A repeated label is reported; jumps go to the first one.
        Msgs.Clear()
        prg = Fuente("A LD i0.0", "A LD i0.1", "JMP A", "END")
        C = Prepara("CP121", prg, Msgs)
        ' The result isn't checked here; only the messages are: the "(X)" error for the repeated
        ' label and the backward-jump warning.
        C.CompilarAhora(False)
        Assert.Contains("(X)Lin_2_0: Etiqueta repetida 'A'", Msgs)
        Assert.Contains("/!\Lin_3_0: (A) salto hacia atrás o fuera de su bloque", Msgs)
        ' A source without menu items: the menu is left out.
        Assert.Contains("Sin menú: no hay ítems de menú", Msgs)

        ' A constant written .5 is a single (4 bytes) as 0.5 is, also where "." groups thousands (es-AR);
        ' a typed one (DI#) sizes only itself.
        Dim dsc As String = Path.Combine(Carpeta(), "PAR.DSC")
        ' This appends an instruction PAR with a single variant, opcode 0x0601, taking a C32 and a
        ' C16, each from 0 to 9, to the GSM descriptor text; reloading it on the same object makes
        ' PAR compilable.
        File.WriteAllText(dsc, File.ReadAllText(Src("GSM_ROM_100.DSC")) & vbLf & "[INSTRUCCION PAR]" & vbLf & "Variante = &H0601 | C32 0 9 | C16 0 9")
        Assert.True(C.LoadDescriptor(dsc))
        Assert.True(C.LoadFuente(Fuente("MOV .5, TENSION", "PAR DI#5, 3", "END")))
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        ' es-AR uses "." to group thousands. The previous culture is restored before any
        ' assertion, so a failed check leaves the thread as it was.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-AR")
        Dim ok As Boolean = C.CompilarAhora(False, True)
        Threading.Thread.CurrentThread.CurrentCulture = cultura
        Assert.True(ok)
        ' The MOV writes its 0x0206 opcode, four constant bytes and TENSION's address. PAR writes
        ' 0x0601, then four bytes for DI#5 and two for 3, matching its C32 and C16 slots.
        Assert.Equal(New Byte() {6, 2, 0, 0, 0, &H3F, &H64, 1, 1, 6, 5, 0, 0, 0, 3, 0},
                     File.ReadAllBytes(Path.ChangeExtension(C.ArchivoFuente, ".obj")).Skip(16).Take(16).ToArray)
    End Sub

    <Fact>
    Public Sub Menu_VariableNoHallada_SeOmiteElMenu()
        Dim Msgs As New List(Of String)
        Dim prg As String = Path.Combine(Carpeta(), "m.prg")
        File.WriteAllLines(prg, {"[DESCRIPTION]", "CPU=CP121", "[SECTION MENU]", "1" & vbTab & "2" & vbTab & "NADA",
                                 "[SECTION MENUITEMS]", "Uno" & vbTab & "1" & vbTab & "NADA" & vbTab & "10" & vbTab & "0",
                                 "[SECTION PROGRAM]", "00000000 END"})
        Dim C As Compila = Prepara("CP121", prg, Msgs)
        Assert.True(C.CompilarAhora(False))
        Assert.Contains("Sin menú: variable 'NADA' no hallada (ítem 1)", Msgs)
        ' The compile succeeds, and the file is only the header and END's two bytes, so the menu
        ' is left out entirely.
        Assert.Equal(16 + 2, File.ReadAllBytes(Path.ChangeExtension(prg, ".obj")).Length)
    End Sub

    <Fact>
    Public Sub Precompila_ColoreaYReformatea()
        Dim C As Compila = Prepara("CP121", Ejemplo("CP121"), New List(Of String))
        Dim R = C.Precompila("mov 500,nivel ; copia", 4)
        Assert.True(R.IsOK)
        ' The keyword is upper-cased and the comma spacing normalized, while the operand keeps the
        ' case it was typed in.
        Assert.StartsWith("MOV 500, nivel", R.NewLineText)
        Assert.EndsWith("; copia", R.NewLineText)
        Assert.Equal(";", R.CommentStr)
        ' Each colored span is a start index and a length; the comment span's 7 is the length of
        ' "; copia".
        Assert.Contains(R.LstOfSntx, Function(s) s.GrpColor = Compila.E_GrupoColores.KeyWord And s.Comienzo = 0 And s.Largo = 3)
        Assert.Contains(R.LstOfSntx, Function(s) s.GrpColor = Compila.E_GrupoColores.Coment And s.Largo = 7)

        R = C.Precompila("ETQ" & vbTab & "jmp FIN", 1)
        Assert.True(R.IsOK)
        Assert.Contains(R.LstOfSntx, Function(s) s.GrpColor = Compila.E_GrupoColores.Label And s.Comienzo = 0 And s.Largo = 3)
        Assert.True(C.Precompila("' sólo comentario", 2).IsOK)
        Assert.True(C.Precompila("", 2).IsOK)

        ' Each failure leaves its reason in UltimoError.Msg, which the next line reads.
        Assert.False(C.Precompila("LD AND", 3).IsOK)
        Assert.Equal("Dos instrucciones reservadas en la misma línea", C.UltimoError.Msg)
        Assert.False(C.Precompila("FOO v1", 3).IsOK)
        Assert.Equal("Instrucción no válida", C.UltimoError.Msg)
        Assert.False(C.Precompila("ETQ MOV", 3).IsOK)
        Assert.Equal("Faltan argumentos o no son válidos", C.UltimoError.Msg)
    End Sub

    <Fact>
    Public Sub Intellic_Y_BuscarInstruccion()
        Dim C As New Compila
        C.LoadDescriptor(Src("GSM_ROM_100.DSC"))
        ' A lower-case mnemonic finds its help, and a line with a label gets "label" before the
        ' help text.
        Assert.Equal("Flanco ascendente del resultado lógico." & vbCrLf & "Usa una memoria de flanco oculta.", C.Intellic("eu"))
        Assert.Equal("label    Salta a la etiqueta.", C.Intellic("ETQ JMP FIN"))
        Assert.Equal("Una instrucción no puede usarse como etiqueta de otra", C.Intellic("LD AND"))
        ' Both unknown words and a comment-only line give an empty string.
        Assert.Equal("", C.Intellic("X Y"))
        Assert.Equal("", C.Intellic("; nada"))

        ' The input is trimmed and matched without regard to case. Each variant key ends in
        ' vbCrLf, which is swapped for "|" so the list reads on one line.
        Assert.Equal("MOV__INT,INT,|MOV__C16,INT,|MOV__LNG,LNG,|MOV__C32,LNG,|MOV__SNG,SNG,|MOV__CF,SNG,|",
                     C.BuscarInstruccion(" mov ").Replace(vbCrLf, "|"))
        Assert.Equal("RET__" & vbCrLf, C.BuscarInstruccion("RET"))
        ' A partial mnemonic or Nothing yields an empty string.
        Assert.Equal("", C.BuscarInstruccion("MO"))
        Assert.Equal("", C.BuscarInstruccion(Nothing))
    End Sub

    <Fact>
    Public Sub ConsultasDeEqu()
        Dim C As Compila = Prepara("CP121", Ejemplo("CP121"), New List(Of String))
        ' Names come in declaration order, and the SM area lists the fixed FEqu entries.
        Assert.Equal({"PANTALLA", "NIVEL", "CONSIGNA", "TOTAL", "PARCIAL", "CAUDAL", "CAUDAL_MAX"},
                     C.EQUsDelArea(ClassEQU.ClassEQU.Area_de_EQU.V))
        Assert.Equal({"MARCHA", "PARADA"}, C.EQUsDelArea(ClassEQU.ClassEQU.Area_de_EQU.I))
        Assert.Equal(C.ListadoNombresEQUsFijos, C.EQUsDelArea(ClassEQU.ClassEQU.Area_de_EQU.SM))

        Dim e = C.BuscaEnEQU("total")
        Assert.Equal({"TOTAL", "v20", "Litros totales"}, {e.Nombre, e.Variable, e.Desc})
        Assert.Equal(ClassEQU.ClassEQU.E_Talla.LNG, e.Talla)
        ' An unknown name returns an entry whose Variable is Nothing, not Nothing itself.
        Assert.Null(C.BuscaEnEQU("NADA").Variable)

        ' Flat addresses: V 256, M 64, I 8, Q 8, AI 8, AQ 4, SM 32, TP 16, CT 16.
        Assert.Equal("NIVEL", C.EQU_por_Dir(10).Nombre)
        ' Flat address 300 is 300 − 256 = 44 into M, and with no EQU declared there a named entry
        ' m44 is built.
        Dim m = C.EQU_por_Dir(300)
        Assert.Equal({"m44", "44"}, {m.Variable, m.Direc.ToString})
        Assert.Equal(ClassEQU.ClassEQU.Area_de_EQU.M, m.Area)
        Assert.Equal("SEGUNDOS", C.EQU_por_Dir(256 + 64 + 8 + 8 + 8 + 4 + 1).Nombre)
        ' After SM's 32 come TP's 16 and CT's 16, so CT starts at 396; 411 is ct15, and 412 lies
        ' past every area.
        Assert.Equal("ct15", C.EQU_por_Dir(411).Variable)
        Assert.Equal(ClassEQU.ClassEQU.Area_de_EQU.NoDef, C.EQU_por_Dir(412).Area)

        Assert.True(C.EquAdd("NUEVO EQU aq3¨lng¨Salida&analogica"))
        Assert.Equal(ClassEQU.ClassEQU.Area_de_EQU.AQ, C.BuscaEnEQU("nuevo").Area)
        Assert.Equal("NUEVO", C.ListaEQUs.Last)
        ' Redefining an existing name moves it rather than adding a second entry: 12 sample names
        ' plus NUEVO make 13.
        Assert.True(C.EquAdd("NIVEL EQU v12"))           ' a repeated name takes the new address
        Assert.Equal(12, C.BuscaEnEQU("NIVEL").Direc)
        Assert.Equal(13, C.ListaEQUs.Length)
        ' An unknown area letter and a missing EQU keyword are both refused.
        Assert.False(C.EquAdd("MAL EQU x9"))
        Assert.False(C.EquAdd("CORTO v1"))
        ' EquClear empties only the declared names; the fixed ones stay.
        C.EquClear()
        Assert.Empty(C.ListaEQUs)
        Assert.NotEmpty(C.ListadoNombresEQUsFijos)
    End Sub

End Class
