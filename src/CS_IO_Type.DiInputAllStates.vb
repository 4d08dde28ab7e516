' Decodes one device reply frame, given as a byte array, into Chinese status text.
' Restore_all_States reads the send type and sequence number from byte 1. All_state puts byte 7's
' result code into the caller's list and passes the same StringBuilder on to
' All_state_DI_input_detection_mode1. The DI methods here form a fixed chain in which each decodes
' its own bytes and then calls the next: detection modes 3 and 4 (bytes 9–10), trigger levels 1–4
' (bytes 11–14), debounce times (bytes 15–30) and thresholds (bytes 31–34). Every method catches
' and logs its own exceptions, so a short array ends the chain at that point and the text gathered
' so far is still returned.
Imports System.Text
Imports System.Data.SQLite

Partial Public Class CS_IO_Type

    ''' <summary>
    ''' Byte 9 holds four 2-bit fields, lowest pair first, for DI 9 to 12: 0 means the I/O is not
    ''' controlled, 1 is key type, 2 is PTR type and 3 is dry-contact type.
    ''' </summary>
    Public Function DI_Input_detection_mode3(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try

            ' Each field is masked to 0–3 and kept as text, and Select Case converts it back for
            ' comparison; for example, byte 0xE4 (11100100) yields 0, 1, 2 and 3, so DI9 is
            ' uncontrolled, DI10 key, DI11 PTR and DI12 dry contact.
            Dim mode3_1 As String = data_count(9) And &H3
            Dim mode3_2 As String = (data_count(9) >> 2) And &H3
            Dim mode3_3 As String = (data_count(9) >> 4) And &H3
            Dim mode3_4 As String = (data_count(9) >> 6) And &H3
            ' The four cases cover every possible 2-bit value, so each DI in this group always
            ' gets exactly one entry.
            Select Case mode3_1
                Case 0
                    ' Only the first DI's entry carries the group label; the later DIs in the
                    ' group follow it without one.
                    str.Append("DI输入检测模式3：DI编号9:此I/O没控制;")
                Case 1
                    str.Append("DI输入检测模式3：DI编号9:按键类型;")
                Case 2
                    str.Append("DI输入检测模式3：DI编号9:PTR类型;")
                Case 3
                    str.Append("DI输入检测模式3：DI编号9:干接点类型;")
            End Select
            Select Case mode3_2
                Case 0
                    str.Append("DI编号10:此I/O没控制;")
                Case 1
                    str.Append("DI编号10:按键类型;")
                Case 2
                    str.Append("DI编号10:PTR类型;")
                Case 3
                    str.Append("DI编号10:干接点类型;")
            End Select
            Select Case mode3_3
                Case 0
                    str.Append("DI编号11:此I/O没控制;")
                Case 1
                    str.Append("DI编号11:按键类型;")
                Case 2
                    str.Append("DI编号11:PTR类型;")
                Case 3
                    str.Append("DI编号11:干接点类型;")
            End Select
            Select Case mode3_4
                Case 0
                    ' The last field of each group ends with "; " plus a space, which separates
                    ' this group from the next method's output.
                    str.Append("DI编号12:此I/O没控制; ")
                Case 1
                    str.Append("DI编号12:按键类型; ")
                Case 2
                    str.Append("DI编号12:PTR类型; ")
                Case 3
                    str.Append("DI编号12:干接点类型; ")
            End Select
            ' The return value is dropped, but mode4 appends to the same builder instance, so its
            ' text still reaches the caller.
            DI_Input_detection_mode4(data_count, str)
        Catch ex As Exception
            ' After logging, control falls through to the return, so the caller gets the partial
            ' text and no sign of the failure.
            deviceparsingdatalog.AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Byte 10 is decoded the same way for DI 13 to 16, and the builder is then handed to the
    ''' trigger-level chain.
    ''' </summary>
    Public Function DI_Input_detection_mode4(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try

            Dim mode4_1 As String = data_count(10) And &H3
            Dim mode4_2 As String = (data_count(10) >> 2) And &H3
            Dim mode4_3 As String = (data_count(10) >> 4) And &H3
            Dim mode4_4 As String = (data_count(10) >> 6) And &H3
            Select Case mode4_1
                Case 0
                    str.Append("DI输入检测模式4：DI编号13:此I/O没控制;")
                Case 1
                    str.Append("DI输入检测模式4：DI编号13:按键类型;")
                Case 2
                    str.Append("DI输入检测模式4：DI编号13:PTR类型;")
                Case 3
                    str.Append("DI输入检测模式4：DI编号13:干接点类型;")
            End Select
            Select Case mode4_2
                Case 0
                    str.Append("DI编号14:此I/O没控制;")
                Case 1
                    str.Append("DI编号14:按键类型;")
                Case 2
                    str.Append("DI编号14:PTR类型;")
                Case 3
                    str.Append("DI编号14:干接点类型;")
            End Select
            Select Case mode4_3
                Case 0
                    str.Append("DI编号15:此I/O没控制;")
                Case 1
                    str.Append("DI编号15:按键类型;")
                Case 2
                    str.Append("DI编号15:PTR类型;")
                Case 3
                    str.Append("DI编号15:干接点类型;")
            End Select
            Select Case mode4_4
                Case 0
                    str.Append("DI编号16:此I/O没控制; ")
                Case 1
                    str.Append("DI编号16:按键类型; ")
                Case 2
                    str.Append("DI编号16:PTR类型; ")
                Case 3
                    str.Append("DI编号16:干接点类型; ")
            End Select
            str = DI_indicates_input_trigger_level1(data_count, str)
        Catch ex As Exception
            deviceparsingdatalog.AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Byte 11 holds trigger levels for DI 1 to 4 as 2-bit fields: 0 means not controlled, 1 low
    ''' level, 2 high level. A field value of 3 has no case, so that DI gets no text at all.
    ''' </summary>
    Public Function DI_indicates_input_trigger_level1(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try

            ' Example: byte 0x1B (00011011) gives fields 3, 2, 1 and 0, so DI1 is skipped, DI2 is
            ' high, DI3 is low and DI4 is not controlled.
            Dim level_1 As String = data_count(11) And &H3
            Dim level_2 As String = (data_count(11) >> 2) And &H3
            Dim level_3 As String = (data_count(11) >> 4) And &H3
            Dim level_4 As String = (data_count(11) >> 6) And &H3
            Select Case level_1
                Case 0
                    str.Append("DI输入触发电平1：DI编号1:不控制此I/O;")
                Case 1
                    str.Append("DI输入触发电平1：DI编号1:触发电平为低;")
                Case 2
                    str.Append("DI输入触发电平1：DI编号1:触发电平为高;")
            End Select
            Select Case level_2
                Case 0
                    str.Append("DI编号2:不控制此I/O;")
                Case 1
                    str.Append("DI编号2:触发电平为低;")
                Case 2
                    str.Append("DI编号2:触发电平为高;")
            End Select
            Select Case level_3
                Case 0
                    str.Append("DI编号3:不控制此I/O;")
                Case 1
                    str.Append("DI编号3:触发电平为低;")
                Case 2
                    str.Append("DI编号3:触发电平为高;")
            End Select
            Select Case level_4
                Case 0
                    str.Append("DI编号4:不控制此I/O; ")
                Case 1
                    str.Append("DI编号4:触发电平为低; ")
                Case 2
                    str.Append("DI编号4:触发电平为高; ")
            End Select


            ' The nested call happens inside this Try, so if a later method fails, the error is
            ' caught and logged there and never reaches this handler.
            str = DI_indicates_input_trigger_level2(data_count, str)
        Catch ex As Exception
            deviceparsingdatalog.AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Byte 12 covers DI 5 to 8 with the same encoding, including the silent skip for value 3.
    ''' </summary>
    Public Function DI_indicates_input_trigger_level2(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try

            Dim level_1 As String = data_count(12) And &H3
            Dim level_2 As String = (data_count(12) >> 2) And &H3
            Dim level_3 As String = (data_count(12) >> 4) And &H3
            Dim level_4 As String = (data_count(12) >> 6) And &H3
            Select Case level_1
                Case 0
                    str.Append("DI输入触发电平2：DI编号5:不控制此I/O;")
                Case 1
                    str.Append("DI输入触发电平2：DI编号5:触发电平为低;")
                Case 2
                    str.Append("DI输入触发电平2：DI编号5:触发电平为高;")
            End Select
            Select Case level_2
                Case 0
                    str.Append("DI编号6:不控制此I/O;")
                Case 1
                    str.Append("DI编号6:触发电平为低;")
                Case 2
                    str.Append("DI编号6:触发电平为高;")
            End Select
            Select Case level_3
                Case 0
                    str.Append("DI编号7:不控制此I/O;")
                Case 1
                    str.Append("DI编号7:触发电平为低;")
                Case 2
                    str.Append("DI编号7:触发电平为高;")
            End Select
            Select Case level_4
                Case 0
                    str.Append("DI编号8:不控制此I/O; ")
                Case 1
                    str.Append("DI编号8:触发电平为低; ")
                Case 2
                    str.Append("DI编号8:触发电平为高; ")
            End Select


            str = DI_indicates_input_trigger_level3(data_count, str)
        Catch ex As Exception
            deviceparsingdatalog.AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Byte 13 covers DI 9 to 12 with the same encoding.
    ''' </summary>
    Public Function DI_indicates_input_trigger_level3(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try

            Dim level_1 As String = data_count(13) And &H3
            Dim level_2 As String = (data_count(13) >> 2) And &H3
            Dim level_3 As String = (data_count(13) >> 4) And &H3
            Dim level_4 As String = (data_count(13) >> 6) And &H3
            Select Case level_1
                Case 0
                    str.Append("DI输入触发电平3：DI编号9:不控制此I/O;")
                Case 1
                    str.Append("DI输入触发电平3：DI编号9:触发电平为低;")
                Case 2
                    str.Append("DI输入触发电平3：DI编号9:触发电平为高;")
            End Select
            Select Case level_2
                Case 0
                    str.Append("DI编号10:不控制此I/O;")
                Case 1
                    str.Append("DI编号10:触发电平为低;")
                Case 2
                    str.Append("DI编号10:触发电平为高;")
            End Select
            Select Case level_3
                Case 0
                    str.Append("DI编号11:不控制此I/O;")
                Case 1
                    str.Append("DI编号11:触发电平为低;")
                Case 2
                    str.Append("DI编号11:触发电平为高;")
            End Select
            Select Case level_4
                Case 0
                    str.Append("DI编号12:不控制此I/O; ")
                Case 1
                    str.Append("DI编号12:触发电平为低; ")
                Case 2
                    str.Append("DI编号12:触发电平为高; ")
            End Select


            str = DI_indicates_input_trigger_level4(data_count, str)
        Catch ex As Exception
            deviceparsingdatalog.AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Byte 14 covers DI 13 to 16, and the builder then moves on to the debounce times.
    ''' </summary>
    Public Function DI_indicates_input_trigger_level4(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try

            Dim level_1 As String = data_count(14) And &H3
            Dim level_2 As String = (data_count(14) >> 2) And &H3
            Dim level_3 As String = (data_count(14) >> 4) And &H3
            Dim level_4 As String = (data_count(14) >> 6) And &H3
            Select Case level_1
                Case 0
                    str.Append("DI输入触发电平4：DI编号13:不控制此I/O;")
                Case 1
                    str.Append("DI输入触发电平4：DI编号13:触发电平为低;")
                Case 2
                    str.Append("DI输入触发电平4：DI编号13:触发电平为高;")
            End Select
            Select Case level_2
                Case 0
                    str.Append("DI编号14:不控制此I/O;")
                Case 1
                    str.Append("DI编号14:触发电平为低;")
                Case 2
                    str.Append("DI编号14:触发电平为高;")
            End Select
            Select Case level_3
                Case 0
                    str.Append("DI编号15:不控制此I/O;")
                Case 1
                    str.Append("DI编号15:触发电平为低;")
                Case 2
                    str.Append("DI编号15:触发电平为高;")
            End Select
            Select Case level_4
                Case 0
                    str.Append("DI编号16:不控制此I/O; ")
                Case 1
                    str.Append("DI编号16:触发电平为低; ")
                Case 2
                    str.Append("DI编号16:触发电平为高; ")
            End Select
            str = DI_Enter_the_time_detecting_chattering1(data_count, str)
        Catch ex As Exception
            deviceparsingdatalog.AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Sixteen debounce values, one byte each, are read from bytes 15 through 30.
    ''' </summary>
    Public Function DI_Enter_the_time_detecting_chattering1(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try
            ' n starts at 15 and rises with i, so entry i reads byte 14 + i: entry 1 reads byte 15
            ' and entry 16 reads byte 30.
            Dim n As Integer = 15
            For i As Integer = 1 To 16
                Dim detectingchattering As Integer = data_count(n)
                n = n + 1
                ' The printed number is the raw byte times 100, followed by a fixed "(10ms)"
                ' label; for example, a byte of 3 prints "300(10ms)".
                str.Append(String.Format("DI输入检测消抖时间{0}:{1}(10ms); ", i, detectingchattering * 100))
            Next
            str = DI_time_detecting_chattering_threshold_value(data_count, str)
        Catch ex As Exception
            deviceparsingdatalog.AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function
    ''' <summary>
    ''' This is the end of the chain, and it reads up to index 34, so the array needs at least 35
    ''' bytes. With a shorter array the index error is logged here and no threshold text is added.
    ''' </summary>
    Public Function DI_time_detecting_chattering_threshold_value(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try
            ' Min comes from bytes 31 and 32 and max from bytes 33 and 34, each big-endian, so
            ' bytes 1 and 44 print as 300.
            str.Append(String.Format("阈值min:{0},阈值max:{1};", data_count(31) * 256 + data_count(32), data_count(33) * 256 + data_count(34)))
        Catch ex As Exception
            deviceparsingdatalog.AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function

#Region "load all states"
    ''' <summary>
    ''' This is the entry point. It builds a new StringBuilder, returns it as a string, and reports
    ''' the result code through CS_IO_List rather than in the returned text.
    ''' </summary>
    Public Function Restore_all_States(data_count() As Byte, ByRef CS_IO_List As List(Of String)) As String
        Dim str As New StringBuilder
        Try
            ' The top two bits of byte 1 give the send type, first send or resend combined with
            ' single or group send, and the low four bits give the sequence number. For example,
            ' 0x85 (10000101) gives type 2 (resend, single) and number 5.
            Dim Send_type As Byte = (data_count(1) >> 6) And &H3
            ' Bits 4 and 5 of byte 1 belong to neither field and are ignored.
            Dim Send_num As Byte = data_count(1) And &HF
            ' Send_type can only be 0 to 3 after the mask, so exactly one header branch always
            ' runs.
            If Send_type = 0 Then
                str.Append(String.Format("(首发，单发)发送序号：{0};", Send_num))
            ElseIf Send_type = 1 Then
                str.Append(String.Format("(首发，群发)发送序号：{0};", Send_num))
            ElseIf Send_type = 2 Then
                str.Append(String.Format("(重发，单发)发送序号：{0};", Send_num))
            ElseIf Send_type = 3 Then
                str.Append(String.Format("(重发，群发)发送序号：{0};", Send_num))
            End If
            ' Header text comes first in the builder; everything decoded later is appended after
            ' it.
            str = All_state(data_count, str, CS_IO_List)
        Catch ex As Exception
            deviceparsingdatalog.AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str.ToString()
    End Function
    ''' <summary>
    ''' The result code goes into the list, not the builder, so the returned text never includes it.
    ''' </summary>
    Public Function All_state(data_count() As Byte, str As StringBuilder, ByRef CS_IO_List As List(Of String)) As StringBuilder
        Try
            ' Byte 7 codes 0 to 6 and 240 each add one message to the list; any other code adds
            ' nothing, and decoding still continues.
            Select Case data_count(7)
                Case 0
                    CS_IO_List.Add("查询成功;")
                Case 1
                    CS_IO_List.Add("继电器执行成功;")
                Case 2
                    CS_IO_List.Add("继电器电动执行成功;")
                Case 3
                    CS_IO_List.Add("DO执行成功;")
                Case 4
                    CS_IO_List.Add("DO电动执行成功;")
                Case 5
                    CS_IO_List.Add("DI执行成功;")
                Case 6
                    CS_IO_List.Add("设置RTC时间成功;")
                Case 240
                    CS_IO_List.Add("数据格式不对;")
            End Select
            ' A null CS_IO_List throws at Add, before this line runs, so only the send header is
            ' returned in that case.
            str = All_state_DI_input_detection_mode1(data_count, str)
        Catch ex As Exception
            deviceparsingdatalog.AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function


#End Region
End Class
