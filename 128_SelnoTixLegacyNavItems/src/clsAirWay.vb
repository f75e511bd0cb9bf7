' Represents an airway as an ordered list of segments plus its identifiers, FIR and a
' RAD-processed flag. Segments are appended through AddSegment, which skips any segment whose
' Lat/Lon already appears in the list. ToString labels the airway by the Icao of its first and
' last segments, so it depends on the list order and on the list holding at least one segment.
Imports LinesAndVectors

Public Class clsAirWay

#Region "Variables and Properties"

    ''' <summary>
    ''' Starts as an empty list so AddSegment works after the constructors that take no list.
    ''' </summary>
    Private pAwySegments As Generic.List(Of clsAirWaySegment) = New Generic.List(Of clsAirWaySegment)
    Public Property AwySegments() As Generic.List(Of clsAirWaySegment)
        Get
            Return pAwySegments
        End Get
        Set(ByVal value As Generic.List(Of clsAirWaySegment))
            pAwySegments = value
        End Set
    End Property

    Private pId As String
    Public Property Id() As String
        Get
            Return pId
        End Get
        Set(ByVal value As String)
            pId = value
        End Set
    End Property

    Private pIntId As Integer
    Public Property IntId() As Integer
        Get
            Return pIntId
        End Get
        Set(ByVal value As Integer)
            pIntId = value
        End Set
    End Property

    Private pFir As String = ""
    Public Property Fir() As String
        Get
            Return pFir
        End Get
        Set(ByVal value As String)
            pFir = value
        End Set
    End Property

    Private pStartSlut As String = ""
    Public Property StartSlut() As String
        Get
            Return pStartSlut
        End Get
        Set(ByVal value As String)
            pStartSlut = value
        End Set
    End Property

    Private pRADProcessed As Boolean
    Public Property RADProcessed() As Boolean
        Get
            Return pRADProcessed
        End Get
        Set(ByVal value As Boolean)
            pRADProcessed = value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New(Id As String)
        Me.Id = Id
    End Sub

    ''' <summary>
    ''' The caller's list object itself is stored, not a copy, so later changes through either
    ''' reference affect both; passing Nothing makes AddSegment and ToString fail.
    ''' </summary>
    Public Sub New(Id As String, AwySegments As List(Of clsAirWaySegment))
        Me.New(Id)
        Me.AwySegments = AwySegments
    End Sub

    Public Sub New(IntId As Integer, Id As String, Fir As String)
        Me.New(Id)
        Me.IntId = IntId
        Me.Fir = Fir
    End Sub
#End Region

#Region "Functions"

    ''' <summary>
    ''' Linear scan comparing only the Single Lat and Lon for exact equality; a point already
    ''' present is silently ignored, even if its other fields differ.
    ''' </summary>
    Public Sub AddSegment(AwySegment As clsAirWaySegment)
        Try
            For a As Integer = 0 To Me.AwySegments.Count - 1
                If Me.AwySegments(a).Lat = AwySegment.Lat And Me.AwySegments(a).Lon = AwySegment.Lon Then
                    Exit Sub 'already exists so exit all together
                End If
            Next a
            Me.AwySegments.Add(AwySegment)
        Catch ex As Exception
            Throw New Exception("NAVItems - clsAirWay", ex)
        End Try
    End Sub

    Public Overrides Function ToString() As String
        Try
            ' With Id "UL620", first Icao "ABC" and last Icao "XYZ", this gives "UL620 (ABC-XYZ)".
            ' An empty list makes the index fail, and the error is rethrown wrapped.
            Return Id + " (" + Me.AwySegments(0).Icao + "-" + Me.AwySegments(Me.AwySegments.Count - 1).Icao + ")"
        Catch ex As Exception
            Throw New Exception("NAVItems - clsAirWay", ex)
        End Try
    End Function

#End Region

End Class
