' Keeps one STARData per navigation data set and turns a STAR point into a one-position black map
' shape. Callers get an object only through Instance, which creates and caches it under a lock;
' the shared STAR field is common to every instance and feeds STARId.
Imports System.Data.OleDb
Imports System.Collections.Generic
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces
Imports Microsoft.SqlServer.Types

Namespace FastroutingData
Public Class STARData
    Dim m_NAVCycle As INAVDataSet
    Public Shared STAR As SelnoTix.Legacy.NavItems.clsStarData
    ''' <summary>
    ''' Only Instance fills this cache, and nothing here removes entries.
    ''' </summary>
    Private Shared m_Instances As New Dictionary(Of INAVDataSet, STARData)
    Private Shared NAVCycleLock As New Object

    Protected Sub New(ByVal NAVCycle As INAVDataSet)
        m_NAVCycle = NAVCycle
    End Sub

    Public Shared Function Instance(ByVal NAVCycle As INAVDataSet) As STARData
        If NAVCycle Is Nothing Then
            Throw New ArgumentNullException("NAVCycle")
        End If

        ' Check and add happen under one lock, so concurrent callers share one object.
        SyncLock NAVCycleLock
            If Not m_Instances.ContainsKey(NAVCycle) Then
                m_Instances.Add(NAVCycle, New STARData(NAVCycle))
            End If
            Return m_Instances(NAVCycle)
        End SyncLock
    End Function

    Public ReadOnly Property STARId As String
        Get
            Dim StarIdValue As String = ""

            ' Returns an empty string when no STAR is set.
            If STAR IsNot Nothing Then StarIdValue = STAR.ID

            Return StarIdValue
        End Get
    End Property

    Public Function GetMapShape(ByVal STAR As SelnoTix.Legacy.NavItems.clsStarData) As SelnoTix.Legacy.MapItems.clsMapShape
        ' The parameter hides the shared STAR field; only its first point is drawn, so a
        ' five-point STAR yields one position.
        Return Me.GetMapShape(STAR.FirstPoint)
    End Function

    Public Function GetMapShape(ByVal STARPoint As SelnoTix.Legacy.NavItems.clsStarPoint) As SelnoTix.Legacy.MapItems.clsMapShape
        Dim STARShape As New SelnoTix.Legacy.MapItems.clsMapShape
        Try
            STARShape.Type = SelnoTix.Legacy.MapItems.MapItemType.STARData
            STARShape.Positions.Add(STARPoint.Position)
            STARShape.LineColor = System.Drawing.Color.Black

            Return STARShape
        Catch ex As Exception
            ' Any failure is rethrown as a plain Exception carrying the original's text.
            Throw New Exception(ex.ToString)
        End Try
    End Function


End Class
End Namespace
