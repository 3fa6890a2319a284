''' <summary>
''' Holds the application's own identity, its addresses and the paths of the files shipped beside
''' the executable. Members are module-level so they read both as MyApp.Title and as bare Title.
''' Local_Folder is set by the start-up database routine; Crash is raised by the data classes on a
''' fatal data error and read by the start-up code.
''' </summary>
Module MyApp

    Friend ReadOnly Title As String = My.Application.Info.Title
    Friend ReadOnly Name As String = My.Application.Info.AssemblyName
    Friend ReadOnly App_Version As String = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor
    Friend ReadOnly App_Code As String = My.Application.Info.AssemblyName

    ' Placeholder addresses: the program ships with no real support or web service.
    Friend ReadOnly eMail_Support As String = "support@example.com"
    Friend ReadOnly eMail_Activation As String = "activation@example.com"
    Friend ReadOnly Website_Home_URL As String = "https://www.example.com/"
    Friend ReadOnly Latest_Release_URL As String = "https://www.example.com/latest-release"
    Friend ReadOnly Online_Registration_URL As String = "https://www.example.com/register"

    ' The properties read xDeclare only when asked, so MyApp can be used before it is built.
    ' Folders: the shipped files beside the executable, the shared data folder for the licence
    ' library, and the per-user writable folder for the working databases.
    Friend ReadOnly Program_Folder As String = My.Application.Info.DirectoryPath
    Friend ReadOnly Property Public_Folder As String
        Get
            Return My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), DB_App_Name)
        End Get
    End Property
    Friend Local_Folder As String = ""

    ' Documents and sounds shipped in the Docs and Sounds folders beside the executable.
    Friend ReadOnly Help_File_Path As String = My.Computer.FileSystem.CombinePath(Program_Folder, "Docs/Help.pdf")
    Friend ReadOnly Activation_Procedure_Path As String = My.Computer.FileSystem.CombinePath(Program_Folder, "Docs/Activation Procedure.pdf")
    Friend ReadOnly User_Manual_Path As String = My.Computer.FileSystem.CombinePath(Program_Folder, "Docs/User Manual.pdf")
    Friend ReadOnly Examples_Manual_Path As String = My.Computer.FileSystem.CombinePath(Program_Folder, "Docs/Examples Manual.pdf")
    Friend ReadOnly Redbook_Manual_Path As String = My.Computer.FileSystem.CombinePath(Program_Folder, "Docs/Redbook Manual.pdf")
    Friend ReadOnly Setup_Log_Path As String = My.Computer.FileSystem.CombinePath(Program_Folder, "Docs/Setup.log")
    Friend ReadOnly Property Copy_Sound_Path As String
        Get
            Return My.Computer.FileSystem.CombinePath(Program_Folder, "Sounds/" & Copy_Data_Sound)
        End Get
    End Property
    Friend ReadOnly Property Paste_Sound_Path As String
        Get
            Return My.Computer.FileSystem.CombinePath(Program_Folder, "Sounds/" & Paste_Data_Sound)
        End Get
    End Property

    ' Set by the data classes when a database can't be read; the start-up stops on it.
    Friend Crash As Boolean = False

End Module
