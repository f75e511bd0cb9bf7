Option Explicit On
Option Strict On

Imports SelnoTix.Legacy
Imports AutorouteFunctions
Imports SelnoTix.Legacy.NavItems

''' <summary>
''' Abstract base for distance calculators. Subclasses fill in segment distances, either for one
''' route segment or for a set of segments keyed by string.
''' </summary>
Public MustInherit Class DistanceCalculator

    Public Event DistCalc_Action(ByVal Action As String)

    ''' <summary>
    ''' Calculates the Distance between two segmetn points in a autoroutesegment.
    ''' </summary>
    ''' <param name="ARSegment"></param>
    ''' <remarks></remarks>
    Public MustOverride Sub CalcDist(ByVal ARSegment As clsAutoRouteSegment)

    Public MustOverride Sub CalcDist(ByVal ARSegmentList As Dictionary(Of String, clsAutoRouteSegment))


End Class
