' A view's name paired with its defining SQL text.
Namespace Database.Base
    Public Class ViewSchema
        Public ViewName As String
        Public ViewSql As String
    End Class
End Namespace
