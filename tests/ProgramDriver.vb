Imports System.Reflection
Imports System.Threading

' The driver and fixture the tests that run the program share (shell, chart and site plan,
' analysis, printing and help). The program is started from its own start (My.MyApplication.Main,
' as the start command does) on one dedicated STA thread, in an AppDomain of its own, so its statics
' and default instances are untouched by the other tests. A watcher answers every message box and
' file dialog it shows with the button the test asked for; a dialog nobody expected is answered
' "Cancel" (or "No", "OK") after a few seconds and reported, so no test can hang on one.

#Region "Fixture"

''' <summary>
''' Starts the program once, in a data folder of its own, under a driver of type Driver_Type, and
''' runs its set-up scenario, if any.
''' </summary>
Public MustInherit Class ProgramFixture
    Implements IDisposable

    Friend ReadOnly Driver As ProgramDriver
    Friend ReadOnly Start_Error As String
    Friend ReadOnly Work_Folder As String

    Protected Sub New(ByVal Driver_Type As Type, Optional ByVal Scenario As String = "")
        Work_Folder = Path.Combine(Path.GetTempPath(), "UniSettle4-" & Driver_Type.Name & "-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Work_Folder)
        ' The program's domain reads the program's own configuration (its binding redirects), whatever
        ' domain the runner gives the tests.
        Dim Exe As String = GetType(Global.UniSettle4.frmMain).Assembly.Location
        Dim Setup As New AppDomainSetup
        Setup.ApplicationBase = Path.GetDirectoryName(Exe)
        Setup.ConfigurationFile = Exe & ".config"
        Dim Domain As AppDomain = AppDomain.CreateDomain("UniSettle4 " & Driver_Type.Name, Nothing, Setup)
        Driver = CType(Domain.CreateInstanceAndUnwrap(Driver_Type.Assembly.FullName, Driver_Type.FullName), ProgramDriver)
        Start_Error = Driver.Start(Work_Folder)
        If Start_Error = "" AndAlso Scenario <> "" Then Start_Error = Driver.Run(Scenario)
    End Sub

    ''' <summary>
    ''' Ends the program's message loop (its windows close without the exit questions) and removes
    ''' its files; the domain itself is left to the process.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Driver.Shut_Down()
        Try
            Directory.Delete(Work_Folder, True)
        Catch ex As Exception
        End Try
    End Sub

End Class

#End Region

#Region "Driver (runs in the program's domain)"

''' <summary>
''' Lives in the program's AppDomain. Start runs the program's own start on a new STA thread; Run
''' carries out one scenario (a method of the derived driver) and returns "" or what went wrong.
''' Everything that touches a window goes through UI, on the program's thread.
''' </summary>
Public MustInherit Class ProgramDriver
    Inherits MarshalByRefObject

    Protected Main As Form
    Private Program_Thread As Thread
    Private Work_Folder As String

    ' Answers the test expects to give: (part of caption or message, answer): a button caption,
    ' "file:<path>", or "options:<quadrant>:<series to hide>" for the chart options dialog.
    Private ReadOnly Rules As New List(Of String())
    ' What was shown and answered ("caption | message -> answer"), and what nobody expected.
    Private ReadOnly Seen As New List(Of String)
    Private ReadOnly Unexpected As New List(Of String)
    Private ReadOnly First_Seen As New Dictionary(Of Form, DateTime)
    Private ReadOnly Gate As New Object
    Private Checking As Integer = 0

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

#Region "Start"

    Public Overridable Function Start(ByVal Folder As String) As String
        Try
            Work_Folder = Folder
            ' The program keeps its working databases under the per-user data folder.
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Folder, "data"))
            Program_Thread = New Thread(Sub() Global.UniSettle4.My.MyApplication.Main(New String() {}))
            Program_Thread.SetApartmentState(ApartmentState.STA)
            Program_Thread.IsBackground = True
            Program_Thread.Start()

            Dim Watcher As New Thread(AddressOf Watch)
            Watcher.IsBackground = True
            Watcher.Start()

            Dim Until As DateTime = DateTime.Now.AddSeconds(90)
            Do
                Thread.Sleep(200)
                If Not Program_Thread.IsAlive Then Return "the program's thread ended during start-up"
                Main = Find_Open_Form("frmMain")
                If Main IsNot Nothing AndAlso Main.IsHandleCreated AndAlso Main.Visible Then Exit Do
                If DateTime.Now > Until Then Return "no main window after 90 s; dialogs: " & String.Join(" / ", Unexpected)
            Loop
            ' The window shows while its Load still runs (it pumps messages); wait for the end of
            ' the start sequence, whose new project would otherwise undo what the tests set up.
            Do Until UI(Function() cAdmin.AppLog.Contains("Start-up complete."))
                If DateTime.Now > Until Then Return "start-up did not complete in 90 s"
                Thread.Sleep(200)
            Loop
            If Unexpected.Count > 0 Then Return "dialogs at start-up: " & String.Join(" / ", Unexpected)
            Return ""
        Catch ex As Exception
            Return ex.ToString
        End Try
    End Function

    Public Sub Shut_Down()
        Try
            If Main IsNot Nothing AndAlso Main.IsHandleCreated Then Main.BeginInvoke(New MethodInvoker(AddressOf Application.ExitThread))
            Program_Thread.Join(10000)
        Catch ex As Exception
        End Try
    End Sub

    Private Function Find_Open_Form(ByVal Name As String) As Form
        Try
            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                If f IsNot Nothing AndAlso f.Name = Name Then Return f
            Next
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

#End Region

#Region "Dialogs"

    ''' <summary>
    ''' Asks the program's thread to look for open dialogs ten times a second. The check runs on
    ''' that thread, inside whatever modal loop is running there.
    ''' </summary>
    Private Sub Watch()
        Do
            Thread.Sleep(100)
            Dim m As Form = Main
            If m Is Nothing Then m = Find_Open_Form("frmMain")
            If m Is Nothing OrElse Not m.IsHandleCreated Then Continue Do
            If Interlocked.CompareExchange(Checking, 1, 0) <> 0 Then Continue Do
            Try
                Dim Flow As AsyncFlowControl = ExecutionContext.SuppressFlow()
                Try
                    m.BeginInvoke(New MethodInvoker(AddressOf Check_Dialogs))
                Finally
                    Flow.Undo()
                End Try
            Catch ex As Exception
                Checking = 0
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' On the program's thread: answers the first modal dialog by the rules, or, after 3 s, with
    ''' Cancel / No / OK as an unexpected one.
    ''' </summary>
    Private Sub Check_Dialogs()
        Try
            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                If f Is Nothing OrElse f.Name = "frmMain" Then Continue For
                If Not (f.Visible AndAlso f.Modal) Then
                    First_Seen.Remove(f)
                    Continue For
                End If
                If Not First_Seen.ContainsKey(f) Then First_Seen(f) = DateTime.Now
                Dim Text As String = f.Text & " | " & Message_Of(f)
                Dim Rule() As String = Nothing
                SyncLock Gate
                    For Each r As String() In Rules
                        If Text.IndexOf(r(0), StringComparison.OrdinalIgnoreCase) >= 0 Then Rule = r : Exit For
                    Next
                    If Rule IsNot Nothing Then
                        Rules.Remove(Rule)
                        Seen.Add(Text & " -> " & Rule(1))
                    End If
                End SyncLock
                If Rule IsNot Nothing Then
                    First_Seen.Remove(f)
                    Answer(f, Rule(1))
                ElseIf (DateTime.Now - First_Seen(f)).TotalSeconds > 3 Then
                    SyncLock Gate
                        Unexpected.Add(Text)
                        Seen.Add(Text & " -> (unexpected)")
                    End SyncLock
                    First_Seen.Remove(f)
                    If Not (Press(f, "Cancel") OrElse Press(f, "No") OrElse Press(f, "OK")) Then f.Close()
                End If
                Exit For
            Next
        Catch ex As Exception
        Finally
            Checking = 0
        End Try
    End Sub

    ''' <summary>
    ''' The text a dialog shows: Mono's message box draws its text itself (field msgbox_text); other
    ''' dialogs show labels and lists.
    ''' </summary>
    Private Function Message_Of(ByVal f As Form) As String
        Dim fi As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If fi IsNot Nothing Then Return CStr(fi.GetValue(f))
        Dim Parts As New List(Of String)
        For Each c As Control In All_Controls(f)
            If TypeOf c Is Label AndAlso c.Text <> "" Then Parts.Add(c.Text)
            If TypeOf c Is ListBox Then
                For Each Item As Object In CType(c, ListBox).Items
                    Parts.Add(Item.ToString)
                Next
            End If
        Next
        Return String.Join(" | ", Parts)
    End Function

    Private Sub Answer(ByVal f As Form, ByVal Reply As String)
        If Reply.StartsWith("file:") Then
            ' Mono's file dialog: the editable combo box takes the file name.
            For Each c As Control In All_Controls(f)
                If c.GetType() Is GetType(ComboBox) AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown Then
                    c.Text = Reply.Substring(5)
                    Exit For
                End If
            Next
            If Not (Press(f, "Save") OrElse Press(f, "Open")) Then f.Close()
        ElseIf Reply.StartsWith("options:") Then
            ' The chart options dialog: pick the quadrant, untick one series, press OK.
            Dim Parts() As String = Reply.Split(":"c)
            For Each c As Control In All_Controls(f)
                If c.Name = "Quadrant_" & Parts(1) Then CType(c, RadioButton).Checked = True
                If c.Name = "Series_" & Parts(2) Then CType(c, CheckBox).Checked = False
            Next
            If Not Press(f, "OK") Then f.Close()
        ElseIf Not Press(f, Reply) Then
            f.Close()
        End If
    End Sub

    Private Function Press(ByVal f As Form, ByVal Caption As String) As Boolean
        For Each c As Control In All_Controls(f)
            If TypeOf c Is Button AndAlso c.Visible AndAlso c.Enabled AndAlso
               String.Equals(c.Text.Replace("&", ""), Caption, StringComparison.OrdinalIgnoreCase) Then
                CType(c, Button).PerformClick()
                Return True
            End If
        Next
        Return False
    End Function

    Private Shared Function All_Controls(ByVal Parent As Control) As List(Of Control)
        Dim List As New List(Of Control)
        For Each c As Control In Parent.Controls
            List.Add(c)
            List.AddRange(All_Controls(c))
        Next
        Return List
    End Function

    ''' <summary>
    ''' The next dialog whose caption or message holds Key is answered with Reply.
    ''' </summary>
    Friend Sub Expect(ByVal Key As String, ByVal Reply As String)
        SyncLock Gate
            Rules.Add(New String() {Key, Reply})
        End SyncLock
    End Sub

    Friend Sub Clear_Rules()
        SyncLock Gate
            Rules.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Messages the analysis shows about the soil data (warnings) are not part of these tests.
    ''' </summary>
    Friend Sub Clear_Unexpected()
        SyncLock Gate
            Unexpected.Clear()
        End SyncLock
    End Sub

    Friend Function Seen_Text() As String
        SyncLock Gate
            Return String.Join(vbLf, Seen)
        End SyncLock
    End Function

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Runs f on the program's thread and waits for it, 180 s at most.
    ''' </summary>
    Friend Function UI(Of T)(ByVal f As Func(Of T)) As T
        Dim ar As IAsyncResult = Post(f)
        If Not ar.AsyncWaitHandle.WaitOne(180000) Then Throw New TimeoutException("the program's thread did not answer in 180 s; dialogs: " & Seen_Text())
        Return CType(Main.EndInvoke(ar), T)
    End Function

    ''' <summary>
    ''' Posts d to the program's thread without this thread's execution context: under Mono the
    ''' context carries the culture, and the read-only invariant culture of a test thread
    ''' would replace the one the program set for itself.
    ''' </summary>
    Private Function Post(ByVal d As [Delegate]) As IAsyncResult
        Dim Flow As AsyncFlowControl = ExecutionContext.SuppressFlow()
        Try
            Return Main.BeginInvoke(d)
        Finally
            Flow.Undo()
        End Try
    End Function

    Friend Sub UI(ByVal a As Action)
        UI(Function()
               a()
               Return True
           End Function)
    End Sub

    ''' <summary>
    ''' Clicks the menu item whose Name is the action, as the user does. It must be there and
    ''' enabled.
    ''' </summary>
    Friend Sub Click_Menu(ByVal Action As String)
        Dim Found As String = UI(Function()
                                     Dim Item As ToolStripMenuItem = Find_Menu_Item(Action)
                                     If Item Is Nothing Then Return "no menu item " & Action
                                     If Not Item.Enabled Then Return "menu item " & Action & " is disabled"
                                     Item.PerformClick()
                                     Return ""
                                 End Function)
        If Found <> "" Then Throw New Exception(Found)
    End Sub

    Friend Function Find_Menu_Item(ByVal Name As String) As ToolStripMenuItem
        For Each Item As ToolStripMenuItem In xDeclare.cMainMenu.myMenuItems
            If Item IsNot Nothing AndAlso Item.Name = Name AndAlso Not Item.HasDropDownItems Then Return Item
        Next
        Return Nothing
    End Function

    Friend Function Temp_File(ByVal Name As String) As String
        Return Path.Combine(Work_Folder, Name)
    End Function

    ''' <summary>
    ''' Row and value column of VarID in an input window: columns 3 to 6 hold the variables of
    ''' value columns 8 to 11, the ArrayID column the record ("1.", or empty).
    ''' </summary>
    Friend Function Find_Cell(ByVal Window As frmInput, ByVal VarID As Integer, ByVal ArrayID As Integer, ByRef g As C1.Win.C1FlexGrid.C1FlexGrid) As Integer()
        g = CType(GetType(frmInput).GetField("_grid", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Window), C1.Win.C1FlexGrid.C1FlexGrid)
        Dim Key As String = If(ArrayID > 0, ArrayID & ".", "")
        For r As Integer = g.Rows.Fixed To g.Rows.Count - 1
            If CStr(g(r, "ArrayID")) <> Key Then Continue For
            For c As Integer = 3 To 6
                If Val(CStr(g(r, c))) = VarID Then Return New Integer() {r, c + 5}
            Next
        Next
        Throw New Exception("the window shows no cell for variable " & VarID & " (" & ArrayID & ")")
    End Function

#End Region

#Region "Scenarios"

    ''' <summary>
    ''' Runs the scenario of that name; "" when it passed, else the failure and the dialogs seen.
    ''' </summary>
    Public Overridable Function Run(ByVal Scenario As String) As String
        SyncLock Gate
            Rules.Clear()
            Seen.Clear()
            Unexpected.Clear()
        End SyncLock
        Try
            Me.GetType().GetMethod(Scenario, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Me, Nothing)
            If Unexpected.Count > 0 Then Return "unexpected dialogs: " & String.Join(" / ", Unexpected)
            Return ""
        Catch ex As TargetInvocationException
            Return ex.InnerException.ToString & vbLf & "Dialogs:" & vbLf & Seen_Text()
        Catch ex As Exception
            Return ex.ToString & vbLf & "Dialogs:" & vbLf & Seen_Text()
        End Try
    End Function

#End Region

End Class

#End Region
