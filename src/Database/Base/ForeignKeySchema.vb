' One foreign-key link between two table columns, with delete-cascade and nullability flags.
Namespace Database.Base
    Public Class ForeignKeySchema
        Public TableName As String
        Public ColumnName As String
        Public ForeignTableName As String
        Public ForeignColumnName As String
        Public CascadeOnDelete As Boolean
        Public IsNullable As Boolean
    End Class
End Namespace
