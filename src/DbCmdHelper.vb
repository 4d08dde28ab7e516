''' <summary>
''' The SQL text builder that DbExecutor hands out; each database type sets its own identifier quotes.
''' </summary>
Public Class DbCmdHelper
    Inherits Database.Base.CommandHelpers

    Protected FiledPrefix As Char
    Protected FiledSuffix As Char

    ''' <summary>
    ''' 获取表的基本信息
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <returns></returns>
    Public Overridable Function SearchTableInfo(tableName As String) As String
        Return ($"select * from information_schema.tables where table_name = '{Replace(tableName, "'", "''")}';")
    End Function
End Class
