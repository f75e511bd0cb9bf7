' Builds a one-page A4 portrait load manifest PDF with DynamicPDF and writes it to a file. The
' inputs are basic text items, mass items, load distribution collections and an image stream.
' ProcessDocumentCreation drives the work: it creates the page, lays out every section from top to
' bottom, adds the page to the document, applies the license and draws the file. All sections
' share one vertical cursor, m_AccumHeight. Each section uses it as its top edge and then advances
' it by its own visible height plus a spacer row. The image is right-aligned and leaves the cursor
' unchanged, so the distribution tables sit to its left. The mass table rows change shape when
' LayoutVersion is "1".
Imports System.IO
Imports SelnoTix.Utility.ASErrorHandling
Imports ceTe.DynamicPDF
Imports ceTe.DynamicPDF.PageElements

Public Class LoadSheetPage
    Inherits AsPdfPage
    Private m_Page As Page
    ''' <summary>
    ''' Top y of the next section, in points from the page top, starting at 0 in CreateDocument.
    ''' </summary>
    Private m_AccumHeight As Single
    ''' <summary>
    ''' Set by AddImage. AddLoadDistributionItems uses it so the mass table starts below the image
    ''' even when the distribution tables end higher.
    ''' </summary>
    Private m_ImageBottomYValue As Single
    Private m_TxtItems As List(Of LoadSheetBasicItem)
    Private m_MassItems As List(Of LoadSheetMassItem)
    Private m_ImageStream As Stream
    Private m_LoadDistributionCollections As List(Of LoadDistributionItemCollection)
    Private Const c_LeftMargin As Single = 20.0F
    Private Const c_RightMargin As Single = 20.0F

    Public Property LisenceKey As String
    Public Property OutputFilePath As String
    ''' <summary>
    ''' Only the exact value "1" selects FillLayout1Row. The empty default and any other value
    ''' produce plain six-value mass rows.
    ''' </summary>
    Public Property LayoutVersion As String = String.Empty

    Private c_StandardFont As Font = Font.Helvetica
    Private Const c_StandardFontSize As Single = 8.0F
    Private Const c_StandardRowHeight As Single = 9.0F

    ''' <summary>
    ''' Stores the references without validating them. A Nothing list only fails later, inside
    ''' ProcessDocumentCreation, and surfaces there as ASPDFCreatorException.
    ''' </summary>
    Public Sub New(ByVal imageStream As Stream, basicItems As List(Of LoadSheetBasicItem), massItems As List(Of LoadSheetMassItem), loadDistributionCollections As List(Of LoadDistributionItemCollection))
        m_TxtItems = basicItems
        m_MassItems = massItems
        m_ImageStream = imageStream
        m_LoadDistributionCollections = loadDistributionCollections
    End Sub

    ''' <summary>
    ''' Order matters: the sections add elements to m_Page, so it must exist before CreateDocument
    ''' runs. The license is applied before Draw writes the file.
    ''' </summary>
    Public Sub ProcessDocumentCreation()
        g_PaperFormat = PaperFormats.A4
        g_PageOrientation = PageOrientations.Portrait

        Try
            m_Page = CreateNewPage()
            CreateDocument()
            _oDoc.Pages.Add(m_Page)
            AddLicense()
            DrawDocument()
        Catch ex As Exception
            ' Every failure, including one from Draw, is rethrown as one exception type with
            ' severity ERR, keeping the original as the inner exception.
            Throw New ASPDFCreatorException($"LoadSheet creation failed", ex, SeverityLevel.ERR)
        End Try

    End Sub

    Private Sub AddLicense()
        ' In VB a Nothing string compares equal to String.Empty, so an unset key also takes the
        ' Else branch.
        If Not Me.LisenceKey = String.Empty Then
            Document.AddLicense(Me.LisenceKey)
        Else
            Document.AddLicense("YOUR-DYNAMICPDF-LICENSE-KEY")
        End If
    End Sub

    Private Sub DrawDocument()
        Dim filePath As String = String.Empty
        ' A Nothing or empty path falls back to LoadSheet.pdf in the current user's profile
        ' folder.
        If Not Me.OutputFilePath = String.Empty Then
            filePath = Me.OutputFilePath
        Else
            filePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "LoadSheet.pdf")
        End If

        _oDoc.Draw(filePath)

    End Sub

    Private Sub CreateDocument()
        m_AccumHeight = 0
        ' Narrows BodyWidth by both margins. Every table width and the image's right edge below
        ' use this narrowed value.
        BodyWidth = BodyWidth - c_LeftMargin - c_RightMargin
        AddHeader()
        AddBasicItems()
        AddImage()
        AddLoadDistributionItems()
        AddMassTable()
        AddFooter()


    End Sub

    Private Sub AddHeader()
        Dim titleHeight = 30.0F
        ' Fixed 30-point band, centred across the body width. The cursor then moves down by the
        ' same 30.
        Dim title As TextArea = New TextArea("LOAD MANIFEST", c_LeftMargin, m_AccumHeight, BodyWidth, titleHeight, Font.HelveticaBold, 22, TextAlign.Center)
        m_Page.Elements.Add(title)
        m_AccumHeight += titleHeight
    End Sub

    Private Sub AddBasicItems()
        ' Only BODY items become rows. The two columns total 270 points, which leaves the right
        ' part of the page free for the image drawn next.
        Dim userInfoTable As Table = New Table(c_LeftMargin, m_AccumHeight, BodyWidth, Me.BodyHeight)
        userInfoTable.BorderWidth = 0
        userInfoTable.Columns.Add(100)
        userInfoTable.Columns.Add(170)
        For i As Integer = 0 To m_TxtItems.Count - 1
            Dim item As LoadSheetBasicItem = m_TxtItems(i)
            If (item.Location = MBDocumentPart.BODY) Then
                Dim row As Row = userInfoTable.Rows.Add(c_StandardRowHeight)
                row.Align = CellAlign.Left
                row.VAlign = CellVAlign.Center
                row.FontSize = 8
                row.Cells.Add(item.UserFriendlyText)
                row.Cells.Add(item.ItemValue)
            Else
                Continue For
            End If
        Next
        ' The visible height covers only the rows actually added. The extra standard row height is
        ' a gap before the next section.
        m_AccumHeight += userInfoTable.GetVisibleHeight()
        m_Page.Elements.Add(userInfoTable)
        m_AccumHeight += c_StandardRowHeight
    End Sub

    Private Sub AddLoadDistributionItems()
        For i As Integer = 0 To m_LoadDistributionCollections.Count - 1
            AddLoadDistributionItemCollection(m_LoadDistributionCollections(i))
        Next
        ' Example: if the last table ends at y=300 and the image bottom is 350, the mass table
        ' starts at 359. With no collections, the gap is measured from the image bottom alone.
        m_AccumHeight = Math.Max(m_AccumHeight, m_ImageBottomYValue) + c_StandardRowHeight
    End Sub

    Private Sub AddLoadDistributionItemCollection(collection As LoadDistributionItemCollection)
        ' Bold 150x20 label above each collection's table. The table then starts 20 points lower.
        Dim collectionIDArea As TextArea = New TextArea(collection.CollectionID, c_LeftMargin, m_AccumHeight, 150, 20, Font.HelveticaBold)
        m_Page.Elements.Add(collectionIDArea)
        m_AccumHeight += 20

        ' Three columns, 60/40/50, for item ID, amount and mass.
        Dim ldTable As Table = New Table(c_LeftMargin, m_AccumHeight, BodyWidth, BodyHeight)
        ldTable.BorderWidth = 0
        ldTable.Columns.Add(60)
        ldTable.Columns.Add(40)
        ldTable.Columns.Add(50)

        Dim row As Row

        For i As Integer = 0 To collection.AllItems.Count - 1
            Dim item As LoadDistributionItem = collection.AllItems.Item(i)
            row = ldTable.Rows.Add(c_StandardRowHeight)
            row.Align = CellAlign.Left
            row.VAlign = CellVAlign.Center
            row.FontSize = 8
            row.Padding = 0
            row.Cells.Add(item.ItemID)
            row.Cells.Add(item.Amount)
            row.Cells.Add(item.MassValue)

            Dim amountCell As Cell = row.Cells(1)

        Next

        ' Right-aligns the amount and mass cells of the item rows only. The totals row is added
        ' afterwards and gets right alignment at row level.
        For Each row In ldTable.Rows
            row.Cells(1).Align = CellAlign.Right
            row.Cells(2).Align = CellAlign.Right
        Next

        ' Bold totals row holding the collection's own TotalAmount and TotalMass, with the same
        ' 9-point height as the item rows.
        Dim totalRow As Row = ldTable.Rows.Add(9)
        totalRow.Align = CellAlign.Right
        totalRow.Padding = 0
        totalRow.FontSize = 8
        totalRow.Font = Font.HelveticaBold

        totalRow.Cells.Add("Totals:")
        totalRow.Cells.Add(collection.TotalAmount)
        totalRow.Cells.Add(collection.TotalMass)

        m_AccumHeight += ldTable.GetVisibleHeight()
        m_AccumHeight += c_StandardRowHeight

        m_Page.Elements.Add(ldTable)
    End Sub

    Private Sub AddImage()
        ' The image is first placed with its X at the body's right edge (BodyWidth plus left
        ' margin) at 0.8 scale. It is then shifted left by its own width so that it ends at the
        ' right margin. For example, a body width of 555 gives X=575, and an image 200 wide moves
        ' to X=375.
        Dim loadMMSImage As Image = New Image(m_ImageStream, Me.BodyWidth + c_LeftMargin, m_AccumHeight, 0.8F)
        loadMMSImage.X = loadMMSImage.X - loadMMSImage.Width
        ' The cursor is not advanced here, so the distribution tables begin at the same y as the
        ' image.
        m_ImageBottomYValue = m_AccumHeight + loadMMSImage.Height

        m_Page.Elements.Add(loadMMSImage)
    End Sub

    Private Sub AddMassTable()
        Dim massDataTable As Table = New Table(c_LeftMargin, m_AccumHeight, BodyWidth, BodyHeight)
        For i As Integer = 0 To 5
            ' Six equal columns, matching the six header labels and the six cells each data row
            ' gets.
            massDataTable.Columns.Add(BodyWidth / 6)
        Next

        Dim headerRow As Row = massDataTable.Rows.Add(c_StandardRowHeight)

        headerRow.Align = CellAlign.Center
        headerRow.VAlign = CellVAlign.Center
        headerRow.Cells.Add("Mass", Font.HelveticaBold, 10)
        headerRow.Cells.Add("Actual", Font.HelveticaBold, 10)
        headerRow.Cells.Add("LMC", Font.HelveticaBold, 10)
        headerRow.Cells.Add("Limit", Font.HelveticaBold, 10)
        headerRow.Cells.Add("CG", Font.HelveticaBold, 10)
        headerRow.Cells.Add("CG LMC", Font.HelveticaBold, 10)

        m_AccumHeight += c_StandardRowHeight

        massDataTable = FillMassTable(massDataTable)
        m_AccumHeight += massDataTable.GetVisibleHeight()
        m_AccumHeight += c_StandardRowHeight

        m_Page.Elements.Add(massDataTable)

    End Sub

    Private Function FillMassTable(massDataTable As Table) As Table
        Dim cellWidth = BodyWidth / 6
        Dim dashOccupiedGroup As TransformationGroup = New TransformationGroup(0, 0, cellWidth, c_StandardRowHeight)
        Dim dashLine As Line = New Line(5, 4.5F, cellWidth - 2, 4.5F, 0.5F, RgbColor.Red)
        dashOccupiedGroup.Add(dashLine)
        For i As Integer = 0 To m_MassItems.Count - 1
            Dim massValueItem As LoadSheetMassItem = m_MassItems(i)

            Dim row As Row = massDataTable.Rows.Add(c_StandardRowHeight)
            ' Layout "1" replaces some values with red dash cells. Other layouts print all six
            ' values as given.
            If LayoutVersion = "1" Then
                row = FillLayout1Row(massValueItem, row)
            Else
                row.Align = CellAlign.Right
                row.VAlign = CellVAlign.Center
                row.FontSize = 8
                row.Cells.Add(massValueItem.UserFriendlyText)
                row.Cells.Add(massValueItem.ActualValue)
                row.Cells.Add(massValueItem.LmcValue)
                row.Cells.Add(massValueItem.LimitValue)
                row.Cells.Add(massValueItem.CgValue)
                row.Cells.Add(massValueItem.CgLmcValue)
            End If

        Next

        ' Runs over every row, header included, and left-aligns the label column against the
        ' row-level centre or right alignment.
        For Each row As Row In massDataTable.Rows
            row.Cells(0).Align = CellAlign.Left
        Next
        Return massDataTable
    End Function

    ''' <summary>
    ''' Adds the label and the actual value, then four more cells chosen by ItemID. A dash cell
    ''' marks a column with no value for that item. One TransformationGroup instance is reused for
    ''' every dash cell in the row. An ItemID matching no Case gets only its first two cells.
    ''' </summary>
    Private Function FillLayout1Row(item As LoadSheetMassItem, currentRow As Row) As Row
        Dim cellWidth = BodyWidth / 6
        Dim dashOccupiedGroup As TransformationGroup = New TransformationGroup(0, 0, cellWidth, c_StandardRowHeight)
        currentRow.Align = CellAlign.Right
        currentRow.VAlign = CellVAlign.Center
        currentRow.FontSize = 8
        currentRow.Cells.Add(item.UserFriendlyText)
        currentRow.Cells.Add(item.ActualValue)
        Dim dashLine As Line = New Line(5, 4.5F, cellWidth - 2, 4.5F, 0.5F, RgbColor.Red)
        dashOccupiedGroup.Add(dashLine)

        Select Case item.ItemID
            ' Dashes LMC, Limit and CG LMC, so only CG is shown.
            Case "DOM"
                currentRow.Cells.Add(dashOccupiedGroup)
                currentRow.Cells.Add(dashOccupiedGroup)
                currentRow.Cells.Add(item.CgValue)
                currentRow.Cells.Add(dashOccupiedGroup)
            Case "Load", "ZFM", "RM", "LM", "TOM"
                currentRow.Cells.Add(item.LmcValue)
                currentRow.Cells.Add(item.LimitValue)
                currentRow.Cells.Add(item.CgValue)
                currentRow.Cells.Add(item.CgLmcValue)
            ' Shows only the Limit value and dashes LMC, CG and CG LMC.
            Case "Actual Fuel"
                currentRow.Cells.Add(dashOccupiedGroup)
                currentRow.Cells.Add(item.LimitValue)
                currentRow.Cells.Add(dashOccupiedGroup)
                currentRow.Cells.Add(dashOccupiedGroup)
            ' Prints the actual value only and dashes all four remaining columns.
            Case "Taxi", "Trip", "BalFuel"
                'Not Required
                currentRow.Cells.Add(dashOccupiedGroup)
                currentRow.Cells.Add(dashOccupiedGroup)
                currentRow.Cells.Add(dashOccupiedGroup)
                currentRow.Cells.Add(dashOccupiedGroup)
        End Select
        Return currentRow
    End Function

    Private Sub AddFooter()

        ' Both footer tables start at the same cursor y, and their rows are 20 points tall. The
        ' cursor is not advanced afterwards because nothing follows the footer.
        Dim leftFooterTable As Table = New Table(c_LeftMargin, m_AccumHeight, BodyWidth, BodyHeight)
        leftFooterTable.BorderWidth = 0
        leftFooterTable.Columns.Add(60)
        leftFooterTable.Columns.Add(170)

        For i As Integer = 0 To m_TxtItems.Count - 1
            Dim item As LoadSheetBasicItem = m_TxtItems(i)
            If (item.Location = MBDocumentPart.FOOTER_LEFT) Then
                Dim row As Row = leftFooterTable.Rows.Add(20)
                row.Align = CellAlign.Left
                row.VAlign = CellVAlign.Center
                row.FontSize = 8
                row.Cells.Add(item.UserFriendlyText)
                row.Cells.Add(item.ItemValue)
            Else
                Continue For
            End If
        Next

        ' The right table starts at the horizontal middle of the body. Its width is the body width
        ' minus the left table's visible width.
        Dim rightFooterTable As Table = New Table(c_LeftMargin + BodyWidth / 2, m_AccumHeight, BodyWidth - leftFooterTable.GetVisibleWidth(), BodyHeight)
        rightFooterTable.BorderWidth = 0
        rightFooterTable.Columns.Add(60)
        rightFooterTable.Columns.Add(170)

        For i As Integer = 0 To m_TxtItems.Count - 1
            Dim item As LoadSheetBasicItem = m_TxtItems(i)
            If (item.Location = MBDocumentPart.FOOTER_RIGHT) Then
                Dim row As Row = rightFooterTable.Rows.Add(20)
                row.Align = CellAlign.Left
                row.VAlign = CellVAlign.Center
                row.FontSize = 8
                row.Cells.Add(item.UserFriendlyText)
                row.Cells.Add(item.ItemValue)
            Else
                Continue For
            End If
        Next

        m_Page.Elements.Add(leftFooterTable)
        m_Page.Elements.Add(rightFooterTable)
    End Sub
End Class
