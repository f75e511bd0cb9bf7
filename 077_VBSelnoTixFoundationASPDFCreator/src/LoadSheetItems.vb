''' <summary>A text of the load sheet with its caption and the part of the page it goes to.</summary>
Public Class LoadSheetBasicItem
    Public Property ItemID As String
    Public Property ItemValue As String
    Public Property UserFriendlyText As String
    Public Property Location As MBDocumentPart
End Class

''' <summary>A row of the mass table.</summary>
Public Class LoadSheetMassItem
    Public Property ItemID As String
    Public Property UserFriendlyText As String
    Public Property ActualValue As String
    Public Property LmcValue As String
    Public Property LimitValue As String
    Public Property CgValue As String
    Public Property CgLmcValue As String
End Class

''' <summary>A row of a load distribution table.</summary>
Public Class LoadDistributionItem
    Public Property ItemID As String
    Public Property Amount As String
    Public Property MassValue As String
End Class

''' <summary>A load distribution table (crew, pax, cargo or fuel) with its totals.</summary>
Public Class LoadDistributionItemCollection
    Public Property CollectionID As String
    Public Property AllItems As List(Of LoadDistributionItem)
    Public Property TotalAmount As String
    Public Property TotalMass As String
    Public Property DisplayOrder As Integer
End Class

Public Class ASPDFCreatorException
    Inherits ASUtilityException

    Public Sub New(ByVal message As String, ByVal innerException As Exception, ByVal severity As SeverityLevel)
        MyBase.New(severity, message, innerException, Nothing)
    End Sub
End Class
