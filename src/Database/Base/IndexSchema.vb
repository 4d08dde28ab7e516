' Describes a named index; Columns stays Nothing until assigned.
Namespace Database.Base
    Public Class IndexSchema
        Public IndexName As String
        Public IsUnique As Boolean
        Public Columns As List(Of IndexColumn)
    End Class
End Namespace
