''' <summary>
''' Chart Options dialog of frmChart: the quadrant (which way the axes run), the series shown and
''' whether points are marked. OK writes them to the project data as variables 75 (quadrant), 76
''' (one flag per series, ArrayID = series) and 77 (points), keyed by the chart number, which is
''' where frmChart.Get_User_Defaults reads them on the next build.
''' </summary>
Public Class frmChart_Options

    Private ChartID As Integer
    Private Quadrant_Buttons(4) As RadioButton
    Private Series_Boxes As New List(Of CheckBox)

    ''' <summary>
    ''' Options: (0) chart number, (1) title, (2) quadrant "1" to "4", then label and "True"/"False"
    ''' for each series from slot 3 (the first empty label ends the list), (15) show points.
    ''' Returns True when the user pressed OK and the values were saved.
    ''' </summary>
    Friend Shared Function Show_Chart_Options(ByVal Options() As String) As Boolean
        Using F As New frmChart_Options
            Return F.Display_Form(Options)
        End Using
    End Function

    Private Function Display_Form(ByVal Options() As String) As Boolean

        ChartID = CInt(Val(Options(0)))
        lblTitle.Text = Options(1)

        ' Quadrant choices laid out as the quadrants themselves: 2 | 1 above, 3 | 4 below. The
        ' horizontal and vertical directions are the same for the inverted bar chart (7).
        Dim Names() As String = Axis_Names(ChartID)
        Dim Dir_H() As String = {"", "to the right", "to the left", "to the left", "to the right"}
        Dim Dir_V() As String = {"", "upward", "upward", "downward", "downward"}
        For Q As Integer = 1 To 4
            Dim Col As Integer = If(Q = 1 Or Q = 4, 1, 0)
            Dim Row As Integer = If(Q <= 2, 0, 1)
            Dim Pic As New Panel
            Pic.Size = New Size(36, 36)
            Pic.Location = New Point(10 + Col * 222, 20 + Row * 52)
            Pic.Tag = Q
            AddHandler Pic.Paint, AddressOf Quadrant_Paint
            Dim RB As New RadioButton
            RB.Name = "Quadrant_" & Q
            RB.Text = Names(0) & " " & Dir_H(Q) & "," & vbLf & Names(1) & " " & Dir_V(Q)
            RB.Location = New Point(50 + Col * 222, 18 + Row * 52)
            RB.Size = New Size(170, 40)
            Quadrant_Buttons(Q) = RB
            grpQuadrant.Controls.Add(Pic)
            grpQuadrant.Controls.Add(RB)
        Next
        Dim Current As Integer = CInt(Val(Options(2)))
        If Current < 1 Or Current > 4 Then Current = 1
        Quadrant_Buttons(Current).Checked = True

        ' One check box per series, in two columns
        For S As Integer = 0 To 5
            If 4 + 2 * S > 14 OrElse Options(3 + 2 * S) Is Nothing Then Exit For
            Dim CB As New CheckBox
            CB.Name = "Series_" & S
            CB.Text = Options(3 + 2 * S)
            CB.Checked = Is_True(Options(4 + 2 * S))
            CB.Location = New Point(10 + (S Mod 2) * 222, 20 + (S \ 2) * 26)
            CB.Size = New Size(210, 22)
            Series_Boxes.Add(CB)
            grpSeries.Controls.Add(CB)
        Next
        chkPoints.Checked = Is_True(Options(15))

        If Me.ShowDialog(frmMain) <> DialogResult.OK Then Return False

        ' Save to the project data, keyed by the chart number
        For Q As Integer = 1 To 4
            If Quadrant_Buttons(Q).Checked Then cVariables.Set_Base_Variable(Q, 75, ChartID, 0, 1)
        Next
        For S As Integer = 0 To Series_Boxes.Count - 1
            cVariables.Set_Base_Variable(Series_Boxes(S).Checked, 76, ChartID, S, 1)
        Next
        cVariables.Set_Base_Variable(chkPoints.Checked, 77, ChartID, 0, 1)
        Return True

    End Function

    ''' <summary>
    ''' Names of the horizontal and the vertical axis of each chart.
    ''' </summary>
    Private Function Axis_Names(ByVal ID As Integer) As String()
        Select Case ID
            Case 1, 2, 3 : Return New String() {"Stress", "Depth"}
            Case 4, 5, 6 : Return New String() {"Settlement", "Depth"}
            Case 7 : Return New String() {"Compression", "Layers"}
            Case Else : Return New String() {"Time", "Settlement"}
        End Select
    End Function

    Private Function Is_True(ByVal Text As String) As Boolean
        Return String.Equals(Text, "True", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Small picture of a quadrant: two arrows from the origin, in the directions the values grow.
    ''' </summary>
    Private Sub Quadrant_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim Q As Integer = CInt(CType(sender, Panel).Tag)
        Dim Left As Boolean = (Q = 2 Or Q = 3)
        Dim Down As Boolean = (Q >= 3)
        Dim O As New Point(If(Left, 31, 4), If(Down, 4, 31))
        Dim H As New Point(If(Left, 3, 32), O.Y)
        Dim V As New Point(O.X, If(Down, 32, 3))
        Dim dH As Integer = If(Left, 5, -5)
        Dim dV As Integer = If(Down, -5, 5)
        Using P As New Pen(Color.DarkBlue, 2)
            e.Graphics.DrawLine(P, O, H)
            e.Graphics.DrawLine(P, O, V)
        End Using
        e.Graphics.FillPolygon(Brushes.DarkBlue, New Point() {H, New Point(H.X + dH, H.Y - 4), New Point(H.X + dH, H.Y + 4)})
        e.Graphics.FillPolygon(Brushes.DarkBlue, New Point() {V, New Point(V.X - 4, V.Y + dV), New Point(V.X + 4, V.Y + dV)})
    End Sub

End Class
