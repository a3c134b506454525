' Defines enumerations for talk-point corners, help-bubble window styles and default buttons.
Namespace Graphics
Public Enum TALKPOINTS
    TOPLEFT = 1
    TOPRIGHT = 2
    BOTTOMLEFT = 3
    BOTTOMRIGHT = 4
End Enum
End Namespace

Public Enum HelpBubbleWindowTypes
    Balloon = 0
    ToolTip = 1
End Enum

''' <summary>
''' Values are distinct bits, so Question Or Close gives 5.
''' </summary>
Public Enum DefaultButtons
    None = 0
    Question = 1
    Info = 2
    Close = 4
End Enum
