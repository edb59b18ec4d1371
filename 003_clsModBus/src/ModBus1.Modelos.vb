' Defines the result codes returned by the send methods and Modelo_Union. All the fields of
' Modelo_Union overlay the same eight bytes, which lets the code split integers into bytes and
' join them back.
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Partial Public Class ModBus1
#Region "Asincrónico"

    Public Enum Modelo_Estados_Lectura
        Libre = 1
        Ocupado
        Falla = 8
        Frame_Sent = &H10
        Err_Datos = &H20
    End Enum

    ''' <summary>
    ''' Byte0 is at the lowest address, so on a little-endian machine it is the low byte of uShrt0
    ''' and of uLng. The fields marked trampa start at odd offsets and straddle two named bytes;
    ''' Short1, for example, covers Byte1 and Byte2.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit)> _
    Public Structure Modelo_Union
        '8 bits
        <FieldOffset(0)> Public Byte0 As Byte
        <FieldOffset(1)> Public Byte1 As Byte
        <FieldOffset(2)> Public Byte2 As Byte
        <FieldOffset(3)> Public Byte3 As Byte
        <FieldOffset(4)> Public Byte4 As Byte
        <FieldOffset(5)> Public Byte5 As Byte
        <FieldOffset(6)> Public Byte6 As Byte
        <FieldOffset(7)> Public Byte7 As Byte
        '16 bits
        <FieldOffset(0)> Public Short0 As Int16
        <FieldOffset(1)> Public Short1 As Int16 'trampa
        <FieldOffset(2)> Public Short2 As Int16 'trampa
        <FieldOffset(3)> Public Short3 As Int16 'trampa
        '16 bits
        <FieldOffset(0)> Public uShrt0 As UInt16
        <FieldOffset(1)> Public uShrt1 As UInt16 'trampa
        <FieldOffset(2)> Public uShrt2 As UInt16 'trampa
        <FieldOffset(3)> Public uShrt3 As UInt16 'trampa
        '32 bits
        <FieldOffset(0)> Public Word0 As Int32
        <FieldOffset(1)> Public Word1 As Int32 'trampa
        '32 bits
        <FieldOffset(0)> Public uWord0 As UInt32
        <FieldOffset(1)> Public uWord1 As UInt32 'trampa
        '64 bits
        <FieldOffset(0)> Public Lng As Int64
        <FieldOffset(0)> Public uLng As UInt64
    End Structure

#End Region
End Class
