' Plain holder for one column's schema facts; IsCaseSensitivity is nullable so it can stay unset.
Namespace Database.Base
    Public Class ColumnSchema
        Public ColumnName As String
        Public ColumnType As String
        Public Length As Integer
        Public IsNullable As Boolean
        Public DefaultValue As String
        Public IsIdentity As Boolean
        Public IsCaseSensitivity? As Boolean
    End Class
End Namespace
