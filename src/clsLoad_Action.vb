''' <summary>
''' Actions behind the excavation (FormID 9, shape in 606) and load (FormID 10, shape in 607)
''' forms: which rows show for the chosen shape, how many vertex rows the form builds (640), the
''' shape picture, and the pressure of the 4th polygon corner.
''' </summary>
Public Class clsLoad_Action

    'Shape names in the order of their pictures in frmImages.Loads (the returned image index)
    Private ReadOnly Shapes() As String = {"Point", "Line", "Rectangle", "Triangle", "Circle", "Polygon", _
                                           "Embankment - Symmetrical", "Embankment - Half", "Entire Site"}
    'Vertex rows per shape, same order
    Private ReadOnly Vertices() As Integer = {1, 2, 1, 3, 1, 4, 2, 2, 0}
    'Variables that belong to one shape or another
    Private ReadOnly Shape_Vars() As Integer = {kLoad_dX_Steps, kLoad_dY_Steps, kLoad_dL_Steps, kLoad_W, kLoad_Bb, kLoad_Bt, kLoad_L, _
                                                kLoad_Bh, kLoad_Radius, kLoad_P, kLoad_Ppr, kLoad_Plr, kLoad_Density, kLoad_Pprcst, _
                                                kLoad_Point_X, kLoad_Point_Y, kLoad_Line_X, kLoad_Line_Y, kLoad_Surface_X, kLoad_Surface_Y, _
                                                kLoad_Embk_X, kLoad_Embk_Y}

    Friend Function Set_Visibility(ByVal FormID As Integer, ByVal GroupID As Integer) As Integer
        'Shows the rows of the chosen shape, sets the vertex row count 640 and returns the index
        'of the shape picture
        Dim Shape_Var As Integer = kLoad_Shape
        If FormID = kfrmExcv Then Shape_Var = kExcv_Shape
        Dim Shape As String = cVariables.Get_Base_Variable(Shape_Var, GroupID, 0, 1)
        Dim ID As Integer = Array.IndexOf(Shapes, Shape)
        Dim Show() As Integer
        '
        Select Case Shape
            Case "Point" : Show = {kLoad_Point_X, kLoad_Point_Y, kLoad_P}
            Case "Line" : Show = {kLoad_Line_X, kLoad_Line_Y, kLoad_Plr, kLoad_dL_Steps}
            Case "Rectangle" : Show = {kLoad_Surface_X, kLoad_Surface_Y, kLoad_Ppr, kLoad_W, kLoad_L}
            Case "Triangle", "Polygon" : Show = {kLoad_Surface_X, kLoad_Surface_Y, kLoad_Ppr, kLoad_dX_Steps, kLoad_dY_Steps}
            Case "Circle" : Show = {kLoad_Surface_X, kLoad_Surface_Y, kLoad_Ppr, kLoad_Radius, kLoad_dY_Steps}
            Case "Embankment - Symmetrical", "Embankment - Half" : Show = {kLoad_Embk_X, kLoad_Embk_Y, kLoad_Bb, kLoad_Bt, kLoad_Bh, kLoad_Density, kLoad_dX_Steps, kLoad_dY_Steps, kLoad_dL_Steps}
            Case "Entire Site" : Show = {kLoad_Pprcst}
            Case Else : Show = New Integer() {}
        End Select
        '
        Dim Hide As New ArrayList
        For Each VarID As Integer In Shape_Vars
            If Array.IndexOf(Show, VarID) < 0 Then Hide.Add(VarID)
        Next
        'Excavations remove the soil above their level: they carry no pressure of their own
        If FormID = kfrmExcv Then Hide.AddRange(New Integer() {kLoad_P, kLoad_Ppr, kLoad_Plr, kLoad_Density, kLoad_Pprcst})
        clsPore_Action.Show_Rows(FormID, Hide)
        '
        'Number of vertex rows the form builds for the array variables
        Dim Count As Integer = 0
        If ID >= 0 Then Count = Vertices(ID)
        If cVariables.Get_Base_Variable(kLoad_XY_Array_Count, GroupID, 0, 1) <> CStr(Count) Then
            cVariables.Set_Base_Variable(Count, kLoad_XY_Array_Count, GroupID, 0, 1)
        End If
        '
        Return Math.Max(ID, 0)
    End Function

    Friend Function Update_Polygon_4th_Corner(ByVal VarID As Integer, ByVal GroupID As Integer, ByVal ArrayID As Integer) As Integer
        'Keeps the pressure of polygon corner 4 on the plane through corners 1-3, so the pressure
        'over the polygon stays linear. Returns 4 when 632(4) was rewritten, otherwise 0.
        Update_Polygon_4th_Corner = 0
        If cVariables.Get_Base_Variable(kLoad_Shape, GroupID, 0, 1) <> "Polygon" Then Exit Function
        '
        Dim X(4), Y(4), P(4) As Double
        Dim k As Integer
        For k = 1 To 4
            X(k) = clsMath.Num(kLoad_Surface_X, GroupID, k) : Y(k) = clsMath.Num(kLoad_Surface_Y, GroupID, k) : P(k) = clsMath.Num(kLoad_Ppr, GroupID, k)
        Next
        '
        Dim det As Double = (X(2) - X(1)) * (Y(3) - Y(1)) - (X(3) - X(1)) * (Y(2) - Y(1))
        If det = 0 Then Exit Function       'Corners 1-3 on one line: no plane
        Dim a As Double = ((P(2) - P(1)) * (Y(3) - Y(1)) - (P(3) - P(1)) * (Y(2) - Y(1))) / det
        Dim b As Double = ((X(2) - X(1)) * (P(3) - P(1)) - (X(3) - X(1)) * (P(2) - P(1))) / det
        '
        cVariables.Set_Base_Variable(P(1) + a * (X(4) - X(1)) + b * (Y(4) - Y(1)), kLoad_Ppr, GroupID, 4, 1)
        Update_Polygon_4th_Corner = 4
    End Function

End Class
