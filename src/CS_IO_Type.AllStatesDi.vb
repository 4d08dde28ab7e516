' Turns a status frame into readable text by reading bytes 8 to 13 of data_count, each as four
' 2-bit fields, and appending one Chinese label per field to a shared StringBuilder. Bytes 8 to 11
' give the detection mode (no control, key, PTR, dry contact) of DI numbers 1 to 16, and bytes 12
' and 13 give the action state (none, press/trigger, long press, long-press release) of DI numbers
' 1 to 8. The methods form a chain: each decodes its byte, then calls the next one with the same
' array and builder. So calling All_state_DI_input_detection_mode1 fills in the whole sequence in
' byte order, ending with All_DI_Input_detection_status3.
Imports System.Text
Partial Public Class CS_IO_Type

    ''' <summary>
    ''' Entry point of the chain; the caller gets back the builder it passed in, with text for every
    ''' byte from 8 onward appended to it.
    ''' </summary>
    Public Function All_state_DI_input_detection_mode1(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try
            ' Bit pairs are read lowest first, so DI 1 is bits 0-1 and DI 4 is bits 6-7. For
            ' example, a byte of 0xE4 (binary 11100100) gives 0, 1, 2 and 3, which means DI 1 has
            ' no control, DI 2 is key type, DI 3 is PTR and DI 4 is dry contact. The masked number
            ' is held as a String and compared with the integer cases through VB's implicit
            ' conversion.
            Dim DI_input_detecion_mode1_value1 As String = data_count(8) And &H3
            Dim DI_input_detecion_mode1_value2 As String = (data_count(8) >> 2) And &H3
            Dim DI_input_detecion_mode1_value3 As String = (data_count(8) >> 4) And &H3
            Dim DI_input_detecion_mode1_value4 As String = (data_count(8) >> 6) And &H3
            ' The &H3 mask limits every value to 0 to 3, and each Select has all four cases, so
            ' each field appends exactly one label. Only the first field of a byte carries the
            ' group heading.
            Select Case DI_input_detecion_mode1_value1
                Case 0
                    str.Append("DI输入检测模式1：DI编号1:此I/O没控制;")
                Case 1
                    str.Append("DI输入检测模式1：DI编号1:按键类型;")
                Case 2
                    str.Append("DI输入检测模式1：DI编号1:PTR类型;")
                Case 3
                    str.Append("DI输入检测模式1：DI编号1:干接点类型;")
            End Select
            Select Case DI_input_detecion_mode1_value2
                Case 0
                    str.Append("DI编号2:此I/O没控制;")
                Case 1
                    str.Append("DI编号2:按键类型;")
                Case 2
                    str.Append("DI编号2:PTR类型;")
                Case 3
                    str.Append("DI编号2:干接点类型;")
            End Select
            Select Case DI_input_detecion_mode1_value3
                Case 0
                    str.Append("DI编号3:此I/O没控制;")
                Case 1
                    str.Append("DI编号3:按键类型;")
                Case 2
                    str.Append("DI编号3:PTR类型;")
                Case 3
                    str.Append("DI编号3:干接点类型;")
            End Select
            Select Case DI_input_detecion_mode1_value4
                Case 0
                    ' Only the fourth field's labels end in a space, which separates one byte's
                    ' group of four from the next group in the text.
                    str.Append("DI编号4:此I/O没控制; ")
                Case 1
                    str.Append("DI编号4:按键类型; ")
                Case 2
                    str.Append("DI编号4:PTR类型; ")
                Case 3
                    str.Append("DI编号4:干接点类型; ")
            End Select
            ' Goes on to byte 9. The label order in the output therefore follows the byte order of
            ' the frame.
            str = All_state_DI_input_detection_mode2(data_count, str)
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Decodes byte 9 into the detection modes of DI 5 to 8, using the same bit layout as byte 8.
    ''' </summary>
    Public Function All_state_DI_input_detection_mode2(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try
            ' As in mode1, the lowest bit pair belongs to the lowest DI number of the group, here
            ' DI 5.
            Dim DI_input_detecion_mode2_value1 As String = data_count(9) And &H3
            Dim DI_input_detecion_mode2_value2 As String = (data_count(9) >> 2) And &H3
            Dim DI_input_detecion_mode2_value3 As String = (data_count(9) >> 4) And &H3
            Dim DI_input_detecion_mode2_value4 As String = (data_count(9) >> 6) And &H3
            Select Case DI_input_detecion_mode2_value1
                Case 0
                    str.Append("DI输入检测模式2：DI编号5:此I/O没控制;")
                Case 1
                    str.Append("DI输入检测模式2：DI编号5:按键类型;")
                Case 2
                    str.Append("DI输入检测模式2：DI编号5:PTR类型;")
                Case 3
                    str.Append("DI输入检测模式2：DI编号5:干接点类型;")
            End Select
            Select Case DI_input_detecion_mode2_value2
                Case 0
                    str.Append("DI编号6:此I/O没控制;")
                Case 1
                    str.Append("DI编号6:按键类型;")
                Case 2
                    str.Append("DI编号6:PTR类型;")
                Case 3
                    str.Append("DI编号6:干接点类型;")
            End Select
            Select Case DI_input_detecion_mode2_value3
                Case 0
                    str.Append("DI编号7:此I/O没控制;")
                Case 1
                    str.Append("DI编号7:按键类型;")
                Case 2
                    str.Append("DI编号7:PTR类型;")
                Case 3
                    str.Append("DI编号7:干接点类型;")
            End Select
            Select Case DI_input_detecion_mode2_value4
                Case 0
                    str.Append("DI编号8:此I/O没控制; ")
                Case 1
                    str.Append("DI编号8:按键类型; ")
                Case 2
                    str.Append("DI编号8:PTR类型; ")
                Case 3
                    str.Append("DI编号8:干接点类型; ")
            End Select
            ' The returned builder is the same object that was passed down, so reassigning str
            ' leaves it unchanged unless a later link returns Nothing.
            str = All_state_DI_input_detection_mode3(data_count, str)
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Decodes byte 10 into the detection modes of DI 9 to 12.
    ''' </summary>
    Public Function All_state_DI_input_detection_mode3(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try
            ' Fields again go from bits 0-1 (DI 9) up to bits 6-7 (DI 12).
            Dim DI_input_detecion_mode3_value1 As String = data_count(10) And &H3
            Dim DI_input_detecion_mode3_value2 As String = (data_count(10) >> 2) And &H3
            Dim DI_input_detecion_mode3_value3 As String = (data_count(10) >> 4) And &H3
            Dim DI_input_detecion_mode3_value4 As String = (data_count(10) >> 6) And &H3
            Select Case DI_input_detecion_mode3_value1
                Case 0
                    str.Append("DI输入检测模式3：DI编号9:此I/O没控制;")
                Case 1
                    str.Append("DI输入检测模式3：DI编号9:按键类型;")
                Case 2
                    str.Append("DI输入检测模式3：DI编号9:PTR类型;")
                Case 3
                    str.Append("DI输入检测模式3：DI编号9:干接点类型;")
            End Select
            Select Case DI_input_detecion_mode3_value2
                Case 0
                    str.Append("DI编号10:此I/O没控制;")
                Case 1
                    str.Append("DI编号10:按键类型;")
                Case 2
                    str.Append("DI编号10:PTR类型;")
                Case 3
                    str.Append("DI编号10:干接点类型;")
            End Select
            Select Case DI_input_detecion_mode3_value3
                Case 0
                    str.Append("DI编号11:此I/O没控制;")
                Case 1
                    str.Append("DI编号11:按键类型;")
                Case 2
                    str.Append("DI编号11:PTR类型;")
                Case 3
                    str.Append("DI编号11:干接点类型;")
            End Select
            Select Case DI_input_detecion_mode3_value4
                Case 0
                    str.Append("DI编号12:此I/O没控制; ")
                Case 1
                    str.Append("DI编号12:按键类型; ")
                Case 2
                    str.Append("DI编号12:PTR类型; ")
                Case 3
                    str.Append("DI编号12:干接点类型; ")
            End Select
            ' The return value is not assigned here. The text still ends up in str, because mode4
            ' and the links after it append to this same builder object.
            All_state_DI_input_detection_mode4(data_count, str)
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Decodes byte 11 into the detection modes of DI 13 to 16, the last of the mode bytes, then
    ''' passes on to the status bytes.
    ''' </summary>
    Public Function All_state_DI_input_detection_mode4(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try
            ' Same layout: bits 0-1 hold DI 13 and bits 6-7 hold DI 16.
            Dim DI_input_detecion_mode4_value1 As String = data_count(11) And &H3
            Dim DI_input_detecion_mode4_value2 As String = (data_count(11) >> 2) And &H3
            Dim DI_input_detecion_mode4_value3 As String = (data_count(11) >> 4) And &H3
            Dim DI_input_detecion_mode4_value4 As String = (data_count(11) >> 6) And &H3
            Select Case DI_input_detecion_mode4_value1
                Case 0
                    str.Append("DI输入检测模式4：DI编号13:此I/O没控制;")
                Case 1
                    str.Append("DI输入检测模式4：DI编号13:按键类型;")
                Case 2
                    str.Append("DI输入检测模式4：DI编号13:PTR类型;")
                Case 3
                    str.Append("DI输入检测模式4：DI编号13:干接点类型;")
            End Select
            Select Case DI_input_detecion_mode4_value2
                Case 0
                    str.Append("DI编号14:此I/O没控制;")
                Case 1
                    str.Append("DI编号14:按键类型;")
                Case 2
                    str.Append("DI编号14:PTR类型;")
                Case 3
                    str.Append("DI编号14:干接点类型;")
            End Select
            Select Case DI_input_detecion_mode4_value3
                Case 0
                    str.Append("DI编号15:此I/O没控制;")
                Case 1
                    str.Append("DI编号15:按键类型;")
                Case 2
                    str.Append("DI编号15:PTR类型;")
                Case 3
                    str.Append("DI编号15:干接点类型;")
            End Select
            Select Case DI_input_detecion_mode4_value4
                Case 0
                    str.Append("DI编号16:此I/O没控制; ")
                Case 1
                    str.Append("DI编号16:按键类型; ")
                Case 2
                    str.Append("DI编号16:PTR类型; ")
                Case 3
                    str.Append("DI编号16:干接点类型; ")
            End Select
            ' The status part of the frame starts here, at byte 12, and its numbering restarts at
            ' DI 1.
            str = All_DI_Input_detection_status1(data_count, str)
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Decodes byte 12 into the action state of DI 1 to 4. The same 2-bit values now mean something
    ''' different: 0 no action, 1 press or trigger, 2 long press, 3 long-press release.
    ''' </summary>
    Public Function All_DI_Input_detection_status1(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try
            ' For example, 0x09 (binary 00001001) gives DI 1 = 1 (press/trigger), DI 2 = 2 (long
            ' press), and DI 3 and DI 4 = 0 (no action).
            Dim DI_input_detecion_status1_value1 As String = data_count(12) And &H3
            Dim DI_input_detecion_status1_value2 As String = (data_count(12) >> 2) And &H3
            Dim DI_input_detecion_status1_value3 As String = (data_count(12) >> 4) And &H3
            Dim DI_input_detecion_status1_value4 As String = (data_count(12) >> 6) And &H3
            ' Only the first field carries the "DI输入检测状态1" heading, so the labels for DI 2 to 4 in
            ' the text depend on coming right after it.
            Select Case DI_input_detecion_status1_value1
                Case 0
                    str.Append("DI输入检测状态1：DI编号1:此I/O没动作;")
                Case 1
                    str.Append("DI输入检测状态1：DI编号1:点按/触发动作;")
                Case 2
                    str.Append("DI输入检测状态1：DI编号1:长按;")
                Case 3
                    str.Append("DI输入检测状态1：DI编号1:长按松开;")
            End Select
            Select Case DI_input_detecion_status1_value2
                Case 0
                    str.Append("DI编号2:此I/O没动作;")
                Case 1
                    str.Append("DI编号2:点按/触发动作;")
                Case 2
                    str.Append("DI编号2:长按;")
                Case 3
                    str.Append("DI编号2:长按松开;")
            End Select
            Select Case DI_input_detecion_status1_value3
                Case 0
                    str.Append("DI编号3:此I/O没动作;")
                Case 1
                    str.Append("DI编号3:点按/触发动作;")
                Case 2
                    str.Append("DI编号3:长按;")
                Case 3
                    str.Append("DI编号3:长按松开;")
            End Select
            Select Case DI_input_detecion_status1_value4
                Case 0
                    str.Append("DI编号4:此I/O没动作; ")
                Case 1
                    str.Append("DI编号4:点按/触发动作; ")
                Case 2
                    str.Append("DI编号4:长按; ")
                Case 3
                    str.Append("DI编号4:长按松开; ")
            End Select
            ' Goes on to byte 13, which holds the states of DI 5 to 8.
            str = All_DI_Input_detection_status2(data_count, str)
        Catch ex As Exception
            ' Logs the exception and returns the builder as far as it was filled; the Return
            ' inside the Catch gives the same result as the Return after End Try.
            AdminLog.ApplicationLog.WriteErrorLog(ex)
            Return str
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Decodes byte 13 into the action state of DI 5 to 8, using the same meanings as byte 12.
    ''' </summary>
    Public Function All_DI_Input_detection_status2(data_count() As Byte, str As StringBuilder) As StringBuilder
        Try
            ' Bits 0-1 hold DI 5 and bits 6-7 hold DI 8. A byte of 0xC0 marks only DI 8, as
            ' long-press release (3), and leaves DI 5 to 7 at 0 (no action).
            Dim DI_input_detecion_status2_value1 As String = data_count(13) And &H3
            Dim DI_input_detecion_status2_value2 As String = (data_count(13) >> 2) And &H3
            Dim DI_input_detecion_status2_value3 As String = (data_count(13) >> 4) And &H3
            Dim DI_input_detecion_status2_value4 As String = (data_count(13) >> 6) And &H3

            ' The heading is written only with DI 5, so it marks the start of the second status
            ' byte's group in the text.
            Select Case DI_input_detecion_status2_value1
                Case 0
                    str.Append("DI输入检测状态2：DI编号5:此I/O没动作;")
                Case 1
                    str.Append("DI输入检测状态2：DI编号5:点按/触发动作;")
                Case 2
                    str.Append("DI输入检测状态2：DI编号5:长按;")
                Case 3
                    str.Append("DI输入检测状态2：DI编号5:长按松开;")
            End Select
            Select Case DI_input_detecion_status2_value2
                Case 0
                    str.Append("DI编号6:此I/O没动作;")
                Case 1
                    str.Append("DI编号6:点按/触发动作;")
                Case 2
                    str.Append("DI编号6:长按;")
                Case 3
                    str.Append("DI编号6:长按松开;")
            End Select
            Select Case DI_input_detecion_status2_value3
                Case 0
                    str.Append("DI编号7:此I/O没动作;")
                Case 1
                    str.Append("DI编号7:点按/触发动作;")
                Case 2
                    str.Append("DI编号7:长按;")
                Case 3
                    str.Append("DI编号7:长按松开;")
            End Select
            Select Case DI_input_detecion_status2_value4
                Case 0
                    str.Append("DI编号8:此I/O没动作; ")
                Case 1
                    str.Append("DI编号8:点按/触发动作; ")
                Case 2
                    str.Append("DI编号8:长按; ")
                Case 3
                    str.Append("DI编号8:长按松开; ")
            End Select
            ' Hands the same array and builder on to All_DI_Input_detection_status3, keeping the
            ' chain going in byte order.
            str = All_DI_Input_detection_status3(data_count, str)
        Catch ex As Exception
            ' A failure from here onward, including one in the next link, is logged without losing
            ' the text already in the builder.
            AdminLog.ApplicationLog.WriteErrorLog(ex)
            Return str
        End Try
        Return str
    End Function


End Class
