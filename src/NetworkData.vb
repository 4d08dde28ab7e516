''' <summary>
''' Turns one binary network frame into readable Chinese text for display or logging.
''' Parsing_Network_Data reads the fixed header (function code, frame number, project number, last
''' octets of the host address), cuts out the payload and passes it to the per-function parser
''' chosen by the function code. It appends each piece of text to the caller's list. Each parser
''' receives only the payload and the direction flag, reads fixed byte offsets for that direction,
''' and builds its result field by field in a StringBuilder. Every method catches its own
''' exceptions, writes them to AdminLog.ApplicationLog and returns the text built so far, so a short
''' or malformed frame gives truncated text instead of throwing.
''' </summary>
Public Class NetworkData
    ''' <summary>
    ''' Direction values that are compared against the Boolean state parameter. In Visual Basic True
    ''' converts to -1 and False to 0, so state True selects the 接收 branches and False selects the
    ''' 发送 branches in the parsers below that branch on it. Changing either number would break that
    ''' link between the flag and the branch.
    ''' </summary>
    Enum states
        接收 = -1
        发送 = 0
    End Enum
    ''' <summary>
    ''' Fills Type_Param in a fixed order: frame number, then the project/host line, then either the
    ''' function name and the parser's text, or 无参数数据 when there is no payload. The list passed in
    ''' is the one that gets modified, and the same object is returned. A function code with no
    ''' matching Case adds no name but still adds the parser result, which is then an empty string.
    ''' The frame needs at least 15 bytes for the header reads to succeed.
    ''' </summary>
    Public Function Parsing_Network_Data(ByVal data_content() As Byte, ByRef Type_Param As List(Of String), state As Boolean) As List(Of String)
        Try
            ' Header offsets are fixed. Byte 8 is the function code, bytes 9-10 and 11-12 are
            ' little-endian 16-bit values, and bytes 13-14 are the last two address octets. Bytes
            ' 0-7 are not read here.
            Dim function_code As Byte = data_content(8)    '帧功能码
            ' Low byte first: byte 9 = 0x34 and byte 10 = 0x12 give 0x12*256+0x34 = 4660.
            ' Multiplying a Byte by the Integer literal 256 makes the whole sum an Integer, so it
            ' cannot overflow a Byte.
            Dim frame_number As Integer = (data_content(10) * 256 + data_content(9))  '帧号
            Dim project_number As Integer = (data_content(12) * 256 + data_content(11)) '项目编号
            Type_Param.Add(String.Format("帧号:{0}", frame_number))
            ' Only the last two octets come from the frame. The first two are fixed text in the
            ' format string, and bytes 13 and 14 are printed as plain decimals.
            Type_Param.Add(String.Format("项目编码:{0},主机IP地址:192.168.{1}.{2}", project_number, data_content(13), data_content(14)))
            ' Stays empty when the function code matches no Case, and that empty string is still
            ' appended at the Add after the Select.
            Dim state_type = ""
            ' Payload length is the frame length minus 17, which excludes the 15 header bytes
            ' before it and 2 trailing bytes after it. A frame of 17 bytes or fewer has no payload
            ' and takes the Else branch. A 20-byte frame gives a 3-byte payload covering frame
            ' bytes 15-17.
            If data_content.Length - 17 > 0 Then
                ' Every parser works on this copy, so all offsets in the methods below count from
                ' payload byte 0, which is frame byte 15.
                Dim DataParse_Content As Byte() = data_content.Skip(15).Take(data_content.Length - 17).ToArray   '传递过来的数据内容
                ' Each function name is appended before its parser runs, so the name appears in
                ' the list even when the parser stops partway and returns partial text.
                Select Case function_code
                    Case 1
                        Type_Param.Add("搜索主机")
                        state_type = Search_The_Host(DataParse_Content, state)
                    Case 10
                        Type_Param.Add("固件升级启动")
                        state_type = Firmware_Upgrade_Start(DataParse_Content, state)
                    Case 14
                        Type_Param.Add("设备状态变化主动上报")
                        state_type = Devicestatus_Changes_Reported(DataParse_Content, state)
                    Case 15
                        Type_Param.Add("服务器下发设备控制参数")
                        state_type = Deliversdevice_Control_Parameters(DataParse_Content, state)
                    Case 8
                        Type_Param.Add("请求时间")
                        state_type = Request_Time(DataParse_Content, state)
                    Case 34
                        Type_Param.Add("授权")
                        state_type = Authorization(DataParse_Content, state)
                    Case 37
                        Type_Param.Add("查询授权时间")
                        state_type = Querying_Authorization_Time(DataParse_Content, state)
                    Case 48
                        Type_Param.Add("读取映射寄存器内容")
                        state_type = Read_Contents_Mapregister(DataParse_Content, state)
                    Case 49
                        Type_Param.Add("设置映射寄存器内容")
                        state_type = Set_Contents_Mappingregister(DataParse_Content, state)
                    Case 112
                        Type_Param.Add("透传下发命令")
                        state_type = Transparent_Transmission_Delivers_Commands(DataParse_Content, state)
                    Case 113
                        Type_Param.Add("透传上报")
                        state_type = Passthrough_Report(DataParse_Content, state)
                    Case 160
                        Type_Param.Add("时间同步")
                        state_type = Time_Synchronization(DataParse_Content, state)
                    Case 177
                        Type_Param.Add("读取主机系统参数信息")
                        state_type = Read_Parameter_Information(DataParse_Content, state)
                    Case 209
                        Type_Param.Add("启动设备测试")
                        state_type = Startup_Device_Test(DataParse_Content, state)
                    Case 210
                        Type_Param.Add("配置设备存在")
                        state_type = Configuration_Device_Exists(DataParse_Content, state)
                    Case 211
                        Type_Param.Add("读取配置设备")
                        state_type = Reading_Configuration_Devices(DataParse_Content, state)
                    Case 178
                        Type_Param.Add("BLV_Cx升级命令")
                        state_type = BLV_Cx_Upgrade_Command(DataParse_Content, state)
                    Case 179
                        Type_Param.Add("BLV_Cx校验命令")
                        state_type = BLV_Cx_Verification_Command(DataParse_Content, state)
                    Case 180
                        Type_Param.Add("BLV_Cx复位命令")
                        state_type = BLV_Cx_Reset_Command(DataParse_Content, state)
                    Case 181
                        Type_Param.Add("BLV_Cx配置文件下发命令")
                        state_type = BLV_Cx_Configuration_File_Send_Commands(DataParse_Content, state)
                End Select
                ' Appended once for whichever branch ran, even when the parser returned an empty
                ' string.
                Type_Param.Add(state_type)
            Else
                ' Frames with no payload never reach a parser, so the list ends with this marker
                ' instead of parsed text.
                state_type = "无参数数据"
                Type_Param.Add(state_type)
            End If
        Catch ex As Exception
            ' Reached when a header read or a list update throws, for example on a frame shorter
            ' than 15 bytes. Parser failures are caught inside each parser instead. Entries added
            ' before the failure stay in the list.
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return Type_Param
    End Function
    '搜索主机
    Public Function Search_The_Host(data As Byte(), state As Boolean) As String
        ' Decodes the search-host payload. For state False it reads a host description at fixed
        ' offsets up to byte 86; for state True it reads the requesting software's address and
        ' port from bytes 5-10. Only bytes 0-46 are indexed directly in the False branch, so a
        ' shorter payload throws, while a shorter tail only shortens the text fields read with
        ' Skip and Take.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            Select Case state
                Case states.发送
                    ' Bytes 0-11 hold three dotted addresses in byte order, four bytes each:
                    ' server, subnet mask, gateway.
                    Dim server_ip As String = String.Format("{0}.{1}.{2}.{3}", data(0), data(1), data(2), data(3))    '服务器IP地址
                    Dim subnet_mask As String = String.Format("{0}.{1}.{2}.{3}", data(4), data(5), data(6), data(7))   '子网掩码
                    Dim gateway As String = String.Format("{0}.{1}.{2}.{3}", data(8), data(9), data(10), data(11))   '网关
                    ' Port is little-endian in bytes 12-13: 0x1F, 0x90 gives 0x90*256+0x1F =
                    ' 36895. The Integer result becomes a String through implicit conversion on
                    ' assignment.
                    Dim port As String = data(13) * 256 + data(12)  '端口
                    ' The six MAC bytes at 14-19 are rendered by BitConverter as upper-case hex
                    ' pairs, with the dashes replaced by spaces, so bytes 0A 1B become "0A 1B".
                    Dim mac_address As String = BitConverter.ToString(data.Skip(14).Take(6).ToArray).Replace("-", " ")    'mac地址
                    ' Bytes 20-39 are decoded as UTF-8 text. Trailing zero bytes stay in the
                    ' string as NUL characters rather than ending it.
                    Dim version_number As String = System.Text.Encoding.UTF8.GetString(data.Skip(20).Take(20).ToArray)
                    ' Configuration version is little-endian at 40-41. Byte 42 is not read, and
                    ' the DNS address starts at 43.
                    Dim config_version_number As String = data(41) * 256 + data(40)  '配置数据版本号
                    Dim dns_address As String = String.Format("{0}.{1}.{2}.{3}", data(43), data(44), data(45), data(46))   'DNS服务器地址
                    ' Two 16-byte UTF-8 text fields sit at 47-62 and 63-78. Take stops at the end
                    ' of the array, so a shorter payload gives shorter strings rather than an
                    ' exception.
                    Dim house_type_remarks As String = System.Text.Encoding.UTF8.GetString(data.Skip(47).Take(16).ToArray)     '房型备注
                    Dim room_number_remarks As String = System.Text.Encoding.UTF8.GetString(data.Skip(63).Take(16).ToArray)     '房号备注
                    ' House type and room IDs are the four-byte groups at 79-82 and 83-86,
                    ' converted by DataTypes.ByteToInt.
                    Dim house_type_number As String = DataTypes.ByteToInt(data.Skip(79).Take(4).ToArray).ToString  '房型（图纸）编号
                    Dim room_number As String = DataTypes.ByteToInt(data.Skip(83).Take(4).ToArray).ToString     '房号编号
                    ' The format string spans two source lines, so the result contains that line
                    ' break and the leading spaces before DNS地址.
                    sb.Append(String.Format("服务器IP地址:{0};子网掩码:{1};网关:{2};端口:{3};MAC地址:{4};版本号:{5};配置数据版本号:{6},
                             DNS地址:{7};房型备注:{8};房号备注:{9};房型ID:{10};房号ID:{11};", server_ip, subnet_mask, gateway, port, mac_address, version_number, config_version_number, dns_address, house_type_remarks, room_number_remarks, house_type_number, room_number))
                Case states.接收
                    ' In this direction bytes 0-4 are not read. The software address is bytes 5-8
                    ' and its port is little-endian at 9-10.
                    Dim ip_address As String = String.Format("{0}.{1}.{2}.{3}", data(5), data(6), data(7), data(8)) '配置软件IP地址
                    Dim port As String = data(10) * 256 + data(9)   '端口号
                    sb.Append(String.Format("配置软件IP地址:{0},配置软件端口:{1}", ip_address, port))
            End Select
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
    '固件升级启动
    Public Function Firmware_Upgrade_Start(data As Byte(), state As Boolean) As String
        ' Decodes the firmware-upgrade start frame. State True carries a one-byte status, and
        ' state False carries the upgrade request parameters. Status values outside 0-5 add
        ' nothing, so the result can be an empty string.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            Select Case state
                Case states.接收
                    Select Case data(0)
                        Case 0
                            sb.Append("状态：就绪;")
                        Case 1
                            sb.Append("状态：成功;")
                        Case 2
                            sb.Append("状态：失败;")
                        Case 3
                            sb.Append("状态：文件块数错误;")
                        Case 4
                            sb.Append("状态：文件类型错误;")
                        Case 5
                            sb.Append("状态：文件MD5值错误;")
                    End Select
                Case states.发送
                    ' Bytes 0-3 are the configuration software address, and bytes 4-5 are its
                    ' little-endian port.
                    Dim ip As String = String.Format("{0}.{1}.{2}.{3}", data(0), data(1), data(2), data(3))    '配置软件IP地址
                    Dim port As String = data(5) * 256 + data(4)   '配置端口号
                    ' The 16 MD5 bytes at 6-21 are decoded as UTF-8 text rather than rendered as
                    ' hex.
                    Dim md5_Value As String = System.Text.Encoding.UTF8.GetString(data.Skip(6).Take(16).ToArray)     '升级文件MD5值
                    ' Total block count is a 16-bit little-endian value at 22-23, so it ranges
                    ' from 0 to 65535.
                    Dim total_blocks As String = data(23) * 256 + data(22)   '文件总块数
                    sb.Append(String.Format("配置软件IP地址：{0};配置端口号：{1};升级文件MD5值：{2};文件总块数：{3}", ip, port, md5_Value, total_blocks))
            End Select
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
    '设备状态变化主动上报
    Public Function Devicestatus_Changes_Reported(data As Byte(), state As Boolean) As String
        ' Decodes an unsolicited status report. It has an 8-byte fixed head, then data(7) report
        ' records of 6 bytes each, then a fault count byte followed by that many 6-byte fault
        ' records. The state flag is not consulted here.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            ' An empty payload returns an empty string. A non-empty payload is indexed at least up
            ' to byte 8 (the fault count when there are no reports), so anything shorter throws
            ' and the text built so far is returned.
            If data.Count > 0 Then
                Select Case data(0)
                    Case 1
                        sb.Append("系统锁:打开;")
                    Case 2
                        sb.Append("系统锁:关闭;")
                End Select
                ' Byte 1 is printed as a raw card type number. Byte 2 is the door contact, and
                ' only the values 1 and 2 produce text for it.
                sb.Append(String.Format("卡类型:{0};", data(1)))
                Select Case data(2)
                    Case 1
                        sb.Append("门磁状态:开;")
                    Case 2
                        sb.Append("门磁状态:关;")
                End Select
                ' Lock battery voltage is little-endian at 3-4 in millivolts. Byte 5 is not read,
                ' byte 6 is the air-conditioner count, and byte 7 is the number of report records
                ' that follow.
                sb.Append(String.Format("门锁电量:{0}mv;空调数量:{1};上报设备数量:{2};", data(4) * 256 + data(3), data(6), data(7)))
                ' Running offset into the payload. It starts at the first report record, and after
                ' the loop it points at the fault count byte. With two reports the records occupy
                ' 8-13 and 14-19, and the fault count is at 20.
                Dim number As Integer = 8
                If data(7) > 0 Then     '上报设备数量（0：没有上报设备；其他：有上报设备）
                    ' The upper bound is evaluated once, so the loop runs data(7) times, and each
                    ' pass reads six bytes starting at number.
                    For j As Integer = 1 To data(7)
                        Dim report_device_type As String = data(number)     '上报设备类型
                        Dim report_device_address As String = data(number + 1)      '上报设备地址
                        ' Fields within a record: +0 type, +1 address, +2/+3 little-endian status,
                        ' +4 action, +5 content. Type and address are held as strings through
                        ' implicit conversion, and the Select below compares them against numeric
                        ' cases.
                        Dim report_device_state As String = data(number + 3) * 256 + data(number + 2)      '上报设备状态
                        Select Case report_device_type
                            Case 0
                                ' Types 0, 1, 3 and 5 share one pattern: the action byte gives 1
                                ' on or 2 off (type 5 adds 6 for stop), followed by the raw
                                ' content byte.
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(指令场景);上报设备地址:{2};上报设备状态:{3};", j,
                                                                                              report_device_type, report_device_address, report_device_state))
                                Select Case data(number + 4)
                                    Case 1
                                        sb.Append("设备动作--开;")
                                    Case 2
                                        sb.Append("设备动作--关;")
                                End Select
                                sb.Append(String.Format("设备内容:{0}", data(number + 5)))
                            Case 1
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(强电继电器);上报设备地址:{2};上报设备状态:{3};", j,
                                                                                            report_device_type, report_device_address, report_device_state)) '强电继电器
                                Select Case data(number + 4)
                                    Case 1
                                        sb.Append("设备动作--开;")
                                    Case 2
                                        sb.Append("设备动作--关;")
                                End Select
                                sb.Append(String.Format("设备内容:{0}", data(number + 5)))
                            Case 2
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(弱点输入);上报设备地址:{2};上报设备状态:{3};", j,
                                                                                         report_device_type, report_device_address, report_device_state))
                            Case 3
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(弱点输出);上报设备地址:{2};上报设备状态:{3};", j,
                                                                                         report_device_type, report_device_address, report_device_state))
                                Select Case data(number + 4)
                                    Case 1
                                        sb.Append("设备动作--开;")
                                    Case 2
                                        sb.Append("设备动作--关;")
                                End Select
                                sb.Append(String.Format("设备内容:{0};", data(number + 5)))
                            Case 4
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(服务信息);上报设备地址:{2};", j, report_device_type, report_device_address))
                                ' Service records do not print the status word. Instead its high
                                ' byte at +3 selects one of thirteen service scenes, and values
                                ' outside 1-13 print no scene.
                                Select Case data(number + 3) And &HFF
                                    Case 1
                                        sb.Append("服务场景:入住;")
                                    Case 2
                                        sb.Append("服务场景:勿扰;")
                                    Case 3
                                        sb.Append("服务场景:清理;")
                                    Case 4
                                        sb.Append("服务场景:呼叫;")
                                    Case 5
                                        sb.Append("服务场景:洗衣;")
                                    Case 6
                                        sb.Append("服务场景:退房;")
                                    Case 7
                                        sb.Append("服务场景:稍后;")
                                    Case 8
                                        sb.Append("服务场景:SOS;")
                                    Case 9
                                        sb.Append("服务场景:送餐;")
                                    Case 10
                                        sb.Append("服务场景:开锁;")
                                    Case 11
                                        sb.Append("服务场景:行李;")
                                    Case 12
                                        sb.Append("服务场景:保险箱;")
                                    Case 13
                                        sb.Append("服务场景:门槛;")
                                End Select
                                Select Case data(number + 4)
                                    Case 1
                                        sb.Append("设备动作--开;")
                                    Case 2
                                        sb.Append("设备动作--关;")
                                End Select
                                sb.Append(String.Format("设备内容:{0}", data(number + 5)))
                            Case 5
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(干接点窗帘);上报设备地址:{2};上报设备状态:{3};", j,
                                                                                           report_device_type, report_device_address, report_device_state))
                                Select Case data(number + 4)
                                    Case 1
                                        sb.Append("设备动作--开;")
                                    Case 2
                                        sb.Append("设备动作--关;")
                                    Case 6
                                        sb.Append("设备动作--停;")
                                End Select
                                sb.Append(String.Format("设备内容:{0}", data(number + 5)))
                            Case 6
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(开关);上报设备地址:{2};上报设备状态:{3};", j,
                                                                                            report_device_type, report_device_address, report_device_state))
                                ' For switches the action byte decides how the content byte is
                                ' read. With on or off it is a brightness value; with 6 it is a
                                ' press kind (1 tap, 2 release, 3 long press).
                                Select Case data(number + 4)
                                    Case 1
                                        sb.Append(String.Format("设备动作--开;亮度值:{0}", data(number + 5)))
                                    Case 2
                                        sb.Append(String.Format("设备动作--关;亮度值:{0}", data(number + 5)))
                                    Case 6
                                        sb.Append("设备动作:停;")
                                        Select Case data(number + 5)
                                            Case 1
                                                sb.Append("状态：点按;")
                                            Case 2
                                                sb.Append("状态：松开;")
                                            Case 3
                                                sb.Append("状态：长按;")
                                        End Select
                                End Select
                            Case 7
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(空调);上报设备地址:{2};上报设备状态:{3};", j,
                                                                                          report_device_type, report_device_address, report_device_state))
                                ' The air conditioner packs its state into the action byte at +4:
                                ' bit 7 power, bits 6-5 mode, bits 4-3 fan, bits 3-2 valve, each
                                ' shifted down and masked with &H3. Shifting a Byte keeps the Byte
                                ' type, so >> 7 leaves only bit 7 (0 or 1).
                                Dim pwr As Byte = (data(number + 4) >> 7) And &H3   '开关机
                                Dim mode As Byte = (data(number + 4) >> 5) And &H3      '模式
                                Dim fan As Byte = (data(number + 4) >> 3) And &H3   '风速
                                Dim valve As Byte = (data(number + 4) >> 2) And &H3 '阀门
                                ' Set temperature is five bits split across two bytes. Bits 1-0 of
                                ' +4 become bits 4-3, and bits 7-5 of +5 become bits 2-0. And
                                ' binds tighter than Or, and the Byte << 3 drops bits moved past
                                ' bit 7. Example: +4 = 0x02 and +5 = 0xA0 give (0x10 And 0x1F) Or
                                ' 5 = 21.
                                Dim settemp As Byte = (data(number + 5) >> 5) And &H7 Or (data(number + 4) << 3) And &H1F   '设置温度
                                ' Room temperature is the low five bits of +5, so it ranges 0-31.
                                ' With +5 = 0xA0 it is 0.
                                Dim curtemp As Byte = data(number + 5) And &H1F     '室内温度
                                Select Case pwr
                                    Case 0
                                        sb.Append("设备动作--开关机:关机;")
                                    Case 1
                                        sb.Append("设备动作--开关机:开机;")
                                End Select
                                Select Case mode
                                    Case 1
                                        sb.Append("模式:制冷;")
                                    Case 2
                                        sb.Append("模式:制热;")
                                    Case 3
                                        sb.Append("模式:送风;")
                                    Case 4
                                        sb.Append("模式:自动;")
                                End Select
                                Select Case fan
                                    Case 1
                                        sb.Append("风速:低速;")
                                    Case 2
                                        sb.Append("风速:中速;")
                                    Case 3
                                        sb.Append("风速:高速;")
                                    Case 4
                                        sb.Append("风速:自动;")
                                End Select
                                Select Case valve
                                    Case 1
                                        sb.Append("阀门:开阀;")
                                    Case 2
                                        sb.Append("阀门:关阀;")
                                End Select
                                ' Both temperatures are printed as raw integers with the 摄氏度
                                ' suffix; no offset or scale is applied.
                                sb.Append(String.Format("设置温度:{0}摄氏度;", settemp))
                                sb.Append(String.Format("室内温度:{0}摄氏度;", curtemp))
                            Case 9
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(空气质量检测设备);上报设备地址:{2};", j, report_device_type, report_device_address))
                                ' For air-quality records the low nibble of the status high byte
                                ' (+3) picks the reading kind. The reading itself is the
                                ' little-endian value at +4/+5, and it is printed again as 设备内容
                                ' whatever the kind.
                                Select Case data(number + 3) And &HF
                                    Case 1
                                        sb.Append(String.Format("002浓度:{0}", data(number + 5) * 256 + data(number + 4)))
                                    Case 2
                                        sb.Append(String.Format("甲醛浓度:{0}", data(number + 5) * 256 + data(number + 4)))
                                End Select
                                sb.Append(String.Format("设备内容:{0}", data(number + 5) * 256 + data(number + 4)))
                            Case 10
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(插卡取电);上报设备地址:{2};上报设备状态:{3};", j,
                                                                                             report_device_type, report_device_address, report_device_state))
                                ' Card action is bit 7 of +4, so it is 0 or 1, and it is printed
                                ' as that number.
                                Dim card_action As Byte = (data(number + 4) >> 7) And &H3   '卡动作
                                ' Card identity is bits 6-4 of the action byte. &H25 gives 2, shown
                                ' as 服务员. Value 7 prints no identity text.
                                Dim card_identity As Byte = (data(number + 4) >> 4) And &H7     '卡身份
                                sb.Append(String.Format("卡动作:{0}", card_action))
                                Select Case card_identity
                                    Case 0
                                        sb.Append("卡身份:无人;")
                                    Case 1
                                        sb.Append("卡身份:客人;")
                                    Case 2
                                        sb.Append("卡身份:服务员;")
                                    Case 3
                                        sb.Append("卡身份:经理;")
                                    Case 4
                                        sb.Append("卡身份:工程;")
                                    Case 5
                                        sb.Append("卡身份:总管;")
                                    Case 6
                                        sb.Append("卡身份:高频卡;")
                                End Select
                                ' The spare field is the low nibble of +4. The card number is +5,
                                ' printed as a raw byte.
                                sb.Append(String.Format("备用:{0};编号:{1}", data(number + 4) And &HF, data(number + 5)))
                            Case 11 '地暖
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(地暖);上报设备地址:{2};上报设备状态:{3};", j,
                                                                                          report_device_type, report_device_address, report_device_state))
                                ' Floor heating packs +4 differently from the air conditioner: bit
                                ' 7 power, bits 6-5 mode, bits 5-4 valve.
                                Dim pwr As Byte = (data(number + 4) >> 7) And &H3   '开关机
                                Dim mode As Byte = (data(number + 4) >> 5) And &H3      '模式
                                Dim valve As Byte = (data(number + 4) >> 4) And &H3 '阀门
                                ' Set temperature combines the low nibble of +4, moved to bits 7-4
                                ' (the Byte shift drops the high nibble), with bits 7-6 of +5 as
                                ' bits 1-0. Example: +4 = 0x01 and +5 = 0x40 give 16 Or 1 = 17.
                                Dim settemp As Byte = (data(number + 5) >> 6) And &H3F Or (data(number + 4) << 4) And &HFF '设置温度
                                ' Room temperature is the low six bits of +5, so it ranges 0-63,
                                ' and 0x40 gives 0.
                                Dim curtemp As Byte = data(number + 5) And &H3F '室内温度
                                Select Case pwr
                                    Case 0
                                        sb.Append("设备动作--开关机:关机;")
                                    Case 1
                                        sb.Append("设备动作--开关机:开机;")
                                End Select
                                Select Case mode
                                    Case 1
                                        sb.Append("模式:手动;")
                                    Case 2
                                        sb.Append("模式:自动;")
                                    Case 3
                                        sb.Append("模式:定时;")
                                End Select
                                Select Case valve
                                    Case 1
                                        sb.Append("阀门:开阀;")
                                    Case 2
                                        sb.Append("阀门:关阀;")
                                End Select
                                sb.Append(String.Format("设置温度:{0}摄氏度;", settemp))
                                sb.Append(String.Format("室内温度:{0}摄氏度;", curtemp))
                            Case 12
                                ' Types 12, 13 and 19 print only their type number. Their
                                ' remaining five bytes are skipped by the shared advance at the
                                ' end of the loop body.
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(RCU设备网络);", j, report_device_type))
                            Case 13
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(窗帘);", j, report_device_type))
                            Case 15
                                ' For types 15, 18, 20, 21, 22 and 24 the little-endian word at
                                ' +2/+3 is labelled 回路 instead of status, with the same byte
                                ' positions.
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(红外发送);上报设备地址:{2};上报设备回路:{3};", j,
                                                                                          report_device_type, report_device_address, report_device_state))
                                Select Case data(number + 4)
                                    Case 1
                                        sb.Append(String.Format("设备状态:开;设备内容--{0}", data(number + 5)))
                                    Case 2
                                        sb.Append(String.Format("设备状态:关;设备内容--{0}", data(number + 5)))
                                End Select
                            Case 24
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(PWM调光);上报设备地址:{2};上报设备回路:{3};", j,
                                                                                     report_device_type, report_device_address, report_device_state))
                                Select Case data(number + 4)
                                    Case 1
                                        sb.Append(String.Format("设备状态:开;设备内容--亮度范围:{0}", data(number + 5)))
                                    Case 2
                                        sb.Append(String.Format("设备状态:关;设备内容--亮度范围:{0}", data(number + 5)))
                                End Select
                            Case 18
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(灯带);上报设备地址:{2};上报设备回路:{3};", j,
                                                                                      report_device_type, report_device_address, report_device_state))
                                Select Case data(number + 4)
                                    Case 1
                                        sb.Append(String.Format("设备状态:开;设备内容--亮度范围:{0}", data(number + 5)))
                                    Case 2
                                        sb.Append(String.Format("设备状态:关;设备内容--亮度范围:{0}", data(number + 5)))
                                End Select
                            Case 19
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(中控);", j, report_device_type))
                            Case 20
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(微信锁);上报设备地址:{2};上报设备回路:{3};", j,
                                                                                         report_device_type, report_device_address, report_device_state))
                                Select Case data(number + 4)
                                    Case 1
                                        sb.Append(String.Format("设备状态:开;设备内容--{0}", data(number + 5)))
                                    Case 2
                                        sb.Append(String.Format("设备状态:关;设备内容--{0}", data(number + 5)))
                                End Select
                            Case 21
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(背景音乐);上报设备地址:{2};上报设备回路:{3};", j,
                                                                                      report_device_type, report_device_address, report_device_state))
                                ' Only the low nibble of +4 selects the play function. The high
                                ' nibble is ignored, and +5 is printed as the file number.
                                Select Case data(number + 4) And &HF
                                    Case 0
                                        sb.Append(String.Format("播放功能:功能设置;设备内容--文件序号:{0}", data(number + 5)))
                                    Case 1
                                        sb.Append(String.Format("播放功能:场景开时播放;设备内容--文件序号:{0}", data(number + 5)))
                                    Case 2
                                        sb.Append(String.Format("播放功能:场景关时播放;设备内容--文件序号:{0}", data(number + 5)))
                                    Case 3
                                        sb.Append(String.Format("播放功能:开机;设备内容--文件序号:{0}", data(number + 5)))
                                    Case 4
                                        sb.Append(String.Format("播放功能:关机;设备内容--文件序号:{0}", data(number + 5)))
                                End Select
                            Case 22
                                sb.Append(String.Format("设备参数{0}：上报设备类型:{1}(房态下发);上报设备地址:{2};上报设备回路:{3};", j,
                                                                                         report_device_type, report_device_address, report_device_state))
                                Select Case data(number + 4)
                                    Case 1
                                        sb.Append("设备动作:出租;设备内容--暂无")
                                    Case 2
                                        sb.Append("设备动作:退房;设备内容--暂无")
                                End Select
                        End Select
                        ' The advance sits outside the type Select, so an unknown type still
                        ' consumes its six bytes and the records after it stay aligned.
                        number += 6
                    Next
                End If
                ' After the report loop, number points at the fault count byte. A count of zero
                ' ends the text here.
                sb.Append(String.Format("主机故障数量:{0}", data(number)))
                If data(number) > 0 Then
                    ' Each fault record uses offsets +1 to +6 from number, which are the six bytes
                    ' after the count, and then number moves six on. With the count at byte 20,
                    ' the first fault spans 21-26 and the second 27-32.
                    For j As Integer = 1 To data(number)
                        Dim fault_device_type As String = data(number + 1)      '故障设备类型
                        Dim fault_device_address As String = data(number + 2)       '故障设备地址
                        ' Fault fields: +1 type, +2 address, +3/+4 little-endian loop address, +5
                        ' state kind, +6 a value whose meaning depends on the kind.
                        Dim fault_device_loop_address As String = data(number + 4) * 256 + data(number + 3)       '故障设备回路地址
                        Dim fault_device_state As String = data(number + 5)     '故障设备状态
                        Dim fault_device_gateway As String = data(number + 6)       '故障设备网关
                        Dim fault_device_state_content As String = ""       '故障设备状态内容
                        ' Only kind 1 reads the +6 value (0 online, 1 offline). Kinds 2-4 print a
                        ' fixed label for what the value measures, without the value itself. Any
                        ' other kind leaves the state text empty.
                        Select Case fault_device_state
                            Case 1
                                Select Case fault_device_gateway
                                    Case 0
                                        fault_device_state_content = "在线"
                                    Case 1
                                        fault_device_state_content = "离线"
                                End Select
                            Case 2
                                fault_device_state_content = "0~100电量"
                            Case 3
                                fault_device_state_content = "电流(10mA)"
                            Case 4
                                fault_device_state_content = "1901故障检测次数"
                        End Select
                        sb.Append(String.Format("故障设备参数{0}：故障设备类型:{1};故障设备地址:{2};故障设备的回路地址:{3};故障设备状态:{4};", j,
                                                                                      fault_device_type, fault_device_address, fault_device_loop_address, fault_device_state_content))
                        number += 6
                    Next
                End If
            End If
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
    '服务器下发设备控制参数
    Public Function Deliversdevice_Control_Parameters(data As Byte(), state As Boolean) As String
        ' Decodes a server control frame. Byte 0 is the device count, and each device is a 6-byte
        ' record starting at byte 1: type, address, loop at +2/+3 little-endian, execution mode,
        ' execution content. A count of 2 reads bytes 1-6 and 7-12. The state flag is not used,
        ' and a count of 0 returns only the count text.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            Dim number As Integer = 1
            sb.Append(String.Format("控制设备总数:{0};", data(0)))
            If data(0) > 0 Then     '控制设备总数（0：没有控制设备；其他：有控制设备）
                For j As Integer = 1 To data(0)
                    Dim device_control_type As String = data(number)     '设备控制类型
                    Dim device_control_address As String = data(number + 1)      '设备控制地址
                    Dim device_control_loop_address As String = data(number + 3) * 256 + data(number + 2)      '控制设备的回路地址
                    Dim device_control_state As String = data(number + 4)       '设备控制输出类型--执行方式
                    Dim device_control_content As String = data(number + 5)     '设备控制输出类型--执行内容
                    sb.Append(String.Format("设备控制参数{0}：设备控制类型:{1};设备控制地址:{2};控制设备的回路地址:{3};控制设备输出类型--执行方式:{4},执行内容:{5};", j,
                                                                                                      device_control_type, device_control_address, device_control_loop_address, device_control_state, device_control_content))
                    number += 6
                Next
            End If
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
            ' Returns the partial text at once, which gives the same result as the final Return.
            Return sb.ToString
        End Try
        Return sb.ToString
    End Function
    '请求时间
    Public Function Request_Time(data As Byte(), state As Boolean) As String
        ' Prints the first seven payload bytes as plain decimals into a date-time template. The
        ' first two are written side by side as the year, and no field is zero-padded or
        ' range-checked. The state flag is not used.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            sb.Append(String.Format("{0}{1}年{2}月{3}日 星期{4} :{5}时:{6}分", data(0), data(1), data(2), data(3), data(4), data(5), data(6)))
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
    '授权
    Public Function Authorization(data As Byte(), state As Boolean) As String
        ' Authorised days are little-endian in bytes 0-1: 0x6D, 0x01 give 1*256+109 = 365. The
        ' state flag is not used.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            sb.Append(String.Format("授权天数：{0}", data(1) * 256 + data(0)))
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
    '查询授权时间
    Public Function Querying_Authorization_Time(data As Byte(), state As Boolean) As String
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            ' Bytes 0-3 and 4-7 are two dates printed as raw decimals, each with its year written
            ' as two numbers side by side. The state flag is not used.
            Dim operatime As String = String.Format("当前运行时间:{0}{1}年{2}月{3}日;", data(0), data(1), data(2), data(3)) '当前运行时间
            Dim authorized As String = String.Format("当前授权时间:{0}{1}年{2}月{3}日;", data(4), data(5), data(6), data(7))  '当前授权时间
            ' The version text is bytes 8 to 27 decoded as UTF-8; any zero padding stays in the
            ' string.
            Dim version_number As String = System.Text.Encoding.UTF8.GetString(data.Skip(8).Take(20).ToArray)   '版本号
            sb.Append(String.Format("{0}{1}软件版本号:{2};", operatime, authorized, version_number))
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
    '读取映射寄存器内容
    Public Function Read_Contents_Mapregister(data As Byte(), state As Boolean) As String
        ' For state True the payload is a register count at byte 0 followed by 8-byte entries. For
        ' state False it is the count followed by a 4-byte start address at 1-4, printed dotted.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            Select Case state
                Case states.接收
                    Dim number As Integer = data(0) '寄存器个数
                    sb.Append(String.Format("寄存器个数:{0};", number))
                    ' Offset of the current entry, moved 8 per register: entry 1 covers 1-8 and
                    ' entry 2 covers 9-16. The loop bound is read once from byte 0.
                    Dim j As Integer = 1
                    For i As Integer = 1 To number
                        Dim register As String = String.Format("{0}.{1}.{2}.{3}", {data(j), data(j + 1), data(j + 2), data(j + 3)})   '寄存器地址
                        ' The four content bytes are decoded as UTF-8 text, so a numeric register
                        ' value shows as characters rather than as a number.
                        Dim content As String = System.Text.Encoding.UTF8.GetString(data.Skip(j + 4).Take(4).ToArray)   '寄存器内容
                        sb.Append(String.Format("寄存器地址:{0},寄存器内容:{1};", register, content))
                        j += 8
                    Next
                Case states.发送
                    Dim number As Integer = data(0) '寄存器个数
                    Dim register As String = String.Format("{0}.{1}.{2}.{3}", data(1), data(2), data(3), data(4))   '寄存器起始地址
                    sb.Append(String.Format("寄存器个数:{0};寄存器起始地址:{1}", number, register))
            End Select
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
    '设置映射寄存器内容
    Public Function Set_Contents_Mappingregister(data As Byte(), state As Boolean) As String
        ' Uses the same entry layout as Read_Contents_Mapregister with the directions swapped.
        ' State False carries the register entries being written, and state True carries a
        ' one-byte result where 1 is success and 2 is failure.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            Select Case state
                Case states.接收
                    Select Case data(0)
                        Case 1
                            sb.Append("成功")
                        Case 2
                            sb.Append("失败")
                    End Select
                Case states.发送
                    Dim number As Integer = data(0) '寄存器个数
                    sb.Append(String.Format("寄存器个数:{0};", number))
                    Dim j As Integer = 1
                    For i As Integer = 1 To number
                        Dim register As String = String.Format("{0}.{1}.{2}.{3}", {data(j), data(j + 1), data(j + 2), data(j + 3)})   '寄存器地址
                        Dim content As String = System.Text.Encoding.UTF8.GetString(data.Skip(j + 4).Take(4).ToArray)   '寄存器内容
                        sb.Append(String.Format("寄存器地址:{0},寄存器内容:{1};", register, content))
                        j += 8
                    Next
            End Select
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
    '透传下发命令
    Public Function Transparent_Transmission_Delivers_Commands(data As Byte(), state As Boolean) As String
        ' Byte 0 is the sub-command in both directions: 1 status query, 2 settings, 3 data
        ' transfer. State True decodes the reply status from byte 1, and state False decodes the
        ' request fields. Values outside the listed cases add nothing.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            Select Case state
                Case states.接收
                    Select Case data(0)
                        Case 1  '透传状态查询
                            Select Case data(1)
                                Case 1
                                    sb.Append("透传状态查询--状态:正常模式;")
                                Case 2
                                    sb.Append("透传状态查询--状态:透传模式;")
                                Case 3
                                    sb.Append("透传状态查询--状态:监控模式;")
                            End Select
                        Case 2  '透传设置
                            Select Case data(1)
                                Case 1
                                    sb.Append("透传设置--状态:正确;")
                                Case 2
                                    sb.Append("透传设置--状态:错误;")
                            End Select
                        Case 3  '透传数据传输
                            Select Case data(1)
                                Case 1
                                    sb.Append("透传数据传输--状态:正确;")
                                Case 2
                                    sb.Append("透传数据传输--状态:有误;")
                                Case 3
                                    sb.Append("透传数据传输--状态:超时;")
                            End Select
                    End Select
                Case states.发送
                    Select Case data(0)
                        Case 1 '透传状态查询
                            Dim read_485 As Integer = data(1)    '查询的485端口
                            sb.Append(String.Format("透传状态查询--查询的485端口:{0};", read_485))
                        Case 2  '透传设置
                            Dim set_485 As Integer = data(1)    '设置的485端口
                            sb.Append(String.Format("透传设置--设置的485端口:{0};", set_485))
                            ' Baud rate is a code from 1 to 7 mapped to fixed rates; any other
                            ' code prints no rate.
                            Select Case data(2)
                                Case 1  '波特率
                                    sb.Append("波特率:9600;")
                                Case 2
                                    sb.Append("波特率:14400;")
                                Case 3
                                    sb.Append("波特率:19200;")
                                Case 4
                                    sb.Append("波特率:38400;")
                                Case 5
                                    sb.Append("波特率:56000;")
                                Case 6
                                    sb.Append("波特率:57600;")
                                Case 7
                                    sb.Append("波特率:115200;")
                            End Select
                            ' Timeout is byte 3 printed as whole seconds. Byte 4 then selects the
                            ' mode: 1 normal, 2 pass-through, 3 monitor.
                            sb.Append(String.Format("超时时间:{0}s;", data(3)))   '超时时间
                            Select Case data(4)
                                Case 1  '透传模式设置
                                    sb.Append("透传模式设置：正常模式;")
                                Case 2
                                    sb.Append("透传模式设置：透传模式;")
                                Case 3
                                    sb.Append("透传模式设置：监控模式;")
                            End Select
                        Case 3  '透传数据传输
                            Dim data_485 As Integer = data(1)    '透传的485端口
                            sb.Append(String.Format("透传数据传输--485端口:{0};", data_485))
                            sb.Append(String.Format("超时时间:{0}s;", data(2)))   '超时时间
                            ' Everything from byte 3 to the end is raw data shown as spaced
                            ' upper-case hex, so bytes 01 AB print as "01 AB", and an empty tail
                            ' prints an empty value.
                            sb.Append(String.Format("透传数据:{0}", BitConverter.ToString(data.Skip(3).ToArray).Replace("-", " "))) '透传数据
                    End Select
            End Select
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
    '透传上报
    Public Function Passthrough_Report(data As Byte(), state As Boolean) As String
        ' State True carries a one-byte result (1 correct, 2 error). State False carries the 485
        ' port at byte 0, a baud code at byte 1 using the same 1-7 table as
        ' Transparent_Transmission_Delivers_Commands, and raw data from byte 2 onward in spaced
        ' hex.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            Select Case state
                Case states.接收
                    Select Case data(0)
                        Case 1
                            sb.Append("正确")
                        Case 2
                            sb.Append("有误")
                    End Select
                Case states.发送
                    Dim data_485 As Integer = data(0)  '透传数据传输的485端口
                    sb.Append(String.Format("透传数据传输--485端口:{0};", data_485))
                    Select Case data(1)
                        Case 1  '波特率
                            sb.Append("波特率:9600;")
                        Case 2
                            sb.Append("波特率:14400;")
                        Case 3
                            sb.Append("波特率:19200;")
                        Case 4
                            sb.Append("波特率:38400;")
                        Case 5
                            sb.Append("波特率:56000;")
                        Case 6
                            sb.Append("波特率:57600;")
                        Case 7
                            sb.Append("波特率:115200;")
                    End Select
                    sb.Append(String.Format("透传数据:{0}", BitConverter.ToString(data.Skip(2).ToArray).Replace("-", " "))) '透传数据
            End Select
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
    '时间同步
    Public Function Time_Synchronization(data As Byte(), state As Boolean) As String
        ' State True is a success/failure byte (1 or 2). State False prints seven bytes as year,
        ' month, day, weekday, hour, minute and second. The literal 20 is placed before the year
        ' byte, and no field is zero-padded.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            Select Case state
                Case states.接收
                    Select Case data(0)
                        Case 1
                            sb.Append("成功")
                        Case 2
                            sb.Append("失败")
                    End Select
                Case states.发送
                    sb.Append(String.Format("20{0}年{1}月{2}日 星期{3} {4}:{5}:{6}秒", data(0), data(1), data(2), data(3), data(4), data(5), data(6)))
            End Select
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
    '读取主机系统参数信息
    Public Function Read_Parameter_Information(data As Byte(), state As Boolean) As String
        ' For state False this decodes a long host-information reply at fixed offsets up to byte
        ' 404. Only bytes 0-66 are indexed directly, so a payload of 67 bytes or more avoids an
        ' exception, and later text fields simply come out shorter. Bytes 67-86 and 177-256 are
        ' not read. State True reads a register count and a start address.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            Select Case state
                Case states.发送
                    ' Bytes 1-16 go through DataTypes.ByteToInt, and the output labels this value
                    ' 机型编号. Byte 0 itself is printed under 本机按键状态.
                    Dim local_button_state As Integer = DataTypes.ByteToInt(data.Skip(1).Take(16).ToArray) '本机按键FF：长有效acd
                    ' Addresses are local IP 17-20, subnet mask 21-24, server 25-28 and DNS 29-32,
                    ' read in that byte order even though the variables are declared in a
                    ' different order.
                    Dim ip_address As String = String.Format("{0}.{1}.{2}.{3}", data(17), data(18), data(19), data(20)) 'IP地址的地址
                    Dim server_ip_address As String = String.Format("{0}.{1}.{2}.{3}", data(25), data(26), data(27), data(28)) '服务器IP地址
                    Dim subnet_mask As String = String.Format("{0}.{1}.{2}.{3}", data(21), data(22), data(23), data(24)) '子网掩码
                    Dim dns_address As String = String.Format("{0}.{1}.{2}.{3}", data(29), data(30), data(31), data(32)) 'DNS地址
                    Dim dns_port As String = DataTypes.ByteToInt(data.Skip(33).Take(4).ToArray).ToString 'DNS 端口
                    Dim software_version_number As String = String.Format("{0}.{1}.{2}.{3}", data(37), data(38), data(39), data(40))  '软件版本号
                    Dim host_version_number As String = System.Text.Encoding.UTF8.GetString(data.Skip(41).Take(20).ToArray)      '主机版本号
                    ' Host time is bytes 61-66, with the literal 20 placed before the year byte
                    ' and no padding on any field.
                    Dim host_time As String = String.Format("20{0}/{1}/{2} {3}:{4}:{5}", data(61), data(62), data(63), data(64), data(65), data(66))  '主机时间
                    ' MAC bytes are 87-93 exclusive (six bytes), rendered as spaced upper-case hex
                    ' like the one in Search_The_Host.
                    Dim mac_address As String = BitConverter.ToString(data.Skip(87).Take(6).ToArray).Replace("-", " ")
                    Dim project_number As String = DataTypes.ByteToInt(data.Skip(93).Take(4).ToArray).ToString '项目编号
                    ' Project, room ID, house type ID and configuration version are the four-byte
                    ' groups at 93, 97, 101 and 105, each converted by DataTypes.ByteToInt. The
                    ' next four 4-byte groups at 109-124 are decoded as text, and date
                    ' authorization at 125-128 is converted as a number.
                    Dim room_id As String = DataTypes.ByteToInt(data.Skip(97).Take(4).ToArray).ToString   '房号id
                    Dim house_type_id As String = DataTypes.ByteToInt(data.Skip(101).Take(4).ToArray).ToString     '房型id
                    Dim distribution_version_number As String = DataTypes.ByteToInt(data.Skip(105).Take(4).ToArray).ToString '配置版本号
                    Dim room_status As String = System.Text.Encoding.UTF8.GetString(data.Skip(109).Take(4).ToArray)       '房态状态
                    Dim season As String = System.Text.Encoding.UTF8.GetString(data.Skip(113).Take(4).ToArray)     '季节
                    Dim lock_state As String = System.Text.Encoding.UTF8.GetString(data.Skip(117).Take(4).ToArray)     '锁定状态
                    Dim time_authorization As String = System.Text.Encoding.UTF8.GetString(data.Skip(121).Take(4).ToArray)     '时间授权
                    Dim date_authorization As String = DataTypes.ByteToInt(data.Skip(125).Take(4).ToArray).ToString  '日期授权
                    ' Three 16-byte text fields occupy 129-176, followed by two 64-byte model
                    ' names at 257-384 and the register address and content text at 385-404.
                    Dim room_remarks As String = System.Text.Encoding.UTF8.GetString(data.Skip(129).Take(16).ToArray)     '房号备注
                    Dim house_type_remarks As String = System.Text.Encoding.UTF8.GetString(data.Skip(145).Take(16).ToArray)     '房型备注   
                    Dim room_remarks_id As String = System.Text.Encoding.UTF8.GetString(data.Skip(161).Take(16).ToArray)     '房间备注   
                    Dim mcu_machine_type_name As String = System.Text.Encoding.UTF8.GetString(data.Skip(257).Take(64).ToArray)     'MCU机型名称   
                    Dim central_control_machine_type_name As String = System.Text.Encoding.UTF8.GetString(data.Skip(321).Take(64).ToArray)     '中控机型名称
                    Dim read_register_address As String = System.Text.Encoding.UTF8.GetString(data.Skip(385).Take(4).ToArray)     '读取寄存器地址
                    Dim read_register_content As String = System.Text.Encoding.UTF8.GetString(data.Skip(389).Take(16).ToArray)     '读取寄存器内容
                    ' Placeholders follow the argument list, not the variable names. {5} 端口
                    ' receives dns_port, {6} DNS地址 receives dns_address, {17} 授权时间 receives
                    ' time_authorization and {18} 授权天数 receives date_authorization. The literal
                    ' spans several source lines, so its line breaks and indentation are part of
                    ' the text.
                    sb.Append(String.Format("本机按键状态:{0};机型编号:{1};IP地址:{2};服务器IP地址:{3};子网掩码:{4};
                        端口:{5};DNS地址:{6};软件版本号:{7};主机时间:{8};MAC地址:{9};
                        项目编号:{10};房号ID:{11};房型ID:{12};配置数据版本号:{13};
                        房态:{14};季节:{15};锁定状态:{16};授权时间:{17};授权天数:{18};
                        房号备注:{19};房型备注:{20};房间备注:{21};MCU机型名称:{22};
                        中控机型名称:{23};读取寄存器地址:{24};读取寄存器内容:{25};", data(0), local_button_state, ip_address, server_ip_address, subnet_mask, dns_port, dns_address, software_version_number, host_time, mac_address, project_number, room_id, house_type_id, distribution_version_number, room_status, season, lock_state, time_authorization, date_authorization, room_remarks, house_type_remarks, room_remarks_id, mcu_machine_type_name, central_control_machine_type_name, read_register_address, read_register_content))
                Case states.接收
                    ' In this direction bytes 0-3 are not read. The count is byte 4, and the start
                    ' address at 5-8 is decoded as UTF-8 text instead of the dotted form used in
                    ' Read_Contents_Mapregister.
                    Dim number As Integer = data(4) '寄存器个数
                    Dim register As String = System.Text.Encoding.UTF8.GetString(data.Skip(5).Take(4).ToArray)       '寄存器起始地址
                    sb.Append(String.Format("寄存器个数:{0};寄存器起始地址:{1}", number, register))
            End Select
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
    '启动设备测试
    Public Function Startup_Device_Test(data As Byte(), state As Boolean) As String
        ' State False lists test results. Byte 0 is the device count, and each device is three
        ' bytes (type, address, result 1 normal or 2 failed), so device 2 starts at byte 4. A
        ' result other than 1 or 2 adds nothing for that device, and entries are appended with no
        ' separator. State True prints 启动测试 only when byte 0 is 1.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            Select Case state
                Case states.发送
                    Dim number As Integer = data(0)     '设备数量
                    Dim j As Integer = 1
                    If number > 0 Then
                        For i As Integer = 1 To number
                            Dim device_type As String = data(j)     '测试设备类型
                            Dim device_address As String = data(j + 1)     '测试设备地址
                            Select Case data(j + 2)
                                Case 1
                                    sb.Append(String.Format("测试设备类型:{0};测试设备地址:{1};测试设备状态:正常", device_type, device_address))
                                Case 2
                                    sb.Append(String.Format("测试设备类型:{0};测试设备地址:{1};测试设备状态:失败", device_type, device_address))
                            End Select
                            j += 3
                        Next
                    End If
                Case states.接收
                    Dim result As Byte = data(0)
                    Select Case result
                        Case 1
                            sb.Append("启动测试")
                    End Select
            End Select
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
    '配置设备存在
    Public Function Configuration_Device_Exists(data As Byte(), state As Boolean) As String
        ' State True reads one configuration packet: 0 total packets, 1 packet index, 2 content
        ' kind, 3 type, 4 address, 5 baud code, 6 port, 7 protocol, then text at 72-87, 88-103 and
        ' 104-241. Bytes 8-71 are not read. State False is a success/failure byte (1 or 2).
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            Select Case state
                Case states.接收
                    sb.Append(String.Format("配置总包数:{0};当前包序号:{1};", data(0), data(1)))
                    Select Case data(2)
                        Case 0
                            sb.Append("数据内容:设备存在")
                        Case 1
                            sb.Append("数据内容:设备动作")
                    End Select
                    sb.Append(String.Format("设备类型:{0};设备地址:{1}", data(3), data(4)))
                    ' This baud table extends the 1-7 table used elsewhere with 0 for invalid, 8
                    ' for 4800 and 9 for 2400.
                    Select Case data(5)
                        Case 0
                            sb.Append("波特率:无效")
                        Case 1
                            sb.Append("波特率:9600")
                        Case 2
                            sb.Append("波特率:14400")
                        Case 3
                            sb.Append("波特率:19200")
                        Case 4
                            sb.Append("波特率:38400")
                        Case 5
                            sb.Append("波特率:56000")
                        Case 6
                            sb.Append("波特率:57600")
                        Case 7
                            sb.Append("波特率:115200")
                        Case 8
                            sb.Append("波特率:4800")
                        Case 9
                            sb.Append("波特率:2400")
                    End Select
                    ' Model, name and remarks are UTF-8 decodes of 16, 16 and 138 bytes. Skip and
                    ' Take stop at the end of the array, so a payload that ends before byte 72
                    ' gives empty strings here instead of an exception.
                    sb.Append(String.Format("端口号:{0};协议:{1};设备型号:{2};
                            设备名称:{3};备注:{4};", data(6), data(7), System.Text.Encoding.UTF8.GetString(data.Skip(72).Take(16).ToArray),
                                                    System.Text.Encoding.UTF8.GetString(data.Skip(88).Take(16).ToArray), System.Text.Encoding.UTF8.GetString(data.Skip(104).Take(138).ToArray)))
                Case states.发送
                    Select Case data(0)
                        Case 1
                            sb.Append("成功")
                        Case 2
                            sb.Append("失败")
                    End Select
            End Select
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
    '读取配置设备
    Public Function Reading_Configuration_Devices(data As Byte(), state As Boolean) As String
        ' Byte 0 selects configuration information (1) or configuration data (2) in both
        ' directions. State False then lists byte 1 packet sequence numbers starting at byte 2, so
        ' a count of 3 reads bytes 2, 3 and 4. State True gives the total at byte 1 and the
        ' current index at byte 2.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            Select Case state
                Case states.发送
                    Select Case data(0)
                        Case 1 '配置信息
                            sb.Append("读取配置类型:配置信息")
                        Case 2 '配置数据
                            sb.Append("读取配置类型:配置数据")
                    End Select
                    sb.Append(String.Format("读取配置总包数:{0};", data(1)))
                    For i As Integer = 1 To data(1)
                        sb.Append(String.Format("读取配置当前包序号:{0};", data(1 + i)))
                    Next
                Case states.接收
                    Select Case data(0)
                        Case 1 '配置信息
                            sb.Append("读取配置类型:配置信息")
                        Case 2 '配置数据
                            sb.Append("读取配置类型:配置数据")
                    End Select
                    sb.Append(String.Format("读取配置总包数:{0};读取配置当前包序号:{1};", data(1), data(2)))
            End Select
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
    'BLV_Cx升级命令
    Public Function BLV_Cx_Upgrade_Command(data As Byte(), state As Boolean) As String
        ' State True is a status byte (0 ready, 1 success) followed by a 20-byte UTF-8 firmware
        ' version at 1-20. State False carries the upgrade parameters: address 0-3, port 4-5, MD5
        ' text 6-21 and block count 22-25.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            Select Case state
                Case states.接收
                    Select Case data(0)
                        Case 0
                            sb.Append("就绪")
                        Case 1
                            sb.Append("成功")
                    End Select
                    sb.Append(String.Format("固件版本号:{0}", System.Text.Encoding.UTF8.GetString(data.Skip(1).Take(20).ToArray)))
                Case states.发送
                    sb.Append(String.Format("配置软件IP地址:{0}.{1}.{2}.{3}", data(0), data(1), data(2), data(3)))
                    ' Unlike Firmware_Upgrade_Start, the port here goes through
                    ' DataTypes.ByteToInt on bytes 4-5, and the block count uses four bytes at
                    ' 22-25 instead of two.
                    sb.Append(String.Format("配置端口号:{0}", DataTypes.ByteToInt(data.Skip(4).Take(2).ToArray)))
                    sb.Append(String.Format("升级文件MD5值:{0}", System.Text.Encoding.UTF8.GetString(data.Skip(6).Take(16).ToArray)))
                    sb.Append(String.Format("文件总块数:{0}", DataTypes.ByteToInt(data.Skip(22).Take(4).ToArray)))
            End Select
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
    'BLV_Cx校验命令
    Public Function BLV_Cx_Verification_Command(data As Byte(), state As Boolean) As String
        ' Only byte 0 is read in both directions. For state True, 1 and 2 are the verification
        ' result; for state False, 1 and 2 choose application or configuration-file verification.
        ' Any other value returns an empty string.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            Select Case state
                Case states.接收
                    Select Case data(0)
                        Case 1
                            sb.Append("文件校验成功")
                        Case 2
                            sb.Append("文件校验失败")
                    End Select
                Case states.发送
                    Select Case data(0)
                        Case 1
                            sb.Append("APP文件校验")
                        Case 2
                            sb.Append("配置文件校验")
                    End Select
            End Select
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
    'BLV_Cx复位命令
    Public Function BLV_Cx_Reset_Command(data As Byte(), state As Boolean) As String
        ' Only byte 0 is read. State True reports the execution result (1 success, 2 failure), and
        ' state False gives the reset method (1 software, 2 watchdog).
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            Select Case state
                Case states.接收
                    Select Case data(0)
                        Case 1
                            sb.Append("执行结果:成功")
                        Case 2
                            sb.Append("执行结果:失败")
                    End Select
                Case states.发送
                    Select Case data(0)
                        Case 1
                            sb.Append("复位方式:软件复位")
                        Case 2
                            sb.Append("复位方式:看门狗复位")
                    End Select
            End Select
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
    'BLV_Cx配置文件下发命令
    Public Function BLV_Cx_Configuration_File_Send_Commands(data As Byte(), state As Boolean) As String
        ' Uses the same layout as BLV_Cx_Upgrade_Command, except that the state True status byte
        ' also covers 2 failure and 3-5 for block-count, file-type and MD5 errors.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            Select Case state
                Case states.接收
                    Select Case data(0)
                        Case 0
                            sb.Append("就绪")
                        Case 1
                            sb.Append("成功")
                        Case 2
                            sb.Append("失败")
                        Case 3
                            sb.Append("文件块数错误")
                        Case 4
                            sb.Append("文件类型错误")
                        Case 5
                            sb.Append("文件MD5值错误")
                    End Select
                    sb.Append(String.Format("固件版本号:{0}", System.Text.Encoding.UTF8.GetString(data.Skip(1).Take(20).ToArray)))
                Case states.发送
                    sb.Append(String.Format("配置软件IP地址:{0}.{1}.{2}.{3}", data(0), data(1), data(2), data(3)))
                    sb.Append(String.Format("配置端口号:{0}", DataTypes.ByteToInt(data.Skip(4).Take(2).ToArray)))
                    sb.Append(String.Format("升级文件MD5值:{0}", System.Text.Encoding.UTF8.GetString(data.Skip(6).Take(16).ToArray)))
                    sb.Append(String.Format("文件总块数:{0}", DataTypes.ByteToInt(data.Skip(22).Take(4).ToArray)))
            End Select
        Catch ex As Exception
            AdminLog.ApplicationLog.WriteErrorLog(ex)
        End Try
        Return sb.ToString
    End Function
End Class
