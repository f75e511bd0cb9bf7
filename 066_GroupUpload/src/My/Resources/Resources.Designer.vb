Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  The project's resources (Resources.resx beside this file): the tray icon.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("GroupUpload.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property TrueUpdate2() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("TrueUpdate2"), System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
