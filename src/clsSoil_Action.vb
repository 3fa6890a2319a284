Public Class clsSoil_Action

    Const kFrom_m As Integer = 1
    Const kTo_m As Integer = 2

    Dim Transfer_Case As Integer = kFrom_m

    ''' <summary>
    ''' Applies the knock-on edits that follow a change to layer field VarID of layer GroupID,
    ''' writing them straight into cVariables. Every field it writes is appended to VarIDList, and
    ''' the matching new text is appended at the same position in ValueList, each followed by "|".
    ''' The two lists therefore stay parallel and come back holding every field this call touched.
    ''' Existing list contents are kept, so several calls can add to the same pair.
    ''' </summary>
    Friend Sub Layer_Action(ByVal VarID As Integer, ByVal GroupID As Integer, _
                              ByRef VarIDList As String, ByRef ValueList As String)

        ' Zero or negative IDs are ignored, and nothing is appended to the lists.
        If VarID <= 0 Then Return

        Dim Selection, NewStr, CurrentStr, NewValue_locale As String
        Dim CurrentValue_local As Double
        Dim Result As Double
        Dim sep As String = "|"
        Dim InterpolateChoice As Boolean = False
        Dim Cohesion_Input_Janbu As Boolean
        Dim Linear_Response As Boolean

        NewStr = ""

        '============================================================
        '   DETERMINE IF LAYER PROPERTY IS INTERPOLATED
        '============================================================

        Selection = cVariables.Get_Base_Variable(kLayer_Display, GroupID, 0, 1)

        ' The exact text of field 206 is compared, so any other wording counts as not
        ' interpolated.
        If Selection = "Interpolate between top and bottom" Then
            InterpolateChoice = True
        End If
        '============================================================
        '        Error Trapping By Soil Action Routine
        '============================================================
        Cohesion_Input_Janbu = True
        ' Cohesion_Input_Janbu is set here but not read anywhere below in this method.
        If cVariables.Get_Base_Variable(kLayer_Method, GroupID, 0, 1) <> "Janbu j and modulus number" Then
            Cohesion_Input_Janbu = False
        End If

        ' Field 702 is read and converted before any branch runs, so it must hold numeric text
        ' even when VarID is unrelated; CDbl throws on anything else. Both this value and
        ' Linear_Response are snapshots taken before this call writes anything.
        CurrentStr = cVariables.Get_Base_Variable(kLayer_Janbu_j, GroupID, 0, 1)
        CurrentValue_local = CDbl(CurrentStr)
        Linear_Response = False
        ' Linear_Response is True for any value of 703 other than exactly "Non-Linear".
        If cVariables.Get_Base_Variable(kLayer_Response, GroupID, 0, 1) <> "Non-Linear" Then
            Linear_Response = True
        End If
        If VarID = kLayer_Name Then
            UniSettle4.frmTreeGrid.Update_LayerInfo_Array()
        End If

        '============================================================
        '       Setting Top <= BOT
        '============================================================
        Select Case VarID
            ' When 709 or 710 is raised above its partner 740 or 741 (VarID + 31), the partner is
            ' pulled up to match. Example: 709 = 8 and 740 = 5 gives 740 = 8, and "740|" and "8|"
            ' are appended.
            Case kLayer_mi_top, kLayer_mi_bot
                NewStr = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                CurrentStr = cVariables.Get_Base_Variable(VarID + 31, GroupID, 0, 1)
                If CDbl(CurrentStr) < CDbl(NewStr) Then
                    cVariables.Set_Base_Variable(NewStr, VarID + 31, GroupID, 0, 1)  '//give min value to max value
                    VarIDList = VarIDList & CStr(VarID + 31) & sep
                    ValueList = ValueList & NewStr & sep
                End If
        End Select

        Select Case VarID
            ' This is the mirror rule: lowering 740 or 741 below 709 or 710 pulls that field down
            ' to the new value.
            Case kLayer_mir_top, kLayer_mir_bot
                NewStr = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                CurrentStr = cVariables.Get_Base_Variable(VarID - 31, GroupID, 0, 1)
                If CDbl(NewStr) < CDbl(CurrentStr) Then
                    cVariables.Set_Base_Variable(NewStr, VarID - 31, GroupID, 0, 1)  '//give min value to max value
                    VarIDList = VarIDList & CStr(VarID - 31) & sep
                    ValueList = ValueList & NewStr & sep
                End If
        End Select

        Select Case VarID
            ' This pair is linked by an offset of 27: 715 and 716 against 742 and 743, using the
            ' same raise-the-partner rule as above.
            Case kLayer_Ei_top, kLayer_Ei_bot
                NewStr = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                CurrentStr = cVariables.Get_Base_Variable(VarID + 27, GroupID, 0, 1)
                If CDbl(CurrentStr) < CDbl(NewStr) Then
                    cVariables.Set_Base_Variable(NewStr, VarID + 27, GroupID, 0, 1)  '//give min value to max value
                    VarIDList = VarIDList & CStr(VarID + 27) & sep
                    ValueList = ValueList & NewStr & sep
                End If
        End Select

        Select Case VarID
            ' Lowering 742 or 743 below 715 or 716 pulls the lower field down, so the 27-apart
            ' pair keeps its order from either side.
            Case kLayer_Eir_top, kLayer_Eir_bot
                NewStr = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                CurrentStr = cVariables.Get_Base_Variable(VarID - 27, GroupID, 0, 1)
                If CDbl(NewStr) < CDbl(CurrentStr) Then
                    cVariables.Set_Base_Variable(NewStr, VarID - 27, GroupID, 0, 1)  '//give min value to max value
                    VarIDList = VarIDList & CStr(VarID - 27) & sep
                    ValueList = ValueList & NewStr & sep
                End If
        End Select


        Select Case VarID
            ' These pairs are linked by an offset of 2, so 711 pairs with 713, 712 with 714, 717
            ' with 719, and 718 with 720. Example: 711 = 5 and 713 = 3 gives 713 = 5.
            Case kLayer_mc_top, kLayer_mc_bot, _
            kLayer_Ec_top, _
            kLayer_Ec_bot
                NewStr = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                CurrentStr = cVariables.Get_Base_Variable(VarID + 2, GroupID, 0, 1)
                If CDbl(CurrentStr) < CDbl(NewStr) Then
                    cVariables.Set_Base_Variable(NewStr, VarID + 2, GroupID, 0, 1)  '//give min value to max value
                    VarIDList = VarIDList & CStr(VarID + 2) & sep
                    ValueList = ValueList & NewStr & sep
                End If
        End Select

        Select Case VarID
            ' This is the reverse direction for the same pairs: if 711 is above the newly edited
            ' 713, 711 is lowered to 713's value. Either way the lower-numbered field ends up no
            ' greater than its partner.
            Case kLayer_mr_top, kLayer_mr_bot, _
            kLayer_Er_top, _
            kLayer_Er_bot
                CurrentStr = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                NewStr = cVariables.Get_Base_Variable(VarID - 2, GroupID, 0, 1)
                If CDbl(NewStr) > CDbl(CurrentStr) Then
                    cVariables.Set_Base_Variable(CurrentStr, VarID - 2, GroupID, 0, 1)  '//give max value to min value
                    VarIDList = VarIDList & CStr(VarID - 2) & sep
                    ValueList = ValueList & CurrentStr & sep
                End If
        End Select
        Select Case VarID
            ' This pair runs the other way: 725 must not exceed 723. Editing 723 below 725 lowers
            ' 725 to match.
            Case kLayer_Index_Cc_top, kLayer_Index_Cc_bot
                CurrentStr = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                NewStr = cVariables.Get_Base_Variable(VarID + 2, GroupID, 0, 1)
                If CDbl(NewStr) > CDbl(CurrentStr) Then
                    cVariables.Set_Base_Variable(CurrentStr, VarID + 2, GroupID, 0, 1)  '//give max value to min value
                    VarIDList = VarIDList & CStr(VarID + 2) & sep
                    ValueList = ValueList & CurrentStr & sep
                End If
        End Select

        Select Case VarID
            ' Editing 725 above 723 raises 723 to 725's value, so 723 stays at or above 725 from
            ' both sides.
            Case kLayer_Index_Ccr_top, kLayer_Index_Ccr_bot
                CurrentStr = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                NewStr = cVariables.Get_Base_Variable(VarID - 2, GroupID, 0, 1)
                If CDbl(NewStr) < CDbl(CurrentStr) Then
                    cVariables.Set_Base_Variable(CurrentStr, VarID - 2, GroupID, 0, 1)
                    VarIDList = VarIDList & CStr(VarID - 2) & sep
                    ValueList = ValueList & CurrentStr & sep
                End If
        End Select

        '==============================================================================
        '       IF NOT INTERPOLATED, COPY THE TOP VALUE TO THE BOTTOM VALUE
        '==============================================================================
        If Not InterpolateChoice Then

            ' Each of these top fields copies its value into the next ID, which is the bottom
            ' field. This runs after the ordering checks, so for 709 the bottom field 710 gets the
            ' top value even though 740 may already have been adjusted. Example: editing 207 to 12
            ' writes 208 = 12.
            Select Case VarID
                Case kLayer_Density_top, kLayer_e0_top, _
                kLayer_OCR_top, kLayer_Margin_top, _
                kLayer_mi_top, kLayer_mc_top, _
                kLayer_mr_top, kLayer_Ei_top, _
                kLayer_Ec_top, kLayer_Er_top, _
                kLayer_Index_Cc_top, kLayer_Index_Ccr_top, _
                kLayer_mir_top, kLayer_Eir_top
                    CurrentStr = cVariables.Get_Base_Variable(VarID, GroupID, 0, 1)
                    cVariables.Set_Base_Variable(CurrentStr, VarID + 1, GroupID, 0, 1)  '//give Top value to Bot value
                    VarIDList = VarIDList & CStr(VarID + 1) & sep
                    ValueList = ValueList & CurrentStr & sep

            End Select

        End If   '  Not InterpolateChoice 

        '===========================================================================================
        '       Soil Action Routine #3
        '       Routine dedicated to LayerInfo() values
        '       If current variable = thickness Then
        '         UPDATE z_top and z_bot
        '       If current variable = z_bot Then
        '         UPDATE thickness = (z_bot - z_top)
        '===========================================================================================
        If VarID = kLayer_Thickness Then
            ' After a thickness (203) change, fields 204 and 205 are read only after
            ' Update_LayerInfo_Array runs. Whatever that call leaves in them is what gets
            ' reported.
            UniSettle4.frmTreeGrid.Update_LayerInfo_Array()

            CurrentStr = cVariables.Get_Base_Variable(kLayer_Depth_top, GroupID, 0, 1)
            VarIDList = VarIDList & CStr(kLayer_Depth_top) & sep
            ValueList = ValueList & CurrentStr & sep    'update ztop()

            CurrentStr = cVariables.Get_Base_Variable(kLayer_Depth_bot, GroupID, 0, 1)
            VarIDList = VarIDList & CStr(kLayer_Depth_bot) & sep
            ValueList = ValueList & CurrentStr & sep    'update zbot()

        End If

        If VarID = kLayer_Depth_bot Then
            Dim z_top As Double
            Dim z_bot As Double
            Dim thick As Double

            z_top = CDbl(cVariables.Get_Base_Variable(kLayer_Depth_top, GroupID, 0, 1))
            z_bot = CDbl(cVariables.Get_Base_Variable(kLayer_Depth_bot, GroupID, 0, 1))

            ' The thickness is z_bot minus z_top, with negatives clamped to zero. Example: z_top 2
            ' and z_bot 5 give 3, while z_bot 1 gives 0. Only 203 is written here.
            thick = z_bot - z_top
            If thick < 0.0 Then thick = 0.0

            cVariables.Set_Base_Variable(thick, kLayer_Thickness, GroupID, 0, 1)

            ' Update_LayerInfo_Array is called after the new thickness is stored. Then 203, 204
            ' and 205 are all read back and reported in that order.
            Call UniSettle4.frmTreeGrid.Update_LayerInfo_Array()

            CurrentStr = cVariables.Get_Base_Variable(kLayer_Thickness, GroupID, 0, 1)
            VarIDList = VarIDList & CStr(kLayer_Thickness) & sep
            ValueList = ValueList & CurrentStr & sep    'update thickness()

            CurrentStr = cVariables.Get_Base_Variable(kLayer_Depth_top, GroupID, 0, 1)
            VarIDList = VarIDList & CStr(kLayer_Depth_top) & sep
            ValueList = ValueList & CurrentStr & sep    'update ztop()

            CurrentStr = cVariables.Get_Base_Variable(kLayer_Depth_bot, GroupID, 0, 1)
            VarIDList = VarIDList & CStr(kLayer_Depth_bot) & sep
            ValueList = ValueList & CurrentStr & sep    'update zbot()
        End If

        ' This uses the 702 value read at the top of the method. Exactly 1.0 maps 703 to "Linear",
        ' and any other number maps it to "Non-Linear".
        If VarID = kLayer_Janbu_j Then
            NewStr = "Non-Linear"
            If CurrentValue_local = 1.0 Then
                NewStr = "Linear"
            End If
            cVariables.Set_Base_Variable(NewStr, kLayer_Response, GroupID, 0, 1)
            VarIDList = VarIDList & CStr(kLayer_Response) & sep
            ValueList = ValueList & NewStr & sep

        End If

        '=======================================================
        If VarID = kLayer_Response Then
            NewStr = CStr(0)
            ' This is the inverse of the 702 rule: 702 becomes 1 when 703 is anything but
            ' "Non-Linear", and 0 otherwise. The two branches keep the two fields in agreement
            ' whichever one the user edits.
            If Linear_Response = True Then
                NewStr = CStr(1)
            End If
            cVariables.Set_Base_Variable(NewStr, kLayer_Janbu_j, GroupID, 0, 1)
            VarIDList = VarIDList & CStr(kLayer_Janbu_j) & sep
            ValueList = ValueList & NewStr & sep
        End If
        '=====================================================
        '
        '   Update Cv_Top using Cv, Thickness and tv90
        '
        '    Cv Units = %FT^2/DAY
        '
        '=====================================================
        Select Case VarID
            ' A change to 205, 203, 751 or 752 recomputes 753 from 203, 752 and Drainage_Faces. 752
            ' is floored at 0.001 to avoid dividing by zero. Example: 751 "Double", 203 = 4 and 752 =
            ' 0.5 give 0.848*(4/2)^2/0.5 = 6.784, then 6.784*1e8/86400 ≈ 7851.85.
            Case kLayer_Depth_bot, kLayer_Thickness, kLayer_Drainage_Hdr, kLayer_Cv

                Dim Drainage_Faces As Integer
                Dim Thickness, Cv As Double

                Drainage_Faces = 1
                Selection = cVariables.Get_Base_Variable(kLayer_Drainage_Hdr, GroupID, 0, 1)
                ' Only the exact text "Double" halves the 203 value in the formula; any other
                ' choice uses a divisor of 1.
                If Selection = "Double" Then
                    Drainage_Faces = 2
                End If

                Thickness = CDbl(cVariables.Get_Base_Variable(kLayer_Thickness, GroupID, 0, 1))
                Cv = CDbl(cVariables.Get_Base_Variable(kLayer_Cv, GroupID, 0, 1))
                If Cv < 0.001 Then Cv = 0.001

                Result = (kTv90_Factor * ((Thickness / Drainage_Faces) ^ 2) / Cv)
                NewValue_locale = CStr((Result * 100000000.0) / (86400.0))

                cVariables.Set_Base_Variable(NewValue_locale, kLayer_tv90, GroupID, 0, 1)

                VarIDList = VarIDList & CStr(kLayer_tv90) & sep
                ValueList = ValueList & NewValue_locale & sep

            ' Editing 753 goes the other way and writes 752. The same squared term is divided by
            ' the 753 value, which is floored at 0.1, then scaled by 1e8/86400.
            Case kLayer_tv90
                Dim Drainage_Faces As Integer
                Dim Thickness, tv90 As Double

                Drainage_Faces = 1
                Selection = cVariables.Get_Base_Variable(kLayer_Drainage_Hdr, GroupID, 0, 1)
                If Selection = "Double" Then
                    Drainage_Faces = 2
                End If

                Thickness = CDbl(cVariables.Get_Base_Variable(kLayer_Thickness, GroupID, 0, 1))
                tv90 = CDbl(cVariables.Get_Base_Variable(kLayer_tv90, GroupID, 0, 1))
                If tv90 < 0.1 Then tv90 = 0.1

                Result = (kTv90_Factor * ((Thickness / Drainage_Faces) ^ 2) / tv90)
                NewValue_locale = CStr((Result * 100000000.0) / (86400.0))

                cVariables.Set_Base_Variable(NewValue_locale, kLayer_Cv, GroupID, 0, 1)

                VarIDList = VarIDList & CStr(kLayer_Cv) & sep
                ValueList = ValueList & NewValue_locale & sep

        End Select

        '=============================================
        '=============================================
        '       H O R I Z O N T A L   L A Y E R   A C T I O N
        '=============================================
        '=============================================
        'UPDATE:  Ch_m2_day and ChDt_days from Ch_m2_dayDT
        Dim DTr, Drw As Double
        Dim DT_days, Ch_m2_day As Double
        Select Case VarID
            ' Editing 762 recomputes 764 from the global values 141 and 142, which are always read
            ' from group 110 and not from the layer's own group. Zero or negative inputs fall back
            ' to 1.0, and 762 is floored at 1e-8.
            Case kLayer_Ch
                DTr = CDbl(cVariables.Get_Base_Variable(kDrain_Diam, kGroup_Settings, 0, 1))
                Drw = CDbl(cVariables.Get_Base_Variable(kDrain_Zone, kGroup_Settings, 0, 1))
                Ch_m2_day = CDbl(cVariables.Get_Base_Variable(kLayer_Ch, GroupID, 0, 1))
                If DTr <= 0.0 Then DTr = 1.0
                If Drw <= 0.0 Then Drw = 1.0
                If Ch_m2_day < 0.00000001 Then Ch_m2_day = 0.00000001

                ' The result is (Drw^2/8/Ch)*(ln(Drw/DTr) - 0.75)*ln 10. Example: Drw = 4, DTr = 1
                ' and Ch = 1 give 2*0.636*2.303 ≈ 2.93.
                DT_days = ((Drw ^ 2) / 8.0 / Ch_m2_day) * (Math.Log(Drw / DTr) - 0.75) * (Math.Log(10.0))
                ' The log term is negative whenever Drw/DTr is below about 2.117 (e^0.75). That
                ' includes the fallback case where both are 1, and the result is then clamped to
                ' 0.
                If DT_days < 0.0 Then DT_days = 0.0

                ' The value is scaled by 100/86400 before storing, so the example's 2.93 is stored
                ' as about 0.00339.
                NewValue_locale = CStr((DT_days * 100.0) / (24.0 * 60.0 * 60.0))
                cVariables.Set_Base_Variable(NewValue_locale, kLayer_th90, GroupID, 0, 1)

                VarIDList = VarIDList & CStr(kLayer_th90) & sep
                ValueList = ValueList & NewValue_locale & sep

            ' Editing 764 writes 762 using the same expression with the roles of 762 and 764
            ' swapped. 764 is floored at 0.1, and a negative result again becomes 0 before the
            ' same 100/86400 scaling.
            Case kLayer_th90
                DTr = CDbl(cVariables.Get_Base_Variable(kDrain_Diam, kGroup_Settings, 0, 1))
                Drw = CDbl(cVariables.Get_Base_Variable(kDrain_Zone, kGroup_Settings, 0, 1))
                DT_days = CDbl(cVariables.Get_Base_Variable(kLayer_th90, GroupID, 0, 1))
                If DTr <= 0.0 Then DTr = 1.0
                If Drw <= 0.0 Then Drw = 1.0
                If DT_days <= 0.1 Then DT_days = 0.1

                Ch_m2_day = ((Drw ^ 2) / 8.0 / DT_days) * (Math.Log(Drw / DTr) - 0.75) * (Math.Log(10.0))
                If Ch_m2_day < 0.0 Then Ch_m2_day = 0.0

                NewValue_locale = CStr((Ch_m2_day * 100.0) / (24.0 * 60.0 * 60.0))
                cVariables.Set_Base_Variable(NewValue_locale, kLayer_Ch, GroupID, 0, 1)

                VarIDList = VarIDList & CStr(kLayer_Ch) & sep
                ValueList = ValueList & NewValue_locale & sep

        End Select


    End Sub

    ''' <summary>
    ''' Recomputes which inputs are visible for layer GroupID. It first marks every input listed in
    ''' InputInfo column 6 as visible, then builds a "|"-separated list of IDs to hide from the
    ''' layer's selector fields, and hides each one through RevVarID. IDs listed in more than one
    ''' rule are simply hidden again.
    ''' </summary>
    Friend Sub Set_Visibility(ByVal GroupID As Integer)
        Dim Col, VarID, VarIndex As Integer
        Dim InterpolateChoice, JanbuExists As Boolean
        Dim Hide As String = ""
        Dim Selection, Cohesion_Input_Janbu As String

        Col = kfrmLayer

        ' Entry 0 of the column carries the count, so rows run from 1 to that count.
        For Row = 1 To InputInfo(Col, 0).Count
            VarID = InputInfo(Col, Row).VarID1
            VarIndex = RevVarID(VarID)
            VariableInfo(VarIndex).Visible = True
        Next

        ' WATER INPUT VARIABLES
        '=====================================================
        '       determine if layer property is Interpolated
        '=====================================================
        InterpolateChoice = True
        Selection = cVariables.Get_Base_Variable(kLayer_Display, GroupID, 0, 1)

        ' The flag here means the opposite of Layer_Action's: it stays True, and the listed inputs
        ' are hidden, whenever 206 is anything other than the interpolate option.
        If Selection = "Interpolate between top and bottom" Then
            InterpolateChoice = False
        End If

        If InterpolateChoice Then
            Hide = Hide & "1208|1210|"     '<-- LL & %P input for TOP 
            Hide = Hide & "1706|1708|"     '<-- mod_no_top and mod_no_bot
            Hide = Hide & "1710|1712|1714|1741|" '<-- mod_mu_top, maxModmu_bot, minModmu_bot
            Hide = Hide & "1716|1718|1720|1743|" '<-- Tcon_top, maxTcon_bot, minTcon_bot
            Hide = Hide & "1724|1726|"     '<-- Slope_top and slope_bot
        End If

        '============================================================
        '       Janbu j and modulus number
        '============================================================
        Cohesion_Input_Janbu = cVariables.Get_Base_Variable(kLayer_Method, GroupID, 0, 1)

        ' The Janbu choice hides one group of inputs and the other choice hides the complementary
        ' group. The two groups never overlap here, though later rules may add to either.
        If Cohesion_Input_Janbu = "Janbu j and modulus number" Then
            JanbuExists = True
            Hide = Hide & "1703|"          '<--  statvary
            Hide = Hide & "1715|1716|1717|1718|1719|1720|1742|1743|" '<-- CAUTION ADD 1742 & 1743
            Hide = Hide & "1723|1724|1725|1726|"

        Else
            ' ==============================================================
            '       IF cohesion input selector is NOT Janbu j and modulus 
            '       number THEN hide %J and %MODULIS_NO
            ' ==============================================================
            JanbuExists = False
            Hide = Hide & "1702|"          '<--  j exponent
            Hide = Hide & "1709|1710|1711|1712|1713|1714|1740|1741|" '<-- mod_no and mod_mu

        End If    '   Cohesion_Input_Janbu = %Janbu

        ' ==============================================================
        '       IF compressibility is NOT Nonlinear THEN STATVARY 
        '       0=no and 1= yes 
        ' ==============================================================
        If Not JanbuExists Then
            ' The 703 check only applies outside the Janbu choice. "Linear" hides 1723-1726, and
            ' every other value, including an empty one, hides 1717-1720.
            Selection = cVariables.Get_Base_Variable(kLayer_Response, GroupID, 0, 1)
            If Selection = "Linear" Then
                Hide = Hide & "1723|1724|1725|1726|"
            Else
                Hide = Hide & "1717|1718|1719|1720|"
            End If

        End If    '   Cohesion_Input_Janbu = %Janbu

        '-----------------------------
        ' Determine overconsolidation method
        '-----------------------------
        Selection = cVariables.Get_Base_Variable(kLayer_Preconsolidation, GroupID, 0, 1)

        ' Exactly one of the two pairs is hidden on every call, because any text other than the
        ' OCR option falls to the Else.
        If Selection = "Use overconsolidation ratio, OCR" Then
            Hide = Hide & "1707|1708|"     '<-- mod_no_top and mod_no_bot
        Else
            Hide = Hide & "1705|1706|"     '<-- mod_no and m
        End If

        '------------------------------------------
        '   Hide if the ww method is chosen
        '------------------------------------------
        Selection = cVariables.Get_Base_Variable(kLayer_Drainage_Type, GroupID, 0, 1)

        ' Only these three exact texts hide anything; any other value of 765 leaves both the
        ' 1751-1756 and the 1762-1764 groups visible.
        If Selection = "Vertical only" Then
            Hide = Hide & "1762|1763|1764|"

        ElseIf Selection = "Horizontal only" Then
            Hide = Hide & "1751|1752|1753|1756|"

        ElseIf Selection = "Immediate" Then
            Hide = Hide & "1751|1752|1753|1756|"
            Hide = Hide & "1762|1763|1764|"
        End If

        '--------------------------------------------

        If Len(Hide) > 0 Then

            Dim n As Integer
            Dim Hide_IDs() As String

            ' Each entry ends with "|", so Split leaves an empty last element, which the length
            ' check below skips.
            Hide_IDs = Hide.Split("|"c)
            For n = 0 To Hide_IDs.Count - 1
                If Len(Hide_IDs(n)) > 0 Then
                    VarID = CInt(Hide_IDs(n))
                    VarIndex = RevVarID(VarID)
                    VariableInfo(VarIndex).Visible = False
                End If
            Next
        End If

    End Sub


    ''' <summary>
    ''' Recomputes 764 for every layer in LayerInfo from its own 762, using the same formula, floors
    ''' and scaling as the 762 branch of Layer_Action. It writes into cVariables but returns no ID
    ''' or value lists.
    ''' </summary>
    Friend Sub Recalc_All_Horizontal_Drainage()

        Dim DTr, Drw As Double
        Dim DT_days, Ch_m2_day As Double
        Dim group As Integer
        Dim NewValue_locale As String

        ' The group-110 values 141 and 142 are read once and shared by every layer in the loop.
        DTr = CDbl(cVariables.Get_Base_Variable(kDrain_Diam, kGroup_Settings, 0, 1))
        Drw = CDbl(cVariables.Get_Base_Variable(kDrain_Zone, kGroup_Settings, 0, 1))
        If DTr <= 0.0 Then DTr = 1.0
        If Drw <= 0.0 Then Drw = 1.0

        ' Layers are indexed 1 to LayerInfo(0).Count, and each one's GroupID picks the cVariables
        ' group to read and write.
        For i = 1 To LayerInfo(0).Count
            group = LayerInfo(i).GroupID
            Ch_m2_day = CDbl(cVariables.Get_Base_Variable(kLayer_Ch, group, 0, 1))
            If Ch_m2_day < 0.00000001 Then Ch_m2_day = 0.00000001

            DT_days = ((Drw ^ 2) / 8.0 / Ch_m2_day) * (Math.Log(Drw / DTr) - 0.75) * (Math.Log(10.0))
            If DT_days < 0.0 Then DT_days = 0.0

            NewValue_locale = CStr((DT_days * 100.0) / (24.0 * 60.0 * 60.0))
            cVariables.Set_Base_Variable(NewValue_locale, kLayer_th90, group, 0, 1)

        Next

    End Sub

End Class
