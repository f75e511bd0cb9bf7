Imports System
Namespace GRIDSYSTEM
''' <summary>
''' One area of 90 degrees longitude covering one hemisphere.
''' </summary>
Public Class GridArea
#Region "public properties and variables"
    Public Property AreaNumber As GRID_AreaNumber
        Get
            Return _areaNr
        End Get
        Set(ByVal value As GRID_AreaNumber)
            _areaNr = value
        End Set
    End Property
    Public Property StartLat As Double
    Public Property StartLon As Double
    Public Property EndLat As Double
    Public Property EndLon As Double

    Public Property Hemisphere As Hemisphere
    ''' <summary>
    ''' 90 / 1.25 + 1 rows, from the start latitude to the end latitude inclusive.
    ''' </summary>
    Public Const numberOfRows As Integer = 73
#End Region

#Region "public functions"
    Public Sub New(ByVal areaNr As GRID_AreaNumber)
        Me._areaNr = areaNr
        SetAreaBorders()
    End Sub
    ''' <summary>
    ''' Leaves every border at 0 and AreaNumber at Area_37, the enum's default value.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Writes the number of points in each row and the accumulated number of points to the console
    ''' </summary>
    ''' <param name="hemisphere"></param>
    ''' <remarks></remarks>
    Public Sub PrintAllPointsInTheRows(ByVal hemisphere As Hemisphere)
        ' Uses each row's own latitude from SetLat, so the output for North runs from the equator
        ' row to the pole row.
        Dim totalPoints As Integer = 0
        For i As Integer = 1 To numberOfRows
            Dim aRow As New GridRow(i, hemisphere)
            Console.WriteLine("Row nr= " & i & " points in the row " & aRow.NumberOfPoints)
            totalPoints += aRow.NumberOfPoints
            Console.WriteLine("Accumulated points= " & totalPoints)
        Next
    End Sub
#End Region
#Region "private functions"
    ''' <summary>
    ''' Set the configured impact bounderies for an area
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetAreaBorders()
        'Setting the south and north borders of the areas depending on if area {0,..,3} is included - that is the area is in the northern
        'hemisphere area [ -90,90] or if it opearates on area {4,..,7} that is the area is in the southern hemisphere area [-90,90]
        Select Case Me._areaNr
            ' North areas 37-40 cover latitude 0 to 90 and south areas 41-44 cover -90 to 0. Each
            ' spans 90 degrees of longitude from -30: -30, 60, 150, 240, 330. Areas n and n + 4
            ' share a band. A value outside the enum leaves the borders at 0 and the hemisphere
            ' North.
            Case GRID_AreaNumber.Area_37
                _startLat = 0
                _endLat = 90
                _startLon = -30
                _endLon = 60
                _hemisphere = Hemisphere.North
            Case GRID_AreaNumber.Area_38
                _startLat = 0
                _endLat = 90
                _startLon = 60
                _endLon = 150
                _hemisphere = Hemisphere.North
            Case GRID_AreaNumber.Area_39
                _startLat = 0
                _endLat = 90
                _startLon = 150
                _endLon = 240
                _hemisphere = Hemisphere.North
            Case GRID_AreaNumber.Area_40
                _startLat = 0
                _endLat = 90
                _startLon = 240
                _endLon = 330
                _hemisphere = Hemisphere.North
            Case GRID_AreaNumber.Area_41
                _startLat = -90
                _endLat = 0
                _startLon = -30
                _endLon = 60
                _hemisphere = Hemisphere.South
            Case GRID_AreaNumber.Area_42
                _startLat = -90
                _endLat = 0
                _startLon = 60
                _endLon = 150
                _hemisphere = Hemisphere.South
            Case GRID_AreaNumber.Area_43
                _startLat = -90
                _endLat = 0
                _startLon = 150
                _endLon = 240
                _hemisphere = Hemisphere.South
            Case GRID_AreaNumber.Area_44
                _startLat = -90
                _endLat = 0
                _startLon = 240
                _endLon = 330
                _hemisphere = Hemisphere.South
        End Select

    End Sub

#End Region
#Region "private variables"

    ''' <summary>
    ''' The area number - that is one of the values  37,38,39,40 [area in the northern hemisphere - use database or javascript row number 0,..,3] and 
    ''' 41,42,43 or 44 [use javascript row number 4,...,7] Here the areanumber used in the javascript is used to derive the coordinates 
    ''' </summary>
    ''' <remarks></remarks>
    Private _areaNr As GRID_AreaNumber

#End Region

End Class
End Namespace
