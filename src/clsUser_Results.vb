Option Explicit On
Imports System
Imports System.Math
Public Class clsUser_Results
    ''' <summary>
    ''' Reassigned on every pass of the loop in Initialize_Dataset, so after loading it refers only
    ''' to the builder for the last table. Each builder is created against its own adapter, and that
    ''' is what gives da(i).Update the INSERT, UPDATE and DELETE commands it needs.
    ''' </summary>
    Private cb As OleDb.OleDbCommandBuilder
    ''' <summary>
    ''' In-memory copy of the five tables. Every read and write in this class goes through it, and
    ''' nothing reaches the database file until Update_Disconnected_Dataset runs.
    ''' </summary>
    Private ds As DataSet = New DataSet("User_Results")
    ''' <summary>
    ''' Number of tables, fixed at 5 in Initialize_Dataset. The arrays below are sized 0 to nTable
    ''' and are used from index 1, so slot 0 stays empty.
    ''' </summary>
    Private nTable As Integer
    ''' <summary>
    ''' One adapter per table, using the same 1-based index as Table_Name and Table_NextID. Each
    ''' adapter keeps its own select command and generated write commands for the later Update call.
    ''' </summary>
    Private da() As OleDb.OleDbDataAdapter
    Private Table_Name() As String
    ''' <summary>
    ''' Largest fID found per table at load time. Set_Data_To_tData increments the entry before
    ''' using it, so each new row gets the current maximum plus one.
    ''' </summary>
    Private Table_NextID() As Integer
    '
    Friend Sub Initialize_Dataset(ByVal DatabasePath As String)
        cAdmin.AppLog.Add("...Initialize_Dataset(" & ds.DataSetName & ")...")
        cAdmin.AppLog.Add("......" & DatabasePath)
        '
        nTable = 5
        ' Indices 1 to 5 must stay aligned with da and Table_NextID. Get_TableID returns 1 for
        ' string variables, so tData_String has to remain in slot 1.
        ReDim Table_Name(nTable)
        Table_Name(1) = "tData_String"
        Table_Name(2) = "tCoordinates"
        Table_Name(3) = "tExcavations"
        Table_Name(4) = "tFootprint"
        Table_Name(5) = "tResults"
        '
        Dim ConnStr As String
        ' Builds an OLE DB connection string for the Jet provider with the given file path as the
        ' data source.
        ConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;"
        ConnStr = ConnStr & "Persist Security Info=False;"
        ConnStr = ConnStr & "Data Source=" & DatabasePath & ";"
        '
        Dim DBConn As New OleDb.OleDbConnection(ConnStr)
        '
        Dim cmdString As String
        Dim i As Integer
        Dim aID As Object
        Dim t As Integer
        Dim Data_Table As DataTable
        Try
            ' Sized to nTable, so indices 0 to 5 exist and only 1 to 5 get adapters.
            ReDim da(nTable)
            For i = 1 To nTable
                cmdString = ""
                ' Loads the whole table. ORDER BY fID puts the loaded rows in key order, which is
                ' also the order an unsorted DataTable.Select returns them in later.
                cmdString = cmdString & "SELECT *"
                cmdString = cmdString & " FROM " & Table_Name(i)
                cmdString = cmdString & " ORDER BY fID"
                da(i) = New OleDb.OleDbDataAdapter()
                da(i).SelectCommand = New OleDb.OleDbCommand(cmdString, DBConn)
                ' AddWithKey also loads the primary key. The command builder needs that key to
                ' generate UPDATE and DELETE statements, and with it Rows.Add raises an error if a
                ' new row repeats an existing key.
                da(i).MissingSchemaAction = MissingSchemaAction.AddWithKey
                ' Creates the DataTable under the name in Table_Name(i), which is the name the
                ' later ds.Tables("tResults") style lookups depend on.
                da(i).Fill(ds, Table_Name(i))
                ' Built after the select command is set, because the builder derives its INSERT,
                ' UPDATE and DELETE statements from that query.
                cb = New OleDb.OleDbCommandBuilder(da(i))
            Next i
            '
            ReDim Table_NextID(nTable)
            For t = 1 To nTable
                Data_Table = ds.Tables(Table_Name(t))
                ' Max over an empty table gives DBNull, so the entry stays 0 and the first new row
                ' gets fID 1. For example, stored fIDs 3, 7 and 12 give 12 here, and the next new
                ' row gets 13.
                aID = Data_Table.Compute("Max(fID)", "")
                If Not (IsDBNull(aID)) Then
                    Table_NextID(t) = CInt(aID)
                End If
            Next t
        Catch ex1 As Exception
            ' The exception is not rethrown. The failure is recorded only by the Crash flag and
            ' the log, and any tables filled before the failure remain in ds.
            Crash = True
            cAdmin.AppLog.Add("")
            cAdmin.AppLog.Add("=================================================")
            cAdmin.AppLog.Add("...Error in Initialize_Dataset()...")
            cAdmin.AppLog.Add("...Dataset: " & ds.DataSetName)
            cAdmin.AppLog.Add("...DatabasePath: " & DatabasePath)
            cAdmin.AppLog.Add("...Exception: " & ex1.Message)
            cAdmin.AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")
            cAdmin.AppLog.Add("=================================================")
        Finally

        End Try
    End Sub
    '
    Friend Function Update_Disconnected_Dataset() As Boolean
        cAdmin.AppLog.Add("...Update_Disconnected_Dataset(" & ds.DataSetName & ")")
        '
        Dim i As Integer
        Dim TableName As String
        Dim Value As Boolean
        ' Starts as success. The first table whose update throws ends the loop, leaves the tables
        ' before it already written, skips the ones after it, and makes the result False.
        Value = True
        TableName = ""
        Try
            For i = 1 To nTable
                ' Captured before the update so the log can name the table that failed.
                TableName = Table_Name(i)
                ' Sends that table's Added, Modified and Deleted rows through the
                ' builder-generated commands. On success the adapter accepts the changes, so a
                ' repeated call does not write them again.
                da(i).Update(ds, Table_Name(i))
            Next i

        Catch ex1 As Exception
            cAdmin.AppLog.Add("...Error in Update_Disconnected_Dataset()...")
            cAdmin.AppLog.Add("...DataSetName: " & ds.DataSetName)
            cAdmin.AppLog.Add("...TableName: " & TableName)
            cAdmin.AppLog.Add("...Exception: " & ex1.Message)
            Value = False
        End Try
        Return Value
    End Function
    '
    Friend Function Get_Data_From_tData(ByVal fVarID As Integer, ByVal fGroupID As Integer, ByVal fArrayID As Integer) As String
        Dim Value As Object
        Try
            Dim fVarRev As Integer
            ' Converts the variable id into the index used for the VariableInfo lookup below.
            fVarRev = RevVarID(fVarID)
            '
            Dim TableName As String
            Dim TableID As Integer
            TableName = ""
            ' The table name comes back through the ByRef argument. Only string-typed variables
            ' get a name from Get_TableID.
            TableID = Get_TableID(fVarID, TableName)
            '
            Dim str_Filter As String
            Dim Data_rows() As DataRow
            str_Filter = ""
            ' The three ids together select one stored value. They are integers, so the filter
            ' expression needs no quoting.
            str_Filter = str_Filter & "fVarID = " & fVarID.ToString
            str_Filter = str_Filter & " AND fGroupID = " & fGroupID.ToString
            str_Filter = str_Filter & " AND fArrayID = " & fArrayID.ToString
            Data_rows = ds.Tables(TableName).[Select](str_Filter)
            ' Only the first matching row is used. When there is no row, the variable's default
            ' from VariableInfo is returned, so a caller cannot tell a stored value from the
            ' default.
            If Data_rows.Count > 0 Then
                Value = Data_rows(0)("fValue")
            Else
                Value = VariableInfo(fVarRev).DefValue
            End If
        Catch ex1 As Exception
            ' On any failure, such as an empty table name, the text NULL is returned instead of an
            ' exception reaching the caller.
            Value = "NULL"
            cAdmin.AppLog.Add("Error in Get_Data_From_tData()...")
            cAdmin.AppLog.Add("...Dataset: " & ds.DataSetName)
            cAdmin.AppLog.Add("...fVarID: " & fVarID.ToString)
            cAdmin.AppLog.Add("...fGroupID: " & fGroupID.ToString)
            cAdmin.AppLog.Add("...fArrayID: " & fArrayID.ToString)
            cAdmin.AppLog.Add("...Exception: " & ex1.Message)
        End Try
        Get_Data_From_tData = CStr(Value)
    End Function
    '
    Friend Function Set_Data_To_tData(ByVal Value As Object, ByVal VarID As Integer, ByVal GroupID As Integer, ByVal ArrayID As Integer) As Boolean
        ' Stays True unless the Catch block runs.
        Set_Data_To_tData = True
        Try
            Dim VarRev As Integer
            Dim VarType As Integer
            Dim VarName As String
            VarRev = RevVarID(VarID)
            VarType = VariableInfo(VarRev).VarType
            VarName = VariableInfo(VarRev).Name
            '
            Dim TableName As String
            Dim TableID As Integer
            TableName = ""
            ' TableID indexes Table_Name and Table_NextID below, so the row is written to the
            ' table that Get_TableID maps this variable type to.
            TableID = Get_TableID(VarID, TableName)
            '
            Select Case VarType
                Case kType_Int32
                    Value = CLng(Value)
                Case kType_Double
                    Value = CDbl(Value)
                Case kType_String
                    Value = CStr(Value)
                Case kType_Memo
                    Value = CStr(Value)
            End Select
            '
            Dim str_Filter As String
            Dim Data_rows() As DataRow
            str_Filter = ""
            str_Filter = str_Filter & "fVarID = " & VarID.ToString
            str_Filter = str_Filter & " AND fGroupID = " & GroupID.ToString
            str_Filter = str_Filter & " AND fArrayID = " & ArrayID.ToString
            ' Looks the table up through Table_Name(TableID) rather than the TableName string
            ' returned by Get_TableID.
            Data_rows = ds.Tables(Table_Name(TableID)).[Select](str_Filter)
            ' When the row exists, only fValue changes and the row keeps its fID and fName. The
            ' change is marked Modified and written on the next Update_Disconnected_Dataset.
            If Data_rows.Count > 0 Then
                Data_rows(0)("fValue") = Value
            Else
                ' Incremented before use so the new fID is one more than the highest fID seen. For
                ' example, a loaded maximum of 12 gives 13, and the next insert gets 14.
                Table_NextID(TableID) += 1
                Dim drNew As DataRow
                drNew = ds.Tables(Table_Name(TableID)).NewRow
                drNew("fID") = Table_NextID(TableID)
                drNew("fVarID") = VarID
                drNew("fGroupID") = GroupID
                drNew("fArrayID") = ArrayID
                drNew("fName") = VarName
                drNew("fValue") = Value
                ' Rows.Add marks the row Added. It exists only in memory until
                ' Update_Disconnected_Dataset writes it.
                ds.Tables(Table_Name(TableID)).Rows.Add(drNew)
            End If
        Catch ex1 As Exception
            cAdmin.AppLog.Add("Error in Set_Data_To_tData()...")
            cAdmin.AppLog.Add("...Dataset: " & ds.DataSetName)
            cAdmin.AppLog.Add("...fVarID: " & VarID.ToString)
            cAdmin.AppLog.Add("...fValue: " & Value.ToString)
            cAdmin.AppLog.Add("...fGroupID: " & GroupID.ToString)
            cAdmin.AppLog.Add("...fArrayID: " & ArrayID.ToString)
            cAdmin.AppLog.Add("...Exception: " & ex1.Message)
            '
            Dim strMsg As String
            strMsg = "System error while attempting to update Dataset. "
            strMsg = strMsg & "Please send data file along with Application.Log to " & eMail_Support & " for debugging."
            cAdmin.AppLog.Add("..." & strMsg)
            ' A modal message box, so the calling code waits until the user dismisses it before
            ' False is returned.
            MsgBox(strMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Dataset Error")
            '
            Set_Data_To_tData = False
        End Try
    End Function
    '
    Private Function Get_TableID(ByVal VarID As Integer, ByRef TableName As String) As Integer
        Dim VarRev As Integer
        Dim iVarType As Integer
        VarRev = RevVarID(VarID)
        ' The variable type alone decides the table.
        iVarType = VariableInfo(VarRev).VarType
        ' Only type 3 is mapped, to slot 1. For any other type the function returns the default 0
        ' and leaves the caller's TableName unchanged.
        Select Case iVarType
            Case kType_String
                Get_TableID = 1
                TableName = "tData_String"
        End Select
    End Function
    '
    Friend Sub Set_Data_To_tResults(ByVal ID As Integer)
        Dim drNew As DataRow
        drNew = ds.Tables("tResults").NewRow
        drNew("fCalcID") = CalculationInfo(ID).CalcID
        drNew("fGroupID") = CalculationInfo(ID).GroupID
        drNew("fXYID") = CalculationInfo(ID).XYID
        drNew("fMeshZ") = CalculationInfo(ID).MeshZ
        drNew("fMeshT") = CalculationInfo(ID).MeshT
        drNew("fMethodID") = CalculationInfo(ID).MethodID
        drNew("fValue") = CalculationInfo(ID).Value
        ds.Tables("tResults").Rows.Add(drNew)
    End Sub
    '
    Friend Sub Set_Data_To_tCoordinates(ByVal XYID As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal Label As String)
        Dim drNew As DataRow
        drNew = ds.Tables("tCoordinates").NewRow
        drNew("fXYID") = XYID
        drNew("fMeshX") = X
        drNew("fMeshY") = Y
        drNew("fLabel") = Label
        ds.Tables("tCoordinates").Rows.Add(drNew)
    End Sub
    '
    Friend Sub Set_Data_To_tExcavations(ByVal XYID As Integer, ByVal MeshZ As Integer, ByVal MeshT As Integer, ByVal Depth As Integer)
        Dim drNew As DataRow
        drNew = ds.Tables("tExcavations").NewRow
        drNew("fXYID") = XYID
        drNew("fMeshZ") = MeshZ
        drNew("fMeshT") = MeshT
        drNew("fDepth") = Depth
        ds.Tables("tExcavations").Rows.Add(drNew)
    End Sub
    '
    Friend Sub Set_Data_To_tFootprint(ByVal GroupID As Integer, ByVal XYID As Integer, ByVal Footprint As Boolean)
        Dim drNew As DataRow
        drNew = ds.Tables("tFootprint").NewRow
        drNew("fGroupID") = GroupID
        drNew("fXYID") = XYID
        drNew("fInside") = Footprint
        ds.Tables("tFootprint").Rows.Add(drNew)
    End Sub
    '
    Friend Function Get_Data_From_tCoordinates(ByVal XYID As Integer) As Integer()
        ' Indices 0 to 2 exist. Index 0 is never set, index 1 holds the X mesh value and index 2
        ' the Y, and all stay 0 when no row matches.
        Dim Value(2) As Integer
        '
        Dim strSQL As String
        strSQL = ""
        strSQL = strSQL & "fXYID = " & XYID.ToString
        Dim aRows() As DataRow
        aRows = ds.Tables("tCoordinates").[Select](strSQL)
        ' Uses the first matching row only.
        If aRows.Count > 0 Then
            Value(1) = CInt(aRows(0)("fMeshX"))
            Value(2) = CInt(aRows(0)("fMeshY"))
        End If
        '
        Get_Data_From_tCoordinates = Value
    End Function
    '
    Friend Function Get_Data_From_tExcavations(ByVal XYID As Integer, ByVal MeshZ As Integer, ByVal MeshT As Integer) As Integer
        ' Returns 0 when no row matches the point, depth step and time step.
        Dim Value As Integer = 0
        '
        Dim strSQL As String
        strSQL = ""
        strSQL = strSQL & "fXYID = " & XYID.ToString
        strSQL = strSQL & " AND fMeshZ = " & MeshZ.ToString
        strSQL = strSQL & " AND fMeshT = " & MeshT.ToString
        Dim aRows() As DataRow
        aRows = ds.Tables("tExcavations").[Select](strSQL)
        If aRows.Count > 0 Then
            Value = CInt(aRows(0)("fDepth"))
        End If
        '
        Get_Data_From_tExcavations = Value
    End Function
    '
    Friend Function Get_Data_From_tFootprint(ByVal GroupID As Integer, ByVal XYID As Integer) As Boolean
        ' Returns False when no row exists for the group and point, so a missing row counts as
        ' outside the footprint.
        Dim Value As Boolean = False
        '
        Dim strSQL As String
        strSQL = ""
        strSQL = strSQL & "fGroupID = " & GroupID
        strSQL = strSQL & " AND fXYID = " & XYID
        Dim aRows() As DataRow
        aRows = ds.Tables("tFootprint").[Select](strSQL)
        If aRows.Count > 0 Then
            Value = CBool(aRows(0)("fInside"))
        End If
        '
        Get_Data_From_tFootprint = Value
    End Function
    '
    Friend Function Get_Stresses_From_tResults(ByVal fXYID As Integer, ByVal fMeshZ As Integer) As Integer
        Dim i As Integer : Dim i1 As Integer = 0
        Dim Results() As DataRow
        Dim strSQL As String
        Dim nRecord As Integer = 0
        '
        strSQL = ""
        ' Rows stored with fXYID 0 are always included along with the requested point's rows, so
        ' one query returns both kinds at this depth.
        strSQL = strSQL & "fMeshZ = " & fMeshZ
        strSQL = strSQL & " AND (fXYID = " & 0
        strSQL = strSQL & " OR fXYID = " & fXYID & ")"
        ' Both bounds are inclusive, so CalcIDs 100 through 104 are returned.
        strSQL = strSQL & " AND fCalcID >= " & kCalc_Layer_Stress
        strSQL = strSQL & " AND fCalcID <= " & kCalc_Excv_Stress
        ' No sort order is given, so rows come back in table order.
        Results = ds.Tables("tResults").[Select](strSQL)
        nRecord = Results.Count
        '
        ReDim ResultsInfo(nRecord)
        i = 0
        For i1 = 0 To Results.Count - 1
            i = i + 1
            ' fXYID and fMeshZ are not copied, so a caller cannot tell shared fXYID 0 rows from
            ' the point's own rows by these fields.
            ResultsInfo(i).CalcID = CInt(Results(i1)("fCalcID"))
            ResultsInfo(i).GroupID = CInt(Results(i1)("fGroupID"))
            ResultsInfo(i).MeshT = CInt(Results(i1)("fMeshT"))
            ResultsInfo(i).MethodID = CInt(Results(i1)("fMethodID"))
            ResultsInfo(i).Value = CDbl(Results(i1)("fValue"))
        Next i1
        '
        Get_Stresses_From_tResults = nRecord
    End Function
    '
    Friend Function Get_Effective_Stresses_From_tResults(ByVal fXYID As Integer, ByVal MeshT1 As Integer, ByVal MeshT2 As Integer, ByVal MeshZ As Integer) As Integer
        ' Returns the count of CalcID 202 and 203 rows at one point and depth for either of two
        ' time steps, copied into ResultsInfo from index 1.
        Dim i As Integer : Dim i1 As Integer = 0
        Dim Results() As DataRow
        Dim strSQL As String
        Dim nRecord As Integer = 0
        '
        strSQL = ""
        strSQL = strSQL & "fXYID = " & fXYID
        strSQL = strSQL & " AND fMeshZ = " & MeshZ
        ' If MeshT1 and MeshT2 are equal, each row matches once and is not duplicated.
        strSQL = strSQL & " AND (fMeshT = " & MeshT1
        strSQL = strSQL & " OR fMeshT = " & MeshT2 & ")"
        strSQL = strSQL & " AND (fCalcID = " & kCalc_Effective_Stress
        strSQL = strSQL & " OR fCalcID = " & kCalc_Preconsolidation_Stress & ")"
        Results = ds.Tables("tResults").[Select](strSQL)
        nRecord = Results.Count
        '
        ReDim ResultsInfo(nRecord)
        i = 0
        For i1 = 0 To Results.Count - 1
            i = i + 1
            ResultsInfo(i).CalcID = CInt(Results(i1)("fCalcID"))
            ResultsInfo(i).MeshT = CInt(Results(i1)("fMeshT"))
            ResultsInfo(i).MethodID = CInt(Results(i1)("fMethodID"))
            ResultsInfo(i).Value = CDbl(Results(i1)("fValue"))
        Next i1
        '
        Get_Effective_Stresses_From_tResults = nRecord
    End Function
    '
    Friend Function Get_Layer_Compression_From_tResults(ByVal fXYID As Integer, ByVal CalcID As Integer, ByVal GroupID As Integer, ByVal MeshT As Integer) As Integer
        ' Returns the count of rows for one point, group and CalcID, copying only the method and
        ' value into ResultsInfo from index 1.
        Dim i As Integer : Dim i1 As Integer = 0
        Dim Results() As DataRow
        Dim strSQL As String
        Dim nRecord As Integer = 0
        '
        strSQL = ""
        strSQL = strSQL & "fXYID = " & fXYID
        strSQL = strSQL & " AND fGroupID = " & GroupID
        strSQL = strSQL & " AND fCalcID = " & CalcID
        ' Any MeshT of -1 or lower drops the time condition. For example, MeshT = -1 returns the
        ' rows for every time step, while MeshT = 0 returns only time step 0.
        If MeshT > -1 Then
            strSQL = strSQL & " AND fMeshT = " & MeshT
        End If
        Results = ds.Tables("tResults").[Select](strSQL)
        nRecord = Results.Count
        '
        ReDim ResultsInfo(nRecord)
        i = 0
        For i1 = 0 To Results.Count - 1
            i = i + 1
            ' Only MethodID and Value are filled, and the other fields keep the defaults set by
            ' ReDim.
            ResultsInfo(i).MethodID = CInt(Results(i1)("fMethodID"))
            ResultsInfo(i).Value = CDbl(Results(i1)("fValue"))
        Next i1
        '
        Get_Layer_Compression_From_tResults = nRecord
    End Function
    '
    Friend Function Get_Pore_From_tResults(ByVal fGroupID As Integer, ByVal fMeshZ As Integer) As Double
        Dim Results() As DataRow
        Dim strSQL As String
        Dim Value As Double = 0
        '
        strSQL = ""
        strSQL = strSQL & "fGroupID = " & fGroupID
        strSQL = strSQL & " AND fMeshZ = " & fMeshZ
        Results = ds.Tables("tResults").[Select](strSQL)
        If Results.Count > 0 Then
            Value = CDbl(Results(0)("fValue"))
        End If
        '
        Get_Pore_From_tResults = Value
    End Function
    '
    Friend Function Get_Results_Stress_Eff() As Integer()
        Dim strSQL As String = ""
        Dim iCalcID As Integer
        Dim iMeshT As Integer
        Dim sValue As String
        Dim i As Integer
        Dim iDepth As Integer
        Dim nDepth As Integer
        Dim Times(2) As Integer
        Dim Result_Rows() As DataRow
        Dim j As Integer
        Dim k As Integer
        Dim MethodID_YZ As Integer
        Dim XYID_YZ As Integer
        Dim VarID_MeshT1 As Integer
        Dim VarID_MeshT2 As Integer
        Try
            ' Coord_Z(0) holds the number of depth steps, and Coord_Z(1..n) holds their mesh
            ' depths. The alignment loop below walks these upward, so they must rise in the same
            ' order as the sorted rows.
            nDepth = Coord_Z(0)
            ' Results becomes an nDepth by 7 text table. Row 0 and column 0 are unused apart from
            ' Results(0,0), which receives the row count at the end.
            ReDim Results(nDepth, 7)
            '
            MethodID_YZ = CInt(cVariables.Get_Base_Variable(kOpt_Method, 0, 0, 1))
            XYID_YZ = CInt(cVariables.Get_Base_Variable(kOpt_XY1, 0, 0, 1))
            VarID_MeshT1 = CInt(cVariables.Get_Base_Variable(kOpt_T1, 0, 0, 1))
            VarID_MeshT2 = CInt(cVariables.Get_Base_Variable(kOpt_T2, 0, 0, 1))
            ' Coord_T1 turns the two selected indices into the fMeshT values stored in tResults.
            Times(1) = Coord_T1(VarID_MeshT1)
            Times(2) = Coord_T1(VarID_MeshT2)
            strSQL = strSQL & "fXYID = " & XYID_YZ
            ' Rows with method 123 are accepted along with the selected method. At the same depth,
            ' time and CalcID, whichever of the two Select returns later overwrites the other.
            strSQL = strSQL & " AND (fMethodID = " & kCalc_All_Methods
            strSQL = strSQL & " OR fMethodID = " & MethodID_YZ & ")"
            strSQL = strSQL & " AND (fMeshT = " & Times(1)
            strSQL = strSQL & " OR fMeshT = " & Times(2) & ")"
            strSQL = strSQL & " AND (fCalcID = " & kCalc_Total_Stress
            strSQL = strSQL & " OR fCalcID = " & kCalc_Pore_Pressure
            strSQL = strSQL & " OR fCalcID = " & kCalc_Effective_Stress & ")"
            ' Sorting by fMeshZ ascending is what lets the single forward pass over Coord_Z line
            ' each row up with its depth step.
            Result_Rows = ds.Tables("tResults").[Select](strSQL, "fMeshZ ASC")
            '
            k = 1
            For j = 0 To Result_Rows.Count - 1
                iDepth = CInt(Result_Rows(j)("fMeshZ"))
                ' Depth steps with no result rows are skipped over, but their depth label is still
                ' written, so every step keeps its depth.
                If iDepth > Coord_Z(k) Then
                    Do
                        Results(k, 1) = Coord_Z(k)
                        k = k + 1
                    Loop Until iDepth = Coord_Z(k)
                End If
                Results(k, 1) = iDepth
                sValue = CStr(Result_Rows(j)("fValue"))
                iCalcID = CInt(Result_Rows(j)("fCalcID"))
                iMeshT = CInt(Result_Rows(j)("fMeshT"))
                ' Columns 2 to 4 hold CalcIDs 200, 201 and 202 at the first time, and columns 5 to
                ' 7 hold the same at the second. A row at neither time is ignored.
                Select Case iCalcID
                    Case kCalc_Total_Stress
                        If iMeshT = Times(1) Then
                            Results(k, 2) = sValue
                        End If
                        If iMeshT = Times(2) Then
                            Results(k, 5) = sValue
                        End If
                    Case kCalc_Pore_Pressure
                        If iMeshT = Times(1) Then
                            Results(k, 3) = sValue
                        End If
                        If iMeshT = Times(2) Then
                            Results(k, 6) = sValue
                        End If
                    Case kCalc_Effective_Stress
                        If iMeshT = Times(1) Then
                            Results(k, 4) = sValue
                        End If
                        If iMeshT = Times(2) Then
                            Results(k, 7) = sValue
                        End If
                End Select
            Next j

            ' Labels the steps from the last one reached to the bottom. This includes step k,
            ' which is relabelled with the same depth, and it covers every step when no rows
            ' matched.
            For i = k To nDepth
                Results(i, 1) = CStr(Coord_Z(i))
            Next i
            '
            For i = 1 To nDepth
                ' Each cell is passed through xConvert_Double with a code and 2. Column 1 uses
                ' code 951 and columns 2 to 7 use 955, so the same conversion applies to all
                ' values.
                Results(i, 1) = cVariables.xConvert_Double(Results(i, 1), kCalc_MeshZ, 2)
                Results(i, 2) = cVariables.xConvert_Double(Results(i, 2), kCalc_Stress, 2)
                Results(i, 3) = cVariables.xConvert_Double(Results(i, 3), kCalc_Stress, 2)
                Results(i, 4) = cVariables.xConvert_Double(Results(i, 4), kCalc_Stress, 2)
                Results(i, 5) = cVariables.xConvert_Double(Results(i, 5), kCalc_Stress, 2)
                Results(i, 6) = cVariables.xConvert_Double(Results(i, 6), kCalc_Stress, 2)
                Results(i, 7) = cVariables.xConvert_Double(Results(i, 7), kCalc_Stress, 2)
            Next i
            '
            Results(0, 0) = CStr(nDepth)
        Catch ex1 As Exception
            cAdmin.AppLog.Add("Error in Get_Results_Stress_Eff()...")
            cAdmin.AppLog.Add("...Query: " & strSQL)
            cAdmin.AppLog.Add("...Exception: " & ex1.Message)
            '
            Dim strMsg As String
            strMsg = "Error while attempting to update Dataset. "
            strMsg = strMsg & "Please send data file along with Application.Log to " & eMail_Support & " for debugging."
            cAdmin.AppLog.Add("..." & strMsg)
            MsgBox(strMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Dataset Error")
        End Try
        ' Returns the depth list Coord_Z. The table itself is left in Results.
        Get_Results_Stress_Eff = Coord_Z
    End Function
    '
    Friend Function Get_Results_Stress_Comp() As Integer()
        Dim strSQL As String = ""
        Dim iMethodID As Integer
        Dim iMeshT As Integer
        Dim sValue As String
        Dim i As Integer
        Dim iDepth As Integer
        Dim nDepth As Integer
        Dim Times(2) As Integer
        Dim Result_Rows() As DataRow
        Dim j As Integer
        Dim k As Integer
        Dim XYID_YZ As Integer
        Dim VarID_MeshT1 As Integer
        Dim VarID_MeshT2 As Integer
        Try
            nDepth = Coord_Z(0)
            ReDim Results(nDepth, 7)
            '
            XYID_YZ = CInt(cVariables.Get_Base_Variable(kOpt_XY1, 0, 0, 1))
            VarID_MeshT1 = CInt(cVariables.Get_Base_Variable(kOpt_T1, 0, 0, 1))
            VarID_MeshT2 = CInt(cVariables.Get_Base_Variable(kOpt_T2, 0, 0, 1))
            Times(1) = Coord_T1(VarID_MeshT1)
            Times(2) = Coord_T1(VarID_MeshT2)
            strSQL = strSQL & "fXYID = " & XYID_YZ
            ' Only CalcID 202 is read. Methods 1 to 3 become the column groups, in place of the
            ' CalcIDs used by Get_Results_Stress_Eff.
            strSQL = strSQL & " AND fCalcID = " & kCalc_Effective_Stress
            strSQL = strSQL & " AND (fMeshT = " & Times(1)
            strSQL = strSQL & " OR fMeshT = " & Times(2) & ")"
            ' Sorted by depth for the same forward alignment against Coord_Z as in
            ' Get_Results_Stress_Eff.
            Result_Rows = ds.Tables("tResults").[Select](strSQL, "fMeshZ ASC")
            '
            k = 1
            For j = 0 To Result_Rows.Count - 1
                iDepth = CInt(Result_Rows(j)("fMeshZ"))
                If iDepth > Coord_Z(k) Then
                    Do
                        Results(k, 1) = Coord_Z(k)
                        k = k + 1
                    Loop Until iDepth = Coord_Z(k)
                End If
                Results(k, 1) = iDepth
                sValue = CStr(Result_Rows(j)("fValue"))
                iMethodID = CInt(Result_Rows(j)("fMethodID"))
                iMeshT = CInt(Result_Rows(j)("fMeshT"))
                ' Method 1, 2 or 3 selects columns 2, 3 or 4 at the first time and 5, 6 or 7 at
                ' the second. Rows with any other method are skipped.
                Select Case iMethodID
                    Case kCalc_Boussinesq
                        If iMeshT = Times(1) Then
                            Results(k, 2) = sValue
                        End If
                        If iMeshT = Times(2) Then
                            Results(k, 5) = sValue
                        End If
                    Case kCalc_Westergaard
                        If iMeshT = Times(1) Then
                            Results(k, 3) = sValue
                        End If
                        If iMeshT = Times(2) Then
                            Results(k, 6) = sValue
                        End If
                    Case kCalc_2To1
                        If iMeshT = Times(1) Then
                            Results(k, 4) = sValue
                        End If
                        If iMeshT = Times(2) Then
                            Results(k, 7) = sValue
                        End If
                End Select
            Next j

            ' Labels any depth steps below the last result row.
            For i = k To nDepth
                Results(i, 1) = CStr(Coord_Z(i))
            Next i
            '
            For i = 1 To nDepth
                ' Uses the same conversion codes as Get_Results_Stress_Eff: 951 for depth and 955
                ' for the six value columns.
                Results(i, 1) = cVariables.xConvert_Double(Results(i, 1), kCalc_MeshZ, 2)
                Results(i, 2) = cVariables.xConvert_Double(Results(i, 2), kCalc_Stress, 2)
                Results(i, 3) = cVariables.xConvert_Double(Results(i, 3), kCalc_Stress, 2)
                Results(i, 4) = cVariables.xConvert_Double(Results(i, 4), kCalc_Stress, 2)
                Results(i, 5) = cVariables.xConvert_Double(Results(i, 5), kCalc_Stress, 2)
                Results(i, 6) = cVariables.xConvert_Double(Results(i, 6), kCalc_Stress, 2)
                Results(i, 7) = cVariables.xConvert_Double(Results(i, 7), kCalc_Stress, 2)
            Next i
            '
            Results(0, 0) = CStr(nDepth)
        Catch ex1 As Exception
            cAdmin.AppLog.Add("Error in Get_Results_Stress_Comp()...")
            cAdmin.AppLog.Add("...Query: " & strSQL)
            cAdmin.AppLog.Add("...Exception: " & ex1.Message)
            '
            Dim strMsg As String
            strMsg = "Error while attempting to update Dataset. "
            strMsg = strMsg & "Please send data file along with Application.Log to " & eMail_Support & " for debugging."
            cAdmin.AppLog.Add("..." & strMsg)
            MsgBox(strMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Dataset Error")
        End Try
        Get_Results_Stress_Comp = Coord_Z
    End Function
    '
    Friend Function Get_Results_Stress_Total() As Integer()
        Dim strSQL As String = ""
        Dim iMethodID As Integer
        Dim sValue As String
        Dim i As Integer
        Dim iXY As Integer
        Dim iDepth As Integer
        Dim nDepth As Integer
        Dim iGroup As Integer
        Dim nGroupID As Integer
        Dim nCalcID As Integer
        Dim nXYID As Integer
        Dim Result_Rows() As DataRow
        Dim j As Integer
        Dim k As Integer
        Dim nPeriod As Integer
        Try
            nDepth = Coord_Z(0)
            ' Four columns: depth, then one column per method.
            ReDim Results(nDepth, 4)
            '
            iGroup = cVariables.Get_Base_Variable(kOpt_Group, 0, 0, 1)
            nGroupID = GroupInfo(iGroup).GroupID
            nCalcID = GroupInfo(iGroup).CalcID
            nXYID = cVariables.Get_Base_Variable(kOpt_XY1, 0, 0, 1)
            nPeriod = GroupInfo(iGroup).Period
            '
            Select Case nCalcID
                ' For CalcIDs 100 to 102, the filter is group plus CalcID for every point. nXYID
                ' is set to 0, so method 1 to 3 rows count only when stored with fXYID 0.
                Case kCalc_Layer_Stress, kCalc_Soil_Stress, kCalc_Pore_Stress
                    strSQL = strSQL & "fGroupID = " & nGroupID
                    strSQL = strSQL & " AND fCalcID = " & nCalcID
                    nXYID = 0
                ' CalcID 104 adds the point and restricts to the group's period as the fMeshT.
                Case kCalc_Excv_Stress
                    strSQL = strSQL & "fGroupID = " & nGroupID
                    strSQL = strSQL & " AND fXYID = " & nXYID
                    strSQL = strSQL & " AND fMeshT = " & nPeriod
                ' Any other CalcID takes every time step for the group and point. Rows at the same
                ' depth then overwrite each other in Select order.
                Case Else
                    strSQL = strSQL & "fGroupID = " & nGroupID
                    strSQL = strSQL & " AND fXYID = " & nXYID
            End Select
            Result_Rows = ds.Tables("tResults").[Select](strSQL, "fMeshZ ASC")
            '
            k = 1
            For j = 0 To Result_Rows.Count - 1
                iDepth = CInt(Result_Rows(j)("fMeshZ"))
                If iDepth > Coord_Z(k) Then
                    Do
                        Results(k, 1) = Coord_Z(k)
                        k = k + 1
                    Loop Until iDepth = Coord_Z(k)
                End If
                Results(k, 1) = iDepth
                sValue = CStr(Result_Rows(j)("fValue"))
                iMethodID = CInt(Result_Rows(j)("fMethodID"))
                iXY = CInt(Result_Rows(j)("fXYID"))
                Select Case iMethodID
                    ' A method 123 row fills all three method columns with the same value, and a
                    ' later method 1 to 3 row at that depth overrides its own column.
                    Case kCalc_All_Methods
                        Results(k, 2) = sValue
                        Results(k, 3) = sValue
                        Results(k, 4) = sValue
                    ' Rows for methods 1 to 3 are used only when they belong to nXYID, which is 0
                    ' in the CalcID 100 to 102 case.
                    Case kCalc_Boussinesq
                        If iXY = nXYID Then
                            Results(k, 2) = sValue
                        End If
                    Case kCalc_Westergaard
                        If iXY = nXYID Then
                            Results(k, 3) = sValue
                        End If
                    Case kCalc_2To1
                        If iXY = nXYID Then
                            Results(k, 4) = sValue
                        End If
                End Select
            Next j
            '
            For i = k To nDepth
                Results(i, 1) = CStr(Coord_Z(i))
            Next i
            '
            For i = 1 To nDepth
                ' Column 1 uses code 951 and columns 2 to 4 use 955, the same codes as the other
                ' stress tables.
                Results(i, 1) = cVariables.xConvert_Double(Results(i, 1), kCalc_MeshZ, 2)
                Results(i, 2) = cVariables.xConvert_Double(Results(i, 2), kCalc_Stress, 2)
                Results(i, 3) = cVariables.xConvert_Double(Results(i, 3), kCalc_Stress, 2)
                Results(i, 4) = cVariables.xConvert_Double(Results(i, 4), kCalc_Stress, 2)
            Next i
            '
            Results(0, 0) = CStr(nDepth)
        Catch ex1 As Exception
            cAdmin.AppLog.Add("Error in Get_Results_Stress_Total()...")
            cAdmin.AppLog.Add("...Query: " & strSQL)
            cAdmin.AppLog.Add("...Exception: " & ex1.Message)
            '
            Dim strMsg As String
            strMsg = "Error while attempting to update Dataset. "
            strMsg = strMsg & "Please send data file along with Application.Log to " & eMail_Support & " for debugging."
            cAdmin.AppLog.Add("..." & strMsg)
            MsgBox(strMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Dataset Error")
        End Try
        Get_Results_Stress_Total = Coord_Z
    End Function
    '
    Friend Function Get_Results_Settl_Total() As Integer()
        Dim strSQL As String = ""
        Dim iCalcID As Integer
        Dim iMeshT As Integer
        Dim sValue As String
        Dim i As Integer
        Dim iDepth As Integer
        Dim nDepth As Integer
        Dim nXYID As Integer
        Dim iTime_Empty As Integer
        Dim iTime_Full As Integer
        Dim iMethodID As Integer
        Dim Result_Rows() As DataRow
        Dim j As Integer
        Dim k As Integer
        Try
            nDepth = Coord_Z(0)
            ' Sized to 8 columns, but only columns 1 to 7 are filled and converted.
            ReDim Results(nDepth, 8)
            '
            iMethodID = CInt(cVariables.Get_Base_Variable(kOpt_Method, 0, 0, 1))
            nXYID = CInt(cVariables.Get_Base_Variable(kOpt_XY1, 0, 0, 1))
            ' These two fMeshT values pick which CalcID 202 rows fill columns 2 and 3. CalcID 202
            ' rows at any other time are ignored.
            iTime_Empty = kTime_Initial
            iTime_Full = kTime_Final
            strSQL = strSQL & "fXYID = " & nXYID
            ' Unlike the stress tables, only the selected method is read here, with no method 123
            ' rows.
            strSQL = strSQL & " AND fMethodID = " & iMethodID
            strSQL = strSQL & " AND (fCalcID = " & kCalc_Final_si
            strSQL = strSQL & " OR fCalcID = " & kCalc_Final_sc
            strSQL = strSQL & " OR fCalcID = " & kCalc_Final_ss
            strSQL = strSQL & " OR fCalcID = " & kCalc_Final_S
            strSQL = strSQL & " OR fCalcID = " & kCalc_Effective_Stress & ")"
            Result_Rows = ds.Tables("tResults").[Select](strSQL, "fMeshZ ASC")
            '
            k = 1
            For j = 0 To Result_Rows.Count - 1
                iDepth = CInt(Result_Rows(j)("fMeshZ"))
                If iDepth > Coord_Z(k) Then
                    Do
                        Results(k, 1) = Coord_Z(k)
                        k = k + 1
                    Loop Until iDepth = Coord_Z(k)
                End If
                Results(k, 1) = iDepth
                sValue = CStr(Result_Rows(j)("fValue"))
                iCalcID = CInt(Result_Rows(j)("fCalcID"))
                iMeshT = CInt(Result_Rows(j)("fMeshT"))
                ' CalcIDs 308 to 311 go to columns 4 to 7 whatever their time step. If several
                ' times exist at one depth, the last row Select returns wins.
                Select Case iCalcID
                    Case kCalc_Final_si
                        Results(k, 4) = sValue
                    Case kCalc_Final_sc
                        Results(k, 5) = sValue
                    Case kCalc_Final_ss
                        Results(k, 6) = sValue
                    Case kCalc_Final_S
                        Results(k, 7) = sValue
                    Case kCalc_Effective_Stress
                        If iMeshT = iTime_Empty Then
                            Results(k, 2) = sValue
                        End If
                        If iMeshT = iTime_Full Then
                            Results(k, 3) = sValue
                        End If
                End Select
            Next j

            ' Labels the depth steps below the last matching row.
            For i = k To nDepth
                Results(i, 1) = CStr(Coord_Z(i))
            Next i
            '
            For i = 1 To nDepth
                ' Columns 2 and 3 use code 955, like the stress tables, and columns 4 to 7 use
                ' code 957.
                Results(i, 1) = cVariables.xConvert_Double(Results(i, 1), kCalc_MeshZ, 2)
                Results(i, 2) = cVariables.xConvert_Double(Results(i, 2), kCalc_Stress, 2)
                Results(i, 3) = cVariables.xConvert_Double(Results(i, 3), kCalc_Stress, 2)
                Results(i, 4) = cVariables.xConvert_Double(Results(i, 4), kCalc_Settl_Total, 2)
                Results(i, 5) = cVariables.xConvert_Double(Results(i, 5), kCalc_Settl_Total, 2)
                Results(i, 6) = cVariables.xConvert_Double(Results(i, 6), kCalc_Settl_Total, 2)
                Results(i, 7) = cVariables.xConvert_Double(Results(i, 7), kCalc_Settl_Total, 2)
            Next i
            '
            Results(0, 0) = CStr(nDepth)
        Catch ex1 As Exception
            cAdmin.AppLog.Add("Error in Get_Results_Settl_Total()...")
            cAdmin.AppLog.Add("...Query: " & strSQL)
            cAdmin.AppLog.Add("...Exception: " & ex1.Message)
            '
            Dim strMsg As String
            strMsg = "Error while attempting to update Dataset. "
            strMsg = strMsg & "Please send data file along with Application.Log to " & eMail_Support & " for debugging."
            cAdmin.AppLog.Add("..." & strMsg)
            MsgBox(strMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Dataset Error")
        End Try
        Get_Results_Settl_Total = Coord_Z
    End Function
    '
    Friend Function Get_Results_Settl_Diff() As Integer()
        Dim strSQL As String = ""
        Dim iCalcID As Integer
        Dim iMethodID As Integer
        Dim sValue As String
        Dim i As Integer
        Dim iDepth As Integer
        Dim nDepth As Integer
        Dim nXYID_YZ As Integer
        Dim nXYID As Integer
        Dim nXYID_YZ_Comp As Integer
        Dim Result_Rows() As DataRow
        Dim j As Integer
        Dim k As Integer
        Try
            nDepth = Coord_Z(0)
            ReDim Results(nDepth, 8)
            '
            iMethodID = CInt(cVariables.Get_Base_Variable(kOpt_Method, 0, 0, 1))
            ' The two selected points are compared. Point 353 fills columns 2 and 3, point 354
            ' fills columns 4 and 5, and columns 6 and 7 hold their differences.
            nXYID_YZ = CInt(cVariables.Get_Base_Variable(kOpt_XY1, 0, 0, 1))
            nXYID_YZ_Comp = CInt(cVariables.Get_Base_Variable(kOpt_XY2, 0, 0, 1))
            strSQL = strSQL & "fMethodID = " & iMethodID
            strSQL = strSQL & " AND (fXYID = " & nXYID_YZ
            strSQL = strSQL & " OR fXYID = " & nXYID_YZ_Comp & ")"
            strSQL = strSQL & " AND (fCalcID = " & kCalc_Total_Incr
            strSQL = strSQL & " OR fCalcID = " & kCalc_Final_S & ")"
            ' Sorted by depth. Rows from both points are mixed at each depth and aligned to
            ' Coord_Z in one pass.
            Result_Rows = ds.Tables("tResults").[Select](strSQL, "fMeshZ ASC")
            '
            k = 1
            For j = 0 To Result_Rows.Count - 1
                iDepth = CInt(Result_Rows(j)("fMeshZ"))
                If iDepth > Coord_Z(k) Then
                    Do
                        Results(k, 1) = Coord_Z(k)
                        k = k + 1
                    Loop Until iDepth = Coord_Z(k)
                End If
                Results(k, 1) = iDepth
                sValue = CStr(Result_Rows(j)("fValue"))
                iCalcID = CInt(Result_Rows(j)("fCalcID"))
                nXYID = CInt(Result_Rows(j)("fXYID"))
                Select Case iCalcID
                    Case kCalc_Total_Incr
                        ' When both selections name the same point, each row fills both sides, so
                        ' the differences below come out 0.
                        If nXYID_YZ = nXYID_YZ_Comp Then
                            Results(k, 2) = sValue
                            Results(k, 4) = sValue
                        Else
                            ' Rows are assigned by their fXYID: the first point goes to the left
                            ' column and anything else to the right.
                            If nXYID = nXYID_YZ Then
                                Results(k, 2) = sValue
                            Else
                                Results(k, 4) = sValue
                            End If
                        End If
                    Case kCalc_Final_S
                        If nXYID_YZ = nXYID_YZ_Comp Then
                            Results(k, 3) = sValue
                            Results(k, 5) = sValue
                        Else
                            If nXYID = nXYID_YZ Then
                                Results(k, 3) = sValue
                            Else
                                Results(k, 5) = sValue
                            End If
                        End If
                End Select
            Next j
            '
            For i = k To nDepth
                Results(i, 1) = CStr(Coord_Z(i))
            Next i
            '
            For i = 1 To nDepth
                ' Differences are taken on the unconverted text, before it is rounded for display.
                Results(i, 6) = CStr(System.Math.Abs(CDbl(Results(i, 4)) - CDbl(Results(i, 2))))
                Results(i, 7) = CStr(System.Math.Abs(CDbl(Results(i, 5)) - CDbl(Results(i, 3))))
            Next i
            '
            For i = 1 To nDepth
                Results(i, 1) = cVariables.xConvert_Double(Results(i, 1), kCalc_MeshZ, 2)
                ' CalcID 306 columns (2, 4 and 6) use code 956, and CalcID 311 columns (3, 5 and
                ' 7) use code 957.
                Results(i, 2) = cVariables.xConvert_Double(Results(i, 2), kCalc_Settl_Incr, 2)
                Results(i, 3) = cVariables.xConvert_Double(Results(i, 3), kCalc_Settl_Total, 2)
                Results(i, 4) = cVariables.xConvert_Double(Results(i, 4), kCalc_Settl_Incr, 2)
                Results(i, 5) = cVariables.xConvert_Double(Results(i, 5), kCalc_Settl_Total, 2)
                Results(i, 6) = cVariables.xConvert_Double(Results(i, 6), kCalc_Settl_Incr, 2)
                Results(i, 7) = cVariables.xConvert_Double(Results(i, 7), kCalc_Settl_Total, 2)
            Next i
            '
            Results(0, 0) = CStr(nDepth)
        Catch ex1 As Exception
            cAdmin.AppLog.Add("Error in Get_Results_Settl_Diff()...")
            cAdmin.AppLog.Add("...Query: " & strSQL)
            cAdmin.AppLog.Add("...Exception: " & ex1.Message)
            '
            Dim strMsg As String
            strMsg = "Error while attempting to update Dataset. "
            strMsg = strMsg & "Please send data file along with Application.Log to " & eMail_Support & " for debugging."
            cAdmin.AppLog.Add("..." & strMsg)
            MsgBox(strMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Dataset Error")
        End Try
        Get_Results_Settl_Diff = Coord_Z
    End Function
    '
    Friend Function Get_Results_Settl_Comp() As Integer()
        Dim strSQL As String = ""
        Dim iCalcID As Integer
        Dim iMethodID As Integer
        Dim sValue As String
        Dim i As Integer
        Dim iDepth As Integer
        Dim nDepth As Integer
        Dim nXYID_YZ As Integer
        Dim Result_Rows() As DataRow
        Dim j As Integer
        Dim k As Integer
        Try
            nDepth = Coord_Z(0)
            ReDim Results(nDepth, 8)
            '
            nXYID_YZ = CInt(cVariables.Get_Base_Variable(kOpt_XY1, 0, 0, 1))
            ' Filters only on the point and CalcIDs 306 and 311. All methods are returned and
            ' spread across the column pairs.
            strSQL = strSQL & "fXYID = " & nXYID_YZ
            strSQL = strSQL & " AND (fCalcID = " & kCalc_Total_Incr
            strSQL = strSQL & " OR fCalcID = " & kCalc_Final_S & ")"
            Result_Rows = ds.Tables("tResults").[Select](strSQL, "fMeshZ ASC")
            '
            k = 1
            For j = 0 To Result_Rows.Count - 1
                iDepth = CInt(Result_Rows(j)("fMeshZ"))
                If iDepth > Coord_Z(k) Then
                    Do
                        Results(k, 1) = Coord_Z(k)
                        k = k + 1
                    Loop Until iDepth = Coord_Z(k)
                End If
                Results(k, 1) = iDepth
                sValue = CStr(Result_Rows(j)("fValue"))
                iCalcID = CInt(Result_Rows(j)("fCalcID"))
                iMethodID = CInt(Result_Rows(j)("fMethodID"))
                ' Methods 1, 2 and 3 each own a column pair, with CalcID 306 on the left and 311
                ' on the right. Other methods are skipped.
                Select Case iMethodID
                    Case kCalc_Boussinesq
                        If iCalcID = kCalc_Total_Incr Then Results(k, 2) = sValue
                        If iCalcID = kCalc_Final_S Then Results(k, 3) = sValue
                    Case kCalc_Westergaard
                        If iCalcID = kCalc_Total_Incr Then Results(k, 4) = sValue
                        If iCalcID = kCalc_Final_S Then Results(k, 5) = sValue
                    Case kCalc_2To1
                        If iCalcID = kCalc_Total_Incr Then Results(k, 6) = sValue
                        If iCalcID = kCalc_Final_S Then Results(k, 7) = sValue
                End Select
            Next j
            '
            For i = k To nDepth
                ' Labels the depth steps below the last matching row.
                Results(i, 1) = CStr(Coord_Z(i))
            Next i
            '
            For i = 1 To nDepth
                ' Uses the same codes as Get_Results_Settl_Diff: 956 for the 306 columns and 957
                ' for the 311 columns.
                Results(i, 1) = cVariables.xConvert_Double(Results(i, 1), kCalc_MeshZ, 2)
                Results(i, 2) = cVariables.xConvert_Double(Results(i, 2), kCalc_Settl_Incr, 2)
                Results(i, 3) = cVariables.xConvert_Double(Results(i, 3), kCalc_Settl_Total, 2)
                Results(i, 4) = cVariables.xConvert_Double(Results(i, 4), kCalc_Settl_Incr, 2)
                Results(i, 5) = cVariables.xConvert_Double(Results(i, 5), kCalc_Settl_Total, 2)
                Results(i, 6) = cVariables.xConvert_Double(Results(i, 6), kCalc_Settl_Incr, 2)
                Results(i, 7) = cVariables.xConvert_Double(Results(i, 7), kCalc_Settl_Total, 2)
            Next i
            '
            Results(0, 0) = CStr(nDepth)
        Catch ex1 As Exception
            cAdmin.AppLog.Add("Error in Get_Results_Settl_Comp()...")
            cAdmin.AppLog.Add("...Query: " & strSQL)
            cAdmin.AppLog.Add("...Exception: " & ex1.Message)
            '
            Dim strMsg As String
            strMsg = "Error while attempting to update Dataset. "
            strMsg = strMsg & "Please send data file along with Application.Log to " & eMail_Support & " for debugging."
            cAdmin.AppLog.Add("..." & strMsg)
            MsgBox(strMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Dataset Error")
        End Try
        Get_Results_Settl_Comp = Coord_Z
    End Function
    '
    Friend Function Get_Results_Settl_Layer() As Integer()
        ' The returned array carries only the row count in Value(0). The per-layer table goes into
        ' Results.
        Dim Value As Integer() = Nothing
        ' These base variables are read before the Try block, so an exception here reaches the
        ' caller instead of the logging below.
        Dim iMethodID As Integer = CInt(cVariables.Get_Base_Variable(kOpt_Method, 0, 0, 1))
        Dim iXYID As Integer = CInt(cVariables.Get_Base_Variable(kOpt_XY1, 0, 0, 1))
        Dim strSQL As String = ""
        Dim nLayer As Integer
        Dim nTotal As Integer
        ' LayerLabel(0).Count is used as the number of layers. One extra row holds the totals, so
        ' Results rows 1 to n are layers and row n+1 is the total.
        nTotal = LayerLabel(0).Count + 1
        ReDim Value(nTotal)
        Value(0) = nTotal
        ReDim Results(nTotal, 8)
        Dim dSum_CompStrain As Double
        Dim ldComp As Double
        Dim iGroupID As Integer
        ' Indices 3 to 7 mirror the Results column numbers being totalled. Indices 0 to 2 are
        ' unused.
        Dim dResults(7) As Double
        Dim n3 As Integer
        Dim i As Integer
        Dim Result_Rows() As DataRow
        Dim dValue As Double
        Dim iCalcID As Integer
        '
        Try
            For nLayer = 1 To LayerLabel(0).Count
                iGroupID = LayerLabel(nLayer).GroupID
                Results(nLayer, 1) = CStr(nLayer)
                Results(nLayer, 2) = LayerLabel(nLayer).Name
                Results(nLayer, 3) = CStr(LayerLabel(nLayer).Thickness)
                ' Reset for each layer, because the sum covers only the CalcID 318 to 320 rows of
                ' the current layer.
                dSum_CompStrain = 0
                '
                strSQL = ""
                strSQL = strSQL & "fXYID = " & iXYID
                strSQL = strSQL & " AND fGroupID = " & iGroupID
                strSQL = strSQL & " AND fMethodID = " & iMethodID
                strSQL = strSQL & " AND (fCalcID = " & kCalc_TotLayer_si
                strSQL = strSQL & " OR fCalcID = " & kCalc_TotLayer_sc
                strSQL = strSQL & " OR fCalcID = " & kCalc_TotLayer_ss & ")"
                ' A layer can have up to three rows, one for each of CalcID 318, 319 and 320.
                ' Sorting by CalcID only orders them, since each goes to its own column.
                Result_Rows = ds.Tables("tResults").[Select](strSQL, "fCalcID ASC")
                For i = 0 To Result_Rows.Count - 1
                    dValue = CDbl(Result_Rows(i)("fValue"))
                    iCalcID = CInt(Result_Rows(i)("fCalcID"))
                    Select Case iCalcID
                        Case kCalc_TotLayer_si : Results(nLayer, 4) = CStr(dValue)
                        Case kCalc_TotLayer_sc : Results(nLayer, 5) = CStr(dValue)
                        Case kCalc_TotLayer_ss : Results(nLayer, 6) = CStr(dValue)
                    End Select
                    ' Every matched row is added. If a CalcID appears twice, both values count in
                    ' the sum while only the last stays in its column.
                    dSum_CompStrain = dSum_CompStrain + dValue
                Next i
                Results(nLayer, 7) = CStr(dSum_CompStrain)
                '
                If LayerLabel(nLayer).Thickness > 0 Then
                    ' Summed compression divided by thickness and by 1000. For example, a sum of
                    ' 25 over a thickness of 5 gives 25 / 5 / 1000 = 0.005.
                    ldComp = dSum_CompStrain / LayerLabel(nLayer).Thickness / 1000
                Else
                    ' A thickness of 0 or less gives the fixed value 100, which avoids a division
                    ' by zero.
                    ldComp = 100
                End If
                Results(nLayer, 8) = CStr(ldComp)
                dResults(3) = dResults(3) + LayerLabel(nLayer).Thickness
                ' Columns 4 to 6 of a layer with no matching row are still empty when read here.
                dResults(4) = dResults(4) + CDbl(Results(nLayer, 4))
                dResults(5) = dResults(5) + CDbl(Results(nLayer, 5))
                dResults(6) = dResults(6) + CDbl(Results(nLayer, 6))
                dResults(7) = dResults(7) + CDbl(Results(nLayer, 7))
            Next nLayer
            '
            Results(nTotal, 1) = "Total"
            Results(nTotal, 2) = "All Layers"
            Results(nTotal, 3) = CStr(dResults(3))
            Results(nTotal, 4) = CStr(dResults(4))
            Results(nTotal, 5) = CStr(dResults(5))
            Results(nTotal, 6) = CStr(dResults(6))
            Results(nTotal, 7) = CStr(dResults(7))
            '
            If dResults(3) > 0 Then
                ' The total row uses summed compression over summed thickness, the same formula as
                ' a single layer, rather than averaging the layer ratios.
                ldComp = dResults(7) / dResults(3) / 1000
            Else
                ldComp = 100
            End If
            Results(nTotal, 8) = CStr(ldComp)
            '
            For n3 = 1 To nTotal
                ' Thickness uses code 203, compressions code 956 and the ratio code 959. The rule
                ' covers every row, including the total row.
                Results(n3, 3) = cVariables.xConvert_Double(Results(n3, 3), kLayer_Thickness, 2)
                Results(n3, 4) = cVariables.xConvert_Double(Results(n3, 4), kCalc_Settl_Incr, 2)
                Results(n3, 5) = cVariables.xConvert_Double(Results(n3, 5), kCalc_Settl_Incr, 2)
                Results(n3, 6) = cVariables.xConvert_Double(Results(n3, 6), kCalc_Settl_Incr, 2)
                Results(n3, 7) = cVariables.xConvert_Double(Results(n3, 7), kCalc_Settl_Incr, 2)
                Results(n3, 8) = cVariables.xConvert_Double(Results(n3, 8), kCalc_Comp_Ratio, 2)
            Next n3
            Results(0, 0) = CStr(nTotal)
        Catch ex1 As Exception
            cAdmin.AppLog.Add("Error in Get_Results_Settl_Layer()...")
            cAdmin.AppLog.Add("...Query: " & strSQL)
            cAdmin.AppLog.Add("...Exception: " & ex1.Message)
            '
            Dim strMsg As String
            strMsg = "Error while attempting to update Dataset. "
            strMsg = strMsg & "Please send data file along with Application.Log to " & eMail_Support & " for debugging."
            cAdmin.AppLog.Add("..." & strMsg)
            MsgBox(strMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Dataset Error")
        End Try
        '
        Get_Results_Settl_Layer = Value
    End Function
    '
    Friend Function Get_Results_Settl_Time() As Integer()
        Dim strSQL As String = ""
        Dim Result_Rows() As DataRow
        Dim iTime As Integer
        Dim iCalcID As Integer
        Dim iMethodID As Integer
        Dim sValue As String
        Dim nGroupID As Integer
        Dim i As Integer
        Dim nTime As Integer
        Dim iLayer As Integer
        Dim iXYID As Integer
        Dim j As Integer
        Dim k As Integer
        Dim strUnit As String
        Dim dTime As Double
        Try
            ' Rows follow time steps, with Coord_T2(0) holding the count and Coord_T2(1..n) the
            ' fMeshT values in ascending order.
            nTime = Coord_T2(0)
            ReDim Results(nTime, 8)
            '
            iLayer = CInt(cVariables.Get_Base_Variable(kOpt_Layer, 0, 0, 1))
            nGroupID = GroupInfo(iLayer).GroupID
            iMethodID = CInt(cVariables.Get_Base_Variable(kOpt_Method, 0, 0, 1))
            iXYID = CInt(cVariables.Get_Base_Variable(kOpt_XY1, 0, 0, 1))
            strSQL = strSQL & "fGroupID = " & nGroupID
            strSQL = strSQL & " AND fMethodID = " & iMethodID
            strSQL = strSQL & " AND fXYID = " & iXYID
            strSQL = strSQL & " AND (fCalcID = " & kCalc_Layer_Comp_si
            strSQL = strSQL & " OR fCalcID = " & kCalc_Layer_Comp_sc
            strSQL = strSQL & " OR fCalcID = " & kCalc_Layer_Comp_ss
            strSQL = strSQL & " OR fCalcID = " & kCalc_Layer_Comp_st
            strSQL = strSQL & " OR fCalcID = " & kCalc_Layer_Comp_Uavg & ")"
            ' Sorted by fMeshT so the same forward alignment can walk Coord_T2 in place of
            ' Coord_Z.
            Result_Rows = ds.Tables("tResults").[Select](strSQL, "fMeshT ASC")
            '
            j = 1
            For k = 0 To Result_Rows.Count - 1
                iTime = CInt(Result_Rows(k)("fMeshT"))
                If iTime > Coord_T2(j) Then
                    Do
                        Results(j, 1) = CStr(Coord_T2(j))
                        j = j + 1
                    Loop Until iTime = Coord_T2(j)
                End If
                Results(j, 1) = CStr(iTime)
                iCalcID = CInt(Result_Rows(k)("fCalcID"))
                sValue = CStr(Result_Rows(k)("fValue"))
                ' CalcID 325 goes to column 2 and CalcIDs 321 to 324 go to columns 3 to 6. Column
                ' 7 and 8 stay empty.
                Select Case iCalcID
                    Case kCalc_Layer_Comp_Uavg
                        Results(j, 2) = sValue
                    Case kCalc_Layer_Comp_si
                        Results(j, 3) = sValue
                    Case kCalc_Layer_Comp_sc
                        Results(j, 4) = sValue
                    Case kCalc_Layer_Comp_ss
                        Results(j, 5) = sValue
                    Case kCalc_Layer_Comp_st
                        Results(j, 6) = sValue
                End Select
            Next k
            '
            For i = j To nTime
                Results(i, 1) = CStr(Coord_T2(i))
            Next i
            '
            strUnit = cVariables.Get_Base_Variable(kTime_Scale, kGroup_Settings, 0, 1)
            ' Days are left unchanged. Months are days / 365 * 12 to 2 decimals, and anything else
            ' is treated as years, days / 365 to 3 decimals. For example, 730 days gives 24.00
            ' months or 2.000 years.
            Select Case strUnit
                Case "Days"                'Do nothing
                Case "Months"
                    For i = 1 To nTime
                        dTime = CDbl(Results(i, 1)) / 365 * 12
                        ' The N format uses the current culture's group and decimal separators, so
                        ' large values gain separators such as 1,200.00.
                        Results(i, 1) = dTime.ToString("N2")
                    Next i
                Case Else
                    For i = 1 To nTime
                        dTime = CDbl(Results(i, 1)) / 365
                        Results(i, 1) = dTime.ToString("N3")
                    Next i
            End Select
            '
            For i = 1 To nTime
                ' Column 2 uses code 958 and columns 3 to 6 use code 956.
                Results(i, 2) = cVariables.xConvert_Double(Results(i, 2), kCalc_Settl_Uavg, 2)
                Results(i, 3) = cVariables.xConvert_Double(Results(i, 3), kCalc_Settl_Incr, 2)
                Results(i, 4) = cVariables.xConvert_Double(Results(i, 4), kCalc_Settl_Incr, 2)
                Results(i, 5) = cVariables.xConvert_Double(Results(i, 5), kCalc_Settl_Incr, 2)
                Results(i, 6) = cVariables.xConvert_Double(Results(i, 6), kCalc_Settl_Incr, 2)
            Next i
            '
            Results(0, 0) = CStr(nTime)
        Catch ex1 As Exception
            cAdmin.AppLog.Add("Error in Get_Results_Settl_Time()...")
            cAdmin.AppLog.Add("...Query: " & strSQL)
            cAdmin.AppLog.Add("...Exception: " & ex1.Message)
            '
            Dim strMsg As String
            strMsg = "Error while attempting to update Dataset. "
            strMsg = strMsg & "Please send data file along with Application.Log to " & eMail_Support & " for debugging."
            cAdmin.AppLog.Add("..." & strMsg)
            MsgBox(strMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Dataset Error")
        End Try
        ' Returns the time list Coord_T2. The table is left in Results.
        Get_Results_Settl_Time = Coord_T2
    End Function
    '
    Friend Sub Clear_Results_DataSet()
        ' Removes every row from all five tables but keeps their schema. Cleared rows are not
        ' marked Deleted, so a later Update does not delete them from the file, and Table_NextID
        ' is not reset, so new fIDs continue from the earlier maxima.
        ds.Clear()
    End Sub
End Class
