Public NotInheritable Class frmSplash

    ''' <summary>
    ''' Replaces the designer placeholder texts at load; the progress bar keeps its designer value.
    ''' </summary>
    Private Sub frmSplash_Load(sender As Object, e As EventArgs) Handles Me.Load

        ApplicationTitleLabel.Text = "Active Directory Change Tracker"
        TagLineLabel.Text = "Change Auditing, Tracking and Analysis for Active Directory"
        CopyrightLabel.Text = "Copyright © 2011-2013 Pelvera Software Systems Private Limited. All rights reserved."
        VersionLabel.Text = "Version: 2.3"
        StatusLabel.Text = "Checking required DLLs..."

    End Sub

End Class
