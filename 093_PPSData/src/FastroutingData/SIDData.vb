' Hands out one SIDData per NAV data set and turns a SID, or one of its points, into a map shape
' of type vectortosid. The shape holds a single position and is drawn in black. The selected SID
' lives in the shared SID field, which every instance has in common, and SIDId reads its ID.
Option Explicit On

Imports SelnoTix.Domain.ASInterfaces
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Legacy.MapItems
Imports System.Data.SqlClient
Imports ASInterfaces
Imports System.Drawing
Imports ASConfigurations.Settings

Namespace FastroutingData
Public Class SIDData

    Private m_NAVDataSet As INAVDataSet

    Public Shared SID As clsSIDData

    Private Shared m_Instances As New Dictionary(Of INAVDataSet, SIDData)
    Private Shared NAVCycleLock As New Object


#Region "Singleton related"

    Protected Sub New(ByVal NAVDataSet As INAVDataSet)
        m_NAVDataSet = NAVDataSet
    End Sub

    ''' <summary>
    ''' Instances are cached per data set under a lock, so callers passing the same data set get the
    ''' same object; a null data set throws ArgumentNullException.
    ''' </summary>
    Public Shared Function Instance(ByVal NAVDataSet As INAVDataSet) As SIDData
        If NAVDataSet Is Nothing Then
            Throw New ArgumentNullException("NAVDataSet")
        End If
        SyncLock NAVCycleLock
            If m_Instances.ContainsKey(NAVDataSet) Then
                Return m_Instances.Item(NAVDataSet)
            Else
                m_Instances.Add(NAVDataSet, New SIDData(NAVDataSet))
                Return m_Instances.Item(NAVDataSet)
            End If
        End SyncLock

    End Function

#End Region


    ''' <summary>
    ''' Returns an empty string while no SID is selected.
    ''' </summary>
    Public ReadOnly Property SIDId() As String
        Get
            Dim Result As String
            Result = ""
            If Not SID Is Nothing Then
                Result = SID.ID
            End If
            Return Result
        End Get
    End Property

    ''' <summary>
    ''' The shape is placed at the SID's last point.
    ''' </summary>
    Public Function GetMapShape(ByVal SID As clsSIDData) As clsMapShape
        Dim PMV1 As clsSIDPoint

        PMV1 = CType(SID.LastPoint, clsSIDPoint)
        Return GetMapShape(PMV1)
    End Function

    Public Function GetMapShape(ByVal SIDPoint As clsSIDPoint) As clsMapShape

        Dim Result As New clsMapShape
        Try
            Result.Type = MapItemType.vectortosid
            Result.Positions.Add(SIDPoint.Position)
            Result.LineColor = Color.Black
            Return Result
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

    End Function

End Class
End Namespace
