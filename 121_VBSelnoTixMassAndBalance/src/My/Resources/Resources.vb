Namespace My.Resources

    ''' <summary>
    ''' The texts of the mass and balance view's tabs and aggregate captions (My/Resources/Resources.resx).
    ''' </summary>
    Public NotInheritable Class Resources

        Private Shared ReadOnly s_ResourceManager As New Global.System.Resources.ResourceManager("VB.SelnoTix.MassAndBalance.Resources", GetType(Resources).Assembly)

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Crew_txt As String
            Get
                Return s_ResourceManager.GetString("Crew_txt")
            End Get
        End Property

        Public Shared ReadOnly Property MassAndBalance_CrewCountColumnHeader As String
            Get
                Return s_ResourceManager.GetString("MassAndBalance_CrewCountColumnHeader")
            End Get
        End Property

        Public Shared ReadOnly Property MassAndBalance_FuelCountColumnHeader As String
            Get
                Return s_ResourceManager.GetString("MassAndBalance_FuelCountColumnHeader")
            End Get
        End Property

        Public Shared ReadOnly Property MassAndBalance_ItemsCount As String
            Get
                Return s_ResourceManager.GetString("MassAndBalance_ItemsCount")
            End Get
        End Property

        Public Shared ReadOnly Property MassAndBalance_Moments As String
            Get
                Return s_ResourceManager.GetString("MassAndBalance_Moments")
            End Get
        End Property

        Public Shared ReadOnly Property MassAndBalance_PaxCountColumnHeader As String
            Get
                Return s_ResourceManager.GetString("MassAndBalance_PaxCountColumnHeader")
            End Get
        End Property

        Public Shared ReadOnly Property MassAndBalance_TotalCargo As String
            Get
                Return s_ResourceManager.GetString("MassAndBalance_TotalCargo")
            End Get
        End Property

        Public Shared ReadOnly Property MassAndBalance_TotalFuel As String
            Get
                Return s_ResourceManager.GetString("MassAndBalance_TotalFuel")
            End Get
        End Property
    End Class
End Namespace
