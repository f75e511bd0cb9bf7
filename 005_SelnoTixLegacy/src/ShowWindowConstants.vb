''' <summary>
''' From Aplication Log 11-11-2016 02:20:31.xlsx, 100. https://msdn.microsoft.com/en-us/library/windows/desktop/ms633548(v=vs.85).aspx
''' </summary>
''' <remarks></remarks>
Public Enum ShowWindowConstants
    ''' <summary>
    ''' Hides the window and activates another window.
    ''' </summary>
    ''' <remarks></remarks>
    SW_HIDE = 0
    ''' <summary>
    ''' Activates and displays a window. If the window is minimized or 
    ''' maximized, the system restores it to its original size and position.
    ''' An application should specify this flag when displaying the window 
    ''' for the first time.
    ''' </summary>
    ''' <remarks></remarks>
    SW_NORMAL = 1
    ''' <summary>
    ''' Activates the window and displays it as a minimized window.
    ''' </summary>
    ''' <remarks></remarks>
    SW_SHOWMINIMIZED = 2
    ''' <summary>
    ''' Activates the window and displays it as a maximized window.
    ''' </summary>
    ''' <remarks></remarks>
    SW_SHOWMAXIMIZED = 3
    ''' <summary>
    ''' Displays a window in its most recent size and position. This value 
    ''' is similar to SW_SHOWNORMAL, except that the window is not activated.
    ''' </summary>
    ''' <remarks></remarks>
    SW_SHOWNOACTIVATE = 4
    ''' <summary>
    ''' Activates the window and displays it in its current size and position. 
    ''' </summary>
    ''' <remarks></remarks>
    SW_SHOW = 5
    ''' <summary>
    ''' Minimizes the specified window and activates the next top-level 
    ''' window in the Z order.
    ''' </summary>
    ''' <remarks></remarks>
    SW_MINIMIZE = 6
    ''' <summary>
    ''' Displays the window as a minimized window. This value is similar to 
    ''' SW_SHOWMINIMIZED, except the window is not activated.
    ''' </summary>
    ''' <remarks></remarks>
    SW_SHOWMINNOACTIVE = 7
    ''' <summary>
    ''' Displays the window in its current size and position. This value is 
    ''' similar to SW_SHOW, except that the window is not activated.
    ''' </summary>
    ''' <remarks></remarks>
    SW_SHOWNA = 8
    ''' <summary>
    ''' Activates and displays the window. If the window is minimized or 
    ''' maximized, the system restores it to its original size and position. 
    ''' An application should specify this flag when restoring a minimized window.
    ''' </summary>
    ''' <remarks></remarks>
    SW_RESTORE = 9
    ''' <summary>
    ''' Sets the show state based on the SW_* value specified in the 
    ''' STARTUPINFO structure passed to the CreateProcess function by the 
    ''' program that started the application.
    ''' </summary>
    ''' <remarks></remarks>
    SW_SHOWDEFAULT = 10
    ''' <summary>
    ''' Minimizes a window, even if the thread that owns the window is not 
    ''' responding. This flag should only be used when minimizing windows 
    ''' from a different thread.
    ''' </summary>
    ''' <remarks></remarks>
    SW_FORCEMINIMIZE = 11
    
End Enum
