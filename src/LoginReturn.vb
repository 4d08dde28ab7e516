''' <summary>
''' Two result shapes that share the flag, message and status fields and differ only in the element
''' type of their response list.
''' </summary>
Public Class LoginReturn
    Public isok As Boolean
    Public message As String
    Public status As Integer
    Public response As List(Of responseNode)
End Class

Public Class LoginReturn1
    Public isok As Boolean
    Public message As String
    Public status As Integer
    Public response As List(Of responseNode1)
End Class
