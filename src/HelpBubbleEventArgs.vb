''' <summary>
''' HyperLink_Clicked: the link clicked. Setting Handled skips Help.ShowHelp.
''' </summary>
Public Class HelpBubbleEventArgs
    Inherits EventArgs
    Public ReadOnly Property HRef As String
    Public ReadOnly Property HelpNameSpace As String
    Public ReadOnly Property Text As String
    Public Property Handled As Boolean

    Public Sub New(ByVal href As String, ByVal helpNameSpace As String, ByVal text As String)
        Me.HRef = href
        Me.HelpNameSpace = helpNameSpace
        Me.Text = text
    End Sub
End Class

''' <summary>
''' BeforeShow: Cancel stops the show; a new Text or Title is written back to the control; an
''' OverrideWidth wider than the computed width widens the balloon.
''' </summary>
Public Class HelpBubblePreShowEventArgs
    Inherits CancelEventArgs
    Public Property Text As String
    Public Property Title As String
    Public ReadOnly Property Control As Control
    Public Property OverrideWidth As Integer

    Public Sub New(ByVal text As String, ByVal title As String, ByVal control As Control, ByVal overrideWidth As Integer)
        Me.Text = text
        Me.Title = title
        Me.Control = control
        Me.OverrideWidth = overrideWidth
    End Sub
End Class

''' <summary>
''' AfterRender: what was rendered and the balloon's size.
''' </summary>
Public Class HelpBubblePostRenderEventArgs
    Inherits EventArgs
    Public ReadOnly Property Text As String
    Public ReadOnly Property Title As String
    Public ReadOnly Property Control As Control
    Public ReadOnly Property Size As Size

    Public Sub New(ByVal text As String, ByVal title As String, ByVal control As Control, ByVal size As Size)
        Me.Text = text
        Me.Title = title
        Me.Control = control
        Me.Size = size
    End Sub
End Class

''' <summary>
''' ParentMoved: the balloon on screen when its owner's form moved. Setting Handled stops the
''' default reposition or hide.
''' </summary>
Public Class HelpBubbleMovingEventArgs
    Inherits EventArgs
    Public ReadOnly Property Text As String
    Public ReadOnly Property Title As String
    Public ReadOnly Property Control As Control
    Public Property Handled As Boolean

    Public Sub New(ByVal text As String, ByVal title As String, ByVal control As Control)
        Me.Text = text
        Me.Title = title
        Me.Control = control
    End Sub
End Class

''' <summary>
''' Control_Clicked: a checkbox or radio in the balloon. What the handler leaves in Value and
''' Checked is kept.
''' </summary>
Public Class HelpBubbleControlEventArgs
    Inherits EventArgs
    Public ReadOnly Property Type As String
    Public ReadOnly Property Name As String
    Public Property Value As String
    Public Property Checked As Boolean

    Public Sub New(ByVal type As String, ByVal name As String, ByVal value As String, ByVal checked As Boolean)
        Me.Type = type
        Me.Name = name
        Me.Value = value
        Me.Checked = checked
    End Sub
End Class

''' <summary>
''' ErrorTrap: the message of what failed, and the control the balloon was for.
''' </summary>
Public Class HelpBubbleErrorEventArgs
    Inherits EventArgs
    Public ReadOnly Property Message As String
    Public ReadOnly Property Control As Control

    Public Sub New(ByVal message As String, ByVal control As Control)
        Me.Message = message
        Me.Control = control
    End Sub
End Class
