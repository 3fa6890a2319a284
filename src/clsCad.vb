Option Strict Off
Option Explicit On

Imports System.Math

Partial Public Class clsCad

    ' *************************************************************************
    ' * Subroutines to draw the site plan into the picture box               *
    ' *************************************************************************

    ' *************************************************************************
    ' * Variables                                                             *
    ' *************************************************************************
    ' Constants for CAD Rendering

    Private Const Page_Size As Integer = 2700   ' Drawing area (unit of pixels)
    ''' <summary>
    ''' Blank border in pixels added on every side; aDraw_Site_Plan adds it twice to each output
    ''' dimension, and Convert_Coordinate_To_Pixel adds it once to every converted point.
    ''' </summary>
    Private Const Margin As Integer = 300       ' Width of margin (Unit of pixels)
    ''' <summary>
    ''' Coordinate units per pixel, set in aDraw_Site_Plan so that the longer side of the drawing
    ''' spans Page_Size pixels; every coordinate-to-pixel conversion and the scaled circle radius
    ''' divide by it.
    ''' </summary>
    Private Ratio As Double                     ' Size of drawing
    ''' <summary>
    ''' Min_X to Max_Y hold the padded extents in the same thousand-times units as the stored
    ''' coordinates, written by Calc_Drawing_Size and read by Convert_Coordinate_To_Pixel, so they
    ''' must be set before any shape is drawn.
    ''' </summary>
    Private Min_X As Integer                    ' Boundary of drawing
    Private Min_Y As Integer                    ' Boundary of drawing
    Private Max_X As Integer                    ' Boundary of drawing
    Private Max_Y As Integer                    ' Boundary of drawing

    ' Constants for Pen and Brush
    Private Const Pen_Thickness As Integer = 5

    ' Flags for the items to be shown
    Private Show_Load As Boolean
    ''' <summary>
    ''' Each Show_ flag is refreshed from cVariables at the start of every aDraw_Site_Plan call;
    ''' Calc_Drawing_Size also reads them, so the extents follow the same items that are drawn.
    ''' </summary>
    Private Show_Load_Name As Boolean
    Private Show_Load_XY As Boolean
    Private Show_Excv As Boolean
    Private Show_Excv_Name As Boolean
    Private Show_Excv_XY As Boolean
    Private Show_Mesh As Boolean
    Private Show_Mesh_XY As Boolean
    Private Show_Origin As Boolean

    ''' <summary>
    ''' Current drawing style shared between methods: Show_All_Loads and Show_All_Excavations set
    ''' the pen and brush before each shape, Show_All_Mesh sets them once for all points, and the
    ''' label methods replace the brush and font with black text.
    ''' </summary>
    Private myPen As Pen
    Private myBrush As SolidBrush
    Private myFont As Font

    ' ArrayList for Text / XY Coordinates
    Private Shape_Label As New ArrayList    ' This maintains lists of labels and
    ''' <summary>
    ''' Shape_Label, Shape_X and Shape_Y are parallel lists read by the same index, so every Add to
    ''' one must be matched in the other two; X and Y are already in pixels.
    ''' </summary>
    Private Shape_X As New ArrayList        ' XY Coordinates to be shown.
    Private Shape_Y As New ArrayList
    ''' <summary>
    ''' Coord_Label, Coord_X and Coord_Y are a second set of parallel lists, for coordinate text,
    ''' and are filled and read the same way.
    ''' </summary>
    Private Coord_Label As New ArrayList
    Private Coord_X As New ArrayList
    Private Coord_Y As New ArrayList

    ' Period List
    Private Periods As New ArrayList        ' This is an arraylist of loading and excavations dates
    ''' <summary>
    ''' Value taken from the period list at the index frmCad.Cad_Period; 3650001 is treated by the
    ''' shape loops as showing every item.
    ''' </summary>
    Private Period_Limit As Integer         ' This is the cutoff line for the period selected in frmCad
    Private Show_History As Boolean


    ' ************************************************************************
    ' * Function to create the site plan (Version #4.0.0.57)                 *
    ' ************************************************************************
    Public Function aDraw_Site_Plan(ByRef Width As Integer, ByRef Height As Integer) As Bitmap
        ' Calling order matters here: extents and Ratio must exist before any conversion to
        ' pixels, and the period filter must be loaded before the shape loops run.
        Dim Drwg As Bitmap
        Dim Drwg_Width As Integer
        Dim Drwg_Height As Integer

        ' The pending window messages are processed before the wait cursor is set; the same is
        ' done after the default cursor is restored at the end.
        My.Application.DoEvents()
        frmCad.Cursor = Cursors.WaitCursor

        ' Get the flags for various items
        Show_Load = CBool(cVariables.Get_Base_Variable(60, 1, 0, 0))
        ' Each flag is read with CBool, so the stored value must convert to a Boolean or the call
        ' throws.
        Show_Load_Name = CBool(cVariables.Get_Base_Variable(61, 1, 0, 0))
        Show_Load_XY = CBool(cVariables.Get_Base_Variable(62, 1, 0, 0))
        Show_Excv = CBool(cVariables.Get_Base_Variable(63, 1, 0, 0))
        Show_Excv_Name = CBool(cVariables.Get_Base_Variable(64, 1, 0, 0))
        Show_Excv_XY = CBool(cVariables.Get_Base_Variable(65, 1, 0, 0))
        Show_Mesh = CBool(cVariables.Get_Base_Variable(66, 1, 0, 0))
        Show_Mesh_XY = CBool(cVariables.Get_Base_Variable(67, 1, 0, 0))
        Show_Origin = CBool(cVariables.Get_Base_Variable(68, 1, 0, 0))
        ' TreeInfo is refreshed here, before Calc_Drawing_Size, Get_Period_List and the draw loops
        ' iterate over it.
        frmTreeGrid.Update_TreeInfo_Array()

        ' Then find out the size of the drawing
        Calc_Drawing_Size(Drwg_Width, Drwg_Height)

        ' Find the ratio
        Ratio = Drwg_Height / Page_Size

        ' The larger dimension decides the scale, so the longer side fills Page_Size and the other
        ' stays proportional; e.g. 120000 by 60000 gives Ratio 120000/2700, about 44.4.
        If Drwg_Width > Drwg_Height Then
            Ratio = Drwg_Width / Page_Size
        End If

        ' Find the (Width,Length) of the output to return
        Width = CInt(Drwg_Width / Ratio) + (Margin * 2)
        ' Width and Height are ByRef and return the image size to the caller; with the example
        ' above Width = 2700 + 600 = 3300 and Height = 1350 + 600 = 1950 pixels.
        Height = CInt(Drwg_Height / Ratio) + (Margin * 2)

        ' Define the Bitmap protype and a bitmap image
        Drwg = New Bitmap(Width, Height, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
        ' At 300 dpi, GDI+ sizes fonts in points against this resolution, so the 12 point
        ' coordinate text is about 50 pixels tall and the 18 point names about 75 pixels.
        Drwg.MakeTransparent()
        Drwg.SetResolution(300, 300)

        ' Define the graphics
        Dim g As Graphics
        ' The Graphics object draws straight into Drwg; it is disposed before the bitmap is
        ' returned, and the bitmap itself stays alive for the caller.
        g = Graphics.FromImage(Drwg)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        ' Clear
        g.Clear(Color.White)

        ' Finally, draw the excavation, Load and mesh.
        Shape_Label.Clear()             ' Clear the ArrayLists
        ' The label and period lists are fields that persist between calls, so without these
        ' clears text and periods from the previous drawing would be drawn again or counted twice.
        Shape_X.Clear()
        Shape_Y.Clear()
        Coord_Label.Clear()
        Coord_X.Clear()
        Coord_Y.Clear()
        Periods.Clear()

        ' This must run before the shape loops because it sets Period_Limit and Show_History,
        ' which decide which loads and excavations are drawn.
        Get_Period_List()

        ' Excavations are drawn first, so loads, mesh points and finally labels are painted over
        ' them in that order.
        If Show_Excv = True Then
            Show_All_Excavations(g)
        End If

        If Show_Load = True Then
            Show_All_Loads(g)
        End If

        If Show_Mesh = True Then
            Show_All_Mesh(g)
        End If

        'Draw the labels after the figures
        Show_Shape_Label(g)
        ' The label lists are only filled while the shapes above are drawn, so the text passes
        ' must come last, and text then sits on top of every figure.
        Show_Shape_XY_Coordinates(g)

        ' Origin
        If Show_Origin = True Then
            ' Calc_Drawing_Size starts its extents at 0 when this flag is set, so the marker at
            ' coordinate (0,0) always falls inside the page.
            Draw_Origin(g)
        End If

        ' Free the bitmap
        g.Dispose()
        ' The function result is the bitmap; the cursor is restored only after drawing has
        ' finished, so the wait cursor shows for the whole render.
        aDraw_Site_Plan = Drwg
        frmCad.Cursor = Cursors.Default
        My.Application.DoEvents()

    End Function

    ' ************************************************************************
    ' * Subroutine to obtain the periods for the scroll bar (Version #4.0.0.57)
    ' ************************************************************************
    Private Sub Get_Period_List()

        ' Collects the distinct periods of all loads and excavations into a 1-based integer array
        ' whose element 0 holds the count, hands it to frmCad, then reads back the selected cutoff
        ' and history flag.
        Dim nRecord As Integer
        Dim EntryID As Integer
        Dim Period_Numerical As Integer
        Dim Last_Period_Numerical As Integer = -999999999
        Dim nPeriods As Integer = 0

        ' Every load and excavation adds its period, including disabled ones, so the list of
        ' choices does not depend on the exit code or on the show flags.
        For nRecord = 1 To TreeInfo(0).Count
            If TreeInfo(nRecord).Name = "frmLoad" Or TreeInfo(nRecord).Name = "frmExcv" Then
                EntryID = TreeInfo(nRecord).GroupID
                Dim Period_str As String = cVariables.Get_Validated_Variable(604, EntryID, 0, 1)
                Periods.Add(cVariables.yPeriod_To_Numerical(Period_str))
            End If
        Next nRecord

        ' The list always contains these two bounds, so it is never empty and the last choice is
        ' always the value that shows every item.
        Periods.Add(0)                          ' Add in term 0
        Periods.Add(3650001)                    ' Add in 10 years time to replace "End"
        ' Sorting places equal values next to each other, which the loop below relies on to drop
        ' duplicates with one comparison.
        Periods.Sort()                          ' Sort the list

        ' The array has Periods.Count + 1 slots, enough for the count at index 0 plus every value
        ' even when none repeat; slots past the count stay zero.
        Dim Period_List(Periods.Count) As Integer
        ' Worked example: periods 30, 0, 30 plus the two bounds sort to 0, 0, 30, 30, 3650001 and
        ' become Period_List = {3, 0, 30, 3650001}. The start value -999999999 ensures the first
        ' entry is always kept.
        For Each Value As Object In Periods
            Period_Numerical = CInt(Value)
            If Not Period_Numerical = Last_Period_Numerical Then
                nPeriods = nPeriods + 1
                Period_List(nPeriods) = Period_Numerical
                Last_Period_Numerical = Period_Numerical
            End If
        Next Value
        ' Element 0 carries the number of distinct periods, so readers loop from 1 to
        ' Period_List(0).
        Period_List(0) = nPeriods

        frmCad.Update_Period_List(Period_List)
        ' frmCad.Cad_Period is used directly as an index, so it must lie between 1 and
        ' Period_List(0); in the example, index 2 gives a cutoff of 30.
        Period_Limit = Period_List(frmCad.Cad_Period)
        Show_History = frmCad.Cad_History

    End Sub

    ' ************************************************************************
    ' * Subroutine to determine the size of the drawing (Version #4.0.0.57)  *
    ' ************************************************************************
    Private Sub Calc_Drawing_Size(ByRef Drwg_Width As Integer, ByRef Drwg_Height As Integer)
        ' Finds the bounding box of everything that will be drawn and returns its size in
        ' coordinate units; periods are not checked here, so the scale stays the same whichever
        ' period is selected.
        Dim EntryID As Integer           ' EntryID

        ' Reinitialize
        If Show_Origin = True Then
            ' Starting at zero forces the box to contain the origin. The ±1000000000 start (1000 km)
            ' is used otherwise, so that the first point replaces both bounds.
            Min_X = 0
            Min_Y = 0
            Max_X = 0
            Max_Y = 0
        Else
            Min_X = 1000000000
            Min_Y = 1000000000
            Max_X = -1000000000
            Max_Y = -1000000000
        End If

        ' Start off using the Load as the reference. We will expand the size if the Excavation and Mesh extend further out
        Dim Text_Extend As Boolean
        Dim nRecord As Integer
        Dim EntryType As String
        Dim Exit_Code As String
        Dim i, Load_Layer, Excv_Layer As Integer
        ' For each shape the matching cMath.Integrate routine is called, and the code then reads
        ' its outline from DrwgInfo, relying on that call to leave the points and their count in
        ' DrwgInfo(0).nXY.
        If Show_Load = True Then
            For nRecord = 1 To TreeInfo(0).Count
                EntryID = TreeInfo(nRecord).GroupID
                Load_Layer = 0
                If TreeInfo(nRecord).Name = "frmLoad" AndAlso Show_Load = True Then

                    ' Get the load type and exit code
                    EntryType = cVariables.Get_Base_Variable(607, EntryID, 0, 1)
                    Exit_Code = cVariables.Get_Base_Variable(605, EntryID, 0, 1)

                    ' Depending on the load type
                    Select Case EntryType
                        ' These type strings match those in Show_All_Loads; "Entire Site" counts
                        ' the site corners (901 to 904 of group 401) that Draw_Entire_Site_Load uses.
                        Case "Point" : cMath.Integrate_Point(EntryID, Load_Layer, False)
                        Case "Line" : cMath.Integrate_Line(EntryID, Load_Layer, False)
                        Case "Rectangle" : cMath.Integrate_Rectangle(EntryID, Load_Layer, "", False)
                        Case "Triangle" : cMath.Integrate_Polygon(EntryID, Load_Layer, "", False, 3)
                        Case "Circle" : cMath.Integrate_Circle(EntryID, Load_Layer, "", False)
                        Case "Polygon" : cMath.Integrate_Polygon(EntryID, Load_Layer, "", False, 4)
                        Case "Embankment - Symmetrical" : cMath.Integrate_Embankment_Full(EntryID, Load_Layer, False)
                        Case "Embankment - Half" : cMath.Integrate_Embankment_Half(EntryID, Load_Layer, False)
                        Case "Entire Site"
                            ReDim DrwgInfo(2) : DrwgInfo(0).nXY = 2
                            DrwgInfo(1).X = cVariables.Get_Base_Variable(901, 401, 0, 1) * 1000 : DrwgInfo(1).Y = cVariables.Get_Base_Variable(902, 401, 0, 1) * 1000
                            DrwgInfo(2).X = cVariables.Get_Base_Variable(903, 401, 0, 1) * 1000 : DrwgInfo(2).Y = cVariables.Get_Base_Variable(904, 401, 0, 1) * 1000
                    End Select
                    For i = 1 To DrwgInfo(0).nXY
                        If Min_X > DrwgInfo(i).X Then Min_X = DrwgInfo(i).X
                        If Max_X < DrwgInfo(i).X Then Max_X = DrwgInfo(i).X
                        If Min_Y > DrwgInfo(i).Y Then Min_Y = DrwgInfo(i).Y
                        If Max_Y < DrwgInfo(i).Y Then Max_Y = DrwgInfo(i).Y
                    Next i
                End If
            Next nRecord
        End If

        ' Excavations use a different variable (606) for their type than loads (607), and only
        ' area shapes and the entire site are handled, the same set that Show_All_Excavations draws.
        If Show_Excv = True Then
            For nRecord = 1 To TreeInfo(0).Count
                EntryID = TreeInfo(nRecord).GroupID
                Excv_Layer = 0
                If TreeInfo(nRecord).Name = "frmExcv" AndAlso Show_Excv = True Then

                    ' Get the excavation type and exit code
                    EntryType = cVariables.Get_Base_Variable(606, EntryID, 0, 1)
                    Exit_Code = cVariables.Get_Base_Variable(605, EntryID, 0, 1)

                    ' Depending on the excavation type
                    Select Case EntryType
                        Case "Rectangle" : cMath.Integrate_Rectangle(EntryID, Excv_Layer, "", False)
                        Case "Triangle" : cMath.Integrate_Polygon(EntryID, Excv_Layer, "", False, 3)
                        Case "Circle" : cMath.Integrate_Circle(EntryID, Excv_Layer, "", False)
                        Case "Polygon" : cMath.Integrate_Polygon(EntryID, Excv_Layer, "", False, 4)
                        Case "Entire Site"
                            ReDim DrwgInfo(2) : DrwgInfo(0).nXY = 2
                            DrwgInfo(1).X = cVariables.Get_Base_Variable(901, 401, 0, 1) * 1000 : DrwgInfo(1).Y = cVariables.Get_Base_Variable(902, 401, 0, 1) * 1000
                            DrwgInfo(2).X = cVariables.Get_Base_Variable(903, 401, 0, 1) * 1000 : DrwgInfo(2).Y = cVariables.Get_Base_Variable(904, 401, 0, 1) * 1000
                    End Select
                    For i = 1 To DrwgInfo(0).nXY
                        If Min_X > DrwgInfo(i).X Then Min_X = DrwgInfo(i).X
                        If Max_X < DrwgInfo(i).X Then Max_X = DrwgInfo(i).X
                        If Min_Y > DrwgInfo(i).Y Then Min_Y = DrwgInfo(i).Y
                        If Max_Y < DrwgInfo(i).Y Then Max_Y = DrwgInfo(i).Y
                    Next i
                End If
            Next nRecord
        End If

        ' Then compare against the mesh boundary if it is larger than the Load and Excavation studies
        If Show_Mesh = True Then
            EntryID = 401

            Dim MeshX, MeshY As Integer
            ' Mesh values are multiplied by 1000 to match the units of the shape outlines; the
            ' grid corners count when either spacing is at least 30 in those units, the same test
            ' Show_All_Mesh uses to draw a grid.
            MeshX = cVariables.Get_Base_Variable(906, EntryID, 0, 1) * 1000
            MeshY = cVariables.Get_Base_Variable(907, EntryID, 0, 1) * 1000
            If MeshX >= 30 Or MeshY >= 30 Then
                ' ReDim without Preserve discards the shape outline left in DrwgInfo, so the two
                ' corners are the only points scanned here.
                ReDim DrwgInfo(2)
                DrwgInfo(1).X = cVariables.Get_Base_Variable(901, EntryID, 0, 1) * 1000
                DrwgInfo(2).X = cVariables.Get_Base_Variable(903, EntryID, 0, 1) * 1000
                For i = 1 To 2
                    If Min_X > DrwgInfo(i).X Then Min_X = DrwgInfo(i).X
                    If Max_X < DrwgInfo(i).X Then Max_X = DrwgInfo(i).X
                Next i
            End If

            If MeshX >= 30 Or MeshY >= 30 Then
                ' ReDim clears DrwgInfo again, but the X corners are already folded into Min_X and
                ' Max_X, so only the Y corners are needed now.
                ReDim DrwgInfo(2)
                DrwgInfo(1).Y = cVariables.Get_Base_Variable(902, EntryID, 0, 1) * 1000
                DrwgInfo(2).Y = cVariables.Get_Base_Variable(904, EntryID, 0, 1) * 1000
                For i = 1 To 2
                    If Min_Y > DrwgInfo(i).Y Then Min_Y = DrwgInfo(i).Y
                    If Max_Y < DrwgInfo(i).Y Then Max_Y = DrwgInfo(i).Y
                Next i
            End If
        End If

        If Show_Mesh = True Then
            EntryID = 401

            Dim nPoints, nXY As Integer
            nPoints = cVariables.Get_Base_Variable(911, EntryID, 0, 1)
            ' DrwgInfo is rebuilt with the individually listed mesh points, and their count is
            ' stored in element 0 as the Integrate routines do.
            ReDim DrwgInfo(nPoints)
            DrwgInfo(0).nXY = nPoints
            For nXY = 1 To nPoints
                DrwgInfo(nXY).X = cVariables.Get_Base_Variable(912, EntryID, nXY, 1) * 1000
                DrwgInfo(nXY).Y = cVariables.Get_Base_Variable(913, EntryID, nXY, 1) * 1000
            Next nXY
            For i = 1 To DrwgInfo(0).nXY
                If Min_X > DrwgInfo(i).X Then Min_X = DrwgInfo(i).X
                If Max_X < DrwgInfo(i).X Then Max_X = DrwgInfo(i).X
                If Min_Y > DrwgInfo(i).Y Then Min_Y = DrwgInfo(i).Y
                If Max_Y < DrwgInfo(i).Y Then Max_Y = DrwgInfo(i).Y
            Next i
        End If

        ' Add 5 m to Each side to show the boundary of the drawing properly
        Min_X = Min_X - 5000
        ' The 5000 padding matches the 5 m noted above only if one metre equals 1000 units, the
        ' same factor used by the *1000 conversions.
        Min_Y = Min_Y - 5000
        Max_X = Max_X + 5000
        Max_Y = Max_Y + 5000

        ' Add a margin to the right if the coordinates are to be shown. This is to ensure that the coordinates are not hidden without distorting the drawing
        Text_Extend = False
        ' Any name or coordinate flag widens the page, because all label text is drawn to the
        ' right of and above its anchor point.
        If Show_Load_Name = True Then Text_Extend = True
        If Show_Load_XY = True Then Text_Extend = True
        If Show_Excv_Name = True Then Text_Extend = True
        If Show_Excv_XY = True Then Text_Extend = True
        If Show_Mesh_XY = True Then Text_Extend = True

        If Text_Extend = True Then
            ' Y grows upward in coordinates, so lowering Min_Y adds room at the bottom of the
            ' picture, while the extra Max_X adds room on the right.
            Max_X = Max_X + 35000   ' Extend to the right
            Min_Y = Min_Y - 1000
        End If

        ' Calculate the size of the drawing
        Drwg_Width = Max_X - Min_X
        ' If nothing is shown and the origin is off, the bounds stay at their ±1000000000 start;
        ' after padding the width is (-999995000) - 999995000, which is negative, so the floor
        ' of 1000 applies and Ratio never becomes zero.
        Drwg_Height = Max_Y - Min_Y
        If Drwg_Width < 1000 Then Drwg_Width = 1000 ' Minimum width
        If Drwg_Height < 1000 Then Drwg_Height = 1000 ' Minimum length
    End Sub

    ' ************************************************************************************
    ' * Subroutine to draw all the loads in site plan (Version #4.0.0.57)                *
    ' ************************************************************************************
    Private Sub Show_All_Loads(ByVal g As Graphics)
        ' Draws every load that passes the period filter, sets the pen and brush for each one, and
        ' leaves name and coordinate text in the label lists for the later text pass.
        Dim Period As String
        Dim EntryName As String         ' Entry Name
        Dim EntryType As String         ' Type
        Dim EntryID As Integer
        Dim nRecord As Integer
        Dim Enabled As Boolean
        Dim Numerical_Period As Double

        ' Draw all the loads

        For nRecord = 1 To TreeInfo(0).Count
            If TreeInfo(nRecord).Name = "frmLoad" Then

                ' Check whether the load within the period
                EntryID = TreeInfo(nRecord).GroupID
                Enabled = False

                ' Period filter, for example with a cutoff of 30: items at period 30 are drawn;
                ' items at period 0 are drawn only when Show_History is set; items after 30 are
                ' never drawn.
                If Period_Limit = 3650001 Then
                    Enabled = True
                Else
                    Period = cVariables.Get_Validated_Variable(604, EntryID, 0, 1)
                    Numerical_Period = cVariables.yPeriod_To_Numerical(Period)

                    If Show_History = True Then
                        ' The comparison uses the same yPeriod_To_Numerical conversion as
                        ' Get_Period_List, so an item's period always matches one of the values in
                        ' the list exactly.
                        If Numerical_Period <= Period_Limit Then
                            Enabled = True
                        End If
                    Else
                        If Numerical_Period = Period_Limit Then
                            Enabled = True
                        End If
                    End If
                End If

                If Enabled = True Then

                    Dim Exit_Code As String
                    Exit_Code = cVariables.Get_Base_Variable(605, EntryID, 0, 1)

                    ' Disabled items are still drawn, but in grey; the fill alpha of 50 keeps
                    ' overlapping shapes visible through each other.
                    ' A new Pen and SolidBrush are created for each drawn item and assigned to
                    ' the shared fields, which every Draw_ routine then uses; the last ones are
                    ' disposed first.
                    If myPen IsNot Nothing Then myPen.Dispose() : myBrush.Dispose()
                    If Exit_Code = "Disable" Then
                        myPen = New Pen(Color.FromArgb(255, 200, 200, 200), Pen_Thickness)
                        myBrush = New SolidBrush(Color.FromArgb(50, 200, 200, 200))
                    Else
                        myPen = New Pen(Color.FromArgb(255, 0, 0, 160), Pen_Thickness)
                        myBrush = New SolidBrush(Color.FromArgb(50, 0, 128, 255))
                    End If

                    ' Get the name and coordinate flag
                    EntryName = "" : If Show_Load_Name = True Then EntryName = cVariables.Get_Base_Variable(602, EntryID, 0, 1)
                    ' An empty EntryName is how the Draw_ routines know to skip the name label, so
                    ' a name stored as an empty string is never shown.
                    Dim Show_XY As Boolean = Show_Load_XY
                    ' Layer 0 is passed by reference to each cMath.Integrate routine, which must
                    ' fill DrwgInfo before the Draw_ call that follows it.
                    Dim Layer As Integer = 0

                    ' Then get the type of figure
                    EntryType = cVariables.Get_Base_Variable(607, EntryID, 0, 1)

                    Select Case EntryType
                        Case "Point" : cMath.Integrate_Point(EntryID, Layer, False) : Draw_Point_Load(EntryName, Show_XY, g)
                        Case "Line" : cMath.Integrate_Line(EntryID, Layer, False) : Draw_Line_Load(EntryName, Show_XY, g)
                        ' Rectangles and four-sided polygons share one drawing routine with a
                        ' vertex count of 4; triangles pass 3.
                        Case "Rectangle" : cMath.Integrate_Rectangle(EntryID, Layer, "", False) : Draw_Polygon_Load(4, EntryName, Show_XY, g)
                        Case "Triangle" : cMath.Integrate_Polygon(EntryID, Layer, "", False, 3) : Draw_Polygon_Load(3, EntryName, Show_XY, g)
                        Case "Circle" : cMath.Integrate_Circle(EntryID, Layer, "", False) : Draw_Circle_Load(EntryName, Show_XY, g)
                        Case "Polygon" : cMath.Integrate_Polygon(EntryID, Layer, "", False, 4) : Draw_Polygon_Load(4, EntryName, Show_XY, g)
                        Case "Embankment - Symmetrical" : cMath.Integrate_Embankment_Full(EntryID, Layer, False) : Draw_Embankment_Load(EntryName, Show_XY, g)
                        Case "Embankment - Half" : cMath.Integrate_Embankment_Half(EntryID, Layer, False) : Draw_Embankment_Load(EntryName, Show_XY, g)
                        ' "Entire Site" calls no Integrate routine, and no name is shown for it.
                        Case "Entire Site" : Draw_Entire_Site_Load(EntryName, g)
                    End Select

                End If
            End If
        Next nRecord
    End Sub

    ' ************************************************************************************
    ' * Subroutine to draw all the excavation in site plan (Version #4.0.0.57)           *
    ' ************************************************************************************
    Private Sub Show_All_Excavations(ByVal g As Graphics)
        Dim Period As String
        Dim EntryName As String         ' Entry Name
        Dim EntryType As String         ' Type
        Dim EntryID As Integer
        Dim Enabled As Boolean
        Dim Numerical_Period As Double
        Dim nRecord As Integer

        ' Draw all the excavations
        For nRecord = 1 To TreeInfo(0).Count
            ' Excavations use the same period filter and grey disabled colours as loads, but red
            ' tones otherwise, and take their name from variable 601 instead of 602.
            If TreeInfo(nRecord).Name = "frmExcv" Then

                ' Check whether the excavation within the period
                EntryID = TreeInfo(nRecord).GroupID
                Enabled = False

                If Period_Limit = 3650001 Then
                    Enabled = True
                Else
                    Period = cVariables.Get_Validated_Variable(604, EntryID, 0, 1)
                    Numerical_Period = cVariables.yPeriod_To_Numerical(Period)

                    If Show_History = True Then
                        If Numerical_Period <= Period_Limit Then
                            Enabled = True
                        End If
                    Else
                        If Numerical_Period = Period_Limit Then
                            Enabled = True
                        End If
                    End If
                End If

                If Enabled = True Then

                    Dim Exit_Code As String
                    Exit_Code = cVariables.Get_Base_Variable(605, EntryID, 0, 1)

                    If myPen IsNot Nothing Then myPen.Dispose() : myBrush.Dispose()
                    If Exit_Code = "Disable" Then
                        myPen = New Pen(Color.FromArgb(255, 200, 200, 200), Pen_Thickness)
                        myBrush = New SolidBrush(Color.FromArgb(50, 200, 200, 200))
                    Else
                        myPen = New Pen(Color.FromArgb(255, 128, 0, 0), Pen_Thickness)
                        myBrush = New SolidBrush(Color.FromArgb(50, 255, 117, 117))
                    End If

                    ' Even the excavation routines are named Draw_..._Load; they read DrwgInfo in
                    ' the same way, so one set of drawing routines serves both kinds of shape.
                    EntryName = "" : If Show_Excv_Name = True Then EntryName = cVariables.Get_Base_Variable(601, EntryID, 0, 1)
                    Dim Show_XY As Boolean = Show_Excv_XY
                    Dim Layer As Integer = 0
                    EntryType = cVariables.Get_Base_Variable(606, EntryID, 0, 1)

                    Select Case EntryType
                        Case "Rectangle" : cMath.Integrate_Rectangle(EntryID, Layer, "", False) : Draw_Polygon_Load(4, EntryName, Show_XY, g)
                        Case "Triangle" : cMath.Integrate_Polygon(EntryID, Layer, "", False, 3) : Draw_Polygon_Load(3, EntryName, Show_XY, g)
                        Case "Circle" : cMath.Integrate_Circle(EntryID, Layer, "", False) : Draw_Circle_Load(EntryName, Show_XY, g)
                        Case "Polygon" : cMath.Integrate_Polygon(EntryID, Layer, "", False, 4) : Draw_Polygon_Load(4, EntryName, Show_XY, g)
                        Case "Entire Site" : Draw_Entire_Site_Load(EntryName, g)
                    End Select

                End If
            End If
        Next nRecord
    End Sub

    ' ************************************************************************************
    ' * Subroutine to draw all the mesh in site plan (Version #4.0.0.57)                 *
    ' ************************************************************************************
    Private Sub Show_All_Mesh(ByVal g As Graphics)
        ' Draws the regular grid, then the listed mesh points, then the points taken from loads
        ' and excavations flagged for the mesh; every point uses the red pen, brush and 12 point
        ' font set here.
        Dim EntryID As Integer
        Dim nPattern As Integer
        Dim i, nXY As Integer
        Dim X, Y As Integer
        Dim Data_Type As Integer
        Dim nRecord, Layer As Integer

        ' Draw the Mesh
        EntryID = 401
        ' Draw the mesh pattern (Point pattern)
        If myPen IsNot Nothing Then myPen.Dispose() : myBrush.Dispose()
        If myFont IsNot Nothing Then myFont.Dispose()
        myPen = New Pen(Color.Red, Pen_Thickness)
        myBrush = New SolidBrush(Color.Red)
        myFont = New Font("Tahoma", 12.0!)

        Dim Resol_X As Integer = cVariables.Get_Base_Variable(906, EntryID, 0, 1) * 1000
        Dim Resol_Y As Integer = cVariables.Get_Base_Variable(907, EntryID, 0, 1) * 1000
        Dim Grid_Loop As Boolean
        Dim Grid_X As Integer
        Dim Grid_Loop_Y As Boolean
        Dim Grid_Y As Integer

        ' The grid is drawn if either spacing is at least 30; a direction below 30 gets only one
        ' row or column, at its lower corner, because its loop ends after one pass.
        If Resol_X >= 30 Or Resol_Y >= 30 Then
            Dim GridX(2) As Integer
            Dim GridY(2) As Integer
            GridX(1) = cVariables.Get_Base_Variable(901, EntryID, 0, 1) * 1000
            GridX(2) = cVariables.Get_Base_Variable(903, EntryID, 0, 1) * 1000
            GridY(1) = cVariables.Get_Base_Variable(902, EntryID, 0, 1) * 1000
            GridY(2) = cVariables.Get_Base_Variable(904, EntryID, 0, 1) * 1000
            ' The corners are swapped when given in reverse, so each loop always steps upward;
            ' element 0 is only used as a swap buffer.
            If GridX(1) > GridX(2) Then
                GridX(0) = GridX(1)
                GridX(1) = GridX(2)
                GridX(2) = GridX(0)
            End If
            If GridY(1) > GridY(2) Then
                GridY(0) = GridY(1)
                GridY(1) = GridY(2)
                GridY(2) = GridY(0)
            End If

            Grid_X = GridX(1)        ' Start point
            ' The last step is clamped to the far corner, so the final row and column always sit
            ' on the boundary. Example: 0 to 100000 with spacing 30000 gives 0, 30000, 60000,
            ' 90000, then 100000.
            Do
                Grid_Loop = False
                If Grid_X >= GridX(2) Then
                    Grid_X = GridX(2)
                    Grid_Loop = True
                End If

                Grid_Y = GridY(1)
                Do
                    Grid_Loop_Y = False
                    If Grid_Y >= GridY(2) Then
                        Grid_Y = GridY(2)
                        Grid_Loop_Y = True
                    End If

                    ' Draw the point
                    Draw_Mesh_Point(Grid_X, Grid_Y, g)
                    Grid_Y = Grid_Y + Resol_Y
                    ' Without this check, a spacing of zero or less would never reach GridY(2) and
                    ' the loop would not end.
                    If Resol_Y < 30 Then Grid_Loop_Y = True
                    If Grid_Loop_Y = True Then Exit Do
                Loop

                Grid_X = Grid_X + Resol_X
                If Resol_X < 30 Then Grid_Loop = True
                If Grid_Loop = True Then Exit Do
            Loop

        End If

        ' Assign the utility load points to the array
        nPattern = cVariables.Get_Base_Variable(911, EntryID, 0, 1)
        ' The listed points come from the same variables 911 to 913 that Calc_Drawing_Size uses,
        ' so each of them lies inside the extents.
        For nXY = 1 To nPattern
            X = cVariables.Get_Base_Variable(912, EntryID, nXY, 1) * 1000
            Y = cVariables.Get_Base_Variable(913, EntryID, nXY, 1) * 1000
            Draw_Mesh_Point(X, Y, g)
        Next nXY

        ' Draw the mesh intersection
        For nRecord = 1 To TreeInfo(0).Count
            EntryID = TreeInfo(nRecord).GroupID
            Layer = 0
            Data_Type = -1
            ' Data_Type doubles as the variable to read for the shape type and as the marker for
            ' which records take part; -1 skips every other record.
            If TreeInfo(nRecord).Name = "frmLoad" Then Data_Type = 607    ' Load
            If TreeInfo(nRecord).Name = "frmExcv" Then Data_Type = 606    ' Excv

            If Data_Type > 0 Then
                Dim Add2Mesh As String = cVariables.Get_Base_Variable(608, EntryID, 0, 1)
                ' Only items set to "Yes" and not disabled add points; unlike the shape loops,
                ' this pass applies no period filter.
                If Add2Mesh = "Yes" Then
                    Dim ExitCode As String = cVariables.Get_Base_Variable(605, EntryID, 0, 1)
                    If Not ExitCode = "Disable" Then
                        Dim MyType As String = cVariables.Get_Base_Variable(Data_Type, EntryID, 0, 1)

                        ' Display the mesh intersecton point
                        Select Case MyType
                            ' Each case draws the points that the Integrate routine left in
                            ' DrwgInfo (element 0 for rectangles) or, for embankments, in
                            ' IntgInfo(0, 1..2).
                            Case "Point" : cMath.Integrate_Point(EntryID, Layer, False) : Draw_Mesh_Point(DrwgInfo(1).X, DrwgInfo(1).Y, g)
                            Case "Line" : cMath.Integrate_Line(EntryID, Layer, False) : For i = 1 To 2 : Draw_Mesh_Point(DrwgInfo(i).X, DrwgInfo(i).Y, g) : Next i
                            Case "Rectangle" : cMath.Integrate_Rectangle(EntryID, Layer, "", False) : Draw_Mesh_Point(DrwgInfo(0).X, DrwgInfo(0).Y, g)
                            Case "Triangle" : cMath.Integrate_Polygon(EntryID, Layer, "", False, 3) : For i = 1 To 3 : Draw_Mesh_Point(DrwgInfo(i).X, DrwgInfo(i).Y, g) : Next i
                            Case "Circle" : cMath.Integrate_Circle(EntryID, Layer, "", False) : Draw_Mesh_Point(DrwgInfo(1).X, DrwgInfo(1).Y, g)
                            Case "Polygon" : cMath.Integrate_Polygon(EntryID, Layer, "", False, 4) : For i = 1 To 4 : Draw_Mesh_Point(DrwgInfo(i).X, DrwgInfo(i).Y, g) : Next i
                            Case "Embankment - Symmetrical" : cMath.Integrate_Embankment_Full(EntryID, Layer, False) : For i = 1 To 2 : Draw_Mesh_Point(IntgInfo(0, i).X, IntgInfo(0, i).Y, g) : Next i
                            Case "Embankment - Half" : cMath.Integrate_Embankment_Half(EntryID, Layer, False) : For i = 1 To 2 : Draw_Mesh_Point(IntgInfo(0, i).X, IntgInfo(0, i).Y, g) : Next i
                        End Select
                    End If
                End If
            End If
        Next nRecord
    End Sub

    ' ************************************************************************************
    ' * Subroutine to draw a point workspace (Version #4.0.0.57)                         *
    ' ************************************************************************************
    Private Sub Draw_Point_Load(ByVal Name As String, ByVal Show_XY As Boolean, ByVal g As Graphics)
        ' A point load is a circle with a fixed radius of 20 pixels, whatever the scale, so it
        ' stays visible on large sites.
        Dim Radius As Integer
        Dim X, Y As Integer
        Dim rect As Rectangle

        ' Draw the shape
        Radius = 20
        ' Only DrwgInfo(1) is read, so Integrate_Point must be called just before this routine.
        X = DrwgInfo(1).X : Y = DrwgInfo(1).Y
        Convert_Coordinate_To_Pixel(X, Y)

        rect = New Rectangle()
        With rect
            .X = X - Radius
            .Y = Y - Radius
            .Width = Radius * 2
            .Height = Radius * 2
        End With
        g.FillEllipse(myBrush, rect)
        g.DrawEllipse(myPen, rect)

        ' Show the name
        If Len(Name) > 0 Then
            ' The stored label anchor is already in pixels, so Show_Shape_Label can draw it
            ' without converting again.
            Shape_Label.Add(Name)
            Shape_X.Add(X)
            Shape_Y.Add(Y)
        End If

        ' Show the X,Y coordinates
        If Show_XY = True Then
            ' The coordinate text uses the unconverted DrwgInfo values, while the anchor is the
            ' pixel position computed above.
            Coord_Label.Add(Format_XY_Coordinates(DrwgInfo(1).X, DrwgInfo(1).Y))
            Coord_X.Add(X)
            Coord_Y.Add(Y)
        End If
    End Sub

    ' ************************************************************************************
    ' * Subroutine to draw a circle workspace (Version #4.0.0.57)                        *
    ' ************************************************************************************
    Private Sub Draw_Circle_Load(ByVal Name As String, ByVal Show_XY As Boolean, ByVal g As Graphics)
        ' The circle radius R is scaled by Ratio, so it grows with the site; a 10 pixel dot then
        ' marks the centre, because a small circle may shrink to only a few pixels.
        Dim Radius As Integer
        Dim X, Y As Integer
        Dim rect As Rectangle

        ' Draw the shape
        Radius = DrwgInfo(1).R / Ratio
        ' Only the centre is converted; the radius needs no offset because it is a length, not a
        ' position.
        X = DrwgInfo(1).X : Y = DrwgInfo(1).Y
        Convert_Coordinate_To_Pixel(X, Y)

        rect = New Rectangle()
        With rect
            .X = X - Radius
            .Y = Y - Radius
            .Width = Radius * 2
            .Height = Radius * 2
        End With
        g.FillEllipse(myBrush, rect)
        g.DrawEllipse(myPen, rect)

        ' The same rect is reused for the centre dot, drawn with the same pen and brush.
        Radius = 10
        With rect
            .X = X - Radius
            .Y = Y - Radius
            .Width = Radius * 2
            .Height = Radius * 2
        End With
        g.FillEllipse(myBrush, rect)
        g.DrawEllipse(myPen, rect)

        ' Show the name
        If Len(Name) > 0 Then
            ' Names and coordinates are anchored at the centre, not at the edge of the circle.
            Shape_Label.Add(Name)
            Shape_X.Add(X)
            Shape_Y.Add(Y)
        End If

        ' Show the X,Y coordinates
        If Show_XY = True Then
            Coord_Label.Add(Format_XY_Coordinates(DrwgInfo(1).X, DrwgInfo(1).Y))
            Coord_X.Add(X)
            Coord_Y.Add(Y)
        End If
    End Sub

    ' ************************************************************************************
    ' * Subroutine to draw a line workspace                                              *
    ' ************************************************************************************
    Private Sub Draw_Line_Load(ByVal Name As String, ByVal Show_XY As Boolean, ByVal g As Graphics)
        ' The two end points come from DrwgInfo(1..2), filled by Integrate_Line; a 10 pixel dot
        ' marks each end, so a short line still shows at the page scale.
        Dim X(2), Y(2) As Integer
        Dim i As Integer
        Dim Radius As Integer = 10

        For i = 1 To 2
            X(i) = DrwgInfo(i).X : Y(i) = DrwgInfo(i).Y
            Convert_Coordinate_To_Pixel(X(i), Y(i))
        Next i
        g.DrawLine(myPen, X(1), Y(1), X(2), Y(2))
        For i = 1 To 2
            Dim rect As New Rectangle(X(i) - Radius, Y(i) - Radius, Radius * 2, Radius * 2)
            g.FillEllipse(myBrush, rect)
            g.DrawEllipse(myPen, rect)
        Next i

        ' Show the name at the middle of the line
        If Len(Name) > 0 Then
            Shape_Label.Add(Name)
            Shape_X.Add((X(1) + X(2)) \ 2)
            Shape_Y.Add((Y(1) + Y(2)) \ 2)
        End If

        ' Show the X,Y coordinates of both ends
        If Show_XY = True Then
            For i = 1 To 2
                Coord_Label.Add(Format_XY_Coordinates(DrwgInfo(i).X, DrwgInfo(i).Y))
                Coord_X.Add(X(i))
                Coord_Y.Add(Y(i))
            Next i
        End If
    End Sub

    ' ************************************************************************************
    ' * Subroutine to draw a triangle, rectangle or polygon workspace                    *
    ' ************************************************************************************
    Private Sub Draw_Polygon_Load(ByVal n As Integer, ByVal Name As String, ByVal Show_XY As Boolean, ByVal g As Graphics)
        ' The n corners are read from DrwgInfo(1..n) in perimeter order (Integrate_Rectangle and
        ' Integrate_Polygon leave them there); the name sits at the centre of the corners.
        Dim pts(n - 1) As Point
        Dim X, Y As Integer
        Dim SumX As Integer = 0
        Dim SumY As Integer = 0
        Dim i As Integer

        For i = 1 To n
            X = DrwgInfo(i).X : Y = DrwgInfo(i).Y
            Convert_Coordinate_To_Pixel(X, Y)
            pts(i - 1) = New Point(X, Y)
            SumX += X : SumY += Y
        Next i
        g.FillPolygon(myBrush, pts)
        g.DrawPolygon(myPen, pts)

        ' Show the name
        If Len(Name) > 0 Then
            Shape_Label.Add(Name)
            Shape_X.Add(SumX \ n)
            Shape_Y.Add(SumY \ n)
        End If

        ' Show the X,Y coordinates of every corner
        If Show_XY = True Then
            For i = 1 To n
                Coord_Label.Add(Format_XY_Coordinates(DrwgInfo(i).X, DrwgInfo(i).Y))
                Coord_X.Add(pts(i - 1).X)
                Coord_Y.Add(pts(i - 1).Y)
            Next i
        End If
    End Sub

    ' ************************************************************************************
    ' * Subroutine to draw an embankment workspace                                       *
    ' ************************************************************************************
    Private Sub Draw_Embankment_Load(ByVal Name As String, ByVal Show_XY As Boolean, ByVal g As Graphics)
        ' The toe outline (DrwgInfo X/Y) is filled, the crest outline (Xtop/Ytop) is drawn on top
        ' of it, and each toe corner is joined to its crest corner to show the slopes. The name
        ' and coordinates belong to the axis, IntgInfo(0,1..2), as in the mesh pass.
        Dim n As Integer = DrwgInfo(0).nXY
        If n < 2 Then Exit Sub
        Dim Toe(n - 1), Top(n - 1) As Point
        Dim X, Y As Integer
        Dim i As Integer

        For i = 1 To n
            X = DrwgInfo(i).X : Y = DrwgInfo(i).Y
            Convert_Coordinate_To_Pixel(X, Y)
            Toe(i - 1) = New Point(X, Y)
            X = DrwgInfo(i).Xtop : Y = DrwgInfo(i).Ytop
            Convert_Coordinate_To_Pixel(X, Y)
            Top(i - 1) = New Point(X, Y)
        Next i
        g.FillPolygon(myBrush, Toe)
        g.DrawPolygon(myPen, Toe)
        g.DrawPolygon(myPen, Top)
        For i = 0 To n - 1
            g.DrawLine(myPen, Toe(i), Top(i))
        Next i

        ' The axis end points, in pixels
        Dim AX(2), AY(2) As Integer
        For i = 1 To 2
            AX(i) = IntgInfo(0, i).X : AY(i) = IntgInfo(0, i).Y
            Convert_Coordinate_To_Pixel(AX(i), AY(i))
        Next i

        ' Show the name at the middle of the axis
        If Len(Name) > 0 Then
            Shape_Label.Add(Name)
            Shape_X.Add((AX(1) + AX(2)) \ 2)
            Shape_Y.Add((AY(1) + AY(2)) \ 2)
        End If

        ' Show the X,Y coordinates of the axis ends
        If Show_XY = True Then
            For i = 1 To 2
                Coord_Label.Add(Format_XY_Coordinates(IntgInfo(0, i).X, IntgInfo(0, i).Y))
                Coord_X.Add(AX(i))
                Coord_Y.Add(AY(i))
            Next i
        End If
    End Sub

    ' ************************************************************************************
    ' * Subroutine to draw a load or excavation over the entire site                     *
    ' ************************************************************************************
    Private Sub Draw_Entire_Site_Load(ByVal Name As String, ByVal g As Graphics)
        ' The site is the mesh boundary (variables 901 to 904 of group 401, x1000 as in
        ' Show_All_Mesh); when that has no area, the whole drawing extents are used.
        Dim EntryID As Integer = 401
        Dim X1 As Integer = CInt(Val(cVariables.Get_Base_Variable(901, EntryID, 0, 1)) * 1000)
        Dim Y1 As Integer = CInt(Val(cVariables.Get_Base_Variable(902, EntryID, 0, 1)) * 1000)
        Dim X2 As Integer = CInt(Val(cVariables.Get_Base_Variable(903, EntryID, 0, 1)) * 1000)
        Dim Y2 As Integer = CInt(Val(cVariables.Get_Base_Variable(904, EntryID, 0, 1)) * 1000)
        If X1 = X2 Or Y1 = Y2 Then
            X1 = Min_X : Y1 = Min_Y
            X2 = Max_X : Y2 = Max_Y
        End If
        Convert_Coordinate_To_Pixel(X1, Y1)
        Convert_Coordinate_To_Pixel(X2, Y2)

        Dim rect As New Rectangle(Min(X1, X2), Min(Y1, Y2), Abs(X2 - X1), Abs(Y2 - Y1))
        g.FillRectangle(myBrush, rect)
        g.DrawRectangle(myPen, rect)

        ' Show the name near the top-left corner, inside the rectangle
        If Len(Name) > 0 Then
            Shape_Label.Add(Name)
            Shape_X.Add(rect.X + 20)
            Shape_Y.Add(rect.Y + 20)
        End If
    End Sub

    ' ************************************************************************************
    ' * Subroutine to draw a mesh point (Version #4.0.0.57)                              *
    ' ************************************************************************************
    Private Sub Draw_Mesh_Point(ByVal X As Integer, ByVal Y As Integer, ByVal g As Graphics)
        ' X and Y are passed ByVal, so the conversion below changes only the local copies, never
        ' the caller's DrwgInfo or loop values.
        Dim rect As Rectangle
        Dim XY As String = ""

        ' Get the X,Y coordinates
        Dim Radius As Integer = 10
        ' The text is formatted before the conversion, while X and Y still hold coordinates rather
        ' than pixels.
        If Show_Mesh_XY = True Then
            XY = Format_XY_Coordinates(X, Y)
        End If

        ' Draw the point and show the X,Y coordinates
        Convert_Coordinate_To_Pixel(X, Y)
        ' A 10 pixel square is centred on the point by shifting it back by half its size, using
        ' integer division.
        rect = New Rectangle()
        With rect
            .X = X - (Radius \ 2)
            .Y = Y - (Radius \ 2)
            .Width = Radius
            .Height = Radius
        End With
        g.DrawRectangle(myPen, rect)
        g.FillRectangle(myBrush, rect)
        If Show_Mesh_XY = True Then
            ' Mesh coordinates are drawn at once with the red brush, unlike shape labels, which
            ' are queued and drawn black later.
            g.DrawString(XY, myFont, myBrush, X + 20, Y - 35)
        End If

    End Sub

    ' ************************************************************************************
    ' * Subroutine to draw the origin (Version #4.0.0.57)                                *
    ' ************************************************************************************

    ' Draw the origin as two arrows along the X and Y axes
    Private Sub Draw_Origin(ByVal g As Graphics)
        ' Draws a right-pointing X arrow and an upward Y arrow, each 150 pixels long, from the
        ' pixel position of coordinate (0,0), with 50 pixel arrowheads.
        Dim X, Y As Integer
        Dim XY(2) As Point
        Dim mySpace, myLength As Integer
        ' A local pen hides the shared myPen field, so the dark green 10 pixel pen never changes
        ' the pen used elsewhere.
        Dim myPen As Pen

        ' Initialization
        myLength = 150
        mySpace = 50
        myPen = New Pen(Color.DarkGreen, 10)

        ' Draw the axes first
        X = 0 : Y = 0
        ' The origin goes through the same conversion as the shapes, so it stays aligned with them
        ' at any scale.
        Convert_Coordinate_To_Pixel(X, Y)

        ' The three points form an L: from the X tip, through the origin, to the Y tip, which is
        ' upward because pixel Y decreases.
        XY(0).X = X + myLength : XY(0).Y = Y
        XY(1).X = X : XY(1).Y = Y
        XY(2).X = X : XY(2).Y = Y - myLength
        g.DrawLines(myPen, XY)

        ' Arrowhead at the X tip: two strokes meet at the tip, from 50 pixels back and 50 pixels
        ' to each side.
        XY(0).X = X + myLength - mySpace : XY(0).Y = Y - mySpace
        XY(1).X = X + myLength : XY(1).Y = Y
        XY(2).X = X + myLength - mySpace : XY(2).Y = Y + mySpace
        g.DrawLines(myPen, XY)

        ' Arrowhead at the Y tip, drawn the same way but turned to point up.
        XY(0).X = X - mySpace : XY(0).Y = Y - myLength + mySpace
        XY(1).X = X : XY(1).Y = Y - myLength
        XY(2).X = X + mySpace : XY(2).Y = Y - myLength + mySpace
        g.DrawLines(myPen, XY)
        myPen.Dispose()
    End Sub

    ' ************************************************************************************
    ' * Subroutine to convert coordinate into pixel (Version #4.0.0.57)                   *
    ' ************************************************************************************

    ' Convert it into the unit of pixels according to the min coordinates
    Private Sub Convert_Coordinate_To_Pixel(ByRef X As Integer, ByRef Y As Integer)
        ' Worked example: with Min_X = -5000, Max_Y = 55000 and Ratio = 120000/2700, the point
        ' (11000, 19000) becomes X = 16000 × 0.0225 + 300 = 660 and Y = 36000 × 0.0225 + 300 =
        ' 1110.
        X = CInt((X - Min_X) / Ratio) + Margin     ' Convert into pixel
        ' Y is measured down from Max_Y because bitmap rows grow downward while site Y grows
        ' upward.
        Y = CInt((Max_Y - Y) / Ratio) + Margin     ' Convert into pixel
    End Sub

    ' ************************************************************************************
    ' * Subroutine to show the text in the shape (Version #4.0.0.57)                     *
    ' ************************************************************************************
    Private Sub Show_Shape_Label(ByVal g As Graphics)
        Dim i As Integer
        Dim Name As String
        Dim X, Y As Integer

        ' The shared font and brush are replaced with black 18 point text, so any drawing after
        ' this uses the new settings. The old ones are disposed first.
        If myFont IsNot Nothing Then myFont.Dispose()
        If myBrush IsNot Nothing Then myBrush.Dispose()
        myFont = New Font("Tahoma", 18.0!)
        myBrush = New SolidBrush(Color.Black)

        ' The three lists are read by the same index; a mismatch in their lengths would either
        ' skip labels or go out of range.
        For i = 0 To Shape_Label.Count - 1
            Name = Shape_Label.Item(i)
            X = Shape_X.Item(i)
            Y = Shape_Y.Item(i)
            ' Names are offset 5 pixels right and down from the anchor, inside or next to the
            ' figure.
            g.DrawString(Name, myFont, myBrush, X + 5, Y + 5)
        Next i

    End Sub

    ' ************************************************************************************
    ' * Subroutine to show the XY coordinates (Version #4.0.0.57)                        *
    ' ************************************************************************************
    Private Sub Show_Shape_XY_Coordinates(ByVal g As Graphics)
        Dim i As Integer
        Dim Name As String
        Dim X, Y As Integer

        ' Initialisation
        myFont.Dispose() : myBrush.Dispose()
        myFont = New Font("Tahoma", 12.0!)
        ' Coordinate text uses a smaller 12 point font than the names and sits 75 pixels higher,
        ' so it does not overlap a name at the same anchor.
        myBrush = New SolidBrush(Color.Black)

        ' All coordinate labels are drawn after all names, so where they meet, coordinates are
        ' drawn over names.
        For i = 0 To Coord_Label.Count - 1
            Name = Coord_Label.Item(i)
            X = Coord_X.Item(i)
            Y = Coord_Y.Item(i)
            g.DrawString(Name, myFont, myBrush, X + 20, Y - 75)
        Next i

    End Sub

    ' ************************************************************************************
    ' * Function to format the XY coordinates (Version #4.0.0.57)                        *
    ' ************************************************************************************

    ' Format the XY coordinates to the desired format.
    Private Function Format_XY_Coordinates(ByVal Xi As Double, ByVal Yi As Double) As String
        Dim X, Y As String

        ' Dividing by 1000 reverses the *1000 scaling applied when the values were read; for
        ' example, 12500 becomes "12.5" before formatting.
        X = CStr(Xi / 1000) : Y = CStr(Yi / 1000)
        ' Both values are passed through cVariables.xConvert_Double with the same IDs (912, 913)
        ' used to read mesh points, so shape and mesh coordinates are formatted the same way.
        X = cVariables.xConvert_Double(X, 912, 2) : Y = cVariables.xConvert_Double(Y, 913, 2)

        ' The result has the form "(x, y)" and is used both for queued shape text and for mesh
        ' text drawn immediately.
        Format_XY_Coordinates = ("(" & X & ", " & Y & ")")
    End Function

End Class
