''' <summary>
''' Chart Options dialog of frmChart: the quadrant (which way the axes run), the series shown and
''' whether points are marked. OK writes them to the project data as variables kChart_Quadrant,
''' kChart_Series (one flag per series, ArrayID = series) and kChart_Points, keyed by the chart
''' number, which is where frmChart.Get_User_Defaults reads them on the next build.
''' </summary>
Public Class frmChart_Options

    Private ChartID As Integer
    Private Quadrant_Buttons(4) As RadioButton
    Private Series_Boxes(5) As CheckBox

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
            Dim Col As Integer = 0
            Dim Row As Integer = 0
            If Q = 1 Or Q = 4 Then Col = 1
            If Q > 2 Then Row = 1
            Dim RB As New RadioButton
            RB.Name = "Quadrant_" & Q
            RB.Text = Names(0) & " " & Dir_H(Q) & "," & vbLf & Names(1) & " " & Dir_V(Q)
            RB.Location = New Point(10 + Col * 222, 18 + Row * 52)
            RB.Size = New Size(210, 40)
            Quadrant_Buttons(Q) = RB
            grpQuadrant.Controls.Add(RB)
        Next
        Dim Current As Integer = CInt(Val(Options(2)))
        If Current < 1 Or Current > 4 Then Current = 1
        Quadrant_Buttons(Current).Checked = True

        ' One check box per series, in two columns
        For S As Integer = 0 To 5
            If Options(3 + 2 * S) Is Nothing Then Exit For
            Dim CB As New CheckBox
            CB.Name = "Series_" & S
            CB.Text = Options(3 + 2 * S)
            CB.Checked = Is_True(Options(4 + 2 * S))
            CB.Location = New Point(10 + (S Mod 2) * 222, 20 + (S \ 2) * 26)
            CB.Size = New Size(210, 22)
            Series_Boxes(S) = CB
            grpSeries.Controls.Add(CB)
        Next
        chkPoints.Checked = Is_True(Options(15))

        If Me.ShowDialog(frmMain) <> DialogResult.OK Then Return False

        ' Save to the project data, keyed by the chart number
        For Q As Integer = 1 To 4
            If Quadrant_Buttons(Q).Checked Then cVariables.Set_Base_Variable(Q, kChart_Quadrant, ChartID, 0, 1)
        Next
        For S As Integer = 0 To 5
            If Series_Boxes(S) Is Nothing Then Exit For
            cVariables.Set_Base_Variable(Series_Boxes(S).Checked, kChart_Series, ChartID, S, 1)
        Next
        cVariables.Set_Base_Variable(chkPoints.Checked, kChart_Points, ChartID, 0, 1)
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

End Class
