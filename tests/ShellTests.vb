Imports System.Data
Imports System.Diagnostics
Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Threading

' Tests of the start-up and the main window, run through the shared driver
' (ProgramDriver.vb) as a user would. The test of the window geometry at close runs the program as
' a process of its own, because Exit_Application ends the process.

#Region "Fixture"

''' <summary>
''' Starts the program once for all the shell tests, in a data folder of its own.
''' </summary>
Public Class ShellFixture
    Inherits ProgramFixture

    Public Sub New()
        MyBase.New(GetType(ShellDriver))
    End Sub

End Class

<CollectionDefinition("Shell")>
Public Class ShellCollection
    Implements ICollectionFixture(Of ShellFixture)
End Class

#End Region

<Collection("Shell")>
Public Class ShellTests

    Private ReadOnly Fx As ShellFixture

    Public Sub New(ByVal Fx As ShellFixture)
        Me.Fx = Fx
    End Sub

    ''' <summary>
    ''' Runs one scenario of ShellDriver in the program's domain; "" means it passed.
    ''' </summary>
    Private Sub Run(ByVal Scenario As String)
        Assert.True(Fx.Start_Error = "", "Start-up failed: " & Fx.Start_Error)
        Dim Result As String = Fx.Driver.Run(Scenario)
        Assert.True(Result = "", Result)
    End Sub

    <Fact>
    Public Sub Main_Window_Comes_Up_With_Menus_Toolbars_Tree_And_Status_Bar()
        Run("Start_Up")
    End Sub

    <Fact>
    Public Sub New_Project_Gives_The_Template_Tree()
        Run("New_Project_Template")
    End Sub

    <Fact>
    Public Sub Value_Typed_Into_Layer_Window_Is_Stored()
        Run("Type_Layer_Value")
    End Sub

    <Fact>
    Public Sub Keys_Typed_On_A_Selected_Cell_Edit_It_And_Open_No_Menu()
        Run("Type_Keys_Into_Cells")
    End Sub

    <Fact>
    Public Sub Depths_Typed_Out_Of_Order_Are_Sorted_With_Their_Names()
        Run("Sort_Depths")
    End Sub

    <Fact>
    Public Sub Add_Copy_Paste_And_Delete_Change_Tree_And_Data()
        Run("Add_Copy_Paste_Delete")
    End Sub

    <Fact>
    Public Sub Save_As_Then_Open_Gives_Same_Values_And_Tree_And_Recent_List_Holds_The_File()
        Run("Save_Open_Recent")
    End Sub

    <Fact>
    Public Sub Units_List_Shows_Open_Window_Values_In_Other_Units()
        Run("Switch_Units")
    End Sub

    <Fact>
    Public Sub Import_Reads_Back_What_Export_All_Wrote()
        Run("Export_Import")
    End Sub

    <Fact>
    Public Sub Marked_Up_Text_Becomes_Rtf_And_Is_Drawn_In_A_Cell()
        Run("Rtf_Markup")
    End Sub

    <Fact>
    Public Sub Analyze_In_New_Mode_Is_Refused_And_Computes_Nothing()
        Run("Analyze_Refused")
    End Sub

End Class

''' <summary>
''' The program as a process of its own: Exit_Application ends the process it runs in.
''' </summary>
Public Class ShellProcessTests

    <Fact>
    Public Sub Closing_Main_Window_Stores_Its_Geometry()
        Dim Result As String = GeometryProcess.Run_And_Close()
        Assert.True(Result = "", Result)
    End Sub

End Class

#Region "Driver (runs in the program's domain)"
''' <summary>
''' The shared driver (ProgramDriver) with the shell's scenarios.
''' </summary>
Public Class ShellDriver
    Inherits ProgramDriver

#Region "Helpers"

    Private ReadOnly Property Tree As frmTreeGrid
        Get
            Return Global.UniSettle4.My.MyProject.Forms.frmTreeGrid
        End Get
    End Property

    ''' <summary>
    ''' The tree's rows as "level:text", top to bottom.
    ''' </summary>
    Private Function Tree_Rows() As String()
        Return UI(Function()
                      Dim g = Tree.grid
                      Dim List As New List(Of String)
                      For r As Integer = 0 To g.Rows.Count - 1
                          List.Add(CStr(g.Item(r, "Level")) & ":" & CStr(g.Item(r, "Text")))
                      Next
                      Return List.ToArray
                  End Function)
    End Function

    ''' <summary>
    ''' Selects the tree row of GroupID as a click on it does, which opens its window.
    ''' </summary>
    Private Sub Select_Group(ByVal GroupID As Integer)
        UI(Sub()
               Dim g = Tree.grid
               For r As Integer = 0 To g.Rows.Count - 1
                   If CInt(g.Item(r, "GroupID")) = GroupID Then
                       g.Select(r, g.Tree.Column, r, g.Tree.Column)
                       Exit Sub
                   End If
               Next
               Throw New Exception("no tree row for group " & GroupID)
           End Sub)
    End Sub

    ''' <summary>
    ''' GroupIDs of the tree rows whose window is frmName.
    ''' </summary>
    Private Function Groups_Of(ByVal frmName As String) As List(Of Integer)
        Return UI(Function()
                      Dim g = Tree.grid
                      Dim List As New List(Of Integer)
                      For r As Integer = 0 To g.Rows.Count - 1
                          If CStr(g.Item(r, "frmName")) = frmName Then List.Add(CInt(g.Item(r, "GroupID")))
                      Next
                      Return List
                  End Function)
    End Function

    Private Function Get_Value(ByVal VarID As Integer, ByVal GroupID As Integer, Optional ByVal ArrayID As Integer = 0) As String
        Return UI(Function() xDeclare.cVariables.Get_Base_Variable(VarID, GroupID, ArrayID, 1))
    End Function

    ''' <summary>
    ''' A fresh project from the File menu, discarding unsaved changes.
    ''' </summary>
    Private Sub Fresh_Project()
        Expect("Create new project?", "OK")
        Expect("Some data have changed", "No")
        Click_Menu("New_Project")
        Clear_Rules()
    End Sub

#End Region

#Region "Scenarios"

    Private Sub Start_Up()
        Dim Report As String = UI(Function()
            Dim s As New List(Of String)
            If Not Main.IsMdiContainer Then s.Add("the main window is not an MDI container")
            If Main.Text <> MyApp.Title Then s.Add("title is '" & Main.Text & "'")
            If CInt(Main.Tag) <> xDeclare.kfrmMain Then s.Add("Tag is not kfrmMain")

            Dim Menu As MenuStrip = xDeclare.cMainMenu.MenuBar
            If Menu Is Nothing OrElse Not Main.Controls.Contains(Menu) Then
                s.Add("no menu bar")
            Else
                Dim Tops As String = String.Join(",", Menu.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text.Replace("&", "")))
                For Each Top As String In {"File", "Data"}
                    If Not Tops.Contains(Top) Then s.Add("menu bar has no " & Top & " menu: " & Tops)
                Next
                If Find_Menu_Item("New_Project") Is Nothing Then s.Add("no File/New menu item")
                Dim Bars = Main.Controls.OfType(Of ToolStrip).Where(Function(b) Not TypeOf b Is MenuStrip AndAlso Not TypeOf b Is StatusStrip).ToList
                If Bars.Count <> 2 Then s.Add(Bars.Count & " toolbars")
                For Each Bar As ToolStrip In Bars
                    If Bar.Items.Count = 0 Then s.Add("an empty toolbar")
                    If Bar.Top < Menu.Bottom Then s.Add("a toolbar above the menu bar")
                Next
            End If

            Dim Status As StatusStrip = Main.Controls.OfType(Of StatusStrip).FirstOrDefault
            If Status Is Nothing Then
                s.Add("no status bar")
            ElseIf Not Status.Items(2).Text.StartsWith("NEW ") Then
                s.Add("status label 3 is '" & Status.Items(2).Text & "'")
            End If

            If Not Tree.Visible OrElse Tree.MdiParent IsNot Main Then s.Add("the tree is not shown in the main window")
            If Tree.grid.Rows.Count = 0 OrElse Tree.grid.Rows.Count <> xDeclare.TreeInfo(0).Count Then s.Add("tree rows " & Tree.grid.Rows.Count)
            If xDeclare.Application_Mode <> "NEW" Then s.Add("mode " & xDeclare.Application_Mode)
            Return String.Join("; ", s)
        End Function)
        If Report <> "" Then Throw New Exception(Report)
    End Sub

    Private Sub New_Project_Template()
        ' The template's tree, read from the factory project file.
        Dim Template As New DataSet
        Template.ReadXml(Path.Combine(UI(Function() MyApp.Program_Folder), "Data", "User Data.Data"), XmlReadMode.ReadSchema)
        Dim Expected As New List(Of String)
        For Each Row As DataRow In Template.Tables("tTree").Select("", "fID")
            Expected.Add(CStr(Row("fLevel")) & ":" & CStr(Row("fText")))
        Next

        ' Change the tree first, so the new project has something to undo.
        Select_Group(Groups_Of("frmLayer")(0))
        Click_Menu("Add_Node")
        If Tree_Rows().Length <> Expected.Count + 1 Then Throw New Exception("Add_Node added no row")

        Fresh_Project()
        Assert.Equal(String.Join(vbLf, Expected), String.Join(vbLf, Tree_Rows()))
        Assert.Equal("", UI(Function() xDeclare.User_Data_Path))
        Assert.False(UI(Function() xDeclare.Save_Marker))
    End Sub

    Private Sub Type_Layer_Value()
        Fresh_Project()
        Dim Layer As Integer = Groups_Of("frmLayer")(0)
        Select_Group(Layer)
        Dim Typed As String = "Test clay"
        UI(Sub() Type_Into(xDeclare.frmLayer, xDeclare.kLayer_Name, Typed))
        Assert.Equal(Typed, Get_Value(xDeclare.kLayer_Name, Layer))
        Assert.True(UI(Function() xDeclare.Save_Marker), "the change is not marked unsaved")
        ' The tree shows the new layer name.
        Assert.Contains("1:" & Typed, Tree_Rows())
    End Sub

    ' Keystrokes through the message loop on a selected cell, with no F2 first: "A" is also the
    ' Analysis menu's access letter. A drop-down cell that takes free text starts with the key too.
    Private Sub Type_Keys_Into_Cells()
        Fresh_Project()
        Dim Layer As Integer = Groups_Of("frmLayer")(0)
        Select_Group(Layer)
        Type_Keys(xDeclare.frmLayer, xDeclare.kLayer_Name, "Ann" & vbCr)
        Assert.Equal("Ann", Get_Value(xDeclare.kLayer_Name, Layer))
        Select_Group(Groups_Of("frmSettings")(0))
        Type_Keys(xDeclare.frmSettings, xDeclare.kDrain_Period, "3" & vbCr)
        Assert.Equal(3.0, Val(UI(Function() Shown_Value(xDeclare.frmSettings, xDeclare.kDrain_Period))))
        Assert.False(UI(Function() xDeclare.cMainMenu.MenuBar.Items.Cast(Of ToolStripMenuItem).Any(Function(m) m.DropDown.Visible)), "a menu is open")
    End Sub

    ' Each depth, with its name, goes into a record inserted below the last one: 8, then 3, then
    ' 12. The table keeps them by depth, each name moving with its depth, and the focus follows
    ' the depth just typed. A single depth, and one already in order, stay where they are.
    Private Sub Sort_Depths()
        Fresh_Project()
        Dim Group As Integer = Groups_Of("frmMeshZ")(0)
        Select_Group(Group)
        Dim Typed(,) As String = {{"8", "Sand mid"}, {"3", "Clay mid"}, {"12", "Till top"}}
        Dim Focus() As String = {"1.", "1.", "3."}
        For k As Integer = 1 To 3
            Dim Record As Integer = k
            UI(Sub()
                   If Record > 1 Then
                       Dim g As C1.Win.C1FlexGrid.C1FlexGrid = Nothing
                       Dim Cell() As Integer = Find_Cell(xDeclare.frmMeshZ, xDeclare.kMesh_Z, Record - 1, g)
                       g.Select(Cell(0), Cell(1), Cell(0), Cell(1))
                       CType(GetType(frmInput).GetField("ToolButtons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(xDeclare.frmMeshZ), ToolStripButton())(1).PerformClick()
                   End If
                   Type_Into(xDeclare.frmMeshZ, xDeclare.kMesh_Z_Name, Typed(Record - 1, 1), Record)
                   Type_Into(xDeclare.frmMeshZ, xDeclare.kMesh_Z, Typed(Record - 1, 0), Record)
               End Sub)
            ' The current cell is the depth (value column 8) of the record that holds it now.
            Assert.Equal(Focus(k - 1) & " 8", UI(Function()
                                                     Dim g = Input_Grid(xDeclare.frmMeshZ)
                                                     Return CStr(g(g.Row, "ArrayID")) & " " & g.Col
                                                 End Function))
        Next
        Dim Stored As String = "", Shown As String = ""
        For k As Integer = 1 To 3
            Dim Record As Integer = k
            Stored &= Get_Value(xDeclare.kMesh_Z, Group, Record) & " " & Get_Value(xDeclare.kMesh_Z_Name, Group, Record) & "|"
            Shown &= UI(Function() Shown_Value(xDeclare.frmMeshZ, xDeclare.kMesh_Z, Record) & " " & Shown_Value(xDeclare.frmMeshZ, xDeclare.kMesh_Z_Name, Record)) & "|"
        Next
        Assert.Equal("3 Clay mid|8 Sand mid|12 Till top|", Stored)
        Assert.Equal("3.00 Clay mid|8.00 Sand mid|12.00 Till top|", Shown)
    End Sub

    Private Sub Add_Copy_Paste_Delete()
        Fresh_Project()
        Dim Layers As List(Of Integer) = Groups_Of("frmLayer")
        Dim Rows As Integer = Tree_Rows().Length
        Select_Group(Layers(0))
        UI(Sub() Type_Into(xDeclare.frmLayer, xDeclare.kLayer_Thickness, "7.5"))
        Dim Thickness As String = Get_Value(xDeclare.kLayer_Thickness, Layers(0))

        ' Add: a new layer node and its data.
        Click_Menu("Add_Node")
        Dim After_Add As List(Of Integer) = Groups_Of("frmLayer")
        Assert.Equal(Layers.Count + 1, After_Add.Count)
        Assert.Equal(Rows + 1, Tree_Rows().Length)
        Dim New_Layer As Integer = After_Add.Except(Layers).Single
        Assert.True(UI(Function() xDeclare.cUser_Data.Get_All_GroupID_Data(New_Layer)) > 0, "the new layer has no data")
        Assert.NotEqual(Thickness, Get_Value(xDeclare.kLayer_Thickness, New_Layer))

        ' Copy the first layer, paste it over the new one.
        Select_Group(Layers(0))
        Click_Menu("Copy")
        Select_Group(New_Layer)
        Expect("Replace", "Yes")
        Click_Menu("Paste")
        Assert.Equal(Thickness, Get_Value(xDeclare.kLayer_Thickness, New_Layer))

        ' Delete it again: both questions answered Yes.
        Select_Group(New_Layer)
        Expect("This action is irreversible", "Yes")
        Expect("Are you sure?", "Yes")
        Click_Menu("Delete_Node")
        Assert.Equal(Rows, Tree_Rows().Length)
        Assert.DoesNotContain(New_Layer, Groups_Of("frmLayer"))
        Assert.Equal(0, UI(Function() xDeclare.cUser_Data.Get_All_GroupID_Data(New_Layer)))
    End Sub

    Private Sub Save_Open_Recent()
        Fresh_Project()
        Dim Layer As Integer = Groups_Of("frmLayer")(0)
        Select_Group(Layer)
        UI(Sub() Type_Into(xDeclare.frmLayer, xDeclare.kLayer_Name, "Saved sand"))
        Click_Menu("Add_Node")
        Dim Tree_Before As String() = Tree_Rows()
        Dim Groups As List(Of Integer) = Groups_Of("frmLayer")

        ' A save that fails (no file can be made in /proc) stops the new project that asked for it.
        Expect("Create new project?", "OK")
        Expect("Some data have changed", "Yes")
        Expect("Save", "file:/proc/Saved project.uns")
        Expect("Error Saving", "OK")
        Click_Menu("New_Project")
        Clear_Rules()
        Assert.Equal(String.Join(vbLf, Tree_Before), String.Join(vbLf, Tree_Rows()))
        Assert.True(UI(Function() xDeclare.Save_Marker), "the failed save is taken as saved")

        Dim File As String = Temp_File("Saved project " & Guid.NewGuid().ToString("N").Substring(0, 6) & ".uns")
        Expect("Save", "file:" & File)
        Click_Menu("Save_Project_As")
        Assert.True(IO.File.Exists(File), "no file saved; dialogs: " & Seen_Text())
        Assert.Equal(File, UI(Function() xDeclare.User_Data_Path))
        Assert.False(UI(Function() xDeclare.Save_Marker))

        ' The recent list holds it, first.
        Assert.Equal(File, UI(Function() xDeclare.cUser_Defaults.Get_Recent_Projects()(0)))

        Fresh_Project()
        Assert.NotEqual(String.Join(vbLf, Tree_Before), String.Join(vbLf, Tree_Rows()))

        Expect("Open", "file:" & File)
        Click_Menu("Open_Project")
        Assert.Equal(String.Join(vbLf, Tree_Before), String.Join(vbLf, Tree_Rows()))
        Assert.Equal("Saved sand", Get_Value(xDeclare.kLayer_Name, Layer))
        Assert.Equal(File, UI(Function() xDeclare.User_Data_Path))

        ' The Recent Projects window lists it and opens it.
        Fresh_Project()
        Expect("Recent Projects", "Open")
        Click_Menu("Recent_Projects")
        Dim Until As DateTime = DateTime.Now.AddSeconds(30)
        Do While UI(Function() xDeclare.User_Data_Path) <> File
            If DateTime.Now > Until Then Throw New Exception("the recent project was not opened")
            Thread.Sleep(200)
        Loop
        Assert.Contains(File, Seen_Text())
        Assert.Equal(String.Join(vbLf, Tree_Before), String.Join(vbLf, Tree_Rows()))
    End Sub

    Private Sub Switch_Units()
        Fresh_Project()
        Dim Layer As Integer = Groups_Of("frmLayer")(0)
        Select_Group(Layer)
        Set_Units("SI")
        UI(Sub() Type_Into(xDeclare.frmLayer, xDeclare.kLayer_Thickness, "10"))
        Dim SI_Text As String = UI(Function() Shown_Value(xDeclare.frmLayer, xDeclare.kLayer_Thickness))
        Assert.Equal(10.0, Val(SI_Text))

        Set_Units("Customary US")
        Dim US_Text As String = UI(Function() Shown_Value(xDeclare.frmLayer, xDeclare.kLayer_Thickness))
        ' 10 m is 32.8 ft.
        Assert.InRange(Val(US_Text), 32.7, 32.9)

        Set_Units("SI")
        Assert.Equal(10.0, Val(UI(Function() Shown_Value(xDeclare.frmLayer, xDeclare.kLayer_Thickness))))
    End Sub

    ''' <summary>
    ''' Picks a unit system in the toolbar's units list, as the user does.
    ''' </summary>
    Private Sub Set_Units(ByVal Units As String)
        UI(Sub()
               For Each Bar As ToolStrip In Main.Controls.OfType(Of ToolStrip)
                   For Each Item As ToolStripItem In Bar.Items
                       Dim Combo = TryCast(Item, ToolStripComboBox)
                       If Combo IsNot Nothing AndAlso Combo.Items.Contains("Customary US") Then
                           Combo.SelectedIndex = Combo.Items.IndexOf(Units)
                           Exit Sub
                       End If
                   Next
               Next
               Throw New Exception("no units list")
           End Sub)
        Assert.Equal(Units, UI(Function() xDeclare.Design_Units.Name))
    End Sub

    Private Sub Export_Import()
        Fresh_Project()
        Dim Layer As Integer = Groups_Of("frmLayer")(0)
        Select_Group(Layer)
        UI(Sub() Type_Into(xDeclare.frmLayer, xDeclare.kLayer_Name, "Exported silt"))
        UI(Sub() Type_Into(xDeclare.frmLayer, xDeclare.kLayer_Thickness, "4.25"))
        Click_Menu("Add_Node")
        Dim Tree_Before As String() = Tree_Rows()
        Dim Thickness As String = Get_Value(xDeclare.kLayer_Thickness, Layer)

        Dim File As String = Temp_File("Export " & Guid.NewGuid().ToString("N").Substring(0, 6) & ".xml")
        Expect("Export", "file:" & File)
        Click_Menu("Export_All")
        Assert.True(IO.File.Exists(File), "nothing exported; dialogs: " & Seen_Text())

        Fresh_Project()
        Expect("Import File", "file:" & File)
        Expect("into a new project?", "Yes")
        Expect("Some data have changed", "No")
        ' Read by a user with French regional settings: the program's start-up culture set-up
        ' takes their decimal comma. What it changes is put back afterwards.
        Dim Saved As Object() = UI(Function() New Object() {Thread.CurrentThread.CurrentCulture, xDeclare.User_Culture,
                                                             xDeclare.Decimal_Separator, xDeclare.VariableInfo.Clone(), xDeclare.ListInfo.Clone()})
        UI(Sub()
               Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("fr-FR")
               cAdmin.Set_Culture_And_Display()
           End Sub)
        Try
            Click_Menu("Import_File")
        Finally
            UI(Sub()
                   Thread.CurrentThread.CurrentCulture = Saved(0) : xDeclare.User_Culture = Saved(1) : xDeclare.Decimal_Separator = Saved(2)
                   xDeclare.VariableInfo = Saved(3) : xDeclare.ListInfo = Saved(4)
               End Sub)
        End Try
        Assert.Equal(String.Join(vbLf, Tree_Before), String.Join(vbLf, Tree_Rows()))
        Dim New_Layer As Integer = Groups_Of("frmLayer")(0)
        Assert.Equal("Exported silt", Get_Value(xDeclare.kLayer_Name, New_Layer))
        Assert.Equal(Thickness, Get_Value(xDeclare.kLayer_Thickness, New_Layer))
    End Sub

    ' A label whose definition holds <sub> markup becomes RTF in the layer window and is drawn by
    ' the window's owner-draw handler (clsRTF): the cell shows ink, and the handler drew it.
    Private Sub Rtf_Markup()
        Fresh_Project()
        Select_Group(Groups_Of("frmLayer")(0))
        Dim Report As String = UI(Function()
            Dim g = Input_Grid(xDeclare.frmLayer)
            Dim Row As Integer = Row_Of(g, xDeclare.kLayer_Name)
            Dim Label As Integer = xDeclare.RevVarID(CInt(g(Row, 3)))
            Dim Definition As String = xDeclare.VariableInfo(Label).Definition
            xDeclare.VariableInfo(Label).Definition = "H<sub>2</sub>O"
            Try
                xDeclare.frmLayer.Refresh_Form(True)
                Row = Row_Of(g, xDeclare.kLayer_Name)
                Dim Rtf As String = CStr(g(Row, 8))
                If Not Rtf.StartsWith("{\rtf") OrElse Not Rtf.Contains("\sub ") OrElse Rtf.Contains("<") Then Return "the label is not RTF with a subscript: " & Rtf
                g.Select(Row, 8, Row, 8)
                Dim Cell As Rectangle, Drawn As Boolean
                Dim Watch As EventHandler(Of C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) =
                    Sub(s, e)
                        If e.Row = Row And e.Col = 8 Then Cell = e.Bounds : Drawn = e.Handled
                    End Sub
                AddHandler g.OwnerDrawCell, Watch
                Using bmp As New Bitmap(g.Width, g.Height)
                    g.DrawToBitmap(bmp, New Rectangle(0, 0, g.Width, g.Height))
                    RemoveHandler g.OwnerDrawCell, Watch
                    If Not Drawn Then Return "the window's handler did not draw the cell"
                    Dim Ink As Integer
                    For x As Integer = Cell.Left To Cell.Right - 1
                        For y As Integer = Cell.Top To Cell.Bottom - 1
                            If bmp.GetPixel(x, y).GetBrightness < 0.5 Then Ink += 1
                        Next
                    Next
                    If Ink < 20 Then Return "nothing drawn in the cell"
                End Using
                Return ""
            Finally
                xDeclare.VariableInfo(Label).Definition = Definition
                xDeclare.frmLayer.Refresh_Form(True)
            End Try
        End Function)
        If Report <> "" Then Throw New Exception(Report)
    End Sub

    Private Sub Analyze_Refused()
        Fresh_Project()
        Expect("not available in NEW mode", "OK")
        Click_Menu("Analyze")
        Assert.Contains("not available in NEW mode", Seen_Text())
        Assert.Equal(0.0, UI(Function() xDeclare.Analysis_Marker))
        ' The results stay out of reach.
        Assert.False(UI(Function() Find_Menu_Item("Stress_Eff").Enabled))
        Assert.False(UI(Function() Global.UniSettle4.My.MyProject.Forms.frmProgress.Visible))
    End Sub

#End Region

#Region "Input windows"

    ''' <summary>
    ''' Types Text into the value cell (column 9, or VarID's column in record ArrayID) of VarID in an
    ''' input window, as the user does: the cell is selected, F2 opens its editor, the text goes in and the edit is finished, so the window's own
    ''' validation stores it.
    ''' </summary>
    Private Sub Type_Into(ByVal Window As frmInput, ByVal VarID As Integer, ByVal Text As String, Optional ByVal ArrayID As Integer = 0)
        Dim g = Input_Grid(Window)
        Dim Cell() As Integer
        If ArrayID > 0 Then Cell = Find_Cell(Window, VarID, ArrayID, g) Else Cell = New Integer() {Row_Of(g, VarID), 9}
        g.Select(Cell(0), Cell(1), Cell(0), Cell(1))
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g, New Object() {New KeyEventArgs(Keys.F2)})
        If g.Editor Is Nothing Then Throw New Exception("no editor opened on variable " & VarID)
        g.Editor.Text = Text
        g.FinishEditing()
    End Sub

    ''' <summary>
    ''' Selects the value cell of VarID (one click, no F2), then hands the program's message loop
    ''' each key as the keyboard does: a character (WM_CHAR), or Return (WM_KEYDOWN) for vbCr, to
    ''' the control that has the focus at that moment.
    ''' </summary>
    Private Sub Type_Keys(ByVal Window As frmInput, ByVal VarID As Integer, ByVal Keys As String)
        UI(Sub()
               Dim g = Input_Grid(Window)
               Dim Row As Integer = Row_Of(g, VarID)
               g.Select(Row, 9, Row, 9)
               g.Focus()
           End Sub)
        Dim XplatUI As Type = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI")
        Dim Msg As Type = GetType(Control).Assembly.GetType("System.Windows.Forms.Msg")
        Dim Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Static
        For Each Key As Char In Keys
            Dim Focused As IntPtr = UI(Function() CType(XplatUI.GetMethod("GetFocus", Flags).Invoke(Nothing, Nothing), IntPtr))
            Dim Kind As Object = [Enum].ToObject(Msg, If(Key = vbCr, &H100, &H102))
            XplatUI.GetMethod("PostMessage", Flags, Nothing, New Type() {GetType(IntPtr), Msg, GetType(IntPtr), GetType(IntPtr)}, Nothing).Invoke(Nothing, New Object() {Focused, Kind, New IntPtr(AscW(Key)), IntPtr.Zero})
            ' The loop reaches this call after the key.
            UI(Sub() Application.DoEvents())
        Next
    End Sub

    ''' <summary>
    ''' The text the window shows for VarID.
    ''' </summary>
    Private Function Shown_Value(ByVal Window As frmInput, ByVal VarID As Integer, Optional ByVal ArrayID As Integer = 0) As String
        Dim g = Input_Grid(Window)
        If ArrayID = 0 Then Return g.GetDataDisplay(Row_Of(g, VarID), 9)
        Dim Cell() As Integer = Find_Cell(Window, VarID, ArrayID, g)
        Return g.GetDataDisplay(Cell(0), Cell(1))
    End Function

    Private Function Input_Grid(ByVal Window As frmInput) As C1.Win.C1FlexGrid.C1FlexGrid
        Dim fi As FieldInfo = GetType(frmInput).GetField("_grid", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return CType(fi.GetValue(Window), C1.Win.C1FlexGrid.C1FlexGrid)
    End Function

    ''' <summary>
    ''' The row whose value variable column (4; column 3 holds the label variable) holds VarID.
    ''' </summary>
    Private Function Row_Of(ByVal g As C1.Win.C1FlexGrid.C1FlexGrid, ByVal VarID As Integer) As Integer
        For r As Integer = g.Rows.Fixed To g.Rows.Count - 1
            If Val(CStr(g.Item(r, 4))) = VarID Then Return r
        Next
        Throw New Exception("no row for variable " & VarID)
    End Function

#End Region

End Class

#End Region

#Region "Own process (window geometry at close)"

''' <summary>
''' Runs the program as a process of its own under the tests' X display, moves and resizes its main
''' window, closes it as the window manager's close button does (WM_DELETE_WINDOW), and reads the
''' geometry the program stored in its user defaults.
''' </summary>
Friend Class GeometryProcess

    <DllImport("libX11", EntryPoint:="XOpenDisplay")> Private Shared Function XOpenDisplay(ByVal Name As IntPtr) As IntPtr
    End Function
    <DllImport("libX11", EntryPoint:="XCloseDisplay")> Private Shared Function XCloseDisplay(ByVal Display As IntPtr) As Integer
    End Function
    <DllImport("libX11", EntryPoint:="XDefaultRootWindow")> Private Shared Function XDefaultRootWindow(ByVal Display As IntPtr) As IntPtr
    End Function
    <DllImport("libX11", EntryPoint:="XQueryTree")> Private Shared Function XQueryTree(ByVal Display As IntPtr, ByVal W As IntPtr, ByRef Root As IntPtr, ByRef Parent As IntPtr, ByRef Children As IntPtr, ByRef Count As Integer) As Integer
    End Function
    <DllImport("libX11", EntryPoint:="XFetchName")> Private Shared Function XFetchName(ByVal Display As IntPtr, ByVal W As IntPtr, ByRef Name As IntPtr) As Integer
    End Function
    <DllImport("libX11", EntryPoint:="XFree")> Private Shared Function XFree(ByVal Data As IntPtr) As Integer
    End Function
    <DllImport("libX11", EntryPoint:="XMoveResizeWindow")> Private Shared Function XMoveResizeWindow(ByVal Display As IntPtr, ByVal W As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal Width As UInteger, ByVal Height As UInteger) As Integer
    End Function
    <DllImport("libX11", EntryPoint:="XInternAtom")> Private Shared Function XInternAtom(ByVal Display As IntPtr, ByVal Name As String, ByVal Only_If_Exists As Boolean) As IntPtr
    End Function
    <DllImport("libX11", EntryPoint:="XSendEvent")> Private Shared Function XSendEvent(ByVal Display As IntPtr, ByVal W As IntPtr, ByVal Propagate As Boolean, ByVal Mask As IntPtr, ByRef Send As XClientMessageEvent) As Integer
    End Function
    <DllImport("libX11", EntryPoint:="XFlush")> Private Shared Function XFlush(ByVal Display As IntPtr) As Integer
    End Function

    <StructLayout(LayoutKind.Sequential)>
    Private Structure XClientMessageEvent
        Dim type As Integer
        Dim serial As IntPtr
        Dim send_event As Integer
        Dim display As IntPtr
        Dim window As IntPtr
        Dim message_type As IntPtr
        Dim format As Integer
        Dim l0 As IntPtr
        Dim l1 As IntPtr
        Dim l2 As IntPtr
        Dim l3 As IntPtr
        Dim l4 As IntPtr
        ' XEvent is 24 longs; the padding keeps XSendEvent from reading past the structure.
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=12)> Dim pad() As IntPtr
    End Structure

    Private Const ClientMessage As Integer = 33

    Friend Shared Function Run_And_Close() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "UniSettle4-Geometry-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Dim Exe As String = GetType(Global.UniSettle4.frmMain).Assembly.Location
        Dim Title As String = CType(Attribute.GetCustomAttribute(GetType(Global.UniSettle4.frmMain).Assembly, GetType(AssemblyTitleAttribute)), AssemblyTitleAttribute).Title

        Dim Info As New ProcessStartInfo("mono", """" & Exe & """")
        Info.UseShellExecute = False
        Info.WorkingDirectory = Path.GetDirectoryName(Exe)
        Info.EnvironmentVariables("XDG_DATA_HOME") = Folder
        Info.EnvironmentVariables("MONO_IOMAP") = "all"
        Info.RedirectStandardOutput = True
        Info.RedirectStandardError = True
        Dim Output As New System.Text.StringBuilder
        Dim Program As New Process With {.StartInfo = Info}
        Dim Display As IntPtr = XOpenDisplay(IntPtr.Zero)
        If Display = IntPtr.Zero Then Return "no X display"
        ' Windows of that title that were there before (another instance) are not the one.
        Dim Before As List(Of IntPtr) = Find_Windows(Display, XDefaultRootWindow(Display), Title)
        Dim Collect As DataReceivedEventHandler = Sub(s, e)
                                                      SyncLock Output
                                                          Output.AppendLine(e.Data)
                                                      End SyncLock
                                                  End Sub
        AddHandler Program.OutputDataReceived, Collect
        AddHandler Program.ErrorDataReceived, Collect
        Program.Start()
        Program.BeginOutputReadLine()
        Program.BeginErrorReadLine()

        Try
            ' Wait for the main window: a top-level X window named with the program's title.
            Dim Window As IntPtr = IntPtr.Zero
            Dim Until As DateTime = DateTime.Now.AddSeconds(90)
            Do While Window = IntPtr.Zero
                If Program.HasExited Then Return "the program ended at start-up (exit code " & Program.ExitCode & ")"
                If DateTime.Now > Until Then Return "no main window after 90 s"
                Thread.Sleep(500)
                Window = Find_Windows(Display, XDefaultRootWindow(Display), Title).Except(Before).FirstOrDefault
            Loop
            ' Let the start sequence finish and the window settle, then move and resize it.
            Thread.Sleep(5000)
            XMoveResizeWindow(Display, Window, 60, 40, 900, 640)
            XFlush(Display)
            Thread.Sleep(2000)

            Dim e As New XClientMessageEvent
            e.type = ClientMessage
            e.window = Window
            e.message_type = XInternAtom(Display, "WM_PROTOCOLS", False)
            e.format = 32
            e.l0 = XInternAtom(Display, "WM_DELETE_WINDOW", False)
            e.pad = New IntPtr(11) {}
            XSendEvent(Display, Window, False, IntPtr.Zero, e)
            XFlush(Display)

            If Not Program.WaitForExit(60000) Then
                Program.Kill()
                Return "the program did not end after its window was closed; output: " & Output.ToString
            End If
        Finally
            XCloseDisplay(Display)
            If Not Program.HasExited Then Program.Kill()
        End Try

        ' Variables 50-54 of group 1 (kfrmMain) in the stored user defaults.
        Dim Defaults As New DataSet
        Defaults.ReadXml(Path.Combine(Folder, "UniSettle 4.0", "User Defaults.Data"), XmlReadMode.ReadSchema)
        Dim Stored As New Dictionary(Of Integer, String)
        For Each Table As DataTable In Defaults.Tables
            If Not Table.Columns.Contains("fVarID") Then Continue For
            For Each Row As DataRow In Table.Select("fGroupID = 1 AND fArrayID = 0 AND fVarID >= 50 AND fVarID <= 54")
                Stored(CInt(Row("fVarID"))) = CStr(Row("fValue"))
            Next
        Next
        ' The X window is the form's client area: the stored width and height are the form's, frame
        ' included, so they may be larger by the frame.
        Dim Expected As New Dictionary(Of Integer, Integer) From {{50, 900}, {51, 640}, {52, 60}, {53, 40}, {54, 0}}
        Dim Frame As New Dictionary(Of Integer, Integer) From {{50, 40}, {51, 60}, {52, 0}, {53, 0}, {54, 0}}
        Dim Wrong As New List(Of String)
        For Each Pair In Expected
            Dim Value As String = If(Stored.ContainsKey(Pair.Key), Stored(Pair.Key), "(none)")
            If Value = "(none)" OrElse Val(Value) < Pair.Value OrElse Val(Value) > Pair.Value + Frame(Pair.Key) Then
                Wrong.Add("variable " & Pair.Key & " = " & Value & ", expected " & Pair.Value)
            End If
        Next
        Return String.Join("; ", Wrong)
    End Function

    ''' <summary>
    ''' Depth-first search of the X window tree for the windows named Title.
    ''' </summary>
    Private Shared Function Find_Windows(ByVal Display As IntPtr, ByVal Parent As IntPtr, ByVal Title As String) As List(Of IntPtr)
        Dim Found As New List(Of IntPtr)
        Dim Root, Up, Children As IntPtr
        Dim Count As Integer
        If XQueryTree(Display, Parent, Root, Up, Children, Count) = 0 Then Return Found
        Try
            For i As Integer = 0 To Count - 1
                Dim W As IntPtr = Marshal.ReadIntPtr(Children, i * IntPtr.Size)
                Dim NamePtr As IntPtr
                If XFetchName(Display, W, NamePtr) <> 0 AndAlso NamePtr <> IntPtr.Zero Then
                    Dim Name As String = Marshal.PtrToStringAnsi(NamePtr)
                    XFree(NamePtr)
                    If Name = Title Then Found.Add(W)
                End If
                Found.AddRange(Find_Windows(Display, W, Title))
            Next
        Finally
            If Children <> IntPtr.Zero Then XFree(Children)
        End Try
        Return Found
    End Function

End Class

#End Region
