Public Enum AdministrativeClass
    NotValid = 0
    ReadOnlyUser = 1
    NormalUser = 2
    UserAdmin = 3
    CompanyAdmin = 4
    MasterUser = 5
End Enum

''' <summary>
''' The "Type" of tasks available to an "AdminClass" of User
''' </summary>
''' <remarks></remarks>
Public Enum UserCodeItems
    ''' <summary>
    ''' Numbering starts at 1, so an unset UserCodeItems value, 0, names no member.
    ''' </summary>
    Acuquick = 1
    AMEXSY = 2
    AMEXSY_SMS = 3


End Enum
