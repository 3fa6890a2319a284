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
    Private ReadOnly Shape_Vars() As Integer = {616, 617, 618, 624, 625, 626, 627, 628, 629, 631, 632, 633, 634, 635, _
                                                641, 642, 643, 644, 645, 646, 647, 648}

    Friend Function Set_Visibility(ByVal FormID As Integer, ByVal GroupID As Integer) As Integer
        'Shows the rows of the chosen shape, sets the vertex row count 640 and returns the index
        'of the shape picture
        Dim Shape_Var As Integer = 607
        If FormID = 9 Then Shape_Var = 606
        Dim Shape As String = cVariables.Get_Base_Variable(Shape_Var, GroupID, 0, 1)
        Dim ID As Integer = Array.IndexOf(Shapes, Shape)
        Dim Show() As Integer
        '
        Select Case Shape
            Case "Point" : Show = {641, 642, 631}
            Case "Line" : Show = {643, 644, 633, 618}
            Case "Rectangle" : Show = {645, 646, 632, 624, 627}
            Case "Triangle", "Polygon" : Show = {645, 646, 632, 616, 617}
            Case "Circle" : Show = {645, 646, 632, 629, 617}
            Case "Embankment - Symmetrical", "Embankment - Half" : Show = {647, 648, 625, 626, 628, 634, 616, 617, 618}
            Case "Entire Site" : Show = {635}
            Case Else : Show = New Integer() {}
        End Select
        '
        Dim Hide As New ArrayList
        For Each VarID As Integer In Shape_Vars
            If Array.IndexOf(Show, VarID) < 0 Then Hide.Add(VarID)
        Next
        'Excavations remove the soil above their level: they carry no pressure of their own
        If FormID = 9 Then Hide.AddRange(New Integer() {631, 632, 633, 634, 635})
        clsPore_Action.Show_Rows(FormID, Hide)
        '
        'Number of vertex rows the form builds for the array variables
        Dim Count As Integer = 0
        If ID >= 0 Then Count = Vertices(ID)
        If cVariables.Get_Base_Variable(640, GroupID, 0, 1) <> CStr(Count) Then
            cVariables.Set_Base_Variable(Count, 640, GroupID, 0, 1)
        End If
        '
        Return Math.Max(ID, 0)
    End Function

    Friend Function Update_Polygon_4th_Corner(ByVal VarID As Integer, ByVal GroupID As Integer, ByVal ArrayID As Integer) As Integer
        'Keeps the pressure of polygon corner 4 on the plane through corners 1-3, so the pressure
        'over the polygon stays linear. Returns 4 when 632(4) was rewritten, otherwise 0.
        Update_Polygon_4th_Corner = 0
        If cVariables.Get_Base_Variable(607, GroupID, 0, 1) <> "Polygon" Then Exit Function
        '
        Dim X(4), Y(4), P(4) As Double
        Dim k As Integer
        For k = 1 To 4
            X(k) = clsMath.Num(645, GroupID, k) : Y(k) = clsMath.Num(646, GroupID, k) : P(k) = clsMath.Num(632, GroupID, k)
        Next
        '
        Dim det As Double = (X(2) - X(1)) * (Y(3) - Y(1)) - (X(3) - X(1)) * (Y(2) - Y(1))
        If det = 0 Then Exit Function       'Corners 1-3 on one line: no plane
        Dim a As Double = ((P(2) - P(1)) * (Y(3) - Y(1)) - (P(3) - P(1)) * (Y(2) - Y(1))) / det
        Dim b As Double = ((X(2) - X(1)) * (P(3) - P(1)) - (X(3) - X(1)) * (P(2) - P(1))) / det
        '
        cVariables.Set_Base_Variable(P(1) + a * (X(4) - X(1)) + b * (Y(4) - Y(1)), 632, GroupID, 4, 1)
        Update_Polygon_4th_Corner = 4
    End Function

End Class
