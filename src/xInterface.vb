Imports xLicensing4

''' <summary>
''' Acts as the glue between the main window and the rest of the program: menu and toolbar commands
''' enter through Perform_Menu_Action, which hands each one to a file, print, form, tree, analysis,
''' help or licence helper. Ask_Save_Data_Question is the single gate before data is discarded, and
''' Exit_Application relies on it before storing window geometry and logging off. Licence state is
''' shared through the global Application_Mode, which Machine_Activation sets at startup and
''' User_Manual_Activation replaces later. Machine_Activation must call cMain.Initialize before any
''' licence query.
''' </summary>
Module xInterface

#Region " MessageBox ShowDialog "


#Region " Ask Questions "

    ''' <summary>
    ''' Returns True when the caller may go on and False when it must stop. It only prompts while
    ''' Save_Marker is set, so with no pending changes it returns True at once.
    ''' </summary>
    Friend Function Ask_Save_Data_Question(ByVal Title As String) As Boolean

        Ask_Save_Data_Question = True

        'Type of user activation
        If (Application_Mode = "DEMO") Then Save_Marker = False

        ' In DEMO mode the line above clears the global Save_Marker itself, not just a local copy,
        ' so no prompt is ever shown and every later check also sees no unsaved changes.
        Dim msg As String
        Dim Answer As MsgBoxResult
        If Save_Marker Then
            'Ask user wheter to save, cancel or discard data
            msg = "Some data have changed.  Do you want to save Project: " & cVariables.Get_Base_Variable(kProj_Name, kGroup_Info, 0, 1) & "?"


            Answer = MsgBox(msg, MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, Title)

            'DialogResult.No - Continue without saving. Continue with event.
            'DialogResult.Yes - save file and continue with this event
            Select Case Answer
                Case MsgBoxResult.Yes
                    'DialogResult.Yes - Save File |  DialogResult.Ok
                    Ask_Save_Data_Question = True
                    ' Yes always goes through the Save As path, even for a project that already
                    ' has a file name.
                    Dim iDialog As DialogResult = cData_Action.Save_File("Save_Project_As")
                    ' Only Cancel in that dialog, or a save that failed, stops the caller. Any other
                    ' result, such as OK, keeps True, so a Yes followed by OK lets the exit or
                    ' new-project step go ahead.
                    Select Case iDialog
                        Case DialogResult.Cancel 'User clicked Cancel in the SaveAs dialog box
                            Ask_Save_Data_Question = False
                    End Select

                Case MsgBoxResult.No
                    Ask_Save_Data_Question = True

                ' Closing the message box with Esc or the title-bar X also returns Cancel, so it
                ' counts as Cancel too.
                Case MsgBoxResult.Cancel 'DialogResult.Cancel/Default 0
                    Ask_Save_Data_Question = False

            End Select
        End If

    End Function


#End Region

#End Region

#Region "Menu"
    ''' <summary>
    ''' Action is the command key raised by a menu or toolbar item. GroupID is only read by the Case
    ''' Else branch, which treats any key not listed as a form name and opens it with that group.
    ''' </summary>
    Friend Sub Perform_Menu_Action(ByVal Action As String, ByVal GroupID As Integer)
        Select Case Action

            'Files Tobmenus
            Case "New_Project"
                cData_Action.New_Project("", True)

            Case "Open_Project"
                cData_Action.Open_File(Action)

            Case "Save_Project", "Save_Project_As"
                cData_Action.Save_File(Action)

            Case "Import_File"
                cData_Action.Open_File(Action)

            Case "Export_All"
                cData_Action.Save_File(Action)


            Case "Export_Soil", "Export_Pore", "Export_Load", "Export_Excv"
                cData_Action.Save_File(Action)

            Case "Export_Site_Plan"
                cData_Action.Save_File(Action)

            Case "Export_Results", "Export_All_Results"
                cData_Action.Save_File(Action)

            Case "Export_Chart"
                cData_Action.Save_File(Action)

            Case "Page_Setup"
                cPrinting.Page_Setup()

            Case "Printer_Setup"
                cPrinting.Printer_Setup()

            Case "Print_Data"
                cPrinting.Print_Topic()

            Case "Recent_Projects"
                frmRecent_Projects.ShowDialog()

            Case "Exit"
                ' A normal exit passes False for both flags, so the user's answer to the save
                ' prompt decides whether the program closes.
                Exit_Application(False, False)

                'Main Menu Tool Bar
            Case "Edit_Data"
                ' An empty name with -1 opens whatever form fits the current selection.
                cForm_Action.Show_Specific_Form("", -1)

            Case "Previous", "Next"
                frmTreeGrid.Goto_Previous_Next_Node(Action)

            Case "Add_Node"
                cData_Action.Add_New_Set_Of_Data("", "")

            Case "Delete_Node"
                cData_Action.Delete_Data_User()

            Case "Copy"
                cData_Action.Copy_Data()

            Case "Paste"
                cData_Action.Paste_Data()

            Case "Move_Up", "Move_Dn"
                frmTreeGrid.Move_Up_Down_Node(Action)

            Case "Clear_All"
                cForm_Action.Hide_All_Forms()

            Case "Expand", "Collapse"
                frmTreeGrid.Expand_Collapse_Nodes(Action)

            Case "Analyze"
                cAnalysis.a_Main_Analysis()

                'Settlement Analysis Menu
            Case "Stress_Eff"
                cForm_Action.Show_Specific_Form("frmStressEff", 0)

            Case "Stress_Total"
                cForm_Action.Show_Specific_Form("frmStressTotal", 0)

            Case "Stress_Comp"
                cForm_Action.Show_Specific_Form("frmStressComp", 0)

            Case "Settl_Total"
                cForm_Action.Show_Specific_Form("frmSettlTotal", 0)

            Case "Settl_Diff"
                cForm_Action.Show_Specific_Form("frmSettlDiff", 0)

            Case "Settl_Comp"
                cForm_Action.Show_Specific_Form("frmSettlComp", 0)

            Case "Settl_Layer"
                cForm_Action.Show_Specific_Form("frmSettlLayer", 0)

            Case "Settl_Time"
                cForm_Action.Show_Specific_Form("frmSettlTime", 0)

            Case "Site_Plan"
                cForm_Action.Show_Specific_Form("frmCad", 0)

            Case "Chart_Results"
                cForm_Action.Show_Specific_Form("frmChart", 0)

                'Options
            Case "frmPreferences"
                cForm_Action.Show_Specific_Form(Action, 1)

                'Help Menu
            Case "Latest_Release"
                cHelp_Action.Show_Website(MyApp.Latest_Release_URL)

            Case "Register"
                cMain.Main_Registration()

            Case "Activate"
                User_Manual_Activation()

            Case "Application_Log"
                cAdmin.View_Application_Log()

            Case "Setup_Log"
                cAdmin.View_Setup_Log()

            Case "Activation_Log"
                cMain.View_Activation_Log()

            Case "Reset_Defaults"
                Reset_User_Defaults()

            Case "Reset_Activation"
                cMain.User_Reset_Licence()

            Case "Manage_Users"
                ' The returned flag is not read here.
                Dim bEnabled As Boolean = cMain.Manage_Users()


            Case "Help_Contents"
                cHelp_Action.Show_Help_Content()

            Case "Help_Index"
                cHelp_Action.Show_Help_Index()

            Case "Activation_Procedure", "User_Manual", "Examples_Manual", "Redbook_Manual"
                cHelp_Action.Show_User_Manual(Action)

            Case "Visit_Website"
                cHelp_Action.Show_Website(MyApp.Website_Home_URL)

            Case "About"
                frmAbout.ShowDialog()

            Case "View_Menu_Info"
                cMainMenu.View_Menu_Info()
            Case "View_Toolbar_Info"
                cToolbar.View_Toolbar_Info()
            Case "View_TreeGrid_Info"
                frmTreeGrid.View_TreeGrid_Info()

                'Tests----------------------------------------
            Case "Save_Results_Dataset"
                'Then we need to save any changes made to database
                cUser_Results.Update_Disconnected_Dataset()
                Beep()

            Case "Misc_Action"
                MsgBox("Misc Action not set!", MsgBoxStyle.Information, "Misc Action")

            Case Else
                ' An unknown key still opens a form, so a misspelled action fails inside
                ' Show_Specific_Form rather than here.
                cForm_Action.Show_Specific_Form(Action, GroupID)

        End Select

    End Sub
#Region " Menu Action"
    ''' <summary>
    ''' Force_Closing still shows the save prompt but ignores a Cancel. Force_Restart restarts the
    ''' program instead of ending it.
    ''' </summary>
    Friend Sub Exit_Application(ByVal Force_Closing As Boolean, ByVal Force_Restart As Boolean)
        Dim Force_Yes_To_Save_Data As Boolean = Ask_Save_Data_Question("Exit " & MyApp.Title & "?")

        If Force_Closing Then Force_Yes_To_Save_Data = True

        If Force_Yes_To_Save_Data Then
            cAdmin.AppLog.Add("Exit_Application(): Proceed")
            ' Window geometry is stored while the forms are still open, before logoff and
            ' Application.Exit close them.
            Update_User_Defaults()

            'Disconnect from database
            cMain.Logoff_User()
            Application.Exit()

            If Force_Restart Then
                Application.Restart()
            Else
                'Terminates the application's processing
                End
            End If
        Else
            cAdmin.AppLog.Add("Exit_Application(): Cancel")
        End If

    End Sub

#End Region

#Region " Perform Actions "
    ''' <summary>
    ''' Goes through every form in All_Forms and writes its bounds and state into the user-defaults
    ''' variables, then commits them in one dataset update.
    ''' </summary>
    Private Sub Update_User_Defaults()
        'Update User Defaults DataTable

        For Each oform As Form In All_Forms
            ' Each form's Tag must hold its integer ID, because it is converted implicitly and
            ' used as the key for variables kForm_Width to kForm_State.
            Dim Form_ID As Integer = oform.Tag
            'Determine whether settings need to be saved

            Dim sFormWidth As String = oform.Width
            Dim sFormHeight As String = oform.Height
            Dim sFormLeft As String = oform.Left
            Dim sFormTop As String = oform.Top
            Dim sFormState As String = CStr(oform.WindowState)

            ' Size and position are kept only for a normal window, so a maximised or minimised
            ' form keeps its last restored geometry. For example, a maximised form writes only
            ' CStr(WindowState), which is "2", under kForm_State.
            If oform.WindowState = FormWindowState.Normal Then
                'Update User Defaults variable, delayed until application exit
                cVariables.Set_Base_Variable(sFormWidth, kForm_Width, Form_ID, 0, 0)
                cVariables.Set_Base_Variable(sFormHeight, kForm_Height, Form_ID, 0, 0)
                cVariables.Set_Base_Variable(sFormLeft, kForm_Left, Form_ID, 0, 0)
                cVariables.Set_Base_Variable(sFormTop, kForm_Top, Form_ID, 0, 0)
            End If

            cVariables.Set_Base_Variable(sFormState, kForm_State, Form_ID, 0, 0)
        Next

        cUser_Defaults.Update_Disconnected_Dataset()
    End Sub
    ''' <summary>
    ''' Any answer other than Yes, including Cancel or closing the box, leaves every stored value
    ''' unchanged.
    ''' </summary>
    Private Sub Reset_User_Defaults()
        Dim msg As String = "Reset current user application defaults to factory settings.  This includes all windows locations and recent projects list.  Are you sure?"

        Dim Answer As MsgBoxResult = MsgBox(msg, MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, "Reset User Defaults")
        If Answer <> MsgBoxResult.Yes Then Return

        'Command button to clear all Recent_Projects
        cVariables.Set_Base_Variable("1000", kDB_Version, 1, 0, 0)

        ' This step changes only a stored variable and does not update the forms that are open, so
        ' the reset takes effect on the next start.
        msg = "Done.  You must restart the application for the changes to take effect."
        MsgBox(msg, MsgBoxStyle.Information, "User Defaults Reset")
    End Sub

#End Region
#End Region

#Region "System"
    ''' <summary>
    ''' "Paste" and "Done" share one sound. Any other type, or a blank configured path, falls back
    ''' to the system beep.
    ''' </summary>
    Friend Sub Play_Sound_File(ByVal sType As String)
        Dim sPath As String = ""

        Select Case sType
            Case "Paste", "Done"
                sPath = MyApp.Paste_Sound_Path
            Case "Copy"
                sPath = MyApp.Copy_Sound_Path
        End Select

        If Len(sPath) > 0 Then
            Try
                ' Play starts the sound in the background. A missing or unplayable file throws,
                ' and the handler below beeps instead.
                My.Computer.Audio.Play(sPath)
            Catch ex As Exception
                Beep()
            End Try
        Else
            Beep()
        End If
    End Sub

    ''' <summary>
    ''' Application_Mode is taken from the return value of Manual_Activation, so what DEMO mode does
    ''' in Ask_Save_Data_Question follows the new licence at once.
    ''' </summary>
    Private Sub User_Manual_Activation()
        'Type of user activation
        Application_Mode = cMain.Manual_Activation()

        'Information user input for registration
        cAdmin.AppLog.Add("")
        cAdmin.AppLog.Add("User_Manual_Activation()...")
        Record_Activation_Info()

        'Update statuse bar with activation info
        Dim Status_Text As String = cMain.Get_Licence_Info("Mode") & " "
        ' The status text is the licence mode, a space and the four-part assembly version, for
        ' example "DEMO Major.Minor.Build.Revision".
        Status_Text &= My.Application.Info.Version.Major & "."
        Status_Text &= My.Application.Info.Version.Minor & "."
        Status_Text &= My.Application.Info.Version.Build & "."
        Status_Text &= My.Application.Info.Version.Revision

        cStatusbar.Set_Statusbar_Label(3, Status_Text, True)
    End Sub

    Friend Sub Machine_Activation()
        Dim sInfo As String = ""
        ' The array has twelve slots, 0 to 11. Slot 0 is left empty and Initialize receives the
        ' settings in slots 1–11.
        Dim MyArgs(11) As Object

        MyArgs(1) = MyApp.Title
        MyArgs(2) = MyApp.Name
        MyArgs(3) = MyApp.App_Version
        MyArgs(4) = MyApp.eMail_Support
        MyArgs(5) = MyApp.eMail_Activation
        MyArgs(6) = MyApp.App_Code
        MyArgs(7) = MyApp.Public_Folder

        ' Slots 8 and 9 hold fixed numbers passed unchanged to the licensing library.
        MyArgs(8) = 40928
        MyArgs(9) = 314159
        MyArgs(10) = MyApp.Online_Registration_URL
        MyArgs(11) = MyApp.Activation_Procedure_Path

        ' Initialize must run before Machine_Activation and every Get_Licence_Info call that
        ' follows.
        cMain.Initialize(MyArgs)

        sInfo = cMain.Machine_Activation()

        'Type of Machine activation
        cAdmin.AppLog.Add("")
        cAdmin.AppLog.Add("Machine_Activation()...")
        Record_Activation_Info()
        ' Here the mode is read back from the licence after logging, while the manual path takes
        ' it from the activation call's return value.
        Application_Mode = cMain.Get_Licence_Info("Mode")

    End Sub

    ''' <summary>
    ''' Writes nine licence fields to the application log, one "...Name: value" line each. Both
    ''' activation paths call it after a blank line and a header.
    ''' </summary>
    Private Sub Record_Activation_Info()
        cAdmin.AppLog.Add("...Network_Setup: " & cMain.Get_Licence_Info("Network_Setup"))
        cAdmin.AppLog.Add("...Path: " & cMain.Get_Licence_Info("Path"))
        cAdmin.AppLog.Add("...Serial: " & cMain.Get_Licence_Info("Serial"))
        cAdmin.AppLog.Add("...Company: " & cMain.Get_Licence_Info("Company"))
        cAdmin.AppLog.Add("...Mode: " & cMain.Get_Licence_Info("Mode"))
        cAdmin.AppLog.Add("...Expiration: " & cMain.Get_Licence_Info("Expiration"))
        cAdmin.AppLog.Add("...Seats: " & cMain.Get_Licence_Info("Seats"))
        cAdmin.AppLog.Add("...Registration: " & cMain.Get_Licence_Info("Registration"))
        cAdmin.AppLog.Add("...System Date: " & cMain.Get_Licence_Info("System_Date"))

    End Sub


#End Region

End Module
