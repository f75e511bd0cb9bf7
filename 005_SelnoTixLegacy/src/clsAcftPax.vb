''' <summary>
''' Passenger built on clsPerson whose type defaults to Adult unless one is given.
''' </summary>
Public Class clsAcftPax : Inherits clsPerson

    Public Sub New()
        Me.New(PersonType.Adult)
    End Sub

    Public Sub New(ByVal Type As PersonType)
        MyBase.New()
        MyBase.Type = Type
    End Sub

End Class
