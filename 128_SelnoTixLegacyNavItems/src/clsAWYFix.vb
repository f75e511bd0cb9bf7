' A subtype of clsNAVItem that adds no state or behaviour; its two constructors pass the
' identifier, and optionally a position, straight to the base class.
Imports Availability
Imports ASGeometry
Imports SelnoTix.NavigationDatabase.Interfaces
Imports SelnoTix.NavigationDatabase.Enums

#Region "AWY FIX"

''' <summary>
''' This class represents a AWY FIX point.
''' </summary>
Public Class clsAWYFix : Inherits clsNAVItem

#Region "Constructors"

    Public Sub New(Id As String)
        MyBase.New(Id)
    End Sub

    Public Sub New(Position As SelnoTix.Legacy.Navigation.clsPosition, Id As String)
        MyBase.New(Position, Id)
    End Sub

#End Region

End Class

#End Region
