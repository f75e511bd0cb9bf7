''' <summary>
''' Small is 0, so an unset MapItemSize defaults to Small.
''' </summary>
Public Enum MapItemSize As Integer
    Small = 0
    Medium = 1
    Large = 2
    ' Names the map uses.
    Normal = Medium
    Big = Large
End Enum
