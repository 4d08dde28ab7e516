' Groups a database's table and view descriptions; both lists start empty rather than Nothing.
Namespace Database.Base
    Public Class DatabaseSchema
        Public Tables As New List(Of TableSchema)
        Public Views As New List(Of ViewSchema)
    End Class
End Namespace
