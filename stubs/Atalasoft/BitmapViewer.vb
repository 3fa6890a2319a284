' Stand-in for the Atalasoft dotImage WinControls viewer (BitmapViewer and BorderContainer) that
' frmCad uses to show the site plan bitmap drawn by clsCad: zoom, fit modes, scroll bars, pan,
' click and area zoom. The program handles the mouse wheel itself (img1_MouseWheel), so the
' viewer never scrolls on the wheel; it only raises the event.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Atalasoft.Imaging.WinControls

    ''' <summary>
    ''' Only Always and Auto are used by the program; Auto shows each scroll bar when the zoomed
    ''' image does not fit.
    ''' </summary>
    Public Enum ScrollBarVisibility
        None = 0
        Always = 1
        Auto = 2
    End Enum

    Public Enum AutoZoomMode
        None = 0
        BestFit = 1
        FitToWidth = 2
        FitToHeight = 3
    End Enum

    Public Enum MouseToolType
        None = 0
        Pan = 1
        ZoomIn = 2
        ZoomArea = 3
    End Enum

    ''' <summary>
    ''' Settings of the magnifier tool; the program sets them in the designer but never selects the
    ''' tool, so they are only stored.
    ''' </summary>
    Public Class Magnifier
        Public Property BackColor As Color = Color.White
        Public Property BorderColor As Color = Color.Black
        Public Property Size As Size = New Size(100, 100)
    End Class

    ''' <summary>
    ''' A plain frame: a one-pixel border round the control, no text.
    ''' </summary>
    Public Class BorderContainer
        Inherits Control

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint, True)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            e.Graphics.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1)
            MyBase.OnPaint(e)
        End Sub
    End Class

    ''' <summary>
    ''' Shows Image at Zoom times its pixel size (1.0 = one image pixel per screen pixel), centred
    ''' when smaller than the view, with scroll bars when larger.
    ''' </summary>
    Public Class BitmapViewer
        Inherits Control

        Private WithEvents HBar As New HScrollBar
        Private WithEvents VBar As New VScrollBar
        Private _Image As Image
        Private _Zoom As Double = 1
        Private _AutoZoom As AutoZoomMode = AutoZoomMode.None
        Private _ScrollBarStyle As ScrollBarVisibility = ScrollBarVisibility.Auto
        Private _MouseTool As MouseToolType = MouseToolType.None
        ' Mouse drag state: the press point, the scroll position at the press, and the rubber band.
        Private DragStart As Point
        Private DragScroll As Point
        Private Dragging As Boolean = False
        Private Laying_Out As Boolean = False
        Private Band As Rectangle = Rectangle.Empty

        Public ReadOnly Property Magnifier As New Magnifier
        Public Property Selection As Object

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            HBar.Visible = False : VBar.Visible = False
            Controls.Add(HBar) : Controls.Add(VBar)
        End Sub

#Region "Properties"

        Public Property Image As Image
            Get
                Return _Image
            End Get
            Set(ByVal value As Image)
                _Image = value
                HBar.Value = 0 : VBar.Value = 0
                If _AutoZoom <> AutoZoomMode.None Then Apply_AutoZoom() Else Layout_Bars()
                Invalidate()
            End Set
        End Property

        ''' <summary>
        ''' Setting the zoom from code keeps the image point at the centre of the view where it is.
        ''' </summary>
        Public Property Zoom As Double
            Get
                Return _Zoom
            End Get
            Set(ByVal value As Double)
                If value <= 0 Then Exit Property
                Dim V As Rectangle = View_Rect()
                Set_Zoom_At(value, New Point(V.Width \ 2, V.Height \ 2))
            End Set
        End Property

        ''' <summary>
        ''' A fit mode is applied at once against the present size; None keeps the zoom it left.
        ''' </summary>
        Public Property AutoZoom As AutoZoomMode
            Get
                Return _AutoZoom
            End Get
            Set(ByVal value As AutoZoomMode)
                _AutoZoom = value
                Apply_AutoZoom()
            End Set
        End Property

        Public Property ScrollBarStyle As ScrollBarVisibility
            Get
                Return _ScrollBarStyle
            End Get
            Set(ByVal value As ScrollBarVisibility)
                _ScrollBarStyle = value
                ' Showing a bar paints at once under Mono, and a Paint handler may set the style
                ' again: the nested call only stores it.
                If Laying_Out Then Exit Property
                Laying_Out = True
                Try
                    Layout_Bars()
                Finally
                    Laying_Out = False
                End Try
                Invalidate()
            End Set
        End Property

        Public Property MouseTool As MouseToolType
            Get
                Return _MouseTool
            End Get
            Set(ByVal value As MouseToolType)
                _MouseTool = value
                Select Case value
                    Case MouseToolType.Pan : Cursor = Cursors.Hand
                    Case MouseToolType.ZoomIn, MouseToolType.ZoomArea : Cursor = Cursors.Cross
                    Case Else : Cursor = Cursors.Default
                End Select
            End Set
        End Property

#End Region

#Region "Layout"

        ''' <summary>
        ''' Zoomed image size in screen pixels.
        ''' </summary>
        Private Function Image_Size() As Size
            If _Image Is Nothing Then Return Size.Empty
            Return New Size(CInt(Math.Ceiling(_Image.Width * _Zoom)), CInt(Math.Ceiling(_Image.Height * _Zoom)))
        End Function

        Private Function View_Rect() As Rectangle
            Return New Rectangle(0, 0, Width - If(VBar.Visible, VBar.Width, 0), Height - If(HBar.Visible, HBar.Height, 0))
        End Function

        ''' <summary>
        ''' Shows the bars the zoomed image needs (one bar can make the other needed) and sets their
        ''' ranges, keeping the positions inside them.
        ''' </summary>
        Private Sub Layout_Bars()
            Dim S As Size = Image_Size()
            Dim W As Integer = Width, H As Integer = Height
            Dim NeedH, NeedV As Boolean
            If _ScrollBarStyle = ScrollBarVisibility.Always Then
                NeedH = True : NeedV = True
            ElseIf _ScrollBarStyle = ScrollBarVisibility.Auto Then
                NeedH = S.Width > W : NeedV = S.Height > H
                If NeedH And Not NeedV Then NeedV = S.Height > H - HBar.Height
                If NeedV And Not NeedH Then NeedH = S.Width > W - VBar.Width
            End If
            If NeedV Then W -= VBar.Width
            If NeedH Then H -= HBar.Height
            Set_Bar(HBar, NeedH, S.Width, W)
            Set_Bar(VBar, NeedV, S.Height, H)
            HBar.SetBounds(0, Height - HBar.Height, Math.Max(W, 1), HBar.Height)
            VBar.SetBounds(Width - VBar.Width, 0, VBar.Width, Math.Max(H, 1))
        End Sub

        Private Sub Set_Bar(ByVal B As ScrollBar, ByVal Show As Boolean, ByVal Total As Integer, ByVal View As Integer)
            Dim Limit As Integer = Math.Max(0, Total - View)
            Dim V As Integer = Math.Min(Math.Max(B.Value, 0), Limit)
            ' The range first: Mono cuts a LargeChange beyond the present range down to it.
            B.Minimum = 0
            B.Maximum = Limit + Math.Max(View, 1) - 1
            B.LargeChange = Math.Max(View, 1)
            B.SmallChange = Math.Max(View \ 10, 1)
            B.Value = V
            B.Visible = Show
        End Sub

        ''' <summary>
        ''' Screen position of the image's top-left corner: centred when smaller than the view,
        ''' otherwise moved by the scroll positions.
        ''' </summary>
        Private Function Origin() As Point
            Dim S As Size = Image_Size(), V As Rectangle = View_Rect()
            Dim X As Integer = If(S.Width <= V.Width, (V.Width - S.Width) \ 2, -HBar.Value)
            Dim Y As Integer = If(S.Height <= V.Height, (V.Height - S.Height) \ 2, -VBar.Value)
            Return New Point(X, Y)
        End Function

        ''' <summary>
        ''' Changes the zoom so that the image point under the view point P stays under it.
        ''' </summary>
        Private Sub Set_Zoom_At(ByVal Z As Double, ByVal P As Point)
            Dim O As Point = Origin()
            Dim IX As Double = (P.X - O.X) / _Zoom, IY As Double = (P.Y - O.Y) / _Zoom
            _Zoom = Z
            Layout_Bars()
            Scroll_To(CInt(IX * Z - P.X), CInt(IY * Z - P.Y))
        End Sub

        Private Sub Scroll_To(ByVal X As Integer, ByVal Y As Integer)
            HBar.Value = Math.Min(Math.Max(X, 0), Math.Max(0, HBar.Maximum - HBar.LargeChange + 1))
            VBar.Value = Math.Min(Math.Max(Y, 0), Math.Max(0, VBar.Maximum - VBar.LargeChange + 1))
            Invalidate()
        End Sub

        Private Sub Apply_AutoZoom()
            If _Image Is Nothing OrElse _Image.Width < 1 OrElse _Image.Height < 1 OrElse Width < 1 OrElse Height < 1 Then Exit Sub
            Dim IW As Double = _Image.Width, IH As Double = _Image.Height
            Select Case _AutoZoom
                Case AutoZoomMode.BestFit
                    _Zoom = Math.Min(Width / IW, Height / IH)
                Case AutoZoomMode.FitToWidth
                    _Zoom = Width / IW
                    If IH * _Zoom > Height Then _Zoom = (Width - VBar.Width) / IW
                Case AutoZoomMode.FitToHeight
                    _Zoom = Height / IH
                    If IW * _Zoom > Width Then _Zoom = (Height - HBar.Height) / IH
                Case Else
                    Exit Sub
            End Select
            HBar.Value = 0 : VBar.Value = 0
            Layout_Bars()
            Invalidate()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            If _AutoZoom <> AutoZoomMode.None Then Apply_AutoZoom() Else Layout_Bars()
            Invalidate()
        End Sub

        Private Sub Bar_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles HBar.Scroll, VBar.Scroll
            Invalidate()
        End Sub

#End Region

#Region "Painting"

        ''' <summary>
        ''' Draws only the visible part of the image into an explicit destination rectangle (the
        ''' plan is a 300 dpi bitmap, which DrawImage would otherwise scale by its resolution), then
        ''' raises Paint.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            g.Clear(BackColor)
            If _Image IsNot Nothing Then
                Dim O As Point = Origin(), S As Size = Image_Size()
                Dim D As Rectangle = Rectangle.Intersect(New Rectangle(O, S), View_Rect())
                If D.Width > 0 AndAlso D.Height > 0 Then
                    Dim Src As New RectangleF(CSng((D.X - O.X) / _Zoom), CSng((D.Y - O.Y) / _Zoom),
                                              CSng(D.Width / _Zoom), CSng(D.Height / _Zoom))
                    g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear
                    g.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                    g.DrawImage(_Image, D, Src, GraphicsUnit.Pixel)
                End If
            End If
            If Not Band.IsEmpty Then
                Using P As New Pen(Color.Black) With {.DashStyle = Drawing2D.DashStyle.Dash}
                    g.DrawRectangle(P, Band)
                End Using
            End If
            MyBase.OnPaint(e)
        End Sub

#End Region

#Region "Mouse tools"

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            Focus()
            DragStart = e.Location
            DragScroll = New Point(HBar.Value, VBar.Value)
            Dragging = (e.Button = MouseButtons.Left)
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            If Dragging Then
                Select Case _MouseTool
                    Case MouseToolType.Pan
                        Scroll_To(DragScroll.X - (e.X - DragStart.X), DragScroll.Y - (e.Y - DragStart.Y))
                    Case MouseToolType.ZoomArea
                        Band = Rectangle.FromLTRB(Math.Min(DragStart.X, e.X), Math.Min(DragStart.Y, e.Y),
                                                  Math.Max(DragStart.X, e.X), Math.Max(DragStart.Y, e.Y))
                        Invalidate()
                End Select
            End If
            MyBase.OnMouseMove(e)
        End Sub

        ''' <summary>
        ''' Zoom in: left click enlarges by 1.25 about the click point, right click reduces. Area
        ''' zoom: the dragged rectangle fills the view, centred; a plain click acts as zoom in.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            Dim B As Rectangle = Band
            Band = Rectangle.Empty
            Dragging = False
            If _Image IsNot Nothing Then
                Select Case _MouseTool
                    Case MouseToolType.ZoomIn
                        Click_Zoom(e)
                    Case MouseToolType.ZoomArea
                        If B.Width < 4 OrElse B.Height < 4 Then
                            Click_Zoom(e)
                        ElseIf e.Button = MouseButtons.Left Then
                            Dim V As Rectangle = View_Rect()
                            Dim Z As Double = _Zoom * Math.Min(V.Width / B.Width, V.Height / B.Height)
                            Dim C As New Point(B.X + B.Width \ 2, B.Y + B.Height \ 2)
                            Set_Zoom_At(Z, C)
                            ' Now move the band's centre (still under C) to the view's centre.
                            V = View_Rect()
                            Scroll_To(HBar.Value + C.X - V.Width \ 2, VBar.Value + C.Y - V.Height \ 2)
                        End If
                End Select
            End If
            Invalidate()
            MyBase.OnMouseUp(e)
        End Sub

        Private Sub Click_Zoom(ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Left Then Set_Zoom_At(_Zoom * 1.25, e.Location)
            If e.Button = MouseButtons.Right Then Set_Zoom_At(_Zoom / 1.25, e.Location)
        End Sub

#End Region

    End Class

End Namespace
