''' <summary>
''' Keeps the output toolbar combos in step with stored choices: kOpt_Layer is the layer (combo
''' cboLayer), kOpt_Method the method (cboMethod), kOpt_Group the group (cboGroup), kOpt_XY1/kOpt_XY2
''' the two points (cboXY1/cboXY2) and kOpt_T1/kOpt_T2 the two periods (cboPeriod1/cboPeriod2).
''' Stored choices are 1-based while SelectedIndex is 0-based. The Initialize routines therefore set
''' N - 1, and Validate_Output_Options stores the index plus 1.
''' </summary>
Public Class clsOutput_Options
    '
    Friend Sub Initialize_Output_Options()
        ' Fills the method, group and layer, period and point combos with Initializing_Output
        ' raised, and lowers it once the last fill returns.
        cAdmin.AppLog.Add("...Initialize_Output_Options()")
        '
        Initializing_Output = True
        '
        Call Initialize_Output_Method()
        Call Initialize_Output_Groups()
        Call Initialize_Output_Periods()
        Call Initialize_Output_Coordinates()
        '
        Initializing_Output = False
        '
    End Sub
    '
    Private Sub Initialize_Output_Method()
        '
        Dim Marker As Boolean = Save_Marker
        '
        Dim i As Integer, N As Integer, j As Integer
        '
        cToolbar.myComboBox(cboMethod).Items.Clear()
        '
        For i = 1 To 3
            ' Save_Marker is captured on entry and restored on exit, so list changes and stored
            ' writes here leave it unchanged. Only non-empty Method_List names are added, so the
            ' combo may hold fewer than three items.
            If Method_List(i) <> "" Then      'Add Only Valid Names
                cToolbar.myComboBox(cboMethod).Items.Add(Method_List(i))
            End If
        Next
        '
        N = cVariables.Get_Base_Variable(kOpt_Method, 0, 0, 1)      'Get Available Method Selection
        '
        Select Case Method_Analysis

            ' For methods 1 to 3 the stored method is forced to Method_Analysis itself, and the
            ' combo shows its first item.
            Case kCalc_Boussinesq, kCalc_Westergaard, kCalc_2To1
                N = Method_Analysis : j = 0     'End Point
                'Forcing Output For a Specific Method
                'which Makes sence only for Effective Stress.

            Case 12 'Coarse Analysis
                '
                If N < 1 Then N = 1
                ' Method 12 offers two choices, so a stored 3 becomes 2 and the combo shows index
                ' 1.
                If N > 2 Then N = 2
                '
                j = N - 1

            ' Any other method clamps the stored value to 1..3. In every case j must be below the
            ' number of names added, or setting SelectedIndex throws ArgumentOutOfRangeException.
            Case Else 'Others
                '
                If N < 1 Then N = 1
                If N > 3 Then N = 3
                '
                j = N - 1       'Method Dependent
                '
        End Select
        '
        cVariables.Set_Base_Variable(N, kOpt_Method, 0, 0, 1)     'Set Valid Selection Based on AnalyID
        '
        cToolbar.myComboBox(cboMethod).SelectedIndex = j   'Set Value To Selector
        '
        Save_Marker = Marker
        '
    End Sub
    '
    Private Sub Initialize_Output_Groups()
        '
        Dim Marker As Boolean = Save_Marker
        '
        Dim i As Integer, N As Integer
        '
        N = cVariables.Get_Base_Variable(kOpt_Layer, 0, 0, 1)      'Get Requested Output Layer N
        '
        If N < 1 Or N > GroupInfo(0).nLayer Then
            ' An out-of-range stored layer is reset to 1 and saved. SelectedIndex N - 1 is then
            ' valid whenever at least one layer exists.
            N = 1                                   'First Layer is Always A Soil
            cVariables.Set_Base_Variable(N, kOpt_Layer, 0, 0, 1)
        End If
        '
        cToolbar.myComboBox(cboLayer).Items.Clear()
        '
        For i = 1 To GroupInfo(0).nLayer
            '                                               '
            cToolbar.myComboBox(cboLayer).Items.Add(GroupInfo(i).Text)
            '
        Next
        '
        cToolbar.myComboBox(cboLayer).SelectedIndex = N - 1
        '
        N = cVariables.Get_Base_Variable(kOpt_Group, 0, 0, 1)      'Goet Requested Output Group N
        '
        If N < 1 Or N > GroupInfo(0).Count Then
            ' The group list reads entries 1..GroupInfo(0).Count of the same array whose entries
            ' 1..nLayer fill the layer list, and it is clamped the same way.
            N = 1
            cVariables.Set_Base_Variable(N, kOpt_Group, 0, 0, 1)
        End If
        '
        cToolbar.myComboBox(cboGroup).Items.Clear()
        '
        For i = 1 To GroupInfo(0).Count
            '                                               '
            cToolbar.myComboBox(cboGroup).Items.Add(GroupInfo(i).Text)
            '
        Next
        '
        cToolbar.myComboBox(cboGroup).SelectedIndex = N - 1
        '
        Save_Marker = Marker
        '
    End Sub
    '
    Private Sub Initialize_Output_Periods()
        '
        Dim Marker As Boolean = Save_Marker
        '
        Dim i As Integer, N1 As Integer, N2 As Integer
        '
        Dim strPeriod(Coord_T1(0)) As String, tStr As String
        ' strPeriod is sized by the count in Coord_T1(0) and filled from 1, so its labels line up
        ' with the 1-based stored periods.
        '
        For i = 1 To Coord_T1(0)
            '
            Select Case Coord_T1(i)
                '
                Case 0 : tStr = "Initial"
                    '
                Case 3650001 : tStr = "Final"
                    '
                Case Else
                    ' Times other than the two values with fixed labels are formatted by
                    ' xConvert_Double and given a unit.
                    tStr = cVariables.xConvert_Double(CStr(Coord_T1(i)), kPeriod_Validation, 2)
                    ' The unit depends on the formatted text: a value that formats to 1 or less
                    ' reads "month", and anything larger reads "months".
                    If CDbl(tStr) > 1 Then
                        tStr = tStr & " months"
                    Else
                        tStr = tStr & " month"
                    End If
            End Select
            '
            strPeriod(i) = tStr         'Create a String Array of Periods
            '
        Next
        'First, Initialize Start Period Combo
        N1 = cVariables.Get_Base_Variable(kOpt_T1, 0, 0, 1)      'Get Requested Start Period N1
        If N1 < 1 Or N1 > Coord_T1(0) Then
            N1 = 1
            cVariables.Set_Base_Variable(N1, kOpt_T1, 0, 0, 1)   'Save
        End If
        '
        cToolbar.myComboBox(cboPeriod1).Items.Clear()  'Set Period List
        ' Both period combos get the same list, and each keeps its own stored choice with the same
        ' fallback to 1.
        For i = 1 To Coord_T1(0)                    '
            cToolbar.myComboBox(cboPeriod1).Items.Add(strPeriod(i))
        Next
        '
        cToolbar.myComboBox(cboPeriod1).SelectedIndex = N1 - 1   'Display Value
        '
        'Then, Initialize Second Period Combo
        N2 = cVariables.Get_Base_Variable(kOpt_T2, 0, 0, 1)      'Get Requested Second Period N2
        ' The second period is checked independently, so both combos may name the same period.
        If N2 < 1 Or N2 > Coord_T1(0) Then
            N2 = 1
            cVariables.Set_Base_Variable(N2, kOpt_T2, 0, 0, 1)   'Save
        End If
        '
        cToolbar.myComboBox(cboPeriod2).Items.Clear()  'Set Period List
        For i = 1 To Coord_T1(0)                    '
            cToolbar.myComboBox(cboPeriod2).Items.Add(strPeriod(i))
        Next
        '
        cToolbar.myComboBox(cboPeriod2).SelectedIndex = N2 - 1   'Display Value
        '
        Save_Marker = Marker
        '
    End Sub
    '
    Friend Sub Initialize_Output_Coordinates()
        '
        Dim Marker As Boolean = Save_Marker
        '
        Dim i As Integer, N1 As Integer, N2 As Integer
        '
        Dim strXY(Coord_X(0)) As String
        Dim tX As String, tY As String
        '
        For i = 1 To Coord_X(0)
            '
            tX = CStr(Coord_X(i))
            ' Coord_X(0) holds the point count, and Coord_Y and Coord_L are read at the same
            ' positions, so they need at least that many entries.
            tY = CStr(Coord_Y(i))
            '
            tX = cVariables.xConvert_Double(tX, kCalc_MeshXY, 2)   'Format of kCalc_MeshXY (X) is with 2 digits check the variables
            tY = cVariables.xConvert_Double(tY, kCalc_MeshXY, 2)   'Format of kCalc_MeshXY (Y) is with 2 digits
            '
            If Len(Coord_L(i)) > 0 Then
                ' A non-empty label goes before the coordinates, as in "A (x, y)"; an unlabelled
                ' point shows only "(x, y)".
                strXY(i) = Coord_L(i) & " (" & tX & ", " & tY & ")" 'Add Label
            Else
                strXY(i) = "(" & tX & ", " & tY & ")"
            End If
            '
        Next
        'Set Combo-Boxies First Coordinate Output
        N1 = cVariables.Get_Base_Variable(kOpt_XY1, 0, 0, 1) 'Get Requested
        If N1 < 1 Or N1 > Coord_X(0) Then
            N1 = 1
            cVariables.Set_Base_Variable(N1, kOpt_XY1, 0, 0, 1)
        End If
        '
        cToolbar.myComboBox(cboXY1).Items.Clear()
        ' Both point combos share one list; an out-of-range stored point becomes 1 and is saved.
        For i = 1 To Coord_X(0)
            '                                               '
            cToolbar.myComboBox(cboXY1).Items.Add(strXY(i))
            '
        Next
        '
        cToolbar.myComboBox(cboXY1).SelectedIndex = N1 - 1
        '
        'Set Combo_Boxies Second Coordinate Output
        N2 = cVariables.Get_Base_Variable(kOpt_XY2, 0, 0, 1) 'Get Requested
        If N2 < 1 Or N2 > Coord_X(0) Then
            N2 = 1
            cVariables.Set_Base_Variable(N2, kOpt_XY2, 0, 0, 1)
        End If
        '
        cToolbar.myComboBox(cboXY2).Items.Clear()
        For i = 1 To Coord_X(0)
            '
            cToolbar.myComboBox(cboXY2).Items.Add(strXY(i))
            '
        Next
        '
        cToolbar.myComboBox(cboXY2).SelectedIndex = N2 - 1
        '
        Save_Marker = Marker
        '
    End Sub
    '
    Friend Function Validate_Output_Options(ByVal Name As String, ByVal Selected As Integer) As Boolean
        '
        Validate_Output_Options = False
        '
        If Analysis_Marker < 1 Then Exit Function
        '
        Dim Stored_Method As Integer, Stored_Layer As Integer, Stored_Group As Integer, Stored_XY1 As Integer, Stored_XY2 As Integer
        ' Returns False and stores nothing until Analysis_Marker is at least 1. Otherwise it
        ' stores the named combo's choice and returns True only when the stored value changed. An
        ' unknown Name also returns False.
        Dim Stored_Period1 As Integer, Stored_Period2 As Integer
        '
        Selected = Selected + 1
        '
        Select Case Name
            '
            Case "Method"
                'Under Coarse Stress Method Output List
                '                           we have 3 methods
                'Output Lists Method Definition
                'Depending on Analiz Method Convert Index List to Selection List (1,2)
                Select Case Method_Analysis
                    ' While Method_Analysis is 1, 2 or 3, the pick is ignored and Method_Analysis
                    ' is stored, matching Initialize_Output_Method.
                    Case kCalc_Boussinesq, kCalc_Westergaard, kCalc_2To1 : Selected = Method_Analysis
                End Select
                '
                Stored_Method = cVariables.Get_Base_Variable(kOpt_Method, 0, 0, 1)      'Used to control combo list selection
                ' Example: with method 12, picking the second item gives Selected 2. If kOpt_Method
                ' holds 1, it becomes 2 and True is returned.
                If Stored_Method <> Selected Then                      'If box selection was changed
                    Stored_Method = Selected
                    cVariables.Set_Base_Variable(Stored_Method, kOpt_Method, 0, 0, 1)
                    Validate_Output_Options = True
                End If
                '
            Case "Layer"
                ' Selected is not range-checked. A combo with no selection (index -1) stores 0,
                ' which the next Initialize run resets to 1.
                Stored_Layer = cVariables.Get_Base_Variable(kOpt_Layer, 0, 0, 1)
                If Stored_Layer <> Selected Then
                    Stored_Layer = Selected
                    cVariables.Set_Base_Variable(Stored_Layer, kOpt_Layer, 0, 0, 1)
                    Validate_Output_Options = True
                End If
                '
            Case "Group"
                Stored_Group = cVariables.Get_Base_Variable(kOpt_Group, 0, 0, 1)
                If Stored_Group <> Selected Then
                    Stored_Group = Selected
                    cVariables.Set_Base_Variable(Stored_Group, kOpt_Group, 0, 0, 1)
                    Validate_Output_Options = True
                End If
                '
            Case "XY1"
                Stored_XY1 = cVariables.Get_Base_Variable(kOpt_XY1, 0, 0, 1)
                If Stored_XY1 <> Selected Then
                    Stored_XY1 = Selected
                    cVariables.Set_Base_Variable(Stored_XY1, kOpt_XY1, 0, 0, 1)
                    Validate_Output_Options = True
                End If
                '
            Case "XY2"
                Stored_XY2 = cVariables.Get_Base_Variable(kOpt_XY2, 0, 0, 1)
                If Stored_XY2 <> Selected Then
                    Stored_XY2 = Selected
                    cVariables.Set_Base_Variable(Stored_XY2, kOpt_XY2, 0, 0, 1)
                    Validate_Output_Options = True
                End If
                '
            Case "Period1"
                Stored_Period1 = cVariables.Get_Base_Variable(kOpt_T1, 0, 0, 1)
                If Stored_Period1 <> Selected Then
                    Stored_Period1 = Selected
                    cVariables.Set_Base_Variable(Stored_Period1, kOpt_T1, 0, 0, 1)
                    Validate_Output_Options = True
                End If
                '
            Case "Period2"
                Stored_Period2 = cVariables.Get_Base_Variable(kOpt_T2, 0, 0, 1)
                If Stored_Period2 <> Selected Then
                    Stored_Period2 = Selected
                    cVariables.Set_Base_Variable(Stored_Period2, kOpt_T2, 0, 0, 1)
                    Validate_Output_Options = True
                End If
                '
        End Select
        '
    End Function
    '
    Friend Sub Enable_Output_Options(ByVal frmName As String)
        '
        cToolbar.Modify_Toolbar_Combobox(cboMethod, False, True)        'Allows forcing Multiple Output
        '
        cToolbar.Modify_Toolbar_Combobox(cboGroup, False, False)         'Groups
        ' Every combo starts inactive, and combo cboMethod alone keeps its second flag True. The cases
        ' below activate particular combos, and an unknown form name keeps only this baseline.
        cToolbar.Modify_Toolbar_Combobox(cboLayer, False, False)      'Stress Layers
        cToolbar.Modify_Toolbar_Combobox(cboXY1, False, False)                'XY ComboBoxes
        cToolbar.Modify_Toolbar_Combobox(cboXY2, False, False)
        cToolbar.Modify_Toolbar_Combobox(cboPeriod1, False, False)                'Time ComboBoxes
        cToolbar.Modify_Toolbar_Combobox(cboPeriod2, False, False)
        '            N       The combobox user to access ComboBoxes ID
        '                    These 2 numbers need to be synch with
        '                    procmenu.frmMain.Initialize_ToolBar Variable
        '            Flag1   Indicates that this Group is in Fact Active
        '            Flag2   Indicates that ComboBox is going to be Enabled
        '                    Certain Buttons/ComboBoxes are Enabled on some forms
        Select Case frmName
            '
            Case "frmStressEff"
                ' Effective stress uses the method, the first point and both period pickers.
                cToolbar.Modify_Toolbar_Combobox(cboMethod, True, True)
                cToolbar.Modify_Toolbar_Combobox(cboXY1, True, True)
                cToolbar.Modify_Toolbar_Combobox(cboPeriod1, True, True)
                cToolbar.Modify_Toolbar_Combobox(cboPeriod2, True, True)
                '
            Case "frmStressTotal"
                ' Total stress is the only form given the group picker.
                cToolbar.Modify_Toolbar_Combobox(cboGroup, True, True)
                cToolbar.Modify_Toolbar_Combobox(cboXY1, True, True)
                '
            Case "frmStressComp"
                cToolbar.Modify_Toolbar_Combobox(cboXY1, True, True)
                cToolbar.Modify_Toolbar_Combobox(cboPeriod1, True, True)
                cToolbar.Modify_Toolbar_Combobox(cboPeriod2, True, True)
                '
            Case "frmSettlTotal"
                cToolbar.Modify_Toolbar_Combobox(cboMethod, True, True)
                cToolbar.Modify_Toolbar_Combobox(cboXY1, True, True)
                '
            Case "frmSettlDiff"
                ' Differential settlement is the only form that activates the second point picker,
                ' paired with the first.
                cToolbar.Modify_Toolbar_Combobox(cboMethod, True, True)
                cToolbar.Modify_Toolbar_Combobox(cboXY1, True, True)
                cToolbar.Modify_Toolbar_Combobox(cboXY2, True, True)
                '
            Case "frmSettlComp"
                cToolbar.Modify_Toolbar_Combobox(cboXY1, True, True)
                '
            Case "frmSettlLayer"
                cToolbar.Modify_Toolbar_Combobox(cboMethod, True, True)
                cToolbar.Modify_Toolbar_Combobox(cboXY1, True, True)
                '
            Case "frmSettlTime"
                ' Settlement over time is the only form given the layer picker. The first point
                ' picker is active on every listed form.
                cToolbar.Modify_Toolbar_Combobox(cboMethod, True, True)
                cToolbar.Modify_Toolbar_Combobox(cboLayer, True, True)
                cToolbar.Modify_Toolbar_Combobox(cboXY1, True, True)
                '
        End Select
        '
    End Sub
End Class
