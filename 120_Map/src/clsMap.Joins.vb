Imports System.Runtime.CompilerServices
Imports SelnoTix.NavigationDatabase.Entity

Partial Public Class clsMap

    ''' <summary>True for an airway with segments whose identifier is one of the names.</summary>
    Private Function ConnectedSegmentsExistInSet(Airway As EAirway, Names As List(Of String)) As Boolean
        Return Airway.Segments.Count > 0 AndAlso Names.Contains(Airway.Identifier)
    End Function

End Class

Public Module StringExtensionMethods
    ''' <summary>String.Format with this string as the format.</summary>
    <Extension>
    Public Function Sformated(Format As String, ParamArray Args() As Object) As String
        Return String.Format(Format, Args)
    End Function
End Module
