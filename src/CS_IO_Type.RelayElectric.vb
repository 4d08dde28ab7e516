' Turns a received relay-control frame into readable Chinese text by appending to a
' caller-supplied StringBuilder. Bytes 7 through 12 each hold four 2-bit relay modes, which gives
' 24 channels, and the 20 big-endian words that follow hold motion times. Control runs as a fixed
' chain: parameter1 decodes byte 7 and calls parameter2, and so on through parameter6, which calls
' Set_relay_electric_Time. Every stage appends in place to the same builder and returns it. Each
' stage logs its own exceptions, so a short array ends the text wherever the failing index falls.
Imports deviceparsingdatalog.AdminLog
Partial Public Class CS_IO_Type
    ''' <summary>
    ''' Entry point of the chain, so callers normally call only this one. It decodes channels 1–4
    ''' from byte 7, then hands the same array and builder to parameter2. It returns the builder
    ''' after every later stage has finished or failed.
    ''' </summary>
    Public Function Set_relay_electric_control_parameter1(ByVal data_count() As Byte, ByVal str As System.Text.StringBuilder) As System.Text.StringBuilder
        Try
            ' Each channel takes two bits, lowest pair first. For example, byte &H1B (binary
            ' 00011011) gives 3 for channel 1, 2 for channel 2, 1 for channel 3 and 0 for channel
            ' 4. That yields toggle, reverse, forward and not-controlled respectively.
            Dim Valve_pulse_1 As String = data_count(7) And &H3
            ' Writes the whole frame as dash-separated hex to the console before any decoding.
            ' This happens only in the first stage, not in the later ones.
            Console.WriteLine(BitConverter.ToString(data_count))

            Dim Valve_pulse_2 As String = (data_count(7) >> 2) And &H3
            Dim Valve_pulse_3 As String = (data_count(7) >> 4) And &H3
            Dim Valve_pulse_4 As String = (data_count(7) >> 6) And &H3

            ' The two-bit mask limits each value to 0–3, so exactly one case always matches and
            ' nothing can fall through silently. The "参数1：" prefix on the first channel marks the
            ' start of the byte-7 group in the output.
            Select Case Valve_pulse_1
                Case 0
                    str.Append("参数1：编号1:不控制此通道;")
                Case 1
                    str.Append("参数1：编号1:继电器正电动;")
                Case 2
                    str.Append("参数1：编号1:继电器反电动;")
                Case 3
                    str.Append("参数1：编号1:继电器翻转电动;")
            End Select
            Select Case Valve_pulse_2
                Case 0
                    str.Append("编号2:不控制此通道;")
                Case 1
                    str.Append("编号2:继电器正电动;")
                Case 2
                    str.Append("编号2:继电器反电动;")
                Case 3
                    str.Append("编号2:继电器翻转电动;")
            End Select
            Select Case Valve_pulse_3
                Case 0
                    str.Append("编号3:不控制此通道;")
                Case 1
                    str.Append("编号3:继电器正电动;")
                Case 2
                    str.Append("编号3:继电器反电动;")
                Case 3
                    str.Append("编号3:继电器翻转电动;")
            End Select
            Select Case Valve_pulse_4
                Case 0
                    str.Append("编号4::不控制此通道; ")
                Case 1
                    str.Append("编号4:继电器正电动; ")
                Case 2
                    str.Append("编号4:继电器反电动; ")
                Case 3
                    str.Append("编号4:继电器翻转电动; ")
            End Select
            ' The call sits inside the Try, but the next stage catches and logs its own errors.
            ' Only a failure in this method's own lines reaches the Catch below.
            str = Set_relay_electric_control_parameter2(data_count, str)
        Catch ex As Exception
            ' The exception is logged rather than rethrown. Any text already appended to the
            ' builder stays there, so the caller gets a partial description instead of an error.
            ApplicationLog.WriteErrorLog(ex)
        End Try
        ' This is the same builder instance that was passed in, now holding this stage's text
        ' followed by every later stage's text.
        Return str
    End Function
    ''' <summary>
    ''' Same layout as parameter1, applied to byte 8 for channels 5–8, with the "参数2：" prefix. If
    ''' the array has fewer than 9 bytes, the index fails and nothing from this stage onward is
    ''' appended.
    ''' </summary>
    Public Function Set_relay_electric_control_parameter2(ByVal data_count() As Byte, ByVal str As System.Text.StringBuilder) As System.Text.StringBuilder
        Try
            ' The shift amounts 0, 2, 4 and 6 match bit pairs 0–1, 2–3, 4–5 and 6–7. The first
            ' channel of the group comes from the lowest pair.
            Dim Valve_pulse_1 As String = data_count(8) And &H3
            Dim Valve_pulse_2 As String = (data_count(8) >> 2) And &H3
            Dim Valve_pulse_3 As String = (data_count(8) >> 4) And &H3
            Dim Valve_pulse_4 As String = (data_count(8) >> 6) And &H3

            Select Case Valve_pulse_1
                Case 0
                    str.Append("参数2：编号5:不控制此通道;")
                Case 1
                    str.Append("参数2：编号5:继电器正电动;")
                Case 2
                    str.Append("参数2：编号5:继电器反电动;")
                Case 3
                    str.Append("参数2：编号5:继电器翻转电动;")
            End Select
            Select Case Valve_pulse_2
                Case 0
                    str.Append("编号6:不控制此通道;")
                Case 1
                    str.Append("编号6:继电器正电动;")
                Case 2
                    str.Append("编号6:继电器反电动;")
                Case 3
                    str.Append("编号6:继电器翻转电动;")
            End Select
            Select Case Valve_pulse_3
                Case 0
                    str.Append("编号7:不控制此通道;")
                Case 1
                    str.Append("编号7:继电器正电动;")
                Case 2
                    str.Append("编号7:继电器反电动;")
                Case 3
                    str.Append("编号7:继电器翻转电动;")
            End Select
            Select Case Valve_pulse_4
                Case 0
                    str.Append("编号8:不控制此通道; ")
                Case 1
                    str.Append("编号8:继电器正电动; ")
                Case 2
                    str.Append("编号8:继电器反电动; ")
                Case 3
                    str.Append("编号8:继电器翻转电动; ")
            End Select
            ' Passes control on to byte 9. The decoding order in the output is therefore always
            ' byte 7, 8, 9, 10, 11, 12, then the times.
            str = Set_relay_electric_control_parameter3(data_count, str)
        Catch ex As Exception
            ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Decodes byte 9 into channels 9–12 under the "参数3：" prefix, using the same
    ''' two-bits-per-channel rule and the same log-and-return handling.
    ''' </summary>
    Public Function Set_relay_electric_control_parameter3(ByVal data_count() As Byte, ByVal str As System.Text.StringBuilder) As System.Text.StringBuilder
        Try
            Dim Valve_pulse_1 As String = data_count(9) And &H3
            Dim Valve_pulse_2 As String = (data_count(9) >> 2) And &H3
            Dim Valve_pulse_3 As String = (data_count(9) >> 4) And &H3
            Dim Valve_pulse_4 As String = (data_count(9) >> 6) And &H3

            Select Case Valve_pulse_1
                Case 0
                    str.Append("参数3：编号9:不控制此通道;")
                Case 1
                    str.Append("参数3：编号9:继电器正电动;")
                Case 2
                    str.Append("参数3：编号9:继电器反电动;")
                Case 3
                    str.Append("参数3：编号9:继电器翻转电动;")
            End Select
            Select Case Valve_pulse_2
                Case 0
                    str.Append("编号10:不控制此通道;")
                Case 1
                    str.Append("编号10:继电器正电动;")
                Case 2
                    str.Append("编号10:继电器反电动;")
                Case 3
                    str.Append("编号10:继电器翻转电动;")
            End Select
            Select Case Valve_pulse_3
                Case 0
                    str.Append("编号11:不控制此通道;")
                Case 1
                    str.Append("编号11:继电器正电动;")
                Case 2
                    str.Append("编号11:继电器反电动;")
                Case 3
                    str.Append("编号11:继电器翻转电动;")
            End Select
            Select Case Valve_pulse_4
                Case 0
                    str.Append("编号12:不控制此通道; ")
                Case 1
                    str.Append("编号12:继电器正电动; ")
                Case 2
                    str.Append("编号12:继电器反电动; ")
                Case 3
                    str.Append("编号12:继电器翻转电动; ")
            End Select
            ' Continues to byte 10. A failure there leaves this stage's text intact.
            str = Set_relay_electric_control_parameter4(data_count, str)
        Catch ex As Exception
            ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Decodes byte 10 into channels 13–16 under the "参数4：" prefix, with the same bit layout and
    ''' label mapping as the earlier stages.
    ''' </summary>
    Public Function Set_relay_electric_control_parameter4(ByVal data_count() As Byte, ByVal str As System.Text.StringBuilder) As System.Text.StringBuilder
        Try
            Dim Valve_pulse_1 As String = data_count(10) And &H3
            Dim Valve_pulse_2 As String = (data_count(10) >> 2) And &H3
            Dim Valve_pulse_3 As String = (data_count(10) >> 4) And &H3
            Dim Valve_pulse_4 As String = (data_count(10) >> 6) And &H3

            Select Case Valve_pulse_1
                Case 0
                    str.Append("参数4：编号13:不控制此通道;")
                Case 1
                    str.Append("参数4：编号13:继电器正电动;")
                Case 2
                    str.Append("参数4：编号13:继电器反电动;")
                Case 3
                    str.Append("参数4：编号13:继电器翻转电动;")
            End Select
            Select Case Valve_pulse_2
                Case 0
                    str.Append("编号14:不控制此通道;")
                Case 1
                    str.Append("编号14:继电器正电动;")
                Case 2
                    str.Append("编号14:继电器反电动;")
                Case 3
                    str.Append("编号14:继电器翻转电动;")
            End Select
            Select Case Valve_pulse_3
                Case 0
                    str.Append("编号15:不控制此通道;")
                Case 1
                    str.Append("编号15:继电器正电动;")
                Case 2
                    str.Append("编号15:继电器反电动;")
                Case 3
                    str.Append("编号15:继电器翻转电动;")
            End Select
            Select Case Valve_pulse_4
                Case 0
                    str.Append("编号16:不控制此通道; ")
                Case 1
                    str.Append("编号16:继电器正电动; ")
                Case 2
                    str.Append("编号16:继电器反电动; ")
                Case 3
                    str.Append("编号16:继电器翻转电动; ")
            End Select
            ' Continues to byte 11.
            str = Set_relay_electric_control_parameter5(data_count, str)
        Catch ex As Exception
            ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Decodes byte 11 into channels 17–20 under the "参数5：" prefix, with the same bit layout and
    ''' log-and-return error handling.
    ''' </summary>
    Public Function Set_relay_electric_control_parameter5(ByVal data_count() As Byte, ByVal str As System.Text.StringBuilder) As System.Text.StringBuilder
        Try
            Dim Valve_pulse_1 As String = data_count(11) And &H3
            Dim Valve_pulse_2 As String = (data_count(11) >> 2) And &H3
            Dim Valve_pulse_3 As String = (data_count(11) >> 4) And &H3
            Dim Valve_pulse_4 As String = (data_count(11) >> 6) And &H3

            Select Case Valve_pulse_1
                Case 0
                    str.Append("参数5：编号17:不控制此通道;")
                Case 1
                    str.Append("参数5：编号17:继电器正电动;")
                Case 2
                    str.Append("参数5：编号17:继电器反电动;")
                Case 3
                    str.Append("参数5：编号17:继电器翻转电动;")
            End Select
            Select Case Valve_pulse_2
                Case 0
                    str.Append("编号18:不控制此通道;")
                Case 1
                    str.Append("编号18:继电器正电动;")
                Case 2
                    str.Append("编号18:继电器反电动;")
                Case 3
                    str.Append("编号18:继电器翻转电动;")
            End Select
            Select Case Valve_pulse_3
                Case 0
                    str.Append("编号19:不控制此通道;")
                Case 1
                    str.Append("编号19:继电器正电动;")
                Case 2
                    str.Append("编号19:继电器反电动;")
                Case 3
                    str.Append("编号19:继电器翻转电动;")
            End Select
            Select Case Valve_pulse_4
                Case 0
                    str.Append("编号20:不控制此通道; ")
                Case 1
                    str.Append("编号20:继电器正电动; ")
                Case 2
                    str.Append("编号20:继电器反电动; ")
                Case 3
                    str.Append("编号20:继电器翻转电动; ")
            End Select
            ' Continues to byte 12, the last mode byte.
            str = Set_relay_electric_control_parameter6(data_count, str)
        Catch ex As Exception
            ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Decodes byte 12 into channels 21–24 under the "参数6：" prefix. Unlike the earlier groups, its
    ''' last label has no trailing space, but the time entries each begin with one.
    ''' </summary>
    Public Function Set_relay_electric_control_parameter6(ByVal data_count() As Byte, ByVal str As System.Text.StringBuilder) As System.Text.StringBuilder
        Try
            Dim Valve_pulse_1 As String = data_count(12) And &H3
            Dim Valve_pulse_2 As String = (data_count(12) >> 2) And &H3
            Dim Valve_pulse_3 As String = (data_count(12) >> 4) And &H3
            Dim Valve_pulse_4 As String = (data_count(12) >> 6) And &H3

            Select Case Valve_pulse_1
                Case 0
                    str.Append("参数6：编号21:不控制此通道;")
                Case 1
                    str.Append("参数6：编号21:继电器正电动;")
                Case 2
                    str.Append("参数6：编号21:继电器反电动;")
                Case 3
                    str.Append("参数6：编号21:继电器翻转电动;")
            End Select
            Select Case Valve_pulse_2
                Case 0
                    str.Append("编号22:不控制此通道;")
                Case 1
                    str.Append("编号22:继电器正电动;")
                Case 2
                    str.Append("编号22:继电器反电动;")
                Case 3
                    str.Append("编号22:继电器翻转电动;")
            End Select
            Select Case Valve_pulse_3
                Case 0
                    str.Append("编号23:不控制此通道;")
                Case 1
                    str.Append("编号23:继电器正电动;")
                Case 2
                    str.Append("编号23:继电器反电动;")
                Case 3
                    str.Append("编号23:继电器翻转电动;")
            End Select
            Select Case Valve_pulse_4
                Case 0
                    str.Append("编号24:不控制此通道;")
                Case 1
                    str.Append("编号24:继电器正电动;")
                Case 2
                    str.Append("编号24:继电器反电动;")
                Case 3
                    str.Append("编号24:继电器翻转电动;")
            End Select
            ' After all six mode bytes, hands off to the time decoder. That decoder is the end of
            ' the chain and calls nothing further.
            str = Set_relay_electric_Time(data_count, str)
        Catch ex As Exception
            ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Decodes 20 motion times from bytes 13 through 52. The frame therefore needs at least 53
    ''' bytes for the full list.
    ''' </summary>
    Public Function Set_relay_electric_Time(ByVal data_count() As Byte, ByVal str As System.Text.StringBuilder) As System.Text.StringBuilder
        Try
            ' Index of the high byte of the first time word. It advances by two per entry, so
            ' entry a starts at byte 13 + 2·(a−1).
            Dim i As Integer = 13
            ' The count of 20 is fixed and is not read from the frame. Entry numbers in the output
            ' run from 1 to 20.
            For a As Integer = 1 To 20
                ' Big-endian 16-bit value: the byte at i is the high byte and the byte at i+1 is
                ' the low byte. For example, bytes 01 2C give 1·256 + 44 = 300.
                Dim Time1 As Integer = data_count(i + 1) + data_count(i) * 256
                ' Advances to the next pair before appending. The current entry's value is already
                ' held in Time1, so the append still prints the right value.
                i += 2
                ' If the array ends early, the entries already appended are kept and the rest are
                ' dropped.
                str.Append($" 电动时间{a}:{Time1 * 100}ms;")
            Next
        Catch ex As Exception
            ' An out-of-range index ends up here once the loop passes the end of a short array. It
            ' is logged and not rethrown.
            ApplicationLog.WriteErrorLog(ex)
        End Try
        ' Returns the shared builder. The chain unwinds back through parameter6 to parameter1 with
        ' this same instance.
        Return str
    End Function
End Class
