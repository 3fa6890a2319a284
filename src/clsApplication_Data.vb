''' <summary>
''' Reads the read-only Application Data database into the global arrays nothing else fills:
''' VariableInfo and RevVarID, UnitsInfo, ListInfo, InputInfo, OutputInfo, ToolButtonInfo and
''' MenuInfo. Each array keeps the header convention its readers use: VariableInfo(0).VarID and
''' ListInfo(0).ID hold the last index, UnitsInfo(0), ToolButtonInfo(0) and MenuInfo(0) hold the
''' count in Count, and InputInfo(FormID, 0).Count / OutputInfo(FormID, 0).Count the rows of a form.
''' </summary>
Public Class clsApplication_Data

    ''' <summary>
    ''' Holds the tables only while Initialize_Application_Data runs. The Load_ subs read it and its
    ''' Finally clears it, so those subs work only when called from inside that Try.
    ''' </summary>
    Private ds As DataSet

#Region "Loading"

    ''' <summary>
    ''' Loads every table and fills the arrays, then drops the dataset (nothing is written back).
    ''' A failure sets Crash, is logged and returns False.
    ''' </summary>
    Friend Function Initialize_Application_Data(ByVal DatabasePath As String) As Boolean
        AppLog.Add("...Initialize_Application_Data()...")
        AppLog.Add("......" & DatabasePath)

        ' Declared outside the Try so the Catch can log the table at fault. The fill loop uses it
        ' as its loop variable, and each load step sets it just before its call, so the log names
        ' either the table that failed to fill or the one whose load threw.
        Dim TableName As String = ""
        Try
            ds = New DataSet("Application_Data")
            Dim ConnectionString As String = ""
            ConnectionString = ConnectionString & "Provider=Microsoft.Jet.OLEDB.4.0;"
            ConnectionString = ConnectionString & "Persist Security Info=False;"
            ConnectionString &= "Data Source=" & DatabasePath & ";"
            ' The connection is never opened here. OleDbDataAdapter.Fill opens a closed connection
            ' for each table and closes it again afterwards.
            Dim conn As New OleDb.OleDbConnection(ConnectionString)
            For Each TableName In {"tVariables", "tUnits", "tLists", "tInput", "tOutput", "tToolbar", "tMenu"}
                Dim da As New OleDb.OleDbDataAdapter
                ' ORDER BY fID fixes the row order. Load_Variables, Load_Input and Load_Output
                ' number their entries by that order.
                da.SelectCommand = New OleDb.OleDbCommand("SELECT * FROM " & TableName & " ORDER BY fID", conn)
                ' AddWithKey also brings each table's primary key into the dataset along with the
                ' columns.
                da.MissingSchemaAction = MissingSchemaAction.AddWithKey
                da.Fill(ds, TableName)
            Next

            ' All seven tables are filled before any array is rebuilt. A missing table therefore
            ' fails in the fill loop, before the load steps start replacing arrays.
            TableName = "tVariables"
            Load_Variables()
            TableName = "tUnits"
            Load_Units()
            TableName = "tLists"
            Load_Lists()
            TableName = "tInput"
            Load_Input()
            TableName = "tOutput"
            Load_Output()
            TableName = "tToolbar"
            Load_Toolbar()
            TableName = "tMenu"
            Load_Menu()

        Catch ex As Exception
            ' Crash is read by the start-up code, and Initialize_Databases also turns the False
            ' result into its own failure.
            Crash = True
            AppLog.Add("")
            AppLog.Add("=================================================")
            AppLog.Add("...Error in Initialize_Application_Data()...")
            AppLog.Add("...DatabasePath: " & DatabasePath)
            AppLog.Add("...TableName: " & TableName)
            AppLog.Add("...Exception: " & ex.Message)
            AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")
            AppLog.Add("=================================================")
            Return False
        Finally
            ' Finally runs on both paths, including after Return False. The dataset is released
            ' either way, while arrays rebuilt before the failure keep what they were given.
            ds = Nothing
        End Try
        Return True
    End Function

#End Region

#Region "Field readers"

    ' A missing column or DBNull reads as Blank ("", 0 or False), so no field is ever left Nothing.
    Private Function Get_Field(ByVal dr As DataRow, ByVal Column As String, ByVal Blank As Object) As Object
        ' The column check lets a database without an optional column load with blanks instead of
        ' throwing.
        If Not dr.Table.Columns.Contains(Column) Then Return Blank
        If IsDBNull(dr(Column)) Then Return Blank
        Return dr(Column)
    End Function

    Private Function Get_Text(ByVal dr As DataRow, ByVal Column As String) As String
        Return CStr(Get_Field(dr, Column, ""))
    End Function

    Private Function Get_Integer(ByVal dr As DataRow, ByVal Column As String) As Integer
        ' CInt rounds a fractional value to the nearest even integer, so a stored 2.5 reads as 2.
        Return CInt(Get_Field(dr, Column, 0))
    End Function

    Private Function Get_Double(ByVal dr As DataRow, ByVal Column As String) As Double
        Return CDbl(Get_Field(dr, Column, 0))
    End Function

    Private Function Get_Boolean(ByVal dr As DataRow, ByVal Column As String) As Boolean
        Return CBool(Get_Field(dr, Column, False))
    End Function

    ''' <summary>
    ''' The largest value of an ID column, 0 for an empty table.
    ''' </summary>
    Private Function Max_ID(ByVal dt As DataTable, ByVal Column As String) As Integer
        ' An empty filter makes Compute aggregate over every row. On an empty table Max gives
        ' DBNull, which is why that case returns 0.
        Dim obj As Object = dt.Compute("Max(" & Column & ")", "")
        If IsDBNull(obj) Then Return 0
        Return CInt(obj)
    End Function

#End Region

#Region "Arrays"

    ''' <summary>
    ''' VariableInfo(1..N) in fID order with VariableInfo(0) an empty record whose VarID is N, and
    ''' RevVarID(VarID) = row. Unknown VarIDs keep RevVarID 0, the empty record.
    ''' </summary>
    Private Sub Load_Variables()
        Dim dt As DataTable = ds.Tables("tVariables")
        Dim N As Integer = dt.Rows.Count
        ' ReDim without Preserve discards the old records, and index 0 is left for the header.
        ' Three rows give VariableInfo(0..3) with VariableInfo(0).VarID = 3.
        ReDim VariableInfo(N)
        ' RevVarID keeps its declared size. Clearing it stops a mapping from an earlier load
        ' pointing at a row that no longer holds that variable.
        Array.Clear(RevVarID, 0, RevVarID.Length)
        VariableInfo(0).VarID = N
        VariableInfo(0).Name = ""
        VariableInfo(0).Definition = ""
        VariableInfo(0).Description = ""
        VariableInfo(0).Mode = ""
        VariableInfo(0).DefValue = ""
        Dim r As Integer = 0
        For Each dr As DataRow In dt.Rows
            r += 1
            With VariableInfo(r)
                .VarID = Get_Integer(dr, "fVarID")
                .LabelID = Get_Integer(dr, "fLabelID")
                .Rank = Get_Integer(dr, "fRank")
                .Name = Get_Text(dr, "fName")
                .Definition = Get_Text(dr, "fDefinition")
                .Description = Get_Text(dr, "fDescription")
                .Mode = Get_Text(dr, "fMode")
                .VarType = Get_Integer(dr, "fVarType")
                .DefValue = Get_Text(dr, "fDefValue")
                .UnitID = Get_Integer(dr, "fUnitID")
                .ListID = Get_Integer(dr, "fListID")
                .Editable = Get_Boolean(dr, "fEditable")
                .Style = Get_Integer(dr, "fStyle")
                .Visible = Get_Boolean(dr, "fVisible")
                ' A VarID outside RevVarID's bounds still loads its row but cannot be looked up by
                ' VarID. With duplicate VarIDs the later row wins. Example: VarID 12 read as row 5
                ' gives RevVarID(12) = 5.
                If .VarID > 0 AndAlso .VarID <= UBound(RevVarID) Then RevVarID(.VarID) = r
            End With
        Next
    End Sub

    Private Sub Load_Units()
        Dim dt As DataTable = ds.Tables("tUnits")
        ' The array is sized by the largest ID, not the row count, so a unit ID indexes it
        ' directly. IDs 1, 2 and 7 give UnitsInfo(0..7), with 3 to 6 left as blank records.
        Dim M As Integer = Max_ID(dt, "fUnitID")
        ReDim UnitsInfo(M)
        For i As Integer = 0 To M
            UnitsInfo(i).Description = ""
            UnitsInfo(i).BaseUnit = ""
            UnitsInfo(i).SIUnit = ""
            UnitsInfo(i).USUnit = ""
            ' Blank records get conversion factors of 1, so a value converted through an unused
            ' unit ID comes back unchanged rather than multiplied by zero.
            UnitsInfo(i).SIConversion = 1
            UnitsInfo(i).USSoftConversion = 1
            UnitsInfo(i).USHardConversion = 1
        Next
        ' Count is written after the blanking loop, which never touches Count, so element 0 keeps
        ' it.
        UnitsInfo(0).Count = M
        For Each dr As DataRow In dt.Rows
            Dim ID As Integer = Get_Integer(dr, "fUnitID")
            ' Rows with an ID of 0 or less are skipped, which keeps element 0 as the header.
            If ID > 0 Then
                With UnitsInfo(ID)
                    .UnitID = ID
                    .Description = Get_Text(dr, "fDescription")
                    .BaseUnit = Get_Text(dr, "fBaseUnit")
                    .BaseMin = Get_Double(dr, "fBaseMin")
                    .BaseMax = Get_Double(dr, "fBaseMax")
                    .BasePrecision = Get_Integer(dr, "fBasePrecision")
                    .Rounding = Get_Integer(dr, "fRounding")
                    .SIUnit = Get_Text(dr, "fSIUnit")
                    .SIPrecision = Get_Integer(dr, "fSIPrecision")
                    .SIConversion = Get_Double(dr, "fSIConversion")
                    .USUnit = Get_Text(dr, "fUSUnit")
                    .USPrecision = Get_Integer(dr, "fUSPrecision")
                    .USSoftConversion = Get_Double(dr, "fUSSoftConversion")
                    .USHardConversion = Get_Double(dr, "fUSHardConversion")
                End With
            End If
        Next
    End Sub

    Private Sub Load_Lists()
        Dim dt As DataTable = ds.Tables("tLists")
        Dim M As Integer = Max_ID(dt, "fListID")
        ReDim ListInfo(M)
        For i As Integer = 0 To M
            ListInfo(i).List = ""
        Next
        ' Unlike the other ID-indexed arrays, the list header keeps the largest ID in ID; each
        ' list's Count field holds that list's own fCount.
        ListInfo(0).ID = M
        For Each dr As DataRow In dt.Rows
            Dim ID As Integer = Get_Integer(dr, "fListID")
            If ID > 0 Then
                ListInfo(ID).ID = ID
                ListInfo(ID).List = Get_Text(dr, "fList")
                ListInfo(ID).Count = Get_Integer(dr, "fCount")
            End If
        Next
    End Sub

    ''' <summary>
    ''' InputInfo(FormID, n): n counts the rows of each form in fID order. The array keeps its
    ''' declared bounds.
    ''' </summary>
    Private Sub Load_Input()
        ' Clearing sets every element back to its type's defaults, including the per-form counters
        ' in column 0, so a reload numbers each form from 1 again.
        Array.Clear(InputInfo, 0, InputInfo.Length)
        For Each dr As DataRow In ds.Tables("tInput").Rows
            Dim FormID As Integer = Get_Integer(dr, "fFormID")
            ' Column 0 of each form holds its running row count, and the new row goes at that
            ' count. Three rows for FormID 9 give InputInfo(9,1..3) with InputInfo(9,0).Count = 3.
            ' A FormID or row count beyond the declared bounds throws, and the Catch above records
            ' it as a crash.
            Dim n As Integer = InputInfo(FormID, 0).Count + 1
            InputInfo(FormID, 0).Count = n
            With InputInfo(FormID, n)
                .Level = Get_Integer(dr, "fLevel")
                .ArrayRef = Get_Integer(dr, "fArrayRef")
                .VarID1 = Get_Integer(dr, "fVarID1")
                .VarID2 = Get_Integer(dr, "fVarID2")
                .VarID3 = Get_Integer(dr, "fVarID3")
                .VarID4 = Get_Integer(dr, "fVarID4")
                .VarID5 = Get_Integer(dr, "fVarID5")
                .VarID6 = Get_Integer(dr, "fVarID6")
                .VarID7 = Get_Integer(dr, "fVarID7")
                .VarID8 = Get_Integer(dr, "fVarID8")
            End With
        Next
    End Sub

    Private Sub Load_Output()
        ' The same counter scheme as Load_Input applies: OutputInfo(FormID, 0).Count is reset
        ' here, then incremented per row in fID order.
        Array.Clear(OutputInfo, 0, OutputInfo.Length)
        For Each dr As DataRow In ds.Tables("tOutput").Rows
            Dim FormID As Integer = Get_Integer(dr, "fFormID")
            Dim n As Integer = OutputInfo(FormID, 0).Count + 1
            OutputInfo(FormID, 0).Count = n
            With OutputInfo(FormID, n)
                .Row = Get_Integer(dr, "fRow")
                .Col1 = Get_Integer(dr, "fCol1")
                .Col2 = Get_Integer(dr, "fCol2")
                .VarID = Get_Integer(dr, "fVarID")
                .ResultID = Get_Integer(dr, "fResultID")
                .UnitID = Get_Integer(dr, "fUnitID")
                .Text = Get_Text(dr, "fText")
                .Style = Get_Integer(dr, "fStyle")
            End With
        Next
    End Sub

    ''' <summary>
    ''' ToolButtonInfo(ButtonID), so the index is the button key; element 0 holds the count.
    ''' </summary>
    Private Sub Load_Toolbar()
        Dim dt As DataTable = ds.Tables("tToolbar")
        ' Toolbar buttons are indexed by fButtonID. Gaps between IDs stay as blank, disabled and
        ' hidden records, because the Boolean fields keep their default of False.
        Dim M As Integer = Max_ID(dt, "fButtonID")
        ReDim ToolButtonInfo(M)
        For i As Integer = 0 To M
            ToolButtonInfo(i).Text = ""
            ToolButtonInfo(i).Name = ""
            ToolButtonInfo(i).Mode = ""
            ToolButtonInfo(i).ToolTipText = ""
        Next
        ToolButtonInfo(0).Count = M
        ' If two rows share a button ID, the later one overwrites the earlier in the same slot.
        For Each dr As DataRow In dt.Rows
            Dim ID As Integer = Get_Integer(dr, "fButtonID")
            If ID > 0 Then
                With ToolButtonInfo(ID)
                    .ID = ID
                    .Rank = Get_Integer(dr, "fRank")
                    .ToolbarID = Get_Integer(dr, "fToolbarID")
                    .Style = Get_Integer(dr, "fStyle")
                    .Text = Get_Text(dr, "fText")
                    .Name = Get_Text(dr, "fName")
                    .ImageID = Get_Integer(dr, "fImageID")
                    .Mode = Get_Text(dr, "fMode")
                    .ToolTipText = Get_Text(dr, "fToolTipText")
                    .Enabled = Get_Boolean(dr, "fEnabled")
                    .Checked = Get_Boolean(dr, "fChecked")
                    .Visible = Get_Boolean(dr, "fVisible")
                End With
            End If
        Next
    End Sub

    ''' <summary>
    ''' MenuInfo(MenuID), so the index is the menu key; element 0 holds the count.
    ''' </summary>
    Private Sub Load_Menu()
        Dim dt As DataTable = ds.Tables("tMenu")
        ' Menu items are indexed by fMenuID in the same way. Level and Rank are only stored here;
        ' they decide nothing about the array's order.
        Dim M As Integer = Max_ID(dt, "fMenuID")
        ReDim MenuInfo(M)
        For i As Integer = 0 To M
            MenuInfo(i).Text = ""
            MenuInfo(i).Name = ""
            MenuInfo(i).Mode = ""
            MenuInfo(i).ToolTipText = ""
            MenuInfo(i).ShortCutText = ""
        Next
        MenuInfo(0).Count = M
        For Each dr As DataRow In dt.Rows
            Dim ID As Integer = Get_Integer(dr, "fMenuID")
            If ID > 0 Then
                With MenuInfo(ID)
                    .ID = ID
                    .Rank = Get_Integer(dr, "fRank")
                    .Level = Get_Integer(dr, "fLevel")
                    .Style = Get_Integer(dr, "fStyle")
                    .Text = Get_Text(dr, "fText")
                    .Name = Get_Text(dr, "fName")
                    .ImageID = Get_Integer(dr, "fImageID")
                    .Mode = Get_Text(dr, "fMode")
                    .ToolTipText = Get_Text(dr, "fToolTipText")
                    .Enabled = Get_Boolean(dr, "fEnabled")
                    .Checked = Get_Boolean(dr, "fChecked")
                    ' The shortcut is kept twice: the numeric code from fShortCutCode and the
                    ' display text from fShortCutText. The two are read independently and are
                    ' never checked against each other.
                    .ShortCutCode = Get_Integer(dr, "fShortCutCode")
                    .ShortCutText = Get_Text(dr, "fShortCutText")
                    .Visible = Get_Boolean(dr, "fVisible")
                End With
            End If
        Next
    End Sub

#End Region

End Class
