' Stands in for ComponentOne's C1FlexGrid (C1.Win.C1FlexGrid.C1FlexGrid): layout, painting,
' cursor and selection, keyboard and mouse, and the in-cell editor.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace C1.Win.C1FlexGrid

    Partial Public Class C1FlexGrid

#Region "Layout"

        ''' <summary>Cell positions and sizes; hidden rows and columns have size 0.</summary>
        Private Class Lay
            Friend X(), W(), Y(), H() As Integer
            Friend FixedH, FixedW, TotalH, TotalW As Integer
        End Class

        Private _syncing As Boolean

        Friend Function DefRowH() As Integer
            Return Math.Max(_rowColl.MinSize, Font.Height + 3)
        End Function

        Friend Function RowH(ByVal r As Integer) As Integer
            EnsureTree()
            Dim rw = _rows(r)
            If Not rw._visible OrElse rw._treeHidden Then Return 0
            Return If(rw._height >= 0, rw._height, DefRowH())
        End Function

        Friend Function ColW(ByVal c As Integer) As Integer
            Dim cl = _cols(c)
            If Not cl._visible Then Return 0
            Return If(cl._width >= 0, cl._width, 75)
        End Function

        ''' <summary>Area that holds the cells: inside the border, without the scroll bars.</summary>
        Private Function View() As Rectangle
            Dim b = If(BorderStyle = Util.BaseControls.BorderStyleEnum.None, 0, 1)
            Return New Rectangle(b, b, Math.Max(0, ClientSize.Width - 2 * b - If(_vs.Visible, _vs.Width, 0)),
                                 Math.Max(0, ClientSize.Height - 2 * b - If(_hs.Visible, _hs.Height, 0)))
        End Function

        ''' <summary>screen: on-screen positions (scrolled, last column extended); else content positions from 0.</summary>
        Private Function MakeLayout(ByVal screen As Boolean) As Lay
            Dim L As New Lay, nr = _rows.Count, nc = _cols.Count, v = View()
            ReDim L.X(nc), L.W(nc), L.Y(nr), L.H(nr)
            Dim ox = If(screen, v.X, 0), oy = If(screen, v.Y, 0), p = 0
            For r = 0 To nr - 1
                If r = _rowColl.Fixed Then L.FixedH = p
                L.H(r) = RowH(r)
                L.Y(r) = oy + p - If(screen AndAlso r >= _rowColl.Fixed, _sy, 0)
                p += L.H(r)
            Next
            If nr <= _rowColl.Fixed Then L.FixedH = p
            L.TotalH = p : p = 0
            For c = 0 To nc - 1
                If c = _colColl.Fixed Then L.FixedW = p
                L.W(c) = ColW(c)
                L.X(c) = ox + p - If(screen AndAlso c >= _colColl.Fixed, _sx, 0)
                p += L.W(c)
            Next
            If nc <= _colColl.Fixed Then L.FixedW = p
            L.TotalW = p
            If screen AndAlso _extendLast AndAlso p < v.Width Then
                For c = nc - 1 To 0 Step -1
                    If L.W(c) > 0 Then L.W(c) += v.Width - p : Exit For
                Next
            End If
            Return L
        End Function

        Private Sub UpdateScrollBars()
            Dim L = MakeLayout(False), b = If(BorderStyle = Util.BaseControls.BorderStyleEnum.None, 0, 1)
            Dim cw = ClientSize.Width - 2 * b, ch = ClientSize.Height - 2 * b
            Dim vw = SystemInformation.VerticalScrollBarWidth, hh = SystemInformation.HorizontalScrollBarHeight
            Dim allowV = (_scrollBars And System.Windows.Forms.ScrollBars.Vertical) <> 0
            Dim allowH = (_scrollBars And System.Windows.Forms.ScrollBars.Horizontal) <> 0
            Dim needV = allowV AndAlso L.TotalH > ch
            Dim needH = allowH AndAlso L.TotalW > cw - If(needV, vw, 0)
            If needH AndAlso Not needV Then needV = allowV AndAlso L.TotalH > ch - hh
            _syncing = True
            _vs.Visible = needV : _hs.Visible = needH
            If needV Then
                _vs.SetBounds(b + cw - vw, b, vw, ch - If(needH, hh, 0))
                _vs.Maximum = Math.Max(0, L.TotalH - L.FixedH - 1)
                _vs.LargeChange = Math.Max(1, ch - If(needH, hh, 0) - L.FixedH)
                _vs.SmallChange = DefRowH()
            End If
            If needH Then
                _hs.SetBounds(b, b + ch - hh, cw - If(needV, vw, 0), hh)
                _hs.Maximum = Math.Max(0, L.TotalW - L.FixedW - 1)
                _hs.LargeChange = Math.Max(1, cw - If(needV, vw, 0) - L.FixedW)
                _hs.SmallChange = 20
            End If
            _syncing = False
            SyncScroll(L)
        End Sub

        ''' <summary>Clamps the scroll offsets to the content and moves the scroll bars to them.</summary>
        Private Sub SyncScroll(Optional ByVal L As Lay = Nothing)
            If L Is Nothing Then L = MakeLayout(False)
            Dim v = View()
            _sy = Math.Max(0, Math.Min(_sy, L.TotalH - v.Height))
            _sx = Math.Max(0, Math.Min(_sx, L.TotalW - v.Width))
            _syncing = True
            If _vs.Visible Then _vs.Value = Math.Min(_sy, Math.Max(0, _vs.Maximum - _vs.LargeChange + 1))
            If _hs.Visible Then _hs.Value = Math.Min(_sx, Math.Max(0, _hs.Maximum - _hs.LargeChange + 1))
            _syncing = False
        End Sub

        Private Sub Scrolled(ByVal sender As Object, ByVal e As EventArgs)
            If _syncing Then Return
            If _editor IsNot Nothing Then Commit()
            _sy = _vs.Value : _sx = _hs.Value
            Invalidate()
        End Sub

        ''' <summary>Scrolls so that cell (r, c) is in view.</summary>
        Private Sub ShowCell(ByVal r As Integer, ByVal c As Integer)
            If _update > 0 Then Return
            Dim L = MakeLayout(False), v = View()
            If r >= _rowColl.Fixed AndAlso r < _rows.Count Then
                Dim top = L.Y(r) - L.FixedH, h = v.Height - L.FixedH
                If top < _sy Then _sy = top Else If top + L.H(r) > _sy + h Then _sy = top + L.H(r) - h
            End If
            If c >= _colColl.Fixed AndAlso c < _cols.Count Then
                Dim left = L.X(c) - L.FixedW, w = v.Width - L.FixedW
                If left < _sx Then _sx = left Else If left + L.W(c) > _sx + w Then _sx = Math.Min(left, left + L.W(c) - w)
            End If
            SyncScroll(L)
        End Sub

        ''' <summary>Index into MergedRanges of the range holding (r, c), or -1.</summary>
        Private Function MergeIndex(ByVal r As Integer, ByVal c As Integer) As Integer
            If AllowMerging = AllowMergingEnum.None Then Return -1
            For i = 0 To _merged.List.Count - 1
                If _merged.List(i).Contains(r, c) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>The cell that supplies data and style for (r, c): the first visible cell of its merged range.</summary>
        Private Function SourceCell(ByVal r As Integer, ByVal c As Integer) As Point
            Dim mi = MergeIndex(r, c)
            If mi < 0 Then Return New Point(c, r)
            Dim rg = _merged.List(mi), sr = r, sc = c
            For i = rg.r2 To rg.r1 Step -1
                If i < _rows.Count AndAlso RowH(i) > 0 Then sr = i
            Next
            For i = Math.Min(rg.c2, _cols.Count - 1) To rg.c1 Step -1
                If ColW(i) > 0 Then sc = i
            Next
            Return New Point(sc, sr)
        End Function

        ''' <summary>Rectangle covered by the visible cells of a range in layout L.</summary>
        Private Function RangeRect(ByVal L As Lay, ByVal rg As CellRange) As Rectangle
            Dim x1 = Integer.MaxValue, y1 = Integer.MaxValue, x2 = Integer.MinValue, y2 = Integer.MinValue
            For r = Math.Max(rg.r1, 0) To Math.Min(rg.r2, _rows.Count - 1)
                If L.H(r) <= 0 Then Continue For
                y1 = Math.Min(y1, L.Y(r)) : y2 = Math.Max(y2, L.Y(r) + L.H(r))
            Next
            For c = Math.Max(rg.c1, 0) To Math.Min(rg.c2, _cols.Count - 1)
                If L.W(c) <= 0 Then Continue For
                x1 = Math.Min(x1, L.X(c)) : x2 = Math.Max(x2, L.X(c) + L.W(c))
            Next
            If x2 <= x1 OrElse y2 <= y1 Then Return Rectangle.Empty
            Return Rectangle.FromLTRB(x1, y1, x2, y2)
        End Function

        Private Function CellRect(ByVal L As Lay, ByVal r As Integer, ByVal c As Integer) As Rectangle
            Dim mi = MergeIndex(r, c)
            If mi >= 0 Then Return RangeRect(L, _merged.List(mi))
            Return New Rectangle(L.X(c), L.Y(r), L.W(c), L.H(r))
        End Function

        ''' <summary>Width taken by indent and symbol in the tree column of row r.</summary>
        Private Function TreeIndent(ByVal r As Integer, ByVal c As Integer) As Integer
            If c <> _tree.Column OrElse r < _rowColl.Fixed OrElse Not _rows(r)._isNode Then Return 0
            Return (_rows(r)._level + 1) * _tree.Indent
        End Function

        ''' <summary>Cell under client point (x, y), with Kind 1 for a tree symbol and 2 for the cell button.</summary>
        Public Function HitTest(ByVal x As Integer, ByVal y As Integer) As HitTestInfo
            Dim L = MakeLayout(True), v = View(), hr = -1, hc = -1
            If Not v.Contains(x, y) Then Return New HitTestInfo(-1, -1, -1)
            For r = 0 To _rows.Count - 1
                If r >= _rowColl.Fixed AndAlso y < v.Y + L.FixedH Then Exit For
                If L.H(r) > 0 AndAlso y >= L.Y(r) AndAlso y < L.Y(r) + L.H(r) Then hr = r : Exit For
            Next
            For c = 0 To _cols.Count - 1
                If c >= _colColl.Fixed AndAlso x < v.X + L.FixedW Then Exit For
                If L.W(c) > 0 AndAlso x >= L.X(c) AndAlso x < L.X(c) + L.W(c) Then hc = c : Exit For
            Next
            If hr < 0 OrElse hc < 0 Then Return New HitTestInfo(hr, hc, -1)
            Dim kind = 0, rect = CellRect(L, hr, hc), s = SourceCell(hr, hc)
            Dim ind = TreeIndent(s.Y, s.X)
            If ind > 0 AndAlso NodeHasChildren(s.Y) AndAlso x >= rect.X + ind - _tree.Indent AndAlso x < rect.X + ind Then kind = 1
            If _btn <> 0 AndAlso _editor Is Nothing AndAlso s.Y = _row AndAlso s.X = _col AndAlso x >= rect.Right - BtnW Then kind = 2
            Return New HitTestInfo(hr, hc, kind)
        End Function

#End Region

#Region "Painting"

        ''' <summary>Style of cell (r, c) with every element resolved; state adds the highlight.</summary>
        Friend Function ResolveStyle(ByVal r As Integer, ByVal c As Integer, ByVal state As Boolean) As CellStyle
            Dim s As New CellStyle(Nothing)
            s.Apply(_styles.Normal)
            If r < _rowColl.Fixed OrElse c < _colColl.Fixed Then s.Apply(_styles("Fixed"))
            If r >= 0 AndAlso r < _rows.Count Then s.Apply(_rows(r)._style)
            If c >= 0 AndAlso c < _cols.Count Then
                s.Apply(_cols(c)._style)
                If _cols(c)._align.HasValue Then s._align = _cols(c)._align
            End If
            If r >= 0 AndAlso r < _rows.Count Then s.Apply(_rows(r).GetStyle(c))
            If state AndAlso IsHighlighted(r, c) Then s.Apply(_styles("Highlight"))
            If s._font Is Nothing Then s._font = Font
            s._back = Solid(s._back)
            If s._fore.IsEmpty Then s._fore = SystemColors.WindowText
            Return s
        End Function

        ''' <summary>A transparent colour becomes the colour behind the grid.</summary>
        Private Function Solid(ByVal col As Color) As Color
            If Not col.IsEmpty AndAlso col.A = 255 Then Return col
            Dim p As Control = Parent
            While p IsNot Nothing AndAlso p.BackColor.A < 255
                p = p.Parent
            End While
            Return If(p IsNot Nothing, p.BackColor, SystemColors.Control)
        End Function

        Private Function IsHighlighted(ByVal r As Integer, ByVal c As Integer) As Boolean
            If r < _rowColl.Fixed OrElse _row < 0 OrElse _col < 0 Then Return False
            If _highLight = HighLightEnum.Never Then Return False
            If _highLight = HighLightEnum.WithFocus AndAlso Not ContainsFocus Then Return False
            Return Selection.Contains(r, c)
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            If _update > 0 Then Return
            Dim g = e.Graphics, L = MakeLayout(True), v = View()
            Using b As New SolidBrush(Solid(_styles.EmptyArea._back))
                g.FillRectangle(b, ClientRectangle)
            End Using
            g.SetClip(Rectangle.FromLTRB(v.X, v.Y + L.FixedH, v.Right, v.Bottom))
            DrawRows(g, L, _rowColl.Fixed, _rows.Count - 1, v, False)
            g.SetClip(v)
            DrawRows(g, L, 0, _rowColl.Fixed - 1, v, False)
            g.ResetClip()
            If _vs.Visible AndAlso _hs.Visible Then g.FillRectangle(SystemBrushes.Control, _vs.Left, _hs.Top, _vs.Width, _hs.Height)
            If BorderStyle <> Util.BaseControls.BorderStyleEnum.None Then
                g.DrawRectangle(SystemPens.ControlDark, 0, 0, ClientSize.Width - 1, ClientSize.Height - 1)
            End If
        End Sub

        ''' <summary>Draws rows rFrom..rTo of layout L that fall inside area; merged ranges once.</summary>
        Private Sub DrawRows(ByVal g As Graphics, ByVal L As Lay, ByVal rFrom As Integer, ByVal rTo As Integer, ByVal area As Rectangle, ByVal printing As Boolean)
            Dim done As New HashSet(Of Integer)
            For r = rFrom To rTo
                If L.H(r) <= 0 OrElse L.Y(r) + L.H(r) <= area.Top OrElse L.Y(r) >= area.Bottom Then Continue For
                For c = 0 To _cols.Count - 1
                    If L.W(c) <= 0 OrElse L.X(c) + L.W(c) <= area.Left OrElse L.X(c) >= area.Right Then Continue For
                    Dim mi = MergeIndex(r, c)
                    If mi >= 0 Then
                        If Not done.Add(mi) Then Continue For
                        Dim s = SourceCell(r, c)
                        DrawCell(g, s.Y, s.X, RangeRect(L, _merged.List(mi)), printing)
                    Else
                        DrawCell(g, r, c, New Rectangle(L.X(c), L.Y(r), L.W(c), L.H(r)), printing)
                    End If
                Next
            Next
        End Sub

        Private Sub DrawCell(ByVal g As Graphics, ByVal r As Integer, ByVal c As Integer, ByVal rect As Rectangle, ByVal printing As Boolean)
            If rect.Width <= 0 OrElse rect.Height <= 0 Then Return
            Dim st = ResolveStyle(r, c, Not printing)
            If _drawMode = DrawModeEnum.OwnerDraw Then
                Dim e As New OwnerDrawCellEventArgs(Me, g, r, c, st, rect, printing)
                RaiseEvent OwnerDrawCell(Me, e)
                If e.Handled Then Return
            End If
            DrawParts(g, r, c, st, rect, DrawCellFlags.All, printing)
        End Sub

        ''' <summary>Background, content (tree, text, button, focus rectangle) and grid lines of a cell.</summary>
        Friend Sub DrawParts(ByVal g As Graphics, ByVal r As Integer, ByVal c As Integer, ByVal st As CellStyle, ByVal rect As Rectangle, ByVal flags As DrawCellFlags, ByVal printing As Boolean)
            If (flags And DrawCellFlags.Background) <> 0 Then
                Using b As New SolidBrush(st._back)
                    g.FillRectangle(b, rect)
                End Using
            End If
            If (flags And DrawCellFlags.Content) <> 0 Then
                Dim ind = TreeIndent(r, c)
                If ind > 0 Then DrawTree(g, r, rect)
                Dim tr = New Rectangle(rect.X + ind + 2, rect.Y + 1, rect.Width - ind - 4, rect.Height - 2)
                Dim isCursor = Not printing AndAlso r = _row AndAlso c = _col
                If isCursor AndAlso _btn <> 0 AndAlso _editor Is Nothing AndAlso rect.Width > BtnW Then
                    DrawButton(g, Rectangle.FromLTRB(rect.Right - BtnW, rect.Y, rect.Right - 1, rect.Bottom - 1))
                    tr.Width -= BtnW
                End If
                Dim txt = GetDataDisplay(r, c)
                If txt.Length > 0 AndAlso tr.Width > 0 Then
                    Using sf = MakeFormat(st, Item(r, c)), b As New SolidBrush(st._fore)
                        If printing Then sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.LineLimit
                        g.DrawString(txt, If(printing, PrintFont(st._font), st._font), b, RectangleF.op_Implicit(tr), sf)
                    End Using
                End If
                ' Only FocusRectEnum.Light draws a focus rectangle in this stub. The Heavy, Solid,
                ' Raised and Inset styles that C1FlexGrid draws produce nothing here.
                If isCursor AndAlso _focusRect = FocusRectEnum.Light AndAlso rect.Width > 4 AndAlso rect.Height > 4 Then
                    ControlPaint.DrawFocusRectangle(g, New Rectangle(rect.X + 1, rect.Y + 1, rect.Width - 3, rect.Height - 3), st._fore, st._back)
                End If
            End If
            If (flags And DrawCellFlags.Border) <> 0 AndAlso Not st._border._color.IsEmpty AndAlso st._border._color.A > 0 Then
                Using p As New Pen(st._border._color)
                    Dim d = st.Border.Direction
                    If d <> BorderDirEnum.Horizontal Then g.DrawLine(p, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
                    If d <> BorderDirEnum.Vertical Then g.DrawLine(p, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
                End Using
            End If
        End Sub

        Private Shared Function MakeFormat(ByVal st As CellStyle, ByVal value As Object) As StringFormat
            Dim sf As New StringFormat
            ' Only CenterCenter and GeneralCenter are told apart here. Every other TextAlign
            ' value, such as RightCenter or LeftTop, is drawn near-aligned and vertically centred
            ' in this stub, unlike C1FlexGrid, which places text according to each TextAlignEnum
            ' value.
            Select Case st.TextAlign
                Case TextAlignEnum.CenterCenter : sf.Alignment = StringAlignment.Center
                Case TextAlignEnum.GeneralCenter
                    sf.Alignment = If(TypeOf value Is String OrElse value Is Nothing OrElse TypeOf value Is Boolean, StringAlignment.Near, StringAlignment.Far)
                Case Else : sf.Alignment = StringAlignment.Near
            End Select
            sf.LineAlignment = StringAlignment.Center
            sf.Trimming = st.Trimming
            If Not st.WordWrap Then sf.FormatFlags = StringFormatFlags.NoWrap
            Return sf
        End Function

        ''' <summary>Outline lines and the +/- symbol of a node row in the tree column.</summary>
        Private Sub DrawTree(ByVal g As Graphics, ByVal r As Integer, ByVal rect As Rectangle)
            Dim ind = _tree.Indent, lv = _rows(r)._level, cy = rect.Y + rect.Height \ 2
            Dim cx = rect.X + lv * ind + ind \ 2
            If (_tree.Style And TreeStyleFlags.Lines) <> 0 Then
                Using p As New Pen(Color.Gray) With {.DashStyle = DashStyle.Dot}
                    g.DrawLine(p, cx, cy, rect.X + (lv + 1) * ind - 2, cy)
                    Dim first = r = _rowColl.Fixed
                    g.DrawLine(p, cx, If(first, cy, rect.Y), cx, If(HasNextSibling(r), rect.Bottom, cy))
                    Dim a = r
                    For k = lv - 1 To 0 Step -1
                        Dim j = a - 1
                        While j >= _rowColl.Fixed AndAlso _rows(j).TreeLevel > k
                            j -= 1
                        End While
                        If j < _rowColl.Fixed OrElse _rows(j).TreeLevel <> k Then Exit For
                        a = j
                        If HasNextSibling(a) Then g.DrawLine(p, rect.X + k * ind + ind \ 2, rect.Y, rect.X + k * ind + ind \ 2, rect.Bottom)
                    Next
                End Using
            End If
            If (_tree.Style And TreeStyleFlags.Symbols) <> 0 AndAlso NodeHasChildren(r) Then
                Dim box As New Rectangle(cx - 4, cy - 4, 8, 8)
                g.FillRectangle(Brushes.White, box)
                g.DrawRectangle(Pens.Gray, box)
                g.DrawLine(Pens.Black, cx - 2, cy, cx + 2, cy)
                If _rows(r)._collapsed Then g.DrawLine(Pens.Black, cx, cy - 2, cx, cy + 2)
            End If
        End Sub

        Private Sub DrawButton(ByVal g As Graphics, ByVal rect As Rectangle)
            g.FillRectangle(SystemBrushes.Control, rect)
            ControlPaint.DrawBorder3D(g, rect, Border3DStyle.Raised)
            Dim cx = rect.X + rect.Width \ 2, cy = rect.Y + rect.Height \ 2
            If _btn = 1 Then
                g.FillPolygon(Brushes.Black, New Point() {New Point(cx - 3, cy - 1), New Point(cx + 4, cy - 1), New Point(cx, cy + 3)})
            Else
                For i = -1 To 1
                    g.FillRectangle(Brushes.Black, cx + i * 3 - 1, cy + 2, 2, 2)
                Next
            End If
        End Sub

#End Region

#Region "Cursor and selection"

        ''' <summary>The cursor row; -1 means no cursor. Setting it moves cursor and selection and raises the selection events.</summary>
        Public Property Row() As Integer
            Get
                Return _row
            End Get
            Set(ByVal value As Integer)
                Dim c = _col
                If value >= 0 AndAlso (c < 0 OrElse c >= _cols.Count) Then c = NextCol(-1, 1)
                SetCursor(value, c, value, c)
            End Set
        End Property

        Public Property Col() As Integer
            Get
                Return _col
            End Get
            Set(ByVal value As Integer)
                SetCursor(_row, value, _row, value)
            End Set
        End Property

        ''' <summary>The selected block, normalised.</summary>
        Public ReadOnly Property Selection() As CellRange
            Get
                If _row < 0 Then Return New CellRange(Me, -1, _col, -1, _col)
                Return New CellRange(Me, _row, _col, If(_rowSel < 0, _row, _rowSel), If(_colSel < 0, _col, _colSel))
            End Get
        End Property

        Public Overloads Sub [Select](ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer)
            SetCursor(r1, c1, r2, c2)
        End Sub

        ''' <summary>
        ''' Moves cursor and selection, then raises AfterRowColChange, AfterSelChange, EnterCell and
        ''' the cursor-time BeforeEdit. Handlers may move the cursor again; the outer call then stops.
        ''' </summary>
        Private Sub SetCursor(ByVal r As Integer, ByVal c As Integer, ByVal rs As Integer, ByVal cs As Integer)
            ' Cell is the only SelectionMode that narrows the block here. Row, RowRange, Column
            ' and the other SelectionModeEnum values get no whole-row or whole-column selection in
            ' this stub, unlike C1FlexGrid, so only the cursor-to-selection block is highlighted.
            If SelectionMode = SelectionModeEnum.Cell Then rs = r : cs = c
            If r = _row AndAlso c = _col AndAlso rs = _rowSel AndAlso cs = _colSel Then Return
            If _editor IsNot Nothing AndAlso Not Commit() Then Return
            r = If(r < 0, -1, ClampRow(r)) : rs = If(r < 0, -1, ClampRow(rs))
            c = Math.Max(-1, Math.Min(c, _cols.Count - 1)) : cs = Math.Max(-1, Math.Min(cs, _cols.Count - 1))
            If r = _row AndAlso c = _col AndAlso rs = _rowSel AndAlso cs = _colSel Then Return
            Dim oldSel = Selection, moved = r <> _row OrElse c <> _col
            _row = r : _col = c : _rowSel = rs : _colSel = cs
            If moved Then _btn = 0
            ShowCell(r, c)
            Changed(False)
            Dim e As New RangeEventArgs(oldSel, Selection)
            If moved Then RaiseEvent AfterRowColChange(Me, e)
            RaiseEvent AfterSelChange(Me, e)
            If Not moved OrElse _row <> r OrElse _col <> c OrElse r < _rowColl.Fixed OrElse c < 0 Then Return
            RaiseEvent EnterCell(Me, EventArgs.Empty)
            If _row = r AndAlso _col = c Then RefreshButton()
        End Sub

        ''' <summary>BeforeEdit as the cursor lands on a cell: decides the cell button (and lets the form set FocusRect).</summary>
        Private Sub RefreshButton()
            _btn = 0
            If Not AllowEditing OrElse _row < _rowColl.Fixed OrElse _col < 0 Then Return
            Dim e As New RowColEventArgs(_row, _col)
            RaiseEvent BeforeEdit(Me, e)
            If Not e.Cancel AndAlso _col >= 0 AndAlso _col < _cols.Count Then _btn = ButtonKind(_cols(_col).ComboList)
            Changed(False)
        End Sub

        Private Shared Function ButtonKind(ByVal list As String) As Integer
            If String.IsNullOrEmpty(list) Then Return 0
            Return If(list = "..." OrElse list = "|...", 2, 1)
        End Function

        ''' <summary>Next visible scrollable row from r in direction d (d = 0: r itself if visible); r if none.</summary>
        Private Function NextRow(ByVal r As Integer, ByVal d As Integer) As Integer
            Dim j = r + d
            While j >= _rowColl.Fixed AndAlso j < _rows.Count
                If RowH(j) > 0 Then Return j
                j += If(d = 0, 1, d)
            End While
            Return r
        End Function

        Private Function NextCol(ByVal c As Integer, ByVal d As Integer) As Integer
            Dim j = c + d
            While j >= 0 AndAlso j < _cols.Count
                If ColW(j) > 0 Then Return j
                j += d
            End While
            Return c
        End Function

        Private Sub MoveBy(ByVal dr As Integer, ByVal dc As Integer, ByVal extend As Boolean)
            If _rows.Count <= _rowColl.Fixed OrElse _cols.Count = 0 Then Return
            extend = extend AndAlso SelectionMode = SelectionModeEnum.Default AndAlso _row >= 0
            If _row < 0 Then
                Dim fr = NextRow(_rowColl.Fixed - 1, 1), fc = If(_col >= 0 AndAlso ColW(_col) > 0, _col, NextCol(-1, 1))
                SetCursor(fr, fc, fr, fc)
                Return
            End If
            Dim r = If(extend, _rowSel, _row), c = If(extend, _colSel, _col)
            For i = 1 To Math.Abs(dr)
                r = NextRow(r, Math.Sign(dr))
            Next
            For i = 1 To Math.Abs(dc)
                Dim mi = MergeIndex(r, c)
                If dc > 0 AndAlso mi >= 0 Then c = Math.Min(_merged.List(mi).c2, _cols.Count - 1)
                Dim n = NextCol(c, Math.Sign(dc))
                If n = c Then Exit For
                c = n
            Next
            If extend Then
                SetCursor(_row, _col, r, c)
            Else
                Dim s = SourceCell(r, c)
                SetCursor(s.Y, s.X, s.Y, s.X)
            End If
        End Sub

#End Region

#Region "Keyboard and mouse"

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        ''' <summary>
        ''' Every printable character, Alt aside, is the grid's: under Mono one the control leaves
        ''' unclaimed goes to the form's mnemonics (the menu bar's access letters) instead.
        ''' </summary>
        Protected Overrides Function IsInputChar(ByVal charCode As Char) As Boolean
            Return (Not Char.IsControl(charCode) AndAlso (ModifierKeys And Keys.Alt) = 0) OrElse MyBase.IsInputChar(charCode)
        End Function

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled OrElse _editor IsNot Nothing Then Return
            Dim page = Math.Max(1, (View().Height - MakeLayout(False).FixedH) \ DefRowH() - 1)
            Select Case e.KeyCode
                Case Keys.Up : MoveBy(-1, 0, e.Shift)
                Case Keys.Down : If e.Alt Then StartEdit(Nothing, True) Else MoveBy(1, 0, e.Shift)
                Case Keys.Left : MoveBy(0, -1, e.Shift)
                Case Keys.Right : MoveBy(0, 1, e.Shift)
                Case Keys.PageUp : MoveBy(-page, 0, e.Shift)
                Case Keys.PageDown : MoveBy(page, 0, e.Shift)
                Case Keys.Home : If e.Control Then MoveBy(-_rows.Count, 0, e.Shift) Else MoveBy(0, -_cols.Count, e.Shift)
                Case Keys.End : If e.Control Then MoveBy(_rows.Count, 0, e.Shift) Else MoveBy(0, _cols.Count, e.Shift)
                Case Keys.F2 : StartEdit()
                Case Keys.F4 : StartEdit(Nothing, True)
                Case Else : Return
            End Select
            e.Handled = True
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If e.Handled OrElse _editor IsNot Nothing OrElse Char.IsControl(e.KeyChar) Then Return
            StartEdit(e.KeyChar.ToString())
            e.Handled = True
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If CanFocus AndAlso Not Focused Then Focus()
            Dim be As New BeforeMouseDownEventArgs(e)
            RaiseEvent BeforeMouseDown(Me, be)
            If Not be.Cancel AndAlso e.Button = MouseButtons.Left Then
                Dim ht = HitTest(e.X, e.Y)
                If ht.Kind = 1 Then
                    Dim s = SourceCell(ht.Row, ht.Column), n = _rows(s.Y).Node
                    n.Expanded = Not n.Expanded
                    If _row >= 0 AndAlso RowH(_row) = 0 Then Row = s.Y
                ElseIf ht.Kind = 2 Then
                    ButtonClick()
                ElseIf ht.Kind = 0 AndAlso ht.Row >= _rowColl.Fixed Then
                    Dim s = SourceCell(ht.Row, ht.Column)
                    If (ModifierKeys And Keys.Shift) <> 0 AndAlso SelectionMode = SelectionModeEnum.Default AndAlso _row >= 0 Then
                        SetCursor(_row, _col, s.Y, s.X)
                    Else
                        SetCursor(s.Y, s.X, s.Y, s.X)
                    End If
                    _dragging = True
                End If
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If Not _dragging OrElse e.Button <> MouseButtons.Left OrElse SelectionMode <> SelectionModeEnum.Default OrElse _row < 0 Then Return
            Dim ht = HitTest(e.X, e.Y)
            If ht.Row >= _rowColl.Fixed AndAlso ht.Column >= 0 Then SetCursor(_row, _col, ht.Row, ht.Column)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            _dragging = False
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Left Then
                Dim ht = HitTest(e.X, e.Y)
                If ht.Kind = 0 AndAlso ht.Row >= _rowColl.Fixed AndAlso SourceCell(ht.Row, ht.Column) = New Point(_col, _row) Then StartEdit()
            End If
            MyBase.OnMouseDoubleClick(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            If _editor IsNot Nothing Then Commit()
            _sy -= Math.Sign(e.Delta) * 3 * DefRowH()
            SyncScroll()
            Invalidate()
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e) : Invalidate()
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e) : Invalidate()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e) : Changed(True)
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            MyBase.OnFontChanged(e) : Changed(True)
        End Sub

        Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
            MyBase.OnParentChanged(e) : Changed(True)
        End Sub

#End Region

#Region "Editing"

        ''' <summary>BeforeEdit, then a TextBox or ComboBox over the cursor cell (per the column's ComboList).</summary>
        Private Sub StartEdit(Optional ByVal initial As String = Nothing, Optional ByVal drop As Boolean = False)
            If _editor IsNot Nothing OrElse Not AllowEditing Then Return
            Dim r = _row, c = _col
            If r < _rowColl.Fixed OrElse r >= _rows.Count OrElse c < 0 OrElse c >= _cols.Count Then Return
            Dim e As New RowColEventArgs(r, c)
            RaiseEvent BeforeEdit(Me, e)
            If r <> _row OrElse c <> _col Then Return
            _btn = If(e.Cancel, 0, ButtonKind(_cols(c).ComboList))
            Changed(False)
            If e.Cancel OrElse _cols(c).ComboList = "..." Then Return
            Dim list = _cols(c).ComboList, st = ResolveStyle(r, c, False)
            Dim L = MakeLayout(True), rect = CellRect(L, r, c), ind = TreeIndent(r, c)
            rect = New Rectangle(rect.X + ind, rect.Y, rect.Width - ind - 1 - If(_btn = 2, BtnW, 0), rect.Height - 1)
            If rect.Width <= 4 OrElse rect.Height <= 0 Then Return
            ' A cell whose column has no ComboList always gets a TextBox here, whatever its data
            ' type, unlike C1FlexGrid, which shows a check box for Boolean columns and a date
            ' picker for DateTime columns.
            If list = "" OrElse list = "|..." Then
                If _tb Is Nothing Then _tb = New TextBox With {.BorderStyle = System.Windows.Forms.BorderStyle.None, .Visible = False} : Controls.Add(_tb)
                _tb.Text = If(initial, GetDataDisplay(r, c))
                _editor = _tb
            Else
                If _cb Is Nothing Then _cb = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDown, .Visible = False} : Controls.Add(_cb)
                _pureList = Not list.StartsWith("|")
                _cb.Items.Clear()
                For Each s In list.Split("|"c)
                    If s <> "" Then _cb.Items.Add(s)
                Next
                _cb.Text = If(initial IsNot Nothing AndAlso Not _pureList, initial, GetDataDisplay(r, c))
                _editor = _cb
            End If
            _editRow = r : _editCol = c
            _editor.Font = st._font
            _editor.BackColor = st._back : _editor.ForeColor = st._fore
            If _editor Is _tb Then
                _tb.SetBounds(rect.X + 2, rect.Y + Math.Max(0, (rect.Height - _tb.PreferredHeight) \ 2), rect.Width - 2, Math.Min(rect.Height, _tb.PreferredHeight))
            Else
                _cb.SetBounds(rect.X, rect.Y, rect.Width + 1, rect.Height)
            End If
            _editor.Visible = True
            _editor.Focus()
            If _editor Is _tb Then
                If initial IsNot Nothing Then _tb.SelectionStart = _tb.Text.Length Else _tb.SelectAll()
            ElseIf initial IsNot Nothing AndAlso Not _pureList Then
                _cb.SelectionStart = _cb.Text.Length
            ElseIf drop Then
                _cb.DroppedDown = True
            End If
        End Sub

        ''' <summary>
        ''' Ends the edit: ValidateEdit (cell still holds the old value, Editor.Text the new text),
        ''' store Editor.Text, close the editor, AfterEdit. Returns False if ValidateEdit cancelled.
        ''' </summary>
        Private Function Commit() As Boolean
            If _editor Is Nothing OrElse _committing Then Return True
            Dim r = _editRow, c = _editCol, ve As New ValidateEditEventArgs(r, c)
            _committing = True
            Try
                RaiseEvent ValidateEdit(Me, ve)
            Finally
                _committing = False
            End Try
            If _editor Is Nothing Then Return True
            If ve.Cancel Then _editor.Focus() : Return False
            Dim txt = _editor.Text
            CloseEditor()
            If r < _rows.Count AndAlso c < _cols.Count Then Item(r, c) = txt
            RaiseEvent AfterEdit(Me, New RowColEventArgs(r, c))
            Return True
        End Function

        Private Sub CloseEditor()
            Dim ed = _editor
            If ed Is Nothing Then Return
            _editor = Nothing
            If ed Is _cb AndAlso _cb.DroppedDown Then _cb.DroppedDown = False
            ' a message box inside ValidateEdit leaves the form's active control on the editor
            Dim f = FindForm()
            If CanFocus AndAlso (ed.ContainsFocus OrElse (f IsNot Nothing AndAlso f.ActiveControl Is ed)) Then Focus()
            ed.Visible = False
            Changed(False)
        End Sub

        ''' <summary>Commits any open edit at once (toolbar buttons call it before records shift).</summary>
        Public Function FinishEditing() As Boolean
            Return Commit()
        End Function

        Private Sub ButtonClick()
            Dim r = _row, c = _col
            If _btn = 1 Then
                If _editor Is Nothing Then StartEdit(Nothing, True) Else If _editor Is _cb Then _cb.DroppedDown = True
            ElseIf _btn = 2 Then
                If _editor IsNot Nothing AndAlso Not Commit() Then Return
                If r = _row AndAlso c = _col Then RaiseEvent CellButtonClick(Me, New RowColEventArgs(r, c))
            End If
        End Sub

        Private Sub Editor_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles _tb.KeyDown, _cb.KeyDown
            Select Case e.KeyCode
                Case Keys.Enter
                    e.SuppressKeyPress = True : e.Handled = True : Commit()
                Case Keys.Escape
                    e.SuppressKeyPress = True : e.Handled = True : CloseEditor()
                Case Keys.Up, Keys.Down
                    If sender Is _tb Then
                        e.Handled = True
                        If Commit() Then MoveBy(If(e.KeyCode = Keys.Up, -1, 1), 0, False)
                    End If
            End Select
        End Sub

        Private Sub Combo_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles _cb.KeyPress
            If _pureList AndAlso Not Char.IsControl(e.KeyChar) Then e.Handled = True
        End Sub

        Private Sub Combo_Picked(ByVal sender As Object, ByVal e As EventArgs) Handles _cb.SelectionChangeCommitted
            If _cb.SelectedIndex < 0 OrElse _editor IsNot _cb Then Return
            _cb.Text = CStr(_cb.SelectedItem)
            If IsHandleCreated Then BeginInvoke(New MethodInvoker(Sub() If _editor Is _cb Then Commit()))
        End Sub

        ''' <summary>Focus moving elsewhere (another control or window) commits the edit.</summary>
        Private Sub Editor_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles _tb.Leave, _cb.Leave, _tb.LostFocus, _cb.LostFocus
            If sender Is _editor AndAlso Not (sender Is _cb AndAlso _cb.DroppedDown) Then Commit()
        End Sub

#End Region

    End Class

End Namespace
