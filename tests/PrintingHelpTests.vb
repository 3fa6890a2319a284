Imports System.Threading

' Printing, help and the desktop's other programs, run through the menu actions as the
' user runs them through the shared driver (ProgramDriver.vb). The desktop's stand-ins in
' stubs/Desktop come first on the PATH, with
' their windows off; they note each request in a log of their own. Printing is checked on the PDF
' printer that stubs/Desktop/start-printer.sh sets up.

#Region "Fixture"

Public Class PrintingHelpFixture
    Inherits ProgramFixture

    Public Sub New()
        MyBase.New(GetType(PrintingHelpDriver))
    End Sub

End Class

<CollectionDefinition("PrintingHelp")>
Public Class PrintingHelpCollection
    Implements ICollectionFixture(Of PrintingHelpFixture)
End Class

#End Region

<Collection("PrintingHelp")>
Public Class PrintingHelpTests

    Private ReadOnly Fx As PrintingHelpFixture

    Public Sub New(ByVal Fx As PrintingHelpFixture)
        Me.Fx = Fx
    End Sub

    Private Sub Run(ByVal Scenario As String)
        Assert.True(Fx.Start_Error = "", "Start-up failed: " & Fx.Start_Error)
        Dim Result As String = Fx.Driver.Run(Scenario)
        ' Mono's printer list, rebuilt on every PrinterSettings, now and then fails with "Item has
        ' already been added"; the scenario is then run once more.
        If Result.StartsWith("Item has already been added") Then Result = Fx.Driver.Run(Scenario)
        Assert.True(Result = "", Result)
    End Sub

    <Fact>
    Public Sub Printer_Settings_Give_What_Page_Setup_Stored()
        Run("Page_Setup")
    End Sub

    <Fact>
    Public Sub Print_Data_On_An_Input_Window_Writes_A_PDF_Page()
        Assert.True(Drawing.Printing.PrinterSettings.InstalledPrinters.Cast(Of String)().Contains("PDF"),
                    "No PDF printer: stubs/Desktop/start-printer.sh sets it up (as root).")
        ' cups-pdf writes to the printing user's home, in PDF.
        Dim Output As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Dim Started As Date = Now.AddSeconds(-2)
        Run("Print_Input")

        Dim PDF As FileInfo = Nothing
        Dim Deadline As Date = Now.AddSeconds(60)
        Do Until PDF IsNot Nothing OrElse Now > Deadline
            Thread.Sleep(500)
            If Directory.Exists(Output) Then
                PDF = New DirectoryInfo(Output).GetFiles("*.pdf").FirstOrDefault(Function(x) x.LastWriteTime >= Started AndAlso x.Length > 0)
            End If
        Loop
        Assert.True(PDF IsNot Nothing, "No new PDF in " & Output)
        Thread.Sleep(1000)
        Dim Content As String = System.Text.Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(PDF.FullName))
        Assert.StartsWith("%PDF", Content)
        Assert.Matches("/Type\s*/Page[^s]", Content)
    End Sub

    <Fact>
    Public Sub Application_Log_Writes_The_Numbered_Log_File()
        Run("Application_Log")
    End Sub

    <Fact>
    Public Sub Help_Actions_Hand_The_Opener_A_Document_And_An_Address()
        Run("Help")
    End Sub

End Class

#Region "Driver (runs in the program's domain)"

''' <summary>
''' The shared driver (ProgramDriver), started with the desktop's stand-ins first on the PATH; its
''' scenarios run whole on the program's thread, their dialogs answered by With_Dialogs.
''' </summary>
Public Class PrintingHelpDriver
    Inherits ProgramDriver

    Private Stub_Log As String

    Public Overrides Function Start(ByVal Folder As String) As String
        Try
            Dim Repo As String = AppDomain.CurrentDomain.BaseDirectory
            Do Until Directory.Exists(Path.Combine(Repo, "stubs", "Desktop"))
                Repo = Path.GetDirectoryName(Repo.TrimEnd(Path.DirectorySeparatorChar))
            Loop
            Environment.SetEnvironmentVariable("PATH", Path.Combine(Repo, "stubs", "Desktop") & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
            Stub_Log = Path.Combine(Folder, "desktop.log")
            Environment.SetEnvironmentVariable("DESKTOP_STUB_LOG", Stub_Log)
            Environment.SetEnvironmentVariable("DESKTOP_STUB_SHOW", "0")
        Catch ex As Exception
            Return ex.ToString
        End Try
        Return MyBase.Start(Folder)
    End Function

    ''' <summary>
    ''' Runs the scenario (a public method of this class) on the program's thread; "" means it passed.
    ''' </summary>
    Public Overrides Function Run(ByVal Scenario As String) As String
        Return UI(Function()
                      Try
                          CallByName(Me, Scenario, CallType.Method)
                          Return ""
                      Catch ex As Exception
                          Dim e As Exception = If(ex.InnerException, ex)
                          Return e.Message & vbLf & e.StackTrace
                      End Try
                  End Function)
    End Function

#Region "Scenarios"

    ' Page setup in the framework's dialog (Mono's, in millimetres): a left margin of 25 mm and
    ' landscape, then OK. The print code reads them back in 1/100 inch.
    Public Sub Page_Setup()
        Dim Seen = With_Dialogs(
            Sub() Perform_Menu_Action("Page_Setup", -1),
            Sub(f)
                Dim Left As Control = Find_Control(f, "textbox_left")
                Dim Landscape As RadioButton = TryCast(Find_Control(f, "radio_landscape"), RadioButton)
                If Left Is Nothing OrElse Landscape Is Nothing Then f.Close() : Exit Sub
                Left.Text = "25"
                Landscape.Checked = True
                CType(Find_Control(f, "button_ok"), Button).PerformClick()
            End Sub)
        Assert.Equal("Page Setup", Assert.Single(Seen))

        Dim Settings() As String = cPrinting.Get_Printer_Settings()
        Assert.Equal(8, Settings.Length)
        Assert.InRange(CInt(Settings(1)), 97, 99)
        Assert.Equal("True", Settings(5))
        For i As Integer = 1 To 4
            Assert.Equal(cVariables.Get_Base_Variable(kLeft_Margin + i - 1, 1, 0, 0), Settings(i))
        Next
        Assert.Equal(cVariables.Get_Base_Variable(kPaper_Name, 1, 0, 0), Settings(6))
        If Drawing.Printing.PrinterSettings.InstalledPrinters.Count > 0 Then Assert.NotEqual("", Settings(6))

        ' Portrait again for the other tests.
        cVariables.Set_Base_Variable("False", kLandscape, 1, 0, 0)
        Assert.Equal("False", cPrinting.Get_Printer_Settings()(5))
    End Sub

    ' Print on the project information window, opened from the tree as the user opens it.
    Public Sub Print_Input()
        cVariables.Set_Base_Variable("PDF", kPrinter_Name, 1, 0, 0)
        Assert.Equal("PDF", cPrinting.Get_Printer_Settings()(0))
        Perform_Menu_Action("frmInfo", 100)
        Application.DoEvents()
        Assert.Equal("frmInfo", PrintInfo.Form)
        Assert.Empty(With_Dialogs(Sub() Perform_Menu_Action("Print_Data", -1), AddressOf Close_Dialog))
    End Sub

    ' Help, Application Log: the log is rewritten with its entries numbered, and Notepad (the
    ' stand-in) is handed that file.
    Public Sub Application_Log()
        cAdmin.AppLog.Add("")
        cAdmin.AppLog.Add("Printing and help test entry")
        Dim LogFile As String = Path.Combine(Path.GetTempPath(), MyApp.Title & " - Application.log")
        Dim Before As Integer = Stub_Requests(0).Length
        Assert.Empty(With_Dialogs(Sub() Perform_Menu_Action("Application_Log", -1), AddressOf Close_Dialog))

        Dim Lines() As String = File.ReadAllLines(LogFile)
        Assert.Equal(cAdmin.AppLog.Count, Lines.Length)
        Assert.EndsWith(" ID# " & (cAdmin.AppLog.Count * 2).ToString & "/2", Lines(0))
        Dim Numbered = Lines.Skip(2).Where(Function(l) Len(Trim(l)) > 0).ToList()
        For i As Integer = 0 To Numbered.Count - 1
            Assert.StartsWith((i + 1).ToString & ".  ", Numbered(i))
        Next
        Assert.EndsWith(".  Printing and help test entry", Lines.Last())
        Assert.Equal("notepad.exe " & LogFile, Stub_Requests(Before + 1).Skip(Before).Single())
    End Sub

    ' Help, User Manual and Visit Website: the desktop's opener (the stand-in) is handed the path
    ' of the document shipped with the program, and the web address.
    Public Sub Help()
        Dim Before As Integer = Stub_Requests(0).Length
        Assert.Empty(With_Dialogs(
            Sub()
                Perform_Menu_Action("User_Manual", -1)
                Perform_Menu_Action("Visit_Website", -1)
            End Sub, AddressOf Close_Dialog))
        ' The two openers run side by side, so their requests may be logged in either order.
        Dim Requests = Stub_Requests(Before + 2).Skip(Before).OrderBy(Function(s) s)
        Assert.Equal({"xdg-open " & MyApp.User_Manual_Path, "xdg-open " & MyApp.Website_Home_URL}.OrderBy(Function(s) s), Requests)
        Assert.True(File.Exists(MyApp.User_Manual_Path), MyApp.User_Manual_Path)
    End Sub

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Runs Action with a timer that hands each modal window opened meanwhile (a dialog or a
    ''' message box) to OnDialog, which must close it. Returns the titles of the windows seen.
    ''' </summary>
    Private Function With_Dialogs(ByVal Action As Action, ByVal OnDialog As Action(Of Form)) As List(Of String)
        Dim Seen As New List(Of String)
        Dim Watch As New System.Windows.Forms.Timer With {.Interval = 300}
        AddHandler Watch.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                    If f IsNot Nothing AndAlso f.Visible AndAlso f.Modal Then
                        Watch.Stop()
                        Seen.Add(f.Text)
                        OnDialog(f)
                        Watch.Start()
                        Exit For
                    End If
                Next
            End Sub
        Watch.Start()
        Try
            Action()
        Finally
            Watch.Stop()
            Watch.Dispose()
        End Try
        Return Seen
    End Function

    Private Sub Close_Dialog(ByVal f As Form)
        f.Close()
    End Sub

    Private Function Find_Control(ByVal c As Control, ByVal Name As String) As Control
        For Each x As Control In c.Controls
            If x.Name = Name Then Return x
            Dim Found As Control = Find_Control(x, Name)
            If Found IsNot Nothing Then Return Found
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The stand-ins' log, once it holds at least Count lines (or after 10 s).
    ''' </summary>
    Private Function Stub_Requests(ByVal Count As Integer) As String()
        Dim Lines() As String = {}
        Dim Deadline As Date = Now.AddSeconds(10)
        Do
            If File.Exists(Stub_Log) Then Lines = File.ReadAllLines(Stub_Log)
            If Lines.Length >= Count OrElse Now > Deadline Then Return Lines
            Thread.Sleep(100)
        Loop
    End Function

#End Region

End Class

#End Region
