Option Strict On
Imports System.Drawing.Printing

''' <summary>
''' Hosts the drawn site plan in a zoomable viewer under a toolbar built in code. Initialize_Form
''' must run once before Display_Form or Update_Period_List, because it creates the combo box and
''' item arrays that those methods index directly. The display options are mirrored in cVariables,
''' and the viewer is only redrawn when Site_Plan_Marker is set or a redraw is forced.
''' </summary>
Public Class frmCad

    ' This form allows for the graphic CAD screens to be used in a user interface.

    ' Control Variables
    Private ToolStrip As New ToolStrip
    ''' <summary>
    ''' Filled in creation order by Initialize_Form. The click handlers address items by position
    ''' (ToolButtons(1) to (3), DropDownItems(0) to (9)), so inserting or reordering items in
    ''' Initialize_Form shifts those indices and breaks the check-mark logic.
    ''' </summary>
    Private ToolButtons() As ToolStripButton
    Private ToolDropDown() As ToolStripDropDownButton
    Private ToolSeparators() As ToolStripSeparator
    Private DropDownItems() As ToolStripMenuItem
    Private DropDownSeparators() As ToolStripSeparator
    Private DropDownCombo() As ToolStripComboBox

    ''' <summary>
    ''' Set True while Update_Period_List rebuilds the period list, so selection changes raised
    ''' during the rebuild do not change Cad_Period or force a redraw.
    ''' </summary>
    Private Loading As Boolean = False

    ' Form Option Variables
    Private Cad_Load As Boolean
    ''' <summary>
    ''' Each flag is loaded in Initialize_Form, kept equal to the matching drop-down item's check
    ''' state by DropDown_Item_Click, and written back to cVariables whenever its item group
    ''' changes.
    ''' </summary>
    Private Cad_Load_Name As Boolean
    Private Cad_Load_XY As Boolean
    Private Cad_Excv As Boolean
    Private Cad_Excv_Name As Boolean
    Private Cad_Excv_XY As Boolean
    Private Cad_Mesh As Boolean
    Private Cad_Mesh_XY As Boolean
    Private Cad_Origin As Boolean

    ' Form Display Variables
    Public Cad_History As Boolean = True
    ''' <summary>
    ''' Starts far above any real period count, so the first Update_Period_List call clamps it to
    ''' the last period in the list. It is 1-based: period 1 is combo index 0.
    ''' </summary>
    Public Cad_Period As Integer = 100000

    ''' <summary>
    ''' Builds the whole toolbar at run time rather than in the designer, wires every item to one
    ''' shared handler per item kind, and restores the stored window geometry for this FormID. The
    ''' form is also registered in All_Forms and tagged with FormID before anything else runs.
    ''' </summary>
    Friend Sub Initialize_Form(ByVal FormID As Integer, ByVal FormOptions() As Object)

        ' Add Form to Form Collection
        All_Forms.Add(Me)

        ' Set form tag
        Me.Tag = FormID

        ' Set MDI Parent
        Me.MdiParent = frmMain
        Me.MinimizeBox = False

        ' The stored size, location and window state are read per FormID, so each window keeps its
        ' own geometry.
        Dim SizeX As Integer
        Dim SizeY As Integer
        Dim LocationX As Integer
        Dim LocationY As Integer
        Dim WindowState As Integer

        ' Set Form Size, Position, and State
        SizeX = CInt(cVariables.Get_Base_Variable(50, FormID, 0, 0))
        SizeY = CInt(cVariables.Get_Base_Variable(51, FormID, 0, 0))
        LocationX = CInt(cVariables.Get_Base_Variable(52, FormID, 0, 0))
        LocationY = CInt(cVariables.Get_Base_Variable(53, FormID, 0, 0))
        WindowState = CInt(cVariables.Get_Base_Variable(54, FormID, 0, 0))

        ' Check to see if dimensions are valid
        Dim BadCoords As Boolean = False
        ' Each value is checked on its own against the working area of the primary screen. Any
        ' single failure replaces the whole stored geometry, not just the bad value.
        If SizeX < 50 Then BadCoords = True
        If SizeX > My.Computer.Screen.WorkingArea.Width Then BadCoords = True
        If SizeY < 50 Then BadCoords = True
        If SizeY > My.Computer.Screen.WorkingArea.Height Then BadCoords = True
        If LocationX < 0 Then BadCoords = True
        If LocationX > My.Computer.Screen.WorkingArea.Width Then BadCoords = True
        If LocationY < 0 Then BadCoords = True
        If LocationY > My.Computer.Screen.WorkingArea.Height Then BadCoords = True

        ' Set coordinates if bad value is detected
        If BadCoords = True Then
            ' The fallback staggers windows by ID. For example, FormID 3 gives a 400 by 450 window
            ' at (210, 30).
            SizeX = 400
            SizeY = 450
            LocationY = FormID * 10
            LocationX = FormID * 20 + 150
        End If

        ' Set Form Size, Position, and State
        Me.Size = New System.Drawing.Size(SizeX, SizeY)
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New Point(LocationX, LocationY)
        ' Only a stored value of 2 (Maximized) maximizes the window; any other value opens it in
        ' the normal state.
        If WindowState = FormWindowState.Maximized Then
            Me.WindowState = FormWindowState.Maximized
        Else
            Me.WindowState = FormWindowState.Normal
        End If

        ' Initialize Toolstrip
        ToolStrip.Dock = DockStyle.Top
        ToolStrip.AutoSize = False
        ' The height scales with the DPI factor. For example, a factor of 1.25 gives CInt(37.5),
        ' which rounds half to even and yields 38.
        ToolStrip.Height = CInt(30 * cAdmin.DPI_Correction)
        ToolStrip.Visible = True

        ' Initialize counting variables
        Dim i(6) As Integer
        ' Each counter starts at -1, so its first increment yields index 0. i(0) counts buttons,
        ' i(1) toolbar separators, i(2) drop-downs, i(3) drop-down items and i(4) drop-down
        ' separators.
        For j As Integer = 0 To 6
            i(j) = -1
        Next j

        ' Dimension toolbar variables
        ' Buttons
        ReDim ToolButtons(8)
        ' Seperators
        ReDim ToolSeparators(3)
        ' Drop Downs
        ReDim ToolDropDown(0)
        ' Each ReDim upper bound must be at least the highest index its counter reaches below.
        ' Otherwise the assignment throws IndexOutOfRangeException. With ReDim DropDownItems(9),
        ' items 0 through 9 fit exactly.
        ReDim DropDownItems(9)
        ReDim DropDownSeparators(3)
        ' Combo Boxes
        ReDim DropDownCombo(0)

        ' Button 0
        i(0) += 1
        ToolButtons(i(0)) = New ToolStripButton
        ToolButtons(i(0)).Name = "Arrow"
        ToolButtons(i(0)).Text = "Arrow Cursor"
        ' The image is taken by position, so ImageList1's order in the designer (Arrow, Hand_Pan,
        ' Zoom_Mouse, and so on) must stay aligned with these indices.
        ToolButtons(i(0)).Image = ImageList1.Images(0)
        ToolButtons(i(0)).ToolTipText = "Return to default cursor"
        ToolButtons(i(0)).Visible = True
        ToolButtons(i(0)).Enabled = True
        ToolButtons(i(0)).Checked = False
        ToolButtons(i(0)).DisplayStyle = ToolStripItemDisplayStyle.Image
        AddHandler ToolButtons(i(0)).Click, AddressOf Button_Click
        ToolStrip.Items.Add(ToolButtons(i(0)))

        ' Button 1
        i(0) += 1
        ToolButtons(i(0)) = New ToolStripButton
        ToolButtons(i(0)).Name = "Hand_Pan"
        ToolButtons(i(0)).Text = "Pan Image"
        ToolButtons(i(0)).Image = ImageList1.Images(1)
        ToolButtons(i(0)).ToolTipText = "Pan image tool"
        ToolButtons(i(0)).Visible = True
        ToolButtons(i(0)).Enabled = True
        ToolButtons(i(0)).Checked = False
        ToolButtons(i(0)).DisplayStyle = ToolStripItemDisplayStyle.Image
        AddHandler ToolButtons(i(0)).Click, AddressOf Button_Click
        ToolStrip.Items.Add(ToolButtons(i(0)))

        ' Button 2
        i(0) += 1
        ToolButtons(i(0)) = New ToolStripButton
        ToolButtons(i(0)).Name = "Zoom_Mouse"
        ToolButtons(i(0)).Text = "Mouse Zoom"
        ToolButtons(i(0)).Image = ImageList1.Images(2)
        ToolButtons(i(0)).ToolTipText = "Mouse buttons zoom tool"
        ToolButtons(i(0)).Visible = True
        ToolButtons(i(0)).Enabled = True
        ToolButtons(i(0)).Checked = False
        ToolButtons(i(0)).DisplayStyle = ToolStripItemDisplayStyle.Image
        AddHandler ToolButtons(i(0)).Click, AddressOf Button_Click
        ToolStrip.Items.Add(ToolButtons(i(0)))

        ' Button 3
        i(0) += 1
        ToolButtons(i(0)) = New ToolStripButton
        ToolButtons(i(0)).Name = "Zoom_Area"
        ToolButtons(i(0)).Text = "Area Zoom"
        ToolButtons(i(0)).Image = ImageList1.Images(3)
        ToolButtons(i(0)).ToolTipText = "Area zoom tool"
        ToolButtons(i(0)).Visible = True
        ToolButtons(i(0)).Enabled = True
        ToolButtons(i(0)).Checked = False
        ToolButtons(i(0)).DisplayStyle = ToolStripItemDisplayStyle.Image
        AddHandler ToolButtons(i(0)).Click, AddressOf Button_Click
        ToolStrip.Items.Add(ToolButtons(i(0)))

        ' Separator 0
        i(1) += 1
        ToolSeparators(i(1)) = New ToolStripSeparator
        ToolSeparators(i(1)).Name = "Separator 0"
        ToolSeparators(i(1)).Visible = True
        ToolStrip.Items.Add(ToolSeparators(i(1)))

        ' Button 4
        i(0) += 1
        ToolButtons(i(0)) = New ToolStripButton
        ToolButtons(i(0)).Name = "Zoom_Full"
        ToolButtons(i(0)).Text = "Full Zoom"
        ToolButtons(i(0)).Image = ImageList1.Images(4)
        ToolButtons(i(0)).ToolTipText = "View full image"
        ToolButtons(i(0)).Visible = True
        ToolButtons(i(0)).Enabled = True
        ToolButtons(i(0)).Checked = False
        ToolButtons(i(0)).DisplayStyle = ToolStripItemDisplayStyle.Image
        AddHandler ToolButtons(i(0)).Click, AddressOf Button_Click
        ToolStrip.Items.Add(ToolButtons(i(0)))

        ' Button 5
        i(0) += 1
        ToolButtons(i(0)) = New ToolStripButton
        ToolButtons(i(0)).Name = "Zoom_Width"
        ToolButtons(i(0)).Text = "Full Width Zoom"
        ToolButtons(i(0)).Image = ImageList1.Images(5)
        ToolButtons(i(0)).ToolTipText = "View full width"
        ToolButtons(i(0)).Visible = True
        ToolButtons(i(0)).Enabled = True
        ToolButtons(i(0)).Checked = False
        ToolButtons(i(0)).DisplayStyle = ToolStripItemDisplayStyle.Image
        AddHandler ToolButtons(i(0)).Click, AddressOf Button_Click
        ToolStrip.Items.Add(ToolButtons(i(0)))

        ' Button 6
        i(0) += 1
        ToolButtons(i(0)) = New ToolStripButton
        ToolButtons(i(0)).Name = "Zoom_Height"
        ToolButtons(i(0)).Text = "Full Height Zoom"
        ToolButtons(i(0)).Image = ImageList1.Images(6)
        ToolButtons(i(0)).ToolTipText = "View full height"
        ToolButtons(i(0)).Visible = True
        ToolButtons(i(0)).Enabled = True
        ToolButtons(i(0)).Checked = False
        ToolButtons(i(0)).DisplayStyle = ToolStripItemDisplayStyle.Image
        AddHandler ToolButtons(i(0)).Click, AddressOf Button_Click
        ToolStrip.Items.Add(ToolButtons(i(0)))

        ' Separator 1
        i(1) += 1
        ToolSeparators(i(1)) = New ToolStripSeparator
        ToolSeparators(i(1)).Name = "Separator 1"
        ToolSeparators(i(1)).Visible = True
        ToolStrip.Items.Add(ToolSeparators(i(1)))

        ' Drop Down 0
        i(2) += 1
        ToolDropDown(i(2)) = New ToolStripDropDownButton
        ToolDropDown(i(2)).Name = "Options"
        ToolDropDown(i(2)).Text = "Site Plan Options"
        ToolDropDown(i(2)).Image = ImageList1.Images(7)
        ToolDropDown(i(2)).ToolTipText = "Site Plan Options"
        ToolDropDown(i(2)).Visible = True
        ToolDropDown(i(2)).Enabled = True
        ToolDropDown(i(2)).DisplayStyle = ToolStripItemDisplayStyle.Image

        ' Get options
        Me.Cad_Load = CBool(cVariables.Get_Base_Variable(60, 1, 0, 0))
        Me.Cad_Load_Name = CBool(cVariables.Get_Base_Variable(61, 1, 0, 0))
        Me.Cad_Load_XY = CBool(cVariables.Get_Base_Variable(62, 1, 0, 0))
        Me.Cad_Excv = CBool(cVariables.Get_Base_Variable(63, 1, 0, 0))
        Me.Cad_Excv_Name = CBool(cVariables.Get_Base_Variable(64, 1, 0, 0))
        Me.Cad_Excv_XY = CBool(cVariables.Get_Base_Variable(65, 1, 0, 0))
        Me.Cad_Mesh = CBool(cVariables.Get_Base_Variable(66, 1, 0, 0))
        Me.Cad_Mesh_XY = CBool(cVariables.Get_Base_Variable(67, 1, 0, 0))
        Me.Cad_Origin = CBool(cVariables.Get_Base_Variable(68, 1, 0, 0))

        ' DropDown Item 0
        i(3) += 1
        ' Each item's initial check comes from the options just read. Those reads pass a fixed 1
        ' instead of FormID, so they do not vary with this window's ID.
        DropDownItems(i(3)) = New ToolStripMenuItem
        DropDownItems(i(3)).Name = "Load"
        DropDownItems(i(3)).Text = "Show Loads"
        DropDownItems(i(3)).Checked = Me.Cad_Load
        AddHandler DropDownItems(i(3)).Click, AddressOf DropDown_Item_Click
        ToolDropDown(i(2)).DropDownItems.Add(DropDownItems(i(3)))

        ' DropDown Item 1
        i(3) += 1
        DropDownItems(i(3)) = New ToolStripMenuItem
        DropDownItems(i(3)).Name = "Load_Name"
        DropDownItems(i(3)).Text = "... Name"
        DropDownItems(i(3)).Checked = Me.Cad_Load_Name
        AddHandler DropDownItems(i(3)).Click, AddressOf DropDown_Item_Click
        ToolDropDown(i(2)).DropDownItems.Add(DropDownItems(i(3)))

        ' DropDown Item 2
        i(3) += 1
        DropDownItems(i(3)) = New ToolStripMenuItem
        DropDownItems(i(3)).Name = "Load_XY"
        DropDownItems(i(3)).Text = "... Coordinates"
        DropDownItems(i(3)).Checked = Me.Cad_Load_XY
        AddHandler DropDownItems(i(3)).Click, AddressOf DropDown_Item_Click
        ToolDropDown(i(2)).DropDownItems.Add(DropDownItems(i(3)))

        ' Separator 0
        i(4) += 1
        DropDownSeparators(i(4)) = New ToolStripSeparator
        ToolDropDown(i(2)).DropDownItems.Add(DropDownSeparators(i(4)))

        ' DropDown Item 3
        i(3) += 1
        DropDownItems(i(3)) = New ToolStripMenuItem
        DropDownItems(i(3)).Name = "Excv"
        DropDownItems(i(3)).Text = "Show Excavations"
        DropDownItems(i(3)).Checked = Me.Cad_Excv
        AddHandler DropDownItems(i(3)).Click, AddressOf DropDown_Item_Click
        ToolDropDown(i(2)).DropDownItems.Add(DropDownItems(i(3)))

        ' DropDown Item 4
        i(3) += 1
        DropDownItems(i(3)) = New ToolStripMenuItem
        DropDownItems(i(3)).Name = "Excv_Name"
        DropDownItems(i(3)).Text = "... Name"
        DropDownItems(i(3)).Checked = Me.Cad_Excv_Name
        AddHandler DropDownItems(i(3)).Click, AddressOf DropDown_Item_Click
        ToolDropDown(i(2)).DropDownItems.Add(DropDownItems(i(3)))

        ' DropDown Item 5
        i(3) += 1
        DropDownItems(i(3)) = New ToolStripMenuItem
        DropDownItems(i(3)).Name = "Excv_XY"
        DropDownItems(i(3)).Text = "... Coordinates"
        DropDownItems(i(3)).Checked = Me.Cad_Excv_XY
        AddHandler DropDownItems(i(3)).Click, AddressOf DropDown_Item_Click
        ToolDropDown(i(2)).DropDownItems.Add(DropDownItems(i(3)))

        ' Separator 1
        i(4) += 1
        DropDownSeparators(i(4)) = New ToolStripSeparator
        ToolDropDown(i(2)).DropDownItems.Add(DropDownSeparators(i(4)))

        ' DropDown Item 6
        i(3) += 1
        DropDownItems(i(3)) = New ToolStripMenuItem
        DropDownItems(i(3)).Name = "Mesh"
        DropDownItems(i(3)).Text = "Show Mesh Points"
        DropDownItems(i(3)).Checked = Me.Cad_Mesh
        AddHandler DropDownItems(i(3)).Click, AddressOf DropDown_Item_Click
        ToolDropDown(i(2)).DropDownItems.Add(DropDownItems(i(3)))

        ' DropDown Item 7
        i(3) += 1
        DropDownItems(i(3)) = New ToolStripMenuItem
        DropDownItems(i(3)).Name = "Mesh_XY"
        DropDownItems(i(3)).Text = "... Coordinates"
        DropDownItems(i(3)).Checked = Me.Cad_Mesh_XY
        AddHandler DropDownItems(i(3)).Click, AddressOf DropDown_Item_Click
        ToolDropDown(i(2)).DropDownItems.Add(DropDownItems(i(3)))

        ' Separator 2
        i(4) += 1
        DropDownSeparators(i(4)) = New ToolStripSeparator
        ToolDropDown(i(2)).DropDownItems.Add(DropDownSeparators(i(4)))

        ' DropDown Item 8
        i(3) += 1
        DropDownItems(i(3)) = New ToolStripMenuItem
        DropDownItems(i(3)).Name = "Origin"
        DropDownItems(i(3)).Text = "Show (0,0) Origin"
        DropDownItems(i(3)).Checked = Me.Cad_Origin
        AddHandler DropDownItems(i(3)).Click, AddressOf DropDown_Item_Click
        ToolDropDown(i(2)).DropDownItems.Add(DropDownItems(i(3)))

        ' Separator 3
        i(4) += 1
        DropDownSeparators(i(4)) = New ToolStripSeparator
        ToolDropDown(i(2)).DropDownItems.Add(DropDownSeparators(i(4)))

        ' DropDown Item 9
        i(3) += 1
        DropDownItems(i(3)) = New ToolStripMenuItem
        DropDownItems(i(3)).Name = "History"
        DropDownItems(i(3)).Text = "Show History"
        ' Unlike the other items, History starts from Cad_History's field default and is never
        ' read from or written to cVariables.
        DropDownItems(i(3)).Checked = Me.Cad_History
        AddHandler DropDownItems(i(3)).Click, AddressOf DropDown_Item_Click
        ToolDropDown(i(2)).DropDownItems.Add(DropDownItems(i(3)))

        ' Add options toolbar dropdown to main toolbar
        ToolStrip.Items.Add(ToolDropDown(i(2)))

        ' Separator 2
        i(1) += 1
        ToolSeparators(i(1)) = New ToolStripSeparator
        ToolSeparators(i(1)).Name = "Separator 2"
        ToolSeparators(i(1)).Visible = True
        ToolStrip.Items.Add(ToolSeparators(i(1)))

        ' Combo Box 0
        DropDownCombo(0) = New ToolStripComboBox
        ' The combo is created empty; Update_Period_List fills it and sets the selection.
        DropDownCombo(0).Name = "Periods"
        DropDownCombo(0).ToolTipText = "Select specific period"
        DropDownCombo(0).FlatStyle = FlatStyle.Standard
        DropDownCombo(0).DropDownStyle = ComboBoxStyle.DropDownList
        DropDownCombo(0).Sorted = False
        ' For example, a DPI factor of 1.5 gives a 150-pixel-wide combo. The height stays at 25.
        DropDownCombo(0).Size = New Size(CInt(100 * cAdmin.DPI_Correction), 25)
        ' Setting SelectedIndex from code also raises this event, which is why the Loading flag
        ' exists.
        AddHandler DropDownCombo(0).SelectedIndexChanged, AddressOf DropDownCombo_Changed
        ToolStrip.Items.Add(DropDownCombo(0))

        ' Separator 4
        i(1) += 1
        ToolSeparators(i(1)) = New ToolStripSeparator
        ToolSeparators(i(1)).Name = "Separator 4"
        ToolSeparators(i(1)).Visible = True
        ToolStrip.Items.Add(ToolSeparators(i(1)))

        ' Button 7
        i(0) += 1
        ' Created eighth, so Redraw sits at ToolButtons(7), after the separators and drop-down;
        ' Button_Click finds it by Name, not by index.
        ToolButtons(i(0)) = New ToolStripButton
        ToolButtons(i(0)).Name = "Redraw"
        ToolButtons(i(0)).Text = "Redraw Site Plan"
        ToolButtons(i(0)).Image = ImageList1.Images(8)
        ToolButtons(i(0)).ToolTipText = "Redraw site plan"
        ToolButtons(i(0)).Visible = True
        ToolButtons(i(0)).Enabled = True
        ToolButtons(i(0)).Checked = False
        ToolButtons(i(0)).DisplayStyle = ToolStripItemDisplayStyle.Image
        AddHandler ToolButtons(i(0)).Click, AddressOf Button_Click
        ToolStrip.Items.Add(ToolButtons(i(0)))

        ' The ToolStrip is added only after all items are in place and docks to the top of the
        ' form.
        Me.Controls.Add(ToolStrip)

    End Sub

    ''' <summary>
    ''' Shows the form and draws the site plan only if one is pending. Site_Plan_Marker decides
    ''' this, because Refresh_Form is called without forcing.
    ''' </summary>
    Friend Sub Display_Form()

        ' Show form
        Me.Visible = True

        ' Initiate drawing of image
        Refresh_Form(False)

        ' Give form focus
        Me.Activate()
        ' Mono never deactivates a window covered while the tree had the focus, so Activate raises
        ' no Activated when it is chosen again; the handler then runs here.
        If PrintInfo.Form <> Me.Name Then Me.OnActivated(EventArgs.Empty)
        ' Focusing the viewer routes mouse wheel messages to img1, so img1_MouseWheel zooms
        ' straight away without a click first.
        Me.img1.Focus()

    End Sub

    ''' <summary>
    ''' Site_Plan_Marker acts as a pending-redraw flag. A forced call sets it, and any call that
    ''' finds it set clears it and regenerates the image through cCad.aDraw_Site_Plan. Every call
    ''' also resets the scroll bar style, even when no redraw happens.
    ''' </summary>
    Friend Sub Refresh_Form(ByVal Force_Refresh As Boolean)

        ' This subroutine updates the image based on the site plan marker.  
        ' If user forces redrawing, then all data is reprocessed and the site plan is regenerated.

        ' Refresh scroll bars
        img1.ScrollBarStyle = Atalasoft.Imaging.WinControls.ScrollBarVisibility.Always
        ' The style is switched away from Auto and back, so it ends at the same value the designer
        ' sets.
        img1.ScrollBarStyle = Atalasoft.Imaging.WinControls.ScrollBarVisibility.Auto

        ' refresh image if refresh image is required
        If Force_Refresh = True Then Site_Plan_Marker = True
        ' Without a pending redraw, only the scroll bar reset above runs.
        If Not Site_Plan_Marker Then Exit Sub
        ' The flag is cleared before drawing, so the paint events raised by assigning a new image
        ' see it False and do not start a second redraw.
        Site_Plan_Marker = False

        Dim ImageX As Integer
        Dim ImageY As Integer
        ' The image is rebuilt from current program data each time. ImageX and ImageY are not read
        ' here; PrintPage relies on the same call filling them with the image size.
        img1.Image = cCad.aDraw_Site_Plan(ImageX, ImageY)

        img1.ScrollBarStyle = Atalasoft.Imaging.WinControls.ScrollBarVisibility.Auto
        ' BestFit fits the new image to the viewer once. Switching back to None keeps that zoom as
        ' a plain value that the wheel and zoom tools can then change.
        img1.AutoZoom = Atalasoft.Imaging.WinControls.AutoZoomMode.BestFit
        img1.AutoZoom = Atalasoft.Imaging.WinControls.AutoZoomMode.None
        img1.ScrollBarStyle = Atalasoft.Imaging.WinControls.ScrollBarVisibility.Always
        img1.ScrollBarStyle = Atalasoft.Imaging.WinControls.ScrollBarVisibility.Auto

    End Sub

    ''' <summary>
    ''' Activation makes this window the print target and catches up on any redraw flagged while it
    ''' was in the background.
    ''' </summary>
    Private Sub frmCad_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' Allow Printing, update toobar and menubar depending on form state...

        ' Update variables used in forms for printing form
        PrintInfo.Form = Me.Name
        PrintInfo.Topic = Me.Text

        ' Update Printing Button/Menu
        Dim ToolbarText As String = "Print " & PrintInfo.Topic & "..."
        ' The print entries name the current title. For example, a title of "Site Plan at Final
        ' Condition" gives "Print Site Plan at Final Condition...".
        cMainMenu.Modify_Menu_Item(26, ToolbarText, True, True, False)
        cToolbar.Modify_Toolbar_Button(6, ToolbarText, 0, True, True, False)
        ' Not forced, so nothing is redrawn unless Site_Plan_Marker is already set.
        If Site_Plan_Marker = True Then Refresh_Form(False)

    End Sub

    Private Sub frmCad_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A user close only hides the window, so the instance keeps its toolbar, options and
        ' period list for the next Display_Form. Closes for any other reason go ahead normally.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Shared handler for all toolbar buttons; the button's Name selects the action.
    ''' </summary>
    Private Sub Button_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Only ToolStripButtons are wired to this handler; any other sender would make DirectCast
        ' throw InvalidCastException.
        Dim ThisButton As ToolStripButton = DirectCast(sender, ToolStripButton)

        Select Case ThisButton.Name
            Case "Arrow"
                ' The three mouse-tool buttons act like radio buttons: the chosen tool is checked
                ' and the other two cleared, and Arrow clears all three.
                img1.MouseTool = Atalasoft.Imaging.WinControls.MouseToolType.None
                ToolButtons(1).Checked = False
                ToolButtons(2).Checked = False
                ToolButtons(3).Checked = False
            Case "Hand_Pan"
                img1.MouseTool = Atalasoft.Imaging.WinControls.MouseToolType.Pan
                ToolButtons(1).Checked = True
                ToolButtons(2).Checked = False
                ToolButtons(3).Checked = False
            Case "Zoom_Mouse"
                img1.MouseTool = Atalasoft.Imaging.WinControls.MouseToolType.ZoomIn
                ToolButtons(1).Checked = False
                ToolButtons(2).Checked = True
                ToolButtons(3).Checked = False
            Case "Zoom_Area"
                img1.MouseTool = Atalasoft.Imaging.WinControls.MouseToolType.ZoomArea
                ToolButtons(1).Checked = False
                ToolButtons(2).Checked = False
                ToolButtons(3).Checked = True
            Case "Zoom_Full"
                ' Each fit button applies its auto-zoom once, then returns to None so later manual
                ' zooming is not overridden.
                img1.AutoZoom = Atalasoft.Imaging.WinControls.AutoZoomMode.BestFit
                img1.AutoZoom = Atalasoft.Imaging.WinControls.AutoZoomMode.None
                img1.ScrollBarStyle = Atalasoft.Imaging.WinControls.ScrollBarVisibility.Auto
            Case "Zoom_Width"
                img1.AutoZoom = Atalasoft.Imaging.WinControls.AutoZoomMode.FitToWidth
                img1.AutoZoom = Atalasoft.Imaging.WinControls.AutoZoomMode.None
                img1.ScrollBarStyle = Atalasoft.Imaging.WinControls.ScrollBarVisibility.Auto
            Case "Zoom_Height"
                img1.AutoZoom = Atalasoft.Imaging.WinControls.AutoZoomMode.FitToHeight
                img1.AutoZoom = Atalasoft.Imaging.WinControls.AutoZoomMode.None
                img1.ScrollBarStyle = Atalasoft.Imaging.WinControls.ScrollBarVisibility.Auto
            ' Forcing the redraw regenerates the image even when Site_Plan_Marker is clear.
            Case "Redraw"
                Refresh_Form(True)
        End Select

    End Sub

    ''' <summary>
    ''' Toggles the clicked option, enforces the parent and child rules between items, stores the
    ''' affected group, and always forces a redraw.
    ''' </summary>
    Private Sub DropDown_Item_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim ThisItem As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        ' The check state is flipped by hand because CheckOnClick is never set on these items.
        If ThisItem.Checked = True Then ' If true, uncheck menu
            ThisItem.Checked = False
        Else ' If false, check menu
            ThisItem.Checked = True
        End If

        ' Unchecking a parent (Load, Excv, Mesh) clears its children, and checking a child turns
        ' its parent on, so a name or coordinate label never shows without its item.
        Select Case ThisItem.Name

            Case "Load"
                If DropDownItems(0).Checked = False Then
                    DropDownItems(1).Checked = False
                    DropDownItems(2).Checked = False
                End If

            ' For example, checking "... Name" while Show Loads is off checks Show Loads as well,
            ' so both are saved as True below.
            Case "Load_Name"
                If DropDownItems(1).Checked = True Then DropDownItems(0).Checked = True

            Case "Load_XY"
                If DropDownItems(2).Checked = True Then DropDownItems(0).Checked = True

            Case "Excv"
                If DropDownItems(3).Checked = False Then
                    DropDownItems(4).Checked = False
                    DropDownItems(5).Checked = False
                End If

            Case "Excv_Name"
                If DropDownItems(4).Checked = True Then DropDownItems(3).Checked = True

            Case "Excv_XY"
                If DropDownItems(5).Checked = True Then DropDownItems(3).Checked = True

            Case "Mesh"
                If DropDownItems(6).Checked = False Then
                    DropDownItems(7).Checked = False
                End If

            Case "Mesh_XY"
                If DropDownItems(7).Checked = True Then DropDownItems(6).Checked = True

        End Select

        ' The whole group is copied and saved, because the rules above may have changed the
        ' sibling items as well as the clicked one.
        Select Case ThisItem.Name

            Case "Load", "Load_Name", "Load_XY"

                ' Set Program Variables
                Me.Cad_Load = DropDownItems(0).Checked
                Me.Cad_Load_Name = DropDownItems(1).Checked
                Me.Cad_Load_XY = DropDownItems(2).Checked

                ' Set Program Variables
                cVariables.Set_Base_Variable(Me.Cad_Load, 60, 1, 0, 0)
                cVariables.Set_Base_Variable(Me.Cad_Load_Name, 61, 1, 0, 0)
                cVariables.Set_Base_Variable(Me.Cad_Load_XY, 62, 1, 0, 0)

            Case "Excv", "Excv_Name", "Excv_XY"

                ' Set Program Variables
                Me.Cad_Excv = DropDownItems(3).Checked
                Me.Cad_Excv_Name = DropDownItems(4).Checked
                Me.Cad_Excv_XY = DropDownItems(5).Checked

                ' Set Program Variables
                cVariables.Set_Base_Variable(Me.Cad_Excv, 63, 1, 0, 0)
                cVariables.Set_Base_Variable(Me.Cad_Excv_Name, 64, 1, 0, 0)
                cVariables.Set_Base_Variable(Me.Cad_Excv_XY, 65, 1, 0, 0)

            Case "Mesh", "Mesh_XY"

                ' Set Program Variables
                Me.Cad_Mesh = DropDownItems(6).Checked
                Me.Cad_Mesh_XY = DropDownItems(7).Checked

                ' Set Program Variables
                cVariables.Set_Base_Variable(Me.Cad_Mesh, 66, 1, 0, 0)
                cVariables.Set_Base_Variable(Me.Cad_Mesh_XY, 67, 1, 0, 0)

            Case "Origin"

                ' Set Program Variables
                Me.Cad_Origin = DropDownItems(8).Checked

                ' Set Program Variables
                cVariables.Set_Base_Variable(Me.Cad_Origin, 68, 1, 0, 0)

            ' History is only held in the field. The "<=" or "=" wording in the title is rebuilt
            ' on the next period change, not here.
            Case "History"

                ' Set Program Variables
                Me.Cad_History = DropDownItems(9).Checked

        End Select

        ' Force Refresh of CAD image
        Refresh_Form(True)

    End Sub

    ''' <summary>
    ''' Each notch changes the zoom additively by 0.01, whatever the current zoom. For example, 1.00
    ''' becomes 1.01 or 0.99.
    ''' </summary>
    Private Sub img1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles img1.MouseWheel

        ' Allow user to use mouse wheel to zoom in and out...
        Dim zoom As Double = img1.Zoom
        Dim increment As Double = 0.01

        ' Only the sign of Delta is used, so a fast wheel roll that reports a large delta still
        ' moves a single step.
        Select Case e.Delta
            Case Is > 0 ' Zoom in
                zoom += increment
            Case Is < 0 ' Zoom out
                zoom -= increment
        End Select

        ' Set zoom level if zoom value is valid
        If zoom > 0 Then img1.Zoom = zoom

    End Sub

    ''' <summary>
    ''' Applies the stored printer name, margins, orientation, paper and source to PrintDocument1,
    ''' then prints. The page itself is drawn in PrintDocument1_PrintPage.
    ''' </summary>
    Friend Sub Print_Site_Plan()

        ' Declare Variables...
        Dim Information As String = Me.Text & vbTab & vbTab & _
                                     cVariables.Get_Base_Variable(kProj_Name, kGroup_Info, 0, 1)
        ' The code reads the array as: 0 printer name, 1 to 4 the left, right, top and bottom
        ' margins, 5 landscape, 6 paper name, 7 source name.
        Dim PrinterArray() As String = cPrinting.Get_Printer_Settings()

        ' Set Printer and Page Settings...
        PrintDocument1.DocumentName = Me.Text
        PrintDocument1.PrinterSettings.PrinterName = PrinterArray(0)
        ' Margins are in hundredths of an inch. CInt throws if a stored string is not numeric.
        PrintDocument1.DefaultPageSettings.Margins.Left = CInt(PrinterArray(1))
        PrintDocument1.DefaultPageSettings.Margins.Right = CInt(PrinterArray(2))
        PrintDocument1.DefaultPageSettings.Margins.Top = CInt(PrinterArray(3))
        PrintDocument1.DefaultPageSettings.Margins.Bottom = CInt(PrinterArray(4))
        PrintDocument1.DefaultPageSettings.Landscape = CBool(PrinterArray(5))
        Dim X As Integer
        ' If several paper names match, the last one wins. If none matches, the printer's default
        ' paper size stays.
        For X = 0 To PrintDocument1.PrinterSettings.PaperSizes.Count - 1
            If PrintDocument1.PrinterSettings.PaperSizes(X).PaperName = PrinterArray(6) Then
                PrintDocument1.DefaultPageSettings.PaperSize = PrintDocument1.PrinterSettings.PaperSizes(X)
            End If
        Next X
        ' Matched by name in the same way: the last match wins, and no match leaves the default
        ' source.
        For X = 0 To PrintDocument1.PrinterSettings.PaperSources.Count - 1
            If PrintDocument1.PrinterSettings.PaperSources(X).SourceName = PrinterArray(7) Then
                PrintDocument1.DefaultPageSettings.PaperSource = PrintDocument1.PrinterSettings.PaperSources(X)
            End If
        Next X

        ' Print document
        PrintDocument1.Print()

    End Sub

    ''' <summary>
    ''' Draws a fresh site plan independent of the viewer's current zoom and writes it to Filepath.
    ''' The format is always bitmap, whatever the file extension.
    ''' </summary>
    Friend Sub Export_Site_Plan(ByVal Filepath As String)

        ' Declare Variables...
        Dim image As System.Drawing.Bitmap
        Dim ImageX As Integer
        Dim ImageY As Integer

        ' Generate image
        image = cCad.aDraw_Site_Plan(ImageX, ImageY)

        ' Save bitmap image
        Try
            image.Save(Filepath, Imaging.ImageFormat.Bmp)
        Finally
            image.Dispose()
        End Try
        ' The sound plays only after Save returns, so it is skipped if saving throws.
        Play_Sound_File("Done")

    End Sub

    ''' <summary>
    ''' Fits the full-resolution drawing inside the margins while keeping its aspect ratio, and
    ''' anchors it at the top-left margin.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage

        ' This will print the image in it's highest resolution...
        Dim ImageX As Integer
        Dim ImageY As Integer
        Dim image As System.Drawing.Bitmap

        ' Determine if the paper should be landscape or portrait
        Dim landscape As Boolean = PrintDocument1.DefaultPageSettings.Landscape

        ' Get paper extent value (pixels)
        Dim PaperBounds(2) As Integer
        ' Paper sizes are in hundredths of an inch and given for portrait, so they are swapped for
        ' landscape. Index 1 is horizontal and index 2 vertical.
        Select Case landscape
            Case False
                PaperBounds(1) = PrintDocument1.DefaultPageSettings.PaperSize.Width
                PaperBounds(2) = PrintDocument1.DefaultPageSettings.PaperSize.Height
            Case True
                PaperBounds(1) = PrintDocument1.DefaultPageSettings.PaperSize.Height
                PaperBounds(2) = PrintDocument1.DefaultPageSettings.PaperSize.Width
        End Select

        ' Get hard margins
        Dim HardMargin(2) As Single
        ' The origin of e.Graphics is at the printer's printable corner, so the hard margins are
        ' subtracted below to place the image at the true page margin.
        HardMargin(1) = PrintDocument1.DefaultPageSettings.HardMarginX
        HardMargin(2) = PrintDocument1.DefaultPageSettings.HardMarginY

        ' Get margins (pixels)
        Dim PageMargins(4) As Integer
        ' In landscape, the stored bottom and top margins are used for the horizontal sides and
        ' the left and right margins for the vertical sides.
        Select Case landscape
            Case False
                PageMargins(1) = PrintDocument1.DefaultPageSettings.Margins.Left
                PageMargins(2) = PrintDocument1.DefaultPageSettings.Margins.Right
                PageMargins(3) = PrintDocument1.DefaultPageSettings.Margins.Top
                PageMargins(4) = PrintDocument1.DefaultPageSettings.Margins.Bottom
            Case True
                PageMargins(1) = PrintDocument1.DefaultPageSettings.Margins.Bottom
                PageMargins(2) = PrintDocument1.DefaultPageSettings.Margins.Top
                PageMargins(3) = PrintDocument1.DefaultPageSettings.Margins.Left
                PageMargins(4) = PrintDocument1.DefaultPageSettings.Margins.Right
        End Select

        ' Calculate printable area (pixels)
        Dim PrintBounds(2) As Integer
        Dim PageBounds As Rectangle
        ' For example, portrait Letter is 850 by 1100. With margins of 100 on every side, the
        ' printable area is 650 by 900.
        PrintBounds(1) = PaperBounds(1) - PageMargins(1) - PageMargins(2)
        PrintBounds(2) = PaperBounds(2) - PageMargins(3) - PageMargins(4)

        ' Generate image, and get image size...
        image = cCad.aDraw_Site_Plan(ImageX, ImageY)

        ' Calculate the scaling factor required to prepare image for printing...
        Dim ScaleFactor(2) As Double
        ' VB's "/" yields a Double, so these ratios keep their fractions. The smaller ratio
        ' decides which side fills the printable area.
        ScaleFactor(1) = PrintBounds(1) / ImageX
        ScaleFactor(2) = PrintBounds(2) / ImageY

        ' Scale image to use maximum printable area...
        If ScaleFactor(1) < ScaleFactor(2) Then
            ' For example, a 2000 by 1000 image in a 650 by 900 area gives ratios of 0.325 and
            ' 0.9. The width fills at 650 and the height becomes CInt(650 * 1000 / 2000), which is
            ' 325.
            PageBounds.Width = PrintBounds(1)
            PageBounds.Height = CInt(PrintBounds(1) * ImageY / ImageX)
        Else
            PageBounds.Height = PrintBounds(2)
            PageBounds.Width = CInt(PrintBounds(2) * ImageX / ImageY)
        End If

        ' Adjust page bounds for margins...
        PageBounds.X = CInt(PageMargins(1) - HardMargin(1))
        ' For example, a left margin of 100 with a hard margin of 25 places the image at X = 75 in
        ' printable-area coordinates.
        PageBounds.Y = CInt(PageMargins(3) - HardMargin(2))

        ' Draw image to signal user/printer...
        ' DrawImage stretches the bitmap to PageBounds, which already holds the aspect-preserving
        ' size.
        e.Graphics.DrawImage(image, PageBounds)
        image.Dispose()
        ' The plan always fits on one page.
        e.HasMorePages = False

    End Sub

    Private Sub frmCad_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Forced, so the image is rebuilt. Refresh_Form clears the marker first, which stops the
        ' repaint it triggers from calling it again.
        If Site_Plan_Marker = True Then Refresh_Form(True)
    End Sub


    Private Sub img1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles img1.Paint
        If Site_Plan_Marker = True Then Refresh_Form(True)
    End Sub

    ''' <summary>
    ''' Periods(0) holds the count, and Periods(1) to Periods(count) are the numerical periods shown
    ''' as text. The array must hold at least count + 1 elements.
    ''' </summary>
    Public Sub Update_Period_List(ByVal Periods() As Integer)

        Dim PeriodsTotal As Integer = Periods(0)
        ' The flag stays set through Clear and the new selection, so the change handler neither
        ' alters Cad_Period nor forces a redraw, though it still updates the title.
        Loading = True
        DropDownCombo(0).Items.Clear()
        For i As Integer = 1 To PeriodsTotal
            DropDownCombo(0).Items.Add(cVariables.yNumerical_To_Period(Periods(i)))
        Next i

        ' Keeps the saved period within 1 to count. For example, with 5 periods the initial 100000
        ' becomes 5, so the last entry (index 4) is selected.
        If Me.Cad_Period < 1 Then
            Me.Cad_Period = 1
        End If
        If Me.Cad_Period > PeriodsTotal Then
            Me.Cad_Period = PeriodsTotal
        End If

        ' With a count of 0, Cad_Period ends at 0 and the index becomes -1, which leaves nothing
        ' selected.
        DropDownCombo(0).SelectedIndex = Me.Cad_Period - 1

        Loading = False

    End Sub

    ''' <summary>
    ''' Maps the selected combo index to the 1-based Cad_Period, redraws only on a real change, and
    ''' always rewrites the window title from the selected text.
    ''' </summary>
    Private Sub DropDownCombo_Changed(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Set variable to the one used in the screens
        Dim Period_Date As String
        If Loading = False Then
            Dim CurrentPeriod As Integer = Me.Cad_Period
            Me.Cad_Period = DropDownCombo(0).SelectedIndex + 1
            ' Picking the entry that is already current does not redraw. For example, choosing the
            ' third entry when Cad_Period is already 3 leaves the image as it is.
            If Not CurrentPeriod = Me.Cad_Period Then
                Refresh_Form(True)
            End If
        End If
        ' The title is updated even while Loading, so a rebuilt list still shows the right title.
        Period_Date = CStr(DropDownCombo(0).SelectedItem)

        ' Update the title of the form to reflect the time being displayed...
        Me.Text = Period_Date
        Select Case Period_Date

            Case "Initial"
                Me.Text = "Site Plan at Initial Condition"

            Case "Final"
                Me.Text = "Site Plan at Final Condition"

            Case Else
                ' With history on, the title reads "<=" to show everything up to the chosen time;
                ' with it off, it reads "=".
                If Cad_History Then
                    Me.Text = "Site Plan at Time <= " & Period_Date
                Else
                    Me.Text = "Site Plan at Time = " & Period_Date
                End If

        End Select

    End Sub

End Class
