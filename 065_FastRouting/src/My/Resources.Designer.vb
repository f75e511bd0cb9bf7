Option Strict On
Option Explicit On


Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("FastRouting.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property AirwayClosed() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("AirwayClosed", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property OneWayDown() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("OneWayDown", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property OnewayEmpty() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("OnewayEmpty", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property OneWayLeft() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("OneWayLeft", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property OneWayRight() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("OneWayRight", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property OneWayUp() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("OneWayUp", resourceCulture), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property ARW08DN() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ARW08DN", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ARW08UP() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ARW08UP", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
