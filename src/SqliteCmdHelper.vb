''' <summary>
''' Quotes identifiers with square brackets, and its table lookup queries sqlite_master by tbl_name,
''' doubling single quotes in the name so it stays one literal.
''' </summary>
Public Class SqliteCmdHelper
    Inherits DbCmdHelper

    Public Sub New()
        MyBase.FiledSuffix = "]"c
        MyBase.FiledPrefix = "["c
    End Sub

    ''' <summary>
    ''' 获取表的基本信息
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <returns></returns>
    Public Overrides Function SearchTableInfo(tableName As String) As String
        Return ($"select * from sqlite_master where tbl_name = '{Replace(tableName, "'", "''")}';")
    End Function
End Class
