''' <summary>
''' Two enumerations: undo action kinds, and one-way icon states.
''' </summary>
Public Enum UndoActionType
    Zoom
    Pan
End Enum

Public Enum OnewayIconTypes
    Empty
    Up
    Down
    Closed
    Right
    Left
End Enum
