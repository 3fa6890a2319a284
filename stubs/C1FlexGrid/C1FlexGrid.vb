' Stands in for ComponentOne's C1FlexGrid (C1.Win.C1FlexGrid.C1FlexGrid): a grid control drawn
' with GDI+ on a plain Control, with a TextBox / ComboBox editor, tree outline, custom merged
' ranges, owner drawing, printing and export. Works without a window handle: grids on windows
' that were never shown can still be filled, printed and exported.
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1FlexGrid

    Partial Public Class C1FlexGrid
        Inherits Control

#Region "Fields"

        Friend ReadOnly _rows As New List(Of Row)
        Friend ReadOnly _cols As New List(Of Column)
        Private ReadOnly _rowColl As RowCollection
        Private ReadOnly _colColl As ColumnCollection
        Private ReadOnly _styles As CellStyleCollection
        Private ReadOnly _tree As GridTree
        Private ReadOnly _merged As CellRangeCollection
        Private ReadOnly _printer As New GridPrinter
        Private ReadOnly _vs As New VScrollBar
        Private ReadOnly _hs As New HScrollBar
        Private _update As Integer
        Private _treeDirty As Boolean
        ' cursor (_row, _col) and the other corner of the selection
        Private _row As Integer = -1, _col As Integer = -1, _rowSel As Integer = -1, _colSel As Integer = -1
        Private _sx, _sy As Integer
        Private _dragging As Boolean
        ' editing
        Private _editor As Control
        Private WithEvents _tb As TextBox
        Private WithEvents _cb As ComboBox
        Private _pureList As Boolean
        Private _editRow, _editCol As Integer
        Private _committing As Boolean
        ''' <summary>Cell button of the cursor cell: 0 none, 1 drop-down, 2 ellipsis.</summary>
        Private _btn As Integer
        Private Const BtnW As Integer = 16

#End Region

#Region "Events"

        Public Event BeforeEdit As EventHandler(Of RowColEventArgs)
        Public Event ValidateEdit As EventHandler(Of ValidateEditEventArgs)
        Public Event AfterEdit As EventHandler(Of RowColEventArgs)
        Public Event CellButtonClick As EventHandler(Of RowColEventArgs)
        Public Event BeforeMouseDown As EventHandler(Of BeforeMouseDownEventArgs)
        Public Event OwnerDrawCell As EventHandler(Of OwnerDrawCellEventArgs)
        Public Event AfterRowColChange As EventHandler(Of RangeEventArgs)
        Public Event AfterSelChange As EventHandler(Of RangeEventArgs)
        Public Event EnterCell As EventHandler

#End Region

        Public Sub New()
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or
                     ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            _rowColl = New RowCollection(Me)
            _colColl = New ColumnCollection(Me)
            _styles = New CellStyleCollection(Me)
            _tree = New GridTree(Me)
            _merged = New CellRangeCollection(Me)
            _rowColl.Count = 50
            _colColl.Count = 10
            _colColl.Fixed = 1
            _vs.Visible = False : _hs.Visible = False
            _vs.Cursor = Cursors.Default : _hs.Cursor = Cursors.Default
            AddHandler _vs.ValueChanged, AddressOf Scrolled
            AddHandler _hs.ValueChanged, AddressOf Scrolled
            Controls.Add(_vs) : Controls.Add(_hs)
            Size = New Size(240, 150)
        End Sub

#Region "Properties"

        Public Property BorderStyle() As Util.BaseControls.BorderStyleEnum = Util.BaseControls.BorderStyleEnum.Fixed3D
        Public Property KeyActionEnter() As KeyActionEnum = KeyActionEnum.None
        Public Property SelectionMode() As SelectionModeEnum = SelectionModeEnum.Default
        Public Property AllowMerging() As AllowMergingEnum = AllowMergingEnum.None
        Public Property AllowEditing() As Boolean = True
        Public Property AllowResizing() As AllowResizingEnum = AllowResizingEnum.None
        Public Property AllowSorting() As AllowSortingEnum = AllowSortingEnum.None
        Public Property EditOptions() As EditFlags = EditFlags.AutoSearch Or EditFlags.CycleOnDoubleClick
        Public Property ScrollOptions() As ScrollFlags = ScrollFlags.None

        Private _focusRect As FocusRectEnum = FocusRectEnum.Light
        Public Property FocusRect() As FocusRectEnum
            Get
                Return _focusRect
            End Get
            Set(ByVal value As FocusRectEnum)
                If value = _focusRect Then Return
                _focusRect = value : Changed(False)
            End Set
        End Property

        Private _highLight As HighLightEnum = HighLightEnum.Always
        Public Property HighLight() As HighLightEnum
            Get
                Return _highLight
            End Get
            Set(ByVal value As HighLightEnum)
                _highLight = value : Changed(False)
            End Set
        End Property

        Private _drawMode As DrawModeEnum = DrawModeEnum.Normal
        Public Property DrawMode() As DrawModeEnum
            Get
                Return _drawMode
            End Get
            Set(ByVal value As DrawModeEnum)
                _drawMode = value : Changed(False)
            End Set
        End Property

        Private _extendLast As Boolean
        ''' <summary>The last visible column is widened to fill the client width (screen only).</summary>
        Public Property ExtendLastCol() As Boolean
            Get
                Return _extendLast
            End Get
            Set(ByVal value As Boolean)
                _extendLast = value : Changed(True)
            End Set
        End Property

        Private _scrollBars As ScrollBars = ScrollBars.Both
        Public Property ScrollBars() As ScrollBars
            Get
                Return _scrollBars
            End Get
            Set(ByVal value As ScrollBars)
                _scrollBars = value : Changed(True)
            End Set
        End Property

        Public ReadOnly Property Rows() As RowCollection
            Get
                Return _rowColl
            End Get
        End Property

        Public ReadOnly Property Cols() As ColumnCollection
            Get
                Return _colColl
            End Get
        End Property

        Public ReadOnly Property Styles() As CellStyleCollection
            Get
                Return _styles
            End Get
        End Property

        Public ReadOnly Property Tree() As GridTree
            Get
                Return _tree
            End Get
        End Property

        Public ReadOnly Property MergedRanges() As CellRangeCollection
            Get
                Return _merged
            End Get
        End Property

        Public ReadOnly Property PrintParameters() As GridPrinter
            Get
                Return _printer
            End Get
        End Property

        ''' <summary>The open editor (TextBox or ComboBox), or Nothing when not editing.</summary>
        Public ReadOnly Property Editor() As Control
            Get
                Return _editor
            End Get
        End Property

#End Region

#Region "Cell data"

        ''' <summary>The stored object, unchanged; Nothing for a never-set or out-of-range cell.</summary>
        Default Public Property Item(ByVal row As Integer, ByVal col As Integer) As Object
            Get
                If row < 0 OrElse row >= _rows.Count OrElse col < 0 OrElse col >= _cols.Count Then Return Nothing
                Return _rows(row).GetData(col)
            End Get
            Set(ByVal value As Object)
                If col < 0 OrElse col >= _cols.Count Then Throw New ArgumentOutOfRangeException("col")
                _rows(row).SetData(col, value)
                Changed(False)
            End Set
        End Property

        Default Public Property Item(ByVal row As Integer, ByVal colName As String) As Object
            Get
                Return Item(row, _colColl.IndexOf(colName))
            End Get
            Set(ByVal value As Object)
                Item(row, _colColl.IndexOf(colName)) = value
            End Set
        End Property

        ''' <summary>The text the cell shows; "" for an empty cell, never Nothing.</summary>
        Public Function GetDataDisplay(ByVal row As Integer, ByVal col As Integer) As String
            ' The text comes from ToString alone, with no formatting step in between. The
            ' ComponentOne grid instead formats the value with the column's Format and DataMap, so
            ' a column with a format string or a data map shows different text here than in that
            ' grid.
            Dim v = Item(row, col)
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return ""
            Return v.ToString()
        End Function

        Public Function GetCellRange(ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer) As CellRange
            Return New CellRange(Me, r1, c1, r2, c2)
        End Function

#End Region

#Region "Change tracking"

        Public Sub BeginUpdate()
            _update += 1
        End Sub

        Public Sub EndUpdate()
            If _update > 0 Then _update -= 1
            If _update = 0 Then Changed(True)
        End Sub

        ''' <summary>Repaints (and re-measures when layout is True) unless updates are suspended.</summary>
        Friend Sub Changed(ByVal layout As Boolean)
            If _update > 0 Then Return
            If layout Then UpdateScrollBars()
            Invalidate()
        End Sub

        Friend Sub TreeChanged()
            _treeDirty = True
            Changed(True)
        End Sub

        ''' <summary>After rows or columns were added or removed: clamp the cursor (no events).</summary>
        Friend Sub StructureChanged()
            _treeDirty = True
            If _editor IsNot Nothing AndAlso (_editRow >= _rows.Count OrElse _editCol >= _cols.Count) Then CloseEditor()
            _row = ClampRow(_row) : _rowSel = If(_row < 0, -1, ClampRow(_rowSel))
            If _col >= _cols.Count Then _col = _cols.Count - 1
            If _colSel >= _cols.Count Then _colSel = _cols.Count - 1
            Changed(True)
        End Sub

        Private Function ClampRow(ByVal r As Integer) As Integer
            If r >= _rows.Count Then r = _rows.Count - 1
            If r < _rowColl.Fixed Then r = -1
            Return r
        End Function

        ''' <summary>Marks rows under collapsed nodes as hidden.</summary>
        Friend Sub EnsureTree()
            If Not _treeDirty Then Return
            _treeDirty = False
            Dim hideBelow As Integer = Integer.MaxValue
            For i = 0 To _rows.Count - 1
                Dim rw = _rows(i)
                If i < _rowColl.Fixed Then rw._treeHidden = False : Continue For
                If rw.TreeLevel <= hideBelow Then hideBelow = Integer.MaxValue
                rw._treeHidden = hideBelow <> Integer.MaxValue
                If Not rw._treeHidden AndAlso rw._isNode AndAlso rw._collapsed Then hideBelow = rw._level
            Next
        End Sub

#End Region

#Region "Tree operations"

        ''' <summary>Index of the last row in the subtree that starts at row i.</summary>
        Friend Function LastDescendant(ByVal i As Integer) As Integer
            Dim lv = _rows(i).TreeLevel, j = i
            While j + 1 < _rows.Count AndAlso _rows(j + 1).TreeLevel > lv
                j += 1
            End While
            Return j
        End Function

        Friend Function NodeHasChildren(ByVal i As Integer) As Boolean
            Return i + 1 < _rows.Count AndAlso _rows(i + 1).TreeLevel > _rows(i).TreeLevel
        End Function

        Friend Function HasNextSibling(ByVal i As Integer) As Boolean
            Dim j = LastDescendant(i) + 1
            Return j < _rows.Count AndAlso _rows(j).TreeLevel = _rows(i).TreeLevel
        End Function

        Friend Function MoveNode(ByVal i As Integer, ByVal how As NodeMoveEnum) As Boolean
            If i < _rowColl.Fixed Then Return False
            Dim lv = _rows(i).TreeLevel, last = LastDescendant(i), target As Integer
            If how = NodeMoveEnum.Up Then
                target = -1
                For k = i - 1 To _rowColl.Fixed Step -1
                    If _rows(k).TreeLevel < lv Then Exit For
                    If _rows(k).TreeLevel = lv Then target = k : Exit For
                Next
                If target < 0 Then Return False
            Else
                Dim s = last + 1
                If s >= _rows.Count OrElse _rows(s).TreeLevel <> lv Then Return False
                target = LastDescendant(s) + 1 - (last - i + 1)
            End If
            Dim cursorIn = _row >= i AndAlso _row <= last, offset = _row - i
            Dim block = _rows.GetRange(i, last - i + 1)
            _rows.RemoveRange(i, block.Count)
            _rows.InsertRange(target, block)
            TreeChanged()
            If cursorIn Then SetCursor(target + offset, _col, target + offset, _col)
            Return True
        End Function

        Friend Function AddNode(ByVal i As Integer, ByVal type As NodeTypeEnum, ByVal data As Object) As Node
            Dim lv = _rows(i)._level, at As Integer
            If type = NodeTypeEnum.LastChild Then
                at = LastDescendant(i) + 1 : lv += 1
            Else
                Dim parent = -1
                For k = i - 1 To _rowColl.Fixed Step -1
                    If _rows(k).TreeLevel < lv Then parent = k : Exit For
                Next
                at = If(parent < 0, _rows.Count, LastDescendant(parent) + 1)
            End If
            Dim rw As New Row(Me) With {._isNode = True, ._level = lv}
            If _tree.Column >= 0 Then rw.SetData(_tree.Column, data)
            _rows.Insert(at, rw)
            If _row >= at Then _row += 1
            If _rowSel >= at Then _rowSel += 1
            StructureChanged()
            Return rw.Node
        End Function

        Friend Sub RemoveNode(ByVal i As Integer)
            Dim last = LastDescendant(i)
            _rows.RemoveRange(i, last - i + 1)
            If _row > last Then _row -= last - i + 1
            If _rowSel > last Then _rowSel -= last - i + 1
            StructureChanged()
        End Sub

#End Region

    End Class

End Namespace
