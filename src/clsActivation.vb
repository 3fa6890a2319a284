Friend Class clsActivation

#Region "Subs & functions: Module Code"
    Friend Function GetMainModuleCode() As String
        Dim MainModuleCode As String
        ' Outside developer mode only module "A" is enabled; developer mode enables "A", "B", "C"
        ' and "X".
        MainModuleCode = "A"
        If cAdmin.DevMode Then
            MainModuleCode = "ABCX"
        End If
        Return MainModuleCode
    End Function
    Friend Function ValidateModuleCode(ByVal ModuleCode As String) As Boolean
        Dim Authorized As Boolean = False
        Dim MainModuleCode As String = GetMainModuleCode()
        Dim CharPos As Integer
        Dim SingleChar As String
        ' Succeeds as soon as any one letter matches, case-sensitively: outside developer mode
        ' "AB" passes and "BC" fails. An empty code runs no loop and returns False.
        For CharPos = 0 To Len(ModuleCode) - 1
            SingleChar = ModuleCode.Substring(CharPos, 1)
            Authorized = MainModuleCode.Contains(SingleChar)
            If Authorized = True Then Exit For
        Next
        Return Authorized
    End Function

#End Region


End Class
