''' <summary>
''' Defines an aircraft cruise profile.
''' </summary>
''' <remarks></remarks>
Public Class clsAcftCruiseProfile

#Region "Properties"

    ''' <summary>
    ''' Aircraft Cruise Profile Unique Identifier.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Id() As Integer

    ''' <summary>
    ''' Cruise Profile Name.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Name() As String

#End Region

    ''' <summary>
    ''' Instantiates a clsAcftCruiseProfile object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Instantiates a clsAcftCruiseProfile object, using the following parameters.
    ''' </summary>
    ''' <param name="Id">Unique identifier.</param>
    ''' <param name="Name">Name to use for cruise profile.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Id As Integer, ByVal Name As String)
        ' Chains to the parameterless constructor, so any setup added there also runs before Id
        ' and Name are assigned.
        Me.New()
        Me.Id = Id
        Me.Name = Name
    End Sub

End Class
