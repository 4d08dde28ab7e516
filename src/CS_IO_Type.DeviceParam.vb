' Decodes two device reply frames into readable Chinese summary text: one reports a software
' version, the other an RTC time setting. Both methods read byte 1 first. Its top two bits pick
' the first-send/resend and single/group wording, and its low four bits give the send number.
' After that, each method reads its own fields at fixed offsets. On an exception the error is
' logged and the text built so far is returned. CS_IO_List is never touched.
Partial Public Class CS_IO_Type

#Region "状态查询"
    ''' <summary>
    ''' 查询软件版本
    ''' </summary>
    ''' <param name="data_count">传入的报文列表</param>
    ''' <param name="CS_IO_List">解析带时标的通讯列表接口</param>
    ''' <returns></returns>
    Public Function Querying_Software_Version(ByVal data_count As Byte(), ByRef CS_IO_List As List(Of String)) As String
        Dim strContent As New System.Text.StringBuilder
        Try
            ' Bits 4-5 of byte 1 are dropped, so &HC5 gives level 3, which prints (重发，群发), and
            ' send number 5.
            Dim Level As Byte = (data_count(1) >> 6) And &H3 '优先级
            Dim SendNum As Byte = data_count(1) And &HF '发送序号
            If Level = 0 Then
                strContent.Append(String.Format("(首发，单发)发送序号：{0};", SendNum))
            ElseIf Level = 1 Then
                strContent.Append(String.Format("(首发，群发)发送序号：{0};", SendNum))
            ElseIf Level = 2 Then
                strContent.Append(String.Format("(重发，单发)发送序号：{0};", SendNum))
            ElseIf Level = 3 Then
                strContent.Append(String.Format("(重发，群发)发送序号：{0};", SendNum))
            End If
            ' Bytes 7 and 8 are the two version parts, printed in decimal.
            Dim stype As Byte = data_count(7)
            Dim sPage As Byte = data_count(8)
            ' The two bytes are shown dotted, e.g. 1 and 2 show as 1.2.
            strContent.Append(String.Format("软件版本:{0}.{1};", stype, sPage))

        Catch ex As Exception
            ' A frame shorter than the fixed offsets fails here; the error is logged and the
            ' partial text is returned.
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return strContent.ToString()
    End Function
    ''' <summary>
    ''' 设置系统时间
    ''' </summary>
    ''' <param name="data_count">传入的报文列表</param>
    ''' <param name="CS_IO_List">解析带时标的通讯列表接口</param>
    ''' <returns></returns>
    Public Function Set_RTC_time(ByVal data_count As Byte(), ByRef CS_IO_List As List(Of String)) As String
        Dim strContent As New System.Text.StringBuilder
        Try
            ' Same priority and send-number decoding as Querying_Software_Version.
            Dim Level As Byte = (data_count(1) >> 6) And &H3 '优先级
            Dim SendNum As Byte = data_count(1) And &HF '发送序号
            If Level = 0 Then
                strContent.Append(String.Format("(首发，单发)发送序号：{0};", SendNum))
            ElseIf Level = 1 Then
                strContent.Append(String.Format("(首发，群发)发送序号：{0};", SendNum))
            ElseIf Level = 2 Then
                strContent.Append(String.Format("(重发，单发)发送序号：{0};", SendNum))
            ElseIf Level = 3 Then
                strContent.Append(String.Format("(重发，群发)发送序号：{0};", SendNum))
            End If
            ' Bytes 7 to 13 print as plain decimal with no padding. A year byte of 24 gives 2024年,
            ' and bytes 10 to 12 holding 9, 5 and 3 give 9:5:3.
            strContent.Append(String.Format("20{0}年", data_count(7)))
            strContent.Append(String.Format("{0}月", data_count(8)))
            strContent.Append(String.Format("{0}日 ", data_count(9)))
            strContent.Append(String.Format("{0}:", data_count(10)))
            strContent.Append(String.Format("{0}:", data_count(11)))
            strContent.Append(String.Format("{0}", data_count(12)))
            strContent.Append(String.Format(" 星期{0};", data_count(13)))
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return strContent.ToString()
    End Function

#End Region


End Class
