Namespace My.Resources

    ''' <summary>The project's resources (My.Resources), kept in My/Resources.resx.</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("PPSData.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>The SID/STAR closure CSV template: its header line.</summary>
        Friend ReadOnly Property sidstaravlbcsv() As String
            Get
                Return ResourceManager.GetString("sidstaravlbcsv")
            End Get
        End Property

        ''' <summary>The SID/STAR closure CSC template: column names, rules, descriptions, sort column, description.</summary>
        Friend ReadOnly Property sidstaravlbcsc() As String
            Get
                Return ResourceManager.GetString("sidstaravlbcsc")
            End Get
        End Property
    End Module
End Namespace
