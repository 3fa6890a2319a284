''' <summary>
''' Keeps the pore-pressure profiles held by cVariables consistent. A profile (GroupID 131 for the
''' initial condition, user GroupIDs for later ones) uses 516 for its record count and, per record
''' 1..count, 517 for the depth (m), 518 for the pressure head (m of water, the value the analysis
''' reads) and 519 for the equivalent pore pressure (Pa) = head x water density (126) x gravity
''' (127), both from the settings group 110.
''' </summary>
Public Class clsPore_Action

#Region "Pressure and head"

    Friend Sub Calculate_Equivalent_Pressure(ByVal VarID As Integer, ByVal GroupID As Integer, ByVal ArrayID As Integer)
        'Derives 519 from an edited 518, or 518 from an edited 519
        Dim Unit_Weight As Double = clsMath.Num(kWater_Density, kGroup_Settings) * clsMath.Num(kGravity, kGroup_Settings)     'Water density x gravity
        '
        Select Case VarID
            Case kPore_Height
                cVariables.Set_Base_Variable(clsMath.Num(kPore_Height, GroupID, ArrayID) * Unit_Weight, kPore_Pressure, GroupID, ArrayID, 1)
            Case kPore_Pressure
                If Unit_Weight > 0 Then
                    cVariables.Set_Base_Variable(clsMath.Num(kPore_Pressure, GroupID, ArrayID) / Unit_Weight, kPore_Height, GroupID, ArrayID, 1)
                End If
        End Select
        '
    End Sub

    Friend Sub Recalc_All_Pore_Pressure()
        'After the water density or gravity changed: every profile keeps its heads (518) and gets
        'its pressures (519) again
        Dim i, k As Integer
        Dim Groups As New ArrayList
        '
        Groups.Add(kGroup_Initial_Pore)
        frmTreeGrid.Update_TreeInfo_Array()
        If TreeInfo IsNot Nothing Then
            For i = 1 To Math.Min(TreeInfo(0).Count, UBound(TreeInfo))
                If TreeInfo(i).Name = "frmPore" And Not Groups.Contains(TreeInfo(i).GroupID) Then Groups.Add(TreeInfo(i).GroupID)
            Next
        End If
        '
        For Each GroupID As Integer In Groups
            For k = 1 To CInt(clsMath.Num(kPore_Array_Count, GroupID))
                Calculate_Equivalent_Pressure(kPore_Height, GroupID, k)
            Next
        Next
        '
    End Sub

#End Region

#Region "Profile records"

    Friend Function Sort_Profile_By_Depth(ByVal ArrayID As Integer, ByVal GroupID As Integer) As Integer
        'Sorts the records by depth (517), moving head and pressure with their depth, and returns
        'the new position of record ArrayID (0 when fewer than two records exist). Equal depths
        'keep their order, since a repeated depth is a deliberate jump in pressure.
        Dim N As Integer = CInt(clsMath.Num(kPore_Array_Count, GroupID))
        Dim I, J As Integer
        Sort_Profile_By_Depth = 0
        If N < 2 Then Exit Function
        '
        Dim Order As New ArrayList
        Dim Depth(N) As Double
        Dim Values(N, 2) As String
        For I = 1 To N
            Depth(I) = clsMath.Num(kPore_Depth, GroupID, I)
            For J = 0 To 2
                Values(I, J) = cVariables.Get_Base_Variable(kPore_Depth + J, GroupID, I, 1)
            Next
            'Stable insertion: after every record with a smaller or equal depth
            Dim Pos As Integer = Order.Count
            While Pos > 0 AndAlso Depth(Order(Pos - 1)) > Depth(I)
                Pos -= 1
            End While
            Order.Insert(Pos, I)
        Next
        '
        For I = 1 To N
            If Order(I - 1) <> I Then
                For J = 0 To 2
                    cVariables.Set_Base_Variable(Values(Order(I - 1), J), kPore_Depth + J, GroupID, I, 1)
                Next
            End If
            If Order(I - 1) = ArrayID Then Sort_Profile_By_Depth = I
        Next
        '
    End Function

    Friend Sub Add_New_Record(ByVal ArrayID As Integer, ByVal Where As String, ByVal GroupID As Integer)
        'Inserts a record at ArrayID ("Above") or just after it ("Below"). The new record copies
        'depth, head and pressure of record ArrayID, so the profile stays in depth order.
        Dim Last As Integer = CInt(clsMath.Num(kPore_Array_Count, GroupID))
        Dim i, Rec, J As Integer
        Dim Copy(2) As String
        '
        For J = 0 To 2
            Copy(J) = cVariables.Get_Base_Variable(kPore_Depth + J, GroupID, ArrayID, 1)
        Next
        '
        i = ArrayID
        If Where = "Below" Then i = i + 1
        '
        For Rec = Last To i Step -1         'Make Room For The New One
            For J = 0 To 2
                cVariables.Set_Base_Variable(cVariables.Get_Base_Variable(kPore_Depth + J, GroupID, Rec, 1), kPore_Depth + J, GroupID, Rec + 1, 1)
            Next
        Next
        '
        For J = 0 To 2
            cVariables.Set_Base_Variable(Copy(J), kPore_Depth + J, GroupID, i, 1)
        Next
        '
        cVariables.Set_Base_Variable(Last + 1, kPore_Array_Count, GroupID, 0, 1)     'Increase Record Size Counter
        '
    End Sub

    Friend Function Delete_Record(ByVal ArrayID As Integer, ByVal GroupID As Integer) As Integer
        'Removes record ArrayID and returns the position to select next; a profile keeps at least
        'one record, so deleting the only one changes nothing and returns 0
        Dim Last As Integer = CInt(clsMath.Num(kPore_Array_Count, GroupID))
        Dim i, J As Integer
        Delete_Record = 0
        If Last <= 1 Then Exit Function
        '
        For i = ArrayID To Last - 1         'Move Data Up By One Position
            For J = 0 To 2
                cVariables.Set_Base_Variable(cVariables.Get_Base_Variable(kPore_Depth + J, GroupID, i + 1, 1), kPore_Depth + J, GroupID, i, 1)
            Next
        Next
        'Delete The Last Record - Set To Default Value
        For J = 0 To 2
            cVariables.Set_Base_Variable(0, kPore_Depth + J, GroupID, Last, 1)
        Next
        '
        cVariables.Set_Base_Variable(Last - 1, kPore_Array_Count, GroupID, 0, 1)     'Reduce Record Size Counter
        '
        Delete_Record = Math.Min(ArrayID, Last - 1)
        '
    End Function

#End Region

#Region "Form rows"

    Friend Sub Set_Visibility(ByVal GroupID As Integer)
        'Shows the rows of the pore form (FormID 8) that apply: the initial condition (131) has its
        'own name (501) and period (525), later profiles use 503 and 526; a hydrostatic profile
        'needs only the water table (511), a non-hydrostatic one the depth/head/pressure table.
        Dim Hide As New ArrayList
        '
        If GroupID = kGroup_Initial_Pore Then
            Hide.AddRange(New Integer() {kPore_Name, kPore_Period})
        Else
            Hide.AddRange(New Integer() {kPore_Name_Initial, kPore_Period_Ini})
        End If
        '
        If cVariables.Get_Base_Variable(kPore_Type, GroupID, 0, 1) = "Hydrostatic" Then
            Hide.AddRange(New Integer() {kPore_Array_Count, kPore_Depth, kPore_Height, kPore_Pressure})
        Else
            Hide.Add(kPore_GWT)
        End If
        '
        Show_Rows(kfrmPore, Hide)
        '
    End Sub

#End Region

    ''' <summary>
    ''' Makes every row of form FormID visible, then hides each row that carries any of the
    ''' variables in Hide. frmInput reads the visibility of a row's first variable.
    ''' </summary>
    Friend Shared Sub Show_Rows(ByVal FormID As Integer, ByVal Hide As ArrayList)
        Dim Row As Integer
        For Row = 1 To InputInfo(FormID, 0).Count
            With InputInfo(FormID, Row)
                Dim IDs() As Integer = {.VarID1, .VarID2, .VarID3, .VarID4, .VarID5, .VarID6, .VarID7, .VarID8}
                Dim Visible As Boolean = True
                For Each ID As Integer In IDs
                    If ID > 0 AndAlso Hide.Contains(ID) Then Visible = False
                Next
                VariableInfo(RevVarID(.VarID1)).Visible = Visible
            End With
        Next
    End Sub

End Class
