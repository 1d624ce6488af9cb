Class MainWindow
    ''' <summary>
    ''' AnimControl's buttons only switch its own state; their Click bubbles up here, where the
    ''' storyboard named by BeginStrb is run.
    ''' </summary>
    Private Sub Anim_Click(sender As Object, e As RoutedEventArgs)
        Dim strb As Storyboard = CType(FindResource(anim.BeginStrb), Storyboard)
        Select Case CType(e.OriginalSource, Button).Name
            Case "Start"
                strb.Begin(Me, True)
                strb.SetSpeedRatio(Me, anim.Speed)
            Case "Pause"
                strb.Pause(Me)
            Case "Resume"
                strb.Resume(Me)
            Case "Stop"
                strb.Stop(Me)
        End Select
    End Sub

    Private Sub Storyboard_CurrentTimeInvalidated(sender As Object, e As EventArgs)
        Dim progress As Double? = CType(sender, Clock).CurrentProgress
        If progress.HasValue Then anim.Progress = progress.Value
    End Sub

    Private Sub Storyboard_Completed(sender As Object, e As EventArgs)
        anim.AnimComplete = True
    End Sub
End Class
