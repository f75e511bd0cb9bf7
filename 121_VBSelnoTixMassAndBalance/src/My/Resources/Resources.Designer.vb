' The texts that the Mass and Balance view (View/MassAndBalanceView.xaml) shows through x:Static: its tab header,
' column headers and totals, read from My/Resources/Resources.resx.
Namespace My.Resources

    Public Class Resources

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Public Shared Property Culture() As Global.System.Globalization.CultureInfo

        Public Shared ReadOnly Property Crew_txt() As String
            Get
                Return ResourceManager.GetString("Crew_txt", Culture)
            End Get
        End Property

        Public Shared ReadOnly Property MassAndBalance_CrewCountColumnHeader() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_CrewCountColumnHeader", Culture)
            End Get
        End Property

        Public Shared ReadOnly Property MassAndBalance_FuelCountColumnHeader() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_FuelCountColumnHeader", Culture)
            End Get
        End Property

        Public Shared ReadOnly Property MassAndBalance_ItemsCount() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_ItemsCount", Culture)
            End Get
        End Property

        Public Shared ReadOnly Property MassAndBalance_Moments() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_Moments", Culture)
            End Get
        End Property

        Public Shared ReadOnly Property MassAndBalance_PaxCountColumnHeader() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_PaxCountColumnHeader", Culture)
            End Get
        End Property

        Public Shared ReadOnly Property MassAndBalance_TotalCargo() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_TotalCargo", Culture)
            End Get
        End Property

        Public Shared ReadOnly Property MassAndBalance_TotalFuel() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_TotalFuel", Culture)
            End Get
        End Property
    End Class
End Namespace
