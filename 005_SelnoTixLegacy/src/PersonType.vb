''' <summary>
''' Person categories, implicitly numbered Adult = 0 through Infant = 4.
''' </summary>
Public Enum PersonType
    Adult
    Male
    Female
    Child
    Infant
End Enum
