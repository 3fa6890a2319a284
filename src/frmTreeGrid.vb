Imports C1.Win.C1FlexGrid

''' <summary>
''' Hosts a C1FlexGrid that shows the project tree, one grid row per node. The TreeInfo array is
''' copied into the grid, the grid is edited in place, and the result is copied back. Nine hidden
''' columns carry each row's data, and the tenth column shows the node text.
''' </summary>
Public Class frmTreeGrid

    ''' <summary>
    ''' Declared before the style fields because field initializers run in declaration order, and
    ''' the three styles below call grid.Styles.Add. Moving this line below them would leave grid
    ''' unset when they run.
    ''' </summary>
    Friend WithEvents grid As New C1.Win.C1FlexGrid.C1FlexGrid
    ''' <summary>
    ''' Applied to every Level 0 row. It replaces the enable or disable style those rows would
    ''' otherwise get.
    ''' </summary>
    Private RootStyle As CellStyle = grid.Styles.Add("Root")
    ''' <summary>
    ''' Style for rows whose Disable flag is False. Enable_Disable_Node switches rows between this
    ''' style and DisableStyle.
    ''' </summary>
    Private EnableStyle As CellStyle = grid.Styles.Add("Enable")
    Private DisableStyle As CellStyle = grid.Styles.Add("Disable")
    ''' <summary>
    ''' Used by all three row styles, so changing it changes the font of the whole tree.
    ''' </summary>
    Private FontName As String = "Tahoma"

    ''' <summary>
    ''' Must run before Display_myForm, because it creates the columns that the other methods look
    ''' up by name. FormID is stored in Tag and is also the key for reading the saved width.
    ''' </summary>
    Friend Sub Initialize_Form(ByVal FormID As Integer)
        All_Forms.Add(Me)
        Me.Tag = FormID
        Me.MdiParent = frmMain
        Me.ControlBox = False
        Me.Dock = DockStyle.Left
        Dim Col_Names() As String
        Dim Headers As String
        Dim CurrentWidth As Integer
        Dim Counter As Integer

        'set the width of the form
        CurrentWidth = cVariables.Get_Base_Variable(50, FormID, 0, 0)
        ' A saved width under 50 pixels is replaced by 15% of the screen's working area. For
        ' example, a 1366-pixel working area gives 0.15 × 1366 = 204.9, which rounds to 205 when
        ' assigned to the Integer. A width wider than the screen is cut down to the screen width.
        If CurrentWidth < 50 Then
            CurrentWidth = 0.15 * My.Computer.Screen.WorkingArea.Width
        ElseIf CurrentWidth > My.Computer.Screen.WorkingArea.Width Then
            CurrentWidth = My.Computer.Screen.WorkingArea.Width
        End If
        Me.Width = CurrentWidth

        'set the window state
        Me.WindowState = FormWindowState.Normal
        ' Setting WindowState can change the form's bounds, so the clamped width is applied again
        ' after it.
        Me.Width = CurrentWidth 'this line must be repeated!

        With Me.grid
            .Dock = DockStyle.Fill
            .BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
            .KeyActionEnter = KeyActionEnum.None
            .FocusRect = FocusRectEnum.None
            .SelectionMode = SelectionModeEnum.Default
            .HighLight = HighLightEnum.Always
            ' With no fixed rows, grid row 0 is the first node. Update_grid_Content and
            ' Update_TreeInfo_Array depend on this, since they map grid row n to TreeInfo(n + 1).
            .Rows.Fixed = 0 'fix these three lines or row initialization will fail!
            .Rows.Count = 0
            .Cols.Fixed = 0
            ' Must equal the number of names split from Headers below; the naming loop indexes
            ' Col_Names by column. Adding a column means changing both this count and the string.
            .Cols.Count = 10
            ' Index 9 is the Text column. Select_Node also re-enters this column through
            ' Tree.Column.
            .Tree.Column = 9 'column where node appear is last one ("Text") and indent one level to end at frmName
            .Tree.Style = TreeStyleFlags.Simple
            .Tree.Indent = 15
            .Styles.Normal.Border.Direction = BorderDirEnum.Vertical
            .Styles.Normal.Border.Color = Color.Transparent
            .Styles.EmptyArea.BackColor = Color.Transparent
            .Styles.EmptyArea.Border.Direction = BorderDirEnum.Vertical
            ' Lets the only visible column, Text, stretch to fill the width of the docked form.
            .ExtendLastCol = True
        End With

        'set the style information for the three node types
        With RootStyle
            .Font = New System.Drawing.Font(FontName, 8.25!, FontStyle.Regular)
            .ForeColor = Color.Black
        End With
        With EnableStyle
            .Font = New System.Drawing.Font(FontName, 8.25!, FontStyle.Regular)
            .ForeColor = Color.DarkBlue
        End With
        With DisableStyle
            .Font = New System.Drawing.Font(FontName, 8.25!, FontStyle.Italic)
            .ForeColor = Color.DimGray
        End With

        'set the column label information
        Headers = "frmName" _
               & "|" & "Level" _
               & "|" & "GroupID" _
               & "|" & "Mode" _
               & "|" & "Allow" _
               & "|" & "Expand" _
               & "|" & "Disable" _
               & "|" & "ImgID" _
               & "|" & "Edit" _
               & "|" & "Text"
        ' Splitting the string gives ten names, which are assigned to columns 0 to 9 in order.
        ' Every later lookup such as grid.Item(row, "GroupID") depends on these names.
        Col_Names = Headers.Split("|")
        For Counter = 0 To grid.Cols.Count - 1
            grid.Cols(Counter).Name = Col_Names(Counter)
        Next
        ' The hidden columns still hold the values; only the Text column is shown to the user.
        grid.Cols("frmName").Visible = False
        grid.Cols("Level").Visible = False
        grid.Cols("GroupID").Visible = False
        grid.Cols("Mode").Visible = False
        grid.Cols("Allow").Visible = False
        grid.Cols("Expand").Visible = False
        grid.Cols("Disable").Visible = False
        grid.Cols("ImgID").Visible = False
        grid.Cols("Edit").Visible = False
        grid.Cols("Text").TextAlign = TextAlignEnum.LeftCenter 'left-center

        'make sure Left Toolbar is visible
        Me.Controls.Add(grid)

        'assign the context menus
        Me.grid.ContextMenuStrip = cMainMenu.myContextMenuStrips(29)

    End Sub

    ''' <summary>
    ''' Rebuilds the grid from TreeInfo before the form is shown.
    ''' </summary>
    Friend Sub Display_myForm()
        Update_grid_Content()
        Me.Visible = True
        Me.Activate()
        ' Puts the current cell in the tree column. grid_AfterSelChange ignores selections whose
        ' first column is anything else.
        grid.Col = grid.Tree.Column
    End Sub

    ''' <summary>
    ''' Only closes started by the user are cancelled. Closes for other reasons, such as the MDI
    ''' parent or the application shutting down, still go through.
    ''' </summary>
    Private Sub frmTreeGrid_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'stops the form from being closed from the left toolbar....must right click for later option
        If e.CloseReason = CloseReason.UserClosing Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' Clears the grid and rebuilds one row per TreeInfo entry. TreeInfo(0) holds the count, so
    ''' grid row Counter is filled from TreeInfo(Counter + 1).
    ''' </summary>
    Private Sub Update_grid_Content()
        With grid
            'begin grid update and clear existing grid
            .BeginUpdate()
            ' Setting the count to zero removes all old rows, so repeated calls never leave
            ' duplicate nodes.
            .Rows.Count = 0

            'display each item in the Backbone array onto the grid
            Dim iMax As Integer = TreeInfo(0).Count
            Dim RecordCount As Integer = 0
            Dim TempMode As String
            Dim Counter As Integer

            'subtract 1 from iMax because TreeInfo(0).Count = 85, but TreeInfo goes from 0-84!
            For Counter = 0 To iMax - 1
                ' RecordCount is always Counter + 1, which skips the header entry at TreeInfo(0).
                RecordCount = RecordCount + 1
                .Rows.Add()
                .Item(Counter, "frmName") = TreeInfo(RecordCount).Name
                .Item(Counter, "Level") = TreeInfo(RecordCount).Level
                .Item(Counter, "GroupID") = TreeInfo(RecordCount).GroupID
                .Item(Counter, "Mode") = TreeInfo(RecordCount).Mode
                .Item(Counter, "Expand") = TreeInfo(RecordCount).Expand
                .Item(Counter, "Disable") = TreeInfo(RecordCount).Disable
                .Item(Counter, "ImgID") = TreeInfo(RecordCount).ImageID
                .Item(Counter, "Edit") = TreeInfo(RecordCount).Edit
                .Item(Counter, "Text") = TreeInfo(RecordCount).Text

                'check to see if node should be visible or not (i.e. not grayed out on menu)
                TempMode = TreeInfo(RecordCount).Mode
                ' A row whose Mode fails the module check gets zero height and Allow = False.
                ' Goto_Previous_Next_Node skips such rows, and grid_AfterSelChange takes no action
                ' for them.
                If Not cActivation.ValidateModuleCode(TempMode) Then
                    .Rows(Counter).Height = 0 'no need to set invisible also
                    .Item(Counter, "Allow") = False
                Else
                    .Item(Counter, "Allow") = True
                End If

                'change the style depending upon whether row is disabled or not
                If Not TreeInfo(RecordCount).Disable Then
                    ' This style is chosen before the Level 0 check further down, which replaces
                    ' it with RootStyle for root rows.
                    .Rows(Counter).Style = EnableStyle
                Else
                    .Rows(Counter).Style = DisableStyle
                End If

                'assign the node levels (which changes the look)
                .Rows(Counter).IsNode = True
                ' Node levels must be set in this first pass so that every node and its children
                ' exist before any node is expanded or collapsed.
                .Rows(Counter).Node.Level = TreeInfo(RecordCount).Level

                'we are currently selecting a new form by a code change
                'in FRMMAIN but ISN'T writing the form until after we
                'run Group_Perform_Action in xForm from cForm_Action.
                'otherwise, program attempts to select/write the form
                'before that stage which crashes.  Currently, we selecting
                'the first form in the program below...prob done in FRMMAIN.
                If TreeInfo(RecordCount).Level = 0 Then .Rows(Counter).Style = RootStyle

            Next

            'expand or collapse the appropriate nodes
            RecordCount = 0
            ' Expansion is applied in a second pass because collapsing a node can only hide child
            ' rows that already exist.
            For Counter = 0 To iMax - 1
                RecordCount = RecordCount + 1
                .Rows(Counter).Node.Expanded = TreeInfo(RecordCount).Expand
            Next

            're-start utilization of the grid
            .EndUpdate()
        End With
    End Sub

    ''' <summary>
    ''' Copies the grid back into TreeInfo, which is the reverse of Update_grid_Content. It should
    ''' be called after nodes are added, removed or moved, so the array matches what is shown.
    ''' </summary>
    Friend Sub Update_TreeInfo_Array()
        'define the size of the search array
        Dim nRow As Integer = grid.Rows.Count
        ' ReDim without Preserve clears every entry, including the template fields of TreeInfo(0)
        ' that Add_Node reads. After this call TreeInfo(0) holds only Count, so callers must fill
        ' the template again before adding a node.
        ReDim TreeInfo(nRow)

        'update the total number of rows in the search array
        TreeInfo(0).Count = nRow

        'update the whole TreeInfo array, offset by one because
        'TreeInfo array starts at "1", and grid starts at "0".
        Dim GridRow As Integer
        Dim Counter As Integer = 0
        Dim TempText As String
        For GridRow = 1 To nRow
            ' ID becomes the node's one-based position in the current tree order, not the ID it
            ' had before.
            TreeInfo(GridRow).ID = GridRow
            TreeInfo(GridRow).Name = grid.Item(Counter, "frmName")
            TempText = grid.Item(Counter, "Text")
            ' Text is cut to its first 50 characters and then trimmed. For example, a 60-character
            ' caption keeps only 50 characters.
            TempText = Microsoft.VisualBasic.Left(TempText, 50)
            TempText = Trim(TempText)
            TreeInfo(GridRow).Text = TempText
            TreeInfo(GridRow).Level = grid.Item(Counter, "Level")
            TreeInfo(GridRow).GroupID = grid.Item(Counter, "GroupID")
            TreeInfo(GridRow).Mode = grid.Item(Counter, "Mode")
            ' Expand is read from the live node, not from the hidden Expand column, so expanding
            ' or collapsing by the user is kept.
            TreeInfo(GridRow).Expand = grid.Rows(Counter).Node.Expanded
            TreeInfo(GridRow).Disable = grid.Item(Counter, "Disable")
            TreeInfo(GridRow).ImageID = grid.Item(Counter, "ImgID")
            TreeInfo(GridRow).Edit = grid.Item(Counter, "Edit")
            Counter = Counter + 1
        Next
    End Sub

    ''' <summary>
    ''' Returns the frmName of the current row. The row's GroupID and Text are passed back through
    ''' the ByRef arguments.
    ''' </summary>
    Friend Function Get_Selected_Node_Info(ByRef Node_GroupID As Integer, _
                                           ByRef Node_Text As String) As String
        Dim SelectedRow As Integer = grid.Row
        Node_GroupID = grid.Item(SelectedRow, "GroupID")
        Node_Text = grid.Item(SelectedRow, "Text")
        Get_Selected_Node_Info = grid.Item(SelectedRow, "frmName")
    End Function

    ''' <summary>
    ''' Fills one-based arrays with the GroupID and Text of every selected row; slot 0 is left
    ''' unused. nSel gets the row count, and the return value is the frmName of the first selected
    ''' row. For example, selecting rows 4 to 6 gives nSel = 3 and fills slots 1 to 3.
    ''' </summary>
    Friend Function Get_Selected_Range_Info(ByRef Node_GroupID() As Integer, _
                                            ByRef Node_Text() As String, _
                                            ByRef nSel As Integer) As String
        Dim tRow1 As Integer = grid.Selection.r1
        Dim tRow2 As Integer = grid.Selection.r2
        ' Abs keeps the count positive, giving the number of rows between the two selection edges,
        ' both included.
        nSel = System.Math.Abs(tRow2 - tRow1) + 1

        Dim Counter As Integer
        ReDim Node_GroupID(nSel)
        Counter = 0
        For tRow As Integer = tRow1 To tRow2
            Counter = Counter + 1
            Node_GroupID(Counter) = grid.Item(tRow, "GroupID")
        Next

        ReDim Node_Text(nSel)
        Counter = 0
        For tRow As Integer = tRow1 To tRow2
            Counter = Counter + 1
            Node_Text(Counter) = grid.Item(tRow, "Text")
        Next

        Get_Selected_Range_Info = grid.Item(tRow1, "frmName")

    End Function

    ''' <summary>
    ''' A node's descendants are the rows that follow it with a higher Level; the scan stops at the
    ''' first row whose Level is equal or lower. The parent's GroupID is added to the list first,
    ''' but it is not counted. For example, a level 1 parent at row 5, with level 2 rows at 6 and 7
    ''' and a level 1 row at 8, returns 2 and adds three GroupIDs.
    ''' </summary>
    Friend Function Get_Selected_Node_Children(ByRef GroupID_List As ArrayList) As Integer
        Dim Parent_Row As Integer = grid.Row
        Dim Parent_Level As Integer = grid.Item(Parent_Row, "Level")
        Dim Children_Count As Integer = 0
        Dim tRow As Integer
        GroupID_List.Add(CInt(grid.Item(Parent_Row, "GroupID")))

        For tRow = Parent_Row + 1 To grid.Rows.Count - 1
            If CInt(grid.Item(tRow, "Level")) <= Parent_Level Then Exit For
            Children_Count = Children_Count + 1
            GroupID_List.Add(grid.Item(tRow, "GroupID"))
        Next

        Get_Selected_Node_Children = Children_Count

    End Function

    ''' <summary>
    ''' Runs on every selection change in the tree column. It updates menus and toolbar for the
    ''' selected node and then runs that node's action through Perform_Menu_Action.
    ''' </summary>
    Private Sub grid_AfterSelChange(ByVal sender As Object, _
            ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles grid.AfterSelChange

        'only process if Tree.Column is selected
        If e.NewRange.c1 <> grid.Tree.Column Then Exit Sub
        If e.NewRange.r1 < 0 Then Exit Sub 'row -1 is plain text

        Dim tRow1 As Integer = e.NewRange.r1
        Dim tRow2 As Integer = e.NewRange.r2
        Dim nSel As Integer = Math.Abs(tRow2 - tRow1) + 1
        ' frmName tells which kind of node the first and last selected rows are. If they differ,
        ' the selection mixes kinds of nodes.
        Dim Node_Form_Start As String = grid.Item(tRow1, "frmName")
        Dim Node_Form_End As String = grid.Item(tRow2, "frmName")
        Dim Node_GroupID As Integer = grid.Item(tRow1, "GroupID")

        'only select tRow1 if range if greater than one; that selection runs this handler again
        If Node_Form_Start <> Node_Form_End Then grid.Select(e.NewRange.r1, e.NewRange.c1, e.NewRange.r1, e.NewRange.c1) : Exit Sub

        ' Rows hidden by the module check, with Allow = False, change neither the menus nor the
        ' active form.
        If Not CBool(grid.Item(tRow1, "Allow")) Then Exit Sub
        Update_Menu_Items(Node_Form_Start, nSel)

        Perform_Menu_Action(Node_Form_Start, Node_GroupID)

    End Sub

    ''' <summary>
    ''' The final assignment cancels editing in every case, whatever the Edit column holds, so the
    ''' grid never enters edit mode.
    ''' </summary>
    Private Sub grid_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles grid.BeforeEdit

        'double-click on row and "leave-grid" instructions are contained
        'in the PROPERTIES window of FRMBASE2 when the form was first
        'created.  Select the grid, click the second yellow lightening
        'icon on the properties window, and enter the quick event handler

        If grid.Item(e.Row, "Edit") Then
            'allow the edit and *DO NOT* cancel::::e.Cancel = False
        Else
            'do not allow typing into grid
            e.Cancel = True
        End If


        'cancel any "value exists" editing
        e.Cancel = True

    End Sub

    ''' <summary>
    ''' First resets every menu item and toolbar button to a baseline, then changes only the ones
    ''' that apply to frmName. This makes sure captions and states left over from the last selection
    ''' are replaced. Group rows offer only Add; single item rows offer view, add, delete, copy and
    ''' paste; multi-row selections offer only delete.
    ''' </summary>
    Private Sub Update_Menu_Items(ByVal frmName As String, ByVal nSel As Integer)
        'set menu items for category (visible and clickable??)
        cMainMenu.Modify_Menu_Item(29, "Data", True, True, False)
        cMainMenu.Modify_Menu_Item(30, "View Data...", False, True, False)
        cMainMenu.Modify_Menu_Item(35, "New...", False, True, False)
        cMainMenu.Modify_Menu_Item(36, "Delete...", False, True, False)
        cMainMenu.Modify_Menu_Item(38, "Copy", False, True, False)
        cMainMenu.Modify_Menu_Item(39, "Paste...", False, True, False)
        cMainMenu.Modify_Menu_Item(41, "Move Up", True, True, False)
        cMainMenu.Modify_Menu_Item(42, "Move Down", True, True, False)
        cMainMenu.Modify_Menu_Item(44, "Expand All", True, True, False)
        cMainMenu.Modify_Menu_Item(45, "Collapse All", True, True, False)

        '                                        Cap                  return img  enable vis bold
        cToolbar.Modify_Toolbar_Button(27, "View Data...", 0, False, True, False)
        cToolbar.Modify_Toolbar_Button(29, "", 0, True, True, False)
        cToolbar.Modify_Toolbar_Button(30, "", 0, True, True, False)
        cToolbar.Modify_Toolbar_Button(32, "New", 0, False, True, False) 'set for first node that may be selected
        cToolbar.Modify_Toolbar_Button(33, "Delete...", 0, False, True, False)
        cToolbar.Modify_Toolbar_Button(35, "Copy...", 0, False, True, False)
        cToolbar.Modify_Toolbar_Button(36, "Paste...", 0, False, True, False)
        cToolbar.Modify_Toolbar_Button(38, "", 0, True, True, False)
        cToolbar.Modify_Toolbar_Button(39, "", 0, True, True, False)

        'dim text down as correct for selected node
        Select Case frmName
            ' A row with an empty frmName also gets Move Up, Move Down and the first toolbar
            ' buttons disabled.
            Case Is = ""
                cMainMenu.Modify_Menu_Item(29, "Data", False, True, False)
                cMainMenu.Modify_Menu_Item(41, "Move Up", False, True, False)
                cMainMenu.Modify_Menu_Item(42, "Move Down", False, True, False)
                cToolbar.Modify_Toolbar_Button(27, "", 0, False, True, False)
                cToolbar.Modify_Toolbar_Button(38, "", 0, False, True, False)
                cToolbar.Modify_Toolbar_Button(39, "", 0, False, True, False)

            Case Is = "General"
                cMainMenu.Modify_Menu_Item(30, "View Input Data...", False, True, False)
                cToolbar.Modify_Toolbar_Button(27, "View and edit input data...", 0, False, True, False)

            Case Is = "frmInfo"
                cMainMenu.Modify_Menu_Item(30, "View/Edit Project Information...", True, True, False)
                cToolbar.Modify_Toolbar_Button(27, "View and edit project information...", 0, True, True, False)

            Case Is = "frmSettings"
                cMainMenu.Modify_Menu_Item(30, "View/Edit General Settings...", True, True, False)
                cToolbar.Modify_Toolbar_Button(27, "View and edit general settings...", 0, True, True, False)

            Case Is = "Soil"
                cMainMenu.Modify_Menu_Item(30, "Soil Layer Data...", False, True, False)
                cMainMenu.Modify_Menu_Item(35, "Add New Soil Layer", True, True, False)
                cToolbar.Modify_Toolbar_Button(27, "Soil layer data...", 0, False, True, False)
                cToolbar.Modify_Toolbar_Button(32, "Add new soil layer", 0, True, True, False)


            ' nSel is the row count computed in grid_AfterSelChange. Any value other than 1 leaves
            ' only the plural delete commands enabled.
            Case Is = "frmLayer"
                If nSel = 1 Then
                    cMainMenu.Modify_Menu_Item(30, "View/Edit Soil Layer...", True, True, False)
                    cMainMenu.Modify_Menu_Item(35, "Add New Soil Layer", True, True, False)
                    cMainMenu.Modify_Menu_Item(36, "Delete Soil Layer...", True, True, False)
                    cMainMenu.Modify_Menu_Item(38, "Copy Soil Layer", True, True, False)
                    cMainMenu.Modify_Menu_Item(39, "Paste Soil Layer...", True, True, False)
                    cToolbar.Modify_Toolbar_Button(27, "View and edit soil layer...", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(32, "Add new soil layer", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(33, "Delete soil layer...", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(35, "Copy soil layer", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(36, "Paste soil layer...", 0, True, True, False)
                Else
                    cMainMenu.Modify_Menu_Item(36, "Delete Soil Layers...", True, True, False)
                    cToolbar.Modify_Toolbar_Button(33, "Delete soil layers...", 0, True, True, False)
                End If

            Case Is = "Pores"
                cMainMenu.Modify_Menu_Item(30, "Pore Pressure Data...", False, True, False)
                cMainMenu.Modify_Menu_Item(35, "Add New Pore Pressure", True, True, False)
                cToolbar.Modify_Toolbar_Button(27, "Pore pressure data...", 0, False, True, False)
                cToolbar.Modify_Toolbar_Button(32, "Add new pore pressure", 0, True, True, False)


            Case Is = "frmPore"
                If nSel = 1 Then
                    cMainMenu.Modify_Menu_Item(30, "View/Edit Pore Pressure...", True, True, False)
                    cMainMenu.Modify_Menu_Item(35, "Add New Pore Pressure", True, True, False)
                    cMainMenu.Modify_Menu_Item(36, "Delete Pore Pressure...", True, True, False)
                    cMainMenu.Modify_Menu_Item(38, "Copy Pore Pressure", True, True, False)
                    cMainMenu.Modify_Menu_Item(39, "Paste Pore Pressure...", True, True, False)
                    cToolbar.Modify_Toolbar_Button(27, "View and edit pore pressure...", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(32, "Add new pore pressure", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(33, "Delete pore pressure...", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(35, "Copy pore pressure", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(36, "Paste pore pressure...", 0, True, True, False)
                Else
                    cMainMenu.Modify_Menu_Item(36, "Delete Pore Pressure...", True, True, False)
                    cToolbar.Modify_Toolbar_Button(33, "Delete pore pressure...", 0, True, True, False)
                End If

            Case Is = "Loads"
                cMainMenu.Modify_Menu_Item(30, "Load Data...", False, True, False)
                cMainMenu.Modify_Menu_Item(35, "Add New Load", True, True, False)
                cToolbar.Modify_Toolbar_Button(27, "Load data...", 0, False, True, False)
                cToolbar.Modify_Toolbar_Button(32, "Add new load", 0, True, True, False)


            Case Is = "frmLoad"
                If nSel = 1 Then
                    cMainMenu.Modify_Menu_Item(30, "View/Edit Load...", True, True, False)
                    cMainMenu.Modify_Menu_Item(35, "Add New Load", True, True, False)
                    cMainMenu.Modify_Menu_Item(36, "Delete Load...", True, True, False)
                    cMainMenu.Modify_Menu_Item(38, "Copy Load", True, True, False)
                    cMainMenu.Modify_Menu_Item(39, "Paste Load...", True, True, False)
                    cToolbar.Modify_Toolbar_Button(27, "View and edit Load...", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(32, "Add new load", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(33, "Delete load...", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(35, "Copy load", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(36, "Paste load...", 0, True, True, False)
                Else
                    cMainMenu.Modify_Menu_Item(36, "Delete Loads...", True, True, False)
                    cToolbar.Modify_Toolbar_Button(33, "Delete loads...", 0, True, True, False)
                End If

            Case Is = "Excavations"
                cMainMenu.Modify_Menu_Item(30, "Excavation Data...", True, True, False)
                cMainMenu.Modify_Menu_Item(35, "Add New Excavation", True, True, False)
                cToolbar.Modify_Toolbar_Button(27, "Excavation data...", 0, False, True, False)
                cToolbar.Modify_Toolbar_Button(32, "Add new excavation", 0, True, True, False)


            Case Is = "frmExcv"
                If nSel = 1 Then
                    cMainMenu.Modify_Menu_Item(30, "View/Edit Excavation...", True, True, False)
                    cMainMenu.Modify_Menu_Item(35, "Add New Excavation", True, True, False)
                    cMainMenu.Modify_Menu_Item(36, "Delete Excavation...", True, True, False)
                    cMainMenu.Modify_Menu_Item(38, "Copy Excavation", True, True, False)
                    cMainMenu.Modify_Menu_Item(39, "Paste Excavation...", True, True, False)
                    cToolbar.Modify_Toolbar_Button(27, "View and edit excavation...", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(32, "Add new excavation", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(33, "Delete excavation...", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(35, "Copy excavation", 0, True, True, False)
                    cToolbar.Modify_Toolbar_Button(36, "Paste excavation...", 0, True, True, False)
                Else
                    cMainMenu.Modify_Menu_Item(36, "Delete Excavations...", True, True, False)
                    cToolbar.Modify_Toolbar_Button(33, "Delete excavations...", 0, True, True, False)
                End If

            Case Is = "Analysis"
                cMainMenu.Modify_Menu_Item(30, "Analysis Data...", False, True, False)
                cToolbar.Modify_Toolbar_Button(27, "Analysis data...", 0, False, True, False)

            Case Is = "frmMeshXY"
                cMainMenu.Modify_Menu_Item(30, "View/Edit X-Y Coordinates...", True, True, False)
                cToolbar.Modify_Toolbar_Button(27, "View and edit X-Y coordinates...", 0, True, True, False)

            Case Is = "frmMeshZ"
                cMainMenu.Modify_Menu_Item(30, "View/Edit Depths, Z...", True, True, False)
                cToolbar.Modify_Toolbar_Button(27, "View and edit depths, Z...", 0, True, True, False)

            ' Any frmName not listed above sets the Data menu caption to "Invalid!" and disables
            ' the main toolbar buttons.
            Case Else 'no node selected or problem with text...prob invalid!
                cMainMenu.Modify_Menu_Item(29, "Invalid!", False, True, False)
                cToolbar.Modify_Toolbar_Button(27, "", 0, False, True, False)
                cToolbar.Modify_Toolbar_Button(29, "", 0, False, True, False)
                cToolbar.Modify_Toolbar_Button(30, "", 0, False, True, False)
        End Select


    End Sub

    ''' <summary>
    ''' Steps one row up or down and wraps around at the ends. For example, with 10 rows, "Next"
    ''' from row 9 goes to row 0, and "Previous" from row 0 goes to row 9. Rows with Allow = False,
    ''' and rows made invisible by a collapsed parent, are stepped over until a usable row is found.
    ''' </summary>
    Friend Sub Goto_Previous_Next_Node(ByVal Direction As String)
        Dim Node_Row As Integer
        Dim nRow As Integer = grid.Rows.Count
        Node_Row = grid.Row

        Do
            Select Case Direction
                Case Is = "Previous"
                    Node_Row = Node_Row - 1
                    If Node_Row < 0 Then Node_Row = nRow - 1
                Case Is = "Next"
                    Node_Row = Node_Row + 1
                    If Node_Row > nRow - 1 Then Node_Row = 0
            End Select
        Loop Until grid.Item(Node_Row, "Allow") AndAlso _
                   grid.Rows(Node_Row).Visible

        ' Setting the current row fires grid_AfterSelChange, which updates menus and runs the new
        ' node's action.
        grid.Row = Node_Row
    End Sub

    ''' <summary>
    ''' Expands or collapses every node in the tree. Any Action other than "Expand" or "Collapse"
    ''' changes nothing.
    ''' </summary>
    Friend Sub Expand_Collapse_Nodes(ByVal Action As String)
        Dim Node_Row As Integer
        Select Case Action
            Case Is = "Expand"
                For Node_Row = 0 To grid.Rows.Count - 1
                    grid.Rows(Node_Row).Node.Expanded = True
                Next
            Case Is = "Collapse"
                For Node_Row = 0 To grid.Rows.Count - 1
                    grid.Rows(Node_Row).Node.Expanded = False
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Node.Move shifts the selected node, with its child rows, one place among its siblings.
    ''' </summary>
    Friend Sub Move_Up_Down_Node(ByVal Direction As String)
        Dim TempFormName As String
        Dim Node_Row As Integer = grid.Row

        Select Case Direction
            Case "Move_Up"
                grid.Rows(Node_Row).Node.Move(NodeMoveEnum.Up)
            Case "Move_Dn"
                grid.Rows(Node_Row).Node.Move(NodeMoveEnum.Down)
        End Select

        ' The name is read at the original row index after the move. Since only layer order
        ' changes values derived from other nodes, only a layer move triggers a new depth
        ' calculation.
        TempFormName = grid.Item(Node_Row, "frmName")
        Select Case TempFormName
            Case "frmLayer"
                Update_LayerInfo_Array()
        End Select

    End Sub

    ''' <summary>
    ''' Builds the new row from the template in TreeInfo(0), which the caller must fill beforehand
    ''' with Name, Level, GroupID, Text and the other fields.
    ''' </summary>
    Friend Sub Add_Node(ByVal Select_New_Row As Boolean)

        Dim Node_Row As Integer = grid.Row
        Dim Node_Level As Integer = grid.Item(Node_Row, "Level")
        'set the default begavior for making new node with no children
        Dim Node_Type As NodeTypeEnum = NodeTypeEnum.LastSibling
        ' If the selected node is shallower than the template, the new node becomes its last
        ' child. For example, selecting a level 1 group when adding a level 2 layer does this.
        ' Otherwise the new node is added as the last sibling of the selected node.
        If Node_Level < TreeInfo(0).Level Then Node_Type = NodeTypeEnum.LastChild
        Dim Node As C1.Win.C1FlexGrid.Node = grid.Rows(Node_Row).Node.AddNode(Node_Type, TreeInfo(0).Text)
        ' The parent is expanded so the new row can be seen.
        grid.Rows(Node_Row).Node.Expanded = True

        'assign all input properties to new row
        'note that Node.Row.Index equals parent index, not
        'what we want which is index of the new node.
        Dim tRow As Integer = Node.Row.Index
        grid.Item(tRow, "frmName") = TreeInfo(0).Name
        grid.Item(tRow, "Level") = TreeInfo(0).Level
        grid.Item(tRow, "GroupID") = TreeInfo(0).GroupID
        grid.Item(tRow, "Mode") = TreeInfo(0).Mode
        ' New rows are always marked Allow = True, without the module check used in
        ' Update_grid_Content.
        grid.Item(tRow, "Allow") = True
        grid.Item(tRow, "Expand") = TreeInfo(0).Expand
        grid.Item(tRow, "Disable") = TreeInfo(0).Disable
        grid.Item(tRow, "ImgID") = TreeInfo(0).ImageID
        grid.Item(tRow, "Edit") = TreeInfo(0).Edit
        grid.Item(tRow, "Text") = TreeInfo(0).Text

        'change the style depending upon whether row is disabled or not
        'NOTE!!! tRow is the correct row number, not just TreeInfo(0).ID
        If Not TreeInfo(0).Disable Then
            grid.Rows(tRow).Style = EnableStyle
        Else
            grid.Rows(tRow).Style = DisableStyle
        End If

        'keeps user from selecting new node depending on input
        If Select_New_Row Then grid.Row = tRow

        'set saving to true(default)
        Save_Marker = True
        Result_Marker = True

    End Sub

    ''' <summary>
    ''' GroupIDs are treated as unique: only the first matching row is removed, and nothing happens
    ''' if none matches.
    ''' </summary>
    Friend Sub Delete_Node(ByVal GroupID As Integer)

        Dim tRow As Integer
        For tRow = 0 To grid.Rows.Count - 1
            If CInt(grid.Item(tRow, "GroupID")) = GroupID Then
                grid.Rows(tRow).Node.RemoveNode()
                Exit For
            End If
        Next
    End Sub

    Friend Sub Delete_Selected_Node()

        Dim Node_Row As Integer = grid.Row
        grid.Rows(Node_Row).Node.RemoveNode()

        'The com crashed, and eventually terminated, after some stacked
        'computations when a high number of nodes are chosen, but, interestly,
        'did NOT WRITE UNTIL COMPLETE FUNCTION.  It was enough though, just
        'to redefine grid.Row = grid.Row...no need to redefine again.  Even
        'doing grid.Invalidate did not work!!!
        Dim CurrentRow As Integer = grid.Row
        ' Moving to row -1 and back makes the grid raise a fresh selection change for whichever
        ' row is current after the removal.
        grid.Row = -1
        grid.Row = CurrentRow

        'set saving to true(default)
        Save_Marker = True
        Result_Marker = True

    End Sub

    ''' <summary>
    ''' Like the other GroupID lookups, this changes only the first matching row and does nothing if
    ''' none matches.
    ''' </summary>
    Friend Sub Update_Node_Text(ByVal GroupID As Integer, ByVal NewValue As String)

        'if NewValue = "" then change it to the TreeInfo(0).Text for empty
        If Trim(NewValue) = "" Then NewValue = "----------"

        Dim tRow As Integer
        For tRow = 0 To grid.Rows.Count - 1
            If CInt(grid.Item(tRow, "GroupID")) = GroupID Then
                'this command triggers "AfterSelChange"
                grid.Item(tRow, "Text") = NewValue
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Selects the first row with the given GroupID. Nothing is selected if no row matches.
    ''' </summary>
    Friend Sub Select_Node(ByVal GroupID As Integer)
        Dim tRow As Integer

        For tRow = 0 To grid.Rows.Count - 1
            If CInt(grid.Item(tRow, "GroupID")) = GroupID Then
                'this command triggers "AfterSelChange"
                grid.Row = tRow
                Exit For
            End If
        Next

        'forces the first node select to register properly
        If GroupID = 0 Then
            grid.Col = 0
            grid.Col = grid.Tree.Column
        End If

    End Sub

    ''' <summary>
    ''' Any Status other than "Disable" enables the node. Both the hidden Disable flag and the row
    ''' style are updated together, so they stay in step.
    ''' </summary>
    Friend Sub Enable_Disable_Node(ByVal GroupID As Integer, ByVal Status As String)

        Dim Counter As Integer
        For Counter = 0 To grid.Rows.Count - 1
            If CInt(grid.Item(Counter, "GroupID")) = GroupID Then
                If Status = "Disable" Then
                    grid.Item(Counter, "Disable") = True
                    grid.Rows(Counter).Style = DisableStyle
                Else
                    grid.Item(Counter, "Disable") = False
                    grid.Rows(Counter).Style = EnableStyle
                End If
                Exit For

            End If
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds LayerInfo from the frmLayer rows in tree order and sets each node's enabled state
    ''' from its thickness. Each layer's top depth is the bottom depth of the layer before it,
    ''' starting from LayerInfo(0), which the ReDim leaves at 0. For example, thicknesses of 2.0 and
    ''' 3.5 give depths 0 to 2.0 and 2.0 to 5.5. The depths are written back through
    ''' Set_Base_Variable, and the count is returned and stored in LayerInfo(0).Count.
    ''' </summary>
    Friend Function Update_LayerInfo_Array() As Integer

        ReDim LayerInfo(25)
        LayerInfo(0).GroupID = 120 'basename for layer list

        Dim nLayer As Integer = 0
        Dim Counter As Integer
        Dim TempForm As String
        Dim TempGroupID As Integer
        Dim TempLayerName As String
        For Counter = 0 To grid.Rows.Count - 1
            TempForm = grid.Item(Counter, "frmName")
            If TempForm = "frmLayer" Then
                nLayer = nLayer + 1
                ' The count never goes above the 25 slots allocated by the ReDim.
                If nLayer > 25 Then nLayer = 25
                TempGroupID = grid.Item(Counter, "GroupID")
                LayerInfo(nLayer).Text = grid.Item(Counter, "Text")
                TempLayerName = cVariables.Get_Base_Variable(201, TempGroupID, 0, 1)
                LayerInfo(nLayer).GroupID = TempGroupID
                LayerInfo(nLayer).Thickness = cVariables.Get_Base_Variable(203, TempGroupID, 0, 1)
                LayerInfo(nLayer).Depth_Top = LayerInfo(nLayer - 1).Depth_Bot
                LayerInfo(nLayer).Depth_Bot = LayerInfo(nLayer).Depth_Top + LayerInfo(nLayer).Thickness
                cVariables.Set_Base_Variable(LayerInfo(nLayer).Depth_Top, 204, TempGroupID, 0, 1)
                cVariables.Set_Base_Variable(LayerInfo(nLayer).Depth_Bot, 205, TempGroupID, 0, 1)

                ' A thickness of zero or less shows the layer as disabled, in grey italics; a
                ' positive thickness enables it.
                If LayerInfo(nLayer).Thickness <= 0.0# Then
                    Enable_Disable_Node(TempGroupID, "Disable")
                Else
                    Enable_Disable_Node(TempGroupID, "Enable")
                End If
            Else
                ' Layer rows are expected to be next to each other, so the scan stops at the first
                ' other row after any layer has been found.
                If nLayer > 0 Then Exit For
            End If
        Next

        'set the number of visible layers
        LayerInfo(0).Count = nLayer

        Return nLayer

    End Function


    ''' <summary>
    ''' Builds one line per grid row with the row index, GroupID, Mode, frmName and Text, and shows
    ''' them in a message box for checking the tree's contents.
    ''' </summary>
    Friend Sub View_TreeGrid_Info()
        Dim TempMessage As String = ""

        TempMessage = TempMessage & "TreeGrid Info > ROW: GroupID: MODE: NAME: TEXT" & vbNewLine
        TempMessage = TempMessage & "---------------------------------------------------------------" & vbNewLine
        Dim tRow As Integer
        For tRow = 0 To grid.Rows.Count - 1
            TempMessage = TempMessage & tRow.ToString & ": "
            TempMessage = TempMessage & CInt(grid.Item(tRow, "GroupID")) & ": "
            TempMessage = TempMessage & CStr(grid.Item(tRow, "Mode")) & ": "
            TempMessage = TempMessage & CStr(grid.Item(tRow, "frmName")) & ": "
            TempMessage = TempMessage & CStr(grid.Item(tRow, "Text")) & vbNewLine
        Next
        TempMessage = TempMessage & vbNewLine
        TempMessage = TempMessage & "LIST ALSO DISPLAYED IN IMMEDIATE WINDOW"

        MessageBox.Show(TempMessage, "TreeGrid Info")

    End Sub

    Private Sub frmTreeGrid_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub grid_MouseDoubleClick(ByVal sender As Object, _
                ByVal e As System.Windows.Forms.MouseEventArgs) _
                Handles grid.MouseDoubleClick
        'activates highlighted grid row by double clicking
        cForm_Action.Show_Specific_Form("", -1)
    End Sub

End Class
