Public Class clsForm_Action

    Friend Sub Initialize_All_Forms()
        AppLog.Add("Initialize_All_Forms()...")
        Dim ID As Integer = kfrmTreeGrid

        Dim arrSize() As Object

        ' frmTreeGrid is initialized with ID 2, but unlike the other windows it gets no Tag and no
        ' size array.
        With frmTreeGrid
            .Name = "frmTreeGrid"
            .Text = ""
            .Initialize_Form(ID)
        End With

        ID = kfrmPreferences
        ' arrSize gets a fresh array before each window that takes one. Its elements pass through
        ' unread here, so their meaning lives only in each form's Initialize_Form.
        arrSize = New Object() {120, 0, 0, 0, False}
        With frmPreferences
            .Tag = ID
            .Name = "frmPreferences"
            .Text = "User Preferences"
            .Initialize_Form(ID, arrSize)
        End With

        ID = kfrmInfo
        arrSize = New Object() {100, 0, 0, 0, False}
        With frmInfo
            .Tag = ID
            .Name = "frmInfo"
            .Text = "Project Information"
            .Initialize_Form(ID, arrSize)
        End With

        ID = kfrmSettings
        arrSize = New Object() {200, 0, 0, 0, False}
        With frmSettings
            .Tag = ID
            .Name = "frmSettings"
            .Text = "Settings"
            .Initialize_Form(ID, arrSize)
        End With

        ID = kfrmLayer
        arrSize = New Object() {255, 0, 0, 0, False}
        With frmLayer
            .Tag = ID
            .Name = "frmLayer"
            .Text = "Soil Layer"
            .Initialize_Form(ID, arrSize)
        End With

        ID = kfrmPore
        ' The data windows receive five elements ending in a Boolean, which is True for frmPore,
        ' frmMeshXY and frmMeshZ and False for the others.
        arrSize = New Object() {130, 100, 100, 0, True}
        With frmPore
            .Tag = ID
            .Name = "frmPore"
            .Text = "Pore Pressure"
            .Initialize_Form(ID, arrSize)
        End With

        ID = kfrmLoad
        arrSize = New Object() {160, 80, 80, 265, False}
        With frmLoad
            .Tag = ID
            .Name = "frmLoad"
            .Text = "Load"
            .Initialize_Form(ID, arrSize)
        End With

        ' IDs are not handed out in ascending order: frmLoad gets 10 before frmExcv gets 9, and
        ' the numbers skip 7 and 11.
        ID = kfrmExcv
        arrSize = New Object() {160, 80, 1, 265, False}
        With frmExcv
            .Tag = ID
            .Name = "frmExcv"
            .Text = "Excavation"
            .Initialize_Form(ID, arrSize)
        End With

        ID = kfrmMeshXY
        arrSize = New Object() {130, 80, 80, 0, True}
        With frmMeshXY
            .Tag = ID
            .Name = "frmMeshXY"
            .Text = "Mesh Points"
            .Initialize_Form(ID, arrSize)
        End With

        ID = kfrmMeshZ
        arrSize = New Object() {130, 130, 0, 0, True}
        With frmMeshZ
            .Tag = ID
            .Name = "frmMeshZ"
            .Text = "Depth Points"
            .Initialize_Form(ID, arrSize)
        End With

        ID = kfrmCad
        ' frmCad and frmChart receive a one-element array instead of the five-element layout used
        ' by the data windows.
        arrSize = New Object() {0}
        With frmCad
            .Tag = ID
            .Name = "frmCad"
            .Text = "Site Plan"
            .Initialize_Form(ID, arrSize)
        End With

        ID = kfrmChart
        arrSize = New Object() {0}
        With frmChart
            .Tag = ID
            .Name = "frmChart"
            .Text = "Chart"
            .Initialize_Form(ID, arrSize)
        End With

        ID = kfrmProgress
        ' frmProgress is given no size array; arrSize still holds frmChart's array here but is not
        ' passed.
        With frmProgress
            .Tag = ID
            .Name = "frmProgress"
            .Text = "Computing...  Please wait!"
            .Initialize_Form(ID)
        End With

        ID = kfrmStressEff
        ' Result windows take a four-element array of two integers followed by two Booleans, with
        ' the integer pair differing between the stress and settlement windows.
        arrSize = New Object() {5, 7, False, False}
        With frmStressEff
            .Tag = ID
            .Name = "frmStressEff"
            .Text = "Stress Distribution"
            .Initialize_Form(ID, arrSize)
        End With

        ID = kfrmStressTotal
        arrSize = New Object() {4, 4, False, False}
        With frmStressTotal
            .Tag = ID
            .Name = "frmStressTotal"
            .Text = "Total Stresses"
            .Initialize_Form(ID, arrSize)
        End With

        ID = kfrmStressComp
        arrSize = New Object() {5, 7, False, False}
        With frmStressComp
            .Tag = ID
            .Name = "frmStressComp"
            .Text = "Effective Stress Comparison"
            .Initialize_Form(ID, arrSize)
        End With

        ID = kfrmSettlTotal
        arrSize = New Object() {4, 7, False, False}
        With frmSettlTotal
            .Tag = ID
            .Name = "frmSettlTotal"
            .Text = "Total Settlement"
            .Initialize_Form(ID, arrSize)
        End With

        ID = kfrmSettlDiff
        arrSize = New Object() {4, 7, False, False}
        With frmSettlDiff
            .Tag = ID
            .Name = "frmSettlDiff"
            .Text = "Differential Settlement"
            .Initialize_Form(ID, arrSize)
        End With

        ID = kfrmSettlComp
        arrSize = New Object() {4, 7, False, False}
        With frmSettlComp
            .Tag = ID
            .Name = "frmSettlComp"
            .Text = "Settlement Comparison"
            .Initialize_Form(ID, arrSize)
        End With

        ID = kfrmSettlLayer
        arrSize = New Object() {4, 8, False, False}
        With frmSettlLayer
            .Tag = ID
            .Name = "frmSettlLayer"
            .Text = "Layer Compression"
            .Initialize_Form(ID, arrSize)
        End With

        ID = kfrmSettlTime
        arrSize = New Object() {4, 6, False, False}
        With frmSettlTime
            .Tag = ID
            .Name = "frmSettlTime"
            .Text = "Time Related Settlement"
            .Initialize_Form(ID, arrSize)
        End With

    End Sub

    ''' <summary>
    ''' Central dispatcher in which Action names the event and decides which windows are refreshed,
    ''' hidden or enabled. ActionID is read only by the output-option cases, where it goes to
    ''' validation, and an unknown Action falls to Case Else and changes nothing.
    ''' </summary>
    Friend Sub Refresh_Forms(ByVal Action As String, Optional ByVal ActionID As Integer = 0)
        Select Case Action
            Case "Units" 'Possible event
                ' A unit change refreshes every data window except frmInfo and frmCad, whatever
                ' the analysis state.
                frmPreferences.Refresh_Form(True)
                frmSettings.Refresh_Form(True)
                frmMeshXY.Refresh_Form(True)
                frmMeshZ.Refresh_Form(True)
                frmLayer.Refresh_Form(True)
                frmPore.Refresh_Form(True)
                frmExcv.Refresh_Form(True)
                frmLoad.Refresh_Form(True)

                ' Result windows are refreshed only when Analysis_Marker is positive, so while it
                ' is 0 after a new file or the start of an analysis, unit changes leave them
                ' untouched and the output coordinates are not reinitialized.
                If Analysis_Marker > 0 Then
                    frmStressEff.Refresh_Form(True)
                    frmStressTotal.Refresh_Form(True)
                    frmStressComp.Refresh_Form(True)
                    frmSettlTotal.Refresh_Form(True)
                    frmSettlDiff.Refresh_Form(True)
                    frmSettlComp.Refresh_Form(True)
                    frmSettlLayer.Refresh_Form(True)
                    frmSettlTime.Refresh_Form(True)
                    frmChart.Refresh_Form(True)

                    'Refresh output coordinates after unit conversion
                    cOutput_Options.Initialize_Output_Coordinates()
                End If

            Case "New File"
                ' Opening or creating a file refreshes all data windows, including frmInfo and the
                ' site plan, before the results state is cleared.
                frmPreferences.Refresh_Form(True)
                frmInfo.Refresh_Form(True)
                frmSettings.Refresh_Form(True)
                frmMeshXY.Refresh_Form(True)
                frmMeshZ.Refresh_Form(True)
                frmLayer.Refresh_Form(True)
                frmPore.Refresh_Form(True)
                frmExcv.Refresh_Form(True)
                frmLoad.Refresh_Form(True)
                frmCad.Refresh_Form(True)

                frmCad.Cad_Period = 100000
                ' Resetting Analysis_Marker makes later Units and Time_Scale events skip the
                ' result windows until the marker is raised again, which this class never does.
                Analysis_Marker = 0

                ' Result windows are hidden and their menu and toolbar entries disabled, so
                ' results from the previous file cannot be reached for the new one.
                frmStressEff.Visible = False
                frmStressTotal.Visible = False
                frmStressComp.Visible = False
                frmSettlTotal.Visible = False
                frmSettlDiff.Visible = False
                frmSettlComp.Visible = False
                frmSettlLayer.Visible = False
                frmSettlTime.Visible = False
                frmChart.Visible = False

                cToolbar.Disable_All_Results_Buttons()
                cMainMenu.Disable_All_Results_Menus()

            Case "Time_Scale"
                ' A time scale change touches only the time settlement window and the chart, and
                ' only once Analysis_Marker shows results exist.
                If Analysis_Marker > 0 Then
                    frmSettlTime.Refresh_Form(True)
                    frmChart.Refresh_Form(True)
                End If
            Case "Water"
                ' Pore pressures are recalculated first so that the refresh that follows reads the
                ' recalculated values.
                cPore_Action.Recalc_All_Pore_Pressure()
                frmPore.Refresh_Form(True)
            Case "Drainage" 'Possible event
                ' Horizontal drainage is recalculated across all layers before frmLayer is
                ' refreshed, for the same reason as the Water case.
                cSoil_Action.Recalc_All_Horizontal_Drainage()
                frmLayer.Refresh_Form(True)
            Case "Begin Analysis"

                ' Begin Analysis must be paired with End Analysis. It sets a wait cursor and
                ' disables the tree grid, menus and toolbars, and only the End Analysis case turns
                ' them back on.
                frmMain.Cursor = Cursors.WaitCursor

                ' The marker drops to 0 and all result windows are hidden so windows from an
                ' earlier run are not left on screen while the new one computes.
                Analysis_Marker = 0
                frmStressEff.Visible = False
                frmStressTotal.Visible = False
                frmStressComp.Visible = False
                frmSettlTotal.Visible = False
                frmSettlDiff.Visible = False
                frmSettlComp.Visible = False
                frmSettlLayer.Visible = False
                frmSettlTime.Visible = False
                frmChart.Visible = False

                frmTreeGrid.Enabled = False
                cMainMenu.Enable_Disable(False)
                cToolbar.Enable_Disable_Toolbars(False)

                cToolbar.Disable_All_Results_Buttons()
                cMainMenu.Disable_All_Results_Menus()

            Case "End Analysis"

                ' Restores the controls disabled by Begin Analysis. It does not touch
                ' Analysis_Marker or the result buttons, which the Stress Analysis and Settlement
                ' Analysis cases enable.
                frmTreeGrid.Enabled = True
                cMainMenu.Enable_Disable(True)
                cToolbar.Enable_Disable_Toolbars(True)

                frmMain.Cursor = Cursors.Default

            Case "Stress Analysis"
                ' Refreshes the three stress windows, then enables menu item 20 with a new
                ' caption, plus menu items 51 to 53 and toolbar buttons 15 to 17 with an empty
                ' caption argument.
                frmStressEff.Refresh_Form(True)
                frmStressTotal.Refresh_Form(True)
                frmStressComp.Refresh_Form(True)

                'Enable		 All Results... and Results... buttons after Analysis is complete
                cMainMenu.Modify_Menu_Item(mnuExport_All_Results, "All Results to Excel...", True, True, False)
                cMainMenu.Modify_Menu_Item(mnuStress_Eff, "", True, True, False)
                cMainMenu.Modify_Menu_Item(mnuStress_Total, "", True, True, False)
                cMainMenu.Modify_Menu_Item(mnuStress_Comp, "", True, True, False)
                cToolbar.Modify_Toolbar_Button(btnStress_Eff, "", 0, True, True, False)
                cToolbar.Modify_Toolbar_Button(btnStress_Total, "", 0, True, True, False)
                cToolbar.Modify_Toolbar_Button(btnStress_Comp, "", 0, True, True, False)

            Case "Settlement Analysis"
                ' Same pattern for the five settlement windows: menu items 55 to 59 and 61, and
                ' toolbar buttons 19 to 23 and 25. Item 60 and button 24 are left as they are.
                frmSettlTotal.Refresh_Form(True)
                frmSettlDiff.Refresh_Form(True)
                frmSettlComp.Refresh_Form(True)
                frmSettlLayer.Refresh_Form(True)
                frmSettlTime.Refresh_Form(True)

                'Enable Results... buttons after Analysis is complete
                cMainMenu.Modify_Menu_Item(mnuSettl_Total, "", True, True, False)
                cMainMenu.Modify_Menu_Item(mnuSettl_Diff, "", True, True, False)
                cMainMenu.Modify_Menu_Item(mnuSettl_Comp, "", True, True, False)
                cMainMenu.Modify_Menu_Item(mnuSettl_Layer, "", True, True, False)
                cMainMenu.Modify_Menu_Item(mnuSettl_Time, "", True, True, False)
                cMainMenu.Modify_Menu_Item(mnuChart_Results, "", True, True, False)
                cToolbar.Modify_Toolbar_Button(btnSettl_Total, "", 0, True, True, False)
                cToolbar.Modify_Toolbar_Button(btnSettl_Diff, "", 0, True, True, False)
                cToolbar.Modify_Toolbar_Button(btnSettl_Comp, "", 0, True, True, False)
                cToolbar.Modify_Toolbar_Button(btnSettl_Layer, "", 0, True, True, False)
                cToolbar.Modify_Toolbar_Button(btnSettl_Time, "", 0, True, True, False)
                cToolbar.Modify_Toolbar_Button(btnChart_Results, "", 0, True, True, False)

            Case "Method", "Layer", "Group", "XY1", "XY2", "Period1", "Period2"
                ' Output option changes refresh anything only when Validate_Output_Options accepts
                ' the Action and ActionID pair. A rejected change leaves every window, the chart
                ' included, as it was.
                If cOutput_Options.Validate_Output_Options(Action, ActionID) Then

                    ' Each option refreshes its own set of windows. For example, Action "XY2" with
                    ' an accepted ActionID refreshes frmSettlDiff and then frmChart, and nothing
                    ' else.
                    If Action = "Method" Then
                        frmStressEff.Refresh_Form(True)
                        frmSettlTotal.Refresh_Form(True)
                        frmSettlDiff.Refresh_Form(True)
                        frmSettlLayer.Refresh_Form(True)
                        frmSettlTime.Refresh_Form(True)
                    End If

                    If Action = "Layer" Then frmSettlTime.Refresh_Form(True)
                    If Action = "Group" Then frmStressTotal.Refresh_Form(True)
                    If Action = "XY1" Then
                        frmStressEff.Refresh_Form(True)
                        frmStressTotal.Refresh_Form(True)
                        frmStressComp.Refresh_Form(True)
                        frmSettlTotal.Refresh_Form(True)
                        frmSettlDiff.Refresh_Form(True)
                        frmSettlTime.Refresh_Form(True)
                        frmSettlLayer.Refresh_Form(True)
                        frmSettlComp.Refresh_Form(True)
                    End If
                    If Action = "XY2" Then frmSettlDiff.Refresh_Form(True)
                    ' Period1 and Period2 refresh the same two stress windows.
                    If Action = "Period1" Then
                        frmStressEff.Refresh_Form(True)
                        frmStressComp.Refresh_Form(True)
                    End If
                    If Action = "Period2" Then
                        frmStressEff.Refresh_Form(True)
                        frmStressComp.Refresh_Form(True)
                    End If
                    ' The chart is refreshed after every accepted option change, whichever Action
                    ' it was.
                    frmChart.Refresh_Form(True)
                End If
            Case Else
        End Select

    End Sub

    Friend Sub Hide_All_Forms()
        'This procedure marks all forms as Invisible.

        'Call to: <none>

        frmPreferences.Visible = False
        ' frmTreeGrid and frmProgress are not in this list and keep whatever visibility they had.
        frmInfo.Visible = False
        frmSettings.Visible = False
        frmMeshXY.Visible = False
        frmMeshZ.Visible = False
        frmLayer.Visible = False
        frmPore.Visible = False
        frmExcv.Visible = False
        frmLoad.Visible = False
        frmCad.Visible = False
        frmChart.Visible = False

        frmStressEff.Visible = False
        frmStressTotal.Visible = False
        frmStressComp.Visible = False
        frmSettlTotal.Visible = False
        frmSettlDiff.Visible = False
        frmSettlComp.Visible = False
        frmSettlLayer.Visible = False
        frmSettlTime.Visible = False
    End Sub

    Friend Sub Hide_Specific_Form(ByVal frmName As String)
        'This procedure marks a specific form as Invisible (optional).

        'Call to: <none>
        Select Case frmName
            ' Only the layer, pore, excavation and load windows can be hidden by name. Any other
            ' name, frmPile included, leaves every window as it is.
            Case "frmLayer" : frmLayer.Visible = False
            Case "frmPore" : frmPore.Visible = False
            Case "frmExcv" : frmExcv.Visible = False
            Case "frmLoad" : frmLoad.Visible = False
            Case "frmPile"
            Case Else
        End Select
    End Sub

    Friend Sub Print_Specific_Form(ByVal frmName As String)
        ' Dispatches by window name to that window's print routine, where the site plan and chart
        ' use their own print methods. frmPile, frmTreeGrid, frmProgress, frmPreferences and
        ' unknown names print nothing.
        Select Case frmName
            Case "frmInfo" : frmInfo.Print_Form()
            Case "frmSettings" : frmSettings.Print_Form()
            Case "frmLayer" : frmLayer.Print_Form()
            Case "frmPore" : frmPore.Print_Form()
            Case "frmExcv" : frmExcv.Print_Form()
            Case "frmLoad" : frmLoad.Print_Form()
            Case "frmPile"
            Case "frmMeshXY" : frmMeshXY.Print_Form()
            Case "frmMeshZ" : frmMeshZ.Print_Form()
            Case "frmCad" : frmCad.Print_Site_Plan()
            Case "frmStressEff" : frmStressEff.Print_Form()
            Case "frmStressTotal" : frmStressTotal.Print_Form()
            Case "frmStressComp" : frmStressComp.Print_Form()
            Case "frmSettlTotal" : frmSettlTotal.Print_Form()
            Case "frmSettlDiff" : frmSettlDiff.Print_Form()
            Case "frmSettlComp" : frmSettlComp.Print_Form()
            Case "frmSettlLayer" : frmSettlLayer.Print_Form()
            Case "frmSettlTime" : frmSettlTime.Print_Form()
            Case "frmChart" : frmChart.Print_Chart()
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Exports the window named by the shared PrintInfo.Export rather than by a parameter, so that
    ''' value must be set before the call. The result is that window's own success flag.
    ''' </summary>
    Friend Function Export_Results_To_Text(ByVal Filepath As String) As Boolean

        ' Starting at True means a name outside the eight result windows returns True without
        ' anything being written.
        Dim blnAllFine As Boolean = True
        Select Case PrintInfo.Export
            Case "frmStressEff" : blnAllFine = frmStressEff.Export_Form_To_Text(Filepath)
            Case "frmStressTotal" : blnAllFine = frmStressTotal.Export_Form_To_Text(Filepath)
            Case "frmStressComp" : blnAllFine = frmStressComp.Export_Form_To_Text(Filepath)
            Case "frmSettlTotal" : blnAllFine = frmSettlTotal.Export_Form_To_Text(Filepath)
            Case "frmSettlDiff" : blnAllFine = frmSettlDiff.Export_Form_To_Text(Filepath)
            Case "frmSettlComp" : blnAllFine = frmSettlComp.Export_Form_To_Text(Filepath)
            Case "frmSettlLayer" : blnAllFine = frmSettlLayer.Export_Form_To_Text(Filepath)
            Case "frmSettlTime" : blnAllFine = frmSettlTime.Export_Form_To_Text(Filepath)
        End Select
        Return blnAllFine
    End Function

    Friend Function Export_All_Results_To_Excel(ByVal Filepath As String) As Boolean

        ' Index 0 is never set or read. Slots 1 to 8 hold the eight result windows in
        ' stress-then-settlement order, all writing to the same Filepath.
        Dim blnAllFine(8) As Boolean
        ' All eight exports run even after one returns False, because the flags are checked only
        ' once every call has finished.
        blnAllFine(1) = frmStressEff.Export_Form_To_Excel(Filepath)
        blnAllFine(2) = frmStressTotal.Export_Form_To_Excel(Filepath)
        blnAllFine(3) = frmStressComp.Export_Form_To_Excel(Filepath)
        blnAllFine(4) = frmSettlTotal.Export_Form_To_Excel(Filepath)
        blnAllFine(5) = frmSettlDiff.Export_Form_To_Excel(Filepath)
        blnAllFine(6) = frmSettlComp.Export_Form_To_Excel(Filepath)
        blnAllFine(7) = frmSettlLayer.Export_Form_To_Excel(Filepath)
        blnAllFine(8) = frmSettlTime.Export_Form_To_Excel(Filepath)

        Dim I As Integer
        Dim blnWorksheetReady As Boolean = True
        ' The workbook counts as ready only if every export succeeded; a single False, say in slot
        ' 5 for frmSettlDiff, makes the whole call return False.
        For I = 1 To 8
            If blnAllFine(I) = False Then blnWorksheetReady = False
        Next I
        Return blnWorksheetReady
    End Function

    ''' <summary>
    ''' Shows one window by name, passing GroupID only to the data windows. The chart, site plan,
    ''' progress and result windows take no group.
    ''' </summary>
    Friend Sub Show_Specific_Form(ByVal frmName As String, Optional ByVal GroupID As Integer = 0)

        'used for ID
        Dim intID As Integer = 0
        Dim strType As String = ""

        'used for message
        Dim strMsg As String

        ' An empty name means use the tree grid selection: the returned node name replaces frmName
        ' and intID, as it stands after the call, replaces GroupID. Any GroupID the caller passed
        ' is discarded.
        If frmName = "" Then
            'take active form name from Tree Grid
            frmName = frmTreeGrid.Get_Selected_Node_Info(intID, strType)
            GroupID = intID 'set GroupID
        End If

        Select Case frmName
            ' Hide_Data displays nothing and leaves the windows already shown as they are.
            Case "Hide_Data" 'Do nothing

            Case "frmInfo" : frmInfo.Display_Form(GroupID)
            Case "frmSettings" : frmSettings.Display_Form(GroupID)
            Case "frmLayer" : frmLayer.Display_Form(GroupID)
            Case "frmPore" : frmPore.Display_Form(GroupID)
            Case "frmExcv" : frmExcv.Display_Form(GroupID)
            Case "frmLoad" : frmLoad.Display_Form(GroupID)
            Case "frmPile"
            Case "frmMeshXY" : frmMeshXY.Display_Form(GroupID)
            Case "frmMeshZ" : frmMeshZ.Display_Form(GroupID)
            Case "frmCad" : frmCad.Display_Form()
            Case "frmChart" : frmChart.Display_Form()
            Case "frmProgress" : frmProgress.Display_Form()
            Case "frmStressEff" : frmStressEff.Display_Form()
            Case "frmStressTotal" : frmStressTotal.Display_Form()
            Case "frmStressComp" : frmStressComp.Display_Form()
            Case "frmSettlTotal" : frmSettlTotal.Display_Form()
            Case "frmSettlDiff" : frmSettlDiff.Display_Form()
            Case "frmSettlComp" : frmSettlComp.Display_Form()
            Case "frmSettlLayer" : frmSettlLayer.Display_Form()
            Case "frmSettlTime"

                frmSettlTime.Display_Form()
                ' The time settlement window is displayed first, and in BASIC and STANDARD modes
                ' an information box follows. Any other mode shows the window with no message.
                Select Case Application_Mode
                    Case "BASIC", "STANDARD"
                        strMsg = ""
                        strMsg += "Time vs Settlement feature is only available in the Professional version.  "
                        strMsg += "Contact us for more information."
                        MsgBox(strMsg, MsgBoxStyle.Information, Application_Mode + " Version")
                    Case Else
                End Select

            Case "frmPreferences" : frmPreferences.Display_Form(GroupID)
            Case Else
        End Select

    End Sub


End Class
