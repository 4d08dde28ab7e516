' Turns a received DO command frame, given as a byte array, into one summary string of Chinese
' labels. Set_D0_state and Set_D0_electric_state first decode the send type and sequence number
' from byte 1. They then pass one StringBuilder down a chain of helpers, each of which appends its
' labels, calls the next helper and returns the builder. The D0_control_parameters1 to 4 chain
' reads bytes 7 to 10 in that order, and each byte holds four 2-bit channel codes starting from
' the low bits. Every method catches and logs its own exceptions, so a short array yields the text
' built so far instead of an error.
Imports deviceparsingdatalog.AdminLog
Imports System.Text

Partial Public Class CS_IO_Type
    ''' <summary>
    ''' Builds the summary for a DO control frame and does not read or write CS_IO_List. The header
    ''' is written before any parameter byte is read, so the text always starts with send type and
    ''' sequence number.
    ''' </summary>
    Public Function Set_D0_state(ByVal data_count() As Byte, ByRef CS_IO_List As List(Of String)) As String
        Dim sb As New System.Text.StringBuilder
        Try
            '编号1
            Dim Send_type As Byte = (data_count(1) >> 6) And &H3
            ' Only the low four bits form the sequence number, so it ranges from 0 to 15 and bits
            ' 4 and 5 are not read. For &HC5 this gives 5, which produces "(重发，群发)发送序号：5;".
            Dim Send_num As Byte = data_count(1) And &HF
            ' Send_type is masked to two bits, so exactly one of these four branches always
            ' matches.
            If Send_type = 0 Then
                sb.Append(String.Format("(首发，单发)发送序号：{0};", Send_num))
            ElseIf Send_type = 1 Then
                sb.Append(String.Format("(首发，群发)发送序号：{0};", Send_num))
            ElseIf Send_type = 2 Then
                sb.Append(String.Format("(重发，单发)发送序号：{0};", Send_num))
            ElseIf Send_type = 3 Then
                sb.Append(String.Format("(重发，群发)发送序号：{0};", Send_num))
            End If
            ' The helper appends to the builder it is given and returns it. After this call, sb
            ' holds the header followed by all four parameter groups.
            sb = D0_control_parameters1(data_count, sb)

        Catch ex As Exception
            ' A failure is logged and the text built so far is still returned. If byte 1 is
            ' missing, that text is empty.
            ApplicationLog.WriteErrorLog(ex)
        End Try
        Return (sb.ToString)
    End Function

#Region "DO控制参数"
    '控制参数1
    Public Function D0_control_parameters1(ByVal data_count() As Byte, ByVal str As StringBuilder) As StringBuilder
        Dim DO_wait As String
        Dim DO_dnd As String
        Dim DO_clear As String
        Dim DO_room_status As String
        Try
            ' Byte 7 packs four channels of two bits each, lowest bits first: WAIT in bits 0-1,
            ' DND in 2-3, CLEAR in 4-5 and ROOM_STATUS in 6-7. For &H1B this gives WAIT 3, DND 2,
            ' CLEAR 1 and ROOM_STATUS 0.
            DO_wait = data_count(7) And &H3
            DO_dnd = (data_count(7) >> 2) And &H3
            DO_clear = (data_count(7) >> 4) And &H3
            DO_room_status = (data_count(7) >> 6) And &H3
            ' Every channel in this file uses the same code mapping: 0 leaves the channel
            ' uncontrolled, 1 outputs low level, 2 outputs high level and 3 toggles the output.
            ' Only the first channel of each byte carries the "参数N：" prefix, which marks where
            ' each parameter byte begins in the text.
            Select Case DO_wait
                Case 0
                    str.Append("参数1：DO_WAIT:不控制此通道;")
                Case 1
                    str.Append("参数1：DO_WAIT:输出低电平;")
                Case 2
                    str.Append("参数1：DO_WAIT:输出高电平;")
                Case 3
                    str.Append("参数1：DO_WAIT:输出翻转;")
            End Select
            Select Case DO_dnd
                Case 0
                    str.Append("DO_DND:不控制此通道;")
                Case 1
                    str.Append("DO_DND:输出低电平;")
                Case 2
                    str.Append("DO_DND:输出高电平;")
                Case 3
                    str.Append("DO_DND:输出翻转;")
            End Select
            Select Case DO_clear
                Case 0
                    str.Append("DO_CLEAR:不控制此通道;")
                Case 1
                    str.Append("DO_CLEAR:输出低电平;")
                Case 2
                    str.Append("DO_CLEAR:输出高电平;")
                Case 3
                    str.Append("DO_CLEAR:输出翻转;")
            End Select
            Select Case DO_room_status
                Case 0
                    str.Append("DO_ROOM_STATUS:不控制此通道;")
                Case 1
                    str.Append("DO_ROOM_STATUS:输出低电平;")
                Case 2
                    str.Append("DO_ROOM_STATUS:输出高电平;")
                Case 3
                    str.Append("DO_ROOM_STATUS:输出翻转;")
            End Select
            ' The call sits inside the Try, so a failure while reading byte 7 skips parameters 2
            ' to 4. A failure inside the callee is logged there and does not reach this Catch.
            str = D0_control_parameters2(data_count, str)
        Catch ex As Exception
            ' Logging here instead of rethrowing lets Set_D0_state still return its header text
            ' when byte 7 is missing.
            ApplicationLog.WriteErrorLog(ex)
        End Try

        Return str
    End Function

    '控制参数2
    Public Function D0_control_parameters2(ByVal data_count() As Byte, ByVal str As StringBuilder) As StringBuilder
        Dim DO_checkout As String
        Dim DO_number6 As String
        Dim DO_number7 As String
        Dim DO_number8 As String
        Try
            ' Byte 8 uses the same two-bit layout: CHECKOUT in bits 0-1, then numbered channels 6,
            ' 7 and 8 in the higher pairs.
            DO_checkout = data_count(8) And &H3
            DO_number6 = (data_count(8) >> 2) And &H3
            DO_number7 = (data_count(8) >> 4) And &H3
            DO_number8 = (data_count(8) >> 6) And &H3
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
                    str.Append("编号6:不控制此通道;")
                Case 1
                    str.Append("编号6:输出低电平;")
                Case 2
                    str.Append("编号6:输出高电平;")
                Case 3
                    str.Append("编号6:输出翻转;")
            End Select
            Select Case DO_number7
                Case 0
                    str.Append("编号7:不控制此通道;")
                Case 1
                    str.Append("编号7:输出低电平;")
                Case 2
                    str.Append("编号7:输出高电平;")
                Case 3
                    str.Append("编号7:输出翻转;")
            End Select
            Select Case DO_number8
                Case 0
                    str.Append("编号8:不控制此通道;")
                Case 1
                    str.Append("编号8:输出低电平;")
                Case 2
                    str.Append("编号8:输出高电平;")
                Case 3
                    str.Append("编号8:输出翻转;")
            End Select
            ' Passes the builder on to byte 9. This happens only if all four reads from byte 8
            ' succeeded.
            str = D0_control_parameters3(data_count, str)
        Catch ex As Exception
            ApplicationLog.WriteErrorLog(ex)
        End Try

        Return str
    End Function

    '控制参数3
    Public Function D0_control_parameters3(ByVal data_count() As Byte, ByVal str As StringBuilder) As StringBuilder
        Dim DO_number9 As String
        Dim DO_number10 As String
        Dim DO_number11 As String
        Dim DO_number12 As String
        Try
            ' Byte 9 carries numbered channels 9 to 12, lowest bits first. For example, &HE4
            ' (binary 11100100) gives 9 = 0, 10 = 1, 11 = 2 and 12 = 3.
            DO_number9 = data_count(9) And &H3
            DO_number10 = (data_count(9) >> 2) And &H3
            DO_number11 = (data_count(9) >> 4) And &H3
            DO_number12 = (data_count(9) >> 6) And &H3
            Select Case DO_number9
                Case 0
                    str.Append("参数3：编号9:不控制此通道;")
                Case 1
                    str.Append("参数3：编号9:输出低电平;")
                Case 2
                    str.Append("参数3：编号9:输出高电平;")
                Case 3
                    str.Append("参数3：编号9:输出翻转;")
            End Select
            Select Case DO_number10
                Case 0
                    str.Append("编号10:不控制此通道;")
                Case 1
                    str.Append("编号10:输出低电平;")
                Case 2
                    str.Append("编号10:输出高电平;")
                Case 3
                    str.Append("编号10:输出翻转;")
            End Select
            Select Case DO_number11
                Case 0
                    str.Append("编号11:不控制此通道;")
                Case 1
                    str.Append("编号11:输出低电平;")
                Case 2
                    str.Append("编号11:输出高电平;")
                Case 3
                    str.Append("编号11:输出翻转;")
            End Select
            Select Case DO_number12
                Case 0
                    str.Append("编号12:不控制此通道; ")
                Case 1
                    str.Append("编号12:输出低电平; ")
                Case 2
                    str.Append("编号12:输出高电平; ")
                Case 3
                    str.Append("编号12:输出翻转; ")
            End Select
            ' Byte 10 is decoded next. Labels appended by that call follow the channel 12 label.
            str = D0_control_parameters4(data_count, str)

        Catch ex As Exception
            ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function

    '控制参数4
    Public Function D0_control_parameters4(ByVal data_count() As Byte, ByVal str As StringBuilder) As StringBuilder
        Dim DO_number13 As String
        Dim DO_number14 As String
        Dim DO_number15 As String
        Dim DO_number16 As String
        Try
            ' Byte 10 carries numbered channels 13 to 16 and ends the chain. This method calls no
            ' further helper, so no byte past index 10 is read.
            DO_number13 = data_count(10) And &H3
            DO_number14 = (data_count(10) >> 2) And &H3
            DO_number15 = (data_count(10) >> 4) And &H3
            DO_number16 = (data_count(10) >> 6) And &H3
            Select Case DO_number13
                Case 0
                    str.Append("参数4：编号13:不控制此通道;")
                Case 1
                    str.Append("参数4：编号13:输出低电平;")
                Case 2
                    str.Append("参数4：编号13:输出高电平;")
                Case 3
                    str.Append("参数4：编号13:输出翻转;")
            End Select
            Select Case DO_number14
                Case 0
                    str.Append("编号14:不控制此通道;")
                Case 1
                    str.Append("编号14:输出低电平;")
                Case 2
                    str.Append("编号14:输出高电平;")
                Case 3
                    str.Append("编号14:输出翻转;")
            End Select
            Select Case DO_number15
                Case 0
                    str.Append("编号15:不控制此通道;")
                Case 1
                    str.Append("编号15:输出低电平;")
                Case 2
                    str.Append("编号15:输出高电平;")
                Case 3
                    str.Append("编号15:输出翻转;")
            End Select
            Select Case DO_number16
                Case 0
                    str.Append("编号16:不控制此通道;")
                Case 1
                    str.Append("编号16:输出低电平;")
                Case 2
                    str.Append("编号16:输出高电平;")
                Case 3
                    str.Append("编号16:输出翻转;")
            End Select

        Catch ex As Exception
            ApplicationLog.WriteErrorLog(ex)
        End Try
        ' Returns the builder it received, now holding all channel labels. After an exception it
        ' holds whatever was appended before the failing read.
        Return str
    End Function
#End Region
#Region "设置DO0电平状态"
    ''' <summary>
    ''' Decodes the same header as Set_D0_state, then continues with DO_electric_control_parameters1
    ''' instead of the D0_control_parameters chain. CS_IO_List is again not used.
    ''' </summary>
    Public Function Set_D0_electric_state(ByVal data_count() As Byte, ByRef CS_IO_List As List(Of String)) As String
        Dim sb As New System.Text.StringBuilder
        Try
            '编号1
            Dim Send_type As Byte = (data_count(1) >> 6) And &H3
            Dim Send_num As Byte = data_count(1) And &HF

            If Send_type = 0 Then
                sb.Append(String.Format("(首发，单发)发送序号：{0};", Send_num))
            ElseIf Send_type = 1 Then
                sb.Append(String.Format("(首发，群发)发送序号：{0};", Send_num))
            ElseIf Send_type = 2 Then
                sb.Append(String.Format("(重发，单发)发送序号：{0};", Send_num))
            ElseIf Send_type = 3 Then
                sb.Append(String.Format("(重发，群发)发送序号：{0};", Send_num))
            End If
            ' The builder returns from the electric chain with byte 7 and the following bytes
            ' appended after the header.
            sb = DO_electric_control_parameters1(data_count, sb)
        Catch ex As Exception
            ApplicationLog.WriteErrorLog(ex)
        End Try
        ' If an exception occurred, it was logged above and this still returns the partial text.
        Return sb.ToString
    End Function
    ''DO控制参数1
    Public Function DO_electric_control_parameters1(ByVal data_count() As Byte, ByVal str As StringBuilder) As StringBuilder
        Dim DO_electric_wait As String
        Dim DO_electric_dnd As String
        Dim DO_electric_clear As String
        Dim DO_electric_room_status As String
        Try
            ' Byte 7 is decoded with the same layout, codes and labels as in
            ' D0_control_parameters1, so both chains produce the same text for this byte.
            DO_electric_wait = data_count(7) And &H3
            '设置DO的电平状态
            DO_electric_dnd = (data_count(7) >> 2) And &H3
            DO_electric_clear = (data_count(7) >> 4) And &H3
            DO_electric_room_status = (data_count(7) >> 6) And &H3
            Select Case DO_electric_wait
                Case 0
                    str.Append("参数1：DO_WAIT:不控制此通道;")
                Case 1
                    str.Append("参数1：DO_WAIT:输出低电平;")
                Case 2
                    str.Append("参数1：DO_WAIT:输出高电平;")
                Case 3
                    str.Append("参数1：DO_WAIT:输出翻转;")
            End Select
            Select Case DO_electric_dnd
                Case 0
                    str.Append("DO_DND:不控制此通道;")
                Case 1
                    str.Append("DO_DND:输出低电平;")
                Case 2
                    str.Append("DO_DND:输出高电平;")
                Case 3
                    str.Append("DO_DND:输出翻转;")
            End Select
            Select Case DO_electric_clear
                Case 0
                    str.Append("DO_CLEAR:不控制此通道;")
                Case 1
                    str.Append("DO_CLEAR:输出低电平;")
                Case 2
                    str.Append("DO_CLEAR:输出高电平;")
                Case 3
                    str.Append("DO_CLEAR:输出翻转;")
            End Select
            Select Case DO_electric_room_status
                Case 0
                    str.Append("DO_ROOM_STATUS:不控制此通道; ")
                Case 1
                    str.Append("DO_ROOM_STATUS:输出低电平; ")
                Case 2
                    str.Append("DO_ROOM_STATUS:输出高电平; ")
                Case 3
                    str.Append("DO_ROOM_STATUS:输出翻转; ")
            End Select
            ' Passes the builder on to DO_electric_control_parameters2 for the following bytes.
            ' Anything it appends comes after the ROOM_STATUS label.
            str = DO_electric_control_parameters2(data_count, str)
        Catch ex As Exception
            ApplicationLog.WriteErrorLog(ex)
        End Try
        ' The builder goes back to Set_D0_electric_state, which converts it into the final string.
        Return str
    End Function

#End Region

End Class
