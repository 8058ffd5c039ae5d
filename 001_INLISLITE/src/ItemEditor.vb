''' <summary>
''' Holds only ActionType, whose members take the values 0, 1 and 2 in order.
''' </summary>
Public Class ItemEditor

    Public Enum ActionType
        Add
        Edit
        Delete
    End Enum

End Class
