''' <summary>
''' Keeps the mesh tables held by cVariables in order. The XY table uses code 911 for its count and
''' 912-915 for X, Y, soil and status. The Z table uses 923 for its count and 924-925 for depth and
''' soil. Both are addressed by GroupID and a 1-based record position, and position 0 of the count
''' code holds the record count.
''' </summary>
Public Class clsMesh_Action
    '
    Friend Sub Add_New_Record_MeshXY(ByVal ArrayID As Integer, ByVal Where As String, ByVal GroupID As Integer)
        'Routine to Add New Record to the Mesh XY Method
        Dim Rec As Integer
        ' Inserts a blank record at ArrayID or just after it. Later records shift down one place
        ' and the count rises by one.
        Dim i As Integer, Last As Integer
        Dim tmpX As Double = 0, tmpY As Double = 0
        Dim tmpSoil As String = "", tmpStatus As String = "Enable"
        ' The new record gets zero coordinates, no soil and an "Enable" status, the same values
        ' Delete_Record_MeshXY leaves in a cleared slot.
        Dim newX As Double = 0, newY As Double = 0
        Dim newSoil As String = "", newStatus As String = "Enable"
        '
        Last = cVariables.Get_Base_Variable(kMesh_XY_Array_Count, GroupID, 0, 1) 'Get Last Record Position
        '
        i = ArrayID
        ' Only the exact, case-sensitive "Below" inserts after ArrayID; any other value inserts
        ' before it. Example: count 3, ArrayID 2 and "Below" give i = 3, so record 3 moves to 4
        ' and the blank goes in at 3.
        If Where = "Below" Then i = i + 1 '
        '
        For Rec = Last To i Step -1      'Make Room For The New One
            '
            tmpX = cVariables.Get_Base_Variable(kMesh_X, GroupID, Rec, 1)       'Get Data
            tmpY = cVariables.Get_Base_Variable(kMesh_Y, GroupID, Rec, 1)
            tmpSoil = cVariables.Get_Base_Variable(kMesh_XY_Name, GroupID, Rec, 1)
            tmpStatus = cVariables.Get_Base_Variable(kMesh_XY_State, GroupID, Rec, 1)
            '
            cVariables.Set_Base_Variable(tmpX, kMesh_X, GroupID, Rec + 1, 1)    'Write Data
            cVariables.Set_Base_Variable(tmpY, kMesh_Y, GroupID, Rec + 1, 1)
            cVariables.Set_Base_Variable(tmpSoil, kMesh_XY_Name, GroupID, Rec + 1, 1)
            cVariables.Set_Base_Variable(tmpStatus, kMesh_XY_State, GroupID, Rec + 1, 1)
            '
        Next
        '
        'Write Default Values

        cVariables.Set_Base_Variable(newX, kMesh_X, GroupID, i, 1)                 'This Will Cause the New Record to Be INSERTED at element "i"
        cVariables.Set_Base_Variable(newY, kMesh_Y, GroupID, i, 1)                 'So any Value can be written at this time
        cVariables.Set_Base_Variable(newSoil, kMesh_XY_Name, GroupID, i, 1)
        cVariables.Set_Base_Variable(newStatus, kMesh_XY_State, GroupID, i, 1)
        '
        cVariables.Set_Base_Variable(Last + 1, kMesh_XY_Array_Count, GroupID, 0, 1)                'Increase Record Size Counter
        '
    End Sub
    '
    Friend Sub Add_New_Record_MeshZ(ByVal ArrayID As Integer, ByVal Where As String, ByVal GroupID As Integer)
        'Routine to Add New Record to the Mesh Z Method
        Dim Rec As Integer
        ' Performs the same insertion on the Z table, shifting only depth and soil; the new record
        ' has depth 0 and no soil name.
        Dim i As Integer, Last As Integer
        Dim tmpZ As Double = 0
        Dim tmpSoil As String = ""
        Dim newZ As Double = 0
        Dim newSoil As String = ""
        '
        Last = cVariables.Get_Base_Variable(kMesh_Z_Array_Count, GroupID, 0, 1) 'Get Last Record Position
        '
        i = ArrayID
        If Where = "Below" Then i = i + 1 '
        '
        For Rec = Last To i Step -1      'Make Room For The New One
            '
            tmpZ = cVariables.Get_Base_Variable(kMesh_Z, GroupID, Rec, 1)       'Get Data
            tmpSoil = cVariables.Get_Base_Variable(kMesh_Z_Name, GroupID, Rec, 1)
            '
            cVariables.Set_Base_Variable(tmpZ, kMesh_Z, GroupID, Rec + 1, 1)    'Write Data
            cVariables.Set_Base_Variable(tmpSoil, kMesh_Z_Name, GroupID, Rec + 1, 1)
            '
        Next
        '
        cVariables.Set_Base_Variable(newZ, kMesh_Z, GroupID, i, 1)                 'This Will Cause the New Record to Be INSERTED at element "i"
        cVariables.Set_Base_Variable(newSoil, kMesh_Z_Name, GroupID, i, 1)              'So any Value can be written at this time
        '
        cVariables.Set_Base_Variable(Last + 1, kMesh_Z_Array_Count, GroupID, 0, 1)                'Increase Record Size Counter
        '
    End Sub
    '
    Friend Function Delete_Record_MeshXY(ByVal ArrayID As Integer, ByVal GroupID As Integer) As Integer
        'Routine to Delete Record From the Mesh XY Method
        Delete_Record_MeshXY = Nothing
        'Functions working on Arrays are using an Offset of "0" to reference the element count.
        'Meshes have element "0" reserved for Count Retzrieval.
        '------------------------
        Dim i As Integer, Last As Integer
        ' Removes record ArrayID by moving every later record up one place, clearing the freed
        ' last slot and lowering the count. It returns the position to select next.
        Dim tmpX As Double = 0, tmpY As Double = 0
        Dim tmpSoil As String = "", tmpStatus As String = "Enable"
        '
        Last = cVariables.Get_Base_Variable(kMesh_XY_Array_Count, GroupID, 0, 1) 'Get Last Record Position
        ' A table holding exactly one record is left unchanged and 0 is returned, so deletion
        ' never empties the table.
        If Last = 1 Then Exit Function
        'If Other Data Is Available, And We Are Deleting A Record
        For i = ArrayID To Last - 1         'Move Data Up By One Position
            '                               'Overwrite Data In Element "i" With Data in Element "i+1"
            tmpX = cVariables.Get_Base_Variable(kMesh_X, GroupID, i + 1, 1)
            tmpY = cVariables.Get_Base_Variable(kMesh_Y, GroupID, i + 1, 1)
            tmpSoil = cVariables.Get_Base_Variable(kMesh_XY_Name, GroupID, i + 1, 1)
            tmpStatus = cVariables.Get_Base_Variable(kMesh_XY_State, GroupID, i + 1, 1)
            '
            cVariables.Set_Base_Variable(tmpX, kMesh_X, GroupID, i, 1)
            cVariables.Set_Base_Variable(tmpY, kMesh_Y, GroupID, i, 1)
            cVariables.Set_Base_Variable(tmpSoil, kMesh_XY_Name, GroupID, i, 1)
            cVariables.Set_Base_Variable(tmpStatus, kMesh_XY_State, GroupID, i, 1)
            '
        Next
        'Delete The Last Record - Set To Default Value
        cVariables.Set_Base_Variable(0, kMesh_X, GroupID, Last, 1)
        cVariables.Set_Base_Variable(0, kMesh_Y, GroupID, Last, 1)
        cVariables.Set_Base_Variable("", kMesh_XY_Name, GroupID, Last, 1)
        cVariables.Set_Base_Variable("Enable", kMesh_XY_State, GroupID, Last, 1)
        '
        cVariables.Set_Base_Variable(Last - 1, kMesh_XY_Array_Count, GroupID, 0, 1)    'Reduce Record Size Counter
        '
        Delete_Record_MeshXY = ArrayID
        ' ArrayID is clamped to the new count, so deleting the final record points at the one
        ' before it. Example: count 4 and ArrayID 4 return 3.
        If Delete_Record_MeshXY > Last - 1 Then Delete_Record_MeshXY = Last - 1
        '
    End Function
    '
    Friend Function Delete_Record_MeshZ(ByVal ArrayID As Integer, ByVal GroupID As Integer) As Integer
        'Routine to Delete Record From the Mesh Z Method
        Delete_Record_MeshZ = Nothing
        'Functions working on Arrays are using an Offset of "0" to reference the element count.
        'Meshes have element "0" reserved for Count Retzrieval.
        '------------------------
        Dim i As Integer, Last As Integer
        ' Performs the same removal on the depth and soil columns of the Z table, with the same
        ' return rule.
        Dim tmpZ As Double = 0
        Dim tmpSoil As String = ""
        '
        Last = cVariables.Get_Base_Variable(kMesh_Z_Array_Count, GroupID, 0, 1) 'Get Last Record Position
        If Last = 1 Then Exit Function
        'If Other Data Is Available, And We Are Deleting A Record
        For i = ArrayID To Last - 1         'Move Data Up By One Position
            '                               'Overwrite Data In Element "i" With Data in Element "i+1"
            tmpZ = cVariables.Get_Base_Variable(kMesh_Z, GroupID, i + 1, 1)
            tmpSoil = cVariables.Get_Base_Variable(kMesh_Z_Name, GroupID, i + 1, 1)
            '
            cVariables.Set_Base_Variable(tmpZ, kMesh_Z, GroupID, i, 1)
            cVariables.Set_Base_Variable(tmpSoil, kMesh_Z_Name, GroupID, i, 1)
            '
        Next
        'Delete The Last Record - Set To Default Value
        cVariables.Set_Base_Variable(0, kMesh_Z, GroupID, Last, 1)
        cVariables.Set_Base_Variable("", kMesh_Z_Name, GroupID, Last, 1)
        '
        cVariables.Set_Base_Variable(Last - 1, kMesh_Z_Array_Count, GroupID, 0, 1)    'Reduce Record Size Counter
        '
        Delete_Record_MeshZ = ArrayID
        If Delete_Record_MeshZ > Last - 1 Then Delete_Record_MeshZ = Last - 1
        '
    End Function
    '
    Friend Function Sort_MeshZ_By_Depth(ByVal ArrayID As Integer, ByVal GroupID As Integer) As Integer
        'Function sorts records based on depth.
        Dim Key As Double = 0, Depth As Double = 0, SortID As Double
        ' ArrayZ and ArraySoil keep the depths and soils in original record order, so the rewrite
        ' loop reads from them while overwriting the same table positions.
        Dim ArrayZ As ArrayList, ArraySoil As New ArrayList, I As Integer, N As Integer
        ' Record keeps its initial 0 when fewer than two records exist, so that case returns 0.
        Dim Record As Integer = Nothing
        '
        N = cVariables.Get_Base_Variable(kMesh_Z_Array_Count, GroupID, 0, 1)    '
        '
        If N >= 2 Then              'If Sort Is Required
            '
            Dim List As New ArrayList()
            '
            ArrayZ = New ArrayList
            '
            For I = 1 To N
                '
                Depth = cVariables.Get_Base_Variable(kMesh_Z, GroupID, I, 1)
                ' Each key holds the depth scaled by 1000 and rounded by CLng, with the record
                ' number as a fraction. Example: depth 2.5 in record 3 gives 2500 + 0.003 =
                ' 2500.003. Equal rounded depths sort by record number, and that number can be
                ' recovered only while it stays below 1000.
                Key = CLng(Depth * 1000) + I / 1000
                List.Add(Key)                     'First Crate Array with Coeff Meshes to Be Sorted.
                ArrayZ.Add(Depth)
                ArraySoil.Add(cVariables.Get_Base_Variable(kMesh_Z_Name, GroupID, I, 1))
                '
            Next
            '
            List.Sort()             'Sort The Array
            '
            For I = 1 To N
                'DO Sorting First
                '
                Key = List.Item(I - 1)
                '
                SortID = Math.Truncate(Key)              'Decomposing the Stored Number
                Record = CInt((Key - SortID) * 1000)     ' dZ*1000 + i
                '
                cVariables.Set_Base_Variable(ArrayZ.Item(Record - 1), kMesh_Z, GroupID, I, 1)
                cVariables.Set_Base_Variable(ArraySoil.Item(Record - 1), kMesh_Z_Name, GroupID, I, 1)
                '
                If ArrayID = Record Then Sort_MeshZ_By_Depth = I
                'if Original Record was moved, then find
                'what its ID is.
                '
            Next
            '
        Else
            '------------------------------
            Sort_MeshZ_By_Depth = Record
            '
        End If
        '
    End Function
End Class
