' A form whose Close button unlocks only on the first Timer tick, which enables and focuses it.
' The other buttons and link labels launch outside targets through Process.Start.
Option Strict On
Option Explicit On 

Imports System.Diagnostics

Public Class unreg
	Inherits System.Windows.Forms.Form

	Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer.Tick
        ' Turning the timer off first means this runs only once.
        Timer.Enabled = False
        btnClose.Enabled = True
        btnClose.Select()
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnBuyNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBuyNow.Click
        ' Process.Start on a URL hands it to the system's default handler.
        Process.Start("http://www.brightline.example/products/helpbubble.asp")
    End Sub

    Private Sub linkOrder_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkOrder.LinkClicked
        ' The label's own displayed text is the target passed to the shell.
        Process.Start(Me.linkOrder.Text)
    End Sub

    Private Sub linkMail_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkMail.LinkClicked
        ' A mailto target opens the default mail client.
        Process.Start("mailto:info@brightline.example")
    End Sub

    Private Sub linkWeb_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkWeb.LinkClicked
        Process.Start(Me.linkOrder.Text)
    End Sub

    Private Sub unreg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
