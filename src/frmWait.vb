''' <summary>
''' A small "Please wait..." window shown while the toolbar lists refresh the windows. The callers
''' hide it again with the inherited Hide.
''' </summary>
Public Class frmWait

    ''' <summary>
    ''' Shows the window modeless, centred over the main window, and paints it at once since the
    ''' caller blocks the message loop right after.
    ''' </summary>
    Friend Sub Show_Form()
        Dim m As Form = frmMain
        Me.Location = New Point(m.Left + (m.Width - Me.Width) \ 2, m.Top + (m.Height - Me.Height) \ 2)
        If Not Me.Visible Then Me.Show(m)
        Me.BringToFront()
        Me.Refresh()
    End Sub

End Class
