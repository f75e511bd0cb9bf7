' Stores one route leg as an ID, an optional name and two endpoint positions, all behind plain
' get/set properties with no validation. The three-argument constructor first runs the ID-only
' constructor, then assigns both endpoints through their properties.
Imports SelnoTix.Utility.ASGeometry.Primitives.ASPoint
Imports SelnoTix.Utility.ASGeometry.Shapes
Imports SelnoTix.Utility.ASGeometry.Primitives
Imports SelnoTix.Utility.ASGeometry.Coordinates

''' <summary>
''' One leg of a route, passed to IntersectionCalculator.Intersects. After the Id-only constructor,
''' start and end are Nothing. Intersects reads both without checking, so set them before testing a
''' leg.
''' </summary>
Public Class clsRouteLine

    ''' <summary>
    ''' Neither constructor sets the name, so it stays Nothing until the property is assigned.
    ''' </summary>
    Private pName As String

    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal value As String)
            pName = value
        End Set
    End Property

    Private pStartPosition As Legacy.Navigation.clsPosition

    Public Property StartPosition() As Legacy.Navigation.clsPosition
        Get
            Return pStartPosition
        End Get
        Set(ByVal value As Legacy.Navigation.clsPosition)
            pStartPosition = value
        End Set
    End Property

    Private pEndPosition As Legacy.Navigation.clsPosition
    Public Property EndPosition() As Legacy.Navigation.clsPosition
        Get
            Return pEndPosition
        End Get
        Set(ByVal value As Legacy.Navigation.clsPosition)
            pEndPosition = value
        End Set
    End Property

    Private pMapid As Long

    Private pId As String
    ''' <summary>
    ''' The setter accepts any value, including Nothing or an ID another leg already uses, because
    ''' no uniqueness check is made here.
    ''' </summary>
    Public Property ID() As String
        Get
            Return pId
        End Get
        Set(ByVal value As String)
            pId = value
        End Set
    End Property

    Public Sub New(ByVal Id As String)
        Me.ID = Id
    End Sub
    Public Sub New(ByVal StartPosition As Legacy.Navigation.clsPosition, ByVal EndPosition As Legacy.Navigation.clsPosition, ByVal Id As String)
        ' Visual Basic requires the chained Me.New call to be the first statement, so the ID is
        ' set before either endpoint.
        Me.New(Id)
        Me.StartPosition = StartPosition
        Me.EndPosition = EndPosition
    End Sub
End Class
