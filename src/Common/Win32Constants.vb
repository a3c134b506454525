Namespace Common
    ''' <summary>
    ''' Win32 ShowWindow commands.
    ''' </summary>
    Friend Enum ShowWindowCommands
        SW_HIDE = 0
        SW_SHOWNOACTIVATE = 4
    End Enum

    ''' <summary>
    ''' Win32 SetWindowPos insert-after handles.
    ''' </summary>
    Friend Enum SpecialWindowHandles
        HWND_TOPMOST = -1
    End Enum

    ''' <summary>
    ''' Win32 SetWindowPos flags.
    ''' </summary>
    <Flags()> _
    Friend Enum SetWindowPosFlags
        SWP_NOSIZE = &H1
        SWP_NOACTIVATE = &H10
    End Enum
End Namespace
