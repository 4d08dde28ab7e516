' Two enums name a trigger's timing (After or Before) and the row operation that fires it (Delete,
' Update or Insert).
Namespace Database.Base

    Public Enum TriggerType
        After
        Before
    End Enum

    Public Enum TriggerEvent
        Delete
        Update
        Insert
    End Enum

End Namespace
