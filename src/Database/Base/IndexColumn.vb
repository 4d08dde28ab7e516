' One column within an index, with its sort direction.
Namespace Database.Base
    Public Class IndexColumn
        Public ColumnName As String
        Public IsAscending As Boolean
    End Class
End Namespace
