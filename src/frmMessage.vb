''' <summary>
''' A message box with buttons named by the caller: Buttons is a list of words joined by "_", such
''' as "Append_Overwrite_Cancel", and Display_Form returns the word of the button pressed. Closing
''' the window any other way returns "Cancel".
''' </summary>
Public Class frmMessage

    Private Answer As String = "Cancel"

    Friend Function Display_Form(ByVal Message As String, ByVal Buttons As String, ByVal Caption As String) As String
        Answer = "Cancel"
        Me.Text = Caption
        lblMessage.Text = Message

        ' One button per word; the FlowLayoutPanel runs right to left, so the words are added in
        ' reverse to read left to right.
        pnlButtons.Controls.Clear()
        Dim Words() As String = Buttons.Split("_"c)
        For i As Integer = Words.Length - 1 To 0 Step -1
            Dim btn As New Button
            btn.Name = "btn" & Words(i)
            btn.Text = Words(i)
            btn.Size = New Size(CInt(85 * cAdmin.DPI_Correction), CInt(25 * cAdmin.DPI_Correction))
            AddHandler btn.Click, AddressOf Button_Click
            pnlButtons.Controls.Add(btn)
        Next

        Me.ShowDialog()
        Return Answer
    End Function

    Private Sub Button_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Answer = CType(sender, Button).Text
        Me.Close()
    End Sub

End Class
