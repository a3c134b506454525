Imports LorveTor.Graphics

''' <summary>
''' The rules the jobs rest on: layout width, placement, parsing, errors, clicks, hover, fading and
''' moves.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub WrapWidthIsChosenFromTheTextLength()
        Using bubble As HelpBubble = NewBubble()
            ' Each pair is a word count and the expected width. Each word is five characters, so
            ' 10 words make 50 characters for about 250 px, 60 words make 300 for about 300 px,
            ' and 330 words make 1650 for about 1200 px.
            For Each wordsAndWidth As Integer() In New Integer()() {New Integer() {10, 250}, New Integer() {30, 275}, New Integer() {60, 300}, New Integer() {120, 400}, New Integer() {210, 800}, New Integer() {330, 1200}}
                ShowAndWait(bubble, String.Join("", Enumerable.Repeat("word ", wordsAndWidth(0))), New Point(10, 740))
                ' The width must land between 10 px below and 20 px above the target.
                Assert.InRange(bubble.WindowSize.Width, wordsAndWidth(1) - 10, wordsAndWidth(1) + 20)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub TalkSpotFollowsTheRoomOnScreen()
        Using bubble As HelpBubble = NewBubble()
            Dim s As Size = ShowAndWait(bubble, "near the top", New Point(300, 20)).Size
            ' Near the top edge there is no room above, so the balloon drops below the point: x is
            ' 300 - 34 and y is 20 - 5.
            Assert.Equal(New Point(266, 15), Balloon().Location)
            s = ShowAndWait(bubble, "near the right", New Point(1000, 400)).Size
            ' At x = 1000 the balloon extends leftwards, its right side 34 px past the point, and
            ' it still stands above the point.
            Assert.Equal(New Point(1000 - s.Width + 34, 400 - s.Height + 1), Balloon().Location)
            s = ShowAndWait(bubble, "in the top right", New Point(1000, 20)).Size
            ' Both rules apply together here: the balloon is right-anchored as in the previous
            ' case and dropped below as in the first.
            Assert.Equal(New Point(1000 - s.Width + 34, 15), Balloon().Location)
        End Using
    End Sub

    <Fact>
    Public Sub EntityNamesKeepTheirCase()
        Dim texts As New List(Of String)
        Using bubble As HelpBubble = NewBubble()
            AddHandler bubble.HyperLink_Clicked, Sub(s, e)
                                                     texts.Add(e.Text)
                                                     e.Handled = True
                                                 End Sub
            For Each entity As String In New String() {"&Eacute;", "&eacute;", "&AElig;", "&pound;"}
                Dim b As Rectangle = ShowAndWait(bubble, "<a href=""x"">" & entity & "</a>")
                ' (24, 36) inside the balloon hits the single link word. e.Text carries the entity
                ' already decoded.
                Click(New Point(b.Left + 24, b.Top + 36))
            Next
        End Using
        ' Entity names match case-sensitively, so Eacute and eacute give different letters.
        Assert.Equal(New String() {"É", "é", "Æ", "£"}, texts)
    End Sub

    <Fact>
    Public Sub UnquotedAndBareAttributesAreRead()
        Dim said As String = ""
        Using bubble As HelpBubble = NewBubble()
            AddHandler bubble.Control_Clicked, Sub(s, e) said = e.Name & "|" & e.Value & "|" & e.Checked
            ' Capitalised tags and attribute names, unquoted values and the bare CHECKED attribute
            ' must all parse. The green pixels prove COLOR=#00ff00 was applied.
            Dim b As Rectangle = ShowAndWait(bubble, "<INPUT TYPE=checkbox NAME=agree VALUE=yes CHECKED><FONT COLOR=#00ff00 SIZE=14>GREEN</FONT>")
            Using shot As Bitmap = Capture(b)
                Assert.True(Has(shot, Function(c) c.G > 200 AndAlso c.R < 80 AndAlso c.B < 80))
            End Using
            Click(New Point(b.Left + 31, b.Top + 36))
        End Using
        ' The input starts checked, so the click toggles it and reports False.
        Assert.Equal("agree|yes|False", said)
    End Sub

    <Fact>
    Public Sub OuterStylesOutlastFontAndInputAndLinesTakeTheirTallestWord()
        Using bubble As HelpBubble = NewBubble()
            Dim size As Func(Of String, Size) = Function(t) ShowAndWait(bubble, t).Size
            ' Closing font must restore the bold that was open around it, so the W run is bold in
            ' both strings and the sizes match.
            Assert.Equal(size("<b>x</b><b>WWWWWWWWWW</b>"), size("<b><font color=red>x</font>WWWWWWWWWW</b>"))
            ' An input inside b must not carry bold past the closing b tag, so the W run is plain
            ' in both strings.
            Assert.Equal(size("<b>x</b><input type=checkbox name=a value=1>WWWWWWWWWW"), size("<b>x<input type=checkbox name=a value=1></b>WWWWWWWWWW"))
            ' A line is as tall as its tallest word wherever that word stands, so moving BIG
            ' within the first line leaves the size unchanged.
            Assert.Equal(size("small <font size=28>BIG</font><br>small"), size("<font size=28>BIG</font> small<br>small"))
        End Using
    End Sub

    <Fact>
    Public Sub MalformedHtmlRaisesErrorTrapAndShowsNothing()
        Dim messages As New List(Of String)
        Using bubble As HelpBubble = NewBubble()
            AddHandler bubble.ErrorTrap, Sub(s, e) messages.Add(e.Message)
            bubble.InitialDelay = 1
            bubble.Show(New Point(300, 400), "<b>left open", "", True)
            ' One string leaves b open and the other gives a font size that is not a number. Each
            ' raises ErrorTrap once, and no balloon appears.
            bubble.Show(New Point(300, 400), "<font size=big>x</font>", "", True)
            Pump(300)
            Assert.False(BalloonShown())
        End Using
        Assert.Equal(2, messages.Count)
        ' Every message must carry some text.
        Assert.All(messages, Sub(m) Assert.False(String.IsNullOrEmpty(m)))
    End Sub

    <Fact>
    Public Sub CheckingARadioClearsTheOthers()
        Dim checks As New List(Of Boolean)
        Using bubble As HelpBubble = NewBubble()
            AddHandler bubble.Control_Clicked, Sub(s, e) checks.Add(e.Checked)
            Dim b As Rectangle = ShowAndWait(bubble, "<input type=radio name=r value=a><input type=radio name=r value=b>")
            ' Radio a is clicked at 31 px and b at 50 px. A click on a radio always reports
            ' checked and never toggles it off.
            Click(New Point(b.Left + 31, b.Top + 36))
            Click(New Point(b.Left + 50, b.Top + 36))
            ' a was cleared by checking b, so clicking it checks it again.
            Click(New Point(b.Left + 31, b.Top + 36))
        End Using
        Assert.Equal(New Boolean() {True, True, True}, checks)
    End Sub

    <Fact>
    Public Sub DefaultButtonsCombineRightToLeft()
        Dim said As New List(Of String)
        Using bubble As HelpBubble = NewBubble()
            AddHandler bubble.CloseButton_Clicked, Sub(s, e) said.Add("close")
            AddHandler bubble.QuestionButton_Clicked, Sub(s, e) said.Add("question")
            AddHandler bubble.InfoButton_Clicked, Sub(s, e) said.Add("info")
            bubble.DefaultButton = DefaultButtons.Close Or DefaultButtons.Question Or DefaultButtons.Info
            Dim b As Rectangle = ShowAndWait(bubble, "buttons")
            ' The three buttons sit 18 px apart from the right edge: close at 26, question at 44
            ' and info at 62.
            For Each x As Integer In New Integer() {26, 44, 62}
                Click(New Point(b.Right - x, b.Top + 27))
            Next
            ' Without Close, the others shift right into its place, so 26 hits question, 44 hits
            ' info and 62 hits nothing. That is why only five events are expected.
            bubble.DefaultButton = DefaultButtons.Question Or DefaultButtons.Info
            b = ShowAndWait(bubble, "buttons")
            For Each x As Integer In New Integer() {26, 44, 62}
                Click(New Point(b.Right - x, b.Top + 27))
            Next
        End Using
        Assert.Equal(New String() {"close", "question", "info", "question", "info"}, said)
    End Sub

    <Fact>
    Public Sub LeavingBeforeTheDelayCancelsTheBalloon()
        Dim btn As New Button With {.Location = New Point(50, 150), .Size = New Size(80, 30)}
        Using bubble As HelpBubble = NewBubble(), frm As Form = NewForm(btn)
            bubble.InitialDelay = 600
            bubble.SetHelpLines(btn, New String() {"help"})
            MouseTo(btn.PointToScreen(New Point(10, 10)))
            ' The mouse leaves at 200 ms, before the 600 ms InitialDelay ends, and 1200 ms later
            ' nothing has shown.
            Pump(200)
            MouseTo(Parked)
            Pump(1200)
            Assert.False(BalloonShown())
        End Using
    End Sub

    <Fact>
    Public Sub HoverShowsNothingWhenDisabledInactiveOrPersistent()
        Dim btn As New Button With {.Location = New Point(50, 150), .Size = New Size(80, 30)}
        Using bubble As HelpBubble = NewBubble(), frm As Form = NewForm(btn)
            bubble.InitialDelay = 1
            bubble.SetHelpLines(btn, New String() {"help"})
            Dim hover As Action = Sub()
                                      MouseTo(btn.PointToScreen(New Point(10, 10)))
                                      Pump(400)
                                      MouseTo(Parked)
                                  End Sub
            btn.Enabled = False
            ' A disabled control and an inactive bubble both ignore hover.
            hover()
            btn.Enabled = True
            bubble.Active = False
            hover()
            Assert.False(BalloonShown())

            bubble.Active = True
            Dim persistent As Point = ShowAndWait(bubble, "persistent", New Point(700, 600)).Location
            ' Hovering a control with help while a persistent balloon is up leaves that balloon in
            ' place rather than replacing it.
            hover()
            Assert.True(BalloonShown())
            Assert.Equal(persistent, Balloon().Location)
        End Using
    End Sub

    <Fact>
    Public Sub BeforeShowCancelsRewritesAndWidens()
        Dim btn As New Button With {.Location = New Point(50, 150), .Size = New Size(80, 30)}
        Using bubble As HelpBubble = NewBubble(), frm As Form = NewForm(btn)
            ' A narrow balloon first, so the widened one must grow the render buffer again.
            ShowAndWait(bubble, "narrow")
            bubble.Hide()
            bubble.DelayBeforeFadeout = 5000
            bubble.SetHelpLines(btn, New String() {"old help"})
            bubble.SetTitle(btn, "Old")
            Dim cancel As Boolean = True, newText As String = "new <b>help</b> " & String.Join(" ", Enumerable.Repeat("word", 30))
            AddHandler bubble.BeforeShow, Sub(s, e)
                                              e.Cancel = cancel
                                              e.Text = newText
                                              e.Title = "New"
                                              e.OverrideWidth = 500
                                          End Sub
            MouseTo(btn.PointToScreen(New Point(10, 10)))
            Pump(400)
            ' Cancel set in BeforeShow stops the hover show entirely.
            Assert.False(BalloonShown())
            MouseTo(Parked)

            cancel = False
            MouseTo(btn.PointToScreen(New Point(10, 10)))
            Assert.True(WaitFor(AddressOf BalloonShown))
            ' OverrideWidth 500 exceeds the computed width for this text, and the window comes out
            ' 20 px wider than the override.
            Assert.Equal(520, Balloon().Width)
            Pump(200)
            ' Dark text in a strip starting 300 px in shows that the lines wrap at the wider width
            ' and that the render buffer grew to hold them.
            Using shot As Bitmap = Capture(New Rectangle(Balloon().Left + 300, Balloon().Top + 25, 160, 30))
                Assert.True(Has(shot, Function(c) c.R < 80 AndAlso c.G < 80 AndAlso c.B < 80), "text past the earlier width")
            End Using
            ' BeforeShow's new text and title are written back to the control.
            Assert.Equal(newText, bubble.GetHelpText(btn))
            Assert.Equal("New", bubble.GetTitle(btn))
        End Using
    End Sub

    <Fact>
    Public Sub FadeoutTimeOfOneHidesAtOnce()
        Using bubble As HelpBubble = NewBubble()
            bubble.InitialDelay = 1
            bubble.DelayBeforeFadeout = 200
            bubble.FadeoutTime = 1
            bubble.Show(New Point(300, 400), "gone", "", False)
            Assert.True(WaitFor(AddressOf BalloonShown))
            ' With FadeoutTime 1 no partly transparent frame is ever seen: the window goes
            ' straight from opaque to hidden.
            Assert.False(WaitFor(Function() Balloon().Opacity > 0 AndAlso Balloon().Opacity < 1, 1000))
            Assert.False(Balloon().Visible)
        End Using
    End Sub

    <Fact>
    Public Sub OwnerMoveHidesACornerPlacedBalloonUnlessParentMovedHandlesIt()
        Dim btn As New Button With {.Location = New Point(50, 150)}
        Using bubble As HelpBubble = NewBubble(), frm As Form = NewForm(btn)
            bubble.InitialDelay = 1
            bubble.DelayBeforeFadeout = 10000
            Dim handled As Boolean = True
            AddHandler bubble.ParentMoved, Sub(s, e) e.Handled = handled
            ' A TOPLEFT balloon owned by btn, with ParentMoved deciding what happens when the form
            ' moves.
            bubble.Show(btn.PointToScreen(Point.Empty), "Owned", "", False, btn, TALKPOINTS.TOPLEFT)
            Assert.True(WaitFor(AddressOf BalloonShown))
            Mouse("search --name ""test form"" windowmove %@ 150 130")
            Pump(500)
            ' Setting Handled in ParentMoved suppresses the default, so the balloon stays shown
            ' after the move.
            Assert.True(BalloonShown())

            handled = False
            Mouse("search --name ""test form"" windowmove %@ 100 100")
            ' Left to the default, a corner-placed balloon is hidden when its owner's form moves,
            ' whereas one shown at the default talk spot follows the form.
            Assert.True(WaitFor(Function() Not BalloonShown()))
        End Using
    End Sub
End Class
