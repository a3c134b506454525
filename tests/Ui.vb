Imports System.Diagnostics
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests do as a user would: pump the message loop, pass the trial dialog, move and click
''' the real mouse (xdotool) and read the screen.
''' </summary>
Module Ui
    Public ReadOnly Parked As New Point(1000, 700)

    Sub Pump(ByVal ms As Integer)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Thread.Sleep(5)
        End While
    End Sub

    Function WaitFor(ByVal cond As Func(Of Boolean), Optional ByVal ms As Integer = 3000) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms
            If cond() Then Return True
            Application.DoEvents()
            Thread.Sleep(5)
        End While
        Return cond()
    End Function

    ''' <summary>
    ''' Creates a HelpBubble: its trial dialog opens, and is closed with its Close button once that
    ''' is enabled. seen gets the dialog the first time it is up.
    ''' </summary>
    Function NewBubble(Optional ByVal seen As Action(Of Form) = Nothing) As HelpBubble
        MouseTo(Parked)
        Dim closer As New System.Windows.Forms.Timer With {.Interval = 20}
        AddHandler closer.Tick, Sub()
                                    Dim dlg As Form = Application.OpenForms.OfType(Of unreg)().FirstOrDefault()
                                    If dlg Is Nothing Then Return
                                    If seen IsNot Nothing Then seen(dlg) : seen = Nothing
                                    Dim btnClose As Button = CType(dlg.Controls.Find("btnClose", True)(0), Button)
                                    If btnClose.Enabled Then closer.Stop() : btnClose.PerformClick()
                                End Sub
        closer.Start()
        Dim bubble As New HelpBubble
        closer.Dispose()
        Return bubble
    End Function

    ''' <summary>
    ''' A form at (100, 100) holding the controls, shown.
    ''' </summary>
    Function NewForm(ByVal ParamArray controls() As Control) As Form
        Dim frm As New Form With {.Text = "test form", .StartPosition = FormStartPosition.Manual, .Location = New Point(100, 100), .ClientSize = New Size(400, 300)}
        frm.Controls.AddRange(controls)
        frm.Show()
        Pump(200)
        Return frm
    End Function

    ''' <summary>
    ''' The balloon window.
    ''' </summary>
    Function Balloon() As Form
        Return Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "BalloonForm")
    End Function

    ''' <summary>
    ''' Shows a persistent balloon at once pointing at at, waits until it is up, and gives its bounds.
    ''' </summary>
    Function ShowAndWait(ByVal bubble As HelpBubble, ByVal text As String, Optional ByVal at As Point = Nothing, Optional ByVal title As String = "") As Rectangle
        bubble.InitialDelay = 1
        bubble.Show(If(at.IsEmpty, New Point(300, 600), at), text, title, True)
        Assert.True(WaitFor(AddressOf BalloonShown))
        Pump(200)
        Return Balloon().Bounds
    End Function

    Function BalloonShown() As Boolean
        Return Balloon() IsNot Nothing AndAlso Balloon().Visible AndAlso Balloon().Opacity > 0
    End Function

    Sub Mouse(ByVal args As String)
        Process.Start("xdotool", args).WaitForExit()
        Pump(50)
    End Sub

    Sub MouseTo(ByVal p As Point)
        Mouse("mousemove " & p.X & " " & p.Y)
    End Sub

    Sub Click(ByVal p As Point)
        Mouse("mousemove " & p.X & " " & p.Y & " click 1")
    End Sub


    Function Capture(ByVal r As Rectangle) As Bitmap
        Dim bmp As New Bitmap(r.Width, r.Height)
        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
            g.CopyFromScreen(r.Location, Point.Empty, r.Size)
        End Using
        Return bmp
    End Function

    Function Has(ByVal bmp As Bitmap, ByVal match As Func(Of Color, Boolean)) As Boolean
        For x As Integer = 0 To bmp.Width - 1
            For y As Integer = 0 To bmp.Height - 1
                If match(bmp.GetPixel(x, y)) Then Return True
            Next
        Next
        Return False
    End Function
End Module
