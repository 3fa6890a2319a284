''' <summary>
''' Lists the recent projects that cUser_Defaults.Add_Recent_Projects keeps, most recent first.
''' Opening one closes the list and goes through cData_Action.New_Project(path, False), so the save
''' question and the open path are the program's own.
''' </summary>
Public Class frmRecent_Projects

    ''' <summary>
    ''' The project chosen, opened once the list has closed.
    ''' </summary>
    Private Pending_Path As String = ""

    Private Sub frmRecent_Projects_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Pending_Path = ""
        lstProjects.Items.Clear()
        For Each Path As String In cUser_Defaults.Get_Recent_Projects()
            lstProjects.Items.Add(Path)
        Next
        If lstProjects.Items.Count > 0 Then lstProjects.SelectedIndex = 0
        btnOpen.Enabled = (lstProjects.Items.Count > 0)
    End Sub

    Private Sub btnOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        Open_Selected()
    End Sub

    Private Sub lstProjects_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstProjects.DoubleClick
        Open_Selected()
    End Sub

    Private Sub Open_Selected()
        If lstProjects.SelectedIndex < 0 Then Exit Sub
        Pending_Path = lstProjects.SelectedItem.ToString
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' The open is posted to the main window, so it runs after ShowDialog has returned: the save
    ''' question and any message of the open appear over the main window, not over this list.
    ''' </summary>
    Private Sub frmRecent_Projects_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If Len(Pending_Path) > 0 Then frmMain.BeginInvoke(New MethodInvoker(AddressOf Open_Pending))
    End Sub

    Private Sub Open_Pending()
        cData_Action.New_Project(Pending_Path, False)
    End Sub

End Class
