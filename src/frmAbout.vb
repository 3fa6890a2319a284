''' <summary>
''' The About box: title, version, the licence as the licensing library reports it, and where to
''' get support. The texts are read each time the box opens, so a new activation shows at once.
''' </summary>
Public Class frmAbout

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim v As Version = My.Application.Info.Version
        Me.Text = "About " & MyApp.Title
        lblTitle.Text = MyApp.Title

        Dim s As String = ""
        s &= "Version " & v.Major & "." & v.Minor & "." & v.Build & "." & v.Revision & vbNewLine
        s &= vbNewLine
        s &= "Licence mode: " & xLicensing4.cMain.Get_Licence_Info("Mode") & vbNewLine
        s &= "Serial: " & xLicensing4.cMain.Get_Licence_Info("Serial") & vbNewLine
        s &= "Company: " & xLicensing4.cMain.Get_Licence_Info("Company") & vbNewLine
        s &= "Expiration: " & xLicensing4.cMain.Get_Licence_Info("Expiration") & vbNewLine
        s &= vbNewLine
        s &= "Support: " & MyApp.eMail_Support & vbNewLine
        s &= "Website: " & MyApp.Website_Home_URL
        lblInfo.Text = s
    End Sub

End Class
