''' <summary>
''' The analysis progress meter. The analysis fills Progress(1) (Process, Minimum, Maximum, Count)
''' and calls Reset_Progress, then ticks Update_Progress, which advances Count itself. The Cancel
''' button only raises Progress(1).Cancel; the next tick then throws, because the analysis stops
''' only through its Catch ... When Progress(1).Cancel handler.
''' </summary>
Public Class frmProgress

    ''' <summary>
    ''' Time of the last repaint, so inner-loop ticks let the window breathe a few times a second
    ''' without slowing the computation.
    ''' </summary>
    Private LastPaint As DateTime = DateTime.MinValue

    ''' <summary>
    ''' One-time setup. The caller has already set Tag, Name and Text. The window is a tool window
    ''' owned by the main window, so it stays usable while the tree, menus and toolbars are disabled.
    ''' </summary>
    Friend Sub Initialize_Form(ByVal FormID As Integer)
        Me.Tag = FormID
        Me.Owner = frmMain
        Me.TopMost = False
    End Sub

    ''' <summary>
    ''' Shows the meter centred over the main window and brings it to the front.
    ''' </summary>
    Friend Sub Display_Form()
        Dim m As Form = frmMain
        Me.Location = New Point(m.Left + (m.Width - Me.Width) \ 2, m.Top + (m.Height - Me.Height) \ 2)
        btnCancel.Enabled = True
        If Not Me.Visible Then Me.Show()
        Me.BringToFront()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Copies range, position and caption from Progress(1) to the bar.
    ''' </summary>
    Friend Sub Reset_Progress()
        With Progress(1)
            Dim iMax As Integer = Math.Max(.Maximum, .Minimum + 1)
            ProgressBar1.Minimum = .Minimum
            ProgressBar1.Maximum = iMax
            ProgressBar1.Value = Math.Min(Math.Max(.Count, .Minimum), iMax)
            lblProcess.Text = .Process
        End With
        Paint_Now()
    End Sub

    ''' <summary>
    ''' Advances Progress(1).Count by one, clamped to Maximum (the totals are estimates). Show_Text
    ''' marks a new step: the caption is refreshed and the window repainted at once; an inner-loop
    ''' tick repaints at most about ten times a second. Throws once the user pressed Cancel, and
    ''' otherwise returns the cancel flag.
    ''' </summary>
    Friend Function Update_Progress(ByVal Show_Text As Boolean) As Boolean
        With Progress(1)
            If .Count < .Maximum Then .Count += 1
            If .Count >= ProgressBar1.Minimum And .Count <= ProgressBar1.Maximum Then ProgressBar1.Value = .Count
            If Show_Text Then
                lblProcess.Text = .Process
                Paint_Now()
            ElseIf (DateTime.Now - LastPaint).TotalMilliseconds > 100 Then
                Paint_Now()
            End If
            If .Cancel Then Throw New OperationCanceledException("Computation cancelled by user")
            Return .Cancel
        End With
    End Function

    ''' <summary>
    ''' Hides the meter; safe to call twice.
    ''' </summary>
    Friend Sub End_Progress()
        If Me.Visible Then Me.Hide()
    End Sub

    Private Sub Paint_Now()
        LastPaint = DateTime.Now
        If Me.Visible Then
            Me.Refresh()
            My.Application.DoEvents()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If Progress IsNot Nothing AndAlso UBound(Progress) >= 1 Then Progress(1).Cancel = True
        btnCancel.Enabled = False
        lblProcess.Text = "Cancelling..."
    End Sub

    ''' <summary>
    ''' The close box means Cancel; the window itself is only hidden.
    ''' </summary>
    Private Sub frmProgress_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            btnCancel.PerformClick()
        End If
    End Sub

End Class
