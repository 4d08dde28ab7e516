' Turns bytes 14 through 30 of a status frame into readable Chinese text appended to a
' caller-supplied StringBuilder: two-bit DI action codes, one-bit DI and relay level states, and a
' version and date/time record. The methods form a chain in which each one decodes one byte, calls
' the next with the same array and builder, and returns that builder. Starting at
' All_DI_Input_detection_status3 walks bytes 14 to 22 in order. Relay_models decodes bytes 23 to
' 30 and is not called by any other method here. Every method catches its own exceptions, logs
' them through AdminLog.ApplicationLog.WriteErrorLog and returns the partly filled builder.
Imports System.Text
Imports System.Data.SqlClient

Imports MySql.Data.MySqlClient
Imports TeeChart
Imports FlexCell
Imports System.Drawing.Imaging
Imports Newtonsoft.Json
Imports System.Data.SQLite
Imports System.Security.Cryptography
Imports FluentFTP
Imports System.Linq

Partial Public Class CS_IO_Type
    ''' <summary>
    ''' Decodes byte 14 as four two-bit action codes for DI 9 to DI 12, lowest bits first, then
    ''' continues the chain into byte 15. The builder is a reference type, so the text lands in the
    ''' caller's object even though it is passed ByVal.
    ''' </summary>
    Public Function All_DI_Input_detection_status3(data_count() As Byte, ByVal str As StringBuilder) As StringBuilder
        Try
            ' The masked numeric result is converted implicitly to a String, which is why the
            ' cases below compare against "0" to "3" rather than integers.
            Dim PortData As String
            ' Masking with &H3 keeps bits 1-0, so the value is always 0 to 3 and exactly one case
            ' matches. For example, 0xB4 (1011 0100) gives 0 here, meaning DI 9 has no action.
            PortData = data_count(14) And &H3
            Select Case PortData
                Case "0"
                    ' Only the first field of each byte carries the group heading (DI input
                    ' detection state 3), so later entries read as a continuation of it.
                    str.Append("DI输入检测状态3：DI编号9:此I/O没动作;")
                Case "1"
                    str.Append("DI输入检测状态3：DI编号9:点按/触发动作;")
                Case "2"
                    str.Append("DI输入检测状态3：DI编号9:长按;")
                Case "3"
                    str.Append("DI输入检测状态3：DI编号9:长按松开;")
            End Select

            ' Shifting right by 2 before masking selects bits 3-2. With 0xB4 this gives 01 = 1, so
            ' DI 10 is reported as a tap/trigger action.
            PortData = (data_count(14) >> 2) And &H3
            Select Case PortData
                Case "0"
                    str.Append("DI编号10:此I/O没动作;")
                Case "1"
                    str.Append("DI编号10:点按/触发动作;")
                Case "2"
                    str.Append("DI编号10:长按;")
                Case "3"
                    str.Append("DI编号10:长按松开;")
            End Select

            ' Bits 5-4: with 0xB4 this gives 11 = 3, so DI 11 is reported as long press released.
            PortData = (data_count(14) >> 4) And &H3
            Select Case PortData
                Case "0"
                    str.Append("DI编号11:此I/O没动作;")
                Case "1"
                    str.Append("DI编号11:点按/触发动作;")
                Case "2"
                    str.Append("DI编号11:长按;")
                Case "3"
                    str.Append("DI编号11:长按松开;")
            End Select

            ' Bits 7-6: with 0xB4 this gives 10 = 2, so DI 11 is followed by DI 12 as long press.
            ' The DI 12 strings end in "; " with a trailing space, unlike the three entries before
            ' them.
            PortData = (data_count(14) >> 6) And &H3
            Select Case PortData
                Case "0"
                    str.Append("DI编号12:此I/O没动作; ")
                Case "1"
                    str.Append("DI编号12:点按/触发动作; ")
                Case "2"
                    str.Append("DI编号12:长按; ")
                Case "3"
                    str.Append("DI编号12:长按松开; ")
            End Select

            ' The next step in the chain writes to the same builder. Assigning the result back
            ' keeps str pointing at whatever the callee returns, which is the builder it was
            ' given.
            str = Me.All_DI_Input_detection_status4(data_count, str)
        Catch ex As Exception
            ' A failure here, such as a frame with 14 or fewer bytes, is logged rather than
            ' rethrown, so the caller receives whatever was appended before the fault. Exceptions
            ' inside later chain methods are caught there and never reach this handler.
            AdminLog.ApplicationLog.WriteErrorLog(ex)
            Return str
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Decodes byte 15 the same way for DI 13 to DI 16, with its own group heading (DI input
    ''' detection state 4), then moves on to the one-bit level bytes.
    ''' </summary>
    Public Function All_DI_Input_detection_status4(data_count() As Byte, ByVal str As StringBuilder) As StringBuilder
        Try
            Dim PortData As String
            ' Bits 1-0 of byte 15 give the DI 13 code. For example, 0x0E (0000 1110) gives 10 = 2,
            ' long press.
            PortData = data_count(15) And &H3
            Select Case PortData
                Case "0"
                    str.Append("DI输入检测状态4：DI编号13:此I/O没动作;")
                Case "1"
                    str.Append("DI输入检测状态4：DI编号13:点按/触发动作;")
                Case "2"
                    str.Append("DI输入检测状态4：DI编号13:长按;")
                Case "3"
                    str.Append("DI输入检测状态4：DI编号13:长按松开;")
            End Select

            ' Bits 3-2: with 0x0E this gives 11 = 3, so DI 14 is reported as long press released.
            PortData = (data_count(15) >> 2) And &H3
            Select Case PortData
                Case "0"
                    str.Append("DI编号14:此I/O没动作;")
                Case "1"
                    str.Append("DI编号14:点按/触发动作;")
                Case "2"
                    str.Append("DI编号14:长按;")
                Case "3"
                    str.Append("DI编号14:长按松开;")
            End Select

            PortData = (data_count(15) >> 4) And &H3
            Select Case PortData
                Case "0"
                    str.Append("DI编号15:此I/O没动作;")
                Case "1"
                    str.Append("DI编号15:点按/触发动作;")
                Case "2"
                    str.Append("DI编号15:长按;")
                Case "3"
                    str.Append("DI编号15:长按松开;")
            End Select

            ' Bits 7-6 map to DI 16. As with DI 12, these strings end in a trailing space.
            PortData = (data_count(15) >> 6) And &H3
            Select Case PortData
                Case "0"
                    str.Append("DI编号16:此I/O没动作; ")
                Case "1"
                    str.Append("DI编号16:点按/触发动作; ")
                Case "2"
                    str.Append("DI编号16:长按; ")
                Case "3"
                    str.Append("DI编号16:长按松开; ")
            End Select
            ' The chain switches from two-bit action fields to one-bit level fields starting at
            ' byte 16.
            str = Me.Actual_IO_level_status1(data_count, str)
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
            Return str
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Reports the high/low level of DI 1 to DI 8 from byte 16, one bit per input. Bit 0 maps to DI
    ''' 1 and bit 7 to DI 8.
    ''' </summary>
    Public Function Actual_IO_level_status1(data_count() As Byte, ByVal str As StringBuilder) As StringBuilder
        Try
            ' In VB, >> binds tighter than And, so this is (byte >> 7) And 1 and isolates a single
            ' bit as 0 or 1.
            Dim D8 As Byte = data_count(16) >> 7 And &H1
            Dim D7 As Byte = data_count(16) >> 6 And &H1
            Dim D6 As Byte = data_count(16) >> 5 And &H1
            Dim D5 As Byte = data_count(16) >> 4 And &H1
            Dim D4 As Byte = data_count(16) >> 3 And &H1
            Dim D3 As Byte = data_count(16) >> 2 And &H1
            Dim D2 As Byte = data_count(16) >> 1 And &H1
            ' No shift is needed for bit 0. For example, byte 16 = 0x05 (0000 0101) gives D1 = 1
            ' and D3 = 1, so DI 1 and DI 3 are reported high and the rest low.
            Dim D1 As Byte = data_count(16) And &H1

            ' Each D value can only be 0 or 1 after the mask, so every input always gets exactly
            ' one low or high entry.
            Select Case D1
                Case 0
                    str.Append("DI编号1电平状态:低; ")
                Case 1
                    str.Append("DI编号1电平状态:高; ")
            End Select

            Select Case D2
                Case 0
                    str.Append("DI编号2电平状态:低; ")
                Case 1
                    str.Append("DI编号2电平状态:高; ")
            End Select

            Select Case D3
                Case 0
                    str.Append("DI编号3电平状态:低; ")
                Case 1
                    str.Append("DI编号3电平状态:高; ")
            End Select

            Select Case D4
                Case 0
                    str.Append("DI编号4电平状态:低; ")
                Case 1
                    str.Append("DI编号4电平状态:高; ")
            End Select

            Select Case D5
                Case 0
                    str.Append("DI编号5电平状态:低; ")
                Case 1
                    str.Append("DI编号5电平状态:高; ")
            End Select

            Select Case D6
                Case 0
                    str.Append("DI编号6电平状态:低; ")
                Case 1
                    str.Append("DI编号6电平状态:高; ")
            End Select

            Select Case D7
                Case 0
                    str.Append("DI编号7电平状态:低; ")
                Case 1
                    str.Append("DI编号7电平状态:高; ")
            End Select

            Select Case D8
                Case 0
                    str.Append("DI编号8电平状态:低; ")
                Case 1
                    str.Append("DI编号8电平状态:高; ")
            End Select
            ' This is the only length check in the chain. With exactly 17 bytes (indices 0 to 16),
            ' decoding stops after DI 1 to DI 8. With 18 or more bytes it continues, and any later
            ' byte that is missing raises an exception that the method reading it catches and
            ' logs.
            If data_count.Count > 17 Then
                str = Me.Actual_IO_level_status2(data_count, str)
            End If

        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
            Return str
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Byte 17 carries the levels for DI 9 to DI 16, again with bit 0 mapped to the lowest-numbered
    ''' input.
    ''' </summary>
    Public Function Actual_IO_level_status2(data_count() As Byte, ByVal str As StringBuilder) As StringBuilder
        Try
            Dim D8 As Byte = data_count(17) >> 7 And &H1
            Dim D7 As Byte = data_count(17) >> 6 And &H1
            Dim D6 As Byte = data_count(17) >> 5 And &H1
            Dim D5 As Byte = data_count(17) >> 4 And &H1
            Dim D4 As Byte = data_count(17) >> 3 And &H1
            Dim D3 As Byte = data_count(17) >> 2 And &H1
            Dim D2 As Byte = data_count(17) >> 1 And &H1
            ' For example, 0x80 (1000 0000) gives D1 = 0 and D8 = 1, so DI 9 is reported low and
            ' DI 16 high.
            Dim D1 As Byte = data_count(17) And &H1

            Select Case D1
                Case 0
                    str.Append("DI编号9电平状态:低; ")
                Case 1
                    str.Append("DI编号9电平状态:高; ")
            End Select

            Select Case D2
                Case 0
                    str.Append("DI编号10电平状态:低; ")
                Case 1
                    str.Append("DI编号10电平状态:高; ")
            End Select

            Select Case D3
                Case 0
                    str.Append("DI编号11电平状态:低; ")
                Case 1
                    str.Append("DI编号11电平状态:高; ")
            End Select

            Select Case D4
                Case 0
                    str.Append("DI编号12电平状态:低; ")
                Case 1
                    str.Append("DI编号12电平状态:高; ")
            End Select

            Select Case D5
                Case 0
                    str.Append("DI编号13电平状态:低; ")
                Case 1
                    str.Append("DI编号13电平状态:高; ")
            End Select

            Select Case D6
                Case 0
                    str.Append("DI编号14电平状态:低; ")
                Case 1
                    str.Append("DI编号14电平状态:高; ")
            End Select

            Select Case D7
                Case 0
                    str.Append("DI编号15电平状态:低; ")
                Case 1
                    str.Append("DI编号15电平状态:高; ")
            End Select

            Select Case D8
                Case 0
                    str.Append("DI编号16电平状态:低; ")
                Case 1
                    str.Append("DI编号16电平状态:高; ")
            End Select
            ' Continues with byte 18. Its outcome, including any logged failure there, does not
            ' affect what this method has already appended.
            str = Me.Actual_IO_level_status3(data_count, str)
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
            ' Unlike the other handlers, this one also appends the error marker "错误" to the
            ' builder before returning it, so a failure at this step is visible in the text.
            Return str.Append("错误")
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Byte 18 carries the levels for DI 17 to DI 24, with bit 0 mapped to DI 17.
    ''' </summary>
    Public Function Actual_IO_level_status3(data_count() As Byte, ByVal str As StringBuilder) As StringBuilder
        Try
            Dim D8 As Byte = data_count(18) >> 7 And &H1
            Dim D7 As Byte = data_count(18) >> 6 And &H1
            Dim D6 As Byte = data_count(18) >> 5 And &H1
            Dim D5 As Byte = data_count(18) >> 4 And &H1
            Dim D4 As Byte = data_count(18) >> 3 And &H1
            Dim D3 As Byte = data_count(18) >> 2 And &H1
            Dim D2 As Byte = data_count(18) >> 1 And &H1
            Dim D1 As Byte = data_count(18) And &H1

            Select Case D1
                Case 0
                    str.Append("DI编号17电平状态:低; ")
                Case 1
                    str.Append("DI编号17电平状态:高; ")
            End Select

            Select Case D2
                Case 0
                    str.Append("DI编号18电平状态:低; ")
                Case 1
                    str.Append("DI编号18电平状态:高; ")
            End Select

            Select Case D3
                Case 0
                    str.Append("DI编号19电平状态:低; ")
                Case 1
                    str.Append("DI编号19电平状态:高; ")
            End Select

            Select Case D4
                Case 0
                    str.Append("DI编号20电平状态:低; ")
                Case 1
                    str.Append("DI编号20电平状态:高; ")
            End Select

            Select Case D5
                Case 0
                    str.Append("DI编号21电平状态:低; ")
                Case 1
                    str.Append("DI编号21电平状态:高; ")
            End Select

            Select Case D6
                Case 0
                    str.Append("DI编号22电平状态:低; ")
                Case 1
                    str.Append("DI编号22电平状态:高; ")
            End Select

            Select Case D7
                Case 0
                    str.Append("DI编号23电平状态:低; ")
                Case 1
                    str.Append("DI编号23电平状态:高; ")
            End Select

            Select Case D8
                Case 0
                    str.Append("DI编号24电平状态:低; ")
                Case 1
                    str.Append("DI编号24电平状态:高; ")
            End Select
            ' Passes on to byte 19 for the last group of DI levels.
            str = Me.Actual_IO_level_status4(data_count, str)
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
            Return str
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Byte 19 carries the levels for DI 25 to DI 32. A frame shorter than 20 bytes throws on its
    ''' first read, which is logged, and nothing is appended for this group.
    ''' </summary>
    Public Function Actual_IO_level_status4(data_count() As Byte, ByVal str As StringBuilder) As StringBuilder
        Try
            Dim D8 As Byte = data_count(19) >> 7 And &H1
            Dim D7 As Byte = data_count(19) >> 6 And &H1
            Dim D6 As Byte = data_count(19) >> 5 And &H1
            Dim D5 As Byte = data_count(19) >> 4 And &H1
            Dim D4 As Byte = data_count(19) >> 3 And &H1
            Dim D3 As Byte = data_count(19) >> 2 And &H1
            Dim D2 As Byte = data_count(19) >> 1 And &H1
            Dim D1 As Byte = data_count(19) And &H1

            Select Case D1
                Case 0
                    str.Append("DI编号25电平状态:低; ")
                Case 1
                    str.Append("DI编号25电平状态:高; ")
            End Select

            Select Case D2
                Case 0
                    str.Append("DI编号26电平状态:低; ")
                Case 1
                    str.Append("DI编号26电平状态:高; ")
            End Select

            Select Case D3
                Case 0
                    str.Append("DI编号27电平状态:低; ")
                Case 1
                    str.Append("DI编号27电平状态:高; ")
            End Select

            Select Case D4
                Case 0
                    str.Append("DI编号28电平状态:低; ")
                Case 1
                    str.Append("DI编号28电平状态:高; ")
            End Select

            Select Case D5
                Case 0
                    str.Append("DI编号29电平状态:低; ")
                Case 1
                    str.Append("DI编号29电平状态:高; ")
            End Select

            Select Case D6
                Case 0
                    str.Append("DI编号30电平状态:低; ")
                Case 1
                    str.Append("DI编号30电平状态:高; ")
            End Select

            Select Case D7
                Case 0
                    str.Append("DI编号31电平状态:低; ")
                Case 1
                    str.Append("DI编号31电平状态:高; ")
            End Select

            Select Case D8
                Case 0
                    str.Append("DI编号32电平状态:低; ")
                Case 1
                    str.Append("DI编号32电平状态:高; ")
            End Select

            ' After the 32 DI levels, the chain moves to the relay level bytes starting at 20.
            str = Me.Relay_level_states1(data_count, str)
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
            Return str
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Byte 20 carries the levels for relays 1 to 8, using the same bit order as the DI bytes: bit
    ''' 0 is relay 1.
    ''' </summary>
    Public Function Relay_level_states1(data_count() As Byte, ByVal str As StringBuilder) As StringBuilder
        Try
            Dim D8 As Byte = data_count(20) >> 7 And &H1
            Dim D7 As Byte = data_count(20) >> 6 And &H1
            Dim D6 As Byte = data_count(20) >> 5 And &H1
            Dim D5 As Byte = data_count(20) >> 4 And &H1
            Dim D4 As Byte = data_count(20) >> 3 And &H1
            Dim D3 As Byte = data_count(20) >> 2 And &H1
            Dim D2 As Byte = data_count(20) >> 1 And &H1
            ' For example, 0xFF sets every D value to 1, so all eight relays are reported high.
            Dim D1 As Byte = data_count(20) And &H1

            Select Case D1
                Case 0
                    str.Append("继电器编号1电平状态:低; ")
                Case 1
                    str.Append("继电器编号1电平状态:高; ")
            End Select

            Select Case D2
                Case 0
                    str.Append("继电器编号2电平状态:低; ")
                Case 1
                    str.Append("继电器编号2电平状态:高; ")
            End Select

            Select Case D3
                Case 0
                    str.Append("继电器编号3电平状态:低; ")
                Case 1
                    str.Append("继电器编号3电平状态:高; ")
            End Select

            Select Case D4
                Case 0
                    str.Append("继电器编号4电平状态:低; ")
                Case 1
                    str.Append("继电器编号4电平状态:高; ")
            End Select

            Select Case D5
                Case 0
                    str.Append("继电器编号5电平状态:低; ")
                Case 1
                    str.Append("继电器编号5电平状态:高; ")
            End Select

            Select Case D6
                Case 0
                    str.Append("继电器编号6电平状态:低; ")
                Case 1
                    str.Append("继电器编号6电平状态:高; ")
            End Select

            Select Case D7
                Case 0
                    str.Append("继电器编号7电平状态:低; ")
                Case 1
                    str.Append("继电器编号7电平状态:高; ")
            End Select

            Select Case D8
                Case 0
                    str.Append("继电器编号8电平状态:低; ")
                Case 1
                    str.Append("继电器编号8电平状态:高; ")
            End Select

            ' Continues with byte 21 for relays 9 to 16.
            str = Me.Relay_level_states2(data_count, str)
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
            Return str
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Byte 21 carries the levels for relays 9 to 16, with bit 0 mapped to relay 9.
    ''' </summary>
    Public Function Relay_level_states2(data_count() As Byte, ByVal str As StringBuilder) As StringBuilder
        Try
            Dim D8 As Byte = data_count(21) >> 7 And &H1
            Dim D7 As Byte = data_count(21) >> 6 And &H1
            Dim D6 As Byte = data_count(21) >> 5 And &H1
            Dim D5 As Byte = data_count(21) >> 4 And &H1
            Dim D4 As Byte = data_count(21) >> 3 And &H1
            Dim D3 As Byte = data_count(21) >> 2 And &H1
            Dim D2 As Byte = data_count(21) >> 1 And &H1
            Dim D1 As Byte = data_count(21) And &H1

            Select Case D1
                Case 0
                    str.Append("继电器编号9电平状态:低; ")
                Case 1
                    str.Append("继电器编号9电平状态:高; ")
            End Select

            Select Case D2
                Case 0
                    str.Append("继电器编号10电平状态:低; ")
                Case 1
                    str.Append("继电器编号10电平状态:高; ")
            End Select

            Select Case D3
                Case 0
                    str.Append("继电器编号11电平状态:低; ")
                Case 1
                    str.Append("继电器编号11电平状态:高; ")
            End Select

            Select Case D4
                Case 0
                    str.Append("继电器编号12电平状态:低; ")
                Case 1
                    str.Append("继电器编号12电平状态:高; ")
            End Select

            Select Case D5
                Case 0
                    str.Append("继电器编号13电平状态:低; ")
                Case 1
                    str.Append("继电器编号13电平状态:高; ")
            End Select

            Select Case D6
                Case 0
                    str.Append("继电器编号14电平状态:低; ")
                Case 1
                    str.Append("继电器编号14电平状态:高; ")
            End Select

            Select Case D7
                Case 0
                    str.Append("继电器编号15电平状态:低; ")
                Case 1
                    str.Append("继电器编号15电平状态:高; ")
            End Select

            Select Case D8
                Case 0
                    str.Append("继电器编号16电平状态:低; ")
                Case 1
                    str.Append("继电器编号16电平状态:高; ")
            End Select
            ' Continues with byte 22, the last relay byte in the chain.
            str = Me.Relay_level_states3(data_count, str)
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
            Return str
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Byte 22 carries the levels for relays 17 to 24. This is the end of the chain: it calls no
    ''' further method, so bytes 23 onward are left to Relay_models.
    ''' </summary>
    Public Function Relay_level_states3(data_count() As Byte, ByVal str As StringBuilder) As StringBuilder
        Try
            Dim D8 As Byte = data_count(22) >> 7 And &H1
            Dim D7 As Byte = data_count(22) >> 6 And &H1
            Dim D6 As Byte = data_count(22) >> 5 And &H1
            Dim D5 As Byte = data_count(22) >> 4 And &H1
            Dim D4 As Byte = data_count(22) >> 3 And &H1
            Dim D3 As Byte = data_count(22) >> 2 And &H1
            Dim D2 As Byte = data_count(22) >> 1 And &H1
            ' For example, 0x01 gives D1 = 1, so relay 17 is reported high and relays 18 to 24
            ' low.
            Dim D1 As Byte = data_count(22) And &H1

            Select Case D1
                Case 0
                    str.Append("继电器编号17电平状态:低; ")
                Case 1
                    str.Append("继电器编号17电平状态:高; ")
            End Select

            Select Case D2
                Case 0
                    str.Append("继电器编号18电平状态:低; ")
                Case 1
                    str.Append("继电器编号18电平状态:高; ")
            End Select

            Select Case D3
                Case 0
                    str.Append("继电器编号19电平状态:低; ")
                Case 1
                    str.Append("继电器编号19电平状态:高; ")
            End Select

            Select Case D4
                Case 0
                    str.Append("继电器编号20电平状态:低; ")
                Case 1
                    str.Append("继电器编号20电平状态:高; ")
            End Select

            Select Case D5
                Case 0
                    str.Append("继电器编号21电平状态:低; ")
                Case 1
                    str.Append("继电器编号21电平状态:高; ")
            End Select

            Select Case D6
                Case 0
                    str.Append("继电器编号22电平状态:低; ")
                Case 1
                    str.Append("继电器编号22电平状态:高; ")
            End Select

            Select Case D7
                Case 0
                    str.Append("继电器编号23电平状态:低; ")
                Case 1
                    str.Append("继电器编号23电平状态:高; ")
            End Select

            Select Case D8
                Case 0
                    str.Append("继电器编号24电平状态:低; ")
                Case 1
                    str.Append("继电器编号24电平状态:高; ")
            End Select
        Catch ex As Exception
            ' A short frame that fails here leaves relays 1 to 16 already appended by the earlier
            ' methods.
            AdminLog.ApplicationLog.WriteErrorLog(ex)
            Return str
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Formats byte 23 as a version model number, followed by bytes 24 to 30 as year, month, day,
    ''' hour:minute:second and weekday. For example, the bytes 5, 23, 6, 1, 9, 5, 7, 4 yield
    ''' "版本型号:5; 23年6月1日 9:5:7 星期4;".
    ''' </summary>
    Public Function Relay_models(data_count() As Byte, ByVal str As StringBuilder) As StringBuilder
        Try
            ' Each byte is printed as its plain decimal value. There is no zero padding, so a
            ' minute of 5 appears as "5" rather than "05".
            str.Append(String.Format("版本型号:{0}; ", data_count(23)))
            ' The year byte is written as stored. No century is added, so the text carries only
            ' the 0 to 255 value.
            str.Append(String.Format("{0}年", data_count(24)))
            str.Append(String.Format("{0}月", data_count(25)))
            str.Append(String.Format("{0}日 ", data_count(26)))
            str.Append(String.Format("{0}:", data_count(27)))
            str.Append(String.Format("{0}:", data_count(28)))
            str.Append(String.Format("{0}", data_count(29)))
            ' The weekday is shown as the raw number after 星期 (week). No lookup to a day name is
            ' made.
            str.Append(String.Format(" 星期{0};", data_count(30)))
        Catch ex As Exception
            ' The handler has no Return of its own. After logging, control falls through to the
            ' final Return, so the caller gets the fields appended before the failing index.
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return str
    End Function

End Class
