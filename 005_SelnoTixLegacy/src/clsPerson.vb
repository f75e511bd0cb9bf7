''' <summary>
''' Stores a person whose Type setter also sets a standard Weight: 212 for Adult and Male, 172 for
''' Female, 77 for Child and 0 for Infant. The setter then raises TypeChanged with the old and new
''' type, even if they are equal. Weight can be overwritten later, but setting Type again resets it.
''' Until Type is first set, Weight is 0.
''' </summary>
Public Class clsPerson
    Private _Type As PersonType
    Private _Weight As Double
    Private _Name As String = ""

    Public Event TypeChanged(ByVal OldType As PersonType, ByVal NewType As PersonType)

    Public Property Type() As PersonType
        Get
            Return _Type
        End Get
        Set(ByVal value As PersonType)
            Dim OldType As PersonType
            OldType = _Type
            _Type = value

            Select Case _Type
                Case PersonType.Adult
                    _Weight = 212
                Case PersonType.Child
                    _Weight = 77
                Case PersonType.Female
                    _Weight = 172
                Case PersonType.Male
                    _Weight = 212
                Case PersonType.Infant
                    _Weight = 0

            End Select

            RaiseEvent TypeChanged(OldType, _Type)
        End Set
    End Property

    Property Weight() As Double
        Get
            Return _Weight
        End Get
        Set(ByVal value As Double)
            _Weight = value
        End Set
    End Property
    Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

End Class
