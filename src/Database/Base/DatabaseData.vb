' Describes one column for a generated Alter Table statement and renders its definition through
' ToAddColString, which CommandHelpers.AddCol and AddCols embed. TypeEnum member names double as
' the SQL type words.
Imports System.Text

Namespace Database.Base
    Public Class DatabaseData
        Public Property ColumnName As String
        Public Property Value As String
        Public Property DefaultValue As String
        Public Property DataType As TypeEnum
        Public Property DataTypeLength As Integer
        ''' <summary>
        ''' Defaults to True, so a column renders Default Null unless this is cleared.
        ''' </summary>
        Public Property IsNull As Boolean = True
        ''' <summary>
        ''' 是否自增
        ''' </summary>
        ''' <returns></returns>
        Public Property IsAutoIncrement As Boolean
        ''' <summary>
        ''' 是否主键
        ''' </summary>
        ''' <returns></returns>
        Public Property IsPrimaryKey As Boolean
        ''' <summary>
        ''' Value and DefaultValue are not used here. Example: name, Varchar, length 32, IsNull
        ''' False gives `name` Varchar(32)  Not Null, with two spaces because the length format ends
        ''' in a space.
        ''' </summary>
        Public Function ToAddColString() As String
            Dim s As New StringBuilder
            s.Append(String.Format("`{0}`", ColumnName))
            Select Case DataType
                Case TypeEnum.Char, TypeEnum.Varchar
                    s.Append(String.Format(" {0}({1}) ", DataType, DataTypeLength))
                Case TypeEnum.Int
                    s.Append(String.Format(" {0}", DataType))
                    ' AUTO_INCREMENT is added only for Int; IsAutoIncrement is ignored for every
                    ' other type.
                    If IsAutoIncrement Then
                        s.Append(" AUTO_INCREMENT")
                    End If
                Case TypeEnum.IntUnsigned
                    s.Append(" Int Unsigned")
                Case Else
                    s.Append(String.Format(" {0}", DataType))
            End Select
            s.Append(IIf(IsNull, " Default Null", " Not Null"))
            If IsPrimaryKey Then
                s.Append(" PRIMARY KEY")
            End If
            Return s.ToString
        End Function
        ''' <summary>
        ''' Member names are written as the SQL type (IntUnsigned as Int Unsigned), and the brackets
        ''' only escape VB keywords.
        ''' </summary>
        Public Enum TypeEnum
            Bit
            [Char]
            [Date]
            DateTime
            [Double]
            [Enum]
            Float
            [Int]
            IntUnsigned
            Json
            Text
            [Time]
            Varchar
            [Year]
        End Enum
    End Class

End Namespace
