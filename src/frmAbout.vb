Public Class frmAbout

    Private Sub CmdWeb_Click() Handles cmdWeb.Click

    End Sub

    Private Sub CmdWebAccess_Click() Handles cmdWebAccess.Click

    End Sub

    Private Sub ImgLogo_Click() Handles imgLogo.Click

    End Sub

    ''' <summary>
    ''' Runs on every activation, not just on first display, so the label follows the current
    ''' licence state. For example, Full during a trial shows "FULL - TRIAL", and a type not listed
    ''' leaves the label empty.
    ''' </summary>
    Private Sub frmAbout_Activated() Handles Me.Activated

        Dim sTitle As String = ""
        Select Case LicenseType
            Case eLIC.None
                sTitle = "NONE"
            Case eLIC.Lite
                sTitle = "LITE"
            Case eLIC.Full
                sTitle = "FULL"
            Case eLIC.Pro
                sTitle = "PRO"
        End Select
        If g_bInTrial Then sTitle = sTitle & " - TRIAL"
        lblLic_TYPE.Text = sTitle

    End Sub

    ''' <summary>
    ''' The title-bar help button opens the shared help dialog.
    ''' </summary>
    Private Sub ShowHelp() Handles Me.HelpButtonClicked
        Call ShowHelpDialog()
    End Sub

End Class
