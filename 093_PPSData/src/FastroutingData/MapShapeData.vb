Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces

Namespace FastroutingData
    ''' <summary>The map shapes of an airport and of its label.</summary>
    Public Class APTData
        Public Shared Function GetMapShape(Apt As clsAPT) As clsMapShape
            Dim Shape As New clsMapShape(MapItemType.APT, New List(Of clsPosition) From {Apt.Position}, Colors.APTColor, Color.Empty)
            Shape.LabelText = Apt.Id
            Return Shape
        End Function

        Public Shared Function GetLabelMapShape(Apt As clsAPT) As clsMapShape
            Dim Shape As New clsMapShape(MapItemType.LABELSHAPE, New List(Of clsPosition) From {Apt.Position}, Colors.APTColor, Color.Empty)
            Shape.SubType = "APT"
            Shape.LabelText = Apt.Id
            Return Shape
        End Function
    End Class

    ''' <summary>The map shape of a country border.</summary>
    Public Class BorderData
        Public Shared Function GetMapShape(BorderShape As clsBorderShape) As clsMapShape
            Return New clsMapShape(MapItemType.NATIONBORDERSHAPE, BorderShape.Positions, Colors.ChartLineColor, Color.Empty)
        End Function
    End Class

    ''' <summary>
    ''' Airway settings of the FastRouting session: airways at other levels too, both directions of
    ''' one-way airways, and per data set the airways that are not checked.
    ''' </summary>
    Public Class AWYData
        Public Shared Property OtherLevels As Boolean
        Public Shared Property AirwayAllDirections As Boolean

        Private Shared m_Instances As New Dictionary(Of INAVDataSet, AWYData)

        Public Property BypassAwyChkList As New List(Of String)

        Public Shared Function Instance(NAVDataSet As INAVDataSet) As AWYData
            If Not m_Instances.ContainsKey(NAVDataSet) Then m_Instances.Add(NAVDataSet, New AWYData)
            Return m_Instances(NAVDataSet)
        End Function
    End Class
End Namespace
