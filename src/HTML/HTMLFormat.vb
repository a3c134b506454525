Namespace HTML
    ''' <summary>
    ''' One run of HTML text with the formatting it is drawn in: a word run, an entity, an input, an
    ''' image, an hr or a br. RenderHTML deep-copies it with BinaryFormatter, so it and every part it
    ''' holds are serializable.
    ''' </summary>
    <Serializable()> _
    Friend Class HTMLFormat
        Public Text As String = String.Empty
        Public LineBreak As Boolean
        Public Line As Boolean
        Public IsInputType As Boolean
        Public InputType As New HTMLInputType
        Public HyperLink As New HTMLHyperLink
        Public ImageLink As New HTMLImageLink
        Public FontName As String
        Public Style As FontStyle
        Public ForeColor As Color
        Private _fontSize As Single
        Private _fontColor As String = String.Empty

        ''' <summary>
        ''' Starts from the default font and colour.
        ''' </summary>
        Public Sub New(ByVal defaultFont As Font, ByVal defaultColor As Color)
            FontName = defaultFont.Name
            _fontSize = defaultFont.Size
            Style = defaultFont.Style
            ForeColor = defaultColor
        End Sub

        ''' <summary>
        ''' Size in points, from &lt;font size=…&gt;; the default font's size until set.
        ''' </summary>
        Public Property FontSize() As Short
            Get
                Return CShort(_fontSize)
            End Get
            Set(ByVal Value As Short)
                _fontSize = Value
            End Set
        End Property

        ''' <summary>
        ''' The color attribute as written, a name or #hex. Setting it sets ForeColor.
        ''' </summary>
        Public Property FontColor() As String
            Get
                Return _fontColor
            End Get
            Set(ByVal Value As String)
                _fontColor = Value
                ForeColor = ColorTranslator.FromHtml(Value)
            End Set
        End Property

        ''' <summary>
        ''' The font that FontName, FontSize and Style make.
        ''' </summary>
        Public Function GetFont() As Font
            Return New Font(FontName, _fontSize, Style)
        End Function
    End Class

    ''' <summary>
    ''' An &lt;input&gt; checkbox or radio; Bounds is where layout drew it in the render bitmap.
    ''' </summary>
    <Serializable()> _
    Friend Class HTMLInputType
        Public Type As String = String.Empty
        Public Name As String = String.Empty
        Public Value As String = String.Empty
        Public Checked As Boolean
        Public Bounds As Rectangle
    End Class

    ''' <summary>
    ''' An &lt;a&gt; link: HRef, and the help file (url, uri or urn attribute) it is a topic of.
    ''' </summary>
    <Serializable()> _
    Friend Class HTMLHyperLink
        Public HRef As String = String.Empty
        Public HelpNameSpace As String = String.Empty

        ''' <summary>
        ''' True while HRef is set; &lt;/a&gt; clears it.
        ''' </summary>
        Public ReadOnly Property IsValid() As Boolean
            Get
                Return HRef.Length > 0
            End Get
        End Property
    End Class

    <Serializable()> _
    Friend Class HTMLImageLink
        Public Src As String = String.Empty
    End Class
End Namespace
