' Stand-in for the ComponentOne 2D chart control (C1.Win.C1Chart.C1Chart) on frmChart. The chart
' model (Model.vb) is turned into a ZedGraph GraphPane on every paint, and ZedGraph does the
' layout and drawing; axis scroll bars are child scroll bars that move the window of a zoomed axis.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports ZedGraph

Namespace C1.Win.C1Chart

    Public Class C1Chart
        Inherits Control
        Implements ISupportInitialize

        Private _BorderStyle As BorderStyle = BorderStyle.None
        ''' <summary>Design-time state; stored only, since Build_Chart resets the chart first.</summary>
        Public Property PropBag As String
        Public Property PrintDialogUsage As Boolean = True
        Public ReadOnly Property ChartArea As ChartArea
        Public ReadOnly Property ChartGroups As ChartGroups
        Public ReadOnly Property Header As Title
        Public ReadOnly Property Footer As Title
        Public ReadOnly Property Legend As Legend

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            Controls.Add(HBar) : Controls.Add(VBar)
            Reset()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public Property BorderStyle As BorderStyle
            Get
                Return _BorderStyle
            End Get
            Set(ByVal value As BorderStyle)
                _BorderStyle = value : Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Back to the defaults: no series, axes automatic and unzoomed, no titles or legend.
        ''' </summary>
        Public Sub Reset()
            _ChartArea = New ChartArea(Me)
            _ChartGroups = New ChartGroups
            _Header = New Title(CompassEnum.North)
            _Footer = New Title(CompassEnum.South)
            _Legend = New Legend
            Changed()
        End Sub

        Friend Sub Changed()
            If _ChartArea Is Nothing Then Exit Sub
            Layout_Bars()
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Changed()
        End Sub

#Region "Axis scroll bars"

        Private WithEvents HBar As New HScrollBar With {.Visible = False}
        Private WithEvents VBar As New VScrollBar With {.Visible = False}
        ' Number of thumb positions of a widget.
        Private Const Steps As Integer = 1000

        ''' <summary>
        ''' The axis drawn across (first) and up (second): the X axis unless Inverted.
        ''' </summary>
        Private Function Screen_Axes() As Axis()
            If _ChartArea.Inverted Then Return New Axis() {_ChartArea.AxisY, _ChartArea.AxisX}
            Return New Axis() {_ChartArea.AxisX, _ChartArea.AxisY}
        End Function

        Private Function Bar_Shown(ByVal A As Axis) As Boolean
            Return A.ScrollBar.Visible AndAlso A.ScrollBar.Scale < 1
        End Function

        ''' <summary>
        ''' Shows a widget for each axis whose scroll bar is visible and zoomed: across the bottom for
        ''' the horizontal axis, down the right for the vertical one.
        ''' </summary>
        Private Sub Layout_Bars()
            Dim A As Axis() = Screen_Axes()
            Dim SH As Boolean = Bar_Shown(A(0)), SV As Boolean = Bar_Shown(A(1))
            HBar.SetBounds(0, Height - HBar.Height, Math.Max(1, Width - If(SV, VBar.Width, 0)), HBar.Height)
            VBar.SetBounds(Width - VBar.Width, 0, VBar.Width, Math.Max(1, Height - If(SH, HBar.Height, 0)))
            Set_Bar(HBar, A(0), SH, Not A(0).Reversed)
            Set_Bar(VBar, A(1), SV, A(1).Reversed)
        End Sub

        ''' <summary>
        ''' Forward is True when moving the thumb right or down moves toward the scroll bar's Max.
        ''' </summary>
        Private Sub Set_Bar(ByVal B As ScrollBar, ByVal A As Axis, ByVal Show As Boolean, ByVal Forward As Boolean)
            B.Tag = New Object() {A, Forward}
            ' The range first: Mono cuts a LargeChange beyond the present range down to it.
            Dim Page As Integer = Math.Max(1, CInt(A.ScrollBar.Scale * Steps))
            B.Minimum = 0
            B.Maximum = Steps + Page - 1
            B.LargeChange = Page
            B.SmallChange = Math.Max(1, Page \ 10)
            B.Value = CInt(If(Forward, A.ScrollBar.Position, 1 - A.ScrollBar.Position) * Steps)
            B.Visible = Show
        End Sub

        Private Sub Bar_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles HBar.Scroll, VBar.Scroll
            Dim T As Object() = CType(CType(sender, ScrollBar).Tag, Object())
            Dim P As Double = e.NewValue / Steps
            CType(T(0), Axis).ScrollBar.Position = If(CBool(T(1)), P, 1 - P)
            Invalidate()
        End Sub

#End Region

#Region "Pane"

        ''' <summary>
        ''' ZedGraph draws unscaled fonts in world units (pixels), so point sizes are converted.
        ''' </summary>
        Private Function Font_Spec(ByVal F As Font, Optional ByVal Bold As Boolean = False) As FontSpec
            If F Is Nothing Then F = Me.Font
            Dim S As New FontSpec(F.FontFamily.Name, F.SizeInPoints * 96 / 72, Color.Black, F.Bold Or Bold, F.Italic, F.Underline)
            S.Border.IsVisible = False
            S.Fill.IsVisible = False
            Return S
        End Function

        ''' <summary>
        ''' The ZedGraph axis on the side named by the chart axis's Compass; a side that does not fit
        ''' the axis direction (across or up) gives the usual side.
        ''' </summary>
        Private Function Zed_Axis(ByVal P As GraphPane, ByVal A As Axis) As ZedGraph.Axis
            If A.IsX <> _ChartArea.Inverted Then Return If(A.Compass = CompassEnum.North, CType(P.X2Axis, ZedGraph.Axis), P.XAxis)
            Return If(A.Compass = CompassEnum.East, CType(P.Y2Axis, ZedGraph.Axis), P.YAxis)
        End Function

        ''' <summary>
        ''' Builds the ZedGraph pane for the rectangle R from the chart model. With Window, a zoomed
        ''' axis shows only its scroll bar window.
        ''' </summary>
        Private Function Build_Pane(ByVal R As RectangleF, ByVal Window As Boolean, Optional ByVal Factor As Single = 1) As GraphPane
            Dim P As New GraphPane(R, "", "", "")
            ' Fonts, pens, symbols and margins are given in screen pixels and scaled by Factor:
            ' ZedGraph's scale factor is its pane length (as it measures it) over BaseDimension * 72.
            Dim Length As Single = R.Width
            If R.Width / R.Height > 1.5 Then Length = R.Height * 1.5F
            If R.Width / R.Height < 1 / 1.5 Then Length = R.Width * 1.5F
            P.IsFontsScaled = True
            P.IsPenWidthScaled = True
            P.BaseDimension = Length / Factor / 72
            P.Fill = New Fill(BackColor)
            P.Border.IsVisible = False
            P.Margin.Right = 20
            P.Chart.Fill = New Fill(BackColor)
            P.Chart.Border.IsVisible = _ChartArea.PlotArea.Boxed
            P.Title.IsVisible = _Header.Visible AndAlso Len(_Header.Text) > 0
            P.Title.Text = _Header.Text
            P.Title.FontSpec = Font_Spec(_Header.Style.Font, True)
            P.Legend.IsVisible = _Legend.Visible
            P.Legend.FontSpec = Font_Spec(_Legend.Style.Font)
            P.Legend.Border.IsVisible = False
            P.Legend.Fill.IsVisible = False
            Select Case _Legend.Compass
                Case CompassEnum.North : P.Legend.Position = LegendPos.Top
                Case CompassEnum.South : P.Legend.Position = LegendPos.Bottom
                Case CompassEnum.West : P.Legend.Position = LegendPos.Left
                Case Else : P.Legend.Position = LegendPos.Right
            End Select
            If _Footer.Visible AndAlso Len(_Footer.Text) > 0 Then
                ' The footer sits below everything, in a bottom margin made tall enough for it.
                Dim T As New TextObj(_Footer.Text, 0.5, 1, CoordType.PaneFraction, AlignH.Center, AlignV.Bottom)
                T.FontSpec = Font_Spec(_Footer.Style.Font, True)
                T.Location.Y = (R.Height - 4 * Factor) / R.Height
                P.GraphObjList.Add(T)
                Using B As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(B), F As Font = New Font(T.FontSpec.Family, T.FontSpec.Size, FontStyle.Bold, GraphicsUnit.Pixel)
                    P.Margin.Bottom += g.MeasureString(_Footer.Text, F).Height + 4
                End Using
            End If

            ' Axes: hide all four, then set up the two in use.
            For Each Z As ZedGraph.Axis In New ZedGraph.Axis() {P.XAxis, P.X2Axis, P.YAxis, P.Y2Axis}
                Z.IsVisible = False
            Next
            Dim ZX As ZedGraph.Axis = Zed_Axis(P, _ChartArea.AxisX), ZY As ZedGraph.Axis = Zed_Axis(P, _ChartArea.AxisY)
            Set_Axis(ZX, _ChartArea.AxisX, Window)
            Set_Axis(ZY, _ChartArea.AxisY, Window)
            Dim ZH As ZedGraph.Axis = If(_ChartArea.Inverted, ZY, ZX), ZV As ZedGraph.Axis = If(_ChartArea.Inverted, ZX, ZY)

            ' Series: excluded ones are neither drawn, counted in the range nor listed.
            Dim Grp As ChartGroup = _ChartGroups(0)
            Dim IsBar As Boolean = (Grp.ChartType = Chart2DTypeEnum.Bar)
            P.BarSettings.Type = If(Grp.Stacked, BarType.Stack, BarType.Cluster)
            If _ChartArea.Inverted Then
                P.BarSettings.Base = If(TypeOf ZV Is Y2Axis, BarBase.Y2, BarBase.Y)
            Else
                P.BarSettings.Base = If(TypeOf ZH Is X2Axis, BarBase.X2, BarBase.X)
            End If
            For Each S As ChartDataSeries In Grp.ChartData.SeriesList.List
                If S.Display = SeriesDisplayEnum.Exclude Then Continue For
                Dim L As New PointPairList
                For i As Integer = 0 To Math.Min(S.X.Length, S.Y.Length) - 1
                    If _ChartArea.Inverted Then L.Add(S.Y(i), S.X(i)) Else L.Add(S.X(i), S.Y(i))
                Next
                Dim C As CurveItem
                If IsBar Then
                    Dim BI As BarItem = P.AddBar(S.Label, L, S.LineStyle.Color)
                    BI.Bar.Fill = New Fill(S.LineStyle.Color)
                    C = BI
                Else
                    Dim Shape As SymbolType = SymbolType.None
                    If S.SymbolStyle.Shape = SymbolShapeEnum.Box Then Shape = SymbolType.Square
                    If S.SymbolStyle.Shape = SymbolShapeEnum.Dot Then Shape = SymbolType.Circle
                    Dim LI As LineItem = P.AddCurve(S.Label, L, S.LineStyle.Color, Shape)
                    LI.Line.Width = S.LineStyle.Thickness
                    LI.Symbol.Size = S.SymbolStyle.Size
                    LI.Symbol.Fill = New Fill(S.SymbolStyle.Color)
                    LI.Symbol.Border.Color = S.SymbolStyle.Color
                    C = LI
                End If
                C.IsX2Axis = TypeOf ZH Is X2Axis
                C.IsY2Axis = TypeOf ZV Is Y2Axis
            Next
            Return P
        End Function

        Private Sub Set_Axis(ByVal Z As ZedGraph.Axis, ByVal A As Axis, ByVal Window As Boolean)
            Z.IsVisible = True
            Z.Title.Text = A.Text
            Z.Title.IsVisible = Len(A.Text) > 0
            ' Each side keeps ZedGraph's text angles for it (the top and right axes turn their text).
            Dim TA As Single = Z.Title.FontSpec.Angle, SA As Single = Z.Scale.FontSpec.Angle
            Z.Title.FontSpec = Font_Spec(A.Font) : Z.Title.FontSpec.Angle = TA
            Z.Scale.FontSpec = Font_Spec(A.Font) : Z.Scale.FontSpec.Angle = SA
            Z.Scale.IsReverse = A.Reversed
            Z.Scale.MagAuto = False
            Z.Scale.Mag = 0
            Z.MajorTic.IsOpposite = False
            Z.MinorTic.IsOpposite = False
            Z.MinorTic.IsAllTics = (A.TickMinor <> TickMarksEnum.None)
            Z.MajorGrid.IsVisible = A.GridMajor.Visible AndAlso A.GridMajor.Pattern <> LinePatternEnum.None
            Z.MajorGrid.Color = A.GridMajor.Color
            Z.MajorGrid.DashOff = 0
            Z.MajorGrid.IsZeroLine = False
            Z.Scale.MinAuto = A.AutoMin
            Z.Scale.MaxAuto = A.AutoMax
            If Not A.AutoMin Then Z.Scale.Min = A.Min
            If Not A.AutoMax Then Z.Scale.Max = A.Max
            Dim SB As AxisScrollBar = A.ScrollBar
            If Window AndAlso SB.Scale < 1 AndAlso SB.Max > SB.Min Then
                Dim W As Double = SB.Scale * (SB.Max - SB.Min)
                Z.Scale.Min = SB.Min + SB.Position * (SB.Max - SB.Min - W)
                Z.Scale.Max = Z.Scale.Min + W
                Z.Scale.MinAuto = False : Z.Scale.MaxAuto = False
            End If
            If A.AnnoMethod = AnnotationMethodEnum.ValueLabels Then
                ' Only the value labels are written, at their values; ticks go one unit apart.
                Dim VL As SortedList(Of Double, String) = A.ValueLabels.Labels
                Z.Scale.MajorStepAuto = False
                Z.Scale.MajorStep = 1
                If VL.Count > 0 Then Z.Scale.BaseTic = VL.Keys(0)
                AddHandler Z.ScaleFormatEvent, Function(Pane As GraphPane, Ax As ZedGraph.Axis, V As Double, Index As Integer)
                                         For Each K As KeyValuePair(Of Double, String) In VL
                                             If Math.Abs(K.Key - V) < 0.000001 Then Return K.Value
                                         Next
                                         Return ""
                                     End Function
            ElseIf Len(A.AnnoFormatString) > 0 Then
                ' frmChart sets its format string with NumericGeneral; it is applied either way.
                Z.Scale.Format = A.AnnoFormatString
            ElseIf A.AnnoFormat = FormatEnum.NumericScientific Then
                Z.Scale.Format = "0.##E+0"
            End If
        End Sub

        ''' <summary>
        ''' The automatic range of an axis, worked out by ZedGraph from the series shown.
        ''' </summary>
        Friend Function Auto_Range(ByVal A As Axis) As Double()
            Dim P As GraphPane = Build_Pane(Pane_Rect(False), False)
            Using B As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(B)
                P.AxisChange(g)
            End Using
            Dim Z As ZedGraph.Axis = Zed_Axis(P, A)
            Return New Double() {Z.Scale.Min, Z.Scale.Max}
        End Function

        ''' <summary>
        ''' The control area less the strips taken by visible scroll bars.
        ''' </summary>
        Private Function Pane_Rect(ByVal Bars As Boolean) As RectangleF
            Dim W As Integer = Math.Max(Width, 10), H As Integer = Math.Max(Height, 10)
            If Bars AndAlso VBar.Visible Then W -= VBar.Width
            If Bars AndAlso HBar.Visible Then H -= HBar.Height
            Return New RectangleF(1, 1, W - 2, H - 2)
        End Function

        ''' <summary>
        ''' Draws the chart in control pixels times Factor (leaving room for the scroll bars when
        ''' Bars is True). No transform is used: Mono clips ZedGraph's turned axes wrongly under one.
        ''' </summary>
        Private Sub Render(ByVal g As Graphics, ByVal Bars As Boolean, Optional ByVal Factor As Integer = 1)
            Using B As New SolidBrush(BackColor)
                g.FillRectangle(B, 0, 0, Width * Factor, Height * Factor)
            End Using
            Dim R As RectangleF = Pane_Rect(Bars)
            Dim P As GraphPane = Build_Pane(New RectangleF(R.X * Factor, R.Y * Factor, R.Width * Factor, R.Height * Factor), True, Factor)
            P.AxisChange(g)
            P.Draw(g)
            If _BorderStyle <> BorderStyle.None Then
                Using Pen As New Pen(Color.Black, Factor)
                    g.DrawRectangle(Pen, Factor / 2.0F, Factor / 2.0F, Width * Factor - Factor, Height * Factor - Factor)
                End Using
            End If
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Render(e.Graphics, True)
            MyBase.OnPaint(e)
        End Sub

#End Region

#Region "Output"

        ''' <summary>
        ''' Writes the chart as drawn on screen, at the control's size, without scroll bars.
        ''' </summary>
        Public Sub SaveImage(ByVal FileName As String, ByVal Format As ImageFormat)
            Using B As Bitmap = Render_Bitmap(1)
                B.Save(FileName, Format)
            End Using
        End Sub

        ''' <summary>
        ''' The chart without scroll bars in a bitmap of Factor times the control's size.
        ''' </summary>
        Private Function Render_Bitmap(ByVal Factor As Integer) As Bitmap
            Dim B As New Bitmap(Math.Max(Width, 1) * Factor, Math.Max(Height, 1) * Factor)
            Using g As Graphics = Graphics.FromImage(B)
                Render(g, False, Factor)
            End Using
            Return B
        End Function

        ''' <summary>
        ''' Prints one page: the chart scaled with its aspect ratio kept into Bounds (hundredths of
        ''' an inch from the printable origin), with the given page settings.
        ''' </summary>
        Public Sub PrintChart(ByVal Scale As PrintScaleEnum, ByVal Bounds As Rectangle, ByVal PageSettings As PageSettings)
            If PageSettings.PrintableArea.Width <= 0 OrElse PageSettings.PrintableArea.Height <= 0 Then
                ' Mono reports no printable area, so a rectangle measured from it is no size at all:
                ' the chart then fills the paper inside margins equal to the rectangle's offsets.
                Dim PW As Integer = If(PageSettings.Landscape, PageSettings.PaperSize.Height, PageSettings.PaperSize.Width)
                Dim PH As Integer = If(PageSettings.Landscape, PageSettings.PaperSize.Width, PageSettings.PaperSize.Height)
                Bounds = New Rectangle(Bounds.X, Bounds.Y, Math.Max(PW - 2 * Bounds.X, 100), Math.Max(PH - 2 * Bounds.Y, 100))
            End If
            Using D As New PrintDocument
                D.PrinterSettings = PageSettings.PrinterSettings
                D.DefaultPageSettings = PageSettings
                ' The chart is drawn into a bitmap at three times the screen size (Mono's printer
                ' graphics measure text differently from its drawing), then scaled into Bounds.
                AddHandler D.PrintPage, Sub(sender As Object, e As PrintPageEventArgs)
                                            Using B As Bitmap = Render_Bitmap(3)
                                                Dim F As Double = Math.Min(Bounds.Width / B.Width, Bounds.Height / B.Height)
                                                e.Graphics.DrawImage(B, New RectangleF(Bounds.X, Bounds.Y, CSng(B.Width * F), CSng(B.Height * F)))
                                            End Using
                                            e.HasMorePages = False
                                        End Sub
                If PrintDialogUsage Then
                    Using Dlg As New PrintDialog With {.Document = D}
                        If Dlg.ShowDialog() <> DialogResult.OK Then Exit Sub
                    End Using
                End If
                D.Print()
            End Using
        End Sub

#End Region

    End Class

End Namespace
