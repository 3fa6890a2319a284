' The data layer through the program's own classes: the start-up database routine installs the
' factory files into a private folder, and each test works on its own copy of the project template.

''' <summary>
''' Installs and loads the databases once, into a temporary folder, and readies the tree window
''' (saving a project reads the tree back from it).
''' </summary>
Public Class DataLayerFixture
    Implements IDisposable

    ''' <summary>
    ''' The tree window the program's code reaches as frmTreeGrid (its default instance).
    ''' </summary>
    Friend Shared ReadOnly Property Tree_Window As frmTreeGrid
        Get
            Return Global.UniSettle4.My.MyProject.Forms.frmTreeGrid
        End Get
    End Property

    Friend ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "UniSettle4.Tests." & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Crash = False
        If Not cDatabase.Initialize_Databases(Folder) Then
            Throw New Exception("Initialize_Databases failed: " & String.Join(vbLf, cAdmin.AppLog.ToArray()))
        End If
        xDeclare.cMainMenu.Initialize_Menu()
        Tree_Window.Initialize_Form(kfrmTreeGrid)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Folder, True)
        Catch
        End Try
    End Sub
End Class

Public Class DataLayerTests
    Implements IClassFixture(Of DataLayerFixture)

    Private ReadOnly Fixture As DataLayerFixture

    Public Sub New(ByVal Fixture As DataLayerFixture)
        Me.Fixture = Fixture
    End Sub

    ''' <summary>
    ''' A fresh copy of the new-project template under a name of its own.
    ''' </summary>
    Private Function New_Project_File(ByVal Name As String) As String
        Dim Target As String = Path.Combine(Fixture.Folder, Name)
        File.Copy(Path.Combine(Fixture.Folder, DB_File_Name(2)), Target, True)
        Return Target
    End Function

    ''' <summary>
    ''' Opens a project file the way the program does: a new dataset, then the tree window.
    ''' </summary>
    Private Sub Open_Project(ByVal FilePath As String)
        cUser_Data = New clsUser_Data
        Assert.True(cUser_Data.Initialize_Dataset(FilePath))
        DataLayerFixture.Tree_Window.Display_myForm()
    End Sub

    ''' <summary>
    ''' Saves the open project onto its own file, as Save_Project_File does for an in-place save.
    ''' </summary>
    Private Sub Save_Project()
        Dim Saved As Boolean = cUser_Data.Update_Disconnected_Dataset()
        Assert.True(Saved, String.Join(vbLf, cAdmin.AppLog.ToArray().Skip(Math.Max(0, cAdmin.AppLog.Count - 6))))
    End Sub

    <Fact>
    Public Sub Validate_Database_Reads_The_Version_Or_Refuses()
        Dim Good As String = New_Project_File("Good.prj")
        Assert.Equal(2, cDatabase.Validate_Database(2, Good))
        Assert.Equal(0, cDatabase.Validate_Database(2, Path.Combine(Fixture.Folder, "Missing.prj")))
        Assert.False(New clsUser_Data().Initialize_Dataset(Path.Combine(Fixture.Folder, "Missing.prj")))

        Dim Junk As String = Path.Combine(Fixture.Folder, "Junk.prj")
        File.WriteAllText(Junk, "This is not a database.")
        Assert.Equal(-2, cDatabase.Validate_Database(2, Junk))

        Dim Newer As String = New_Project_File("Newer.prj")
        Open_Project(Newer)
        cVariables.Set_Base_Variable("9", 3, 1, 0, 1)
        Save_Project()
        Assert.Equal(-9, cDatabase.Validate_Database(2, Newer))
    End Sub

    <Fact>
    Public Sub Project_Without_A_Row_Reads_The_Default()
        Open_Project(New_Project_File("Defaults.prj"))
        ' No project row for the layer title in group 0: the user default decides, and without
        ' one the variable's factory DefValue.
        Assert.Equal(VariableInfo(RevVarID(201)).DefValue, cVariables.Get_Base_Variable(201, 0, 0, 1))
        cVariables.Set_Base_Variable("Layer from defaults", 201, 1, 0, 0)
        Try
            Assert.Equal("Layer from defaults", cVariables.Get_Base_Variable(201, 0, 0, 1))
        Finally
            cVariables.Set_Base_Variable(VariableInfo(RevVarID(201)).DefValue, 201, 1, 0, 0)
        End Try
    End Sub

End Class
