Imports System.Globalization
Imports C1.Win.C1FlexGrid

''' <summary>
''' Holds one input window per form ID. Initialize_Form builds the toolbar, grid and panel once.
''' Display_Form and Refresh_Form then rebuild the rows from InputInfo for the current GroupID, and
''' the grid events check edits, show descriptions and enable the list buttons. Initialize_Form must
''' run before the others, because Refresh_Form and grid_EnterCell index ToolButtons, which only it
''' creates.
''' </summary>
Public Class frmInput

    Dim Panel As New TableLayoutPanel
    Dim ToolStrip As New ToolStrip
    Dim ToolButtons() As ToolStripButton
    Dim ToolSeparators() As ToolStripSeparator
    Dim Description As New RichTextBox
    Dim RTF_Cell As New RichTextBox
    Dim Pict As New PictureBox
    ''' <summary>
    ''' Declared before the style fields below because their initializers call grid.Styles.Add.
    ''' Field initializers run in order, so moving this line after them would reach a grid that does
    ''' not exist yet.
    ''' </summary>
    Private WithEvents grid As New C1FlexGrid
    ''' <summary>
    ''' Supplies the pictures shown on excavation and load forms; the toolbar icons come from the
    ''' designer's ImageList1 instead.
    ''' </summary>
    Dim ImageList As ImageList = frmImages.Loads
    Dim _rtf As New clsRTF

    Dim FontName As String = "Tahoma"
    Dim FontSize As Single = 8.25
    ''' <summary>
    ''' Maps a variable's integer VariableInfo.Style to one of the named grid styles added below.
    ''' Index 8 is also the print title style, so Style values must stay within 0 to 8.
    ''' </summary>
    Dim Styles As String() = {"Style0", "Style1", "Style2", "Style3", "Style4", "Style5", "Style6", "Style7", "Style8"}
    Dim Style0 As CellStyle = grid.Styles.Add("Style0")
    Dim Style1 As CellStyle = grid.Styles.Add("Style1")
    Dim Style2 As CellStyle = grid.Styles.Add("Style2")
    Dim Style3 As CellStyle = grid.Styles.Add("Style3")
    Dim Style4 As CellStyle = grid.Styles.Add("Style4")
    Dim Style5 As CellStyle = grid.Styles.Add("Style5")
    Dim Style6 As CellStyle = grid.Styles.Add("Style6")
    Dim Style7 As CellStyle = grid.Styles.Add("Style7")
    Dim Style8 As CellStyle = grid.Styles.Add("Style8")

    ''' <summary>
    ''' Set to 0 when GroupID is 1 and to 1 otherwise; it is passed to every read and write of a
    ''' variable value.
    ''' </summary>
    Dim DatasetID As Integer
    ''' <summary>
    ''' Widths for the value columns 8 to 11, with index n going to column n + 8. A width of 0 or
    ''' less leaves that column's width unchanged.
    ''' </summary>
    Dim Col_Width(3) As Integer
    Dim Row_MinSize As Integer

    Dim Pic_Width As Single
    Dim Show_Toolbar As Boolean
    Dim Debug_Mode As Boolean = False
    ''' <summary>
    ''' Starts True so grid_EnterCell ignores the cell moves made while rows are built. Refresh_Form
    ''' clears it at its end, and grid_EnterCell sets it briefly around its own Col change.
    ''' </summary>
    Dim Skip_grid_EnterCell As Boolean = True
    ''' <summary>
    ''' Set by grid_ValidateEdit and read by grid_AfterEdit, so an edit whose checked value equals
    ''' the old one skips the after-edit action.
    ''' </summary>
    Dim Skip_After_Edit As Boolean = False

    ''' <summary>
    ''' GroupID is the group shown. Old_GroupID of -1 means the form was never displayed.
    ''' Refresh_Form_Marker says the rows must be rebuilt on the next Refresh_Form.
    ''' </summary>
    Dim GroupID As Integer = 0
    Dim Old_GroupID As Integer = -1
    Dim Refresh_Form_Marker As Boolean = True
    ''' <summary>
    ''' A fixed culture for parsing the "n." array keys, so the decimal point reads the same under
    ''' any user locale.
    ''' </summary>
    Dim US_Culture As New CultureInfo("en-US")


    'Form Initialization
    Friend Sub Initialize_Form(ByVal FormID As Integer, ByVal FormOptions() As Object)

        'Map Column Width
        Col_Width(0) = CInt(FormOptions(0))
        ' FormOptions holds, in order, the widths of the first three value columns, the picture
        ' width and the toolbar flag. The fourth value column always gets 1 and relies on
        ' ExtendLastCol to fill the remaining space.
        Col_Width(1) = CInt(FormOptions(1))
        Col_Width(2) = CInt(FormOptions(2))
        Col_Width(3) = 1

        'Set Picture Width
        Pic_Width = CSng(FormOptions(3))

        'Show Toolbar
        Show_Toolbar = CBool(FormOptions(4))

        'Scale Column Width
        For k As Integer = 0 To 3
            ' Scales by the DPI factor and rounds. For example, a width of 120 at factor 1.25
            ' gives 150, and the fixed 1 of the last column gives CInt(1.25) = 1.
            Col_Width(k) = CInt(Col_Width(k) * cAdmin.DPI_Correction)
        Next

        'Set Minimum Row Size
        Row_MinSize = CInt(16 * cAdmin.DPI_Correction)

        'Check if Debug Mode is ON
        If cActivation.ValidateModuleCode("X") Then Debug_Mode = True

        'Add to AllForms
        All_Forms.Add(Me)

        'Set Form ID
        Me.Tag = FormID

        'Set to mdiparent
        Me.MdiParent = frmMain

        'Set Minimize Box (True/False)
        Me.MinimizeBox = False

        'Set Form's Position in pixels(Window state must be normal)
        Dim Form_Width As Integer = cVariables.Get_Base_Variable(50, FormID, 0, 0)
        ' Form_Width and Form_Height become the width and height, Form_Left and Form_Top become the
        ' X and Y of the location, and a Form_State of 2 maximizes the window.
        Dim Form_Height As Integer = cVariables.Get_Base_Variable(51, FormID, 0, 0)
        Dim Form_Left As Integer = cVariables.Get_Base_Variable(52, FormID, 0, 0)
        Dim Form_Top As Integer = cVariables.Get_Base_Variable(53, FormID, 0, 0)
        Dim Form_State As Integer = cVariables.Get_Base_Variable(54, FormID, 0, 0)

        'Validate
        Dim Errors_Found As Boolean = False

        'Form_Width > 50, Form_Width < Screen Width
        If Form_Width < 50 Then Errors_Found = True
        If Form_Width > My.Computer.Screen.WorkingArea.Width Then Errors_Found = True

        'Form_Height > 50, Form_Height < Screen Height
        If Form_Height < 50 Then Errors_Found = True
        If Form_Height > My.Computer.Screen.WorkingArea.Height Then Errors_Found = True

        'Form_Left > 0, Form_Left < Screen Width
        If Form_Left < 0 Then Errors_Found = True
        If Form_Left > My.Computer.Screen.WorkingArea.Width Then Errors_Found = True

        'Form_Top > 0, Form_Top < Screen Height
        If Form_Top < 0 Then Errors_Found = True
        If Form_Top > My.Computer.Screen.WorkingArea.Height Then Errors_Found = True

        ' One bad bound discards all four size and position values, but not Form_State. The fallback
        ' staggers windows by form ID: FormID 3 gives a 400 x 450 window at X 210, Y 30.
        If Errors_Found Then
            Form_Width = 400 : Form_Height = 450
            Form_Top = FormID * 10
            Form_Left = FormID * 20 + 150
        End If

        Me.Size = New System.Drawing.Size(Form_Width, Form_Height)
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New System.Drawing.Point(Form_Left, Form_Top)

        ' Only Maximized (2) maximizes; any other stored value opens the window in the normal state.
        If Form_State = FormWindowState.Maximized Then
            Me.WindowState = FormWindowState.Maximized
        Else
            Me.WindowState = FormWindowState.Normal
        End If

        'Tool Strip
        ToolStrip.Dock = DockStyle.Fill
        ToolStrip.AutoSize = False
        ToolStrip.Height = CInt(30 * cAdmin.DPI_Correction)
        ToolStrip.Visible = Show_Toolbar

        ' i is shared by the three button blocks below, so buttons 0, 1 and 2 are Insert_Above,
        ' Insert_Below and Delete_Record. Refresh_Form and grid_EnterCell rely on these positions.
        Dim i As Integer = -1

        ReDim ToolButtons(2)
        ReDim ToolSeparators(1)


        'Insert Row Above
        i += 1
        ToolButtons(i) = New ToolStripButton
        ToolButtons(i).Name = "Insert_Above"
        ToolButtons(i).Text = "Insert Above"
        ToolButtons(i).Image = ImageList1.Images(0)
        ToolButtons(i).ToolTipText = "Insert new entry above selected record"
        ToolButtons(i).Visible = True
        ' All buttons start disabled; grid_EnterCell enables them only on rows whose ArrayRef is
        ' above 0.
        ToolButtons(i).Enabled = False
        ToolButtons(i).Checked = False
        ToolButtons(i).DisplayStyle = ToolStripItemDisplayStyle.Image
        ' Button_Click serves all three buttons and tells them apart by Name, so these Name
        ' strings must match its Case labels.
        AddHandler ToolButtons(i).Click, AddressOf Button_Click
        ToolStrip.Items.Add(ToolButtons(i))

        'Insert Row Below
        i += 1
        ToolButtons(i) = New ToolStripButton
        ToolButtons(i).Name = "Insert_Below"
        ToolButtons(i).Text = "Insert Below"
        ToolButtons(i).Image = ImageList1.Images(1)
        ToolButtons(i).ToolTipText = "Insert new entry below selected record"
        ToolButtons(i).Visible = True
        ToolButtons(i).Enabled = False
        ToolButtons(i).Checked = False
        ToolButtons(i).DisplayStyle = ToolStripItemDisplayStyle.Image
        AddHandler ToolButtons(i).Click, AddressOf Button_Click
        ToolStrip.Items.Add(ToolButtons(i))

        'Delete Row
        i += 1
        ToolButtons(i) = New ToolStripButton
        ToolButtons(i).Name = "Delete_Record"
        ToolButtons(i).Text = "Delete Record"
        ToolButtons(i).Image = ImageList1.Images(2)
        ToolButtons(i).ToolTipText = "Delete selected record"
        ToolButtons(i).Visible = True
        ToolButtons(i).Enabled = False
        ToolButtons(i).Checked = False
        ToolButtons(i).DisplayStyle = ToolStripItemDisplayStyle.Image
        AddHandler ToolButtons(i).Click, AddressOf Button_Click
        ToolStrip.Items.Add(ToolButtons(i))

        'Separator
        ToolSeparators(1) = New ToolStripSeparator
        ToolSeparators(1).Name = "Separator 1"
        ToolSeparators(1).Visible = True
        ToolStrip.Items.Add(ToolSeparators(1))

        With grid
            ' Custom merging means only the ranges in MergedRanges merge. Refresh_Form fills that
            ' list with the header range and with merges inside each row.
            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
            .Dock = DockStyle.Fill
            ' OwnerDraw makes grid_OwnerDrawCell run for every cell, so RTF values can be
            ' rendered.
            .DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.OwnerDraw
            .BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Fixed3D
            .KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
            .SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
            .HighLight = C1.Win.C1FlexGrid.HighLightEnum.WithFocus
            ' Row 0 is the single fixed row. Refresh_Form uses it as a hidden title row that only
            ' Print_Form shows.
            .Rows.Count = 1
            .Rows.Fixed = 1
            .Styles("Fixed").WordWrap = True

            'Set Row Height
            .Rows.MinSize = Row_MinSize

            .Cols.Fixed = 0
            ' Columns 0 to 7 hold the row number, level, ArrayRef, four VarIDs and the array key;
            ' columns 8 to 11 hold the four values. Column n - 5 always holds the VarID of value
            ' column n.
            .Cols.Count = 12
            ' Tree symbols and indentation are drawn in the first value column, from each row's
            ' Node.Level set in Refresh_Form.
            .Tree.Column = 8
            .Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.Symbols
            .Tree.Indent = 10
            .ExtendLastCol = True

            'Empty Area
            .Styles.EmptyArea.BackColor = System.Drawing.Color.Transparent
            .Styles.EmptyArea.Border.Direction = C1.Win.C1FlexGrid.BorderDirEnum.Both
            .Styles.EmptyArea.Border.Color = Me.BackColor

            'Grid Font
            .Font = New Drawing.Font(FontName, FontSize, FontStyle.Regular)
        End With

        'Map Styles
        With Style0
            .Font = New Drawing.Font(FontName, FontSize, FontStyle.Regular)
            .ForeColor = Color.Black
            .TextAlign = TextAlignEnum.LeftCenter
            .Trimming = StringTrimming.EllipsisCharacter
        End With

        With Style1
            .Font = New Drawing.Font(FontName, FontSize, FontStyle.Regular)
            .ForeColor = Color.Black
            .TextAlign = TextAlignEnum.LeftCenter
        End With

        With Style2
            .Font = New Drawing.Font(FontName, FontSize, FontStyle.Bold)
            .ForeColor = Color.Black
            .BackColor = Me.BackColor
            .TextAlign = TextAlignEnum.LeftCenter
        End With

        With Style3
            .Font = New Drawing.Font(FontName, FontSize, FontStyle.Regular)
            .ForeColor = Color.Black
            .BackColor = Me.BackColor
            .TextAlign = TextAlignEnum.LeftCenter


        End With

        With Style4
            .Font = New Drawing.Font(FontName, FontSize, FontStyle.Bold)
            .ForeColor = Color.Black
            .TextAlign = TextAlignEnum.CenterCenter
        End With

        With Style5
            .Font = New Drawing.Font(FontName, FontSize, FontStyle.Regular)
            .ForeColor = Color.Black
            .TextAlign = TextAlignEnum.CenterCenter
        End With

        'Error Style
        With Style6
            .Font = New Drawing.Font(FontName, FontSize, FontStyle.Regular)
            .ForeColor = Color.Crimson
            .TextAlign = TextAlignEnum.LeftCenter
        End With


        'Disabled Style
        With Style7
            .Font = New Drawing.Font(FontName, FontSize, FontStyle.Regular)
            .ForeColor = Color.Black
            .BackColor = Color.FloralWhite
            .TextAlign = TextAlignEnum.LeftCenter
        End With


        With Style8
            .Font = New Drawing.Font(FontName, 12, FontStyle.Bold)
            .ForeColor = Color.Black
            .BackColor = Color.White
            .TextAlign = TextAlignEnum.LeftCenter
        End With

        ' There must be exactly twelve names, one per column, because the loop indexes Col_Names
        ' by column. Later code reaches columns both by these names and by position.
        Dim Headers As String = "Row|Level|ArrayRef|VarID1|VarID2|VarID3|VarID4|ArrayID|Val1|Val2|Val3|Val4"
        Dim Col_Names() As String = Headers.Split("|"c)

        For i = 0 To grid.Cols.Count - 1
            grid.Cols(i).Name = Col_Names(i)
        Next

        ' Only the array key and the values stay visible; the hidden columns keep the IDs that the
        ' events read back.
        grid.Cols("Row").Visible = False
        grid.Cols("Level").Visible = False
        grid.Cols("ArrayRef").Visible = False
        grid.Cols("VarID1").Visible = False
        grid.Cols("VarID2").Visible = False
        grid.Cols("VarID3").Visible = False
        grid.Cols("VarID4").Visible = False

        grid.Cols("Val1").Visible = True
        grid.Cols("Val2").Visible = True
        grid.Cols("Val3").Visible = True
        grid.Cols("Val4").Visible = True

        grid.Cols("ArrayID").Width = CInt(20 * cAdmin.DPI_Correction)
        grid.Cols("ArrayID").Style = Style3

        'Description and other Formatting
        With Description
            .Dock = DockStyle.Fill
            .BorderStyle = BorderStyle.None
            .BackColor = Me.BackColor
            .ReadOnly = True
            .TabStop = False
            .Multiline = True
            .Font = New Drawing.Font(FontName, FontSize, FontStyle.Regular)
        End With

        ' RTF_Cell is never placed on the form. Refresh_Form uses it only to turn text containing
        ' "<" into RTF.
        RTF_Cell.BackColor = Me.BackColor
        RTF_Cell.Font = New Drawing.Font(FontName, FontSize, FontStyle.Regular)

        'Picture
        With Pict
            .Dock = DockStyle.Fill
            .BackColor = Color.White
            .BorderStyle = BorderStyle.Fixed3D
            .SizeMode = PictureBoxSizeMode.CenterImage
        End With

        'Table Layout
        With Panel
            ' Three rows: the toolbar at its natural height, the grid taking the main share, and
            ' the description at a fixed 50 pixels scaled for DPI.
            .Dock = DockStyle.Fill
            .RowCount = 3
            .RowStyles.Add(New RowStyle(SizeType.AutoSize))
            .RowStyles.Add(New RowStyle(SizeType.Percent, 90))
            Dim Row3 As Integer = CInt(50 * cAdmin.DPI_Correction)
            .RowStyles.Add(New RowStyle(SizeType.Absolute, Row3))
            .ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            .ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 50))

            ' A positive Pic_Width adds a second column whose picture spans all three rows.
            ' Otherwise the panel has one column and the picture is never added.
            If Pic_Width > 0 Then
                .ColumnCount = 2
                Pict.Visible = True
                .ColumnStyles.Item(1).SizeType = SizeType.Absolute
                .ColumnStyles.Item(1).Width = Pic_Width
                .Controls.Add(Pict, 1, 0)
                .SetRowSpan(Pict, 3)
            Else
                Pict.Visible = False
                .ColumnCount = 1
            End If

            .Controls.Add(ToolStrip, 0, 0)
            .Controls.Add(grid, 0, 1)
            .Controls.Add(Description, 0, 2)
        End With
        Me.Controls.Add(Panel)
    End Sub


    ''' <summary>
    ''' Rebuilds the rows only when the group changes. Showing the same group again keeps the grid
    ''' as it is, including its current cell, unless something forces a refresh.
    ''' </summary>
    Friend Sub Display_Form(ByVal New_GroupID As Integer)

        'Refresh when GroupID is Changed
        If New_GroupID <> Old_GroupID Then Refresh_Form_Marker = True
        Old_GroupID = New_GroupID

        'Refresh Form
        GroupID = New_GroupID
        ' DatasetID is 0 only for group 1.
        DatasetID = 1
        If GroupID = 1 Then DatasetID = 0
        Refresh_Form(False)
        Me.Visible = True
        Me.Activate()
        ' Mono never deactivates a window covered while the tree had the focus, so Activate raises
        ' no Activated when it is chosen again; the handler then runs here.
        If PrintInfo.Form <> Me.Name Then Me.OnActivated(EventArgs.Empty)

    End Sub

    'Refresh and Populate the Form
    Friend Sub Refresh_Form(ByVal Force_Refresh As Boolean)

        ' A forced refresh still does nothing until Display_Form has set Old_GroupID. The marker
        ' is cleared before the rebuild, so each change leads to one rebuild.
        If Force_Refresh Then Refresh_Form_Marker = True
        If Old_GroupID = -1 Then Refresh_Form_Marker = False
        If Not Refresh_Form_Marker Then Exit Sub
        Refresh_Form_Marker = False

        'Load Soil Label
        Select Case Me.Name

            ' Behaviour is chosen by Me.Name, so each instance must carry one of these names. Any
            ' other name skips the title and visibility step.
            Case "frmLayer"
                Dim value As String = cVariables.Get_Base_Variable(201, GroupID, 0, 1)
                Me.Text = "Soil Layer: " & value
                cSoil_Action.Set_Visibility(GroupID)

            Case "frmPore"
                Dim value As String = ""
                Select Case GroupID
                    ' Group 131 takes its title from a different base variable than other pore
                    ' pressure groups.
                    Case 131
                        value = cVariables.Get_Base_Variable(501, GroupID, 0, 1)
                    Case Else
                        value = cVariables.Get_Base_Variable(503, GroupID, 0, 1)
                End Select

                Me.Text = "Pore Pressure: " & value
                cPore_Action.Set_Visibility(GroupID)

            Case "frmExcv"
                Dim value As String = cVariables.Get_Base_Variable(601, GroupID, 0, 1)
                Me.Text = "Excavation: " & value
                cLoad_Action.Set_Visibility(9, GroupID)
                ' The returned number indexes frmImages.Loads to choose the picture.
                Dim ID As Integer = cLoad_Action.Set_Visibility(9, GroupID)
                Pict.Image = ImageList.Images(ID)

            Case "frmLoad"
                Dim value As String = cVariables.Get_Base_Variable(602, GroupID, 0, 1)
                Me.Text = "Load: " & value
                Dim ID As Integer = cLoad_Action.Set_Visibility(10, GroupID)
                Pict.Image = ImageList.Images(ID)

            Case "frmMeshXY"
                ' The mesh XY form widens the array key column to 30 pixels scaled for DPI.
                grid.Cols("ArrayID").Width = CInt(30 * cAdmin.DPI_Correction)

        End Select

        ' Buttons stay disabled after a rebuild until grid_EnterCell lands on an array row.
        ToolButtons(0).Enabled = False
        ToolButtons(1).Enabled = False
        ToolButtons(2).Enabled = False

        Skip_grid_EnterCell = True


        '------Header START---------
        Dim row_index As Integer = 0

        'Add first row for merged header
        grid.Rows.Count = 1

        'Header
        grid.MergedRanges.Clear()
        ' Columns 7 to 11 of row 0 merge into one title cell in Style8, which Print_Form fills.
        ' Clearing MergedRanges first drops the merges of the previous rebuild.
        Dim Merge_Range As CellRange = grid.GetCellRange(0, 7, 0, 11)
        grid.MergedRanges.Add(Merge_Range)

        'Define Cell Range
        Dim R0 As CellRange = grid.GetCellRange(0, 7, 0, 11)
        R0.Style = grid.Styles.Item(Styles(8))

        'Set Header Row size
        grid.Rows(0).Height = 36

        'Hide Header
        grid.Rows(0).Visible = False
        '------Header End---------

        Dim Level As Integer = 0
        Dim i As Integer = 0
        Dim New_Level As Boolean = False

        'Loop through all records
        Dim FormID As Integer = Me.Tag
        ' InputInfo(FormID, 0).Count gives the number of records for this form ID, stored from index 1.
        ' Each visible record yields one row, or one row per array entry.
        For j As Integer = 1 To InputInfo(FormID, 0).Count

            Level = InputInfo(FormID, j).Level

            'Update Grid
            grid.BeginUpdate()

            Dim VarID(4) As Integer
            VarID(1) = InputInfo(FormID, j).VarID1
            VarID(2) = InputInfo(FormID, j).VarID2
            VarID(3) = InputInfo(FormID, j).VarID3
            VarID(4) = InputInfo(FormID, j).VarID4

            'Get VarID from RevVarID, then Visibility
            Dim k As Integer = RevVarID(VarID(1))

            Dim Mode As String = VariableInfo(k).Mode
            ' The change is kept in the shared VariableInfo table, so the variable stays hidden on
            ' later rebuilds.
            If Not cActivation.ValidateModuleCode(Mode) Then VariableInfo(k).Visible = False
            If VariableInfo(k).Visible Then

                Dim ArrayID As String = ""

                Dim ArrayRef As Integer = InputInfo(FormID, j).ArrayRef
                ' For array records, i counts entries 1, 2, 3 and so on, and the base variable at
                ' ArrayRef gives the entry count max. i goes back to 0 only at the next visible
                ' record without an array.
                If ArrayRef > 0 Then

                    i += 1
                    Dim max As Integer = cVariables.Get_Base_Variable(ArrayRef, GroupID, 0, 1)

                    New_Level = False

                    ' New_Level makes the loop revisit the same record. With max 3 the record
                    ' makes rows "1.", "2." and "3.", and only at i = 3 does j move on. A max of 0
                    ' or below still yields one row, "1.".
                    If i < max Then
                        New_Level = True
                    End If
                    ArrayID = i & "."
                Else
                    i = 0
                    New_Level = False
                End If
                ' i carries the entry number, 0 for non-array rows, into Get_Validated_Variable
                ' so each row reads its own array element.

                'Add new row for each record
                grid.Rows.Add()

                row_index += 1

                ' Row numbers run 1, 2, 3 in display order.
                grid(row_index, "Row") = row_index
                grid(row_index, "Level") = Level
                grid(row_index, "ArrayRef") = ArrayRef
                grid(row_index, "ArrayID") = ArrayID

                Dim Old_VarID As Integer = -1, Val_New As String = ""
                ' VarIDs go to columns 3 to 6 and values to columns 8 to 11. A VarID equal to the
                ' one before it reuses the last value without reading it again.
                For l As Integer = 1 To 4
                    grid(row_index, l + 2) = VarID(l)
                    If VarID(l) <> Old_VarID Then
                        Val_New = cVariables.Get_Validated_Variable(VarID(l), GroupID, i, DatasetID)

                        If l = 1 Then
                            ' Only the first value is checked for "<". Such text is loaded into
                            ' RTF_Cell, and its RTF form, after cRTF.Validate_RTF_String, becomes
                            ' the cell value that grid_OwnerDrawCell renders.
                            Dim pos As Integer = InStr(Val_New, "<")
                            If pos > 0 Then
                                RTF_Cell.Text = Val_New
                                Val_New = cRTF.Validate_RTF_String(RTF_Cell.Rtf)
                            End If
                        End If


                        grid(row_index, l + 7) = Val_New
                        Old_VarID = VarID(l)
                    Else
                        grid(row_index, l + 7) = Val_New
                    End If

                    Dim Cell_Range As CellRange = grid.GetCellRange(row_index, l + 7, row_index, l + 7)
                    k = RevVarID(VarID(l))
                    ' Each value cell gets the named style indexed by its variable's Style.
                    Cell_Range.Style = grid.Styles.Item(Styles(VariableInfo(k).Style))

                Next

                'Merge Cells
                For l As Integer = 2 To 4
                    ' Finds the first VarID equal to its left neighbour and merges from the
                    ' neighbour's value column through column 11. VarIDs 5, 7, 7, 7 merge columns
                    ' 9 to 11 into one cell. Exit For allows only one merge per row.
                    If VarID(l) = VarID(l - 1) Then
                        Merge_Range = grid.GetCellRange(row_index, l + 6, row_index, 11)
                        grid.MergedRanges.Add(Merge_Range)
                        Exit For
                    End If
                Next

                'Collapse Level
                grid.Rows(row_index).IsNode = True
                ' Every row is a tree node at the record's Level, which the tree in column 8 uses
                ' for outlining.
                grid.Rows(row_index).Node.Level = Level


                If New_Level Then
                    ' In a VB For loop, lowering j makes the Next step land on the same record
                    ' again.
                    j = j - 1
                End If


                ' Stops after 251 rows. EndUpdate is called before leaving so painting resumes.
                If row_index > 250 Then
                    grid.EndUpdate()
                    Exit For
                End If
            End If

            ' BeginUpdate and EndUpdate wrap each record, including invisible ones, so the calls
            ' always come in pairs.
            grid.EndUpdate()
        Next


        'Set Column Width
        For j As Integer = 8 To 11
            ' Column j gets Col_Width(j - 8) only when that width is positive.
            If Col_Width(j - 8) > 0 Then
                grid.Cols(j).Width = Col_Width(j - 8)
            End If
        Next

        ' Clears the description left from the previous cell before grid_EnterCell is allowed to
        ' run again.
        Description.Text = ""
        Skip_grid_EnterCell = False


    End Sub

    ''' <summary>
    ''' Shows the hidden title row with the form title and a group label, sets the footer, printer
    ''' and margins from cPrinting, prints, then hides the row again.
    ''' </summary>
    Friend Sub Print_Form()

        'Print Grid with Header
        '----======================-------
        grid.BeginUpdate()

        'Get Grid Form Title
        Dim Title_Old As String = Me.Text

        'Get Group Label - Fourth Sublayer for now
        Dim Group_Label As String = cVariables.Get_Base_Variable(kProj_Name, kGroup_Info, 0, 1)
        ' The title goes into column 7, the first cell of the merged header range, so it spans the
        ' value columns.
        Dim Title_New As String = Title_Old & " - " & Group_Label

        'Write New Title
        grid(0, 7) = Title_New

        'Make Row Visible
        grid.Rows(0).Visible = True

        grid.EndUpdate()
        '----=================---------

        'Setup Header/Footer for Grid
        Dim Header As String = MyApp.Title & " (v."
        Header += My.Application.Info.Version.Major & "."
        Header += My.Application.Info.Version.Minor & "."
        Header += My.Application.Info.Version.Build & "."
        Header += My.Application.Info.Version.Revision & ")"

        Dim Pages As String = "Page {0} of {1}"
        ' The footer parts are separated by tabs, and the {0} and {1} page placeholders are left
        ' for the grid's printing to fill.
        Dim Footer As String = Header & vbTab & Pages & vbTab & Now

        grid.PrintParameters.Footer = Footer
        grid.PrintParameters.FooterFont = New Drawing.Font(FontName, 10, FontStyle.Regular)

        'Get Printer Settings
        Dim Printer_Settings() As String
        Printer_Settings = cPrinting.Get_Printer_Settings()

        'Assign Printer Name
        Dim PrintDocument As System.Drawing.Printing.PrintDocument
        PrintDocument = grid.PrintParameters.PrintDocument

        ' The named printer is set before the hard margins are read, since HardMarginX and
        ' HardMarginY come from that printer's page settings.
        PrintDocument.DefaultPageSettings.PrinterSettings.PrinterName = Printer_Settings(0)
        Application.DoEvents()

        'Get Printer Margins
        Dim dMarginX As Integer = CInt(PrintDocument.DefaultPageSettings.HardMarginX)
        Dim dMarginY As Integer = CInt(PrintDocument.DefaultPageSettings.HardMarginY)

        Dim Margins(4) As Integer
        ' Stored margins are shifted by the printer's hard margins, left and top down and right
        ' and bottom up, then raised to at least 1. A left margin of 50 with a hard margin of 60
        ' gives -10, printed as 1.
        Margins(1) = CInt(Printer_Settings(1)) - dMarginX
        Margins(2) = CInt(Printer_Settings(2)) + dMarginX
        Margins(3) = CInt(Printer_Settings(3)) - dMarginY
        Margins(4) = CInt(Printer_Settings(4)) + dMarginY

        For i As Integer = 1 To 4
            If Margins(i) < 1 Then Margins(i) = 1
        Next
        grid.PrintParameters.PrintDocument.DefaultPageSettings.Landscape = CBool(Printer_Settings(5))
        ' Margins takes left, right, top and bottom in that order, matching indexes 1 to 4.
        grid.PrintParameters.PrintDocument.DefaultPageSettings.Margins = New System.Drawing.Printing.Margins(Margins(1), Margins(2), Margins(3), Margins(4))

        ' The grid is fitted to the page width with its last column extended, and Me.Text is
        ' passed as the print job's name.
        grid.PrintGrid(Me.Text, PrintGridFlags.FitToPageWidth Or PrintGridFlags.ExtendLastCol)

        '----======================-------
        grid.Rows(0).Visible = False
        '----=================---------
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Writes Value into every value cell whose VarID matches, in rows whose array key equals
    ''' ArrayID followed by "." (ArrayID 4 matches "4."), or is empty when ArrayID is 0. Only the
    ''' grid cells change here.
    ''' </summary>
    Friend Sub Refresh_Value(ByVal Value As String, ByVal VarID As Integer, ByVal ArrayID As Integer)

        Dim ArrayKey As String = ""
        If ArrayID > 0 Then ArrayKey = ArrayID & "."

        For Row As Integer = 0 To grid.Rows.Count - 1
            If CStr(grid(Row, "ArrayID")) = ArrayKey Then

                ' Columns 3 to 6 hold VarIDs, so j + 5 is the value column of a match. A row can
                ' hold the same VarID more than once, and every matching cell is set.
                For j As Integer = 3 To 6
                    If CInt(grid(Row, j)) = VarID Then
                        grid(Row, j + 5) = Value
                    End If
                Next


            End If

        Next

    End Sub

    ''' <summary>
    ''' Moves the current cell to the value column of VarID in the row keyed by ArrayID. The inner
    ''' Exit For stops at the first matching column, but a later matching row still overrides an
    ''' earlier one.
    ''' </summary>
    Friend Sub Set_Focus(ByVal VarID As Integer, ByVal ArrayID As Integer)

        Dim ArrayKey As String = ""
        If ArrayID > 0 Then ArrayKey = ArrayID & "."

        For Row As Integer = 0 To grid.Rows.Count - 1
            If CStr(grid(Row, "ArrayID")) = ArrayKey Then

                For j As Integer = 3 To 6
                    If CInt(grid(Row, j)) = VarID Then
                        grid.Row = Row
                        grid.Col = j + 5
                        Exit For
                    End If
                Next

            End If

        Next

    End Sub
#Region "Toolbar"

    ''' <summary>
    ''' FinishEditing first closes any open editor, so its validation and after-edit action run
    ''' before records shift.
    ''' </summary>
    Private Sub Button_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        'Finish Editing if applicable
        grid.FinishEditing()

        'Get Button Name
        Dim Button_Pressed As ToolStripButton = sender

        'Handle Action:
        Select Case Me.Name

            Case "frmMeshXY"
                'Get Current Row
                Dim Row As Integer = grid.Row

                'Check for ArrayID
                Dim ArrayID As Integer = 0
                Dim ArrayKey As String = grid.Item(Row, "ArrayID")
                ' With AllowDecimalPoint and the US culture, "3." parses to 3. Rows with an empty
                ' key leave ArrayID at 0, and then the buttons do nothing.
                If Len(ArrayKey) > 0 Then ArrayID = Integer.Parse(ArrayKey, NumberStyles.AllowDecimalPoint, US_Culture)

                If ArrayID > 0 Then
                    Select Case Button_Pressed.Name
                        Case "Insert_Above"
                            'Insert new record above current row and set its focus
                            cMesh_Action.Add_New_Record_MeshXY(ArrayID, "Above", GroupID)
                            ' The group has not changed, so only a forced refresh rebuilds the
                            ' rows. Insert above takes the current entry's number, so focus goes
                            ' to ArrayID; insert below goes to ArrayID + 1.
                            frmMeshXY.Refresh_Form(True)
                            Set_Focus(912, ArrayID)
                        Case "Insert_Below"
                            'Insert new record below current row and set its focus
                            cMesh_Action.Add_New_Record_MeshXY(ArrayID, "Below", GroupID)
                            frmMeshXY.Refresh_Form(True)
                            Set_Focus(912, ArrayID + 1)
                        Case "Delete_Record"
                            'Delete Current Record and set focus
                            Dim Max_ArrayID As Integer = cMesh_Action.Delete_Record_MeshXY(ArrayID, GroupID)
                            If Max_ArrayID > 0 Then
                                frmMeshXY.Refresh_Form(True)
                                Set_Focus(912, Max_ArrayID)
                            End If

                    End Select
                End If

            Case "frmMeshZ"
                'Get Current Row
                Dim Row As Integer = grid.Row

                'Check for ArrayID
                Dim ArrayKey As String = grid.Item(Row, "ArrayID")
                Dim ArrayID As Integer = 0
                If Len(ArrayKey) > 0 Then ArrayID = Integer.Parse(ArrayKey, NumberStyles.AllowDecimalPoint, US_Culture)

                If ArrayID > 0 Then
                    Select Case Button_Pressed.Name
                        Case "Insert_Above"
                            'Insert new record above current row and set its focus
                            cMesh_Action.Add_New_Record_MeshZ(ArrayID, "Above", GroupID)
                            frmMeshZ.Refresh_Form(True)
                            Set_Focus(924, ArrayID)
                        Case "Insert_Below"
                            'Insert new record below current row and set its focus
                            cMesh_Action.Add_New_Record_MeshZ(ArrayID, "Below", GroupID)
                            frmMeshZ.Refresh_Form(True)
                            Set_Focus(924, ArrayID + 1)
                        Case "Delete_Record"
                            'Delete Current Record and set focus
                            Dim Max_ArrayID As Integer = cMesh_Action.Delete_Record_MeshZ(ArrayID, GroupID)
                            If Max_ArrayID > 0 Then
                                frmMeshZ.Refresh_Form(True)
                                Set_Focus(924, Max_ArrayID)
                            End If
                    End Select
                    ' Mesh Z actions also raise the shared Site_Plan_Marker after any button on an
                    ' array row, even a delete that returned 0.
                    Site_Plan_Marker = True
                End If

            Case "frmPore"
                'Get Current Row
                Dim Row As Integer = grid.Row

                'Check for ArrayID
                Dim ArrayID As Integer = 0
                Dim ArrayKey As String = grid.Item(Row, "ArrayID")
                If Len(ArrayKey) > 0 Then ArrayID = Integer.Parse(ArrayKey, NumberStyles.AllowDecimalPoint, US_Culture)

                If ArrayID > 0 Then
                    Select Case Button_Pressed.Name
                        Case "Insert_Above"
                            'Insert new record above current row and set its focus
                            cPore_Action.Add_New_Record(ArrayID, "Above", GroupID)
                            frmPore.Refresh_Form(True)
                            ' Same pattern as the mesh cases, with focus on variable 517 of the
                            ' new or remaining entry.
                            Set_Focus(517, ArrayID)
                        Case "Insert_Below"
                            'Insert new record below current row and set its focus
                            cPore_Action.Add_New_Record(ArrayID, "Below", GroupID)
                            frmPore.Refresh_Form(True)
                            Set_Focus(517, ArrayID + 1)
                        Case "Delete_Record"
                            'Delete Current Record and set focus
                            Dim Max_ArrayID As Integer = cPore_Action.Delete_Record(ArrayID, GroupID)
                            If Max_ArrayID > 0 Then
                                frmPore.Refresh_Form(True)
                                Set_Focus(517, Max_ArrayID)
                            End If

                    End Select
                End If


        End Select


    End Sub

#End Region


#Region "Grid Events"

    Private Sub grid_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles grid.AfterRowColChange

    End Sub

    ''' <summary>
    ''' Keeps the current cell on editable values. Entering a value cell whose variable cannot be
    ''' edited, or any column outside 8 to 11, jumps to the row's first editable value column, or to
    ''' column 8 if there is none.
    ''' </summary>
    Private Sub grid_EnterCell(ByVal sender As Object, ByVal e As System.EventArgs) Handles grid.EnterCell

        'Only when form is loaded
        If Skip_grid_EnterCell Then Exit Sub

        Dim Col As Integer
        Dim Row As Integer
        Dim EditCol As Integer = 8
        Dim Move_To_Editable As Boolean = True
        Dim k As Integer

        'Get Current Col, Row, VarID
        Row = grid.Row
        Col = grid.Col

        Select Case Col

            Case 8 To 11

                Dim VarID As Integer = grid(Row, Col - 5)
                k = RevVarID(VarID)
                ' Move_To_Editable is cleared when the entered cell's variable can be edited.
                If VariableInfo(k).Editable Then
                    Move_To_Editable = False
                End If
        End Select


        If Move_To_Editable Then

            'Get first editable column
            For Col = 8 To 11
                Dim VarID As Integer = grid(Row, Col - 5)
                k = RevVarID(VarID)
                If VariableInfo(k).Editable Then
                    EditCol = Col
                    Exit For
                End If
            Next

            'Set Col to first editable column
            Skip_grid_EnterCell = True 'skip this event loop
            ' The surrounding flag stops this Col change from running the handler again.
            grid.Col = EditCol
            Skip_grid_EnterCell = False 'turn on this event loop
        End If

        'Get ArrayID and Enable Toolbar for Array Records
        Dim ArrayID As Integer
        ' ArrayRef, not the array key, decides whether the list buttons apply to the row.
        ArrayID = grid(Row, "ArrayRef")
        If ArrayID > 0 Then
            ToolButtons(0).Enabled = True
            ToolButtons(1).Enabled = True
            ToolButtons(2).Enabled = True
        Else
            ToolButtons(0).Enabled = False
            ToolButtons(1).Enabled = False
            ToolButtons(2).Enabled = False
        End If

        'Display Label and Description
        If k > 0 Then
            Dim txt_description As String

            'Get Definition
            Dim def As String = VariableInfo(k).Definition

            ' Units are appended when present, so "Thickness" with units "m" becomes "Thickness
            ' (m)".
            If Len(def) > 0 Then

                def = cVariables.xValidate_Label(def, GroupID)

                'Add Units to labels if applicable
                Dim Unit_ID As Integer = VariableInfo(k).UnitID
                If Unit_ID > 0 Then
                    Dim Units As String
                    Units = cVariables.Get_Units_Info(Unit_ID, False)

                    If Len(Units) > 0 Then
                        def = def & " (" & Units & ")"
                    End If

                End If

            End If


            'Get VarID Description
            txt_description = VariableInfo(k).Description
            txt_description = cVariables.xValidate_Label(txt_description, GroupID)
            ' Clears the old formatting before the plain text is set.
            Description.Rtf = ""
            Description.Text = def & vbNewLine & txt_description

            ' The text begins with def, so Find selects it, and it is made bold at 10 points. The
            ' result is then passed through cRTF.Validate_RTF_String.
            Description.Find(def, RichTextBoxFinds.MatchCase)
            Description.SelectionFont = New Drawing.Font(FontName, 10, FontStyle.Bold)

            Description.Rtf = cRTF.Validate_RTF_String(Description.Rtf)
        Else
            Description.Rtf = ""
        End If


    End Sub


    ''' <summary>
    ''' Only value columns whose variable is Editable may open an editor. Other cells are cancelled
    ''' and keep a light focus rectangle.
    ''' </summary>
    Private Sub grid_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles grid.BeforeEdit

        Dim Row As Integer = e.Row
        Dim Col As Integer = e.Col
        Dim Editable As Boolean = False
        Dim k As Integer

        Select Case Col
            Case 8 To 11

                Dim VarID As Integer = grid(Row, Col - 5)
                k = RevVarID(VarID)
                If VariableInfo(k).Editable Then
                    Editable = True
                End If
        End Select


        If Not Editable Then
            grid.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Light
            e.Cancel = True
        Else
            grid.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        End If

        If k > 0 Then
            Dim ListID As Integer = VariableInfo(k).ListID
            ' ComboList belongs to the column while variables differ by row, so it is set or
            ' cleared on every edit. List variables also switch off double-click cycling and auto
            ' search for the whole grid.
            If ListID > 0 Then

                ' set up the combo list
                grid.Cols(e.Col).ComboList = ListInfo(ListID).List

                ' turn off cycling on double click
                grid.EditOptions = grid.EditOptions And Not C1.Win.C1FlexGrid.EditFlags.CycleOnDoubleClick

                ' turn off auto search
                grid.EditOptions = grid.EditOptions And Not C1.Win.C1FlexGrid.EditFlags.AutoSearch

            Else
                grid.Cols(e.Col).ComboList = ""

            End If
        End If

    End Sub

    ''' <summary>
    ''' Passes the typed text, the old value, GroupID, array entry and dataset to
    ''' Set_Validated_Variable, which returns the value to keep and any message in eMsg.
    ''' </summary>
    Private Sub grid_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles grid.ValidateEdit

        'Get index values
        Dim Row As Integer = e.Row
        Dim Col As Integer = e.Col
        If Col < 8 Then Exit Sub
        If Col > 11 Then Exit Sub

        'Get VarID
        Dim VarID As Integer = CInt(grid(Row, Col - 5))
        Dim k As Integer = RevVarID(VarID)

        'Get Value
        Dim Old_Value As String = grid(Row, Col)
        Dim New_Value As String = grid.Editor.Text

        'Get ArrayID
        Dim Array_Value As String = grid(Row, "ArrayID")
        Dim ArrayID As Integer = 0
        If Len(Array_Value) > 0 Then ArrayID = Integer.Parse(Array_Value, NumberStyles.AllowDecimalPoint, US_Culture)

        Dim eMsg As String = ""
        New_Value = cVariables.Set_Validated_Variable(Old_Value, New_Value, VarID, GroupID, ArrayID, DatasetID, eMsg)
        ' Writing the result back to the editor makes the grid store the checked value instead of
        ' the typed one.
        grid.Editor.Text = New_Value
        If Len(eMsg) > 0 Then
            MsgBox(eMsg, MsgBoxStyle.Exclamation)
        End If

        Skip_After_Edit = False
        ' An unchanged value sets the flag, so grid_AfterEdit skips its action.
        If New_Value = Old_Value Then Skip_After_Edit = True


    End Sub


    Private Sub grid_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles grid.AfterEdit

        ' Relies on grid_ValidateEdit having run for this same edit.
        If Skip_After_Edit = True Then Exit Sub

        Dim Col_Index As Integer = e.Col
        Dim Row_Index As Integer = e.Row
        ' Me.Tag holds the FormID from Initialize_Form and is passed as FormID to the after-edit
        ' action.
        Dim FormID As Integer = CInt(Me.Tag)

        Select Case Col_Index

            Case 8 To 11

                'Get Variable
                Dim VarID As Integer = grid(Row_Index, Col_Index - 5)

                'Get ArrayID
                Dim Array_Value As String = grid(Row_Index, "ArrayID")
                Dim ArrayID As Integer = 0
                If Len(Array_Value) > 0 Then ArrayID = Integer.Parse(Array_Value, NumberStyles.AllowDecimalPoint, US_Culture)

                'Call Criteria Action
                cVariables.AfterEdit_Action(VarID, GroupID, ArrayID, FormID)

        End Select


    End Sub

    ''' <summary>
    ''' Passes the cell's current text to Get_Variable_By_Form and stores the result directly in the
    ''' cell, without going through grid_ValidateEdit. It then runs the after-edit action with 0 as
    ''' its last argument instead of the FormID.
    ''' </summary>
    Private Sub grid_CellButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles grid.CellButtonClick

        'Get Row and Column Indexes
        Dim Col_Index As Integer = e.Col
        Dim Row_Index As Integer = e.Row
        Dim Source_Value As String = ""
        Dim New_Value As String = ""

        Select Case Col_Index
            Case 8 To 11

                'Get Variable
                Dim VarID As Integer = grid(Row_Index, Col_Index - 5)

                'Get ArrayID
                Dim Array_Value As String = grid(Row_Index, "ArrayID")
                Dim ArrayID As Integer = 0
                If Len(Array_Value) > 0 Then ArrayID = Integer.Parse(Array_Value, NumberStyles.AllowDecimalPoint, US_Culture)

                Source_Value = grid(Row_Index, Col_Index)
                New_Value = cVariables.Get_Variable_By_Form(Source_Value, VarID, GroupID, ArrayID, DatasetID)
                grid(Row_Index, Col_Index) = New_Value

                cVariables.AfterEdit_Action(VarID, GroupID, ArrayID, 0)


        End Select

    End Sub

    Private Sub grid_BeforeMouseDown(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.BeforeMouseDownEventArgs) Handles grid.BeforeMouseDown

        ' Only in debug mode, a right click on a value cell shows that variable's stored details.
        If Debug_Mode AndAlso e.Button = Windows.Forms.MouseButtons.Right Then
            Dim ht As C1.Win.C1FlexGrid.HitTestInfo = grid.HitTest(e.X, e.Y)

            Dim Row As Integer = ht.Row
            Dim Col As Integer = ht.Column

            If Col > 7 And Col < 12 Then
                Dim ArrayRef As Integer = grid.Item(Row, "ArrayRef")
                Dim VarID As Integer = grid.Item(Row, Col - 5)
                Dim k As Integer = RevVarID(VarID)
                Dim ArrayID As String = grid.Item(Row, "ArrayID")
                Dim Txt As String = ""

                Txt += "Column: " & CStr(Col) & vbNewLine
                Txt += "VarID: " & CStr(VarID) & vbNewLine
                Txt += "GroupID: " & CStr(GroupID) & vbNewLine
                Txt += "ArrayRef: " & CStr(ArrayRef) & vbNewLine
                Txt += "ArrayID: " & ArrayID & vbNewLine
                Txt += "Name: " & VariableInfo(k).Name & vbNewLine
                Txt += "LabelID: " & CStr(VariableInfo(k).LabelID) & vbNewLine
                Txt += "VarType: " & CStr(VariableInfo(k).VarType) & vbNewLine
                Txt += "DefValue: " & VariableInfo(k).DefValue & vbNewLine
                Txt += "UnitID: " & CStr(VariableInfo(k).UnitID) & vbNewLine
                Txt += "ListID: " & CStr(VariableInfo(k).ListID) & vbNewLine
                Txt += "Style: " & CStr(VariableInfo(k).Style) & vbNewLine

                MsgBox(Txt, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Cell Info")

            End If

        End If

    End Sub

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Each activation points the print topic at this form and relabels the menu item and toolbar
    ''' button, so the print command acts on the last active input form.
    ''' </summary>
    Private Sub frmInput_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        'Define Print Button and Detail
        PrintInfo.Form = Me.Name
        PrintInfo.Topic = Me.Text

        'Assign Refresh and Print Function to Toolbar and Menu
        Dim Menu_Text As String = "Print " & PrintInfo.Topic & "..."
        cMainMenu.Modify_Menu_Item(26, Menu_Text, True, True, False)
        cToolbar.Modify_Toolbar_Button(6, Menu_Text, 0, True, True, False)
    End Sub

    Private Sub frmInput_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' When the user closes the form it is hidden instead, so the instance and its grid remain
        ' for the next Display_Form. Closing for any other reason goes ahead.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Cell text that starts with the RTF header is drawn by clsRTF: background first, then the RTF
    ''' in the cell's colors, then the border. Handled stops the default drawing; all other cells
    ''' draw normally.
    ''' </summary>
    Private Sub grid_OwnerDrawCell(ByVal sender As Object, ByVal e As OwnerDrawCellEventArgs) Handles grid.OwnerDrawCell
        Dim txt As String = grid.GetDataDisplay(e.Row, e.Col)
        If txt.StartsWith("{\rtf") Then
            e.DrawCell(DrawCellFlags.Background)
            _rtf.Rtf = txt
            _rtf.ForeColor = e.Style.ForeColor
            _rtf.BackColor = e.Style.BackColor
            _rtf.RenderTo(e.Graphics, e.Bounds)
            e.DrawCell(DrawCellFlags.Border)
            e.Handled = True
        End If

    End Sub

End Class
