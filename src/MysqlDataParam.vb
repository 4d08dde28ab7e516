''' <summary>
''' 数据parm
''' </summary>
Public Class MysqlDataParam
    ''' <summary>
    ''' Member names go into the SQL verbatim through string interpolation, so Varchar is written as
    ''' Varchar.
    ''' </summary>
    Public Enum DataTypeEnum
        Tinyint
        Smallint
        Mediumint
        [Int]
        [Integer]
        Bigint
        Float
        [Double]
        [Decimal]
        [Date]
        Time
        Year
        Datetime
        Timestamp
        [Char]
        Varchar
        Tinyblob
        Tinytext
        Blob
        Text
        Mediumblob
        Mediumtext
        Longblob
        Longtext
    End Enum

    ''' <summary>
    ''' 列名
    ''' </summary>
    Public Property ColumnName As String

    ''' <summary>
    ''' 值
    ''' </summary>
    Public Property Value As String

    ''' <summary>
    ''' 默认值
    ''' </summary>
    Public Property DefaultValue As String

    ''' <summary>
    ''' 数据类型
    ''' </summary>
    Public Property DataType As DataTypeEnum

    ''' <summary>
    ''' 数据类型长度
    ''' </summary>
    Public Property DataTypeLength As Integer

    ''' <summary>
    ''' 是否无符号
    ''' </summary>
    Public Property IsUnsigned As Boolean

    ''' <summary>
    ''' 是否为null
    ''' </summary>
    Public Property IsNull As Boolean = True

    ''' <summary>
    ''' 是否自增
    ''' </summary>
    Public Property IsAutoIncrement As Boolean

    ''' <summary>
    ''' 是否主键
    ''' </summary>
    Public Property IsPrimaryKey As Boolean

    ''' <summary>
    ''' 获取生成添加col的Mysql语句
    ''' </summary>
    ''' <returns></returns>
    Public Function ToAddColString() As String
        Dim sBuilder = New Text.StringBuilder()
        ' Builds one column definition: ColumnName id, DataType Int, IsUnsigned, IsAutoIncrement,
        ' IsPrimaryKey and IsNull False give `id` Int Unsigned AUTO_INCREMENT Not Null PRIMARY
        ' KEY. Value and DefaultValue are not used.
        sBuilder.Append($"`{ColumnName}`")
        Select Case DataType
            ' Only Int honours IsUnsigned and IsAutoIncrement; Integer, Bigint and every other
            ' type ignore both flags.
            Case DataTypeEnum.Int
                sBuilder.Append($" {DataType}")
                If IsUnsigned Then
                    sBuilder.Append(" Unsigned")
                End If
                If IsAutoIncrement Then
                    sBuilder.Append(" AUTO_INCREMENT")
                End If
            Case DataTypeEnum.Char, DataTypeEnum.Varchar
                ' Length comes from DataTypeLength: 32 gives Varchar(32) followed by a space.
                sBuilder.Append($" {DataType}({DataTypeLength}) ")
            Case Else
                sBuilder.Append($" {DataType}")
        End Select

        ' IsNull defaults to True, so columns are nullable unless it is cleared.
        sBuilder.Append(IIf(IsNull, " Default Null", " Not Null"))
        If IsPrimaryKey Then
            sBuilder.Append(" PRIMARY KEY")
        End If
        Return sBuilder.ToString()
    End Function
End Class
