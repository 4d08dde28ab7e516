''' <summary>
''' Validates raw byte frames and passes valid ones to protocol-specific parsers, writing a console
''' message when a check fails. Serial frames need a zero additive checksum plus a length match with
''' header bytes. Network frames drop an 8-byte prefix and must pass header, length, ASCII ID and
''' CRC-16 checks before NetworkData parses them.
''' </summary>
Public Class DataTypes
    Public Shared Sub Parsing_485Data_type(data_count As Byte(), ByRef Type_Param As List(Of String))
        Dim CS_IO As New CS_IO_Type
        ' Order matters: a frame passing both checks is parsed as C5_MUSIC, and one passing
        ' neither is only reported, leaving Type_Param untouched.
        If Parsing_C5_MUSIC(data_count) Then
            C5_MUSIC.Parsing_C5_MUSIC_DATA(data_count, Type_Param)
        ElseIf Parsing_CS_IO(data_count) Then
            CS_IO.Parsing_CS_IO_DATA(data_count, Type_Param)
        Else
            Console.WriteLine("校验数据类型失败")
        End If
    End Sub

    Public Shared Function Parsing_C5_MUSIC(data_count As Byte()) As Boolean
        Try
            ' The bytes, trailing check byte included, must sum to 0xFF mod 256. A frame over 255
            ' bytes makes CByte throw and a short frame fails indexing; both are caught and give
            ' False.
            If GetSumCheckMod(data_count, CByte(data_count.Length)) = 0 Then
                ' Example: a 12-byte frame passes when byte 4 plus byte 5 is 12, such as 6 and 6.
                If data_count.Length = data_count(5) + data_count(4) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
        Return False
    End Function

    Public Shared Function Parsing_CS_IO(data_count As Byte()) As Boolean
        Try
            If GetSumCheckMod(data_count, CByte(data_count.Length)) = 0 Then
                ' Here byte 4 alone must equal the frame length.
                If data_count.Length = data_count(4) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns 0xFF minus the low byte of the sum; bytes 0x10, 0x20, 0xCF sum to 0xFF, giving 0.
    ''' </summary>
    Public Shared Function GetSumCheckMod(dataPacket As Byte(), datalen As Byte) As Byte
        Dim SumCheck As Integer
        For i As Integer = 0 To (datalen - 1)
            SumCheck = (SumCheck + dataPacket(i))
            SumCheck = (SumCheck And &HFF)
        Next

        Dim SumCode As Byte = CType((&HFF - SumCheck), Byte)
        Return SumCode
    End Function

    Public Shared Sub Check_Network_Data(data_content As Byte(), ByRef Type_Param As List(Of String), state As Boolean)
        Dim Mdata_content() As Byte = data_content.Skip(8).ToArray
        Dim HeadArray() As Byte = {&HAA, &H55}
        Dim CRC16() As Byte
        Dim HeadResult() As Byte
        Dim CRCResult() As Byte
        Dim DataLength As Integer
        Dim MdataLength As Integer
        Dim CheckLength As Integer = Mdata_content.Length - 2
        ' The last two bytes hold the received CRC, computed over everything before them.
        CRC16 = Mdata_content.Skip(CheckLength).Take(2).ToArray
        Dim Mdata() As Byte = Mdata_content.Take(CheckLength).ToArray
        CRCResult = GetCRC16CheckSum(Mdata, Mdata.Length)
        HeadResult = Mdata_content.Skip(0).Take(2).ToArray
        ' Little-endian length covering the whole frame after the prefix, header and CRC included:
        ' 0x20, 0x00 means 32.
        DataLength = Mdata_content(3) * &H100 + Mdata_content(2)
        MdataLength = Mdata_content.Length
        Dim FixedID As String = System.Text.Encoding.ASCII.GetString(Mdata_content.Skip(4).Take(4).ToArray)
        If HeadResult(0) = HeadArray(0) And HeadResult(1) = HeadArray(1) Then
            If DataLength = MdataLength Then
                If FixedID = "T3SA" Then
                    If CRCResult(0) = CRC16(0) And CRCResult(1) = CRC16(1) Then
                        Dim Network_Data As New NetworkData
                        Network_Data.Parsing_Network_Data(Mdata_content, Type_Param, state)
                    Else
                        Console.WriteLine("CRC校验失败")
                    End If
                Else
                    Console.WriteLine("固定ID校验失败")
                End If
            Else
                Console.WriteLine("长度校验失败")
            End If
        Else
            Console.WriteLine("包头校验失败")
        End If
    End Sub

    ''' <summary>
    ''' Low byte first: 300 gives {0x2C, 0x01}; values outside 0 to 65535 make the Byte conversion
    ''' throw.
    ''' </summary>
    Public Shared Function GetLen(i As Integer) As Byte()
        Dim ByteArray(1) As Byte
        ByteArray(1) = CType(i \ &H100, Byte)
        ByteArray(0) = CType((i Mod &H100), Byte)
        Return ByteArray
    End Function

    ''' <summary>
    ''' Modbus-style CRC-16: initial 0xFFFF, reflected polynomial 0xA001, no final XOR; bytes come
    ''' back in BitConverter order.
    ''' </summary>
    Public Shared Function GetCRC16CheckSum(dataBuff As Byte(), length As Integer) As Byte()
        Dim crc16word As UInteger = &HFFFF
        Dim Polynomial As UInteger = &HA001
        For I As Integer = 0 To (length - 1)
            crc16word = (crc16word And &HFFFF)
            crc16word = crc16word Xor dataBuff(I) 'XOR
            For j As Integer = 0 To 7
                crc16word = If((crc16word And &H1) = 0, crc16word >> 1, (crc16word >> 1) Xor Polynomial)
            Next
        Next

        crc16word = (crc16word And &HFFFF)
        Dim crc16Array() As Byte = BitConverter.GetBytes(CUShort(crc16word))
        Return crc16Array
    End Function

    ''' <summary>
    ''' Big-endian: {0x01, 0x02} gives 258; XOR acts as OR since shifted bytes never overlap, and
    ''' other array lengths return 0.
    ''' </summary>
    Public Shared Function ByteToInt(i As Byte()) As Integer
        If i.Count = 1 Then
            Return i(0)
        ElseIf i.Count = 2 Then
            Dim High As Integer = i(0)
            Dim Low As Integer = i(1)
            Return (High << 8 And &HFF00) Xor (Low And &HFF)
        ElseIf i.Count = 4 Then
            Dim Hh As Integer = i(0)
            Dim Hl As Integer = i(1)
            Dim Lh As Integer = i(2)
            Dim Ll As Integer = i(3)
            Return (Hh And &HFF) << 24 Xor (Hl And &HFF) << 16 Xor (Lh And &HFF) << 8 Xor (Ll And &HFF)
        End If
        Return 0
    End Function
End Class
