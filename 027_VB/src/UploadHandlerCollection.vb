' Keeps upload handlers in a dictionary keyed by runtime type name, so it holds at most one
' handler per concrete type; adding another handler of the same type keeps the first one.
Imports System.Linq

Public Class UploadHandlerCollection

    Public Sub New()
        m_UploadHandlers = New Dictionary(Of String, ICBFlightLogUploadHandler)()
    End Sub

    Private m_UploadHandlers As Dictionary(Of String, ICBFlightLogUploadHandler)
    Public Sub AddUploadHandler(ByVal handler As ICBFlightLogUploadHandler)
        If m_UploadHandlers Is Nothing Then
            m_UploadHandlers = New Dictionary(Of String, ICBFlightLogUploadHandler)()
        End If

        If Not m_UploadHandlers.ContainsKey(handler.GetType().ToString) Then
            m_UploadHandlers.Add(handler.GetType().ToString, handler)
        End If
    End Sub

    ''' <summary>
    ''' Builds a new list on every call, so changing the list does not change the collection.
    ''' </summary>
    Public ReadOnly Property UploadHandlers As List(Of ICBFlightLogUploadHandler)
        Get
            Return m_UploadHandlers.Values.ToList
        End Get
    End Property

    ''' <summary> 
    ''' Adds the handler unless a handler of the same type has already been added.
    ''' </summary>
    Public Sub AddHandlerOfType(Of T)(ByVal arg As T)
        If Not ContainsHandlerOfType(arg) Then
            ' The key comes from arg's runtime type, not from T; CType throws if arg does not
            ' implement ICBFlightLogUploadHandler.
            m_UploadHandlers.Add(arg.GetType.ToString, CType(arg, ICBFlightLogUploadHandler))
        End If
    End Sub

    Public Sub RemoveHandlerOfType(Of T)(ByVal arg As T)
        If ContainsHandlerOfType(arg) Then
            m_UploadHandlers.Remove(arg.GetType.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Matches any stored handler of the same runtime type, not only this instance.
    ''' </summary>
    Public Function ContainsHandlerOfType(Of T)(ByVal arg As T) As Boolean
        Dim Result As Boolean = False

        If m_UploadHandlers.ContainsKey(arg.GetType.ToString) Then
            Result = True
        End If

        Return Result
    End Function

End Class
