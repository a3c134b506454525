''' <summary>
''' A form with a HelpBubble: hover the name box or the checkbox for help, or press Show and Hide.
''' </summary>
Module Program
    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to this field, so the handlers follow
    ''' whichever HelpBubble is assigned to it. Main assigns it once, before the form runs.
    ''' </summary>
    Private WithEvents Bubble As HelpBubble

    Sub Main()
        Dim frm As New Form With {.Text = "HelpBubble example", .ClientSize = New Size(360, 200)}
        Dim txtName As New TextBox With {.Location = New Point(20, 30), .Width = 200}
        Dim chkNews As New CheckBox With {.Text = "Send news", .Location = New Point(20, 70)}
        Dim btnShow As New Button With {.Text = "Show", .Location = New Point(20, 140)}
        Dim btnHide As New Button With {.Text = "Hide", .Location = New Point(110, 140)}
        frm.Controls.AddRange(New Control() {txtName, chkNews, btnShow, btnHide})

        Bubble = New HelpBubble
        ' DefaultButtons is a flag set. The buttons pack in from the balloon's right edge with no
        ' gap left for missing ones, so Close sits rightmost and Info next to it.
        Bubble.DefaultButton = DefaultButtons.Close Or DefaultButtons.Info
        Bubble.SetTitle(txtName, "Name")
        Bubble.SetHelpLines(txtName, New String() {"Type your <b>full name</b>, as on your card.", "See <a href=""names.htm"">name rules</a>."})
        Bubble.SetTitle(chkNews, "News")
        Bubble.SetHelpLines(chkNews, New String() {"<input type=checkbox name=weekly value=yes> <b>Weekly</b> as well"})
        ' The True flag keeps this balloon up until Hide is pressed instead of letting it fade,
        ' and btnShow as owner makes it follow the form when the form moves. The point is the top
        ' centre of the button in screen coordinates.
        AddHandler btnShow.Click, Sub() Bubble.Show(btnShow.PointToScreen(New Point(btnShow.Width \ 2, 0)), "Press <b>Hide</b> to close. See <a href=""names.htm"">name rules</a>.<br><input type=checkbox name=remember value=yes> Remember me", "Persistent", True, btnShow)
        AddHandler btnHide.Click, Sub() Bubble.Hide()
        Application.Run(frm)
    End Sub

    ''' <summary>
    ''' Handled is left False, so after this logs the click the component goes on to open the link
    ''' with Help.ShowHelp.
    ''' </summary>
    Private Sub Bubble_HyperLink_Clicked(ByVal sender As Object, ByVal e As HelpBubbleEventArgs) Handles Bubble.HyperLink_Clicked
        Console.WriteLine("HyperLink_Clicked: " & e.HRef)
    End Sub

    Private Sub Bubble_Control_Clicked(ByVal sender As Object, ByVal e As HelpBubbleControlEventArgs) Handles Bubble.Control_Clicked
        Console.WriteLine("Control_Clicked: " & e.Type & " " & e.Name & "=" & e.Value & " checked " & e.Checked)
    End Sub

    Private Sub Bubble_CloseButton_Clicked(ByVal sender As Object, ByVal e As EventArgs) Handles Bubble.CloseButton_Clicked
        Console.WriteLine("CloseButton_Clicked")
    End Sub

    Private Sub Bubble_InfoButton_Clicked(ByVal sender As Object, ByVal e As EventArgs) Handles Bubble.InfoButton_Clicked
        Console.WriteLine("InfoButton_Clicked")
    End Sub

    Private Sub Bubble_QuestionButton_Clicked(ByVal sender As Object, ByVal e As EventArgs) Handles Bubble.QuestionButton_Clicked
        Console.WriteLine("QuestionButton_Clicked")
    End Sub

    ''' <summary>
    ''' Malformed help HTML, such as an unclosed tag or a font size that is not a number, ends here,
    ''' and no balloon is shown for it.
    ''' </summary>
    Private Sub Bubble_ErrorTrap(ByVal sender As Object, ByVal e As HelpBubbleErrorEventArgs) Handles Bubble.ErrorTrap
        Console.WriteLine("ErrorTrap: " & e.Message)
    End Sub
End Module
