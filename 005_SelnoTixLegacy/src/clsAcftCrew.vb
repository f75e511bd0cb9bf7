''' <summary>
''' Crew member built on clsPerson that holds a role, an Id and an Abbreviation. Every constructor
''' ends in Initialize, which marks the person as an adult before it stores the role.
''' </summary>
Public Class clsAcftCrew : Inherits clsPerson

    Private _Role As AcftCrewRole
    ''' <summary>
    ''' Stays -1 until a caller assigns an Id.
    ''' </summary>
    Private _Id As Integer = -1
    Private _Abbreviation As String

    Public Property Role() As AcftCrewRole
        Get
            Return _Role
        End Get
        Set(ByVal value As AcftCrewRole)
            _Role = value
        End Set
    End Property

    Public Property Id() As Integer
        Get
            Return _Id
        End Get
        Set(ByVal value As Integer)
            _Id = value
        End Set
    End Property

    Public Property Abbreviation() As String
        Get
            Return _Abbreviation
        End Get
        Set(ByVal value As String)
            _Abbreviation = value
        End Set
    End Property

    Public Sub New()
        Me.New(AcftCrewRole.Other)
    End Sub

    Public Sub New(ByVal Role As AcftCrewRole)
        Initialize(Role)
    End Sub

    ''' <summary>
    ''' Matches the category without regard to case. "cpt" gives Captain, "FO" and "CO" both give
    ''' Copilot, and any unrecognised code gives Other. A Nothing category throws on ToUpper.
    ''' </summary>
    Public Sub New(ByVal Categori As String)
        Select Case Categori.ToUpper()
            Case "CPT"
                Initialize(AcftCrewRole.Captain)
            Case "CA"
                Initialize(AcftCrewRole.CabinAttendant)
            Case "FO", "CO"
                Initialize(AcftCrewRole.Copilot)
            Case Else
                Initialize(AcftCrewRole.Other)
        End Select
    End Sub

    Private Sub Initialize(ByVal Role As AcftCrewRole)
        Type = PersonType.Adult
        Me.Role = Role
    End Sub

End Class
