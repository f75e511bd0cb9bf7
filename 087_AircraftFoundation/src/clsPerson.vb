''' <summary>
''' Person model used to represent an Aircraft crew member or a Passenger, train personal or military personal.
''' </summary>
''' <remarks></remarks>
Public Class clsPerson

#Region "Delgates"

    Public Delegate Sub TypeChangedEventHandler(ByVal OldType As PersonType, ByVal NewType As PersonType)

#End Region

#Region "Events"

    Public Event TypeChanged As TypeChangedEventHandler

#End Region

#Region "Properties"

    ''' <summary>
    ''' Value describing the Person type.
    ''' </summary>
    ''' <remarks></remarks>
    Private _Type As PersonType

    ''' <summary>
    ''' Value describing the Person type.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Type() As PersonType
        Get
            Return _Type
        End Get
        Set(value As PersonType)
            ' The old type is kept before assignment so handlers receive both values.
            Dim hOldType As PersonType = _Type
            _Type = value
            ' Assigning Type overwrites Weight with the category default and discards any custom
            ' weight set earlier. To keep a custom value, set Weight after Type. A value outside
            ' these cases leaves Weight unchanged.
            Select Case _Type
                Case PersonType.Adult
                    _Weight = 212.0
                Case PersonType.Child
                    _Weight = 77.0
                Case PersonType.Female
                    _Weight = 172.0
                Case PersonType.Male
                    _Weight = 212.0
                Case PersonType.Infant
                    _Weight = 0.0
            End Select
            ' Raised on every assignment, even when the new type equals the old one.
            RaiseEvent TypeChanged(hOldType, _Type)
        End Set
    End Property

    ''' <summary>
    ''' Holds the Person's weight.
    ''' </summary>
    ''' <remarks></remarks>
    Private _Weight As Double

    ''' <summary>
    ''' Holds the Person's weight.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Weight() As Double
        Get
            Return _Weight
        End Get
        Set(value As Double)
            ' Changes only the weight; Type keeps its value.
            _Weight = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the person's name.
    ''' </summary>
    ''' <remarks></remarks>
    Private _Name As String = ""

    ''' <summary>
    ''' Holds the person's name.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

#End Region

End Class
