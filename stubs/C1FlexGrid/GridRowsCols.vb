' Stands in for ComponentOne's C1FlexGrid (C1.Win.C1FlexGrid): rows, columns and tree nodes.
' Each Row carries its own cell values and cell styles, so moving, adding and removing rows
' carries everything along without re-mapping indices.
Imports System.Drawing

Namespace C1.Win.C1FlexGrid

    ''' <summary>One grid row: values, cell styles, height, visibility, style and outline state.</summary>
    Public Class Row
        Friend ReadOnly _grid As C1FlexGrid
        Private _data() As Object = {}
        Private _styles() As CellStyle = {}
        Friend _height As Integer = -1
        Friend _visible As Boolean = True
        Friend _style As CellStyle
        Friend _isNode As Boolean
        Friend _level As Integer
        Friend _collapsed As Boolean
        ''' <summary>Hidden because a node above it is collapsed (kept by C1FlexGrid.EnsureTree).</summary>
        Friend _treeHidden As Boolean
        Private _node As Node

        Friend Sub New(ByVal grid As C1FlexGrid)
            _grid = grid
        End Sub

        Friend Function GetData(ByVal c As Integer) As Object
            If c < 0 OrElse c >= _data.Length Then Return Nothing
            Return _data(c)
        End Function

        Friend Sub SetData(ByVal c As Integer, ByVal value As Object)
            If c >= _data.Length Then ReDim Preserve _data(c)
            _data(c) = value
        End Sub

        Friend Function GetStyle(ByVal c As Integer) As CellStyle
            If c < 0 OrElse c >= _styles.Length Then Return Nothing
            Return _styles(c)
        End Function

        Friend Sub SetStyle(ByVal c As Integer, ByVal value As CellStyle)
            If c >= _styles.Length Then ReDim Preserve _styles(c)
            _styles(c) = value
        End Sub

        ''' <summary>Drops values and styles of columns at or beyond n.</summary>
        Friend Sub Trim(ByVal n As Integer)
            If _data.Length > n Then ReDim Preserve _data(n - 1)
            If _styles.Length > n Then ReDim Preserve _styles(n - 1)
        End Sub

        ''' <summary>Outline level used for tree logic; rows that are not nodes count as deepest.</summary>
        Friend ReadOnly Property TreeLevel() As Integer
            Get
                Return If(_isNode, _level, Integer.MaxValue)
            End Get
        End Property

        ''' <summary>Height in pixels; -1 = default. 0 hides the row but leaves Visible True.</summary>
        Public Property Height() As Integer
            Get
                Return _height
            End Get
            Set(ByVal value As Integer)
                _height = value : _grid.Changed(True)
            End Set
        End Property

        ''' <summary>False when hidden by the caller or by a collapsed node above it.</summary>
        Public Property Visible() As Boolean
            Get
                _grid.EnsureTree()
                Return _visible AndAlso Not _treeHidden
            End Get
            Set(ByVal value As Boolean)
                _visible = value : _grid.Changed(True)
            End Set
        End Property

        Public Property Style() As CellStyle
            Get
                Return _style
            End Get
            Set(ByVal value As CellStyle)
                _style = value : _grid.Changed(False)
            End Set
        End Property

        Public Property IsNode() As Boolean
            Get
                Return _isNode
            End Get
            Set(ByVal value As Boolean)
                _isNode = value : _grid.TreeChanged()
            End Set
        End Property

        Public ReadOnly Property Node() As Node
            Get
                If _node Is Nothing Then _node = New Node(Me)
                Return _node
            End Get
        End Property

        Public ReadOnly Property Index() As Integer
            Get
                Return _grid._rows.IndexOf(Me)
            End Get
        End Property
    End Class

    ''' <summary>All rows, fixed ones first.</summary>
    Public Class RowCollection
        Private ReadOnly _grid As C1FlexGrid
        Private _fixed As Integer = 1
        Private _minSize As Integer

        Friend Sub New(ByVal grid As C1FlexGrid)
            _grid = grid
        End Sub

        Private ReadOnly Property List() As List(Of Row)
            Get
                Return _grid._rows
            End Get
        End Property

        ''' <summary>Grows by appending empty rows or cuts the tail; 0 clears everything.</summary>
        Public Property Count() As Integer
            Get
                Return List.Count
            End Get
            Set(ByVal value As Integer)
                value = Math.Max(value, 0)
                If value = List.Count Then Return
                If value < List.Count Then
                    List.RemoveRange(value, List.Count - value)
                Else
                    While List.Count < value
                        List.Add(New Row(_grid))
                    End While
                End If
                If _fixed > value Then _fixed = value
                _grid.StructureChanged()
            End Set
        End Property

        ''' <summary>Frozen header rows at the top; the cursor never enters them.</summary>
        Public Property Fixed() As Integer
            Get
                Return _fixed
            End Get
            Set(ByVal value As Integer)
                _fixed = Math.Max(value, 0)
                If Count < _fixed Then Count = _fixed
                _grid.StructureChanged()
            End Set
        End Property

        Public Property MinSize() As Integer
            Get
                Return _minSize
            End Get
            Set(ByVal value As Integer)
                _minSize = value : _grid.Changed(True)
            End Set
        End Property

        ''' <summary>Appends one scrollable, visible, non-node row.</summary>
        Public Function Add() As Row
            Dim r As New Row(_grid)
            List.Add(r)
            _grid.StructureChanged()
            Return r
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As Row
            Get
                Return List(index)
            End Get
        End Property
    End Class

    ''' <summary>One grid column: name, width, visibility, style, alignment and editor list.</summary>
    Public Class Column
        Private ReadOnly _grid As C1FlexGrid
        Private _name As String = ""
        Friend _width As Integer = -1
        Friend _visible As Boolean = True
        Friend _style As CellStyle
        Friend _align As TextAlignEnum?
        Private _list As String = ""

        Friend Sub New(ByVal grid As C1FlexGrid)
            _grid = grid
        End Sub

        ''' <summary>Key for Cols("name") and Item(row, "name").</summary>
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = If(value, "")
            End Set
        End Property

        Public Property Width() As Integer
            Get
                Return _width
            End Get
            Set(ByVal value As Integer)
                _width = value : _grid.Changed(True)
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                _visible = value : _grid.Changed(True)
            End Set
        End Property

        Public Property Style() As CellStyle
            Get
                Return _style
            End Get
            Set(ByVal value As CellStyle)
                _style = value : _grid.Changed(False)
            End Set
        End Property

        Public Property TextAlign() As TextAlignEnum
            Get
                Return If(_align, TextAlignEnum.GeneralCenter)
            End Get
            Set(ByVal value As TextAlignEnum)
                _align = value : _grid.Changed(False)
            End Set
        End Property

        ''' <summary>
        ''' Editor for the column's cells: "" text box, "a|b|c" drop-down list, "|a|b" editable
        ''' combo, "..." cell button only, "|..." text box plus cell button.
        ''' </summary>
        Public Property ComboList() As String
            Get
                Return _list
            End Get
            Set(ByVal value As String)
                value = If(value, "")
                If value = _list Then Return
                _list = value : _grid.Changed(False)
            End Set
        End Property
    End Class

    Public Class ColumnCollection
        Private ReadOnly _grid As C1FlexGrid
        Private _fixed As Integer

        Friend Sub New(ByVal grid As C1FlexGrid)
            _grid = grid
        End Sub

        ''' <summary>Setting the same count keeps every column as it is.</summary>
        Public Property Count() As Integer
            Get
                Return _grid._cols.Count
            End Get
            Set(ByVal value As Integer)
                value = Math.Max(value, 0)
                If value = _grid._cols.Count Then Return
                If value < _grid._cols.Count Then
                    _grid._cols.RemoveRange(value, _grid._cols.Count - value)
                    For Each r In _grid._rows
                        r.Trim(value)
                    Next
                Else
                    While _grid._cols.Count < value
                        _grid._cols.Add(New Column(_grid))
                    End While
                End If
                If _fixed > value Then _fixed = value
                _grid.StructureChanged()
            End Set
        End Property

        Public Property Fixed() As Integer
            Get
                Return _fixed
            End Get
            Set(ByVal value As Integer)
                _fixed = Math.Max(value, 0)
                If Count < _fixed Then Count = _fixed
                _grid.Changed(True)
            End Set
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Column
            Get
                Return _grid._cols(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal name As String) As Column
            Get
                Return _grid._cols(IndexOf(name))
            End Get
        End Property

        Friend Function IndexOf(ByVal name As String) As Integer
            For i = 0 To _grid._cols.Count - 1
                If String.Equals(_grid._cols(i).Name, name, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Throw New ArgumentException("Column '" & name & "' not found.")
        End Function
    End Class

    ''' <summary>
    ''' Outline view of a node row. Parent and children follow from row order and levels: the
    ''' children of a node are the rows after it with a deeper level.
    ''' </summary>
    Public Class Node
        Private ReadOnly _row As Row

        Friend Sub New(ByVal row As Row)
            _row = row
        End Sub

        Public ReadOnly Property Row() As Row
            Get
                Return _row
            End Get
        End Property

        Public Property Level() As Integer
            Get
                Return _row._level
            End Get
            Set(ByVal value As Integer)
                _row._level = Math.Max(value, 0) : _row._grid.TreeChanged()
            End Set
        End Property

        ''' <summary>False hides every descendant row (their Visible reads False).</summary>
        Public Property Expanded() As Boolean
            Get
                Return Not _row._collapsed
            End Get
            Set(ByVal value As Boolean)
                _row._collapsed = Not value : _row._grid.TreeChanged()
            End Set
        End Property

        ''' <summary>Moves the node with its descendants before the previous / after the next sibling.</summary>
        Public Function Move(ByVal how As NodeMoveEnum) As Boolean
            Return _row._grid.MoveNode(_row.Index, how)
        End Function

        ''' <summary>Inserts a new node row; data goes into the tree column.</summary>
        Public Function AddNode(ByVal type As NodeTypeEnum, ByVal data As Object) As Node
            Return _row._grid.AddNode(_row.Index, type, data)
        End Function

        ''' <summary>Removes the node row and all its descendants.</summary>
        Public Sub RemoveNode()
            _row._grid.RemoveNode(_row.Index)
        End Sub
    End Class

End Namespace
