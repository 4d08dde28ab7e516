' Sends a string as a UTF-8 HTTP POST body and returns the whole response body as text. PostData
' labels the body as form-urlencoded and PostData2 labels it as JSON, with the same steps
' otherwise. Option Strict Off lets the WebRequest returned by Create be assigned to
' HttpWebRequest without a cast.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Net
Imports System.Text

Public NotInheritable Class HttpMothod

#Region " Functions "
    'Post data to url
    Public Shared Function PostData(ByVal url As String, ByVal data As String) As String
        ' This flag is process-wide, so it also affects every later request the program makes.
        System.Net.ServicePointManager.Expect100Continue = False
        'Post Status
        Dim request As HttpWebRequest = HttpWebRequest.Create(url)
        request.Method = "POST"
        request.ContentType = "application/x-www-form-urlencoded"
        Dim encoding As New UTF8Encoding
        Dim bytes() As Byte = encoding.GetBytes(data)
        ' The length counts bytes, not characters: "é" is one character but two UTF-8 bytes.
        request.ContentLength = bytes.Length
        Dim NewStream As Stream
        NewStream = request.GetRequestStream
        NewStream.Write(bytes, 0, bytes.Length)
        NewStream.Close()
        'Get Status
        Using reader As New StreamReader(request.GetResponse.GetResponseStream)
            ' GetResponse throws WebException on error status codes, so this line is reached only
            ' for successful responses.
            Return reader.ReadToEnd
        End Using
    End Function

    Public Shared Function PostData2(ByVal url As String, ByVal data As String) As String
        System.Net.ServicePointManager.Expect100Continue = False
        'Post Status
        Dim request As HttpWebRequest = HttpWebRequest.Create(url)
        request.Method = "POST"
        request.ContentType = "application/json"
        Dim encoding As New UTF8Encoding
        Dim bytes() As Byte = encoding.GetBytes(data)
        request.ContentLength = bytes.Length
        Dim NewStream As Stream
        NewStream = request.GetRequestStream
        NewStream.Write(bytes, 0, bytes.Length)
        NewStream.Close()
        'Get Status
        Using reader As New StreamReader(request.GetResponse.GetResponseStream)
            Return reader.ReadToEnd
        End Using
    End Function
#End Region

End Class
