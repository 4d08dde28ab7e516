Imports System.IO
Imports deviceparsingdatalog.Database.Base

''' <summary>
''' Runs the same SQL-builder and executor checks against a MySQL-compatible server and a fresh
''' SQLite file. It also covers error returns and column clauses rendered by the data-param classes.
''' The MariaDb facts need a reachable server.
''' </summary>
Public Class DbExecutorTests
    ''' <summary>
    ''' A set DPDL_MYSQL variable replaces the local default connection string; the two-argument If
    ''' falls back only when the variable is Nothing.
    ''' </summary>
    Private Shared ReadOnly MysqlConnection As String =
        If(Environment.GetEnvironmentVariable("DPDL_MYSQL"), "Server=127.0.0.1;Port=3306;Database=dpdl_test;Uid=dpdl;Pwd=dpdl;SslMode=None")

    ''' <summary>
    ''' Asserting Open here makes a connection failure fail the test at once instead of at its first
    ''' query; the caller disposes the executor through Using.
    ''' </summary>
    Private Shared Function OpenMysql() As DbExecutor
        Dim db As New DbExecutor(DbExecutor.DbTypeEnum.Mysql, MysqlConnection)
        Assert.True(db.Open())
        Return db
    End Function

    Private Shared Function OpenSqlite() As DbExecutor
        ' GetTempFileName creates a new empty file on each call, so every SQLite test starts with
        ' no tables.
        Dim db As New DbExecutor(DbExecutor.DbTypeEnum.Sqlite, $"Data Source={Path.GetTempFileName()}")
        Assert.True(db.Open())
        Return db
    End Function

    Private Shared Function Columns(db As DbExecutor, table As String) As String()
        ' The names are read in DataTable column order, so callers can assert both the set of
        ' columns and the order they were created or added in.
        Return db.ExecuteDataTable(db.CmdHelper.SearchNullTable(table)).Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray()
    End Function

    ' Builds every statement with CmdHelper and runs it through each Execute method.
    Private Shared Sub RunBuiltSql(db As DbExecutor, table As String)
        Dim sql = db.CmdHelper
        ' Dropping first clears a table left by a run that stopped before its Finally block;
        ' backtick quoting is accepted by both engines.
        db.ExecuteNonQuery($"Drop Table If Exists `{table}`;")
        db.ExecuteNonQuery(sql.CreateTable(table, "`id` Int Primary Key, `name` Varchar(40), `age` Int"))
        Try
            ' The name with a single quote checks that Insert escapes values; ExecuteNonQuery
            ' returns the affected row count, here 1.
            Assert.Equal(1, db.ExecuteNonQuery(sql.Insert(table, New Dictionary(Of String, String) From {{"id", "1"}, {"name", "O'Brien"}, {"age", "30"}})))
            db.ExecuteNonQuery(sql.Insert(table, New Dictionary(Of String, String) From {{"id", "2"}, {"name", "Li"}, {"age", "20"}}))
            db.ExecuteNonQuery(sql.Insert(table, New Dictionary(Of String, String) From {{"id", "3"}, {"name", "Wu"}, {"age", "40"}}))
            ' ExecuteScalar gives the first column of the first row, so the round trip proves the
            ' quote was stored unchanged.
            Assert.Equal("O'Brien", db.ExecuteScalar(sql.Search("`name`", table, "`id` = 1")))

            Assert.Equal(1, db.ExecuteNonQuery(sql.Update(table, New Dictionary(Of String, String) From {{"age", "21"}}, "`id` = 2")))
            ' After the update the rows are (1, O'Brien, 30), (2, Li, 21) and (3, Wu, 40). Age >
            ' 20 OR the name test matches all three, descending age gives Wu, O'Brien, Li, and
            ' Limit 2 keeps the first two.
            Dim search As New SearchParams With {
                .TableName = table, .SearchColNames = {"`name`"},
                .SearchCondition = New List(Of SearchCondition) From {
                    New SearchCondition With {.ColName = "`age`", .Condition = SearchCondition.ConditionType.GreaterThen, .ColValue = "20"},
                    New SearchCondition With {.ColName = "`name`", .Condition = SearchCondition.ConditionType.EqualTo, .ColValue = "O'Brien", .LogicPrevious = SearchCondition.LogicType.Or}},
                .OrderType = SearchParams.OrderTypeEnum.Desc, .OrderColName = "`age`", .Limit = 2}
            Dim names As New List(Of String)
            Using reader = db.ExecuteReader(sql.Search(search))
                While reader.Read()
                    names.Add(reader.GetString(0))
                End While
            End Using
            Assert.Equal({"Wu", "O'Brien"}, names)

            ' Rows come back unsorted, so the ids are ordered before comparing with the two that
            ' remain after deleting id 3.
            Assert.Equal(1, db.ExecuteNonQuery(sql.DeleteRows(table, "`id` = 3")))
            Dim rows = db.ExecuteDataTable(sql.SearchAll(table))
            Assert.Equal({1, 2}, rows.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("id"))).OrderBy(Function(i) i))
            Assert.NotEmpty(db.ExecuteDataTable(sql.SearchTableInfo(table)).Rows)
            ' A table name holding a quote must come back as an empty result, not a syntax error,
            ' which shows SearchTableInfo doubles the quote.
            Assert.Empty(db.ExecuteDataTable(sql.SearchTableInfo("no'table")).Rows)
        Finally
            ' The table is dropped even when an assertion above fails, so a rerun starts clean.
            db.ExecuteNonQuery(sql.DropTable(table))
        End Try
    End Sub

    ' Parameters as a collection and on the shared command, then a committed and a rolled-back transaction.
    Private Shared Sub RunParametersAndTransactions(db As DbExecutor, table As String)
        db.ExecuteNonQuery($"Drop Table If Exists `{table}`;")
        db.ExecuteNonQuery(db.CmdHelper.CreateTable(table, "`name` Varchar(40)"))
        Try
            ' This collection belongs to a separate command and is handed explicitly to the
            ' overloads that take parameters; the shared Command is not involved.
            Dim params = db.CreateCommand().Parameters
            params.Add(db.CreateDbParameter(DbType.String, "@name", "a'b"))
            Assert.Equal(1, db.ExecuteNonQuery($"Insert into `{table}` (`name`) Values (@name);", params))
            Assert.Equal("a'b", db.ExecuteDataTable($"Select `name` From `{table}` Where `name` = @name;", params).Rows(0)(0))

            ' The parameterless overloads use parameters on db.Command, so these are cleared
            ' before adding and again afterwards to keep @name from reaching later statements.
            db.ClearDbParameter()
            db.AddDbParameter(DbType.String, "@name", "a'b")
            Assert.Equal(1, CInt(db.ExecuteScalar($"Select Count(*) From `{table}` Where `name` = @name;")))
            db.ClearDbParameter()
            Assert.Empty(db.Command.Parameters)

            ' BeginTransaction returns the transaction it attaches to the shared Command, so the
            ' next ExecuteNonQuery runs inside it.
            Assert.Same(db.BeginTransaction(), db.Command.Transaction)
            db.ExecuteNonQuery($"Insert into `{table}` (`name`) Values ('kept');")
            db.CommitTransaction()
            db.BeginTransaction()
            db.ExecuteNonQuery($"Insert into `{table}` (`name`) Values ('dropped');")
            db.RollbackTransaction()
            ' Two rows: the parameterized a'b row and 'kept'; the rolled-back 'dropped' insert is
            ' gone.
            Assert.Equal(2, CInt(db.ExecuteScalar($"Select Count(*) From `{table}`;")))
        Finally
            db.ExecuteNonQuery(db.CmdHelper.DropTable(table))
        End Try
    End Sub

    <Fact>
    Public Sub BuiltSqlRunsOnMariaDb()
        Using db = OpenMysql()
            RunBuiltSql(db, "dpdl_built")
            RunParametersAndTransactions(db, "dpdl_params")
        End Using
    End Sub

    <Fact>
    Public Sub BuiltSqlRunsOnSqlite()
        Using db = OpenSqlite()
            RunBuiltSql(db, "dpdl_built")
            RunParametersAndTransactions(db, "dpdl_params")
        End Using
    End Sub

    <Fact>
    Public Sub ErrorPaths()
        ' A blank connection string makes Open return False rather than throw.
        Using blank As New DbExecutor(DbExecutor.DbTypeEnum.Mysql, " ")
            Assert.False(blank.Open())
        End Using
        Using db = OpenSqlite()
            ' The overload without a parameter collection reports a failing query by returning
            ' Nothing, while the overload with a collection lets the exception reach the caller.
            Assert.Null(db.ExecuteDataTable("Select * From missing_table;"))
            Assert.ThrowsAny(Of Exception)(Function() db.ExecuteDataTable("Select * From missing_table;", db.CreateCommand().Parameters))
        End Using
    End Sub

    <Fact>
    Public Sub ColumnClausesAddColumnsOnMariaDb()
        Using db = OpenMysql()
            Dim sql = db.CmdHelper
            db.ExecuteNonQuery("Drop Table If Exists `dpdl_cols`;")
            db.ExecuteNonQuery(sql.CreateTable("dpdl_cols", "`name` Varchar(40)"))
            Try
                ' ToAddColString renders a complete column definition that is placed after Add in
                ' a hand-written Alter Table.
                Dim id As New MysqlDataParam With {.ColumnName = "id", .DataType = MysqlDataParam.DataTypeEnum.Int, .IsUnsigned = True,
                    .IsAutoIncrement = True, .IsNull = False, .IsPrimaryKey = True}
                db.ExecuteNonQuery($"Alter Table `dpdl_cols` Add {id.ToAddColString()};")
                db.ExecuteNonQuery(sql.AddCol("dpdl_cols", New DatabaseData With {.ColumnName = "code", .DataType = DatabaseData.TypeEnum.Char, .DataTypeLength = 4}))
                db.ExecuteNonQuery(sql.AddCols("dpdl_cols", New List(Of DatabaseData) From {
                    New DatabaseData With {.ColumnName = "note", .DataType = DatabaseData.TypeEnum.Text},
                    New DatabaseData With {.ColumnName = "count", .DataType = DatabaseData.TypeEnum.Int, .IsNull = False},
                    New DatabaseData With {.ColumnName = "hits", .DataType = DatabaseData.TypeEnum.IntUnsigned}}))
                ' The order shows each added column is appended at the end, in call order and in
                ' list order for AddCols.
                Assert.Equal({"name", "id", "code", "note", "count", "hits"}, Columns(db, "dpdl_cols"))
            Finally
                db.ExecuteNonQuery(sql.DropTable("dpdl_cols"))
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ColumnClauseAddsColumnOnSqlite()
        Using db = OpenSqlite()
            db.ExecuteNonQuery(db.CmdHelper.CreateTable("cols", "`name` Varchar(40)"))
            Dim note As New SqliteDataParam With {.ColumnName = "note", .DataType = SqliteDataParam.DataTypeEnum.Nvarchar, .DataTypeLength = 32}
            db.ExecuteNonQuery($"Alter Table `cols` Add Column {note.ToAddColString()};")
            Assert.Equal({"name", "note"}, Columns(db, "cols"))
            Dim id As New SqliteDataParam With {.ColumnName = "id", .DataType = SqliteDataParam.DataTypeEnum.Integer, .IsAutoIncrement = True, .IsNull = False, .IsPrimaryKey = True}
            ' The same clause also works as the whole column list for CreateTable.
            db.ExecuteNonQuery(db.CmdHelper.CreateTable("ids", id.ToAddColString()))
            Assert.Equal({"id"}, Columns(db, "ids"))
        End Using
    End Sub
End Class
