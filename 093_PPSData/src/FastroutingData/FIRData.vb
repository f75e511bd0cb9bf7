' Turns a FIR outline into a map shape of type FIR. The shape takes the outline's positions, uses
' the FIR colour as its first colour and an empty colour as its second. Any failure is rethrown
' wrapped with a fixed label.
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.NavItems
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Legacy.Enums
Imports PPSClasses_v_2_1.FlightData

Namespace FastroutingData
    Public Class FIRData

#Region "FIR Shape"
        Public Shared Function GetFIRMapShape(FIRShape As clsFIRShape) As clsMapShape
            Try
                Return New clsMapShape(MapItemType.FIR, FIRShape.Positions, Colors.FIRColor, Color.Empty)
            Catch ex As Exception
                Throw New Exception("Map - clsMap", ex)
            End Try
        End Function
#End Region

    End Class
End Namespace
