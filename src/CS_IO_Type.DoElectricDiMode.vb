' Decodes raw frame bytes into one readable, semicolon-separated text for two frame layouts, each
' built by a chain of methods that append to one shared StringBuilder. The output chain reads
' bytes 8, 9 and 10 as four 2-bit channel actions each, then sixteen 16-bit timing words from byte
' 11 on. The input chain reads a send type and sequence number from byte 1, then 2-bit input modes
' from bytes 7 and 8, and passes the builder on to DI_Input_detection_mode3. Each stage catches
' and logs its own errors, so a short array still returns whatever text was appended before the
' failure.
Imports deviceparsingdatalog.AdminLog
Partial Public Class CS_IO_Type

    ''' <summary>
    ''' First stage of the output chain. It appends the decoded actions for channels CHECKOUT, 6, 7
    ''' and 8, then hands the same builder to the next stage and returns it.
    ''' </summary>
    Public Function DO_electric_control_parameters2(ByVal data_count() As Byte, ByVal str As Text.StringBuilder) As Text.StringBuilder
        Try
            ' Byte 8 holds four 2-bit fields, lowest bits first. For 0xB4 (1011 0100), CHECKOUT =
            ' 0, channel 6 = 1, channel 7 = 3 and channel 8 = 2. In VB, >> binds tighter than And,
            ' so each line shifts first and then masks.
            Dim DO_checkout As String = data_count(8) And &H3
            Dim DO_number6 As String = data_count(8) >> 2 And &H3
            Dim DO_number7 As String = data_count(8) >> 4 And &H3
            Dim DO_number8 As String = data_count(8) >> 6 And &H3

            ' The field is held as a String and matched against the numeric cases through VB's
            ' implicit conversion. A 2-bit mask yields only 0 to 3, so exactly one case always
            ' appends.
            Select Case DO_checkout
                Case 0
                    str.Append("参数2：DO_CHECKOUT:不控制此通道;")
                Case 1
                    str.Append("参数2：DO_CHECKOUT:输出低电平;")
                Case 2
                    str.Append("参数2：DO_CHECKOUT:输出高电平;")
                Case 3
                    str.Append("参数2：DO_CHECKOUT:输出翻转;")
            End Select

            Select Case DO_number6
                Case 0
                    str.Append("DO编号6:不控制此通道;")
                Case 1
                    str.Append("DO编号6:输出低电平;")
                Case 2
                    str.Append("DO编号6:输出高电平;")
                Case 3
                    str.Append("DO编号6:输出翻转;")
            End Select

            Select Case DO_number7
                Case 0
                    str.Append("DO编号7:不控制此通道;")
                Case 1
                    str.Append("DO编号7:输出低电平;")
                Case 2
                    str.Append("DO编号7:输出高电平;")
                Case 3
                    str.Append("DO编号7:输出翻转;")
            End Select

            Select Case DO_number8
                Case 0
                    str.Append("DO编号8:不控制此通道;")
                Case 1
                    str.Append("DO编号8:输出低电平;")
                Case 2
                    str.Append("DO编号8:输出高电平;")
                Case 3
                    str.Append("DO编号8:输出翻转;")
            End Select
            ' Reassigning str is harmless because the next stage returns the same builder it was
            ' given. An exception raised deeper in the chain is logged there and does not reach
            ' this Catch.
            str = DO_electric_control_parameters3(data_count, str)
        Catch ex As Exception
            ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Second output stage. It decodes byte 9 into channels 9 to 12, using the same low-to-high
    ''' 2-bit order, and prefixes only the first entry with the stage label.
    ''' </summary>
    Public Function DO_electric_control_parameters3(ByVal data_count() As Byte, ByVal str As Text.StringBuilder) As Text.StringBuilder
        Try
            Dim DO_number9 As String = data_count(9) And &H3
            Dim DO_number10 As String = data_count(9) >> 2 And &H3
            Dim DO_number11 As String = data_count(9) >> 4 And &H3
            Dim DO_number12 As String = data_count(9) >> 6 And &H3

            Select Case DO_number9
                Case 0
                    str.Append("参数3：DO编号9:不控制此通道;")
                Case 1
                    str.Append("参数3：DO编号9:输出低电平;")
                Case 2
                    str.Append("参数3：DO编号9:输出高电平;")
                Case 3
                    str.Append("参数3：DO编号9:输出翻转;")
            End Select

            Select Case DO_number10
                Case 0
                    str.Append("DO编号10:不控制此通道;")
                Case 1
                    str.Append("DO编号10:输出低电平;")
                Case 2
                    str.Append("DO编号10:输出高电平;")
                Case 3
                    str.Append("DO编号10:输出翻转;")
            End Select

            Select Case DO_number11
                Case 0
                    str.Append("DO编号11:不控制此通道;")
                Case 1
                    str.Append("DO编号11:输出低电平;")
                Case 2
                    str.Append("DO编号11:输出高电平;")
                Case 3
                    str.Append("DO编号11:输出翻转;")
            End Select

            Select Case DO_number12
                Case 0
                    str.Append("DO编号12:不控制此通道;")
                Case 1
                    str.Append("DO编号12:输出低电平;")
                Case 2
                    str.Append("DO编号12:输出高电平;")
                Case 3
                    str.Append("DO编号12:输出翻转;")
            End Select
            ' The chain continues into byte 10 and then the timing block, all appending to this
            ' one builder.
            str = DO_electric_control_parameters4(data_count, str)
        Catch ex As Exception
            ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Third output stage. Byte 10 gives channels 13 to 16, and the stage ends by appending the
    ''' sixteen timing values.
    ''' </summary>
    Public Function DO_electric_control_parameters4(ByVal data_count() As Byte, ByVal str As Text.StringBuilder) As Text.StringBuilder
        Try
            Dim DO_number13 As String = data_count(10) And &H3
            Dim DO_number14 As String = data_count(10) >> 2 And &H3
            Dim DO_number15 As String = data_count(10) >> 4 And &H3
            Dim DO_number16 As String = data_count(10) >> 6 And &H3

            Select Case DO_number13
                Case 0
                    str.Append("参数4：DO编号13:不控制此通道;")
                Case 1
                    str.Append("参数4：DO编号13:输出低电平;")
                Case 2
                    str.Append("参数4：DO编号13:输出高电平;")
                Case 3
                    str.Append("参数4：DO编号13:输出翻转;")
            End Select

            Select Case DO_number14
                Case 0
                    str.Append("DO编号14:不控制此通道;")
                Case 1
                    str.Append("DO编号14:输出低电平;")
                Case 2
                    str.Append("DO编号14:输出高电平;")
                Case 3
                    str.Append("DO编号14:输出翻转;")
            End Select

            Select Case DO_number15
                Case 0
                    str.Append("DO编号15:不控制此通道;")
                Case 1
                    str.Append("DO编号15:输出低电平;")
                Case 2
                    str.Append("DO编号15:输出高电平;")
                Case 3
                    str.Append("DO编号15:输出翻转;")
            End Select

            Select Case DO_number16
                Case 0
                    str.Append("DO编号16:不控制此通道;")
                Case 1
                    str.Append("DO编号16:输出低电平;")
                Case 2
                    str.Append("DO编号16:输出高电平;")
                Case 3
                    str.Append("DO编号16:：输出翻转;")
            End Select
            ' The return value is ignored because Set_D0_electric_Time appends to the same builder
            ' that this method returns.
            Set_D0_electric_Time(data_count, str)
        Catch ex As Exception
            ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Appends sixteen timing entries read from bytes 11 through 42. The array therefore needs at
    ''' least 43 bytes, or the loop stops at the first missing byte and keeps the entries already
    ''' appended.
    ''' </summary>
    Public Function Set_D0_electric_Time(ByVal data_count() As Byte, ByVal str As Text.StringBuilder) As Text.StringBuilder
        Try
            ' The index starts on the first timing byte and advances by two per channel.
            Dim data_i As Integer = 11
            For io1 = 1 To 16
                ' Each value is big-endian, with the byte at data_i as the high byte. For bytes
                ' 0x01 and 0x2C, the result is 1*256 + 44 = 300. The Byte times Integer product
                ' widens to Integer, so it cannot overflow.
                Dim Time1 As Integer = data_count(data_i + 1) + (data_count(data_i) * 256)
                data_i = data_i + 2
                ' Each stored unit is 100 ms, so 300 prints as 30000ms. The maximum, 65535, gives
                ' 6553500, which still fits in an Integer.
                str.Append(String.Format(" 电动时间{0}:{1}ms;", io1, Time1 * 100))
            Next

        Catch ex As Exception
            ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Entry point of the input chain. It creates its own builder, so the text starts fresh on
    ''' every call, and it returns the final string built by all the stages.
    ''' </summary>
    Public Function Set_DI_input_detection_mode(ByVal data_count() As Byte, ByRef CS_IO_List As List(Of String)) As String
        Dim str As New Text.StringBuilder
        Try
            ' The top two bits of byte 1 select the send type, and the four branches cover every
            ' value from 0 to 3. For 0x85 (1000 0101), the type is 2 and the sequence number is 5.
            Dim Send_type As Byte = data_count(1) >> 6 And &H3 '数据类型
            ' Only the low four bits form the sequence number (0 to 15), and bits 4 and 5 are not
            ' read here.
            Dim Send_num As Byte = data_count(1) And &HF
            If Send_type = 0 Then
                str.Append($"(首发，单发)发送序号：{Send_num};")
            ElseIf Send_type = 1 Then
                str.Append($"(首发，群发)发送序号：{Send_num};")
            ElseIf Send_type = 2 Then
                str.Append($"(重发，单发)发送序号：{Send_num};")
            ElseIf Send_type = 3 Then
                str.Append($"(重发，群发)发送序号：{Send_num};")
            End If
            ' If byte 1 is missing, the exception skips this call and the result is an empty
            ' string.
            str = DI_Input_detection_mode1(data_count, str)
        Catch ex As Exception
            ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str.ToString
    End Function

    ''' <summary>
    ''' Decodes byte 7 into the modes of inputs 1 to 4, lowest bits first. The first entry carries
    ''' the stage label.
    ''' </summary>
    Public Function DI_Input_detection_mode1(ByVal data_count() As Byte, ByVal str As Text.StringBuilder) As Text.StringBuilder
        Try
            ' The extraction is the same as in the output stages: shift by 0, 2, 4 or 6, then mask
            ' to 0 to 3. For example, 0x1B (0001 1011) gives inputs 1 to 4 = 3, 2, 1 and 0.
            Dim mode1_1 As String = data_count(7) And &H3
            Dim mode1_2 As String = data_count(7) >> 2 And &H3
            Dim mode1_3 As String = data_count(7) >> 4 And &H3
            Dim mode1_4 As String = data_count(7) >> 6 And &H3

            ' Each value from 0 to 3 maps to one of four mode labels. The fourth input's label
            ' ends with an extra space, which separates this stage's text from the next.
            Select Case mode1_1
                Case 0
                    str.Append("DI输入检测模式1：DI编号1:此I/O没控制;")
                Case 1
                    str.Append("DI输入检测模式1：DI编号1:按键类型;")
                Case 2
                    str.Append("DI输入检测模式1：DI编号1:PTR类型;")
                Case 3
                    str.Append("DI输入检测模式1：DI编号1:干接点类型;")
            End Select

            Select Case mode1_2
                Case 0
                    str.Append("DI编号2:此I/O没控制;")
                Case 1
                    str.Append("DI编号2:按键类型;")
                Case 2
                    str.Append("DI编号2:PTR类型;")
                Case 3
                    str.Append("DI编号2:干接点类型;")
            End Select

            Select Case mode1_3
                Case 0
                    str.Append("DI编号3:此I/O没控制;")
                Case 1
                    str.Append("DI编号3:按键类型;")
                Case 2
                    str.Append("DI编号3:PTR类型;")
                Case 3
                    str.Append("DI编号3:干接点类型;")
            End Select

            Select Case mode1_4
                Case 0
                    str.Append("DI编号4:此I/O没控制; ")
                Case 1
                    str.Append("DI编号4:按键类型; ")
                Case 2
                    str.Append("DI编号4:PTR类型; ")
                Case 3
                    str.Append("DI编号4:干接点类型; ")
            End Select
            ' The same builder continues to byte 8 for inputs 5 to 8.
            str = DI_Input_detection_mode2(data_count, str)
        Catch ex As Exception
            ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Decodes byte 8 into the modes of inputs 5 to 8, following the same bit order and labelling
    ''' pattern as the previous stage.
    ''' </summary>
    Public Function DI_Input_detection_mode2(ByVal data_count() As Byte, ByVal str As Text.StringBuilder) As Text.StringBuilder
        Try
            Dim mode2_1 As String = data_count(8) And &H3
            Dim mode2_2 As String = data_count(8) >> 2 And &H3
            Dim mode2_3 As String = data_count(8) >> 4 And &H3
            Dim mode2_4 As String = data_count(8) >> 6 And &H3

            Select Case mode2_1
                Case 0
                    str.Append("DI输入检测模式2：DI编号5:此I/O没控制;")
                Case 1
                    str.Append("DI输入检测模式2：DI编号5:按键类型;")
                Case 2
                    str.Append("DI输入检测模式2：DI编号5:PTR类型;")
                Case 3
                    str.Append("DI输入检测模式2：DI编号5:干接点类型;")
            End Select

            Select Case mode2_2
                Case 0
                    str.Append("DI编号6:此I/O没控制;")
                Case 1
                    str.Append("DI编号6:按键类型;")
                Case 2
                    str.Append("DI编号6:PTR类型;")
                Case 3
                    str.Append("DI编号6:干接点类型;")
            End Select

            Select Case mode2_3
                Case 0
                    str.Append("DI编号7:此I/O没控制;")
                Case 1
                    str.Append("DI编号7:按键类型;")
                Case 2
                    str.Append("DI编号7:PTR类型;")
                Case 3
                    str.Append("DI编号7:干接点类型;")
            End Select
            Select Case mode2_4
                Case 0
                    str.Append("DI编号8:此I/O没控制; ")
                Case 1
                    str.Append("DI编号8:按键类型; ")
                Case 2
                    str.Append("DI编号8:PTR类型; ")
                Case 3
                    str.Append("DI编号8:干接点类型; ")
            End Select
            ' Control passes to DI_Input_detection_mode3, whose result replaces str before it is
            ' returned up the chain.
            str = DI_Input_detection_mode3(data_count, str)
        Catch ex As Exception
            ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function

End Class
