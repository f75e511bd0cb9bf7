''' <summary>
''' Defines an aircraft crew member.
''' </summary>
''' <remarks></remarks>
Public Class clsAcftCrew
    Inherits clsPerson

#Region "Properties"

    ''' <summary>
    ''' Holds a value representing the crew member's role.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Role As AcftCrewRole

    ''' <summary>
    ''' Holds the unique identifier.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Id As Integer = -1

    ''' <summary>
    ''' Represents the Crew's UI text.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Abbreviation As String

#End Region

    ''' <summary>
    ''' Instantiates a clsAcftCrew object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Crew created without a role get Other.
        Me.New(AcftCrewRole.Other)
    End Sub

    ''' <summary>
    ''' Instantiates a clsAcftCrew object, using the following parameters.
    ''' </summary>
    ''' <param name="Role">Role.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Role As AcftCrewRole)
        MyBase.New()
        Initialize(Role)
    End Sub

    ''' <summary>
    ''' Instantiates a clsAcftCrew object, using the following parameters.
    ''' </summary>
    ''' <param name="Categori">Crew member category</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Categori As String)
        MyBase.New()

        ' The code is upper-cased first, so matching ignores case. Any unrecognized code,
        ' including an empty string, falls back to Other. A null code throws
        ' NullReferenceException.
        Select Case Categori.ToUpper
            Case "CPT"
                Initialize(AcftCrewRole.Captain)
            Case "CA"
                Initialize(AcftCrewRole.CabinAttendant)
            ' FO and CO are two spellings of one role.
            Case "FO", "CO"
                Initialize(AcftCrewRole.Copilot)
            Case Else
                Initialize(AcftCrewRole.Other)
        End Select
    End Sub

    ''' <summary>
    ''' Initializes a clsAcftCrew object, using the following parameters.
    ''' </summary>
    ''' <param name="Role">Role.</param>
    ''' <remarks></remarks>
    Private Sub Initialize(ByVal Role As AcftCrewRole)
        ' Every crew member gets the adult weight of 212 whatever the role, because assigning Type
        ' is what sets Weight in clsPerson.
        Me.Type = PersonType.Adult ' Needed to assign the correct weight
        Me.Role = Role
    End Sub

End Class
