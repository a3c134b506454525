Imports System.Drawing.Drawing2D

Namespace Graphics
    ''' <summary>
    ''' Text measuring for the HTML layout, and the balloon and tooltip outlines.
    ''' </summary>
    Friend Class CustomRects

        ''' <summary>
        ''' The size of one word as RenderHTML draws it: typographic, trailing spaces measured. An
        ''' empty word measures 0 wide.
        ''' </summary>
        Public Function GetTextWidthF(ByVal g As System.Drawing.Graphics, ByVal text As String, ByVal font As Font) As SizeF
            If text Is Nothing OrElse text.Length = 0 Then Return SizeF.Empty
            Using sf As New StringFormat(StringFormat.GenericTypographic)
                sf.FormatFlags = StringFormatFlags.FitBlackBox Or StringFormatFlags.MeasureTrailingSpaces
                Return g.MeasureString(text, font, New PointF(0, 0), sf)
            End Using
        End Function

        ''' <summary>
        ''' The width of one space in the font.
        ''' </summary>
        Public Function GetSpaceWidth(ByVal g As System.Drawing.Graphics, ByVal font As Font) As Integer
            Return CInt(GetTextWidthF(g, " ", font).Width)
        End Function

        ''' <summary>
        ''' The Balloon outline: a rounded body from (16, 16), where the bitmap and title are drawn,
        ''' to 9 px short of the right and bottom, with a pointer out to the talk spot. The pointer's
        ''' tip is 30 px in from the talk spot's side, on the top or bottom edge of rect, where
        ''' PositionTalkPoint puts the anchor; a bottom pointer raises the body's bottom to 16 px
        ''' short.
        ''' </summary>
        Public Function DrawRoundGraphicPaths(ByVal rect As Rectangle, ByVal radius As Integer, ByVal talkSpot As TALKPOINTS) As GraphicsPath
            Dim onTop As Boolean = talkSpot = TALKPOINTS.TOPLEFT OrElse talkSpot = TALKPOINTS.TOPRIGHT
            Dim onLeft As Boolean = talkSpot = TALKPOINTS.TOPLEFT OrElse talkSpot = TALKPOINTS.BOTTOMLEFT
            Dim body As New Rectangle(rect.X + 16, rect.Y + 16, rect.Width - 25, rect.Height - CInt(IIf(onTop, 25, 32)))
            Dim d As Integer = radius * 2
            Dim tipX As Integer = CInt(IIf(onLeft, rect.X + 30, rect.Right - 30))
            ' The pointer's base is 16 px wide on the body's edge, slanting away from the tip.
            Dim baseX As Integer = CInt(IIf(onLeft, tipX + 8, tipX - 24))
            Dim gp As New GraphicsPath

            gp.AddArc(body.X, body.Y, d, d, 180, 90)
            If onTop Then
                gp.AddLine(baseX, body.Y, tipX, rect.Y)
                gp.AddLine(tipX, rect.Y, baseX + 16, body.Y)
            End If
            gp.AddArc(body.Right - d, body.Y, d, d, 270, 90)
            gp.AddArc(body.Right - d, body.Bottom - d, d, d, 0, 90)
            If Not onTop Then
                gp.AddLine(baseX + 16, body.Bottom, tipX, rect.Bottom - 1)
                gp.AddLine(tipX, rect.Bottom - 1, baseX, body.Bottom)
            End If
            gp.AddArc(body.X, body.Bottom - d, d, d, 90, 90)
            gp.CloseFigure()
            Return gp
        End Function

        ''' <summary>
        ''' The ToolTip outline: the rectangle itself.
        ''' </summary>
        Public Function DrawSquareGraphicPaths(ByVal rect As Rectangle) As GraphicsPath
            Dim gp As New GraphicsPath
            gp.AddRectangle(rect)
            Return gp
        End Function
    End Class
End Namespace
