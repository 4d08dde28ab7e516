Namespace Database.Base
    ''' <summary>
    ''' A target table with column-value pairs for a single insert.
    ''' </summary>
    Public Class InsertParams
        Public Property TableName As String
        ''' <summary>
        ''' 值中含有单引号之类的特殊字符会导致无法插入，可以通过给插入参数加引号解决
        ''' </summary>
        ''' <returns></returns>
        Public Property InsertKeyValue As Dictionary(Of String, String)
    End Class
End Namespace
