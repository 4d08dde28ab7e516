Imports System.IO

Public Class FrameTests
    ' Sets the byte at checkAt so that all bytes add to 0xFF mod 256, as DataTypes checks.
    Private Shared Function Rs485(checkAt As Integer, ParamArray frame As Byte()) As Byte()
        frame(checkAt) = 0
        frame(checkAt) = DataTypes.GetSumCheckMod(frame, CByte(frame.Length))
        Return frame
    End Function

    ' 8 skipped bytes, AA 55, little-endian length, "T3SA", function code, frame number 0x1234,
    ' project 1, host 100.23, the payload, then the CRC-16 low byte first.
    Private Shared Function Network(functionCode As Byte, ParamArray payload As Byte()) As Byte()
        Dim body As New List(Of Byte) From {&HAA, &H55, 0, 0, &H54, &H33, &H53, &H41, functionCode, &H34, &H12, 1, 0, 100, 23}
        body.AddRange(payload)
        body(2) = CByte(body.Count + 2)
        Return Sealed(New Byte(7) {}.Concat(body).Concat({0, 0}).ToArray())
    End Function

    Private Shared Function Sealed(frame As Byte()) As Byte()
        Dim crc = DataTypes.GetCRC16CheckSum(frame.Skip(8).ToArray(), frame.Length - 10)
        frame(frame.Length - 2) = crc(0)
        frame(frame.Length - 1) = crc(1)
        Return frame
    End Function

    Private Shared Function Decode485(frame As Byte()) As List(Of String)
        Dim lines As New List(Of String)
        DataTypes.Parsing_485Data_type(frame, lines)
        Return lines
    End Function

    Private Shared Function DecodeNetwork(frame As Byte(), received As Boolean) As List(Of String)
        Dim lines As New List(Of String)
        DataTypes.Check_Network_Data(frame, lines, received)
        Return lines
    End Function

    Private Shared ReadOnly C5Reply As Byte() = Rs485(6, &H10, &H5, 0, 0, 18, 2, 0, &H30, &HE0, 0, 1, 0, 7, 0, 3, &H85, 50, 40, 30, 20)

    <Fact>
    Public Sub C5MusicSendAndReplyWithStatusBlock()
        Assert.Equal({"C5_MUSIC--查询当前播放状态", "发送", "(重发，单发)发送序号：5;"},
                     Decode485(Rs485(6, &H10, &H85, 0, 0, 6, 2, 0, &H20)))
        Assert.Equal({"C5_MUSIC--查询当前播放状态", "回复",
                      "(首发，单发)发送序号：5;播放状态:播放中; 播放模式:单曲循环; 文件夹号:音乐文件夹;音乐文件名:007; 文件序号:3; 未静音; 音量:5; 全局百分比音量:50,音乐音量:40,提示音音量:30,门铃音量:20;"},
                     Decode485(C5Reply))
    End Sub

    <Fact>
    Public Sub CsIoFrameDecodesItsRelayChannels()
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
    Public Sub NetworkFrameInEachDirection()
        Assert.Equal({"帧号:4660", "项目编码:1,主机IP地址:192.168.100.23", "时间同步", "2024年12月15日 星期2 8:30:0秒"},
                     DecodeNetwork(Network(160, 24, 12, 15, 2, 8, 30, 0), False))
        Assert.Equal({"帧号:4660", "项目编码:1,主机IP地址:192.168.100.23", "时间同步", "成功"},
                     DecodeNetwork(Network(160, 1), True))
    End Sub

    <Fact>
    Public Sub FramesFailingAChecksumOrHeaderCheckAreNotDecoded()
        Dim badSum = Rs485(6, &H10, &H85, 0, 0, 6, 2, 0, &H20)
        badSum(6) += CByte(1)
        Assert.Empty(Decode485(badSum))
        Assert.Empty(Decode485(Rs485(6, &H10, &H85, 0, 0, 6, 3, 0, &H20)))

        ' Head, length and ID each refused with a CRC that fits, then a CRC that does not.
        For Each index In {8, 10, 12}
            Dim bad = Network(160, 1)
            bad(index) = CByte(bad(index) Xor 1)
            Assert.Empty(DecodeNetwork(Sealed(bad), True))
        Next
        Dim badCrc = Network(160, 1)
        badCrc(25) = CByte(badCrc(25) Xor 1)
        Assert.Empty(DecodeNetwork(badCrc, True))
    End Sub

    <Fact>
    Public Sub FrameTooShortForItsCommandIsLogged()
        Dim log = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log", $"Error_{Now:yyyyMMdd}.log")
        Dim before = If(File.Exists(log), New FileInfo(log).Length, 0)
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
        Assert.Equal(&HCF, DataTypes.GetSumCheckMod({&H10, &H20, &H55}, 2))
        Assert.Equal(New Byte() {&H2C, 1}, DataTypes.GetLen(300))
        Assert.Equal(300, DataTypes.ByteToInt({1, &H2C}))
        Assert.Equal(&H1020304, DataTypes.ByteToInt({1, 2, 3, 4}))
        Assert.Equal(7, DataTypes.ByteToInt({7}))
        Assert.Equal(0, DataTypes.ByteToInt({1, 2, 3}))
    End Sub
End Class
