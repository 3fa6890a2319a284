''' <summary>
''' The MDI main window every other window docks into, and the program's start-up form (see
''' My.MyApplication). It has no controls of its own: toolbars, menu bar and status bar are built
''' from Application Data during Load, which runs the whole start sequence. Nothing may touch
''' xDeclare before Load: its type initializer reads this form's default instance, which does not
''' exist while the constructor runs. Only the default instance is ever used (never New frmMain).
''' </summary>
Public Class frmMain

#Region "Start"

    ''' <summary>
    ''' The start sequence, in the order the data forces: log headers, developer mode, licence, the
    ''' databases (stop when Crash), culture and display, window geometry, toolbars, menu (after the
    ''' toolbars so it docks above them), status bar, the windows, and a new project.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim v As Version = My.Application.Info.Version
        Dim sVersion As String = v.Major & "." & v.Minor & "." & v.Build & "." & v.Revision

        ' View_Application_Log takes entries 0 and 1 as its two header lines.
        AppLog.Add(MyApp.Title & " " & sVersion)
        AppLog.Add("Started: " & Now.ToString)
        Me.Text = MyApp.Title

        Try
            cAdmin.Set_Dev_Mode()
            Machine_Activation()

            AppLog.Add("")
            AppLog.Add("Start databases...")
            cDatabase.Initialize_Databases()
            If Crash Then
                Stop_Application("The program's data files could not be loaded.")
                Exit Sub
            End If

            cAdmin.Set_Culture_And_Display()
            Initialize_Form(kfrmMain)

            cToolbar.Initialize_Toolbars()
            cMainMenu.Initialize_Menu()
            cStatusbar.Initialize_Statusbar()

            ' Status label 3: licence mode and version, as User_Manual_Activation shows them.
            cStatusbar.Set_Statusbar_Label(3, xLicensing4.cMain.Get_Licence_Info("Mode") & " " & sVersion, True)

            cForm_Action.Initialize_All_Forms()

            cData_Action.New_Project("", False)
            If Crash Then
                Stop_Application("The project could not be loaded.")
                Exit Sub
            End If
            ' The first node selected sets the Data menu and toolbar for it.
            frmTreeGrid.Select_Node(0)

            AppLog.Add("")
            AppLog.Add("Start-up complete.")

        Catch ex As Exception
            AppLog.Add("")
            AppLog.Add("...Exception during start-up: " & ex.ToString)
            Console.Error.WriteLine(ex.ToString)
            Stop_Application("Unexpected error during start-up: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A fatal start-up error: tell the user, write and show the application log, and end.
    ''' </summary>
    Private Sub Stop_Application(ByVal Reason As String)
        AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")
        Dim msg As String = Reason & "  " & MyApp.Title & " will now close." & vbNewLine & vbNewLine
        msg &= "The application log is saved in " & System.IO.Path.GetTempPath & MyApp.Title & " - Application.log.  "
        msg &= "Please send it to " & eMail_Support & "."
        MsgBox(msg, MsgBoxStyle.Critical, MyApp.Title)
        Try
            cAdmin.View_Application_Log()
        Catch ex As Exception
        End Try
        End
    End Sub

    ''' <summary>
    ''' Registers the window with the others and restores its size, place and state from the user
    ''' defaults (variables kForm_Width to kForm_State of group FormID), as every other window does.
    ''' A stored value that does not fit the screen gives a window of 85% of the screen, centred.
    ''' </summary>
    Private Sub Initialize_Form(ByVal FormID As Integer)
        All_Forms.Add(Me)
        Me.Tag = FormID

        Dim SizeX As Integer = CInt(Val(cVariables.Get_Base_Variable(kForm_Width, FormID, 0, 0)))
        Dim SizeY As Integer = CInt(Val(cVariables.Get_Base_Variable(kForm_Height, FormID, 0, 0)))
        Dim LocationX As Integer = CInt(Val(cVariables.Get_Base_Variable(kForm_Left, FormID, 0, 0)))
        Dim LocationY As Integer = CInt(Val(cVariables.Get_Base_Variable(kForm_Top, FormID, 0, 0)))
        Dim State As Integer = CInt(Val(cVariables.Get_Base_Variable(kForm_State, FormID, 0, 0)))

        Dim Area As Rectangle = My.Computer.Screen.WorkingArea
        Dim BadCoords As Boolean = False
        If SizeX < 200 Or SizeX > Area.Width Then BadCoords = True
        If SizeY < 150 Or SizeY > Area.Height Then BadCoords = True
        If LocationX < 0 Or LocationX > Area.Width - 50 Then BadCoords = True
        If LocationY < 0 Or LocationY > Area.Height - 50 Then BadCoords = True
        If BadCoords Then
            SizeX = CInt(Area.Width * 0.85)
            SizeY = CInt(Area.Height * 0.85)
            LocationX = Area.X + (Area.Width - SizeX) \ 2
            LocationY = Area.Y + (Area.Height - SizeY) \ 2
        End If

        Me.StartPosition = FormStartPosition.Manual
        Me.WindowState = FormWindowState.Normal
        Me.Bounds = New Rectangle(LocationX, LocationY, SizeX, SizeY)
        If State = FormWindowState.Maximized Then Me.WindowState = FormWindowState.Maximized
    End Sub

#End Region

#Region "Close"

    ''' <summary>
    ''' A close by the user goes through Exit_Application (save question, window geometry, log off),
    ''' which ends the program itself; the close Application.Exit raises from there goes through.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Select Case e.CloseReason
            Case CloseReason.UserClosing, CloseReason.TaskManagerClosing
                e.Cancel = True
                Exit_Application(False, False)
            Case CloseReason.WindowsShutDown
                e.Cancel = True
                Exit_Application(True, False)
        End Select
    End Sub

#End Region

End Class
