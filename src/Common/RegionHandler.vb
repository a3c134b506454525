Namespace Common
    ''' <summary>
    ''' The balloon's click regions, in balloon form coordinates: one for each link word, input and
    ''' default button, each paired with a Control whose Name and Tag (the HTMLFormat, for links
    ''' and inputs) tell what was clicked. RenderHTML fills it on each render; BalloonForm
    ''' hit-tests the mouse against it.
    ''' </summary>
    Friend NotInheritable Class RegionHandler
        Private Shared regions As New ArrayList
        Private Shared controls As New ArrayList

        Public Shared Sub Clear()
            regions.Clear()
            controls.Clear()
        End Sub

        Public Shared Sub Add(ByVal rgn As Region, ByVal ctl As Control)
            regions.Add(rgn)
            controls.Add(ctl)
        End Sub

        ''' <summary>
        ''' True when a region holds (x, y); ctl is then set to that region's control.
        ''' </summary>
        Public Shared Function InBounds(ByVal x As Integer, ByVal y As Integer, ByRef ctl As Control) As Boolean
            For i As Integer = 0 To regions.Count - 1
                If CType(regions(i), Region).IsVisible(x, y) Then
                    ctl = CType(controls(i), Control)
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' The HTMLFormat of every registered radio input.
        ''' </summary>
        Public Shared Function GetAllRadio() As ArrayList
            Dim ar As New ArrayList
            For Each c As Control In controls
                Dim h As HTML.HTMLFormat = TryCast(c.Tag, HTML.HTMLFormat)
                If h IsNot Nothing AndAlso h.IsInputType AndAlso h.InputType.Type.ToLower = "radio" Then ar.Add(h)
            Next
            Return ar
        End Function
    End Class
End Namespace
