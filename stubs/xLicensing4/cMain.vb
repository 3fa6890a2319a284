' Stand-in for the licensing library xLicensing4, whose licence server can't be had here.
' It stands in for a server that always refuses: no activation succeeds, and the mode stays
' "NEW", the program's own unlicensed mode, in which the program itself refuses to analyse.
' Logon_User grants the seat, so the user meets that refusal rather than a silent stop.
Imports System.Windows.Forms

Namespace xLicensing4

    Public Class cMain

        Private Const No_Service As String = "No licence service is available. This installation is not activated."
        Private Shared Settings() As Object = New Object() {}

        ''' <summary>Keeps the program's settings (title, name, version, addresses) for the other calls.</summary>
        Public Shared Sub Initialize(ByVal Args() As Object)
            Settings = Args
        End Sub

        Public Shared Function Machine_Activation() As String
            Return "Not activated"
        End Function

        ''' <summary>"NEW" for the mode, "" for every other key.</summary>
        Public Shared Function Get_Licence_Info(ByVal Key As String) As String
            If Key = "Mode" Then Return "NEW"
            Return ""
        End Function

        Public Shared Function Manual_Activation() As String
            Tell_User()
            Return "NEW"
        End Function

        Public Shared Function Logon_User(ByVal Seat As Integer) As Boolean
            Return True
        End Function

        Public Shared Sub Logoff_User()
        End Sub

        Public Shared Sub Main_Registration()
            Tell_User()
        End Sub

        Public Shared Sub View_Activation_Log()
            Tell_User()
        End Sub

        Public Shared Sub User_Reset_Licence()
            Tell_User()
        End Sub

        Public Shared Function Manage_Users() As Boolean
            Tell_User()
            Return False
        End Function

        Private Shared Sub Tell_User()
            Dim Caption As String = "Licence"
            If Settings.Length > 1 AndAlso Settings(1) IsNot Nothing Then Caption = CStr(Settings(1))
            MessageBox.Show(No_Service, Caption, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub

    End Class

End Namespace
