''' <summary>
''' Sets the base helper's field prefix and suffix to backticks.
''' </summary>
Public Class MysqlCmdHelper
    Inherits DbCmdHelper

    Public Sub New()
        MyBase.FiledSuffix = "`"c
        MyBase.FiledPrefix = "`"c
    End Sub

End Class
