''' <summary>
''' Wraps one ADO.NET connection, command and data adapter for MySQL, SQLite or SQL Server, chosen
''' once in the constructor along with the matching DbCmdHelper. All Execute methods and the
''' parameter helpers share the same command object, so its text, parameters and transaction carry
''' over from call to call. Callers run Open, execute commands, optionally wrap them in
''' BeginTransaction with CommitTransaction or RollbackTransaction, then Close or Dispose.
''' </summary>
Public Class DbExecutor
    Implements IDisposable

    Public Enum DbTypeEnum
        Mysql
        Sqlite
        Mssql
    End Enum

    ''' <summary>
    ''' Held here and applied to the connection only when Open runs.
    ''' </summary>
    Private ReadOnly _connectionString As String
    Private ReadOnly _dbType As DbTypeEnum

    Private _connection As Common.DbConnection
    ''' <summary>
    ''' Created from _connection in InitByDbType and reused by every Execute call, so only one
    ''' command's state exists at a time.
    ''' </summary>
    Private _command As Common.DbCommand
    Private _dataAdapter As Common.DbDataAdapter
    ''' <summary>
    ''' Set only by BeginTransaction; Nothing until then.
    ''' </summary>
    Private _transaction As Common.DbTransaction
    Private _commandHelper As DbCmdHelper

    ''' <summary>
    ''' The connection is not opened here; Open must run before any Execute call.
    ''' </summary>
    Public Sub New(type As DbTypeEnum, connectionString As String)
        _dbType = type
        _connectionString = connectionString
        InitByDbType(_dbType)
    End Sub

    ''' <summary>
    ''' Each provider gets a connection, a command created from it and an adapter that loads
    ''' primary-key schema by default. An enum value outside the three cases leaves every field
    ''' Nothing, and Open then returns False.
    ''' </summary>
    Private Sub InitByDbType(type As DbTypeEnum)
        Select Case type
            Case DbTypeEnum.Mysql
                _connection = New MySql.Data.MySqlClient.MySqlConnection
                _command = _connection.CreateCommand()
                _dataAdapter = New MySql.Data.MySqlClient.MySqlDataAdapter() With {
                    .MissingSchemaAction = MissingSchemaAction.AddWithKey
                }
                _commandHelper = New MysqlCmdHelper
            Case DbTypeEnum.Sqlite
                _connection = New System.Data.SQLite.SQLiteConnection
                _command = _connection.CreateCommand()
                _dataAdapter = New System.Data.SQLite.SQLiteDataAdapter() With {
                    .MissingSchemaAction = MissingSchemaAction.AddWithKey
                }
                _commandHelper = New SqliteCmdHelper
            Case DbTypeEnum.Mssql
                _connection = New System.Data.SqlClient.SqlConnection
                _command = _connection.CreateCommand()
                _dataAdapter = New System.Data.SqlClient.SqlDataAdapter() With {
                    .MissingSchemaAction = MissingSchemaAction.AddWithKey
                }
                _commandHelper = New MssqlCmdHelper
        End Select
    End Sub

    ''' <summary>
    ''' 数据库类型
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property DatabaseType As DbTypeEnum
        Get
            Return _dbType
        End Get
    End Property

    ''' <summary>
    ''' 数据库链接
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Connection As Common.DbConnection
        Get
            Return _connection
        End Get
    End Property

    ''' <summary>
    ''' 数据库执行命令
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Command As Common.DbCommand
        Get
            Return _command
        End Get
    End Property

    ''' <summary>
    ''' Cmd辅助
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property CmdHelper As DbCmdHelper
        Get
            Return _commandHelper
        End Get
    End Property

    ''' <summary>
    ''' 连接数据库
    ''' </summary>
    ''' <returns>成功:true 失败:false</returns>
    Public Function Open() As Boolean
        ' A missing connection or blank connection string returns False without throwing; provider
        ' errors from Open reach the caller, since the Catch only rethrows.
        If _connection Is Nothing Then
            Return False
        End If
        If String.IsNullOrWhiteSpace(_connectionString) Then
            Return False
        End If
        Try
            _connection.ConnectionString = _connectionString
            _connection.Open()
            Return True
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' 关闭数据库连接
    ''' </summary>
    Public Sub Close()
        If _connection Is Nothing Then
            Return
        End If

        ' Calling Close on an already-closed connection does nothing.
        If _connection.State = ConnectionState.Closed Then
            Return
        End If

        _connection.Close()
    End Sub

    ''' <summary>
    ''' 创建执行命令
    ''' </summary>
    ''' <returns>执行命令</returns>
    Public Function CreateCommand() As Common.DbCommand
        ' The new command shares the connection but not the shared command's parameters or
        ' transaction.
        Return _connection.CreateCommand()
    End Function

    ''' <summary>
    ''' 执行SQL 返回影响行数
    ''' </summary>
    ''' <param name="commandText">sql语句</param>
    ''' <returns>影响行数</returns>
    Public Function ExecuteNonQuery(commandText As String) As Integer
        Try
            ' Parameters added earlier with AddDbParameter stay on the shared command and are sent
            ' with this text; ClearDbParameter removes them.
            _command.CommandText = commandText
            Return _command.ExecuteNonQuery()
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 执行SQL 返回影响行数
    ''' </summary>
    ''' <param name="commandText">SQL语句</param>
    ''' <param name="commandParams">执行参数</param>
    ''' <returns>影响行数</returns>
    Public Function ExecuteNonQuery(commandText As String, commandParams As Common.DbParameterCollection) As Integer
        Try
            _command.CommandText = commandText
            ' Replaces all existing parameters with the given collection; the other parameterised
            ' overloads follow the same pattern.
            _command.Parameters.Clear()
            For Each param As Common.DbParameter In commandParams
                _command.Parameters.Add(param)
            Next
            Return _command.ExecuteNonQuery()
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 执行SQL 返回数据集
    ''' </summary>
    ''' <param name="commandText">SQL语句</param>
    ''' <returns>查询结果</returns>
    Public Function ExecuteReader(commandText As String) As Common.DbDataReader
        Try
            _command.CommandText = commandText
            ' The reader runs on the shared command, and the caller is responsible for disposing
            ' it.
            Return _command.ExecuteReader()
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 执行SQL 返回数据集
    ''' </summary>
    ''' <param name="commandText">SQL语句</param>
    ''' <param name="commandParams">执行参数</param>
    ''' <returns></returns>
    Public Function ExecuteReader(commandText As String, commandParams As Common.DbParameterCollection) As Common.DbDataReader

        Try
            _command.CommandText = commandText
            _command.Parameters.Clear()
            For Each param As Common.DbParameter In commandParams
                _command.Parameters.Add(param)
            Next
            Return _command.ExecuteReader()
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' 执行SQl 返回第一列首行
    ''' </summary>
    ''' <param name="commandText">SQL语句</param>
    ''' <returns>结果</returns>
    Public Function ExecuteScalar(commandText As String) As Object
        Try
            _command.CommandText = commandText
            Return _command.ExecuteScalar()
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 执行SQl 返回第一列首行
    ''' </summary>
    ''' <param name="commandText">SQL语句</param>
    ''' <param name="commandParams">执行参数</param>
    ''' <returns>结果</returns>
    Public Function ExecuteScalar(commandText As String, commandParams As Common.DbParameterCollection) As Object
        Try
            _command.CommandText = commandText
            _command.Parameters.Clear()
            For Each param As Common.DbParameter In commandParams
                _command.Parameters.Add(param)
            Next
            Return _command.ExecuteScalar()
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' 执行SQl 返回 DataTable
    ''' </summary>
    ''' <param name="commandText">SQL语句</param>
    ''' <param name="withKey">是否附带主键默认为是</param>
    ''' <returns></returns>
    Public Function ExecuteDataTable(commandText As String, Optional withKey As Boolean = True) As DataTable
        Dim dt As New DataTable()
        Try
            _command.CommandText = commandText
            ' The chosen schema action stays on the adapter, so the parameterised overload reuses
            ' whichever was set last, AddWithKey at first.
            If withKey Then
                _dataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
            Else
                _dataAdapter.MissingSchemaAction = MissingSchemaAction.Add
            End If
            _dataAdapter.SelectCommand = _command
            _dataAdapter.Fill(dt)
        Catch ex As Exception
            ' Any failure here yields Nothing rather than an exception, so callers must test the
            ' result.
            Return Nothing
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' 执行SQl 返回 DataTable
    ''' </summary>
    ''' <param name="commandText">SQL语句</param>
    ''' <param name="commandParams">参数</param>
    ''' <returns></returns>
    Public Function ExecuteDataTable(commandText As String, commandParams As Common.DbParameterCollection) As DataTable
        Dim dt As New DataTable()
        Try
            _command.CommandText = commandText
            _command.Parameters.Clear()
            For Each param As Common.DbParameter In commandParams
                _command.Parameters.Add(param)
            Next
            _dataAdapter.SelectCommand = _command
            _dataAdapter.Fill(dt)
        Catch ex As Exception
            ' Unlike the overload without parameters, errors here reach the caller.
            Throw
        End Try
        Return dt
    End Function


    ''' <summary>
    ''' 开始事务
    ''' </summary>
    ''' <returns>事物</returns>
    Public Function BeginTransaction() As Common.DbTransaction
        ' Requires an open connection. Only the shared command is enlisted; commands from
        ' CreateCommand need their Transaction set by the caller.
        _transaction = _connection.BeginTransaction()
        _command.Transaction = _transaction
        Return _transaction
    End Function

    ''' <summary>
    ''' 提交事务
    ''' </summary>
    Public Sub CommitTransaction()
        Try
            ' BeginTransaction must run first, otherwise _transaction is Nothing; the same holds
            ' for RollbackTransaction.
            _transaction.Commit()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 回滚事务
    ''' </summary>
    Public Sub RollbackTransaction()
        Try
            _transaction.Rollback()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' 创建SQL参数
    ''' </summary>
    ''' <param name="type">类型</param>
    ''' <param name="parameterName">参数名称</param>
    ''' <param name="value">值</param>
    ''' <returns>参数</returns>
    Public Function CreateDbParameter(type As DbType, parameterName As String, value As Object) As Common.DbParameter
        ' Only creates the parameter; it must be put into a collection passed to an Execute
        ' overload, or added by the caller.
        Dim param As Common.DbParameter = _command.CreateParameter()
        param.DbType = type
        param.ParameterName = parameterName
        param.Value = value
        Return param
    End Function

    ''' <summary>
    ''' 添加sql参数
    ''' </summary>
    ''' <param name="type">类型</param>
    ''' <param name="parameterName">参数名称</param>
    ''' <param name="value">值</param>
    ''' <returns>参数</returns>
    Public Function AddDbParameter(type As DbType, parameterName As String, value As Object) As Common.DbParameter
        ' Appends to the shared command, so the parameter is sent with the next parameterless
        ' Execute call.
        Dim param As Common.DbParameter = _command.CreateParameter()
        param.DbType = type
        param.ParameterName = parameterName
        param.Value = value
        _command.Parameters.Add(param)
        Return param
    End Function

    ''' <summary>
    ''' 清空sql参数
    ''' </summary>
    Public Sub ClearDbParameter()
        _command.Parameters.Clear()
    End Sub

    ''' <summary>
    ''' Closes and disposes the connection, then the command and adapter; the transaction object is
    ''' not disposed here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If _connection IsNot Nothing Then
            If _connection.State = ConnectionState.Open Then
                _connection.Close()
            End If
            _connection.Dispose()
        End If

        If _command IsNot Nothing Then
            _command.Dispose()
        End If

        If _dataAdapter IsNot Nothing Then
            _dataAdapter.Dispose()
        End If

        GC.Collect()
    End Sub
End Class
