' Stand-in for the ComponentOne 2D chart (C1.Win.C1Chart) object model that frmChart drives:
' chart area, axes with their scroll bars, chart group with its series, header, footer, legend and
' the enums. Only stores the settings; C1Chart.vb turns them into a ZedGraph pane and draws it.
Imports System.Drawing

Namespace C1.Win.C1Chart

#Region "Enums"

    ''' <summary>
    ''' Only three shapes are declared here, so settings that the ComponentOne enum allows, such as
    ''' Tri, Diamond, Star or Cross, cannot be given to this stub.
    ''' </summary>
    Public Enum SymbolShapeEnum
        None = 0
        Dot = 1
        Box = 2
    End Enum

    ''' <summary>
    ''' Only XYPlot and Bar are declared, while the ComponentOne enum also has other chart types
    ''' such as Pie and Area, so those types cannot be requested through this stub.
    ''' </summary>
    Public Enum Chart2DTypeEnum
        XYPlot = 0
        Bar = 3
    End Enum

    Public Enum CompassEnum
        North = 0
        South = 1
        East = 2
        West = 3
    End Enum

    Public Enum AnnotationMethodEnum
        Values = 0
        ValueLabels = 1
    End Enum

    Public Enum FormatEnum
        NumericGeneral = 0
        NumericScientific = 2
        NumericManual = 4
    End Enum

    Public Enum LinePatternEnum
        None = 0
        Solid = 1
    End Enum

    Public Enum TickMarksEnum
        None = 0
        Outside = 2
    End Enum

    Public Enum SeriesDisplayEnum
        Show = 0
        Exclude = 3
    End Enum

    <Flags()>
    Public Enum AxisScrollBarButtonFlags
        NoButtons = 0
        ScrollButtons = 1
        ScaleButton = 2
    End Enum

    Public Enum PrintScaleEnum
        ScaleToFit = 0
    End Enum

#End Region

#Region "Styles, titles and legend"

    Public Class ChartStyle
        Public Font As Font
    End Class

    Public Class LineStyle
        Public Thickness As Integer = 1
        Public Color As Color = Color.Black
    End Class

    Public Class SymbolStyle
        Public Shape As SymbolShapeEnum = SymbolShapeEnum.Box
        Public Color As Color = Color.Black
        Public Size As Integer = 5
    End Class

    Public Class GridStyle
        Public Pattern As LinePatternEnum = LinePatternEnum.Solid
        Public Color As Color = Color.DarkGray
        Public Visible As Boolean = False
    End Class

    ''' <summary>
    ''' Header and footer: text (lines joined with vbLf) shown centred at the Compass side.
    ''' </summary>
    Public Class Title
        Public ReadOnly Style As New ChartStyle
        Public Compass As CompassEnum
        Public Text As String = ""
        Public Visible As Boolean = False
        Friend Sub New(ByVal C As CompassEnum)
            Compass = C
        End Sub
    End Class

    Public Class Legend
        Public ReadOnly Style As New ChartStyle
        Public Compass As CompassEnum = CompassEnum.East
        Public Visible As Boolean = False
    End Class

#End Region

#Region "Data"

    ''' <summary>
    ''' One array of a series (X or Y). Missing values are Double.NaN; they break the line.
    ''' </summary>
    Public Class ChartDataArray
        Private Values As Double() = New Double() {}

        ''' <summary>
        ''' Copies any one-dimensional array of numbers (Double, Single, Integer ...) into the series.
        ''' Entries that are Nothing, empty or not numbers become holes.
        ''' </summary>
        Public Sub CopyDataIn(ByVal Data As Object)
            Dim A As Array = TryCast(Data, Array)
            If A Is Nothing Then Values = New Double() {} : Exit Sub
            Dim V(A.Length - 1) As Double
            Dim i As Integer = 0
            For Each O As Object In A
                V(i) = Double.NaN
                If O IsNot Nothing AndAlso Not TypeOf O Is String Then
                    V(i) = Convert.ToDouble(O)
                ElseIf O IsNot Nothing Then
                    Double.TryParse(CStr(O), V(i))
                End If
                i += 1
            Next
            Values = V
        End Sub

        Public ReadOnly Property Length As Integer
            Get
                Return Values.Length
            End Get
        End Property

        Default Public Property Item(ByVal Index As Integer) As Double
            Get
                Return Values(Index)
            End Get
            Set(ByVal value As Double)
                If Index >= Values.Length Then ReDim Preserve Values(Index)
                Values(Index) = value
            End Set
        End Property
    End Class

    Public Class ChartDataSeries
        Public Label As String = ""
        Public ReadOnly LineStyle As New LineStyle
        Public ReadOnly SymbolStyle As New SymbolStyle
        Public Display As SeriesDisplayEnum = SeriesDisplayEnum.Show
        Public ReadOnly X As New ChartDataArray
        Public ReadOnly Y As New ChartDataArray
    End Class

    Public Class ChartDataSeriesCollection
        Friend ReadOnly List As New List(Of ChartDataSeries)

        Public Function AddNewSeries() As ChartDataSeries
            Dim S As New ChartDataSeries
            List.Add(S)
            Return S
        End Function

        Public Sub Clear()
            List.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As ChartDataSeries
            Get
                Return List(Index)
            End Get
        End Property
    End Class

    Public Class ChartData
        Public ReadOnly SeriesList As New ChartDataSeriesCollection
    End Class

    Public Class ChartGroup
        Public ChartType As Chart2DTypeEnum = Chart2DTypeEnum.XYPlot
        Public Stacked As Boolean = False
        Public ReadOnly ChartData As New ChartData
    End Class

    Public Class ChartGroups
        Friend ReadOnly Groups As ChartGroup() = {New ChartGroup, New ChartGroup}
        Default Public ReadOnly Property Item(ByVal Index As Integer) As ChartGroup
            Get
                Return Groups(Index)
            End Get
        End Property
    End Class

#End Region

#Region "Chart area and axes"

    Public Class PlotArea
        Public Boxed As Boolean = False
    End Class

    Public Class ChartArea
        Public ReadOnly PlotArea As New PlotArea
        Public Inverted As Boolean = False
        Public ReadOnly AxisX As Axis
        Public ReadOnly AxisY As Axis
        Friend Sub New(ByVal Owner As C1Chart)
            AxisX = New Axis(Owner, True)
            AxisY = New Axis(Owner, False)
        End Sub
    End Class

    Public Class ValueLabelsCollection
        Friend ReadOnly Labels As New SortedList(Of Double, String)
        Public Sub Add(ByVal Value As Double, ByVal Text As String)
            Labels(Value) = Text
        End Sub
        Public Sub Clear()
            Labels.Clear()
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return Labels.Count
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The scroll bar of an axis: the axis shows the window Scale * (Max - Min) of the range
    ''' Min..Max, starting at the thumb position. Hiding the bar keeps the window.
    ''' </summary>
    Public Class AxisScrollBar
        Private ReadOnly Owner As C1Chart
        Private _Min As Double = 0, _Max As Double = 1, _Scale As Double = 1, _Visible As Boolean = False
        Public Alignment As StringAlignment = StringAlignment.Center
        Public Buttons As AxisScrollBarButtonFlags = AxisScrollBarButtonFlags.ScrollButtons
        ''' <summary>Thumb position, 0 (Min end) to 1 (Max end).</summary>
        Friend Position As Double = 0

        Friend Sub New(ByVal Owner As C1Chart)
            Me.Owner = Owner
        End Sub

        Public Property Min As Double
            Get
                Return _Min
            End Get
            Set(ByVal value As Double)
                _Min = value : Owner.Changed()
            End Set
        End Property

        Public Property Max As Double
            Get
                Return _Max
            End Get
            Set(ByVal value As Double)
                _Max = value : Owner.Changed()
            End Set
        End Property

        Public Property Scale As Double
            Get
                Return _Scale
            End Get
            Set(ByVal value As Double)
                _Scale = Math.Max(Math.Min(value, 1), 0.0001) : Owner.Changed()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _Visible
            End Get
            Set(ByVal value As Boolean)
                _Visible = value : Owner.Changed()
            End Set
        End Property
    End Class

    Public Class Axis
        Private ReadOnly Owner As C1Chart
        Friend ReadOnly IsX As Boolean
        Private _Min As Double = 0, _Max As Double = 1
        Public Compass As CompassEnum
        Public Reversed As Boolean = False
        Public Font As Font
        Public Text As String = ""
        Public AnnoMethod As AnnotationMethodEnum = AnnotationMethodEnum.Values
        Public ReadOnly ValueLabels As New ValueLabelsCollection
        Public AnnoFormat As FormatEnum = FormatEnum.NumericGeneral
        Public AnnoFormatString As String = ""
        Public AutoMin As Boolean = True
        Public AutoMax As Boolean = True
        Public AutoMinor As Boolean = True
        Public AutoMajor As Boolean = True
        Public ReadOnly GridMajor As New GridStyle
        Public TickMinor As TickMarksEnum = TickMarksEnum.Outside
        Public ReadOnly ScrollBar As AxisScrollBar

        Friend Sub New(ByVal Owner As C1Chart, ByVal IsX As Boolean)
            Me.Owner = Owner : Me.IsX = IsX
            Compass = If(IsX, CompassEnum.South, CompassEnum.West)
            ScrollBar = New AxisScrollBar(Owner)
        End Sub

        ''' <summary>
        ''' With AutoMin the value is worked out from the current data (series shown only).
        ''' Setting it fixes the minimum.
        ''' </summary>
        Public Property Min As Double
            Get
                If AutoMin Then Return Owner.Auto_Range(Me)(0)
                Return _Min
            End Get
            Set(ByVal value As Double)
                _Min = value : AutoMin = False : Owner.Changed()
            End Set
        End Property

        Public Property Max As Double
            Get
                If AutoMax Then Return Owner.Auto_Range(Me)(1)
                Return _Max
            End Get
            Set(ByVal value As Double)
                _Max = value : AutoMax = False : Owner.Changed()
            End Set
        End Property
    End Class

#End Region

End Namespace
