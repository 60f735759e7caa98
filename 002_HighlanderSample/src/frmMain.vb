''' <summary>
''' Closing the window from its close box is cancelled and the form is only hidden, so it remains
''' available from the tray; any other close reason reaches FormClosed, which exits the application.
''' </summary>
Public Class frmMain

    Private Sub frmMain_FormClosed(ByVal sender As Object, _
                                   ByVal e As System.Windows.Forms.FormClosedEventArgs) _
                           Handles Me.FormClosed
        Application.Exit()
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, _
                                    ByVal e As System.Windows.Forms.FormClosingEventArgs) _
                            Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

End Class
