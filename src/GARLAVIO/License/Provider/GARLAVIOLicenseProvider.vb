Namespace GARLAVIO.License.Provider
    ''' <summary>
    ''' Licenses HelpBubble, which is unregistered: at run time it shows the trial form as a dialog,
    ''' then grants an evaluation licence.
    ''' </summary>
    Public Class GARLAVIOLicenseProvider
        Inherits LicenseProvider

        Public Overrides Function GetLicense(ByVal context As LicenseContext, ByVal type As Type, ByVal instance As Object, ByVal allowExceptions As Boolean) As System.ComponentModel.License
            If context.UsageMode = LicenseUsageMode.Runtime Then
                Using frm As New unreg
                    frm.ShowDialog()
                End Using
            End If
            Return New EvaluationLicense
        End Function
    End Class

    ''' <summary>
    ''' The evaluation licence: its key is not "invalid", so the component works.
    ''' </summary>
    Friend Class EvaluationLicense
        Inherits System.ComponentModel.License

        Public Overrides ReadOnly Property LicenseKey() As String
            Get
                Return "evaluation"
            End Get
        End Property

        Public Overrides Sub Dispose()
        End Sub
    End Class
End Namespace
