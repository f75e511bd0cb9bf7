''' <summary>
''' Pairs a PersonType with a count, and CategoryName returns the enum member's name through
''' ToString. The constructors chain, so each one sets only what it receives, and Number stays 0
''' unless it is passed.
''' </summary>
Public Class clsPaxCategory

    Private pCategory As PersonType
    Private pNumber As Integer

    Public Property Category() As PersonType
        Get
            Return pCategory
        End Get
        Set(ByVal value As PersonType)
            pCategory = value
        End Set
    End Property
    Public ReadOnly Property CategoryName() As String
        Get
            Return pCategory.ToString
        End Get
    End Property
    Public Property Number() As Integer
        Get
            Return pNumber
        End Get
        Set(ByVal value As Integer)
            pNumber = value
        End Set
    End Property

    Public Sub New()
    End Sub
    Public Sub New(ByVal Category As PersonType)
        Me.New()
        Me.Category = Category
    End Sub
    Public Sub New(ByVal Category As PersonType, ByVal Number As Integer)
        Me.New(Category)
        Me.Number = Number
    End Sub
End Class
