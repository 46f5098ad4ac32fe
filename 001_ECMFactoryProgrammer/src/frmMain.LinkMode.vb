Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Follows mnuOptionsLinkMode: checked starts watching for the link mode file (tmrLinkMode)
    ''' and shows the monitoring status; unchecked stops the timer and returns to Stopped.
    ''' </summary>
    Private Sub EnableDisableLinkMode()
        If mnuOptionsLinkMode.Checked Then
            tmrLinkMode.Start()
            UpdateStatus(StatusEnum.LinkMode_Monitoring)
        Else
            tmrLinkMode.Stop()
            UpdateStatus(StatusEnum.Stopped)
        End If
    End Sub

End Class
