''' <summary>
''' Checks the four databases and installs them at start-up. The index of every database is the
''' one used by the DB_ arrays in xDeclare: 0 Application Data, 1 User Defaults, 2 User Data,
''' 3 User Results.
''' </summary>
Public Class clsDatabase

#Region "Validation"

    ''' <summary>
    ''' Returns the format version a database file holds in variable 3 (group 1, array 0) of
    ''' tData_String. 0 means the file does not exist, -2 that it cannot be read as a database and
    ''' -1 that it holds no usable version. A version outside DB_Min_Version..DB_Max_Version of
    ''' DB_ID comes back negated, so Abs gives it back: -1000 for a version 1000 file. It reads the
    ''' file directly and needs neither Application Data nor cUser_Data.
    ''' </summary>
    Friend Function Validate_Database(ByVal DB_ID As Integer, ByVal FilePath As String) As Integer
        AppLog.Add("...Validate_Database(" & DB_ID.ToString & ")...")
        AppLog.Add("......" & FilePath)

        If Not IO.File.Exists(FilePath) Then Return 0

        Dim tmpDataSet As New DataSet("Validate")
        Try
            Dim ConnectionString As String = ""
            ConnectionString = ConnectionString & "Provider=Microsoft.Jet.OLEDB.4.0;"
            ConnectionString = ConnectionString & "Persist Security Info=False;"
            ConnectionString &= "Data Source=" & FilePath & ";"
            Dim conn As New OleDb.OleDbConnection(ConnectionString)
            Dim da As New OleDb.OleDbDataAdapter
            da.SelectCommand = New OleDb.OleDbCommand("SELECT * FROM tData_String ORDER BY fID", conn)
            da.MissingSchemaAction = MissingSchemaAction.AddWithKey
            da.Fill(tmpDataSet, "tData_String")
        Catch ex As Exception
            AppLog.Add("...Unreadable database: " & ex.Message)
            Return -2
        End Try

        Dim Version As Integer
        Try
            Dim drs() As DataRow = tmpDataSet.Tables("tData_String").Select("fVarID = 3 AND fGroupID = 1 AND fArrayID = 0")
            If drs.Length < 1 Then Return -1
            Dim Value As String = Trim(CStr(drs(0).Item("fValue")))
            If Not IsNumeric(Value) Then Return -1
            Version = CInt(Value)
            If Version <> CDbl(Value) Then Return -1
        Catch ex As Exception
            AppLog.Add("...No version: " & ex.Message)
            Return -1
        End Try

        AppLog.Add("......Version: " & Version.ToString)
        If Version < DB_Min_Version(DB_ID) Or Version > DB_Max_Version(DB_ID) Then Return -Math.Abs(Version)
        Return Version
    End Function

#End Region

#Region "Start-up"

    ''' <summary>
    ''' Prepares the databases at start-up. It sets Local_Folder to the per-user folder (or to
    ''' Folder when one is given) and creates it. For each database it validates the working copy
    ''' there and copies the factory file over it when the copy is missing or refused, and always
    ''' when DB_Reset_File says so. It then sets Application_Data_Path, User_Defaults_Path and
    ''' User_Results_Path and loads Application Data, the user defaults and the results database.
    ''' The project template (User Data) is only installed; Reset_Project_File opens a copy of it
    ''' later. A failure sets Crash, is logged and returns False.
    ''' </summary>
    Friend Function Initialize_Databases(Optional ByVal Folder As String = "") As Boolean
        AppLog.Add("...Initialize_Databases()...")
        Dim DB_ID As Integer
        Try
            If Len(Folder) < 1 Then
                Folder = My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), DB_App_Name)
            End If
            IO.Directory.CreateDirectory(Folder)
            Local_Folder = Folder
            AppLog.Add("...Local_Folder: " & Local_Folder)

            For DB_ID = 0 To 3
                Dim Target As String = My.Computer.FileSystem.CombinePath(Local_Folder, DB_File_Name(DB_ID))
                Dim Install As Boolean = DB_Reset_File(DB_ID)
                If Not Install Then Install = Validate_Database(DB_ID, Target) <= 0
                If Install Then
                    Dim Source As String = My.Computer.FileSystem.CombinePath(Program_Folder, "Data/" & DB_File_Name(DB_ID))
                    AppLog.Add("...Installing " & Source)
                    If Len(cFile_Action.Make_File_Copy(Source, Target, 1000)) < 1 Then
                        Throw New Exception("Can't copy " & Source & " to " & Target)
                    End If
                    If Validate_Database(DB_ID, Target) <= 0 Then
                        Throw New Exception("The factory file " & Source & " is not a valid " & DB_Name(DB_ID) & " database")
                    End If
                End If
            Next

            Application_Data_Path = My.Computer.FileSystem.CombinePath(Local_Folder, DB_File_Name(0))
            User_Defaults_Path = My.Computer.FileSystem.CombinePath(Local_Folder, DB_File_Name(1))
            User_Results_Path = My.Computer.FileSystem.CombinePath(Local_Folder, DB_File_Name(3))

            If Not cApplication_Data.Initialize_Application_Data(Application_Data_Path) Then
                Throw New Exception("Can't load " & Application_Data_Path)
            End If
            If Not cUser_Defaults.Initialize_Dataset(User_Defaults_Path) Then
                Throw New Exception("Can't load " & User_Defaults_Path)
            End If
            ' The results class reports a failure only through Crash.
            cUser_Results.Initialize_Dataset(User_Results_Path)
            If Crash Then Throw New Exception("Can't load " & User_Results_Path)

        Catch ex As Exception
            Crash = True
            AppLog.Add("")
            AppLog.Add("=================================================")
            AppLog.Add("...Error in Initialize_Databases()...")
            AppLog.Add("...Exception: " & ex.Message)
            AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")
            AppLog.Add("=================================================")
            Return False
        End Try

        Return True
    End Function

#End Region

End Class
