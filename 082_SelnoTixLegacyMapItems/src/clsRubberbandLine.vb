' Represents a named line between two positions, with an identifier and a colour that stay
' writable after construction. The two-position constructors chain to the ID-only one and then set
' both ends. The three-argument form takes the shared great-circle colour at that moment, and the
' four-argument form uses the colour it is given.
Imports System.Drawing
Public Class clsRubberbandLine


    Private _Color As Color
    Public Property Color() As Color
        Get
            Return _Color
        End Get
        Set(ByVal value As Color)
            _Color = value
        End Set
    End Property

    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Private _StartPosition As Legacy.Navigation.clsPosition
    Public Property StartPosition() As Legacy.Navigation.clsPosition
        Get
            Return _StartPosition
        End Get
        Set(ByVal value As Legacy.Navigation.clsPosition)
            _StartPosition = value
        End Set
    End Property

    Private _EndPosition As Legacy.Navigation.clsPosition
    Public Property EndPosition() As Legacy.Navigation.clsPosition
        Get
            Return _EndPosition
        End Get
        Set(ByVal value As Legacy.Navigation.clsPosition)
            _EndPosition = value
        End Set
    End Property

    Private _Mapid As Long

    Private _Id As String
    Public Property ID() As String
        Get
            Return _Id
        End Get
        Set(ByVal value As String)
            _Id = value
        End Set
    End Property

    ''' <summary>
    ''' With only an ID, both positions stay Nothing and Color keeps the structure's default,
    ''' Color.Empty, until the properties are set.
    ''' </summary>
    Public Sub New(ByVal Id As String)
        Me.ID = Id
    End Sub

    Public Sub New(ByVal StartPosition As Legacy.Navigation.clsPosition, ByVal EndPosition As Legacy.Navigation.clsPosition, ByVal Id As String)
        Me.New(Id)
        Me.StartPosition = StartPosition
        Me.EndPosition = EndPosition
        ' Reads Colors.GreatCircleColor now, so a later change to that shared field does not
        ' recolour this line.
        Me.Color = Colors.GreatCircleColor
    End Sub
    Public Sub New(ByVal StartPosition As Legacy.Navigation.clsPosition, ByVal EndPosition As Legacy.Navigation.clsPosition, ByVal Id As String, ByVal Color As Color)
        Me.New(Id)
        Me.StartPosition = StartPosition
        Me.EndPosition = EndPosition
        Me.Color = Color
    End Sub
End Class
