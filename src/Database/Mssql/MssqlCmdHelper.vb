' Configures the inherited DbCmdHelper with '[' and ']' as field prefix and suffix, SQL Server's
' delimiters.
Namespace Database.Mssql
    Public Class MssqlCmdHelper
        Inherits DbCmdHelper
        Public Sub New()
            MyBase.New()
            MyBase.FiledSuffix = "]"c
            MyBase.FiledPrefix = "["c
        End Sub


    End Class
End Namespace
