''' <summary>
''' 数据parm
''' </summary>
Public Class SqliteDataParam
    Public Enum DataTypeEnum
        Varchar
        Nchar
        Blob
        Bit
        Datetime
        [Decimal]
        Real
        UniqueIdentifier
        Int
        [Integer]
        TinyInt
        [Single]
        Nvarchar
        SmallInt
        SmallUint
        Uint
        UnsignedInteger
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
    ''' 是否唯一键
    ''' </summary>
    Public Property IsUnique As Boolean

    ''' <summary>
    ''' 获取生成添加col的Sqlite的语句
    ''' </summary>
    ''' <returns></returns>
    Public Function ToAddColString() As String
        ' For example, ColumnName "name", Nvarchar, DataTypeLength 32 and IsNull False give
        ' "`name` Nvarchar(32)  Not Null". The type is written as the enum member name.
        Dim sBuilder As New System.Text.StringBuilder()
        sBuilder.Append($"`{Me.ColumnName}`")
        Select Case Me.DataType
            ' DataTypeLength is read only for these three character types.
            Case DataTypeEnum.Varchar, DataTypeEnum.Nchar, DataTypeEnum.Nvarchar
                sBuilder.Append($" {Me.DataType}({Me.DataTypeLength}) ")
            Case DataTypeEnum.Int, DataTypeEnum.Integer
                sBuilder.Append($" {Me.DataType}")
            Case Else
                sBuilder.Append($" {Me.DataType}")
        End Select

        ' IsNull starts True, so the default clause is Default Null.
        sBuilder.Append(IIf(Me.IsNull, " Default Null", " Not Null"))
        If Me.IsPrimaryKey Then
            sBuilder.Append($" PRIMARY KEY")
        End If

        ' Unlike the MySQL builder, AUTOINCREMENT is added for any DataType. SQLite takes it only
        ' right after PRIMARY KEY.
        If Me.IsAutoIncrement Then
            sBuilder.Append($" AUTOINCREMENT")
        End If
        Return sBuilder.ToString()
    End Function
End Class
