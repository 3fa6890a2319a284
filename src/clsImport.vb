Imports System.Xml
Imports System.IO

''' <summary>
''' Reads saved project files into the shared variable store through
''' cVariables.Set_Base_Variable and into the tree through cData_Action and frmTreeGrid. Every
''' entry point returns the class-level Error_Message array. Text written there by one call
''' stays in the array for any later call on the same instance.
''' </summary>
Public Class clsImport
    ''' <summary>
    ''' These are multipliers applied to raw file values before they are stored.
    ''' Get_Convertion_Factors sets all of them from the unit description, so it must run before
    ''' any of the text-format readers scales a value.
    ''' </summary>
    Private Cvrt_Density As Double
    Private Cvrt_Gravity As Double
    Private Cvrt_Depth As Double
    Private Cvrt_XY As Double
    Private Cvrt_Height As Double
    Private Cvrt_Thickness As Double
    Private Cvrt_Margin As Double
    Private Cvrt_Point_Load As Double
    Private Cvrt_Line_Load As Double
    Private Cvrt_Area_Load As Double
    Private Cvrt_Dim As Double
    ''' <summary>
    ''' Result slots shared by all import routines. Index 1 carries a fatal or format error,
    ''' index 2 a partial-import warning and index 3 the revision notice; index 0 is never
    ''' written here.
    ''' </summary>
    Private Error_Message() As String = {"", "", "", ""}
    ''' <summary>
    ''' Unisettle_3_3_Soil_Data captures the unit description here. Unisettle_3_3_All_Data reads
    ''' it afterwards to choose the toolbar's design units.
    ''' </summary>
    Private Design_Units As String = ""
    ''' <summary>
    ''' Unisettle_3_3_Load_Data fills indices 1 to 4 with site coordinates already scaled by
    ''' Cvrt_XY. Unisettle_3_3_All_Data then writes them as two points of group 401; index 0 is
    ''' not used.
    ''' </summary>
    Private Coordinates(4) As Double

    ''' <summary>
    ''' Streams the XML file once, node by node, and acts on each text value as it arrives. It
    ''' tracks the current section (DATA, GROUPS or VARIABLES) and the latest element name. With
    ''' Append False the sections named by the title are emptied first; with Append True
    ''' imported groups are added beside existing ones.
    ''' </summary>
    Friend Function UniSettle_4_0_XMLU_Data(ByVal FilePath As String, ByVal Append As Boolean) As String()
        Dim Data_Title As String = ""
        Dim Read_Data_Title As Boolean = False
        Dim Data_Units As String = ""
        Dim Data_Version As Double = 1.0#
        Dim Value_Property As String = ""
        Dim Read_Sub_Title_Property As Boolean = False
        Dim Value_Group As String = ""
        ' Holds -1 until a group is read. After a data set is created it holds the new ID
        ' under which all following variables are stored. A value of -2 from
        ' Add_New_Set_Of_Data selects the partial-import catch below.
        Dim Data_Group_ID As Integer = -1
        Dim Data_Group_Name As String = ""
        Dim Data_Group_Text As String = ""
        Dim Var_ID As Integer = 0
        Dim Var_Array_ID As Integer = 0
        Dim Node_ID As String = ""
        Dim Read_Value_ID As Boolean = False

        Try
            Dim Reader_Settings As New System.Xml.XmlReaderSettings
            ' Fragment conformance lets the reader accept content that has no single root
            ' element.
            Reader_Settings.ConformanceLevel = Xml.ConformanceLevel.Fragment
            Reader_Settings.IgnoreWhitespace = True
            Reader_Settings.IgnoreComments = True

            Using xReader As XmlReader = XmlReader.Create(FilePath, Reader_Settings)
                Do While xReader.Read()
                    Select Case xReader.NodeType
                        Case XmlNodeType.Element
                            ' The three section tags switch Node_ID. Every other element name
                            ' becomes Value_Group, so each text node is interpreted by the
                            ' name of the element that encloses it.
                            Select Case xReader.Name
                                Case "DATA", "GROUPS", "VARIABLES"
                                    Node_ID = xReader.Name
                                Case Else
                                    Value_Group = xReader.Name
                            End Select
                        Case XmlNodeType.Text
                            Value_Property = xReader.Value
                            ' Each text value is acted on immediately, so element order
                            ' matters. GroupID and Name must come before Text in a group, and
                            ' VarID and ArrayID must come before Value in a variable;
                            ' otherwise the value is stored with the previous variable's IDs.
                            Select Case Node_ID
                                Case "DATA"
                                    If Value_Group = "Title" _
                                        Then Data_Title = Value_Property
                                    If Value_Group = "Title" _
                                        Then Read_Data_Title = True
                                    If Value_Group = "Units" _
                                        Then Data_Units = Value_Property
                                    If Value_Group = "Version" _
                                        Then Data_Version = Val(Value_Property)
                                Case "GROUPS"
                                    If Value_Group = "GroupID" _
                                        Then Data_Group_ID = CInt(Value_Property)
                                    If Value_Group = "Name" _
                                        Then Data_Group_Name = Value_Property
                                    If Value_Group = "Text" _
                                        Then Data_Group_Text = Value_Property
                                    If Value_Group = "Text" _
                                        Then Read_Sub_Title_Property = True
                                Case "VARIABLES"
                                    If Value_Group = "VarID" _
                                        Then Var_ID = CInt(Value_Property)
                                    If Value_Group = "ArrayID" _
                                        Then Var_Array_ID = CInt(Value_Property)
                                    If Value_Group = "Value" _
                                        Then Read_Value_ID = True
                                    ' This runs for every text node in the section, including
                                    ' VarID and ArrayID, but only the Value text is later
                                    ' stored. It uses the Var_ID read so far to decide whether
                                    ' the value is numeric.
                                    Value_Property = Validate_Decimal_Separator(Value_Property, Var_ID)
                            End Select
                    End Select

                    ' Deletion happens once, as soon as the title text is seen and before any
                    ' of the file's groups are created, so the cleared sections are refilled
                    ' only from this file. A title not listed here deletes nothing.
                    If Read_Data_Title = True Then
                        If Append = False Then
                            Select Case Data_Title
                                Case "All Data"
                                    cData_Action.Delete_Data_Group("frmLayer")
                                    cData_Action.Delete_Data_Group("frmPore")
                                    cData_Action.Delete_Data_Group("frmLoad")
                                    cData_Action.Delete_Data_Group("frmExcv")
                                Case "Soil Data"
                                    cData_Action.Delete_Data_Group("frmLayer")
                                Case "Pore Pressure"
                                    cData_Action.Delete_Data_Group("frmPore")
                                Case "Load Data"
                                    cData_Action.Delete_Data_Group("frmLoad")
                                Case "Excavation Data"
                                    cData_Action.Delete_Data_Group("frmExcv")
                            End Select
                        End If
                        Read_Data_Title = False
                    End If

                    If Read_Sub_Title_Property Then
                        ' The group's text becomes the new data set's name, and the returned
                        ' ID replaces the file's GroupID, so imported groups are renumbered.
                        ' Pore group 131 is kept and only renamed, as the text-format reader
                        ' also does. A Name not listed here leaves Data_Group_ID at the file's
                        ' GroupID.
                        Select Case Data_Group_Name
                            Case "frmLayer"
                                Data_Group_ID = cData_Action.Add_New_Set_Of_Data("Soil Layer", Value_Property)
                            Case "frmPore"
                                If Data_Group_ID = kGroup_Initial_Pore Then
                                    frmTreeGrid.Update_Node_Text(Data_Group_ID, Data_Group_Text)
                                Else
                                    Data_Group_ID = cData_Action.Add_New_Set_Of_Data("Pore Pressure", Value_Property)
                                End If
                            Case "frmLoad"
                                Data_Group_ID = cData_Action.Add_New_Set_Of_Data("Load", Value_Property)
                            Case "frmExcv"
                                Data_Group_ID = cData_Action.Add_New_Set_Of_Data("Excavation", Value_Property)
                        End Select
                        ' Any negative ID aborts the read. An ID of -2 goes to the "Not all
                        ' soil layers" catch and any other negative to the generic error;
                        ' groups created before the failure stay in place.
                        If Data_Group_ID < 0 Then Throw New Exception
                        Read_Sub_Title_Property = False
                    End If

                    If Read_Value_ID Then
                        ' Files older than version 4 stored some choices as labels, and these
                        ' are mapped to the numbers the store expects. For example, "Final"
                        ' becomes "1200" and "0.5 - Intermediate soils" becomes "0.5"; other
                        ' values pass through unchanged.
                        If Data_Version < 4 Then
                            If Value_Property = "Initial" Then Value_Property = "0"
                            If Value_Property = "Final" Then Value_Property = "1200"
                            If Value_Property = "0.0 - Peat, clay, and silt" Then Value_Property = "0"
                            If Value_Property = "0.5 - Intermediate soils" Then Value_Property = "0.5"
                            If Value_Property = "1.0 - Elastic response soils" Then Value_Property = "1"
                        End If
                        ' The value goes to the group ID current at this moment, so a variable
                        ' that appears before any group text is stored under -1 or under the
                        ' file's raw GroupID.
                        Call cVariables.Set_Base_Variable(Value_Property, Var_ID, Data_Group_ID, Var_Array_ID, 1)
                        Read_Value_ID = False
                    End If

                    ' Keeps the window responsive during long imports; it runs once for every
                    ' XML node.
                    System.Windows.Forms.Application.DoEvents()
                Loop
            End Using

            ' Units are applied only when data is replaced. An empty Units text leaves the
            ' current setting, "Customary US" selects it, and any other text selects SI.
            If Append = False Then
                Select Case Data_Units
                    Case ""
                    Case "Customary US"
                        Call cToolbar.Set_Design_Units("Customary US")
                    Case Else
                        Call cToolbar.Set_Design_Units("SI")
                End Select
            End If

            ' Rebuilds the layer information from the imported soil layers. It runs only when
            ' the whole file was read without an exception.
            Call frmTreeGrid.Update_LayerInfo_Array()

        Catch exp As Exception When Data_Group_ID = -2
            Error_Message(1) = "Not all soil layers were imported."

        Catch exp As Exception
            AppLog.Add("...Error in UniSettle_4_0_XMLU_Data()...")
            AppLog.Add("...Exception: " & exp.Message)
            Error_Message(1) = "Unknown error while attempting to import data.  "
            Error_Message(1) += "File format might be invalid or data might be corrupted."
            Error_Message(1) += System.Environment.NewLine + System.Environment.NewLine
            Error_Message(1) += "You might be required to reset your data before continuing."

        End Try

        Return Error_Message
    End Function

    ''' <summary>
    ''' Reads a complete text-format project on file channel 3. All four sections are cleared
    ''' before the Try, so a failed read leaves them empty. Project values, soil and pore data,
    ''' and loads and excavations are then read in sequence from the same open channel.
    ''' </summary>
    Friend Function Unisettle_3_3_All_Data(ByVal FilePath As String) As String()
        Dim FileNum As Integer = 3
        Dim Var_ID As Integer
        Dim PD(115) As Object

        Call cData_Action.Delete_Data_Group("frmLayer")
        Call cData_Action.Delete_Data_Group("frmPore")
        Call cData_Action.Delete_Data_Group("frmLoad")
        Call cData_Action.Delete_Data_Group("frmExcv")

        Try
            ' Closes channel 3 before opening it, so the number is free even if an earlier
            ' read left it open.
            FileClose(FileNum)
            FileOpen(FileNum, FilePath, OpenMode.Input)
            Input(FileNum, PD(0))

            ' Six project values are read in file order, which is not numeric order (111 comes
            ' before 104). Each is stored as array element 0 of group 100, and changing this
            ' order would shift every later field.
            Var_ID = 101
            Input(FileNum, PD(Var_ID))
            Call cVariables.Set_Base_Variable(PD(Var_ID), Var_ID, kGroup_Info, 0, 1)
            Var_ID = 102
            Input(FileNum, PD(Var_ID))
            Call cVariables.Set_Base_Variable(PD(Var_ID), Var_ID, kGroup_Info, 0, 1)
            Var_ID = 111
            Input(FileNum, PD(Var_ID))
            Call cVariables.Set_Base_Variable(PD(Var_ID), Var_ID, kGroup_Info, 0, 1)
            Var_ID = 104
            Input(FileNum, PD(Var_ID))
            Call cVariables.Set_Base_Variable(PD(Var_ID), Var_ID, kGroup_Info, 0, 1)
            Var_ID = 114
            Input(FileNum, PD(Var_ID))
            Call cVariables.Set_Base_Variable(PD(Var_ID), Var_ID, kGroup_Info, 0, 1)
            Var_ID = 115
            Input(FileNum, PD(Var_ID))
            Call cVariables.Set_Base_Variable(PD(Var_ID), Var_ID, kGroup_Info, 0, 1)

            ' Skips one field so the channel sits at the soil section header that
            ' Unisettle_3_3_Soil_Data expects.
            Input(FileNum, PD(0))
            ' Passing the open channel number 3 makes the sub-readers continue from the
            ' current position instead of reopening the file, and Append False makes them
            ' clear their own sections. Loads are read only if the soil read left
            ' Error_Message(1) empty.
            Error_Message = Unisettle_3_3_Soil_Data(FilePath, FileNum, False)
            If Len(Error_Message(1)) < 1 Then Error_Message = Unisettle_3_3_Load_Data(FilePath, FileNum, False)
            FileClose(FileNum)

            ' Writes the site outline stored by Unisettle_3_3_Load_Data. 911 gets a count of
            ' 2, and the four Coordinates become elements 1 and 2 of 912 and 913 in group 401.
            ' If the load read was skipped, these are whatever Coordinates already held.
            Call cVariables.Set_Base_Variable(2, 911, kGroup_MeshXY, 0, 1)
            Call cVariables.Set_Base_Variable(Coordinates(1), 912, kGroup_MeshXY, 1, 1)
            Call cVariables.Set_Base_Variable(Coordinates(2), 913, kGroup_MeshXY, 1, 1)
            Call cVariables.Set_Base_Variable(Coordinates(3), 912, kGroup_MeshXY, 2, 1)
            Call cVariables.Set_Base_Variable(Coordinates(4), 913, kGroup_MeshXY, 2, 1)

            ' Design_Units holds the soil section's unit description. Only the exact text
            ' "Metric" selects SI here, whereas Get_Convertion_Factors matched it ignoring
            ' case; every other text, including empty, selects Customary US.
            Select Case Design_Units
                Case "Metric"
                    Call cToolbar.Set_Design_Units("SI")
                Case Else
                    Call cToolbar.Set_Design_Units("Customary US")
            End Select

        Catch exp As Exception
            FileClose(FileNum)
            AppLog.Add("...Error in Unisettle_3_3_All_Data()...")
            AppLog.Add("...Exception: " & exp.Message)
            Error_Message(1) = "Unknown error while attempting to import data.  "
            Error_Message(1) += "File format might be invalid or data might be corrupted."
            Error_Message(1) += System.Environment.NewLine + System.Environment.NewLine
            Error_Message(1) += "You might be required to reset your data before continuing."

        End Try

        Return Error_Message
    End Function

    ''' <summary>
    ''' Reads text-format soil layers and two pore-pressure conditions. With fn below 1 it opens
    ''' the file itself on channel 3 and closes it at the end; otherwise it reads on from the
    ''' caller's channel and leaves it open. Append False clears existing layers and pore
    ''' conditions first.
    ''' </summary>
    Friend Function Unisettle_3_3_Soil_Data(ByVal FilePath As String, _
        ByVal fn As Integer, ByVal Append As Boolean) As String()
        Dim Var_ID As Integer
        Dim File_Description As String = ""
        Dim IC As Double
        Dim FC As Double
        Dim PD(518) As Object
        Dim JM As String = "Janbu j and modulus number"
        Dim Data_Restricted As Boolean = False
        Dim LID As Integer = 0
        Dim Old_File As Boolean = False

        If fn < 1 Then Old_File = True
        If Old_File Then fn = 3

        Try
            If Old_File Then
                FileClose(fn)
                FileOpen(fn, FilePath, OpenMode.Input)
            End If
            If Not Append Then cData_Action.Delete_Data_Group("frmLayer")
            If Not Append Then cData_Action.Delete_Data_Group("frmPore")

            ' The header holds two skipped fields, then the unit description that sets all
            ' conversion factors and Design_Units, then one more skipped field.
            Input(fn, PD(0))
            Input(fn, PD(0))
            Input(fn, File_Description)
            Get_Convertion_Factors(File_Description)
            Design_Units = File_Description
            Input(fn, PD(0))

            Var_ID = 126
            Input(fn, PD(Var_ID))
            ' Example: a non-metric density of 120 becomes 120 × 16.018463306 ≈ 1922.2.
            ' Cvrt_Gravity is 1 in both unit systems, so value 127 is stored as read.
            PD(Var_ID) = CDbl(PD(Var_ID)) * Cvrt_Density
            Call cVariables.Set_Base_Variable(PD(Var_ID), Var_ID, kGroup_Settings, 0, 1)
            Var_ID = 127
            Input(fn, PD(Var_ID))
            PD(Var_ID) = CDbl(PD(Var_ID)) * Cvrt_Gravity
            Call cVariables.Set_Base_Variable(PD(Var_ID), Var_ID, kGroup_Settings, 0, 1)

            ' Initial and final water depths come before the layer records in the file. They
            ' are scaled and stored only later, in the pore loop.
            Input(fn, IC)
            Input(fn, FC)

            ' The file always holds 20 layer records of 14 fields. All 14 fields are read for
            ' every slot, including empty ones, to keep the channel aligned with the pore
            ' section that follows.
            For Layer_Num As Integer = 1 To 20
                Dim ReadLayer As Boolean
                Dim IC_LD(14) As Object
                Dim SL_Name As String
                Dim SL_Unit_Weight As Double
                Dim SL_YS As Double
                Dim F1 As Double
                Dim Margin_Top As Double
                Dim Margin_Bottom As Double
                Dim SL_Presentation1 As String

                Application.DoEvents()

                ReadLayer = False
                For Var_ID = 1 To 14
                    Input(fn, IC_LD(Var_ID))
                Next

                SL_Name = Trim(CStr(IC_LD(1)))
                If Len(SL_Name) > 0 Then ReadLayer = True
                If Len(SL_Name) < 1 Then SL_Name = "Unspecified"

                SL_YS = CDbl(IC_LD(2))
                If SL_YS > 0 Then ReadLayer = True

                SL_Unit_Weight = CDbl(IC_LD(4))
                If SL_Unit_Weight > 0 Then ReadLayer = True

                ' A slot is imported if it has a name, a positive thickness or a positive unit
                ' weight. The first slot is always imported, and a slot without a name is
                ' called "Unspecified".
                If Layer_Num = 1 Then ReadLayer = True

                If ReadLayer Then
                    ' Once Add_New_Set_Of_Data returns a negative ID, LID stays negative, so
                    ' no further layers are added while the remaining records are still read.
                    ' A result of -2 marks the import as restricted for the warning at the
                    ' end.
                    If LID >= 0 Then LID = cData_Action.Add_New_Set_Of_Data("Soil Layer", SL_Name)
                    If LID = -2 Then Data_Restricted = True
                    If LID > 0 Then
                        Call cVariables.Set_Base_Variable(SL_Name, 201, LID, 0, 1)

                        SL_YS *= Cvrt_Thickness
                        Call cVariables.Set_Base_Variable(SL_YS, 203, LID, 0, 1)

                        SL_Unit_Weight *= Cvrt_Density
                        Call cVariables.Set_Base_Variable(SL_Unit_Weight, 207, LID, 0, 1)
                        ' The single unit weight from the file is written to both 207 and 208.
                        Call cVariables.Set_Base_Variable(SL_Unit_Weight, 208, LID, 0, 1)
                        Call cVariables.Set_Base_Variable(JM, 701, LID, 0, 1)
                        F1 = CDbl(IC_LD(5))
                        ' Field 5 passes through CDbl and ToString, so it is stored as the
                        ' text form of the number rather than as the raw field.
                        Call cVariables.Set_Base_Variable(F1.ToString, 702, LID, 0, 1)
                        Call cVariables.Set_Base_Variable(IC_LD(6), 711, LID, 0, 1)
                        Call cVariables.Set_Base_Variable(IC_LD(7), 712, LID, 0, 1)
                        ' Fields 8 and 9 are raised to at least the values of fields 6 and 7;
                        ' for example, 0.1 set against 0.2 is stored as 0.2.
                        If CDbl(IC_LD(8)) < CDbl(IC_LD(6)) Then IC_LD(8) = IC_LD(6)
                        If CDbl(IC_LD(9)) < CDbl(IC_LD(7)) Then IC_LD(9) = IC_LD(7)
                        Call cVariables.Set_Base_Variable(IC_LD(8), 713, LID, 0, 1)
                        Call cVariables.Set_Base_Variable(IC_LD(9), 714, LID, 0, 1)

                        ' Margins are scaled by Cvrt_Margin, which is 1000 even for metric
                        ' files; a non-metric 0.5 becomes 0.5 × 47880.258889 ≈ 23940.13. If
                        ' either margin is above zero, the presentation switches from OCR to
                        ' preconsolidation margin.
                        Margin_Top = CDbl(IC_LD(10))
                        Margin_Top *= Cvrt_Margin
                        Call cVariables.Set_Base_Variable(Margin_Top, 707, LID, 0, 1)
                        Margin_Bottom = CDbl(IC_LD(11))
                        Margin_Bottom *= Cvrt_Margin
                        Call cVariables.Set_Base_Variable(Margin_Bottom, 708, LID, 0, 1)
                        Call cVariables.Set_Base_Variable(IC_LD(12), 705, LID, 0, 1)
                        Call cVariables.Set_Base_Variable(IC_LD(13), 706, LID, 0, 1)
                        SL_Presentation1 = "Use overconsolidation ratio, OCR"
                        If Margin_Top > 0 Then SL_Presentation1 = "Use preconsolidation margin, Δσ‘"
                        If Margin_Bottom > 0 Then SL_Presentation1 = "Use preconsolidation margin, Δσ‘"
                        Call cVariables.Set_Base_Variable(SL_Presentation1, 704, LID, 0, 1)

                        F1 = CDbl(IC_LD(14))
                        F1 *= Cvrt_Thickness
                        Call cVariables.Set_Base_Variable(F1, 921, LID, 0, 1)

                        ' Layer-average presentation is chosen only if every top/bottom pair
                        ' (6/7, 8/9, 10/11, 12/13) compares equal as text, after 8 and 9 were
                        ' raised above. A single differing pair selects interpolation.
                        Dim Use_Layer_Average As Boolean = True
                        If CStr(IC_LD(6)) <> CStr(IC_LD(7)) Then Use_Layer_Average = False
                        If CStr(IC_LD(8)) <> CStr(IC_LD(9)) Then Use_Layer_Average = False
                        If CStr(IC_LD(10)) <> CStr(IC_LD(11)) Then Use_Layer_Average = False
                        If CStr(IC_LD(12)) <> CStr(IC_LD(13)) Then Use_Layer_Average = False

                        Dim SL_Presentation2 As String = "Use layer average values"
                        If Use_Layer_Average = False Then SL_Presentation2 = "Interpolate between top and bottom"
                        Call cVariables.Set_Base_Variable(SL_Presentation2, 206, LID, 0, 1)
                    End If
                End If
            Next
            ' Refreshes LayerInfo so the non-hydrostatic reader below can take each new
            ' layer's top and bottom depths from it.
            Call frmTreeGrid.Update_LayerInfo_Array()

            Dim CID As Integer
            ' Condition 1 reuses the existing pore group 131, renamed, with its name stored
            ' through 501. Condition 2 is created as a new data set named through 503. Both
            ' get their scaled water depth on 511.
            For CID = 1 To 2
                Dim Condition_Depth As Double = 0
                Dim Condition_Name As String = "Unspecified"
                Dim Pressure_Regime As String = "Hydrostatic"
                Dim Number_Layers As Integer = 0
                If CID = 1 Then
                    Condition_Name = "Initial Condition"
                    Condition_Depth = IC * Cvrt_Depth
                    LID = kGroup_Initial_Pore
                    Call cVariables.Set_Base_Variable(Condition_Name, 501, LID, 0, 1)
                    Call frmTreeGrid.Update_Node_Text(LID, Condition_Name)
                Else
                    Condition_Name = "Final Condition"
                    Condition_Depth = FC * Cvrt_Depth
                    LID = cData_Action.Add_New_Set_Of_Data("Pore Pressure", Condition_Name)
                    Call cVariables.Set_Base_Variable(Condition_Name, 503, LID, 0, 1)
                End If
                Call cVariables.Set_Base_Variable(Condition_Depth, 511, LID, 0, 1)

                Input(fn, PD(507))
                ' A flag of zero or more marks the condition as non-hydrostatic; a negative
                ' flag keeps it Hydrostatic.
                If CInt(PD(507)) >= 0 Then Pressure_Regime = "Non-Hydrostatic"
                Call cVariables.Set_Base_Variable(Pressure_Regime, 507, LID, 0, 1)

                Select Case Pressure_Regime
                    Case "Hydrostatic"
                        Dim XX As Integer
                        Dim YY As Integer
                        ' A hydrostatic condition still takes up 20 slots of 6 fields in the
                        ' file. These are skipped, and the condition gets a zone count of 2.
                        For XX = 1 To 20
                            For YY = 1 To 6
                                Input(fn, PD(0))
                            Next
                        Next
                        Number_Layers = 2
                        Call cVariables.Set_Base_Variable(Number_Layers, 516, LID, 0, 1)

                    Case "Non-Hydrostatic"
                        Dim XX As Integer
                        Dim YY As Integer
                        ' Each slot holds 6 fields: a 518 value and two skipped fields for the
                        ' layer top, then the same for the bottom. Each layer in LayerInfo
                        ' gives two zones, with depth on 517 and the 518 value scaled by
                        ' Cvrt_Height; with 3 layers, zones 1 to 6 are filled and 516 becomes
                        ' 6. Slots beyond the layer count are skipped.
                        For XX = 1 To 20
                            If XX <= LayerInfo(0).Count Then
                                Number_Layers += 1
                                Call cVariables.Set_Base_Variable(LayerInfo(XX).Depth_Top, _
                                    517, LID, Number_Layers, 1)

                                Var_ID = 518
                                Input(fn, PD(Var_ID))
                                PD(Var_ID) = CDbl(PD(Var_ID)) * Cvrt_Height
                                Call cVariables.Set_Base_Variable(PD(Var_ID), Var_ID, LID, Number_Layers, 1)

                                Input(fn, PD(0))
                                Input(fn, PD(0))

                                Number_Layers += 1
                                Call cVariables.Set_Base_Variable(LayerInfo(XX).Depth_Bot, _
                                    517, LID, Number_Layers, 1)

                                Var_ID = 518
                                Input(fn, PD(Var_ID))
                                PD(Var_ID) = CDbl(PD(Var_ID)) * Cvrt_Height
                                Call cVariables.Set_Base_Variable(PD(Var_ID), Var_ID, LID, Number_Layers, 1)

                                Input(fn, PD(0))
                                Input(fn, PD(0))
                            Else
                                For YY = 1 To 6
                                    Input(fn, PD(0))
                                Next
                            End If
                        Next
                End Select

                ' Calls Calculate_Equivalent_Pressure with 518 for each zone from 1 to
                ' Number_Layers. For a hydrostatic condition this is zones 1 and 2, whose 518
                ' values are not read in this method.
                For Zone_ID As Integer = 1 To Number_Layers
                    Call cPore_Action.Calculate_Equivalent_Pressure(518, LID, Zone_ID)
                Next

                Call cVariables.Set_Base_Variable(Number_Layers, 516, LID, 0, 1)
            Next

        Catch exp As Exception
            AppLog.Add("...Error in Unisettle_3_3_Soil_Data()...")
            AppLog.Add("...Exception: " & exp.Message)
            Error_Message(1) = "Unknown error while attempting to import data.  "
            Error_Message(1) += "File format might be invalid or data might be corrupted."
            Error_Message(1) += System.Environment.NewLine + System.Environment.NewLine
            Error_Message(1) += "You might be required to reset your data before continuing."

        End Try
        ' These messages are set after the Try, so they are reported even when an exception
        ' was caught. The revision notice in slot 3 is always set.
        If Data_Restricted = True Then
            Error_Message(2) = "Not all soil layers were imported."
        End If
        Error_Message(3) = "Some concepts have been revised from earlier versions.  "
        Error_Message(3) += "Please review all your data and revise them in accordance with this version.  "
        Error_Message(3) += "Refer to the user manual for the various changes affecting your old data file."
        If Old_File Then FileClose(fn)

        Return Error_Message
    End Function

    ''' <summary>
    ''' Reads text-format loads and excavations, following the same channel rules as the soil
    ''' reader. With fn below 1 it opens and closes channel 3 itself; otherwise it continues on
    ''' the caller's channel. Append False clears existing loads and excavations first.
    ''' </summary>
    Friend Function Unisettle_3_3_Load_Data(ByVal FilePath As String, _
        ByVal fn As Integer, ByVal Append As Boolean) As String()
        Dim Negative_Flag As Boolean = False
        Dim Var_ID As Integer
        ' File shape codes index these arrays directly. A code outside 0 to 5 for loads, or 0
        ' to 3 for excavations, raises an exception and ends the read in the catch.
        Dim LCases(6) As String
        LCases(0) = "Point"
        LCases(1) = "Line"
        LCases(2) = "Circle"
        LCases(3) = "Triangle"
        LCases(4) = "Rectangle"
        LCases(5) = "Polygon"
        LCases(6) = "Entire Site"
        Dim LBases(4) As String
        LBases(0) = "Circle"
        LBases(1) = "Triangle"
        LBases(2) = "Rectangle"
        LBases(3) = "Polygon"
        LBases(4) = "Entire Site"
        Dim Defined_As_Load As Boolean
        Dim Data_Restricted As Boolean = False
        Dim Old_File As Boolean = False

        If fn < 1 Then Old_File = True
        If Old_File Then fn = 3

        Try
            If Old_File Then
                FileClose(fn)
                FileOpen(fn, FilePath, OpenMode.Input)
            End If
            If Not Append Then cData_Action.Delete_Data_Group("frmLoad")
            If Not Append Then cData_Action.Delete_Data_Group("frmExcv")

            Dim PD(1) As Object
            Dim File_Description As String = ""
            Input(fn, PD(0))
            Input(fn, PD(0))
            Input(fn, File_Description)
            ' This section repeats the unit description, so the factors are set again from it
            ' even when the soil reader ran first.
            Get_Convertion_Factors(File_Description)

            ' Twelve header fields are skipped. Four site coordinates are then scaled into the
            ' shared Coordinates array for Unisettle_3_3_All_Data.
            For Var_ID = 1 To 12
                Input(fn, PD(0))
            Next

            For Var_ID = 1 To 4
                Input(fn, PD(0))
                Coordinates(Var_ID) = CDbl(PD(0)) * Cvrt_XY
            Next

            Input(fn, PD(0))

            Dim LID As Integer = 0
            ' 200 load records of 28 fields are always read in full, so the excavation records
            ' that follow start at the right field.
            For Load_Num As Integer = 1 To 200
                Application.DoEvents()

                Dim IC_GP(28) As Object
                Dim ReadLoad As Boolean = False
                For Var_ID = 1 To 28
                    Input(fn, IC_GP(Var_ID))
                Next

                Dim Load_Name As String = Trim(CStr(IC_GP(1)))
                If Len(Load_Name) > 0 Then ReadLoad = True
                If Len(Load_Name) < 1 Then Load_Name = "Unspecified"

                Dim Unit_Force As Double = CDbl(IC_GP(5))
                ' A load is imported when it has a name or a non-zero field 5. Negative values
                ' count here, unlike the positive-only test used for excavations.
                If Unit_Force <> 0 Then ReadLoad = True

                If ReadLoad Then
                    LID = cData_Action.Add_New_Set_Of_Data("Load", Load_Name)
                    Call cVariables.Set_Base_Variable(Load_Name, 602, LID, 0, 1)
                    ' Field 28 equal to 1 overrides the shape code with "Entire Site".
                    Dim Load_Case As String = LCases(CInt(IC_GP(2)))
                    If CInt(IC_GP(28)) = 1 Then Load_Case = LCases(6)
                    Call cVariables.Set_Base_Variable(Load_Case, 607, LID, 0, 1)

                    Negative_Flag = False
                    If CInt(IC_GP(26)) < 0 Then Negative_Flag = True
                    Defined_As_Load = False
                    If CInt(IC_GP(27)) < 0 Then Defined_As_Load = True

                    Dim Ld_Factor As String = "Initial"
                    Dim Enable As String = "Enable"
                    ' Fields 26 and 27 are flags that count as true when negative, and their
                    ' four combinations give different results. Negative only: factor Initial,
                    ' plus a warning. Defined-as-load only: factor "1.0". Both: factor
                    ' Initial. Neither: factor Initial, with the load and its tree node
                    ' disabled.
                    If Negative_Flag = True And Defined_As_Load = False Then Data_Restricted = True
                    If Negative_Flag = False And Defined_As_Load = True Then Ld_Factor = "1.0"
                    If Negative_Flag = False And Defined_As_Load = False Then Enable = "Disable"

                    Call cVariables.Set_Base_Variable(Ld_Factor, 604, LID, 0, 1)
                    Call cVariables.Set_Base_Variable(Enable, 605, LID, 0, 1)
                    If Enable = "Disable" Then Call frmTreeGrid.Enable_Disable_Node(LID, Enable)

                    Dim Load_Depth As Double = CDbl(IC_GP(21)) * Cvrt_Depth
                    Call cVariables.Set_Base_Variable(Load_Depth, 623, LID, 0, 1)

                    ' A Load_Type of 0 means a uniform load: each vertex's load is replaced by
                    ' the first vertex's load.
                    Dim Load_Type As Integer = CInt(IC_GP(25))
                    Dim XC(4) As Double
                    Dim YC(4) As Double
                    Dim LF(4) As Double
                    ' Multi-vertex shapes read vertex i's X, Y and load from fields 4i-1, 4i
                    ' and 4i+2; for vertex 2 these are fields 7, 8 and 10. Single-position
                    ' shapes use fields 3 and 4.
                    Select Case Load_Case
                        Case LCases(0)
                            XC(1) = CDbl(IC_GP(3)) * Cvrt_XY
                            YC(1) = CDbl(IC_GP(4)) * Cvrt_XY
                            LF(1) = CDbl(IC_GP(5)) * Cvrt_Point_Load
                            Call cVariables.Set_Base_Variable(XC(1), 641, LID, 1, 1)
                            Call cVariables.Set_Base_Variable(YC(1), 642, LID, 1, 1)
                            Call cVariables.Set_Base_Variable(LF(1), 631, LID, 1, 1)

                        Case LCases(1)
                            For Var_ID = 1 To 2
                                XC(Var_ID) = CDbl(IC_GP(Var_ID * 4 - 1)) * Cvrt_XY
                                YC(Var_ID) = CDbl(IC_GP(Var_ID * 4)) * Cvrt_XY
                                ' Line loads use Cvrt_Line_Load while area shapes use
                                ' Cvrt_Area_Load; for example, a non-metric area load of 2
                                ' becomes 2 × 47.880259 ≈ 95.76.
                                LF(Var_ID) = CDbl(IC_GP(Var_ID * 4 + 2)) * Cvrt_Line_Load
                                If Load_Type = 0 Then LF(0) = LF(1)
                                If Load_Type = 0 Then LF(Var_ID) = LF(1)
                                Call cVariables.Set_Base_Variable(XC(Var_ID), 643, LID, Var_ID, 1)
                                Call cVariables.Set_Base_Variable(YC(Var_ID), 644, LID, Var_ID, 1)
                                Call cVariables.Set_Base_Variable(LF(Var_ID), 633, LID, Var_ID, 1)
                            Next

                        Case LCases(2)
                            XC(1) = CDbl(IC_GP(3)) * Cvrt_XY
                            YC(1) = CDbl(IC_GP(4)) * Cvrt_XY
                            LF(1) = CDbl(IC_GP(6)) * Cvrt_Area_Load
                            Call cVariables.Set_Base_Variable(XC(1), 645, LID, 1, 1)
                            Call cVariables.Set_Base_Variable(YC(1), 646, LID, 1, 1)
                            Call cVariables.Set_Base_Variable(LF(1), 632, LID, 1, 1)

                            ' Field 19 is a diameter, halved into a radius. A non-metric 10
                            ' becomes 10 × 0.3048 / 2 = 1.524.
                            Dim Radius As Double = CDbl(IC_GP(19)) * Cvrt_Dim / 2
                            Call cVariables.Set_Base_Variable(Radius, 629, LID, 0, 1)

                        Case LCases(3)
                            For Var_ID = 1 To 3
                                XC(Var_ID) = CDbl(IC_GP(Var_ID * 4 - 1)) * Cvrt_XY
                                YC(Var_ID) = CDbl(IC_GP(Var_ID * 4)) * Cvrt_XY
                                LF(Var_ID) = CDbl(IC_GP(Var_ID * 4 + 2)) * Cvrt_Area_Load
                                If Load_Type = 0 Then LF(0) = LF(1)
                                If Load_Type = 0 Then LF(Var_ID) = LF(1)
                                Call cVariables.Set_Base_Variable(XC(Var_ID), 645, LID, Var_ID, 1)
                                Call cVariables.Set_Base_Variable(YC(Var_ID), 646, LID, Var_ID, 1)
                                Call cVariables.Set_Base_Variable(LF(Var_ID), 632, LID, Var_ID, 1)
                            Next

                        Case LCases(4)
                            XC(1) = CDbl(IC_GP(3)) * Cvrt_XY
                            YC(1) = CDbl(IC_GP(4)) * Cvrt_XY
                            LF(1) = CDbl(IC_GP(6)) * Cvrt_Area_Load
                            Call cVariables.Set_Base_Variable(XC(1), 645, LID, 1, 1)
                            Call cVariables.Set_Base_Variable(YC(1), 646, LID, 1, 1)
                            Call cVariables.Set_Base_Variable(LF(1), 632, LID, 1, 1)

                            ' Rectangle sizes come from fields 19 and 20 and are stored as 624
                            ' and 627.
                            Dim DX As Double = CDbl(IC_GP(19)) * Cvrt_Dim
                            Call cVariables.Set_Base_Variable(DX, 624, LID, 0, 1)
                            Dim DY As Double = CDbl(IC_GP(20)) * Cvrt_Dim
                            Call cVariables.Set_Base_Variable(DY, 627, LID, 0, 1)

                        Case LCases(5)
                            For Var_ID = 1 To 4
                                XC(Var_ID) = CDbl(IC_GP(Var_ID * 4 - 1)) * Cvrt_XY
                                YC(Var_ID) = CDbl(IC_GP(Var_ID * 4)) * Cvrt_XY
                                LF(Var_ID) = CDbl(IC_GP(Var_ID * 4 + 2)) * Cvrt_Area_Load
                                If Load_Type = 0 Then LF(0) = LF(1)
                                If Load_Type = 0 Then LF(Var_ID) = LF(1)
                                Call cVariables.Set_Base_Variable(XC(Var_ID), 645, LID, Var_ID, 1)
                                Call cVariables.Set_Base_Variable(YC(Var_ID), 646, LID, Var_ID, 1)
                                Call cVariables.Set_Base_Variable(LF(Var_ID), 632, LID, Var_ID, 1)
                            Next

                        ' Entire Site stores only its field-6 load on 635, with no
                        ' coordinates.
                        Case LCases(6)
                            LF(1) = CDbl(IC_GP(6)) * Cvrt_Area_Load
                            Call cVariables.Set_Base_Variable(LF(1), 635, LID, 0, 1)

                    End Select
                End If
            Next

            ' 40 excavation records of 19 fields follow the loads. All of them are read, even
            ' when empty.
            For Excv_Num As Integer = 1 To 40
                Application.DoEvents()

                Dim IC_LD(19) As Object
                Dim ReadExcv As Boolean = False
                For Var_ID = 1 To 19
                    Input(fn, IC_LD(Var_ID))
                Next

                Dim Excv_Name As String = Trim(CStr(IC_LD(1)))
                If Len(Excv_Name) > 0 Then ReadExcv = True
                If Len(Excv_Name) < 1 Then Excv_Name = "Unspecified"

                Dim Raw_Depth As Double = CDbl(IC_LD(13))
                ' An excavation is imported when it has a name or when its depth field 13 is
                ' above zero.
                If Raw_Depth > 0 Then ReadExcv = True

                If ReadExcv Then
                    LID = cData_Action.Add_New_Set_Of_Data("Excavation", Excv_Name)
                    Call cVariables.Set_Base_Variable(Excv_Name, 601, LID, 0, 1)
                    Dim Excavation_Case As String = LBases(CInt(IC_LD(2)))
                    ' Field 19 equal to 1 overrides the shape with Entire Site.
                    If CInt(IC_LD(19)) = 1 Then Excavation_Case = LBases(4)
                    Call cVariables.Set_Base_Variable(Excavation_Case, 606, LID, 0, 1)

                    Dim Distributed As Boolean = False
                    If CInt(IC_LD(17)) < 0 Then Distributed = True
                    Dim Dewatered As Boolean = False
                    If CInt(IC_LD(18)) < 0 Then Dewatered = True

                    Dim Ex_Factor As String = "Initial"
                    Dim Enable As String = "Enable"
                    ' This follows the same four-way table as for loads, using field 17
                    ' (distributed) and field 18 (dewatered). Distributed without dewatered
                    ' triggers the INITIAL-only warning.
                    If Distributed = True And Dewatered = False Then Data_Restricted = True
                    If Distributed = False And Dewatered = True Then Ex_Factor = "1.0"
                    If Distributed = False And Dewatered = False Then Enable = "Disable"

                    Call cVariables.Set_Base_Variable(Ex_Factor, 604, LID, 0, 1)
                    Call cVariables.Set_Base_Variable(Enable, 605, LID, 0, 1)
                    If Enable = "Disable" Then Call frmTreeGrid.Enable_Disable_Node(LID, Enable)

                    Dim Excv_Depth As Double = CDbl(IC_LD(13)) * Cvrt_Depth
                    Call cVariables.Set_Base_Variable(Excv_Depth, 622, LID, 0, 1)

                    Dim XC(4) As Double
                    Dim YC(4) As Double
                    Select Case Excavation_Case
                        Case LBases(0)
                            XC(1) = CDbl(IC_LD(3)) * Cvrt_XY
                            YC(1) = CDbl(IC_LD(4)) * Cvrt_XY
                            Call cVariables.Set_Base_Variable(XC(1), 645, LID, 1, 1)
                            Call cVariables.Set_Base_Variable(YC(1), 646, LID, 1, 1)

                            ' Field 11 is a diameter, halved into the radius stored on 629.
                            Dim Radius As Double = CDbl(IC_LD(11)) * Cvrt_Dim / 2
                            Call cVariables.Set_Base_Variable(Radius, 629, LID, 0, 1)

                        ' Vertex i's coordinates come from fields 2i+1 and 2i+2; vertex 3 uses
                        ' fields 7 and 8.
                        Case LBases(1)
                            For Var_ID = 1 To 3
                                XC(Var_ID) = CDbl(IC_LD(Var_ID * 2 + 1)) * Cvrt_XY
                                YC(Var_ID) = CDbl(IC_LD(Var_ID * 2 + 2)) * Cvrt_XY
                                Call cVariables.Set_Base_Variable(XC(Var_ID), 645, LID, Var_ID, 1)
                                Call cVariables.Set_Base_Variable(YC(Var_ID), 646, LID, Var_ID, 1)
                            Next

                        Case LBases(2)
                            XC(1) = CDbl(IC_LD(3)) * Cvrt_XY
                            YC(1) = CDbl(IC_LD(4)) * Cvrt_XY
                            Call cVariables.Set_Base_Variable(XC(1), 645, LID, 1, 1)
                            Call cVariables.Set_Base_Variable(YC(1), 646, LID, 1, 1)

                            ' Rectangle excavation sizes come from fields 11 and 12 and are
                            ' stored as 624 and 627.
                            Dim DX As Double = CDbl(IC_LD(11)) * Cvrt_Dim
                            Call cVariables.Set_Base_Variable(DX, 624, LID, 0, 1)
                            Dim DY As Double = CDbl(IC_LD(12)) * Cvrt_Dim
                            Call cVariables.Set_Base_Variable(DY, 627, LID, 0, 1)

                        Case LBases(3)
                            For Var_ID = 1 To 4
                                XC(Var_ID) = CDbl(IC_LD(Var_ID * 2 + 1)) * Cvrt_XY
                                YC(Var_ID) = CDbl(IC_LD(Var_ID * 2 + 2)) * Cvrt_XY
                                Call cVariables.Set_Base_Variable(XC(Var_ID), 645, LID, Var_ID, 1)
                                Call cVariables.Set_Base_Variable(YC(Var_ID), 646, LID, Var_ID, 1)
                            Next

                        Case LBases(4)

                    End Select
                End If
            Next

        Catch exp As Exception
            AppLog.Add("...Error in Unisettle_3_3_Loading_Data()...")
            AppLog.Add("...Exception: " & exp.Message)
            Error_Message(1) = "Unknown error while attempting to import data.  "
            Error_Message(1) += "File format might be invalid or data might be corrupted."
            Error_Message(1) += System.Environment.NewLine + System.Environment.NewLine
            Error_Message(1) += "You might be required to reset your data before continuing."

        End Try
        ' As in the soil reader, these messages are written after the Try even on failure.
        ' When both readers run in one import, the slot-2 text here replaces the soil reader's
        ' slot-2 warning.
        If Data_Restricted = True Then
            Error_Message(2) = "Some loads or excavations were originally marked as INITIAL only.  "
            Error_Message(2) += "Please review and add counter-effect as necessary."
        End If
        Error_Message(3) = "Some concepts have been revised from earlier versions.  "
        Error_Message(3) += "Please review all your data and revise them in accordance with this version.  "
        Error_Message(3) += "Refer to the user manual for the various changes affecting your old data file."
        If Old_File Then FileClose(fn)

        Return Error_Message
    End Function


    ''' <summary>
    ''' Uses the same node-driven XML reading as UniSettle_4_0_XMLU_Data, with several
    ''' differences. The "Load and Excavation Data" title clears both sections, and values 141
    ''' to 143 are never stored. Value 605 also sets the tree node's enabled state. The
    ''' older-version label translation is not applied, and layer information is not rebuilt
    ''' afterwards.
    ''' </summary>
    Friend Function UniPile_5_0_XMLU_Data(ByVal FilePath As String, ByVal Append As Boolean) As String()
        Dim Data_Title As String = ""
        Dim Read_Data_Title As Boolean = False
        Dim Data_Units As String = ""
        Dim Data_Version As Double = 1.0#
        Dim Value_Property As String = ""
        Dim Read_Sub_Title_Property As Boolean = False
        Dim Value_Group As String = ""
        Dim Data_Group_ID As Integer = -1
        Dim Data_Group_Name As String = ""
        Dim Data_Group_Text As String = ""
        Dim Var_ID As Integer = 0
        Dim Var_Array_ID As Integer = 0
        Dim Node_ID As String = ""
        Dim Read_Value_ID As Boolean = False

        Try
            Dim Reader_Settings As New System.Xml.XmlReaderSettings
            Reader_Settings.ConformanceLevel = Xml.ConformanceLevel.Fragment
            Reader_Settings.IgnoreWhitespace = True
            Reader_Settings.IgnoreComments = True

            Using xReader As XmlReader = XmlReader.Create(FilePath, Reader_Settings)
                Do While xReader.Read()
                    Select Case xReader.NodeType
                        Case XmlNodeType.Element
                            Select Case xReader.Name
                                Case "DATA", "GROUPS", "VARIABLES"
                                    Node_ID = xReader.Name
                                Case Else
                                    Value_Group = xReader.Name
                            End Select
                        Case XmlNodeType.Text
                            Value_Property = xReader.Value
                            Select Case Node_ID
                                Case "DATA"
                                    If Value_Group = "Title" Then Data_Title = Value_Property
                                    If Value_Group = "Title" Then Read_Data_Title = True
                                    If Value_Group = "Units" Then Data_Units = Value_Property
                                    If Value_Group = "Version" Then Data_Version = Val(Value_Property)
                                Case "GROUPS"
                                    If Value_Group = "GroupID" Then Data_Group_ID = CInt(Value_Property)
                                    If Value_Group = "Name" Then Data_Group_Name = Value_Property
                                    If Value_Group = "Text" Then Data_Group_Text = Value_Property
                                    If Value_Group = "Text" Then Read_Sub_Title_Property = True
                                Case "VARIABLES"
                                    If Value_Group = "VarID" Then Var_ID = CInt(Value_Property)
                                    If Value_Group = "ArrayID" Then Var_Array_ID = CInt(Value_Property)
                                    If Value_Group = "Value" Then Read_Value_ID = True
                                    Value_Property = Validate_Decimal_Separator(Value_Property, Var_ID)
                            End Select
                    End Select

                    If Read_Data_Title = True Then
                        If Append = False Then
                            Select Case Data_Title
                                Case "All Data"
                                    cData_Action.Delete_Data_Group("frmLayer")
                                    cData_Action.Delete_Data_Group("frmPore")
                                    cData_Action.Delete_Data_Group("frmLoad")
                                    cData_Action.Delete_Data_Group("frmExcv")
                                Case "Soil Data"
                                    cData_Action.Delete_Data_Group("frmLayer")
                                Case "Pore Pressure"
                                    cData_Action.Delete_Data_Group("frmPore")
                                Case "Load and Excavation Data"
                                    cData_Action.Delete_Data_Group("frmLoad")
                                    cData_Action.Delete_Data_Group("frmExcv")
                            End Select
                        End If
                        Read_Data_Title = False
                    End If

                    If Read_Sub_Title_Property Then
                        Select Case Data_Group_Name
                            Case "frmLayer"
                                Data_Group_ID = cData_Action.Add_New_Set_Of_Data("Soil Layer", Value_Property)
                            Case "frmPore"
                                If Data_Group_ID = kGroup_Initial_Pore Then
                                    frmTreeGrid.Update_Node_Text(Data_Group_ID, Data_Group_Text)
                                Else
                                    Data_Group_ID = cData_Action.Add_New_Set_Of_Data("Pore Pressure", Value_Property)
                                End If
                            Case "frmLoad"
                                Data_Group_ID = cData_Action.Add_New_Set_Of_Data("Load", Value_Property)
                            Case "frmExcv"
                                Data_Group_ID = cData_Action.Add_New_Set_Of_Data("Excavation", Value_Property)
                        End Select
                        If Data_Group_ID < 0 Then Throw New Exception
                        Read_Sub_Title_Property = False
                    End If

                    ' This check runs on every iteration, so once VarID is 141, 142 or 143,
                    ' the pending Value is dropped before it can be stored.
                    Select Case Var_ID
                        Case 141, 142, 143
                            Read_Value_ID = False
                    End Select
                    If Read_Value_ID Then
                        Call cVariables.Set_Base_Variable(Value_Property, Var_ID, Data_Group_ID, Var_Array_ID, 1)
                        Read_Value_ID = False

                        Select Case Var_ID
                            ' After 605 is stored, the same text is passed to the tree to
                            ' enable or disable the group's node.
                            Case 605
                                Call frmTreeGrid.Enable_Disable_Node(Data_Group_ID, Value_Property)
                        End Select
                    End If

                    System.Windows.Forms.Application.DoEvents()
                Loop
            End Using

            If Append = False Then
                Select Case Data_Units
                    Case ""
                    Case "Customary US"
                        Call cToolbar.Set_Design_Units("Customary US")
                    Case Else
                        Call cToolbar.Set_Design_Units("SI")
                End Select
            End If

        Catch exp As Exception When Data_Group_ID = -2
            Error_Message(1) = "Not all data were imported."

        Catch exp As Exception
            AppLog.Add("...Error in UniPile_5_0_XMLU_Data()...")
            AppLog.Add("...Exception: " & exp.Message)
            Error_Message(1) = "Unknown error while attempting to import data.  "
            Error_Message(1) += "File format might be invalid or data might be corrupted."
            Error_Message(1) += System.Environment.NewLine + System.Environment.NewLine
            Error_Message(1) += "You might be required to reset your data before continuing."

        End Try

        Return Error_Message
    End Function

    ''' <summary>
    ''' Any description other than "METRIC" (ignoring case), including an empty one, gets the
    ''' non-metric factors; for example, a thickness of 10 becomes 3.048. A metric description
    ''' leaves values as read, except margins, which are multiplied by 1000.
    ''' </summary>
    Private Sub Get_Convertion_Factors(ByVal Units As String)
        Select Case UCase(Units)
            Case "METRIC"
                Cvrt_Density = 1.0#
                Cvrt_Gravity = 1.0#
                Cvrt_Depth = 1.0#
                Cvrt_XY = 1.0#
                Cvrt_Thickness = 1.0#
                Cvrt_Margin = 1.0# * 1000
                Cvrt_Height = 1.0#
                Cvrt_Point_Load = 1.0#
                Cvrt_Line_Load = 1.0#
                Cvrt_Area_Load = 1.0#
                Cvrt_Dim = 1.0#
            Case Else
                Cvrt_Density = 16.018463306#
                Cvrt_Gravity = 1.0#
                Cvrt_Depth = 0.3048
                Cvrt_XY = 0.3048
                Cvrt_Thickness = 0.3048
                Cvrt_Margin = 47880.258889#
                Cvrt_Height = 0.3048
                Cvrt_Point_Load = 4.4482216#
                Cvrt_Line_Load = 14.5937#
                Cvrt_Area_Load = 47.880259#
                Cvrt_Dim = 0.3048
        End Select
    End Sub

    ''' <summary>
    ''' Normalises a numeric text to the program's Decimal_Separator. Whichever of "." and ","
    ''' appears later is treated as the decimal mark, and the other is dropped as a grouping
    ''' mark. Only variables typed Dbl are changed; other types return the input unchanged.
    ''' </summary>
    Friend Function Validate_Decimal_Separator(ByVal Value As String, ByVal VarID As Integer) As String
        Dim Converted_Value As String = Value
        Dim Rv_ID As Integer = RevVarID(VarID)
        Select Case VariableInfo(Rv_ID).VarType

            Case kType_Double
                Try
                    Dim Dec_ID As Integer = Converted_Value.IndexOf(".")
                    Dim Com_ID As Integer = Converted_Value.IndexOf(",")
                    ' "1,234.5" has the "." later and "1.234,5" has the "," later; both become
                    ' 1234 and 5 joined by Decimal_Separator. "12,5" gives a Dec_ID of -1, so
                    ' the comma is the decimal mark. With neither mark, both indexes are -1
                    ' and the text is unchanged.
                    If Dec_ID > Com_ID Then
                        Converted_Value = Converted_Value.Replace(",", "t")
                        Converted_Value = Converted_Value.Replace(".", "d")
                    Else
                        Converted_Value = Converted_Value.Replace(".", "t")
                        Converted_Value = Converted_Value.Replace(",", "d")
                    End If
                    ' "t" and "d" act as placeholders so the two marks can be swapped without
                    ' colliding. Any letter t or d already in the text is removed or replaced
                    ' in the same way.
                    Converted_Value = Converted_Value.Replace("t", "")
                    Converted_Value = Converted_Value.Replace("d", Decimal_Separator)

                Catch exp As Exception
                    ' On any exception the original text is returned unchanged.
                    Converted_Value = Value
                End Try

            Case Else

        End Select

        Return Converted_Value
    End Function

End Class
