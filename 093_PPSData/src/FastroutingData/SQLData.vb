' Keeps one SQLData per NAV data set and builds the latitude/longitude filter for querying items
' inside a rectangle. The filter comes either as a SQL WHERE fragment or as a stored-procedure
' argument list. The class also reports the name and validity window of the most recent valid
' installed NAV data set.
Option Explicit On

Imports System.Collections.Generic

Imports SelnoTix.Domain.ASDataContracts.DataContracts
Imports SelnoTix.Domain.ASInterfaces
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces
Imports ASInterfaces

Imports PPSClasses

Imports SelnoTix.Legacy.NavItems

Imports System.Data.SqlClient
Imports ASConfigurations.Settings

Namespace FastroutingData
Public Class SQLData

    Private m_NAVDataSet As INAVDataSet

#Region "Access to the database"

    Private pValRVSMMNPSColumnsExistsValueSet As Boolean = False
    Private pValRVSMMNPSColumnsExists As Boolean


#End Region

#Region "Access to the database"

    Public ConnSetting As String = ""

#End Region

#Region "Class variables"


    Private m_PositionFactor As Integer = 0
    Private m_ChartPositionFactor As Integer = 0
    Private m_FIRPositionFactor As Integer = 0

    Private Shared m_Instances As New Dictionary(Of INAVDataSet, SQLData)
    Private Shared InstanceLock As New Object

#End Region

#Region "Singleton related"

    'Procedures to add or use instances of singletaon type
    'specific to the NAVDataSet

    Private ReadOnly Property NAVDataSet As INAVDataSet
        Get
            ' Instance rejects null, so this guard only fires for an object built another way,
            ' such as through a derived class.
            If m_NAVDataSet Is Nothing Then
                Throw New Exception("The NAVDataSet property is not set for this session - the property is necessary in order to detect the correct NAV database")
            End If
            Return m_NAVDataSet
        End Get
    End Property

    ''' <summary>
    ''' This is a protected constructor - cannot be instanciated from outside
    ''' the SQLData class. The container for all the SQLData instances.
    ''' </summary>
    ''' <param name="NAVDataSet"></param>
    ''' <remarks></remarks>
    Protected Sub New(ByVal NAVDataSet As INAVDataSet)
        m_NAVDataSet = NAVDataSet
    End Sub

    ''' <summary>
    ''' Creates and caches one instance per data set under InstanceLock, so the same data set always
    ''' returns the same instance.
    ''' </summary>
    Public Shared Function Instance(ByVal NAVDataSet As INAVDataSet) As SQLData
        If NAVDataSet Is Nothing Then
            Throw New ArgumentNullException("NAVDataSet")
        End If

        SyncLock InstanceLock
            If Not m_Instances.ContainsKey(NAVDataSet) Then
                m_Instances.Add(NAVDataSet, New SQLData(NAVDataSet))
            End If
            Return m_Instances.Item(NAVDataSet)
        End SyncLock
    End Function

#End Region

    ''' <summary>
    ''' The longitude limits 18000 and -18000 treat 100 units as one degree. In SQL mode, a box
    ''' whose longitudes straddle ±180 is split in two. Lon1 17000 with Lon2 -17000 gives Lon
    ''' Between 17000 and 18000 or Lon Between -18000 and -17000. Latitudes are used as given, and
    ''' BETWEEN only matches when Lat1 is the lower bound.
    ''' </summary>
    Public Function GetMapLatLonKrit(ByVal ReturnType As Enums.SQLCriteriaType, ByVal Lat1 As Integer, ByVal Lon1 As Integer, ByVal Lat2 As Integer, ByVal Lon2 As Integer) As String

        Dim Result As String

        Try
            Select Case ReturnType
                Case Enums.SQLCriteriaType.SQL
                    Result = " AND (Lat Between " & Lat1.ToString & " and " & Lat2.ToString & ") "

                    If Lon1 > 90 * 100 And Lon2 < -90 * 100 Then
                        Result = Result & " AND ((Lon Between " & Lon1.ToString & " and " & "180" & "00" & ") or (Lon Between " & "-180" & "00" & " and " & Lon2.ToString & ")) "
                    ElseIf Lon2 > 90 * 100 And Lon1 < -90 * 100 Then
                        Result = Result & " AND ((Lon Between " & Lon2.ToString & " and " & "180" & "00" & ") or (Lon Between " & "-180" & "00" & " and " & Lon1.ToString & ")) "
                    Else
                        Result = Result & " AND (Lon Between " & Lon1.ToString & " and " & Lon2.ToString & ") "
                    End If

                ' Returns the four values comma-separated in Lat1, Lon1, Lat2, Lon2 order, with no
                ' wrap handling; any other ReturnType leaves Result unset and returns Nothing.
                Case Enums.SQLCriteriaType.StoredProcedure
                    Result = Lat1.ToString & ", " & Lon1.ToString & ", " & Lat2.ToString & ", " & Lon2.ToString
            End Select
            Return Result
        Catch ex As Exception
            Throw New Exception("PPSData - clsSQLData", ex)
        End Try

    End Function

    ''' <summary>
    ''' Does not use this instance's data set: it asks the installed NAV2 data for the most recent
    ''' set valid at the current UTC time and copies its name and validity dates.
    ''' </summary>
    Public Function GetNAVDBInfo() As clsNAVDBInfo
        Dim NAVCycleInfo As INAVDataSet
        Dim Result As clsNAVDBInfo

        NAVCycleInfo = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetMostRecentValidNAVDataSet(DateTime.UtcNow, False)
        Result = New clsNAVDBInfo With {.NAVCycle = NAVCycleInfo.Name, .ValidFrom = NAVCycleInfo.ValidFrom, .ValidTo = NAVCycleInfo.ValidTo}

        Return Result

    End Function

End Class
End Namespace
