' Application Data through the program's own classes: the start-up database routine installs and
' loads the factory files into a private folder, and the values go through clsVariables' validated
' set and get, as the input windows use them.

''' <summary>
''' Installs and loads the databases once, into a temporary folder, opens a copy of the new-project
''' template, and gives the thread a writable English culture (the number formatting sets the
''' culture's decimal digits).
''' </summary>
Public Class ApplicationDataFixture
    Implements IDisposable

    Friend ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "UniSettle4.AppData." & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Crash = False
        If Not cDatabase.Initialize_Databases(Folder) Then
            Throw New Exception("Initialize_Databases failed: " & String.Join(vbLf, cAdmin.AppLog.ToArray()))
        End If
    End Sub

    ''' <summary>
    ''' A fresh project from the template, in the given unit system.
    ''' </summary>
    Friend Sub Open_New_Project(ByVal Units As String)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Dim Target As String = Path.Combine(Folder, Guid.NewGuid().ToString("N") & ".prj")
        File.Copy(Path.Combine(Local_Folder, DB_File_Name(2)), Target, True)
        cUser_Data = New clsUser_Data
        Assert.True(cUser_Data.Initialize_Dataset(Target))
        Design_Units.Name = Units
        Design_Units.ID = If(Units = kUnits_US, 1, 0)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Design_Units.Name = kUnits_SI
        Design_Units.ID = 0
        Try
            Directory.Delete(Folder, True)
        Catch
        End Try
    End Sub
End Class

Public Class ApplicationDataTests
    Implements IClassFixture(Of ApplicationDataFixture)

    Private ReadOnly Fixture As ApplicationDataFixture

    ' A layer group the template does not hold, so every value comes from the defaults.
    Private Const kNew_Layer As Integer = 1150

    Public Sub New(ByVal Fixture As ApplicationDataFixture)
        Me.Fixture = Fixture
    End Sub

    Private Function Base_Value(ByVal VarID As Integer, ByVal GroupID As Integer) As Double
        Return CDbl(cVariables.Get_Base_Variable(VarID, GroupID, 0, 1))
    End Function

    <Theory>
    <InlineData("SI")>
    <InlineData("Customary US")>
    Public Sub New_Layer_Defaults_Are_Formatted_Numbers(ByVal Units As String)
        Fixture.Open_New_Project(Units)
        Dim Checked As Integer = 0
        For Row As Integer = 1 To InputInfo(kfrmLayer, 0).Count
            With InputInfo(kfrmLayer, Row)
                For Each VarID As Integer In {.VarID1, .VarID2, .VarID3, .VarID4}
                    Dim Shown As String = cVariables.Get_Validated_Variable(VarID, kNew_Layer, 0, 1)
                    Assert.False(Shown = "Error!" OrElse Shown = "NULL", "Variable " & VarID & " shows " & Shown)
                    Dim VarType As Integer = VariableInfo(RevVarID(VarID)).VarType
                    If VarType = kType_Int32 Or VarType = kType_Double Then
                        ' 702 is shown with its soil description after the number.
                        Dim Number As String = Shown.Split(" "c)(0)
                        Dim d As Double
                        Assert.True(Double.TryParse(Number, Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, d),
                                    "Variable " & VarID & " shows " & Shown)
                        Checked += 1
                    End If
                Next
            End With
        Next
        Assert.True(Checked > 40)
        ' The default thickness is 1 m, or 3.28 ft.
        Assert.Equal(If(Units = kUnits_SI, "1.00", "3.28"), cVariables.Get_Validated_Variable(203, kNew_Layer, 0, 1))
        Assert.Equal("0.50 - Intermediate soils", cVariables.Get_Validated_Variable(702, kNew_Layer, 0, 1))
        Assert.Equal("Janbu j and modulus number", cVariables.Get_Validated_Variable(701, kNew_Layer, 0, 1))
        Assert.Equal("Density", cVariables.Get_Validated_Variable(1207, kNew_Layer, 0, 1).Split(" "c)(0))
    End Sub

    <Fact>
    Public Sub Value_Beyond_The_Input_Range_Is_Refused_With_The_Message()
        Fixture.Open_New_Project(kUnits_SI)
        Dim Msg As String = ""
        Assert.Equal("2.50", cVariables.Set_Validated_Variable("", "2.5", 203, 1100, 0, 1, Msg))

        ' A number no Double can hold: the program's message, and the value shown before is kept.
        Assert.Equal("2.50", cVariables.Set_Validated_Variable("2.50", "1e999", 203, 1100, 0, 1, Msg))
        Assert.Equal("1e999 is beyond the input range.  Try again.", Msg)
        Assert.Equal(2.5, Base_Value(203, 1100), 6)
    End Sub

    <Fact>
    Public Sub Value_Outside_A_Units_Bounds_Is_Held_At_The_Bound()
        Fixture.Open_New_Project(kUnits_SI)
        Dim Msg As String = ""
        Dim Length As strUnitsInfo = UnitsInfo(VariableInfo(RevVarID(203)).UnitID)

        ' A negative thickness is not accepted: the unit's minimum is stored instead.
        cVariables.Set_Validated_Variable("1.00", "-3", 203, 1100, 0, 1, Msg)
        Assert.Equal(Length.BaseMin, Base_Value(203, 1100), 6)

        ' Above the maximum, in feet: the maximum is stored, and shown back in feet.
        Design_Units.Name = kUnits_US
        Dim Shown As String = cVariables.Set_Validated_Variable("1.00", "99999999", 203, 1100, 0, 1, Msg)
        Assert.Equal(Length.BaseMax, Base_Value(203, 1100), 6)
        Assert.Equal((Length.BaseMax / Length.USHardConversion).ToString("N2"), Shown)

        ' The Janbu exponent is held between 0 and 1.
        Design_Units.Name = kUnits_SI
        cVariables.Set_Validated_Variable("0.50", "2", 702, 1100, 0, 1, Msg)
        Assert.Equal(1.0, Base_Value(702, 1100), 6)

        ' A grid spacing keeps its decimals after a density (shown with none) was formatted.
        cVariables.Get_Validated_Variable(207, 1100, 0, 1)
        cVariables.Set_Validated_Variable("0.00", "0.5", 906, 401, 0, 1, Msg)
        Assert.Equal(0.5, Base_Value(906, 401), 6)
    End Sub

End Class
