Public Class frmAddEdit
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Raised with the trimmed name only after both checks pass. The form closes right after.
    ''' </summary>
    Public Event NewName(ByVal strName As String)

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            'Check if the tab name is null
            If txtName.Text.Trim = "" Then
                setErrMsg("The tab name can not be null. Please enter a name and try again.")
                txtName.Focus()
                Exit Sub
            End If

            'Check if the tab name is admin
            If txtName.Text.Trim.ToLower = "admin" Then
                setErrMsg("The tab name can not be Admin. Please enter a name and try again.")
                txtName.Focus()
                Exit Sub
            End If

            'reset the message
            setErrMsg("")
            'Raise the event to other forms with the name for the new tab.
            RaiseEvent NewName(txtName.Text.Trim)

            'Close the window
            Me.Close()

        Catch ex As Exception
            ' Exceptions thrown by NewName handlers land here, and the form stays open.
            MessageBox.Show("Errors occured while applying the requested changes", "Melberen-BookMark", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub
    Sub setErrMsg(ByVal strMsg As String)
        errProvider.SetIconAlignment(txtName, ErrorIconAlignment.MiddleLeft)
        errProvider.SetError(txtName, strMsg)
    End Sub

    ''' <summary>
    ''' Typed digits are dropped. All other keys pass through.
    ''' </summary>
    Private Sub txtName_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtName.KeyPress
        'Check if it is a numeric key press
        If e.KeyChar >= "0"c And e.KeyChar <= "9"c Then
            'if so change the handle to true to stop accepting
            'the key strokes
            e.Handled = True
        End If
    End Sub
End Class
