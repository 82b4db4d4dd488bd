Public Class frmCalcLog

    ''' <summary>
    ''' A user close only hides the form and cancels the close, so the single myCalcLog instance
    ''' stays reusable. Any other close reason goes ahead normally.
    ''' </summary>
    Private Sub frmCalcLog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then

            Me.Hide()
            e.Cancel = True

        End If
    End Sub

    Friend Sub ClearLogs() Handles btnClear.Click

		dgvMesgs.Rows.Clear()
		lblError.Visible = False

	End Sub


	''' <summary>
	''' Turns logging off through bShowLog, and empties the grid before hiding the form.
	''' </summary>
	Private Sub DisableLog() Handles btnDisable.Click

		bShowLog = False
		Call ClearLogs()
		Me.Hide()

	End Sub
End Class
