''' <summary>
''' APR 27 2011, Workitem 331
''' API calls for bringing up PPS-form. Not in PPSEnums, because those are just enums
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class Win32API
    ''' <summary>
    ''' Bring up the indicated window associated with the handle
    ''' </summary>
    ''' <param name="handle">Handle of the window to be shown</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Declare Unicode Function SetForegroundWindow Lib "user32.dll" Alias "SetForegroundWindow" (ByVal handle As IntPtr) As Boolean

    ''' <summary>
    ''' The return value is the window's previous visibility, not success. It is True if the window
    ''' was visible before the call. nCmd is passed as its Integer value.
    ''' </summary>
    Declare Unicode Function ShowWindow Lib "user32.dll" Alias "ShowWindow" (ByVal handle As IntPtr, ByVal nCmd As ShowWindowConstants) As Boolean

    ''' <summary>
    ''' Bring up the indicated window. Alt-tab switching is not needed
    ''' </summary>
    ''' <param name="handle">Handle of the window to be switched</param>
    ''' <param name="fAltTab">Switch with Alt-tab? Should be false</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Declare Unicode Function SwitchToThisWindow Lib "user32.dll" Alias "SwitchToThisWindow" (ByVal handle As IntPtr, ByVal fAltTab As Boolean) As Boolean
End Class
