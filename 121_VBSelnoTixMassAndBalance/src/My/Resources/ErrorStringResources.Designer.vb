Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module ErrorStringResources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ErrorStringResources", GetType(ErrorStringResources).Assembly)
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
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to pax load changed event.
        '''</summary>
        Friend ReadOnly Property DebugLogEventPaxLoadChanged() As String
            Get
                Return ResourceManager.GetString("DebugLogEventPaxLoadChanged", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Pax Empty Values might Excced remaining Payload!.
        '''</summary>
        Friend ReadOnly Property DebugLogInformationAutofill() As String
            Get
                Return ResourceManager.GetString("DebugLogInformationAutofill", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to PaxLoad changed notified.
        '''</summary>
        Friend ReadOnly Property DebugLogInformationPaxLoadChanged() As String
            Get
                Return ResourceManager.GetString("DebugLogInformationPaxLoadChanged", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to It is not possible to add more Pax. Weight Exceeded&quot;.
        '''</summary>
        Friend ReadOnly Property MassAndBalance_PayloadLimitExceeded() As String
            Get
                Return ResourceManager.GetString("MassAndBalance_PayloadLimitExceeded", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
