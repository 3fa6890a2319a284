''' <summary>
''' Builds the main window's menu bar from MenuInfo, the way clsToolBars builds the toolbars from
''' ToolButtonInfo, and keeps the tree's right-click menu (myContextMenuStrips(29), a copy of the
''' Data menu) in step with it. Menu items are indexed by MenuInfo entry number, which is the ID
''' every caller of Modify_Menu_Item passes. An item's Name is its Perform_Menu_Action key, as for
''' the toolbar buttons. The constructor does nothing, since xDeclare builds this object when it is
''' first touched, long before MenuInfo is loaded.
''' </summary>
Friend Class clsMainMenu

    ''' <summary>
    ''' The menu bar on frmMain. Friend so tests and the main window can reach it.
    ''' </summary>
    Friend MenuBar As MenuStrip

    ''' <summary>
    ''' Indexed by MenuInfo entry number; each array holds only the entries of its own style and
    ''' Nothing at every other index.
    ''' </summary>
    Friend myMenuItems() As ToolStripMenuItem
    Private myMenuSeparators() As ToolStripSeparator

    ''' <summary>
    ''' Right-click menus indexed by the menu ID they copy. Only 29 (the Data menu) exists; the tree
    ''' takes it in frmTreeGrid.Initialize_Form.
    ''' </summary>
    Friend myContextMenuStrips() As ContextMenuStrip
    Friend myContextItems() As ToolStripMenuItem

    ''' <summary>
    ''' False for the entries whose Mode the activation refuses. Those stay hidden whatever
    ''' Modify_Menu_Item asks for.
    ''' </summary>
    Private Mode_Allowed() As Boolean

    ''' <summary>
    ''' The entry whose click is being carried out, and whether the action itself modified it, so
    ''' Menu_Click does not undo what the action set.
    ''' </summary>
    Private Busy_ID As Integer = 0
    Private Busy_Touched As Boolean = False

    Private Const kData_Menu As Integer = 29

    Friend Sub Initialize_Menu()

        AppLog.Add("Initialize_Menu()")

        Dim Last As Integer = 0
        If MenuInfo IsNot Nothing Then Last = UBound(MenuInfo)

        ReDim myMenuItems(Last)
        ReDim myMenuSeparators(Last)
        ReDim myContextItems(Last)
        ReDim Mode_Allowed(Last)
        ReDim myContextMenuStrips(Math.Max(Last, kData_Menu))

        MenuBar = New MenuStrip
        MenuBar.Name = "MainMenu"
        MenuBar.Dock = DockStyle.Top
        myContextMenuStrips(kData_Menu) = New ContextMenuStrip
        myContextMenuStrips(kData_Menu).Name = "mnuData_Context"

        ' Parent(L) is the last item seen at level L; an entry of level L + 1 goes under it.
        Dim Parent(9) As ToolStripMenuItem
        ' Level of the Data menu while its entries are being copied into the context menu, else -1.
        Dim Copy_Level As Integer = -1

        For X As Integer = 1 To Last
            Add_Entry(X, Parent, Copy_Level)
        Next X

        ' Added after the toolbars, and sent to the back, the menu bar docks above them.
        frmMain.Controls.Add(MenuBar)
        MenuBar.SendToBack()
        frmMain.MainMenuStrip = MenuBar

    End Sub

    ' Adds entry X; an entry whose parent was skipped is skipped too.
    Private Sub Add_Entry(ByVal X As Integer, ByVal Parent() As ToolStripMenuItem, ByRef Copy_Level As Integer)
        Dim Level As Integer = MenuInfo(X).Level
        If Level > 0 AndAlso Parent(Level - 1) Is Nothing Then Exit Sub
        If Level <= Copy_Level Then Copy_Level = -1
        Mode_Allowed(X) = cActivation.ValidateModuleCode(MenuInfo(X).Mode)
        Dim Shown As Boolean = MenuInfo(X).Visible And Mode_Allowed(X)

        ' Style 1 is a separator, anything else an item (as for the toolbar).
        If MenuInfo(X).Style = 1 Then
            If Level = 0 Then Exit Sub
            myMenuSeparators(X) = New ToolStripSeparator
            myMenuSeparators(X).Name = MenuInfo(X).Name
            myMenuSeparators(X).Tag = "" & X & "|" & Level & "|" & MenuInfo(X).Mode
            myMenuSeparators(X).Visible = Shown
            Parent(Level - 1).DropDownItems.Add(myMenuSeparators(X))
            If Copy_Level >= 0 Then
                Dim sep As New ToolStripSeparator
                sep.Visible = Shown
                myContextMenuStrips(kData_Menu).Items.Add(sep)
            End If
            Exit Sub
        End If

        Dim Item As ToolStripMenuItem = New_Item(X)
        Item.Visible = Shown
        myMenuItems(X) = Item
        If Level = 0 Then
            MenuBar.Items.Add(Item)
        Else
            Parent(Level - 1).DropDownItems.Add(Item)
        End If
        Parent(Level) = Item
        For k As Integer = Level + 1 To 9
            Parent(k) = Nothing
        Next

        ' The entries under the Data menu are copied one for one into the tree's context menu;
        ' a ToolStripItem can belong to one strip only.
        If Copy_Level >= 0 And Level = Copy_Level + 1 Then
            myContextItems(X) = New_Item(X)
            myContextItems(X).Visible = Shown
            myContextMenuStrips(kData_Menu).Items.Add(myContextItems(X))
        End If
        If X = kData_Menu Then Copy_Level = Level
    End Sub

    ''' <summary>
    ''' A menu item for entry X, with caption, shortcut, image, state and the click handler.
    ''' </summary>
    Private Function New_Item(ByVal X As Integer) As ToolStripMenuItem
        Dim Item As New ToolStripMenuItem
        With MenuInfo(X)
            Item.Name = .Name
            Item.Text = .Text
            Item.ToolTipText = .ToolTipText
            Item.Enabled = .Enabled
            Item.Checked = .Checked
            ' The Tag format is "entry|level|mode", like the toolbar's "entry|toolbar|mode".
            Item.Tag = "" & X & "|" & .Level & "|" & .Mode
            If .ImageID > 0 AndAlso .ImageID < frmImages.IconList.Images.Count Then
                Item.Image = frmImages.IconList.Images(.ImageID)
            End If
            ' An invalid key combination throws; the item then simply has no shortcut.
            If .ShortCutCode <> 0 Then
                Try
                    Item.ShortcutKeys = CType(.ShortCutCode, Keys)
                Catch ex As Exception
                End Try
            End If
            If Len(.ShortCutText) > 0 Then Item.ShortcutKeyDisplayString = .ShortCutText
        End With
        AddHandler Item.Click, AddressOf Menu_Click
        Return Item
    End Function

    ''' <summary>
    ''' A non-empty Text replaces the caption; Enabled, Visible and Checked are always overwritten,
    ''' on the menu item and on its copy in the tree's context menu.
    ''' </summary>
    Friend Sub Modify_Menu_Item(ByVal ID As Integer, Optional ByVal Text As String = "", Optional ByVal EnabledStatus As Boolean = True, Optional ByVal Visibility As Boolean = True, Optional ByVal Check As Boolean = False)

        If myMenuItems Is Nothing Then Exit Sub
        If ID < 1 Or ID > UBound(myMenuItems) Then Exit Sub
        If ID = Busy_ID Then Busy_Touched = True

        For Each Item As ToolStripMenuItem In New ToolStripMenuItem() {myMenuItems(ID), myContextItems(ID)}
            If Item IsNot Nothing Then
                If Len(Text) > 0 Then Item.Text = Text
                Item.Enabled = EnabledStatus
                Item.Visible = Visibility And Mode_Allowed(ID)
                Item.Checked = Check
            End If
        Next

    End Sub

    ''' <summary>
    ''' Blocks (False) or restores (True) the whole menu bar, as Enable_Disable_Toolbars does for the
    ''' toolbars while an analysis runs.
    ''' </summary>
    Friend Sub Enable_Disable(ByVal Status As Boolean)
        If MenuBar IsNot Nothing Then MenuBar.Enabled = Status
    End Sub

    ''' <summary>
    ''' The results menus stay visible but are disabled and unchecked, as Disable_All_Results_Buttons
    ''' does for the buttons; so are the results exports (mnuExport_All_Results, mnuExport_Results,
    ''' mnuExport_Chart), which the results windows enable again.
    ''' </summary>
    Friend Sub Disable_All_Results_Menus()
        For Each ID As Integer In New Integer() {mnuExport_All_Results, mnuExport_Results, mnuExport_Chart, mnuStress_Eff, mnuStress_Total, mnuStress_Comp, _
                                                 mnuSettl_Total, mnuSettl_Diff, mnuSettl_Comp, mnuSettl_Layer, mnuSettl_Time, mnuChart_Results}
            Modify_Menu_Item(ID, "", False, True, False)
        Next
    End Sub

    ''' <summary>
    ''' The item's Name is the action. The item is disabled while its action runs, so a second click
    ''' cannot start it again, and enabled afterwards unless the action itself set its state.
    ''' </summary>
    Private Sub Menu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Item As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        If Item.HasDropDownItems Or Len(Item.Name) = 0 Then Exit Sub
        Dim ID As Integer = CInt(Split(CStr(Item.Tag), "|")(0))
        Dim Was_Busy As Integer = Busy_ID
        Busy_ID = ID
        Busy_Touched = False
        Item.Enabled = False
        Try
            Perform_Menu_Action(Item.Name, -1)
        Finally
            If Not Busy_Touched Then Item.Enabled = True
            Busy_ID = Was_Busy
        End Try
    End Sub

    ''' <summary>
    ''' Developer listing of the menu: one "entry|level|mode: name: text" line per entry.
    ''' </summary>
    Friend Sub View_Menu_Info()
        Dim X_String As String = ""
        X_String &= "Menu Info > ID|LEVEL|MODE: NAME: TEXT" & vbNewLine
        X_String &= "---------------------------------------------------------------" & vbNewLine
        For X As Integer = 1 To UBound(myMenuItems)
            Dim Item As ToolStripItem = myMenuItems(X)
            If Item Is Nothing Then Item = myMenuSeparators(X)
            If Item IsNot Nothing Then X_String &= Item.Tag.ToString & ": " & Item.Name & ": " & Item.Text & vbNewLine
        Next
        MessageBox.Show(X_String, "Menu Info")
    End Sub

End Class
