Friend Class clsToolBars

    ''' <summary>
    ''' This is the window the toolbars are docked into, taken from the form's default instance when
    ''' this object is created.
    ''' </summary>
    Dim MainForm As System.Windows.Forms.Form = frmMain

    ''' <summary>
    ''' This is the shared icon list. ImageID values from ToolButtonInfo and from
    ''' Modify_Toolbar_Button are indexes into it.
    ''' </summary>
    Dim ImageList As System.Windows.Forms.ImageList = frmImages.IconList

    'Toolbar Buttons
    Private myToolStripButtons() As Windows.Forms.ToolStripButton
    Private myToolbarSeparators() As Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' Build_Toolbars sizes these arrays to UBound(ToolButtonInfo) and indexes them by
    ''' configuration entry number. Each array holds only entries of its own style and Nothing at
    ''' every other index. myComboBox is Friend so other classes can reach a result list by the same
    ''' entry number.
    ''' </summary>
    Friend myComboBox() As Windows.Forms.ToolStripComboBox
    Private myUnitsLabel As Windows.Forms.ToolStripLabel
    ''' <summary>
    ''' There is one units label and one units list. A later style 19 or 20 entry replaces the
    ''' reference held here.
    ''' </summary>
    Private myUnitsComboBox As Windows.Forms.ToolStripComboBox

    ''' <summary>
    ''' Get_Toolbarbutton_List fills this with one "Tag: Name: Text" line per toolbar item.
    ''' </summary>
    Dim myButtonList As New ArrayList

    ''' <summary>
    ''' Element 0 is never used. ToolbarID 1 or 2 selects the strip.
    ''' </summary>
    Dim Toolbar(2) As ToolStrip
    Dim ToolbarExist() As Boolean = {False, False, False}

    ''' <summary>
    ''' Holds the last unit system applied. Selected_Units_Changed compares against it to decide
    ''' whether the forms need a units refresh.
    ''' </summary>
    Dim Old_Design_Units As String = ""

    Friend Sub Initialize_Toolbars()

        AppLog.Add("Initialize_Toolbars()")

        ' Element 0 of ToolButtonInfo carries the entry count in its Count field, while entries 1
        ' onward describe the toolbar items themselves.
        If ToolButtonInfo(0).Count > 0 Then

            For i = 1 To ToolButtonInfo(0).Count

                ' This only records which strips have items. Entries with any other ToolbarID set
                ' no flag here.
                Select Case ToolButtonInfo(i).ToolbarID

                    Case 1

                        ToolbarExist(1) = True

                    Case 2

                        ToolbarExist(2) = True

                End Select

            Next i

            ' Build_Toolbars walks every entry up to UBound(ToolButtonInfo), not just up to the
            ' count read from element 0.
            Build_Toolbars()

        End If


    End Sub

    ''' <summary>
    ''' Both strips must already be built. This blocks toolbar input while a refresh runs.
    ''' </summary>
    Friend Sub Enable_Disable_Toolbars(ByVal Status As Boolean)
        Toolbar(1).Enabled = Status
        Toolbar(2).Enabled = Status
    End Sub

    ''' <summary>
    ''' The results buttons stay visible but are disabled and unchecked. List 43 stays visible but
    ''' disabled. The other lists are hidden together with the separator placed before each one.
    ''' </summary>
    Friend Sub Disable_All_Results_Buttons()

        'Results Analysis
        Modify_Toolbar_Button(btnStress_Eff, "", 0, False, True, False)
        Modify_Toolbar_Button(btnStress_Total, "", 0, False, True, False)
        Modify_Toolbar_Button(btnStress_Comp, "", 0, False, True, False)
        Modify_Toolbar_Button(btnSettl_Total, "", 0, False, True, False)
        Modify_Toolbar_Button(btnSettl_Diff, "", 0, False, True, False)
        Modify_Toolbar_Button(btnSettl_Comp, "", 0, False, True, False)
        Modify_Toolbar_Button(btnSettl_Layer, "", 0, False, True, False)
        Modify_Toolbar_Button(btnSettl_Time, "", 0, False, True, False)
        Modify_Toolbar_Button(btnChart_Results, "", 0, False, True, False)
        Modify_Toolbar_Combobox(cboMethod, False, True)
        Modify_Toolbar_Combobox(cboLayer, False, False)
        Modify_Toolbar_Combobox(cboGroup, False, False)
        Modify_Toolbar_Combobox(cboXY1, False, False)
        Modify_Toolbar_Combobox(cboXY2, False, False)
        Modify_Toolbar_Combobox(cboPeriod1, False, False)
        Modify_Toolbar_Combobox(cboPeriod2, False, False)

    End Sub

    ''' <summary>
    ''' ImageID 0 and empty Text keep the current image and tooltip. Enabled, Visible and Checked
    ''' are always overwritten, so a call that leaves Check at its default clears any check mark. ID
    ''' must be the entry number of a button entry.
    ''' </summary>
    Friend Sub Modify_Toolbar_Button(ByVal ID As Integer, Optional ByVal Text As String = "", Optional ByVal ImageID As Integer = 0, Optional ByVal EnabledStatus As Boolean = True, Optional ByVal Visibility As Boolean = True, Optional ByVal Check As Boolean = False)

        If (ImageID > 0) Then
            myToolStripButtons(ID).Image = ImageList.Images(ImageID)
        End If
        If (Len(Text) > 0) Then
            myToolStripButtons(ID).ToolTipText = Text
        End If
        myToolStripButtons(ID).Enabled = EnabledStatus
        myToolStripButtons(ID).Visible = Visibility
        myToolStripButtons(ID).Checked = Check

    End Sub

    ''' <summary>
    ''' The separator at ID - 1 is shown or hidden with the list, so the configuration must place a
    ''' separator entry directly before every list passed here.
    ''' </summary>
    Friend Sub Modify_Toolbar_Combobox(ByVal ID As Integer, Optional ByVal EnabledStatus As Boolean = True, Optional ByVal Visibility As Boolean = True)

        myComboBox(ID).Enabled = EnabledStatus
        myComboBox(ID).Visible = Visibility
        myToolbarSeparators(ID - 1).Visible = Visibility

    End Sub

    Private Sub Build_Toolbars()

        Dim X As Integer
        Dim Toolbar_ID As Integer
        Dim Combo_Width As Integer

        ReDim myToolStripButtons(UBound(ToolButtonInfo))
        ReDim myToolbarSeparators(UBound(ToolButtonInfo))
        ReDim myComboBox(UBound(ToolButtonInfo))

        Toolbar(1) = New ToolStrip
        Toolbar(2) = New ToolStrip

        For X = 1 To UBound(ToolButtonInfo)

            Toolbar_ID = ToolButtonInfo(X).ToolbarID

            ' Style picks the item type: 0 is a button, 1 a separator, 5 a result list, 19 the
            ' units label and 20 the units list. Any other style adds nothing.
            Select Case ToolButtonInfo(X).Style

                Case 0 'Button

                    myToolStripButtons(X) = New Windows.Forms.ToolStripButton
                    myToolStripButtons(X).Name = ToolButtonInfo(X).Name
                    myToolStripButtons(X).Text = ToolButtonInfo(X).Text
                    myToolStripButtons(X).Image = ImageList.Images(ToolButtonInfo(X).ImageID)
                    myToolStripButtons(X).ToolTipText = ToolButtonInfo(X).ToolTipText
                    myToolStripButtons(X).Enabled = ToolButtonInfo(X).Enabled
                    myToolStripButtons(X).Checked = ToolButtonInfo(X).Checked
                    myToolStripButtons(X).DisplayStyle = Windows.Forms.ToolStripItemDisplayStyle.Image
                    ' The Tag format is "entry|toolbar|mode", so entry 15 on toolbar 2 with mode 3
                    ' gives "15|2|3". View_Toolbar_Info lists these Tags.
                    myToolStripButtons(X).Tag = "" & X & "|" & Toolbar_ID & "|" & ToolButtonInfo(X).Mode

                    myToolStripButtons(X).Visible = ToolButtonInfo(X).Visible

                    ' Button_Click passes this button's Name to Perform_Menu_Action, so the Name
                    ' doubles as the action key.
                    AddHandler myToolStripButtons(X).Click, AddressOf Button_Click

                    Toolbar(Toolbar_ID).Items.Add(myToolStripButtons(X))

                    '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
                Case 1 'Separator

                    myToolbarSeparators(X) = New Windows.Forms.ToolStripSeparator
                    myToolbarSeparators(X).Name = ToolButtonInfo(X).Name
                    myToolbarSeparators(X).Visible = ToolButtonInfo(X).Visible
                    myToolbarSeparators(X).Tag = "" & X & "|" & Toolbar_ID & "|" & ToolButtonInfo(X).Mode

                    Toolbar(Toolbar_ID).Items.Add(myToolbarSeparators(X))

                    '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
                Case 5 'Combobox

                    ' This is the default width, scaled for display density. For example,
                    ' DPI_Correction 1.5 gives 150 pixels. The fixed entries below override it.
                    Combo_Width = 100 * DPI_Correction

                    myComboBox(X) = New Windows.Forms.ToolStripComboBox
                    myComboBox(X).Name = ToolButtonInfo(X).Name
                    myComboBox(X).Text = ToolButtonInfo(X).Text
                    myComboBox(X).ToolTipText = ToolButtonInfo(X).ToolTipText
                    myComboBox(X).Tag = "" & X & "|" & Toolbar_ID & "|" & ToolButtonInfo(X).Mode

                    myComboBox(X).FlatStyle = Windows.Forms.FlatStyle.Standard
                    myComboBox(X).DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
                    myComboBox(X).Sorted = False

                    myComboBox(X).Size = New System.Drawing.Size(Combo_Width, 25)
                    myComboBox(X).Visible = ToolButtonInfo(X).Visible
                    myComboBox(X).Enabled = ToolButtonInfo(X).Enabled

                    ' These are the same fixed entry numbers that Disable_All_Results_Buttons
                    ' addresses. Each gets one starting item and its own width.
                    Select Case X
                        Case cboMethod
                            myComboBox(X).Items.Add("Boussinesq")
                            myComboBox(X).Size = New System.Drawing.Size(100 * DPI_Correction, 25)

                        Case cboLayer
                            myComboBox(X).Items.Add("All Layers")
                            myComboBox(X).Size = New System.Drawing.Size(200 * DPI_Correction, 25)

                        Case cboGroup
                            myComboBox(X).Items.Add("All Layers")
                            myComboBox(X).Size = New System.Drawing.Size(200 * DPI_Correction, 25)

                        Case cboXY1
                            myComboBox(X).Items.Add("(0,0)")
                            myComboBox(X).Size = New System.Drawing.Size(200 * DPI_Correction, 25)

                        Case cboXY2
                            myComboBox(X).Items.Add("(0,0)")
                            myComboBox(X).Size = New System.Drawing.Size(200 * DPI_Correction, 25)

                        Case cboPeriod1
                            myComboBox(X).Items.Add("Initial")
                            myComboBox(X).Size = New System.Drawing.Size(90 * DPI_Correction, 25)

                        Case cboPeriod2
                            myComboBox(X).Items.Add("Final")
                            myComboBox(X).Size = New System.Drawing.Size(90 * DPI_Correction, 25)

                    End Select

                    ' The first item is selected before the handler is attached, so this initial
                    ' selection never reaches Selected_Combobox_Changed.
                    myComboBox(X).SelectedIndex = 0
                    AddHandler myComboBox(X).SelectedIndexChanged, AddressOf Selected_Combobox_Changed
                    Toolbar(Toolbar_ID).Items.Add(myComboBox(X))

                    '= = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
                Case 19

                    myUnitsLabel = New Windows.Forms.ToolStripLabel
                    myUnitsLabel.Name = ToolButtonInfo(X).Name
                    myUnitsLabel.Text = ToolButtonInfo(X).Text
                    myUnitsLabel.ToolTipText = ToolButtonInfo(X).ToolTipText
                    myUnitsLabel.Tag = "" & X & "|" & Toolbar_ID & "|" & ToolButtonInfo(X).Mode
                    Toolbar(Toolbar_ID).Items.Add(myUnitsLabel)

                Case 20

                    Combo_Width = 100 * DPI_Correction

                    myUnitsComboBox = New Windows.Forms.ToolStripComboBox
                    myUnitsComboBox.Name = ToolButtonInfo(X).Name
                    myUnitsComboBox.Text = ToolButtonInfo(X).Text
                    myUnitsComboBox.ToolTipText = ToolButtonInfo(X).ToolTipText
                    myUnitsComboBox.Tag = "" & X & "|" & Toolbar_ID & "|" & ToolButtonInfo(X).Mode

                    myUnitsComboBox.FlatStyle = Windows.Forms.FlatStyle.Standard
                    myUnitsComboBox.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList
                    myUnitsComboBox.Sorted = False

                    myUnitsComboBox.Size = New System.Drawing.Size(Combo_Width, 25)
                    myUnitsComboBox.Items.Add("SI")
                    myUnitsComboBox.Items.Add("Customary US")
                    ' "Base" is offered only when activation accepts module code "X".
                    ' Set_Design_Units applies the same check, so it never selects index 2 unless
                    ' that item exists.
                    If cActivation.ValidateModuleCode("X") Then myUnitsComboBox.Items.Add("Base")
                    myUnitsComboBox.MaxDropDownItems = 3

                    ' No selection is made here. The first Set_Design_Units call sets the index,
                    ' and because the handler is now attached, that runs Selected_Units_Changed.
                    AddHandler myUnitsComboBox.SelectedIndexChanged, AddressOf Selected_Units_Changed
                    Toolbar(Toolbar_ID).Items.Add(myUnitsComboBox)

            End Select

        Next X


        ' Toolbar 2 is added before toolbar 1. Both dock to the top, and the later-added strip is
        ' laid out first, so toolbar 1 sits above toolbar 2. With AutoSize off, each strip keeps a
        ' scaled height of 30 pixels.
        If ToolbarExist(2) = True Then
            Toolbar(2).Dock = Windows.Forms.DockStyle.Top
            Toolbar(2).AutoSize = False
            Toolbar(2).Height = 30 * DPI_Correction
            MainForm.Controls.Add(Toolbar(2))
        End If

        If ToolbarExist(1) = True Then
            Toolbar(1).Dock = Windows.Forms.DockStyle.Top
            Toolbar(1).AutoSize = False
            Toolbar(1).Height = 30 * DPI_Correction
            MainForm.Controls.Add(Toolbar(1))
        End If

    End Sub

    Private Sub Button_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim MyToolBarButton As Windows.Forms.ToolStripButton = CType(sender, Windows.Forms.ToolStripButton)
        ' Disabling the button while its action runs stops a second click from starting the action
        ' again. Afterwards the button is re-enabled, whatever the action set its Enabled state
        ' to.
        MyToolBarButton.Enabled = False
        Perform_Menu_Action(MyToolBarButton.Name, -1)
        MyToolBarButton.Enabled = True

    End Sub

    Private Sub Selected_Combobox_Changed(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Index changes made while Initializing_Output is set skip the refresh entirely.
        If Initializing_Output = True Then Exit Sub
        frmMain.Cursor = Cursors.WaitCursor
        Enable_Disable_Toolbars(False)
        ' DoEvents lets the wait cursor, the disabled toolbars and the wait form paint before the
        ' refresh blocks the UI thread.
        My.Application.DoEvents()
        frmWait.Show_Form()
        My.Application.DoEvents()

        Dim comboBox As ToolStripComboBox = CType(sender, ToolStripComboBox)
        Dim SelectedIndex As Integer = comboBox.SelectedIndex

        ' Forms are refreshed by the list's Name and its new index, so each list's configured Name
        ' must match what Refresh_Forms expects.
        cForm_Action.Refresh_Forms(comboBox.Name, SelectedIndex)

        frmMain.Cursor = Cursors.Default
        Enable_Disable_Toolbars(True)
        My.Application.DoEvents()
        frmWait.Hide()
        My.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Accepts either a unit name or its index as text. For example, 2 or "Base" without activation
    ''' falls back to "SI" with index 0. Nothing becomes an empty string under CStr and also lands
    ''' on "SI".
    ''' </summary>
    Friend Function Set_Design_Units(ByVal Units As Object) As String

        Dim US_Units As String = ""
        Dim US_ID As Integer = 0

        Select Case CStr(Units)
            Case "Customary US", "1"
                US_Units = "Customary US"
                US_ID = 1

            Case "Base", "2"
                If cActivation.ValidateModuleCode("X") = True Then
                    US_Units = "Base"
                    US_ID = 2
                Else
                    US_Units = "SI"
                    US_ID = 0
                End If

            Case Else
                US_Units = "SI"
                US_ID = 0
        End Select

        ' Old_Design_Units is updated before the index changes. The Selected_Units_Changed call
        ' this triggers then finds no difference and skips the forms refresh, but it still records
        ' the base variable.
        Old_Design_Units = US_Units
        Set_Design_Units = US_Units

        ' The units list must exist, which means a style 20 entry must have been built.
        myUnitsComboBox.SelectedIndex = US_ID

    End Function

    Private Sub Selected_Units_Changed(ByVal sender As Object, ByVal e As System.EventArgs)

        ' An index of -1 matches no case and leaves Design_Units.Name unchanged.
        Design_Units.ID = myUnitsComboBox.SelectedIndex

        Select Case Design_Units.ID
            Case 0
                Design_Units.Name = "SI"
            Case 1
                Design_Units.Name = "Customary US"
            Case 2
                Design_Units.Name = "Base"
        End Select

        ' The base variable is written on every selection, even when the unit system stays the
        ' same.
        Call cVariables.Set_Base_Variable(Design_Units.Name, kDesign_Units, 1, 0, 1)

        If Old_Design_Units <> Design_Units.Name Then 'Units Changed globally change design units

            frmMain.Cursor = Cursors.WaitCursor
            Enable_Disable_Toolbars(False)
            My.Application.DoEvents()
            frmWait.Show_Form()
            My.Application.DoEvents()

            Call cForm_Action.Refresh_Forms("Units", 0)

            frmMain.Cursor = Cursors.Default
            Enable_Disable_Toolbars(True)
            My.Application.DoEvents()
            frmWait.Hide()
            My.Application.DoEvents()

        End If

        myUnitsComboBox.Enabled = False
        myUnitsComboBox.Enabled = True

        ' Saving the applied name lets the next selection be compared against it.
        Old_Design_Units = Design_Units.Name

    End Sub

    Sub Get_Toolbarbutton_List()

        ' The list is cleared on each call so it holds only the items currently on the strips.
        myButtonList.Clear()

        For X = 1 To 2

            ' Both strips are read, so both must exist. Tag.ToString needs every item to carry a
            ' Tag, and Build_Toolbars sets one on every item type it creates.
            For Each Item As ToolStripItem In Toolbar(X).Items

                Dim Toolbar_Info As String = ""

                Toolbar_Info &= Item.Tag.ToString & ": "
                Toolbar_Info &= Item.Name & ": "
                Toolbar_Info &= Item.Text

                myButtonList.Add(Toolbar_Info)
            Next Item

        Next X

    End Sub

    Friend Sub View_Toolbar_Info()

        Get_Toolbarbutton_List()

        Dim Info_Text As String = ""
        ' The header columns follow the Tag format "entry|toolbar|mode", then the item's Name and
        ' Text.
        Info_Text &= "Toolbars Info > ID|TOOLBAR|MODE: NAME: TEXT" & vbNewLine
        Info_Text &= "---------------------------------------------------------------" & vbNewLine
        Dim Toolbar_Info As Object
        For Each Toolbar_Info In myButtonList
            Info_Text &= (Toolbar_Info.ToString & vbNewLine)
        Next Toolbar_Info

        Info_Text &= vbNewLine
        Info_Text &= "LIST ALSO DISPLAYED IN IMMEDIATE WINDOW"
        MessageBox.Show(Info_Text, "Toolbars Info")

    End Sub

End Class
