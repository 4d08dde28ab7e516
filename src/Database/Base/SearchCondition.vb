' Holds one comparison for a generated Where clause and renders it through ToString.
' CommandHelpers.Search(SearchParams) joins these renderings using each condition's LogicPrevious.
Imports System.Text

Namespace Database.Base
    Public Class SearchCondition
        Public Property ColName As String
        Public Property Condition As ConditionType = ConditionType.EqualTo
        Public Property ColValue As String
        Public Property LogicPrevious As LogicType = LogicType.And
        ''' <summary>
        ''' Example: age, GreaterThenOrEqualTo, 18 gives  age&gt;='18'. The leading space lets
        ''' Search append it straight after Where. ColName is unquoted, while ColValue is always
        ''' quoted with quotes doubled, and Nothing becomes ''.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim s As New StringBuilder
            s.Append(" ")
            s.Append(ColName)
            Select Case Condition
                Case ConditionType.EqualTo
                    s.Append("=")
                Case ConditionType.LessThan
                    s.Append("<")
                Case ConditionType.LessThanOrEqualTo
                    s.Append("<=")
                Case ConditionType.GreaterThen
                    s.Append(">")
                Case ConditionType.GreaterThenOrEqualTo
                    s.Append(">=")
            End Select
            s.Append(String.Format("'{0}'", If(ColValue, String.Empty).Replace("'", "''")))
            Return s.ToString()
        End Function
        Public Enum ConditionType
            LessThan
            GreaterThen
            EqualTo
            LessThanOrEqualTo
            GreaterThenOrEqualTo
        End Enum
        ''' <summary>
        ''' Printed by enum name as the keyword joining a condition to the previous one.
        ''' </summary>
        Public Enum LogicType
            [And]
            [Or]
            [Not]
        End Enum
    End Class
End Namespace
