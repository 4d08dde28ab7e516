''' <summary>
''' Element records for the result lists: one holds id, code, name and creation date, and the other
''' holds room and host fields.
''' </summary>
Public Class responseNode
    Public id As Integer
    Public code As String
    Public name As String
    Public createdate As String
End Class

Public Class responseNode1
    Public id As Integer
    Public roomno As String
    Public hostnumber As String
    Public mac As String
    Public roomtypeid As String
End Class
