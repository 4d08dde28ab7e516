' Input for CommandHelpers.Search(SearchParams): OrderTypeEnum.None skips Order By, Limit -1 skips
' Limit, and SearchCondition may be Nothing.
Namespace Database.Base
    Public Class SearchParams
        Public Property TableName As String
        Public Property SearchColNames As String()
        Public Property SearchCondition As List(Of SearchCondition)
        Public Property OrderType As OrderTypeEnum = OrderTypeEnum.None
        Public Property OrderColName As String
        Public Property Limit As Integer = -1
        Public Enum OrderTypeEnum
            None
            Desc
            Asc
        End Enum
    End Class
End Namespace
