' Stands in for ComponentOne's C1FlexGrid (C1.Win.C1FlexGrid.C1FlexGrid): printing through the
' framework's PrintDocument, comma-separated text export and Excel (.xls) export through NPOI.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports System.Windows.Forms
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.Util

Namespace C1.Win.C1FlexGrid

    Partial Public Class C1FlexGrid

#Region "Export"

        ''' <summary>Rows (or columns) to export: fixed ones only with IncludeFixedCells, hidden ones left out with VisibleOnly.</summary>
        Private Function ExportIndices(ByVal count As Integer, ByVal fixedCount As Integer, ByVal size As Func(Of Integer, Integer), ByVal flags As FileFlags) As List(Of Integer)
            Dim list As New List(Of Integer)
            For i = 0 To count - 1
                If i < fixedCount AndAlso (flags And FileFlags.IncludeFixedCells) = 0 Then Continue For
                If (flags And FileFlags.VisibleOnly) <> 0 AndAlso size(i) <= 0 Then Continue For
                list.Add(i)
            Next
            Return list
        End Function

        ''' <summary>Writes the displayed text as comma-separated lines (UTF-8). I/O errors propagate.</summary>
        Public Sub SaveGrid(ByVal fileName As String, ByVal format As FileFormatEnum, ByVal flags As FileFlags)
            Dim sep = If(format = FileFormatEnum.TextTab, vbTab, ",")
            Dim rows = ExportIndices(_rows.Count, _rowColl.Fixed, AddressOf RowH, flags)
            Dim cols = ExportIndices(_cols.Count, _colColl.Fixed, AddressOf ColW, flags)
            Using w As New StreamWriter(fileName, False, New System.Text.UTF8Encoding(True))
                For Each r In rows
                    Dim fields As New List(Of String)
                    For Each c In cols
                        Dim t = GetDataDisplay(r, c)
                        If t.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf, ControlChars.Tab}) >= 0 Then t = """" & t.Replace("""", """""") & """"
                        fields.Add(t)
                    Next
                    w.Write(String.Join(sep, fields) & vbCrLf)
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Adds (or replaces) worksheet sheetName in the .xls workbook fileName and keeps the other
        ''' sheets. A file that is not a readable workbook is overwritten. Errors propagate.
        ''' </summary>
        Public Sub SaveExcel(ByVal fileName As String, ByVal sheetName As String, ByVal flags As FileFlags)
            Dim wb As HSSFWorkbook = Nothing
            If File.Exists(fileName) Then
                Try
                    Using fs As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                        wb = New HSSFWorkbook(fs)
                    End Using
                Catch ex As Exception
                    wb = Nothing
                End Try
            End If
            If wb Is Nothing Then wb = New HSSFWorkbook()
            Dim name = sheetName
            For Each ch In ":\/?*[]"
                name = name.Replace(ch, "_"c)
            Next
            If name.Length > 31 Then name = name.Substring(0, 31)
            If name = "" Then name = "Sheet1"
            Dim pos = wb.GetSheetIndex(name)
            If pos >= 0 Then wb.RemoveSheetAt(pos)
            Dim sh = wb.CreateSheet(name)
            If pos >= 0 Then wb.SetSheetOrder(name, pos)

            ' every row and column is written (hidden ones as hidden) so merged ranges keep their place
            Dim rows = ExportIndices(_rows.Count, _rowColl.Fixed, AddressOf RowH, flags And Not FileFlags.VisibleOnly)
            Dim cols = ExportIndices(_cols.Count, _colColl.Fixed, AddressOf ColW, flags And Not FileFlags.VisibleOnly)
            Dim bold = wb.CreateCellStyle(), boldFont = wb.CreateFont()
            boldFont.IsBold = True : bold.SetFont(boldFont)
            For j = 0 To cols.Count - 1
                Dim w = ColW(cols(j))
                If w <= 0 Then sh.SetColumnHidden(j, True) Else sh.SetColumnWidth(j, Math.Min(255 * 256, w * 256 \ 7 + 256))
            Next
            For i = 0 To rows.Count - 1
                Dim r = rows(i), xr = sh.CreateRow(i)
                If RowH(r) <= 0 Then xr.ZeroHeight = True
                For j = 0 To cols.Count - 1
                    Dim v = Item(r, cols(j))
                    If v Is Nothing Then Continue For
                    Dim cell = xr.CreateCell(j)
                    If TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Integer OrElse TypeOf v Is Decimal OrElse TypeOf v Is Long OrElse TypeOf v Is Short Then
                        cell.SetCellValue(CDbl(v))
                    Else
                        cell.SetCellValue(GetDataDisplay(r, cols(j)))
                    End If
                    Dim st = ResolveStyle(r, cols(j), False)
                    If st._font IsNot Nothing AndAlso st._font.Bold Then cell.CellStyle = bold
                Next
            Next
            If (flags And FileFlags.IncludeMergedRanges) <> 0 Then
                For Each rg In _merged.List
                    Dim a = rows.IndexOf(rg.r1), b = rows.IndexOf(Math.Min(rg.r2, _rows.Count - 1))
                    Dim c1 = cols.IndexOf(rg.c1), c2 = cols.IndexOf(Math.Min(rg.c2, _cols.Count - 1))
                    If a >= 0 AndAlso b >= 0 AndAlso c1 >= 0 AndAlso c2 >= 0 AndAlso (b > a OrElse c2 > c1) Then
                        sh.AddMergedRegion(New CellRangeAddress(a, b, c1, c2))
                    End If
                Next
            End If
            Using fs As New FileStream(fileName, FileMode.Create, FileAccess.Write)
                wb.Write(fs)
            End Using
        End Sub

#End Region

#Region "Printing"

        Private _pLay As Lay
        Private _pPages As List(Of List(Of Integer))
        Private _pPage As Integer
        Private _pFlags As PrintGridFlags
        Private _pScale As Single
        Private ReadOnly _pFonts As New Dictionary(Of Font, Font)
        ' Mono's printer graphics draw text 1/0.72 times its size (a point taken for a hundredth of an inch).
        Private Shared ReadOnly TextFix As Single = If(Type.GetType("Mono.Runtime") Is Nothing, 1.0F, 0.72F)

        ''' <summary>
        ''' The font a cell prints in: its size follows the page scale (a screen pixel prints as 1/96
        ''' inch, or less to fit the page width), so the text keeps its place in the cell.
        ''' </summary>
        Friend Function PrintFont(ByVal f As Font, Optional ByVal Scale As Single = 0) As Font
            If Scale = 0 Then Scale = _pScale * 0.96F
            If Not _pFonts.ContainsKey(f) Then _pFonts(f) = New Font(f.FontFamily, f.SizeInPoints * Scale * TextFix, f.Style, GraphicsUnit.Point)
            Return _pFonts(f)
        End Function

        ''' <summary>
        ''' Prints the visible rows and columns through PrintParameters.PrintDocument (as the caller
        ''' configured it), repeating fixed rows on every page, with the tab-separated footer
        ''' ({0} = page, {1} = page count). Returns False (after a message) if printing failed.
        ''' </summary>
        Public Function PrintGrid(ByVal docName As String, ByVal flags As PrintGridFlags) As Boolean
            If _editor IsNot Nothing Then Commit()
            Dim doc = _printer.PrintDocument
            doc.DocumentName = docName
            _pFlags = flags : _pPages = Nothing : _pPage = 0
            _pLay = MakeLayout(False)
            AddHandler doc.PrintPage, AddressOf PrintPage
            Try
                doc.Print()
                Return True
            Catch ex As Exception
                MessageBox.Show("Printing failed: " & ex.Message, docName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Finally
                RemoveHandler doc.PrintPage, AddressOf PrintPage
                For Each f In _pFonts.Values
                    f.Dispose()
                Next
                _pFonts.Clear()
            End Try
        End Function

        ''' <summary>
        ''' Hundredths of an inch per screen pixel: a pixel prints as 1/96 inch, less where the grid
        ''' must shrink to fit the page width.
        ''' </summary>
        Private Function PrintScale(ByVal mb As Rectangle) As Single
            If (_pFlags And PrintGridFlags.FitToPageWidth) = 0 OrElse _pLay.TotalW <= 0 Then Return 100 / 96.0F
            Return Math.Min(100 / 96.0F, CSng(mb.Width / _pLay.TotalW))
        End Function

        Private Sub PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
            Dim g = e.Graphics, mb = e.MarginBounds, L = _pLay
            ' Mono turns a landscape page's margin bounds from the portrait ones (its width is the
            ' paper's height less the top and bottom margins); they are taken from paper and margins.
            If e.PageSettings.Landscape Then
                Dim m = e.PageSettings.Margins, paper = e.PageSettings.PaperSize
                mb = New Rectangle(m.Left, m.Top, paper.Height - m.Left - m.Right, paper.Width - m.Top - m.Bottom)
            End If
            Dim scale = PrintScale(mb)
            ' The page is drawn in points with no transform (0.72 points to the hundredth of an
            ' inch): Mono's printer graphics place and size text correctly only so.
            g.PageUnit = GraphicsUnit.Point
            _pScale = scale
            Dim footH = If(String.IsNullOrEmpty(_printer.Footer), 0, CInt(Math.Ceiling(_printer.FooterFont.GetHeight(100))) + 6)
            If _pPages Is Nothing Then
                ' split the scrollable rows into pages under the repeated fixed rows
                _pPages = New List(Of List(Of Integer))
                Dim avail = (mb.Height - footH) / scale - L.FixedH, cur As New List(Of Integer), used = 0
                For r = _rowColl.Fixed To _rows.Count - 1
                    If L.H(r) <= 0 Then Continue For
                    If cur.Count > 0 AndAlso used + L.H(r) > avail Then _pPages.Add(cur) : cur = New List(Of Integer) : used = 0
                    cur.Add(r) : used += L.H(r)
                Next
                _pPages.Add(cur)
                If (_pFlags And PrintGridFlags.ExtendLastCol) <> 0 AndAlso L.TotalW < mb.Width / scale Then
                    For c = _cols.Count - 1 To 0 Step -1
                        If L.W(c) > 0 Then L.W(c) += CInt(mb.Width / scale) - L.TotalW : L.TotalW = CInt(mb.Width / scale) : Exit For
                    Next
                End If
            End If
            ' page layout in points: fixed rows, then this page's rows; all others get height 0
            Dim Pt = Function(v As Double) CInt(v * 0.72)
            Dim P As New Lay
            ReDim P.X(_cols.Count), P.W(_cols.Count), P.Y(_rows.Count), P.H(_rows.Count)
            For c = 0 To _cols.Count - 1
                P.X(c) = Pt(mb.X + L.X(c) * scale)
                If L.W(c) > 0 Then P.W(c) = Pt(mb.X + (L.X(c) + L.W(c)) * scale) - P.X(c)
            Next
            Dim y = 0
            Dim Place = Sub(r As Integer)
                            P.Y(r) = Pt(mb.Y + y * scale)
                            P.H(r) = Pt(mb.Y + (y + L.H(r)) * scale) - P.Y(r)
                            y += L.H(r)
                        End Sub
            For r = 0 To _rowColl.Fixed - 1
                Place(r)
            Next
            For Each r In _pPages(_pPage)
                Place(r)
            Next
            DrawRows(g, P, 0, _rows.Count - 1, New Rectangle(0, 0, Integer.MaxValue \ 2, Integer.MaxValue \ 2), True)
            If footH > 0 Then
                Dim parts = _printer.Footer.Split(ControlChars.Tab)
                Dim fr As New RectangleF(Pt(mb.X), Pt(mb.Bottom - footH + 6), Pt(mb.Width), Pt(footH - 6))
                For i = 0 To Math.Min(parts.Length, 3) - 1
                    Dim t = parts(i).Replace("{0}", CStr(_pPage + 1)).Replace("{1}", CStr(_pPages.Count))
                    Using sf As New StringFormat With {.Alignment = CType(i, StringAlignment), .LineAlignment = StringAlignment.Center}
                        g.DrawString(t, PrintFont(_printer.FooterFont, 1), Brushes.Black, fr, sf)
                    End Using
                Next
            End If
            _pPage += 1
            e.HasMorePages = _pPage < _pPages.Count
        End Sub

#End Region

    End Class

End Namespace
