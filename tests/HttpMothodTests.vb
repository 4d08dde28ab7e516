Imports System.IO
Imports System.Net
Imports System.Threading.Tasks
Imports Newtonsoft.Json

Public Class HttpMothodTests
    ' Opens a listener on a free loopback port, posts through the given call, answers with reply
    ' and returns what the listener received (content type, body) and what the call returned.
    Private Shared Function Exchange(post As Func(Of String, String), reply As String) As (ContentType As String, Body As String, Answer As String)
        ' Port 0 makes the system pick a free loopback port; the probe is stopped at once so that
        ' HttpListener can bind the same port number.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Using listener As New HttpListener
            listener.Prefixes.Add($"http://127.0.0.1:{port}/")
            listener.Start()
            ' The serving side runs on its own task because GetContext blocks until a request
            ' arrives, while post runs synchronously on this thread and waits for the reply.
            Dim served = Task.Run(Function()
                                      Dim context = listener.GetContext()
                                      ' StreamReader decodes as UTF-8 by default, so the Chinese
                                      ' characters in the body compare as the text that was
                                      ' posted.
                                      Dim body = New StreamReader(context.Request.InputStream).ReadToEnd()
                                      Dim bytes = Text.Encoding.UTF8.GetBytes(reply)
                                      context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                                      ' Closing the response completes the reply, which lets the
                                      ' pending post call return its answer.
                                      context.Response.Close()
                                      Return (context.Request.ContentType, body)
                                  End Function)
            Dim answer = post($"http://127.0.0.1:{port}/api/login")
            ' Result waits for the serving task to finish, and any exception it threw surfaces
            ' here.
            Return (served.Result.ContentType, served.Result.Body, answer)
        End Using
    End Function

    <Fact>
    Public Sub PostDataSendsAFormAndReadsALoginReturn()
        ' The form body is asserted exactly as given, so PostData must send it unchanged under the
        ' form content type.
        Dim result = Exchange(Function(url) HttpMothod.PostData(url, "user=张三&pwd=1"),
                              "{""isok"":true,""message"":""ok"",""status"":200,""response"":[{""id"":7,""code"":""A1"",""name"":""大床房"",""createdate"":""2026-12-15""}]}")
        Assert.Equal("application/x-www-form-urlencoded", result.ContentType)
        Assert.Equal("user=张三&pwd=1", result.Body)
        Dim login = JsonConvert.DeserializeObject(Of LoginReturn)(result.Answer)
        Assert.True(login.isok)
        Assert.Equal(200, login.status)
        ' Single also checks that the response array holds exactly one entry.
        Assert.Equal("大床房", login.response.Single().name)
    End Sub

    <Fact>
    Public Sub PostData2SendsJsonAndReadsALoginReturn1()
        Dim json = "{""code"":""A1""}"
        ' The reply carries room fields, which the test reads back as LoginReturn1 instead of
        ' LoginReturn.
        Dim result = Exchange(Function(url) HttpMothod.PostData2(url, json),
                              "{""isok"":false,""message"":""none"",""status"":1,""response"":[{""id"":3,""roomno"":""8101"",""hostnumber"":""01"",""mac"":""00 1A 2B 3C 4D 5E"",""roomtypeid"":""5""}]}")
        Assert.Equal("application/json", result.ContentType)
        Assert.Equal(json, result.Body)
        Dim rooms = JsonConvert.DeserializeObject(Of LoginReturn1)(result.Answer)
        Assert.False(rooms.isok)
        Assert.Equal("8101", rooms.response.Single().roomno)
    End Sub
End Class
