Imports ceTe.DynamicPDF

''' <summary>
''' Base of the one-page PDF documents: the paper format and orientation of the page, the document
''' that takes it, and the body size of the last page made, in points.
''' </summary>
Public MustInherit Class AsPdfPage
    Protected g_PaperFormat As PaperFormats = PaperFormats.A4
    Protected g_PageOrientation As PageOrientations = PageOrientations.Portrait
    Protected _oDoc As New Document

    Public Property BodyWidth As Single
    Public Property BodyHeight As Single

    ''' <summary>A page without margins in the paper format and orientation; BodyWidth and BodyHeight become its size.</summary>
    Protected Function CreateNewPage() As Page
        Dim eSize As PageSize = If(g_PaperFormat = PaperFormats.Letter, PageSize.Letter, PageSize.A4)
        Dim eOrientation As PageOrientation = If(g_PageOrientation = PageOrientations.Landscape, PageOrientation.Landscape, PageOrientation.Portrait)
        Dim oPage As New Page(eSize, eOrientation, 0)
        BodyWidth = oPage.Dimensions.Width - oPage.Dimensions.LeftMargin - oPage.Dimensions.RightMargin
        BodyHeight = oPage.Dimensions.Height - oPage.Dimensions.TopMargin - oPage.Dimensions.BottomMargin
        Return oPage
    End Function
End Class
