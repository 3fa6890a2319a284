Option Strict On
Option Explicit On

Imports System.Data.OleDb

Public Class clsUser_Data
    ''' <summary>
    ''' Holds one value row as copied out by Get_All_GroupID_Data or Get_All_VarID_Data. Only
    ''' element 0 uses Count.
    ''' </summary>
    Friend Structure DataInfo
        Dim Count As Integer
        Dim VarID As Integer
        Dim Name As String
        Dim GroupID As Integer
        Dim ArrayID As Integer
        Dim Value As Object
    End Structure
    ''' <summary>
    ''' The result buffer for the Get_All_ methods. Entries 1 to Data(0).Count hold rows, and
    ''' element 0 holds only the count (or -1 after an error). Each call re-dimensions the array, so
    ''' an earlier result is discarded.
    ''' </summary>
    Friend Data() As DataInfo

    ''' <summary>
    ''' Each loop pass in Initialize_Dataset replaces this field, so it ends up holding the builder
    ''' for the last table only. Every builder still attaches to its own adapter and supplies that
    ''' adapter's insert, update and delete commands when Update runs.
    ''' </summary>
    Private cb As OleDbCommandBuilder
    ''' <summary>
    ''' The in-memory copy of all five tables. Edits here reach the database file only when
    ''' Update_Disconnected_Dataset runs.
    ''' </summary>
    Private ds As New DataSet("User_Data")
    Private nTable As Integer
    ''' <summary>
    ''' Indexed 1 to nTable in the same order as Table_Name, so da(i) always fills and updates the
    ''' table named Table_Name(i).
    ''' </summary>
    Private da() As OleDbDataAdapter
    Private Table_Name() As String
    ''' <summary>
    ''' Holds the highest fID loaded or assigned per table. Set_Data_To_tData increments it before
    ''' creating a row, so new rows get max + 1. An empty table starts at 0, so its first new row
    ''' gets fID 1.
    ''' </summary>
    Private Table_NextID() As Integer

    Friend Function Initialize_Dataset(ByVal DatabasePath As String) As Boolean
        AppLog.Add("...Initialize_Dataset(" & ds.DataSetName & ")...")
        AppLog.Add("......" & DatabasePath)

        Dim ConnectionString As String
        Initialize_Dataset = True

        ' Index 0 of these arrays is unused. Indexes 1 to 4 are the value tables in the VarType
        ' order used by Get_TableID, and 5 is the tree.
        nTable = 5
        ReDim Table_Name(nTable)
        Table_Name(1) = "tData_Int32"
        Table_Name(2) = "tData_Double"
        Table_Name(3) = "tData_String"
        Table_Name(4) = "tData_Memo"
        Table_Name(5) = "tTree"

        'Establish Tables and DataAdapters
        'Open Jet OLE DB connection.
        ConnectionString = ""
        ' The path is inserted into the connection string as given.
        ConnectionString = ConnectionString & "Provider=Microsoft.Jet.OLEDB.4.0;"
        ConnectionString = ConnectionString & "Persist Security Info=False;"
        ConnectionString &= "Data Source=" & DatabasePath & ";"

        Dim conn As New OleDbConnection(ConnectionString)
        Try

            ReDim da(nTable)
            For i As Integer = 1 To nTable
                'Load the data table from the existing database file.
                Dim TableCmd As String = ""
                TableCmd = TableCmd & "SELECT *"
                TableCmd = TableCmd & " FROM " & Table_Name(i)
                ' Ordering by fID makes the loaded rows, and therefore TreeInfo, follow the stored
                ' fID order.
                TableCmd = TableCmd & " ORDER BY fID"
                da(i) = New OleDbDataAdapter
                da(i).SelectCommand = New OleDbCommand(TableCmd, conn)
                'When specifying the selection query, you must also specify the insert and
                'delete commands, which you can do programmatically using a OleDbCommandBuilder.
                da(i).MissingSchemaAction = MissingSchemaAction.AddWithKey
                da(i).Fill(ds, Table_Name(i))
                cb = New OleDbCommandBuilder(da(i))
            Next

            ReDim Table_NextID(nTable)
            Dim dt As DataTable
            Dim obj As Object
            For i As Integer = 1 To nTable
                dt = ds.Tables(Table_Name(i))
                ' Max over an empty table yields DBNull. The check below then leaves the next ID
                ' at 0.
                obj = dt.Compute("Max(fID)", "")
                If Not IsDBNull(obj) Then
                    Table_NextID(i) = CType(obj, Integer)
                End If
            Next

        Catch ex As Exception
            Initialize_Dataset = False
            MyApp.Crash = True
            AppLog.Add("")
            AppLog.Add("=================================================")
            AppLog.Add("...Error in Initialize_Dataset()...")
            AppLog.Add("...Dataset: " & ds.DataSetName)
            AppLog.Add("...DatabasePath: " & DatabasePath)
            AppLog.Add("...Exception: " & ex.Message)
            AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")
            AppLog.Add("=================================================")
        Finally
            'Never close the connection because it will obliterate your Dataset tables!
        End Try

        If Not Initialize_Dataset Then Exit Function

        'Initialize TreeInfo
        Dim RowCount As Integer = ds.Tables("tTree").Rows.Count
        ' TreeInfo is 1-based, with the row count kept in element 0. For example, three tTree rows
        ' fill TreeInfo(1) to TreeInfo(3), and Count ends as 3.
        ReDim TreeInfo(RowCount)
        TreeInfo(0).Count = RowCount
        Dim Release_Version As Integer = CType(cVariables.Get_Base_Variable(kRelease_Version, 1, 0, 1), Integer)
        Dim dtTree As DataTable = ds.Tables("tTree")
        Dim r As Integer = 0
        For Each dr As DataRow In dtTree.Rows
            r += 1
            TreeInfo(r).ID = CType(dr.Item("fID"), Integer)
            TreeInfo(r).Name = CType(dr.Item("fName"), String)
            TreeInfo(r).Text = CType(dr.Item("fText"), String)
            TreeInfo(r).Level = CType(dr.Item("fLevel"), Integer)
            TreeInfo(r).GroupID = CType(dr.Item("fGroupID"), Integer)
            TreeInfo(r).Mode = CType(dr.Item("fMode"), String)
            TreeInfo(r).Expand = CType(dr.Item("fExpand"), Boolean)
            TreeInfo(r).Disable = CType(dr.Item("fDisable"), Boolean)
            TreeInfo(r).ImageID = CType(dr.Item("fImageID"), Integer)
            TreeInfo(r).Edit = CType(dr.Item("fEdit"), Boolean)

            'Added to force refresh from outdated tTree in .Prj file
            If TreeInfo(r).GroupID = kGroup_MeshXY Then
                TreeInfo(r).Text = "Mesh Points"
            End If
            If TreeInfo(r).GroupID = kGroup_MeshZ Then
                TreeInfo(r).Text = "Depth Points"
            End If


        Next
        TreeInfo(0).Count = r
        Initialize_Dataset = True

    End Function

    Friend Function Update_Disconnected_Dataset() As Boolean
        AppLog.Add("...Update_Disconnected_Dataset(" & ds.DataSetName & ")")
        Update_Disconnected_Dataset = True

        ' The loop records which table it is on so the log can name the table whose update failed.
        ' Tables earlier in the order have already been written by then.
        Dim TableName As String = ""
        Try
            ' The tree table is rebuilt from TreeInfo first, so the tTree adapter's update below
            ' pushes the current tree.
            Update_tTree_Dataset_Table()
            For i As Integer = 1 To nTable
                TableName = Table_Name(i)
                da(i).Update(ds, Table_Name(i))
            Next
            ' The unsaved flag is cleared only when every table has updated without an exception.
            Save_Marker = False
        Catch ex As Exception
            AppLog.Add("...Error in Update_Disconnected_Dataset()...")
            AppLog.Add("...DataSetName: " & ds.DataSetName)
            AppLog.Add("...TableName: " & TableName)
            AppLog.Add("...Exception: " & ex.Message)
            Update_Disconnected_Dataset = False
        End Try
    End Function

    ''' <summary>
    ''' Maps a variable's VarType (1 to 4) to the value table's index and name, which match
    ''' Table_Name(1) to (4). For any other VarType it returns 0 and leaves TableName unchanged.
    ''' </summary>
    Private Function Get_TableID(ByVal VarID As Integer, ByRef TableName As String) As Integer

        Dim tVarID As Integer = RevVarID(VarID)

        Select Case VariableInfo(tVarID).VarType
            Case kType_Int32
                Get_TableID = 1
                TableName = "tData_Int32"
            Case kType_Double
                Get_TableID = 2
                TableName = "tData_Double"
            Case kType_String
                Get_TableID = 3
                TableName = "tData_String"
            Case kType_Memo
                Get_TableID = 4
                TableName = "tData_Memo"
        End Select

    End Function

    ''' <summary>
    ''' Inserts or updates one value keyed by variable, group and index. It works only on the
    ''' in-memory dataset and sets the save and result markers even when it then fails.
    ''' </summary>
    Friend Function Set_Data_To_tData(ByVal Value As Object, ByVal VarID As Integer, ByVal GroupID As Integer, ByVal ArrayID As Integer) As Boolean
        Set_Data_To_tData = True
        Save_Marker = True
        Result_Marker = True

        Try
            Dim tVarID As Integer = RevVarID(VarID)
            Dim VarType As Integer = VariableInfo(tVarID).VarType
            Dim Name As String = VariableInfo(tVarID).Name
            Dim TableName As String = ""
            Dim TableID As Integer = Get_TableID(VarID, TableName)
            ' The value is coerced to the column's type before storing. With VarType 1, for
            ' example, "3.6" becomes 4. For a VarType outside 1 to 4, the function returns True
            ' without writing anything.
            Select Case VarType
                Case kType_Int32
                    Value = CLng(Value)
                Case kType_Double
                    Value = CDbl(Value)
                Case kType_String, kType_Memo
                    Value = CStr(Value)
                Case Else
                    Exit Function
            End Select

            Dim RowFilter As String
            Dim drs() As DataRow
            Dim dr As DataRow

            RowFilter = ""
            ' All three keys are integers, so the filter is plain numeric comparisons. A negative
            ' group gives, for example, "fGroupID = -3".
            RowFilter = RowFilter & "fVarID = " & VarID.ToString
            RowFilter = RowFilter & " AND fGroupID = " & GroupID.ToString
            RowFilter = RowFilter & " AND fArrayID = " & ArrayID.ToString
            drs = ds.Tables(Table_Name(TableID)).Select(RowFilter)
            ' Only the first matching row is updated. Any further rows with the same key are left
            ' as they are.
            If drs.Count > 0 Then
                drs(0).Item("fValue") = Value
            Else
                ' The counter is advanced before use, so the new fID is always one past the
                ' highest seen for this table.
                Table_NextID(TableID) += 1
                dr = ds.Tables(Table_Name(TableID)).NewRow
                dr.Item("fID") = Table_NextID(TableID)
                dr.Item("fVarID") = VarID
                dr.Item("fGroupID") = GroupID
                dr.Item("fArrayID") = ArrayID
                dr.Item("fName") = Name
                dr.Item("fValue") = Value
                ds.Tables(Table_Name(TableID)).Rows.Add(dr)
            End If

        Catch ex As Exception
            AppLog.Add("Error in Set_Data_To_tData()...")
            AppLog.Add("...fVarID: " & VarID.ToString)
            AppLog.Add("...fValue: " & Value.ToString)
            AppLog.Add("...fGroupID: " & GroupID.ToString)
            AppLog.Add("...fArrayID: " & ArrayID.ToString)
            AppLog.Add("...Dataset: " & ds.DataSetName)
            AppLog.Add("...Exception: " & ex.Message)
            Dim MSG As String = "System error while attempting to update Dataset. "
            MSG &= "Please send data file along with Application.Log to " & eMail_Support & " for debugging."
            AppLog.Add("..." & MSG)
            MsgBox(MSG, MsgBoxStyle.Exclamation, "Dataset Error")
            Set_Data_To_tData = False
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored value as a String. If no row exists, it falls back to the value
    ''' cUser_Defaults holds for the same variable at group 1, index 0. On any exception it returns
    ''' "NULL".
    ''' </summary>
    Friend Function Get_Data_From_tData(ByVal fVarID As Integer, ByVal fGroupID As Integer, ByVal fArrayID As Integer) As String
        Dim obj As Object
        Try
            Dim TableName As String = ""
            Dim TableID As Integer = Get_TableID(fVarID, TableName)
            Dim RowFilter As String
            Dim drs() As DataRow

            RowFilter = ""
            RowFilter = RowFilter & "fVarID = " & fVarID.ToString
            RowFilter = RowFilter & " AND fGroupID = " & fGroupID.ToString
            RowFilter = RowFilter & " AND fArrayID = " & fArrayID.ToString
            drs = ds.Tables(TableName).Select(RowFilter)
            If drs.Count > 0 Then
                obj = drs(0).Item("fValue")
            Else
                ' Defaults are always read from group 1, index 0, whatever group and index were
                ' requested.
                obj = cUser_Defaults.Get_Data_From_tData(fVarID, 1, 0)
                ' For a positive group, the default is written into this dataset so later reads
                ' find a real row. Restoring Save_Marker keeps this fill-in from marking the
                ' project unsaved, although Result_Marker stays set.
                If fGroupID > 0 Then
                    Dim TempSave As Boolean = Save_Marker
                    Set_Data_To_tData(obj, fVarID, fGroupID, fArrayID)
                    Save_Marker = TempSave
                End If
            End If

            Select Case fVarID
                'Simulation Time Steps
                Case kLayer_tv90, kLayer_th90
                    ' Values are clamped to the range 0 to 365000. For example, -5 becomes 0 and
                    ' 400000 becomes 365000.
                    If CType(obj, Double) < 0.0 Then obj = 0
                    If CType(obj, Double) > 365000.0 Then obj = 365000

                Case Else

            End Select


        Catch ex As Exception
            obj = "NULL"
            AppLog.Add("Error in Get_Data_From_tData()...")
            AppLog.Add("...fVarID: " & fVarID.ToString)
            AppLog.Add("...fGroupID: " & fGroupID.ToString)
            AppLog.Add("...fArrayID: " & fArrayID.ToString)
            AppLog.Add("...Exception: " & ex.Message)
        End Try
        Get_Data_From_tData = CType(obj, String)
    End Function

    ''' <summary>
    ''' Copies every value row of GroupID1 into GroupID2 across the four value tables. Matching rows
    ''' in GroupID2 are overwritten and its other rows are kept.
    ''' </summary>
    Friend Function Copy_Paste_GroupID_Data(ByVal GroupID1 As Integer, ByVal GroupID2 As Integer) As Boolean
        Copy_Paste_GroupID_Data = True
        Dim Success As Boolean
        Dim VarID As Integer = 0
        Dim obj As Object = 0
        Dim ArrayID As Integer = 0

        Try
            For TableID As Integer = 1 To 4
                Dim TableName As String = Table_Name(TableID)
                Dim RowFilter As String = ""
                RowFilter = RowFilter & "fGroupID = " & CStr(GroupID1)
                ' Select returns an array snapshot, so rows added to the same table by
                ' Set_Data_To_tData during the loop do not disturb this iteration.
                Dim drs() As DataRow = ds.Tables(TableName).Select(RowFilter, "fVarID ASC")
                For r = 0 To drs.Count - 1
                    VarID = CType(drs(r).Item("fVarID"), Integer)
                    ArrayID = CType(drs(r).Item("fArrayID"), Integer)
                    obj = drs(r).Item("fValue")
                    Success = Set_Data_To_tData(obj, VarID, GroupID2, ArrayID)
                    ' A failed row does not stop the copy. The remaining rows are still copied,
                    ' and only the final result reports False.
                    If Not Success Then Copy_Paste_GroupID_Data = False
                Next
            Next
        Catch ex As Exception
            Copy_Paste_GroupID_Data = False
            AppLog.Add("Error in Copy_Paste_GroupID_Data()...")
            AppLog.Add("...Exception: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the number of rows of one group found across the four value tables, in table order
    ''' and then by fVarID and fArrayID. GroupID is not filled in the entries.
    ''' </summary>
    Friend Function Get_All_GroupID_Data(ByVal GroupID As Integer) As Integer
        Dim DataCount As Integer = 0
        ' Room for 500 entries at indexes 1 to 500. A 501st row throws, which the catch turns into
        ' a result of -1.
        ReDim Data(500)
        Try
            For TableID As Integer = 1 To 4
                Dim TableName As String = Table_Name(TableID)
                Dim RowFilter As String = ""
                RowFilter = RowFilter & "fGroupID = " & CStr(GroupID)
                Dim drs() As DataRow = ds.Tables(TableName).Select(RowFilter, "fVarID ASC, fArrayID ASC")
                For r = 0 To drs.Count - 1
                    DataCount += 1
                    Data(DataCount).VarID = CType(drs(r).Item("fVarID"), Integer)
                    Data(DataCount).Name = CType(drs(r).Item("fName"), String)
                    Data(DataCount).ArrayID = CType(drs(r).Item("fArrayID"), Integer)
                    Data(DataCount).Value = drs(r).Item("fValue")
                Next
            Next
        Catch ex As Exception
            DataCount = -1
            AppLog.Add("Error in Get_All_GroupID_Data()...")
            AppLog.Add("...Exception: " & ex.Message)
        End Try
        Data(0).Count = DataCount
        Get_All_GroupID_Data = DataCount
    End Function

    ''' <summary>
    ''' The caller names the table, which must be the one matching the variable's type. Rows come
    ''' back sorted by fArrayID only, so rows of different groups are interleaved.
    ''' </summary>
    Friend Function Get_All_VarID_Data(ByVal VarID As Integer, ByVal TableName As String) As Integer
        Dim DataCount As Integer = 0
        ReDim Data(500)
        Try
            Dim RowFilter As String = ""
            RowFilter = RowFilter & "fVarID = " & CStr(VarID)
            Dim drs() As DataRow = ds.Tables(TableName).Select(RowFilter, "fArrayID ASC")
            For r = 0 To drs.Count - 1
                DataCount += 1
                Data(DataCount).VarID = CType(drs(r).Item("fVarID"), Integer)
                Data(DataCount).Name = CType(drs(r).Item("fName"), String)
                Data(DataCount).GroupID = CType(drs(r).Item("fGroupID"), Integer)
                Data(DataCount).ArrayID = CType(drs(r).Item("fArrayID"), Integer)
                Data(DataCount).Value = drs(r).Item("fValue")
            Next
        Catch ex As Exception
            DataCount = -1
            AppLog.Add("Error in Get_All_VarID_Data()...")
            AppLog.Add("...Exception: " & ex.Message)
        End Try
        Data(0).Count = DataCount
        Get_All_VarID_Data = DataCount
    End Function

    ''' <summary>
    ''' Rebuilds tTree from TreeInfo. It first marks every live row deleted, then adds one new row
    ''' per TreeInfo entry, so the next adapter update deletes the old records and inserts the
    ''' current ones.
    ''' </summary>
    Private Sub Update_tTree_Dataset_Table()
        Dim dt As DataTable = ds.Tables("tTree")
        Dim r = 0
        Dim alRowCount As New ArrayList
        ' The index counts every row, including rows already in the Deleted state, so each stored
        ' index matches that row's position in the Rows collection.
        For Each dr As DataRow In dt.Rows
            If Not dr.RowState = DataRowState.Deleted Then
                alRowCount.Add(r)
            End If
            r = r + 1
        Next

        ' Deleting works from the last index backwards. Deleting a newly added row removes it from
        ' the collection and shifts the rows after it, and going backwards keeps the stored lower
        ' indexes valid.
        For r = alRowCount.Count - 1 To 0 Step -1
            Dim RowID As Integer = CType(alRowCount(r), Integer)
            ds.Tables("tTree").Rows(RowID).Delete()
        Next

        ' TreeInfo must be refreshed from the tree form before it is copied, otherwise the
        ' previously loaded tree would be written back.
        frmTreeGrid.Update_TreeInfo_Array()
        For r = 1 To TreeInfo(0).Count
            Dim dr As DataRow = ds.Tables("tTree").NewRow
            dr.Item("fID") = TreeInfo(r).ID
            dr.Item("fName") = TreeInfo(r).Name
            dr.Item("fText") = TreeInfo(r).Text
            dr.Item("fLevel") = TreeInfo(r).Level
            dr.Item("fGroupID") = TreeInfo(r).GroupID
            dr.Item("fMode") = TreeInfo(r).Mode
            dr.Item("fExpand") = TreeInfo(r).Expand
            dr.Item("fDisable") = TreeInfo(r).Disable
            dr.Item("fImageID") = TreeInfo(r).ImageID
            dr.Item("fEdit") = TreeInfo(r).Edit

            ds.Tables("tTree").Rows.Add(dr)
        Next
    End Sub

    ''' <summary>
    ''' Marks every row of the group deleted in the four value tables. tTree is not touched, and the
    ''' rows leave the file only when Update_Disconnected_Dataset runs.
    ''' </summary>
    Friend Function Delete_Data_By_GroupID(ByVal GroupID As Integer) As Boolean
        Delete_Data_By_GroupID = True
        Try
            For TableID As Integer = 1 To 4
                Dim RowFilter As String = ""
                RowFilter = RowFilter & "fGroupID = " & CStr(GroupID)
                Dim drs() As DataRow = ds.Tables(Table_Name(TableID)).Select(RowFilter)
                For r = drs.Count - 1 To 0 Step -1
                    drs(r).Delete()
                Next
            Next
        Catch ex As Exception
            AppLog.Add("Error in Delete_Data_By_GroupID()...")
            AppLog.Add("...GroupID: " & GroupID.ToString)
            AppLog.Add("...Dataset: " & ds.DataSetName)
            AppLog.Add("...Exception: " & ex.Message)
            Dim MSG As String = "System error while attempting to delete data fron dataset.  Please try again. "
            MSG &= "If problem persists, please send data file along with Application.Log to " & eMail_Support & " for debugging."
            AppLog.Add("..." & MSG)
            MsgBox(MSG, MsgBoxStyle.Exclamation, "Dataset Error")
            Delete_Data_By_GroupID = False
        End Try
    End Function

    ''' <summary>
    ''' Marks the variable's rows deleted in every group, but only within the named table.
    ''' </summary>
    Friend Function Delete_Data_By_VarID(ByVal VarID As Integer, ByVal TableName As String) As Boolean
        Delete_Data_By_VarID = True
        Try
            Dim RowFilter As String = ""
            RowFilter = RowFilter & "fVarID = " & CStr(VarID)
            Dim drs() As DataRow = ds.Tables(TableName).Select(RowFilter)
            For r = drs.Count - 1 To 0 Step -1
                drs(r).Delete()
            Next

        Catch ex As Exception
            AppLog.Add("Error in Delete_Data_By_VarID()...")
            AppLog.Add("...GroupID: " & VarID.ToString)
            AppLog.Add("...Dataset: " & ds.DataSetName)
            AppLog.Add("...Exception: " & ex.Message)
            Dim MSG As String = "System error while attempting to delete data fron dataset.  Please try again. "
            MSG &= "If problem persists, please send data file along with Application.Log to " & eMail_Support & " for debugging."
            AppLog.Add("..." & MSG)
            MsgBox(MSG, MsgBoxStyle.Exclamation, "Dataset Error")
            Delete_Data_By_VarID = False
        End Try
    End Function


End Class
