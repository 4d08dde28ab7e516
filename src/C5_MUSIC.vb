' Decodes C5 music-control frames from a device byte array into readable Chinese text lines for a
' log. Parsing_C5_MUSIC_DATA reads the command from byte 7, where the codes 0x20–0x24, 0x26 and
' 0x29 are sends and the same codes plus 0x10 are their replies. It adds a title line and passes
' the array to one per-command decoder, which adds "发送" or "回复" to the list and returns a detail
' string that the dispatcher adds last. Each decoder takes its sequence flags from byte 1, and
' each reply reads a status byte at index 8. Longer payloads are decoded by chains of
' StringBuilder helpers, where each helper appends its fields and calls the next, so fields appear
' in packet order. No state is kept between calls, and an exception is logged with WriteErrorLog,
' leaving whatever text was already appended.
Imports System.Text
Imports deviceparsingdatalog.AdminLog.ApplicationLog
Imports Newtonsoft.Json

Public Class C5_MUSIC

    ''' <summary>
    ''' Numbers the seven operations 1–7 in the same order as the dispatcher's cases; the dispatcher
    ''' itself selects on the raw command byte, not on these values.
    ''' </summary>
    Public Enum MUSICFunction As Integer
        '查询当前播放状态
        Current_Playback_Status = 1
        '设定音量默认参数
        Set_Volume_parameters = 2
        '指定播放状态
        Specify_play_state = 3
        '设定音量
        Set_volume = 4
        '查询音量默认参数
        Current_Volume_parameters = 5
        '查询音量
        Current_Volume = 6
        '设定循环模式
        Set_cycle_mode = 7
    End Enum

    ''' <summary>
    ''' Adds a title for the command in byte 7, then the direction line and detail string produced
    ''' by the matching decoder, and returns the same list it was given. Example: byte 7 = &amp;H36
    ''' adds "C5_MUSIC--查询音量", Current_Volume adds "回复", then its detail string is added.
    ''' </summary>
    Public Function Parsing_C5_MUSIC_DATA(data_count As Byte(), ByRef MUSIC As List(Of String)) As List(Of String)
        Try
            ' Stays empty when byte 7 matches no case, so an unrecognised command still adds one
            ' empty entry to the list after the Select.
            Dim MUSICstr As String = ""

            ' The low nibble of byte 7 selects the operation and the high nibble the direction, 2
            ' for a send and 3 for a reply; &H23 and &H33 both reach Set_volume. Codes such as
            ' &H25, &H27 or &H28 match nothing and add no title.
            Select Case data_count(7)

                ' Both codes of each pair call the same decoder, which tests byte 7 again to
                ' choose between the send layout and the reply layout.
                Case &H20
                    MUSIC.Add("C5_MUSIC--查询当前播放状态")
                    MUSICstr = Current_Playback_Status(data_count, MUSIC)
                Case &H30
                    MUSIC.Add("C5_MUSIC--查询当前播放状态")
                    MUSICstr = Current_Playback_Status(data_count, MUSIC)

                Case &H21
                    MUSIC.Add("C5_MUSIC--设定音量默认参数")
                    MUSICstr = Set_Volume_parameters(data_count, MUSIC)
                Case &H31
                    MUSIC.Add("C5_MUSIC--设定音量默认参数")
                    MUSICstr = Set_Volume_parameters(data_count, MUSIC)

                Case &H22
                    MUSIC.Add("C5_MUSIC--指定播放状态")
                    MUSICstr = Specify_play_state(data_count, MUSIC)
                Case &H32
                    MUSIC.Add("C5_MUSIC--指定播放状态")
                    MUSICstr = Specify_play_state(data_count, MUSIC)

                Case &H23
                    MUSIC.Add("C5_MUSIC--设定音量")
                    MUSICstr = Set_volume(data_count, MUSIC)
                Case &H33
                    MUSIC.Add("C5_MUSIC--设定音量")
                    MUSICstr = Set_volume(data_count, MUSIC)

                Case &H24
                    MUSIC.Add("C5_MUSIC--查询音量默认参数")
                    MUSICstr = Current_Volume_parameters(data_count, MUSIC)
                Case &H34
                    MUSIC.Add("C5_MUSIC--查询音量默认参数")
                    MUSICstr = Current_Volume_parameters(data_count, MUSIC)

                Case &H26
                    MUSIC.Add("C5_MUSIC--查询音量")
                    MUSICstr = Current_Volume(data_count, MUSIC)
                Case &H36
                    MUSIC.Add("C5_MUSIC--查询音量")
                    MUSICstr = Current_Volume(data_count, MUSIC)

                Case &H29
                    MUSIC.Add("C5_MUSIC--设定循环模式")
                    MUSICstr = Set_cycle_mode(data_count, MUSIC)
                Case &H39
                    MUSIC.Add("C5_MUSIC--设定循环模式")
                    MUSICstr = Set_cycle_mode(data_count, MUSIC)

            End Select
            ' Added after the decoder has added its direction line, so each frame grows the list
            ' by title, direction and detail in that order.
            MUSIC.Add(MUSICstr)
        Catch ex As Exception
            ' A Nothing array or one shorter than 8 bytes fails at the byte 7 read; the failure is
            ' only logged and the caller still gets the list with whatever was added before it.
            WriteErrorLog(ex)
        End Try
        Return MUSIC
    End Function

    '查询当前播放状态
    Public Function Current_Playback_Status(data_count As Byte(), ByRef MUSIC As List(Of String)) As String
        ' A send carries only the sequence header, while a reply adds the status and, on success,
        ' the full player state through reply_ErrCode.
        Dim str As New StringBuilder()
        Try
            ' The dispatcher passes only &H20 or &H30; any other byte adds "未知" and returns an
            ' empty string, which can happen only on a direct call.
            Select Case data_count(7)
                Case &H20
                    MUSIC.Add("发送")
                    ' Byte 1 packs the frame flags: bits 7–6 give first send or resend and single
                    ' or group, bits 3–0 the sequence number, and bits 5–4 are not read. Example:
                    ' &H85 = 1000 0101 gives Upper2Bits 2, so "(重发，单发)", and sequence 5.
                    Dim Upper2Bits As Byte = (data_count(1) >> 6) And &H3

                    Dim Lower4Bits As Byte = data_count(1) And &HF

                    ' Upper2Bits is masked to 0–3, so exactly one of the four branches always
                    ' appends.
                    If Upper2Bits = 0 Then
                        str.Append($"(首发，单发)发送序号：{Lower4Bits};")
                    ElseIf Upper2Bits = 1 Then
                        str.Append($"(首发，群发)发送序号：{Lower4Bits};")
                    ElseIf Upper2Bits = 2 Then
                        str.Append($"(重发，单发)发送序号：{Lower4Bits};")
                    ElseIf Upper2Bits = 3 Then
                        str.Append($"(重发，群发)发送序号：{Lower4Bits};")
                    End If

                Case &H30
                    MUSIC.Add("回复")
                    Dim Upper2Bits As Byte = (data_count(1) >> 6) And &H3

                    Dim Lower4Bits As Byte = data_count(1) And &HF

                    If Upper2Bits = 0 Then
                        str.Append($"(首发，单发)发送序号：{Lower4Bits};")
                    ElseIf Upper2Bits = 1 Then
                        str.Append($"(首发，群发)发送序号：{Lower4Bits};")
                    ElseIf Upper2Bits = 2 Then
                        str.Append($"(重发，单发)发送序号：{Lower4Bits};")
                    ElseIf Upper2Bits = 3 Then
                        str.Append($"(重发，群发)发送序号：{Lower4Bits};")
                    End If
                    ' Reassigning from the returned builder keeps the same instance, so the status
                    ' and state text follow the header.
                    str = reply_ErrCode(data_count, str)
                Case Else
                    MUSIC.Add("未知")
                    Return str.ToString
            End Select
        Catch ex As Exception
            WriteErrorLog(ex)
        End Try
        Return str.ToString
    End Function


    '回复错误码
    Public Function reply_ErrCode(data_count As Byte(), MUSIC As StringBuilder) As StringBuilder
        ' Byte 8 is the reply status; &HE0 means success and is the only value that leads on to
        ' the state fields, while each error code appends only its label.
        Try
            Select Case data_count(8)
                Case &HE0
                    ' The guard only proves that byte 9 exists, but the chain reads up to index
                    ' 19. A shorter reply throws at the first missing index, that helper logs it,
                    ' and the fields decoded before it stay in the text.
                    If data_count.Count > 9 Then
                        MUSIC = Music_playing_state(data_count, MUSIC)

                    End If

                Case &HE1
                    MUSIC.Append(" ErrCode:校验错误")
                Case &HE2
                    MUSIC.Append(" ErrCode:命令错误")
                Case &HE3
                    MUSIC.Append(" ErrCode:参数错误")
                Case &HE4
                    MUSIC.Append(" ErrCode:其他错误")
                Case Else
                    MUSIC.Append(" ErrCode:未知错误")
            End Select
        Catch ex As Exception
            WriteErrorLog(ex)
        End Try
        Return MUSIC
    End Function

    '音乐播放状态
    Public Function Music_playing_state(data_count As Byte(), MUSIC As StringBuilder) As StringBuilder
        Try
            ' Byte 9 is 0 for playing and 1 for paused; any other value appends nothing, but the
            ' chain still continues.
            Select Case data_count(9)
                Case 1
                    MUSIC.Append("播放状态:暂停;")
                Case 0
                    MUSIC.Append("播放状态:播放中;")
            End Select
            ' Moves on to the loop mode at byte 10 whatever byte 9 held.
            MUSIC = Music_cucle_model(data_count, MUSIC)
        Catch ex As Exception
            WriteErrorLog(ex)
            Return MUSIC
        End Try
        Return MUSIC
    End Function

    '音乐循环模式
    Public Function Music_cucle_model(data_count As Byte(), MUSIC As StringBuilder) As StringBuilder
        Try
            ' Byte 10 is the loop mode; 4 and values above 5 have no label and add nothing.
            Select Case data_count(10)
                Case &H0
                    MUSIC.Append(" 播放模式:全部循环;")
                Case &H1
                    MUSIC.Append(" 播放模式:单曲循环;")
                Case &H2
                    MUSIC.Append(" 播放模式:文件夹循环;")
                Case &H3
                    MUSIC.Append(" 播放模式:随机播放;")
                Case &H5
                    MUSIC.Append(" 播放模式:顺序播放;")
            End Select
            ' Continues with the folder, file, serial and volume fields at bytes 11 and up.
            MUSIC = Music_Folder_Name(data_count, MUSIC)
        Catch ex As Exception
            WriteErrorLog(ex)
            Return MUSIC
        End Try
        Return MUSIC
    End Function

    '文件夹名
    Public Function Music_Folder_Name(data_count As Byte(), MUSIC As StringBuilder) As StringBuilder
        Try
            ' Byte 11 selects one of five folders 0–4; other values skip the label, but the file
            ' name is still decoded.
            Select Case data_count(11)
                Case &H0
                    MUSIC.Append(" 文件夹号:音乐文件夹;")
                Case &H1
                    MUSIC.Append(" 文件夹号:提示音文件夹;")
                Case &H2
                    MUSIC.Append(" 文件夹号:助眠文件夹;")
                Case &H3
                    MUSIC.Append(" 文件夹号:门铃文件夹;")
                Case &H4
                    MUSIC.Append(" 文件夹号:欢迎词文件夹;")
            End Select
            ' VB's Format with "000" zero-pads to three digits, so byte 12 = 7 shows "007" and 123
            ' shows "123".
            Dim fileName As String = Format(data_count(12), "000")
            MUSIC.Append($"音乐文件名:{fileName};")
            MUSIC = Music_File_serialnumber(data_count, MUSIC)
        Catch ex As Exception
            WriteErrorLog(ex)
            Return MUSIC
        End Try
        Return MUSIC
    End Function

    '文件序号
    Public Function Music_File_serialnumber(data_count As Byte(), MUSIC As StringBuilder) As StringBuilder
        Try
            ' Bytes 13 and 14 form a big-endian 16-bit number. Multiplying a Byte by the Integer
            ' literal 256 widens to Integer, so there is no Byte overflow: &H01, &H2C gives 256 +
            ' 44 = 300.
            Dim serialnumberb1 As Byte = data_count(13)
            Dim serialnumberb2 As Byte = data_count(14)
            MUSIC.Append($" 文件序号:{serialnumberb1 * 256 + serialnumberb2};")
            ' The return value is not assigned, yet the volume text still lands, because the
            ' callee appends to this same StringBuilder instance.
            Music_Realtime_volume(data_count, MUSIC)
        Catch ex As Exception
            WriteErrorLog(ex)
            Return MUSIC
        End Try
        Return MUSIC
    End Function

    '实时音量
    Public Function Music_Realtime_volume(data_count As Byte(), MUSIC As StringBuilder) As StringBuilder
        Try
            ' Byte 15 packs mute in bit 7 and the volume in bits 6–0; a clear bit 7 appends "静音"
            ' and a set bit appends "未静音". Example: &H9E has bit 7 = 1, giving "未静音", and low bits
            ' &H1E, giving volume 30.
            Dim mutehigh As Byte = (data_count(15) >> 7) And &H1
            If mutehigh = 0 Then
                MUSIC.Append(" 静音;")
            ElseIf mutehigh = 1 Then
                MUSIC.Append(" 未静音;")
            End If

            Dim volumelow As Byte = data_count(15) And &H7F
            MUSIC.Append($" 音量:{volumelow};")

            ' Bytes 16–19 are printed in decimal in the order global percentage, music, prompt and
            ' doorbell; index 19 is the last the state chain reads, so a complete state reply
            ' needs at least 20 bytes.
            Dim globalVolume As Byte = data_count(16)
            Dim musicVolume As Byte = data_count(17)
            Dim promptVolume As Byte = data_count(18)
            Dim doorbellVolume As Byte = data_count(19)

            MUSIC.Append($" 全局百分比音量:{globalVolume},")
            MUSIC.Append($"音乐音量:{musicVolume},")

            MUSIC.Append($"提示音音量:{promptVolume},")
            MUSIC.Append($"门铃音量:{doorbellVolume};")
        Catch ex As Exception
            WriteErrorLog(ex)
            Return MUSIC
        End Try
        Return MUSIC
    End Function

    '设定音量默认参数
    Public Function Set_Volume_parameters(data_count As Byte(), ByRef MUSIC As List(Of String)) As String
        ' The send lists the requested volumes and the reply shows only a status. There is no Case
        ' Else, so any other byte 7 value returns an empty string without adding a direction line.
        Dim str As New StringBuilder()
        Try
            Select Case data_count(7)
                '发送
                Case &H21
                    MUSIC.Add("发送")
                    Dim Upper2Bits As Byte = (data_count(1) >> 6) And &H3

                    Dim Lower4Bits As Byte = data_count(1) And &HF

                    If Upper2Bits = 0 Then
                        ' The send header ends with a comma, but the reply header below ends with
                        ' nothing, so reply status text is joined straight onto the sequence
                        ' number.
                        str.Append($"(首发，单发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 1 Then
                        str.Append($"(首发，群发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 2 Then
                        str.Append($"(重发，单发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 3 Then
                        str.Append($"(重发，群发)发送序号：{Lower4Bits},")
                    End If

                    ' Bytes 8–10 carry default, maximum and minimum volume in decimal; no
                    ' separators are appended between these fields, so they run together in the
                    ' text.
                    Dim defaultVolume As Byte = data_count(8)
                    Dim maxVolume As Byte = data_count(9)
                    Dim minVolume As Byte = data_count(10)

                    str.Append($"默认音量：{defaultVolume}")
                    str.Append($"最大音量：{maxVolume}")
                    str.Append($"最小音量：{minVolume}(不支持设置)")

                    ' Prompt and doorbell volumes are written as the fixed text 0, not read from
                    ' the frame.
                    str.Append($"提示音音量：0")
                    str.Append($"门铃音量：0")
                '回复
                Case &H31
                    MUSIC.Add("回复")
                    Dim Upper2Bits As Byte = (data_count(1) >> 6) And &H3

                    Dim Lower4Bits As Byte = data_count(1) And &HF

                    If Upper2Bits = 0 Then
                        str.Append($"(首发，单发)发送序号：{Lower4Bits}")
                    ElseIf Upper2Bits = 1 Then
                        str.Append($"(首发，群发)发送序号：{Lower4Bits}")
                    ElseIf Upper2Bits = 2 Then
                        str.Append($"(重发，单发)发送序号：{Lower4Bits}")
                    ElseIf Upper2Bits = 3 Then
                        str.Append($"(重发，群发)发送序号：{Lower4Bits}")
                    End If

                    ' Success &HE0 appends nothing; any unrecognised code appends "未知错误".
                    Select Case data_count(8)
                        Case &HE0
                        Case &HE1
                            str.Append($"校验错误")
                        Case &HE2
                            str.Append($"命令错误")
                        Case &HE3
                            str.Append($"参数错误")
                        Case &HE4
                            str.Append($"其他错误")
                        Case Else
                            str.Append($"未知错误")
                    End Select
            End Select
        Catch ex As Exception
            WriteErrorLog(ex)
        End Try

        Return str.ToString
    End Function

    '指定播放状态
    Public Function Specify_play_state(data_count As Byte(), ByRef MUSIC As List(Of String)) As String
        ' Send frames describe a player command with its folder, file and sleep-aid ramp settings;
        ' reply frames carry only the sequence header and status.
        Dim str As New StringBuilder()
        Try
            Select Case data_count(7)
                Case &H22
                    MUSIC.Add("发送")
                    Dim Upper2Bits As Byte = (data_count(1) >> 6) And &H3

                    Dim Lower4Bits As Byte = data_count(1) And &HF

                    If Upper2Bits = 0 Then
                        str.Append($"(首发，单发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 1 Then
                        str.Append($"(首发，群发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 2 Then
                        str.Append($"(重发，单发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 3 Then
                        str.Append($"(重发，群发)发送序号：{Lower4Bits},")
                    End If

                    ' Byte 8 is the player ID. Only 1, room music, is decoded further; any other
                    ' ID appends "暂无此播放器" and stops, so bytes 9 onward are not read.
                    Dim PlayerID As Byte = data_count(8)
                    Select Case PlayerID
                        Case &H1
                            str.Append($"房间音乐")

                            ' Byte 9 is the requested action 0–8; other values add no label, but
                            ' the folder chain still runs.
                            Select Case data_count(9)
                                Case &H0
                                    str.Append($"播放状态：播放;")
                                Case &H1
                                    str.Append($"播放状态：暂停;")
                                Case &H2
                                    str.Append($"播放状态：停止;")
                                Case &H3
                                    str.Append($"播放状态：下一曲;")
                                Case &H4
                                    str.Append($"播放状态：上一曲;")
                                Case &H5
                                    str.Append($"播放状态：快进;")
                                Case &H6
                                    str.Append($"播放状态：快退;")
                                Case &H7
                                    str.Append($"播放状态：单曲播放;")
                                Case &H8
                                    str.Append($"播放状态：抢先播放;")
                            End Select
                            ' Hands off to the chain that reads bytes 10–16 in order: folder, file
                            ' name, file type, then ramp times and volume limits.
                            str = Room_Folder_Name(data_count, str)
                        Case Else
                            str.Append($"暂无此播放器")
                    End Select
                Case &H32
                    MUSIC.Add("回复")
                    Dim Upper2Bits As Byte = (data_count(1) >> 6) And &H3

                    Dim Lower4Bits As Byte = data_count(1) And &HF

                    If Upper2Bits = 0 Then
                        str.Append($"(首发，单发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 1 Then
                        str.Append($"(首发，群发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 2 Then
                        str.Append($"(重发，单发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 3 Then
                        str.Append($"(重发，群发)发送序号：{Lower4Bits},")
                    End If
                    ' Unlike Set_volume, success &HE0 here appends an explicit "无错误;".
                    Select Case data_count(8)
                        Case &HE0
                            str.Append($"无错误;")
                        Case &HE1
                            str.Append($"校验错误;")
                        Case &HE2
                            str.Append($"命令错误;")
                        Case &HE3
                            str.Append($"参数错误;")
                        Case &HE4
                            str.Append($"其他错误;")
                        Case Else
                            str.Append($"未知错误;")
                    End Select
            End Select
        Catch ex As Exception
            WriteErrorLog(ex)
        End Try

        Return str.ToString
    End Function

    '房间音乐文件夹
    Public Function Room_Folder_Name(data_count As Byte(), MUSIC As StringBuilder) As StringBuilder
        Try
            ' Byte 10 picks one of eight folders 0–7, which adds three sleep-aid folders to the
            ' five in the state reply; unknown values append nothing.
            Select Case data_count(10)
                Case &H0
                    MUSIC.Append($" 文件夹名:音乐文件夹,")
                Case &H1
                    MUSIC.Append($" 文件夹名:提示音文件夹,")
                Case &H2
                    MUSIC.Append($" 文件夹名:助眠文件夹,")
                Case &H3
                    MUSIC.Append($" 文件夹名:门铃文件夹,")
                Case &H4
                    MUSIC.Append($" 文件夹名:欢迎词文件夹,")
                Case &H5
                    MUSIC.Append($" 文件夹名:冥想助眠,")
                Case &H6
                    MUSIC.Append($" 文件夹名:海浪助眠,")
                Case &H7
                    MUSIC.Append($" 文件夹名:森林助眠,")
            End Select

            ' These room helpers catch exceptions without returning early, so a failure deeper in
            ' the chain is logged there and this method still returns the builder with everything
            ' appended so far.
            MUSIC = Room_File_Name(data_count, MUSIC)
        Catch ex As Exception
            WriteErrorLog(ex)
        End Try

        Return MUSIC
    End Function

    '房间音乐的文件名
    Public Function Room_File_Name(data_count As Byte(), MUSIC As StringBuilder) As StringBuilder
        Try
            ' Zero-pads byte 11 to three digits, as in the state reply, so 12 shows "012".
            Dim fileName As String = Format(data_count(11), "000")
            MUSIC.Append($"文件名：{fileName},")
            MUSIC = Room_File_Type(data_count, MUSIC)
        Catch ex As Exception
            WriteErrorLog(ex)
        End Try

        Return MUSIC
    End Function

    '文件类型
    Public Function Room_File_Type(data_count As Byte(), MUSIC As StringBuilder) As StringBuilder
        Try
            ' Only bit 7 of byte 12 is tested: clear gives mp3 and set gives wav, and bits 6–0 are
            ' not read. Example: &H80 gives wav.
            Select Case (data_count(12) >> 7) And &H1
                Case 0
                    MUSIC.Append($"文件类型：mp3;")
                Case 1
                    MUSIC.Append($"文件类型：wav;")
            End Select
            MUSIC = Room_Up_volume_gradient(data_count, MUSIC)
        Catch ex As Exception
            WriteErrorLog(ex)
        End Try

        Return MUSIC
    End Function

    '助眠播放上升阶段总时间
    Public Function Room_Up_volume_gradient(data_count As Byte(), MUSIC As StringBuilder) As StringBuilder
        Try
            ' Byte 13 is shown as a whole number of seconds, 0–255.
            Dim riseTime As Byte = data_count(13)
            MUSIC.Append($" 助眠播放上升阶段总时间:{riseTime}s,")
            MUSIC = Room_Drop_volume_gradient(data_count, MUSIC)
        Catch ex As Exception
            WriteErrorLog(ex)
        End Try
        Return MUSIC
    End Function

    '助眠播放下降阶段总时间，助眠最高音量，助眠最低音量
    Public Function Room_Drop_volume_gradient(data_count As Byte(), MUSIC As StringBuilder) As StringBuilder
        Try
            ' Bytes 14–16 are fall time, highest and lowest sleep volume; index 16 is the last
            ' this chain reads, so a complete send frame needs at least 17 bytes.
            Dim fallTime As Byte = data_count(14)
            MUSIC.Append($"助眠播放下降阶段总时间:{fallTime}s,")

            Dim highestVolume As Byte = data_count(15)
            Dim lowestVolume As Byte = data_count(16)
            MUSIC.Append($"助眠最高音量:{highestVolume},")
            MUSIC.Append($"助眠最低音量:{lowestVolume};")
        Catch ex As Exception
            WriteErrorLog(ex)
        End Try
        Return MUSIC
    End Function

    '设定音量
    Public Function Set_volume(data_count As Byte(), ByRef MUSIC As List(Of String)) As String
        ' Send frames print the target player and then the adjustment block; reply frames print
        ' the header and a status.
        Dim str As New StringBuilder()
        Try
            Select Case data_count(7)
                '发送
                Case &H23
                    MUSIC.Add("发送")
                    Dim Upper2Bits As Byte = (data_count(1) >> 6) And &H3

                    Dim Lower4Bits As Byte = data_count(1) And &HF

                    If Upper2Bits = 0 Then
                        str.Append($"(首发，单发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 1 Then
                        str.Append($"(首发，群发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 2 Then
                        str.Append($"(重发，单发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 3 Then
                        str.Append($"(重发，群发)发送序号：{Lower4Bits},")
                    End If

                    ' Only ID 1 gets a label; any other ID appends nothing, and the adjustment
                    ' block is decoded in every case.
                    Dim PlayerID As Byte = data_count(8)
                    Select Case PlayerID
                        Case &H1
                            str.Append($"指定播放器:房间音乐")
                        Case Else
                    End Select
                    ' Unlike the other chains, the fields in this block are printed as hex text
                    ' rather than decimal.
                    str = Set_adjustment_mode(data_count, str)
                    '回复
                Case &H33
                    MUSIC.Add("回复")
                    Dim Upper2Bits As Byte = (data_count(1) >> 6) And &H3

                    Dim Lower4Bits As Byte = data_count(1) And &HF

                    If Upper2Bits = 0 Then
                        str.Append($"(首发，单发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 1 Then
                        str.Append($"(首发，群发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 2 Then
                        str.Append($"(重发，单发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 3 Then
                        str.Append($"(重发，群发)发送序号：{Lower4Bits},")
                    End If

                    ' Success appends nothing and unknown codes append "未知错误", matching the
                    ' default-volume reply.
                    Select Case data_count(8)
                        Case &HE0
                        Case &HE1
                            str.Append($"校验错误")
                        Case &HE2
                            str.Append($"命令错误")
                        Case &HE3
                            str.Append($"参数错误")
                        Case &HE4
                            str.Append($"其他错误")
                        Case Else
                            str.Append($"未知错误")
                    End Select
            End Select
        Catch ex As Exception
            WriteErrorLog(ex)
        End Try

        Return str.ToString
    End Function


    '设定音量的调节模式
    Public Function Set_adjustment_mode(data_count As Byte(), MUSIC As StringBuilder) As StringBuilder
        Try

            ' BitConverter.ToString renders each byte from index 10 to the end as two uppercase
            ' hex digits joined by hyphens. Splitting on '-' therefore gives one entry per byte,
            ' and entries 0–7 are bytes 10–17. Example: byte 10 = 50 shows "32" and byte 11 = 100
            ' shows "64".
            Dim hexString As String = BitConverter.ToString(data_count, 10)
            Dim hexArray As String() = hexString.Split("-"c)
            ' Needs at least 18 bytes in the array; with fewer, an exception is raised before any
            ' append, so the catch leaves the builder without any adjustment text.
            Dim AbsoluteVolume As String = hexArray(0)
            Dim GlobalPercentage As String = hexArray(1)
            Dim Mute As String = hexArray(2)
            Dim RelativeOperation As String = hexArray(3)
            Dim RelativeLoopback As String = hexArray(4)
            Dim MusicLoop As String = hexArray(5)
            Dim PromptLoop As String = hexArray(6)
            Dim DoorBellLoop As String = hexArray(7)

            MUSIC.Append($"设定调节模式:")
            MUSIC.Append($"绝对音量值:{AbsoluteVolume},")
            MUSIC.Append($"全局百分比:{GlobalPercentage},")
            MUSIC.Append($"静音:{Mute},")
            MUSIC.Append($"相对音量操作:{RelativeOperation},")
            MUSIC.Append($"相对音量操作回路:{RelativeLoopback},")
            MUSIC.Append($"音乐回路:{MusicLoop},")
            MUSIC.Append($"提示音回路:{PromptLoop},")
            MUSIC.Append($"门铃回路:{DoorBellLoop};")

        Catch ex As Exception
            WriteErrorLog(ex)
        End Try

        Return MUSIC
    End Function

    '查询音量默认参数
    Public Function Current_Volume_parameters(data_count As Byte(), ByRef MUSIC As List(Of String)) As String
        ' The query send has no payload beyond the header; the reply's status and five volume
        ' values are decoded by Current_Volume_ErrCode.
        Dim str As New StringBuilder()
        Try
            Select Case data_count(7)
                '发送
                Case &H24
                    MUSIC.Add("发送")
                    Dim Upper2Bits As Byte = (data_count(1) >> 6) And &H3

                    Dim Lower4Bits As Byte = data_count(1) And &HF

                    If Upper2Bits = 0 Then
                        str.Append($"(首发，单发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 1 Then
                        str.Append($"(首发，群发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 2 Then
                        str.Append($"(重发，单发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 3 Then
                        str.Append($"(重发，群发)发送序号：{Lower4Bits},")
                    End If

                    '回复
                Case &H34
                    MUSIC.Add("回复")
                    Dim Upper2Bits As Byte = (data_count(1) >> 6) And &H3

                    Dim Lower4Bits As Byte = data_count(1) And &HF

                    If Upper2Bits = 0 Then
                        str.Append($"(首发，单发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 1 Then
                        str.Append($"(首发，群发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 2 Then
                        str.Append($"(重发，单发)发送序号：{Lower4Bits},")
                    ElseIf Upper2Bits = 3 Then
                        str.Append($"(重发，群发)发送序号：{Lower4Bits},")
                    End If
                    ' Status and volume values are decoded in one helper because the values begin
                    ' right after the status byte.
                    str = Current_Volume_ErrCode(data_count, str)
            End Select
        Catch ex As Exception
            WriteErrorLog(ex)
        End Try

        Return str.ToString
    End Function

    '查询音量默认参数的错误码
    Public Function Current_Volume_ErrCode(data_count As Byte(), str As StringBuilder) As StringBuilder
        ' Read outside the Try, so a frame shorter than 9 bytes throws out of this method and is
        ' caught and logged by Current_Volume_parameters instead.
        Dim errCode As Byte = data_count(8)
        Try
            ' Success appends nothing; the five volume fields follow in every case, even after an
            ' error code.
            Select Case errCode
                Case &HE0

                Case &HE1
                    str.Append($"校验错误")
                Case &HE2
                    str.Append($"命令错误")
                Case &HE3
                    str.Append($"参数错误")
                Case &HE4
                    str.Append($"其他错误")
                Case Else
                    str.Append($"未知错误")
            End Select

            '默认音量
            Dim defaultVolume As String = $"默认音量:{data_count(9)},"
            '最大音量
            Dim maxVolume As String = $"最大音量:{data_count(10)},"
            '最小音量
            Dim minVolume As String = $"最小音量:{data_count(11)},"
            '提示音音量
            Dim promptVolume As String = $"提示音音量:{data_count(12)},"
            '门铃音量
            Dim doorbellVolume As String = $"门铃音量:{data_count(13)};"
            ' Each field is formatted into its own string before any is appended, so a reply
            ' shorter than 14 bytes throws while building and appends no volume field at all.
            ' Bytes 9–13 are default, maximum, minimum, prompt and doorbell volume in decimal.
            str.Append(defaultVolume).Append(maxVolume).Append(minVolume).Append(promptVolume).Append(doorbellVolume)
        Catch ex As Exception
            WriteErrorLog(ex)
        End Try
        Return str
    End Function

    '查询音量
    Public Function Current_Volume(data_count As Byte(), ByRef MUSIC As List(Of String)) As String
        ' The send is header only; the reply adds the status and the current volume.
        Dim str As New StringBuilder()
        Try
            Select Case data_count(7)
                '发送
                Case &H26
                    MUSIC.Add("发送")
                    Dim Upper2Bits As Byte = (data_count(1) >> 6) And &H3

                    Dim Lower4Bits As Byte = data_count(1) And &HF

                    If Upper2Bits = 0 Then
                        str.Append($"(首发，单发)发送序号：{Lower4Bits};")
                    ElseIf Upper2Bits = 1 Then
                        str.Append($"(首发，群发)发送序号：{Lower4Bits};")
                    ElseIf Upper2Bits = 2 Then
                        str.Append($"(重发，单发)发送序号：{Lower4Bits};")
                    ElseIf Upper2Bits = 3 Then
                        str.Append($"(重发，群发)发送序号：{Lower4Bits};")
                    End If

                    '回复
                Case &H36
                    MUSIC.Add("回复")
                    Dim Upper2Bits As Byte = (data_count(1) >> 6) And &H3

                    Dim Lower4Bits As Byte = data_count(1) And &HF

                    If Upper2Bits = 0 Then
                        str.Append($"(首发，单发)发送序号：{Lower4Bits};")
                    ElseIf Upper2Bits = 1 Then
                        str.Append($"(首发，群发)发送序号：{Lower4Bits};")
                    ElseIf Upper2Bits = 2 Then
                        str.Append($"(重发，单发)发送序号：{Lower4Bits};")
                    ElseIf Upper2Bits = 3 Then
                        str.Append($"(重发，群发)发送序号：{Lower4Bits};")
                    End If
                    ' There is no Case Else, so an unrecognised status appends nothing, and &HE0
                    ' also appends nothing.
                    Select Case data_count(8)
                        Case &HE0

                        Case &HE1
                            str.Append($"校验错误")
                        Case &HE2
                            str.Append($"命令错误")
                        Case &HE3
                            str.Append($"参数错误")
                        Case &HE4
                            str.Append($"其他错误")
                    End Select
                    ' Byte 9 is appended whatever byte 8 held. Example: byte 9 = 40 gives "
                    ' 当前音量:40;".
                    str.Append($" 当前音量:{data_count(9)};")
            End Select
        Catch ex As Exception
            WriteErrorLog(ex)
        End Try

        Return str.ToString()
    End Function

    '设定循环模式
    Public Function Set_cycle_mode(data_count As Byte(), ByRef MUSIC As List(Of String)) As String
        ' Send frames name the player and the loop mode; reply frames give the status.
        Dim str As New StringBuilder()
        Try
            Select Case data_count(7)
                '发送
                Case &H29
                    MUSIC.Add("发送")
                    Dim Upper2Bits As Byte = (data_count(1) >> 6) And &H3

                    Dim Lower4Bits As Byte = data_count(1) And &HF

                    If Upper2Bits = 0 Then
                        str.Append($"(首发，单发)发送序号：{Lower4Bits};")
                    ElseIf Upper2Bits = 1 Then
                        str.Append($"(首发，群发)发送序号：{Lower4Bits};")
                    ElseIf Upper2Bits = 2 Then
                        str.Append($"(重发，单发)发送序号：{Lower4Bits};")
                    ElseIf Upper2Bits = 3 Then
                        str.Append($"(重发，群发)发送序号：{Lower4Bits};")
                    End If
                    str = Set_cycle_mode_Specify_player(data_count, str)
                    '回复
                Case &H39
                    MUSIC.Add("回复")
                    Dim Upper2Bits As Byte = (data_count(1) >> 6) And &H3

                    Dim Lower4Bits As Byte = data_count(1) And &HF

                    If Upper2Bits = 0 Then
                        str.Append($"(首发，单发)发送序号：{Lower4Bits};")
                    ElseIf Upper2Bits = 1 Then
                        str.Append($"(首发，群发)发送序号：{Lower4Bits};")
                    ElseIf Upper2Bits = 2 Then
                        str.Append($"(重发，单发)发送序号：{Lower4Bits};")
                    ElseIf Upper2Bits = 3 Then
                        str.Append($"(重发，群发)发送序号：{Lower4Bits};")
                    End If
                    ' Only three status codes are labelled here; &HE3, &HE4 and any others append
                    ' nothing.
                    Select Case data_count(8)
                        Case &HE0
                            str.Append($"无错误;")
                        Case &HE1
                            str.Append($"校验错误")
                        Case &HE2
                            str.Append($"命令错误")
                    End Select
                ' The dispatcher only passes &H29 or &H39, so this branch runs only for a direct
                ' call with another byte.
                Case Else
                    MUSIC.Add("未知")
                    Return str.ToString
            End Select
        Catch ex As Exception
            WriteErrorLog(ex)
        End Try

        Return str.ToString
    End Function

    '设定循环模式，指定播放器
    Public Function Set_cycle_mode_Specify_player(data_count As Byte(), str As StringBuilder) As StringBuilder
        Try
            ' Byte 8 names one of four player targets 1–4; other values add no label, and the loop
            ' mode at byte 9 is still decoded.
            Select Case data_count(8)
                Case &H1
                    str.Append($"房间音乐：")
                Case &H2
                    str.Append($"洗手间音乐：")
                Case &H3
                    str.Append($"房间和洗手间：")
                Case &H4
                    str.Append($"门铃：")
            End Select
            str = Specify_cycle_mode(data_count, str)
        Catch ex As Exception
            WriteErrorLog(ex)
        End Try
        Return str
    End Function

    '指定循环模式
    Public Function Specify_cycle_mode(data_count As Byte(), str As StringBuilder) As StringBuilder
        Try
            ' Uses the same code table as the state reply's loop mode: 4 and values above 5 append
            ' nothing. Example: byte 9 = 3 gives "随机播放;".
            Select Case data_count(9)
                Case &H0
                    str.Append($"全部循环;")
                Case &H1
                    str.Append($"单曲循环;")
                Case &H2
                    str.Append($"文件夹循环;")
                Case &H3
                    str.Append($"随机播放;")
                Case &H5
                    str.Append($"顺序播放;")
            End Select
        Catch ex As Exception
            WriteErrorLog(ex)
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Handles the base Load event with an empty body; decoding happens only through calls to
    ''' Parsing_C5_MUSIC_DATA.
    ''' </summary>
    Private Sub C5_MUSIC_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub


End Class
