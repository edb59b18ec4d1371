Option Explicit On
Option Infer Off

Namespace Global.ModBusCom
' Class clase_crc
Public Class clsCRC16

#Region "Miembros privados"

    '' * High order byte table
    '' *
    '' * The following two tables contain the high and low-order bytes of
    '' * the CRC - 16 register with every possible 8 - bit byte
    '' * has been used to exclusive - OR the low - order byte
    '' * of the register *
    '' * Table of CRC values for high order byte */

    Private auchCRCHi() As Byte

    '/* Table of CRC values for low order byte */
    Private auchCRCLo() As Byte

#End Region       '/* End of private members */

#Region "Constructores"

    '/* Class Constructor */
    Public Sub New()
        '; Reset the class members */

        auchCRCHi = New Byte() _
        {0, 193, 129, 64, 1, 192, 128, 65, _
         1, 192, 128, 65, 0, 193, 129, 64, _
         1, 192, 128, 65, 0, 193, 129, 64, _
         0, 193, 129, 64, 1, 192, 128, 65, _
         1, 192, 128, 65, 0, 193, 129, 64, _
         0, 193, 129, 64, 1, 192, 128, 65, _
         0, 193, 129, 64, 1, 192, 128, 65, _
         1, 192, 128, 65, 0, 193, 129, 64, _
         1, 192, 128, 65, 0, 193, 129, 64, _
         0, 193, 129, 64, 1, 192, 128, 65, _
         0, 193, 129, 64, 1, 192, 128, 65, _
         1, 192, 128, 65, 0, 193, 129, 64, _
         0, 193, 129, 64, 1, 192, 128, 65, _
         1, 192, 128, 65, 0, 193, 129, 64, _
         1, 192, 128, 65, 0, 193, 129, 64, _
         0, 193, 129, 64, 1, 192, 128, 65, _
         1, 192, 128, 65, 0, 193, 129, 64, _
         0, 193, 129, 64, 1, 192, 128, 65, _
         0, 193, 129, 64, 1, 192, 128, 65, _
         1, 192, 128, 65, 0, 193, 129, 64, _
         0, 193, 129, 64, 1, 192, 128, 65, _
         1, 192, 128, 65, 0, 193, 129, 64, _
         1, 192, 128, 65, 0, 193, 129, 64, _
         0, 193, 129, 64, 1, 192, 128, 65, _
         0, 193, 129, 64, 1, 192, 128, 65, _
         1, 192, 128, 65, 0, 193, 129, 64, _
         1, 192, 128, 65, 0, 193, 129, 64, _
         0, 193, 129, 64, 1, 192, 128, 65, _
         1, 192, 128, 65, 0, 193, 129, 64, _
         0, 193, 129, 64, 1, 192, 128, 65, _
         0, 193, 129, 64, 1, 192, 128, 65, _
         1, 192, 128, 65, 0, 193, 129, 64}

        auchCRCLo = New Byte() _
        {0, 192, 193, 1, 195, 3, 2, 194, 198, 6, 7, 199, 5, 197, 196, 4,
         204, 12, 13, 205, 15, 207, 206, 14, 10, 202, 203, 11, 201, 9, 8, 200,
         216, 24, 25, 217, 27, 219, 218, 26, 30, 222, 223, 31, 221, 29, 28, 220,
         20, 212, 213, 21, 215, 23, 22, 214, 210, 18, 19, 211, 17, 209, 208, 16,
         240, 48, 49, 241, 51, 243, 242, 50, 54, 246, 247, 55, 245, 53, 52, 244,
         60, 252, 253, 61, 255, 63, 62, 254, 250, 58, 59, 251, 57, 249, 248, 56,
         40, 232, 233, 41, 235, 43, 42, 234, 238, 46, 47, 239, 45, 237, 236, 44,
         228, 36, 37, 229, 39, 231, 230, 38, 34, 226, 227, 35, 225, 33, 32, 224,
         160, 96, 97, 161, 99, 163, 162, 98, 102, 166, 167, 103, 165, 101, 100, 164,
         108, 172, 173, 109, 175, 111, 110, 174, 170, 106, 107, 171, 105, 169, 168, 104,
         120, 184, 185, 121, 187, 123, 122, 186, 190, 126, 127, 191, 125, 189, 188, 124,
         180, 116, 117, 181, 119, 183, 182, 118, 114, 178, 179, 115, 177, 113, 112, 176,
         80, 144, 145, 81, 147, 83, 82, 146, 150, 86, 87, 151, 85, 149, 148, 84,
         156, 92, 93, 157, 95, 159, 158, 94, 90, 154, 155, 91, 153, 89, 88, 152,
         136, 72, 73, 137, 75, 139, 138, 74, 78, 142, 143, 79, 141, 77, 76, 140,
         68, 132, 133, 69, 135, 71, 70, 134, 130, 66, 67, 131, 65, 129, 128, 64}

    End Sub

#End Region    '/* End of constructores */

#Region "Metodos Publicos"

    '/* Esta funcion calcula el CRC de cualquier trama, partiendo de
    '* FirstByte hasta nBytes, y utiliza las tablas registradas al crear la clase.
    '*
    '* IN: nBytes - numero de bytes a calcular
    '*     FirstByte - El primer byte a calcular CRC
    '*
    '* RETURN: el CRC           */

    Public Function CRC16(ByVal ByteVector() As Byte, Optional ByVal nBytes As UInt16 = 0, Optional ByVal FirstByte As UInt16 = 0) As UInt16
        Dim i As Integer
        Dim uchCRCHi As Byte = &HFF    '; /* high byte of CRC initialized */
        Dim uchCRCLo As Byte = &HFF    '; /* low byte of CRC initialized */
        Dim uIndex As Integer
        Dim uSavHi As Byte
        Dim uSavLo As Byte

        i = FirstByte   ' as Integer

        ' With nBytes 0 the count is UBound minus FirstByte, which leaves out the last element: a
        ' 10-byte array from 0 covers indices 0 to 8. An empty array gives -1, which overflows the
        ' UInt16.
        If nBytes = 0 Then
            nBytes = UBound(ByteVector) - FirstByte
        Else
            ' A non-zero nBytes acts as an end index, not a count: nBytes 10 with FirstByte 2
            ' covers indices 2 to 9. nBytes below FirstByte overflows the UInt16 subtraction.
            nBytes = nBytes - FirstByte
        End If

        Do While (nBytes > 0)
            nBytes = nBytes - 1
            ' uIndex is the high register byte XOR the data byte, always 0 to 255, so both tables
            ' must hold 256 entries.
            uIndex = uchCRCHi Xor ByteVector(i)   '; /* calculate the CRC */
            i = i + 1
            ' Both new register bytes come from the old register, so uchCRCLo must not be
            ' overwritten before this line.
            uSavHi = uchCRCLo Xor auchCRCHi(uIndex)    'As Byte
            uSavLo = auchCRCLo(uIndex)

            uchCRCHi = uSavHi
            uchCRCLo = uSavLo

        Loop

        ' The high register byte goes to the upper 8 bits, e.g. 0x12 and 0x34 give 0x1234.
        CRC16 = (Convert.ToUInt16(uchCRCHi) << 8) Or uchCRCLo

    End Function

#End Region       '/* End of public methods */


End Class
End Namespace
