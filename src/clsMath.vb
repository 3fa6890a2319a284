''' <summary>
''' Geometry and stress kernels for loads and excavations. Each Integrate_ routine reads the shape
''' variables of one load or excavation group and fills xDeclare.IntgInfo and xDeclare.DrwgInfo:
''' row 0 of IntgInfo holds the outline (nXY points in (0,1..nXY)), the reference point, the level
''' and the overall intensity; rows 1..nInt hold the shape split into axis-aligned, uniformly loaded
''' rectangles with corners 1 = (xmin,ymin), 2 = (xmin,ymax), 3 = (xmax,ymax), 4 = (xmax,ymin) and
''' their pressure in Qo (Pa). Plan coordinates are mm (kFact_XY), levels are 1e-5 m (kFact_Z).
''' clsAnalysis.zCalc_Shape_Stress adds the corner influence factors of those rectangles.
''' </summary>
Public Class clsMath

    'Side of the small square that carries a point load, and width of a line load ribbon (m)
    Private Const kPoint_Side As Double = 0.02
    'Step count used when a step variable (616, 617, 618) is zero or missing
    Private Const kDefault_Steps As Integer = 20

    'Sub-areas collected by the Integrate routines: {x1, y1, x2, y2 (mm), Qo (Pa)}
    Private Rects As New ArrayList
    'Resultant of the collected sub-areas (N)
    Private Total_Force As Double

#Region "Integrate routines"

    Friend Function Integrate_Point(ByVal GroupID As Integer, ByRef Layer As Integer, ByVal Full_Intg As Boolean) As Double
        'Point load: a small square of side kPoint_Side centred on the point, carrying P / side^2
        Dim Row0(4) As strIntgInfo
        Dim X As Double = Num(kLoad_Point_X, GroupID, 1), Y As Double = Num(kLoad_Point_Y, GroupID, 1)
        Dim P As Double = Num(kLoad_P, GroupID, 1)
        Dim Qo As Double = 0
        '
        Row0(0).nXY = 1
        Row0(0).X = To_Units(X) : Row0(0).Y = To_Units(Y)
        Row0(1).X = Row0(0).X : Row0(1).Y = Row0(0).Y
        '
        If Full_Intg Then
            Qo = P / (kPoint_Side * kPoint_Side)
            Add_Rect(X - kPoint_Side / 2, Y - kPoint_Side / 2, X + kPoint_Side / 2, Y + kPoint_Side / 2, Qo)
        End If
        '
        Return Store_Shape(Layer, Row0, Qo)
    End Function

    Friend Function Integrate_Line(ByVal GroupID As Integer, ByRef Layer As Integer, ByVal Full_Intg As Boolean) As Double
        'Line load: dL steps (618) along the line. Each segment becomes the box it spans in X and
        'Y (at least kPoint_Side wide, so a line along an axis is a thin ribbon) carrying w * dL.
        Dim Row0(4) As strIntgInfo
        Dim X1 As Double = Num(kLoad_Line_X, GroupID, 1), Y1 As Double = Num(kLoad_Line_Y, GroupID, 1)
        Dim X2 As Double = Num(kLoad_Line_X, GroupID, 2), Y2 As Double = Num(kLoad_Line_Y, GroupID, 2)
        Dim w1 As Double = Num(kLoad_Plr, GroupID, 1), w2 As Double = Num(kLoad_Plr, GroupID, 2)
        Dim Length As Double = Dist(X1, Y1, X2, Y2)
        '
        Row0(0).nXY = 2
        Row0(0).X = To_Units((X1 + X2) / 2) : Row0(0).Y = To_Units((Y1 + Y2) / 2)
        Row0(1).X = To_Units(X1) : Row0(1).Y = To_Units(Y1)
        Row0(2).X = To_Units(X2) : Row0(2).Y = To_Units(Y2)
        '
        If Full_Intg And Length > 0 Then
            Dim N As Integer = Steps(kLoad_dL_Steps, GroupID)
            Dim dL As Double = Length / N
            Dim Sx As Double = Math.Max(kPoint_Side, Math.Abs(X2 - X1) / N)
            Dim Sy As Double = Math.Max(kPoint_Side, Math.Abs(Y2 - Y1) / N)
            Dim i As Integer
            For i = 1 To N
                Dim t As Double = (i - 0.5) / N
                Dim cx As Double = X1 + t * (X2 - X1), cy As Double = Y1 + t * (Y2 - Y1)
                Dim w As Double = w1 + t * (w2 - w1)
                Add_Rect(cx - Sx / 2, cy - Sy / 2, cx + Sx / 2, cy + Sy / 2, w * dL / (Sx * Sy))
            Next
        End If
        '
        Return Store_Shape(Layer, Row0, 0)
    End Function

    Friend Function Integrate_Rectangle(ByVal GroupID As Integer, ByRef Layer As Integer, ByVal Strength As String, ByVal Full_Intg As Boolean) As Double
        'Rectangle: reference point 645/646(1) is the centre, W (624) along X, L (627) along Y.
        'The corner formula is exact for it, so one sub-area is enough.
        Dim Row0(4) As strIntgInfo
        Dim Xc As Double = Num(kLoad_Surface_X, GroupID, 1), Yc As Double = Num(kLoad_Surface_Y, GroupID, 1)
        Dim W As Double = Math.Abs(Num(kLoad_W, GroupID)), L As Double = Math.Abs(Num(kLoad_L, GroupID))
        Dim Qo As Double = 0
        '
        Row0(0).nXY = 4
        Row0(0).X = To_Units(Xc) : Row0(0).Y = To_Units(Yc)
        Row0(0).W = To_Units(W) : Row0(0).L = To_Units(L)
        Row0(1).X = To_Units(Xc - W / 2) : Row0(1).Y = To_Units(Yc - L / 2)
        Row0(2).X = Row0(1).X : Row0(2).Y = To_Units(Yc + L / 2)
        Row0(3).X = To_Units(Xc + W / 2) : Row0(3).Y = Row0(2).Y
        Row0(4).X = Row0(3).X : Row0(4).Y = Row0(1).Y
        '
        If Full_Intg Then
            Qo = Surface_Pressure(GroupID, Strength, 1)
            Add_Rect(Xc - W / 2, Yc - L / 2, Xc + W / 2, Yc + L / 2, Qo)
        End If
        '
        Return Store_Shape(Layer, Row0, Qo)
    End Function

    Friend Function Integrate_Polygon(ByVal GroupID As Integer, ByRef Layer As Integer, ByVal Strength As String, ByVal Full_Intg As Boolean, ByVal nVertices As Integer) As Double
        'Triangle (3) or 4-corner polygon: dY (617) horizontal strips, each cut at mid-height into
        'the spans inside the outline. With a varying pressure every span is split into dX (616)
        'cells whose pressure is taken on the plane through vertices 1-3 at the cell centre.
        Dim Row0(4) As strIntgInfo
        Dim PX(nVertices), PY(nVertices), PP(nVertices) As Double
        Dim k As Integer
        Dim Uniform As Boolean = True
        '
        Row0(0).nXY = nVertices
        For k = 1 To nVertices
            PX(k) = Num(kLoad_Surface_X, GroupID, k) : PY(k) = Num(kLoad_Surface_Y, GroupID, k)
            Row0(k).X = To_Units(PX(k)) : Row0(k).Y = To_Units(PY(k))
            Row0(0).X += Row0(k).X \ nVertices : Row0(0).Y += Row0(k).Y \ nVertices
        Next
        '
        If Full_Intg Then
            For k = 1 To nVertices
                PP(k) = Surface_Pressure(GroupID, Strength, k)
                If PP(k) <> PP(1) Then Uniform = False
            Next
            'Pressure plane p = p1 + a (x - x1) + b (y - y1) through vertices 1-3
            Dim a As Double = 0, b As Double = 0
            Dim det As Double = (PX(2) - PX(1)) * (PY(3) - PY(1)) - (PX(3) - PX(1)) * (PY(2) - PY(1))
            If Not Uniform And det <> 0 Then
                a = ((PP(2) - PP(1)) * (PY(3) - PY(1)) - (PP(3) - PP(1)) * (PY(2) - PY(1))) / det
                b = ((PX(2) - PX(1)) * (PP(3) - PP(1)) - (PX(3) - PX(1)) * (PP(2) - PP(1))) / det
            End If
            '
            Dim Ymin As Double = PY(1), Ymax As Double = PY(1)
            For k = 2 To nVertices
                Ymin = Math.Min(Ymin, PY(k)) : Ymax = Math.Max(Ymax, PY(k))
            Next
            Dim nY As Integer = Steps(kLoad_dY_Steps, GroupID)
            Dim nX As Integer = 1
            If Not Uniform Then nX = Steps(kLoad_dX_Steps, GroupID)
            Dim j, m, c As Integer
            For j = 1 To nY
                Dim Ya As Double = Ymin + (Ymax - Ymin) * (j - 1) / nY
                Dim Yb As Double = Ymin + (Ymax - Ymin) * j / nY
                Dim Ym As Double = (Ya + Yb) / 2
                'Crossings of the mid-height line with the edges, in increasing X
                Dim Cuts(nVertices) As Double, nCuts As Integer = 0
                For k = 1 To nVertices
                    Dim k2 As Integer = k Mod nVertices + 1
                    If (PY(k) <= Ym And Ym < PY(k2)) Or (PY(k2) <= Ym And Ym < PY(k)) Then
                        Cuts(nCuts) = PX(k) + (Ym - PY(k)) * (PX(k2) - PX(k)) / (PY(k2) - PY(k))
                        nCuts += 1
                    End If
                Next
                Array.Sort(Cuts, 0, nCuts)
                For m = 0 To nCuts - 2 Step 2
                    For c = 1 To nX
                        Dim Xa As Double = Cuts(m) + (Cuts(m + 1) - Cuts(m)) * (c - 1) / nX
                        Dim Xb As Double = Cuts(m) + (Cuts(m + 1) - Cuts(m)) * c / nX
                        Dim Qo As Double = PP(1) + a * ((Xa + Xb) / 2 - PX(1)) + b * (Ym - PY(1))
                        Add_Rect(Xa, Ya, Xb, Yb, Qo)
                    Next
                Next
            Next
            If Uniform Then Row0(0).Qo = PP(1)
        End If
        '
        Return Store_Shape(Layer, Row0, Row0(0).Qo)
    End Function

    Friend Function Integrate_Circle(ByVal GroupID As Integer, ByRef Layer As Integer, ByVal Strength As String, ByVal Full_Intg As Boolean) As Double
        'Circle: centre 645/646(1), radius 629. dY (617) horizontal strips, each as wide as keeps
        'the exact circle area between its two edges.
        Dim Row0(4) As strIntgInfo
        Dim Xc As Double = Num(kLoad_Surface_X, GroupID, 1), Yc As Double = Num(kLoad_Surface_Y, GroupID, 1)
        Dim R As Double = Math.Abs(Num(kLoad_Radius, GroupID))
        Dim Qo As Double = 0
        '
        Row0(0).nXY = 2
        Row0(0).X = To_Units(Xc) : Row0(0).Y = To_Units(Yc) : Row0(0).R = To_Units(R)
        Row0(1).X = Row0(0).X : Row0(1).Y = Row0(0).Y
        Row0(2).X = Row0(0).R
        '
        If Full_Intg And R > 0 Then
            Qo = Surface_Pressure(GroupID, Strength, 1)
            Dim N As Integer = Steps(kLoad_dY_Steps, GroupID)
            Dim j As Integer
            For j = 1 To N
                Dim Ya As Double = -R + 2 * R * (j - 1) / N
                Dim Yb As Double = -R + 2 * R * j / N
                Dim Half As Double = (Circle_Area_To(Yb, R) - Circle_Area_To(Ya, R)) / (2 * (Yb - Ya))
                Add_Rect(Xc - Half, Yc + Ya, Xc + Half, Yc + Yb, Qo)
            Next
        End If
        '
        Integrate_Circle = Store_Shape(Layer, Row0, Qo)
        'Drawing: centre with radius, plus two bounding points so the whole circle fits the view
        ReDim DrwgInfo(4)
        DrwgInfo(0).nXY = 3 : DrwgInfo(0).X = Row0(0).X : DrwgInfo(0).Y = Row0(0).Y : DrwgInfo(0).Z = Layer
        DrwgInfo(1).X = Row0(0).X : DrwgInfo(1).Y = Row0(0).Y : DrwgInfo(1).R = Row0(0).R
        DrwgInfo(2).X = Row0(0).X - Row0(0).R : DrwgInfo(2).Y = Row0(0).Y - Row0(0).R
        DrwgInfo(3).X = Row0(0).X + Row0(0).R : DrwgInfo(3).Y = Row0(0).Y + Row0(0).R
    End Function

    Friend Function Integrate_Embankment_Full(ByVal GroupID As Integer, ByRef Layer As Integer, ByVal Full_Intg As Boolean) As Double
        Return Integrate_Embankment(GroupID, Layer, Full_Intg, False)
    End Function

    Friend Function Integrate_Embankment_Half(ByVal GroupID As Integer, ByRef Layer As Integer, ByVal Full_Intg As Boolean) As Double
        Return Integrate_Embankment(GroupID, Layer, Full_Intg, True)
    End Function

    Friend Sub Integrate_Entire_Site(ByVal GroupID As Integer, ByRef Layer As Integer, ByVal Strength As String, ByVal Full_Intg As Boolean)
        'Entire site: no sub-areas (nInt = 0); the stress routine applies (1,0).Qo at every depth
        Dim Row0(4) As strIntgInfo
        Dim Qo As Double = 0
        If Full_Intg Then
            If Strength <> "" Then
                Qo = CDbl(Strength)
            ElseIf Not Is_Excavation(GroupID) Then
                Qo = Num(kLoad_Pprcst, GroupID)
            End If
        End If
        Store_Shape(Layer, Row0, Qo)
        xDeclare.IntgInfo(1, 0).Qo = Qo
    End Sub

#End Region

#Region "Stress kernels"

    Friend Sub zCalc_Influence_Factor_BW(ByVal Method As Integer, ByVal B As Integer, ByVal L As Integer, ByVal Z As Integer, ByRef qB As Double, ByRef qW As Double)
        'Influence factors under the corner of a uniformly loaded B x L rectangle at depth Z (any
        'common length unit). qB = Boussinesq (Newmark), qW = Westergaard with Poisson's ratio 0.
        qB = 0 : qW = 0
        If B = 0 Or L = 0 Or Z <= 0 Then Exit Sub
        Dim m As Double = CDbl(B) / Z, n As Double = CDbl(L) / Z
        Dim m2 As Double = m * m, n2 As Double = n * n
        If Method = kCalc_Boussinesq Or Method = 12 Or Method = kCalc_All_Methods Then
            Dim V As Double = Math.Sqrt(m2 + n2 + 1)
            qB = (m * n * (m2 + n2 + 2) / ((m2 + 1) * (n2 + 1) * V) + Math.Atan(m * n / V)) / (2 * Math.PI)
        End If
        If Method = kCalc_Westergaard Or Method = 12 Or Method = kCalc_All_Methods Then
            qW = Math.Atan(1 / Math.Sqrt(0.5 * (1 / m2 + 1 / n2) + 0.25 / (m2 * n2))) / (2 * Math.PI)
        End If
    End Sub

    Friend Sub zCalc_Influence_Factor_2To1(ByVal Row As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal Z As Integer, ByRef Factor As Double)
        '2:1 spread of the whole shape in IntgInfo row Row at depth Z below its level (mm), for
        'rectangles (W, L set) and circles (R set); any other shape gives 0.
        Factor = 0
        If Z < 0 Then Exit Sub
        With xDeclare.IntgInfo(Row, 0)
            Dim dx As Double = Math.Abs(CDbl(X) - .X), dy As Double = Math.Abs(CDbl(Y) - .Y)
            If .W > 0 And .L > 0 Then
                If dx <= (CDbl(.W) + Z) / 2 And dy <= (CDbl(.L) + Z) / 2 Then
                    Factor = CDbl(.W) * .L / ((CDbl(.W) + Z) * (CDbl(.L) + Z))
                End If
            ElseIf .R > 0 Then
                If Math.Sqrt(dx * dx + dy * dy) <= .R + Z / 2.0 Then
                    Factor = (CDbl(.R) / (.R + Z / 2.0)) ^ 2
                End If
            End If
        End With
    End Sub

#End Region

#Region "Geometry tests"

    Friend Function Check_XY_Inside_Circle(ByVal X As Integer, ByVal Y As Integer, ByVal Xc As Integer, ByVal Yc As Integer, ByVal R As Integer) As Integer
        'Returns -1 outside, 0 on the circle, +1 inside
        Dim d2 As Long = CLng(X - Xc) * (X - Xc) + CLng(Y - Yc) * (Y - Yc)
        Dim r2 As Long = CLng(R) * R
        Return Math.Sign(r2 - d2)
    End Function

    Friend Function Check_XY_Inside_Polygon(ByVal X As Integer, ByVal Y As Integer, ByVal PX() As Integer, ByVal PY() As Integer) As Integer
        'Returns -1 outside, 0 on an edge, +1 inside. Vertices are PX(1..UBound), any order.
        Dim n As Integer = UBound(PX)
        Dim i, j As Integer
        Dim Inside As Integer = -1
        For i = 1 To n
            j = i Mod n + 1
            Dim xi As Double = PX(i), yi As Double = PY(i), xj As Double = PX(j), yj As Double = PY(j)
            'On the edge: collinear and within its box
            If (xj - xi) * (Y - yi) - (yj - yi) * (X - xi) = 0 AndAlso _
               X >= Math.Min(xi, xj) AndAlso X <= Math.Max(xi, xj) AndAlso Y >= Math.Min(yi, yj) AndAlso Y <= Math.Max(yi, yj) Then Return 0
            If (yi > Y) <> (yj > Y) Then
                If X < xi + (Y - yi) * (xj - xi) / (yj - yi) Then Inside = -Inside
            End If
        Next
        Return Inside
    End Function

    Friend Function Check_Shapes_Intersect(ByVal nXY() As Integer, ByVal SX(,) As Integer, ByVal SY(,) As Integer) As Integer
        'Shapes 1 and 2 (nXY 0 = entire site, 2 = circle with centre (K,1) and radius SX(K,2),
        '3 or 4 = polygon). Returns 1 when their interiors overlap, 0 when apart or only touching.
        If nXY(1) = 0 Or nXY(2) = 0 Then Return 1
        If nXY(1) = 2 And nXY(2) = 2 Then
            Dim d As Double = Dist(SX(1, 1), SY(1, 1), SX(2, 1), SY(2, 1))
            If d < CDbl(SX(1, 2)) + SX(2, 2) Then Return 1
            Return 0
        End If
        If nXY(1) = 2 Or nXY(2) = 2 Then
            Dim C As Integer = 2, P As Integer = 1
            If nXY(1) = 2 Then C = 1 : P = 2
            Dim PX(nXY(P)), PY(nXY(P)) As Integer
            Dim k As Integer
            For k = 1 To nXY(P) : PX(k) = SX(P, k) : PY(k) = SY(P, k) : Next
            If Check_XY_Inside_Polygon(SX(C, 1), SY(C, 1), PX, PY) > 0 Then Return 1
            For k = 1 To nXY(P)
                Dim k2 As Integer = k Mod nXY(P) + 1
                If Dist_To_Segment(SX(C, 1), SY(C, 1), PX(k), PY(k), PX(k2), PY(k2)) < SX(C, 2) Then Return 1
            Next
            Return 0
        End If
        'Two polygons: split both into triangles and look for a common area
        For Each T1 As Double(,) In Triangles(nXY(1), SX, SY, 1)
            For Each T2 As Double(,) In Triangles(nXY(2), SX, SY, 2)
                Dim Common(,) As Double = T1
                Dim k As Integer
                For k = 0 To 2
                    Common = Clip(Common, T2(0, k), T2(1, k), T2(0, (k + 1) Mod 3), T2(1, (k + 1) Mod 3))
                Next
                If Area(Common) > 1 Then Return 1
            Next
        Next
        Return 0
    End Function

#End Region

#Region "Private helpers"

    Private Function Integrate_Embankment(ByVal GroupID As Integer, ByVal Layer As Integer, ByVal Full_Intg As Boolean, ByVal Half As Boolean) As Double
        'Embankment along the axis A -> B (647/648, 1..2): bottom width Bb (625), crest width Bt
        '(626), height H (628), fill density (634). Symmetrical: crest centred on the axis. Half:
        'vertical face on the axis, the fill on the left of A -> B (crest Bt, toe at Bb).
        'Pressure = density x g x fill height at the distance d from the axis.
        Dim Row0(4) As strIntgInfo
        Dim Ax As Double = Num(kLoad_Embk_X, GroupID, 1), Ay As Double = Num(kLoad_Embk_Y, GroupID, 1)
        Dim Bx As Double = Num(kLoad_Embk_X, GroupID, 2), By As Double = Num(kLoad_Embk_Y, GroupID, 2)
        Dim Bb As Double = Math.Abs(Num(kLoad_Bb, GroupID)), Bt As Double = Math.Abs(Num(kLoad_Bt, GroupID))
        Dim H As Double = Num(kLoad_Bh, GroupID)
        Bb = Math.Max(Bb, Bt)
        Dim Length As Double = Dist(Ax, Ay, Bx, By)
        Dim ux As Double = 1, uy As Double = 0
        If Length > 0 Then ux = (Bx - Ax) / Length : uy = (By - Ay) / Length
        'Left normal of the axis, toe and crest offsets (left, right)
        Dim nx As Double = -uy, ny As Double = ux
        Dim dL As Double = Bb / 2, dR As Double = -Bb / 2, cL As Double = Bt / 2, cR As Double = -Bt / 2
        If Half Then dL = Bb : dR = 0 : cL = Bt : cR = 0
        '
        Row0(0).nXY = 2
        Row0(0).X = To_Units((Ax + Bx) / 2) : Row0(0).Y = To_Units((Ay + By) / 2)
        Row0(1).X = To_Units(Ax) : Row0(1).Y = To_Units(Ay)
        Row0(2).X = To_Units(Bx) : Row0(2).Y = To_Units(By)
        '
        If Full_Intg And Length > 0 And Bb > 0 Then
            Dim q As Double = Num(kLoad_Density, GroupID) * Num(kGravity, kGroup_Settings) * H
            If Math.Abs(ux) < 0.000001 Or Math.Abs(uy) < 0.000001 Then
                'Axis along X or Y: strips parallel to the axis, dL steps (618) across the width
                Dim N As Integer = Steps(kLoad_dL_Steps, GroupID)
                Dim i As Integer
                For i = 1 To N
                    Dim da As Double = dR + (dL - dR) * (i - 1) / N, db As Double = dR + (dL - dR) * i / N
                    Dim Qo As Double = q * Fill_Ratio((da + db) / 2, cL, cR, dL, dR)
                    Add_Rect(Math.Min(Ax + da * nx, Bx + db * nx), Math.Min(Ay + da * ny, By + db * ny), _
                             Math.Max(Ax + da * nx, Bx + db * nx), Math.Max(Ay + da * ny, By + db * ny), Qo)
                Next
            Else
                'Sloping axis: dX x dY (616 x 617) cells over the footprint box, kept by their centre
                Dim nXc As Integer = Steps(kLoad_dX_Steps, GroupID), nYc As Integer = Steps(kLoad_dY_Steps, GroupID)
                Dim X0 As Double = Math.Min(Ax, Bx) + Math.Min(dL * nx, dR * nx), Y0 As Double = Math.Min(Ay, By) + Math.Min(dL * ny, dR * ny)
                Dim sX As Double = (Math.Max(Ax, Bx) + Math.Max(dL * nx, dR * nx) - X0) / nXc, sY As Double = (Math.Max(Ay, By) + Math.Max(dL * ny, dR * ny) - Y0) / nYc
                Dim i, j As Integer
                For i = 1 To nXc
                    For j = 1 To nYc
                        Dim cx As Double = X0 + (i - 0.5) * sX, cy As Double = Y0 + (j - 0.5) * sY
                        Dim s As Double = (cx - Ax) * ux + (cy - Ay) * uy
                        Dim d As Double = (cx - Ax) * nx + (cy - Ay) * ny
                        If s >= 0 And s <= Length Then
                            Add_Rect(cx - sX / 2, cy - sY / 2, cx + sX / 2, cy + sY / 2, q * Fill_Ratio(d, cL, cR, dL, dR))
                        End If
                    Next
                Next
            End If
        End If
        '
        Integrate_Embankment = Store_Shape(Layer, Row0, 0)
        'Drawing: toe outline in X/Y and crest outline in Xtop/Ytop
        ReDim DrwgInfo(4)
        DrwgInfo(0).nXY = 4 : DrwgInfo(0).X = Row0(0).X : DrwgInfo(0).Y = Row0(0).Y : DrwgInfo(0).Z = Layer
        Dim Ends() As Double = {0, Ax, Bx, Bx, Ax}, EndsY() As Double = {0, Ay, By, By, Ay}
        Dim Toe() As Double = {0, dL, dL, dR, dR}, Top() As Double = {0, cL, cL, cR, cR}
        Dim k As Integer
        For k = 1 To 4
            DrwgInfo(k).X = To_Units(Ends(k) + Toe(k) * nx) : DrwgInfo(k).Y = To_Units(EndsY(k) + Toe(k) * ny)
            DrwgInfo(k).Xtop = To_Units(Ends(k) + Top(k) * nx) : DrwgInfo(k).Ytop = To_Units(EndsY(k) + Top(k) * ny)
        Next
    End Function

    Private Function Fill_Ratio(ByVal d As Double, ByVal cL As Double, ByVal cR As Double, ByVal dL As Double, ByVal dR As Double) As Double
        'Fill height over the full height at offset d: 1 on the crest [cR, cL], falling linearly
        'to 0 at the toes dR and dL (a vertical face where toe and crest coincide)
        If d >= cR And d <= cL Then Return 1
        If d > cL And d < dL Then Return (dL - d) / (dL - cL)
        If d < cR And d > dR Then Return (d - dR) / (cR - dR)
        Return 0
    End Function

    Private Function Store_Shape(ByVal Layer As Integer, ByVal Row0() As strIntgInfo, ByVal Qo As Double) As Double
        'Writes the outline (Row0) and the collected sub-areas into IntgInfo, the outline into
        'DrwgInfo, and returns the resultant of the sub-areas (N)
        Dim n As Integer = Rects.Count
        Dim i, k As Integer
        ReDim xDeclare.IntgInfo(Math.Max(n, 1), 4)
        For k = 0 To 4
            xDeclare.IntgInfo(0, k) = Row0(k)
        Next
        xDeclare.IntgInfo(0, 0).nInt = n
        xDeclare.IntgInfo(0, 0).Z = Layer
        xDeclare.IntgInfo(0, 0).Qo = Qo
        xDeclare.IntgInfo(1, 0).Z = Layer
        For i = 1 To n
            Dim r() As Double = Rects(i - 1)
            xDeclare.IntgInfo(i, 0).Z = Layer
            xDeclare.IntgInfo(i, 0).Qo = r(4)
            xDeclare.IntgInfo(i, 1).X = CInt(r(0)) : xDeclare.IntgInfo(i, 1).Y = CInt(r(1))
            xDeclare.IntgInfo(i, 2).X = CInt(r(0)) : xDeclare.IntgInfo(i, 2).Y = CInt(r(3))
            xDeclare.IntgInfo(i, 3).X = CInt(r(2)) : xDeclare.IntgInfo(i, 3).Y = CInt(r(3))
            xDeclare.IntgInfo(i, 4).X = CInt(r(2)) : xDeclare.IntgInfo(i, 4).Y = CInt(r(1))
        Next
        '
        ReDim xDeclare.DrwgInfo(Math.Max(Row0(0).nXY, 4))
        xDeclare.DrwgInfo(0).nXY = Row0(0).nXY
        xDeclare.DrwgInfo(0).X = Row0(0).X : xDeclare.DrwgInfo(0).Y = Row0(0).Y : xDeclare.DrwgInfo(0).Z = Layer
        xDeclare.DrwgInfo(0).W = Row0(0).W : xDeclare.DrwgInfo(0).L = Row0(0).L : xDeclare.DrwgInfo(0).R = Row0(0).R
        For k = 1 To Row0(0).nXY
            xDeclare.DrwgInfo(k).X = Row0(k).X : xDeclare.DrwgInfo(k).Y = Row0(k).Y
        Next
        '
        Store_Shape = Total_Force
        Rects.Clear()
        Total_Force = 0
    End Function

    Private Sub Add_Rect(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal Qo As Double)
        'Adds one sub-area given in m; cells that collapse to nothing at mm precision are dropped
        Dim r() As Double = {To_Units(X1), To_Units(Y1), To_Units(X2), To_Units(Y2), Qo}
        If r(2) <= r(0) Or r(3) <= r(1) Then Exit Sub
        Rects.Add(r)
        Total_Force += Qo * (r(2) - r(0)) * (r(3) - r(1)) / 1000000.0
    End Sub

    Private Function Surface_Pressure(ByVal GroupID As Integer, ByVal Strength As String, ByVal ArrayID As Integer) As Double
        'Excavations pass their unloading pressure in Strength; without it they unload nothing
        If Strength <> "" Then Return CDbl(Strength)
        If Is_Excavation(GroupID) Then Return 0
        Return Num(kLoad_Ppr, GroupID, ArrayID)
    End Function

    Private Function Is_Excavation(ByVal GroupID As Integer) As Boolean
        If xDeclare.TreeInfo Is Nothing Then Return False
        Dim i As Integer
        For i = 1 To Math.Min(xDeclare.TreeInfo(0).Count, UBound(xDeclare.TreeInfo))
            If xDeclare.TreeInfo(i).GroupID = GroupID Then Return xDeclare.TreeInfo(i).Name = "frmExcv"
        Next
        Return False
    End Function

    Private Function Circle_Area_To(ByVal Y As Double, ByVal R As Double) As Double
        'Area of the circle below height Y (from the centre), less half the circle
        Dim t As Double = Math.Max(-1.0, Math.Min(1.0, Y / R))
        Return Y * Math.Sqrt(Math.Max(0.0, R * R - Y * Y)) + R * R * Math.Asin(t)
    End Function

    Friend Shared Function Num(ByVal VarID As Integer, ByVal GroupID As Integer, Optional ByVal ArrayID As Integer = 0) As Double
        Dim s As String = xDeclare.cVariables.Get_Base_Variable(VarID, GroupID, ArrayID, 1)
        If IsNumeric(s) Then Return CDbl(s)
        Return 0
    End Function

    Private Function Steps(ByVal VarID As Integer, ByVal GroupID As Integer) As Integer
        Dim n As Integer = CInt(Math.Min(200, Num(VarID, GroupID)))
        If n < 1 Then n = kDefault_Steps
        Return n
    End Function

    Private Function To_Units(ByVal Metres As Double) As Integer
        Return CInt(Math.Round(Metres * xDeclare.kFact_XY))
    End Function

    Private Function Dist(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double) As Double
        Return Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
    End Function

    Private Function Cross(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal X As Double, ByVal Y As Double) As Double
        Return (X2 - X1) * (Y - Y1) - (Y2 - Y1) * (X - X1)
    End Function

    Private Function Area(ByVal P(,) As Double) As Double
        'Signed area of a polygon P(0 = X / 1 = Y, corner) (positive when counter-clockwise)
        Dim k As Integer
        For k = 0 To UBound(P, 2)
            Dim k2 As Integer = (k + 1) Mod (UBound(P, 2) + 1)
            Area += (P(0, k) * P(1, k2) - P(0, k2) * P(1, k)) / 2
        Next
    End Function

    Private Function Triangles(ByVal n As Integer, ByVal SX(,) As Integer, ByVal SY(,) As Integer, ByVal K As Integer) As ArrayList
        'Splits outline K (3 or 4 corners, convex or not) into counter-clockwise triangles
        Dim P(1, n - 1) As Double
        Dim i As Integer
        For i = 1 To n : P(0, i - 1) = SX(K, i) : P(1, i - 1) = SY(K, i) : Next
        Dim Sets(,) As Integer = {{0, 1, 2}, {0, 2, 3}}
        If n = 4 Then
            Dim Sign As Double = Math.Sign(Area(P))
            If Math.Sign(Area(Corners(P, 0, 1, 2))) = -Sign Or Math.Sign(Area(Corners(P, 0, 2, 3))) = -Sign Then Sets = {{1, 2, 3}, {1, 3, 0}}
        End If
        Triangles = New ArrayList
        For i = 0 To n - 3
            Dim T(,) As Double = Corners(P, Sets(i, 0), Sets(i, 1), Sets(i, 2))
            If Area(T) < 0 Then T = Corners(P, Sets(i, 0), Sets(i, 2), Sets(i, 1))
            Triangles.Add(T)
        Next
    End Function

    Private Function Corners(ByVal P(,) As Double, ByVal a As Integer, ByVal b As Integer, ByVal c As Integer) As Double(,)
        Return {{P(0, a), P(0, b), P(0, c)}, {P(1, a), P(1, b), P(1, c)}}
    End Function

    Private Function Clip(ByVal P(,) As Double, ByVal Ax As Double, ByVal Ay As Double, ByVal Bx As Double, ByVal By As Double) As Double(,)
        'Keeps the part of polygon P on the left of the line A -> B (Sutherland-Hodgman)
        Dim Q(1, 2 * UBound(P, 2) + 1) As Double
        Dim k, m As Integer
        For k = 0 To UBound(P, 2)
            Dim k2 As Integer = (k + 1) Mod (UBound(P, 2) + 1)
            Dim sC As Double = Cross(Ax, Ay, Bx, By, P(0, k), P(1, k))
            Dim sD As Double = Cross(Ax, Ay, Bx, By, P(0, k2), P(1, k2))
            If sC >= 0 Then Q(0, m) = P(0, k) : Q(1, m) = P(1, k) : m += 1
            If (sC > 0 And sD < 0) Or (sC < 0 And sD > 0) Then
                Dim t As Double = sC / (sC - sD)
                Q(0, m) = P(0, k) + t * (P(0, k2) - P(0, k)) : Q(1, m) = P(1, k) + t * (P(1, k2) - P(1, k)) : m += 1
            End If
        Next
        ReDim Preserve Q(1, m - 1)
        Return Q
    End Function

    Private Function Dist_To_Segment(ByVal X As Double, ByVal Y As Double, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double) As Double
        Dim L2 As Double = (X2 - X1) ^ 2 + (Y2 - Y1) ^ 2
        Dim t As Double = 0
        If L2 > 0 Then t = Math.Max(0.0, Math.Min(1.0, ((X - X1) * (X2 - X1) + (Y - Y1) * (Y2 - Y1)) / L2))
        Return Dist(X, Y, X1 + t * (X2 - X1), Y1 + t * (Y2 - Y1))
    End Function

#End Region

End Class
