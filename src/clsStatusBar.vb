Friend Class clsStatusBar

    Dim StatusBar As New StatusStrip()
    Dim StatusBarLabel() As ToolStripStatusLabel
    Dim StatusBarProgress As ToolStripProgressBar
    Public Progress As ProgressBar

    ''' <summary>
    ''' Builds a StatusStrip with labels 1 to 5 and a marquee progress bar placed after them, then
    ''' adds it to frmMain. This must run before the other methods, which index these labels and use
    ''' Progress.
    ''' </summary>
    Friend Sub Initialize_Statusbar()
        AppLog.Add("Initialize_Statusbar()")
        ' ReDim with 5 gives indices 0 to 5, and index 0 is never filled.
        ReDim StatusBarLabel(5)
        For i = 1 To 6
            If i < 6 Then
                StatusBarLabel(i) = New ToolStripStatusLabel()
                StatusBarLabel(i).Text = i.ToString
                StatusBarLabel(i).Visible = False
                StatusBarLabel(i).BorderSides = ToolStripStatusLabelBorderSides.Right
                StatusBarLabel(i).BorderStyle = Border3DStyle.Flat
                StatusBar.Items.Add(StatusBarLabel(i))
            Else    'progress bar
                StatusBarProgress = New ToolStripProgressBar()
                StatusBarProgress.Visible = False
                StatusBarProgress.Style = ProgressBarStyle.Marquee
                StatusBarProgress.AutoSize = False
                StatusBarProgress.Width = 150
                StatusBar.Items.Add(StatusBarProgress)
            End If
        Next

        frmMain.Controls.Add(StatusBar)
        ' Progress exposes the bar inside the ToolStripProgressBar, and Start_Progress and
        ' End_Progress work through it.
        Progress = StatusBarProgress.ProgressBar

    End Sub

    Friend Sub Start_Progress()

        Progress.SuspendLayout()
        Progress.Style = ProgressBarStyle.Marquee
        Progress.MarqueeAnimationSpeed = 25

        Dim wide As Integer
        StatusBarLabel(5).AutoSize = False
        StatusBarLabel(5).Text = ""
        ' Label 5 takes the width left after labels 1 to 4 and the bar. For example, an 800-pixel
        ' strip with four 100-pixel labels and a 150-pixel bar leaves 250.
        wide = StatusBar.Width

        wide -= StatusBarLabel(1).Width
        wide -= StatusBarLabel(2).Width
        wide -= StatusBarLabel(3).Width
        wide -= StatusBarLabel(4).Width
        wide -= Progress.Width


        StatusBarLabel(5).Width = wide
        StatusBarLabel(5).Visible = True
        Progress.Visible = True

        Progress.ResumeLayout()

        Application.UseWaitCursor = True
        ' DoEvents lets the form repaint the marquee and wait cursor before the caller's work
        ' begins.
        Application.DoEvents()
    End Sub

    Friend Sub End_Progress()

        Progress.Style = ProgressBarStyle.Blocks
        Progress.Visible = False
        StatusBarLabel(5).Visible = False

        Application.UseWaitCursor = False

    End Sub

    Friend Sub Set_Statusbar_Label(ByVal ID As Integer, ByVal Text As String, Optional ByVal Visible As Boolean = True)
        If ID < 1 Then Exit Sub
        ' IDs outside 1 to 5 are ignored without error.
        If ID > UBound(StatusBarLabel) Then Exit Sub
        StatusBarLabel(ID).Text = Text
        StatusBarLabel(ID).Visible = Visible
    End Sub

End Class
