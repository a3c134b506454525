Imports System.ComponentModel
Imports System.Diagnostics

''' <summary>
''' One test for each job in shared/JOBS.md, through the component as a program uses it.
''' </summary>
Public Class JobTests

    <Fact>
    Public Sub TrialDialogComesFirstThenTheComponentWorks()
        ' Each local starts at the value that fails its assertion, so the checks below also fail
        ' if the dialog callback never runs: a Nothing stopwatch makes the timing check throw.
        Dim closeEnabledAtFirst As Boolean = True, buyNowError As String = "", open As Stopwatch = Nothing
        ' The callback receives the trial dialog that the licence provider shows modally at run
        ' time. The timing check reads the stopwatch after NewBubble returns, so it measures how
        ' long the dialog held construction: at least 1.3 s, at most 5 s.
        Using bubble As HelpBubble = NewBubble(Sub(dlg)
                                                   open = Stopwatch.StartNew()
                                                   closeEnabledAtFirst = dlg.Controls.Find("btnClose", True)(0).Enabled
                                                   Try
                                                       ' Buy Now is expected to raise a Win32Exception out
                                                       ' of PerformClick. The catch records its message,
                                                       ' and any other exception type escapes the callback.
                                                       CType(dlg.Controls.Find("btnBuyNow", True)(0), Button).PerformClick()
                                                   Catch ex As Win32Exception
                                                       buyNowError = ex.Message
                                                   End Try
                                               End Sub)
            Assert.False(closeEnabledAtFirst)
            Assert.InRange(open.ElapsedMilliseconds, 1300L, 5000L)
            Assert.NotEmpty(buyNowError)
            ' After the dialog, the evaluation licence lets the bubble show a balloon normally.
            ShowAndWait(bubble, "works")
        End Using
    End Sub

    <Fact>
    Public Sub ControlsAreExtendedWithTitleAndHelp()
        Using bubble As HelpBubble = NewBubble(), btn As New Button
            Dim extender As IExtenderProvider = bubble
            Assert.True(extender.CanExtend(btn))
            Assert.False(extender.CanExtend(New Form))
            Assert.False(extender.CanExtend(New ToolTip))
            ' The bubble extends ordinary controls but not forms, other ToolTip components or
            ' itself.
            Assert.False(extender.CanExtend(bubble))

            ' A NUL character splits help text into lines, and GetHelpText joins them back with
            ' vbCrLf, so one NUL two gives the lines one and two and then the text one, CRLF, two.
            bubble.SetHelpText(btn, "one" & ControlChars.NullChar & "two")
            Assert.Equal(New String() {"one", "two"}, bubble.GetHelpLines(btn))
            Assert.Equal("one" & vbCrLf & "two", bubble.GetHelpText(btn))
            bubble.SetHelpLines(btn, New String() {"three"})
            Assert.Equal("three", bubble.GetHelpText(btn))
            bubble.SetTitle(btn, "Save")
            Assert.Equal("Save", bubble.GetTitle(btn))
            ' A control never given help reads back an empty help text but a Nothing title.
            Assert.Equal("", bubble.GetHelpText(New Button))
            Assert.Null(bubble.GetTitle(New Button))
        End Using
    End Sub

    <Fact>
    Public Sub HoverShowsTheHelpBesideTheControlAfterTheDelay()
        Dim btn As New Button With {.Location = New Point(50, 150), .Size = New Size(80, 30)}
        Using bubble As HelpBubble = NewBubble(), frm As Form = NewForm(btn)
            bubble.InitialDelay = 600
            bubble.DelayBeforeFadeout = 5000
            bubble.SetTitle(btn, "Save")
            bubble.SetHelpLines(btn, New String() {"Saves the <b>file</b>."})
            Dim rendered As Size
            AddHandler bubble.AfterRender, Sub(s, e) rendered = e.Size

            Dim r As Rectangle = btn.RectangleToScreen(btn.ClientRectangle)
            ' The mouse rests inside the button near its bottom-left corner. At 300 ms the 600 ms
            ' InitialDelay has not passed, so nothing may show yet.
            MouseTo(New Point(r.Left + 10, r.Bottom - 5))
            Pump(300)
            Assert.False(BalloonShown())
            Assert.True(WaitFor(AddressOf BalloonShown))
            Assert.True(bubble.IsVisible)
            ' The size AfterRender reported is the size the balloon window takes.
            Assert.Equal(rendered, Balloon().Size)
            ' Room above: the balloon stands over the control, its talk spot at the top right.
            Assert.Equal(New Point(r.Right - 34, r.Top - Balloon().Height + 4), Balloon().Location)

            ' Moving off the control hides the hover balloon, and IsVisible follows.
            MouseTo(Parked)
            Assert.True(WaitFor(Function() Not BalloonShown()))
            Assert.False(bubble.IsVisible)
        End Using
    End Sub

    <Fact>
    Public Sub ShowPointsAtThePointUntilHidden()
        Using bubble As HelpBubble = NewBubble()
            ShowAndWait(bubble, "Hello <b>there</b>", New Point(300, 400), "Title")
            Dim size As Size = bubble.WindowSize
            Assert.Equal(Balloon().Size, size)
            ' With the default talk spot the anchor is 30 px right of the window's left edge and
            ' the balloon stands above the point. For a 100 px high balloon at (300, 400), the
            ' window lands at (270, 295).
            Assert.Equal(New Point(270, 400 - size.Height - 5), Balloon().Location)

            ' WindowLocation re-anchors the shown balloon with the same offsets and keeps its
            ' size.
            bubble.WindowLocation(New Point(500, 450))
            Assert.Equal(New Point(470, 450 - size.Height - 5), Balloon().Location)

            bubble.Hide()
            Assert.True(WaitFor(Function() Not BalloonShown()))

            ' With TALKPOINTS.TOPLEFT the given point becomes the window's top-left corner with no
            ' offset. The True flag keeps it shown past the 300 ms pump.
            bubble.Show(New Point(300, 400), "At the corner", "", True, Nothing, LorveTor.Graphics.TALKPOINTS.TOPLEFT)
            Assert.True(WaitFor(AddressOf BalloonShown))
            Assert.Equal(New Point(300, 400), Balloon().Location)
            Pump(300)
            Assert.True(BalloonShown())

            ' Showing empty text with the False flag hides the balloon.
            bubble.Show(New Point(300, 400), "", "", False)
            Assert.True(WaitFor(Function() Not BalloonShown()))
        End Using
    End Sub

    <Fact>
    Public Sub HtmlIsRenderedInTheBalloon()
        Dim errors As New List(Of String)
        Using bubble As HelpBubble = NewBubble()
            AddHandler bubble.ErrorTrap, Sub(s, e) errors.Add(e.Message)
            ShowAndWait(bubble, "<b>bold</b> <i>it</i> <u>under</u> <s>struck</s> <font face=""Serif"" size=""14"" color=red>RED</font>" & _
                "<br><a href=""x.htm"">link</a> &copy;&nbsp;&tab;<hr color=blue><hr/><hr size=""2""><input type=checkbox name=a value=1><input type=radio name=r value=2 checked>")
            ' No ErrorTrap message means every tag and entity in the string parsed, including the
            ' self-closing hr and the bare checked attribute.
            Assert.Empty(errors)
            Using shot As Bitmap = Capture(Balloon().Bounds)
                ' Red can come only from the font color attribute. Blue comes from the hr color
                ' and the link.
                Assert.True(Has(shot, Function(c) c.R > 200 AndAlso c.G < 80 AndAlso c.B < 80), "red text")
                Assert.True(Has(shot, Function(c) c.B > 200 AndAlso c.R < 80 AndAlso c.G < 80), "blue line and link")
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ClicksInTheBalloonRaiseTheirEvents()
        Dim said As New List(Of String)
        Using bubble As HelpBubble = NewBubble()
            bubble.DefaultButton = DefaultButtons.Close
            AddHandler bubble.HyperLink_Clicked, Sub(s, e)
                                                     said.Add(e.HRef & "|" & e.HelpNameSpace & "|" & e.Text)
                                                     e.Handled = True
                                                 End Sub
            AddHandler bubble.Control_Clicked, Sub(s, e)
                                                   said.Add(e.Type & "|" & e.Name & "|" & e.Value & "|" & e.Checked)
                                                   e.Value = "kept"
                                                   e.Checked = False
                                               End Sub
            AddHandler bubble.CloseButton_Clicked, Sub(s, e) said.Add("close")
            ' b is the balloon's screen bounds. With a default button shown, the content row is
            ' clicked at Top + 44, 8 px lower than the Top + 36 used for balloons without buttons.
            Dim b As Rectangle = ShowAndWait(bubble, "<input type=checkbox name=opt value=1> <a href=""topic.htm"" url=""help.chm"">Topic</a>")

            Click(New Point(b.Left + 31, b.Top + 44))
            ' Trace: the first click reports value 1 and checked True, and the handler stores kept
            ' and False. This second click therefore flips the stored False back to True and
            ' reports kept.
            Click(New Point(b.Left + 31, b.Top + 44))
            ' Handled is set, so the link click only raises the event: text Topic, HelpNameSpace
            ' from the url attribute, and no Help.ShowHelp call.
            Click(New Point(b.Left + 60, b.Top + 44))
            ' The close button is 26 px in from the balloon's right edge, on the title row 27 px
            ' down.
            Click(New Point(b.Right - 26, b.Top + 27))
            Assert.Equal(New String() {"CheckBox|opt|1|True", "CheckBox|opt|kept|True", "topic.htm|help.chm|Topic", "close"}, said)
        End Using
    End Sub

    <Fact>
    Public Sub AppearanceFollowsTheProperties()
        Using bubble As HelpBubble = NewBubble()
            bubble.BackColor1 = Color.Red
            bubble.BackColor2 = Color.Blue
            bubble.Gradient = Drawing2D.LinearGradientMode.Horizontal
            bubble.ForeColor = Color.Lime
            bubble.TitleForeColor = Color.Yellow
            bubble.TitleFont = New Font(FontFamily.GenericSansSerif, 14, FontStyle.Bold)
            bubble.Font = New Font(FontFamily.GenericSansSerif, 14, FontStyle.Bold)
            ' These are pure, far-apart colours, so the pixel checks below can tell text, title
            ' and each end of the gradient apart.
            bubble.HelpBubbleWindowType = HelpBubbleWindowTypes.ToolTip
            Dim b As Rectangle = ShowAndWait(bubble, "WWW WWW WWW WWW", New Point(300, 400), "TITLE")
            Using shot As Bitmap = Capture(b)
                Assert.True(Has(shot, Function(c) c.G > 200 AndAlso c.R < 80 AndAlso c.B < 80), "text colour")
                Assert.True(Has(shot, Function(c) c.R > 200 AndAlso c.G > 200 AndAlso c.B < 80), "title colour")
                ' Both samples sit 14 px above the bottom, one near each side, so the left pixel
                ' should lean red and the right one blue.
                Dim left As Color = shot.GetPixel(22, b.Height - 14), right As Color = shot.GetPixel(b.Width - 12, b.Height - 14)
                Assert.True(left.R > left.B AndAlso right.B > right.R, "gradient from red to blue")
                ' The tooltip's square corner; a balloon's is rounded.
                Assert.Equal(Color.Black.ToArgb(), shot.GetPixel(16, 16).ToArgb())
            End Using

            bubble.HelpBubbleWindowType = HelpBubbleWindowTypes.Balloon
            bubble.Show(New Point(300, 400), "WWW WWW WWW WWW", "TITLE", True)
            Pump(300)
            Using shot As Bitmap = Capture(Balloon().Bounds)
                ' The balloon's corner at (16, 16) lies outside the rounded body's arc, so it is
                ' not the black outline. (30, height - 1) is where DrawRoundGraphicPaths puts the
                ' pointer tip for a left, bottom talk spot.
                Assert.NotEqual(Color.Black.ToArgb(), shot.GetPixel(16, 16).ToArgb())
                Assert.Equal(Color.Black.ToArgb(), shot.GetPixel(30, shot.Height - 1).ToArgb())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub BalloonFadesAfterTheDelayUnlessTheMouseIsOverIt()
        Using bubble As HelpBubble = NewBubble()
            bubble.InitialDelay = 1
            bubble.DelayBeforeFadeout = 400
            bubble.FadeoutTime = 60
            bubble.Show(New Point(300, 400), "Fading away", "", False)
            Assert.True(WaitFor(AddressOf BalloonShown))
            Pump(250)
            ' InitialDelay 1 shows the balloon at once. At 250 ms the 400 ms DelayBeforeFadeout
            ' has not run out, so the window is fully opaque.
            Assert.Equal(1.0, Balloon().Opacity)
            Assert.True(WaitFor(Function() Balloon().Opacity < 1 AndAlso Balloon().Opacity > 0))
            Dim b As Rectangle = Balloon().Bounds
            ' Hovering the balloon mid-fade restores full opacity. The 1200 ms pump, three times
            ' the delay, shows that it stays while the mouse is over it.
            MouseTo(New Point(b.Left + 40, b.Top + 30))
            Assert.True(WaitFor(Function() Balloon().Opacity = 1))
            Pump(1200)
            Assert.True(BalloonShown())
            MouseTo(Parked)
            ' Once the mouse leaves, the fade runs again and ends with the window hidden.
            Assert.True(WaitFor(Function() Not Balloon().Visible))
        End Using
    End Sub

    <Fact>
    Public Sub BalloonFollowsTheOwnersForm()
        Dim btn As New Button With {.Location = New Point(50, 150)}
        Using bubble As HelpBubble = NewBubble(), frm As Form = NewForm(btn)
            bubble.InitialDelay = 1
            bubble.Show(btn.PointToScreen(New Point(10, 0)), "Owned", "", True, btn)
            Assert.True(WaitFor(AddressOf BalloonShown))
            Dim before As Point = Balloon().Location
            Mouse("search --name ""test form"" windowmove %@ 150 130")
            Pump(200)
            ' The form is moved to (150, 130). The expected shift of (50, 30) takes it to have
            ' started at (100, 100), and the balloon keeps its offset from the owner.
            Assert.Equal(New Point(before.X + 50, before.Y + 30), Balloon().Location)
        End Using
    End Sub

    <Fact>
    Public Sub DisposeReleasesControlsTimersAndBalloon()
        Dim btn As New Button, box As New TextBox
        Dim bubble As HelpBubble = NewBubble()
        bubble.SetHelpLines(btn, New String() {"help"})
        bubble.SetHelpLines(box, New String() {"help"})
        ShowAndWait(bubble, "shown")
        Dim balloonForm As Form = Balloon()
        bubble.Dispose()
        ' Disposing the bubble disposes every control it was given help for, even ones never
        ' placed on a form, and the balloon window with them.
        Assert.True(btn.IsDisposed)
        Assert.True(box.IsDisposed)
        Assert.True(balloonForm.IsDisposed)
    End Sub
End Class
