''' <summary>
''' Never shown: a container for the two image lists the program draws from. IconList holds the
''' toolbar (and menu) icons indexed by ToolButtonInfo.ImageID and MenuInfo.ImageID; Loads holds the
''' load and excavation sketches indexed by the number cLoad_Action.Set_Visibility returns. The art
''' is not shipped, so both lists are filled at run time with blank placeholder images. The
''' constructor touches nothing in xDeclare, since this form is first made while xDeclare is built.
''' </summary>
Public Class frmImages

    ''' <summary>
    ''' Placeholder counts. IconList must cover every ImageID the toolbar and menu data use.
    ''' </summary>
    Private Const kIcon_Count As Integer = 64
    Private Const kLoad_Count As Integer = 16

    Public Sub New()
        InitializeComponent()
        Fill_Placeholders(IconList, kIcon_Count, False)
        Fill_Placeholders(Loads, kLoad_Count, True)
    End Sub

    ''' <summary>
    ''' Adds Count blank images of the list's size: an empty square with a thin grey frame, white for
    ''' the sketches, so a button or picture box shows where its art belongs.
    ''' </summary>
    Private Sub Fill_Placeholders(ByVal List As ImageList, ByVal Count As Integer, ByVal White As Boolean)
        For i As Integer = 0 To Count - 1
            Dim bmp As New Bitmap(List.ImageSize.Width, List.ImageSize.Height)
            Using g As Graphics = Graphics.FromImage(bmp)
                If White Then g.Clear(Color.White)
                g.DrawRectangle(Pens.Silver, 1, 1, bmp.Width - 3, bmp.Height - 3)
            End Using
            List.Images.Add(bmp)
        Next
    End Sub

End Class
