''' <summary>
''' Holds a routing constraint made of origins, destinations, waypoints to pass and waypoints to
''' avoid. Each is given as a comma-separated string and split into a list by the four-argument
''' constructor. The raw Via and NotVia strings are kept as well, while From and To are kept only as
''' lists. All lists start empty, so the parameterless constructor gives an empty constraint whose
''' lists can be added to at once.
''' </summary>
Public Class clsViaNotVia
    Private pFromList As New List(Of String)
    Public Property ViaList() As List(Of String)
        Get
            Return pViaList
        End Get
        Set(ByVal value As List(Of String))
            pViaList = value
        End Set
    End Property
    Public Property NotViaList() As List(Of String)
        Get
            Return pNotViaList
        End Get
        Set(ByVal value As List(Of String))
            pNotViaList = value
        End Set
    End Property

    Public Property FromList() As List(Of String)
        Get
            Return pFromList
        End Get
        Set(ByVal value As List(Of String))
            pFromList = value
        End Set
    End Property
    Private pToList As New List(Of String)
    Public Property ToList() As List(Of String)
        Get
            Return pToList
        End Get
        Set(ByVal value As List(Of String))
            pToList = value
        End Set
    End Property
    Private pVia As String = ""
    Public Property Via() As String
        Get
            Return pVia
        End Get
        Set(ByVal value As String)
            pVia = value
        End Set
    End Property
    Private pNotVia As String = ""
    Public Property NotVia() As String
        Get
            Return pNotVia
        End Get
        Set(ByVal value As String)
            pNotVia = value
        End Set
    End Property
    ''' <summary>
    ''' Created empty here so Initialize can add to them directly.
    ''' </summary>
    Private pViaList As New List(Of String)
    Private pNotViaList As New List(Of String)
    Public Sub New()

    End Sub
    Public Sub New(ByVal From As String, ByVal [To] As String, ByVal Via As String, ByVal NotVia As String)
        Me.New()
        Initialize([From], [To], Via, NotVia)
    End Sub
    Private Sub Initialize(ByVal [From] As String, ByVal [To] As String, ByVal Via As String, ByVal NotVia As String)
        Try
            ' Visual Basic string comparison treats Nothing as equal to "", so a Nothing argument
            ' is skipped here, as in the three blocks below.
            If [From] <> "" Then
                ' A string starting with a comma is split like any other;
                ' ",A,B" gives A and B.
                If [From].IndexOf(",") >= 0 Then
                    ' Empty pieces are dropped, but the others are not trimmed: "A,,B" gives A and
                    ' B, while "A, B" gives A and " B".
                    Dim lst() As String = [From].Split(New Char() {","c})
                    For Each entry As String In lst
                        If entry <> "" Then
                            FromList.Add(entry)
                        End If
                    Next
                Else
                    ' Without a comma, the whole string becomes a single entry, unchanged.
                    FromList.Add([From])
                End If
            End If
            If [To] <> "" Then
                If [To].IndexOf(",") >= 0 Then
                    Dim lst() As String = [To].Split(New Char() {","c})
                    For Each entry As String In lst
                        If entry <> "" Then
                            ToList.Add(entry)
                        End If
                    Next
                Else
                    ToList.Add([To])
                End If
            End If
            ' Stored as given, alongside the split lists built below.
            Me.Via = Via
            Me.NotVia = NotVia
            If Via <> "" Then
                If Via.IndexOf(",") >= 0 Then
                    Dim lst() As String = Via.Split(New Char() {","c})
                    For Each entry As String In lst
                        If entry <> "" Then
                            ViaList.Add(entry)
                        End If
                    Next
                Else
                    ViaList.Add(Via)
                End If
            End If
            If NotVia <> "" Then
                If NotVia.IndexOf(",") >= 0 Then
                    Dim lst() As String = NotVia.Split(New Char() {","c})
                    For Each entry As String In lst
                        If entry <> "" Then
                            NotViaList.Add(entry)
                        End If
                    Next
                Else
                    NotViaList.Add(NotVia)
                End If
            End If
        Catch ex As Exception
            ' The new exception carries the original's full text, including its stack trace, as
            ' its message, but it has no inner exception.
            Throw New Exception(ex.ToString)
        End Try
    End Sub
End Class
