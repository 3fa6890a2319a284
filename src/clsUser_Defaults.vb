''' <summary>
''' The user defaults database (dataset 0 of cVariables), a trimmed sibling of clsUser_Data. It
''' holds the four value tables only: no tree. Its edits never touch the project's Save_Marker or
''' Result_Marker, and a missing row reads as the variable's DefValue from Application Data. The
''' recent-projects list lives here too, so resetting the defaults clears it.
''' </summary>
Public Class clsUser_Defaults

    ''' <summary>
    ''' Variable holding the recent-projects list in group 1, ArrayID 1 to Recent_Max, most recent
    ''' first and "" for an unused slot.
    ''' </summary>
    Friend Const kRecent_Project As Integer = 58
    Friend Const Recent_Max As Integer = 10

    Private cb As OleDb.OleDbCommandBuilder
    Private ds As New DataSet("User_Defaults")
    Private nTable As Integer
    ''' <summary>
    ''' Indexed 1 to nTable in the order of Table_Name, which is the VarType order of Get_TableID.
    ''' </summary>
    Private da() As OleDb.OleDbDataAdapter
    Private Table_Name() As String
    ''' <summary>
    ''' Highest fID loaded or assigned per table; a new row gets the next one.
    ''' </summary>
    Private Table_NextID() As Integer

#Region "Dataset"

    Friend Function Initialize_Dataset(ByVal DatabasePath As String) As Boolean
        AppLog.Add("...Initialize_Dataset(" & ds.DataSetName & ")...")
        AppLog.Add("......" & DatabasePath)
        Initialize_Dataset = True

        nTable = 4
        ReDim Table_Name(nTable)
        Table_Name(1) = "tData_Int32"
        Table_Name(2) = "tData_Double"
        Table_Name(3) = "tData_String"
        Table_Name(4) = "tData_Memo"

        Dim ConnectionString As String = ""
        ConnectionString = ConnectionString & "Provider=Microsoft.Jet.OLEDB.4.0;"
        ConnectionString = ConnectionString & "Persist Security Info=False;"
        ConnectionString &= "Data Source=" & DatabasePath & ";"

        Dim conn As New OleDb.OleDbConnection(ConnectionString)
        Try
            ' A reload starts from an empty dataset, not on top of the old rows.
            ds.Tables.Clear()
            ReDim da(nTable)
            For i As Integer = 1 To nTable
                da(i) = New OleDb.OleDbDataAdapter
                da(i).SelectCommand = New OleDb.OleDbCommand("SELECT * FROM " & Table_Name(i) & " ORDER BY fID", conn)
                da(i).MissingSchemaAction = MissingSchemaAction.AddWithKey
                da(i).Fill(ds, Table_Name(i))
                cb = New OleDb.OleDbCommandBuilder(da(i))
            Next

            ReDim Table_NextID(nTable)
            For i As Integer = 1 To nTable
                Dim obj As Object = ds.Tables(Table_Name(i)).Compute("Max(fID)", "")
                If Not IsDBNull(obj) Then Table_NextID(i) = CType(obj, Integer)
            Next

        Catch ex As Exception
            Crash = True
            Initialize_Dataset = False
            AppLog.Add("")
            AppLog.Add("=================================================")
            AppLog.Add("...Error in Initialize_Dataset()...")
            AppLog.Add("...Dataset: " & ds.DataSetName)
            AppLog.Add("...DatabasePath: " & DatabasePath)
            AppLog.Add("...Exception: " & ex.Message)
            AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")
            AppLog.Add("=================================================")
        End Try
    End Function

    ''' <summary>
    ''' Writes every table's pending changes into the defaults file. The project's Save_Marker is
    ''' left alone.
    ''' </summary>
    Friend Function Update_Disconnected_Dataset() As Boolean
        AppLog.Add("...Update_Disconnected_Dataset(" & ds.DataSetName & ")")
        Update_Disconnected_Dataset = True

        Dim TableName As String = ""
        Try
            For i As Integer = 1 To nTable
                TableName = Table_Name(i)
                da(i).Update(ds, Table_Name(i))
            Next
        Catch ex As Exception
            AppLog.Add("...Error in Update_Disconnected_Dataset()...")
            AppLog.Add("...DataSetName: " & ds.DataSetName)
            AppLog.Add("...TableName: " & TableName)
            AppLog.Add("...Exception: " & ex.Message)
            Update_Disconnected_Dataset = False
        End Try
    End Function

#End Region

#Region "Values"

    ''' <summary>
    ''' Maps a variable's VarType (1 to 4) to the value table's index and name; 0 for any other.
    ''' </summary>
    Private Function Get_TableID(ByVal VarID As Integer, ByRef TableName As String) As Integer
        Select Case VariableInfo(RevVarID(VarID)).VarType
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
    ''' Inserts or updates one default keyed by variable, group and index, in memory only. A
    ''' VarType outside 1 to 4 writes nothing and returns True, as in clsUser_Data.
    ''' </summary>
    Friend Function Set_Data_To_tData(ByVal Value As Object, ByVal VarID As Integer, ByVal GroupID As Integer, ByVal ArrayID As Integer) As Boolean
        Set_Data_To_tData = True
        Try
            Dim tVarID As Integer = RevVarID(VarID)
            Dim VarType As Integer = VariableInfo(tVarID).VarType
            Dim TableName As String = ""
            Dim TableID As Integer = Get_TableID(VarID, TableName)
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

            Dim RowFilter As String = "fVarID = " & VarID.ToString & " AND fGroupID = " & GroupID.ToString & " AND fArrayID = " & ArrayID.ToString
            Dim drs() As DataRow = ds.Tables(TableName).Select(RowFilter)
            If drs.Count > 0 Then
                drs(0).Item("fValue") = Value
            Else
                Table_NextID(TableID) += 1
                Dim dr As DataRow = ds.Tables(TableName).NewRow
                dr.Item("fID") = Table_NextID(TableID)
                dr.Item("fVarID") = VarID
                dr.Item("fGroupID") = GroupID
                dr.Item("fArrayID") = ArrayID
                dr.Item("fName") = VariableInfo(tVarID).Name & ""
                dr.Item("fValue") = Value
                ds.Tables(TableName).Rows.Add(dr)
            End If

        Catch ex As Exception
            AppLog.Add("Error in Set_Data_To_tData()...")
            AppLog.Add("...fVarID: " & VarID.ToString)
            AppLog.Add("...fGroupID: " & GroupID.ToString)
            AppLog.Add("...fArrayID: " & ArrayID.ToString)
            AppLog.Add("...Dataset: " & ds.DataSetName)
            AppLog.Add("...Exception: " & ex.Message)
            Set_Data_To_tData = False
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored default as a String, or the variable's DefValue from Application Data
    ''' when no row exists (nothing is written back). On any exception it returns "NULL".
    ''' </summary>
    Friend Function Get_Data_From_tData(ByVal fVarID As Integer, ByVal fGroupID As Integer, ByVal fArrayID As Integer) As String
        Dim obj As Object
        Try
            Dim TableName As String = ""
            Get_TableID(fVarID, TableName)
            Dim RowFilter As String = "fVarID = " & fVarID.ToString & " AND fGroupID = " & fGroupID.ToString & " AND fArrayID = " & fArrayID.ToString
            Dim drs() As DataRow = ds.Tables(TableName).Select(RowFilter)
            If drs.Count > 0 Then
                obj = drs(0).Item("fValue")
            Else
                obj = VariableInfo(RevVarID(fVarID)).DefValue
            End If
        Catch ex As Exception
            obj = "NULL"
            AppLog.Add("Error in Get_Data_From_tData(" & ds.DataSetName & ")...")
            AppLog.Add("...fVarID: " & fVarID.ToString)
            AppLog.Add("...fGroupID: " & fGroupID.ToString)
            AppLog.Add("...fArrayID: " & fArrayID.ToString)
            AppLog.Add("...Exception: " & ex.Message)
        End Try
        Get_Data_From_tData = CType(obj, String)
    End Function

#End Region

#Region "Recent projects"

    ''' <summary>
    ''' The recent projects, most recent first, without empty slots.
    ''' </summary>
    Friend Function Get_Recent_Projects() As String()
        Dim List As New ArrayList
        For i As Integer = 1 To Recent_Max
            Dim Path As String = Get_Data_From_tData(kRecent_Project, 1, i)
            If Len(Path) > 0 AndAlso Path <> "NULL" Then List.Add(Path)
        Next
        Return List.ToArray(GetType(String))
    End Function

    ''' <summary>
    ''' Puts FilePath at the top of the recent-projects list, dropping an older entry of the same
    ''' path (compared exactly: Linux paths are case-sensitive) and the oldest beyond Recent_Max.
    ''' </summary>
    Friend Sub Add_Recent_Projects(ByVal FilePath As String)
        If Len(FilePath) < 1 Then Exit Sub
        Dim List As New ArrayList
        List.Add(FilePath)
        For Each Path As String In Get_Recent_Projects()
            If Not String.Equals(Path, FilePath, StringComparison.Ordinal) Then List.Add(Path)
        Next
        For i As Integer = 1 To Recent_Max
            If i > List.Count Then List.Add("")
            Set_Data_To_tData(List(i - 1), kRecent_Project, 1, i)
        Next
    End Sub

#End Region

End Class
