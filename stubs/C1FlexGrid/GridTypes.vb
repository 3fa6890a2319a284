' Stands in for ComponentOne's C1FlexGrid (C1.Win.C1FlexGrid): enums, styles, ranges, event
' arguments and the small helper objects that the grid hands out. Only the members that
' frmTreeGrid, frmInput and frmOutput use are here.
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1FlexGrid.Util.BaseControls

    ''' <summary>Look of the control's outer border.</summary>
    Public Enum BorderStyleEnum
        None = 0
        FixedSingle = 1
        Fixed3D = 2
        Light3D = 3
    End Enum

End Namespace

Namespace C1.Win.C1FlexGrid

#Region "Enums"

    Public Enum AllowMergingEnum
        None = 0
        Custom = 7
    End Enum

    Public Enum AllowResizingEnum
        None = 0
        Both = 3
    End Enum

    Public Enum AllowSortingEnum
        None = 0
        Free = 1
    End Enum

    Public Enum BorderDirEnum
        Both = 0
        Horizontal = 1
        Vertical = 2
    End Enum

    <Flags> Public Enum DrawCellFlags
        Background = 1
        Border = 2
        Content = 4
        All = 7
    End Enum

    Public Enum DrawModeEnum
        Normal = 0
        OwnerDraw = 1
    End Enum

    ''' <summary>Editing options. The stand-in never cycles or auto-searches; the value only round-trips.</summary>
    <Flags> Public Enum EditFlags
        None = 0
        AutoSearch = 1
        CycleOnDoubleClick = 2
    End Enum

    <Flags> Public Enum FileFlags
        None = 0
        IncludeFixedCells = 1
        AsDisplayed = 2
        VisibleOnly = 4
        IncludeMergedRanges = 8
    End Enum

    Public Enum FileFormatEnum
        TextComma = 0
        TextTab = 1
    End Enum

    Public Enum FocusRectEnum
        None = 0
        Light = 1
    End Enum

    Public Enum HighLightEnum
        Never = 0
        Always = 1
        WithFocus = 2
    End Enum

    Public Enum KeyActionEnum
        None = 0
    End Enum

    Public Enum NodeMoveEnum
        Up = 2
        Down = 3
    End Enum

    Public Enum NodeTypeEnum
        LastChild = 2
        LastSibling = 4
    End Enum

    ''' <summary>65 (used by frmInput) = FitToPageWidth + ExtendLastCol.</summary>
    <Flags> Public Enum PrintGridFlags
        ActualSize = 0
        FitToPageWidth = 1
        ''' <summary>The last printed column fills the rest of the page width.</summary>
        ExtendLastCol = 64
    End Enum

    <Flags> Public Enum ScrollFlags
        None = 0
        DelayedScroll = 1
    End Enum

    Public Enum SelectionModeEnum
        [Default] = 0
        Cell = 1
    End Enum

    Public Enum TextAlignEnum
        LeftCenter = 1
        CenterCenter = 4
        GeneralCenter = 10
    End Enum

    <Flags> Public Enum TreeStyleFlags
        None = 0
        Lines = 1
        Symbols = 2
        Simple = 3
    End Enum

#End Region

#Region "Styles"

    ''' <summary>
    ''' A cell style. Elements never assigned are undefined and are inherited from the style below
    ''' it (Normal/Fixed, then row, column, cell, highlight).
    ''' </summary>
    Public Class CellStyle
        Friend _grid As C1FlexGrid
        Friend _font As System.Drawing.Font
        Friend _fore As System.Drawing.Color = System.Drawing.Color.Empty
        Friend _back As System.Drawing.Color = System.Drawing.Color.Empty
        Friend _align As TextAlignEnum?
        Friend _trim As StringTrimming?
        Friend _wrap As Boolean?
        Friend ReadOnly _border As CellBorder

        Friend Sub New(ByVal grid As C1FlexGrid)
            _grid = grid
            _border = New CellBorder(Me)
        End Sub

        Public Property Font() As System.Drawing.Font
            Get
                Return _font
            End Get
            Set(ByVal value As System.Drawing.Font)
                _font = value : Changed()
            End Set
        End Property

        Public Property ForeColor() As System.Drawing.Color
            Get
                Return _fore
            End Get
            Set(ByVal value As System.Drawing.Color)
                _fore = value : Changed()
            End Set
        End Property

        Public Property BackColor() As System.Drawing.Color
            Get
                Return _back
            End Get
            Set(ByVal value As System.Drawing.Color)
                _back = value : Changed()
            End Set
        End Property

        Public Property TextAlign() As TextAlignEnum
            Get
                Return If(_align, TextAlignEnum.GeneralCenter)
            End Get
            Set(ByVal value As TextAlignEnum)
                _align = value : Changed()
            End Set
        End Property

        Public Property Trimming() As StringTrimming
            Get
                Return If(_trim, StringTrimming.None)
            End Get
            Set(ByVal value As StringTrimming)
                _trim = value : Changed()
            End Set
        End Property

        Public Property WordWrap() As Boolean
            Get
                Return If(_wrap, False)
            End Get
            Set(ByVal value As Boolean)
                _wrap = value : Changed()
            End Set
        End Property

        Public ReadOnly Property Border() As CellBorder
            Get
                Return _border
            End Get
        End Property

        Friend Sub Changed()
            If _grid IsNot Nothing Then _grid.Changed(False)
        End Sub

        ''' <summary>Copies every element that s defines onto this style.</summary>
        Friend Sub Apply(ByVal s As CellStyle)
            If s Is Nothing Then Return
            If s._font IsNot Nothing Then _font = s._font
            If Not s._fore.IsEmpty Then _fore = s._fore
            If Not s._back.IsEmpty Then _back = s._back
            If s._align.HasValue Then _align = s._align
            If s._trim.HasValue Then _trim = s._trim
            If s._wrap.HasValue Then _wrap = s._wrap
            If s._border._dir.HasValue Then _border._dir = s._border._dir
            If Not s._border._color.IsEmpty Then _border._color = s._border._color
        End Sub
    End Class

    ''' <summary>The grid lines a style draws: direction and colour.</summary>
    Public Class CellBorder
        Private ReadOnly _owner As CellStyle
        Friend _dir As BorderDirEnum?
        Friend _color As System.Drawing.Color = System.Drawing.Color.Empty

        Friend Sub New(ByVal owner As CellStyle)
            _owner = owner
        End Sub

        Public Property Direction() As BorderDirEnum
            Get
                Return If(_dir, BorderDirEnum.Both)
            End Get
            Set(ByVal value As BorderDirEnum)
                _dir = value : _owner.Changed()
            End Set
        End Property

        Public Property Color() As System.Drawing.Color
            Get
                Return _color
            End Get
            Set(ByVal value As System.Drawing.Color)
                _color = value : _owner.Changed()
            End Set
        End Property
    End Class

    ''' <summary>Built-in styles (Normal, Fixed, Highlight, Focus, EmptyArea) and named added ones.</summary>
    Public Class CellStyleCollection
        Private ReadOnly _map As New Dictionary(Of String, CellStyle)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal grid As C1FlexGrid)
            For Each n In New String() {"Normal", "Fixed", "Highlight", "Focus", "EmptyArea"}
                _map(n) = New CellStyle(grid)
            Next
            With _map("Normal")
                ._back = SystemColors.Window : ._fore = SystemColors.WindowText
                ._align = TextAlignEnum.GeneralCenter : ._trim = StringTrimming.None : ._wrap = False
                ._border._dir = BorderDirEnum.Both : ._border._color = SystemColors.ControlDark
            End With
            With _map("Fixed")
                ._back = SystemColors.Control : ._fore = SystemColors.ControlText
                ._border._color = SystemColors.ControlDark
            End With
            _map("Highlight")._back = SystemColors.Highlight
            _map("Highlight")._fore = SystemColors.HighlightText
            _map("EmptyArea")._back = SystemColors.AppWorkspace
        End Sub

        ''' <summary>Adds an empty style (everything inherited) under name, or returns the existing one.</summary>
        Public Function Add(ByVal name As String) As CellStyle
            If Not _map.ContainsKey(name) Then _map(name) = New CellStyle(_map("Normal")._grid)
            Return _map(name)
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As CellStyle
            Get
                ' A name that was never added throws KeyNotFoundException here, because the lookup
                ' goes straight to the Dictionary, unlike C1FlexGrid, whose Styles indexer returns
                ' Nothing for a style name it does not hold.
                Return _map(name)
            End Get
        End Property

        Public ReadOnly Property Normal() As CellStyle
            Get
                Return _map("Normal")
            End Get
        End Property

        Public ReadOnly Property EmptyArea() As CellStyle
            Get
                Return _map("EmptyArea")
            End Get
        End Property
    End Class

#End Region

#Region "Ranges"

    ''' <summary>A block of cells bound to its grid; r1 &lt;= r2 and c1 &lt;= c2.</summary>
    Public Structure CellRange
        Public r1 As Integer
        Public c1 As Integer
        Public r2 As Integer
        Public c2 As Integer
        Friend _grid As C1FlexGrid

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer)
            _grid = grid
            r1 = Math.Min(row1, row2) : r2 = Math.Max(row1, row2)
            c1 = Math.Min(col1, col2) : c2 = Math.Max(col1, col2)
        End Sub

        Friend Function Contains(ByVal r As Integer, ByVal c As Integer) As Boolean
            Return r >= r1 AndAlso r <= r2 AndAlso c >= c1 AndAlso c <= c2
        End Function

        ''' <summary>Setting it gives every cell in the range this style (as its cell style).</summary>
        Public Property Style() As CellStyle
            Get
                If _grid Is Nothing OrElse r1 < 0 OrElse r1 >= _grid._rows.Count Then Return Nothing
                Return _grid._rows(r1).GetStyle(c1)
            End Get
            Set(ByVal value As CellStyle)
                For r = Math.Max(r1, 0) To Math.Min(r2, _grid._rows.Count - 1)
                    For c = Math.Max(c1, 0) To c2
                        _grid._rows(r).SetStyle(c, value)
                    Next
                Next
                _grid.Changed(False)
            End Set
        End Property
    End Structure

    ''' <summary>The ranges drawn as one cell (AllowMerging = Custom).</summary>
    Public Class CellRangeCollection
        Private ReadOnly _grid As C1FlexGrid
        Friend ReadOnly List As New List(Of CellRange)

        Friend Sub New(ByVal grid As C1FlexGrid)
            _grid = grid
        End Sub

        Public Function Add(ByVal rg As CellRange) As Integer
            List.Add(rg) : _grid.Changed(False)
            Return List.Count - 1
        End Function

        Public Sub Clear()
            List.Clear() : _grid.Changed(False)
        End Sub
    End Class

    ''' <summary>The cell under a point; -1 outside the cells.</summary>
    Public Structure HitTestInfo
        Public ReadOnly Property Row() As Integer
        Public ReadOnly Property Column() As Integer
        ''' <summary>0 = cell, 1 = tree symbol, 2 = cell button, -1 = nothing.</summary>
        Friend ReadOnly Kind As Integer

        Friend Sub New(ByVal r As Integer, ByVal c As Integer, ByVal kind As Integer)
            Row = r : Column = c : Me.Kind = kind
        End Sub
    End Structure

#End Region

#Region "Tree and printer settings"

    ''' <summary>Where and how the outline is drawn.</summary>
    Public Class GridTree
        Private ReadOnly _grid As C1FlexGrid
        Private _col As Integer = -1, _indent As Integer = 15
        Private _style As TreeStyleFlags = TreeStyleFlags.Simple

        Friend Sub New(ByVal grid As C1FlexGrid)
            _grid = grid
        End Sub

        Public Property Column() As Integer
            Get
                Return _col
            End Get
            Set(ByVal value As Integer)
                _col = value : _grid.Changed(False)
            End Set
        End Property

        Public Property Style() As TreeStyleFlags
            Get
                Return _style
            End Get
            Set(ByVal value As TreeStyleFlags)
                _style = value : _grid.Changed(False)
            End Set
        End Property

        Public Property Indent() As Integer
            Get
                Return _indent
            End Get
            Set(ByVal value As Integer)
                _indent = Math.Max(value, 0) : _grid.Changed(False)
            End Set
        End Property
    End Class

    ''' <summary>Footer and the PrintDocument that PrintGrid prints through (same instance every time).</summary>
    Public Class GridPrinter
        Public Property Footer() As String = ""
        Public Property FooterFont() As System.Drawing.Font = New System.Drawing.Font("Tahoma", 10)
        Private _PrintDocument As System.Drawing.Printing.PrintDocument

        ' Made on first use: a PrintDocument reads the printer list, which every grid need not do.
        Public ReadOnly Property PrintDocument() As System.Drawing.Printing.PrintDocument
            Get
                If _PrintDocument Is Nothing Then _PrintDocument = New System.Drawing.Printing.PrintDocument
                Return _PrintDocument
            End Get
        End Property
    End Class

#End Region

#Region "Event arguments"

    Public Class RowColEventArgs
        Inherits EventArgs
        Public ReadOnly Property Row() As Integer
        Public ReadOnly Property Col() As Integer
        Public Property Cancel() As Boolean

        Friend Sub New(ByVal r As Integer, ByVal c As Integer)
            Row = r : Col = c
        End Sub
    End Class

    Public Class ValidateEditEventArgs
        Inherits RowColEventArgs

        Friend Sub New(ByVal r As Integer, ByVal c As Integer)
            MyBase.New(r, c)
        End Sub
    End Class

    Public Class RangeEventArgs
        Inherits EventArgs
        Public ReadOnly Property OldRange() As CellRange
        Public ReadOnly Property NewRange() As CellRange

        Friend Sub New(ByVal oldR As CellRange, ByVal newR As CellRange)
            OldRange = oldR : NewRange = newR
        End Sub
    End Class

    Public Class BeforeMouseDownEventArgs
        Inherits EventArgs
        Public ReadOnly Property Button() As MouseButtons
        Public ReadOnly Property Clicks() As Integer
        Public ReadOnly Property X() As Integer
        Public ReadOnly Property Y() As Integer
        Public Property Cancel() As Boolean

        Friend Sub New(ByVal e As MouseEventArgs)
            Button = e.Button : Clicks = e.Clicks : X = e.X : Y = e.Y
        End Sub
    End Class

    ''' <summary>Raised per painted (or printed) cell when DrawMode = OwnerDraw.</summary>
    Public Class OwnerDrawCellEventArgs
        Inherits EventArgs
        Private ReadOnly _grid As C1FlexGrid
        Private ReadOnly _printing As Boolean
        Public ReadOnly Property Row() As Integer
        Public ReadOnly Property Col() As Integer
        ''' <summary>The fully resolved style of the cell (colours never Empty).</summary>
        Public ReadOnly Property Style() As CellStyle
        Public ReadOnly Property Graphics() As Graphics
        Public ReadOnly Property Bounds() As Rectangle
        Public Property Handled() As Boolean

        Friend Sub New(ByVal grid As C1FlexGrid, ByVal g As Graphics, ByVal r As Integer, ByVal c As Integer, ByVal st As CellStyle, ByVal rect As Rectangle, ByVal printing As Boolean)
            _grid = grid : Graphics = g : Row = r : Col = c : Style = st : Bounds = rect : _printing = printing
        End Sub

        ''' <summary>Draws the requested parts of the cell the way the grid would.</summary>
        Public Sub DrawCell(ByVal flags As DrawCellFlags)
            _grid.DrawParts(Graphics, Row, Col, Style, Bounds, flags, _printing)
        End Sub
    End Class

#End Region

End Namespace
