''' <summary>
''' The Help menu's web pages, help file and manuals. Each is handed to the desktop, which opens an
''' address in the browser and a document in its viewer; paths and addresses come from MyApp.
''' </summary>
Friend Class clsHelp_Action

    Friend Sub Show_Website(ByVal URL As String)
        Open_With_Desktop(URL)
    End Sub

    ''' <summary>
    ''' The help file is a document with its own contents and index, so Contents and Index both open
    ''' it.
    ''' </summary>
    Friend Sub Show_Help_Content()
        Open_With_Desktop(MyApp.Help_File_Path)
    End Sub

    Friend Sub Show_Help_Index()
        Open_With_Desktop(MyApp.Help_File_Path)
    End Sub

    ''' <summary>
    ''' Manual is the menu key: "Activation_Procedure", "User_Manual", "Examples_Manual" or
    ''' "Redbook_Manual". Other keys do nothing.
    ''' </summary>
    Friend Sub Show_User_Manual(ByVal Manual As String)
        Select Case Manual
            Case "Activation_Procedure" : Open_With_Desktop(MyApp.Activation_Procedure_Path)
            Case "User_Manual" : Open_With_Desktop(MyApp.User_Manual_Path)
            Case "Examples_Manual" : Open_With_Desktop(MyApp.Examples_Manual_Path)
            Case "Redbook_Manual" : Open_With_Desktop(MyApp.Redbook_Manual_Path)
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Starts the address or document through the shell. A missing document, or a desktop that
    ''' can't open it, gives one message in the style of cAdmin.View_File_In_NotePad.
    ''' </summary>
    Private Sub Open_With_Desktop(ByVal Target As String)
        AppLog.Add("Open_With_Desktop(): " & Target)
        Try
            Dim IsAddress As Boolean = Target.StartsWith("http://") Or Target.StartsWith("https://")
            If Not IsAddress And Not My.Computer.FileSystem.FileExists(Target) Then Throw New Exception
            Try
                System.Diagnostics.Process.Start(Target)
            Catch ex As System.ComponentModel.Win32Exception
                ' Mono's shell start doesn't hand documents and addresses to the Linux desktop, so
                ' they go to its opener directly.
                System.Diagnostics.Process.Start("xdg-open", """" & Target & """")
            End Try
        Catch ex As Exception
            Dim ErrorMsg As String = ""
            ErrorMsg = ErrorMsg & "Sorry.  Can't find or open " & Target & ". "
            ErrorMsg = ErrorMsg & "Please consult your system administrator for more information."
            MsgBox(ErrorMsg, vbInformation, MyApp.Title)
        End Try
    End Sub

End Class
