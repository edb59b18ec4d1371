Imports ICSharpCode.TextEditor
Imports ICSharpCode.TextEditor.Document
''' <summary>
''' Keeps the list of registers to poll and the polling state. Every field starts at zero, so IdPLC
''' is 0 and WrPendiente is False until they are set.
''' </summary>
Public Class clsMonitor
    Public Items As List(Of S_ItemLeer)
    Public Enum E_Tipo_a_leer
        ''' <summary>
        ''' The values are fixed at 0 to 3, and Bit is 0, so a new S_ItemLeer reads as Bit.
        ''' </summary>
        Bit = 0 : Word = 1 : DWord = 2 : Flt = 3
    End Enum
    'contiene las variables de estado con q trabaja la clase
    Private Structure S_Estados
        Dim nTab As Integer         'Tab en la q lee
        Dim qI As Integer           'Número de ítem
        Dim qReq As Integer         'Reintentos en caso de error
        Dim IdPLC As Byte           'Id del PLC Modbus
        Dim WinID As Integer        'Id de la ventana
        Dim Row_Ini As Integer      'Primer fila en la q se escribe
        Dim Row_End As Integer      'Última fila en la la q se escribe
        Dim WrPendiente As Boolean        'Flag de dato a escribir solicitado
        Dim wReq As Integer         'Reintentos en caso de error al escribir
    End Structure

    Public Structure S_ItemEscribir
        Dim nItem As Integer            'Número de ítem en la lista
        Dim Val As Object               'Valor a escribir
        Dim Dir As UShort               'Dirección + en el caso de los bit + n bit
        Dim nBit As UShort              'Número de bit en la palabra a modificar
        Dim Tipo As E_Tipo_a_leer       'tipo de variable a leer
    End Structure

    Public Structure S_ItemLeer
        Dim Dir As UShort    'Dirección + en el caso de los bit + n bit
        Dim Tipo As E_Tipo_a_leer 'tipo de variable a leer
        Dim nBit As UShort
    End Structure

    Private Structure S_Locales
        Dim Sts As S_Estados            'Estados con los q trabaja el Timer
        Dim Wr As S_ItemEscribir             'Item a escribir
    End Structure
    ''' <summary>
    ''' LC is a structure, so every property below returns a copy of its part.
    ''' </summary>
    Dim LC As S_Locales                 'Instancia a variables locales
#Region "Manejo de la Lista"
    Public Sub New()
        Items = New List(Of S_ItemLeer)
    End Sub

    Public Sub AddItem(ByVal ITM As S_ItemLeer)
        ' Duplicates are not checked, so the same register can be listed twice.
        Items.Add(ITM)
    End Sub

    Public Sub ClearItems()
        Items.Clear()
    End Sub

    Default Public Property Item(Index As Integer) As S_ItemLeer
        Get
            ' An index past the end returns an empty S_ItemLeer (Dir 0, Bit, nBit 0), which looks
            ' the same as a real item at address 0.
            If Index > Items.Count - 1 Then
                Item = Nothing
            Else
                Return Items(Index)
            End If
        End Get
        Set(value As S_ItemLeer)
            ' An index past the end is ignored; only AddItem makes the list longer.
            If Index > Items.Count - 1 Then

            Else
                Items(Index) = value
            End If

        End Set
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property


#End Region
#Region "Manejo de estados"
    Public Property nTabSelected As Integer
        Get
            Return LC.Sts.nTab
        End Get
        Set(value As Integer)
            LC.Sts.nTab = value
        End Set
    End Property
    Public Property i As Integer
        Get
            Return LC.Sts.qI
        End Get
        Set(value As Integer)
            LC.Sts.qI = value
        End Set
    End Property
    Public Property Reintentos As Integer
        Get
            Return LC.Sts.qReq
        End Get
        Set(value As Integer)
            LC.Sts.qReq = value
        End Set
    End Property
    Public Property ReintEscr As Integer
        Get
            Return LC.Sts.wReq
        End Get
        Set(value As Integer)
            LC.Sts.wReq = value
        End Set
    End Property

    Public Property IdPLC As Byte
        Get
            Return LC.Sts.IdPLC
        End Get
        Set(value As Byte)
            LC.Sts.IdPLC = value
        End Set
    End Property

    Public Property WinID As Integer
        Get
            Return LC.Sts.WinID
        End Get
        Set(value As Integer)
            LC.Sts.WinID = value
        End Set
    End Property

    Public Property FirstRowView As Integer
        Get
            Return LC.Sts.Row_Ini
        End Get
        Set(value As Integer)
            LC.Sts.Row_Ini = value
        End Set
    End Property

    Public Property LastRowView As Integer
        Get
            Return LC.Sts.Row_End
        End Get
        Set(value As Integer)
            LC.Sts.Row_End = value
        End Set
    End Property

    ''' <summary>
    ''' This returns a copy, so to change one field, read Wr, edit it and set it back.
    ''' </summary>
    Public Property Wr As S_ItemEscribir
        Get
            Return LC.Wr
        End Get
        Set(value As S_ItemEscribir)
            LC.Wr = value
        End Set
    End Property

    ''' <summary>
    ''' This flag is separate from Wr, and clearing it does not clear Wr.
    ''' </summary>
    Public Property WrPendiente As Boolean
        Get
            Return LC.Sts.WrPendiente
        End Get
        Set(value As Boolean)
            LC.Sts.WrPendiente = value
        End Set
    End Property
#End Region



End Class
