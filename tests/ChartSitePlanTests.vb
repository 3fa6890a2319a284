Imports System.Data
Imports System.Drawing
Imports System.Reflection
Imports System.Threading

' Tests of the chart and site plan windows, run through the shared driver
' (ProgramDriver.vb). One project is built and analysed once for all these tests: one
' soil layer, a 10 m x 10 m load of 100 kPa centred on (0, 0) applied at month 1, and two mesh
' points, one at the centre and one 10 m away.

#Region "Fixture"

Public Class ChartSitePlanFixture
    Inherits ProgramFixture

    Public Sub New()
        MyBase.New(GetType(ChartSitePlanDriver), "Build_And_Analyse")
    End Sub

End Class

<CollectionDefinition("ChartSitePlan")>
Public Class ChartSitePlanCollection
    Implements ICollectionFixture(Of ChartSitePlanFixture)
End Class

#End Region

<Collection("ChartSitePlan")>
Public Class ChartSitePlanTests

    Private ReadOnly Fx As ChartSitePlanFixture

    Public Sub New(ByVal Fx As ChartSitePlanFixture)
        Me.Fx = Fx
    End Sub

    Private Sub Run(ByVal Scenario As String)
        Assert.True(Fx.Start_Error = "", "Start-up or analysis failed: " & Fx.Start_Error)
        Dim Result As String = Fx.Driver.Run(Scenario)
        Assert.True(Result = "", Result)
    End Sub

    <Fact>
    Public Sub Settlement_Charts_Hold_One_Series_Per_XY_Point_With_Computed_Values()
        Run("Settlement_Charts")
    End Sub

    <Fact>
    Public Sub Site_Plan_Shows_The_Load_Inside_Its_Outline()
        Run("Site_Plan_Shows_Load")
    End Sub

    <Fact>
    Public Sub Export_Chart_And_Export_Site_Plan_Write_Readable_Bitmaps()
        Run("Export_Bitmaps")
    End Sub

    <Fact>
    Public Sub Result_Window_Chosen_Again_Comes_To_The_Front_And_Is_Exported()
        Run("Result_Window_Chosen_Again")
    End Sub

    <Fact>
    Public Sub Options_Dialog_Choice_Changes_The_Chart()
        Run("Chart_Options")
    End Sub

End Class

#Region "Driver (runs in the program's domain)"

''' <summary>
''' The shared driver (ProgramDriver) with this file's project and scenarios.
''' </summary>
Public Class ChartSitePlanDriver
    Inherits ProgramDriver

    Private Load_Group As Integer

#Region "Helpers"

    Friend Sub Set_Value(ByVal Value As Object, ByVal VarID As Integer, ByVal GroupID As Integer, Optional ByVal ArrayID As Integer = 0, Optional ByVal DatasetID As Integer = 1)
        UI(Sub() xDeclare.cVariables.Set_Base_Variable(Value, VarID, GroupID, ArrayID, DatasetID))
    End Sub

    ''' <summary>
    ''' Adds a node under a tree folder (140 loads, 150 excavations, ...) as the user does: the
    ''' folder is selected and Add Node clicked. Returns the new group's ID.
    ''' </summary>
    Friend Function Add_Node(ByVal Folder As Integer, ByVal Form_Name As String) As Integer
        Dim Groups = Function() UI(Function()
                                       Global.UniSettle4.My.MyProject.Forms.frmTreeGrid.Update_TreeInfo_Array()
                                       Dim L As New List(Of Integer)
                                       For i As Integer = 1 To xDeclare.TreeInfo(0).Count
                                           If xDeclare.TreeInfo(i).Name = Form_Name Then L.Add(xDeclare.TreeInfo(i).GroupID)
                                       Next
                                       Return L
                                   End Function)
        Dim Before As List(Of Integer) = Groups()
        UI(Sub() Global.UniSettle4.My.MyProject.Forms.frmTreeGrid.Select_Node(Folder))
        Click_Menu("Add_Node")
        Dim Added As List(Of Integer) = Groups().Except(Before).ToList()
        If Added.Count <> 1 Then Throw New Exception("no " & Form_Name & " was added")
        Return Added(0)
    End Function

    ''' <summary>
    ''' The chart's series as "label|display|x1;y1 x2;y2 ...", values rounded to 4 figures.
    ''' </summary>
    Private Function Chart_Series() As List(Of String)
        Return UI(Function()
                      Dim L As New List(Of String)
                      Dim SL = Global.UniSettle4.My.MyProject.Forms.frmChart.cChart.ChartGroups(0).ChartData.SeriesList
                      For i As Integer = 0 To SL.Count - 1
                          Dim S = SL(i)
                          Dim P As New List(Of String)
                          For k As Integer = 0 To S.X.Length - 1
                              P.Add(Round4(S.X(k)) & ";" & Round4(S.Y(k)))
                          Next
                          L.Add(S.Label & "|" & S.Display.ToString & "|" & String.Join(" ", P))
                      Next
                      Return L
                  End Function)
    End Function

    Private Shared Function Round4(ByVal v As Double) As String
        Return Math.Round(v, 4).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The points (settlement; depth) the analysis stored for an XY point and result code, in
    ''' display units, deepest last, as the chart should hold them; with Less_XYID, the settlement
    ''' is the difference between the two points' stored values.
    ''' </summary>
    Private Function Stored_Points(ByVal XYID As Integer, ByVal CalcID As Integer, Optional ByVal Less_XYID As Integer = 0) As String
        Return UI(Function()
                      Dim ds As DataSet = CType(GetType(clsUser_Results).GetField("ds", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(xDeclare.cUser_Results), DataSet)
                      Dim Method As String = xDeclare.cVariables.Get_Base_Variable(351, 0, 0, 1)
                      Dim Stored As New Dictionary(Of Integer, String)
                      For Each R As DataRow In ds.Tables("tResults").Select("fXYID = " & XYID & " AND fCalcID = " & CalcID & " AND fMethodID = " & Method)
                          Stored(CInt(R("fMeshZ"))) = CStr(R("fValue"))
                      Next
                      For Each R As DataRow In ds.Tables("tResults").Select("fXYID = " & Less_XYID & " AND fCalcID = " & CalcID & " AND fMethodID = " & Method)
                          Dim Z As Integer = CInt(R("fMeshZ"))
                          Stored(Z) = CStr(Math.Abs(If(Stored.ContainsKey(Z), CDbl(Stored(Z)), 0) - CDbl(R("fValue"))))
                      Next
                      ' Every depth of the mesh, as the output window lists them: a node just above a
                      ' load level (ending in 9) is not shown, and a depth without a stored value
                      ' shows 0.
                      Dim P As New List(Of String)
                      Dim n As Integer = xDeclare.Coord_Z(0)
                      For i As Integer = 1 To n
                          Dim Z As Integer = xDeclare.Coord_Z(i)
                          If CStr(Z).EndsWith("9") AndAlso i < n Then Continue For
                          Dim V As String = xDeclare.cVariables.xConvert_Double(If(Stored.ContainsKey(Z), Stored(Z), Nothing), 957, 2)
                          Dim D As String = xDeclare.cVariables.xConvert_Double(CStr(Z), 951, 2)
                          P.Add(Round4(Double.Parse(V)) & ";" & Round4(Double.Parse(D)))
                      Next
                      Return String.Join(" ", P)
                  End Function)
    End Function

    ''' <summary>
    ''' Opens a result window (which makes its chart the one shown), then the chart window.
    ''' </summary>
    Private Sub Show_Chart(ByVal Result_Window As String)
        Click_Menu(Result_Window)
        Click_Menu("Chart_Results")
        UI(Sub() Application.DoEvents())
        If Not UI(Function() Global.UniSettle4.My.MyProject.Forms.frmChart.Visible) Then Throw New Exception("the chart window is not shown")
    End Sub

    Private Sub Pause_For_Screenshot()
        ' A developer can look at the windows: CHART_TESTS_PAUSE=<seconds>
        Dim s As String = Environment.GetEnvironmentVariable("CHART_TESTS_PAUSE")
        If Not String.IsNullOrEmpty(s) Then Thread.Sleep(CInt(s) * 1000)
    End Sub

#End Region

#Region "Scenarios"

    ''' <summary>
    ''' The project of all these tests, analysed behind the licence check.
    ''' </summary>
    Private Sub Build_And_Analyse()
        ' A load, added as the user does.
        Load_Group = Add_Node(140, "frmLoad")
        Set_Value("Rectangle", 607, Load_Group)
        Set_Value("Enable", 605, Load_Group)
        Set_Value("1", 604, Load_Group)
        Set_Value("0", 645, Load_Group, 1) : Set_Value("0", 646, Load_Group, 1)
        Set_Value("10", 624, Load_Group) : Set_Value("10", 627, Load_Group)
        Set_Value("1", 640, Load_Group)
        For k As Integer = 1 To 4
            Set_Value("100000", 632, Load_Group, k)
        Next

        ' A 10 m layer, so the settlement profile has some depth.
        Set_Value("10", xDeclare.kLayer_Thickness, 1100)

        ' Two mesh points: the load's centre and 10 m away; the regular grid off.
        Set_Value("0", 906, 401) : Set_Value("0", 907, 401)
        Set_Value("2", 911, 401)
        Set_Value("0", 912, 401, 1) : Set_Value("0", 913, 401, 1) : Set_Value("Centre", 914, 401, 1) : Set_Value("Enable", 915, 401, 1)
        Set_Value("10", 912, 401, 2) : Set_Value("0", 913, 401, 2) : Set_Value("Far", 914, 401, 2) : Set_Value("Enable", 915, 401, 2)

        UI(Sub() xDeclare.Application_Mode = "PROFESSIONAL")
        Click_Menu("Analyze")
        If UI(Function() xDeclare.Analysis_Marker) < 1 Then Throw New Exception("the analysis did not finish")
        Clear_Unexpected()
    End Sub

    Private Sub Settlement_Charts()
        ' Differential settlement: one series per chosen XY point, each holding what the analysis
        ' computed for that point (final settlement, 311), plus their difference.
        Set_Value(1, 353, 0) : Set_Value(2, 354, 0)
        Show_Chart("Settl_Diff")
        Dim S As List(Of String) = Chart_Series()
        Assert.Equal(3, S.Count)
        Dim First As String = Stored_Points(1, 311), Second As String = Stored_Points(2, 311)
        Assert.NotEqual("", First)
        Assert.Equal(First, S(0).Split("|"c)(2))
        Assert.Equal(Second, S(1).Split("|"c)(2))
        Assert.Equal(Stored_Points(2, 311, 1), S(2).Split("|"c)(2))

        ' Total settlement at each XY point in turn: the "Total" series holds that point's values.
        For XY As Integer = 1 To 2
            Set_Value(XY, 353, 0)
            Show_Chart("Settl_Total")
            S = Chart_Series()
            Assert.Equal(4, S.Count)
            Assert.StartsWith("Total|", S(3))
            Assert.Equal(Stored_Points(XY, 311), S(3).Split("|"c)(2))
        Next
        Pause_For_Screenshot()
    End Sub

    ''' <summary>
    ''' Loads only on the plan: the whole picture is then the load's box padded by 5 m, so the
    ''' load's outline is known in pixels.
    ''' </summary>
    Private Sub Site_Plan_Shows_Load()
        Show_Only_Loads()
        Click_Menu("Site_Plan")
        Dim Report As String = UI(Function()
                                      Dim Cad As frmCad = Global.UniSettle4.My.MyProject.Forms.frmCad
                                      If Not Cad.Visible Then Return "the site plan window is not shown"
                                      Dim B As Bitmap = TryCast(Cad.img1.Image, Bitmap)
                                      If B Is Nothing Then Return "the viewer holds no bitmap"
                                      Return Check_Plan(B)
                                  End Function)
        Assert.True(Report = "", Report)
        Pause_For_Screenshot()
    End Sub

    Private Sub Show_Only_Loads()
        For VarID As Integer = 60 To 68
            Set_Value(VarID = 60, VarID, 1, 0, 0)
        Next
        UI(Sub() xDeclare.Site_Plan_Marker = True)
    End Sub

    ''' <summary>
    ''' The load spans -5..5 m both ways, the padded page -10..10 m, so 2700 pixels cover 20 m
    ''' and the page is 3300 x 3300 with a 300 pixel margin.
    ''' </summary>
    Private Shared Function Check_Plan(ByVal B As Bitmap) As String
        If B.Width <> 3300 Or B.Height <> 3300 Then Return "plan size " & B.Width & " x " & B.Height
        Dim Px = Function(m As Double) CInt((m * 1000 + 10000) / (20000 / 2700.0)) + 300
        Dim Py = Function(m As Double) CInt((10000 - m * 1000) / (20000 / 2700.0)) + 300
        Dim White As Integer = Color.White.ToArgb()
        Dim s As New List(Of String)
        For Each P As Double() In {New Double() {0, 0}, New Double() {-4, -4}, New Double() {4, 3}, New Double() {-3, 4.5}}
            Dim C As Color = B.GetPixel(Px(P(0)), Py(P(1)))
            If C.ToArgb() = White Then s.Add("background at (" & P(0) & ", " & P(1) & ") inside the load")
            If C.B <= C.R Then s.Add("not the load's blue at (" & P(0) & ", " & P(1) & "): " & C.ToString)
        Next
        For Each P As Double() In {New Double() {-8, -8}, New Double() {7, 0}, New Double() {0, -7}}
            If B.GetPixel(Px(P(0)), Py(P(1))).ToArgb() <> White Then s.Add("drawing outside the load at (" & P(0) & ", " & P(1) & ")")
        Next
        ' The outline itself, on the left edge
        If B.GetPixel(Px(-5), Py(0)).ToArgb() = White Then s.Add("no outline at x = -5 m")
        Return String.Join("; ", s)
    End Function

    Private Sub Export_Bitmaps()
        ' Chart: the bitmap is the chart as shown.
        Show_Chart("Settl_Total")
        Dim Size As Size = UI(Function() Global.UniSettle4.My.MyProject.Forms.frmChart.cChart.Size)
        Dim File As String = Temp_File("chart " & Guid.NewGuid().ToString("N").Substring(0, 6) & ".bmp")
        Expect("Export Chart", "file:" & File)
        Click_Menu("Export_Chart")
        Assert.True(IO.File.Exists(File), "no chart file; dialogs: " & Seen_Text())
        Using B As New Bitmap(File)
            Assert.Equal(Size, B.Size)
            Assert.True(Count_Colours(B) > 3, "the exported chart is blank")
        End Using

        ' Site plan: the full drawing, whatever the viewer's zoom.
        Show_Only_Loads()
        Dim Report As String = Export_Plan()
        Assert.True(Report = "", Report)

        ' 2 km from the hidden origin the plan is still the load's box padded by 5 m.
        Set_Value("2000", 645, Load_Group, 1)
        Try
            Report = Export_Plan()
            Assert.True(Report = "", Report)
        Finally
            Set_Value("0", 645, Load_Group, 1)
        End Try

        ' So is a load over the entire site, here the same -5..5 m box.
        Dim Site As String() = UI(Function() New String() {xDeclare.cVariables.Get_Base_Variable(901, 401, 0, 1), xDeclare.cVariables.Get_Base_Variable(902, 401, 0, 1),
                                                           xDeclare.cVariables.Get_Base_Variable(903, 401, 0, 1), xDeclare.cVariables.Get_Base_Variable(904, 401, 0, 1)})
        Set_Value("Entire Site", 607, Load_Group)
        For k As Integer = 0 To 3
            Set_Value(If(k < 2, "-5", "5"), 901 + k, 401)
        Next
        Try
            Report = Export_Plan()
            Assert.True(Report = "", Report)
        Finally
            Set_Value("Rectangle", 607, Load_Group)
            For k As Integer = 0 To 3
                Set_Value(Site(k), 901 + k, 401)
            Next
        End Try
    End Sub

    ''' <summary>
    ''' Exports the site plan as the user does and checks it with Check_Plan.
    ''' </summary>
    Private Function Export_Plan() As String
        Dim File As String = Temp_File("plan " & Guid.NewGuid().ToString("N").Substring(0, 6) & ".bmp")
        Expect("Export Site Plan", "file:" & File)
        Click_Menu("Export_Site_Plan")
        If Not IO.File.Exists(File) Then Return "no site plan file; dialogs: " & Seen_Text()
        Using B As New Bitmap(File)
            Return Check_Plan(B)
        End Using
    End Function

    Private Shared Function Count_Colours(ByVal B As Bitmap) As Integer
        Dim Seen As New HashSet(Of Integer)
        For x As Integer = 0 To B.Width - 1 Step 3
            For y As Integer = 0 To B.Height - 1 Step 3
                Seen.Add(B.GetPixel(x, y).ToArgb())
                If Seen.Count > 10 Then Return Seen.Count
            Next
        Next
        Return Seen.Count
    End Function

    ''' <summary>
    ''' The Chart Options button: the dialog's quadrant and series choices reach the chart.
    ''' </summary>
    Private Sub Chart_Options()
        Show_Chart("Settl_Total")
        Dim Before As List(Of String) = Chart_Series()
        Assert.StartsWith("Immediate|Show|", Before(0))
        ' Quadrant 1: X along the bottom, Y up, neither reversed.
        Expect("Chart Options", "options:1:0")
        Dim Clicked As String = UI(Function()
                                       For Each Bar As ToolStrip In Global.UniSettle4.My.MyProject.Forms.frmChart.Controls.OfType(Of ToolStrip)()
                                           For Each Item As ToolStripItem In Bar.Items
                                               If Item.Name = "Chart_Options" Then Item.PerformClick() : Return ""
                                           Next
                                       Next
                                       Return "no Chart Options button"
                                   End Function)
        Assert.Equal("", Clicked)
        Assert.Contains("Chart Options", Seen_Text())

        Dim After As List(Of String) = Chart_Series()
        Assert.StartsWith("Immediate|Exclude|", After(0))
        Assert.StartsWith("Total|Show|", After(3))
        Dim Axes As String = UI(Function()
                                    Dim A = Global.UniSettle4.My.MyProject.Forms.frmChart.cChart.ChartArea
                                    Return A.AxisX.Compass.ToString & " " & A.AxisX.Reversed & " " & A.AxisY.Compass.ToString & " " & A.AxisY.Reversed
                                End Function)
        Assert.Equal("South False West False", Axes)
        Assert.Equal("1", UI(Function() xDeclare.cVariables.Get_Base_Variable(75, 4, 0, 1)))
        Assert.False(CBool(UI(Function() xDeclare.cVariables.Get_Base_Variable(76, 4, 0, 1))))
        Pause_For_Screenshot()

        ' Cancel changes nothing.
        Expect("Chart Options", "Cancel")
        UI(Sub()
               For Each Bar As ToolStrip In Global.UniSettle4.My.MyProject.Forms.frmChart.Controls.OfType(Of ToolStrip)()
                   For Each Item As ToolStripItem In Bar.Items
                       If Item.Name = "Chart_Options" Then Item.PerformClick()
                   Next
               Next
           End Sub)
        Assert.Equal("1", UI(Function() xDeclare.cVariables.Get_Base_Variable(75, 4, 0, 1)))
        Assert.StartsWith("Immediate|Exclude|", Chart_Series()(0))

        ' Back to the defaults for the other tests.
        Set_Value(4, 75, 4)
        Set_Value(True, 76, 4, 0)
    End Sub

    ''' <summary>
    ''' A result window chosen again from the Results menu while another covers it comes to the
    ''' front as the active window, and Export to Text File writes its table. The tree has the
    ''' focus when the covering window is chosen.
    ''' </summary>
    Private Sub Result_Window_Chosen_Again()
        Click_Menu("Settl_Time")
        UI(Sub() Global.UniSettle4.My.MyProject.Forms.frmTreeGrid.grid.Focus())
        Click_Menu("Settl_Layer")
        Click_Menu("Settl_Time")
        Dim Chosen As Form = xDeclare.frmSettlTime
        Assert.Same(Chosen, UI(Function() Main.ActiveMdiChild))
        Assert.Equal(0, UI(Function() Chosen.Parent.Controls.GetChildIndex(Chosen)))
        Dim File As String = Temp_File("time.csv"), Own As String = Temp_File("time own.csv")
        Expect("Export Results", "file:" & File)
        Click_Menu("Export_Results")
        UI(Function() xDeclare.frmSettlTime.Export_Form_To_Text(Own))
        Assert.Equal(IO.File.ReadAllText(Own), IO.File.ReadAllText(File))
    End Sub

#End Region

End Class

#End Region
