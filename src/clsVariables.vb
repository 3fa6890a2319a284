Option Strict Off
Option Explicit On

''' <summary>
''' Reads, checks, converts between unit systems, formats and stores input variables, and refreshes
''' forms, tree nodes and the status bar after an edit. Each variable ID maps through RevVarID to a
''' VariableInfo entry. Its VarType picks the validation path, and its UnitID picks limits,
''' conversion factors, precision and unit labels from UnitsInfo. New input goes through
''' Set_Validated_Variable in this order: special parsing, numeric check, display-to-base
''' conversion, clamping, storage through Set_Base_Variable, then conversion back for display;
''' Get_Validated_Variable runs the same chain from storage to screen. The shared Design_Units.Name
''' picks the unit system throughout, and AfterEdit_Action reads stored values back, so it gives
''' current results only after the new value has been saved.
''' </summary>
Public Class clsVariables

    ''' =============================================================================
    ''' Variable Data Input or State have been Changed
    ''' This routine confirms that additional action is required when the value of a 
    ''' variable is changed (ie. sorting of multiple profiles, updating dependent
    '''  variables, etc.)
    ''' =============================================================================
    Friend Sub AfterEdit_Action(ByVal VarID As Integer, ByVal GroupID As Integer,
                                ByVal ArrayID As Integer, Optional ByVal FormID As Integer = 0)

        'Required Dummy Variables
        Dim Message As String

        'PROJECT
        Dim Project_Label As String

        'LAYER
        Dim Layer_Label As String
        Dim Index_ID As String
        Dim New_Values As String
        Dim Index_Array() As String
        Dim New_Value_Array() As String
        Dim Idummy As Integer
        Dim Field_VarID As Integer
        Dim New_Value_String As String

        'PORE
        Dim Pore_Label As String
        Dim New_ArrayID As Integer
        Dim Height_Label As String
        Dim Pressure_Label As String

        'EXCAVATION 
        Dim Excv_Label As String

        'LOADS 
        Dim Load_Label As String
        Dim Load_Enabled, Load_DesignLoad_Label As String
        Dim Corner_ArrayID As Integer

        '----------------------------------------------------------------------
        Select Case VarID

            ' VarID 56 only shows a notice here; nothing in this routine applies the change, which
            ' the message says needs a restart.
            Case kNum_Format

                Message = "You must restart application for this change to take effect"
                MsgBox(Message, MsgBoxStyle.Information, "Change Format")


            Case kProj_Name  'Updates project name on status bar

                ' The name is read back from storage instead of taken from the edit control, so
                ' the status bar shows the text that was actually saved after validation and
                ' truncation.
                Project_Label = cVariables.Get_Base_Variable(VarID, GroupID, ArrayID)
                cStatusbar.Set_Statusbar_Label(1, "Project: " & Project_Label, True)

            ' These three cases only pass a key to Refresh_Forms; which forms that key redraws is
            ' decided there, not in this routine.
            Case kWater_Density, kGravity
                cForm_Action.Refresh_Forms("Water", 0)

            Case kDrain_Diam, kDrain_Zone
                cForm_Action.Refresh_Forms("Drainage", 0)

            Case kTime_Scale
                cForm_Action.Refresh_Forms("Time_Scale", 0)

            '--------------------------------------------------------------------
            ' LAYER FORM
            '--------------------------------------------------------------------
            Case kLayer_Name   'Updates layer name on frmSoil
                ' The stored name for this group and array entry is pushed to both the tree node
                ' and the frmLayer caption, so the two always show the same text after an edit.
                Layer_Label = cVariables.Get_Base_Variable(VarID, GroupID, ArrayID)
                frmTreeGrid.Update_Node_Text(GroupID, Layer_Label)
                frmLayer.Text = "Soil Layer: " & Layer_Label

            ' A full redraw is needed after 206 changes because xValidate_Label reads 206 to
            ' choose the wording that fills the "<x:1>" and "<x:2>" placeholders in text labels,
            ' so every label on the layer form can change.
            Case kLayer_Display
                frmLayer.Refresh_Form(True)
                frmLayer.Set_Focus(kLayer_Display, 0)

            Case kLayer_Method
                'Refresh if not DEFAULT layer
                If GroupID > 1 Then
                    frmLayer.Refresh_Form(True)
                    frmLayer.Set_Focus(kLayer_Method, 0)
                End If

            ' 703, 704, 765 and 751 follow the same pattern as 206: the whole of frmLayer is
            ' redrawn and focus is handed back to the edited variable.
            Case kLayer_Response
                frmLayer.Refresh_Form(True)
                frmLayer.Set_Focus(kLayer_Response, 0)

            Case kLayer_Preconsolidation
                frmLayer.Refresh_Form(True)
                frmLayer.Set_Focus(kLayer_Preconsolidation, 0)

            Case kLayer_Drainage_Type
                frmLayer.Refresh_Form(True)
                frmLayer.Set_Focus(kLayer_Drainage_Type, 0)

            Case kLayer_Drainage_Hdr
                frmLayer.Refresh_Form(True)
                frmLayer.Set_Focus(kLayer_Drainage_Hdr, 0)

            '--------------------------------------------------------------------
            ' PORE PRESSURE FORM
            '--------------------------------------------------------------------
            Case kPore_Name, kPore_Name_Initial  'Updates pressure name on frmPore
                ' 503 and 501 both rename the pore-pressure node and caption from stored text;
                ' xValidate_String caps both at 50 characters before they are stored.
                Pore_Label = cVariables.Get_Base_Variable(VarID, GroupID, ArrayID)
                frmTreeGrid.Update_Node_Text(GroupID, Pore_Label)
                frmPore.Text = "Pore Pressure: " & Pore_Label

            Case kPore_Type  'Any of the elevation points, locations change
                frmPore.Refresh_Form(True)
                frmPore.Set_Focus(kPore_Type, 0)

            Case kPore_Depth
                ' Sort_Profile_By_Depth reorders this group's profile and returns a position; only
                ' a positive result causes a redraw, and that same number is passed to Set_Focus
                ' as its second argument.
                New_ArrayID = cPore_Action.Sort_Profile_By_Depth(ArrayID, GroupID)
                If New_ArrayID > 0 Then
                    frmPore.Refresh_Form(True)
                    frmPore.Set_Focus(kPore_Depth, New_ArrayID)
                End If

            '--------------------------------------------------------------
            'If pore pressure array has one blank entry,
            'determine other from variable listed.
            '--------------------------------------------------------------
            Case kPore_Height
                ' 518 and 519 form a pair: after one is edited, Calculate_Equivalent_Pressure
                ' derives the other, and only the opposite field is refreshed, because the edited
                ' field already shows the user's entry.
                cPore_Action.Calculate_Equivalent_Pressure(VarID, GroupID, ArrayID)
                '--------------------------------------------------------------
                'Get validated data and replace form display entry
                Pressure_Label = cVariables.Get_Validated_Variable(kPore_Pressure, GroupID, ArrayID, 1)
                ' The derived value is read from the current data (DatasetID 1) through the full
                ' validation chain, so it is clamped, converted and formatted like any other
                ' numeric field before display.
                frmPore.Refresh_Value(Pressure_Label, kPore_Pressure, ArrayID)
            Case kPore_Pressure
                cPore_Action.Calculate_Equivalent_Pressure(VarID, GroupID, ArrayID)
                '--------------------------------------------------------------
                'Get validated data and replace form display entry
                Height_Label = cVariables.Get_Validated_Variable(kPore_Height, GroupID, ArrayID, 1)
                frmPore.Refresh_Value(Height_Label, kPore_Height, ArrayID)

            '--------------------------------------------------------------------
            ' EXCAVATION FORM
            '--------------------------------------------------------------------
            Case kExcv_Name  'Updates excavation name on frmExcv
                ' Unlike the layer and pore cases, the name is read with the default ArrayID of 0.
                Excv_Label = cVariables.Get_Base_Variable(VarID, GroupID)
                frmTreeGrid.Update_Node_Text(GroupID, Excv_Label)
                frmExcv.Text = "Excavation: " & Excv_Label

            '--------------------------------------------------------------------
            ' LOAD FORM
            '--------------------------------------------------------------------
            Case kLoad_Name 'Updates load name on frmLoad
                Load_Label = cVariables.Get_Base_Variable(VarID, GroupID)
                frmTreeGrid.Update_Node_Text(GroupID, Load_Label)
                frmLoad.Text = "Load: " & Load_Label

            Case kLoad_Status 'Enabled changed by user (checkbox toggled)
                ' The stored option text is handed straight to Enable_Disable_Node; it is not
                ' turned into a Boolean here the way Get_Option_Variable does it.
                Load_Enabled = cVariables.Get_Base_Variable(kLoad_Status, GroupID)
                frmTreeGrid.Enable_Disable_Node(GroupID, Load_Enabled)

            ' 606 redraws frmExcv and 607 redraws frmLoad, each returning focus to the edited
            ' variable.
            Case kExcv_Shape
                frmExcv.Refresh_Form(True)
                frmExcv.Set_Focus(kExcv_Shape, 0)

            Case kLoad_Shape
                frmLoad.Refresh_Form(True)
                frmLoad.Set_Focus(kLoad_Shape, 0)


            '-------------------------------------------------------------------------
            ' Excavation and Load Forms
            ' Reset polygon coordinates and zoom back to initial coordinate system
            '-------------------------------------------------------------------------
            Case kLoad_Surface_X, kLoad_Surface_Y, kLoad_Ppr
                ' Corner_ArrayID starts at 0 so the refresh below is skipped when FormID is not 10
                ' or no corner is added.
                Corner_ArrayID = 0

                ' Corner generation runs only for FormID 10; these three IDs arriving from any
                ' other form change nothing in this Select.
                If FormID = kfrmLoad Then
                    'Generate the 4th corner.
                    Corner_ArrayID = cLoad_Action.Update_Polygon_4th_Corner(VarID, GroupID, ArrayID)

                    'If 4th point is successfully added
                    If Corner_ArrayID > 0 Then
                        'Get validated area and replace form display entry
                        Load_DesignLoad_Label = cVariables.Get_Validated_Variable(kLoad_Ppr, GroupID, Corner_ArrayID, 1)
                        frmLoad.Refresh_Value(Load_DesignLoad_Label, kLoad_Ppr, Corner_ArrayID)
                    End If

                End If

            '--------------------------------------------------------------------
            ' MESH POINTS FORM
            '--------------------------------------------------------------------
            Case kMesh_Z
                New_ArrayID = cMesh_Action.Sort_MeshZ_By_Depth(ArrayID, GroupID)
                If New_ArrayID > 0 Then
                    frmMeshZ.Refresh_Form(True)
                    frmMeshZ.Set_Focus(kMesh_Z, New_ArrayID)
                End If

        End Select

        '------------------------------------------------------------------------
        ' GENERAL 
        '------------------------------------------------------------------------
        If FormID = kfrmLoad Then
            ' FormIDs 10, 9 and 12 all set the shared Site_Plan_Marker flag; nothing in this class
            ' clears it.
            Site_Plan_Marker = True
        End If

        If FormID = kfrmExcv Then
            Site_Plan_Marker = True
        End If

        If FormID = kfrmMeshXY Then
            Site_Plan_Marker = True
        End If

        '------------------------------------------------------------------------
        ' Layer Form
        ' Adjust layer values when thickness values change
        '------------------------------------------------------------------------
        If FormID = kfrmLayer Then
            ' Both strings are reset before the call; if Index_ID is still empty afterwards, no
            ' layer field is redrawn.
            Index_ID = ""
            New_Values = ""
            cSoil_Action.Layer_Action(VarID, GroupID, Index_ID, New_Values)

            If Len(Index_ID) > 0 Then
                ' Index_ID and New_Values are parallel "|" separated lists: entry n of one is the
                ' variable ID whose field receives entry n of the other. For Index_ID "7|8|" and
                ' New_Values "1.5|3|" the loop redraws variable 7 with 1.5 and variable 8 with 3,
                ' then skips the empty third entry.
                Index_Array = Index_ID.Split("|"c)
                New_Value_Array = New_Values.Split("|"c)

                For Idummy = 0 To Index_Array.Count - 1
                    If Len(Index_Array(Idummy)) > 0 Then
                        Field_VarID = CInt(Index_Array(Idummy))
                        ' Each new value is treated as a base-unit number and converted to display
                        ' units with the rules of its own variable ID, then written to the form
                        ' with ArrayID 0.
                        New_Value_String = cVariables.xConvert_Double(New_Value_Array(Idummy), Field_VarID, 2)
                        frmLayer.Refresh_Value(New_Value_String, Field_VarID, 0)
                    End If
                Next
            End If

        End If

    End Sub


    ''' =============================================================================
    ''' Check that Variable Definition exists on Form
    ''' and that Data Type is matched.
    ''' =============================================================================
    Friend Function Get_Variable_By_Form(ByVal OldValue As String, ByVal VarID As Integer,
                                         ByVal GroupID As Integer, ByVal ArrayID As Integer,
                                         ByVal DatasetID As Integer) As String


        ' The old value is the result whenever VarID is not 11 or the dialog is cancelled, so
        ' callers can always assign the return value back to the field.
        Get_Variable_By_Form = OldValue

        Dim PrjFolderBrowser As FolderBrowserDialog

        '-------------------------------------------------------------------------
        ' Set the Project Folder
        ' Note: defined by current user
        '-------------------------------------------------------------------------
        Select Case VarID

            Case kProj_Folder
                ' The browser opens at the current folder and may create a new one; only an OK
                ' result replaces the path.
                PrjFolderBrowser = New FolderBrowserDialog
                With PrjFolderBrowser
                    .Description = "Select Folder"
                    .SelectedPath = OldValue
                    .ShowNewFolderButton = True
                End With

                If PrjFolderBrowser.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' The chosen path is stored at once with GroupID 1, ArrayID 0 and the caller's
                    ' DatasetID, before the function returns it.
                    Get_Variable_By_Form = PrjFolderBrowser.SelectedPath

                    'Save Value if changed
                    cVariables.Set_Base_Variable(Get_Variable_By_Form, VarID, 1, 0, DatasetID)

                End If

        End Select

    End Function

    ''' =============================================================================
    ''' Get Variable
    ''' Data Validated is the best source for data used as input for performing
    ''' calculations
    ''' =============================================================================
    Friend Function Get_Base_Variable(ByVal VarID As Integer,
                                      ByVal GroupID As Integer, Optional ByVal ArrayID As Integer = 0,
                                      Optional ByVal DatasetID As Integer = 1) As String

        ' "NULL" is the result when DatasetID is neither 0 nor 1; Get_Validated_Variable tests for
        ' this exact text and turns it into "Error!".
        Get_Base_Variable = "NULL"

        Select Case DatasetID
            'Use Defaults Data
            Case kDefaults_Dataset
                ' Dataset 0 reads from cUser_Defaults and dataset 1 from cUser_Data, both keyed by
                ' VarID, GroupID and ArrayID.
                Get_Base_Variable = cUser_Defaults.Get_Data_From_tData(VarID, GroupID, ArrayID)

            'Use Values Identified as Current
            Case kData_Dataset
                Get_Base_Variable = cUser_Data.Get_Data_From_tData(VarID, GroupID, ArrayID)
        End Select

    End Function

    ''' =============================================================================
    ''' Set Variable data to appropriate database.
    ''' Do not validate
    ''' =============================================================================
    Friend Function Set_Base_Variable(ByVal Value As Object, ByVal VarID As Integer,
                                      ByVal GroupID As Integer,
                                      Optional ByVal ArrayID As Integer = 0,
                                      Optional ByVal DatasetID As Integer = 1) As Boolean

        ' False comes back for any DatasetID other than 0 or 1; otherwise the store's own result
        ' passes through, and Set_Validated_Variable uses it to decide whether to show the old
        ' value again. No checking is done here, so callers must pass already validated base-unit
        ' values.
        Set_Base_Variable = False

        Select Case DatasetID
            'Use Defaults Data
            Case kDefaults_Dataset
                Set_Base_Variable = cUser_Defaults.Set_Data_To_tData(Value, VarID, GroupID, ArrayID)

            'Use Values Identified as Current
            Case kData_Dataset
                Set_Base_Variable = cUser_Data.Set_Data_To_tData(Value, VarID, GroupID, ArrayID)

        End Select

    End Function

    ''' =============================================================================
    ''' Get Validated Variable
    ''' In some cases, variables are adjusted (ie. double type) and/or automatically
    ''' formatted (ie. 2 digits right of decimal).
    ''' =============================================================================
    Friend Function Get_Validated_Variable(ByVal VarID As Integer,
                                           ByVal GroupID As Integer,
                                           ByVal ArrayID As Integer,
                                           ByVal DatasetID As Integer) As String

        'Variables
        Dim Raw_Value As String = ""
        Dim Bound_Value As String = ""
        Dim Unit_Value As String = ""
        Dim Validated_Value As String = ""
        Dim Validation_ID As Integer

        ' RevVarID maps the variable ID to its VariableInfo index, whose VarType chooses the
        ' branch below; any VarType other than 0 to 4 leaves the result as an empty string.
        Validation_ID = RevVarID(VarID)
        Dim Var_Type As Integer = VariableInfo(Validation_ID).VarType

        'Added for trapping a no-value condition (possible typo in Data.mdb)
        Try

            '---------------------------------------------------------------
            'Enforce limitations and data type (text, numeric, etc.)
            '---------------------------------------------------------------
            Select Case Var_Type

                '----------------------------------------------------------------
                'Text Variables
                '----------------------------------------------------------------
                Case kType_Label
                    ' Text variables ignore stored data: the label comes from the variable's
                    ' Definition, gets its unit suffix from xConvert_Label, and then has its
                    ' placeholders filled for this group by xValidate_Label.
                    Raw_Value = VariableInfo(Validation_ID).Definition
                    Unit_Value = xConvert_Label(Raw_Value, VarID)
                    Validated_Value = xValidate_Label(Unit_Value, GroupID)

                '----------------------------------------------------------------
                ' Group 4 Mix Designs - Numerical Values
                '----------------------------------------------------------------
                Case kType_String, kType_Memo
                    ' Types 3 and 4 skip clamping and unit conversion and only go through the
                    ' special formatter in output mode.
                    Raw_Value = Get_Base_Variable(VarID, GroupID, ArrayID, DatasetID)
                    ' Throwing here sends a missing value to the Catch, so the caller sees
                    ' "Error!" instead of the "NULL" text.
                    If Raw_Value = "NULL" Then Throw New Exception
                    Validated_Value = xValidate_Special(Raw_Value, VarID, GroupID, ArrayID, True)

                '-----------------------------------------------------------------
                'Normal Numerical Data Variables
                '-----------------------------------------------------------------
                Case kType_Int32, kType_Double
                    ' Clamping happens before conversion because UnitsInfo limits are base-unit
                    ' values; only after that is the number converted to display units and given
                    ' its special output format.
                    Raw_Value = Get_Base_Variable(VarID, GroupID, ArrayID, DatasetID)
                    If Raw_Value = "NULL" Then Throw New Exception
                    Bound_Value = xValidate_Double(Raw_Value, VarID, GroupID, ArrayID)
                    Unit_Value = xConvert_Double(Bound_Value, VarID, 2)
                    Validated_Value = xValidate_Special(Unit_Value, VarID, GroupID, ArrayID, True)

            End Select

        Catch ex As Exception
            ' Any exception raised anywhere along the chain produces the same "Error!" text
            ' instead of reaching the caller.
            Validated_Value = "Error!"

        End Try

        Get_Validated_Variable = Validated_Value

    End Function

    ''' =============================================================================
    ''' Convert New Variable (in string) to Double Value
    ''' =============================================================================
    Friend Function xString_To_Numerical(ByVal iniValue As String,
                                         ByVal newValue As String,
                                         ByRef Message As String) As String

        xString_To_Numerical = ""

        Dim Raw_Value As Double = 0

        'Test if value can be convereted to double
        Try
            ' With Option Strict Off the string is assigned to a Double by implicit conversion;
            ' only whether that conversion succeeds matters, because the text returned is the
            ' original string, not the parsed number.
            Raw_Value = newValue
            xString_To_Numerical = newValue
            Message = ""

        Catch ex As Exception
            ' On failure the caller's previous value is returned, so the rest of the pipeline
            ' works on a value the field already held, and Message explains the rejection; on
            ' success Message is cleared.
            xString_To_Numerical = iniValue
            Message = newValue & " is beyond the input range.  Try again."

        End Try

    End Function

    ''' =============================================================================
    ''' Set Variable
    ''' At input into form, the units must be converted to base units and
    ''' the data validated.
    ''' If value is out of range or is not the correct data type, then the value
    ''' is not assigned to the database.
    ''' =============================================================================
    Friend Function Set_Validated_Variable(ByVal iniValue As String,
                                           ByVal newValue As String,
                                           ByVal VarID As Integer,
                                           ByVal GroupID As Integer,
                                           ByVal ArrayID As Integer,
                                           ByVal DatasetID As Integer,
                                           ByRef Error_Message As String) As String

        ' The incoming value is the fallback result, so an early exit leaves the field showing
        ' what it showed before.
        Set_Validated_Variable = iniValue

        '-----------------------------------------------------------------
        ' Disable editing in DEMO MODE
        '-----------------------------------------------------------------
        If Application_Mode = "DEMO" Then

            'Variables listed here cannot be edited in demo mode
            Dim bBadDemoVariable = False

            ' In DEMO mode only these IDs are locked; all others go through normal validation.
            Select Case VarID
                Case 203, 207, 208, 906, 907, 912, 913
                    bBadDemoVariable = True
            End Select

            If bBadDemoVariable Then
                Dim BadDemoMessage = ""
                BadDemoMessage &= "Editing of this value is disabled in " & Application_Mode & " mode."
                MsgBox(BadDemoMessage, MsgBoxStyle.Information, "Feature Disabled")
                ' Leaving here returns iniValue and leaves Error_Message untouched, so the caller
                ' shows no validation text besides the message box.
                Exit Function
            End If

        End If

        Dim Raw_Value = ""
        Dim StrValue As String = ""
        Dim DblValue As String = ""
        Dim Final_Value As String = ""
        Dim Unit_Value As String = ""
        Dim Assign_Variable As Boolean = True
        Dim Validation_ID As Integer

        ' Numeric types 1 and 2 are processed in this order: parse, display-to-base conversion,
        ' clamp, store, base-to-display conversion, format. With a conversion factor of 2 and a
        ' BaseMax of 15, an entry of "10" becomes 20 in base units, is clamped to 15, is stored as
        ' 15 and is shown back as 7.5 at the display precision.
        Validation_ID = RevVarID(VarID)

        '---------------------------------------------------------------
        ' Validate and Assign New Data
        '---------------------------------------------------------------
        'Note: New data validated only on assignment to database.
        '---------------------------------------------------------------
        Select Case VariableInfo(Validation_ID).VarType

            '------------------------------------------------------------------------
            ' Group 4 Mix - Text Units
            '------------------------------------------------------------------------
            Case kType_String

                '--------------------------------------------------------------
                'Validate special or partial entries (string)
                Raw_Value = xValidate_Special(newValue, VarID, GroupID, ArrayID, False)

                '--------------------------------------------------------------
                'Enforce the maximum string length
                Final_Value = xValidate_String(Raw_Value, VarID, GroupID, ArrayID, Error_Message)

                ' Text entries are cut to length by xValidate_String before storing, and the
                ' stored text then passes through xValidate_Special in output mode so the form
                ' shows the formatted version.
                Assign_Variable = Set_Base_Variable(Final_Value, VarID, GroupID, ArrayID, DatasetID)

                'Format string for output to form.
                Unit_Value = xValidate_Special(Final_Value, VarID, GroupID, ArrayID, True)

            '--------------------------------------------------------------------
            ' Numerical Values
            '--------------------------------------------------------------------
            Case kType_Int32, kType_Double

                '--------------------------------------------------------------
                'Validate special or partial entries (string)
                Raw_Value = xValidate_Special(newValue, VarID, GroupID, ArrayID, False)

                '--------------------------------------------------------------
                'Convert string value to double value
                StrValue = xString_To_Numerical(iniValue, Raw_Value, Error_Message)

                'Convert display units to base units (number)
                DblValue = xConvert_Double(StrValue, VarID, 1)

                '--------------------------------------------------------------
                'Validate numerical value
                'Validation processs will adjust value if it is not within the allowed limits
                Final_Value = xValidate_Double(DblValue, VarID, GroupID, ArrayID)
                'Assign new value to database
                Assign_Variable = Set_Base_Variable(Final_Value, VarID, GroupID, ArrayID, DatasetID)

                '--------------------------------------------------------------
                'Format number for output to form.
                DblValue = xConvert_Double(Final_Value, VarID, 2)

                '--------------------------------------------------------------
                'Format number as string for output to form.
                Unit_Value = xValidate_Special(DblValue, VarID, GroupID, ArrayID, True)

            '--------------------------------------------------------------------
            ' Printed Text and Options - Assigned at Runtime
            '--------------------------------------------------------------------
            Case kType_Label

            ' Types 0 and 4 store nothing; since Assign_Variable keeps its initial True, the
            ' function returns the empty Unit_Value for them.
            Case kType_Memo

        End Select

        '-----------------------------------------------------------------
        'If new data is not within limits of database,
        'then the variable must be reset.
        If Assign_Variable = False Then
            ' A failed store brings back the caller's prior display text, so the form does not
            ' show a value that the store rejected.
            Unit_Value = iniValue
        End If

        'Final Parameter Setting
        Set_Validated_Variable = Unit_Value

    End Function

    ''' =============================================================================
    ''' Get the variable data.
    ''' The option is converted to a True/False condition.
    ''' Note: OptionTypeID's 0 and 10 both have a False condition.  All other
    ''' OptionTypeID's are True.
    ''' =============================================================================
    Function Get_Option_Variable(ByVal VarID As Integer, ByVal GroupID As Integer,
                                 Optional ByVal ArrayID As Integer = 0,
                                 Optional ByVal DatasetID As Integer = 1) As Boolean

        'Variables
        Dim Out_String As String

        ' The option is read as raw text with no validation; only "0" and "10" read as False, so
        ' every other text reads as True, including the "NULL" returned for an unknown dataset.
        Out_String = Get_Base_Variable(VarID, GroupID, ArrayID, DatasetID)

        Select Case Out_String
            Case "0", "10"
                Get_Option_Variable = False
            Case Else
                Get_Option_Variable = True
        End Select

    End Function


    ''' =============================================================================
    ''' Convert Double Value to New Unit Value (string version)
    ''' ConvertTo:
    '''     0 = Dummy (no change)
    '''     1 = Baseline
    '''     2 = Current System
    ''' =============================================================================
    Function xConvert_Double(ByVal Value As String, ByVal VarID As Integer,
                             ByVal ConvertTo As Integer) As String

        'Dummy Variables
        Dim Double_Value As Double
        Dim Unit_Conversion As Double

        'Parameter Variables
        Dim iValidateID As Integer
        Dim Unit_ID As Integer

        ' A variable with UnitID 0 is returned untouched, so non-numeric text passes through
        ' without CDbl ever running.
        xConvert_Double = Value

        '----------------------------------------------------------------
        ' Convert only variables specified with a unit type
        ' Note: Unit type is zero for:
        '      (a) text based variables
        '      (b) options
        '      (c) they are not assigned
        '----------------------------------------------------------------
        iValidateID = RevVarID(VarID)

        Unit_ID = VariableInfo(iValidateID).UnitID

        If VariableInfo(iValidateID).UnitID > 0 Then

            '----------------------------------------------------------------
            'Get Conversion information for variable containing unit
            '----------------------------------------------------------------
            Select Case Design_Units.Name
                ' Only "SI" and "Customary US" have factors; any other unit system uses 1, so the
                ' number is unchanged and only re-formatted.
                Case "SI"
                    Unit_Conversion = UnitsInfo(Unit_ID).SIConversion
                Case "Customary US"
                    Unit_Conversion = UnitsInfo(Unit_ID).USHardConversion
                Case Else
                    Unit_Conversion = 1
            End Select

            '----------------------------------------------------------------
            'Apply the unit conversion factor
            '----------------------------------------------------------------
            If ConvertTo = kConvert_To_User Then
                ' Conversion to display (2) divides by the factor and every other ConvertTo value
                ' multiplies, so the two directions undo each other: with a factor of 0.5, a base
                ' value of 3 displays as 6, and entering 6 stores 3.
                Double_Value = CDbl(Value) / Unit_Conversion
            Else
                Double_Value = CDbl(Value) * Unit_Conversion
            End If

            '----------------------------------------------------------------
            ' Assign Value to String Variable
            '----------------------------------------------------------------
            xConvert_Double = ""
            If ConvertTo = kConvert_To_Base Then
                ' Only ConvertTo 1 formats at base precision; any other value, 0 included, uses
                ' the precision of the current unit system.
                xConvert_Double = yFormat_Double(CStr(Double_Value), VarID, "Base")
            Else
                xConvert_Double = yFormat_Double(CStr(Double_Value), VarID, Design_Units.Name)

            End If

        End If

    End Function

    ''' =============================================================================
    ''' Adds string with information for unit conversions indicating base to current
    ''' units.  Only used for OUTPUT to screen values.  Else label is returned.
    ''' =============================================================================
    Function xConvert_Label(ByVal Value As String, ByVal VarID As Integer) As String

        'Variables
        Dim Validation_ID As Integer
        Dim UnitID As Integer
        Dim UnitString As String

        ' The unit text follows Design_Units.Name through Get_Units_Info; a label "Depth" whose
        ' unit text is "ft" becomes "Depth (ft)", and a label with empty unit text is returned
        ' unchanged.
        xConvert_Label = Value

        '-----------------------------------------------------
        'Get
        Validation_ID = RevVarID(VarID)
        UnitID = VariableInfo(Validation_ID).UnitID

        UnitString = cVariables.Get_Units_Info(UnitID, False)

        If Len(UnitString) > 0 Then
            xConvert_Label = Value & " (" & UnitString & ")"
        End If

    End Function

    ''' =============================================================================
    ''' Validate Input for doubles.
    ''' =============================================================================
    Function xValidate_Double(ByVal Value As String, ByVal VarID As Integer,
                              ByVal GroupID As Integer, ByVal ArrayID As Integer) As String

        Dim Double_Value As Double
        Dim Validation_ID As Integer
        Dim UnitID As Integer

        ' Without a unit the value is returned as given, without any check that it is numeric.
        xValidate_Double = Value

        '---------------------------------------------------------------
        'Get limits information for Current Variable's UnitID and convert
        '---------------------------------------------------------------
        Validation_ID = RevVarID(VarID)
        ' The limits are base-unit values, so callers must pass base-unit numbers; with BaseMin 0
        ' and BaseMax 100, "-5" gives "0", "150" gives "100" and "abc" gives "0".
        UnitID = VariableInfo(Validation_ID).UnitID

        '---------------------------------------------------------------
        'Get default value
        '---------------------------------------------------------------
        Double_Value = 0

        Try
            ' Text that CDbl cannot parse becomes 0, which the minimum check below may then raise
            ' to BaseMin.
            Double_Value = CDbl(Value)
        Catch ex As Exception
            Double_Value = 0
        End Try

        '---------------------------------------------------------------
        'Validate double values
        '---------------------------------------------------------------
        If UnitID > 0 Then

            'Check Minimum
            If Double_Value < UnitsInfo(UnitID).BaseMin Then
                Double_Value = UnitsInfo(UnitID).BaseMin
            End If

            'Check Maximum
            If Double_Value > UnitsInfo(UnitID).BaseMax Then
                Double_Value = UnitsInfo(UnitID).BaseMax
            End If

            ' Default ToString has no fixed number of decimals, so the stored text keeps full
            ' precision until yFormat_Double formats it for display.
            xValidate_Double = Double_Value.ToString()

        End If
    End Function

    ''' =============================================================================
    ''' Enforces limitations on the number of characters in string variables.
    ''' =============================================================================
    Function xValidate_String(ByVal Value As String, ByVal VarID As Integer, ByVal GroupID As Integer,
                              ByVal ArrayID As Integer, ByRef Message As String) As String

        'Send Message to Buffer.
        'Exit if no changes are required.
        Select Case VarID
            ' These IDs are the names that AfterEdit_Action copies to tree nodes and captions;
            ' they are capped at 50 characters, and every other text value at 75.
            Case kLayer_Name, kPore_Name_Initial, kPore_Name, kExcv_Name, kLoad_Name
                If Len(Value) > 50 Then
                    ' Trimming first stops leading blanks from using up the limit, and the second
                    ' trim removes a blank left at the cut: a 60-character name starting with
                    ' three spaces trims to 57, Left keeps 50, and a trailing space at the cut is
                    ' dropped. Values within the limit keep their blanks, and Message is left
                    ' unchanged.
                    Value = Trim(Value)
                    Value = Left(Value, 50)
                    Value = Trim(Value)
                    Message = "This entry can only accept a maximum of 50 characters. "
                    Message &= "Your value has been truncated accordingly."

                End If
            Case Else
                If Len(Value) > 75 Then
                    Value = Trim(Value)
                    Value = Left(Value, 75)
                    Value = Trim(Value)
                    Message = "This entry can only accept a maximum of 75 characters. "
                    Message &= "Your value has been truncated accordingly."
                End If
        End Select

        xValidate_String = Value

    End Function

    ''' =============================================================================
    ''' Format numbers for input/output which are difficult to enter using the
    ''' bounds validation.  (Ex: (04/01/98 = April 1, 1998))
    ''' =============================================================================
    Function xValidate_Special(ByVal Value As String, ByVal VarID As Integer, ByVal GroupID As Integer,
                               ByVal ArrayID As Integer, ByVal Format As Boolean) As String

        ' Format True means output to the form and False means input on its way to storage; IDs
        ' not listed here come back unchanged.
        xValidate_Special = Value

        Select Case VarID

            'Pre-check for special cases where input is not allowed
            Case kDrain_Period, kPore_Period_Ini, kLoad_Period
                ' Time periods share one handler, with the VarID passed along because 525 is
                ' treated differently inside it.
                xValidate_Special = yValidate_Time_Period(Value, VarID, Format)

            Case kLayer_Janbu_j
                xValidate_Special = yValidate_Janbu_j(Value, Format)

            'Output messages for project folder
            Case kProj_Folder
                ' The folder check runs in both directions, since the Format flag is not passed to
                ' it.
                xValidate_Special = yValidate_Project_Folder(Value)

            Case kMesh_Z_Step,
                 kMesh_X_Step,
                 kMesh_Y_Step
                xValidate_Special = yValidate_Mesh_Spacing(Value, VarID, Format)

            ' From 960 upward the passed value is ignored: these display-only labels are rebuilt
            ' each time from stored settings 350 to 356 and the coordinate and method tables.
            Case kCalc_Method
                xValidate_Special = Build_Calc_Method()

            Case kCalc_Layer_Method_XY1
                xValidate_Special = Build_Calc_Method_Layer_XY()

            Case kCalc_Method_XY1,
                 kCalc_Method_XY2
                xValidate_Special = Build_Calc_Method_XY(VarID)

            Case kCalc_T1_Long,
                 kCalc_T2_Long
                xValidate_Special = Build_Period_Long(VarID)

            Case kCalc_Group_XY1 : xValidate_Special = Build_Calc_Group_XY()
            Case kCalc_XY1, kCalc_XY2
                xValidate_Special = Build_Calc_Coord_XY(VarID)

            Case kCalc_Stress_Comp_XY1, kCalc_Settl_Comp_XY1
                xValidate_Special = Build_Calc_Comp_XY(VarID)

        End Select

    End Function


    ''' =============================================================================
    ''' Format Double Values
    ''' =============================================================================
    Function yFormat_Double(ByVal Value As String, ByVal VarID As Integer,
                            ByVal Units_Name As String) As String

        Dim precision As Integer
        Dim Partial_Factor As Double
        Dim DoubleValue As Double
        Dim UnitID As Integer
        Dim iValidateID As Integer

        ' Without a unit the value is returned as given; with one, Value must be numeric or CDbl
        ' throws.
        yFormat_Double = Value

        '----------------------------------------------------------------
        ' Format values for edit boxes in form
        '----------------------------------------------------------------
        iValidateID = RevVarID(VarID)

        '----------------------------------------------------------------
        'Assign New Value to String Variable
        '----------------------------------------------------------------
        If VariableInfo(iValidateID).UnitID > 0 Then

            UnitID = VariableInfo(iValidateID).UnitID

            ' Precision follows the unit system name passed in, with "Base" and any unknown name
            ' using BasePrecision.
            Select Case Units_Name
                Case "SI"
                    precision = UnitsInfo(UnitID).SIPrecision
                Case "Customary US"
                    precision = UnitsInfo(UnitID).USPrecision
                Case Else
                    precision = UnitsInfo(UnitID).BasePrecision
            End Select

            DoubleValue = CDbl(Value)

            '----------------------------------------------------------------
            'Account for pre-determined rounding (0: default)
            '----------------------------------------------------------------
            Select Case UnitsInfo(UnitID).Rounding
                ' With precision 2, Rounding 1 adds 0.005, so 1.231 becomes 1.236 and prints
                ' "1.24"; Rounding -1 subtracts 0.005, so 1.239 becomes 1.234 and prints "1.23";
                ' Rounding 0 leaves "N" to round to the nearest value.
                Case 0 'Round nearest and trim extra
                    Partial_Factor = 0

                Case -1 'Round down
                    Partial_Factor = -5 / (10 ^ (1 + precision))

                Case 1 'Round up'
                    Partial_Factor = 5 / (10 ^ (1 + precision))

            End Select
            '----------------------------------------------------------------
            DoubleValue = DoubleValue + Partial_Factor

            ' "N" without a digit count takes NumberDecimalDigits from the current culture's
            ' number format, which is set here; since that format object is shared, later "N"
            ' calls on this thread, such as in yValidate_Janbu_j, use the last precision set. "N"
            ' also adds group separators, so 1234.5 at precision 2 prints "1,234.50" in an English
            ' culture.
            Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalDigits = precision

            yFormat_Double = DoubleValue.ToString("N")

        End If

    End Function

    ''' =============================================================================
    ''' Add information to text label. 
    ''' =============================================================================
    Function xValidate_Label(ByVal Value As String, ByVal GroupID As Integer) As String

        Dim Text_Type() As String
        Dim Text_New() As String

        ' Labels without "<x:" come back unchanged; only the markers "<x:1>" and "<x:2>" are
        ' replaced, and index 0 of both arrays is not used.
        xValidate_Label = Value

        'If invalid type does not exist, return value
        If InStr(Value, "<x:") >= 1 Then

            'Text types and replacement values
            ReDim Text_Type(2)
            ReDim Text_New(2)

            Text_Type(1) = "<x:1>"
            Text_Type(2) = "<x:2>"

            ' The wording depends on the exact stored text of variable 206 for this group: with
            ' "Interpolate between top and bottom", "Value<x:1>" becomes "Value (top)"; with any
            ' other text "<x:1>" is removed and "<x:2>" becomes " averaged over layer".
            If cVariables.Get_Base_Variable(kLayer_Display, GroupID) = "Interpolate between top and bottom" Then
                Text_New(1) = " (top)"
                Text_New(2) = " at the top of the layer"

            Else
                Text_New(1) = ""
                Text_New(2) = " averaged over layer"

            End If

            For idx As Integer = 1 To 2
                Value = Value.Replace(Text_Type(idx), Text_New(idx))
            Next idx

            xValidate_Label = Value
        End If

    End Function

    ''' =============================================================================
    ''' Validate Input for formated mesh spacing entries
    ''' =============================================================================
    Private Function yValidate_Mesh_Spacing(ByVal Value As String, ByVal VarID As Integer,
                                            ByVal Format As Boolean) As String

        Dim Double_Value As Double

        ' Output values (Format True) are returned untouched; only input is parsed and filtered.
        yValidate_Mesh_Spacing = Value

        '----------------------------------------------------------------
        ' Format value when not for output to screen
        '----------------------------------------------------------------
        If Format = False Then

            Double_Value = 0

            'Get default value
            Try
                Double_Value = CDbl(Value)
            Catch ex As Exception
                Double_Value = 0
            End Try

            'Check Minimum
            Select Case Design_Units.Name
                ' Values below the system's minimum are set to 0 rather than raised to the
                ' minimum: in SI or an unknown system 0.02 becomes 0 while 0.03 is kept, and in
                ' Customary US 0.05 becomes 0 while 0.1 is kept. The result is the plain number.
                Case "SI"

                    'Depth spacing has to be larger than 0.03 not zero
                    If Double_Value < 0.03 Then
                        Double_Value = 0
                    End If

                Case "Customary US"

                    If Double_Value < 0.1 Then
                        Double_Value = 0
                    End If

                Case Else

                    If Double_Value < 0.03 Then
                        Double_Value = 0
                    End If

            End Select

            yValidate_Mesh_Spacing = Double_Value.ToString

        End If

    End Function

    ''' =============================================================================
    ''' Add information to date entries. (FOR SPECIAL CASES WHERE INPUT IS NOT ALLOWED)
    ''' Initial and Final condition periods are recognized here.
    '''
    ''' Notes:
    '''     Defined Integers: "Partial Failure"
    '''        1200 months: Final Calculations
    '''           0 months: Initial Calculations
    ''' =============================================================================
    Private Function yValidate_Time_Period(ByVal Month As String, ByVal VarID As Integer,
                                           ByVal Format As Boolean) As String

        Dim Double_Month As Double

        ' Lowercasing makes the keywords case-insensitive, so "Initial" and "FINAL" map to 0 and
        ' 1200, and variable 525 is always treated as 0 whatever was entered.
        Month = Month.ToLowerInvariant
        If Month = "initial" Then Month = "0"
        If Month = "final" Then Month = "1200"

        If VarID = kPore_Period_Ini Then Month = "0"

        ' Text that cannot be parsed becomes 0, which shows as "Initial" on output.
        Try
            Double_Month = CDbl(Month)
        Catch ex As Exception
            Double_Month = 0
        End Try

        'Output
        If Format Then

            ' On output only values under 0.01, negatives included, become "Initial"; anything
            ' else is returned as the lowercased input, so "Final" shows as "1200" and "3" stays
            ' "3".
            If Double_Month < 0.01 Then
                Month = "Initial"
            End If

        Else
            ' On input the parsed number is stored as plain text: "initial" becomes "0" and "2.5"
            ' stays "2.5".
            Month = Double_Month.ToString
        End If


        yValidate_Time_Period = Month
    End Function

    ''' =============================================================================
    ''' Use the documents folder when the project folder does not exist.
    ''' =============================================================================
    Private Function yValidate_Project_Folder(ByVal Project_Folder As String) As String
        yValidate_Project_Folder = Project_Folder

        ' A folder that does not exist is replaced by the user's Documents folder, both when shown
        ' and when stored.
        If Not IO.Directory.Exists(Project_Folder) Then
            yValidate_Project_Folder = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End If
    End Function

    ''' =============================================================================
    ''' Reformat the form input to be user friendly.  The code separates and
    ''' no longer uses the original input line.
    ''' =============================================================================
    Friend Function yValidate_Janbu_j(ByVal Janbu_j As String, ByVal Format As Boolean) As String

        Dim Double_Janbu As Double = 0

        'Get default value
        Try

            ' Only the first space-separated token is parsed, so the formatted text "0.50 -
            ' Intermediate soils" read back from the form gives 0.5; a first token that is not a
            ' number gives 0.
            Dim JanbuSplit() As String = Janbu_j.Split(" "c)
            Double_Janbu = JanbuSplit(0)

        Catch
            Double_Janbu = 0

        End Try

        'Output
        If Format Then
            ' Only the exact values 0, 0.5 and 1 get a soil description appended; other numbers
            ' show alone in "N" format.
            Janbu_j = Double_Janbu.ToString("N")

            'For validation and formating only.
            If Double_Janbu = 0 Then Janbu_j = Double_Janbu.ToString("N") & " - Peat, clay, and silt"
            If Double_Janbu = 0.5 Then Janbu_j = Double_Janbu.ToString("N") & " - Intermediate soils"
            If Double_Janbu = 1 Then Janbu_j = Double_Janbu.ToString("N") & " - Elastic response soils"

        Else
            ' Input mode returns the plain number without a description, so only the number is
            ' stored.
            Janbu_j = Double_Janbu.ToString

        End If

        yValidate_Janbu_j = Janbu_j

    End Function
    ''' =============================================================================
    ''' Prints analysis method to screen.
    ''' =============================================================================
    Friend Function Build_Calc_Method() As String
        ' Setting 351 of group 0 holds the index into Method_Info; the stored text is converted
        ' implicitly to Integer.
        Dim MethodID As Integer = cVariables.Get_Base_Variable(kOpt_Method, 0)
        Build_Calc_Method = Method_Info(MethodID)
    End Function

    ''' =============================================================================
    ''' Builds coordinates to be displayed for x-points and y-points
    ''' =============================================================================
    Friend Function Build_Calc_Method_XY(ByVal VarID As Integer) As String
        Dim CoordID As Integer
        Dim X_Label As String
        Dim Y_Label As String
        Dim Coord_Label As String

        Dim MethodID As Integer = cVariables.Get_Base_Variable(kOpt_Method, 0)
        Dim Method_Label As String = Method_Info(MethodID)

        ' 961 takes its coordinate index from setting 353 and 963 from 354; any other VarID leaves
        ' CoordID at 0.
        Select Case VarID
            Case kCalc_Method_XY1
                CoordID = cVariables.Get_Base_Variable(kOpt_XY1, 0)
            Case kCalc_Method_XY2
                CoordID = cVariables.Get_Base_Variable(kOpt_XY2, 0)
        End Select

        X_Label = Coord_X(CoordID)
        Y_Label = Coord_Y(CoordID)

        ' Both axes are converted with the unit rules of variable 950, whatever the caller's
        ' VarID, so they share one unit and precision.
        X_Label = cVariables.xConvert_Double(X_Label, kCalc_MeshXY, 2)
        Y_Label = cVariables.xConvert_Double(Y_Label, kCalc_MeshXY, 2)

        Coord_Label = Coord_L(CoordID)
        ' The name gets a separating space only when it is longer than one character, so an empty
        ' or one-character name sits directly against the bracket; method "M", name "P1" and
        ' coordinates 2 and 5 give "M at P1 (2, 5)" with the numbers at display precision.
        If Len(Coord_Label) > 1 Then
            Coord_Label &= " "
        End If

        Build_Calc_Method_XY = Method_Label & " at " & Coord_Label & "(" & X_Label & ", " & Y_Label & ")"

    End Function


    ''' =============================================================================
    ''' Builds the coordinate location of the slope layer.
    ''' =============================================================================
    Friend Function Build_Calc_Method_Layer_XY() As String
        Dim CoordID As Integer
        Dim Layer As String
        Dim X_Label As String
        Dim Y_Label As String
        Dim Coord_Label As String

        Dim MethodID As Integer = cVariables.Get_Base_Variable(kOpt_Method, 0)
        Dim Method_Label As String = Method_Info(MethodID)

        ' The layer comes from group setting 350 and its text from GroupInfo, while the coordinate
        ' always comes from setting 353.
        Dim GroupID As Integer = cVariables.Get_Base_Variable(kOpt_Layer, 0)
        Layer = GroupInfo(GroupID).Text

        CoordID = cVariables.Get_Base_Variable(kOpt_XY1, 0)
        X_Label = Coord_X(CoordID)
        Y_Label = Coord_Y(CoordID)

        X_Label = cVariables.xConvert_Double(X_Label, kCalc_MeshXY, 2)
        Y_Label = cVariables.xConvert_Double(Y_Label, kCalc_MeshXY, 2)

        Coord_Label = Coord_L(CoordID)
        If Len(Coord_Label) > 1 Then
            Coord_Label &= " "
        End If

        ' The result reads, for example, "M - Layer A at P1 (2, 5)".
        Build_Calc_Method_Layer_XY = Method_Label & " - " & Layer & " at " & Coord_Label & "(" & X_Label & ", " & Y_Label & ")"

    End Function

    ''' =============================================================================
    ''' Formats the label for the description of the center computed (x,y)
    ''' =============================================================================
    Friend Function Build_Calc_Comp_XY(ByVal VarID As Integer) As String

        Dim X_Label As String
        Dim Y_Label As String
        Dim Coord_Label As String
        Dim CoordID As Integer

        ' VarID does not affect the result here: both 969 and 970 use coordinate setting 353.
        CoordID = cVariables.Get_Base_Variable(kOpt_XY1, 0)

        X_Label = Coord_X(CoordID)
        Y_Label = Coord_Y(CoordID)

        X_Label = cVariables.xConvert_Double(X_Label, kCalc_MeshXY, 2)
        Y_Label = cVariables.xConvert_Double(Y_Label, kCalc_MeshXY, 2)

        Coord_Label = Coord_L(CoordID)
        If Len(Coord_Label) > 1 Then
            Coord_Label &= " "
        End If

        ' Unlike the other builders this label has no method or group name, only "At" followed by
        ' the location.
        Build_Calc_Comp_XY = "At " & Coord_Label & "(" & X_Label & ", " & Y_Label & ")"

    End Function

    ''' =============================================================================
    ''' Formats the label for the description of the center coordinates.
    ''' =============================================================================
    Friend Function Build_Calc_Coord_XY(ByVal VarID As Integer) As String

        Dim X_Label As String
        Dim Y_Label As String
        Dim Coord_Label As String
        Dim CoordID As Integer

        ' 960 takes its coordinate index from setting 353 and 962 from 354; any other VarID leaves
        ' CoordID at 0.
        Select Case VarID
            Case kCalc_XY1
                CoordID = cVariables.Get_Base_Variable(kOpt_XY1, 0)
            Case kCalc_XY2
                CoordID = cVariables.Get_Base_Variable(kOpt_XY2, 0)
        End Select

        X_Label = Coord_X(CoordID)
        Y_Label = Coord_Y(CoordID)

        X_Label = cVariables.xConvert_Double(X_Label, kCalc_MeshXY, 2)
        Y_Label = cVariables.xConvert_Double(Y_Label, kCalc_MeshXY, 2)

        Coord_Label = Coord_L(CoordID)
        If Len(Coord_Label) > 1 Then
            Coord_Label &= " "
        End If

        Build_Calc_Coord_XY = Coord_Label & "(" & X_Label & ", " & Y_Label & ")"

    End Function

    ''' =============================================================================
    ''' Formats the label for the description of a time period
    ''' =============================================================================
    Friend Function Build_Period_Long(ByVal VarID As Integer) As String

        Dim Period_ID As Integer
        Dim PeriodInitial As Integer
        Dim PeriodLabel As String

        ' 964 reads setting 355 and 965 reads 356, and that stored value indexes Coord_T1.
        Select Case VarID
            Case kCalc_T1_Long
                Period_ID = kOpt_T1
            Case kCalc_T2_Long
                Period_ID = kOpt_T2
        End Select

        PeriodInitial = cVariables.Get_Base_Variable(Period_ID, 0)

        ' 0 and 3650001 are the same codes that yPeriod_To_Numerical produces for "INITIAL" and
        ' "FINAL".
        Select Case Coord_T1(PeriodInitial)

            Case kTime_Initial
                Build_Period_Long = "Initial Condition"

            Case kTime_Final
                Build_Period_Long = "Final Condition"

            Case Else
                PeriodLabel = Coord_T1(PeriodInitial)
                ' Other values are converted with the unit rules of variable 19, and the plural is
                ' chosen from the converted number: a value that displays as "1.00" or less gets
                ' "month", anything larger gets "months".
                Build_Period_Long = cVariables.xConvert_Double(PeriodLabel, kPeriod_Validation, 2)

                If CDbl(Build_Period_Long) > 1 Then
                    Build_Period_Long = Build_Period_Long & " months"
                Else
                    Build_Period_Long = Build_Period_Long & " month"
                End If

        End Select
    End Function


    ''' =============================================================================
    ''' Builds coordinates to be displayed for x-points and y-points
    ''' =============================================================================
    Friend Function Build_Calc_Group_XY() As String
        Dim GroupID As Integer
        Dim CoordID As Integer
        Dim X_Label As String
        Dim Y_Label As String
        Dim Coord_Label As String

        ' The group comes from setting 352 and the coordinate from setting 353, and the label puts
        ' the group text before the location.
        GroupID = cVariables.Get_Base_Variable(kOpt_Group, 0)
        CoordID = cVariables.Get_Base_Variable(kOpt_XY1, 0)

        X_Label = Coord_X(CoordID)
        Y_Label = Coord_Y(CoordID)

        X_Label = cVariables.xConvert_Double(X_Label, kCalc_MeshXY, 2)
        Y_Label = cVariables.xConvert_Double(Y_Label, kCalc_MeshXY, 2)

        Coord_Label = Coord_L(CoordID)
        If Len(Coord_Label) > 1 Then
            Coord_Label &= " "
        End If

        Build_Calc_Group_XY = GroupInfo(GroupID).Text & " at " & Coord_Label & "(" & X_Label & ", " & Y_Label & ")"

    End Function


    ''' =============================================================================
    ''' Prints information about units.
    ''' Return units as string.
    ''' Base units added to message box.
    ''' =============================================================================
    Friend Function Get_Units_Info(ByVal UnitsID As Integer, Optional ByVal AddBrackets As Boolean = False) As String
        ' Only "Customary US" and "Base" have their own labels; "SI" and any other name get the SI
        ' label.
        Select Case Design_Units.Name
            Case "Customary US"
                Get_Units_Info = UnitsInfo(UnitsID).USUnit
            Case "Base"
                Get_Units_Info = UnitsInfo(UnitsID).BaseUnit
            Case Else
                Get_Units_Info = UnitsInfo(UnitsID).SIUnit
        End Select

        ' Brackets are added only when asked for and the unit text is not empty, so unitless
        ' variables give an empty string either way.
        If AddBrackets AndAlso Len(Get_Units_Info) > 0 Then
            Get_Units_Info = "(" & Get_Units_Info & ")"
        End If
    End Function

    ''' =============================================================================
    ''' Encodes variables with common codes.  Used for identification of non-numerical
    ''' call statements.
    ''' =============================================================================
    Friend Function yPeriod_To_Numerical(ByVal Period As String) As Integer


        ' Matching is case-insensitive; other text is read as months and turned into days at
        ' 365/12 per month, with a minimum of 1 and CInt rounding: "3" gives 91.25 and so 91, "12"
        ' gives 365, and "0.01" gives 0.30 and so 1. Only "INITIAL" can therefore give 0, and text
        ' that is neither keyword nor number throws from CDbl.
        Select Case Period.ToUpperInvariant
            Case "INITIAL"
                Return kTime_Initial

            Case "FINAL"
                Return kTime_Final

            Case Else
                Dim Days As Double = CDbl(Period) * 365 / 12
                If Days < 1 Then Days = 1
                Return CInt(Days)

        End Select

    End Function
    ''' <summary>
    ''' Turns a period code back into display text, recognising the same two codes that
    ''' yPeriod_To_Numerical produces.
    ''' </summary>
    Friend Function yNumerical_To_Period(ByVal Period_Days As Double) As String
        Dim Period_String As String

        ' Clamping into the range 0 to 3650001 makes every value past the final code print as
        ' "Final", and every negative value as "Initial".
        If Period_Days < kTime_Initial Then Period_Days = kTime_Initial
        If Period_Days > kTime_Final Then Period_Days = kTime_Final

        Select Case Period_Days

            Case kTime_Initial
                Period_String = "Initial"

            Case kTime_Final
                Period_String = "Final"

            Case Else
                ' The Double is passed where a String is expected and converted implicitly; the
                ' unit rules of variable 19 give the display number, and the month or months
                ' suffix follows it as in Build_Period_Long.
                Period_String = cVariables.xConvert_Double(Period_Days, kPeriod_Validation, 2)
                If CDbl(Period_String) > 1 Then
                    Period_String = Period_String & " months"
                Else
                    Period_String = Period_String & " month"
                End If

        End Select

        Return Period_String

    End Function


End Class
