' Loads user-specific file data: user-defined waypoints as map items, and SID/STAR availability
' entries kept only for the departure and destination airports. Each call builds a new loader for
' the given user. Failures are rethrown wrapped with a fixed label.
Imports System.IO
Imports System.Configuration.ConfigurationManager
Imports SelnoTix.Legacy.NavItems
Imports ASIoUtility.File
Imports SelnoTix.Legacy.MapItems
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Legacy.Enums
Imports PPSClasses_v_2_1.FlightData

Namespace FastroutingData
    Public Class FileData

#Region "UDWP & SID & STAR"


        Public Shared Function LoadUDWP(User As IUser) As List(Of clsMapItem)
            Try
                ''Load clsMapItems from the file...
                Dim loader As New clsUDWPCSV(User)

                Dim myResult As List(Of SelnoTix.Legacy.MapItems.clsMapItem) = loader.LoadMapItems()

                ' An empty or missing result becomes a new empty list, so callers can loop over
                ' the result without a Nothing check.
                If Not myResult Is Nothing AndAlso myResult.Count > 0 Then
                    Return myResult
                Else
                    Return New List(Of SelnoTix.Legacy.MapItems.clsMapItem)
                End If

            Catch ex As Exception
                Throw New Exception("PPSData - clsSQLData", ex)
            End Try
        End Function

        Public Shared Function LoadSIDSTARAvlb(User As IUser, ADEP As clsAPT, DEST As clsAPT) As List(Of clsSIDSTARClosure)
            Dim results As New List(Of clsSIDSTARClosure)
            Try
                Dim cat As New clsSIDSTARAvlbFile(User)
                Dim ServRes As List(Of clsSIDSTARClosure) = cat.Load(Enums.NAVLoadMethod.CSV)

                For Each item As clsSIDSTARClosure In ServRes
                    item.AptId = item.AptId.ToUpperInvariant
                    item.SIDSTARId = item.SIDSTARId
                    item.PtId = item.PtId

                    ' Or evaluates both sides, so ADEP and DEST must both be set. The id is
                    ' compared case-sensitively, so "eddf" becomes "EDDF" and is kept only if an
                    ' airport Id is exactly "EDDF".
                    If item.AptId.ToUpperInvariant = ADEP.Id Or item.AptId.ToUpperInvariant = DEST.Id Then
                        ' FromToAPT is upper-cased only for the entries that are kept.
                        item.FromToAPT = item.FromToAPT.ToUpperInvariant
                        results.Add(item)
                    End If
                Next

            Catch ex As Exception
                Throw New Exception("PPSData - clsSQLData", ex)
            End Try
            Return results
        End Function
#End Region

    End Class


End Namespace
