Imports System.Drawing.Printing
Imports C1.Win.C1FlexGrid

''' <summary>
''' Holds a grid, toolbar and layout panel that are all built in code rather than in the designer.
''' Initialize_Form must run once before Display_Form or Refresh_Form, because those methods read
''' the row and column counts, the toolbar buttons and the form ID in Tag that it sets up.
''' </summary>
Public Class frmOutput
    Private Panel As New TableLayoutPanel
    Private ToolStrip As New ToolStrip
    Private ToolButtons() As ToolStripButton
    Private ToolSeparators() As ToolStripSeparator
    ''' <summary>
    ''' The style fields below are created on this grid during field initialisation. The Styles
    ''' array maps an index to a style name, so a style number from OutputInfo or the heading code
    ''' picks its style by position, for example 3 selects "Style3".
    ''' </summary>
    Private WithEvents grid As New C1.Win.C1FlexGrid.C1FlexGrid
    Private Styles() As String = {"Style0", "Style1", "Style2", "Style3", "Style4"}
    Private Style0 As CellStyle = grid.Styles.Add("Style0")
    Private Style1 As CellStyle = grid.Styles.Add("Style1")
    Private Style2 As CellStyle = grid.Styles.Add("Style2")
    Private Style3 As CellStyle = grid.Styles.Add("Style3")
    Private Style4 As CellStyle = grid.Styles.Add("Style4")
    Private FontName As String = "Tahoma"
    Private DatasetID As Integer
    Private nRows As Integer = 0
    Private nCols As Integer = 0
    Private ShowToolbar As Boolean
    Private ShowOptionButton As Boolean = False
    Private Debug_Mode As Boolean = False
    ''' <summary>
    ''' Refresh_Form only proceeds when Analysis_Marker is at least 1.0, so this starting value of
    ''' 0.0 always differs on the first refresh and forces a full build.
    ''' </summary>
    Private Old_Analysis_Marker As Double = 0.0
    ''' <summary>
    ''' Starts True so the first Refresh_Form call builds the table even when no new analysis has
    ''' run since this marker was last cleared.
    ''' </summary>
    Private Refresh_Form_Marker As Boolean = True

    '*************************************************************************************************************
    Friend Sub Initialize_Form(ByVal FormID As Integer, ByVal FormOptions As Object())

        ' For example, FormOptions(0) = 5 gives nRows = 6: row 0 holds the hidden title and rows 1
        ' to 5 hold the column headers.
        nRows = CInt(FormOptions(0)) + 1 'include header row
        nCols = FormOptions(1)
        ShowToolbar = FormOptions(2)
        ' FormOptions(3) is read only when the toolbar is shown; otherwise ShowOptionButton stays
        ' False and the options button is never enabled.
        If ShowToolbar = True Then ShowOptionButton = FormOptions(3)

        ' Tag keeps the form ID, which Refresh_Form, Button_Click and the Activated handler read
        ' back to pick their data and actions.
        All_Forms.Add(Me)
        Me.Tag = FormID
        Me.MdiParent = frmMain

        ' VB only provides Maximize/Minimize/Restore/Close; 

        MinimizeBox = False
        '*************************************************
        ' set window attributes:
        '*************************************************
        Dim Width As Integer = cVariables.Get_Base_Variable(kForm_Width, FormID, 0, 0)
        Dim Height As Integer = cVariables.Get_Base_Variable(kForm_Height, FormID, 0, 0)
        Dim X_Pos As Integer = cVariables.Get_Base_Variable(kForm_Left, FormID, 0, 0)
        Dim Y_Pos As Integer = cVariables.Get_Base_Variable(kForm_Top, FormID, 0, 0)
        Dim State As Integer = cVariables.Get_Base_Variable(kForm_State, FormID, 0, 0)

        Dim Reset As Boolean = False
        ' If any one saved size or position falls outside the screen working area, or the size is
        ' under 50, then width, height and position are all replaced together; the saved window
        ' state is still used.
        If Width < 50 Then Reset = True
        If Width > My.Computer.Screen.WorkingArea.Width Then Reset = True
        If Height < 50 Then Reset = True
        If Height > My.Computer.Screen.WorkingArea.Height Then Reset = True
        If X_Pos < 0 Then Reset = True
        If X_Pos > My.Computer.Screen.WorkingArea.Width Then Reset = True
        If Y_Pos < 0 Then Reset = True
        If Y_Pos > My.Computer.Screen.WorkingArea.Height Then Reset = True
        If Reset Then
            Width = 650
            Height = 500
            ' Cascades the default windows by form ID; for example, ID 37 gives Y = 70 and X =
            ' 290.
            Y_Pos = (FormID - 30) * 10
            X_Pos = (FormID - 30) * 20 + 150
        End If
        Me.Size = New Size(Width, Height)
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New System.Drawing.Point(X_Pos, Y_Pos)
        ' Only a stored value of 2 maximizes the window; any other value restores it to normal.
        If State = FormWindowState.Maximized Then
            Me.WindowState = FormWindowState.Maximized
        Else
            Me.WindowState = FormWindowState.Normal
        End If

        '*************************************************
        ToolStrip.Dock = DockStyle.Fill
        ' The toolbar and its button are built even when hidden, because Refresh_Form always sets
        ' ToolButtons(0).Enabled.
        ToolStrip.Visible = ShowToolbar

        Dim n As Integer = -1
        ' Only ToolButtons(0) and ToolSeparators(1) are filled below; the other slots stay
        ' Nothing.
        ReDim ToolButtons(3), ToolSeparators(1)

        n += 1
        ToolButtons(n) = New ToolStripButton
        ToolButtons(n).Name = "Display Options"
        ToolButtons(n).Text = "Display Options"
        ToolButtons(n).Image = Me.ImageList1.Images(0)
        ToolButtons(n).ToolTipText = "Set display options"
        ToolButtons(n).Visible = True
        ' Starts disabled; Refresh_Form later enables it according to ShowOptionButton.
        ToolButtons(n).Enabled = False
        ToolButtons(n).Checked = False
        ToolButtons(n).DisplayStyle = ToolStripItemDisplayStyle.Image
        AddHandler ToolButtons(n).Click, AddressOf Button_Click
        ToolStrip.Items.Add(ToolButtons(n))

        ToolSeparators(1) = New ToolStripSeparator
        ToolSeparators(1).Name = "Separator 1"
        ToolSeparators(1).Visible = True
        ToolStrip.Items.Add(ToolSeparators(1))

        '*************************************************
        With grid
            .AllowMerging = AllowMergingEnum.Custom
            .Dock = DockStyle.Fill
            .AllowEditing = False
            .AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
            .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
            .SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
            .HighLight = HighLightEnum.Never
            .FocusRect = FocusRectEnum.None
            '*************************************************
            .Rows.Count = nRows
            ' Every row created here is fixed, so the header rows stay in place while data rows
            ' added later by Refresh_Form scroll below them.
            .Rows.Fixed = nRows
            .Styles("Fixed").WordWrap = True
            ' Column 0 is hidden below, so the data occupies columns 1 to nCols and every loop in
            ' this form starts at 1.
            .Cols.Count = nCols + 1
            .Cols.Fixed = 0
            '*************************************************
            .Styles.EmptyArea.BackColor = Color.Transparent
            .Styles.EmptyArea.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Both
            ' Painting the empty-area border in the form's back colour makes the area beyond the
            ' last cell blend into the window.
            .Styles.EmptyArea.Border.Color = Me.BackColor
            '*************************************************
            .Font = New Font(FontName, 8.25, FontStyle.Regular)
        End With

        grid.Cols(0).Visible = False

        '*************************************************
        Style0.Font = New Font(FontName, 8.25, FontStyle.Regular)
        Style0.ForeColor = System.Drawing.Color.Black
        Style0.TextAlign = TextAlignEnum.CenterCenter

        Style1.Font = New Font(FontName, 8.25, FontStyle.Bold)
        Style1.ForeColor = System.Drawing.Color.Black
        Style1.TextAlign = TextAlignEnum.LeftCenter

        Style2.Font = New Font(FontName, 8.25, FontStyle.Regular)
        Style2.ForeColor = System.Drawing.Color.Black
        Style2.TextAlign = TextAlignEnum.CenterCenter

        Style3.Font = New Font(FontName, 8.25, FontStyle.Regular)
        Style3.ForeColor = System.Drawing.Color.Black
        Style3.TextAlign = TextAlignEnum.CenterCenter

        Style4.Font = New Font(FontName, 12, FontStyle.Bold)
        Style4.ForeColor = System.Drawing.Color.Black
        Style4.BackColor = System.Drawing.Color.White
        Style4.TextAlign = TextAlignEnum.LeftCenter

        '*************************************************
        Select Case FormID
            Case kfrmSettlLayer
                ' Widths are scaled by DPI_Correction so the columns keep their proportions on
                ' high-DPI displays.
                grid.Cols(1).Width = 40 * DPI_Correction
                grid.Cols(2).Width = 100 * DPI_Correction
                For i As Integer = 3 To nCols Step 1
                    grid.Cols(i).Width = 80 * DPI_Correction
                Next
            Case Else
                grid.Cols(1).Width = 65 * DPI_Correction
                For i As Integer = 2 To nCols Step 1
                    grid.Cols(i).Width = 80 * DPI_Correction
                Next
        End Select

        '*************************************************
        Panel.Dock = DockStyle.Fill
        Panel.RowCount = 2
        Panel.ColumnCount = 1
        ' The toolbar row auto-sizes to the strip and the grid row fills the rest.
        Panel.RowStyles.Add(New System.Windows.Forms.RowStyle(SizeType.AutoSize))
        Panel.RowStyles.Add(New System.Windows.Forms.RowStyle(SizeType.Percent, 100))
        Panel.Controls.Add(Me.ToolStrip, 0, 0)
        Panel.Controls.Add(Me.grid, 0, 1)

        Me.Controls.Add(Panel)

    End Sub
    '*************************************************************************************************************
    Friend Sub Display_Form()
        ' The window stays hidden until an analysis has produced results.
        If Analysis_Marker < 1.0 Then Exit Sub
        DatasetID = 1
        ' Passing False rebuilds the table only if a new analysis finished or a refresh is still
        ' pending.
        Me.Refresh_Form(False)
        Me.Visible = True
        Me.Activate()
        ' Mono never deactivates a window covered while the tree had the focus, so Activate raises
        ' no Activated when it is chosen again; the handler then runs here.
        If PrintInfo.Form <> Me.Name Then Me.OnActivated(EventArgs.Empty)
    End Sub
    '*************************************************************************************************************
    Friend Sub Refresh_Form(ByVal Force_Refresh As Boolean)
        If Analysis_Marker < 1.0 Then Exit Sub

        ' A forced refresh from the menu rebuilds the table even when the analysis has not
        ' changed.
        If Force_Refresh = True Then Refresh_Form_Marker = True

        'this sub is called at end of analysis and from Mainmenu option "Refresh Active Form":
        If Not Old_Analysis_Marker = Analysis_Marker Then 'new analysis has been completed, refresh data:
            Refresh_Form_Marker = True
            Old_Analysis_Marker = Analysis_Marker
        End If
        ' When the analysis is unchanged and no refresh was forced, the grid keeps its current
        ' contents.
        If Refresh_Form_Marker = False Then Exit Sub 'no new analysis

        Refresh_Form_Marker = False

        ToolButtons(0).Enabled = ShowOptionButton

        grid.BeginUpdate()

        ' Cutting the row count back to nRows drops every data row from the previous refresh
        ' before new rows are appended.
        grid.Rows.Count = nRows
        grid.Rows.Fixed = nRows
        grid.Cols.Count = nCols + 1


        '*************************************************
        For iCol As Integer = 1 To nCols
            grid.Cols(iCol).Visible = True
        Next
        ' All merges are cleared first so that merges from the earlier build do not cover the new
        ' rows.
        grid.MergedRanges.Clear()

        Dim FormID As Integer = Me.Tag
        '*************************************************
        Dim cr As CellRange = grid.GetCellRange(0, 0, 0, nCols)
        ' Row 0 is merged across all columns and styled as a title; it stays hidden on screen, and
        ' Print_Form fills it and shows it only while printing.
        grid.MergedRanges.Add(cr)

        cr = grid.GetCellRange(0, 0, 0, nCols)
        cr.Style = grid.Styles(Styles(4))

        grid.Rows(0).Height = 36
        grid.Rows(0).Visible = False
        '*************************************************
        Dim iRow As Integer, iCol1 As Integer, iCol2 As Integer, iVar As Integer, iUnit As Integer, iStyle As Integer, Contents As String

        Dim rCount As Integer 'used to track last defined row
        Dim strText As String

        ' Entry 0 of OutputInfo for this form carries the entry count, and entries 1 to Count each
        ' describe one header cell.
        For i As Integer = 1 To OutputInfo(FormID, 0).Count
            iRow = OutputInfo(FormID, i).Row
            iRow += 1 'plotting data starts on row 1 (fixed rows start on row 0)
            iCol1 = OutputInfo(FormID, i).Col1
            iCol2 = OutputInfo(FormID, i).Col2
            iVar = OutputInfo(FormID, i).VarID
            strText = OutputInfo(FormID, i).Text
            iUnit = OutputInfo(FormID, i).UnitID
            iStyle = OutputInfo(FormID, i).Style

            Contents = ""

            'Col header info passed from calling sub (no need to add output_note):
            If iRow + 1 > grid.Rows.Count Then grid.Rows.Add()

            If iCol1 <> iCol2 Then
                cr = grid.GetCellRange(iRow, iCol1, iRow, iCol2)
                grid.MergedRanges.Add(cr)
            End If
            ' The three sources are applied in turn and the later ones win: unit text replaces
            ' literal text, which in turn replaces a variable's value.
            If iVar > 0 Then Contents = cVariables.Get_Validated_Variable(iVar, 0, 0, 1)
            If Len(strText) > 0 Then Contents = strText
            If iUnit > 0 Then Contents = cVariables.Get_Units_Info(iUnit, True)

            ' A style number of 0 keeps the grid default; any other value indexes Styles, so it
            ' must lie between 1 and 4.
            If iStyle > 0 Then
                cr = grid.GetCellRange(iRow, iCol1, iRow, iCol2)
                cr.Style = grid.Styles(Styles(iStyle))
            End If

            ' The text is written only to the first cell of the range; the merge added above spans
            ' it across the columns up to iCol2.
            grid(iRow, iCol1) = Contents

        Next i

        '*************************************************
        rCount = grid.Rows.Count - 1

        Dim NeedsDepth As Boolean = True
        Dim HasMethod As Boolean = False
        Dim OutputResults() As Integer = {0}
        Dim Is_Settlement As Boolean = False

        ' Each getter returns its record count in element 0. An unmatched form ID keeps {0}, so
        ' the data loop below never runs.
        Select Case FormID
            Case kfrmStressEff
                OutputResults = cUser_Results.Get_Results_Stress_Eff() 'RETURNS ARRAY OF DEPTHS INCLUDING # RECORDS INTO [0]
            Case kfrmStressComp
                OutputResults = cUser_Results.Get_Results_Stress_Comp() 'RETURNS ARRAY OF DEPTHS INCLUDING # RECORDS INTO [0]
            Case kfrmStressTotal
                OutputResults = cUser_Results.Get_Results_Stress_Total() 'RETURNS ARRAY OF DEPTHS INCLUDING # RECORDS INTO [0]
            Case kfrmSettlTotal
                OutputResults = cUser_Results.Get_Results_Settl_Total() 'RETURNS ARRAY OF LAYERS INCLUDING # RECORDS INTO [0]
                Is_Settlement = True
            Case kfrmSettlDiff
                OutputResults = cUser_Results.Get_Results_Settl_Diff() 'RETURNS ARRAY OF LAYERS INCLUDING # RECORDS INTO [0]
                Is_Settlement = True
            Case kfrmSettlComp
                OutputResults = cUser_Results.Get_Results_Settl_Comp() 'RETURNS ARRAY OF LAYERS INCLUDING # RECORDS INTO [0]
                Is_Settlement = True
            Case kfrmSettlLayer
                OutputResults = cUser_Results.Get_Results_Settl_Layer() 'RETURNS ARRAY OF LAYERS INCLUDING # RECORDS INTO [0]
                NeedsDepth = False
            Case kfrmSettlTime
                OutputResults = cUser_Results.Get_Results_Settl_Time() 'RETURNS ARRAY OF TIMES INCLUDING # RECORDS INTO [0]
                NeedsDepth = False
                HasMethod = True
                ' The value read here selects the unit label written to the header cell at row 4,
                ' column 1; any other value leaves that cell as built from OutputInfo.
                Select Case cVariables.Get_Base_Variable(kTime_Scale, kGroup_Settings, 0, 1)
                    Case "Days"
                        grid(4, 1) = "(days)"
                    Case "Months"
                        grid(4, 1) = "(months)"
                    Case "Years"
                        grid(4, 1) = "(years)"
                End Select
        End Select


        '*********************************************************************************
        Dim First_Layer As Boolean = NeedsDepth
        ' LayerID indexes LayerLabel; it advances after each heading is written and is held at 25.
        Dim LayerID As Integer = 1

        For i As Integer = 1 To OutputResults(0)
            ' A heading row is written before the first record and after each record whose depth
            ' equals the current layer's top. If the label text is empty, First_Layer stays True
            ' and the same layer is checked again on the next record.
            If First_Layer And Not LayerLabel(LayerID).Text = "" Then
                grid.Rows.Add()
                rCount += 1
                cr = grid.GetCellRange(rCount, 1, rCount, nCols)
                grid.MergedRanges.Add(cr)
                If Is_Settlement = True Then
                    grid(rCount, 1) = LayerLabel(LayerID).Text & LayerLabel(LayerID).Method
                Else
                    grid(rCount, 1) = LayerLabel(LayerID).Text
                End If
                cr = grid.GetCellRange(rCount, 1, rCount, nCols)
                cr.Style = grid.Styles(Styles(3))
                LayerID += 1
                If LayerID > 25 Then LayerID = 25
                First_Layer = False
            End If
            ' Raising i inside the For loop also carries into the next pass, so the record that is
            ' displayed in place of the current one is not repeated afterwards.
            If HasMethod = False AndAlso CStr(OutputResults(i)).EndsWith("9") AndAlso i < OutputResults(0) Then i += 1
            grid.Rows.Add()
            rCount += 1
            For c As Integer = 1 To nCols
                ' Results is read at the possibly advanced index i, so the displayed values and
                ' the depth test below refer to the same record.
                grid(rCount, c) = Results(i, c)
            Next
            cr = grid.GetCellRange(rCount, 1, rCount, nCols)
            cr.Style = grid.Styles(Styles(0))
            ' Depths are compared as integers scaled by 100000; for example, a Depth_Top of 2.5
            ' matches a result value of 250000.
            If NeedsDepth = True AndAlso CInt(LayerLabel(LayerID).Depth_Top * 100000) = OutputResults(i) Then
                First_Layer = True
            End If
        Next i

        '*************************************************
        grid.EndUpdate()
    End Sub
    '*************************************************************************************************************
    Friend Sub Print_Form()
        'inserted to avoid flicker:
        grid.BeginUpdate()

        '*********************************************************************************
        Dim Title As String = Me.Text

        Dim Footer_Text As String = cVariables.Get_Base_Variable(kProj_Name, kGroup_Info, 0, 1)
        Dim Footer_Left As String = Title & " - " & Footer_Text

        ' The hidden title row gets the window title and footer text and is shown only for the
        ' printout; it is hidden again after PrintGrid returns.
        grid(0, 1) = Footer_Left
        grid.Rows(0).Visible = True
        grid.EndUpdate()

        '*********************************************************************************
        Dim Header_Right As String = MyApp.Title & " (v." & My.Application.Info.Version.Major & "." _
            & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build & "." _
            & My.Application.Info.Version.Revision & ")"

        ' The grid's print routine fills {0} and {1} with the page number and the page count.
        Dim Footer_Right As String = "Page {0} of {1}" '\t is a tab ctrl for footer positioning
        Dim Footer As String = Header_Right & vbTab & Footer_Right & vbTab & Now

        grid.PrintParameters.Footer = Footer
        grid.PrintParameters.FooterFont = New Font(FontName, 10, FontStyle.Regular)

        '*********************************************************************************
        Dim Settings() As String = cPrinting.Get_Printer_Settings() 'dialog is not set for shared printer
        With grid.PrintParameters.PrintDocument
            .DefaultPageSettings.PrinterSettings.PrinterName = Settings(0)
            Application.DoEvents()
            ' The hard margins are read after the printer name is assigned, so they belong to the
            ' selected printer.
            Dim nX As Integer = .DefaultPageSettings.HardMarginX
            Dim nY As Integer = .DefaultPageSettings.HardMarginY
            Dim rMargin(4) As Integer
            ' Margins takes left, right, top and bottom. Each hard margin is subtracted from left
            ' and top and added to right and bottom; for example, a left setting of 50 with nX =
            ' 20 gives 30.
            rMargin(1) = CInt(Settings(1)) - nX
            rMargin(2) = CInt(Settings(2)) + nX
            rMargin(3) = CInt(Settings(3)) - nY
            rMargin(4) = CInt(Settings(4)) + nY
            For i As Integer = 1 To 4
                ' Each margin is held at a minimum of 1 even when the hard margin exceeds the
                ' stored setting.
                If rMargin(i) < 1 Then rMargin(i) = 1
            Next
            grid.PrintParameters.PrintDocument.DefaultPageSettings.Landscape = Settings(5)
            grid.PrintParameters.PrintDocument.DefaultPageSettings.Margins = New System.Drawing.Printing.Margins( _
                rMargin(1), rMargin(2), rMargin(3), rMargin(4))

        End With

        ' The grid is scaled to fit the page width, so wide tables do not spill onto extra pages
        ' horizontally.
        grid.PrintGrid(Me.Text, PrintGridFlags.FitToPageWidth)

        grid.Rows(0).Visible = False
        Application.DoEvents() 'prevents calling form from being left in grayed-out state

    End Sub
    '*************************************************************************************************************
    Friend Function Export_Form_To_Text(ByVal Filepath As String) As Boolean
        ' Failures are logged and reported through the return value instead of being thrown to the
        ' caller.
        Dim Result As Boolean = True

        Try
            Dim FileFlags As Integer = 0
            ' The flags are distinct bits, so adding them gives the same result as combining them
            ' with Or, as long as no flag is added twice.
            FileFlags += C1.Win.C1FlexGrid.FileFlags.AsDisplayed
            FileFlags += C1.Win.C1FlexGrid.FileFlags.IncludeFixedCells
            FileFlags += C1.Win.C1FlexGrid.FileFlags.VisibleOnly
            ' VisibleOnly leaves the hidden column 0 and the hidden title row out of the
            ' comma-separated file.
            grid.SaveGrid(Filepath, FileFormatEnum.TextComma, FileFlags)

        Catch ex As Exception
            AppLog.Add("...Export_Form_To_Text()...")
            AppLog.Add("...FilePath: " & Filepath)
            AppLog.Add("...Form: " & Me.Text)
            AppLog.Add("...Exception: " & ex.Message)
            Result = False
        End Try

        Application.DoEvents() 'prevents calling form from being left in grayed-out state
        Return Result

    End Function
    '*************************************************************************************************************
    Friend Function Export_Form_To_Excel(ByVal Filepath As String) As Boolean
        Dim Result As Boolean = True

        Try
            Dim Sheet_Label As String = Me.Text

            If Len(Sheet_Label) > 31 Then 'Excel sheet names cannot be more than 31 characters
                ' 28 characters plus the three dots give exactly 31; for example, a 40-character
                ' title keeps its first 28 characters.
                Sheet_Label = Sheet_Label.Substring(0, 28) & "..."
            End If

            Dim FileFlags As Integer = 0
            FileFlags += C1.Win.C1FlexGrid.FileFlags.IncludeFixedCells
            FileFlags += C1.Win.C1FlexGrid.FileFlags.IncludeMergedRanges

            grid.SaveExcel(Filepath, Sheet_Label, FileFlags)

        Catch ex As Exception
            AppLog.Add("...Export_Form_To_Excel()...")
            AppLog.Add("...FilePath: " & Filepath)
            AppLog.Add("...Form: " & Me.Text)
            AppLog.Add("...Exception: " & ex.Message)
            Result = False
        End Try

        Application.DoEvents() 'prevents calling form from being left in grayed-out state
        Return Result

    End Function
    '*************************************************************************************************************
    Private Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' sender must be a ToolStripButton.
        Dim Button As ToolStripButton = CType(sender, ToolStripButton)
        Dim This_FormID As Integer = Me.Tag
        ' The dispatch matches the Name given to the button in Initialize_Form, so renaming the
        ' button means changing this case as well.
        Select Case Button.Name
            Case "Display Options"
                cForm_Action.Show_Specific_Form("frmOutOption", This_FormID)
        End Select
    End Sub
    '*************************************************************************************************************
    Private Sub frmOutput_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' hide but do not close forms:
        If e.CloseReason = CloseReason.UserClosing Then
            ' Only a close started by the user is cancelled, so the form and its grid survive and
            ' Display_Form can show them again; other close reasons go ahead.
            e.Cancel = True
            Me.Hide()
        End If
    End Sub
    '*************************************************************************************************************
    Private Sub frmOutput_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        '*************************************************
        grid.ScrollBars = ScrollBars.Both
        grid.ScrollOptions = ScrollFlags.DelayedScroll

        '*************************************************
        cOutput_Options.Enable_Output_Options(Me.Name)

        '*************************************************
        PrintInfo.Form = Me.Name
        ' PrintInfo is shared state that tells the main menu and toolbar which form to print or
        ' export, so it is updated whenever this window gains focus.
        PrintInfo.Export = Me.Name
        PrintInfo.Topic = Me.Text

        '*************************************************
        Dim Menu_Text As String = "Print " & PrintInfo.Topic & "..."
        ' The print and export menu entries are relabelled with this window's title each time it
        ' becomes active.
        cMainMenu.Modify_Menu_Item(mnuPrint, Menu_Text, True, True, False)
        cToolbar.Modify_Toolbar_Button(btnPrint, Menu_Text, 0, True, True, False)

        Menu_Text = "Export " & PrintInfo.Topic & " to Text File..."
        cMainMenu.Modify_Menu_Item(mnuExport_Results, Menu_Text, True, True, False)

        '*************************************************
        Dim This_FormID As Integer = Me.Tag
        ' Passes this form's ID so the chart window can match what this table shows.
        frmChart.Synchronize_ChartID(This_FormID)

    End Sub
    '*************************************************************************************************************
End Class
