Imports System.IO
Imports Microsoft.Win32
Imports System.Management

Public Class cAdmin
    ''' <summary>
    ''' Starts False and is set only by Set_Dev_Mode; clsActivation reads it to widen the set of
    ''' enabled module letters.
    ''' </summary>
    Friend Shared DevMode As Boolean = False
    ''' <summary>
    ''' Ratio of the screen's horizontal DPI to 96, filled in by Set_Culture_And_Display; 1.0 means
    ''' no scaling.
    ''' </summary>
    Friend Shared DPI_Correction As Single = 1.0
    ''' <summary>
    ''' Holds log lines in the order they were added. View_Application_Log treats entries 0 and 1 as
    ''' header lines and numbers the rest, so at least two entries must exist before the log is
    ''' viewed.
    ''' </summary>
    Friend Shared AppLog As New ArrayList


    Friend Shared Sub View_Application_Log()

        Dim ApplicationLogPath As String
        Dim AppLog_DateStamp As String
        Dim TemporaryFolder As String = System.IO.Path.GetTempPath
        ApplicationLogPath = TemporaryFolder & MyApp.Title & " - Application.log"
        ' Stamp is twice the entry count over 2, e.g. 10 entries gives " ID# 20/2".
        AppLog_DateStamp = " ID# " & (AppLog.Count * 2).ToString & "/2"
        ' The StreamWriter is opened without append, so each call rewrites the temp file with the
        ' current log.
        Using sw As StreamWriter = New StreamWriter(ApplicationLogPath)
            sw.WriteLine(AppLog.Item(0).ToString & AppLog_DateStamp)
            sw.WriteLine(AppLog.Item(1).ToString)
            Dim LineNumber As Int64 = 0
            Dim PrefixString As String
            ' Numbering covers only non-blank entries: for entries "", "a", "  ", "b" the output
            ' is "", "1.  a", "  ", "2.  b". Blank lines keep the counter unchanged and act as
            ' section breaks.
            For i As Integer = 2 To AppLog.Count - 1
                PrefixString = ""
                If Len(Trim(AppLog.Item(i).ToString)) > 0 Then
                    LineNumber += 1
                    PrefixString = LineNumber.ToString & ".  "
                End If
                sw.WriteLine(PrefixString & AppLog.Item(i).ToString)
            Next
            sw.Close()
        End Using
        ' Notepad opens the file only after the Using block has closed it, so the whole log is on
        ' disk.
        cAdmin.View_File_In_NotePad(ApplicationLogPath)

    End Sub
    Friend Shared Sub View_Setup_Log()
        ' The setup log is shown as is, with no rewriting or numbering.
        cAdmin.View_File_In_NotePad(MyApp.Setup_Log_Path)
    End Sub
    Private Shared Sub View_File_In_NotePad(ByVal FilePath As String)
        Try
            If My.Computer.FileSystem.FileExists(FilePath) Then
                System.Diagnostics.Process.Start("notepad.exe", FilePath)
            Else
                ' A missing file is routed into the same handler as a failed launch, so the user
                ' sees one message for both cases.
                Throw New Exception
            End If
        Catch ex1 As Exception
            Dim ErrorMsg As String = ""
            ErrorMsg = ErrorMsg & "Sorry.  Can't find or access " & FilePath & ". "
            ErrorMsg = ErrorMsg & "Please consult your system administrator for more information."
            MsgBox(ErrorMsg, vbInformation, MyApp.Title)
        End Try
    End Sub

    Friend Shared Sub Set_Dev_Mode()
        ' Reset first so that a repeat call without the marker file, or any exception while
        ' checking, leaves developer mode off.
        cAdmin.DevMode = False
        Try
            Dim Desktop As String = My.Computer.FileSystem.SpecialDirectories.Desktop
            ' Developer mode depends only on a file with this name being present on the current
            ' user's desktop; its contents are never read.
            Dim DebugFileSpec As String = My.Computer.FileSystem.CombinePath(Desktop, "Debug.Mode4")
            Dim DebugFileExist As Boolean = My.Computer.FileSystem.FileExists(DebugFileSpec)
            If DebugFileExist Then cAdmin.DevMode = True
        Catch ex As Exception
        End Try
        ' Log lines are added only when developer mode is on, so normal runs leave no trace of
        ' this check.
        If cAdmin.DevMode = True Then
            cAdmin.AppLog.Add("")
            cAdmin.AppLog.Add("Set_Dev_Mode()...")
            cAdmin.AppLog.Add("...DevMode=TRUE")
        End If

    End Sub

    Friend Shared Sub Set_Culture_And_Display()
        AppLog.Add("")
        AppLog.Add("Set_Culture_And_Display()...")
        xDeclare.User_Culture = System.Threading.Thread.CurrentThread.CurrentCulture.ToString
        ' A newly constructed CultureInfo is writable, which lets the separator assignments below
        ' change its NumberFormat.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(xDeclare.User_Culture)
        AppLog.Add("...Culture: " & xDeclare.User_Culture)
        xDeclare.Numerical_Format = xDeclare.cVariables.Get_Base_Variable(kNum_Format, 1, 0, 0)
        AppLog.Add("...Numerical Format: " & xDeclare.Numerical_Format)
        Dim DecimalSeparator As String
        Dim GroupSeparator As String = ""
        DecimalSeparator = ""
        ' The stored format string is matched exactly, e.g. "1.234.567,89" gives group "." and
        ' decimal ",". Any other value sets the "-1" marker, which leaves the culture's own
        ' separators in place.
        Select Case xDeclare.Numerical_Format
            Case "1234567.89"
                GroupSeparator = ""
                DecimalSeparator = "."
            Case "1234567,89"
                GroupSeparator = ""
                DecimalSeparator = ","
            Case "1 234 567.89"
                GroupSeparator = " "
                DecimalSeparator = "."
            Case "1 234 567,89"
                GroupSeparator = " "
                DecimalSeparator = ","
            Case "1,234,567.89"
                GroupSeparator = ","
                DecimalSeparator = "."
            Case "1.234.567,89"
                GroupSeparator = "."
                DecimalSeparator = ","
            Case Else
                GroupSeparator = "-1"
                DecimalSeparator = "-1"
        End Select
        If GroupSeparator <> "-1" Then
            System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSeparator = GroupSeparator
            System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = DecimalSeparator
        End If
        ' This is read back from the culture, so it holds the user's format when one matched and
        ' the culture default otherwise.
        xDeclare.Decimal_Separator = System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
        If xDeclare.Decimal_Separator = "," Then
            For i As Integer = 1 To xDeclare.VariableInfo(0).VarID  'Conveniently, the last item in the info array
                ' Only defaults of VarType 2 that are longer than one character are rewritten, so
                ' a one-character default stays as it is.
                If xDeclare.VariableInfo(i).VarType = 2 And Len(xDeclare.VariableInfo(i).DefValue) > 1 Then
                    xDeclare.VariableInfo(i).DefValue = xDeclare.VariableInfo(i).DefValue.Replace(".", ",")
                End If
            Next
            For j As Integer = 1 To xDeclare.ListInfo(0).ID                     'Conveniently, the last item in the info array
                ' Lists 5, 9 and 13 have their listed decimal values rewritten with commas; other
                ' lists are left unchanged.
                Select Case j
                    Case 5
                        xDeclare.ListInfo(j).List = xDeclare.ListInfo(j).List.Replace("0.0", "0,0")
                        xDeclare.ListInfo(j).List = xDeclare.ListInfo(j).List.Replace("0.5", "0,5")
                        xDeclare.ListInfo(j).List = xDeclare.ListInfo(j).List.Replace("1.0", "1,0")
                    Case 9, 13
                        xDeclare.ListInfo(j).List = xDeclare.ListInfo(j).List.Replace("1.0", "1,0")
                        xDeclare.ListInfo(j).List = xDeclare.ListInfo(j).List.Replace("3.0", "3,0")
                        xDeclare.ListInfo(j).List = xDeclare.ListInfo(j).List.Replace("6.0", "6,0")
                        xDeclare.ListInfo(j).List = xDeclare.ListInfo(j).List.Replace("9.0", "9,0")
                        xDeclare.ListInfo(j).List = xDeclare.ListInfo(j).List.Replace("12.0", "12,0")
                        xDeclare.ListInfo(j).List = xDeclare.ListInfo(j).List.Replace("18.0", "18,0")
                        xDeclare.ListInfo(j).List = xDeclare.ListInfo(j).List.Replace("24.0", "24,0")
                        xDeclare.ListInfo(j).List = xDeclare.ListInfo(j).List.Replace("36.0", "36,0")
                        xDeclare.ListInfo(j).List = xDeclare.ListInfo(j).List.Replace("48.0", "48,0")
                        xDeclare.ListInfo(j).List = xDeclare.ListInfo(j).List.Replace("60.0", "60,0")
                        xDeclare.ListInfo(j).List = xDeclare.ListInfo(j).List.Replace("120.0", "120,0")
                        xDeclare.ListInfo(j).List = xDeclare.ListInfo(j).List.Replace("1200.0", "1200,0")
                    Case Else
                        'not needed
                End Select
            Next
        End If

        Dim g As Graphics
        g = frmMain.CreateGraphics
        Dim DpiX As Single = g.DpiX
        Dim DpiY As Single = g.DpiY
        g.Dispose()
        ' Only the horizontal DPI sets the correction, e.g. 144 DPI gives 1.5; DpiY is logged but
        ' not used.
        DPI_Correction = DpiX / 96.0F
        cAdmin.AppLog.Add("...User DPI: " & DpiX.ToString & "x" & DpiY.ToString & " DPI")
        cAdmin.AppLog.Add("...DPI_Correction: " & DPI_Correction.ToString)
    End Sub

 End Class
