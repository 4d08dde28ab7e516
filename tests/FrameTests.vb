Imports System.IO

''' <summary>
''' Builds RS-485 and network frames whose checks pass, runs them through the DataTypes decoders,
''' and compares the text lines those decoders produce.
''' </summary>
Public Class FrameTests
    ' Sets the byte at checkAt so that all bytes add to 0xFF mod 256, as DataTypes checks.
    Private Shared Function Rs485(checkAt As Integer, ParamArray frame As Byte()) As Byte()
        ' The check byte is zeroed first so its old value is not counted in the sum it is about to
        ' replace.
        frame(checkAt) = 0
        frame(checkAt) = DataTypes.GetSumCheckMod(frame, CByte(frame.Length))
        Return frame
    End Function

    ' 8 skipped bytes, AA 55, little-endian length, "T3SA", function code, frame number 0x1234,
    ' project 1, host 100.23, the payload, then the CRC-16 low byte first.
    Private Shared Function Network(functionCode As Byte, ParamArray payload As Byte()) As Byte()
        ' Bytes 2 and 3 are placeholders, filled once the payload length is known.
        Dim body As New List(Of Byte) From {&HAA, &H55, 0, 0, &H54, &H33, &H53, &H41, functionCode, &H34, &H12, 1, 0, 100, 23}
        body.AddRange(payload)
        ' The length counts the body plus the two CRC bytes but not the eight skipped bytes, and
        ' GetLen writes it low byte first (300 gives 2C 01).
        Dim length = DataTypes.GetLen(body.Count + 2)
        body(2) = length(0)
        body(3) = length(1)
        ' The two trailing zeros reserve room for the CRC that Sealed writes.
        Return Sealed(New Byte(7) {}.Concat(body).Concat({0, 0}).ToArray())
    End Function

    Private Shared Function Sealed(frame As Byte()) As Byte()
        ' The CRC covers everything after the eight skipped bytes except the last two, hence
        ' Length - 10; Sealed can be called again after a byte is changed.
        Dim crc = DataTypes.GetCRC16CheckSum(frame.Skip(8).ToArray(), frame.Length - 10)
        frame(frame.Length - 2) = crc(0)
        frame(frame.Length - 1) = crc(1)
        Return frame
    End Function

    Private Shared Function Decode485(frame As Byte()) As List(Of String)
        Dim lines As New List(Of String)
        ' The decoder appends to the list it is given and adds nothing for a frame it refuses.
        DataTypes.Parsing_485Data_type(frame, lines)
        Return lines
    End Function

    Private Shared Function DecodeNetwork(frame As Byte(), received As Boolean) As List(Of String)
        Dim lines As New List(Of String)
        ' The received flag selects the reply layout, so function code 160 decodes as a date when
        ' sending and as a result when received.
        DataTypes.Check_Network_Data(frame, lines, received)
        Return lines
    End Function

    ''' <summary>
    ''' The check byte is at index 6 and byte 4 is two less than the frame length; tests copy this
    ''' shared array before changing it.
    ''' </summary>
    Private Shared ReadOnly C5Reply As Byte() = Rs485(6, &H10, &H5, 0, 0, 18, 2, 0, &H30, &HE0, 0, 1, 0, 7, 0, 3, &H85, 50, 40, 30, 20)

    <Fact>
    Public Sub C5MusicSendAndReplyWithStatusBlock()
        Assert.Equal({"C5_MUSIC--查询当前播放状态", "发送", "(重发，单发)发送序号：5;"},
                     Decode485(Rs485(6, &H10, &H85, 0, 0, 6, 2, 0, &H20)))
        Assert.Equal({"C5_MUSIC--查询当前播放状态", "回复",
                      "(首发，单发)发送序号：5;播放状态:播放中; 播放模式:单曲循环; 文件夹号:音乐文件夹;音乐文件名:007; 文件序号:3; 未静音; 音量:5; 全局百分比音量:50,音乐音量:40,提示音音量:30,门铃音量:20;"},
                     Decode485(C5Reply))
        ' File number 1, 44 is one 16-bit number; ramp times are a byte each.
        Dim reply = C5Reply.ToArray()
        reply(13) = 1
        reply(14) = 44
        ' Rs485 recomputes the sum after the edit; 1 and 44 read as one 16-bit number give 1 × 256
        ' + 44 = 300.
        Assert.Contains(" 文件序号:300;", Decode485(Rs485(6, reply))(2))
        Assert.EndsWith("文件类型：wav; 助眠播放上升阶段总时间:200s,助眠播放下降阶段总时间:100s,助眠最高音量:60,助眠最低音量:20;",
                        Decode485(Rs485(6, &H10, 1, 0, 0, 15, 2, 0, &H22, 1, 0, 2, 12, &H80, 200, 100, 60, 20))(2))
    End Sub

    <Fact>
    Public Sub CsIoFrameDecodesItsRelayChannels()
        ' CS_IO frames keep their check byte at index 5, and byte 4 equals the whole frame length,
        ' here 12.
        Dim lines = Decode485(Rs485(5, &H10, 3, 0, 0, 12, 0, &H21, &H1B, &HE4, 0, 0, &H55))
        Assert.Equal("CS_IO--设置继电器状态", lines(0))
        Assert.StartsWith("(首发，单发)发送序号：3;参数1：编号1:电平翻转;编号2:输出高电平;编号3:输出低电平;编号4:不控制此通道; 参数2：编号5:不控制此通道;", lines(1))
        Assert.EndsWith("参数5：编号17:输出低电平;编号18:输出低电平;编号19:输出低电平;编号20:输出低电平;", lines(1))
        ' A byte 4 that is not the one paired with the command adds only the empty line.
        Assert.Equal({""}, Decode485(Rs485(5, &H10, 3, 0, 0, 8, 0, &H21, 0)))
        ' With byte 5 at 0 the frame also passes the C5 check, which comes first.
        Assert.Equal("C5_MUSIC--查询当前播放状态", Decode485(Rs485(3, &H10, 3, 0, 0, 12, 0, &H21, &H20, &HE4, 0, 0, &H55))(0))
    End Sub

    <Fact>
    Public Sub CsIoInputsThresholdsAndVersion()
        ' Input 7 as a dry contact, in a DI mode setting (byte 8) and in a full-state reply (byte 9).
        Dim diMode = New Byte(34) {}
        diMode(0) = &H10 : diMode(4) = 35 : diMode(6) = &H25 : diMode(8) = &H30
        ' The thresholds are 16-bit pairs: 1, 44 gives 300 and 2, 0 gives 512.
        diMode(31) = 1 : diMode(32) = 44 : diMode(33) = 2 : diMode(34) = 0
        Dim lines = Decode485(Rs485(5, diMode))
        Assert.Contains("DI编号7:干接点类型;DI编号8:此I/O没控制; ", lines(1))
        Assert.EndsWith("阈值min:300,阈值max:512;", lines(1))
        Dim allStates = New Byte(22) {}
        allStates(0) = &H10 : allStates(4) = 23 : allStates(6) = &HA0 : allStates(9) = &H30
        Assert.Contains("DI编号7:干接点类型;DI编号8:此I/O没控制; ", Decode485(Rs485(5, allStates)).Last())
        ' The two version bytes 1 and 2 are printed as 1.2.
        Assert.Equal({"CS_IO--查询软件版本", "(首发，单发)发送序号：0;软件版本:1.2;"}, Decode485(Rs485(5, &H10, 0, 0, 0, 9, 0, &H26, 1, 2)))
    End Sub

    <Fact>
    Public Sub NetworkFrameInEachDirection()
        ' Frame bytes 34 12 read little-endian give 0x1234 = 4660, and the host bytes 100 and 23
        ' are shown after 192.168.
        Assert.Equal({"帧号:4660", "项目编码:1,主机IP地址:192.168.100.23", "时间同步", "2024年12月15日 星期2 8:30:0秒"},
                     DecodeNetwork(Network(160, 24, 12, 15, 2, 8, 30, 0), False))
        Assert.Equal({"帧号:4660", "项目编码:1,主机IP地址:192.168.100.23", "时间同步", "成功"},
                     DecodeNetwork(Network(160, 1), True))
    End Sub

    <Fact>
    Public Sub NetworkRecordsAndFixedLayouts()
        ' Service, air quality, card, air conditioner and floor heating records, then two faults.
        Dim report = DecodeNetwork(Network(14, 1, 0, 2, &H10, &HE, 0, 1, 5,
                                           4, 1, 0, 3, 1, 0, 9, 2, 0, 1, &H2C, 1, 10, 3, 0, 0, &H95, 7, 7, 4, 0, 0, &HB0, &H5A, 11, 5, 0, 0, &HA0, 0,
                                           2, 1, 2, 3, 0, 1, 0, 4, 5, 6, 0, 1, 1), False)(3)
        ' Index 3 of the decoded lines is the body, after the frame number, address and command
        ' lines.
        Assert.Contains("(服务信息);上报设备地址:1;服务场景:清理;设备动作--开;", report)
        Assert.Contains("(空气质量检测设备);上报设备地址:2;002浓度:300设备内容:300", report)
        Assert.Contains("卡动作:1卡身份:客人;备用:5;编号:7", report)
        Assert.Contains("设备动作--开关机:开机;模式:制冷;风速:中速;设置温度:2摄氏度;室内温度:26摄氏度;", report)
        Assert.Contains("(地暖);上报设备地址:5;上报设备状态:0;设备动作--开关机:开机;模式:手动;", report)
        Assert.EndsWith("故障设备参数2：故障设备类型:4;故障设备地址:5;故障设备的回路地址:6;故障设备状态:离线;", report)

        ' Port bytes 90 1F read low first give 0x1F90 = 8080, and the block count 2C 01 gives 300.
        Dim upgrade = New Byte() {192, 168, 1, 5, &H90, &H1F}.Concat(Text.Encoding.ASCII.GetBytes("0123456789abcdef")).Concat(New Byte() {&H2C, 1}).ToArray()
        Assert.Equal("配置软件IP地址：192.168.1.5;配置端口号：8080;升级文件MD5值：0123456789abcdef;文件总块数：300", DecodeNetwork(Network(10, upgrade), False)(3))
        ' Codes 178 and 181 read the port high byte first and the block count as four bytes, 0 0 1
        ' 2C, which is also 300.
        upgrade = New Byte() {192, 168, 1, 5, &H1F, &H90}.Concat(upgrade.Skip(6).Take(16)).Concat(New Byte() {0, 0, 1, &H2C}).ToArray()
        For Each code As Byte In {178, 181}
            Assert.Equal("配置软件IP地址:192.168.1.5配置端口号:8080升级文件MD5值:0123456789abcdef文件总块数:300", DecodeNetwork(Network(code, upgrade), False)(3))
        Next
        Assert.Equal("透传数据传输--485端口:2;波特率:115200;透传数据:AA BB", DecodeNetwork(Network(113, 2, 7, &HAA, &HBB), False)(3))
        Assert.Equal("当前运行时间:2026年12月15日;当前授权时间:2027年1月1日;软件版本号:C5_HOST_V1.02_261215;",
                     DecodeNetwork(Network(37, New Byte() {20, 26, 12, 15, 20, 27, 1, 1}.Concat(Text.Encoding.ASCII.GetBytes("C5_HOST_V1.02_261215")).ToArray()), True)(3))

        Dim host = New Byte(86) {}
        ' The 32 ASCII bytes at offset 47 are split into two 16-byte remarks.
        Text.Encoding.ASCII.GetBytes("KING-ROOM-DELUXEROOM-8101-NORTH!").CopyTo(host, 47)
        Assert.Contains(";房型备注:KING-ROOM-DELUXE;房号备注:ROOM-8101-NORTH!;", DecodeNetwork(Network(1, host), False)(3))

        Dim parameters = New Byte(404) {}
        Dim addresses As Byte() = {192, 168, 1, 10, 255, 255, 255, 0, 10, 0, 0, 1, 8, 8, 4, 4}
        addresses.CopyTo(parameters, 17)
        parameters(37) = 1 : parameters(38) = 2 : parameters(39) = 3 : parameters(40) = 4
        Text.Encoding.ASCII.GetBytes("R0010123456789ABCDEF").CopyTo(parameters, 385)
        Dim system = DecodeNetwork(Network(177, parameters), False)(3)
        ' The bytes are stored as IP, mask, server and DNS, but the text lists the server before
        ' the mask.
        Assert.Contains("IP地址:192.168.1.10;服务器IP地址:10.0.0.1;子网掩码:255.255.255.0;", system)
        Assert.Contains("DNS地址:8.8.4.4;软件版本号:1.2.3.4;", system)
        ' The 20 bytes at offset 385 split into a 4-character register address and 16 characters
        ' of content.
        Assert.EndsWith("读取寄存器地址:R001;读取寄存器内容:0123456789ABCDEF;", system)
    End Sub

    <Fact>
    Public Sub FramesFailingAChecksumOrHeaderCheckAreNotDecoded()
        Dim badSum = Rs485(6, &H10, &H85, 0, 0, 6, 2, 0, &H20)
        ' Changing the check byte after sealing makes the sum fail, so no line is produced, not
        ' even the command name.
        badSum(6) += CByte(1)
        Assert.Empty(Decode485(badSum))
        ' Byte 5 set to 3 is refused even though the sum is recomputed to fit.
        Assert.Empty(Decode485(Rs485(6, &H10, &H85, 0, 0, 6, 3, 0, &H20)))

        ' Head, length and ID each refused with a CRC that fits, then a CRC that does not.
        For Each index In {8, 10, 12}
            Dim bad = Network(160, 1)
            bad(index) = CByte(bad(index) Xor 1)
            Assert.Empty(DecodeNetwork(Sealed(bad), True))
        Next
        Dim badCrc = Network(160, 1)
        ' Offset 25 is the CRC high byte, changed here without resealing.
        badCrc(25) = CByte(badCrc(25) Xor 1)
        Assert.Empty(DecodeNetwork(badCrc, True))
    End Sub

    <Fact>
    Public Sub FrameTooShortForItsCommandIsLogged()
        ' Only the part of the day's error log written after this point is checked, so earlier
        ' entries do not affect the test.
        Dim log = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log", $"Error_{Now:yyyyMMdd}.log")
        Dim before = If(File.Exists(log), New FileInfo(log).Length, 0)
        ' Cutting the reply to 12 bytes with length 10 lets the fields up to the folder decode;
        ' reading the file name then throws, the exception is logged, and the partial line is
        ' still returned.
        Dim frame = C5Reply.Take(12).ToArray()
        frame(4) = 10
        frame = Rs485(6, frame)

        Dim lines = Decode485(frame)

        Assert.Equal("(首发，单发)发送序号：5;播放状态:播放中; 播放模式:单曲循环; 文件夹号:音乐文件夹;", lines(2))
        Dim logged = File.ReadAllText(log).Substring(CInt(before))
        Assert.Contains("IndexOutOfRangeException", logged)
        Assert.Contains("Music_Folder_Name", logged)
    End Sub

    <Fact>
    Public Sub FrameArithmetic()
        Assert.Equal(New Byte() {&H37, &H4B}, DataTypes.GetCRC16CheckSum(Text.Encoding.ASCII.GetBytes("123456789"), 9))
        ' With length 2 only 0x10 and 0x20 are summed, and 0xFF - 0x30 = 0xCF; the byte 0x55 is
        ' ignored.
        Assert.Equal(&HCF, DataTypes.GetSumCheckMod({&H10, &H20, &H55}, 2))
        Assert.Equal(New Byte() {&H2C, 1}, DataTypes.GetLen(300))
        ' ByteToInt reads two or four bytes high byte first, returns a single byte as is, and
        ' returns 0 for three bytes.
        Assert.Equal(300, DataTypes.ByteToInt({1, &H2C}))
        Assert.Equal(&H1020304, DataTypes.ByteToInt({1, 2, 3, 4}))
        Assert.Equal(7, DataTypes.ByteToInt({7}))
        Assert.Equal(0, DataTypes.ByteToInt({1, 2, 3}))
    End Sub
End Class
