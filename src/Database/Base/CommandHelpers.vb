' Builds SQL command text in MySQL syntax, using backtick-quoted table names, Limit,
' AUTO_INCREMENT and create table like. Every method only returns a string for the caller to run.
' The dictionary and array overloads of Insert and Update wrap each value in single quotes and
' double embedded quotes through EscapeQuotes. The other overloads insert column lists, values and
' conditions exactly as passed. Search(SearchParams) relies on SearchCondition.ToString for each
' comparison, and AddCol/AddCols rely on DatabaseData.ToAddColString. The class is MustInherit and
' every builder is Overridable, so a derived class can replace any single statement form.
Imports System.Text

Namespace Database.Base
    Public MustInherit Class CommandHelpers
        ''' <summary>
        ''' Doubles each single quote so the value fits inside a '...' literal: it's becomes it''s.
        ''' Nothing is passed back, and String.Format then renders it as an empty ''.
        ''' </summary>
        Private Shared Function EscapeQuotes(value As String) As String
            If value Is Nothing Then Return value
            Return value.Replace("'", "''")
        End Function
        ''' <summary>
        ''' Example: columns {a,b}, table t, conditions x=1 then Or y=2, Desc on id, Limit 5 gives
        ''' Select a,b From `t` Where x='1' Or y='2' Order By id Desc Limit 5; column and order
        ''' names are not backtick-quoted here.
        ''' </summary>
        Public Overridable Function Search(param As SearchParams) As String
            Dim s As New StringBuilder
            s.Append("Select")
            s.Append(" ")
            s.Append(String.Join(",", param.SearchColNames))
            s.Append(" ")
            s.Append("From")
            s.Append(" ")
            s.Append(String.Format("`{0}`", param.TableName))
            ' A Nothing or empty condition list leaves out the Where clause entirely.
            If param.SearchCondition IsNot Nothing Then
                If param.SearchCondition.Count > 0 Then
                    s.Append(" ")
                    s.Append("Where")
                    For i As Integer = 0 To param.SearchCondition.Count - 1
                        ' The first condition's LogicPrevious is never read; from the second on,
                        ' its keyword joins it to the one before.
                        If i > 0 Then
                            s.Append(" ")
                            s.Append(param.SearchCondition(i).LogicPrevious.ToString())
                        End If
                        s.Append(param.SearchCondition(i).ToString())
                    Next
                End If
            End If
            If param.OrderType <> SearchParams.OrderTypeEnum.None Then
                ' OrderType prints by enum name, giving Desc or Asc.
                s.Append(String.Format(" Order By {0} {1}", param.OrderColName, param.OrderType))
            End If
            ' The default -1 omits Limit; 0 is still emitted and returns no rows.
            If param.Limit > -1 Then
                s.Append(String.Format(" Limit {0}", param.Limit))
            End If
            s.Append(";")
            Return s.ToString()
        End Function
        Public Overridable Function SearchAll(tableName As String) As String
            Return String.Format("Select * FROM `{0}`;", tableName)
        End Function
        ''' <summary>
        ''' condition is raw SQL placed after WHERE without quoting or escaping.
        ''' </summary>
        Public Overridable Function SearchAll(tableName As String, condition As String) As String
            Return String.Format("Select * FROM `{0}` WHERE {1};", tableName, condition)
        End Function
        ''' <summary>
        ''' Each name gets backticks, with a comma before all but the first: {id,name} on t gives
        ''' Select `id`,`name` FROM `t`;
        ''' </summary>
        Public Overridable Function Search(columnName As List(Of String), tableName As String) As String
            Dim strTmp As New StringBuilder
            For index As Integer = 0 To columnName.Count - 1
                If index = 0 Then
                    strTmp.Append(String.Format("`{0}`", columnName(index)))
                Else
                    strTmp.Append(String.Format(",`{0}`", columnName(index)))
                End If
            Next
            Return String.Format("Select {0} FROM `{1}`;", strTmp, tableName)
        End Function
        ''' <summary>
        ''' columnName is used verbatim, so *, a list such as a,b, or an expression all work.
        ''' </summary>
        Public Overridable Function Search(columnName As String, tableName As String) As String
            Return String.Format("Select {0} FROM `{1}`;", columnName, tableName)
        End Function
        Public Overridable Function Search(columnName As String, tableName As String, condition As String) As String
            Return String.Format("Select {0} FROM `{1}` WHERE {2};", columnName, tableName, condition)
        End Function
        Public Overridable Function Search(columnName As String, tableName As String, condition As String, limit As Integer) As String
            Return String.Format("Select {0} FROM `{1}` WHERE {2} Limit {3};", columnName, tableName, condition, limit)
        End Function
        Public Overridable Function SearchDistinct(columnName As String, tableName As String) As String
            Return String.Format("Select Distinct {0} FROM `{1}`;", columnName, tableName)
        End Function
        Public Overridable Function SearchDistinct(columnName As String, tableName As String, condition As String) As String
            Return String.Format("Select Distinct {0} FROM `{1}` WHERE {2};", columnName, tableName, condition)
        End Function
        ''' <summary>
        ''' In these two overloads orderCol is written unquoted. The overloads that take a condition
        ''' wrap it in backticks, so pass a bare name there.
        ''' </summary>
        Public Overridable Function SearchDescOrder(columnName As String, tableName As String, orderCol As String) As String
            Return String.Format("Select {0} FROM `{1}` Order By {2} Desc;", columnName, tableName, orderCol)
        End Function
        ''' <summary>
        ''' An Integer fourth argument selects this limit overload; a String fourth argument selects
        ''' the condition-and-orderCol overload below.
        ''' </summary>
        Public Overridable Function SearchDescOrder(columnName As String, tableName As String, orderCol As String, limit As Integer) As String
            Return String.Format("Select {0} FROM `{1}` Order By {2} Desc Limit {3};", columnName, tableName, orderCol, limit)
        End Function
        Public Overridable Function SearchDescOrder(columnName As String, tableName As String, condition As String, orderCol As String) As String
            Return String.Format("Select {0} FROM `{1}` WHERE {2} Order By `{3}` Desc;", columnName, tableName, condition, orderCol)
        End Function
        Public Overridable Function SearchDescOrder(columnName As String, tableName As String, condition As String, orderCol As String, limit As Integer) As String
            Return String.Format("Select {0} FROM `{1}` WHERE {2} Order By `{3}` Desc Limit {4};", columnName, tableName, condition, orderCol, limit)
        End Function
        Public Overridable Function SearchAscOrder(columnName As String, tableName As String, orderCol As String) As String
            Return String.Format("Select {0} FROM `{1}` Order By {2} Asc;", columnName, tableName, orderCol)
        End Function
        ''' <summary>
        ''' Unlike the Desc overload with a condition, orderCol is not backtick-quoted here.
        ''' </summary>
        Public Overridable Function SearchAscOrder(columnName As String, tableName As String, condition As String, orderCol As String) As String
            Return String.Format("Select {0} FROM `{1}` WHERE {2} Order By {3} Asc;", columnName, tableName, condition, orderCol)
        End Function
        ''' <summary>
        ''' Limit 0 yields the column layout with no rows.
        ''' </summary>
        Public Overridable Function SearchNullTable(tableName As String) As String
            Return String.Format("Select * FROM `{0}` Limit 0;", tableName)
        End Function
        ''' <summary>
        ''' values is raw text that must cover every column in table order, with literals already
        ''' quoted.
        ''' </summary>
        Public Overridable Function Insert(tableName As String, values As String) As String
            Return String.Format("Insert into `{0}` Values ( {1} );", tableName, values)
        End Function
        Public Overridable Function Insert(tableName As String, colNames As String, values As String) As String
            Return String.Format("Insert into `{0}` ({1}) Values ( {2} );", tableName, colNames, values)
        End Function
        ''' <summary>
        ''' Names and values are built in the same loop, so their positions follow the dictionary's
        ''' enumeration order. {id:1, note:it's} gives Insert into `t` (`id`,`note`) Values (
        ''' '1','it''s' );
        ''' </summary>
        Public Overridable Function Insert(tableName As String, dicNameValues As Dictionary(Of String, String)) As String
            Dim strTmpName As New StringBuilder
            Dim strTmpValue As New StringBuilder
            For Each d In dicNameValues
                ' An empty name builder marks the first pair, which gets no leading comma.
                If strTmpName.Length = 0 Then
                    strTmpName.Append(String.Format("`{0}`", d.Key))
                    strTmpValue.Append(String.Format("'{0}'", EscapeQuotes(d.Value)))
                Else
                    strTmpName.Append(String.Format(",`{0}`", d.Key))
                    strTmpValue.Append(String.Format(",'{0}'", EscapeQuotes(d.Value)))
                End If
            Next
            Return Insert(tableName, strTmpName.ToString(), strTmpValue.ToString())
        End Function
        Public Overridable Function InsertByParameters(tableName As String, dicNameValues As Dictionary(Of String, String)) As String
            Dim strTmpName As New StringBuilder
            Dim strTmpValue As New StringBuilder
            For Each d In dicNameValues
                If strTmpName.Length = 0 Then
                    strTmpName.Append(String.Format("`{0}`", d.Key))
                    strTmpValue.Append(String.Format("{0}", d.Value))
                Else
                    strTmpName.Append(String.Format(",`{0}`", d.Key))
                    strTmpValue.Append(String.Format(",{0}", d.Value))
                End If
            Next
            Return Insert(tableName, strTmpName.ToString(), strTmpValue.ToString())
        End Function
        ''' <summary>
        ''' AddCol("t","age","Int",False) gives Alter Table `t` Add `age` Int Not Null;
        ''' </summary>
        Public Overridable Function AddCol(tableName As String, colName As String, colType As String, Optional isNull As Boolean = True) As String
            Return String.Format("Alter Table `{0}` Add `{1}` {2} {3};", tableName, colName, colType, IIf(isNull, "Default Null", "Not Null"))
        End Function
        ''' <summary>
        ''' The column text comes from ToAddColString, and no closing semicolon is added, unlike the
        ''' string overload.
        ''' </summary>
        Public Overridable Function AddCol(tableName As String, colParam As DatabaseData) As String
            Dim s As New StringBuilder
            s.Append(String.Format("Alter Table `{0}` ", tableName))
            s.Append("Add ")
            s.Append(colParam.ToAddColString())
            Return s.ToString()
        End Function
        ''' <summary>
        ''' colList(0) is read before the loop, so the list needs at least one entry. Two Int and
        ''' Text columns produce Alter Table `t` Add ( `a` Int Default Null,`b` Text Default Null);
        ''' </summary>
        Public Overridable Function AddCols(tableName As String, colList As List(Of DatabaseData)) As String
            Dim s As New StringBuilder
            s.Append(String.Format("Alter Table `{0}` ", tableName))
            s.Append("Add ")
            s.Append("( ")
            s.Append(colList(0).ToAddColString())
            For i As Integer = 1 To colList.Count - 1
                s.Append(String.Format(",{0}", colList(i).ToAddColString()))
            Next
            s.Append(");")
            Return s.ToString()
        End Function
        ''' <summary>
        ''' destStr and condition are raw SQL; the two overloads below build destStr and delegate
        ''' here.
        ''' </summary>
        Public Overridable Function Update(tableName As String, destStr As String, condition As String) As String
            Return String.Format("Update `{0}` Set {1} Where {2};", tableName, destStr, condition)
        End Function
        ''' <summary>
        ''' Each pair becomes `key` = 'value' with quotes escaped, and the pairs are
        ''' comma-separated.
        ''' </summary>
        Public Overridable Function Update(tableName As String, dicNameValues As Dictionary(Of String, String), condition As String) As String
            Dim strTmp As New StringBuilder
            For Each d In dicNameValues
                If strTmp.Length = 0 Then
                    strTmp.Append(String.Format("`{0}` = '{1}'", d.Key, EscapeQuotes(d.Value)))
                Else
                    strTmp.Append(String.Format(",`{0}` = '{1}'", d.Key, EscapeQuotes(d.Value)))
                End If
            Next
            Return Update(tableName, strTmp.ToString(), condition)
        End Function
        Public Overridable Function Update(tableName As String, names As String(), values As String(), condition As String) As String
            Dim strTmp As New StringBuilder
            ' Mismatched arrays throw before any text is built. Names are used without backticks,
            ' unlike the dictionary overload.
            If names.Length <> values.Length Then
                Throw New Exception("DBHelpers_Update:names.Length <> values.Length")
            Else
                For index As Integer = 0 To names.Length - 1
                    If index = 0 Then
                        strTmp.Append(String.Format("{0} = '{1}'", names(index), EscapeQuotes(values(index))))
                    Else
                        strTmp.Append(String.Format(",{0} = '{1}'", names(index), EscapeQuotes(values(index))))
                    End If
                Next
            End If

            Return Update(tableName, strTmp.ToString(), condition)
        End Function
        Public Overridable Function DeleteRows(tableName As String, condition As String) As String
            Return String.Format("Delete From `{0}` Where {1};", tableName, condition)
        End Function
        ''' <summary>
        ''' Removes every row but keeps the table, whereas DropTable removes the table itself.
        ''' </summary>
        Public Overridable Function DeleteTable(tableName As String) As String
            Return String.Format("Delete From `{0}`;", tableName)
        End Function
        Public Overridable Function DropCol(tableName As String, colName As String) As String
            Return String.Format("Alter Table `{0}` Drop Column `{1}`;", tableName, colName)
        End Function
        Public Overridable Function DropTable(tableName As String) As String
            Return String.Format("Drop Table `{0}`;", tableName)
        End Function
        Public Overridable Function CreateTable(tableName As String, createStr As String) As String
            Return String.Format("Create Table `{0}` ( {1} );", tableName, createStr)
        End Function
        Public Overridable Function CreateTableWhenNotExists(tableName As String, createStr As String) As String
            Return String.Format("Create Table if not exists `{0}` ( {1} );", tableName, createStr)
        End Function
        ''' <summary>
        ''' like copies only the column and index definitions, not rows; CreateCopyTable below
        ''' copies rows as well.
        ''' </summary>
        Public Overridable Function CreateLikeTable(tableName As String, baseTableName As String) As String
            Return String.Format("create table `{0}` like `{1}`;", tableName, baseTableName)
        End Function
        Public Overridable Function CreateLikeTableNotExists(tableName As String, baseTableName As String) As String
            Return String.Format("create table if not exists `{0}` like `{1}`;", tableName, baseTableName)
        End Function
        ''' <summary>
        ''' 创建表并附带数据
        ''' </summary>
        ''' <param name="tableName"></param>
        ''' <param name="baseTableName"></param>
        ''' <returns></returns>
        Public Overridable Function CreateCopyTable(tableName As String, baseTableName As String) As String
            Return String.Format("create table `{0}` as select * from `{1}`;", tableName, baseTableName)
        End Function
        ''' <summary>
        ''' 如果表不存在，则创建带有数据的表
        ''' </summary>
        ''' <param name="tableName"></param>
        ''' <param name="baseTableName"></param>
        ''' <returns></returns>
        Public Overridable Function CreateCopyTableNotExists(tableName As String, baseTableName As String) As String
            Return String.Format("create table if not exists `{0}` as select * from `{1}`;", tableName, baseTableName)
        End Function
        ''' <summary>
        ''' select * maps by position, so both tables need the same column count and order.
        ''' </summary>
        Public Overridable Function InsertCopyTable(tableName As String, baseTableName As String) As String
            Return String.Format("insert into `{0}` select * from `{1}`;", tableName, baseTableName)
        End Function
    End Class
End Namespace
