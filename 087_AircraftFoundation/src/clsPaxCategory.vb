#Region "clsPaxCategory"

''' <summary>
''' Pax category class.
''' </summary>
''' <remarks></remarks>
Public Class clsPaxCategory

#Region " Properties "

    ''' <summary>
    ''' Pax Category.
    ''' </summary>
    ''' <remarks></remarks>
    Private pCategory As PersonType

    ''' <summary>
    ''' Pax Category.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Category() As PersonType
        Get
            Return pCategory
        End Get
        Set(ByVal Value As PersonType)
            pCategory = Value
        End Set
    End Property

    ''' <summary>
    ''' Pax Category Name.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property CategoryName() As String
        Get
            ' The text is the enum member name, so renaming a PersonType member changes it.
            Return pCategory.ToString
        End Get
    End Property

    ''' <summary>
    ''' Number of pax for the a category.
    ''' </summary>
    ''' <remarks></remarks>
    Private pNumber As Integer
    ''' <summary>
    ''' A free value with no link to any station; changing it updates no passenger list.
    ''' </summary>
    Public Property Number() As Integer
        Get
            Return pNumber
        End Get
        Set(ByVal Value As Integer)
            pNumber = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Instantiates an empty clsPaxCategorie object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Instantiates a clsPaxCategorie object, using the following values.
    ''' </summary>
    ''' <param name="Category">The category for the pax</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Category As PersonType)
        ' Chains to the parameterless constructor first, so Category is set on an already
        ' initialized object.
        Me.New()
        Me.Category = Category
    End Sub

    ''' <summary>
    ''' Instantiates a clsPaxCategorie object, using the following values.
    ''' </summary>
    ''' <param name="Category">The category for the pax</param>
    ''' <param name="Number">The Number of pax in a category</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Category As PersonType, ByVal Number As Integer)
        Me.New(Category)
        Me.Number = Number
    End Sub

End Class

#End Region
