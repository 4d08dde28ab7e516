''' <summary>
''' Sets the base helper's field prefix and suffix to square brackets.
''' </summary>
Public Class MssqlCmdHelper
    Inherits DbCmdHelper

    Public Sub New()
        MyBase.FiledSuffix = "]"c
        MyBase.FiledPrefix = "["c
    End Sub

End Class
