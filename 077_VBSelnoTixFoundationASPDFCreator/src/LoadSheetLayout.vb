''' <summary>
''' Enumerates two load sheet layout options, numbered 0 and 1 by default.
''' </summary>
Public Enum LoadSheetLayout
    DefaultLayout
    CrossNonEditableFields
End Enum
