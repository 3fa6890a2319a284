Option Strict On
Option Explicit On

Imports C1.Win.C1Chart

''' <summary>
''' Holds one chart window whose ChartID picks one of eight chart definitions; all the per-chart
''' arrays are indexed by ChartID (1 to 8) and by series (0 to 5). Slot 0 of Quadrant holds the
''' quadrant of the chart being shown. Initialize_Form must run first, then Synchronize_ChartID,
''' before Display_Form or Refresh_Form can draw anything.
''' </summary>
Public Class frmChart
    Private ToolStrip As New ToolStrip
    Private ToolButtons As ToolStripButton()
    Private ToolSeparators As ToolStripSeparator()
    ''' <summary>
    ''' Element 0 is the X-axis scale combo and element 1 the Y-axis combo; Set_Axis_Scale and the
    ''' change handler rely on this order, which comes from the order they are created in
    ''' Initialize_Form.
    ''' </summary>
    Private DropDownCombo As ToolStripComboBox()
    Private FontName As String = "Tahoma"
    ''' <summary>
    ''' Starts at -1 so Build_Chart does nothing until Synchronize_ChartID sets a chart number of 1
    ''' or more.
    ''' </summary>
    Private ChartID As Integer = -1
    ''' <summary>
    ''' True only while Build_Chart runs, so that DropDownCombo_Changed ignores the SelectedIndex
    ''' changes made by Set_Axis_Scale during a rebuild.
    ''' </summary>
    Private Loading As Boolean = False
    ''' <summary>
    ''' Build_Chart styles entries 0 to nSeries(ChartID) - 1 after Set_Series_Data returns, so the
    ''' array must hold at least that many series.
    ''' </summary>
    Private Series As ChartDataSeries()

    ''' <summary>
    ''' The first index is the chart number (1 to 8) and the second is the series number (0 to 5),
    ''' so no chart may define more than six series.
    ''' </summary>
    Private Show_Series(8, 5) As Boolean
    Private nSeries(8) As Integer
    Private Labels(8, 5) As String
    Private Symbols(8, 5) As SymbolShapeEnum
    Private Show_Points(8) As Boolean
    Private Colour(8, 5) As Color
    ''' <summary>
    ''' Slots 1 to 8 hold each chart's default quadrant; slot 0 is overwritten on every build with
    ''' the quadrant actually in use.
    ''' </summary>
    Private Quadrant(8) As Integer
    Private Title(8) As String
    ''' <summary>
    ''' Prefixes for the scale combo entries, set by Set_Axis_Text; for example "Depth " plus "1:50"
    ''' gives the entry "Depth 1:50".
    ''' </summary>
    Private XScale_Text As String
    Private YScale_Text As String
    ''' <summary>
    ''' Per-chart index into Scaling_Fact and Scaling_Text. It stays 0 (1:1) until the user picks a
    ''' scale, and it survives rebuilds, so a chart keeps its zoom when it is refreshed.
    ''' </summary>
    Private X_Scale(8) As Integer
    Private Y_Scale(8) As Integer
    ''' <summary>
    ''' Matches Scaling_Text entry for entry (17 values, index 0 to 16); for example index 8 is
    ''' "1:50" with factor 0.02, which is 1/50. Only index 0 equals 1, and that is the only case
    ''' that hides the axis scroll bar.
    ''' </summary>
    Private Scaling_Fact() As Double = {1, 0.5, 0.3333, 0.25, 0.2, 0.1, 0.05, 0.04, 0.02, 0.01333, 0.01, 0.0066667, 0.005, 0.004, 0.002, 0.0013333, 0.001}
    Private Scaling_Text() As String = {"1:1", "1:2", "1:3", "1:4", "1:5", "1:10", "1:20", "1:25", "1:50", "1:75", "1:100", "1:150", "1:200", "1:250", "1:500", "1:750", "1:1000"}

    ''' <summary>
    ''' Initialize form
    ''' </summary>
    Friend Sub Initialize_Form(ByVal FormID As Integer, ByVal FormOptions() As Object)

        ' Registers the form in the shared All_Forms list and tags it with its ID; the saved
        ' geometry below is also looked up by that ID.
        All_Forms.Add(Me)
        Me.Tag = FormID

        Me.MdiParent = frmMain
        Me.MinimizeBox = False

        ' Base variables kForm_Width to kForm_State, keyed by FormID, hold the saved width, height,
        ' left, top and window state.
        Dim FormWidth As Integer = CInt(cVariables.Get_Base_Variable(kForm_Width, FormID, 0, 0))
        Dim FormHeight As Integer = CInt(cVariables.Get_Base_Variable(kForm_Height, FormID, 0, 0))
        Dim FormLeft As Integer = CInt(cVariables.Get_Base_Variable(kForm_Left, FormID, 0, 0))
        Dim FormTop As Integer = CInt(cVariables.Get_Base_Variable(kForm_Top, FormID, 0, 0))
        Dim FormState As Integer = CInt(cVariables.Get_Base_Variable(kForm_State, FormID, 0, 0))

        ' Any size below 50 pixels or above the screen's working area, and any position outside
        ' the working area, discards all saved geometry, not only the bad value.
        Dim FormMismatch As Boolean = False
        If FormWidth < 50 Then FormMismatch = True
        If FormWidth > My.Computer.Screen.WorkingArea.Width Then FormMismatch = True
        If FormHeight < 50 Then FormMismatch = True
        If FormHeight > My.Computer.Screen.WorkingArea.Height Then FormMismatch = True
        If FormLeft < 0 Then FormMismatch = True
        If FormLeft > My.Computer.Screen.WorkingArea.Width Then FormMismatch = True
        If FormTop < 0 Then FormMismatch = True
        If FormTop > My.Computer.Screen.WorkingArea.Height Then FormMismatch = True
        If FormMismatch = True Then
            FormWidth = 400
            FormHeight = 450
            ' The fallback cascades the windows by ID: FormID 3 gets top 30 and left 3 * 20 + 150
            ' = 210, so several charts do not open on top of each other.
            FormTop = FormID * 10
            FormLeft = FormID * 20 + 150
        End If

        Me.Size = New Size(FormWidth, FormHeight)
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New Point(FormLeft, FormTop)

        ' A saved state of 2 restores the window maximized; every other value opens it normal.
        If FormState = FormWindowState.Maximized Then
            Me.WindowState = FormWindowState.Maximized
        Else
            Me.WindowState = FormWindowState.Normal
        End If

        Me.ToolStrip.Dock = DockStyle.Top
        Me.ToolStrip.AutoSize = False
        ' The strip height follows the display scaling; with a DPI_Correction of 1.5 it becomes 45
        ' pixels.
        Me.ToolStrip.Height = CInt(30 * DPI_Correction)
        Me.ToolStrip.Visible = True

        Dim nToolButtons As Integer = -1
        Dim nToolSeparators As Integer = -1
        Dim nDropDownCombo As Integer = -1
        Dim W As Integer

        ' The arrays are sized for two buttons, three separators and two combos, which is exactly
        ' what is built below; adding an item means enlarging the ReDim too.
        ReDim ToolButtons(1)
        ReDim ToolSeparators(2)
        ReDim DropDownCombo(1)

        nToolButtons += 1
        ToolButtons(nToolButtons) = New ToolStripButton
        With ToolButtons(nToolButtons)
            ' Button_Click and DropDownCombo_Changed choose their action by the item's Name, so
            ' these names must match the strings in their Select Case blocks.
            .Name = "Chart_Options"
            .Text = "Chart Options"
            .Image = ImageList1.Images(0)
            .ToolTipText = "Set chart options"
            .Visible = True
            .Enabled = True
            .Checked = False
            .DisplayStyle = ToolStripItemDisplayStyle.Image
            AddHandler .Click, AddressOf Button_Click
            Me.ToolStrip.Items.Add(ToolButtons(nToolButtons))
        End With

        nToolSeparators += 1
        ToolSeparators(nToolSeparators) = New ToolStripSeparator
        With ToolSeparators(nToolSeparators)
            .Name = "Separator 2"
            .Visible = True
            Me.ToolStrip.Items.Add(ToolSeparators(nToolSeparators))
        End With

        nDropDownCombo += 1
        DropDownCombo(nDropDownCombo) = New ToolStripComboBox
        With DropDownCombo(nDropDownCombo)
            .Name = "X-Axis"
            .ToolTipText = "Select X-axis scale"
            .FlatStyle = FlatStyle.Standard
            ' DropDownList restricts the user to the scale entries added by Set_Axis_Scale, so
            ' SelectedIndex always matches a Scaling_Fact position once an entry is chosen.
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Sorted = False
            W = CInt(125 * DPI_Correction)
            .Size = New Size(W, 25)
            AddHandler .SelectedIndexChanged, AddressOf DropDownCombo_Changed
            Me.ToolStrip.Items.Add(DropDownCombo(nDropDownCombo))
        End With

        nToolSeparators += 1
        ToolSeparators(nToolSeparators) = New ToolStripSeparator
        With ToolSeparators(nToolSeparators)
            .Name = "Separator 1"
            .Visible = True
            Me.ToolStrip.Items.Add(ToolSeparators(nToolSeparators))
        End With

        nDropDownCombo += 1
        DropDownCombo(nDropDownCombo) = New ToolStripComboBox
        With DropDownCombo(nDropDownCombo)
            .Name = "Y-Axis"
            .ToolTipText = "Select Y-axis scale"
            .FlatStyle = FlatStyle.Standard
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Sorted = False
            W = CInt(125 * DPI_Correction)
            .Size = New Size(W, 25)
            AddHandler .SelectedIndexChanged, AddressOf DropDownCombo_Changed
            Me.ToolStrip.Items.Add(DropDownCombo(nDropDownCombo))
        End With

        nToolSeparators += 1
        ToolSeparators(nToolSeparators) = New ToolStripSeparator
        With ToolSeparators(nToolSeparators)
            .Name = "Separator 0"
            .Visible = True
            Me.ToolStrip.Items.Add(ToolSeparators(nToolSeparators))
        End With

        nToolButtons += 1
        ToolButtons(nToolButtons) = New ToolStripButton
        With ToolButtons(nToolButtons)
            .Name = "Reset_Scaling"
            .Text = "Reset Axes Scaling"
            .Image = ImageList1.Images(1)
            .ToolTipText = "Reset axes scaling to 1:1"
            .Visible = True
            .Enabled = True
            .Checked = False
            .DisplayStyle = ToolStripItemDisplayStyle.Image
            AddHandler .Click, AddressOf Button_Click
            Me.ToolStrip.Items.Add(ToolButtons(nToolButtons))
        End With

        ' Initialize_Chart only fills the definition arrays; nothing is drawn until a ChartID is
        ' set and Display_Form or Refresh_Form runs.
        Me.Controls.Add(Me.ToolStrip)

        Initialize_Chart()

    End Sub

    ''' <summary>
    ''' Initialize chart definitions.
    ''' </summary>
    Private Sub Initialize_Chart()

        ' N is increased before each block, so the charts are numbered 1 to 8. S is reset to -1 so
        ' that each chart's first series is 0.
        Dim N As Integer = 0
        Dim S As Integer = 0

        N += 1
        S = -1
        ' nSeries must equal the number of series lines that follow, because every loop over
        ' series runs from 0 to nSeries - 1.
        nSeries(N) = 6
        Title(N) = "Effective Stresses (Chart)"
        Quadrant(N) = 4
        S += 1 : Labels(N, S) = "Total Stress (T1)" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Black
        S += 1 : Labels(N, S) = "Pore Pressure (T1)" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Blue
        S += 1 : Labels(N, S) = "Effective Stress (T1)" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Crimson
        S += 1 : Labels(N, S) = "Total Stress (T2)" : Symbols(N, S) = SymbolShapeEnum.Dot : Colour(N, S) = Color.Black
        S += 1 : Labels(N, S) = "Pore Pressure (T2)" : Symbols(N, S) = SymbolShapeEnum.Dot : Colour(N, S) = Color.Blue
        S += 1 : Labels(N, S) = "Effective Stress (T2)" : Symbols(N, S) = SymbolShapeEnum.Dot : Colour(N, S) = Color.Crimson

        N += 1
        S = -1
        nSeries(N) = 6
        Title(N) = "Effective Stresses Comparison (Chart)"
        Quadrant(N) = 4
        S += 1 : Labels(N, S) = "Boussinesq (T1)" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Blue
        S += 1 : Labels(N, S) = "Westergaard (T1)" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Green
        S += 1 : Labels(N, S) = "2 to 1 (T1)" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Crimson
        S += 1 : Labels(N, S) = "Boussinesq (T2)" : Symbols(N, S) = SymbolShapeEnum.Dot : Colour(N, S) = Color.Blue
        S += 1 : Labels(N, S) = "Westergaard (T2)" : Symbols(N, S) = SymbolShapeEnum.Dot : Colour(N, S) = Color.Green
        S += 1 : Labels(N, S) = "2 to 1 (T2)" : Symbols(N, S) = SymbolShapeEnum.Dot : Colour(N, S) = Color.Crimson

        N += 1
        S = -1
        nSeries(N) = 3
        Title(N) = "Total Stresses (Chart)"
        Quadrant(N) = 4
        S += 1 : Labels(N, S) = "Boussinesq" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Blue
        S += 1 : Labels(N, S) = "Westergaard" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Green
        S += 1 : Labels(N, S) = "2 to 1" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Crimson

        N += 1
        S = -1
        nSeries(N) = 4
        Title(N) = "Total Settlement (Chart)"
        Quadrant(N) = 4
        S += 1 : Labels(N, S) = "Immediate" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Blue
        S += 1 : Labels(N, S) = "Consolidation" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Crimson
        S += 1 : Labels(N, S) = "Secondary" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Green
        S += 1 : Labels(N, S) = "Total" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Black

        N += 1
        S = -1
        nSeries(N) = 3
        Title(N) = "Differential Settlement (Chart)"
        Quadrant(N) = 4
        S += 1 : Labels(N, S) = "1st Point" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Blue
        S += 1 : Labels(N, S) = "2nd Point" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Green
        S += 1 : Labels(N, S) = "Differential" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Crimson

        N += 1
        S = -1
        nSeries(N) = 3
        Title(N) = "Settlement Comparison (Chart)"
        Quadrant(N) = 4
        S += 1 : Labels(N, S) = "Boussinesq" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Blue
        S += 1 : Labels(N, S) = "Westergaard" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Green
        S += 1 : Labels(N, S) = "2 to 1" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Crimson

        N += 1
        S = -1
        nSeries(N) = 3
        Title(N) = "Layer Compression (Chart)"
        Quadrant(N) = 4
        S += 1 : Labels(N, S) = "Immediate" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Blue
        S += 1 : Labels(N, S) = "Consolidation" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Crimson
        S += 1 : Labels(N, S) = "Secondary" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Green

        N += 1
        S = -1
        nSeries(N) = 4
        Title(N) = "Time Related Settlement (Chart)"
        ' Only the time chart starts in quadrant 1; the others start in quadrant 4, which
        ' Set_Quadrant draws with the X axis at the top and the Y axis running downward.
        Quadrant(N) = 1
        S += 1 : Labels(N, S) = "Immediate" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Blue
        S += 1 : Labels(N, S) = "Consolidation" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Crimson
        S += 1 : Labels(N, S) = "Secondary" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Green
        S += 1 : Labels(N, S) = "Total" : Symbols(N, S) = SymbolShapeEnum.Box : Colour(N, S) = Color.Black

    End Sub

    ''' <summary>
    ''' Set ChartID from form's parent form.
    ''' </summary>
    Friend Sub Synchronize_ChartID(ByVal rFormID As Integer)
        ' The parent passes its own form ID, and the chart number is that ID minus 30; for example
        ' an ID of 37 selects chart 7, Layer Compression.
        ChartID = rFormID - 30
    End Sub

    ''' <summary>
    ''' Displays the contents of the frmChart form.
    ''' </summary>
    Friend Sub Display_Form()

        ' Rebuilds before showing, so the window never appears with the content of an earlier
        ' chart.
        Refresh_Form()

        Me.Visible = True
        Me.Activate()
        ' Mono never deactivates a window covered while the tree had the focus, so Activate raises
        ' no Activated when it is chosen again; the handler then runs here.
        If PrintInfo.Form <> Me.Name Then Me.OnActivated(EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Refresh form according to modifed global variables.
    ''' </summary>
    Friend Sub Refresh_Form(Optional ByVal Force_Refresh As Boolean = False)
        ' Every refresh rebuilds the whole chart from the stored variables.
        Build_Chart()
    End Sub

    ''' <summary>
    ''' Build the chart.
    ''' </summary>
    Private Sub Build_Chart()

        If ChartID < 1 Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        Loading = True

        Me.Text = Title(ChartID)

        ' Reset clears everything the previous build configured, which is why every style, axis
        ' and series setting is applied again below.
        cChart.Reset()
        ' The chart is sized from the form: a 754 by 564 form gives a 742 by 504 chart, leaving
        ' room for the toolstrip and the borders.
        cChart.Width = Me.Width - 12
        cChart.Height = Me.Height - 60
        cChart.BackColor = Color.White
        cChart.BorderStyle = BorderStyle.FixedSingle
        cChart.Font = New Font(FontName, 12, FontStyle.Regular)
        cChart.ChartArea.PlotArea.Boxed = True

        ' The order matters. Get_User_Defaults must run before Set_Quadrant and before the series
        ' loop, which read Quadrant(0), Show_Series and Show_Points. Set_Titles replaces the chart
        ' 5 labels before the loop applies them. Set_Axis_Text sets the combo prefixes used by
        ' Set_Axis_Scale.
        Set_Series_Data()
        Get_User_Defaults()
        Set_Chart_Type()
        Set_Quadrant()
        Set_Titles()
        Set_Legends()
        Set_Axis_Text()
        Set_Axis_Format()
        For S As Integer = 0 To (nSeries(ChartID) - 1)
            Series(S).Label = Labels(ChartID, S)
            Series(S).LineStyle.Thickness = 1
            Series(S).LineStyle.Color = Colour(ChartID, S)
            If Show_Points(ChartID) = True Then
                Series(S).SymbolStyle.Shape = Symbols(ChartID, S)
                Series(S).SymbolStyle.Color = Colour(ChartID, S)
                Series(S).SymbolStyle.Size = 3
            Else
                Series(S).SymbolStyle.Shape = SymbolShapeEnum.None
            End If
            ' Hidden series are excluded from the plot but keep their data, so turning one back on
            ' only needs a rebuild.
            If Show_Series(ChartID, S) = False Then Series(S).Display = SeriesDisplayEnum.Exclude
        Next

        ' Runs last so the scroll bar limits are read from the axis range after the data and the
        ' axis settings are in place.
        Set_Axis_Scale()

        Me.Cursor = Cursors.Default
        Loading = False

    End Sub

    ''' <summary>
    ''' Creates the series of the chart shown (one per entry of its definition, so the styling loop
    ''' in Build_Chart always finds them) and fills them from the result table that the matching
    ''' output window shows. Charts 1 to 6 plot a value (X) against the depth in column 1 (Y),
    ''' chart 7 plots each layer's value (Y) at X = layer number, and chart 8 plots a value (Y)
    ''' against the time in column 1 (X). Cells that are empty or not numbers are left out.
    ''' </summary>
    Private Sub Set_Series_Data()

        Dim N As Integer = nSeries(ChartID)
        ReDim Series(N - 1)
        For S As Integer = 0 To N - 1
            Series(S) = cChart.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
        Next

        If Analysis_Marker < 1 Then Exit Sub

        ' The Results column that feeds each series, in the order of Initialize_Chart
        Dim Rows() As Integer
        Dim Cols() As Integer
        Select Case ChartID
            Case 1 : Rows = cUser_Results.Get_Results_Stress_Eff() : Cols = New Integer() {2, 3, 4, 5, 6, 7}
            Case 2 : Rows = cUser_Results.Get_Results_Stress_Comp() : Cols = New Integer() {2, 3, 4, 5, 6, 7}
            Case 3 : Rows = cUser_Results.Get_Results_Stress_Total() : Cols = New Integer() {2, 3, 4}
            Case 4 : Rows = cUser_Results.Get_Results_Settl_Total() : Cols = New Integer() {4, 5, 6, 7}
            Case 5 : Rows = cUser_Results.Get_Results_Settl_Diff() : Cols = New Integer() {3, 5, 7}
            Case 6 : Rows = cUser_Results.Get_Results_Settl_Comp() : Cols = New Integer() {3, 5, 7}
            Case 7 : Rows = cUser_Results.Get_Results_Settl_Layer() : Cols = New Integer() {4, 5, 6}
            Case Else : Rows = cUser_Results.Get_Results_Settl_Time() : Cols = New Integer() {3, 4, 5, 6}
        End Select
        If Results Is Nothing Then Exit Sub
        If Rows Is Nothing Then Exit Sub

        Dim nRows As Integer = 0
        If IsNumeric(Results(0, 0)) Then nRows = CInt(Results(0, 0))
        ' The layer table ends with a "Total" row, which is not a layer
        If ChartID = 7 Then nRows = LayerLabel(0).Count
        nRows = Math.Min(nRows, Results.GetUpperBound(0))

        For S As Integer = 0 To Math.Min(N, Cols.Length) - 1
            Dim X(-1) As Double
            Dim Y(-1) As Double
            Dim nPts As Integer = 0
            For i As Integer = 1 To nRows
                Dim Use As Boolean = IsNumeric(Results(i, Cols(S)))
                ' As in the output window, a depth ending in 9 (just above a load level) is left
                ' out when a record follows it
                If ChartID <> 8 AndAlso ChartID <> 7 AndAlso i < Rows.Length - 1 AndAlso i < nRows Then
                    If CStr(Rows(i)).EndsWith("9") Then Use = False
                End If
                If ChartID <> 7 AndAlso Not IsNumeric(Results(i, 1)) Then Use = False
                If Use Then
                    Dim V As Double = CDbl(Results(i, Cols(S)))
                    Dim P As Double = i
                    If ChartID <> 7 Then P = CDbl(Results(i, 1))
                    ReDim Preserve X(nPts), Y(nPts)
                    If ChartID >= 7 Then
                        X(nPts) = P : Y(nPts) = V
                    Else
                        X(nPts) = V : Y(nPts) = P
                    End If
                    nPts += 1
                End If
            Next
            Series(S).X.CopyDataIn(X)
            Series(S).Y.CopyDataIn(Y)
        Next

    End Sub

    ''' <summary>
    ''' Get user-set defaults from cVariable_Da_Base.
    ''' </summary>
    Private Sub Get_User_Defaults()

        ' Base variable kChart_Quadrant holds the user's quadrant; 0 or anything outside 1 to 4 falls
        ' back to the chart's default, so a stored 0 for chart 8 gives quadrant 1.
        Quadrant(0) = CInt(cVariables.Get_Base_Variable(kChart_Quadrant, ChartID, 0, 1))

        If Quadrant(0) < 1 Then Quadrant(0) = Quadrant(ChartID)
        If Quadrant(0) > 4 Then Quadrant(0) = Quadrant(ChartID)

        For N As Integer = 0 To (nSeries(ChartID) - 1)
            ' Base variable kChart_Series is read once per series index, giving one visibility flag
            ' for each series.
            Show_Series(ChartID, N) = CBool(cVariables.Get_Base_Variable(kChart_Series, ChartID, N, 1))
        Next

        Show_Points(ChartID) = CBool(cVariables.Get_Base_Variable(kChart_Points, ChartID, 0, 1))

    End Sub

    ''' <summary>
    ''' Set chart type options.
    ''' </summary>
    Private Sub Set_Chart_Type()

        Dim HAxis As Axis
        Dim L As Integer

        Select Case ChartID
            Case 7
                ' Only chart 7 is an inverted stacked bar chart. The inversion makes its X axis,
                ' which carries the layer names, run vertically.
                cChart.ChartArea.Inverted = True
                cChart.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar
                cChart.ChartGroups(0).Stacked = True

                HAxis = cChart.ChartArea.AxisX
                HAxis.AnnoMethod = AnnotationMethodEnum.ValueLabels
                ' Layer names are attached at the positions 1, 2, 3 and so on, so the bar for
                ' layer L must sit at X = L for its name to line up.
                For L = 1 To LayerLabel(0).Count
                    HAxis.ValueLabels.Add(L, LayerLabel(L).Name)
                Next

            Case Else
                cChart.ChartArea.Inverted = False
                cChart.ChartGroups(0).ChartType = Chart2DTypeEnum.XYPlot

        End Select

    End Sub

    ''' <summary>
    ''' Set chart reflection about X and/or Y axes.
    ''' </summary>
    Private Sub Set_Quadrant()

        ' Chart 7 is inverted, so its X axis is placed West or East and its Y axis South or North,
        ' the opposite of the XY charts below.
        If ChartID = 7 Then
            Select Case Quadrant(0)
                Case 1
                    cChart.ChartArea.AxisX.Compass = CompassEnum.West
                    cChart.ChartArea.AxisY.Compass = CompassEnum.South
                    cChart.ChartArea.AxisX.Reversed = False
                    cChart.ChartArea.AxisY.Reversed = False
                Case 2
                    cChart.ChartArea.AxisX.Compass = CompassEnum.East
                    cChart.ChartArea.AxisY.Compass = CompassEnum.South
                    cChart.ChartArea.AxisX.Reversed = False
                    cChart.ChartArea.AxisY.Reversed = True
                Case 3
                    cChart.ChartArea.AxisX.Compass = CompassEnum.East
                    cChart.ChartArea.AxisY.Compass = CompassEnum.North
                    cChart.ChartArea.AxisX.Reversed = True
                    cChart.ChartArea.AxisY.Reversed = True
                ' Any quadrant other than 1, 2 or 3 falls through to this case; Get_User_Defaults
                ' already limits the value to 1 to 4.
                Case Else
                    cChart.ChartArea.AxisX.Compass = CompassEnum.West
                    cChart.ChartArea.AxisY.Compass = CompassEnum.North
                    cChart.ChartArea.AxisX.Reversed = True
                    cChart.ChartArea.AxisY.Reversed = False
            End Select

        Else
            Select Case Quadrant(0)
                Case 1
                    cChart.ChartArea.AxisX.Compass = CompassEnum.South
                    cChart.ChartArea.AxisY.Compass = CompassEnum.West
                    cChart.ChartArea.AxisX.Reversed = False
                    cChart.ChartArea.AxisY.Reversed = False
                Case 2
                    cChart.ChartArea.AxisX.Compass = CompassEnum.South
                    cChart.ChartArea.AxisY.Compass = CompassEnum.East
                    cChart.ChartArea.AxisX.Reversed = True
                    cChart.ChartArea.AxisY.Reversed = False
                Case 3
                    cChart.ChartArea.AxisX.Compass = CompassEnum.North
                    cChart.ChartArea.AxisY.Compass = CompassEnum.East
                    cChart.ChartArea.AxisX.Reversed = True
                    cChart.ChartArea.AxisY.Reversed = True
                ' Quadrant 4 puts the X axis along the top and reverses the Y axis, so values such
                ' as depth increase downward from it.
                Case Else
                    cChart.ChartArea.AxisX.Compass = CompassEnum.North
                    cChart.ChartArea.AxisY.Compass = CompassEnum.West
                    cChart.ChartArea.AxisX.Reversed = False
                    cChart.ChartArea.AxisY.Reversed = True
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Set chart title.
    ''' </summary>
    Private Sub Set_Titles()
        Dim Hdr(1) As String
        Dim Ftr(1) As String
        Select Case ChartID
            Case 1 : Hdr(0) = "Stress Distribution" : Hdr(1) = cVariables.Get_Validated_Variable(kCalc_Method_XY1, 0, 0, 1) : Ftr(0) = "At T1 = " & cVariables.Get_Validated_Variable(kCalc_T1_Long, 0, 0, 1) : Ftr(1) = "At T2 = " & cVariables.Get_Validated_Variable(kCalc_T2_Long, 0, 0, 1)
            Case 2 : Hdr(0) = "Effective Stress Comparison" : Hdr(1) = cVariables.Get_Validated_Variable(kCalc_Stress_Comp_XY1, 0, 0, 1) : Ftr(0) = "At T1 = " & cVariables.Get_Validated_Variable(kCalc_T1_Long, 0, 0, 1) : Ftr(1) = "At T2 = " & cVariables.Get_Validated_Variable(kCalc_T2_Long, 0, 0, 1)
            Case 3 : Hdr(0) = "Total Stress" : Hdr(1) = cVariables.Get_Validated_Variable(kCalc_Group_XY1, 0, 0, 1) : Ftr(0) = "" : Ftr(1) = ""
            Case 4 : Hdr(0) = "Total Settlement" : Hdr(1) = cVariables.Get_Validated_Variable(kCalc_Method_XY1, 0, 0, 1) : Ftr(0) = "" : Ftr(1) = ""
            Case 5 : Hdr(0) = "Differential Settlement" : Hdr(1) = cVariables.Get_Validated_Variable(kCalc_Method, 0, 0, 1) : Ftr(0) = "" : Ftr(1) = ""
                ' For chart 5 the first two legend labels are replaced by the two point names, so
                ' the legend shows them instead of "1st Point" and "2nd Point".
                Labels(5, 0) = cVariables.Get_Validated_Variable(kCalc_XY1, 0, 0, 1)
                Labels(5, 1) = cVariables.Get_Validated_Variable(kCalc_XY2, 0, 0, 1)
            Case 6 : Hdr(0) = "Settlement Comparison" : Hdr(1) = cVariables.Get_Validated_Variable(kCalc_Settl_Comp_XY1, 0, 0, 1) : Ftr(0) = "" : Ftr(1) = ""
            Case 7 : Hdr(0) = "Layer Compression" : Hdr(1) = cVariables.Get_Validated_Variable(kCalc_Method_XY1, 0, 0, 1) : Ftr(0) = "" : Ftr(1) = ""
            Case 8 : Hdr(0) = "Time Related Settlement" : Hdr(1) = cVariables.Get_Validated_Variable(kCalc_Layer_Method_XY1, 0, 0, 1) : Ftr(0) = "" : Ftr(1) = ""
        End Select

        ' The header has up to three lines joined by line feeds: the chart name, a validated
        ' subtitle, and the project name from base variable kProj_Name when that is not empty.
        Dim Head As String = ""
        If Len(Hdr(0)) > 0 Then Head = Hdr(0)
        If Len(Hdr(1)) > 0 Then Head &= vbLf & Hdr(1)
        Dim ProjName As String = cVariables.Get_Base_Variable(kProj_Name, kGroup_Info, 0, 1)
        If Len(ProjName) > 0 Then Head &= vbLf & ProjName

        cChart.Header.Style.Font = New Font(FontName, 12, FontStyle.Bold)
        cChart.Header.Compass = CompassEnum.North
        cChart.Header.Text = Head
        If Len(Head) > 0 Then cChart.Header.Visible = True Else cChart.Header.Visible = False

        ' Only charts 1 and 2 set footer text (the two times, T1 and T2); for every other chart
        ' the footer is empty and is hidden.
        Dim Foot As String = ""
        If Len(Ftr(0)) > 0 Then Foot &= Ftr(0)
        If Len(Ftr(1)) > 0 Then Foot &= vbLf & Ftr(1)

        cChart.Footer.Style.Font = New Font(FontName, 9.75!, FontStyle.Bold)
        cChart.Footer.Compass = CompassEnum.South
        cChart.Footer.Text = Foot
        If Len(Foot) > 0 Then cChart.Footer.Visible = True Else cChart.Footer.Visible = False
    End Sub

    ''' <summary>
    ''' Set chart legends.
    ''' </summary>
    Public Sub Set_Legends()

        cChart.Legend.Style.Font = New Font(FontName, 9.75!, FontStyle.Regular)
        cChart.Legend.Compass = CompassEnum.South
        cChart.Legend.Visible = True

    End Sub

    ''' <summary>
    ''' Set chart XY axis titles.
    ''' </summary>
    Public Sub Set_Axis_Text()

        Dim XAxisText As String = ""
        Dim YAxisText As String = ""

        Select Case ChartID
            Case 1, 2, 3
                XAxisText = "Stress " & cVariables.Get_Units_Info(32, True)
                YAxisText = "Depth " & cVariables.Get_Units_Info(31, True)
                XScale_Text = "Stress "
                YScale_Text = "Depth "
            Case 4, 5, 6
                XAxisText = "Settlement " & cVariables.Get_Units_Info(36, True)
                YAxisText = "Depth " & cVariables.Get_Units_Info(31, True)
                XScale_Text = "Settlement "
                YScale_Text = "Depth "
            Case 7
                XAxisText = ""
                YAxisText = "Compression " & cVariables.Get_Units_Info(37, True)
                ' Chart 7 has no X axis title because its layer names already label that axis;
                ' "Layer " is still used as the prefix of its scale combo entries.
                XScale_Text = "Layer "
                YScale_Text = "Compression "
            Case 8
                ' Base variable kTime_Scale picks the time unit; any value other than "Days" or
                ' "Months" is shown as years.
                Select Case cVariables.Get_Base_Variable(kTime_Scale, kGroup_Settings, 0, 1)
                    Case "Days" : XAxisText = "Time (days)"
                    Case "Months" : XAxisText = "Time (months)"
                    Case Else : XAxisText = "Time (years)"
                End Select
                YAxisText = "Compression " & cVariables.Get_Units_Info(36, True)
                XScale_Text = "Time "
                YScale_Text = "Compression "
        End Select

        cChart.ChartArea.AxisX.Font = New Font(FontName, 12, FontStyle.Regular)
        cChart.ChartArea.AxisY.Font = New Font(FontName, 12, FontStyle.Regular)
        cChart.ChartArea.AxisX.Text = XAxisText
        cChart.ChartArea.AxisY.Text = YAxisText

    End Sub

    ''' <summary>
    ''' Set graphic display scale.
    ''' </summary>
    Public Sub Set_Axis_Scale()

        ' The entries are rebuilt on each call because their prefixes change with the chart type;
        ' 17 entries per combo match indexes 0 to 16 of the scaling tables.
        DropDownCombo(0).Items.Clear()
        DropDownCombo(1).Items.Clear()

        For D As Integer = 0 To 16
            DropDownCombo(0).Items.Add(XScale_Text & Scaling_Text(D))
            DropDownCombo(1).Items.Add(YScale_Text & Scaling_Text(D))
        Next

        Dim XAxis As Axis = cChart.ChartArea.AxisX
        Dim YAxis As Axis = cChart.ChartArea.AxisY

        Dim SX As Double = Scaling_Fact(X_Scale(ChartID))
        Dim SY As Double = Scaling_Fact(Y_Scale(ChartID))

        ' Turning automatic limits back on lets the axis follow the current data before its Min
        ' and Max are copied to the scroll bar.
        XAxis.AutoMin = True
        XAxis.AutoMax = True
        XAxis.AutoMinor = True
        XAxis.AutoMajor = True
        XAxis.GridMajor.Pattern = LinePatternEnum.Solid
        XAxis.GridMajor.Color = Color.DarkGray
        XAxis.GridMajor.Visible = True
        XAxis.ScrollBar.Alignment = StringAlignment.Near
        XAxis.ScrollBar.Buttons = AxisScrollBarButtonFlags.ScrollButtons
        XAxis.ScrollBar.Min = XAxis.Min
        XAxis.ScrollBar.Max = XAxis.Max
        ' The scroll bar gets the stored factor directly; for example "1:50" passes 0.02. The bar
        ' is shown for every factor except 1:1.
        XAxis.ScrollBar.Scale = SX
        If SX = 1 Then
            XAxis.ScrollBar.Visible = False
        Else
            XAxis.ScrollBar.Visible = True
        End If
        ' Setting SelectedIndex raises DropDownCombo_Changed. During a build Loading stops it; on
        ' a reset the index equals the stored value, so the handler changes nothing.
        DropDownCombo(0).SelectedIndex = X_Scale(ChartID)

        If ChartID = 7 Then
            XAxis.GridMajor.Visible = False
            XAxis.TickMinor = TickMarksEnum.None
        End If

        YAxis.AutoMin = True
        YAxis.AutoMax = True
        YAxis.AutoMinor = True
        YAxis.AutoMajor = True
        YAxis.GridMajor.Pattern = LinePatternEnum.Solid
        YAxis.GridMajor.Color = Color.DarkGray
        YAxis.GridMajor.Visible = True
        YAxis.ScrollBar.Alignment = StringAlignment.Near
        YAxis.ScrollBar.Buttons = AxisScrollBarButtonFlags.ScrollButtons
        YAxis.ScrollBar.Min = YAxis.Min
        YAxis.ScrollBar.Max = YAxis.Max
        YAxis.ScrollBar.Scale = SY
        If SY = 1 Then
            YAxis.ScrollBar.Visible = False
        Else
            YAxis.ScrollBar.Visible = True
        End If
        ' The compression axis of the layer chart starts at zero.
        If ChartID = 7 Then YAxis.Min = 0

        DropDownCombo(1).SelectedIndex = Y_Scale(ChartID)

    End Sub

    ''' <summary>
    ''' Set chart axis formats.
    ''' </summary>
    Public Sub Set_Axis_Format()

        ' The format shows thousands separators and at most two decimals: 12345.678 appears as
        ' "12,345.68" and 3 as "3".
        Dim F As String = "#,##0.##"
        Dim XAxis As Axis = cChart.ChartArea.AxisX
        Dim YAxis As Axis = cChart.ChartArea.AxisY

        Select Case ChartID
            Case 7
                ' Chart 7 labels the X axis with layer names (set in Set_Chart_Type), so no number
                ' format is applied to it.
                XAxis.AnnoMethod = AnnotationMethodEnum.ValueLabels
                XAxis.AnnoFormat = FormatEnum.NumericScientific
                YAxis.AnnoMethod = AnnotationMethodEnum.Values
                YAxis.AnnoFormat = FormatEnum.NumericGeneral
                YAxis.AnnoFormatString = F
            Case Else
                XAxis.AnnoMethod = AnnotationMethodEnum.Values
                XAxis.AnnoFormat = FormatEnum.NumericGeneral
                XAxis.AnnoFormatString = F
                YAxis.AnnoMethod = AnnotationMethodEnum.Values
                YAxis.AnnoFormat = FormatEnum.NumericGeneral
                YAxis.AnnoFormatString = F
        End Select

    End Sub

    ''' <summary>
    ''' Handles ToolStrip button clicks.
    ''' </summary>
    Private Sub Button_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim TSB As ToolStripButton = CType(sender, ToolStripButton)

        Select Case TSB.Name

            Case "Chart_Options"
                ' The options form receives a flat array: slot 0 is the chart number, 1 the title
                ' and 2 the quadrant; each series then takes a pair of slots, label and visible
                ' flag, from slot 3 on; slot 15 is the show-points flag.
                Dim Options(15) As String

                Options(0) = CStr(ChartID)
                Options(1) = Title(ChartID)
                Options(2) = CStr(Quadrant(0))

                Dim C As Integer = 2
                ' Six series fill slots 3 to 14, the most that fits before slot 15. A chart with
                ' three series fills slots 3 to 8 and leaves 9 to 14 empty.
                For S As Integer = 0 To (nSeries(ChartID) - 1)
                    C += 1 : Options(C) = Labels(ChartID, S)
                    C += 1 : Options(C) = CStr(Show_Series(ChartID, S))
                Next

                Options(15) = CStr(Show_Points(ChartID))

                ' A True result triggers a full rebuild, which reads the quadrant, series
                ' visibility and point flags from the base variables again through
                ' Get_User_Defaults.
                If frmChart_Options.Show_Chart_Options(Options) Then Refresh_Form(True)

            Case "Reset_Scaling"

                ' Resetting only changes the stored indexes and the axis scroll bars; the data and
                ' styling are not rebuilt.
                X_Scale(ChartID) = 0
                Y_Scale(ChartID) = 0

                Set_Axis_Scale()

        End Select

    End Sub

    ''' <summary>
    ''' Handles changed ToolStripComboBoxes (X & Y axis scaling).
    ''' </summary>
    Private Sub DropDownCombo_Changed(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Changes made while Build_Chart runs are ignored; the stored index is already applied by
        ' Set_Axis_Scale.
        If Loading = True Then Exit Sub

        Dim TSC As ToolStripComboBox
        Dim OldIndex As Integer
        Dim NewIndex As Integer

        TSC = CType(sender, ToolStripComboBox)

        Select Case TSC.Name
            Case "X-Axis"
                OldIndex = X_Scale(ChartID)
                ' The new index is stored per chart, so the next rebuild restores this scale
                ' through Set_Axis_Scale.
                X_Scale(ChartID) = TSC.SelectedIndex
                NewIndex = X_Scale(ChartID)
            Case "Y-Axis"
                OldIndex = Y_Scale(ChartID)
                Y_Scale(ChartID) = TSC.SelectedIndex
                NewIndex = Y_Scale(ChartID)
        End Select

        ' The scroll bar is touched only when the index really changed; for example picking "Depth
        ' 1:100" (index 10) sets the Y scale to 0.01 and shows its bar.
        If NewIndex <> OldIndex Then
            Dim S As Double = Scaling_Fact(NewIndex)
            Select Case TSC.Name
                Case "X-Axis"
                    cChart.ChartArea.AxisX.ScrollBar.Scale = S
                    If S = 1 Then
                        cChart.ChartArea.AxisX.ScrollBar.Visible = False
                    Else
                        cChart.ChartArea.AxisX.ScrollBar.Visible = True
                    End If
                Case "Y-Axis"
                    cChart.ChartArea.AxisY.ScrollBar.Scale = S
                    If S = 1 Then
                        cChart.ChartArea.AxisY.ScrollBar.Visible = False
                    Else
                        cChart.ChartArea.AxisY.ScrollBar.Visible = True
                    End If
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Print the chart to the default printer.
    ''' </summary>
    Friend Sub Print_Chart()

        Dim PrintDocument As New System.Drawing.Printing.PrintDocument
        Dim PageSettings As System.Drawing.Printing.PageSettings = PrintDocument.DefaultPageSettings

        PrintDocument.DocumentName = Title(ChartID)

        ' The saved printer settings give the printer name in slot 0, four margins in slots 1 to
        ' 4, and landscape as a Boolean string in slot 5.
        Dim Settings() As String = cPrinting.Get_Printer_Settings()
        PrintDocument.DefaultPageSettings.PrinterSettings.PrinterName = Settings(0)
        System.Windows.Forms.Application.DoEvents()

        PageSettings.Landscape = CBool(Settings(5))

        Dim PW As Integer = CInt(PageSettings.PrintableArea.Width)
        Dim PH As Integer = CInt(PageSettings.PrintableArea.Height)
        ' In landscape the printable width and height are swapped, so the chart rectangle is laid
        ' out across the long side.
        If PageSettings.Landscape = True Then
            PW = CInt(PageSettings.PrintableArea.Height)
            PH = CInt(PageSettings.PrintableArea.Width)
        End If

        Dim HX As Integer = CInt(PrintDocument.DefaultPageSettings.HardMarginX)
        Dim HY As Integer = CInt(PrintDocument.DefaultPageSettings.HardMarginY)

        Dim Margin(4) As Integer
        ' Margins are reduced by the printer's hard margins because the rectangle is measured from
        ' the printable origin; a saved left margin of 100 with a hard margin of 25 gives 75.
        Margin(1) = (CInt(Settings(1)) - HX)
        Margin(2) = (CInt(Settings(2)) - HX)
        Margin(3) = (CInt(Settings(3)) - HY)
        Margin(4) = (CInt(Settings(4)) - HY)

        Dim CR As New Rectangle
        CR.X = Margin(1)
        CR.Y = Margin(3)
        ' With a printable width of 800 and side margins of 75, the chart is 650 wide; a negative
        ' result, when the margins are larger than the page, falls back to 100.
        CR.Width = PW - Margin(1) - Margin(2)
        CR.Height = PH - Margin(3) - Margin(4)
        If CR.Width < 0 Then CR.Width = 100
        If CR.Height < 0 Then CR.Height = 100

        ' Scroll bars are shown only when the scale index is above 0, so only those are hidden for
        ' printing and shown again afterwards.
        If X_Scale(ChartID) > 0 Then cChart.ChartArea.AxisX.ScrollBar.Visible = False
        If Y_Scale(ChartID) > 0 Then cChart.ChartArea.AxisY.ScrollBar.Visible = False

        ' No print dialog is shown; the chart is scaled to fit the rectangle with the prepared
        ' page settings.
        cChart.PrintDialogUsage = False
        cChart.PrintChart(PrintScaleEnum.ScaleToFit, CR, PageSettings)

        If X_Scale(ChartID) > 0 Then cChart.ChartArea.AxisX.ScrollBar.Visible = True
        If Y_Scale(ChartID) > 0 Then cChart.ChartArea.AxisY.ScrollBar.Visible = True

        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Exports the chart.
    ''' </summary>
    Friend Sub Export_Chart(ByVal Filepath As String)

        ' Visible scroll bars are hidden for the capture in the same way as for printing, and
        ' shown again after the image is saved.
        If X_Scale(ChartID) > 0 Then cChart.ChartArea.AxisX.ScrollBar.Visible = False
        If Y_Scale(ChartID) > 0 Then cChart.ChartArea.AxisY.ScrollBar.Visible = False

        ' The image is always written as a bitmap, whatever extension Filepath has.
        cChart.SaveImage(Filepath, Drawing.Imaging.ImageFormat.Bmp)

        If X_Scale(ChartID) > 0 Then cChart.ChartArea.AxisX.ScrollBar.Visible = True
        If Y_Scale(ChartID) > 0 Then cChart.ChartArea.AxisY.ScrollBar.Visible = True

        Play_Sound_File("Done")

    End Sub

    ''' <summary>
    ''' Update print label in menu.
    ''' </summary>
    Private Sub frmChart_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        ' Points the shared print info at this form and its title, so the main menu's print
        ' command and toolbar button act on the chart that was activated last.
        PrintInfo.Form = Me.Name
        PrintInfo.Topic = Title(ChartID)
        Dim MenuText As String = "Print Chart: " & PrintInfo.Topic & "..."
        cMainMenu.Modify_Menu_Item(mnuPrint, MenuText, True, True, False)
        cToolbar.Modify_Toolbar_Button(btnPrint, MenuText, 0, True, True, False)
        cMainMenu.Modify_Menu_Item(mnuExport_Chart, "", True, True, False)

    End Sub

    ''' <summary>
    ''' Overrides default form closing method (just do not 'Unload' form).
    ''' </summary>
    Private Sub frmChart_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' A user close only hides the form, so the instance and its per-chart scale choices are
        ' kept for reuse; other close reasons, such as the parent MDI form closing, let it close
        ' normally.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

End Class
