' Forms' default instances belong to the thread that makes them, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ActivationTests

    ' The module letters decide which tree nodes, input rows and menu items show.
    <Fact>
    Public Sub Module_Code_Passes_On_Any_Letter_Of_The_Main_Code()
        Dim cActivation As New clsActivation
        Dim Saved As Boolean = cAdmin.DevMode
        Try
            cAdmin.DevMode = False
            Assert.True(cActivation.ValidateModuleCode("A"))
            Assert.True(cActivation.ValidateModuleCode("XA"))
            Assert.False(cActivation.ValidateModuleCode("X"))
            Assert.False(cActivation.ValidateModuleCode("a"))
            Assert.False(cActivation.ValidateModuleCode(""))
            cAdmin.DevMode = True
            Assert.True(cActivation.ValidateModuleCode("X"))
        Finally
            cAdmin.DevMode = Saved
        End Try
    End Sub

End Class
