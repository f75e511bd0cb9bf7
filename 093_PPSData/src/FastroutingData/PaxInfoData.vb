' Builds a one-position PaxInfo map shape from a passenger info item. Cities are labelled with
' Text2 over Text1 on two lines, and oceans with Text1 only; any other Type leaves the label at
' the new shape's default.
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.NavItems

Namespace FastroutingData
    Public Class PaxInfoData

        Public Shared Function GetMapShape(PaxInfoShape As clsPaxInfo) As clsMapShape
            Try

                Dim ms As New clsMapShape(MapItemType.PaxInfo)

                ms.Positions.Add(PaxInfoShape.Position)
                If PaxInfoShape.Type = "City" Then
                    ms.LabelText = PaxInfoShape.Text2 & vbNewLine & PaxInfoShape.Text1
                ElseIf PaxInfoShape.Type = "Ocean" Then
                    ms.LabelText = PaxInfoShape.Text1
                End If

                Return ms

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Function
    End Class
End Namespace
