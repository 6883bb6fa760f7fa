''' <summary>
''' Handles the About form's two link labels, marking the web link visited and passing a web address
''' or a mailto link to the shell, which opens the default program.
''' </summary>
Public Class frmAbout

    Private Sub lnkWeb_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkWeb.LinkClicked
        lnkWeb.LinkVisited = True
        System.Diagnostics.Process.Start("http://www.vendor.example")
    End Sub

    Private Sub lnkMail_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkMail.LinkClicked
        System.Diagnostics.Process.Start("mailto:support@vendor.example")
    End Sub
End Class
