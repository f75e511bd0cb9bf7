''' <summary>
''' Person categories where Adult sits beside Male and Female; Adult is zero, the default.
''' </summary>
Public Enum PersonType
    Adult
    Male
    Female
    Child
    Infant
End Enum
