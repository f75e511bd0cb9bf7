Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class LabelStringResources
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("LabelStringResources", GetType(LabelStringResources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property MassAndBalance_ActualMass_Column() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_ActualMass_Column", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MassAndBalance_Arm_Column() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_Arm_Column", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MassAndBalance_Crew_ID_Column() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_Crew_ID_Column", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MassAndBalance_Crew_Mass_Column() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_Crew_Mass_Column", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MassAndBalance_Crew_Role_Column() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_Crew_Role_Column", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MassAndBalance_MaxMass_Column() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_MaxMass_Column", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MassAndBalance_Moment_Column() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_Moment_Column", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MassAndBalance_Pax_ActPax_Column() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_Pax_ActPax_Column", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MassAndBalance_Pax_Adult_Column() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_Pax_Adult_Column", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MassAndBalance_Pax_Children_Column() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_Pax_Children_Column", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MassAndBalance_Pax_CustomMass_Column() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_Pax_CustomMass_Column", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MassAndBalance_Pax_Female_Column() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_Pax_Female_Column", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MassAndBalance_Pax_Infant_Column() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_Pax_Infant_Column", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MassAndBalance_Pax_Male_Column() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_Pax_Male_Column", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MassAndBalance_Pax_MaxPax_Column() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_Pax_MaxPax_Column", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
