' Gives typed, read-only access to the icons embedded in the ValmeTo assembly through one
' ResourceManager created on first use. Each property passes its entry name to GetIcon, which
' fetches the entry and casts it. Because of HideModuleName, callers write My.Resources.Red rather
' than naming the module.
Namespace My.Resources

    ''' <summary>
    ''' The program's icons (My/Resources.resx): the status colours of the flight-plan list, the connection
    ''' state and the application icon.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        ''' <summary>
        ''' Stays Nothing until ResourceManager is first read, then is kept and reused for every
        ''' later lookup.
        ''' </summary>
        Private s_ResourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If s_ResourceManager Is Nothing Then
                    ' The base name has to match the embedded resource name, or every lookup fails
                    ' with MissingManifestResourceException.
                    s_ResourceManager = New Global.System.Resources.ResourceManager("ValmeTo.Resources", GetType(Resources).Assembly)
                End If
                Return s_ResourceManager
            End Get
        End Property

        ''' <summary>
        ''' The single place for the lookup and the cast. An unknown name gives Nothing, and an
        ''' entry that is not an icon makes CType throw InvalidCastException.
        ''' </summary>
        Private Function GetIcon(ByVal name As String) As Icon
            Return CType(ResourceManager.GetObject(name), Icon)
        End Function

        Friend ReadOnly Property Blue() As Icon
            Get
                ' The string must match the entry name in the resource file exactly; renaming the
                ' property does not change the lookup.
                Return GetIcon("Blue")
            End Get
        End Property

        Friend ReadOnly Property Green() As Icon
            Get
                Return GetIcon("Green")
            End Get
        End Property

        Friend ReadOnly Property Yellow() As Icon
            Get
                Return GetIcon("Yellow")
            End Get
        End Property

        Friend ReadOnly Property Red() As Icon
            Get
                Return GetIcon("Red")
            End Get
        End Property

        Friend ReadOnly Property Purple() As Icon
            Get
                Return GetIcon("Purple")
            End Get
        End Property

        Friend ReadOnly Property Orange() As Icon
            Get
                Return GetIcon("Orange")
            End Get
        End Property

        Friend ReadOnly Property CrewBriefingWarning() As Icon
            Get
                Return GetIcon("CrewBriefingWarning")
            End Get
        End Property

        Friend ReadOnly Property connect() As Icon
            Get
                Return GetIcon("connect")
            End Get
        End Property

        Friend ReadOnly Property NoConnect() As Icon
            Get
                Return GetIcon("NoConnect")
            End Get
        End Property

        Friend ReadOnly Property SELNOTIX_512x512() As Icon
            Get
                Return GetIcon("SELNOTIX_512x512")
            End Get
        End Property
    End Module
End Namespace
