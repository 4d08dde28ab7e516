' Describes one trigger: its name, event, type, body text and owning table.
Namespace Database.Base
    Public Class TriggerSchema
        Public Name As String
        Public [Event] As TriggerEvent
        Public Type As TriggerType
        Public Body As String
        Public Table As String
    End Class
End Namespace
