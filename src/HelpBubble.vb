Option Explicit On
Imports System.ComponentModel

Imports LorveTor.Common

Imports System.Drawing.Drawing2D
Imports System.ComponentModel.Design
Imports LorveTor.GARLAVIO.WIN32
Imports System.Text
Imports LorveTor.Graphics
Imports LorveTor.GARLAVIO.License.Provider
Imports LorveTor.Graphics.Render
Imports System.IO
Imports LorveTor.HTML
Imports Microsoft.Win32

<LicenseProvider(GetType(GARLAVIOLicenseProvider)), ProvideProperty("Title", GetType(Control)), ProvideProperty("HelpText", GetType(Control)), ToolboxBitmap(GetType(HelpBubble)), ToolboxItem(True), ProvideProperty("HelpLines", GetType(Control))> _
Public NotInheritable Class HelpBubble
    Inherits Component
    Implements IExtenderProvider

    ''' <summary>
    ''' Nothing after Dispose. Show and hover handling then return without showing anything.
    ''' </summary>
    Private license As License

    Public Event InfoButton_Clicked(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Event to handle when Question Button is clicked
    ''' </summary>
    Public Event QuestionButton_Clicked(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Event to handle when close button is clicked on the balloon
    ''' </summary>
    Public Event CloseButton_Clicked(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Occurs when a hyperlink is intercepted from the o/p buffer
    ''' </summary>
    ''' <param name="sender">Parent that wants the Item clicked</param>
    ''' <param name="e">Contains the item clicked and where to find it (Namespace)</param>
    Public Event HyperLink_Clicked(ByVal sender As Object, ByVal e As HelpBubbleEventArgs)

    ''' <summary>
    ''' Allows cancelation of showing the bubble (used to limit which controls can access the library)
    ''' </summary>
    Public Event BeforeShow(ByVal sender As Object, ByVal e As HelpBubblePreShowEventArgs)

    ''' <summary>
    ''' Allows for a process to hook into the control after the help bubble has been fully rendered.
    ''' </summary>
    Public Event AfterRender(ByVal sender As Object, ByVal e As HelpBubblePostRenderEventArgs)

    ''' <summary>
    ''' Raised when the owner's form moves. Setting Handled stops the default reposition or hide.
    ''' </summary>
    Public Event ParentMoved(ByVal sender As Object, ByVal e As HelpBubbleMovingEventArgs)

    ''' <summary>
    ''' Control has been clicked, and is in the buffer.
    ''' </summary>
    ''' <param name="sender">Original Sender Object</param>
    ''' <param name="e">HelpBubbleControlEventArgs</param>
    Public Event Control_Clicked(ByVal sender As Object, ByVal e As HelpBubbleControlEventArgs)

    ''' <summary>
    ''' Raised with the exception message when measuring the HTML or opening help fails. A failure
    ''' while measuring abandons that show.
    ''' </summary>
    Public Event ErrorTrap(ByVal sender As Object, ByVal e As HelpBubbleErrorEventArgs)

    ''' <summary>
    ''' Timer: Auto-Pop Delay
    ''' </summary>
    Private WithEvents TimerAutoPopDelay As New Timer

    ''' <summary>
    ''' Hides and Shows the window
    ''' </summary>
    ''' <remarks>Timer used to Show or Hide the control</remarks>
    Private WithEvents TimerInitialDelay As New Timer

    ''' <summary>
    ''' Timer: Re-Show Delay
    ''' </summary>
    Private WithEvents TimerReshowDelay As New Timer

    Private WithEvents BalloonHelpForm As New BalloonForm

    ''' <summary>
    ''' Keeps the list of Help lines and the controls
    ''' </summary>
    ''' <remarks>Help Lines hash is contained here</remarks>
    Private _HelpLines As New Hashtable

    ''' <summary>
    ''' Keeps track of Titles for the controls
    ''' </summary>
    ''' <remarks>Help Titles hash is contained here</remarks>
    Private _title As New Hashtable

    ''' <summary>
    ''' The gradient colours are baked into the bitmap by RenderText. Invalidate only repaints the
    ''' existing bitmap, so a new colour appears on the next Show.
    ''' </summary>
    Private _backColor1 As Color = Color.White
    ''' <summary>
    ''' Gets or sets background starting color for a gradient
    ''' </summary>
    ''' <value>Color</value>
    ''' <remarks>Start color used for gradient painting</remarks>
    <DefaultValue(GetType(Color), "White"), Browsable(True), Description("Gets or sets background starting color for a gradient"), Category("Apearance")> _
    Public Property BackColor1() As Color
        Get
            Return _backColor1
        End Get
        Set(ByVal Value As Color)
            _backColor1 = Value

            Me.BalloonHelpForm.Invalidate()
        End Set
    End Property

    Private _backColor2 As Color = Color.White
    ''' <summary>
    ''' Gets or sets background ending color for a gradient
    ''' </summary>
    ''' <value>Color</value>
    ''' <remarks>End color used for gradient painting</remarks>
    <DefaultValue(GetType(Color), "White"), Browsable(True), Description("Gets or sets background ending color for a gradient"), Category("Apearance")> _
    Public Property BackColor2() As Color
        Get
            Return _backColor2
        End Get
        Set(ByVal Value As Color)
            _backColor2 = Value
            Me.BalloonHelpForm.Invalidate()
        End Set
    End Property

    Friend _gradient As LinearGradientMode = LinearGradientMode.Horizontal
    ''' <summary>
    ''' Gets or Sets the direction to paint the gradient
    ''' </summary>
    ''' <value>Direction, A member of the LinearGradientMode enumeration.</value>
    <DefaultValue(LinearGradientMode.Horizontal), Browsable(True), Description("Gets or Sets the direction to paint the gradient"), Category("Apearance")> _
    Public Property Gradient() As LinearGradientMode
        Get
            Return _gradient
        End Get
        Set(ByVal Value As LinearGradientMode)
            _gradient = Value
            BalloonHelpForm.Invalidate()
        End Set
    End Property
    Private Width As Integer
    Private Height As Integer

    Private _Position As Point
    Private _TalkSpot As TALKPOINTS

    Private _autoPopDelay As Integer = 5000

    Private _initialDelay As Integer = 1000

    ''' <summary>
    ''' Delay between ToolTips
    ''' </summary>
    Private _reshowDelay As Integer = 300

    ''' <summary>
    ''' Determins whether to show any balloon windows
    ''' </summary>
    Private _active As Boolean = True
    ''' <summary>
    ''' Set True only by the initial-delay tick, and set False only by Hide and HelpMouseLeave. An
    ''' automatic fade-out leaves it True.
    ''' </summary>
    Private _isVisible As Boolean = False

    <DefaultValue(False), Browsable(False)> _
    Public ReadOnly Property IsVisible() As Boolean
        Get
            Return _isVisible
        End Get
    End Property

    Private _DefaultButtons As DefaultButtons = DefaultButtons.None
    ''' <summary>
    ''' Values are tested bit by bit with And, so several buttons can be combined.
    ''' </summary>
    <DefaultValue(0), Browsable(True), Description("Gets or Sets the default buttons to display"), Category("Apearance")> _
    Public Property DefaultButton() As DefaultButtons
        Get
            Return _DefaultButtons
        End Get
        Set(ByVal value As DefaultButtons)
            _DefaultButtons = value

            BalloonHelpForm.DefaultButton = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets how the window is rendered
    ''' </summary>
    ''' <value>A member of the HelpBubbleWindowTypes enumeration</value>
    <DefaultValue(0), Browsable(True), Description("Gets or Sets how the window is rendered"), Category("Apearance")> _
        Public Property HelpBubbleWindowType() As HelpBubbleWindowTypes

        Get
            Return BalloonHelpForm.HelpBubbleType
        End Get

        Set(ByVal Value As HelpBubbleWindowTypes)
            BalloonHelpForm.HelpBubbleType = Value
        End Set
    End Property

    ''' <summary>
    ''' This initializer relies on BalloonHelpForm being declared above it, because field
    ''' initializers run in declaration order. This field starts as the form's Font, while
    ''' BalloonForm.TitleFont starts as Tahoma 9. The two stay different until the TitleFont setter
    ''' runs, and RenderText receives this field's size.
    ''' </summary>
    Private _titleFont As Font = BalloonHelpForm.Font
    ''' <summary>
    ''' Gets or Sets the default font for titles
    ''' </summary>
    ''' <value>Font to be used for rendering Titles on the balloon</value>
    <Browsable(True), Description("Gets or Sets the default font for titles"), Category("Apearance")> _
    Public Property TitleFont() As Font
        Get
            Return _titleFont
        End Get
        Set(ByVal Value As Font)
            _titleFont = Value
            BalloonHelpForm.TitleFont = Value
        End Set
    End Property

    Private _titleForeColor As Color = Color.Black
    ''' <summary>
    ''' Gets or Sets the default font color for titles
    ''' </summary>
    ''' <value>Color to be used for rendering Titles</value>
    <Browsable(True), Description("Gets or Sets the default font color for titles"), Category("Apearance")> _
    Public Property TitleForeColor() As Color
        Get
            Return _titleForeColor
        End Get
        Set(ByVal Value As Color)
            _titleForeColor = Value
            BalloonHelpForm.TitleForeColor = Value
        End Set
    End Property

    Private _Font As Font = BalloonHelpForm.Font
    ''' <summary>
    ''' Gets or Sets the default font for text
    ''' </summary>
    ''' <value>Font to be used for rendering Text on the balloon</value>
    <Browsable(True), Description("Gets or Sets the default font for text"), Category("Apearance")> _
    Public Property Font() As Font
        Get
            Return _Font
        End Get
        Set(ByVal Value As Font)
            BalloonHelpForm.Font = Value
            _Font = Value
        End Set
    End Property

    Private _foreColor As Color = Color.Black
    ''' <summary>
    ''' Gets or Sets the default font color
    ''' </summary>
    ''' <value>Color to be used for rendering Text on the Balloon</value>
    <Browsable(True), Description("Gets or Sets the default font color"), Category("Apearance")> _
    Public Property ForeColor() As Color
        Get
            Return _foreColor
        End Get
        Set(ByVal Value As Color)
            BalloonHelpForm.ForeColor = Value
            _foreColor = Value
        End Set
    End Property

    Private _userPointToClient As Point

    Private ReadyToShow As Boolean = False
    Private cancelshow As Boolean = False
    Private _ctlOwner As Control
    Private _userOverridePosition As Boolean = False
    ''' <summary>
    ''' Initializes a new instance of the Help class
    ''' </summary>
    Public Sub New()
        MyBase.New()
        license = LicenseManager.Validate(GetType(HelpBubble), Me)
        ' A key of "invalid" in any letter case leaves the component with no balloon form.
        If license.LicenseKey.ToLower = "invalid" Then
            BalloonHelpForm = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Every control registered for help lines is disposed along with the component, not only
    ''' unhooked. Such a control must not be used after this component is disposed.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If license IsNot Nothing Then
                license.Dispose()
                license = Nothing
            End If

            UnhookOwner()

            Dim ctl As Control
            Dim idi As IDictionaryEnumerator = _HelpLines.GetEnumerator

            While idi.MoveNext

                ctl = CType(idi.Key, Control)

                RemoveHandler ctl.MouseEnter, AddressOf HelpMouseEnter
                RemoveHandler ctl.MouseLeave, AddressOf HelpMouseLeave

                ctl.Dispose()
            End While

            TimerAutoPopDelay.Dispose()
            TimerInitialDelay.Dispose()
            TimerReshowDelay.Dispose()
            _HelpLines.Clear()
            BalloonHelpForm.Dispose()
        Catch

        Finally
            ' Base disposal runs even when the cleanup above throws.
            MyBase.Dispose(True)
        End Try
    End Sub

#Region " Component Designer generated code "

    ''
    '' Extender Provider Interface
    ''
    Private Function CanExtend(ByVal ctl As Object) As Boolean Implements IExtenderProvider.CanExtend
        ' Forms, ToolTips and other HelpBubbles are excluded. Every other Control gets the Title,
        ' HelpText and HelpLines properties. The mix of And and AndAlso gives the same result
        ' because the type tests have no side effects.
        If Not TypeOf ctl Is System.Windows.Forms.Form And _
            Not TypeOf ctl Is System.Windows.Forms.ToolTip And _
            Not TypeOf ctl Is HelpBubble AndAlso _
            TypeOf ctl Is Control Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Only this setter attaches MouseEnter and MouseLeave, and only on first registration. Later
    ''' calls replace the lines without adding duplicate handlers.
    ''' </summary>
    Public Sub SetHelpLines(ByVal ctl As Control, ByVal value As String())
        If Not _HelpLines.Contains(ctl) Then
            _HelpLines.Add(ctl, value)

            AddHandler ctl.MouseEnter, AddressOf HelpMouseEnter
            AddHandler ctl.MouseLeave, AddressOf HelpMouseLeave

        Else
            _HelpLines(ctl) = value
        End If
    End Sub
    Public Function GetHelpLines(ByVal ctl As Control) As String()
        If Not _HelpLines.Contains(ctl) Then Return Nothing
        Return _HelpLines(ctl)
    End Function

    ''' <summary>
    ''' Splits on null characters, so "a" &amp; NullChar &amp; "b" gives two lines. Nothing or ""
    ''' stores Nothing, which HelpMouseEnter treats as no help. Unlike SetHelpLines, this attaches
    ''' no hover handlers.
    ''' </summary>
    Public Sub SetHelpText(ByVal ctl As Control, ByVal value As String)
        Dim lines As String()

        If value IsNot Nothing AndAlso value.Length > 0 Then
            lines = value.Split(ControlChars.NullChar)
        End If

        If Not _HelpLines.Contains(ctl) Then
            _HelpLines.Add(ctl, lines)
        Else
            _HelpLines(ctl) = lines
        End If
    End Sub

    ''' <summary>
    ''' Returns "" for an unregistered control. It returns Nothing when the stored lines are empty,
    ''' or when they are Nothing, because the Length call then fails and is caught.
    ''' </summary>
    Public Function GetHelpText(ByVal ctl As Control) As String
        If Not _HelpLines.Contains(ctl) Then Return ""

        Dim s As String
        Try
            Dim lines() As String = _HelpLines(ctl)

            'get the HelpLines

            If lines.Length = 0 Then Return Nothing

            s = ConvertStringArrayToString(lines)
        Catch
            s = Nothing
        End Try

        Return s

    End Function

    Public Sub SetTitle(ByVal ctl As Control, ByVal value As String)
        If Not _title.Contains(ctl) Then
            _title.Add(ctl, value)
        Else
            _title(ctl) = value
        End If
    End Sub

    Public Function GetTitle(ByVal ctl As Control) As String
        If Not _title.Contains(ctl) Then Return Nothing
        Return CType(_title(ctl), String)
    End Function
    ''' <summary>
    ''' Puts CrLf only between items, so {"a", "b"} gives "a" &amp; CrLf &amp; "b". An empty array
    ''' gives "".
    ''' </summary>
    Private Function ConvertStringArrayToString(ByVal s() As String) As String
        Dim i As Integer = 0
        Dim sb As New StringBuilder

        For i = 0 To s.Length - 1
            sb.Append(s(i))
            If i < s.Length - 1 Then sb.Append(ControlChars.CrLf)
        Next

        Return sb.ToString
    End Function
#End Region
    <Description("Time in milliseconds that must pass before balloon window will show."), Category("Behavior"), DefaultValue(1000), Browsable(True)> _
    Public Property InitialDelay() As Integer
        Get
            Return _initialDelay
        End Get
        Set(ByVal Value As Integer)
            _initialDelay = Value

            ' Setting the delay discards any countdown in progress. The interval is clamped while
            ' the stored value is not, so 0 keeps _initialDelay at 0 with a 1 ms interval.
            Me.TimerInitialDelay.Interval = CType(IIf(_initialDelay < 1, 1, _initialDelay), Integer)
            Me.TimerInitialDelay.Stop()
        End Set
    End Property

    <Description("Time in milliseconds to fade the balloon window out of sight"), Category("Behavior"), DefaultValue(30), Browsable(True)> _
    Public Property FadeoutTime() As Integer
        Get
            Return Me.BalloonHelpForm.FadeoutTime
        End Get
        Set(ByVal Value As Integer)
            ' Clamped to at least 1 ms. An interval of exactly 1 makes HideTick hide at once
            ' without fading.
            Me.BalloonHelpForm.FadeoutTime = CType(IIf(Value < 1, 1, Value), Integer)
        End Set
    End Property


    ''' <summary>
    ''' Gets or Sets time in milliseconds to wait before Fading the Balloon
    ''' </summary>
    <Description("Time in milliseconds to wait before fading out"), Category("Behavior"), DefaultValue(300), Browsable(True)> _
    Public Property DelayBeforeFadeout() As Integer
        Get
            Return Me.BalloonHelpForm.DelayBeforeFadeout
        End Get
        Set(ByVal Value As Integer)
            Me.BalloonHelpForm.DelayBeforeFadeout = CType(IIf(Value < 1, 1, Value), Integer)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating whether to show all balloon windows or not.
    ''' </summary>
    ''' <returns>True or False</returns>
    <Description("Gets or sets a value indicating whether to show all balloon windows or not."), Category("Behavior"), DefaultValue(True), Browsable(True)> _
    Public Property Active() As Boolean
        Get
            Return _active
        End Get
        Set(ByVal Value As Boolean)
            _active = Value
        End Set
    End Property

    <DefaultValue(True), Browsable(True), Description("Display a shadow. Only supported on Win2000/Win2003 Server/XP or newer."), Category("Appearance")> _
    Public Property ShowShadow() As Boolean
        Get
            Return BalloonHelpForm.ShowShadow
        End Get
        Set(ByVal Value As Boolean)
            BalloonHelpForm.ShowShadow = Value
        End Set
    End Property

    ''' <summary>
    ''' Moves the balloon so that its talk spot points at the given screen position
    ''' </summary>
    ''' <param name="position">Screen position to point at</param>
    Public Sub WindowLocation(ByVal position As Point)
        ' MoveWindow changes the local copy of position, so both the form and _Position get the
        ' offset top-left corner rather than the raw point.
        MoveWindow(position, BalloonHelpForm.TalkSpot)
        BalloonHelpForm.Location = position
        _Position = position
    End Sub

    ''' <summary>
    ''' Gets the size of the balloon window
    ''' </summary>
    Public ReadOnly Property WindowSize() As Size
        Get
            Return BalloonHelpForm.Size
        End Get
    End Property

    ''' <summary>
    ''' Gets the position information for the current balloon being shown
    ''' </summary>
    Friend ReadOnly Property Position() As Point
        Get
            Return _Position
        End Get
    End Property

    ''' <summary>
    ''' Gets the Talkspot information for the current balloon being shown
    ''' </summary>
    Friend ReadOnly Property TalkSpot() As TALKPOINTS
        Get
            Return _TalkSpot
        End Get
    End Property

    ''' <summary>
    ''' Positions the Talkpoint and the rectangle
    ''' </summary>
    ''' <param name="ctl">Printed Control</param>
    Private Sub PositionTalkPoint(ByVal ctl As Control, ByRef formPosition As Point, ByRef talkSpotPosition As TALKPOINTS)
        ' Places the balloon above the anchor when it fits below the top of the screen, otherwise
        ' below it. It is flipped to the left when its right edge would pass the right edge of the
        ' working area. Example without a control: anchor (100, 400), a 300 x 150 balloon and a
        ' 1920 wide area give BottomLeft with the form at (70, 245).
        Dim parent As Control
        Dim pToScreen As Point

        Dim workingArea As Rectangle

        If Not ctl Is Nothing Then
            workingArea = Screen.GetWorkingArea(ctl)
            parent = ctl.Parent
            ' ctl must have a Parent, because its Location is in the parent's coordinates and is
            ' converted to screen coordinates through it.
            pToScreen = parent.PointToScreen(ctl.Location)
        Else
            workingArea = Screen.GetWorkingArea(formPosition)
            pToScreen = formPosition
        End If

        If ctl Is Nothing Then

            If pToScreen.Y - balloonHelpForm.Height > 0 Then
                If pToScreen.X + balloonHelpForm.Width > workingArea.Right Then
                    formPosition.X = pToScreen.X - balloonHelpForm.Width + 30 + 4
                    formPosition.Y = pToScreen.Y - balloonHelpForm.Height + 1

                    'get the top point right
                    talkSpotPosition = TALKPOINTS.BottomRight
                Else
                    formPosition.X = pToScreen.X - 30
                    formPosition.Y = pToScreen.Y - balloonHelpForm.Height - 5

                    'get the bottom left point right
                    talkSpotPosition = TALKPOINTS.BottomLeft
                End If
            Else
                If pToScreen.X + balloonHelpForm.Width > workingArea.Right Then
                    formPosition.X = pToScreen.X - balloonHelpForm.Width + 30 + 4
                    formPosition.Y = pToScreen.Y - 5

                    talkSpotPosition = TALKPOINTS.TopRight
                Else
                    formPosition.X = pToScreen.X - 30 - 4
                    formPosition.Y = pToScreen.Y - 5

                    talkSpotPosition = TALKPOINTS.TopLeft
                End If
            End If

        Else
            'check to see if the ctls Location - balloonHelpForm.Height in the stage has a negative value in the y axis (Y -)
            If parent.PointToScreen(ctl.Location).Y - BalloonHelpForm.Height > 0 Then
                If parent.PointToScreen(ctl.Location).X + ctl.Width + balloonHelpForm.Width > workingArea.Right Then
                    'its off, so take the offset of y and subtract it's width
                    formPosition.X = (parent.PointToScreen(ctl.Location).X) - balloonHelpForm.Width + 30 + 4
                    formPosition.Y = parent.PointToScreen(ctl.Location).Y - balloonHelpForm.Height + 1

                    'get the top point right
                    talkSpotPosition = TALKPOINTS.BottomRight

                Else
                    'fits on screen, we have our offsets
                    'now lets give the end points the right offsets
                    formPosition.X = (parent.PointToScreen(ctl.Location).X + ctl.Width) - 30 - 4
                    formPosition.Y = parent.PointToScreen(ctl.Location).Y - balloonHelpForm.Height + 4

                    talkSpotPosition = TALKPOINTS.BottomLeft
                End If
            Else
                If parent.PointToScreen(ctl.Location).X + ctl.Width + balloonHelpForm.Width > workingArea.Right Then
                    'its off, so take the offset of y and subtract it's width

                    formPosition.X = (parent.PointToScreen(ctl.Location).X) - balloonHelpForm.Width + 30 + 4
                    formPosition.Y = parent.PointToScreen(ctl.Location).Y + ctl.Height - 2

                    'get the top point right
                    talkSpotPosition = TALKPOINTS.TopRight
                Else
                    'fits on screen, we have our offsets
                    'now lets give the end points the right offsets
                    formPosition.X = (parent.PointToScreen(ctl.Location).X + ctl.Width) - 30 - 4
                    formPosition.Y = parent.PointToScreen(ctl.Location).Y + ctl.Height - 4

                    talkSpotPosition = TALKPOINTS.TopLeft
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Re-applies the offsets PositionTalkPoint uses, for an already chosen talk spot, without
    ''' checking whether the balloon still fits on screen.
    ''' </summary>
    Private Sub MoveWindow(ByRef formPosition As Point, ByVal talkSpotPosition As TALKPOINTS)

        Dim pToScreen As Point = formPosition

        If talkSpotPosition = TALKPOINTS.BottomRight Then
            formPosition.X = (pToScreen.X) - balloonHelpForm.Width + 30 + 4
            formPosition.Y = pToScreen.Y - balloonHelpForm.Height + 1

        ElseIf talkSpotPosition = TALKPOINTS.BottomLeft Then
            'fits on screen, we have our offsets
            'now lets give the end points the right offsets
            formPosition.X = (pToScreen.X - 30)
            formPosition.Y = pToScreen.Y - balloonHelpForm.Height - 5

        ElseIf talkSpotPosition = TALKPOINTS.TopRight Then
            'its off, so take the offset of y and subtract it's width

            formPosition.X = (pToScreen.X) - balloonHelpForm.Width + 30 + 4
            formPosition.Y = pToScreen.Y - 5

        ElseIf talkSpotPosition = TALKPOINTS.TopLeft Then
            'fits on screen, we have our offsets
            'now lets give the end points the right offsets
            formPosition.X = pToScreen.X - 30 - 4
            formPosition.Y = pToScreen.Y - 5

        End If
    End Sub

#Region " Bubble Events "
    ''' <summary>
    ''' All forwarded events are raised again with the component as sender, not the internal balloon
    ''' form.
    ''' </summary>
    Private Sub BalloonHelpForm_InfoButton_Clicked(ByVal sender As Object, ByVal e As EventArgs) Handles BalloonHelpForm.InfoButton_Clicked
        RaiseEvent InfoButton_Clicked(Me, e)
    End Sub

    Private Sub BalloonHelpForm_CloseButton_Clicked(ByVal sender As Object, ByVal e As EventArgs) Handles BalloonHelpForm.CloseButton_Clicked
        RaiseEvent CloseButton_Clicked(Me, e)
    End Sub

    Private Sub BalloonHelpForm_QuestionButton_Clicked(ByVal sender As Object, ByVal e As EventArgs) Handles BalloonHelpForm.QuestionButton_Clicked
        RaiseEvent QuestionButton_Clicked(Me, e)
    End Sub

    Private Sub BalloonHelpForm_HyperLink_Clicked(ByVal sender As Object, ByVal e As HelpBubbleEventArgs) Handles BalloonHelpForm.HyperLink_Clicked
        RaiseEvent HyperLink_Clicked(Me, e)
    End Sub

    Private Sub BalloonHelpForm_Control_Clicked(ByVal sender As Object, ByVal e As HelpBubbleControlEventArgs) Handles BalloonHelpForm.Control_Clicked
        RaiseEvent Control_Clicked(Me, e)
    End Sub

    Private Sub BalloonHelpForm_ErrorTrap(ByVal sender As Object, ByVal e As HelpBubbleErrorEventArgs) Handles BalloonHelpForm.ErrorTrap
        RaiseEvent ErrorTrap(Me, e)
    End Sub

#End Region
    ''' <summary>
    ''' Handles LocationChanged of the owner's form. A ParentMoved handler can set Handled to take
    ''' over positioning entirely.
    ''' </summary>
    Private Sub LocationChanged(ByVal sender As Object, ByVal e As EventArgs)

        Dim movingArgs As New HelpBubbleMovingEventArgs(ConvertStringArrayToString(Me.BalloonHelpForm.Lines), Me.BalloonHelpForm.Title, _ctlOwner)
        RaiseEvent ParentMoved(sender, movingArgs)

        If movingArgs.Handled Then Return

        With BalloonHelpForm

            ' The balloon follows the owner only when it is visible and was placed by
            ' PositionTalkPoint. In every other case, including a caller-chosen talk spot, a move
            ' hides it. The mix of AndAlso and And gives the same result here, because none of the
            ' tests has side effects.
            If _isVisible AndAlso Not _ctlOwner Is Nothing And Not _userOverridePosition Then

                _Position = _ctlOwner.PointToScreen(_userPointToClient)
                MoveWindow(_Position, .TalkSpot)

                .Location = _Position
            Else
                .Hide()
            End If

        End With
    End Sub

    ''' <summary>
    ''' The owner's form stops moving the balloon and calling into this component.
    ''' </summary>
    Private Sub UnhookOwner()
        If _ctlOwner IsNot Nothing AndAlso _ctlOwner.FindForm IsNot Nothing Then
            RemoveHandler _ctlOwner.FindForm.LocationChanged, AddressOf LocationChanged
        End If
    End Sub

    ''' <summary>
    ''' Hides the currently active Balloon (used for a persistant balloon help)
    ''' </summary>
    Public Sub Hide()
        BalloonHelpForm.persistent = False
        BalloonHelpForm.Hide()
        _isVisible = False
    End Sub

    Public Sub Show(ByVal PT As Point, ByVal text As String, ByVal title As String, ByVal Persistent As Boolean)
        If Active Then
            Show(PT, text, title, Persistent, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Renders text as a balloon anchored at PT. When CtlOwner is given, the balloon follows moves
    ''' of the owner's form. A persistent balloon does not fade on its own and ignores hover events
    ''' until Hide is called.
    ''' </summary>
    Public Sub Show(ByVal PT As Point, ByVal text As String, ByVal title As String, ByVal Persistent As Boolean, ByVal CtlOwner As Control)
        If Me.license Is Nothing OrElse Me.license.LicenseKey = "invalid" Then Return

        If Not Active Then Exit Sub


        cancelshow = False

        balloonHelpForm.persistent = Persistent

        _userOverridePosition = False

        ' The timer starts before BeforeShow and before rendering, but it cannot show anything
        ' until ReadyToShow is set at the end of this method. With InitialDelay 0 the interval is
        ' forced to 2 ms, because the InitialDelay setter never sets an interval below 1.
        If _initialDelay > 0 Then
            Me.TimerInitialDelay.Start()
        Else
            TimerInitialDelay.Interval = 2
            TimerInitialDelay.Start()
        End If


        Dim preShowArgs As New HelpBubblePreShowEventArgs(text, title, Nothing, 0)
        RaiseEvent BeforeShow(Me, preShowArgs)

        If preShowArgs.Cancel Then
            Return
        End If

        If text IsNot Nothing AndAlso text.Length > 0 Then

            With Me.BalloonHelpForm

                Dim g As System.Drawing.Graphics = .CreateGraphics

                ' This show's owner, or none, takes the previous owner's place.
                UnhookOwner()
                _ctlOwner = CtlOwner
                If CtlOwner IsNot Nothing Then
                    .ParentCtl = CtlOwner

                End If

                ' Drops to fully transparent before the content is replaced. BalloonForm.Show
                ' restores opacity 1 when the timer finally shows it.
                .Opacity = 0

                ' Lines in text are separated by null characters, the same encoding SetHelpText
                ' uses.
                .Lines = text.Split(ControlChars.NullChar)
                .Title = title

                Dim rh As RenderHTML, length As Integer

                Try
                    rh = New RenderHTML(ConvertStringArrayToString(.Lines), Font, ForeColor)
                    length = rh.GetSingleLineWidth(g)
                Catch ex As Exception
                    g.Dispose()
                    RaiseEvent ErrorTrap(Me, New HelpBubbleErrorEventArgs(ex.Message, _ctlOwner))
                    Return
                End Try
                ' Maps the unwrapped text width from RenderHTML to a target balloon width in
                ' pixels. For example, 700 gives 275 and 5000 gives 800. Widths of 8000 or more
                ' are capped at 1200.
                Select Case length
                    Case Is < 600
                        length = 250
                    Case Is < 1200
                        length = 275
                    Case Is < 2400
                        length = 300
                    Case Is < 4800
                        length = 400
                    Case Is < 8000
                        length = 800
                    Case Else
                        length = 1200
                End Select



                Dim TitleSF As SizeF = g.MeasureString(title, .TitleFont)
                Dim TitleWidth As Integer = CType(TitleSF.Width, Integer)


                ' A title wider than the bucket widens the balloon to the title width plus 30 px.
                ' For example, a 320 px title over a 275 px bucket gives 350.
                If TitleWidth > length Then
                    length = TitleWidth + 30
                End If

                Dim isOverride As Boolean = False

                ' OverrideWidth from BeforeShow is used only when it exceeds the computed width;
                ' smaller values are ignored. The bitmap is reallocated only when it is narrower
                ' than the override width.
                If preShowArgs.OverrideWidth > length Then

                    length = preShowArgs.OverrideWidth

                    If length > .DrawBMP.Width Then

                        .RegenBMP(preShowArgs.OverrideWidth)

                    End If
                    isOverride = True
                Else
                    .RegenBMP(length)
                End If

                ' g2 must be created after RegenBMP, because RegenBMP disposes the previous bitmap
                ' and DrawBMP then returns the new one.
                Dim g2 As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(.DrawBMP)

                ' An empty title measures 0 px. It is raised to 1 when buttons are shown, so only
                ' a balloon with neither title nor buttons passes a title width of 0 to
                ' RenderText.
                If TitleWidth = 0 AndAlso Me.DefaultButton <> DefaultButtons.None Then
                    TitleWidth = 1
                End If


                rh.RenderText(g2, Me.BackColor1, Me.BackColor2, _gradient, CType(_titleFont.Size, Integer), TitleWidth, length, isOverride, Me.Font, Me.ForeColor)
                ' The form size comes from the clip bounds left on g2 after RenderText, so it must
                ' be read before g2 is disposed.
                .SetWidth = CType(g2.ClipBounds.Width, Integer)
                .SetHeight = CType(g2.ClipBounds.Height, Integer)

                _Position = PT
                ' Stored in owner-client coordinates so LocationChanged can convert it back to
                ' screen coordinates after the owner form moves.
                If CtlOwner IsNot Nothing Then _userPointToClient = CtlOwner.PointToClient(PT)

                ' With no control, PT itself is the anchor. PositionTalkPoint replaces _Position
                ' with the balloon's top-left corner and picks the talk spot corner.
                PositionTalkPoint(Nothing, _Position, _TalkSpot)

                .TalkSpot = _TalkSpot

                ' Removing first keeps repeated Show calls for the same owner from stacking
                ' LocationChanged handlers on its form.
                If CtlOwner IsNot Nothing Then
                    Try
                        RemoveHandler CtlOwner.FindForm.LocationChanged, AddressOf LocationChanged
                    Catch

                    End Try

                    AddHandler CtlOwner.FindForm.LocationChanged, AddressOf LocationChanged

                Else
                    .ParentCtl = Nothing 'Null ahead of time.
                End If

                g2.Dispose()
                g.Dispose()

                Dim postRenderArgs As New HelpBubblePostRenderEventArgs(text, title, Nothing, BalloonHelpForm.Size)
                RaiseEvent AfterRender(Me, postRenderArgs)
                ReadyToShow = True

            End With
        Else
            ' Empty or Nothing text fades out a balloon that is still showing, instead of showing
            ' an empty one.
            If BalloonHelpForm.Opacity > 0 Then BalloonHelpForm.Hide()
        End If
    End Sub

    Public Sub Show(ByVal PT As Point, ByVal text As String, ByVal title As String, ByVal Persistent As Boolean, ByVal CtlOwner As Control, ByVal TalkSpot As TALKPOINTS)

        If Me.license Is Nothing OrElse Me.license.LicenseKey = "invalid" Then Return

        If Not Active Then Exit Sub

        cancelshow = False
        Me.BalloonHelpForm.persistent = Persistent

        ' With a caller-chosen talk spot, LocationChanged hides the balloon when the owner form
        ' moves instead of following it.
        _userOverridePosition = True

        If _initialDelay > 0 Then
            Me.TimerInitialDelay.Start()
        Else
            TimerInitialDelay.Interval = 2
            TimerInitialDelay.Start()
        End If

        Dim preShowArgs As New HelpBubblePreShowEventArgs(text, title, Nothing, 0)
        RaiseEvent BeforeShow(Me, preShowArgs)

        If preShowArgs.Cancel Then
            Return
        End If

        If text IsNot Nothing AndAlso text.Length > 0 Then

            With Me.BalloonHelpForm


                Dim g As System.Drawing.Graphics = .CreateGraphics


                UnhookOwner()
                _ctlOwner = CtlOwner
                If CtlOwner IsNot Nothing Then
                    .ParentCtl = CtlOwner
                End If

                .Opacity = 0

                .Lines = text.Split(ControlChars.NullChar)
                .Title = title

                Dim rh As RenderHTML, length As Integer

                Try
                    rh = New RenderHTML(ConvertStringArrayToString(.Lines), Font, ForeColor)
                    length = rh.GetSingleLineWidth(g)
                Catch ex As Exception
                    g.Dispose()
                    RaiseEvent ErrorTrap(Me, New HelpBubbleErrorEventArgs(ex.Message, _ctlOwner))
                    Return
                End Try
                Select Case length
                    Case Is < 600
                        length = 250
                    Case Is < 1200
                        length = 275
                    Case Is < 2400
                        length = 300
                    Case Is < 4800
                        length = 400
                    Case Is < 8000
                        length = 800
                    Case Else
                        length = 1200
                End Select
                Dim TitleSF As SizeF = g.MeasureString(title, .TitleFont)
                Dim TitleWidth As Integer = CType(TitleSF.Width, Integer)

                If TitleWidth > length Then
                    length = TitleWidth + 30
                End If
                Dim isOverride As Boolean = False

                If preShowArgs.OverrideWidth > length Then

                    length = preShowArgs.OverrideWidth

                    If length > .DrawBMP.Width Then

                        .RegenBMP(preShowArgs.OverrideWidth)

                    End If
                    isOverride = True
                Else
                    .RegenBMP(length)
                End If
                Dim g2 As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(.DrawBMP)

                If TitleWidth = 0 AndAlso Me.DefaultButton <> DefaultButtons.None Then
                    TitleWidth = 1
                End If
                rh.RenderText(g2, Me.BackColor1, Me.BackColor2, _gradient, CType(_titleFont.Size, Integer), TitleWidth, length, isOverride, Me.Font, Me.ForeColor)
                .SetWidth = CType(g2.ClipBounds.Width, Integer)
                .SetHeight = CType(g2.ClipBounds.Height, Integer)

                ' PositionTalkPoint is not called in this overload. _Position stays at PT, so the
                ' balloon's top-left corner lands on PT and the talk spot only changes how the
                ' outline is drawn.
                _Position = PT
                If CtlOwner IsNot Nothing Then _userPointToClient = CtlOwner.PointToClient(PT)
                .TalkSpot = TalkSpot

                If CtlOwner IsNot Nothing Then
                    Try
                        RemoveHandler CtlOwner.FindForm.LocationChanged, AddressOf LocationChanged
                    Catch

                    End Try
                    AddHandler CtlOwner.FindForm.LocationChanged, AddressOf LocationChanged

                Else
                    .ParentCtl = Nothing 'Null ahead of time.
                End If

                g2.Dispose()
                g.Dispose()

                Dim postRenderArgs As New HelpBubblePostRenderEventArgs(text, title, Nothing, BalloonHelpForm.Size)
                RaiseEvent AfterRender(Me, postRenderArgs)
                ReadyToShow = True

            End With
        Else
            If BalloonHelpForm.Opacity > 0 Then BalloonHelpForm.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Hover entry point for controls registered through SetHelpLines. While a persistent balloon
    ''' is up, hovering other controls shows nothing.
    ''' </summary>
    Private Sub HelpMouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        If Me.license Is Nothing OrElse Me.license.LicenseKey = "invalid" Then Return
        If Not Active Then Exit Sub
        If BalloonHelpForm.persistent Then Return

        cancelshow = False
        If _initialDelay > 0 Then
            Me.TimerInitialDelay.Start()
        Else
            TimerInitialDelay.Interval = 2
            TimerInitialDelay.Start()
        End If

        Dim ctl As Control = CType(sender, Control)

        If Not ctl.Enabled Then Exit Sub

        Dim preShowArgs As New HelpBubblePreShowEventArgs(GetHelpText(ctl), GetTitle(ctl), ctl, 0)
        RaiseEvent BeforeShow(Me, preShowArgs)

        If preShowArgs.Cancel Then
            Return
        End If

        ' Text or title changed in BeforeShow is written back to the control's entries, so the
        ' change also applies to later hovers.
        If Not preShowArgs.Text Is Nothing AndAlso Not preShowArgs.Text.Equals(GetHelpText(ctl)) Then
            SetHelpText(ctl, preShowArgs.Text)
        End If

        If Not preShowArgs.Title Is Nothing AndAlso Not preShowArgs.Title.Equals(GetTitle(ctl)) Then
            SetTitle(ctl, preShowArgs.Title)
        End If

        Dim HL() As String = GetHelpLines(ctl)
        Dim title As String = GetTitle(ctl)

        If Not HL Is Nothing AndAlso HL.Length > 0 Then
            With Me.BalloonHelpForm

                Dim g As System.Drawing.Graphics = .CreateGraphics

                .Opacity = 0

                .Lines = HL
                .Title = title

                Dim rh As RenderHTML, length As Integer

                Try
                    rh = New RenderHTML(ConvertStringArrayToString(.Lines), Font, ForeColor)
                    length = rh.GetSingleLineWidth(g)
                Catch ex As Exception
                    g.Dispose()
                    RaiseEvent ErrorTrap(Me, New HelpBubbleErrorEventArgs(ex.Message, ctl))
                    Return
                End Try

                Select Case length
                    Case Is < 600
                        length = 250
                    Case Is < 1200
                        length = 275
                    Case Is < 2400
                        length = 300
                    Case Is < 4800
                        length = 400
                    Case Is < 8000
                        length = 800
                    Case Else
                        length = 1200
                End Select

                Dim TitleSF As SizeF = g.MeasureString(title, .TitleFont)
                Dim TitleWidth As Integer = CType(TitleSF.Width, Integer)

                If TitleWidth > length Then
                    length = TitleWidth + 30
                End If

                Dim isOverride As Boolean = False

                If preShowArgs.OverrideWidth > length Then

                    length = preShowArgs.OverrideWidth

                    If length > .DrawBMP.Width Then

                        .RegenBMP(preShowArgs.OverrideWidth)

                    End If
                    isOverride = True
                Else
                    .RegenBMP(length)
                End If
                Dim g2 As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(.DrawBMP)

                If TitleWidth = 0 AndAlso Me.DefaultButton <> DefaultButtons.None Then
                    TitleWidth = 1
                End If

                Dim FillAway As Integer = 0

                If .TitleFont.ToString.Length > 0 Then FillAway = CType(_titleFont.Size, Integer)

                rh.RenderText(g2, Me.BackColor1, Me.BackColor2, _gradient, FillAway, TitleWidth, length, isOverride, Me.Font, Me.ForeColor)
                .SetWidth = CType(g2.ClipBounds.Width, Integer)
                .SetHeight = CType(g2.ClipBounds.Height, Integer)

                PositionTalkPoint(ctl, _Position, _TalkSpot)
                .TalkSpot = _TalkSpot

                ' ParentCtl accepts a value only while none is held, so this assignment takes
                ' effect only for the first control that gets a balloon.
                .ParentCtl = ctl
                g.Dispose()
                g2.Dispose()
                Dim postRenderArgs As New HelpBubblePostRenderEventArgs(GetHelpText(ctl), GetTitle(ctl), ctl, BalloonHelpForm.Size)
                RaiseEvent AfterRender(Me, postRenderArgs)
                ReadyToShow = True

            End With
        Else
            If BalloonHelpForm.Opacity > 0 Then BalloonHelpForm.Hide()
        End If
    End Sub
    ''' <summary>
    ''' Sets cancelshow so a balloon still waiting on the initial delay is never shown.
    ''' BalloonForm.Hide starts the fade at once, skipping DelayBeforeFadeout.
    ''' </summary>
    Private Sub HelpMouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        If BalloonHelpForm.persistent Then Return

        Dim ctl As Control = CType(sender, Control)

        Dim HL() As String = GetHelpLines(ctl)

        cancelshow = True

        If Not HL Is Nothing AndAlso HL.Length > 0 Then
            BalloonHelpForm.Hide()

            _isVisible = False
        End If
    End Sub

    ''' <summary>
    ''' Borderless form, absent from the taskbar, that paints a pre-rendered bitmap, the title,
    ''' buttons and outline. It fades out by lowering Opacity on a timer.
    ''' </summary>
    Private Class BalloonForm
        Inherits Form

        ''' <summary>
        ''' Adds a handler for the InfoButton Click Event
        ''' </summary>
        ''' <param name="sender">Balloon Window</param>
        ''' <param name="e">Null Args</param>
        Friend Event InfoButton_Clicked(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>
        ''' Adds a handler for the QuestionButton Click Event
        ''' </summary>
        ''' <param name="sender">Balloon Window</param>
        ''' <param name="e">Null Args</param>
        Friend Event QuestionButton_Clicked(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>
        ''' Adds a handler for the CloseButton Click Event
        ''' </summary>
        ''' <param name="sender">Balloon Window</param>
        ''' <param name="e">Null Args</param>
        Friend Event CloseButton_Clicked(ByVal sender As Object, ByVal e As EventArgs)

        ''' <summary>
        ''' Adds a handler for the HyperLink Click Event
        ''' </summary>
        Friend Event HyperLink_Clicked(ByVal sender As Object, ByVal e As HelpBubbleEventArgs)


        Friend Event Control_Clicked(ByVal sender As Object, ByVal e As HelpBubbleControlEventArgs)

        Friend Event ErrorTrap(ByVal sender As Object, ByVal e As HelpBubbleErrorEventArgs)

        ''' <summary>
        ''' Pointer to the owner that calls this balloon.
        ''' </summary>
        Private _ParentCtl As Control

        ''' <summary>
        ''' Default Font For Title.
        ''' </summary>
        Friend TitleFont As New Font("Tahoma", 9, FontStyle.Regular)
        ''' <summary>
        ''' Default Color for Font
        ''' </summary>
        Friend TitleForeColor As Color = Color.Black
        ''' <summary>
        ''' Defines whether to show the default shadow
        ''' </summary>
        Friend ShowShadow As Boolean = True

        ''' <summary>
        ''' Buttons that are displayed are handled on this variable
        ''' </summary>
        Private _defaultButton As DefaultButtons

        ''' <summary>
        ''' Pointer for the RenderBMP
        ''' </summary>
        Private _RenderBMP As Bitmap

        ''' <summary>
        ''' Balloon Width
        ''' </summary>
        Private _width As Integer

        ''' <summary>
        ''' Balloon Height
        ''' </summary>
        Private _height As Integer

        ''' <summary>
        ''' Boolean field to hold mouse button state
        ''' </summary>
        Private IsMousePressed As Boolean = False

        ''' <summary>
        ''' Boolean to keep the balloon from fading out automatically
        ''' </summary>
        ''' <remarks>Boolean to keep the balloon from fading out automatically</remarks>
        Friend persistent As Boolean

        ''' <summary>
        ''' Defines the interval for the fading of the balloon in milliseconds
        ''' </summary>
        Private _FadeoutTime As Integer = 30

        ''' <summary>
        ''' Defines the interval, to wait before fading the balloon
        ''' </summary>
        Private _DelayBeforeFadeout As Integer = 300

        Private HideTimer As New System.Windows.Forms.Timer

        Friend WaitToHideTimer As New System.Windows.Forms.Timer

        ''' <summary>
        ''' Talkspot's position on the balloon
        ''' </summary>
        Private _TalkSpot As TALKPOINTS

        Private GRect As New CustomRects

        Private MouseOverCtl As Control

        Friend HelpBubbleType As HelpBubbleWindowTypes = HelpBubbleWindowTypes.Balloon

        Private _lines() As String
        Private _title As String
        Private ClientRect As New Rectangle

        Private gp As New GraphicsPath

        Private outlinePen As New Pen(Color.Black, 1)

        ''' <summary>
        ''' Loaded from resources embedded beside this type. Constructing the form fails if any of
        ''' them is missing.
        ''' </summary>
        Private BTN_CLOSE_UP As New Bitmap(Me.GetType, "up_close.gif")
        Private BTN_CLOSE_DN As New Bitmap(Me.GetType, "down_close.gif")

        Private BTN_INFO_UP As New Bitmap(Me.GetType, "up_info.gif")
        Private BTN_INFO_DN As New Bitmap(Me.GetType, "down_info.gif")

        Private BTN_QUESTION_UP As New Bitmap(Me.GetType, "up_question.gif")
        Private BTN_QUESTION_DN As New Bitmap(Me.GetType, "down_question.gif")

        Private BTN_CLOSE_REGION As Region
        Private BTN_INFO_REGION As Region
        Private BTN_QUESTION_REGION As Region

#Region " Windows Designer Generated Code "

        Public Sub New()
            MyBase.New()

            HideTimer.Enabled = False
            HideTimer.Interval = FadeoutTime

            WaitToHideTimer.Enabled = False
            WaitToHideTimer.Interval = DelayBeforeFadeout

            AddHandler HideTimer.Tick, AddressOf HideTick
            AddHandler WaitToHideTimer.Tick, AddressOf WaitToHideTick

            With Me
                .FormBorderStyle = FormBorderStyle.None
                .ShowInTaskbar = False
            End With

            ' Initial render buffer, 1405 px wide. Show reallocates it through RegenBMP.
            _RenderBMP = New Bitmap(1405, 1550)
            ' All drawing happens in OnPaint. Double buffering avoids flicker while the balloon
            ' fades, and ResizeRedraw repaints after every SetWidth or SetHeight.
            SetStyle(ControlStyles.DoubleBuffer, True)
            SetStyle(ControlStyles.UserPaint, True)


            SetStyle(ControlStyles.ResizeRedraw, True)
        End Sub

        'Form overrides dispose to clean up the component list.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                gp.Dispose()
                outlinePen.Dispose()
                TitleFont.Dispose()
                WaitToHideTimer.Stop()

                WaitToHideTimer.Dispose()

                HideTimer.Stop()
                HideTimer.Dispose()

                _RenderBMP.Dispose()

                BTN_CLOSE_UP.Dispose()
                BTN_CLOSE_DN.Dispose()
                BTN_INFO_UP.Dispose()
                BTN_INFO_DN.Dispose()
                BTN_QUESTION_UP.Dispose()
                BTN_QUESTION_DN.Dispose()
            Catch

            End Try

            MyBase.Dispose(True)

        End Sub

#End Region

        ''' <summary>
        ''' Defines the interval for the fading of the balloon in milliseconds
        ''' </summary>
        Friend Property FadeoutTime() As Integer
            Get
                Return _FadeoutTime
            End Get
            Set(ByVal Value As Integer)
                _FadeoutTime = Value
                Me.HideTimer.Interval = _FadeoutTime
            End Set
        End Property

        ''' <summary>
        ''' Gets or Sets the interval to wait before Fading the Balloon
        ''' </summary>
        Friend Property DelayBeforeFadeout() As Integer
            Get
                Return _DelayBeforeFadeout
            End Get
            Set(ByVal Value As Integer)
                _DelayBeforeFadeout = Value
                Me.WaitToHideTimer.Interval = _DelayBeforeFadeout
            End Set
        End Property

        ''' <summary>
        ''' DelayBeforeFadeout elapses once, then the fade begins.
        ''' </summary>
        Private Sub WaitToHideTick(ByVal sender As Object, ByVal e As EventArgs)
            WaitToHideTimer.Stop()
            HideTimer.Start()
        End Sub
        ''' <summary>
        ''' Each tick lowers opacity by 0.1, so a full fade takes about ten ticks: roughly 300 ms at
        ''' the default FadeoutTime of 30. The timer is stopped while a tick is handled and
        ''' restarted afterwards, so ticks never overlap.
        ''' </summary>
        Private Sub HideTick(ByVal sender As Object, ByVal e As EventArgs)

            With CType(sender, Timer)

                .Stop()
                If .Interval = 1 Then
                    Opacity = 0
                    MyBase.Hide()
                    LorveTor.GARLAVIO.WIN32.API.ShowWindow(Me.Handle.ToInt32, _
                        LorveTor.Common.ShowWindowCommands.SW_HIDE)
                    Exit Sub
                End If
                Opacity = Opacity - 0.1

                If Opacity <= 0 Then
                    .Stop()
                    Opacity = 0

                    MyBase.Hide()
                    LorveTor.GARLAVIO.WIN32.API.ShowWindow(Me.Handle.ToInt32, Common.ShowWindowCommands.SW_HIDE)
                Else
                    .Start()
                End If
            End With
        End Sub

        ' simple properties needed for drawing/fuctioning
        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                ' Builds a number from the major and minor version: 5.0 gives 50, 5.1 gives 51,
                ' 6.1 gives 61 and 10.0 gives 100. Majors below 5 give 40 or less. Only values
                ' above 50 get the shadow.
                Dim Version As New StringBuilder(System.Environment.OSVersion.Version.Major.ToString)
                If CType(Version.ToString, Integer) >= 5 Then
                    Version.Append(System.Environment.OSVersion.Version.Minor.ToString)
                Else
                    Version.Append("0")
                End If

                If ShowShadow And CType(Version.ToString, Integer) > 50 Then
                    Const CS_DROPSHADOW As Integer = 133128
                    Dim cp As CreateParams = MyBase.CreateParams
                    ' ClassStyle is replaced, not combined. CreateParams is read when the handle
                    ' is created, so a ShowShadow change applies only to a window created
                    ' afterwards.
                    cp.ClassStyle = CS_DROPSHADOW
                    Return cp
                Else
                    Return MyBase.CreateParams
                End If

            End Get
        End Property

        Friend Property ParentCtl() As Control
            Get
                Return _ParentCtl
            End Get
            Set(ByVal Value As Control)
                ' Assignments take effect only while no parent is held. Later assignments,
                ' including Nothing, leave the first value in place.
                If Me.ParentCtl Is Nothing Then
                    _ParentCtl = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Subroutine designed to reset the bitmap as a larger image so we don't block out any drawing
        ''' </summary>
        Friend Sub RegenBMP(ByVal Width As Integer)
            ' Any Graphics or reference obtained from the old DrawBMP must be dropped before this
            ' call. The height stays 1550; only the width changes.
            Me._RenderBMP.Dispose() 'Fear of memory leaks

            _RenderBMP = New Bitmap(Width, 1550)
        End Sub

        WriteOnly Property DefaultButton() As DefaultButtons
            Set(ByVal value As DefaultButtons)
                _defaultButton = value
            End Set
        End Property

        Friend Property SetHeight() As Integer
            Get
                Return _height
            End Get
            Set(ByVal Value As Integer)

                _height = Value
                Me.Height = Value

            End Set
        End Property

        Friend Property SetWidth() As Integer
            Get
                Return _width
            End Get
            Set(ByVal Value As Integer)

                _width = Value
                Me.Width = Value

            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the talk spot property
        ''' </summary>
        ''' <value>One of the four states contained in the TALKSPOT enum TALKSPOT</value>
        Friend Property TalkSpot() As TALKPOINTS
            Get
                Return _TalkSpot
            End Get
            Set(ByVal Value As TALKPOINTS)

                _TalkSpot = Value

            End Set
        End Property

        Friend Property DrawBMP() As Bitmap

            Get
                Return Me._RenderBMP
            End Get

            Set(ByVal value As Bitmap)
                Me._RenderBMP = value
            End Set

        End Property

        ''' <summary>
        ''' Hides the control... based on if the hide is asked for, or if the balloon will fade on its own
        ''' </summary>
        Overloads Sub Hide()

            ' Starts the fade immediately, skipping DelayBeforeFadeout. Does nothing for a
            ' persistent balloon or one already at opacity 0.
            If persistent Then Exit Sub
            If Me.Opacity = 0 Then Exit Sub
            WaitToHideTimer.Stop()
            HideTimer.Start()

        End Sub

        Overloads Sub Show(ByVal Now As Boolean)
            Me.WaitToHideTimer.Stop()
            Me.HideTimer.Stop()

            Me.Width = Me.SetWidth
            Me.Height = Me.SetHeight

            ' Button hit regions are laid out right to left, 18 px apart and 19 px from the top.
            ' With width 300 and all three buttons, close ends at 282, question at 264 and info at
            ' 246. Each region is a square sized by its image's width.
            Dim MaxWidth As Integer = Me.Width
            Dim btn_close, btn_question, btn_info As Control
            If (_defaultButton And DefaultButtons.Close) = DefaultButtons.Close Then

                MaxWidth -= 18


                btn_close = New Control
                btn_close.Name = "BTN_CLOSE"

                BTN_CLOSE_REGION = New Region(New Rectangle(MaxWidth - BTN_CLOSE_UP.Width, 19, BTN_CLOSE_UP.Width, BTN_CLOSE_UP.Width))

                RegionHandler.Add(BTN_CLOSE_REGION, btn_close)
            End If

            If (_defaultButton And DefaultButtons.Question) = DefaultButtons.Question Then

                MaxWidth -= 18


                btn_question = New Control
                btn_question.Name = "BTN_QUESTION"

                BTN_QUESTION_REGION = New Region(New Rectangle(MaxWidth - BTN_QUESTION_UP.Width, 19, BTN_QUESTION_UP.Width, BTN_QUESTION_UP.Width))

                RegionHandler.Add(BTN_QUESTION_REGION, btn_question)

            End If

            If (_defaultButton And DefaultButtons.Info) = DefaultButtons.Info Then

                MaxWidth -= 18


                btn_info = New Control
                btn_info.Name = "BTN_INFO"

                BTN_INFO_REGION = New Region(New Rectangle(MaxWidth - BTN_INFO_UP.Width, 19, BTN_INFO_UP.Width, BTN_INFO_UP.Width))

                RegionHandler.Add(BTN_INFO_REGION, btn_info)
            End If

            ' The window region follows the outline for this show's size and talk spot.
            BuildOutline()
            Me.Region = RegionFromPath(gp)

            ' Shows without activating, so focus stays in the host form.
            LorveTor.GARLAVIO.WIN32.API.ShowWindow(Me.Handle.ToInt32, LorveTor.Common.ShowWindowCommands.SW_SHOWNOACTIVATE)
            Opacity = 1
            Me.Invalidate()

            If Not persistent Then
                WaitToHideTimer.Start()
            End If
        End Sub

        Public Property Title() As String
            Get
                Return Me._title

            End Get
            Set(ByVal Value As String)
                Me._title = Value
                Me.Invalidate()
            End Set
        End Property

        Public Property Lines() As String()
            Get
                Return Me._lines
            End Get
            Set(ByVal Value As String())
                Me._lines = Value

                Me.Invalidate()

            End Set
        End Property

        ' Create new region from supplied graphics path
        Private Function RegionFromPath(ByRef gp As GraphicsPath) As Region
            ' Scales the region by 1 + 2/size and shifts it by -1, growing it about a pixel on
            ' each side so the path's outline is not clipped. With width 300 the region spans
            ' roughly -1 to 301.
            Dim rgn As Region
            Dim sx, sy As Single
            Dim mx As Matrix

            If gp Is Nothing Then
                Throw New ArgumentNullException("gp")
            End If

            ' Create region from graphics path
            rgn = New Region(gp)

            ' Scale adjustment for NT4
            sx = 1.0F + 2.0F / Me.Width
            sy = 1.0F + 2.0F / Me.Height

            ' Create matrix for scaling
            mx = New Matrix
            mx.Scale(sx, sy)

            ' Align with top left of the screen
            mx.Translate(-1, -1)

            ' Transform current region
            rgn.Transform(mx)

            ' Return region
            Return rgn

        End Function

        ''' <summary>
        ''' Handles the drawing of the balloon and its components
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

            ' The bitmap is drawn 16 px to the right. The title is drawn at (20, 20), in line with
            ' the button row at 19.
            e.Graphics.PixelOffsetMode = PixelOffsetMode.None

            ' Draw rendered image...
            e.Graphics.DrawImage(Me._RenderBMP, 16, 0, _
                New Rectangle(0, 0, _RenderBMP.Width, _RenderBMP.Height), GraphicsUnit.Pixel)


            'Then render the title

            If Not Me.Title Is Nothing AndAlso Me.Title.Length > 0 Then

                Dim titlePen As New Pen(TitleForeColor)
                e.Graphics.DrawString(Me.Title, TitleFont, titlePen.Brush, 20, 20)
                titlePen.Dispose()
            End If

            If _defaultButton <> DefaultButtons.None Then DrawButtons(e.Graphics)

            ' Draw balloon graphics path...
            BuildOutline()
            e.Graphics.DrawPath(outlinePen, gp)

            MyBase.OnPaint(e)
        End Sub

        ''' <summary>
        ''' Rebuilds gp for the window type, current size and talk spot: on every paint, and before
        ''' Show sets the window region from it.
        ''' </summary>
        Private Sub BuildOutline()
            gp.Dispose()
            If Me.HelpBubbleType = HelpBubbleWindowTypes.Balloon Then
                ' The square type is inset 16 px from the top-left corner.
                gp = GRect.DrawRoundGraphicPaths(New Rectangle(0, 0, Me._width, Me._height), 14, TalkSpot)
            Else
                gp = GRect.DrawSquareGraphicPaths(New Rectangle(16, 16, Me._width - 25, Me._height - 25))
            End If
        End Sub

        ''' <summary>
        ''' Draws the buttons into the buffer
        ''' </summary>
        Private Sub DrawButtons(ByVal g As System.Drawing.Graphics)

            If (_defaultButton And DefaultButtons.Close) = DefaultButtons.Close Then

                If BTN_CLOSE_REGION IsNot Nothing Then
                    ' The down image is drawn only while the mouse is pressed over that same
                    ' button.
                    If IsMousePressed AndAlso MouseOverCtl.Name = "BTN_CLOSE" Then
                        g.DrawImage(BTN_CLOSE_DN, BTN_CLOSE_REGION.GetBounds(g))
                    Else
                        g.DrawImage(BTN_CLOSE_UP, BTN_CLOSE_REGION.GetBounds(g))
                    End If
                End If
            End If

            If (_defaultButton And DefaultButtons.Info) = DefaultButtons.Info Then
                If BTN_INFO_REGION IsNot Nothing Then
                    If IsMousePressed AndAlso MouseOverCtl.Name = "BTN_INFO" Then
                        g.DrawImage(BTN_INFO_DN, BTN_INFO_REGION.GetBounds(g))
                    Else

                        g.DrawImage(BTN_INFO_UP, BTN_INFO_REGION.GetBounds(g))

                    End If
                End If
            End If

            If (_defaultButton And DefaultButtons.Question) = DefaultButtons.Question Then

                If BTN_QUESTION_REGION IsNot Nothing Then
                    If IsMousePressed AndAlso MouseOverCtl.Name = "BTN_QUESTION" Then
                        g.DrawImage(BTN_QUESTION_DN, BTN_QUESTION_REGION.GetBounds(g))
                    Else
                        g.DrawImage(BTN_QUESTION_UP, BTN_QUESTION_REGION.GetBounds(g))

                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Redraws the RADIO inputtype to the bounds on the screen
        ''' </summary>
        ''' <param name="g">Bounded Red</param>
        ''' <param name="tf">TableFormat for control</param>
        Private Sub ReDrawRadio(ByVal g As System.Drawing.Graphics, ByVal tf As HTMLFormat)
            ' Draws straight into the render bitmap at the input's bounds, so the new state
            ' appears when the form next repaints.
            Dim bs As ButtonState
            If tf.InputType.Checked Then
                bs = ButtonState.Checked
            Else
                bs = ButtonState.Normal
            End If

            ControlPaint.DrawRadioButton(g, tf.InputType.Bounds, bs)

        End Sub

        ''' <summary>
        ''' Redraws the CheckBox inputtype to the bounds on the screen
        ''' </summary>
        ''' <param name="g">Bounded Red</param>
        ''' <param name="tf">TableFormat for control</param>
        Private Sub ReDrawCheckBox(ByVal g As System.Drawing.Graphics, ByVal tf As HTMLFormat)

            Dim bs As ButtonState
            If tf.InputType.Checked Then
                bs = ButtonState.Checked
            Else
                bs = ButtonState.Normal
            End If

            ControlPaint.DrawCheckBox(g, tf.InputType.Bounds, bs)
        End Sub

        ''' <summary>
        ''' Hovering the balloon cancels a pending or running fade and restores full opacity.
        ''' </summary>
        Private Sub BalloonForm_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles Me.MouseEnter
            If persistent Then Exit Sub
            WaitToHideTimer.Stop()

            HideTimer.Stop()

            Opacity = 1
        End Sub

        ''' <summary>
        ''' Leaving the balloon restarts the wait, so the fade begins DelayBeforeFadeout later.
        ''' </summary>
        Private Sub BalloonForm_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles Me.MouseLeave
            If persistent Then Exit Sub
            WaitToHideTimer.Start()

        End Sub

        Private Sub BalloonForm_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

            If RegionHandler.InBounds(e.X, e.Y, MouseOverCtl) Then

                Dim t As HTMLFormat = CType(MouseOverCtl.Tag, HTMLFormat)
                If Not t Is Nothing Then
                    ' The hand cursor is shown only over hyperlink regions, not over checkboxes or
                    ' radios.
                    If Not t.IsInputType Then
                        Cursor.Current = Cursors.Hand
                        Return
                    End If
                End If
            End If
            If Cursor.Current.Equals(Cursors.Default) Then Cursor.Current = Cursors.Default
        End Sub

        ''' <summary>
        ''' Handles the Mouse when it is pressed</summary>
        Private Sub BalloonForm_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown

            'take the current location and look it up in the rectangle collection;
            'if the point is contained in one, mark the mouse as pressed over it.

            'loop for checkbox or radiobuttons
            If RegionHandler.InBounds(e.X, e.Y, MouseOverCtl) Then

                IsMousePressed = True

                Dim t As HTMLFormat = CType(MouseOverCtl.Tag, HTMLFormat)
                If Not t Is Nothing Then

                    If t.IsInputType Then
                        ' The toggle happens on press. MouseUp then reports the toggled state and
                        ' lets the handler change it.
                        t.InputType.Checked = Not t.InputType.Checked

                    End If
                End If
                Me.Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' Handles how the button is presented
        ''' </summary>
        Private Sub BalloonForm_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp

            'take the current location and look it up in the rectangle collection;
            'if the point is contained in one, handle the click for it.


            If RegionHandler.InBounds(e.X, e.Y, MouseOverCtl) Then
                IsMousePressed = False
                Dim t As HTMLFormat = CType(MouseOverCtl.Tag, HTMLFormat)

                If Not t Is Nothing AndAlso t.IsInputType Then


                    Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(_RenderBMP)
                    Dim controlArgs As HelpBubbleControlEventArgs
                    Select Case t.InputType.Type.ToLower

                        Case "checkbox"

                            controlArgs = New HelpBubbleControlEventArgs("CheckBox", t.InputType.Name, t.InputType.Value, t.InputType.Checked)
                            RaiseEvent Control_Clicked(sender, controlArgs)

                            ' Writes back whatever the Control_Clicked handler left in Value and
                            ' Checked.
                            t.InputType.Value = controlArgs.Value
                            t.InputType.Checked = controlArgs.Checked
                            ReDrawCheckBox(g, t)


                        Case "radio"

                            controlArgs = New HelpBubbleControlEventArgs("Radio", t.InputType.Name, t.InputType.Value, t.InputType.Checked)
                            RaiseEvent Control_Clicked(sender, controlArgs)

                            ' Checking a radio first clears every radio returned by
                            ' RegionHandler.GetAllRadio, not only those that share a name.
                            If controlArgs.Checked Then
                                Dim ar As ArrayList = RegionHandler.GetAllRadio()
                                Dim i As Integer
                                For i = 0 To ar.Count - 1
                                    Dim h As HTMLFormat = CType(ar(i), HTMLFormat)
                                    h.InputType.Checked = False

                                    ReDrawRadio(g, h)
                                Next

                            End If

                            t.InputType.Value = controlArgs.Value
                            t.InputType.Checked = controlArgs.Checked
                            ReDrawRadio(g, t)


                    End Select
                    g.Dispose()

                Else

                    ' Buttons and hyperlinks start closing the balloon before their event is
                    ' raised.
                    Me.Hide()

                    Select Case MouseOverCtl.Name
                        Case "BTN_INFO"
                            RaiseEvent InfoButton_Clicked(sender, New EventArgs)
                        Case "BTN_QUESTION"
                            RaiseEvent QuestionButton_Clicked(sender, New EventArgs)
                        Case "BTN_CLOSE"
                            RaiseEvent CloseButton_Clicked(sender, New EventArgs)
                        Case Else
                            'Always assume that its a hyperlink.
                            'as per the library reference guide. Closes and buttons are not sent (Closes by default)

                            Dim e2 As New HelpBubbleEventArgs(t.HyperLink.HRef, t.HyperLink.HelpNameSpace, t.Text)

                            RaiseEvent HyperLink_Clicked(sender, e2)
                            ' Handled skips the built-in help navigation.
                            If e2.Handled Then Exit Sub

                            Try


                                ' With a namespace, HRef is opened as a topic in that help file.
                                ' Otherwise HRef itself is passed to Help.ShowHelp.
                                If Not t.HyperLink.HelpNameSpace Is Nothing AndAlso t.HyperLink.HelpNameSpace.Length > 0 Then

                                    Help.ShowHelp(Me.ParentCtl, t.HyperLink.HelpNameSpace, HelpNavigator.Topic, t.HyperLink.HRef)
                                Else
                                    Help.ShowHelp(Me.ParentCtl, t.HyperLink.HRef)
                                End If

                            Catch ex As Exception

                                RaiseEvent ErrorTrap(Nothing, New HelpBubbleErrorEventArgs(ex.Message, Me.ParentCtl))

                            End Try

                    End Select


                End If


            End If
            ' Always released and repainted, even when the release falls outside every region.
            IsMousePressed = False
            Me.Invalidate()

        End Sub

#Region " Ignore Property and Events "
        ''' <summary>
        ''' Inherited Form properties hidden from the designer and from serialization.
        ''' </summary>
        <Browsable(False), _
            EditorBrowsable(EditorBrowsableState.Advanced), _
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
            Public Overrides Property BackColor() As Color
            Get
                Return MyBase.BackColor
            End Get
            Set(ByVal Value As Color)
                MyBase.BackColor = Value
            End Set
        End Property

        <Browsable(False), _
                    EditorBrowsable(EditorBrowsableState.Advanced), _
                    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
                    Public Overloads Property AutoScale() As Boolean
            Get
                Return MyBase.AutoScale
            End Get
            Set(ByVal Value As Boolean)
                MyBase.AutoScale = Value
            End Set
        End Property

        <Browsable(False), _
                    EditorBrowsable(EditorBrowsableState.Advanced), _
                    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
                    Public Overloads Property AutoScroll() As Boolean
            Get
                Return MyBase.AutoScroll
            End Get
            Set(ByVal Value As Boolean)
                MyBase.AutoScroll = Value
            End Set
        End Property

        <Browsable(False), _
            EditorBrowsable(EditorBrowsableState.Advanced), _
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
            Public Overloads Property AutoScrollMargin() As Size
            Get
                Return MyBase.AutoScrollMargin
            End Get
            Set(ByVal Value As System.Drawing.Size)
                MyBase.AutoScrollMargin = Value
            End Set
        End Property

        <Browsable(False), _
                    EditorBrowsable(EditorBrowsableState.Advanced), _
                    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
                    Public Overloads Property AutoScrollMinSize() As Size
            Get
                Return MyBase.AutoScrollMinSize
            End Get
            Set(ByVal Value As System.Drawing.Size)
                MyBase.AutoScrollMinSize = Value
            End Set
        End Property

        <Browsable(False), _
                    EditorBrowsable(EditorBrowsableState.Advanced), _
                    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
                    Public Overloads Property AutoScrollPosition() As System.Drawing.Point
            Get
                Return MyBase.AutoScrollPosition
            End Get
            Set(ByVal Value As System.Drawing.Point)
                MyBase.AutoScrollPosition = Value
            End Set
        End Property

#End Region
    End Class

#Region "Timer Handlers"

    ''' <summary>
    ''' Handles the Initial Delay ticking
    ''' </summary>
    Private Sub TimerInitialDelay_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerInitialDelay.Tick
        ' This tick repeats until the render path in Show or HelpMouseEnter sets ReadyToShow. The
        ' initial delay is therefore a minimum: the balloon appears on the first tick after
        ' rendering has finished. ReadyToShow must stay the last thing those paths set.
        If Not ReadyToShow Then Exit Sub
        TimerInitialDelay.Stop()

        ReadyToShow = False
        ' HelpMouseLeave sets cancelshow when the mouse leaves before the delay elapses. The
        ' rendered balloon is then dropped without being shown, and the flag is cleared for the
        ' next hover.
        If cancelshow Then
            cancelshow = False
            Exit Sub
        End If

        _isVisible = True

        With BalloonHelpForm

            ' Position has already been offset by PositionTalkPoint so that the talk spot lands on
            ' the anchor. NOSIZE keeps the size set during rendering. HWND_TOPMOST with NOACTIVATE
            ' keeps the balloon above other windows without taking focus from the host form.
            LorveTor.GARLAVIO.WIN32.API.SetWindowPos(.Handle.ToInt32, SpecialWindowHandles.HWND_TOPMOST, _
                    Position.X, Position.Y, _
                    0, 0, _
            SetWindowPosFlags.SWP_NOACTIVATE Or SetWindowPosFlags.SWP_NOSIZE)

            .Show(False)

        End With
    End Sub

#End Region

End Class
