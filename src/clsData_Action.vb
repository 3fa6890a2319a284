Option Explicit On

Imports System.IO
Imports System.Xml
Imports System.Math
Imports System.Text
Imports System.Globalization

''' <summary>
''' Carries out the project-level commands: opening, saving, importing and exporting project files,
''' and adding, copying, pasting and deleting the grouped data sets shown in the tree. Every path
''' works on the shared cUser_Data dataset and on the TreeInfo and LayerInfo arrays kept by
''' frmTreeGrid. cUser_Data is replaced with a new clsUser_Data instance whenever a different file
''' becomes the working copy. User_Data_Path holds the file the project was opened from or saved to,
''' and stays empty for a new project, which is what turns a plain save into Save As.
''' </summary>
Public Class clsData_Action

    ''' <summary>
    ''' One copy-buffer entry: the copied node's form name, tree text and GroupID. Only the group
    ''' reference is kept, so Paste_Data copies whatever that group contains at paste time, not what
    ''' it held at copy time.
    ''' </summary>
    Structure strCopy
        Dim Topic As String
        Dim Form As String
        Dim GroupID As Integer
        Dim Text As String
    End Structure
    ''' <summary>
    ''' Slots 1 to 4 hold the soil layer, pore pressure, load and excavation buffers, so copying one
    ''' kind never clears another. Slot 0 is never written by Copy_Data and keeps GroupID 0, which
    ''' Paste_Data reports as an empty buffer.
    ''' </summary>
    Private Copy(4) As strCopy

    ''' <summary>
    ''' Routes the open-type actions: opening a project first asks whether to save the current data,
    ''' while an import goes straight to the file dialog. myResult starts as OK and is handed to the
    ''' dialog helper, so the caller gets whatever that helper leaves in it. An empty file name from
    ''' the dialog means nothing is opened or imported, and any other Action value does nothing and
    ''' returns OK.
    ''' </summary>
    Friend Function Open_File(ByVal Action As String) As System.Windows.Forms.DialogResult
        AppLog.Add("")
        AppLog.Add("Open_File()...")
        AppLog.Add("..." & Now)
        AppLog.Add("..." & "Action: " & Action)

        Dim myResult As New System.Windows.Forms.DialogResult
        Dim Proceed As Boolean = True
        Dim Title As String
        Dim FilePath As String

        myResult = System.Windows.Forms.DialogResult.OK
        Proceed = True

        FilePath = ""

        Select Case Action
            Case "Open_Project"
                ' If the user declines at the save question, no dialog is shown and the result
                ' stays OK.
                Proceed = xInterface.Ask_Save_Data_Question("Open Project")
                If Proceed = True Then
                    Title = "Open Project File"
                    FilePath = cFile_Action.Get_Open_File_Name(Title, FilePath, myResult)
                    If Len(FilePath) > 0 Then Open_Project_File(FilePath)
                End If
            Case "Import_File"
                Title = "Import File"
                FilePath = cFile_Action.Get_Open_File_Name(Title, FilePath, myResult)
                If Len(FilePath) > 0 Then Import_EvreNia_Data(FilePath)
        End Select

        Open_File = myResult

    End Function

    ''' <summary>
    ''' Routes the save and export actions to the writer for each format, asking for a target file
    ''' first except for a plain save to the known project path. As in Open_File, myResult starts as
    ''' OK and is passed to the dialog helper, and an empty returned name skips the write.
    ''' </summary>
    Friend Function Save_File(ByVal Action As String) As System.Windows.Forms.DialogResult
        AppLog.Add("")
        AppLog.Add("Save_File()...")
        AppLog.Add("..." & Now)
        AppLog.Add("..." & "Action: " & Action)

        Dim myResult As New System.Windows.Forms.DialogResult
        Dim User_Data_File As String

        myResult = System.Windows.Forms.DialogResult.OK

        User_Data_File = User_Data_Path

        ' A project that has never been saved has an empty User_Data_Path, so a plain save becomes
        ' Save As. This rewrite runs before the demo check, so in demo mode the rewritten action
        ' is still caught by the list below.
        If Action = "Save_Project" AndAlso Len(User_Data_File) < 1 Then
            Action = "Save_Project_As"
        End If

        ' Demo mode sends project saves and the XML input exports to the Disable branch; result,
        ' chart and site plan exports are not in the list and still run.
        If Application_Mode = "DEMO" Then
            Select Case Action
                Case "Save_Project_As", "Save_Project", _
                                    "Export_All", "Export_Soil", "Export_Pore", "Export_Load", "Export_Excv"
                    Action = "Disable"
            End Select
        End If

        Select Case Action
            Case "Save_Project_As"
                ' The current path is offered as the default name. Save_Project_File then chooses
                ' between an in-place update and a copy by comparing the chosen name with the
                ' working file.
                User_Data_File = cFile_Action.Get_Save_File_Name(Action, User_Data_File, myResult)
                If Len(User_Data_File) > 0 Then Save_Project_File(User_Data_File)
                ' A failed save leaves the changes marked unsaved, and the caller is told Cancel.
                If Save_Marker Then myResult = System.Windows.Forms.DialogResult.Cancel
            Case "Save_Project"
                If Len(User_Data_File) > 0 Then Save_Project_File(User_Data_File)
                If Save_Marker Then myResult = System.Windows.Forms.DialogResult.Cancel
            ' Whole-project and single-topic XML exports share one writer, which picks the forms
            ' to include from the Action string.
            Case "Export_All"
                User_Data_File = cFile_Action.Get_Save_File_Name(Action, "", myResult)
                If Len(User_Data_File) > 0 Then Export_Data_To_XMLU(Action, User_Data_File)
            Case "Export_Soil", "Export_Pore", "Export_Load", "Export_Excv"
                User_Data_File = cFile_Action.Get_Save_File_Name(Action, "", myResult)
                If Len(User_Data_File) > 0 Then Export_Data_To_XMLU(Action, User_Data_File)
            Case "Export_All_Results"
                User_Data_File = cFile_Action.Get_Save_File_Name(Action, "", myResult)
                If Len(User_Data_File) > 0 Then Export_Results_To_Excel(Action, User_Data_File)
            Case "Export_Results"
                User_Data_File = cFile_Action.Get_Save_File_Name(Action, "", myResult)
                If Len(User_Data_File) > 0 Then Export_Results_To_Text(Action, User_Data_File)
            ' Chart and site plan exports are written by their own forms; only the file name is
            ' chosen here.
            Case "Export_Chart"
                User_Data_File = cFile_Action.Get_Save_File_Name(Action, "", myResult)
                If Len(User_Data_File) > 0 Then frmChart.Export_Chart(User_Data_File)
            Case "Export_Site_Plan"
                User_Data_File = cFile_Action.Get_Save_File_Name(Action, "", myResult)
                If Len(User_Data_File) > 0 Then frmCad.Export_Site_Plan(User_Data_File)
            Case "Disable"
                Dim User_Message As String = ""
                User_Message = User_Message & "Sorry.  " & _
                            "This feature is not available in " & Application_Mode & " mode.  "
                User_Message = User_Message & "Please visit our website for more information."
                MsgBox(User_Message, MsgBoxStyle.Information, "Feature Disabled")
        End Select

        Save_File = myResult

    End Function

    ''' <summary>
    ''' Starts a fresh project, or opens FilePath when it is not empty. With Confirm set, the user
    ''' must first press OK on a confirmation prompt and the status bar shows progress; without it,
    ''' only the save-current-data question is asked. Nothing changes unless every prompt shown
    ''' allows it.
    ''' </summary>
    Friend Sub New_Project(ByVal FilePath As String, ByVal Confirm As Boolean)
        AppLog.Add("")
        AppLog.Add("New_Project()...")
        AppLog.Add("..." & Now.ToString)

        Dim OKtoContinue As Boolean = True
        Dim TitleString As String

        If Confirm Then
            TitleString = "Create new project?"

            Dim myResult As New MsgBoxResult
            myResult = MsgBox(TitleString, _
                                        MsgBoxStyle.Question + MsgBoxStyle.OkCancel, _
                                        "New Project")
            Select Case myResult
                Case MsgBoxResult.Ok
                    OKtoContinue = True
                Case Else
                    OKtoContinue = False
            End Select
        End If

        ' The save question is skipped when the confirmation was refused, so a Cancel at the first
        ' prompt never leads to a second one.
        If OKtoContinue Then OKtoContinue = xInterface.Ask_Save_Data_Question("New Project")
        AppLog.Add("...Proceed: " & OKtoContinue.ToString)

        If OKtoContinue Then
            If Confirm Then cStatusbar.Start_Progress()
            If Len(FilePath) > 0 Then
                ' Open_Project_File starts and ends its own progress display and refreshes the
                ' interface itself, so no refresh follows here.
                Open_Project_File(FilePath)
            Else
                Reset_Project_File()
                Refresh_Interface()
            End If
        End If

        If Confirm Then cStatusbar.End_Progress()

    End Sub

    ''' <summary>
    ''' Replaces the working dataset with a blank project. The template named by DB_File_Name(2) is
    ''' copied over New_Data_File in Local_Folder, overwriting any earlier new-project copy, and a
    ''' new clsUser_Data is connected to the copy. It is also the recovery path after a failed open
    ''' and before a whole-project import.
    ''' </summary>
    Private Sub Reset_Project_File()
        AppLog.Add("")
        AppLog.Add("...Reset_Project_File()")

        Try
            Dim Template_File As String = My.Computer.FileSystem.CombinePath(Local_Folder, DB_File_Name(2))
            Dim New_File As String = My.Computer.FileSystem.CombinePath(Local_Folder, New_Data_File)

            My.Computer.FileSystem.CopyFile(Template_File, New_File, True)

            ' The old dataset object is dropped before the new one is created, so after a failed
            ' initialize the class holds the new, unconnected instance.
            cUser_Data = Nothing

            cUser_Data = New clsUser_Data
            Dim Success As Boolean
            Success = cUser_Data.Initialize_Dataset(New_File)

            If Not Success Then
                Dim User_Message As String = ""
                User_Message = User_Message & "Error while accessing " & New_File
                User_Message = User_Message & ". Can't open " & New_File & " at this time."
                Throw New Exception(User_Message)
            End If

            Design_Units.Name = cVariables.Get_Base_Variable(10, 1, 0, 0)
            ' An empty User_Data_Path marks the project as never saved, which makes Save_File
            ' switch a plain save to Save As. New_Data_Path tells Save_Project_File which file
            ' holds the working data in that case.
            User_Data_Path = ""
            New_Data_Path = New_File


        Catch ex As Exception
            ' No message box is shown here; the failure is reported only through the Crash flag
            ' and the log. Nothing is rethrown, so the caller goes on to its next step.
            Crash = True

            AppLog.Add("")
            AppLog.Add("=================================================")
            AppLog.Add("...Error in Reset_Project_File()...")
            AppLog.Add("...Exception: " & ex.Message)
            AppLog.Add("!!!CRITICAL ERROR.  APPLICATION WILL TERMINATE!!!")
            AppLog.Add("=================================================")

        End Try

    End Sub

    ''' <summary>
    ''' Writes the working data to FilePath. Before writing, it stamps the dataset with the data
    ''' format version, the user culture, a packed application version and the licence details, so
    ''' every saved file carries them. Saving to the working file itself only writes pending changes
    ''' into it. Saving elsewhere leaves the working file's disk content as it was and makes the new
    ''' file the working copy.
    ''' </summary>
    Private Sub Save_Project_File(ByVal FilePath As String)
        AppLog.Add("...Save_Project_File()...")
        AppLog.Add("...FilePath: " & FilePath)

        cStatusbar.Start_Progress()

        Dim SourcePath, DestinPath As String
        Dim Success As Boolean
        Dim DB_Version As String = DB_Max_Version(2)

        cVariables.Set_Base_Variable(DB_Version, 3, 1, 0, 1)
        cVariables.Set_Base_Variable(User_Culture, 15, 1, 0, 1)

        Dim Release_Version As Integer = 0
        Release_Version = My.Application.Info.Version.Major * 10000
        Release_Version = Release_Version + My.Application.Info.Version.Minor * 1000
        Release_Version = Release_Version + My.Application.Info.Version.Build * 100
        Release_Version = Release_Version + My.Application.Info.Version.Revision
        cVariables.Set_Base_Variable(Release_Version, 5, 1, 0, 1)

        ' Each licence field fills the next array position of base variable 14, positions 1 to 9.
        cVariables.Set_Base_Variable(xLicensing4.cMain.Get_Licence_Info("Network_Setup"), 14, 1, 1, 1)  'Network
        cVariables.Set_Base_Variable(xLicensing4.cMain.Get_Licence_Info("Path"), 14, 1, 2, 1)             'Installation Path
        cVariables.Set_Base_Variable(xLicensing4.cMain.Get_Licence_Info("Serial"), 14, 1, 3, 1)           'Serial
        cVariables.Set_Base_Variable(xLicensing4.cMain.Get_Licence_Info("Company"), 14, 1, 4, 1)           'Company
        cVariables.Set_Base_Variable(xLicensing4.cMain.Get_Licence_Info("Mode"), 14, 1, 5, 1)               'Licensing Mode
        cVariables.Set_Base_Variable(xLicensing4.cMain.Get_Licence_Info("Expiration"), 14, 1, 6, 1)       'Expiration Date
        cVariables.Set_Base_Variable(xLicensing4.cMain.Get_Licence_Info("Seats"), 14, 1, 7, 1)               'Number of Seats
        cVariables.Set_Base_Variable(xLicensing4.cMain.Get_Licence_Info("Registration"), 14, 1, 8, 1)     'Registration Code
        cVariables.Set_Base_Variable(xLicensing4.cMain.Get_Licence_Info("System_Date"), 14, 1, 9, 1)       'System Date (Latest used)

        ' The working file is the saved project if there is one, otherwise the blank copy made by
        ' Reset_Project_File.
        SourcePath = User_Data_Path
        If Len(SourcePath) < 1 Then SourcePath = New_Data_Path
        DestinPath = FilePath

        Try

            ' Paths are compared case-insensitively. A match means the user is saving over the
            ' working file, so pending changes are written straight into it and nothing needs
            ' copying or reconnecting.
            If LCase(SourcePath) = LCase(DestinPath) Then
                Success = cUser_Data.Update_Disconnected_Dataset
                If Not Success Then Throw New Exception("Can't save " & DestinPath)

            Else

                Dim myResult As String = ""

                ' The save-elsewhere sequence runs in five steps: back up the working file to
                ' Temp_Data_File, write pending changes into the working file, and copy that
                ' updated file to the destination. Then it puts the backup back over the working
                ' file and reconnects the dataset to the destination. As a result the edits reach
                ' only the destination, and the file the project came from keeps its earlier
                ' content.
                Dim Temp_File As String = Temp_Data_File
                Temp_File = My.Computer.FileSystem.CombinePath(Local_Folder, Temp_File)
                ' An empty result from Make_File_Copy is treated as failure. Each step turns it
                ' into an exception, so no later step runs.
                myResult = cFile_Action.Make_File_Copy(SourcePath, Temp_File, 1000)
                If Len(myResult) < 1 Then Throw New Exception("Can't create " & Temp_File)

                Success = cUser_Data.Update_Disconnected_Dataset
                If Not Success Then Throw New Exception("Can't update " & SourcePath)

                My.Application.DoEvents()

                myResult = cFile_Action.Make_File_Copy(SourcePath, DestinPath, 1000)
                If Len(myResult) < 1 Then Throw New Exception("Can't create " & DestinPath)

                myResult = cFile_Action.Make_File_Copy(Temp_File, SourcePath, 1000)
                If Len(myResult) < 1 Then Throw New Exception("Can't restore " & SourcePath)

                ' The dataset is rebuilt on the destination, so later saves to the same name take
                ' the in-place branch above.
                cUser_Data = Nothing

                cUser_Data = New clsUser_Data
                Success = cUser_Data.Initialize_Dataset(DestinPath)
                If Not Success Then Throw New Exception("Can't reconnect dataset to " & DestinPath)

                ' User_Data_Path changes only after the reconnect succeeds, so a failure at any
                ' earlier step leaves it naming the previous file.
                User_Data_Path = DestinPath
                cStatusbar.Set_Statusbar_Label(2, cFile_Action.Extract_FileName(User_Data_Path), True)

            End If

            ' Runs for both branches, so an in-place save also moves the file up the
            ' recent-projects list.
            cUser_Defaults.Add_Recent_Projects(FilePath)

        Catch ex As Exception
            cStatusbar.End_Progress()
            Save_Marker = True

            AppLog.Add("Error in Save_Project_File()...")
            AppLog.Add("..." & Now)
            AppLog.Add("...ex.Message: " & ex.Message)

            Dim Message As String = ""
            Message = Message & "Can't save " & DestinPath & ". Please try again."
            Message = Message & vbNewLine & vbNewLine
            Message = Message & "Please send Application.log to " & eMail_Support & " if problem persists."
            MsgBox(Message, MsgBoxStyle.Critical, "Error Saving")

        End Try

        cStatusbar.End_Progress()

    End Sub

    ''' <summary>
    ''' Opens FilePath as the working project. The file's format version decides whether it is
    ''' refused, opened as is, or opened and then converted by Convert_Old_File_Structure. Any
    ''' failure, including a refused format, resets to a blank project, so the views never show a
    ''' half-loaded file. The user then sees the exception text followed by a note that the data was
    ''' reset.
    ''' </summary>
    Private Sub Open_Project_File(ByVal FilePath As String)
        AppLog.Add("...Open_Project_File()...")
        AppLog.Add("...FilePath: " & FilePath)

        Dim Success As Boolean = True
        Dim User_Message As String = ""

        Dim Convert_Notice As String = ""
        cStatusbar.Start_Progress()

        Try
            Success = cFile_Action.Check_If_File_Exsist(FilePath)
            If Not Success Then
                User_Message = "Can't accessed " & FilePath & " at this time."
                Throw New Exception(User_Message)
            End If

            Dim Convert_File As Boolean = False

            ' Validate_Database returns the format version found in the file, or zero or a
            ' negative code as listed in the Case below.
            Dim DB_Version As Integer = _
                    cDatabase.Validate_Database(2, FilePath)

            Select Case DB_Version

                ' A non-positive code always leads to a refusal; the two wordings differ only in
                ' whether newer or older software is suggested.
                Case Is <= 0    '0=Doesn't exist; -1=wrong content; -2=unreadable
                    If Abs(DB_Version) > DB_Max_Version(2) Then
                        User_Message = "Can't recognize the file format. "
                        User_Message = User_Message & "It may have been created using a newer version of " & Title & ".  "
                        User_Message = User_Message & "Try the Import... feature or visit our website "
                        User_Message = User_Message & "for information on the latest available version of " & Title & "."
                    Else
                        User_Message = "Can't recognize the file format. "
                        User_Message = User_Message & "It may have been created using an older version of " & Title & ".  "
                        User_Message = User_Message & "Try the Import... feature or visit our website "
                        User_Message = User_Message & "for information on the latest available version of " & Title & "."
                    End If

                ' An older positive version is accepted and flagged for conversion. Any version
                ' from DB_Max_Version(2) upward matches neither case and opens without conversion
                ' or notice.
                Case Is < DB_Max_Version(2)
                    Convert_Notice = "This file was created using a previous version of " & Title & " "
                    Convert_Notice = Convert_Notice & "and will be updated accordingly. "
                    Convert_Notice = Convert_Notice & "Please make a backup copy before saving if you plan on "
                    Convert_Notice = Convert_Notice & "using it with an older release of " & Title & "."
                    Convert_File = True

            End Select

            ' A non-empty message is the only signal that the format was refused, so in that case
            ' the current dataset is left alone until the handler resets it.
            If Len(User_Message) > 0 Then Throw New Exception(User_Message)

            cUser_Data = Nothing

            cUser_Data = New clsUser_Data
            ' An older file is opened in its old layout first, and the conversion then rewrites
            ' values through that connection. The conversion notice is shown only after the
            ' interface is refreshed and progress has ended.
            Success = cUser_Data.Initialize_Dataset(FilePath)
            If Not Success Then
                User_Message = "Error while accessing " & FilePath
                User_Message = User_Message & ". Can't open " & FilePath & " at this time."
                Throw New Exception(User_Message)
            End If

            If Convert_File Then
                If Not Convert_Old_File_Structure(DB_Version) Then
                    User_Message = "Error UPDATING " & FilePath
                    Throw New Exception(User_Message)
                End If
            End If

            Design_Units.Name = cVariables.Get_Base_Variable(10, 1, 0, 1)
            ' User_Data_Path is set before Refresh_Interface, because the refresh puts that path's
            ' file name into the status bar.
            User_Data_Path = FilePath
            Refresh_Interface()

            cUser_Defaults.Add_Recent_Projects(FilePath)
            cStatusbar.End_Progress()

            If Len(Convert_Notice) > 0 Then MsgBox(Convert_Notice, MsgBoxStyle.Information, "Open Project")

        Catch ex As Exception
            AppLog.Add("...Error in Open_Project_File()...")
            AppLog.Add("...Exception: " & ex.Message)

            ' Reset_Project_File clears User_Data_Path, so after a failed open the status bar
            ' shows no file name and the next save becomes Save As.
            Reset_Project_File()
            Refresh_Interface()

            cStatusbar.End_Progress()

            Dim MyMessage As String

            MyMessage = ex.Message
            MyMessage = MyMessage & Environment.NewLine & Environment.NewLine
            MyMessage = MyMessage & "All project data were reset."

            MsgBox(MyMessage, MsgBoxStyle.Information, "Open Project")

        End Try

    End Sub

    ''' <summary>
    ''' Upgrades data from format version 1 only; for any other version it does nothing and returns
    ''' True. Five text-valued variables, whose IDs are listed in VarIDs, are parsed as numbers,
    ''' written back through Set_Base_Variable under the same VarID and GroupID, and removed from
    ''' tData_String. Success turns False if any store or delete fails, but the loop carries on with
    ''' the remaining values.
    ''' </summary>
    Private Function Convert_Old_File_Structure(ByVal Old_DB_Version As Integer) As Boolean
        Dim Success As Boolean = True

        If Old_DB_Version = 1 Then

            AppLog.Add("...Update_Old_File_Structure()...")
            AppLog.Add("......Old_DB_Version: " & Old_DB_Version.ToString)

            ' The fifth ID is the one whose stored text may be a labelled choice rather than a
            ' bare number, handled by the Index = 4 replacements below.
            Dim VarIDs() As Integer = {143, 525, 526, 604, 702}
            'New=0.5
            'Old=0,5
            'Unexpected symbol: initial
            'Duplicate symbols: 0,00 / 0.00 / 0x00
            Dim Total_Data As Integer
            ' Parsing uses en-US with only a decimal point allowed, so the text must first be
            ' reduced to digits and a single dot. Anything else left over makes Double.Parse
            ' throw, and with no handler here that exception reaches Open_Project_File as a failed
            ' open.
            Dim CultInfo As New CultureInfo("en-US")

            For Index As Integer = 0 To 4
                ' The returned number is used as the count of rows in cUser_Data.Data, which are
                ' read from index 1.
                Total_Data = cUser_Data.Get_All_VarID_Data(VarIDs(Index), "tData_String")
                Dim i As Integer, GroupID As Integer, VarID As Integer, Result As Boolean
                Dim LookAt As String, Dot As Integer, Comma As Integer, Value As Double

                For i = 1 To Total_Data
                    LookAt = cUser_Data.Data(i).Value.ToString
                    ' Initial becomes zero for every variable. For the fifth variable, the three
                    ' labelled choices are also reduced to their leading numbers, for example '0.5
                    ' - Intermediate soils' becomes '0.5'.
                    LookAt = LookAt.Replace("Initial", "0.0")
                    If Index = 4 Then
                        LookAt = LookAt.Replace("0.0 - Peat, clay, and silt", "0.0")
                        LookAt = LookAt.Replace("0.5 - Intermediate soils", "0.5")
                        LookAt = LookAt.Replace("1.0 - Elastic response soils", "1.0")
                    End If

                    ' Spaces are removed first so they cannot shift the separator positions found
                    ' next.
                    LookAt = LookAt.Replace(" ", "")
                    Dot = LookAt.IndexOf(".")
                    Comma = LookAt.IndexOf(",")
                    ' Whichever separator comes last is taken as the decimal mark. '1.234,5' has
                    ' Dot 1 and Comma 5, so dots are dropped and the comma becomes a dot, giving
                    ' 1234.5. '1,234.5' has Comma 1 and Dot 5, so commas are dropped, also giving
                    ' 1234.5. '0,5' has no dot (Dot = -1) and becomes 0.5.
                    If Comma > Dot Then
                        LookAt = LookAt.Replace(".", "")
                        LookAt = LookAt.Replace(",", ".")
                    Else
                        LookAt = LookAt.Replace(",", "")
                    End If
                    Value = Double.Parse(LookAt, NumberStyles.AllowDecimalPoint, CultInfo)

                    VarID = cUser_Data.Data(i).VarID
                    GroupID = cUser_Data.Data(i).GroupID
                    Result = cVariables.Set_Base_Variable(Value, VarID, GroupID, 0, 1)
                    If Not Result Then Success = False

                    Result = cUser_Data.Delete_Data_By_VarID(VarID, "tData_String")
                    If Not Result Then Success = False
                Next i

            Next Index

        End If

        Convert_Old_File_Structure = Success

    End Function

    ''' <summary>
    ''' Imports another file into the project. The first fields of the file are read to build a
    ''' header of the form 'application, kind of data'. The header chooses the importer and whether
    ''' the data replaces the whole project or is merged into the current one. Whole-project imports
    ''' ask for a new project and reset first, partial imports ask whether to append or overwrite,
    ''' and unrecognised headers end with a message and no change.
    ''' </summary>
    Private Sub Import_EvreNia_Data(ByVal FilePath As String)
        AppLog.Add("...Import_Data_File()...")
        AppLog.Add("......FilePath: " & FilePath)

        Dim Proceed As Boolean
        Dim Append As Boolean
        Dim New_Project_Import As Boolean
        Dim Fields(4) As String
        Dim Header, Software, Title As String

        Header = ""
        Title = ""
        Software = ""

        Try
            ' File number 1 is closed first in case an earlier read left it open. Input reads
            ' comma- or line-delimited fields, so Fields(1) to Fields(4) each hold one field,
            ' and index 0 is unused.
            FileClose(1)
            FileOpen(1, FilePath, OpenMode.Input)
            For Index As Integer = 1 To 4
                Input(1, Fields(Index))
                Fields(Index) = Trim(Fields(Index))
            Next Index
            FileClose(1)

            ' For an XML file, field 1 is the declaration, field 2 the opening DATA tag, and
            ' fields 3 and 4 the Title and Application elements. This is the order and
            ' one-per-line layout that Export_Data_To_XMLU writes with Indent on. Stripping the
            ' tags and joining gives the header; for example, Application 'X' and Title 'Soil
            ' Data' give 'X, Soil Data'.
            If InStr(UCase(Fields(1)), "XML VERSION") > 0 Then
                Title = Fields(3)
                Title = Title.Replace("<Title>", "")
                Title = Title.Replace("</Title>", "")
                Software = Fields(4)
                Software = Software.Replace("<Application>", "")
                Software = Software.Replace("</Application>", "")
                ' One older application name is rewritten to the current one so its files match
                ' the same header cases.
                If Software = "UniSoil 1.0" Then Software = "UniSettle 4.0"

                Header = Software & ", " & Title
            Else
                ' Files that are not XML carry the header as their first field.
                Header = Fields(1)
            End If

        Catch ex As Exception
            FileClose(1)
            ' An unreadable file gets a header that no case matches, so it ends at the format
            ' message below.
            Header = "Format Not Supported"
        End Try

        New_Project_Import = False
        Proceed = False
        Dim Import_Format As Boolean = True
        Dim TypeOfData As String = ""
        Append = False

        Dim User_Message As String
        Dim myResult As MsgBoxResult
        Dim ImportLoad_Title As String

        ' Matching is on the lower-cased header. 'All data' headers set New_Project_Import and
        ' load into a fresh project; the other headers set Proceed and merge into the open
        ' project.
        Select Case LCase(Header)
            Case "unisettle 3.3, all data"
                TypeOfData = "UniSettle 3.3 data"
                New_Project_Import = True
                Proceed = False
            Case "unisettle 3.3, soil data"
                TypeOfData = "soil and pore pressure data"
                New_Project_Import = False
                Proceed = True
            Case "unisettle 3.3, loading data"
                TypeOfData = "load and excavation data"
                New_Project_Import = False
                Proceed = True
            Case "unisettle 4.0, all data", "unipile 5.0, all data"
                TypeOfData = "EvreNia data"
                New_Project_Import = True
                Proceed = False
            Case "unisettle 4.0, soil data", "unipile 5.0, soil data"
                TypeOfData = "soil data"
                New_Project_Import = False
                Proceed = True
            Case "unisettle 4.0, pore pressure", "unipile 5.0, pore pressure"
                TypeOfData = "pore pressure data"
                New_Project_Import = False
                Proceed = True
            Case "unisettle 4.0, load data"
                TypeOfData = "load data"
                New_Project_Import = False
                Proceed = True
            Case "unisettle 4.0, excavation data"
                TypeOfData = "excavation data"
                New_Project_Import = False
                Proceed = True
            Case "unipile 5.0, load and excavation data"
                TypeOfData = "load and excavation data"
                New_Project_Import = False
                Proceed = True
            Case Else
                Import_Format = False
        End Select

        If Not Import_Format Then
            User_Message = ""
            User_Message = User_Message & _
                        "Format not supported.  Can't import " & FilePath & " at this time."
            MsgBox(User_Message, MsgBoxStyle.Information, _
                            "Can't Import")
            Exit Sub
        End If

        ' Only Yes continues, and only if the user also clears the save-current-data question. The
        ' reset happens before the import, so the whole-project importers write into a blank
        ' project.
        If New_Project_Import Then
            ImportLoad_Title = "Import " & TypeOfData & " into a new project?"
            myResult = MsgBox(ImportLoad_Title, _
                            MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question, _
                            "Import")
            If myResult = MsgBoxResult.No Then Import_Format = False
            If myResult = MsgBoxResult.Cancel Then Import_Format = False

            If Import_Format Then Import_Format = xInterface.Ask_Save_Data_Question("Import")

            If Import_Format Then
                Reset_Project_File()
                Refresh_Interface()
            End If
        End If

        If Not Import_Format Then Exit Sub

        ' frmMessage returns the word of the chosen button: 'Append' sets Append and 'Cancel'
        ' stops. Any other answer leaves Append False, which is the overwrite choice offered by
        ' the form.
        If Proceed Then
            Dim Inquiry As String = ""
            Inquiry = Inquiry & _
                        "Import " & TypeOfData & " into existing project?"
            Dim myAnswer As String = frmMessage.Display_Form(Inquiry, _
                                            "Append_Overwrite_Cancel", "Import")
            If myAnswer = "Append" Then Append = True
            If myAnswer = "Cancel" Then Import_Format = False
        End If

        If Import_Format Then
            cStatusbar.Start_Progress()

            ' Four empty messages are the default, so a header family that no importer below
            ' handles still gives the message loop an array to walk.
            Dim Empty(3) As String
            Empty(0) = ""
            Empty(1) = ""
            Empty(2) = ""
            Empty(3) = ""

            Dim myMessage() As String = Empty
            Dim Import As New clsImport

            ' The header family picks the importer. The older-format whole-project importer takes
            ' no Append flag because the project was reset just before it runs.
            If LCase(Header).Contains("unisettle 4.0") Then
                myMessage = Import.UniSettle_4_0_XMLU_Data(FilePath, Append)
            End If

            If LCase(Header).Contains("unisettle 3.3") Then
                Select Case LCase(Header)
                    Case "unisettle 3.3, all data"
                        myMessage = Import.Unisettle_3_3_All_Data(FilePath)
                    Case "unisettle 3.3, soil data"
                        myMessage = Import.Unisettle_3_3_Soil_Data(FilePath, -1, Append)
                    Case "unisettle 3.3, loading data"
                        myMessage = Import.Unisettle_3_3_Load_Data(FilePath, -1, Append)
                End Select
            End If

            If LCase(Header).Contains("unipile 5.0") Then
                myMessage = Import.UniPile_5_0_XMLU_Data(FilePath, Append)
            End If

            ' The tree array is rebuilt before Refresh_Interface so the refresh sees the imported
            ' groups. Refresh_Interface clears Save_Marker, so it is set again afterwards to mark
            ' the imported data as unsaved.
            frmTreeGrid.Update_TreeInfo_Array()
            Refresh_Interface()
            Save_Marker = True
            Result_Marker = True

            frmTreeGrid.Select_Node(0)
            cStatusbar.End_Progress()

            Dim All_Empty As Boolean = True
            ' Messages start at index 1, so entry 0 of the importer's array is never shown. Each
            ' non-empty entry gets its own box, and the done sound plays only when there were
            ' none.
            For Index As Integer = 1 To UBound(myMessage)
                If Len(myMessage(Index)) > 0 Then
                    MsgBox(myMessage(Index), MsgBoxStyle.Information, "Import")
                    All_Empty = False
                End If
            Next Index
            If All_Empty Then Play_Sound_File("Done")

        End If

    End Sub

    ''' <summary>
    ''' Writes project inputs to an XML file that the import routine of this class can read back.
    ''' Action selects a range of FormArray, either all eight forms or a single topic. Every tree
    ''' group of each selected form is written as a GROUPS element holding one VARIABLES element per
    ''' data row. Units comes from base variable 10, read with the same arguments Open_Project_File
    ''' uses for Design_Units.Name.
    ''' </summary>
    Private Sub Export_Data_To_XMLU(ByVal Action As String, ByVal FilePath As String)
        Dim Software, FileType, Version, Units As String
        Software = "UniSettle 4.0"

        FileType = "Unknown"
        Version = "4.0"
        Units = "SI"

        Dim Initial_Form As Integer = 1
        Dim Final_Form As Integer = 1
        Dim FormArray(8) As String
        FormArray(1) = "frmInfo" : FormArray(2) = "frmSettings"
        FormArray(3) = "frmLayer" : FormArray(4) = "frmPore"
        FormArray(5) = "frmLoad" : FormArray(6) = "frmExcv"
        FormArray(7) = "frmMeshXY" : FormArray(8) = "frmMeshZ"

        ' An unknown Action keeps FileType 'Unknown' and the default range 1 to 1, so only frmInfo
        ' groups would be written.
        Select Case Action
            Case "Export_All"
                FileType = "All Data"
                Initial_Form = 1
                Final_Form = 8
            Case "Export_Soil"
                FileType = "Soil Data"
                Initial_Form = 3
                Final_Form = 3
            Case "Export_Pore"
                FileType = "Pore Pressure"
                Initial_Form = 4
                Final_Form = 4
            Case "Export_Load"
                FileType = "Load Data"
                Initial_Form = 5
                Final_Form = 5
            Case "Export_Excv"
                FileType = "Excavation Data"
                Initial_Form = 6
                Final_Form = 6
        End Select

        cStatusbar.Start_Progress()
        ' TreeInfo is rebuilt first so the group list matches the current tree. TreeInfo(0).Count
        ' holds the number of entries, which run from index 1.
        frmTreeGrid.Update_TreeInfo_Array()
        Units = cVariables.Get_Base_Variable(10, 1, 0, 1)

        Try
            Dim settings As New System.Xml.XmlWriterSettings
            settings.Indent = True
            settings.CheckCharacters = True
            settings.Encoding = System.Text.Encoding.UTF8
            settings.IndentChars = " "

            Using writer As XmlWriter = XmlWriter.Create(FilePath, settings)
                With writer
                    .WriteStartDocument()

                    .WriteStartElement("DATA")
                    ' Title and Application come right after the DATA tag, which puts them on the
                    ' third and fourth lines the importer reads for its header.
                    .WriteElementString("Title", FileType)
                    .WriteElementString("Application", Software)
                    .WriteElementString("Version", Version)
                    .WriteElementString("Units", Units)

                    ' Groups are written in FormArray order first and tree order within a form, so
                    ' a full export lists all layers before any pore pressure.
                    For form_Index As Integer = Initial_Form To Final_Form
                        For Group_Index As Integer = 1 To TreeInfo(0).Count
                            If TreeInfo(Group_Index).Name = FormArray(form_Index) Then
                                .WriteStartElement("GROUPS")
                                .WriteElementString("GroupID", TreeInfo(Group_Index).GroupID)
                                .WriteElementString("Name", TreeInfo(Group_Index).Name)
                                .WriteElementString("Text", TreeInfo(Group_Index).Text)

                                ' The returned count bounds the rows read from cUser_Data.Data,
                                ' starting at 1. A row is written only when RevVarID gives a
                                ' positive entry for its VarID, so variables without one stay out
                                ' of the file.
                                Dim Total_Data As Integer = cUser_Data.Get_All_GroupID_Data(TreeInfo(Group_Index).GroupID)
                                Dim ListIndex As Integer
                                For index As Integer = 1 To Total_Data
                                    ListIndex = RevVarID(cUser_Data.Data(index).VarID)
                                    If ListIndex > 0 Then
                                        .WriteStartElement("VARIABLES")
                                        .WriteElementString("VarID", cUser_Data.Data(index).VarID)
                                        .WriteElementString("Name", cUser_Data.Data(index).Name)
                                        .WriteElementString("ArrayID", cUser_Data.Data(index).ArrayID)
                                        .WriteElementString("Value", cUser_Data.Data(index).Value)
                                        .WriteEndElement()
                                    End If
                                Next index
                                .WriteEndElement()
                            End If
                        Next Group_Index
                    Next form_Index

                    .WriteEndElement()

                    .WriteEndDocument()

                    .Flush()
                    .Close()

                End With
            End Using
            Play_Sound_File("Done")

        Catch ex As Exception
            AppLog.Add("...Error in Export_Data_To_XMLU()...")
            AppLog.Add("......Action: " & Action)
            AppLog.Add("......FilePath: " & FilePath)
            AppLog.Add("......Exception: " & ex.Message)

            cStatusbar.End_Progress()

            Dim User_Message As String = ""
            User_Message = User_Message & "Unknow error while exporting data.  Please refer to Application.log for more details."
            MsgBox(User_Message, MsgBoxStyle.Information, "Exporting " & FileType)

        End Try

        cStatusbar.End_Progress()

    End Sub

    ''' <summary>
    ''' All result writing is done by cForm_Action; this wrapper only shows progress and turns the
    ''' Boolean outcome into a sound or a message.
    ''' </summary>
    Private Sub Export_Results_To_Text(ByVal Action As String, ByVal FilePath As String)
        cStatusbar.Start_Progress()
        Dim Success As Boolean = cForm_Action.Export_Results_To_Text(FilePath)
        cStatusbar.End_Progress()

        If Success Then
            Play_Sound_File("Done")
        Else
            Dim User_Message As String = ""
            User_Message = User_Message & "Unknow error while exporting results to text file.  "
            User_Message = User_Message & "Please refer to Application.log for more details."
            MsgBox(User_Message, MsgBoxStyle.Information, "Exporting Results")
        End If

    End Sub

    ''' <summary>
    ''' Same pattern as Export_Results_To_Text, with the spreadsheet writer of cForm_Action.
    ''' </summary>
    Private Sub Export_Results_To_Excel(ByVal Action As String, ByVal FilePath As String)
        cStatusbar.Start_Progress()
        Dim Success As Boolean = cForm_Action.Export_All_Results_To_Excel(FilePath)
        cStatusbar.End_Progress()

        If Success Then
            Play_Sound_File("Done")
        Else
            Dim User_Message As String = ""
            User_Message = User_Message & "Unknow error while exporting results to Excel.  "
            User_Message = User_Message & "Please refer to Application.log for more details."
            MsgBox(User_Message, MsgBoxStyle.Information, "Exporting Results")
        End If

    End Sub

    ''' <summary>
    ''' Brings every view in line with the current cUser_Data after the dataset has been replaced.
    ''' Open forms are hidden, the units, status bar file name and tree are rebuilt from the data,
    ''' and the forms refresh. It ends with Save_Marker False, treating the loaded state as
    ''' unchanged, and Result_Marker True. Callers that need the project marked as changed must set
    ''' Save_Marker afterwards, as the import does.
    ''' </summary>
    Private Sub Refresh_Interface()
        AppLog.Add("")
        AppLog.Add("...Refresh_Interface()")

        AppLog.Add("...Hide_All_Forms()")
        cForm_Action.Hide_All_Forms()

        AppLog.Add("...Set_Design_Units()")
        cToolbar.Set_Design_Units(Design_Units.Name)

        AppLog.Add("...Update Status Bar")
        cVariables.AfterEdit_Action(101, kGroup_Info, 0, 0)
        ' For a new project User_Data_Path is empty, so the status label shows no file name.
        cStatusbar.Set_Statusbar_Label(2, cFile_Action.Extract_FileName(User_Data_Path), True)

        AppLog.Add("...frmTreeGrid.Display_myForm()")
        frmTreeGrid.Display_myForm()
        AppLog.Add("...frmTreeGrid.Update_LayerInfo_Array()")
        frmTreeGrid.Update_LayerInfo_Array()

        AppLog.Add("...Refresh_Forms()")
        cForm_Action.Refresh_Forms("New File", 0)

        Save_Marker = False
        Result_Marker = True

    End Sub

    ''' <summary>
    ''' Stores the selected tree node in the buffer slot for its kind. Nodes of any other form,
    ''' including group headers, leave every slot as it was and play no sound.
    ''' </summary>
    Friend Sub Copy_Data()
        AppLog.Add("")
        AppLog.Add("Copy_Data()...")

        Dim GroupID As Integer
        Dim Form As String

        GroupID = 0
        Dim Text As String = ""

        Form = ""

        ' The node's form name is returned, and GroupID and Text are filled through the arguments
        ' for storing below.
        Form = frmTreeGrid.Get_Selected_Node_Info(GroupID, Text)
        Dim Index As Integer = 0

        Select Case Form

            Case "frmLayer"
                Index = 1
                Copy(Index).Topic = "Soil layer"

            Case "frmPore"
                Index = 2
                Copy(Index).Topic = "Pore pressure"

            Case "frmLoad"
                Index = 3
                Copy(Index).Topic = "Load"

            Case "frmExcv"
                Index = 4
                Copy(Index).Topic = "Excavation"

        End Select

        If Index > 0 Then
            Copy(Index).Form = Form
            Copy(Index).GroupID = GroupID
            Copy(Index).Text = Text
            Play_Sound_File("Copy")
        End If

    End Sub

    ''' <summary>
    ''' After a Yes, replaces the data of the selected group with a copy of the buffered group of
    ''' the same kind. The buffer slot is chosen from the target node's form, so a layer can only be
    ''' pasted onto a layer, and so on. Any other node gives Index 0, whose slot is never filled,
    ''' and so the empty-buffer message.
    ''' </summary>
    Friend Sub Paste_Data()
        AppLog.Add("")
        AppLog.Add("Paste_Data()...")

        Dim GroupID As Integer, Form As String, Index As Integer
        Dim User_Message As String, myResult As MsgBoxResult, Proceed As Boolean
        Dim OldGroupID As Integer, NewGroupID As Integer, Result As Boolean
        Dim myTitle As String, Status As String

        GroupID = 0
        Dim Text As String = ""
        ' VarIDs read and written as each kind's group title below, by buffer index: 201 layer,
        ' 503 pore pressure, 602 load, 601 excavation. Entry 0 is never reached because Index 0
        ' exits at the empty-buffer check.
        Dim Title_VarID() As Integer = {0, 201, 503, 602, 601}
        Form = ""

        Form = frmTreeGrid.Get_Selected_Node_Info(GroupID, Text)
        Index = 0
        If Form = "frmLayer" Then Index = 1
        If Form = "frmPore" Then Index = 2
        If Form = "frmLoad" Then Index = 3
        If Form = "frmExcv" Then Index = 4

        User_Message = ""

        If Copy(Index).GroupID < 1 Then
            User_Message = "Data buffer is empty.  Use Data/Copy command to copy data into the buffer."
            MsgBox(User_Message, MsgBoxStyle.Information, "Can't Paste")
            Exit Sub
        End If

        ' Pasting a group onto itself is refused before any prompt.
        If Copy(Index).GroupID = GroupID Then
            User_Message = "Sorry.  Can't paste '" & Text & "' into itself."
            MsgBox(User_Message, MsgBoxStyle.Information, "Can't Paste")
            Exit Sub
        End If

        Proceed = False
        If Copy(Index).GroupID > 0 Then
            User_Message = "Are you sure?  " & _
                    "Replace '" & Text & "' data with " & _
                    "'" & Copy(Index).Text & "'" & " data?"
            myResult = MsgBox(User_Message, MsgBoxStyle.Question + _
                    MsgBoxStyle.YesNoCancel, "Paste")
            If myResult = MsgBoxResult.Yes Then Proceed = True
        End If

        If Not Proceed Then Exit Sub

        OldGroupID = Copy(Index).GroupID
        NewGroupID = GroupID
        Result = False

        ' Result only decides the closing sound; the title, node state and form refresh below run
        ' either way.
        Result = cUser_Data.Copy_Paste_GroupID_Data(OldGroupID, NewGroupID)

        ' The pasted group gets the source's title with a single ' (Copy)' suffix. Every ' (Copy)'
        ' is removed before one is added, so pasting 'Fill (Copy)' again still gives 'Fill (Copy)'
        ' rather than a growing suffix.
        myTitle = cVariables.Get_Base_Variable(Title_VarID(Index), OldGroupID, 0, 1)
        myTitle = myTitle.Replace(" (Copy)", "")
        myTitle = myTitle & " (Copy)"
        cVariables.Set_Base_Variable(myTitle, Title_VarID(Index), NewGroupID, 0, 1)
        frmTreeGrid.Update_Node_Text(NewGroupID, myTitle)

        Select Case Form
            Case "frmLoad", "frmExcv"
                ' Loads and excavations also pass the source group's variable 605 to the tree,
                ' which enables or disables the new node from it.
                Status = cVariables.Get_Base_Variable(605, OldGroupID, 0, 1)
                frmTreeGrid.Enable_Disable_Node(NewGroupID, Status)
        End Select

        Select Case Form     'DO NOT CALL Eable_Disable_Nodes
            ' Only the form of the pasted kind is refreshed; layers also rebuild LayerInfo before
            ' their form refreshes.
            Case "frmLayer"
                frmTreeGrid.Update_LayerInfo_Array()
                frmLayer.Refresh_Form(True)
            Case "frmPore"
                frmPore.Refresh_Form(True)
            Case "frmLoad"
                frmLoad.Refresh_Form(True)
            Case "frmExcv"
                frmExcv.Refresh_Form(True)
        End Select

        ' Load and excavation changes set Site_Plan_Marker, as adding and deleting those kinds
        ' also do.
        If Form = "frmLoad" Then Site_Plan_Marker = True
        If Form = "frmExcv" Then Site_Plan_Marker = True

        If Result Then Play_Sound_File("Paste")

    End Sub

    ''' <summary>
    ''' Deletes the tree selection after two confirmations. The returned form name is kept in
    ''' MyName, the selected GroupIDs and their names are read from Selected_GroupIDs and
    ''' Selected_Texts from index 1, and Selected_Count holds the number selected. Each group
    ''' removed from the data also loses its tree node and hides the form of that kind.
    ''' </summary>
    Friend Sub Delete_Data_User()
        Dim MyMessage As String

        Dim myProceed As Boolean, Selected_GroupIDs(1) As Integer, MyName As String
        Dim Selected_Texts(1) As String, Selected_Count As Integer
        Dim ModName As String
        MyName = ""
        ModName = ""

        MyName = frmTreeGrid.Get_Selected_Range_Info(Selected_GroupIDs, Selected_Texts, Selected_Count)
        MyMessage = ""

        ' A project must keep at least one soil layer. With one layer left nothing can go, and a
        ' selection covering as many layers as exist is refused.
        If MyName = "frmLayer" And LayerInfo(0).Count <= 1 Then
            MyMessage = "Sorry!  Cannot delete last soil layer."
            MsgBox(MyMessage, MsgBoxStyle.Information, _
                                    "Delete Soil Layer")
            Exit Sub
        End If

        If MyName = "frmLayer" AndAlso Selected_Count >= LayerInfo(0).Count Then
            MyMessage = "Sorry!  Cannot delete all soil layers."
            MsgBox(MyMessage, MsgBoxStyle.Information, _
                                    "Delete Soil Layer")
            Exit Sub
        End If

        ' Group 131 holds the initial pore pressures. Selecting it alone is refused here; in a
        ' multiple selection the loop below skips it and deletes the others.
        If MyName = "frmPore" And Selected_Count = 1 AndAlso Selected_GroupIDs(1) = kGroup_Initial_Pore Then
            MyMessage = "Sorry!  Cannot delete initial pore pressures."
            MsgBox(MyMessage, MsgBoxStyle.Information, _
                            "Delete Pore Pressures")
            Exit Sub
        End If

        MyMessage = ""

        Select Case MyName
            Case "frmLayer"
                If Selected_Count = 1 Then
                    MyMessage = "Delete Layer " & Selected_Texts(1) & _
                                            " from current project? "
                Else
                    MyMessage = "Delete selected soil layers " & _
                                            "from current project? "
                End If
            Case "frmPore"
                If Selected_Count = 1 Then
                    MyMessage = "Delete Pore Pressure " & Selected_Texts(1) & _
                                            " from current project? "
                Else
                    MyMessage = "Delete selected pore pressures " & _
                                            "from current project? "
                End If
            Case "frmLoad"
                If Selected_Count = 1 Then
                    MyMessage = "Delete Load " & Selected_Texts(1) & _
                                            " from current project? "
                Else
                    MyMessage = "Delete selected loads " & _
                                            "from current project? "
                End If
            Case "frmExcv"
                If Selected_Count = 1 Then
                    MyMessage = "Delete Excavation " & Selected_Texts(1) & _
                                            " from current project? "
                Else
                    MyMessage = "Delete selected excavations " & _
                                            "from current project? "
                End If
        End Select

        Dim myResult As New MsgBoxResult
        myProceed = False
        MyMessage = MyMessage & "This action is irreversible and data will be deleted."
        myResult = MsgBox(MyMessage, _
                MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, _
                "Delete " & ModName)
        ' Only Yes at both prompts proceeds; No or Cancel at either one stops with no change.
        If myResult = MsgBoxResult.Yes Then
            MyMessage = "Are you sure?  Data will not be recoverable."
            myResult = MsgBox(MyMessage, _
                        MsgBoxStyle.Question + _
                        MsgBoxStyle.YesNo, _
                        "Delete " & ModName)

            If myResult = MsgBoxResult.Yes Then myProceed = True
        End If
        If Not myProceed Then Exit Sub

        cStatusbar.Start_Progress()

        ' A failed data delete leaves that node in the tree, and the loop moves on to the next
        ' selected group.
        For Index = 1 To Selected_Count
            If Selected_GroupIDs(Index) <> kGroup_Initial_Pore Then
                myProceed = cUser_Data.Delete_Data_By_GroupID(Selected_GroupIDs(Index))

                If myProceed Then
                    cForm_Action.Hide_Specific_Form(MyName)
                    frmTreeGrid.Delete_Node(Selected_GroupIDs(Index))
                End If
            End If
        Next Index

        ' LayerInfo is rebuilt after the nodes are gone, so the layer count checked by the guards
        ' above and by the 25-layer limit reflects the deletion.
        If MyName = "frmLayer" Then frmTreeGrid.Update_LayerInfo_Array()
        If MyName = "frmLoad" Then Site_Plan_Marker = True
        If MyName = "frmExcv" Then Site_Plan_Marker = True
        cStatusbar.End_Progress()

    End Sub

    ''' <summary>
    ''' Deletes every group of one kind, named by its form, without asking. It works from a freshly
    ''' rebuilt TreeInfo and gathers the GroupIDs in a first pass, then deletes them in a second, so
    ''' the scan over TreeInfo ends before any node is removed. The initial pore pressure group 131
    ''' is kept, and other form names match no case and delete nothing.
    ''' </summary>
    Friend Sub Delete_Data_Group(ByVal Group_Name As String)
        frmTreeGrid.Update_TreeInfo_Array()
        Dim GroupIDs As ArrayList = New ArrayList
        Dim GroupID As Integer, Proceed As Boolean

        For Index = 1 To TreeInfo(0).Count
            If TreeInfo(Index).Name = Group_Name Then
                Select Case TreeInfo(Index).Name
                    Case "frmLayer", "frmLoad", "frmExcv"
                        GroupIDs.Add(TreeInfo(Index).GroupID)
                    Case "frmPore"
                        If TreeInfo(Index).GroupID <> kGroup_Initial_Pore Then
                            GroupIDs.Add(TreeInfo(Index).GroupID)
                        End If
                End Select
            End If
        Next Index

        For Index = 1 To GroupIDs.Count
            ' The ArrayList is zero-based, hence Index - 1.
            GroupID = CInt(GroupIDs(Index - 1))
            Proceed = cUser_Data.Delete_Data_By_GroupID(GroupID)
            If Proceed Then
                frmTreeGrid.Delete_Node(GroupID)
            End If
        Next Index

        If Group_Name = "frmLayer" Then frmTreeGrid.Update_LayerInfo_Array()
        If Group_Name = "frmLoad" Then Site_Plan_Marker = True
        If Group_Name = "frmExcv" Then Site_Plan_Marker = True

    End Sub

    ''' <summary>
    ''' Adds a new group of the given kind and returns its GroupID. It returns -2 when the 25-layer
    ''' limit stops a soil layer, and -1 on any other failure. An empty TypeOfData means the command
    ''' came from the tree: the kind and a default name come from the selected node, which may be a
    ''' group header or a member, and the new node is then selected.
    ''' </summary>
    Friend Function Add_New_Set_Of_Data(ByVal TypeOfData As String, ByVal Group_Name As String) As Integer
        Dim GroupID As Integer = -1
        Dim Select_Node As Boolean = False
        Dim Too_Many_Layers As Boolean = False
        Dim User_Message As String

        Try
            If TypeOfData = "" Then

                Dim myGroupID As Integer = 0
                Dim myText As String = ""

                ' A selected node of any other kind leaves TypeOfData empty, which reaches Case
                ' Else below after a GroupID has already been taken from the counter.
                Select Case frmTreeGrid.Get_Selected_Node_Info(myGroupID, myText)
                    Case "Soil", "frmLayer"
                        TypeOfData = "Soil Layer"
                        Group_Name = "New Layer"
                    Case "Pores", "frmPore"
                        TypeOfData = "Pore Pressure"
                        Group_Name = "New Pore Pressure"
                    Case "Loads", "frmLoad"
                        TypeOfData = "Load"
                        Group_Name = "New Load"
                    Case "Excavations", "frmExcv"
                        TypeOfData = "Excavation"
                        Group_Name = "New Excavation"
                End Select

                Select_Node = True
            End If

            ' The limit is checked before a GroupID is reserved, so a refused layer does not
            ' advance the counter.
            If TypeOfData = "Soil Layer" AndAlso LayerInfo(0).Count >= kMaxLayers Then
                Too_Many_Layers = True
                ' A bare exception is enough here: the When filter on Too_Many_Layers routes it to
                ' the limit message instead of the general error.
                Throw New Exception
            End If

            GroupID = Get_Next_Available_GroupID()
            ' Any ID below 1100 is treated as failure, including the -1 that
            ' Get_Next_Available_GroupID returns when it cannot read the counter.
            If GroupID < 1100 Then Throw New Exception("Can't add new set of data")

            Select Case TypeOfData
                Case "Soil Layer"
                    Add_New_Layer(GroupID, Group_Name, Select_Node)
                Case "Pore Pressure"
                    Add_New_Pore(GroupID, Group_Name, Select_Node)
                Case "Load"
                    Add_New_Load(GroupID, Group_Name, Select_Node)
                Case "Excavation"
                    Add_New_Excavation(GroupID, Group_Name, Select_Node)
                Case Else
                    Throw New Exception(TypeOfData & ": TypeOfData unknown!")
            End Select

        Catch ex As Exception When Too_Many_Layers
            cStatusbar.End_Progress()

            User_Message = ""
            User_Message = User_Message & "Sorry!  This release of " & Title
            User_Message = User_Message & " is limited to " & kMaxLayers & " soil layers."
            MsgBox(User_Message, MsgBoxStyle.Information, "Limit Exceeded")

            GroupID = -2

        Catch ex As Exception
            cStatusbar.End_Progress()

            AppLog.Add("...Error in Add_New_Set_Of_Data()...")
            AppLog.Add("......Exception: " & ex.Message)

            User_Message = ""
            User_Message = User_Message & "Unknown error.  Can't add new data at this time."
            User_Message = User_Message & vbNewLine & vbNewLine
            User_Message = User_Message & "Please send Application.log to " & eMail_Support & " if problem persists."
            MsgBox(User_Message, MsgBoxStyle.Critical, "Add Data Error")

            GroupID = -1

        End Try

        Add_New_Set_Of_Data = GroupID

    End Function

    ''' <summary>
    ''' Describes the new layer node in TreeInfo(0) and asks frmTreeGrid to add it. Add_Node
    ''' receives only the selection flag, so the node's name, text, GroupID and flags travel through
    ''' TreeInfo(0), which must be filled first. Node kGroup_Soil_Profile is selected before the add, and LayerInfo
    ''' is rebuilt afterwards so the layer count includes the new layer.
    ''' </summary>
    Private Sub Add_New_Layer(ByVal GroupID As Integer, ByVal Group_Name As String, ByVal Select_Node As Boolean)
        ' Repeats the 25-layer limit so a direct call cannot go past it; this exit shows no
        ' message.
        If LayerInfo(0).Count >= kMaxLayers Then Exit Sub

        TreeInfo(0).Name = "frmLayer"
        TreeInfo(0).Text = Group_Name
        TreeInfo(0).Level = 1
        TreeInfo(0).GroupID = GroupID
        TreeInfo(0).Mode = "A"
        TreeInfo(0).Expand = True
        TreeInfo(0).Disable = False
        TreeInfo(0).ImageID = 0
        TreeInfo(0).Edit = False
        frmTreeGrid.Select_Node(kGroup_Soil_Profile)
        frmTreeGrid.Add_Node(Select_Node)
        frmTreeGrid.Update_LayerInfo_Array()

    End Sub

    ''' <summary>
    ''' Same TreeInfo(0) staging as Add_New_Layer for a pore pressure group, with node kGroup_Pore_Profile selected
    ''' first; no limit or LayerInfo rebuild applies.
    ''' </summary>
    Private Sub Add_New_Pore(ByVal GroupID As Integer, ByVal Group_Name As String, ByVal Select_Node As Boolean)
        TreeInfo(0).Name = "frmPore"
        TreeInfo(0).Text = Group_Name
        TreeInfo(0).Level = 1
        TreeInfo(0).GroupID = GroupID
        TreeInfo(0).Mode = "A"
        TreeInfo(0).Expand = True
        TreeInfo(0).Disable = False
        TreeInfo(0).ImageID = 0
        TreeInfo(0).Edit = False
        frmTreeGrid.Select_Node(kGroup_Pore_Profile)
        frmTreeGrid.Add_Node(Select_Node)

    End Sub

    ''' <summary>
    ''' Same staging for a load, with node kGroup_Loads selected first; Site_Plan_Marker is set, as for every
    ''' load or excavation change.
    ''' </summary>
    Private Sub Add_New_Load(ByVal GroupID As Integer, ByVal Group_Name As String, ByVal Select_Node As Boolean)
        TreeInfo(0).Name = "frmLoad"
        TreeInfo(0).Text = Group_Name
        TreeInfo(0).Level = 1
        TreeInfo(0).GroupID = GroupID
        TreeInfo(0).Mode = "A"
        TreeInfo(0).Expand = True
        TreeInfo(0).Disable = False
        TreeInfo(0).ImageID = 0
        TreeInfo(0).Edit = False
        frmTreeGrid.Select_Node(kGroup_Loads)
        frmTreeGrid.Add_Node(Select_Node)
        Site_Plan_Marker = True

    End Sub

    ''' <summary>
    ''' Same staging for an excavation, with node kGroup_Excavations selected first, and Site_Plan_Marker set as
    ''' for loads.
    ''' </summary>
    Private Sub Add_New_Excavation(ByVal GroupID As Integer, ByVal Group_Name As String, ByVal Select_Node As Boolean)
        TreeInfo(0).Name = "frmExcv"
        TreeInfo(0).Text = Group_Name
        TreeInfo(0).Level = 1
        TreeInfo(0).GroupID = GroupID
        TreeInfo(0).Mode = "A"
        TreeInfo(0).Expand = True
        TreeInfo(0).Disable = False
        TreeInfo(0).ImageID = 0
        TreeInfo(0).Edit = False
        frmTreeGrid.Select_Node(kGroup_Excavations)
        frmTreeGrid.Add_Node(Select_Node)
        Site_Plan_Marker = True

    End Sub

    ''' <summary>
    ''' Hands out group IDs from a counter kept in base variable 12 of the project data, so the
    ''' counter travels with the project file. It returns the stored value and stores the next one:
    ''' a stored '1100' returns 1100 and leaves '1101'. A 'NULL' value, or text CInt cannot convert,
    ''' returns -1 and leaves the counter unchanged.
    ''' </summary>
    Friend Function Get_Next_Available_GroupID() As Integer
        Dim myString As String = ""
        Dim myNumber As Integer = -1

        Try
            myString = cVariables.Get_Base_Variable(12, 1, 0, 1)
            If myString = "NULL" Then Throw New Exception("Can't get Next_GroupID")
            myNumber = CInt(myString)
            myString = CStr(myNumber + 1)
            cVariables.Set_Base_Variable(myString, 12, 1, 0, 1)

        Catch ex As Exception
            AppLog.Add("...Error in Get_Next_Available_GroupID()...")
            AppLog.Add("......Exception: " & ex.Message)

            myNumber = -1

        End Try

        Get_Next_Available_GroupID = myNumber

    End Function

End Class
