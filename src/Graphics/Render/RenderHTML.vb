Option Strict On
Imports System.IO
Imports System.Xml
Imports System.Drawing
Imports LorveTor.Graphics
Imports LorveTor.Graphics.Render

Imports System.Text.RegularExpressions
Imports System.Collections.Specialized


Namespace Graphics.Render
    ''' <summary>
    ''' Renders HTML Tags to a Graphics object
    ''' Wraps the HTMLFormat class to make it easier to use in the HelpBubble class.  It contains 
    ''' a collection of different text objects that use the HTMLFormat class of data
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class RenderHTML
        Private _htmlText As String                                 ' The HTML Text code to be decoded
        ''' <summary>
        ''' Current formatting while parsing. GetSingleLineWidth also overwrites it.
        ''' </summary>
        Private tf As HTML.HTMLFormat                                   ' The format of the html text
        ''' <summary>
        ''' Holds HTMLFormat items in document order; the Collection is 1-based.
        ''' </summary>
        Private TextRenderCol As New Collection                     ' Holds a collection of HTMLFormat objects.  
        ''' <summary>
        ''' Built on the first entity lookup.
        ''' </summary>
        Private HTMLHexCharCol As StringDictionary ' Holds the names and hex values for HTML characters - Only initialize if needed
        Private _font As Font
        Private _foreColor As Color
        ''' <summary>
        ''' 60 stops, indexes 0 to 59.
        ''' </summary>
        Private TabPositions(59) As Integer                          'HTML recognizes Tabs as XX pixels, as opposed to spaces

        ''' <summary>
        ''' Constructor - requires a text string to initialize the object
        ''' </summary>
        ''' <param name="Text">String to be used in the class</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Text As String, ByVal defaultFont As Font, ByVal defaultFontColor As Color)
            ' Set tabs
            Common.RegionHandler.Clear()
            ' Stops are 0, 20, 40 … 1180 pixels. The tab code indexes this array by X \ 20 + 1.
            For loopCnt As Integer = 0 To TabPositions.Length - 1
                ' Set Tabs for 1/4 of an inch
                TabPositions(loopCnt) = loopCnt * 20
            Next

            ' Font and colour must be set before processHTMLText, because every HTMLFormat it
            ' creates starts from them.
            _font = defaultFont
            _foreColor = defaultFontColor

            ' The order below matters. Tags are lower-cased and br, hr and input made
            ' self-closing, then unquoted attribute values are quoted, so that the XML reader can
            ' parse the result.
            Dim sb As New System.Text.StringBuilder(Text)

            'Replace Line Feeds or Returns with a space
            'Replace two spaces with one
            sb.Replace(vbCrLf, " ")
            ' StringBuilder.Replace does not rescan its own output, so three or four spaces become
            ' two. Only CR LF pairs are replaced; a lone CR or LF stays.
            sb.Replace("  ", " ")

            'Make tags lower case
            LowerCaseHTMLTags(sb)

            'Clean Up HTML in case it is garbage
            CleanHTML(sb)


            ' Empty text leaves the collection empty, and layout then returns the minimum size.
            _htmlText = sb.ToString

            'Break up HTML text to the TextRenderCol as a collection of HTMLFormat objects
            processHTMLText()
        End Sub

        ''' <summary>
        ''' Paints the background and text onto g, then clips g to the bubble rectangle. Width is
        ''' the wrap width, passed down as MaxWidth.
        ''' </summary>
        Public Sub RenderText(ByRef g As System.Drawing.Graphics, ByVal FillColor1 As Color, ByVal FillColor2 As Color, ByVal Gradient As Drawing2D.LinearGradientMode, ByVal TitleFontSize As Integer, ByVal TitleWidth As Integer, ByVal Width As Integer, ByVal ForceOverrideWidth As Boolean, ByVal defaultFont As Font, ByVal defaultFontColor As Color)
            ' Draws the text to the Canvas so the size of the window can be fully known
            Dim rectDraw As System.Drawing.Rectangle

            ' Setting these here does not restyle items already parsed; those took their defaults
            ' from the constructor arguments.
            Font = defaultFont
            ForeColor = defaultFontColor


            ' (HTML Text Renderer) - Calculates the size of the text area and fonts
            g.Clear(FillColor1)

            ' A gradient needs its rectangle before anything is drawn. So the text is laid out
            ' once without drawing to get the size, the gradient is filled, and the text is laid
            ' out again with drawing on. The rectangle width is always at least 90.
            If Not (FillColor1.Equals(FillColor2)) Then
                ' Create a gradient brush to the required size
                rectDraw = DrawTextToCanvas(g, Width, False, TitleFontSize, TitleWidth, ForceOverrideWidth)
                Dim lgBrush As New System.Drawing.Drawing2D.LinearGradientBrush(rectDraw, FillColor1, FillColor2, Gradient)
                g.FillRectangle(lgBrush, rectDraw)
                lgBrush.Dispose()

                ' Redraw the text to the canvase
                rectDraw = DrawTextToCanvas(g, Width, True, TitleFontSize, TitleWidth, ForceOverrideWidth)
                g.SetClip(rectDraw)
            Else
                ' Redraw the text to the canvase
                rectDraw = DrawTextToCanvas(g, Width, True, TitleFontSize, TitleWidth, ForceOverrideWidth)
                g.SetClip(rectDraw)
            End If
        End Sub

        ' Make Font Private with Getter/Setter Properties
        Public Property Font() As Font
            Get
                Return _font
            End Get
            Set(ByVal Value As Font)
                _font = Value
            End Set
        End Property

        Public Property ForeColor() As Color
            Get
                Return _foreColor
            End Get
            Set(ByVal Value As Color)
                _foreColor = Value
            End Set
        End Property

        ' <summary>
        ' Draws the text to the Canvas object, which can be used to decide the size of the output window.
        ' It can also be used to draw to a window
        ' </summary>
        ' <param name="g">System.Drawing.Graphics object to draw to</param>
        ' <param name="MaxWidth">The maximum width of the Help Window</param>
        ' <param name="RenderText">True if the text should be drawn, or False to just calculate the size</param>
        ' <param name="TitleFontSize">Font Size of the Title element object</param>
        ' <param name="Titlewidth">Pixel width needed for the title (set to 0 if there is no title)</param>
        ' <param name="ForceOverrideWidth">Override the MaxWidth parameter if true</param>
        ' <returns>Size needed of the text that was rendered</returns>
        ' <remarks></remarks>
        Private Function DrawTextToCanvas(ByVal g As System.Drawing.Graphics, ByVal MaxWidth As Integer, ByVal RenderText As Boolean, ByVal TitleFontSize As Integer, ByVal Titlewidth As Integer, ByVal ForceOverrideWidth As Boolean) As Rectangle

            ' Lays out every item in TextRenderCol left to right, wraps at MaxWidth, and returns
            ' the bubble rectangle. With RenderText False it only measures, but hr lines are
            ' still painted.
            Dim currentHTMLFormat As HTML.HTMLFormat
            Dim maxHeight As Integer
            Dim showFont As System.Drawing.Font
            Dim fontColor As SolidBrush
            Dim cursorLoc As PointF
            Dim lineHeight As Integer
            Dim CustRects As CustomRects
            Dim textArray() As String
            Dim countObj As Integer
            Dim textSize As New Drawing.SizeF
            Dim loopCount As Integer
            Dim widthX As Single
            Dim TitleFontHeight As Single
            Dim sf As StringFormat
            Dim RegionRLCnt As Integer

            ' Holds the largest height of that row of text
            maxHeight = 0

            CustRects = New CustomRects
            lineHeight = 0

            ' The title font size counts toward the top offset only when there is a title.
            If Titlewidth > 0 Then
                TitleFontHeight = TitleFontSize
            Else
                TitleFontHeight = 0
            End If

            If ForceOverrideWidth Then
                ' When forced, widthX starts at MaxWidth. Otherwise it starts at 0 and grows to
                ' the widest line reached.
                widthX = MaxWidth
            End If

            ' Initial pixels from the top and left of the bubble
            cursorLoc = New PointF(5, TitleFontHeight + 30)

            sf = StringFormat.GenericTypographic
            'The following StringFormatFlags keep the full glyph extent and measure trailing spaces
            sf.FormatFlags = StringFormatFlags.FitBlackBox Or StringFormatFlags.MeasureTrailingSpaces

            ' TextRenderCol is a 1-based Collection.
            For countObj = 1 To TextRenderCol.Count

                currentHTMLFormat = DirectCast(TextRenderCol.Item(countObj), HTML.HTMLFormat)

                ' Get the correct font type
                showFont = currentHTMLFormat.GetFont
                ' fontColor starts as Nothing, so the first item always creates a brush.
                If fontColor Is Nothing OrElse Not fontColor.Color.Equals(currentHTMLFormat.ForeColor) Then
                    ' Load the color only as needed
                    If fontColor IsNot Nothing Then fontColor.Dispose()
                    fontColor = New SolidBrush(currentHTMLFormat.ForeColor)
                End If

                'Split the words in the string
                If Not currentHTMLFormat.Text = String.Empty Then
                    ' "/tab/" is what the tab entity maps to in the character table, so a tab
                    ' reference reaches layout as an item of its own.
                    If currentHTMLFormat.Text = "/tab/" Then
                        textArray = Nothing
                        ' Jumps to the next 20-pixel stop past the cursor. Example: X = 45 gives
                        ' 45 \ 20 + 1 = 3, so X becomes 60. X = 59 also gives 60, so a tab always
                        ' moves at least one pixel. The index stays inside the 60 entries only
                        ' while X is below 1180.
                        cursorLoc.X = TabPositions(CInt(cursorLoc.X) \ 20 + 1)   ' 1/4 inch in pixels
                    Else
                        Dim strWithSpaces As String
                        strWithSpaces = currentHTMLFormat.Text
                        ' Each space becomes "  ." and the split is on " .", so every word keeps
                        ' its own trailing space and is measured with it. Example: "a b" becomes
                        ' "a  .b" and splits into "a " and "b".
                        strWithSpaces = strWithSpaces.Replace(" ", "  .")
                        textArray = Split(strWithSpaces, " .", -1, CompareMethod.Binary)
                    End If
                Else
                    textArray = Nothing
                End If

                If Not textArray Is Nothing Then
                    ' Loop throught text to process open and close TextFormat elements
                    For loopCount = 0 To textArray.Length - 1

                        ' Collapse Word Spaces "  ." to remove the characters and just collapse all the spaces
                        If textArray(loopCount) = "." Then
                            textArray(loopCount) = [String].Empty
                        End If

                        'Get the Text Width for Chars and Words
                        textSize = CustRects.GetTextWidthF(g, textArray(loopCount), currentHTMLFormat.GetFont)

                        ' Find the max Font Size and set is as the basis for the Hight
                        If showFont.Size > lineHeight Then
                            ' Font.Size is in the font's unit, points by default, so this is only
                            ' a starting height until a measured text height replaces it.
                            lineHeight = CInt(showFont.Size)
                        End If

                        ' Render HyperLinks as Blue, underline fonts
                        If RenderText AndAlso currentHTMLFormat.HyperLink.IsValid Then
                            ' Assigning Underline replaces the whole style, so bold, italic or
                            ' strikeout on link text are not drawn.
                            currentHTMLFormat.Style = FontStyle.Underline
                            ' The colour goes onto the shared brush. The next item replaces that
                            ' brush only if its own colour differs from the brush colour, which
                            ' may now be blue.
                            If currentHTMLFormat.ForeColor.Equals(Color.Black) Then
                                ' Check to make sure the color is not black.  If so, set it to blue.
                                ' This is done on the fly to the renderer class only and is not saved
                                fontColor.Color = Color.Blue
                            Else
                                fontColor.Color = currentHTMLFormat.ForeColor
                            End If
                            showFont = currentHTMLFormat.GetFont
                        End If

                        If textSize.Width > 0 Then

                            ' If the text is long then wrap it to the next line, 20 for margin - 14 for possible check box width
                            ' Always allow it if it is the first word or an input type (radio button or checkbox)
                            If (textSize.Width + cursorLoc.X + CInt(IIf(currentHTMLFormat.IsInputType, 14, 0)) < MaxWidth - 20 AndAlso Not currentHTMLFormat.LineBreak) AndAlso Not currentHTMLFormat.Line Then
                                ' Wrap Lines and Text

                                If currentHTMLFormat.IsInputType Then
                                    ' Add Radio and CheckBox Controls to the buddy control

                                    ' Get the current location and the next spot for the radio/check button

                                    Dim bounds As Rectangle = New Rectangle(CInt(cursorLoc.X + 5), CInt(cursorLoc.Y - lineHeight / 2 + lineHeight / 2), 14, 14)
                                    Dim c As ButtonState

                                    If currentHTMLFormat.InputType.Checked Then
                                        c = ButtonState.Checked
                                    Else
                                        c = ButtonState.Normal
                                    End If

                                    ' Load Object with bounds
                                    currentHTMLFormat.InputType.Bounds = bounds

                                    Select Case currentHTMLFormat.InputType.Type.ToLower
                                        Case "checkbox"
                                            If RenderText Then ControlPaint.DrawCheckBox(g, bounds, c)
                                            ' 19 covers the 5-pixel gap and the 14-pixel box. A
                                            ' type other than checkbox or radio draws nothing and
                                            ' leaves the cursor where it is.
                                            cursorLoc.X = cursorLoc.X + 19

                                        Case "radio"
                                            If RenderText Then ControlPaint.DrawRadioButton(g, bounds, c)
                                            cursorLoc.X = cursorLoc.X + 19
                                    End Select

                                    ' Add the control to the RegionHandler's List Object
                                    Dim buddy As New Control
                                    buddy.Name = currentHTMLFormat.InputType.Name
                                    buddy.Text = currentHTMLFormat.InputType.Value
                                    buddy.Tag = currentHTMLFormat
                                    ' The click region is registered 15 pixels to the right of the
                                    ' drawn box.
                                    bounds.X = bounds.X + 15
                                    ' Regions are added only on the drawing pass, so the sizing
                                    ' pass in the gradient branch registers nothing. The handler
                                    ' is cleared only in the constructor.
                                    If RenderText Then Common.RegionHandler.Add(New Region(bounds), buddy)

                                    If cursorLoc.X > widthX Then widthX = cursorLoc.X

                                    If textSize.Height > lineHeight Then
                                        lineHeight = CInt(textSize.Height)
                                    End If
                                Else
                                    ' Draw the word and advance the cursor length

                                    ' Save Line Height
                                    If lineHeight > maxHeight Then maxHeight = lineHeight

                                    If RenderText Then g.DrawString(textArray(loopCount), currentHTMLFormat.GetFont, fontColor, cursorLoc, sf)

                                    cursorLoc.X = cursorLoc.X + textSize.Width

                                    ' Save the highest X coordinate (avoid last lines that are not equal to Max Width)
                                    If cursorLoc.X > widthX Then widthX = cursorLoc.X

                                    If textSize.Height > lineHeight Then
                                        ' lineHeight is the tallest word on the line so far. Text
                                        ' lines get 2 pixels of spacing below the measured height.
                                        lineHeight = CInt(textSize.Height) + 2
                                    End If
                                End If

                            Else
                                If textSize.Height > lineHeight Then
                                    lineHeight = CInt(textSize.Height)
                                End If

                                ' The length needed for this word will not fit - wrap it to the next line
                                cursorLoc.X = 5
                                ' Wrapping moves down by the tallest height seen on the line,
                                ' which already includes the word being wrapped.
                                cursorLoc.Y = cursorLoc.Y + lineHeight

                                ' Move cursor down more if it's a line
                                If currentHTMLFormat.Line Then cursorLoc.Y = cursorLoc.Y + 5
                                ' The wrapped item opens the next line, so its height starts that
                                ' line's tallest.
                                lineHeight = CInt(textSize.Height) + 2

                                If Not currentHTMLFormat.LineBreak And Not currentHTMLFormat.Line And Not currentHTMLFormat.IsInputType Then
                                    If RenderText Then g.DrawString(textArray(loopCount), currentHTMLFormat.GetFont, fontColor, cursorLoc, sf)
                                    cursorLoc.X = cursorLoc.X + textSize.Width

                                    ' Save the highest X coordinate (avoid last lines that are not equal to Max Width)
                                    If cursorLoc.X > widthX Then widthX = cursorLoc.X
                                ElseIf currentHTMLFormat.Line Then
                                    ' Draw a line
                                    Using linePen As New Pen(currentHTMLFormat.ForeColor, 1)
                                        g.DrawLine(linePen, cursorLoc.X - 5, cursorLoc.Y, cursorLoc.X + MaxWidth, cursorLoc.Y)
                                    End Using
                                    cursorLoc.Y = cursorLoc.Y + 5
                                    cursorLoc.X = 5
                                ElseIf currentHTMLFormat.IsInputType Then

                                    ' CheckBox Lines and Text
                                    ' Add Radio and CheckBox Controls to the buddy control
                                    cursorLoc.Y = cursorLoc.Y + 2

                                    ' Get the current location and the next spot for the checkbox
                                    Dim bounds As Rectangle = New Rectangle(CInt(cursorLoc.X), CInt(cursorLoc.Y - 5 + lineHeight / 2), 14, 14)
                                    Dim c As ButtonState

                                    If currentHTMLFormat.InputType.Checked Then
                                        c = ButtonState.Checked
                                    Else
                                        c = ButtonState.Normal
                                    End If

                                    ' Load Object with bounds
                                    currentHTMLFormat.InputType.Bounds = bounds

                                    ' A radio type gets a radio button, any other type a checkbox.
                                    If RenderText AndAlso currentHTMLFormat.InputType.Type.ToLower = "radio" Then
                                        ControlPaint.DrawRadioButton(g, bounds, c)
                                    ElseIf RenderText Then
                                        ControlPaint.DrawCheckBox(g, bounds, c)
                                    End If
                                    cursorLoc.X = cursorLoc.X + 14

                                    ' Add the control to the RegionHandler's List Object
                                    Dim buddy As New Control
                                    buddy.Name = currentHTMLFormat.InputType.Name
                                    buddy.Text = currentHTMLFormat.InputType.Value
                                    buddy.Tag = currentHTMLFormat
                                    bounds.X = bounds.X + 15
                                    If RenderText Then Common.RegionHandler.Add(New Region(bounds), buddy)
                                End If
                            End If
                        End If

                        If maxHeight = 0 Then
                            maxHeight = lineHeight
                        ElseIf lineHeight > maxHeight Then
                            maxHeight = lineHeight
                        End If

                        ' Add to region buddy - buddy then has all the bound Region objects matched to the controls
                        ' This is used to trap what region you have clicked on.
                        If currentHTMLFormat.HyperLink.IsValid Then
                            Dim sizeOfSpace As Integer
                            sizeOfSpace = CustRects.GetSpaceWidth(g, currentHTMLFormat.GetFont)

                            ' Create Reaction region to Add to RegionBuddy - Make it wide enough to capture all words
                            Dim regionBounds As New Rectangle(CInt(cursorLoc.X - textSize.Width + 15 - sizeOfSpace), CInt(cursorLoc.Y), CInt(textSize.Width) + sizeOfSpace, CInt(textSize.Height))
                            RegionRLCnt += 1
                            Dim buddy As New Control
                            buddy.Name = textArray(loopCount) & "~" & RegionRLCnt.ToString   ' Need a unique identifier because the control names are only added if field is checked
                            buddy.Text = textArray(loopCount)
                            buddy.Tag = currentHTMLFormat

                            If RenderText Then Common.RegionHandler.Add(New Region(regionBounds), buddy)

                        End If
                    Next ' Process next HTML tag
                End If
            Next

            ' Dispose unused objectst
            sf.Dispose()
            If fontColor IsNot Nothing Then fontColor.Dispose()

            Dim rectBorder As Rectangle

            ' If NO TITLE, then just leave the border empty
            If Titlewidth = 0 Then
                ' With no title, 8 is used as the bottom padding in the height below.
                TitleFontSize = 8

            ElseIf Titlewidth + 10 > widthX And Not ForceOverrideWidth Then
                ' Otherwise, find out if the title is bigger than the widthX - add 15 for padding to top-left corner of title and 15 for bottom right of the title
                widthX = Titlewidth + 15
            End If

            ' Check to see how wide it comes back (Always set it to at least 50 minimum)
            If widthX < 50 Then widthX = 50

            ' The widthX always comes back 20 pixels greater (10 pixels for margins on left and right - so we chop of the 20 pixels here!
            If ForceOverrideWidth Then
                ' When forced, the 20-pixel margin is taken back off. Example: MaxWidth 300 with
                ' no wider line gives widthX 280 and a bubble 320 wide.
                widthX = widthX - 20
            End If

            ' Width is widthX plus 40. Height is the last line's Y plus the tallest height, plus
            ' 15 and the title size. Example: widthX 200, Y 150, maxHeight 16 and title size 12
            ' give 240 by 193. When not forced, a title widens widthX only when Titlewidth + 10
            ' exceeds it, and then to Titlewidth + 15. widthX is never below 50, so the width is
            ' at least 90. With no items and no title the result is 90 by 53.
            rectBorder = New Rectangle(0, 0, CInt(widthX) + 15 + 25, CInt(cursorLoc.Y) + maxHeight + 15 + TitleFontSize)
            ' 15 for initial cursor placement, 10 for bottom margins
            'Plus 20 for shadow offset

            Return rectBorder
        End Function

        ''' <summary>
        ''' Returns the summed pixel width of all items as one line, with no wrapping; an input
        ''' counts as 14. An item that throws writes "Error" to the console and adds nothing. It
        ''' reuses the tf field, leaving tf on the last item.
        ''' </summary>
        Friend Function GetSingleLineWidth(ByVal g As System.Drawing.Graphics) As Integer
            ' Sums the width needed for all text objects (input controls count as 14 pixels)
            Dim loopCount As Integer
            Dim txtSize As SizeF
            Dim count As Integer

            For loopCount = 1 To TextRenderCol.Count

                Try
                    tf = DirectCast(TextRenderCol.Item(loopCount), HTML.HTMLFormat)

                    If tf.IsInputType Then
                        count += 14
                    Else
                        txtSize = g.MeasureString(tf.Text, tf.GetFont())
                        count += CInt(txtSize.Width)
                    End If
                Catch
                    ' Can set breakpoint here if it is having problems catching fonts
                    Console.WriteLine("Error")
                End Try
            Next

            Return count
        End Function

        ''' <summary>
        ''' Looks up an entity name, given without &amp; and ;, in the character table. A name
        ''' missing from the table gives Nothing, as StringDictionary does for unknown keys.
        ''' </summary>
        Private Function ConvertHTMLEntityToString(ByVal value As String) As String
            ' Converts HTML Entity values to string values

            ' Load the dictionary object
            If HTMLHexCharCol Is Nothing Then
                HTMLHexCharCol = New System.Collections.Specialized.StringDictionary
                LoadHTMLHexCharCol()
            End If

            ' Names whose first character is A to Z are looked up with the "_" suffix.
            If value.Substring(0, 1) >= "A" AndAlso value.Substring(0, 1) <= "Z" Then
                ' If it is a capital letter, then add a _ character to make sure it is compared to a capitol letter
                ' Append a trailing _ to try and match the capital vs small letters
                Return HTMLHexCharCol(value & "_")
            Else
                ' Otherwise, no capital, Treat it as a small letter
                Return HTMLHexCharCol(value)
            End If

        End Function

        ''' <summary>
        ''' StringDictionary keys are case-insensitive, so the upper-case names carry a trailing "_"
        ''' to stay distinct from the lower-case ones. Add throws on a repeated key, so this must
        ''' run only once per dictionary; the Nothing checks before each call ensure that.
        ''' </summary>
        Private Sub LoadHTMLHexCharCol()
            ' Load the HTML Char Hex Values
            With HTMLHexCharCol
                ' nbsp maps to an ordinary space, so layout can still break the line there.
                .Add("nbsp", System.Convert.ToChar(32))
                ' tab maps to the "/tab/" marker, which layout turns into a jump to the next tab
                ' stop.
                .Add("tab", "/tab/")
                .Add("copy", "©")
                .Add("quot", System.Convert.ToChar(34))
                .Add("lt", "<")
                .Add("gt", ">")
                .Add("iexcl", System.Convert.ToChar(161))
                .Add("cent", System.Convert.ToChar(162))
                .Add("pound", System.Convert.ToChar(163))
                .Add("curren", System.Convert.ToChar(164))
                .Add("yen", System.Convert.ToChar(165))
                .Add("brvbar", System.Convert.ToChar(166))
                .Add("sect", System.Convert.ToChar(167))
                .Add("uml", System.Convert.ToChar(168))
                .Add("ordf", System.Convert.ToChar(170))
                .Add("laquo", System.Convert.ToChar(171))
                .Add("not", System.Convert.ToChar(172))
                .Add("shy", System.Convert.ToChar(173))
                .Add("reg", System.Convert.ToChar(174))
                .Add("macr", System.Convert.ToChar(175))
                .Add("deg", System.Convert.ToChar(176))
                .Add("plusmn", System.Convert.ToChar(177))
                .Add("sup2", System.Convert.ToChar(178))
                .Add("sup3", System.Convert.ToChar(179))
                .Add("acute", System.Convert.ToChar(180))
                .Add("micro", System.Convert.ToChar(181))
                .Add("para", System.Convert.ToChar(182))
                .Add("middot", System.Convert.ToChar(183))
                .Add("cedil", System.Convert.ToChar(184))
                .Add("sup1", System.Convert.ToChar(185))
                .Add("ordm", System.Convert.ToChar(186))
                .Add("raquo", System.Convert.ToChar(187))
                .Add("frac14", System.Convert.ToChar(188))
                .Add("frac12", System.Convert.ToChar(189))
                .Add("frac34", System.Convert.ToChar(190))
                .Add("iquest", System.Convert.ToChar(191))
                .Add("Agrave_", System.Convert.ToChar(192))
                .Add("Aacute_", System.Convert.ToChar(193))
                .Add("Acirc_", System.Convert.ToChar(194))
                .Add("Atilde_", System.Convert.ToChar(195))
                .Add("Auml_", System.Convert.ToChar(196))
                .Add("Aring_", System.Convert.ToChar(197))
                .Add("AElig_", System.Convert.ToChar(198))
                .Add("Ccedil_", System.Convert.ToChar(199))
                .Add("Egrave_", System.Convert.ToChar(200))
                .Add("Eacute_", System.Convert.ToChar(201))
                .Add("Ecirc_", System.Convert.ToChar(202))
                .Add("Euml_", System.Convert.ToChar(203))
                .Add("Igrave_", System.Convert.ToChar(204))
                .Add("Iacute_", System.Convert.ToChar(205))
                .Add("Icirc_", System.Convert.ToChar(206))
                .Add("Iuml_", System.Convert.ToChar(207))
                .Add("ETH_", System.Convert.ToChar(208))
                .Add("Ntilde_", System.Convert.ToChar(209))
                .Add("Ograve_", System.Convert.ToChar(210))
                .Add("Oacute_", System.Convert.ToChar(211))
                .Add("Ocirc_", System.Convert.ToChar(212))
                .Add("Otilde_", System.Convert.ToChar(213))
                .Add("Ouml_", System.Convert.ToChar(214))
                .Add("times", System.Convert.ToChar(215))
                .Add("Oslash_", System.Convert.ToChar(216))
                .Add("Ugrave_", System.Convert.ToChar(217))
                .Add("Uacute_", System.Convert.ToChar(218))
                .Add("Ucirc_", System.Convert.ToChar(219))
                .Add("Uuml_", System.Convert.ToChar(220))
                .Add("Yacute_", System.Convert.ToChar(221))
                .Add("THORN_", System.Convert.ToChar(222))
                .Add("szlig", System.Convert.ToChar(223))
                .Add("agrave", System.Convert.ToChar(224))
                .Add("aacute", System.Convert.ToChar(225))
                .Add("acirc", System.Convert.ToChar(226))
                .Add("atilde", System.Convert.ToChar(227))
                .Add("auml", System.Convert.ToChar(228))
                .Add("aring", System.Convert.ToChar(229))
                .Add("aelig", System.Convert.ToChar(230))
                .Add("ccedil", System.Convert.ToChar(231))
                .Add("egrave", System.Convert.ToChar(232))
                .Add("eacute", System.Convert.ToChar(233))
                .Add("ecirc", System.Convert.ToChar(234))
                .Add("euml", System.Convert.ToChar(235))
                .Add("igrave", System.Convert.ToChar(236))
                .Add("iacute", System.Convert.ToChar(237))
                .Add("icirc", System.Convert.ToChar(238))
                .Add("iuml", System.Convert.ToChar(239))
                .Add("eth", System.Convert.ToChar(240))
                .Add("ntilde", System.Convert.ToChar(241))
                .Add("ograve", System.Convert.ToChar(242))
                .Add("oacute", System.Convert.ToChar(243))
                .Add("ocirc", System.Convert.ToChar(244))
                .Add("otilde", System.Convert.ToChar(245))
                .Add("ouml", System.Convert.ToChar(246))
                .Add("divide", System.Convert.ToChar(247))
                .Add("oslash", System.Convert.ToChar(248))
                .Add("ugrave", System.Convert.ToChar(249))
                .Add("uacute", System.Convert.ToChar(250))
                .Add("ucirc", System.Convert.ToChar(251))
                .Add("uuml", System.Convert.ToChar(252))
                .Add("yacute", System.Convert.ToChar(253))
                .Add("thorn", System.Convert.ToChar(254))
                .Add("yuml", System.Convert.ToChar(255))
            End With
        End Sub

        ' Test Code - This should be turned into something else
        Private Sub processHTMLText_backup()

            'Put for loop here to clear the TextRenderCol collection
            If _htmlText = String.Empty Then
                ' If no info, just exit
                Exit Sub
            End If

            Dim loop0 As Integer
            ' Process HTML Tag - Need to add <HTML> and </<HTML> tags so that the XMLReader has a valid doc to read from
            Dim reader As New StringReader("<HTML>" & _htmlText & "</HTML>")
            Dim xmlReader As New XmlTextReader(reader)
            ' Keeps the starting and stopping tags in order when processing the xml
            Dim xmlTagHolder As New Stack

            '==================== This is a virtual HTML object: tf
            ' Change tf to a virtual object that holds the current attributes of the text font that has been set in the parser
            ' When a new attribute color, bold, underline, style or italics has been set, load the current HTML virtual tage tf
            ' Perform a COPY() ~ which will create a Copy of the tf and add it to the collection object at the appropriate time
            For loop0 = 1 To TextRenderCol.Count
                TextRenderCol.Remove(1)
            Next

            Try
                ' Loop for each node in the HTML Code
                Do While xmlReader.Read

                    ' Initialize Virtual HTML object with base parameters (can be HTML.Copy() to make this less work)
                    If xmlReader.NodeType = XmlNodeType.Element AndAlso xmlReader.Name = "HTML" Then
                        tf = New HTML.HTMLFormat(Font, ForeColor)

                    ElseIf tf.LineBreak Then
                        'Handles <BR> - Add it to the collection and move on
                        CopyNewAttribute()
                        tf.Text = "<BR>"
                        TextRenderCol.Add(tf)
                        ' Initialize Virtual HTML object with base parameters (can be HTML.Copy() to make this less work)
                        tf = New HTML.HTMLFormat(Font, ForeColor)

                    ElseIf tf.Line Then
                        'Handles <HR> - Add it to the collection and move on
                        CopyNewAttribute()
                        tf.Text = "<HR>"
                        TextRenderCol.Add(tf)
                        ' Initialize Virtual HTML object with base parameters (can be HTML.Copy() to make this less work)
                        tf = New HTML.HTMLFormat(Font, ForeColor)

                    ElseIf tf.IsInputType Then
                        'Handles <Input> for radio buttons, checkboxes, and text boxes
                        CopyNewAttribute()
                        tf.Text = "<INPUT>"
                        TextRenderCol.Add(tf)
                        ' Initialize Virtual HTML object with base parameters (can be HTML.Copy() to make this less work)
                        tf = New HTML.HTMLFormat(Font, ForeColor)

                    ElseIf xmlReader.NodeType = XmlNodeType.EntityReference AndAlso xmlReader.Name <> String.Empty Then

                        tf.Text = ConvertHTMLEntityToString(xmlReader.Name)
                        TextRenderCol.Add(tf)
                        ' Initialize Virtual HTML object with base parameters (can be HTML.Copy() to make this less work)
                        tf = New HTML.HTMLFormat(Font, ForeColor)

                    ElseIf xmlReader.NodeType = XmlNodeType.EndElement AndAlso xmlReader.Name <> String.Empty Then
                        'ignore ending tags
                        Dim fPoped As Boolean = False
                        If xmlTagHolder.Count > 0 Then
                            xmlTagHolder.Pop()

                            If xmlTagHolder.Count > 0 AndAlso TypeOf xmlTagHolder.Peek IsNot String Then
                                ' If the last item in the Stack is a HTML Format (like a <FONT> tag), keep the same virtual object
                                fPoped = True
                            End If

                            If Not tf.Text = String.Empty Then
                                TextRenderCol.Add(tf)

                                If Not fPoped Then
                                    ' Initialize Virtual HTML object with base parameters (can be HTML.Copy() to make this less work)
                                    tf = New HTML.HTMLFormat(Font, ForeColor)
                                Else
                                    ' Reset the Text string and continue on the same virtual HTML object
                                    ' This should keep fontsize the same while twiddling with bold and font type that doesn't increase fontsize
                                    tf.Text = String.Empty
                                End If

                            End If
                        ElseIf xmlReader.Name <> "HTML" Then
                            ' Add when the tag stack is empty - there are no open attributes
                            TextRenderCol.Add(tf)
                            ' Initialize Virtual HTML object with base parameters (can be HTML.Copy() to make this less work)
                            tf = New HTML.HTMLFormat(Font, ForeColor)
                        End If

                    ElseIf xmlReader.NodeType = XmlNodeType.EndEntity AndAlso xmlReader.Name = "HTML" Then
                        'ignore ending tags

                        If xmlTagHolder.Count > 0 Then
                            Dim sb As New System.Text.StringBuilder
                            For Each o As Object In xmlTagHolder
                                sb.Append(o)
                                sb.Append(", ")
                            Next
                            sb.Remove(sb.Length - 2, 2)
                            Throw New FormatException("One or more HTML tags are not properly closed.  Tags still open: " & sb.ToString)
                        End If
                    End If


                    If xmlReader.NodeType = XmlNodeType.Text AndAlso xmlReader.Value <> String.Empty Then
                        'ignore all white space (and text outside HTML tags)
                        ' ELSE - The String it outsidt the tag body, it has to be printed, so save the string data to the virtual object
                        tf.Text = tf.Text & xmlReader.Value

                        If 0 = xmlTagHolder.Count AndAlso Not (tf.Text = [String].Empty) Then
                            ' If there is no open HTML tag, then copy it to the printable string
                            ' Setup the resulting text object with an identical attributes
                            CopyNewAttribute()

                            ' Add the text to be displayed on the object to the collection
                            TextRenderCol.Add(tf) 'Add a copy of the current object before changing the TF pointer

                            ' Initialize Virtual HTML object with base parameters (can be HTML.Copy() to make this less work)
                            tf = New HTML.HTMLFormat(Font, ForeColor)
                        End If
                    End If

                    If xmlReader.NodeType = XmlNodeType.Element AndAlso xmlReader.Name <> String.Empty Then
                        ' Check for tags here

                        If xmlReader.Name.ToLower = "font" Then
                            ' Find out what is before the colon element
                            If xmlReader.HasAttributes Then
                                ' Process any attributes with this form <TAG ATTR1="1" ATTR2="2">
                                While xmlReader.MoveToNextAttribute
                                    Select Case xmlReader.Name.ToLower
                                        Case "face"
                                            tf.FontName = xmlReader.Value
                                        Case "name"
                                            tf.FontName = xmlReader.Value
                                        Case "size"
                                            tf.FontSize = CType(xmlReader.Value, Short)
                                        Case "color"
                                            tf.FontColor = xmlReader.Value
                                    End Select
                                End While

                                xmlTagHolder.Push(tf)
                            End If
                        ElseIf xmlReader.Name.ToLower = "a" Then
                            'Look for the HREF tag
                            'Check if it has attributes
                            CopyNewAttribute()
                            xmlTagHolder.Push(xmlReader.Name.ToLower)

                            If xmlReader.HasAttributes Then
                                ' Process any attributes with this form <TAG ATTR1="1" ATTR2="2">
                                While xmlReader.MoveToNextAttribute
                                    If xmlReader.Name.ToLower = "href" Then
                                        tf.HyperLink.HRef = xmlReader.Value
                                    ElseIf xmlReader.Name.ToLower = "urn" OrElse xmlReader.Name.ToLower = "uri" OrElse xmlReader.Name.ToLower = "url" Then
                                        tf.HyperLink.HelpNameSpace = xmlReader.Value
                                    End If
                                End While
                            End If

                        ElseIf xmlReader.Name.ToLower = "input" Then
                            ' Input types can be a Radio Button, CheckBox, or Text Box object
                            If xmlReader.HasAttributes Then
                                ' Process any attributes with this form <TAG ATTR1="1" ATTR2="2">
                                tf.IsInputType = True

                                While xmlReader.MoveToNextAttribute
                                    Select Case xmlReader.Name.ToLower
                                        Case "type"
                                            tf.InputType.Type = xmlReader.Value

                                        Case "name"
                                            tf.InputType.Name = xmlReader.Value

                                        Case "value"
                                            tf.InputType.Value = xmlReader.Value

                                        Case "checked"
                                            tf.InputType.Checked = True
                                    End Select
                                End While
                            End If

                        ElseIf xmlReader.Name.ToLower = "img" Then
                            'Look for the image
                            'Check if it has attributes
                            CopyNewAttribute()

                            If xmlReader.HasAttributes Then
                                ' Process any attributes with this form <TAG ATTR1="1" ATTR2="2">
                                While xmlReader.MoveToNextAttribute
                                    If xmlReader.Name.ToLower = "src" Then
                                        tf.ImageLink.Src = xmlReader.Value
                                    End If
                                End While
                            End If

                        ElseIf xmlReader.Name.ToLower = "hr" Then
                            ' Look for the horizon Line objects
                            tf.Line = True

                            If xmlReader.HasAttributes Then
                                If xmlReader.MoveToNextAttribute AndAlso xmlReader.Name.ToLower = "color" Then
                                    tf.FontColor = xmlReader.Value
                                End If
                            End If

                        ElseIf xmlReader.Name.ToLower = "br" Then
                            ' Look for the Line Break 
                            CopyNewAttribute()

                            tf.LineBreak = True
                        ElseIf xmlReader.Name.ToLower = "b" Then
                            ' Do BOLD here
                            CopyNewAttribute()

                            tf.Style = tf.Style Xor FontStyle.Bold
                            xmlTagHolder.Push(xmlReader.Name.ToLower)
                        ElseIf xmlReader.Name.ToLower = "i" Then
                            CopyNewAttribute()

                            tf.Style = tf.Style Xor FontStyle.Italic
                            xmlTagHolder.Push(xmlReader.Name.ToLower)
                        ElseIf xmlReader.Name.ToLower = "u" Then
                            CopyNewAttribute()

                            tf.Style = tf.Style Xor FontStyle.Underline
                            xmlTagHolder.Push(xmlReader.Name.ToLower)
                        ElseIf xmlReader.Name.ToLower = "s" Then
                            CopyNewAttribute()

                            tf.Style = tf.Style Xor FontStyle.Strikeout
                            xmlTagHolder.Push(xmlReader.Name.ToLower)
                        End If
                    End If

                Loop

            Catch ex As Exception
                If ex.Source = "System.Xml" Then
                    Throw New Exception(ex.Message, ex)
                Else
                    Throw New Exception(ex.Message)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Parses _htmlText with XmlTextReader and fills TextRenderCol in document order with one
        ''' HTMLFormat per text run, entity, input, image, hr or br. tf holds the current
        ''' formatting. Each text run and entity is stored as a deep copy, so later tag changes do
        ''' not alter stored items.
        ''' </summary>
        Private Sub processHTMLText()

            'Put for loop here to clear the TextRenderCol collection
            If _htmlText = String.Empty Then
                ' If no info, just exit
                Exit Sub
            End If

            Dim loop0 As Integer
            Dim cont As LorveTor.HTML.HTMLFormat = Nothing
            ' The formatting in force before each open font tag, restored when it closes
            Dim fontHolder As New Stack

            ' Process HTML Tag - Need to add <HTML> and </<HTML> tags so that the XMLReader has a valid doc to read from
            Dim reader As New StringReader("<HTML>" & _htmlText & "</HTML>")
            Dim xmlReader As New XmlTextReader(reader)

            '==================== This is a virtual HTML object: tf
            ' Change tf to a virtual object that holds the current attributes of the text font that has been set in the parser
            ' When a new attribute color, bold, underline, style or italics has been set, load the current HTML virtual tage tf
            ' Perform a COPY() ~ which will create a Copy of the tf and add it to the collection object at the appropriate time
            For loop0 = 1 To TextRenderCol.Count
                TextRenderCol.Remove(1)
            Next

            Try
                ' Loop for each node in the HTML Code
                Do While xmlReader.Read

                    ' Initialize Virtual HTML object with base parameters (can be HTML.Copy() to make this less work)
                    If xmlReader.NodeType = XmlNodeType.Element AndAlso xmlReader.Name = "HTML" Then
                        ' tf starts from the defaults at the wrapper root, before any text node is
                        ' read.
                        tf = New HTML.HTMLFormat(Font, ForeColor)

                    ElseIf xmlReader.NodeType = XmlNodeType.EntityReference AndAlso xmlReader.Name <> String.Empty Then

                        tf.Text = ConvertHTMLEntityToString(xmlReader.Name)
                        ' CopyObject assigns a deep copy of tf to cont through ByRef.
                        CopyObject(tf, cont)
                        TextRenderCol.Add(cont)
                        tf.Text = String.Empty

                    End If

                    If xmlReader.NodeType = XmlNodeType.Text AndAlso xmlReader.Value <> String.Empty Then
                        'ignore all white space (and text outside HTML tags)
                        ' ELSE - The String it outsidt the tag body, it has to be printed, so save the string data to the virtual object
                        tf.Text = xmlReader.Value
                        CopyObject(tf, cont)
                        'Setup the resulting text object with an identical attributes
                        TextRenderCol.Add(cont)
                        tf.Text = String.Empty
                    End If

                    ' Start and end tags both pass through here, so b, i, u and s flip their style
                    ' bit on open and again on close. Nesting the same tag twice turns the style
                    ' off inside the inner one.
                    If (xmlReader.NodeType = XmlNodeType.Element Or xmlReader.NodeType = XmlNodeType.EndElement) AndAlso xmlReader.Name <> String.Empty Then
                        ' Check for tags here


                        If xmlReader.Name.ToLower = "font" Then
                            ' Find out what is before the colon element

                            If xmlReader.NodeType = XmlNodeType.EndElement Then
                                ' A closing font tag restores the formatting from before its open
                                ' tag, so outer bold, italic, underline, strikeout and links stay.
                                tf = DirectCast(fontHolder.Pop, HTML.HTMLFormat)
                            Else
                                fontHolder.Push(ObjectCopy(tf))
                                If xmlReader.HasAttributes Then
                                    ' Process any attributes with this form <TAG ATTR1="1" ATTR2="2">
                                    While xmlReader.MoveToNextAttribute
                                        Select Case xmlReader.Name.ToLower
                                            Case "face"
                                                tf.FontName = xmlReader.Value
                                            Case "name"
                                                tf.FontName = xmlReader.Value
                                            Case "size"
                                                ' A size that is not a number makes CType throw, and
                                                ' the handler below rethrows it as a plain
                                                ' Exception.
                                                tf.FontSize = CType(xmlReader.Value, Short)
                                            Case "color"
                                                tf.FontColor = xmlReader.Value

                                        End Select
                                    End While
                                End If
                            End If
                        ElseIf xmlReader.Name.ToLower = "a" Then
                            'Look for the HREF tag
                            'Check if it has attributes
                            If xmlReader.NodeType = XmlNodeType.EndElement Then
                                ' Get rid of the HyperLink Object - Return text back to normal
                                tf.HyperLink.HRef = String.Empty
                                ' Clearing both fields ends the link for the text after the
                                ' closing tag.
                                tf.HyperLink.HelpNameSpace = String.Empty
                            Else
                                If xmlReader.HasAttributes Then
                                    ' Process any attributes with this form <TAG ATTR1="1" ATTR2="2">
                                    While xmlReader.MoveToNextAttribute
                                        If xmlReader.Name.ToLower = "href" Then
                                            tf.HyperLink.HRef = xmlReader.Value
                                        ElseIf xmlReader.Name.ToLower = "urn" OrElse xmlReader.Name.ToLower = "uri" OrElse xmlReader.Name.ToLower = "url" Then
                                            tf.HyperLink.HelpNameSpace = xmlReader.Value
                                        End If
                                    End While
                                End If
                            End If
                        ElseIf xmlReader.Name.ToLower = "input" Then
                            ' Input types can be a Radio Button, CheckBox, or Text Box object
                            If tf.Text.Length > 0 Then TextRenderCol.Add(tf)

                            ' An input starts from the defaults. The formatting open before it is
                            ' kept in cont and carries on after it. An input with no attributes
                            ' adds nothing to the collection.
                            CopyObject(tf, cont)
                            tf = New HTML.HTMLFormat(Font, ForeColor)
                            If xmlReader.HasAttributes Then
                                ' Process any attributes with this form <TAG ATTR1="1" ATTR2="2">
                                While xmlReader.MoveToNextAttribute
                                    Select Case xmlReader.Name.ToLower
                                        Case "type"
                                            tf.InputType.Type = xmlReader.Value

                                        Case "name"
                                            tf.InputType.Name = xmlReader.Value

                                        Case "value"
                                            tf.InputType.Value = xmlReader.Value

                                        Case "checked"
                                            tf.InputType.Checked = True
                                    End Select
                                End While
                                ' "<INPUT>" is the text layout measures for the input.
                                tf.IsInputType = True
                                tf.Text = "<INPUT>"

                                ' Add buttons to the TextRenderCol collection
                                TextRenderCol.Add(tf)
                            End If
                            tf = cont
                        ElseIf xmlReader.Name.ToLower = "img" Then
                            'Look for the image
                            cont = New HTML.HTMLFormat(Font, ForeColor)
                            'Check if it has attributes
                            If xmlReader.HasAttributes Then
                                ' Process any attributes with this form <TAG ATTR1="1" ATTR2="2">
                                While xmlReader.MoveToNextAttribute
                                    If xmlReader.Name.ToLower = "src" Then
                                        cont.ImageLink.Src = xmlReader.Value
                                    End If
                                End While
                            End If
                            'Add image to the TextRenderCol collection
                            cont.Text = "<IMG>"
                            TextRenderCol.Add(cont)
                        ElseIf xmlReader.Name.ToLower = "hr" Then
                            ' Look for the horizon Line objects
                            cont = New HTML.HTMLFormat(Font, ForeColor)
                            cont.Line = True
                            cont.Text = "<HR>"
                            ' Only a color given as the first attribute is read.
                            If xmlReader.HasAttributes AndAlso xmlReader.MoveToNextAttribute AndAlso xmlReader.Name.ToLower = "color" Then
                                cont.FontColor = xmlReader.Value
                            End If
                            'Add line data to the TextRenderCol collection
                            TextRenderCol.Add(cont)
                        ElseIf xmlReader.Name.ToLower = "br" Then
                            ' Look for the Line Break 
                            cont = New HTML.HTMLFormat(Font, ForeColor)
                            cont.LineBreak = True
                            cont.Text = "<BR>"
                            'Add the Line 
                            TextRenderCol.Add(cont)
                        ElseIf xmlReader.Name.ToLower = "b" Then
                            ' Do BOLD here
                            tf.Style = tf.Style Xor FontStyle.Bold
                        ElseIf xmlReader.Name.ToLower = "i" Then
                            tf.Style = tf.Style Xor FontStyle.Italic
                        ElseIf xmlReader.Name.ToLower = "u" Then
                            tf.Style = tf.Style Xor FontStyle.Underline
                        ElseIf xmlReader.Name.ToLower = "s" Then
                            tf.Style = tf.Style Xor FontStyle.Strikeout
                        End If
                    End If

                Loop

            Catch ex As Exception
                ' Errors raised by System.Xml keep the original as InnerException; all others keep
                ' only the message.
                If ex.Source = "System.Xml" Then
                    Throw New Exception(ex.Message, ex)
                Else
                    Throw New Exception(ex.Message)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Replaces destination with a deep copy of source.
        ''' </summary>
        Private Sub CopyObject(ByVal source As HTML.HTMLFormat, ByRef destination As HTML.HTMLFormat)
            destination = DirectCast(ObjectCopy(source), HTML.HTMLFormat)

        End Sub

        ''' <summary>
        ''' Stores tf as it stands, then continues with a deep copy that has empty text, so the
        ''' stored item and the ongoing formatting share no state.
        ''' </summary>
        Private Sub CopyNewAttribute()
            Dim newObj As HTML.HTMLFormat = DirectCast(ObjectCopy(tf), HTML.HTMLFormat)
            TextRenderCol.Add(tf)
            tf = newObj
            tf.Text = [String].Empty
        End Sub

        ''' <summary>
        ''' BinaryFormatter needs the object and everything it references to be serializable, or
        ''' Serialize throws SerializationException. The copy is rebuilt from the stream and shares
        ''' no references with the original.
        ''' </summary>
        Private Function ObjectCopy(ByVal obj As Object) As Object
            ' Performs a deep object copy (for objects that are serializable) using 
            'Using the binary searializer
            'Serialization space
            Dim ms As New MemoryStream
            Dim sc As New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.Clone)
            Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, sc)
            Dim Obj2 As Object
            formatter.Serialize(ms, obj)

            'Reseting stream
            ms.Seek(0, SeekOrigin.Begin)

            'Deserialization Space
            Obj2 = formatter.Deserialize(ms)
            ms.Close()
            Return Obj2
        End Function

        ''' <summary>
        ''' Lower-cases every tag matching the pattern and turns br, hr and input into self-closing
        ''' XML elements.
        ''' </summary>
        Private Sub LowerCaseHTMLTags(ByVal sb As System.Text.StringBuilder)
            ' Makes all HTML tags lower case to make post processing easier later on
            Const REGEXP_HTMLTAG As String = "\<(?<tagName>[a-zA-Z0-9#= \""\'/]*)>"
            Dim sTagValue, sOriginalTag As String
            Dim rgTags As New System.Text.RegularExpressions.Regex(REGEXP_HTMLTAG, RegexOptions.Compiled Or RegexOptions.IgnoreCase Or RegexOptions.Multiline)
            Dim startLoc As Integer = 0
            Dim m As Match

            ' This method changes <BR>, <HR> and <INPUT> tags to self-closing tags to comply with XML

            m = rgTags.Match(sb.ToString, startLoc)
            ' A failed Match is never Nothing. It has Index 0 and Length 0, so a zero sum is what
            ' ends the loop. A real match always has some length, because the pattern needs both
            ' angle brackets.
            While Not m Is Nothing AndAlso m.Length + m.Index <> 0
                sTagValue = m.Groups("tagName").Value
                sOriginalTag = sTagValue
                ' br, hr and input are made self-closing because XmlTextReader throws when an
                ' element is still open at the closing wrapper tag. An empty element also gives a
                ' single Element node with no EndElement, so each of these tags yields exactly one
                ' item in processHTMLText.
                If sTagValue.ToLower = "br" Then
                    sTagValue = "br /"
                ElseIf sTagValue.Length > 1 AndAlso sTagValue.Substring(0, 2).ToLower = "hr" Then
                    ' Add trailing / to all close tags (if there are attributes in AHREF tags - add quotes and spaces as necessary
                    ' A trailing / of a self-closing hr is dropped; the append below puts it back.
                    Dim sbHR As New System.Text.StringBuilder(sTagValue.ToLower.TrimEnd("/"c, " "c))
                    ' Index 9 is the first character after "hr color=", so an unquoted value gets
                    ' quotes. For example, "hr color=red" becomes hr color="red", and then hr
                    ' color="red" / after the append below. Other hr tags are left as they are.
                    If sbHR.Length > 9 AndAlso sbHR.ToString.StartsWith("hr color=") AndAlso sbHR.Chars(9) <> ControlChars.Quote Then
                        sbHR.Insert(9, ControlChars.Quote, 1)
                        sbHR.Append(ControlChars.Quote)
                    End If
                    sbHR.Append(" /")

                    sTagValue = sbHR.ToString
                ElseIf sTagValue.Length > 4 AndAlso sTagValue.Substring(0, 5).ToLower = "input" Then
                    ' Load Input Fields - This is kind of a mess - look for <input> tag and let calling method clean up and standarize the work...
                    ' Add trailing / to all close tags (if there are attributes in AHREF tags - add quotes and spaces as necessary
                    Dim sbINPUT As New System.Text.StringBuilder
                    sbINPUT.Append("<")
                    sbINPUT.Append(sTagValue.ToLower)
                    sbINPUT.Append(">")

                    ' This just loads the base object
                    CleanSingleHTMLTag("input", sbINPUT)

                    ' Case custom replacements - make all XXX=YYY or AA_BB_CC to "AA_BB_CC"
                    sbINPUT.Replace("checked", "checked=""Y""")

                    sbINPUT.Append(" /")

                    sTagValue = sbINPUT.ToString

                End If

                ' Only replace it if there is a length (set to zero to skip replacement)
                If sTagValue.Length > 0 Then sb.Replace(sOriginalTag, sTagValue.ToLower, m.Groups("tagName").Index, m.Groups("tagName").Length)

                ' Get next valid Match
                startLoc = m.Index + m.Length
                If startLoc > sb.Length Then Exit While
                m = rgTags.Match(sb.ToString, startLoc)
            End While
        End Sub

        Private Sub ConvertHTMLCharacterEntity(ByVal sb As System.Text.StringBuilder)
            ' Looks for HTML Char Entities like &copy; &#X033; &#Haf4; or any escaped ASCII character and converts
            ' it to a recognizable ascii character.  Returns the escalpe HTML tag and values to the original string
            ' which should be converted to .NET Resources and referenced
            Const REGEXP_HTMLCHARCODE As String = "&(?<tagName>[a-zA-Z]*);"

            ' Convert characters
            Dim rgTagNames As New System.Text.RegularExpressions.Regex(REGEXP_HTMLCHARCODE, RegexOptions.Compiled Or RegexOptions.IgnoreCase Or RegexOptions.Multiline)
            Dim sB_Names As System.Text.StringBuilder
            Dim m As Match
            Dim startLoc As Integer
            Dim sTagValue As String

            startLoc = 0
            sB_Names = New System.Text.StringBuilder
            m = rgTagNames.Match(sb.ToString, startLoc)
            While Not m Is Nothing AndAlso m.Length + m.Index <> 0

                If sB_Names.Length > 0 Then sB_Names.Remove(0, sB_Names.Length)

                ' Load the dictionary of the HTML Character Names
                If HTMLHexCharCol Is Nothing Then
                    HTMLHexCharCol = New StringDictionary
                    LoadHTMLHexCharCol()
                End If

                sB_Names.Append("&")
                sB_Names.Append(m.Groups.Item("tagName").Value)
                sB_Names.Append(";")

                ' Get the value of the Character
                sTagValue = HTMLHexCharCol(sB_Names.ToString())

                ' Replace it only if is a passed value to replace
                If sTagValue.Length > 0 Then
                    ' Remove from the Index AND 1 Char before (it will remove &tagvalue;
                    sb.Remove(m.Groups("tagName").Index - 1, m.Groups("tagName").Length + 2)
                    sb.Insert(m.Groups("tagName").Index - 1, sTagValue, sTagValue.Length)
                End If

                ' Setup next search section
                startLoc = m.Index + 1
                If startLoc > sb.Length Then Exit While
                m = rgTagNames.Match(sb.ToString, startLoc)
            End While
        End Sub

        ''' <summary>
        ''' Rewrites s as TagName, a space and the attributes with unquoted values quoted, dropping
        ''' the angle brackets. s is left unchanged when the tag has no space after its name or
        ''' holds characters outside the pattern.
        ''' </summary>
        Private Sub CleanSingleHTMLTag(ByVal TagName As String, ByRef s As System.Text.StringBuilder)
            ' Cleans up tag to TagName = "XXXX" YYY="ZZZZ" for interpetting by the html parser
            ' Can handle <TAG XYX = wWw>

            Const REGEXP_HTMLTAG As String = "\<(?<tagName>[a-zA-Z]*) (?<attributes>[a-zA-Z0-9#= \""\']*)>"

            ' Convert characters
            Dim rgTags As New System.Text.RegularExpressions.Regex(REGEXP_HTMLTAG, RegexOptions.Compiled Or RegexOptions.IgnoreCase Or RegexOptions.Multiline)
            ' Takes something of the format <XXX nm=Yyy as used in tables sometime written without quotes and ensures it is cleanly wrapped in quotes
            Const REGEXP_HTMLATTR As String = "(?<attrname>[a-zA-Z]+)( )*=( )*(?<attrvalue>[a-zA-Z0-9#]+)"

            ' Convert characters
            Dim rgAttributes As New System.Text.RegularExpressions.Regex(REGEXP_HTMLATTR, RegexOptions.Compiled Or RegexOptions.IgnoreCase Or RegexOptions.Multiline)
            Dim startLoc, count As Integer
            Dim attrs As MatchCollection
            Dim a As Match
            Dim sTagValue, sAttributes, sAttribute As String
            Dim m As Match


            startLoc = 0
            sTagValue = ""
            sAttribute = ""
            sAttributes = ""
            m = rgTags.Match(s.ToString, startLoc)

            If Not m Is Nothing AndAlso m.Length + m.Index <> 0 Then

                ' Clean out all attributes array
                sAttributes = m.Groups("attributes").Value

                attrs = rgAttributes.Matches(sAttributes)
                For count = 0 To attrs.Count - 1
                    a = attrs(count)
                    sAttribute = a.Value
                    ' Example: type=checkbox becomes type="checkbox". An already quoted value does
                    ' not match, because a quote cannot start a value in the attribute pattern.
                    sTagValue = rgAttributes.Replace(sAttribute, a.Groups("attrname").Value & "=""" & a.Groups("attrvalue").Value & """")
                    If sAttribute.Length > 0 Then
                        ' if replacement has occurred - then replace the string
                        sAttributes = sAttributes.Replace(sAttribute, sTagValue)
                    End If
                    startLoc = m.Index + m.Length
                Next

                If sAttributes.Length > 0 Then
                    s.Remove(0, s.Length)
                    s.Append(TagName)
                    s.Append(" ")
                    s.Append(sAttributes)
                End If

            End If
        End Sub

        ''' <summary>
        ''' Quotes unquoted attribute values in every tag of the form &lt;name attrs&gt; so the XML
        ''' reader accepts them. Example: &lt;font color=red size=2&gt; becomes &lt;font color="red"
        ''' size="2"&gt;. Values with characters other than letters, digits and # are left as they
        ''' are, and a tag with any character outside the tag pattern is skipped entirely.
        ''' </summary>
        Private Sub CleanHTML(ByVal sb As System.Text.StringBuilder)
            'Cleans up the <TAG XXX=YYY aa="BB">

            Const REGEXP_HTMLTAG As String = "\<(?<tagName>[a-zA-Z]*) (?<attributes>[a-zA-Z0-9#= \""\']*)>"

            ' Convert characters
            Dim rgTags As New System.Text.RegularExpressions.Regex(REGEXP_HTMLTAG, RegexOptions.Compiled Or RegexOptions.IgnoreCase Or RegexOptions.Multiline)
            ' Takes something of the format <XXX nm=Yyy as used in tables sometime written without quotes and ensures it is cleanly wrapped in quotes
            Const REGEXP_HTMLATTR As String = "(?<attrname>[a-zA-Z]+)( )*=( )*(?<attrvalue>[a-zA-Z0-9#]+)"

            ' Convert characters
            Dim rgAttributes As New System.Text.RegularExpressions.Regex(REGEXP_HTMLATTR, RegexOptions.Compiled Or RegexOptions.IgnoreCase Or RegexOptions.Multiline)
            Dim startLoc, count As Integer
            Dim attrs As MatchCollection
            Dim a As Match
            Dim sTagValue, sAttributes, sAttribute, originalAttrs As String
            Dim m As Match


            ' Find all HTML Tags - Start from the beginning - when the replacement completes - start searching for the next complete tag after the replaced lenght of the current tag and attribute
            startLoc = 0
            sTagValue = ""
            sAttribute = ""
            sAttributes = ""
            m = rgTags.Match(sb.ToString, startLoc)
            ' The loop ends on a failed match, which has Index 0 and Length 0.
            While Not m Is Nothing AndAlso m.Length + m.Index <> 0

                ' Clean out all attributes array
                sAttributes = m.Groups("attributes").Value
                originalAttrs = sAttributes

                attrs = rgAttributes.Matches(sAttributes)
                For count = 0 To attrs.Count - 1
                    a = attrs(count)
                    sAttribute = a.Value
                    sTagValue = rgAttributes.Replace(sAttribute, a.Groups("attrname").Value & "=""" & a.Groups("attrvalue").Value & """")
                    If sAttribute.Length > 0 Then
                        ' if replacement has occurred - then replace the string
                        sAttributes = sAttributes.Replace(sAttribute, sTagValue)
                    End If

                    ' Get next valid Match
                    startLoc = m.Index + m.Length
                    If startLoc >= sb.Length Then Exit For
                Next

                ' See if there was a replacement (only replace if the attributes were found in is only one start tag... (not </XXX attrs=""   >)
                If count = 0 Then
                    ' Get next valid Match
                    startLoc = m.Index + m.Length
                    ' After the For loop, count equals the number of attribute matches, so this
                    ' branch runs only for a tag with nothing to quote.
                    If startLoc >= sb.Length Then Exit While
                End If

                If originalAttrs.Length > 0 Then
                    ' The replace is limited to this tag's span, so identical attribute text in
                    ' other tags is handled on its own pass.
                    sb.Replace(originalAttrs, sAttributes, m.Index, m.Length)
                End If
                ' The search continues from the end of the match as it was before the replacement.
                m = rgTags.Match(sb.ToString, startLoc)
            End While

        End Sub
    End Class
End Namespace
