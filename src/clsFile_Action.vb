''' <summary>
''' File dialogs and plain file operations for the project, import and export actions.
''' </summary>
Public Class clsFile_Action

    Private Const Project_Filter As String = "Project Files (*.prj)|*.prj|All Files (*.*)|*.*"

#Region "Dialogs"

    ''' <summary>
    ''' The folder the dialogs start in: the project folder (variable kProj_Folder of the defaults)
    ''' when it exists, otherwise Documents.
    ''' </summary>
    Private Function Project_Folder() As String
        Dim Folder As String = ""
        Try
            Folder = cVariables.Get_Base_Variable(kProj_Folder, 1, 0, 0)
        Catch ex As Exception
            Folder = ""
        End Try
        If Not IO.Directory.Exists(Folder) Then
            Folder = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End If
        Return Folder
    End Function

    ''' <summary>
    ''' Shows an open dialog titled Title, with the filter chosen by the title: project files for
    ''' "Open Project File", import files for "Import File". FilePath is the initial file. Returns
    ''' the chosen path, or "" on cancel; Result receives the dialog result.
    ''' </summary>
    Friend Function Get_Open_File_Name(ByVal Title As String, ByVal FilePath As String, ByRef Result As DialogResult) As String
        Get_Open_File_Name = ""
        Using Dialog As New OpenFileDialog
            Dialog.Title = Title
            Select Case Title
                Case "Import File"
                    Dialog.Filter = "Import Files (*.xml;*.txt)|*.xml;*.txt|XML Files (*.xml)|*.xml|All Files (*.*)|*.*"
                Case Else
                    Dialog.Filter = Project_Filter
            End Select
            Dialog.CheckFileExists = True
            If Len(FilePath) > 0 Then
                Dialog.InitialDirectory = IO.Path.GetDirectoryName(FilePath)
                Dialog.FileName = IO.Path.GetFileName(FilePath)
            Else
                Dialog.InitialDirectory = Project_Folder()
            End If
            Result = Dialog.ShowDialog()
            If Result = DialogResult.OK Then Get_Open_File_Name = Dialog.FileName
        End Using
    End Function

    ''' <summary>
    ''' Shows a save dialog whose title, filter and extension follow Action: the project, the XML
    ''' exports, the Excel workbook of all results, comma-separated text and bitmaps. FileName is
    ''' the default file. Returns the chosen path, or "" on cancel; Result receives the dialog
    ''' result.
    ''' </summary>
    Friend Function Get_Save_File_Name(ByVal Action As String, ByVal FileName As String, ByRef Result As DialogResult) As String
        Get_Save_File_Name = ""
        Using Dialog As New SaveFileDialog
            Select Case Action
                Case "Save_Project_As", "Save_Project"
                    Dialog.Title = "Save Project As"
                    Dialog.Filter = Project_Filter
                    Dialog.DefaultExt = "prj"
                Case "Export_All", "Export_Soil", "Export_Pore", "Export_Load", "Export_Excv"
                    Dialog.Title = "Export Data"
                    Dialog.Filter = "XML Files (*.xml)|*.xml|All Files (*.*)|*.*"
                    Dialog.DefaultExt = "xml"
                Case "Export_All_Results"
                    Dialog.Title = "Export All Results"
                    Dialog.Filter = "Excel Files (*.xls)|*.xls|All Files (*.*)|*.*"
                    Dialog.DefaultExt = "xls"
                Case "Export_Results"
                    Dialog.Title = "Export Results"
                    Dialog.Filter = "Comma Separated Files (*.csv)|*.csv|Text Files (*.txt)|*.txt|All Files (*.*)|*.*"
                    Dialog.DefaultExt = "csv"
                Case "Export_Chart", "Export_Site_Plan"
                    Dialog.Title = Replace(Action, "_", " ")
                    Dialog.Filter = "Bitmap Files (*.bmp)|*.bmp"
                    Dialog.DefaultExt = "bmp"
                Case Else
                    Dialog.Title = "Save File"
                    Dialog.Filter = "All Files (*.*)|*.*"
            End Select
            Dialog.AddExtension = True
            Dialog.OverwritePrompt = True
            If Len(FileName) > 0 Then
                Dialog.InitialDirectory = IO.Path.GetDirectoryName(FileName)
                Dialog.FileName = IO.Path.GetFileName(FileName)
            Else
                Dialog.InitialDirectory = Project_Folder()
            End If
            Result = Dialog.ShowDialog()
            If Result <> DialogResult.OK Then Exit Function
            Get_Save_File_Name = Dialog.FileName
        End Using

        ' The workbook writer adds sheets to an existing file, so a confirmed overwrite starts a new
        ' workbook.
        If Action = "Export_All_Results" AndAlso IO.File.Exists(Get_Save_File_Name) Then
            Try
                IO.File.Delete(Get_Save_File_Name)
            Catch ex As Exception
                AppLog.Add("...Can't delete " & Get_Save_File_Name & ": " & ex.Message)
            End Try
        End If
    End Function

#End Region

#Region "Files"

    ''' <summary>
    ''' Copies Source over Destination, retrying until Wait_ms milliseconds have passed while the
    ''' file is busy. Returns Destination on success and "" on failure; it never throws.
    ''' </summary>
    Friend Function Make_File_Copy(ByVal Source As String, ByVal Destination As String, ByVal Wait_ms As Integer) As String
        Dim Watch As Stopwatch = Stopwatch.StartNew()
        Do
            Try
                IO.File.Copy(Source, Destination, True)
                Return Destination
            Catch ex As Exception
                If Watch.ElapsedMilliseconds >= Wait_ms Or Not IO.File.Exists(Source) Then
                    AppLog.Add("...Make_File_Copy(" & Source & ", " & Destination & ") failed: " & ex.Message)
                    Return ""
                End If
            End Try
            Threading.Thread.Sleep(50)
        Loop
    End Function

    ''' <summary>
    ''' The file name part of FilePath; "" for "".
    ''' </summary>
    Friend Function Extract_FileName(ByVal FilePath As String) As String
        If Len(FilePath) < 1 Then Return ""
        Return IO.Path.GetFileName(FilePath)
    End Function

    Friend Function Check_If_File_Exsist(ByVal FilePath As String) As Boolean
        Return IO.File.Exists(FilePath)
    End Function

#End Region

End Class
