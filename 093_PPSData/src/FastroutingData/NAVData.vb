' Turns navigation map items into drawable map shapes and recognizes coordinate-style point
' identifiers. One NAVData is cached per data set through the shared Instance factory, so callers
' obtain it there rather than constructing it. GetMapShape maps each item's type to a shape type,
' colour, single position and label. IsMNPSPoint tests an identifier string on its own, without
' touching the held data set.
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces

Namespace FastroutingData
    Public Class NAVData

        Private NAVDataSet As INAVDataSet

        Protected Sub New(NAVDataSet As INAVDataSet)
            Me.NAVDataSet = NAVDataSet
        End Sub
        ''' <summary>
        ''' Keyed by data set, so repeated Instance calls with an equal key return the same object.
        ''' The dictionary is shared by all callers and nothing here removes entries.
        ''' </summary>
        Private Shared m_Instances As New Dictionary(Of INAVDataSet, NAVData)
        Public Shared Function Instance(NAVDataSet As INAVDataSet) As NAVData
            If Not m_Instances.ContainsKey(NAVDataSet) Then
                m_Instances.Add(NAVDataSet, New NAVData(NAVDataSet))
            End If

            Return m_Instances(NAVDataSet)
        End Function

        ''' <summary>
        ''' Each handled point type yields a one-position shape labelled with the item's Id.
        ''' Unmatched types, including Position, return a shape with no positions and the defaults
        ''' of a new clsMapShape.
        ''' </summary>
        Public Function GetMapShape(MI As clsMapItem) As clsMapShape
            Dim RetVal As New clsMapShape

            Try

                Select Case MI.Type
                    Case MapItemType.NDB
                        RetVal.Type = MapItemType.NDB
                        RetVal.Positions.Add(MI.Position)
                        RetVal.LineColor = Colors.NDBColor
                        RetVal.LabelText = MI.Id

                    Case MapItemType.TACAN
                        RetVal.Type = MapItemType.TACAN
                        RetVal.Positions.Add(MI.Position)
                        RetVal.LineColor = Colors.TACANColor
                        RetVal.LabelText = MI.Id

                    Case MapItemType.VOR
                        RetVal.Type = MapItemType.VOR
                        RetVal.Positions.Add(MI.Position)
                        RetVal.LineColor = Colors.VORColor
                        RetVal.LabelText = MI.Id

                    Case MapItemType.UDWP
                        RetVal.Type = MapItemType.UDWP
                        RetVal.Positions.Add(MI.Position)
                        RetVal.LineColor = Colors.UDWPColor
                        RetVal.LabelText = MI.Id

                    Case MapItemType.RVSMFix
                        RetVal.Type = MapItemType.RVSMFix
                        RetVal.Positions.Add(MI.Position)
                        RetVal.LineColor = Colors.RVSMColor
                        RetVal.LabelText = MI.Id

                    Case MapItemType.AWYFix
                        ' An airway fix whose MNPSEnEx is not "0" is promoted to an MNPS shape. If
                        ' reading that field throws, the error is swallowed and no type is
                        ' assigned, but position, colour and label are still set below.
                        Try
                            If MI.Item.MNPSEnEx <> "0" Then
                                RetVal.Type = MapItemType.MNPS
                                RetVal.SubType = "MNPS"
                            Else
                                RetVal.Type = MapItemType.AWYFix
                            End If
                        Catch
                        End Try

                        RetVal.Positions.Add(MI.Position)
                        RetVal.LineColor = Colors.AWYFixColor
                        RetVal.LabelText = MI.Id

                    Case MapItemType.MNPS
                        RetVal.Type = MapItemType.MNPS
                        If MI.Item.MNPSEnEx <> "0" Then RetVal.SubType = "MNPS"
                        RetVal.Positions.Add(MI.Position)
                        RetVal.LineColor = Colors.AWYFixColor
                        RetVal.LabelText = MI.Id

                    Case MapItemType.Position

                End Select

                Return RetVal

            Catch ex As Exception
                ' Rethrows as a plain Exception whose message carries the full text of the
                ' original, including its stack trace.
                Throw New Exception(ex.ToString)
            End Try
        End Function
        ''' <summary>
        ''' Both accepted forms need exactly five characters and are compared case-insensitively.
        ''' For example, "5030N" ends in N and strips to "5030", which is numeric, so it is True;
        ''' "H5030" drops its H to give "5030", so it is also True. Because Replace removes those
        ''' letters anywhere in the string, "50N3W" passes too. A null id throws and is rewrapped.
        ''' </summary>
        Public Function IsMNPSPoint(PointId As String) As Boolean
            Try
                If PointId.Length = 5 Then
                    If PointId.ToLower.EndsWith("n") Or PointId.ToLower.EndsWith("s") Or PointId.ToLower.EndsWith("e") Or PointId.ToLower.EndsWith("w") Then
                        If IsNumeric(PointId.ToLower.Replace("n", "").Replace("s", "").Replace("w", "").Replace("e", "").Replace(" ", "").Trim) Then Return True
                    End If
                    If PointId.ToLower.StartsWith("h") Then
                        If IsNumeric(PointId.ToLower.Replace("h", "").Replace(" ", "").Trim) Then Return True
                    End If
                End If

                Return False
            Catch ex As Exception
                Throw New Exception("clsSQLData - IsPosition", ex)
            End Try
        End Function
    End Class
End Namespace
