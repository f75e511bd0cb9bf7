''' <summary>
''' Holds from, to, via and not-via criteria as lists. The four-argument constructor splits each
''' comma-separated string into its list and drops empty items. The via and not-via strings are also
''' kept raw. The lists are exposed by reference and can be replaced. The parameterless constructor
''' leaves every list and string empty.
''' </summary>
Public Class clsViaNotVia
    ''' <summary>
    ''' From and To are kept only as lists, with no raw string.
    ''' </summary>
    Private pFromList As New List(Of String)
    Private pToList As New List(Of String)
    Private pVia As String = ""
    Private pNotVia As String = ""
    Private pViaList As New List(Of String)
    Private pNotViaList As New List(Of String)

    ''' <summary>
    ''' The getter returns the live list, so a caller that adds to it changes this object; the
    ''' setter replaces it.
    ''' </summary>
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

    Public Property ToList() As List(Of String)
        Get
            Return pToList
        End Get
        Set(ByVal value As List(Of String))
            pToList = value
        End Set
    End Property

    Public Property Via() As String
        Get
            Return pVia
        End Get
        Set(ByVal value As String)
            pVia = value
        End Set
    End Property

    Public Property NotVia() As String
        Get
            Return pNotVia
        End Get
        Set(ByVal value As String)
            pNotVia = value
        End Set
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The lists start empty, so Initialize only appends to fresh lists.
    ''' </summary>
    Public Sub New(ByVal From As String, ByVal [To] As String, ByVal [Via] As String, ByVal [NotVia] As String)
        Initialize(From, [To], [Via], [NotVia])
    End Sub

    Private Sub Initialize(ByVal From As String, ByVal [To] As String, ByVal [Via] As String, ByVal [NotVia] As String)
        Try

            ' In VB, Nothing compares equal to "", so a Nothing argument is skipped as well.
            If From <> "" Then
                ' Any comma starts a split, also a leading one: ",A,B" gives A and B.
                If From.IndexOf(",") >= 0 Then
                    ' Items are not trimmed: "A, B" gives "A" and " B", and "," alone adds
                    ' nothing.
                    For Each item As String In From.Split(","c)
                        If item <> "" Then FromList.Add(item)
                    Next
                Else
                    ' A value with no comma is added as it is, spaces included.
                    FromList.Add(From)
                End If
            End If

            If [To] <> "" Then
                If [To].IndexOf(",") >= 0 Then
                    For Each item As String In [To].Split(","c)
                        If item <> "" Then ToList.Add(item)
                    Next
                Else
                    ToList.Add([To])
                End If
            End If

            ' Unlike From and To, the raw Via and NotVia strings are stored as well as their
            ' lists.
            Me.Via = Via
            Me.NotVia = NotVia

            '--------------- Via List -------------------
            If Via <> "" Then
                If Via.IndexOf(",") >= 0 Then
                    For Each item As String In [Via].Split(","c)
                        If item <> "" Then ViaList.Add(item)
                    Next
                Else
                    ViaList.Add([Via])
                End If
            End If

            '--------------- NotVia ----------------------
            If NotVia <> "" Then
                If NotVia.IndexOf(",") >= 0 Then
                    For Each item As String In [NotVia].Split(","c)
                        If item <> "" Then NotViaList.Add(item)
                    Next
                Else
                    NotViaList.Add([NotVia])
                End If
            End If
        Catch ex As Exception
            ' Any failure is rethrown as a new exception whose message is the full text of the
            ' original.
            Throw New Exception(ex.ToString)
        End Try
    End Sub
End Class
