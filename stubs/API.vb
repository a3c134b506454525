' Stand-in for user32's ShowWindow and SetWindowPos, the Windows DLL calls that the balloon
' makes. Mono cannot load user32, so each call does the same to the window through Windows Forms.
Imports LorveTor.Common

Namespace GARLAVIO.WIN32
    Friend NotInheritable Class API

        ''' <summary>
        ''' Shows the window with the handle hWnd, or hides it for SW_HIDE.
        ''' </summary>
        Public Shared Function ShowWindow(ByVal hWnd As Integer, ByVal nCmdShow As ShowWindowCommands) As Boolean
            Dim ctl As Control = Control.FromHandle(New IntPtr(hWnd))
            If ctl Is Nothing Then Return False
            ctl.Visible = nCmdShow <> ShowWindowCommands.SW_HIDE
            Return True
        End Function

        ''' <summary>
        ''' Makes the window topmost for HWND_TOPMOST, moves it, and sizes it unless SWP_NOSIZE.
        ''' </summary>
        Public Shared Function SetWindowPos(ByVal hWnd As Integer, ByVal hWndInsertAfter As SpecialWindowHandles, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As SetWindowPosFlags) As Boolean
            Dim ctl As Control = Control.FromHandle(New IntPtr(hWnd))
            If ctl Is Nothing Then Return False
            If hWndInsertAfter = SpecialWindowHandles.HWND_TOPMOST AndAlso TypeOf ctl Is Form Then CType(ctl, Form).TopMost = True
            ctl.Location = New Point(x, y)
            If (uFlags And SetWindowPosFlags.SWP_NOSIZE) = 0 Then ctl.Size = New Size(cx, cy)
            Return True
        End Function
    End Class
End Namespace
