''' <summary>
''' Holds one located item: an integer id, a type, two text fields, a latitude and longitude, and a
''' position object built from the same coordinates. The constructor receives Double coordinates and
''' stores them in Single properties. It builds Position from the original Double values.
''' </summary>
Public Class clsPaxInfo
    Private _Id As Integer
    Private _Type As String
    Private _Text1 As String
    Private _Text2 As String

    ''' <summary>
    ''' Single precision, so coordinates passed in as Double are narrowed when they are stored.
    ''' </summary>
    Private _Lat As Single
    Private _Lon As Single
    Private _position As Navigation.clsPosition

    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal Value As Integer)
            _Id = Value
        End Set
    End Property

    Public Property Type() As String
        Get
            Return _Type
        End Get
        Set(ByVal Value As String)
            _Type = Value
        End Set
    End Property

    Public Property Text1() As String
        Get
            Return _Text1
        End Get
        Set(ByVal Value As String)
            _Text1 = Value
        End Set
    End Property


    Public Property Text2() As String
        Get
            Return _Text2
        End Get
        Set(ByVal Value As String)
            _Text2 = Value
        End Set
    End Property

    Public Property Lat() As Single
        Get
            Return _Lat
        End Get
        Set(ByVal Value As Single)
            _Lat = Value
        End Set
    End Property

    Public Property Lon() As Single
        Get
            Return _Lon
        End Get
        Set(ByVal Value As Single)
            _Lon = Value
        End Set
    End Property

    Public Property Position() As Navigation.clsPosition
        Get
            Return _position
        End Get
        Set(ByVal Value As Navigation.clsPosition)
            _position = Value
        End Set
    End Property


    Public Sub New(ByVal Id As Integer, ByVal Type As String, ByVal Text1 As String, ByVal Text2 As String, ByVal Lat As Double, ByVal Lon As Double)
        Me.Id = Id
        Me.Type = Type
        Me.Text1 = Text1
        Me.Text2 = Text2
        Me.Lat = Lat
        Me.Lon = Lon

        ' Position is built only here, so setting Lat or Lon later does not update it.
        Position = New Navigation.clsPosition(Lat, Lon)
    End Sub

End Class
