' Decodes CS_IO frames, given as byte arrays, into readable Chinese text lines that are collected
' in a string list. Parsing_CS_IO_DATA picks a decoder from the command byte at index 6, but only
' when the byte at index 4 holds the value expected for that command. The relay decoder first
' reads the send-type and sequence header from byte 1. It then passes one StringBuilder through a
' chain of five helpers, each adding the channel states from one byte. Every method catches its
' own exceptions and writes them to AdminLog, so a bad frame yields partial text rather than an
' exception.
Imports System.Text

Partial Public Class CS_IO_Type
    ''' <summary>
    ''' Appends up to two entries to CS_IO_List: a label naming the command, then the decoded text.
    ''' It returns that same list, so callers can use either the ByRef argument or the return value.
    ''' For example, a frame with byte 6 = &amp;H21 and byte 4 = 12 adds the relay-state label and
    ''' then the output of Setting_relay_state.
    ''' </summary>
    Public Function Parsing_CS_IO_DATA(data_count() As Byte, ByRef CS_IO_List As List(Of String)) As List(Of String)
        Try
            Dim data_str As String = ""
            ' The command code at index 6 selects the decoder. The equality test on index 4 guards
            ' each decoder, and a mismatch skips both the label and the decoding.
            Select Case data_count(6)
                Case &H21
                    If data_count(4) = 12 Then
                        CS_IO_List.Add("CS_IO--设置继电器状态")
                        data_str = Setting_relay_state(data_count, CS_IO_List)
                    End If
                Case &H22
                    If data_count(4) = 52 Then
                        CS_IO_List.Add("CS_IO--设置继电器电动状态")
                        data_str = Set_electric_state_relay(data_count, CS_IO_List)
                    End If
                Case &H23
                    If data_count(4) = 11 Then
                        CS_IO_List.Add("CS_IO--设置D0状态")
                        data_str = Set_D0_state(data_count, CS_IO_List)
                    End If
                Case &H24
                    If data_count(4) = 43 Then
                        CS_IO_List.Add("CS_IO--设置D0电动状态")
                        data_str = Set_D0_electric_state(data_count, CS_IO_List)
                    End If
                Case &H25
                    If data_count(4) = 35 Then
                        CS_IO_List.Add("CS_IO--设置DI输入检测模式")
                        data_str = Set_DI_input_detection_mode(data_count, CS_IO_List)
                    End If
                Case &HA0
                    If data_count(4) = 23 Then
                        CS_IO_List.Add("CS_IO--回复所有状态")
                        data_str = Restore_all_States(data_count, CS_IO_List)
                    End If
                Case &H26
                    ' The software-version query is the only command here that accepts two values
                    ' at index 4, either 7 or 9.
                    If data_count(4) = 7 Or data_count(4) = 9 Then
                        CS_IO_List.Add("CS_IO--查询软件版本")
                        data_str = Querying_Software_Version(data_count, CS_IO_List)
                    End If
                Case &H27
                    If data_count(4) = 14 Then
                        CS_IO_List.Add("CS_IO--设置RTC时间")
                        data_str = Set_RTC_time(data_count, CS_IO_List)
                    End If
            End Select
            ' This line runs whether or not a case matched. An unknown command code, or a failed
            ' check on index 4, still appends the empty initial data_str.
            CS_IO_List.Add(data_str)
        Catch ex As Exception
            ' An exception here, for example an array shorter than 7 bytes, is logged, and the
            ' list comes back with whatever was added before the failure.
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return CS_IO_List
    End Function
    ''' <summary>
    ''' Builds the relay-state text. First comes the send header from byte 1, then the per-channel
    ''' relay commands from bytes 7 to 11, taken through the Relay_control_parameter chain. The
    ''' dispatcher only calls this when index 4 equals 12, and the chain reads up to index 11.
    ''' </summary>
    Public Function Setting_relay_state(data_count() As Byte, ByRef CS_IO_List As List(Of String)) As String
        Dim str As New StringBuilder
        Try
            ' Bits 7-6 of byte 1 give the send type and bits 3-0 give the sequence number, while
            ' bits 5-4 are not read. For example, &H83 gives type 2 and number 3, which is labeled
            ' as a single resend with sequence 3.
            Dim Send_type As Byte = (data_count(1) >> 6) And &H3
            Dim Send_num As Byte = data_count(1) And &HF
            ' The send types map as follows: 0 is first send to one target, 1 is first send as a
            ' group send, 2 is a single resend and 3 is a group resend. The two-bit mask means
            ' exactly one branch always matches.
            If Send_type = 0 Then
                str.Append($"(首发，单发)发送序号：{Send_num};")
            ElseIf Send_type = 1 Then
                str.Append($"(首发，群发)发送序号：{Send_num};")
            ElseIf Send_type = 2 Then
                str.Append($"(重发，单发)发送序号：{Send_num};")
            ElseIf Send_type = 3 Then
                str.Append($"(重发，群发)发送序号：{Send_num};")
            End If
            ' This single call decodes all five control bytes, because each helper calls the next
            ' before returning.
            str = Relay_control_parameter1(data_count, str)
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str.ToString
    End Function
    ''' <summary>
    ''' Decodes byte 7 as four 2-bit fields, with the lowest bits first, for channels 1 to 4. Each
    ''' field value maps as follows: 0 means the channel is not controlled, 1 means output low, 2
    ''' means output high and 3 means toggle the level. For example, &amp;HE4 (binary 11100100)
    ''' gives channel 1 = 0, channel 2 = 1, channel 3 = 2 and channel 4 = 3.
    ''' </summary>
    Public Function Relay_control_parameter1(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try
            ' The masked result is stored as a String, and each Select Case compares it against
            ' integers through Visual Basic's implicit conversion. The mask keeps every field in
            ' the range 0-3, so one case always matches.
            Dim Parameter1 As String = data_count(7) And &H3
            Dim Parameter2 As String = (data_count(7) >> 2) And &H3
            Dim Parameter3 As String = (data_count(7) >> 4) And &H3
            Dim Parameter4 As String = (data_count(7) >> 6) And &H3
            Select Case Parameter1
                Case 0
                    str.Append($"参数1：编号1:不控制此通道;")
                Case 1
                    str.Append($"参数1：编号1:输出低电平;")
                Case 2
                    str.Append($"参数1：编号1:输出高电平;")
                Case 3
                    str.Append($"参数1：编号1:电平翻转;")
            End Select
            Select Case Parameter2
                Case 0
                    str.Append($"编号2:不控制此通道;")
                Case 1
                    str.Append($"编号2:输出低电平;")
                Case 2
                    str.Append($"编号2:输出高电平;")
                Case 3
                    str.Append($"编号2:电平翻转;")
            End Select
            Select Case Parameter3
                Case 0
                    str.Append($"编号3:不控制此通道;")
                Case 1
                    str.Append($"编号3:输出低电平;")
                Case 2
                    str.Append($"编号3:输出高电平;")
                Case 3
                    str.Append($"编号3:电平翻转;")
            End Select
            Select Case Parameter4
                Case 0
                    ' The text for the last channel of each byte ends with a space, which
                    ' separates this byte's group from the next in the output.
                    str.Append($"编号4:不控制此通道; ")
                Case 1
                    str.Append($"编号4:输出低电平; ")
                Case 2
                    str.Append($"编号4:输出高电平; ")
                Case 3
                    str.Append($"编号4:电平翻转; ")
            End Select
            ' The caller receives the builder only after the rest of the chain has run. If a later
            ' helper fails, the text appended up to that point is kept.
            str = Relay_control_parameter2(data_count, str)
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function
    ''' <summary>
    ''' The same 2-bit decoding is applied to byte 8, covering channels 5 to 8, and the "参数2" label
    ''' marks the start of this group.
    ''' </summary>
    Public Function Relay_control_parameter2(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try
            Dim Parameter1 As String = data_count(8) And &H3
            Dim Parameter2 As String = (data_count(8) >> 2) And &H3
            Dim Parameter3 As String = (data_count(8) >> 4) And &H3
            Dim Parameter4 As String = (data_count(8) >> 6) And &H3
            Select Case Parameter1
                Case 0
                    str.Append($"参数2：编号5:不控制此通道;")
                Case 1
                    str.Append($"参数2：编号5:输出低电平;")
                Case 2
                    str.Append($"参数2：编号5:输出高电平;")
                Case 3
                    str.Append($"参数2：编号5:电平翻转;")
            End Select
            Select Case Parameter2
                Case 0
                    str.Append($"编号6:不控制此通道;")
                Case 1
                    str.Append($"编号6:输出低电平;")
                Case 2
                    str.Append($"编号6:输出高电平;")
                Case 3
                    str.Append($"编号6:电平翻转;")
            End Select
            Select Case Parameter3
                Case 0
                    str.Append($"编号7:不控制此通道;")
                Case 1
                    str.Append($"编号7:输出低电平;")
                Case 2
                    str.Append($"编号7:输出高电平;")
                Case 3
                    str.Append($"编号7:电平翻转;")
            End Select
            Select Case Parameter4
                Case 0
                    str.Append($"编号8:不控制此通道; ")
                Case 1
                    str.Append($"编号8:输出低电平; ")
                Case 2
                    str.Append($"编号8:输出高电平; ")
                Case 3
                    str.Append($"编号8:电平翻转; ")
            End Select
            ' Continues the chain into byte 9.
            str = Relay_control_parameter3(data_count, str)
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Decodes byte 9 into channels 9 to 12, using the same field layout and value meanings as
    ''' Relay_control_parameter1.
    ''' </summary>
    Public Function Relay_control_parameter3(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try
            Dim Parameter1 As String = data_count(9) And &H3
            Dim Parameter2 As String = (data_count(9) >> 2) And &H3
            Dim Parameter3 As String = (data_count(9) >> 4) And &H3
            Dim Parameter4 As String = (data_count(9) >> 6) And &H3
            Select Case Parameter1
                Case 0
                    str.Append($"参数3：编号9:不控制此通道;")
                Case 1
                    str.Append($"参数3：编号9:输出低电平;")
                Case 2
                    str.Append($"参数3：编号9:输出高电平;")
                Case 3
                    str.Append($"参数3：编号9:电平翻转;")
            End Select
            Select Case Parameter2
                Case 0
                    str.Append($"编号10:不控制此通道;")
                Case 1
                    str.Append($"编号10:输出低电平;")
                Case 2
                    str.Append($"编号10:输出高电平;")
                Case 3
                    str.Append($"编号10:电平翻转;")
            End Select
            Select Case Parameter3
                Case 0
                    str.Append($"编号11:不控制此通道;")
                Case 1
                    str.Append($"编号11:输出低电平;")
                Case 2
                    str.Append($"编号11:输出高电平;")
                Case 3
                    str.Append($"编号11:电平翻转;")
            End Select
            Select Case Parameter4
                Case 0
                    str.Append($"编号12:不控制此通道; ")
                Case 1
                    str.Append($"编号12:输出低电平; ")
                Case 2
                    str.Append($"编号12:输出高电平; ")
                Case 3
                    str.Append($"编号12:电平翻转; ")
            End Select
            ' Continues the chain into byte 10.
            str = Relay_control_parameter4(data_count, str)
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Decodes byte 10 into channels 13 to 16, with the same two bits per channel starting from the
    ''' low bits.
    ''' </summary>
    Public Function Relay_control_parameter4(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try
            Dim Parameter1 As String = data_count(10) And &H3
            Dim Parameter2 As String = (data_count(10) >> 2) And &H3
            Dim Parameter3 As String = (data_count(10) >> 4) And &H3
            Dim Parameter4 As String = (data_count(10) >> 6) And &H3
            Select Case Parameter1
                Case 0
                    str.Append($"参数4：编号13:不控制此通道;")
                Case 1
                    str.Append($"参数4：编号13:输出低电平;")
                Case 2
                    str.Append($"参数4：编号13:输出高电平;")
                Case 3
                    str.Append($"参数4：编号13:电平翻转;")
            End Select
            Select Case Parameter2
                Case 0
                    str.Append($"编号14:不控制此通道;")
                Case 1
                    str.Append($"编号14:输出低电平;")
                Case 2
                    str.Append($"编号14:输出高电平;")
                Case 3
                    str.Append($"编号14:电平翻转;")
            End Select
            Select Case Parameter3
                Case 0
                    str.Append($"编号15:不控制此通道;")
                Case 1
                    str.Append($"编号15:输出低电平;")
                Case 2
                    str.Append($"编号15:输出高电平;")
                Case 3
                    str.Append($"编号15:电平翻转;")
            End Select
            Select Case Parameter4
                Case 0
                    str.Append($"编号16:不控制此通道; ")
                Case 1
                    str.Append($"编号16:输出低电平; ")
                Case 2
                    str.Append($"编号16:输出高电平; ")
                Case 3
                    str.Append($"编号16:电平翻转; ")
            End Select
            ' Continues the chain into the last byte, index 11.
            str = Relay_control_parameter5(data_count, str)
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function
    ''' <summary>
    ''' This is the end of the chain. It decodes byte 11 into channels 17 to 20 and calls no further
    ''' helper, so the relay text covers 20 channels in total.
    ''' </summary>
    Public Function Relay_control_parameter5(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try
            Dim Parameter1 As String = data_count(11) And &H3
            Dim Parameter2 As String = (data_count(11) >> 2) And &H3
            Dim Parameter3 As String = (data_count(11) >> 4) And &H3
            Dim Parameter4 As String = (data_count(11) >> 6) And &H3
            Select Case Parameter1
                Case 0
                    str.Append($"参数5：编号17:不控制此通道;")
                Case 1
                    str.Append($"参数5：编号17:输出低电平;")
                Case 2
                    str.Append($"参数5：编号17:输出高电平;")
                Case 3
                    str.Append($"参数5：编号17:电平翻转;")
            End Select
            Select Case Parameter2
                Case 0
                    str.Append($"编号18:不控制此通道;")
                Case 1
                    str.Append($"编号18:输出低电平;")
                Case 2
                    str.Append($"编号18:输出高电平;")
                Case 3
                    str.Append($"编号18:电平翻转;")
            End Select
            Select Case Parameter3
                Case 0
                    str.Append($"编号19:不控制此通道;")
                Case 1
                    str.Append($"编号19:输出低电平;")
                Case 2
                    str.Append($"编号19:输出高电平;")
                Case 3
                    str.Append($"编号19:电平翻转;")
            End Select
            ' Unlike the earlier groups, channel 20 has no trailing space, because nothing is
            ' appended after it.
            Select Case Parameter4
                Case 0
                    str.Append($"编号20:不控制此通道;")
                Case 1
                    str.Append($"编号20:输出低电平;")
                Case 2
                    str.Append($"编号20:输出高电平;")
                Case 3
                    str.Append($"编号20:电平翻转;")
            End Select
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        ' Returns the same builder instance it received, and every helper in the chain does the
        ' same.
        Return str
    End Function
    ''' <summary>
    ''' Decodes the header in the same way as Setting_relay_state, reading send type and sequence
    ''' number from byte 1. It then hands the builder to Set_relay_electric_control_parameter1 for
    ''' the rest of the frame. The dispatcher reaches this method only for command &amp;H22 when
    ''' index 4 equals 52.
    ''' </summary>
    Public Function Set_electric_state_relay(data_count() As Byte, ByRef CS_IO_List As List(Of String)) As String
        Dim str As New StringBuilder
        Try
            Dim Send_type As Byte = (data_count(1) >> 6) And &H3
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
            ' Whatever the helper returns becomes the result. If it throws, the header text
            ' appended above is still returned after the exception is logged.
            str = Set_relay_electric_control_parameter1(data_count, str)
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str.ToString
    End Function
End Class
