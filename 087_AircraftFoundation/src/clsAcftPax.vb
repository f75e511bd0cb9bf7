''' <summary>
''' Defines an aircraft pax member.
''' </summary>
''' <remarks></remarks>
Public Class clsAcftPax
    Inherits clsPerson

    ''' <summary>
    ''' Instantiates a clsAcftPax object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Passengers created without a type are adults, so they weigh 212.
        Me.New(PersonType.Adult)
    End Sub

    ''' <summary>
    ''' Instantiates a clsAcftPax object, using description.
    ''' </summary>
    ''' <param name="Type"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Type As PersonType)
        Me.Type = Type ' Needed to assign the correct weight
    End Sub

End Class
