''' <summary>
''' Runs one full settlement analysis from validated input to stored results. a_Main_Analysis sets
''' the edition limits, checks the input through Initialize_Computation and
''' Check_Excavations_Overlap, builds DataInfo from the enabled tree nodes, and builds MeshInfo from
''' layers, piezometers, pore profiles, loads, excavations and the plan grid. Each mesh axis is
''' sorted, holds no duplicates, and keeps its count in element 0. X and Y are scaled by 1000 and
''' depth Z by 100000; T1 holds event start times and T2 holds reported time steps. The Compute_
''' steps must run in the order a_Main_Analysis calls them, because each reads rows that earlier
''' steps wrote to the shared result tables through xDeclare.cUser_Results. Integrate_Load_Excv
''' overwrites the shared xDeclare.IntgInfo shape array on every call, and its callers read that
''' array immediately afterwards.
''' </summary>
Public Class clsAnalysis

#Region " Constants "
   ''' <summary>
   ''' Values of strDataInfo.Type. Build_DataInfo_Array assigns them from the tree node name (Soil
   ''' 0, frmLayer 1, frmPore 2, frmExcv 3, frmLoad 4).
   ''' </summary>
   Private Const kgrp_Soil = 0
   Private Const kgrp_Layer = 1
   Private Const kgrp_Pore = 2
   Private Const kgrp_Excv = 3
   Private Const kgrp_Load = 4

   ''' <summary>
   ''' Compared with the stored enable flag of each individual mesh point and with the load or
   ''' excavation state read in Integrate_Load_Excv.
   ''' </summary>
   Private Const kEnable = "Enable"
   Private Const kDisable = "Disable"
#End Region

#Region " Declarations & Enumerations "
   ''' <summary>
   ''' One enabled input node in DataInfo. Element 0 only carries Count, and the entries sit at
   ''' 1..Count in tree order. Time is the numeric start period returned by yPeriod_To_Numerical; it
   ''' stays 0 for soils and layers.
   ''' </summary>
   Friend Structure strDataInfo
      Dim Count As Integer              'Number of thorough tree data
      Dim GroupID As Integer            'Group ID of Data Info
      Dim Type As Integer               'Excv or Load or Pore Pressure
      Dim Name As String                'Load Name or Excavation Name 
      Dim Text As String                'Load Label or Excavation Label
      Dim Time As Double                'Load or Excavation Start Period
   End Structure

   ''' <summary>
   ''' Each field is its own sorted axis, so X, Z, T1 and T2 at the same index are unrelated points.
   ''' Element 0 holds the count of each axis. X and Y are paired per plan point and L is that
   ''' point's label. ZLID is the GroupID of the layer that owns the depth Z.
   ''' </summary>
   Friend Structure strMeshInfo
      Dim X As Integer                  'X Coordinate
      Dim Y As Integer                  'Y Coordinate
      Dim Z As Integer                  'Z Coordinate
      Dim T1 As Integer                 'T1 Coordinates (Loads & Excavations)
      Dim T2 As Integer                 'T2 Coordinates (Results)
      Dim L As String                   'Grid Data Label
      Dim ZLID As Integer               'GroupID of Z Layer
   End Structure

   ''' <summary>
   ''' Edition limits set at the start of a_Main_Analysis and enforced in Initialize_Computation.
   ''' The mesh limit counts enabled individual points plus the points of the regular grid.
   ''' </summary>
   Private nMaxLoads As Integer
   Private nMaxExcvs As Integer
   Private nMaxPores As Integer
   Private nMaxMesh As Integer

   ''' <summary>
   ''' Set in Initialize_Computation from the analysis method setting. Method indices are 1, 2 and
   ''' 3, and M1..M2 is the contiguous range that every stress and settlement loop covers. With all
   ''' three methods M1 is 1 and M2 is 3; with Westergaard alone both are 2.
   ''' </summary>
   Private Include_Boussinesq As Boolean
   Private Include_Westergaard As Boolean
   Private Include_2to1 As Boolean
   Private M1 As Integer
   Private M2 As Integer
   ''' <summary>
   ''' Set in Build_MeshInfo_Array when any load or excavation shape is not a rectangle, circle or
   ''' entire site. a_Main_Analysis shows its warning only when the 2:1 method took part in the run.
   ''' </summary>
   Private Shape_Warning As Boolean
   ''' <summary>
   ''' Either empty, or a phrase naming the layers whose void ratio is below 0.001, ending with a
   ''' space. Built in Initialize_Computation and shown as a warning after the results are ready.
   ''' </summary>
   Private eo_Warning As String
   ''' <summary>
   ''' Element 1 holds the start and element 2 the end of the computation as OLE automation dates,
   ''' which count days. Element 0 holds the elapsed time in seconds.
   ''' </summary>
   Private Duration(2) As Double

   Private DataInfo() As strDataInfo
   Private MeshInfo() As strMeshInfo
   ''' <summary>
   ''' Overburden stress at each Z mesh index, summed over all layers in Compute_Soil_Stresses.
   ''' Integrate_Load_Excv reads it at the excavation level to size the stress an excavation
   ''' removes.
   ''' </summary>
   Private Soil_Stress() As Double
   ''' <summary>
   ''' Row 0 holds a multiplier and row 1 an additive term for each Z index.
   ''' Compute_Effective_Stresses forms the first preconsolidation stress as effective stress times
   ''' row 0 plus row 1. Depths outside every scanned layer keep 0 and 0.
   ''' </summary>
   Private Pre_Consolidation_Factors(1, 1) As Double
   ''' <summary>
   ''' For each T1 index, the GroupID of the pore profile in force at that time. Filled at the end
   ''' of Compute_Pore_Pressures and used by the effective stress step and the excavation
   ''' integration.
   ''' </summary>
   Private PoreT() As Integer
   ''' <summary>
   ''' Loaded in a_Main_Analysis before any stress step runs. Every unit weight and water density is
   ''' multiplied by it.
   ''' </summary>
   Private Gravity As Double
   Private Water_Density As Double
   Private Precision As Integer
   ''' <summary>
   ''' Number of distinct plan points. XY indices 1..XYID_Count match the rows written to the
   ''' coordinates table, and every later step loops over them.
   ''' </summary>
   Private XYID_Count As Integer

   Private OK As Boolean = False
   Private Cancel As Boolean
   ''' <summary>
   ''' Running count of xDeclare.GroupInfo entries. It is reset in Initialize_Computation and again
   ''' whenever Update_GroupInfo_Array receives the "All Layers" entry.
   ''' </summary>
   Private GroupInfo_Count As Integer
#End Region

   ''' <summary>
   ''' Entry point for an analysis run. Every check that fails returns before the progress form
   ''' opens. The steps inside the Try must keep their order, because each one reads results stored
   ''' by the steps before it.
   ''' </summary>
   Friend Sub a_Main_Analysis()
      cAdmin.AppLog.Add("")
      cAdmin.AppLog.Add("Main_Analysis()...")
      cAdmin.AppLog.Add("..." & Now.ToString)

      '-----------------------------------------------------------------------------------
      'Configure limits depending on Analysis Mode (or version)
      '-----------------------------------------------------------------------------------
      Dim OK As Boolean = xLicensing4.cMain.Logon_User(1)
      ' The run stops without a message when the licensing logon fails. The local OK hides the
      ' class field of the same name.
      If OK = False Then Return
      ' A mode not listed here sets every limit to 0, so Initialize_Computation rejects the first
      ' load, excavation or pore profile and any enabled mesh point. Such a mode leaves
      ' Calc_Time_Settle at whatever value it already had. That flag decides whether
      ' Compute_Time_Related_Settlement runs.
      Select Case xDeclare.Application_Mode
         Case "BASIC"
            nMaxLoads = 10
            nMaxExcvs = 2
            nMaxPores = 2
            nMaxMesh = 2
            xDeclare.Calc_Time_Settle = False
         Case "STANDARD"
            nMaxLoads = 200
            nMaxExcvs = 200
            nMaxPores = 2
            nMaxMesh = 5
            xDeclare.Calc_Time_Settle = False
         Case "PROFESSIONAL", "DEMO", "BETA"
            nMaxLoads = 300
            nMaxExcvs = 300
            nMaxPores = 100
            nMaxMesh = 100
            xDeclare.Calc_Time_Settle = True
         Case "EDUCATIONAL"
            nMaxLoads = 10
            nMaxExcvs = 2
            nMaxPores = 2
            nMaxMesh = 2
            xDeclare.Calc_Time_Settle = True
         Case Else
            nMaxLoads = 0
            nMaxExcvs = 0
            nMaxPores = 0
            nMaxMesh = 0
      End Select

      '-----------------------------------------------------------------------------------
      'Cancel analysis for NEW and BETA modes
      '-----------------------------------------------------------------------------------
      Dim msg As String
      ' BETA receives the professional limits above but is still stopped here. DEMO may continue
      ' only when the stored value read into ExamplesOnly is nonzero.
      Select Case xDeclare.Application_Mode
         Case "NEW", "BETA"
            cAdmin.AppLog.Add("Computation cancelled.  Feature not available")
            msg = ""
            msg &= "Sorry.  This feature is not available in " & xDeclare.Application_Mode & " mode.  "
            msg &= "Please visit our website for more information."
            MsgBox(msg, MsgBoxStyle.Information, "Analysis Aborted")
            Return
         Case "DEMO"
            Dim ExamplesOnly As Integer = CInt(xDeclare.cVariables.Get_Base_Variable(13, 1, 0, 1))
            If ExamplesOnly = 0 Then
               cAdmin.AppLog.Add("Computation cancelled.  Feature not available")
               msg = ""
               msg &= xDeclare.Application_Mode & " VERSION.  "
               msg &= "ONLY THE EXAMPLES DISTRIBUTED WITH THIS APPLICATION CAN BE ANALYZED."
               msg &= ControlChars.NewLine & ControlChars.NewLine
               msg &= "Refer to the user manual for more information."
               MsgBox(msg, MsgBoxStyle.Information, "Analysis Aborted")
               Return
            End If
      End Select

      'Store variables into Data Info Array
      Build_DataInfo_Array()

      'Initialize computation values with "Settings"
      Dim ok_Initialize As Boolean = Initialize_Computation()
      ' Initialize_Computation reads the DataInfo array built just above. It also sets M1, M2, the
      ' Include flags and Method_Analysis, which every later step uses. When it returns False, a
      ' message has already been shown to the user.
      If ok_Initialize = False Then
         cAdmin.AppLog.Add("Computation cancelled at initialization")
         Return
      End If

      'Check that excavations in plan do not overlap
      Dim ok_Check_Excv As Boolean = Check_Excavations_Overlap()
      ' Check_Excavations_Overlap returns False only when an overlap was found and the user chose
      ' Cancel. Choosing OK continues the run with the overlapping excavations.
      If ok_Check_Excv = False Then
         cAdmin.AppLog.Add("Computation cancelled... Excavations overlap")
         Return
      End If

      'Initialize/Open Solver Activity window
      xDeclare.cForm_Action.Refresh_Forms("Begin Analysis", 0)

      'Clear all results before running new calculations
      xDeclare.cUser_Results.Clear_Results_DataSet()

      'Load Gravity & Water Density
      Gravity = CDbl(xDeclare.cVariables.Get_Base_Variable(127, 110, 0, 1))
      ' Both values must be loaded before Compute_Soil_Stresses and Compute_Pore_Pressures, which
      ' multiply unit weights and water density by Gravity.
      Water_Density = CDbl(xDeclare.cVariables.Get_Base_Variable(126, 110, 0, 1))

      'Build Layer Labels array for Settlement Layer form reports
      Build_LayerLabel_Array()

      'Discretize soil mass within defined BOUNDARIES
      Build_MeshInfo_Array()

      'Initialize Progress Structure
      ReDim xDeclare.Progress(1)

      'Display Progress Meter
      xDeclare.cForm_Action.Show_Specific_Form("frmProgress", 0)
      ' An exception raised while the progress cancel flag is set is logged as a user
      ' cancellation. Any other exception is logged and reported in a message. In every case the
      ' progress form is closed after the Try.
      Try
         'Begin computations
         Duration(1) = Now.ToOADate

         ' The coordinates table must exist before the excavation table and the stress steps are
         ' built, because they fetch X and Y back by XY index.
         Build_Coordinates_Table()  'Load Coordinates Data into tables
         ' Writes excavation levels per plan point, depth and T1 time. Compute_Effective_Stresses
         ' and Compute_Settlements read them to remove excavated soil from their results.
         Build_Excavations_Table()  'Integrate excavations into tables

         ' Soil stresses and pore pressures, including PoreT, must be ready before
         ' Compute_Excavation_Stresses. Its full integration takes the removed stress from
         ' Soil_Stress and from the pore profile in force.
         Compute_Soil_Stresses()    'Calculate Initial Soil Stresses
         Compute_Pre_Consolidation_Factors()
         Compute_Pore_Pressures()   'Calculates pore pressures defined with pore pressure forms
         Compute_Excavation_Stresses()
         Compute_Load_Stresses()    'Calculate stress distributions of all loads

         ' Combines the stored soil, pore, load and excavation rows for each plan point, depth and
         ' T1 time into total, pore, effective and preconsolidation stress rows.
         Compute_Effective_Stresses()

         ' Compute_Settlements stores per-layer components for each interval.
         ' Compute_Layer_Compression totals them, and the time step reads both results.
         Compute_Settlements()
         Compute_Layer_Compression()

         If xDeclare.Calc_Time_Settle = True Then
            Compute_Time_Related_Settlement()
         End If

         'Final Progress step
         xDeclare.Progress(1).Process = "Preparing to display results"
         ' Setting Count to 100 with Maximum 101 leaves the bar nearly full while the output
         ' options and forms are prepared.
         xDeclare.Progress(1).Count = 100
         xDeclare.Progress(1).Minimum = 0
         xDeclare.Progress(1).Maximum = 101
         frmProgress.Reset_Progress()
         Cancel = frmProgress.Update_Progress(True)

         'Enable all Output Options
         xDeclare.cOutput_Options.Initialize_Output_Options()

         'Enable output forms
         xDeclare.Result_Marker = False

         ' Records when the analysis finished, as an OLE automation date.
         xDeclare.Analysis_Marker = Now.ToOADate

         'Update Progress Master
         xDeclare.cForm_Action.Refresh_Forms("Stress Analysis", 0)
         xDeclare.cForm_Action.Refresh_Forms("Settlement Analysis", 0)

         Duration(2) = Now.ToOADate
         ' The OLE date difference is in days, so multiplying by 86400 gives seconds. For example,
         ' a difference of 0.0005 day is 43.2 seconds.
         Duration(0) = (Duration(2) - Duration(1)) * 86400.0
         cAdmin.AppLog.Add("Duration of analysis: " & Duration(0).ToString & " seconds")
         frmProgress.End_Progress()
         My.Application.DoEvents()

         ' A non-rectangular, non-circular shape alone does not raise this warning. It appears
         ' only when the 2:1 method was part of the run.
         If Include_2to1 And Shape_Warning Then
            msg = ""
            msg &= "WARNING!  2:1 Stress distribution was not calculated for shapes other than rectangular and circular.  "
            msg &= "Please review results accordingly."
            MsgBox(msg, MsgBoxStyle.Information, "Warning")
         End If

         ' eo_Warning is either empty or begins with the void ratio phrase, so this length test
         ' only separates empty from filled.
         If Len(eo_Warning) > 3 Then
            msg = ""
            msg &= "WARNING!  " & eo_Warning & "is not specified.  "
            msg &= "Please revise soil data accordingly."
            MsgBox(msg, MsgBoxStyle.Information, "Warning")
         End If

         xDeclare.frmSettlLayer.Display_Form()

      Catch ex As Exception When xDeclare.Progress(1).Cancel = True
         cAdmin.AppLog.Add("Computation cancelled by user!")
      Catch ex As Exception
         cAdmin.AppLog.Add("Unknow error during analysis.")
         cAdmin.AppLog.Add("...Exception: " & ex.Message)
         msg = "Unknow error during analysis."
         MsgBox(msg, MsgBoxStyle.Information, "Unknown Error")
      End Try

      'Remove Progress Meter
      frmProgress.End_Progress()
      xDeclare.cForm_Action.Refresh_Forms("End Analysis", 0)
   End Sub

   ''' <summary>
   ''' Shows a message and returns False for the first rule the input breaks. Each GoTo jumps past
   ''' the remaining checks and also past setting the method flags, M1 and M2, the GroupInfo_Count
   ''' reset and the CalculationInfo resize.
   ''' </summary>
   Private Function Initialize_Computation() As Boolean
      cAdmin.AppLog.Add("...Initialize_Computation()")

      '----------------------------------------------------------
      ' Set limits for different versions and check compliance
      '----------------------------------------------------------
      Dim i As Integer
      Dim Value As String
      Dim msg As String
      Dim ok As Boolean = True
      Dim GroupID As Integer

      'Count User-input data
      Dim nLoads As Integer = 0
      Dim nExcvs As Integer = 0
      Dim nPores As Integer = 0

      ' Counts come from TreeInfo, not DataInfo, so disabled nodes also count toward the limits.
      ' For example, with nMaxLoads 10 the eleventh load node stops the check even if some loads
      ' are disabled.
      For i = 1 To xDeclare.TreeInfo(0).Count

         Select Case xDeclare.TreeInfo(i).Name
            Case "frmLoad"
               nLoads += 1
               If nLoads > nMaxLoads Then
                  msg = ""
                  msg &= "This version of the software is limited to " & nMaxLoads & " loads.  "
                  msg &= "Please revise data accordingly."
                  MsgBox(msg, MsgBoxStyle.Information, "Limits Exceeded")
                  ok = False
                  GoTo Exit_Sub
               End If

            Case "frmExcv"
               nExcvs += 1
               If nExcvs > nMaxExcvs Then
                  msg = ""
                  msg &= "This version of the software is limited to " & nMaxExcvs & " excavations.  "
                  msg &= "Please revise data accordingly."
                  MsgBox(msg, MsgBoxStyle.Information, "Limits Exceeded")
                  ok = False
                  GoTo Exit_Sub
               End If

            Case "frmPore"
               nPores += 1
               If nPores > nMaxPores Then
                  msg = ""
                  msg &= "This version of the software is limited to " & nMaxPores & " pore pressure profiles.  "
                  msg &= "Please revise data accordingly."
                  MsgBox(msg, MsgBoxStyle.Information, "Limits Exceeded")
                  ok = False
                  GoTo Exit_Sub
               End If
         End Select
      Next


      '----------------------------------------------------------
      'Count computational mesh points and check compliance
      '----------------------------------------------------------
      GroupID = 401
      Dim nMeshs As Integer = 0
      ' Each individual mesh point whose flag equals kEnable exactly counts as one point toward
      ' the mesh limit.
      Dim nXY As Integer = CInt(xDeclare.cVariables.Get_Base_Variable(911, GroupID, 0, 1))
      For i = 1 To nXY
         Value = xDeclare.cVariables.Get_Base_Variable(915, GroupID, i, 1)
         If Value = kEnable Then
            nMeshs += 1
         End If
      Next

      Dim Mesh_Size(1) As Integer
      Dim Mesh_Density(1) As Integer
      ' Grid steps are scaled by 1000 and stored as integers. A scaled step below 30 switches the
      ' grid off in that direction, so a step of 0.02 gives 20 and adds no columns.
      Mesh_Size(0) = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(906, GroupID, 0, 1)) * 1000)
      Mesh_Size(1) = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(907, GroupID, 0, 1)) * 1000)
      ' When either direction has a grid, a direction without one counts as a single row. For
      ' example, X from 0 to 10 with step 2 gives dX 10000, Mesh_Size 2000 and CInt(5 + 1) = 6
      ' columns; with no Y grid this adds 6 points.
      If Mesh_Size(0) >= 30 Or Mesh_Size(1) >= 30 Then
         '(Re)set default increment to 1
         Mesh_Density(0) = 1
         Mesh_Density(1) = 1
         If Mesh_Size(0) >= 30 Then
            Dim X(2) As Integer
            X(1) = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(901, GroupID, 0, 1)) * 1000)
            X(2) = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(903, GroupID, 0, 1)) * 1000)
            Dim dX As Integer = Math.Abs(X(2) - X(1))
            Mesh_Density(0) = CInt(dX / Mesh_Size(0) + 1)
         End If

         If Mesh_Size(1) >= 30 Then
            Dim Y(2) As Integer
            Y(1) = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(902, GroupID, 0, 1)) * 1000)
            Y(2) = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(904, GroupID, 0, 1)) * 1000)
            Dim dY As Integer = Math.Abs(Y(2) - Y(1))
            Mesh_Density(1) = CInt(dY / Mesh_Size(1) + 1)
         End If

         nMeshs += Mesh_Density(0) * Mesh_Density(1)
      End If


      ' The limit applies to the sum of individual points and grid points. For example, nMaxMesh 2
      ' rejects even a single 2 by 2 grid.
      If nMeshs > nMaxMesh Then
         msg = ""
         msg &= "This version of the software is limited to " & nMaxMesh & " enabled mesh points.  "
         msg &= "Reduce site area, X and Y mesh steps, or disable individual mesh points."
         MsgBox(msg, MsgBoxStyle.Information, "Limits Exceeded")
         ok = False
         GoTo Exit_Sub
      End If


      '----------------------------------------------------------
      'Check for repeated Time for Pore Pressure data
      '----------------------------------------------------------
      For i = 1 To DataInfo(0).Count
         If DataInfo(i).Name = "frmPore" Then
            Dim j As Integer
            For j = i + 1 To DataInfo(0).Count
               If DataInfo(j).Name = "frmPore" Then
                  If i <> j Then
                     If DataInfo(i).Time = DataInfo(j).Time Then
                        msg = ""
                        msg &= "Pore pressure profiles " & DataInfo(i).Text & " and "
                        msg &= DataInfo(j).Text & " have conflicting time periods.  "
                        msg &= "Revise Pore Pressure data before proceeding."
                        MsgBox(msg, MsgBoxStyle.Information, "Invalid Data")
                        ok = False
                        GoTo Exit_Sub
                     End If
                  End If
               End If
            Next
         End If
      Next i

      '----------------------------------------------------------
      ' Check consolidation parameters for all soil layers
      '----------------------------------------------------------
      Dim msgx As String
      For i = 1 To DataInfo(0).Count
         ' Settlement parameters of each enabled layer are checked by cSettlement. Any non-empty
         ' message is shown as returned and stops the run.
         If DataInfo(i).Type = kgrp_Layer Then
            GroupID = DataInfo(i).GroupID
            msgx = xDeclare.cSettlement.Validate_Settlement_Parameters(GroupID)
            If Len(msgx) > 0 Then
               MsgBox(msgx, MsgBoxStyle.Information, "Invalid Consolidation Parameters")
               ok = False
               GoTo Exit_Sub
            End If
         End If
      Next i

      '------------------------------------------------------------------------------------------
      ' Check condition that horizontal drainage is to be included in settlement analysis, and
      ' that the vertical drain configuration is entered before proceeding with all calculations
      '------------------------------------------------------------------------------------------
      Dim Found As Boolean
      Dim Layer_Num As Integer
      Found = False
      Layer_Num = 0
      ' The drain settings are global, so finding one layer with horizontal or combined drainage
      ' is enough to require them. Only layers with positive thickness are checked, and the text
      ' of the first match appears in the message.
      For i = 1 To xDeclare.LayerInfo(0).Count
         If xDeclare.LayerInfo(i).Thickness > 0 Then 'Include all soil layers with nonzero thickness
            GroupID = xDeclare.LayerInfo(i).GroupID
            Value = xDeclare.cVariables.Get_Base_Variable(765, GroupID, 0, 1) 'Drainage condition
            Select Case Value
               Case "Horizontal only", "Combined" 'Horizontal and combined drainage
                  Found = True
                  Layer_Num = i
                  Exit For
            End Select
         End If
      Next i
      If Found Then
         Dim Drain_Diam As Double = CDbl(xDeclare.cVariables.Get_Base_Variable(141, 110, 0, 1)) 'Diameter of vertical drains
         Dim Drain_Zone As Double = CDbl(xDeclare.cVariables.Get_Base_Variable(142, 110, 0, 1)) 'Diameter of influence
         ' A product of zero or less rejects either value being zero, and also rejects exactly one
         ' of them being negative.
         If Drain_Diam * Drain_Zone <= 0 Then
            msg = ""
            msg &= "Horizontal drainage is specified in layer " & xDeclare.LayerInfo(Layer_Num).Text & ".  "
            msg &= "Revise vertical drains configuration in Settings window before continuing."
            MsgBox(msg, MsgBoxStyle.Information, "Revise Input")
            ok = False
            GoTo Exit_Sub
         End If
         If Drain_Zone / Drain_Diam < 2.117! Then
            msg = ""
            msg &= "Invalid vertical drains configuration.  D/d must be larger than 2.17.  "
            msg &= "Revise vertical drains configuration in Settings window before continuing."
            MsgBox(msg, MsgBoxStyle.Information, "Revise Input")
            ok = False
            GoTo Exit_Sub
         End If
      End If

      '-----------------------------------------
      'Check Void Ratio for all soil layers
      '-----------------------------------------
      eo_Warning = ""
      msgx = ""
      Dim Counter As Integer = 0
      ' Layers whose void ratio is below 0.001 are listed by text, separated by commas. This only
      ' produces a warning after the run and does not stop it. For example, layers A and B give
      ' "Void Ratio (eo) in layers A, B ".
      For i = 1 To DataInfo(0).Count
         If DataInfo(i).Type = kgrp_Layer Then
            GroupID = DataInfo(i).GroupID
            Dim Void_Ratio As Double = CDbl(xDeclare.cVariables.Get_Base_Variable(209, GroupID, 0, 1))
            If Void_Ratio < 0.001 Then
               If Counter = 0 Then
                  msgx &= DataInfo(i).Text
               Else
                  msgx &= ", " & DataInfo(i).Text
               End If
               Counter += 1
            End If
         End If
      Next i
      Select Case Counter
         Case 0
            eo_Warning = ""
         Case 1
            eo_Warning = "Void Ratio (eo) in layer " & msgx & " "
         Case Else
            eo_Warning = "Void Ratio (eo) in layers " & msgx & " "
      End Select

      'Set Analysis Method
      Include_Boussinesq = False
      Include_Westergaard = False
      Include_2to1 = False

      ' The method indices are Boussinesq 1, Westergaard 2 and 2:1 3. They match MethodID in the
      ' stored rows and the slots of the per-method arrays. Any text not listed turns on all three
      ' methods with Method_Analysis 123.
      Value = xDeclare.cVariables.Get_Base_Variable(131, 110, 0, 1)
      'Method_List is to be populated with the analysis methods that are used during the calculations
      xDeclare.Method_List(0) = "" 'Not Used
      xDeclare.Method_List(1) = ""
      xDeclare.Method_List(2) = ""
      xDeclare.Method_List(3) = ""
      Select Case Value
         Case "Boussinesq"
            xDeclare.Method_Analysis = 1
            Include_Boussinesq = True
            xDeclare.Method_List(1) = "Boussinesq"
            M1 = 1
            M2 = 1
         Case "Westergaard"
            xDeclare.Method_Analysis = 2
            Include_Westergaard = True
            xDeclare.Method_List(1) = "Westergaard"
            M1 = 2
            M2 = 2
         Case "Boussinesq and Westergaard"
            xDeclare.Method_Analysis = 12
            Include_Boussinesq = True
            Include_Westergaard = True
            xDeclare.Method_List(1) = "Boussinesq"
            xDeclare.Method_List(2) = "Westergaard"
            M1 = 1
            M2 = 2
         Case "2:1 Distribution"
            xDeclare.Method_Analysis = 3
            Include_2to1 = True
            xDeclare.Method_List(1) = "2:1 Distribution"
            M1 = 3
            M2 = 3
         Case Else
            xDeclare.Method_Analysis = 123
            Include_Boussinesq = True
            Include_Westergaard = True
            Include_2to1 = True
            xDeclare.Method_List(1) = "Boussinesq"
            xDeclare.Method_List(2) = "Westergaard"
            xDeclare.Method_List(3) = "2:1 Distribution"
            M1 = 1
            M2 = 3
      End Select

      'Initialize GroupInfo counter
      GroupInfo_Count = 0

      'Initialize CalculationInfo Array
      ReDim xDeclare.CalculationInfo(1)

Exit_Sub:
      Return ok
   End Function

   ''' <summary>
   ''' Copies layers with positive thickness into LayerLabel 1..nLayers without gaps and puts the
   ''' count in element 0. It reads LayerInfo(1..25) directly rather than up to LayerInfo(0).Count.
   ''' </summary>
   Private Sub Build_LayerLabel_Array()
      cAdmin.AppLog.Add("...Build_LayerLabel_Array()")

      Dim nLayers As Integer
      Dim i As Integer
      Dim Label As String

      ReDim xDeclare.LayerLabel(25)
      nLayers = 0
      For i = 1 To 25
         If xDeclare.LayerInfo(i).Thickness > 0 Then
            nLayers += 1
            xDeclare.LayerLabel(nLayers).Depth_Top = xDeclare.LayerInfo(i).Depth_Top

            Dim GroupID As Integer = xDeclare.LayerInfo(i).GroupID
            xDeclare.LayerLabel(nLayers).GroupID = GroupID

            xDeclare.LayerLabel(nLayers).Name = xDeclare.cVariables.Get_Base_Variable(201, GroupID, 0, 1)

            xDeclare.LayerLabel(nLayers).Thickness = xDeclare.LayerInfo(i).Thickness

            'Custom label
            Label = xDeclare.cVariables.Get_Base_Variable(211, GroupID, 0, 1)
            Label = Trim(Label)
            ' A non-blank custom label replaces the default one and clears Method. The default
            ' label uses the layer's original index i, not the packed index, so "Layer 3: ..." can
            ' be the second entry when layer 2 has no thickness.
            If Len(Label) > 0 Then
               xDeclare.LayerLabel(nLayers).Text = Label
               xDeclare.LayerLabel(nLayers).Method = ""
            Else
               'Create default layer label
               xDeclare.LayerLabel(nLayers).Text = "Layer " & i & ": " & xDeclare.LayerInfo(i).Text
               ' Consolidation methods not listed here leave Method at the default it received
               ' when LayerLabel was resized.
               Select Case xDeclare.cVariables.Get_Base_Variable(701, GroupID, 0, 1)
                  Case "Janbu j and modulus number"
                     Dim Janbu_j As String = xDeclare.cVariables.Get_Base_Variable(702, GroupID, 0, 1)
                     xDeclare.LayerLabel(nLayers).Method = " (Janbu j = " & Janbu_j & ")"
                  Case "Conventional E, e0, Cc, Cr"
                     If xDeclare.cVariables.Get_Base_Variable(703, GroupID, 0, 1) = "Linear" Then
                        xDeclare.LayerLabel(nLayers).Method = " (Conventional, Linear)"
                     Else
                        xDeclare.LayerLabel(nLayers).Method = " (Conventional, Non-Linear)"
                     End If
               End Select
            End If

         End If
      Next i

      xDeclare.LayerLabel(0).Count = nLayers
   End Sub

   ''' <summary>
   ''' Makes two passes over TreeInfo. The first counts enabled nodes of the five input kinds so
   ''' DataInfo can be sized; the second fills them in tree order. A third loop then sets each
   ''' entry's Type and numeric start Time.
   ''' </summary>
   Private Sub Build_DataInfo_Array()
      Dim DataInfo_Count As Integer
      Dim i As Integer
      Dim GroupID As Integer
      cAdmin.AppLog.Add("...Build_DataInfo_Array()")

      'This Array holds GroupID for all 5 input forms
      'Order of Data: Soils, Layer, Pore, Excv, Load rest simply follows same
      'directions provided in Tree structure

      'UPDATE TreeInfo_Array before continuing
      frmTreeGrid.Update_TreeInfo_Array()

      'Count enabled forms
      DataInfo_Count = 0
      ' TreeInfo was refreshed from the tree grid just before, so each Disable flag matches what
      ' the screen shows at the start of the run.
      For i = 1 To xDeclare.TreeInfo(0).Count
         Select Case xDeclare.TreeInfo(i).Name
            Case "Soil", "frmLayer", "frmPore", "frmExcv", "frmLoad"
               If xDeclare.TreeInfo(i).Disable = False Then DataInfo_Count += 1
         End Select
      Next i

      'Create DataInfo Array with all enabled forms
      ReDim DataInfo(DataInfo_Count)
      DataInfo_Count = 0
      For i = 1 To xDeclare.TreeInfo(0).Count
         Select Case xDeclare.TreeInfo(i).Name
            Case "Soil", "frmLayer", "frmPore", "frmExcv", "frmLoad"
               If xDeclare.TreeInfo(i).Disable = False Then
                  DataInfo_Count += 1
                  DataInfo(DataInfo_Count).GroupID = xDeclare.TreeInfo(i).GroupID
                  DataInfo(DataInfo_Count).Name = xDeclare.TreeInfo(i).Name
                  DataInfo(DataInfo_Count).Text = xDeclare.TreeInfo(i).Text
               End If
         End Select
      Next i

      'Add Type and Time
      DataInfo(0).Count = DataInfo_Count
      ' The pore group with GroupID 131 reads its period from a different variable than the other
      ' pore groups, while loads and excavations share one period variable.
      For i = 1 To DataInfo(0).Count
         GroupID = DataInfo(i).GroupID
         Select Case DataInfo(i).Name
            Case "Soil"
               DataInfo(i).Type = kgrp_Soil
               DataInfo(i).Time = 0
            Case "frmLayer"
               DataInfo(i).Type = kgrp_Layer
               DataInfo(i).Time = 0
            Case "frmPore"
               DataInfo(i).Type = kgrp_Pore
               Dim Period As String = ""
               Select Case GroupID
                  Case 131
                     Period = xDeclare.cVariables.Get_Validated_Variable(525, GroupID, 0, 1)
                  Case Else
                     Period = xDeclare.cVariables.Get_Validated_Variable(526, GroupID, 0, 1)
               End Select
               DataInfo(i).Time = xDeclare.cVariables.yPeriod_To_Numerical(Period)
            Case "frmExcv"
               DataInfo(i).Type = kgrp_Excv
               Dim Period As String
               Period = xDeclare.cVariables.Get_Validated_Variable(604, GroupID, 0, 1)
               DataInfo(i).Time = xDeclare.cVariables.yPeriod_To_Numerical(Period)
            Case "frmLoad"
               DataInfo(i).Type = kgrp_Load
               Dim Period As String
               Period = xDeclare.cVariables.Get_Validated_Variable(604, GroupID, 0, 1)
               DataInfo(i).Time = xDeclare.cVariables.yPeriod_To_Numerical(Period)
         End Select
      Next i
   End Sub

   ''' <summary>
   ''' Appends one entry to xDeclare.GroupInfo. The "All Layers" entry must come first, because it
   ''' resizes the array to the TreeInfo count, which clears element 0, and restarts numbering.
   ''' Element 0 keeps the running nLayer total: 1 for each soil layer entry and 0 for loads and
   ''' excavations.
   ''' </summary>
   Private Sub Update_GroupInfo_Array(ByVal Text As String, ByVal GroupID As Integer, ByVal CalcID As Integer, ByVal Period As Integer, ByVal nLayer As Integer)
      'Load GroupInfo Array
      If Text = "All Layers" Then
         'Re-dimension array and reset counter
         ReDim xDeclare.GroupInfo(xDeclare.TreeInfo(0).Count)
         GroupInfo_Count = 0
      End If

      GroupInfo_Count += 1
      xDeclare.GroupInfo(GroupInfo_Count).Text = Text
      xDeclare.GroupInfo(GroupInfo_Count).GroupID = GroupID
      xDeclare.GroupInfo(GroupInfo_Count).CalcID = CalcID
      xDeclare.GroupInfo(GroupInfo_Count).Period = Period
      xDeclare.GroupInfo(0).nLayer += nLayer
      xDeclare.GroupInfo(0).Count = GroupInfo_Count
   End Sub

   ''' <summary>
   ''' Collects candidate coordinates into four lists, then sorts each list, drops duplicates, and
   ''' loads it into MeshInfo and the matching xDeclare.Coord_ array. Depths come from layer
   ''' bottoms, result-depth intervals, piezometers, pore profiles and load or excavation levels. T1
   ''' holds event start times. T2 holds those times plus drain and layer time values and a stepped
   ''' interval sequence. Plan points are encoded as strings so that sorting groups them by source.
   ''' </summary>
   Private Sub Build_MeshInfo_Array()
      cAdmin.AppLog.Add("...Build_MeshInfo_Array()")

      Dim GroupID As Integer
      Dim nMeshs As Integer
      Dim Drainage As String
      Dim Value As String
      Dim i, n, ff, K, Counter As Integer

      Dim Xc_List As New ArrayList
      Dim Zc_List As New ArrayList
      Dim T1_List As New ArrayList
      Dim T2_List As New ArrayList

      'Add analysis boundaries
      T1_List.Add(0)
      T1_List.Add(3650001)
      Zc_List.Add(0)

      'Create Z Coordinate list
      Dim nLayers, nZ, Z, Z_Water, Z_Layer_Bot As Integer
      nLayers = xDeclare.LayerInfo(0).Count
      ' Z_Water is the bottom of the last LayerInfo entry scaled by 100000, so 12.5 becomes
      ' 1250000. Depths below it are dropped when the Z axis is loaded.
      Z_Water = CInt(xDeclare.LayerInfo(nLayers).Depth_Bot * 100000)

      'Discretize soil layers from top to bottom representing layer boundaries
      For i = 1 To xDeclare.LayerInfo(0).Count
         If xDeclare.LayerInfo(i).Thickness > 0 Then
            Z = CInt(xDeclare.LayerInfo(i).Depth_Bot * 100000)
            Zc_List.Add(Z)
            ' A second depth one unit below each layer bottom keeps the interface on two mesh
            ' points. The bottom depth maps to the upper layer and the depth just below it maps to
            ' the next layer. No extra depth is added at the last bottom.
            Z = Z + 1
            If Z < Z_Water Then Zc_List.Add(Z) 'Avoid duplication
         End If
      Next i

      Dim dZ, ResultDepth As Integer

      'Expand the layer discretization at the result depth interval of each layer
      For i = 1 To xDeclare.LayerInfo(0).Count
         If xDeclare.LayerInfo(i).Thickness > 0 Then
            GroupID = xDeclare.LayerInfo(i).GroupID
            ' A positive result-depth interval adds points from the layer top toward its bottom.
            ' Top 2.0, bottom 5.0 and interval 1.0 add 200000, 300000, 400000 and 500000. The
            ' bottom itself is reached only when the thickness is a whole number of intervals.
            ResultDepth = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(921, GroupID, 0, 1)) * 100000)
            If ResultDepth > 0 Then
               'Discretize from Top to Bottom
               Dim Z_Layer_Top_temp, Z_Layer_Bot_temp As Integer
               Z_Layer_Top_temp = CInt(xDeclare.LayerInfo(i).Depth_Top * 100000)
               Z_Layer_Bot_temp = CInt(xDeclare.LayerInfo(i).Depth_Bot * 100000)
               For dZ = Z_Layer_Top_temp To Z_Layer_Bot_temp Step ResultDepth
                  Zc_List.Add(dZ)
               Next
            End If
         End If
      Next i

      'Below is the list of piezometers
      Dim PZ_Depth_Temp As Integer
      GroupID = 402
      nZ = CInt(xDeclare.cVariables.Get_Base_Variable(923, GroupID, 0, 1))
      For Counter = 1 To nZ
         PZ_Depth_Temp = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(924, GroupID, Counter, 1)) * 100000)
         ' Piezometer depths at or below the last layer bottom are discarded; the others join the
         ' Z list.
         If PZ_Depth_Temp < Z_Water Then 'reject any PZs below bottom layer
            Zc_List.Add(PZ_Depth_Temp)
         End If
      Next Counter

      'Add pore pressure points specified in the Pore Pressure windows
      Dim Phase As String
      Dim intT As Integer
      For ff = 1 To DataInfo(0).Count
         If DataInfo(ff).Type = kgrp_Pore Then
            ' Pore profile start times go into both time lists, so stresses change at these times
            ' and results are reported there.
            intT = CInt(DataInfo(ff).Time)
            T1_List.Add(intT)
            T2_List.Add(intT)
            GroupID = DataInfo(ff).GroupID
            Phase = xDeclare.cVariables.Get_Base_Variable(507, GroupID, 0, 1)
            Select Case Phase
               Case "Hydrostatic"
                  'Depth to water table
                  Z = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(511, GroupID, 0, 1)) * 100000)
                  Zc_List.Add(Z)
               Case "Non-Hydrostatic"
                  'Find all piezometers and add them one by one
                  Dim nPhases, Z_Temp As Integer
                  nPhases = CInt(xDeclare.cVariables.Get_Base_Variable(516, GroupID, 0, 1))
                  ' When two consecutive non-hydrostatic entries share a depth, a point one unit
                  ' deeper is added. The pressure jump between them then lands on two distinct
                  ' mesh depths.
                  Z_Temp = -1
                  For K = 1 To nPhases
                     Z = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(517, GroupID, K, 1)) * 100000) 'Depth
                     Zc_List.Add(Z)
                     If Z = Z_Temp Then
                        Zc_List.Add(Z + 1)
                     End If
                     Z_Temp = Z
                  Next K
            End Select
         End If
      Next ff

      'Add mesh X,Y points specified in the mesh window
      GroupID = 401
      Dim nXY, K1 As Integer
      nXY = CInt(xDeclare.cVariables.Get_Base_Variable(911, GroupID, 0, 1))

      For K1 = 1 To nXY
         Value = xDeclare.cVariables.Get_Base_Variable(915, GroupID, K1, 1)
         If Value = kEnable Then
            ' Plan coordinates are scaled by 1000 and written with an explicit sign, so 2.5 and
            ' -1.25 become "+2500" and "-1250". The prefix 00001 sorts individual points before
            ' shape points (00002) and grid points (00003 and up). The string is later split on
            ' underscores, so a label that contains one keeps only the part before it.
            Dim dX As Double = CDbl(xDeclare.cVariables.Get_Base_Variable(912, GroupID, K1, 1)) * 1000
            Dim sX As String = dX.ToString("+0;-0")
            Dim dY As Double = CDbl(xDeclare.cVariables.Get_Base_Variable(913, GroupID, K1, 1)) * 1000
            Dim sY As String = dY.ToString("+0;-0")
            Dim Label As String = xDeclare.cVariables.Get_Base_Variable(914, GroupID, K1, 1)
            Xc_List.Add("00001_" & sX & "_" & sY & "_" & Label)
         End If
      Next K1

      'Add excavations and load points
      Shape_Warning = False
      ' Each enabled load or excavation is integrated without full integration, only to fill
      ' IntgInfo with its geometry. IntgInfo(0,0).Z is its level and is added as a depth. Its
      ' start time goes into both time lists.
      For i = 1 To DataInfo(0).Count
         If DataInfo(i).Type = kgrp_Excv Or DataInfo(i).Type = kgrp_Load Then
            GroupID = DataInfo(i).GroupID
            Dim Add_XY As String
            Add_XY = xDeclare.cVariables.Get_Base_Variable(608, GroupID, 0, 1)
            Dim sLabel As String
            sLabel = "_" & DataInfo(i).Text

            intT = CInt(DataInfo(i).Time)
            T1_List.Add(intT)   'To be stored in Coordinates Table T1 column
            T2_List.Add(intT)   'To be stored in Mesh Time Steps 2
            Dim Shape As String
            Shape = Integrate_Load_Excv(GroupID, i, False, 0)

            'Create Z Coordinate list for load or excavations
            Zc_List.Add(xDeclare.IntgInfo(0, 0).Z) 'Add at layer boundary
            ' Loads also add a depth one unit above their level, so the load level is bracketed by
            ' two mesh points.
            If DataInfo(i).Type = kgrp_Load Then
               Zc_List.Add(xDeclare.IntgInfo(0, 0).Z - 1) 'Extend full-load stress
            End If

            Select Case Shape
               Case "Rectangle", "Circle", "Entire Site"
               Case Else
                  Shape_Warning = True
            End Select

            ' When the value read into Add_XY is "Yes", the shape's defining points become plan
            ' points. Points, rectangles and circles add their reference point, lines and
            ' embankments add 2 points, triangles 3 and polygons 4.
            Select Case Shape
               Case "Point"
                  If Add_XY = "Yes" Then
                     Dim X As String = xDeclare.IntgInfo(0, 0).X.ToString("+0;-0")
                     Dim Y As String = xDeclare.IntgInfo(0, 0).Y.ToString("+0;-0")
                     Xc_List.Add("00002_" & X & "_" & Y & sLabel)
                  End If

               Case "Line"
                  If Add_XY = "Yes" Then
                     For K = 1 To 2
                        Dim X As String = xDeclare.IntgInfo(0, K).X.ToString("+0;-0")
                        Dim Y As String = xDeclare.IntgInfo(0, K).Y.ToString("+0;-0")
                        Xc_List.Add("00002_" & X & "_" & Y & sLabel)
                     Next K
                  End If

               Case "Rectangle"
                  If Add_XY = "Yes" Then
                     Dim X As String = xDeclare.IntgInfo(0, 0).X.ToString("+0;-0")
                     Dim Y As String = xDeclare.IntgInfo(0, 0).Y.ToString("+0;-0")
                     Xc_List.Add("00002_" & X & "_" & Y & sLabel)
                  End If

               Case "Triangle"
                  If Add_XY = "Yes" Then
                     For K = 1 To 3
                        Dim X As String = xDeclare.IntgInfo(0, K).X.ToString("+0;-0")
                        Dim Y As String = xDeclare.IntgInfo(0, K).Y.ToString("+0;-0")
                        Xc_List.Add("00002_" & X & "_" & Y & sLabel)
                     Next K
                  End If

               Case "Circle"
                  If Add_XY = "Yes" Then
                     Dim X As String = xDeclare.IntgInfo(0, 0).X.ToString("+0;-0")
                     Dim Y As String = xDeclare.IntgInfo(0, 0).Y.ToString("+0;-0")
                     Xc_List.Add("00002_" & X & "_" & Y & sLabel)
                  End If

               Case "Polygon"
                  If Add_XY = "Yes" Then
                     For K = 1 To 4
                        Dim X As String = xDeclare.IntgInfo(0, K).X.ToString("+0;-0")
                        Dim Y As String = xDeclare.IntgInfo(0, K).Y.ToString("+0;-0")
                        Xc_List.Add("00002_" & X & "_" & Y & sLabel)
                     Next K
                  End If

               Case "Embankment - Symmetrical", "Embankment - Half"
                  If Add_XY = "Yes" Then
                     For K = 1 To 2
                        Dim X As String = xDeclare.IntgInfo(0, K).X.ToString("+0;-0")
                        Dim Y As String = xDeclare.IntgInfo(0, K).Y.ToString("+0;-0")
                        Xc_List.Add("00002_" & X & "_" & Y & sLabel)
                     Next K
                  End If

               Case "Entire Site"
            End Select
         End If
      Next i

      '----------------------------------------------------------
      'Add the vertical drain installation time for horizontal drainage
      '----------------------------------------------------------
      Dim Tlaps As String = xDeclare.cVariables.Get_Base_Variable(143, 110, 0, 1)
      ' The drain installation time enters T2 once for each layer with horizontal or combined
      ' drainage. Repeated values are removed when the axis is loaded.
      Dim Tlaps_Time As Integer = xDeclare.cVariables.yPeriod_To_Numerical(Tlaps)
      For i = 1 To xDeclare.LayerInfo(0).Count
         If xDeclare.LayerInfo(i).Thickness > 0 Then  'Soil layer has a real thickness
            GroupID = xDeclare.LayerInfo(i).GroupID
            Drainage = xDeclare.cVariables.Get_Base_Variable(765, GroupID, 0, 1)
            Select Case Drainage
               Case "Horizontal only", "Combined" 'Horizontal drainage is included
                  T2_List.Add(Tlaps_Time)
            End Select
         End If
      Next i

      'Add the time limits of each layer
      For i = 1 To xDeclare.LayerInfo(0).Count
         If xDeclare.LayerInfo(i).Thickness > 0 Then
            GroupID = xDeclare.LayerInfo(i).GroupID
            Dim t_Start As Integer
            Dim t_Ref As Integer
            Dim t_Start_Ref As Integer
            ' Three time values of each layer go into T2. The second one added is the sum of the
            ' first two values read.
            t_Start = CInt(xDeclare.cVariables.Get_Base_Variable(755, GroupID, 0, 1))
            t_Ref = CInt(xDeclare.cVariables.Get_Base_Variable(757, GroupID, 0, 1))
            t_Start_Ref = t_Start + t_Ref
            Dim t_End As Integer = CInt(xDeclare.cVariables.Get_Base_Variable(758, GroupID, 0, 1))
            T2_List.Add(t_Start)
            T2_List.Add(t_Start_Ref)
            T2_List.Add(t_End)
         End If
      Next i

      'Determine the longest consolidation time of all layers
      Dim tv90 As Integer
      Dim th90 As Integer
      Dim N_init, N_max As Integer

      N_max = 0
      For i = 1 To xDeclare.LayerInfo(0).Count
         If xDeclare.LayerInfo(i).Thickness > 0 Then
            GroupID = xDeclare.LayerInfo(i).GroupID

            tv90 = CInt(xDeclare.cVariables.Get_Base_Variable(753, GroupID, 0, 1))
            th90 = CInt(xDeclare.cVariables.Get_Base_Variable(764, GroupID, 0, 1))
            Drainage = xDeclare.cVariables.Get_Base_Variable(765, GroupID, 0, 1)

            ' Each layer's consolidation times go into T2: the vertical time, the horizontal time,
            ' or both for combined drainage. Immediate drainage adds none.
            Select Case Drainage
               Case "Vertical only"
                  N_init = tv90
                  T2_List.Add(tv90)
               Case "Horizontal only"
                  N_init = th90
                  T2_List.Add(th90)
               Case "Combined"
                  N_init = tv90
                  If N_init > th90 Then N_init = th90
                  T2_List.Add(tv90)
                  T2_List.Add(th90)
               Case "Immediate"
                  N_init = 0
            End Select

            If N_max < N_init Then N_max = N_init
         End If
      Next i

      'Latest time of interest
      Dim Time_Max As Integer = 0
      For Each Item As Object In T1_List
         If CInt(Item) < 3650001 Then
            Dim Time_End As Integer = CInt(Item) + N_max
            If Time_Max < Time_End Then Time_Max = Time_End
         End If
      Next
      Time_Max = (Time_Max \ 365 + 1) * 365
      If Time_Max > 36500 Then Time_Max = 36500

      Dim i_new As Integer
      ' Day steps for the result time sequence, by index: 1 to 10 add 1, 11 to 20 add 2, 21 to 30
      ' add 5, 31 to 40 add 10, 41 to 46 add 30, 47 to 61 add 90, 62 adds 115, 63 to 72 add 182.5,
      ' 73 to 77 add 365 and 78 to 94 add 1825. Summed from an event, the offsets reach 10, 30,
      ' 80, 180, 360, 1710, 1825, 3650, 5475 and 36500 days.
      Dim Day_Steps(94) As Double
      For i_new = 1 To 94
         If i_new <= 10 Then
            'Add 1 day each
            Day_Steps(i_new) = 1
         ElseIf i_new > 10 And i_new <= 20 Then
            'Add 2 day each
            Day_Steps(i_new) = 2
         ElseIf i_new > 20 And i_new <= 30 Then
            'Add 5 day each
            Day_Steps(i_new) = 5
         ElseIf i_new > 30 And i_new <= 40 Then
            'Add 10 day each
            Day_Steps(i_new) = 10
         ElseIf i_new > 40 And i_new <= 46 Then
            'Add 30 day each
            Day_Steps(i_new) = 30
         ElseIf i_new > 46 And i_new <= 61 Then
            'Add 90 day each
            Day_Steps(i_new) = 90
         ElseIf i_new = 62 Then
            'Add 115 day
            Day_Steps(i_new) = 115
         ElseIf i_new > 62 And i_new <= 72 Then
            'Add 182.5 day each
            Day_Steps(i_new) = 182.5
         ElseIf i_new > 72 And i_new <= 77 Then
            'Add 365 day each
            Day_Steps(i_new) = 365
         Else
            'Add 1825 day each
            Day_Steps(i_new) = 1825
         End If
      Next

      'Combine T1_list with time dependent settlement intervals
      Dim Last_T, new_T, i_old, i_Step As Integer
      Dim Unique_T1_List As New ArrayList
      'Remove duplicate T value
      T1_List.Sort()
      Last_T = -1
      For Each temp_T As Object In T1_List
         new_T = CInt(temp_T)
         If new_T > Last_T Then Unique_T1_List.Add(new_T)
         Last_T = new_T
      Next

      'Combine T1_list with settlement intervals
      For i_old = 1 To Unique_T1_List.Count - 1
         Dim temp_time As Double = CDbl(Unique_T1_List.Item(i_old - 1))
         For i_Step = 0 To 94
            temp_time += Day_Steps(i_Step)
            If temp_time > CDbl(Unique_T1_List.Item(i_old)) Then Exit For
            If temp_time >= 36500 Then Exit For
            T2_List.Add(CInt(temp_time))
         Next i_Step
      Next i_old

      ' 36500 always closes the T2 axis, whatever events exist.
      T2_List.Add(36500)

      '----------------------------------------------------------
      'Check for Grid Data (If rectangular Grid)
      '----------------------------------------------------------
      GroupID = 401
      Dim DeltaX As Integer = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(906, GroupID, 0, 1)) * 1000)
      Dim DeltaY As Integer = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(907, GroupID, 0, 1)) * 1000)
      ' Regular grid points are made when either scaled step is at least 30; a direction with a
      ' smaller step gets one line at its lower bound. Bounds entered in reverse are swapped, and
      ' the last point in each direction is clamped to the upper bound. For example, X from 0 to
      ' 5000 with step 2000 gives 0, 2000, 4000 and 5000.
      If DeltaX >= 30 Or DeltaY >= 30 Then
         Dim X(2) As Integer
         Dim Y(2) As Integer
         X(1) = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(901, GroupID, 0, 1)) * 1000)
         X(2) = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(903, GroupID, 0, 1)) * 1000)
         Y(1) = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(902, GroupID, 0, 1)) * 1000)
         Y(2) = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(904, GroupID, 0, 1)) * 1000)
         If X(1) > X(2) Then
            X(0) = X(1)
            X(1) = X(2)
            X(2) = X(0)
         End If
         If Y(1) > Y(2) Then
            Y(0) = Y(1)
            Y(1) = Y(2)
            Y(2) = Y(0)
         End If
         Dim dX_grid, dy_grid As Integer
         Counter = 2
         dX_grid = X(1)
         Do
            Dim Exit_Loop1 As Boolean = False
            If dX_grid >= X(2) Then
               dX_grid = X(2)
               Exit_Loop1 = True
            End If
            Dim sX As String = dX_grid.ToString("+0;-0")

            dy_grid = Y(1)
            Do
               Dim Exit_Loop2 As Boolean = False
               If dy_grid >= Y(2) Then
                  dy_grid = Y(2)
                  Exit_Loop2 = True
               End If
               Dim sY As String = dy_grid.ToString("+0;-0")
               Counter += 1
               ' The counter starts at 3 and is padded to five digits, so grid points sort after
               ' individual and shape points.
               Dim Label As String = Format(Counter, "0000#")
               Xc_List.Add(Label & "_" & sX & "_" & sY & "_Mesh")
               dy_grid = dy_grid + DeltaY
               If DeltaY < 30 Then Exit_Loop2 = True
               If Exit_Loop2 = True Then Exit Do
            Loop

            dX_grid = dX_grid + DeltaX
            If DeltaX < 30 Then Exit_Loop1 = True
            If Exit_Loop1 = True Then Exit Do
         Loop
      End If

      nMeshs = Xc_List.Count
      'Check to make sure there's at least one X coordinate
      If nMeshs < 1 Then
         nMeshs = 1
         Xc_List.Add("00001_0_0_")
      End If

      ' MeshInfo is sized to the longest of the four lists, because every axis uses the same array
      ' independently.
      If nMeshs < Zc_List.Count Then nMeshs = Zc_List.Count
      If nMeshs < T1_List.Count Then nMeshs = T1_List.Count
      If nMeshs < T2_List.Count Then nMeshs = T2_List.Count

      ReDim MeshInfo(nMeshs)

      'Sort and Load X coordinates
      Dim j As Integer
      Dim Current As String = ""
      Dim Last As String = ""
      Xc_List.Sort()

      Dim arr() As String
      j = 0
      For Each Item As Object In Xc_List
         Current = CStr(Item)
         ' Only identical strings are skipped. The same X and Y from two sources, with a different
         ' prefix or label, remain two plan points.
         If Current <> Last Then
            j += 1
            arr = Current.Split("_"c)
            MeshInfo(j).X = CInt(arr(1))
            MeshInfo(j).Y = CInt(arr(2))
            MeshInfo(j).L = arr(3)
            Last = Current
         End If
      Next

      ' Element 0 holds the plan point count in both X and Y, and XYID_Count copies it.
      MeshInfo(0).X = j
      MeshInfo(0).Y = j
      XYID_Count = MeshInfo(0).X

      'Load Coordinates array
      ReDim xDeclare.Coord_X(j)
      ReDim xDeclare.Coord_Y(j)
      ReDim xDeclare.Coord_L(j)
      xDeclare.Coord_X(0) = j
      xDeclare.Coord_Y(0) = j
      For i = 1 To j
         xDeclare.Coord_X(i) = MeshInfo(i).X
         xDeclare.Coord_Y(i) = MeshInfo(i).Y
         xDeclare.Coord_L(i) = MeshInfo(i).L
      Next

      'Sort and Load Z coordinates
      Dim ResultLast, Result As Integer
      Dim kLayer_Z_Top As Integer  'Layer Top Position
      Zc_List.Sort()
      ResultLast = -999999999
      Result = 0
      j = 0

      For Each Item As Object In Zc_List
         Result = CInt(Item)
         ' Depths above 0 or below Z_Water are dropped, and repeated depths collapse into one
         ' after sorting.
         If Result <= Z_Water Then
            If Result <> ResultLast And Result >= 0 Then
               j = j + 1
               MeshInfo(j).Z = Result
               ResultLast = Result
            End If
         End If
      Next
      MeshInfo(0).Z = j

      'Load Coordinates array
      ReDim xDeclare.Coord_Z(j)
      xDeclare.Coord_Z(0) = j
      For i = 1 To j
         xDeclare.Coord_Z(i) = MeshInfo(i).Z
      Next

      'Link z-coordinate to layer number
      kLayer_Z_Top = 1
      ' Depths are ascending, so each layer search resumes at the last layer matched. A depth is
      ' assigned to the first positive-thickness layer whose bottom is at or below it. A
      ' layer-bottom depth therefore belongs to the layer above, and the point one unit below
      ' belongs to the next layer.
      For i = 1 To MeshInfo(0).Z
         For n = kLayer_Z_Top To xDeclare.LayerInfo(0).Count
            If xDeclare.LayerInfo(n).Thickness > 0 Then
               Z_Layer_Bot = CInt(xDeclare.LayerInfo(n).Depth_Bot * 100000)
               If MeshInfo(i).Z <= Z_Layer_Bot Then
                  MeshInfo(i).ZLID = xDeclare.LayerInfo(n).GroupID
                  kLayer_Z_Top = n 'increment for faster search
                  Exit For
               End If
            End If
         Next n
      Next i

      'Sort and Load T1 (time) coordinates for load or excavations
      T1_List.Sort()
      ResultLast = -999999999
      Result = 0
      j = 0

      ' T1 is not capped, so 3650001 always stays as its last value.
      For Each Item As Object In T1_List
         Result = CInt(Item)
         If Result <> ResultLast Then
            j = j + 1
            MeshInfo(j).T1 = Result
            ResultLast = Result
         End If
      Next
      MeshInfo(0).T1 = j

      'Load Coordinates array
      ReDim xDeclare.Coord_T1(j)
      xDeclare.Coord_T1(0) = j
      For i = 1 To j
         xDeclare.Coord_T1(i) = MeshInfo(i).T1
      Next i

      'Sort and Load T2 (time) analysis coordinates
      T2_List.Sort()
      ResultLast = -999999999
      Result = 0
      j = 0

      For Each Item As Object In T2_List
         Result = CInt(Item)
         ' Only T2 values up to 36500 are kept; larger layer time values are dropped.
         If Result <= 36500 Then
            If Result <> ResultLast Then
               j = j + 1
               MeshInfo(j).T2 = Result
               ResultLast = Result
            End If
         End If
      Next

      MeshInfo(0).T2 = j

      'Load Coordinates array
      ReDim xDeclare.Coord_T2(j)
      xDeclare.Coord_T2(0) = j
      For i = 1 To j
         xDeclare.Coord_T2(i) = MeshInfo(i).T2
      Next
   End Sub

   ''' <summary>
   ''' Writes every plan point to the coordinates table under its XY index and starts the first
   ''' progress phase. The progress maximum is one tick per plan point plus four per data entry,
   ''' plus a 1 percent margin.
   ''' </summary>
   Private Sub Build_Coordinates_Table()
      cAdmin.AppLog.Add("...Build_Coordinates_Table()")

      Dim i As Integer

      Dim nTotalTime As Integer
      nTotalTime = 1
      nTotalTime = nTotalTime * XYID_Count
      nTotalTime = nTotalTime + DataInfo(0).Count * 4
      nTotalTime = CInt(nTotalTime * 1.01)
      xDeclare.Progress(1).Process = "Initializing Analysis..."
      xDeclare.Progress(1).Count = 0
      xDeclare.Progress(1).Minimum = 0
      xDeclare.Progress(1).Maximum = nTotalTime
      frmProgress.Reset_Progress()

      'Store coordinate IDs in coordinate table
      For i = 1 To XYID_Count
         Cancel = frmProgress.Update_Progress(False)
         xDeclare.cUser_Results.Set_Data_To_tCoordinates(i, MeshInfo(i).X, MeshInfo(i).Y, MeshInfo(i).L)
      Next i

   End Sub

   ''' <summary>
   ''' For each enabled excavation and each T1 time at or after its start, marks every plan point
   ''' inside its outline with the excavation level at every mesh depth. Compute_Effective_Stresses
   ''' and Compute_Settlements later read this table.
   ''' </summary>
   Private Sub Build_Excavations_Table()
      cAdmin.AppLog.Add("...Build_Excavations_Table()")

      Dim Shape As String
      Dim iexcv, k, j, i As Integer
      Dim dT_Integration As Double

      xDeclare.Progress(1).Process = "Initializing Analysis..."

      For i = 1 To DataInfo(0).Count
         If DataInfo(i).Type = kgrp_Excv Then
            Cancel = frmProgress.Update_Progress(True)
            iexcv = DataInfo(i).GroupID
            dT_Integration = DataInfo(i).Time
            ' Integration without full stresses only refreshes IntgInfo with the excavation
            ' geometry. An empty result means the excavation is disabled and is skipped.
            Shape = Integrate_Load_Excv(iexcv, i, False, 0)
            If Shape <> "" Then
               'j is the T1 time coordinate
               For j = 1 To MeshInfo(0).T1
                  If MeshInfo(j).T1 >= dT_Integration Then
                     For k = 1 To XYID_Count
                        Dim tCoord(2) As Integer
                        tCoord = xDeclare.cUser_Results.Get_Data_From_tCoordinates(k)

                        Dim Inside As Boolean
                        Inside = False
                        ' nXY selects the inside test. 0 means the entire site. 2 is treated as a
                        ' circle with its centre at point 1 and its radius in point 2's X. Any
                        ' other value is treated as a polygon with that many vertices. A return of
                        ' 0 or more counts as inside.
                        Select Case xDeclare.IntgInfo(0, 0).nXY

                           Case 0 'Entire Site

                              Inside = True

                           Case 2

                              If xDeclare.cMath.Check_XY_Inside_Circle(tCoord(1), tCoord(2), xDeclare.IntgInfo(0, 1).X, xDeclare.IntgInfo(0, 1).Y, xDeclare.IntgInfo(0, 2).X) >= 0 Then Inside = True

                           Case Else
                              Dim k1 As Integer
                              k1 = xDeclare.IntgInfo(0, 0).nXY
                              Dim iX(k1) As Integer
                              Dim iY(k1) As Integer
                              Dim i1 As Integer
                              For i1 = 1 To k1
                                 iX(i1) = xDeclare.IntgInfo(0, i1).X
                                 iY(i1) = xDeclare.IntgInfo(0, i1).Y
                              Next
                              If xDeclare.cMath.Check_XY_Inside_Polygon(tCoord(1), tCoord(2), iX, iY) >= 0 Then Inside = True
                        End Select

                        If Inside = True Then
                           Dim iz As Integer
                           For iz = 1 To MeshInfo(0).Z
                              ' The excavation level is stored for every mesh depth of the point,
                              ' so readers can compare any depth with it.
                              xDeclare.cUser_Results.Set_Data_To_tExcavations(k, MeshInfo(iz).Z, MeshInfo(j).T1, xDeclare.IntgInfo(0, 0).Z)
                           Next iz
                        End If
                     Next k
                  End If
               Next
            End If
         End If
      Next i
   End Sub

   ''' <summary>
   ''' Compares each pair of enabled excavations once, reloading IntgInfo for each of the two shapes
   ''' before copying its vertices. The first positive result from Check_Shapes_Intersect ends the
   ''' search and asks the user. Only the Cancel answer makes the function return False.
   ''' </summary>
   Private Function Check_Excavations_Overlap() As Boolean
      cAdmin.AppLog.Add("...Check_Excavations_Overlap()")

      'Check if excavations intersect
      Dim Shape_Num As Integer = -1

      Check_Excavations_Overlap = True
      Dim nXY() As Integer
      Dim Shape_X(,), Shape_Y(,) As Integer
      Dim i, j As Integer

      For i = 1 To DataInfo(0).Count
         If DataInfo(i).Name = "frmExcv" Then
            For j = i + 1 To DataInfo(0).Count
               If DataInfo(j).Name = "frmExcv" Then
                  ' The arrays are resized for every pair, which clears any vertices left from the
                  ' previous pair.
                  ReDim Shape_X(2, 4), Shape_Y(2, 4)
                  ReDim nXY(2)
                  Dim K, k1 As Integer
                  For K = 1 To 2
                     Dim kk As Integer = i
                     If K = 2 Then kk = j
                     Call Integrate_Load_Excv(DataInfo(kk).GroupID, kk, False, 0)
                     nXY(K) = xDeclare.IntgInfo(0, 0).nXY
                     For k1 = 1 To xDeclare.IntgInfo(0, 0).nXY
                        Shape_X(K, k1) = xDeclare.IntgInfo(0, k1).X
                        Shape_Y(K, k1) = xDeclare.IntgInfo(0, k1).Y
                     Next
                  Next K

                  Shape_Num = xDeclare.cMath.Check_Shapes_Intersect(nXY, Shape_X, Shape_Y)
               End If

               ' Shape_Num keeps the latest pair's result, so both the inner and the outer exit
               ' stop at the first intersecting pair.
               If Shape_Num > 0 Then Exit For
            Next

         End If

         If Shape_Num > 0 Then Exit For
      Next

      'ABORT COMPUTATION IF EXCAVATION OVERLAP
      If Shape_Num > 0 Then
         Dim msg As String = ""
         msg &= "Two or more excavations overlap.  "
         msg &= "Do you want to continue with analysis?"
         Dim stResult As MsgBoxResult = MsgBox(msg, MsgBoxStyle.OkCancel, "Excavations Overlap")
         If stResult = MsgBoxResult.Cancel Then Check_Excavations_Overlap = False
      End If

   End Function

   ''' <summary>
   ''' Builds the overburden stress at each Z depth by adding each enabled layer's part: zero above
   ''' the layer top, the layer's full weight below its bottom, and a partial weight in between.
   ''' Each layer's part is stored as calc 100 under that layer. The sum is kept in Soil_Stress and
   ''' stored as calc 101 under group 120.
   ''' </summary>
   Private Sub Compute_Soil_Stresses()
      cAdmin.AppLog.Add("...Compute_Soil_Stresses()")
      xDeclare.Progress(1).Process = "Soil Layers Stresses..."

      Dim i, j, iz, GroupID As Integer
      Dim D1, D2, Thickness, Slope, Z, SigmaZ_Offset, SigmaZ_H, Z_Bot, dZ As Double
      Dim Z_Top As Double
      Dim Interpolate As Boolean

      ReDim Soil_Stress(MeshInfo(0).Z)

      ' Starts the GroupInfo list with the all-layer entry; each layer then appends its own entry.
      Update_GroupInfo_Array("All Layers", 120, 101, 0, 1)

      'Add soil layer load to total initial stress distribution array
      For j = 1 To DataInfo(0).Count
         If DataInfo(j).Type = kgrp_Layer Then
            Cancel = frmProgress.Update_Progress(True)
            GroupID = DataInfo(j).GroupID
            Thickness = CDbl(xDeclare.cVariables.Get_Base_Variable(203, GroupID, 0, 1))
            If Thickness >= 0 Then  'Soil layer has a real thickness
               ReDim xDeclare.CalculationInfo(1)
               xDeclare.CalculationInfo(1).GroupID = GroupID
               xDeclare.CalculationInfo(1).CalcID = 100
               xDeclare.CalculationInfo(1).MethodID = 123
               xDeclare.CalculationInfo(1).XYID = 0
               xDeclare.CalculationInfo(1).MeshT = 0
               Update_GroupInfo_Array(DataInfo(j).Text, GroupID, 100, 0, 1)

               Select Case xDeclare.cVariables.Get_Base_Variable(206, GroupID, 0, 1)
                  Case "Interpolate between top and bottom"
                     Interpolate = True
                  Case Else
                     Interpolate = False
               End Select

               If Interpolate = True Then
                  D1 = CDbl(xDeclare.cVariables.Get_Base_Variable(207, GroupID, 0, 1))          'Unit weight at top of layer
                  D2 = CDbl(xDeclare.cVariables.Get_Base_Variable(208, GroupID, 0, 1))          'Unit weight at bottom of layer
                  ' With interpolation the layer weight uses the average unit weight. For example,
                  ' 18 at the top and 20 at the bottom, thickness 2 and gravity 9.81 give 19 * 2 *
                  ' 9.81 = 372.78, and the slope is 1 per unit of depth.
                  SigmaZ_H = (D1 + D2) / 2 * Thickness * Gravity  'Layer loaded by average unit weight
                  Slope = (D2 - D1) / Thickness               'Slope of variation
               Else
                  D1 = CDbl(xDeclare.cVariables.Get_Base_Variable(207, GroupID, 0, 1))
                  SigmaZ_H = D1 * Thickness * Gravity 'Unit weight uniform throughout layer
                  Slope = 0
               End If

               Z_Top = CDbl(xDeclare.cVariables.Get_Base_Variable(204, GroupID, 0, 1))          'Depth of layer top
               Z_Bot = CDbl(xDeclare.cVariables.Get_Base_Variable(205, GroupID, 0, 1))         'Depth of layer bottom
               For iz = 1 To MeshInfo(0).Z
                  Z = MeshInfo(iz).Z / 100000
                  ' Example using the layer above with its top at 3, at depth 4: dZ is 1, the unit
                  ' weight there is 19, and the part added is (18 + 19) * 1 / 2 * 9.81 = 181.485.
                  ' A depth equal to the top gives 0. A uniform layer adds dZ / Thickness of its
                  ' full weight.
                  Select Case Z
                     Case Is <= Z_Top 'z_above_top
                        SigmaZ_Offset = 0
                     Case Is > Z_Bot   'z_below_bottom
                        SigmaZ_Offset = SigmaZ_H
                     Case Else   'Contained inside soil layer
                        dZ = Z - Z_Top
                        If Interpolate = True Then
                           D2 = D1 + dZ * Slope  'Unit weight at dZ depth
                           SigmaZ_Offset = (D1 + D2) * dZ / 2 * Gravity
                        Else
                           SigmaZ_Offset = dZ / Thickness * SigmaZ_H
                        End If
                  End Select

                  ' Zero parts are not stored, so readers must treat a missing row as zero.
                  If SigmaZ_Offset <> 0 Then
                     xDeclare.CalculationInfo(1).MeshZ = MeshInfo(iz).Z
                     xDeclare.CalculationInfo(1).Value = SigmaZ_Offset
                     xDeclare.cUser_Results.Set_Data_To_tResults(1)
                  End If

                  Soil_Stress(iz) += SigmaZ_Offset

               Next iz
            End If
         End If
      Next j

      'Load Soil Stress into a dataset
      ReDim xDeclare.CalculationInfo(1)
      xDeclare.CalculationInfo(1).GroupID = 120
      xDeclare.CalculationInfo(1).CalcID = 101
      xDeclare.CalculationInfo(1).MethodID = 123
      xDeclare.CalculationInfo(1).XYID = 0
      xDeclare.CalculationInfo(1).MeshT = 0

      For i = 1 To MeshInfo(0).Z
         If Soil_Stress(i) <> 0 Then
            xDeclare.CalculationInfo(1).MeshZ = MeshInfo(i).Z
            xDeclare.CalculationInfo(1).Value = Soil_Stress(i)
            xDeclare.cUser_Results.Set_Data_To_tResults(1)
         End If
      Next i
   End Sub

   ''' <summary>
   ''' Fills Pre_Consolidation_Factors for depths inside each enabled layer. With the ratio option,
   ''' row 0 varies linearly over the layer from the first value toward the second and row 1 is 0.
   ''' Otherwise row 0 is 1 and row 1 holds the additive value. Layers whose values would change
   ''' nothing get 1 and 0.
   ''' </summary>
   Private Sub Compute_Pre_Consolidation_Factors()
      cAdmin.AppLog.Add("...Compute_Pre_Consolidation_Factors()")
      xDeclare.Progress(1).Process = "Soil Layers Stresses..."

      Dim iz, GroupID, i As Integer
      Dim Z, Z_Top, Z_Bot As Double
      Dim PCF_Top, OCF_Top, PCF_Bot, OCF_Bot As Double
      Dim PCF_Rate, OCF_Rate As Double
      Dim Thickness As Double
      Dim Inclusion_flag, Use_OCF, Use_PreCF, Interpolate As Boolean

      ReDim Pre_Consolidation_Factors(1, MeshInfo(0).Z)

      For i = 1 To DataInfo(0).Count
         If DataInfo(i).Type = kgrp_Layer Then
            Cancel = frmProgress.Update_Progress(True)
            GroupID = DataInfo(i).GroupID
            Thickness = CDbl(xDeclare.cVariables.Get_Base_Variable(203, GroupID, 0, 1))
            If Thickness >= 0 Then  'Soil layer has a real thickness
               Inclusion_flag = False
               Dim PreC_selectFlag As String = xDeclare.cVariables.Get_Base_Variable(704, GroupID, 0, 1)
               ' Only the exact text "Use overconsolidation ratio, OCR" selects the multiplier;
               ' every other value selects the additive term.
               If PreC_selectFlag = "Use overconsolidation ratio, OCR" Then
                  Use_PreCF = True
                  Use_OCF = False
               Else
                  Use_PreCF = False
                  Use_OCF = True
               End If
               Select Case xDeclare.cVariables.Get_Base_Variable(206, GroupID, 0, 1)
                  Case "Interpolate between top and bottom"
                     Interpolate = True
                  Case Else
                     Interpolate = False
               End Select

               'Read input pre-consolidation/over-consolidation ratios
               If Use_PreCF = True Then
                  PCF_Top = CDbl(xDeclare.cVariables.Get_Base_Variable(705, GroupID, 0, 1))
                  If Interpolate = True Then
                     PCF_Bot = CDbl(xDeclare.cVariables.Get_Base_Variable(706, GroupID, 0, 1))
                     ' The rate is per unit of depth. For example, a first value of 2.0, a second
                     ' of 1.5 and thickness 5 give -0.1, so 2 below the top the factor is 1.8.
                     PCF_Rate = (PCF_Bot - PCF_Top) / Thickness
                  Else
                     PCF_Bot = PCF_Top
                     PCF_Rate = 0
                  End If
                  'Declare Inclusion_flag true if the pre-consolidation factor is larger than 1.
                  If PCF_Top > 1 Then Inclusion_flag = True
                  If PCF_Bot > 1 Then Inclusion_flag = True
               Else
                  PCF_Top = 1
                  PCF_Bot = 1
               End If
               If Use_OCF = True Then
                  OCF_Top = CDbl(xDeclare.cVariables.Get_Base_Variable(707, GroupID, 0, 1))
                  If Interpolate = True Then
                     OCF_Bot = CDbl(xDeclare.cVariables.Get_Base_Variable(708, GroupID, 0, 1))
                     OCF_Rate = (OCF_Bot - OCF_Top) / Thickness
                  Else
                     OCF_Bot = OCF_Top
                     OCF_Rate = 0
                  End If
                  'Turn on Inclusion flag if over-consolidation factor > 0
                  If OCF_Top > 0 Then Inclusion_flag = True
                  If OCF_Bot > 0 Then Inclusion_flag = True
               Else
                  OCF_Top = 0
                  OCF_Bot = 0
               End If

               Z_Top = CDbl(xDeclare.cVariables.Get_Base_Variable(204, GroupID, 0, 1))          'Depth of layer top
               Z_Bot = CDbl(xDeclare.cVariables.Get_Base_Variable(205, GroupID, 0, 1))         'Depth of layer bottom
               ' Moving a nonzero top down by one depth unit leaves the top depth itself to the
               ' layer above. This matches how ZLID assigns boundary depths.
               If Z_Top <> 0 Then Z_Top += 0.00001 'Add 10-mu to avoid Z = Z_Top conflict
               For iz = 1 To MeshInfo(0).Z
                  Z = MeshInfo(iz).Z / 100000
                  Select Case Z
                     Case Is < Z_Top 'z_above_top
                     Case Is > Z_Bot   'z_below_bottom
                        ' Depths are ascending, so the first depth below the bottom ends this
                        ' layer's scan.
                        Exit For
                     Case Else   'Contained inside soil layer
                        If Inclusion_flag = False Then
                           Pre_Consolidation_Factors(0, iz) = 1
                           Pre_Consolidation_Factors(1, iz) = 0
                        Else
                           'Get distance from the top of the layer
                           Dim dZ As Double = Z - Z_Top
                           If Use_PreCF = True Then
                              Pre_Consolidation_Factors(1, iz) = 0
                              Pre_Consolidation_Factors(0, iz) = dZ * PCF_Rate + PCF_Top
                           Else
                              Pre_Consolidation_Factors(0, iz) = 1
                              Pre_Consolidation_Factors(1, iz) = dZ * OCF_Rate + OCF_Top
                           End If
                        End If
                  End Select
               Next iz
            End If
         End If
      Next i
   End Sub

   ''' <summary>
   ''' Evaluates each enabled pore profile at every Z depth and stores the nonzero values as calc
   ''' 102 under the profile's GroupID. It then builds PoreT so that later steps know which profile
   ''' applies at each T1 time.
   ''' </summary>
   Private Sub Compute_Pore_Pressures()
      cAdmin.AppLog.Add("...Compute_Pore_Pressures()")
      xDeclare.Progress(1).Process = "Pore Pressures..."
      'Calculate pore pressure due to pore pressure forms for soil mesh points
      Dim GroupID, I1, iz, An As Integer
      Dim Phase As String
      Dim D1, D2, Slope, Z, pore As Double

      For An = 1 To DataInfo(0).Count
         If DataInfo(An).Type = kgrp_Pore Then
            Cancel = frmProgress.Update_Progress(True)
            Dim pore_stress(MeshInfo(0).Z) As Double

            GroupID = DataInfo(An).GroupID

            Phase = xDeclare.cVariables.Get_Base_Variable(507, GroupID, 0, 1)
            Select Case Phase
               ' Hydrostatic pressure is zero down to the water table, then the depth below it
               ' times water density times gravity. A water table at 2, depth 5, density 1 and
               ' gravity 9.81 give 29.43.
               Case "Hydrostatic" 'Hydrostatic condition
                  D1 = Water_Density
                  D2 = CDbl(xDeclare.cVariables.Get_Base_Variable(511, GroupID, 0, 1))
                  For iz = 1 To MeshInfo(0).Z
                     Z = MeshInfo(iz).Z / 100000
                     Select Case Z
                        Case Is <= D2  'Above water table
                           pore = 0
                        Case Is > D2
                           Slope = Z - D2
                           pore = Slope * D1 * Gravity
                     End Select
                     pore_stress(iz) = pore
                  Next
               ' Entered values are multiplied by water density and gravity. They are held
               ' constant above the first and below the last entry and interpolated linearly in
               ' between. For example, entries of 1 at 2 and 3 at 6 (9.81 and 29.43) give 9.81 + 2
               ' * 4.905 = 19.62 at depth 4. The bracket search expects entries in increasing
               ' depth.
               Case "Non-Hydrostatic"  'Non-Hydrostatic condition
                  Dim n, i As Integer
                  n = CInt(xDeclare.cVariables.Get_Base_Variable(516, GroupID, 0, 1))
                  Dim Store_Depths(n) As Double
                  Dim Store_PP(n) As Double
                  Dim Store_PP_Stress(n) As Double
                  For i = 1 To n
                     Store_Depths(i) = CDbl(xDeclare.cVariables.Get_Base_Variable(517, GroupID, i, 1))
                     Store_PP(i) = CDbl(xDeclare.cVariables.Get_Base_Variable(518, GroupID, i, 1))
                     Store_PP_Stress(i) = Store_PP(i) * Water_Density * Gravity
                  Next

                  For iz = 1 To MeshInfo(0).Z
                     Dim zz As Integer
                     Z = MeshInfo(iz).Z / 100000
                     Select Case Z
                        Case Is <= Store_Depths(1)  'z is above top depth
                           pore = Store_PP_Stress(1)
                        Case Is >= Store_Depths(n)   'z below last depth
                           pore = Store_PP_Stress(n)
                        Case Else   'somewhere inside
                           For zz = 1 To n - 1
                              ' At a repeated entry depth the first of the pair is used. The point
                              ' one unit deeper, added in Build_MeshInfo_Array, interpolates from
                              ' the second entry.
                              If Z = Store_Depths(zz) Then
                                 pore = Store_PP_Stress(zz)
                                 Exit For
                              End If

                              If Z > Store_Depths(zz) AndAlso Z < Store_Depths(zz + 1) Then
                                 Slope = Z - Store_Depths(zz)
                                 D2 = (Store_PP_Stress(zz + 1) - Store_PP_Stress(zz)) / (Store_Depths(zz + 1) - Store_Depths(zz))
                                 pore = Store_PP_Stress(zz) + Slope * D2
                                 Exit For
                              End If
                           Next zz
                     End Select

                     pore_stress(iz) = pore
                  Next
            End Select

            ReDim xDeclare.CalculationInfo(1)
            xDeclare.CalculationInfo(1).GroupID = GroupID
            xDeclare.CalculationInfo(1).CalcID = 102
            xDeclare.CalculationInfo(1).MethodID = 123
            xDeclare.CalculationInfo(1).XYID = 0
            For I1 = 1 To MeshInfo(0).Z
               If pore_stress(I1) <> 0 Then
                  xDeclare.CalculationInfo(1).MeshZ = MeshInfo(I1).Z
                  xDeclare.CalculationInfo(1).Value = pore_stress(I1)
                  xDeclare.cUser_Results.Set_Data_To_tResults(1)
               End If
            Next I1
         End If
      Next An

      ' For each T1 time, the profile with the latest start that is not after that time wins, and
      ' a tie keeps the earlier DataInfo entry. With profiles starting at 0 and 100, T1 50 picks
      ' the first while T1 100 and 3650001 pick the second. With no profile started, PoreT stays
      ' 0.
      ReDim PoreT(MeshInfo(0).T1)
      Dim Time, Time_old As Double
      Dim it, ip As Integer
      For it = 1 To MeshInfo(0).T1
         Time_old = 9999999
         For ip = 1 To DataInfo(0).Count
            If DataInfo(ip).Type = kgrp_Pore Then
               Time = MeshInfo(it).T1 - DataInfo(ip).Time
               If Time >= 0 And Time < Time_old Then
                  Time_old = Time
                  PoreT(it) = DataInfo(ip).GroupID
               End If
            End If
         Next ip
      Next it
   End Sub

   ''' <summary>
   ''' For each T1 time, recomputes every excavation already started by then with full integration.
   ''' The removed stress depends on the pore profile in force at that time. Nonzero values for each
   ''' method are stored as calc 104 keyed by XY, depth and that T1 time.
   ''' </summary>
   Private Sub Compute_Excavation_Stresses()
      cAdmin.AppLog.Add("...Compute_Excavation_Stresses()")

      'This function calculates stresses due to excavations
      Dim GroupID As Integer
      Dim Footprint As Boolean
      Dim Point(3) As Double
      Dim nE As Integer = 0
      Dim i, k As Integer

      For i = 1 To DataInfo(0).Count
         If DataInfo(i).Type = kgrp_Excv Then
            nE = nE + 1
         End If
      Next i

      Dim nI, nZ, nT, nTotalTime, nXE As Integer
      ' The progress maximum estimates the ticks per excavation, time, plan point, depth and
      ' method, plus a 1 percent margin; it only scales the bar.
      nI = M2 - M1 + 1
      nZ = MeshInfo(0).Z  'Number of Z mesh coordinates
      nT = MeshInfo(0).T1  'Number of Excv/Load T1 mesh coordinates
      nXE = nI
      nXE = nXE + 1
      nXE = nXE * nZ
      nXE = nXE + 1
      nXE = nXE * XYID_Count
      nXE = nXE + 1
      nXE = nXE * nE
      nXE = nXE * nT
      nTotalTime = CInt(nXE * 1.01)
      xDeclare.Progress(1).Process = "Integrating Excavations..."
      xDeclare.Progress(1).Count = 0
      xDeclare.Progress(1).Minimum = 0
      xDeclare.Progress(1).Maximum = nTotalTime
      frmProgress.Reset_Progress()

      For k = 1 To MeshInfo(0).T1
         For i = 1 To DataInfo(0).Count
            If DataInfo(i).Type = kgrp_Excv Then
               GroupID = DataInfo(i).GroupID
               Dim nLoadT As Integer
               nLoadT = CInt(DataInfo(i).Time)
               If nLoadT <= MeshInfo(k).T1 Then
                  'Function accepts ID and returns SHAPE
                  Dim Shape As String
                  ' Full integration receives the T1 index k, so Integrate_Load_Excv can read
                  ' PoreT(k) and Soil_Stress at the excavation level to set the unloading stress.
                  Shape = Integrate_Load_Excv(GroupID, i, True, k)
                  If Shape <> "" Then
                     Cancel = frmProgress.Update_Progress(False)
                     ReDim xDeclare.CalculationInfo(1)
                     xDeclare.CalculationInfo(1).MeshT = MeshInfo(k).T1
                     xDeclare.CalculationInfo(1).CalcID = 104
                     xDeclare.CalculationInfo(1).GroupID = DataInfo(i).GroupID
                     ' GroupInfo receives each excavation once, at the T1 time equal to its start,
                     ' with nLayer 0.
                     If nLoadT = MeshInfo(k).T1 Then
                        Update_GroupInfo_Array(DataInfo(i).Text, GroupID, 104, nLoadT, 0)
                     End If
                     Dim j, k2, zm As Integer
                     For j = 1 To XYID_Count
                        Dim s1 As String
                        s1 = "Integrating Excavation '" & DataInfo(i).Text & "' ("
                        s1 = s1 & "at X-Y " & j & " of " & XYID_Count & ") "
                        xDeclare.Progress(1).Process = s1
                        Cancel = frmProgress.Update_Progress(True)
                        Dim tCoord(2) As Integer
                        'Run query for each coordinate ID
                        tCoord = xDeclare.cUser_Results.Get_Data_From_tCoordinates(j)
                        xDeclare.CalculationInfo(1).XYID = j
                        Dim X As Integer = tCoord(1)
                        Dim Y As Integer = tCoord(2)

                        For k2 = 1 To MeshInfo(0).Z
                           Cancel = frmProgress.Update_Progress(False)
                           Dim zz As Integer = MeshInfo(k2).Z
                           xDeclare.CalculationInfo(1).MeshZ = zz
                           ' Point(1) and Point(2) hold the Boussinesq and Westergaard values and
                           ' Point(3) the 2:1 value. Passing k2 as iz marks the call as an
                           ' excavation in zCalc_Shape_Stress.
                           Point = zCalc_Shape_Stress(X, Y, zz, Footprint, k2)
                           For zm = M1 To M2
                              Cancel = frmProgress.Update_Progress(False)
                              If Point(zm) <> 0 Then
                                 xDeclare.CalculationInfo(1).MethodID = zm
                                 xDeclare.CalculationInfo(1).Value = Point(zm)
                                 xDeclare.cUser_Results.Set_Data_To_tResults(1)
                              End If
                           Next zm
                        Next k2
                     Next j
                  End If
               End If
            End If
         Next i
      Next k
   End Sub

   ''' <summary>
   ''' Integrates every enabled load once and stores its nonzero stresses as calc 103, with MeshT
   ''' set to the load's start time. Compute_Effective_Stresses then applies them to every later T1
   ''' time. Plan points inside a load's outline are recorded in the footprint table.
   ''' </summary>
   Private Sub Compute_Load_Stresses()
      cAdmin.AppLog.Add("...Compute_Load_Stresses()")

      'This function calculates stresses due to loads
      Dim GroupID As Integer
      Dim Footprint As Boolean
      Dim Point(3) As Double
      Dim nE As Integer = 0
      Dim i As Integer

      'Count number of loads
      For i = 1 To DataInfo(0).Count
         If DataInfo(i).Type = kgrp_Load Then
            nE = nE + 1
         End If
      Next i

      'Integrate Mesh Points
      Dim nI, nZ, nTotalTime, nXE As Integer
      nI = M2 - M1 + 1
      nZ = MeshInfo(0).Z 'Number of Z mesh coordinates
      nXE = nI
      nXE = ((nXE + 1) * nZ) + 1
      nXE = nXE * XYID_Count + 1
      nXE = nXE * nE
      nTotalTime = CInt(nXE * 1.01)
      xDeclare.Progress(1).Process = "Integrating Loads..."
      xDeclare.Progress(1).Count = 0
      xDeclare.Progress(1).Minimum = 0
      xDeclare.Progress(1).Maximum = nTotalTime
      frmProgress.Reset_Progress()

      For i = 1 To DataInfo(0).Count
         If DataInfo(i).Type = kgrp_Load Then
            Cancel = frmProgress.Update_Progress(False)
            GroupID = DataInfo(i).GroupID
            'Function accepts ID and returns SHAPE
            Dim Shape As String
            Shape = Integrate_Load_Excv(GroupID, i, True, 0)
            If Shape <> "" Then
               ReDim xDeclare.CalculationInfo(1)
               xDeclare.CalculationInfo(1).CalcID = 103
               xDeclare.CalculationInfo(1).GroupID = GroupID
               Dim nLoadT As Integer
               nLoadT = CInt(DataInfo(i).Time)
               xDeclare.CalculationInfo(1).MeshT = nLoadT
               Update_GroupInfo_Array(DataInfo(i).Text, GroupID, 103, nLoadT, 0)
               Dim j, k2, zm As Integer
               For j = 1 To XYID_Count
                  Dim s1 As String
                  s1 = "Integrating Load '" & DataInfo(i).Text & "' ("
                  s1 = s1 & "at X-Y " & j & " of " & XYID_Count & ") "
                  xDeclare.Progress(1).Process = s1
                  Cancel = frmProgress.Update_Progress(True)
                  Dim tCoord(2) As Integer
                  'Run query for each coordinate ID
                  tCoord = xDeclare.cUser_Results.Get_Data_From_tCoordinates(j)
                  xDeclare.CalculationInfo(1).XYID = j
                  Dim X As Integer = tCoord(1)
                  Dim Y As Integer = tCoord(2)
                  For k2 = 1 To MeshInfo(0).Z
                     Dim zz As Integer = MeshInfo(k2).Z
                     xDeclare.CalculationInfo(1).MeshZ = zz
                     Cancel = frmProgress.Update_Progress(False)
                     ' iz 0 marks a load, so points above the load level get zero stress.
                     Point = zCalc_Shape_Stress(X, Y, zz, Footprint, 0)

                     For zm = M1 To M2
                        Cancel = frmProgress.Update_Progress(False)
                        If Point(zm) <> 0 Then
                           xDeclare.CalculationInfo(1).MethodID = zm
                           xDeclare.CalculationInfo(1).Value = Point(zm)
                           xDeclare.cUser_Results.Set_Data_To_tResults(1)
                        End If
                     Next zm
                  Next k2

                  'Store the footprint of the load
                  If Footprint = True Then
                     xDeclare.cUser_Results.Set_Data_To_tFootprint(GroupID, j, Footprint)
                  End If
               Next j
            End If
         End If
      Next i
   End Sub

   ''' <summary>
   ''' For each plan point, depth and T1 time, combines the stored rows into total stress (calc
   ''' 200), pore pressure (201), effective stress (202) and, when higher than the effective stress,
   ''' preconsolidation stress (203). Get_Stresses_From_tResults fills xDeclare.ResultsInfo with all
   ''' rows for the point and depth, and the inner loops rescan them for every time.
   ''' </summary>
   Private Sub Compute_Effective_Stresses()
      cAdmin.AppLog.Add("...Compute_Effective_Stresses()")

      Dim i As Integer

      Dim nI As Integer = M2 - M1 + 1
      Dim nZ As Integer = MeshInfo(0).Z 'Number of Z mesh coordinates
      Dim nT As Integer = MeshInfo(0).T1  'Number of Excv/Load T1 mesh coordinates
      Dim nTotalTime As Integer = 0

      nTotalTime += nI * 3
      nTotalTime += 5
      nTotalTime *= nT
      nTotalTime += 1
      nTotalTime *= nZ
      nTotalTime += 1
      nTotalTime *= XYID_Count
      nTotalTime = CInt(nTotalTime * 1.01)
      xDeclare.Progress(1).Process = "Effective Stresses..."
      xDeclare.Progress(1).Count = 0
      xDeclare.Progress(1).Minimum = 0
      xDeclare.Progress(1).Maximum = nTotalTime
      frmProgress.Reset_Progress()

      Dim t, Z, k1, zm As Integer
      Dim nRows As Integer = 0
      Dim Effective_Stress(3) As Double
      Dim Pre_Cons_State(3) As Double
      Dim Row_GroupID, P, Row_T, Excv_Level As Integer
      Dim Below_Excv, In_Footprint As Boolean
      Dim pV(), pW(), Pore_Stress(), Load_Stress(), Excv_Stress(), Total_Stress() As Double

      ReDim xDeclare.CalculationInfo(1)
      For i = 1 To XYID_Count
         xDeclare.CalculationInfo(1).XYID = i
         Dim sText As String = "Effective Stresses "
         sText = sText & "(at X-Y " & i & " of " & XYID_Count & ") "
         xDeclare.Progress(1).Process = sText
         Cancel = frmProgress.Update_Progress(True)
         For Z = 1 To MeshInfo(0).Z
            Cancel = frmProgress.Update_Progress(False)
            xDeclare.CalculationInfo(1).GroupID = MeshInfo(Z).ZLID
            xDeclare.CalculationInfo(1).MeshZ = MeshInfo(Z).Z
            'Get length of array
            nRows = xDeclare.cUser_Results.Get_Stresses_From_tResults(i, MeshInfo(Z).Z)
            ' Pre_Cons carries each method's preconsolidation stress from one T1 time to the next
            ' at this depth. It starts over at every depth.
            Dim Pre_Cons() As Double = {0, 0, 0, 0}

            For t = 1 To MeshInfo(0).T1
               Cancel = frmProgress.Update_Progress(False)
               xDeclare.CalculationInfo(1).MeshT = MeshInfo(t).T1
               Below_Excv = False
               ' Excv_Level is the excavation level in force at this point and time; a value of 0 or
               ' less means no excavation.
               Excv_Level = xDeclare.cUser_Results.Get_Data_From_tExcavations(i, MeshInfo(Z).Z, MeshInfo(t).T1)

               'Check if point is below an excavation
               If Excv_Level > 0 Then Below_Excv = True

               ReDim Total_Stress(3)
               xDeclare.CalculationInfo(1).CalcID = 200
               ReDim pV(0), Pore_Stress(0)
               ReDim Load_Stress(3), Excv_Stress(3)
               Cancel = frmProgress.Update_Progress(False)

               'DETERMINE TOTAL STRESS AT ELEMENT: STRESS FROM LOADS AND PORE PRESSURES
               For k1 = 1 To nRows
                  P = xDeclare.ResultsInfo(k1).MethodID 'Method of analysis
                  Row_T = xDeclare.ResultsInfo(k1).MeshT
                  Row_GroupID = xDeclare.ResultsInfo(k1).GroupID

                  Select Case xDeclare.ResultsInfo(k1).CalcID
                     ' Soil stress at or above the excavation level is removed.
                     Case 101 'Soil stress
                        pV(0) = xDeclare.ResultsInfo(k1).Value
                        If MeshInfo(Z).Z <= Excv_Level Then
                           pV(0) = 0
                        End If

                     ' A load counts from its start time onward. Under an excavation it counts
                     ' only below the excavation level, or at that level when the plan point lies
                     ' in the load's footprint.
                     Case 103 'Load
                        If MeshInfo(t).T1 >= Row_T Then
                           If Below_Excv = False Then
                              Load_Stress(P) += xDeclare.ResultsInfo(k1).Value
                           Else
                              If MeshInfo(Z).Z >= Excv_Level Then
                                 If MeshInfo(Z).Z = Excv_Level Then
                                    'Soil interface with footprint element
                                    In_Footprint = xDeclare.cUser_Results.Get_Data_From_tFootprint(Row_GroupID, i)
                                    If In_Footprint = True Then Load_Stress(P) += xDeclare.ResultsInfo(k1).Value
                                 Else
                                    'Soil below the footprint level
                                    Load_Stress(P) += xDeclare.ResultsInfo(k1).Value
                                 End If
                              End If
                           End If
                        End If

                     ' Excavation stresses are stored per T1 time, so only the rows of the current
                     ' time are added. At or above the excavation level the sum is cleared.
                     Case 104 'Excavation
                        If MeshInfo(t).T1 = Row_T Then
                           Excv_Stress(P) += xDeclare.ResultsInfo(k1).Value
                           If MeshInfo(Z).Z <= Excv_Level Then Excv_Stress(P) = 0
                        End If

                  End Select

               Next k1
               Cancel = frmProgress.Update_Progress(False)

               ' The depth passed to the pore lookup is the point's own depth only when it lies at
               ' or above an excavation level; otherwise 0 is passed.
               If Excv_Level <= 0 Then
                  Pore_Stress(0) = xDeclare.cUser_Results.Get_Pore_From_tResults(PoreT(t), 0)
               Else
                  If MeshInfo(Z).Z <= Excv_Level Then
                     Pore_Stress(0) = xDeclare.cUser_Results.Get_Pore_From_tResults(PoreT(t), MeshInfo(Z).Z)
                  Else
                     Pore_Stress(0) = xDeclare.cUser_Results.Get_Pore_From_tResults(PoreT(t), 0)
                  End If
               End If
               For zm = M1 To M2
                  Cancel = frmProgress.Update_Progress(False)
                  ' Total stress per method is soil plus pore plus load plus excavation stress.
                  ' For example, soil 100, pore 0, load 20 and excavation -30 give 90.
                  Total_Stress(zm) = pV(0) + Pore_Stress(0) + Load_Stress(zm) + Excv_Stress(zm)
                  If Total_Stress(zm) <> 0 Then
                     xDeclare.CalculationInfo(1).MethodID = zm
                     xDeclare.CalculationInfo(1).Value = Total_Stress(zm)
                     xDeclare.cUser_Results.Set_Data_To_tResults(1)
                  End If
               Next zm

               Cancel = frmProgress.Update_Progress(False)
               ReDim pW(0)

               xDeclare.CalculationInfo(1).CalcID = 201
               xDeclare.CalculationInfo(1).MethodID = 123

               'Extract pore pressure per layer (with GroupID)
               For k1 = 1 To nRows
                  If xDeclare.ResultsInfo(k1).CalcID = 102 Then
                     If xDeclare.ResultsInfo(k1).GroupID = PoreT(t) Then
                        pW(0) = xDeclare.ResultsInfo(k1).Value
                     End If
                  End If
               Next k1
               Cancel = frmProgress.Update_Progress(False)

               If pW(0) <> 0 Then
                  xDeclare.CalculationInfo(1).Value = pW(0)
                  xDeclare.cUser_Results.Set_Data_To_tResults(1)
               End If

               xDeclare.CalculationInfo(1).CalcID = 202

               For zm = M1 To M2
                  Cancel = frmProgress.Update_Progress(False)
                  ' For example, a total of 90 with a pore value of 29.43 gives an effective
                  ' stress of 60.57.
                  Effective_Stress(zm) = Total_Stress(zm) - pW(0)  'Effective stress

                  If Effective_Stress(zm) <> 0 Then
                     xDeclare.CalculationInfo(1).MethodID = zm
                     xDeclare.CalculationInfo(1).Value = Effective_Stress(zm)
                     xDeclare.cUser_Results.Set_Data_To_tResults(1)
                  End If

               Next zm

               xDeclare.CalculationInfo(1).CalcID = 203

               For zm = M1 To M2
                  Cancel = frmProgress.Update_Progress(False)
                  xDeclare.CalculationInfo(1).MethodID = zm
                  ' At the first T1 time, preconsolidation is effective stress times the
                  ' multiplier plus the additive term. Effective 60 gives 90 with a multiplier of
                  ' 1.5, or 80 with an additive 20. At later times the previous value is carried
                  ' forward and raised to the current effective stress when that is larger, so it
                  ' keeps the highest value reached.
                  If t = 1 Then
                     'Pre-consolidation stress as effective stress multiplied by Pre_Consolidation_Factor
                     Pre_Cons_State(zm) = Effective_Stress(zm) * Pre_Consolidation_Factors(0, Z) + Pre_Consolidation_Factors(1, Z)
                  Else
                     Pre_Cons_State(zm) = Pre_Cons(zm)

                     'Pre-consolidation stress is never lower than the effective stress
                     If Pre_Cons_State(zm) < Effective_Stress(zm) Then Pre_Cons_State(zm) = Effective_Stress(zm)

                  End If

                  Pre_Cons(zm) = Pre_Cons_State(zm)

                  ' Stored only when above the effective stress. Compute_Settlements replaces a
                  ' missing 203 row by the starting effective stress.
                  If Pre_Cons_State(zm) > Effective_Stress(zm) Then
                     xDeclare.CalculationInfo(1).MethodID = zm
                     xDeclare.CalculationInfo(1).Value = Pre_Cons_State(zm)
                     xDeclare.cUser_Results.Set_Data_To_tResults(1)
                  End If

               Next zm

            Next t
         Next Z
      Next i

   End Sub

   ''' <summary>
   ''' For each plan point, walks the T1 intervals and, within each interval, the depth elements
   ''' from the bottom up. For each element it asks cSettlement for the settlement components under
   ''' the effective stresses at the start and end of the interval. Components are stored as calc
   ''' 301 to 304, the sum from the bottom as 305, and layer sums at layer tops as 313 to 315.
   ''' Totals over all time are stored under MeshT 3650001 as 306 and 308 to 311.
   ''' </summary>
   Private Sub Compute_Settlements()
      cAdmin.AppLog.Add("...Compute_Settlements()")

      Dim nL, nI, nZ, nT, nTotalTime As Integer
      Dim i As Integer
      nL = xDeclare.LayerInfo(0).Count
      nI = M2 - M1 + 1
      nZ = MeshInfo(0).Z  'Number of Z mesh coordinates
      nT = MeshInfo(0).T1 - 1 'Number of Excv/Load T1 mesh coordinates except for the first one
      nTotalTime = 1
      nTotalTime += nI * nZ * 7
      nTotalTime += nZ
      nTotalTime += nI * nL * 3
      nTotalTime *= nT
      nTotalTime += nZ
      nTotalTime += nI * nZ * 5
      nTotalTime *= XYID_Count
      nTotalTime = CInt(nTotalTime * 1.01)
      xDeclare.Progress(1).Process = "Settlement..."
      xDeclare.Progress(1).Count = 0
      xDeclare.Progress(1).Minimum = 0
      xDeclare.Progress(1).Maximum = nTotalTime
      frmProgress.Reset_Progress()

      Dim Limit_Ss As Boolean = True
      ' When this setting is "No", the third component is not capped by the second component
      ' accumulated at the same element.
      If xDeclare.cVariables.Get_Base_Variable(132, 110, 0, 1) = "No" Then Limit_Ss = False

      Dim nRows As Integer = 0

      ReDim xDeclare.CalculationInfo(1) 'Clear storage array

      Dim t, Z, Z1, k1, p, B, nMZ As Integer
      Dim dz, the_Layer, Z1_Avg, Depth, Method, Row_T, CalcID As Integer
      Dim STH, SP, SP1, z_max As Double
      Dim myS() As Double

      For i = 1 To XYID_Count
         Dim s1 As String
         s1 = "Settlement "
         s1 = s1 & "(at X-Y " & i & " of " & XYID_Count & ") "
         xDeclare.Progress(1).Process = s1
         Cancel = frmProgress.Update_Progress(True)
         xDeclare.CalculationInfo(1).XYID = i
         nMZ = MeshInfo(0).Z
         ' temp_Set, Settlement and Settlement_Total accumulate over all intervals for the current
         ' plan point only, because they are declared again for every point.
         Dim temp_Set(3, nMZ) As Double
         Dim Settlement(3, 4, nMZ) As Double
         Dim Settlement_Total(3, nMZ) As Double

         ' Interval t runs from T1(t-1) to T1(t), so the first T1 value serves only as a start
         ' time.
         For t = 2 To MeshInfo(0).T1
            xDeclare.CalculationInfo(1).MeshT = MeshInfo(t).T1
            Dim sigZt_lL(3, nMZ), sigZt_L(3, nMZ), sigmaZ_o(3, nMZ) As Double
            'Extract effective stresses for each mesh point at the previous and current time
            For Z = 1 To MeshInfo(0).Z
               Cancel = frmProgress.Update_Progress(False)

               ' Rows at the earlier time give the starting effective stress (202) and the
               ' preconsolidation stress (203). 202 rows at the later time give the end stress.
               ' Missing rows leave 0.
               nRows = xDeclare.cUser_Results.Get_Effective_Stresses_From_tResults(i, MeshInfo(t - 1).T1, MeshInfo(t).T1, MeshInfo(Z).Z)
               For k1 = 1 To nRows
                  Method = xDeclare.ResultsInfo(k1).MethodID
                  Row_T = xDeclare.ResultsInfo(k1).MeshT
                  CalcID = xDeclare.ResultsInfo(k1).CalcID

                  If Row_T = MeshInfo(t - 1).T1 Then
                     If CalcID = 202 Then sigZt_lL(Method, Z) = xDeclare.ResultsInfo(k1).Value
                     If CalcID = 203 Then sigmaZ_o(Method, Z) = xDeclare.ResultsInfo(k1).Value
                  ElseIf CalcID = 202 Then
                     sigZt_L(Method, Z) = xDeclare.ResultsInfo(k1).Value
                  End If
               Next k1
            Next Z

            Dim Settlement_Z(3, nMZ) As Double
            Dim Layer_Set(3, 3) As Double

            xDeclare.cSettlement.Initialize_Layer_Parameters()

            ' Elements are pairs of adjacent depths Z and Z+1, handled from the deepest upward.
            ' This lets Settlement_Z add each element to the settlement of everything below it.
            For Z = MeshInfo(0).Z - 1 To 1 Step -1

               Z1 = Z + 1
               xDeclare.CalculationInfo(1).GroupID = MeshInfo(Z).ZLID
               dz = MeshInfo(Z1).Z - MeshInfo(Z).Z
               the_Layer = MeshInfo(Z).ZLID

               For p = M1 To M2
                  xDeclare.CalculationInfo(1).MethodID = p
                  Cancel = frmProgress.Update_Progress(False)
                  Z1_Avg = (MeshInfo(Z).Z + MeshInfo(Z1).Z) \ 2
                  ' Stresses are averaged over the element's two depths. A one-unit element, such
                  ' as the pair below each layer bottom, gets zero stresses. Preconsolidation
                  ' below the starting effective stress is first raised to it, which also covers
                  ' depths that have no 203 row.
                  If dz > 1 Then
                     STH = (sigZt_lL(p, Z) + sigZt_lL(p, Z1)) / 2
                     SP1 = (sigZt_L(p, Z) + sigZt_L(p, Z1)) / 2
                     If sigmaZ_o(p, Z) < sigZt_lL(p, Z) Then sigmaZ_o(p, Z) = sigZt_lL(p, Z)
                     If sigmaZ_o(p, Z1) < sigZt_lL(p, Z1) Then sigmaZ_o(p, Z1) = sigZt_lL(p, Z1)
                     SP = (sigmaZ_o(p, Z) + sigmaZ_o(p, Z1)) / 2
                  Else
                     STH = 0
                     SP1 = 0
                     SP = 0
                  End If

                  ' When the excavation level at this time reaches the element's lower depth, the
                  ' element has been removed and gets zero stresses.
                  Depth = xDeclare.cUser_Results.Get_Data_From_tExcavations(i, MeshInfo(Z1).Z, MeshInfo(t).T1)

                  If MeshInfo(Z1).Z <= Depth Then
                     'Element removed by excavation
                     STH = 0
                     SP1 = 0
                     SP = 0
                  End If

                  Cancel = frmProgress.Update_Progress(False)
                  z_max = Z1_Avg / 100000
                  ' The depth passed is the element midpoint in input units; depths 200000 and
                  ' 300000 give 2.5. The element thickness dz stays in mesh units. myS(1) to
                  ' myS(3) are the returned components.
                  myS = xDeclare.cSettlement.Calc_All_Settlements(the_Layer, z_max, STH, SP, SP1, dz, MeshInfo(t).T1)

                  ' With the cap on, the third component never exceeds the second component
                  ' accumulated at this element over all intervals so far, and is never negative.
                  ' For example, an accumulated 0.02 clips a third component of 0.03 to 0.02.
                  If Limit_Ss = True Then
                     temp_Set(p, Z) += myS(2)
                     If myS(3) > temp_Set(p, Z) Then myS(3) = temp_Set(p, Z)
                     If myS(3) < 0 Then myS(3) = 0
                  End If

                  myS(4) = myS(1) + myS(2) + myS(3)

                  xDeclare.CalculationInfo(1).MeshZ = MeshInfo(Z).Z

                  For B = 1 To 4

                     Cancel = frmProgress.Update_Progress(False)

                     If myS(B) <> 0 Then
                        xDeclare.CalculationInfo(1).CalcID = 300 + B
                        xDeclare.CalculationInfo(1).Value = myS(B)
                        xDeclare.cUser_Results.Set_Data_To_tResults(1)
                     End If

                  Next B

                  ' Settlement_Z at depth Z is the sum of myS(4) for this element and every
                  ' element below it in this interval. The deepest index stays 0.
                  Settlement_Z(p, Z) = Settlement_Z(p, Z + 1) + myS(4)

                  Cancel = frmProgress.Update_Progress(False)
                  'Total settlement at this mesh point
                  If Settlement_Z(p, Z) <> 0 Then
                     xDeclare.CalculationInfo(1).CalcID = 305
                     xDeclare.CalculationInfo(1).Value = Settlement_Z(p, Z)
                     xDeclare.cUser_Results.Set_Data_To_tResults(1)
                  End If

                  For B = 1 To 4
                     Settlement(p, B, Z) += myS(B)
                  Next B

                  Settlement_Total(p, Z) += Settlement_Z(p, Z)

                  For B = 1 To 3
                     Layer_Set(p, B) += myS(B)
                  Next B

                  'Store layer settlement at the layer boundary
                  If MeshInfo(Z).ZLID <> MeshInfo(Z - 1).ZLID Then

                     xDeclare.CalculationInfo(1).MeshZ = 0

                     For B = 1 To 3

                        Cancel = frmProgress.Update_Progress(False)
                        If Layer_Set(p, B) <> 0 Then
                           xDeclare.CalculationInfo(1).CalcID = 312 + B
                           xDeclare.CalculationInfo(1).Value = Layer_Set(p, B)
                           xDeclare.cUser_Results.Set_Data_To_tResults(1)
                        End If
                        Layer_Set(p, B) = 0
                     Next B

                  End If

               Next p

            Next Z

         Next t

         'Remove settlement of elements taken out by excavations
         For Z = MeshInfo(0).Z - 1 To 1 Step -1
            Cancel = frmProgress.Update_Progress(False)
            Z1 = Z + 1
            ' With the final time key 3650001, elements whose lower depth is at or above the
            ' excavation level lose their components and take the total of the element below them.
            Depth = xDeclare.cUser_Results.Get_Data_From_tExcavations(i, MeshInfo(Z).Z, 3650001)
            If MeshInfo(Z1).Z <= Depth Then
               For p = M1 To M2
                  For B = 1 To 4
                     Settlement(p, B, Z) = 0
                  Next B
                  Settlement_Total(p, Z) = Settlement_Total(p, Z1)
               Next p

            End If

         Next

         xDeclare.CalculationInfo(1).MeshT = 3650001

         ' Total_All adds each component from the bottom up, so the value stored at a depth is the
         ' sum over that element and all elements below it.
         Dim Total_All(3, 3) As Double

         For Z = MeshInfo(0).Z - 1 To 1 Step -1
            xDeclare.CalculationInfo(1).GroupID = MeshInfo(Z).ZLID
            xDeclare.CalculationInfo(1).MeshZ = MeshInfo(Z).Z

            For p = M1 To M2
               xDeclare.CalculationInfo(1).MethodID = p
               Cancel = frmProgress.Update_Progress(False)
               If Settlement(p, 4, Z) <> 0 Then
                  xDeclare.CalculationInfo(1).CalcID = 306
                  xDeclare.CalculationInfo(1).Value = Settlement(p, 4, Z)
                  xDeclare.cUser_Results.Set_Data_To_tResults(1)
               End If
               For B = 1 To 3

                  Cancel = frmProgress.Update_Progress(False)
                  Total_All(p, B) += Settlement(p, B, Z)
                  If Total_All(p, B) <> 0 Then
                     xDeclare.CalculationInfo(1).CalcID = 307 + B
                     xDeclare.CalculationInfo(1).Value = Total_All(p, B)
                     xDeclare.cUser_Results.Set_Data_To_tResults(1)
                  End If

               Next B
               Cancel = frmProgress.Update_Progress(False)
               If Settlement_Total(p, Z) <> 0 Then
                  xDeclare.CalculationInfo(1).CalcID = 311
                  xDeclare.CalculationInfo(1).Value = Settlement_Total(p, Z)
                  xDeclare.cUser_Results.Set_Data_To_tResults(1)
               End If

            Next p

         Next Z

      Next i

   End Sub

   ''' <summary>
   ''' For each plan point, totals each layer's interval sums (313, 314 and 315) over all times. It
   ''' stores the totals as 318, 319 and 320 under MeshT 3650001. Compute_Time_Related_Settlement
   ''' reads the 320 total as the final creep amount of each layer.
   ''' </summary>
   Private Sub Compute_Layer_Compression()
      'Calculate and save compression individually per layer

      Dim nL, nI, nTotalTime As Integer
      nL = xDeclare.LayerInfo(0).Count
      Dim Layer_Thickness(nL) As Integer
      nI = M2 - M1 + 1

      nTotalTime = 1
      nTotalTime = nTotalTime + nL
      nTotalTime = nTotalTime + nL
      nTotalTime = nTotalTime + nL
      nTotalTime = nTotalTime + nI * 3 * (nL + 1)
      nTotalTime = nTotalTime * XYID_Count
      nTotalTime = CInt(nTotalTime * 1.01)
      xDeclare.Progress(1).Process = "Layer Compression..."
      xDeclare.Progress(1).Count = 0
      xDeclare.Progress(1).Minimum = 0
      xDeclare.Progress(1).Maximum = nTotalTime
      frmProgress.Reset_Progress()

      ReDim xDeclare.CalculationInfo(1)
      xDeclare.CalculationInfo(1).MeshZ = 0

      Dim i, j1, n, tm, Pro, x As Integer

      For i = 1 To XYID_Count

         Dim sText As String = "Layer Compression "
         sText = sText & "(at X-Y " & i & " of " & XYID_Count & ") "
         xDeclare.Progress(1).Process = sText
         Cancel = frmProgress.Update_Progress(True)
         xDeclare.CalculationInfo(1).XYID = i

         Dim Consolidation(3, nL, 3) As Double

         For j1 = 1 To xDeclare.LayerInfo(0).Count
            Cancel = frmProgress.Update_Progress(False)
            Layer_Thickness(j1) = CInt(xDeclare.LayerInfo(j1).Thickness * 100000)
            If Layer_Thickness(j1) > 0 Then
               n = xDeclare.LayerInfo(j1).GroupID
               Dim ms1 As Integer
               ' This call passes -1 as the time argument, while the time step passes a T1 value.
               ' Every returned nonzero row is added to its method's slot.
               ms1 = xDeclare.cUser_Results.Get_Layer_Compression_From_tResults(i, 313, n, -1)
               For tm = 1 To ms1
                  If xDeclare.ResultsInfo(tm).Value <> 0 Then
                     Pro = xDeclare.ResultsInfo(tm).MethodID
                     Consolidation(1, j1, Pro) += xDeclare.ResultsInfo(tm).Value
                  End If
               Next

            End If

         Next j1

         For j1 = 1 To xDeclare.LayerInfo(0).Count
            Cancel = frmProgress.Update_Progress(False)
            Layer_Thickness(j1) = CInt(xDeclare.LayerInfo(j1).Thickness * 100000)
            If Layer_Thickness(j1) > 0 Then
               n = xDeclare.LayerInfo(j1).GroupID
               Dim ms2 As Integer
               ms2 = xDeclare.cUser_Results.Get_Layer_Compression_From_tResults(i, 314, n, -1)
               For tm = 1 To ms2
                  If xDeclare.ResultsInfo(tm).Value <> 0 Then
                     Pro = xDeclare.ResultsInfo(tm).MethodID
                     Consolidation(2, j1, Pro) += xDeclare.ResultsInfo(tm).Value
                  End If
               Next
            End If
         Next j1


         For j1 = 1 To xDeclare.LayerInfo(0).Count
            Cancel = frmProgress.Update_Progress(False)
            Layer_Thickness(j1) = CInt(xDeclare.LayerInfo(j1).Thickness * 100000)
            If Layer_Thickness(j1) > 0 Then
               n = xDeclare.LayerInfo(j1).GroupID

               Dim ms3 As Integer
               ms3 = xDeclare.cUser_Results.Get_Layer_Compression_From_tResults(i, 315, n, -1)

               For tm = 1 To ms3
                  If xDeclare.ResultsInfo(tm).Value <> 0 Then
                     Pro = xDeclare.ResultsInfo(tm).MethodID
                     Consolidation(3, j1, Pro) += xDeclare.ResultsInfo(tm).Value
                  End If
               Next
            End If
         Next j1

         xDeclare.CalculationInfo(1).MeshT = 3650001

         'Total compression per layer and type
         For x = 0 To xDeclare.LayerInfo(0).Count
            xDeclare.CalculationInfo(1).GroupID = xDeclare.LayerInfo(x).GroupID
            For Pro = M1 To M2
               xDeclare.CalculationInfo(1).MethodID = Pro
               For tm = 1 To 3
                  Cancel = frmProgress.Update_Progress(False)
                  xDeclare.CalculationInfo(1).CalcID = 317 + tm
                  If Consolidation(tm, x, Pro) <> 0 Then
                     xDeclare.CalculationInfo(1).Value = Consolidation(tm, x, Pro)
                     xDeclare.cUser_Results.Set_Data_To_tResults(1)
                  End If

               Next

            Next Pro
         Next x
      Next
   End Sub

   ''' <summary>
   ''' Spreads each layer's settlement over the T2 times. Immediate amounts appear in full from the
   ''' T1 time they were computed for. Consolidation amounts grow with the degree of consolidation
   ''' reached since that time. Creep follows the logarithm of time, scaled to the final creep
   ''' amount. Results for each layer, and for index 0 as the sum of all layers, are stored as 321
   ''' to 325 with MeshZ 0.
   ''' </summary>
   Private Sub Compute_Time_Related_Settlement()
      cAdmin.AppLog.Add("...Compute_Time_Related_Settlement()")

      Dim nL As Integer = xDeclare.LayerInfo(0).Count
      Dim nI, nTotalTime As Integer
      Dim Layer_Thickness(nL) As Integer
      Dim One_Plus_e(nL) As Double
      Dim C_Alpha(nL) As Double
      Dim t_Start(nL) As Integer
      Dim t_Ref(nL) As Integer
      Dim t_End(nL) As Integer
      Dim Drain_Path_Sq(nL) As Double
      Dim Cv(nL) As Double
      Dim Cv_Factor(nL) As Double
      Dim Ch(nL) As Double
      Dim Ch_Factor(nL) As Double
      Dim Drainage(nL) As String

      nI = M2 - M1 + 1
      nTotalTime = 1
      nTotalTime = nTotalTime + nL
      nTotalTime = nTotalTime + nI * MeshInfo(0).T2 * (nL + 1)
      nTotalTime = nTotalTime + nL
      nTotalTime = nTotalTime + nI * MeshInfo(0).T2 * (nL + 1)
      nTotalTime = nTotalTime + nL
      nTotalTime = nTotalTime + nI * MeshInfo(0).T2 * (nL + 1)
      nTotalTime = nTotalTime + nI * MeshInfo(0).T2 * (nL + 1)
      nTotalTime = nTotalTime + nL
      nTotalTime = nTotalTime + nI * MeshInfo(0).T2 * (nL + 1)
      nTotalTime = nTotalTime * XYID_Count
      nTotalTime = CInt(nTotalTime * 1.01)
      xDeclare.Progress(1).Process = "Time Related Settlement"
      xDeclare.Progress(1).Count = 0
      xDeclare.Progress(1).Minimum = 0
      xDeclare.Progress(1).Maximum = nTotalTime
      frmProgress.Reset_Progress()

      Dim Drain_Diam, Drain_Zone As Double
      Drain_Diam = CDbl(xDeclare.cVariables.Get_Base_Variable(141, 110, 0, 1))
      Drain_Zone = CDbl(xDeclare.cVariables.Get_Base_Variable(142, 110, 0, 1))
      ' Values of 0 or less fall back to 1, so the logarithm and the division in the horizontal
      ' drainage formula stay defined.
      If Drain_Diam <= 0 Then Drain_Diam = 1
      If Drain_Zone <= 0 Then Drain_Zone = 1
      Dim Tlaps As String = xDeclare.cVariables.Get_Base_Variable(143, 110, 0, 1)

      Dim Tlaps_Time As Double = xDeclare.cVariables.yPeriod_To_Numerical(Tlaps)

      Dim Limit_Ss As Boolean = True
      If xDeclare.cVariables.Get_Base_Variable(132, 110, 0, 1) = "No" Then Limit_Ss = False

      'Read layer parameters
      Dim j1, GroupID, Drain_Sides As Integer
      Dim e_Top, e_Bot As Double
      For j1 = 1 To xDeclare.LayerInfo(0).Count
         GroupID = xDeclare.LayerInfo(j1).GroupID
         Layer_Thickness(j1) = CInt(xDeclare.LayerInfo(j1).Thickness * 100000)
         If Layer_Thickness(j1) > 0 Then
            Drainage(j1) = xDeclare.cVariables.Get_Base_Variable(765, GroupID, 0, 1)
            Drain_Sides = 1
            If xDeclare.cVariables.Get_Base_Variable(751, GroupID, 0, 1) = "Double" Then Drain_Sides = 2
            ' The drainage path is the full thickness, or half of it for double drainage, squared.
            ' A thickness of 4 with double drainage gives 4.
            Drain_Path_Sq(j1) = (xDeclare.LayerInfo(j1).Thickness / Drain_Sides) ^ 2
            Cv(j1) = CDbl(xDeclare.cVariables.Get_Base_Variable(752, GroupID, 0, 1))
            Cv_Factor(j1) = CDbl(xDeclare.cVariables.Get_Base_Variable(756, GroupID, 0, 1))
            Ch(j1) = CDbl(xDeclare.cVariables.Get_Base_Variable(762, GroupID, 0, 1))
            Ch_Factor(j1) = CDbl(xDeclare.cVariables.Get_Base_Variable(763, GroupID, 0, 1))
            C_Alpha(j1) = CDbl(xDeclare.cVariables.Get_Base_Variable(754, GroupID, 0, 1))
            e_Top = CDbl(xDeclare.cVariables.Get_Base_Variable(209, GroupID, 0, 1))
            e_Bot = CDbl(xDeclare.cVariables.Get_Base_Variable(210, GroupID, 0, 1))
            If xDeclare.cVariables.Get_Base_Variable(206, GroupID, 0, 1) = "Interpolate between top and bottom" Then
               ' The value of 1 + e uses the mean of the top and bottom void ratios when the layer
               ' interpolates, otherwise the top value. Ratios 0.9 and 0.7 give 1.8.
               One_Plus_e(j1) = (e_Top + e_Bot) / 2 + 1
            Else
               One_Plus_e(j1) = e_Top + 1
            End If
            t_Start(j1) = CInt(xDeclare.cVariables.Get_Base_Variable(755, GroupID, 0, 1))
            t_Ref(j1) = CInt(xDeclare.cVariables.Get_Base_Variable(757, GroupID, 0, 1))
            t_End(j1) = CInt(xDeclare.cVariables.Get_Base_Variable(758, GroupID, 0, 1))
            ' Start times below 0 become 0 and reference times of 0 or less become 1, which keeps
            ' the creep logarithm's divisor positive.
            If t_Start(j1) < 0 Then t_Start(j1) = 0
            If t_Ref(j1) <= 0 Then t_Ref(j1) = 1
         End If
      Next j1

      ReDim xDeclare.CalculationInfo(1)
      xDeclare.CalculationInfo(1).MeshZ = 0

      Dim i, nT1, nT2, n, ms, k1, T1_ID, Method, Elapsed_T, mst, tm, Pro As Integer
      Dim Time_Factor, Uv, Uh, Time_After_Drains, Drain_Time, Ch_Term, Drain_Factor, Exponent, U As Double
      Dim Creep_Factor, Creep_Final, Creep_Strain As Double
      Dim Creep_Time As Integer

      For i = 1 To XYID_Count
         Dim sText As String = "Time Related Settlement "
         sText = sText & "(at X-Y " & i & " of " & XYID_Count & ") "
         xDeclare.Progress(1).Process = sText
         Cancel = frmProgress.Update_Progress(True)
         xDeclare.CalculationInfo(1).XYID = i
         nT1 = MeshInfo(0).T1
         nT2 = MeshInfo(0).T2

         'Immediate settlement in time
         Dim Immediate_T(nL, nT2, 3) As Double
         For j1 = 1 To xDeclare.LayerInfo(0).Count
            Cancel = frmProgress.Update_Progress(False)
            If Layer_Thickness(j1) > 0 Then
               n = xDeclare.LayerInfo(j1).GroupID
               ' Rows of 313 computed at a T1 time are added to every T2 time at or after it. An
               ' amount of 0.01 at T1 100 appears from T2 100 onward.
               For T1_ID = 1 To MeshInfo(0).T1
                  ms = xDeclare.cUser_Results.Get_Layer_Compression_From_tResults(i, 313, n, MeshInfo(T1_ID).T1)
                  For k1 = 1 To ms
                     If xDeclare.ResultsInfo(k1).Value <> 0 Then
                        Method = xDeclare.ResultsInfo(k1).MethodID
                        For mst = 1 To MeshInfo(0).T2
                           Elapsed_T = MeshInfo(mst).T2 - MeshInfo(T1_ID).T1
                           If Elapsed_T >= 0 Then
                              Immediate_T(j1, mst, Method) += xDeclare.ResultsInfo(k1).Value
                           End If
                        Next mst
                     End If
                  Next k1
               Next T1_ID
               ' Index 0 collects the sum over all layers for each time and method.
               For tm = 1 To MeshInfo(0).T2
                  For Pro = M1 To M2
                     Immediate_T(0, tm, Pro) += Immediate_T(j1, tm, Pro)
                  Next Pro
               Next tm
            End If
         Next j1

         xDeclare.CalculationInfo(1).CalcID = 321
         For j1 = 0 To xDeclare.LayerInfo(0).Count
            xDeclare.CalculationInfo(1).GroupID = xDeclare.LayerInfo(j1).GroupID
            For tm = 1 To MeshInfo(0).T2
               xDeclare.CalculationInfo(1).MeshT = MeshInfo(tm).T2
               For Pro = M1 To M2
                  Cancel = frmProgress.Update_Progress(False)
                  If Immediate_T(j1, tm, Pro) <> 0 Then
                     xDeclare.CalculationInfo(1).MethodID = Pro
                     xDeclare.CalculationInfo(1).Value = Immediate_T(j1, tm, Pro)
                     xDeclare.cUser_Results.Set_Data_To_tResults(1)
                  End If
               Next Pro
            Next tm
         Next j1

         'Consolidation settlement in time
         Dim Consolidation_T(nL, nT2, 3) As Double
         For j1 = 1 To xDeclare.LayerInfo(0).Count
            Cancel = frmProgress.Update_Progress(False)
            If Layer_Thickness(j1) > 0 Then
               n = xDeclare.LayerInfo(j1).GroupID
               For T1_ID = 1 To MeshInfo(0).T1
                  ms = xDeclare.cUser_Results.Get_Layer_Compression_From_tResults(i, 314, n, MeshInfo(T1_ID).T1)
                  For k1 = 1 To ms
                     If xDeclare.ResultsInfo(k1).Value <> 0 Then
                        Method = xDeclare.ResultsInfo(k1).MethodID
                        For mst = 1 To MeshInfo(0).T2
                           Uv = 0
                           Uh = 0
                           Elapsed_T = MeshInfo(mst).T2 - MeshInfo(T1_ID).T1
                           If Elapsed_T > 0 Then
                              'Vertical drainage
                              Time_Factor = Cv(j1) * Elapsed_T / Drain_Path_Sq(j1) * 864 / 1000000.0
                              If xDeclare.ResultsInfo(k1).Value < 0 Then Time_Factor *= Cv_Factor(j1)
                              If Time_Factor < 0.28275 Then
                                 Uv = Math.Sqrt(4 * Time_Factor / Math.PI)
                              Else
                                 ' Below 0.28275 the degree is the square root of 4 Tv / pi, so Tv
                                 ' 0.1 gives 0.357. Above it the logarithmic form applies, so Tv 1
                                 ' gives 1 - 10^0.837 / 100 = 0.931. Both forms give about 0.6 at
                                 ' the switch.
                                 Exponent = (1.781 - Time_Factor) / 0.933
                                 Uv = 1 - 10 ^ Exponent / 100
                              End If
                              If Uv < 0 Then Uv = 0

                              'Horizontal drainage after installation of vertical drains
                              Time_After_Drains = MeshInfo(mst).T2 - Tlaps_Time
                              If Time_After_Drains >= 0 Then
                                 Drain_Time = Time_After_Drains
                                 If Drain_Time > Elapsed_T Then Drain_Time = Elapsed_T
                                 Ch_Term = -8 * Ch(j1) * Drain_Time
                                 If xDeclare.ResultsInfo(k1).Value < 0 Then Ch_Term *= Ch_Factor(j1)
                                 ' Drain_Factor is the second drain value squared times (ln(second
                                 ' / first) - 0.75). The ratio check in Initialize_Computation
                                 ' keeps this ratio at 2.117 or more, where ln is at least 0.75,
                                 ' so the factor is not negative. For example, 1.5 and 0.1 give
                                 ' 2.25 * 1.958 = 4.41.
                                 Drain_Factor = Drain_Zone ^ 2 * (Math.Log(Drain_Zone / Drain_Diam) - 0.75)
                                 Uh = 1 - Math.Exp(Ch_Term * 86400 / 100 / Drain_Factor)
                                 If Uh < 0 Then Uh = 0
                              End If

                              ' Vertical only drops Uh, horizontal only drops Uv, and immediate
                              ' turns any positive degree into 1. Combined drainage keeps both
                              ' degrees.
                              U = 0
                              Select Case Drainage(j1)
                                 Case "Vertical only"
                                    Uh = 0
                                 Case "Horizontal only"
                                    Uv = 0
                                 Case "Immediate"
                                    If Uh > 0 Then Uh = 1
                                    If Uv > 0 Then Uv = 1
                              End Select
                              'Use the larger degree of consolidation
                              U = Uv
                              If U < Uh Then U = Uh
                              ' A degree of 0.6 on an amount of 0.05 adds 0.03 at that T2 time. T2
                              ' times at or before the computation time add nothing.
                              Consolidation_T(j1, mst, Method) += U * xDeclare.ResultsInfo(k1).Value
                           End If
                        Next mst
                     End If
                  Next k1
               Next T1_ID
               For tm = 1 To MeshInfo(0).T2
                  For Pro = M1 To M2
                     Consolidation_T(0, tm, Pro) += Consolidation_T(j1, tm, Pro)
                  Next Pro
               Next tm
            End If
         Next j1

         xDeclare.CalculationInfo(1).CalcID = 322
         For j1 = 0 To xDeclare.LayerInfo(0).Count
            xDeclare.CalculationInfo(1).GroupID = xDeclare.LayerInfo(j1).GroupID
            For tm = 1 To MeshInfo(0).T2
               xDeclare.CalculationInfo(1).MeshT = MeshInfo(tm).T2
               For Pro = M1 To M2
                  Cancel = frmProgress.Update_Progress(False)
                  If Consolidation_T(j1, tm, Pro) <> 0 Then
                     xDeclare.CalculationInfo(1).MethodID = Pro
                     xDeclare.CalculationInfo(1).Value = Consolidation_T(j1, tm, Pro)
                     xDeclare.cUser_Results.Set_Data_To_tResults(1)
                  End If
               Next Pro
            Next tm
         Next j1

         'Creep settlement in time
         Dim Creep_T(nL, nT2, 3) As Double
         For j1 = 1 To xDeclare.LayerInfo(0).Count
            Cancel = frmProgress.Update_Progress(False)
            If Layer_Thickness(j1) > 0 Then
               n = xDeclare.LayerInfo(j1).GroupID
               ' The layer's creep amount is the third-component total stored as 320 by
               ' Compute_Layer_Compression under time 3650001.
               ms = xDeclare.cUser_Results.Get_Layer_Compression_From_tResults(i, 320, n, 3650001)
               For k1 = 1 To ms
                  If xDeclare.ResultsInfo(k1).Value <> 0 Then
                     Method = xDeclare.ResultsInfo(k1).MethodID
                     ' With the setting on, Creep_Factor scales the log-time curve so that it
                     ' equals the stored amount at t_End. For example, C_Alpha 0.02, 1 + e of 1.8,
                     ' t_Start 0, t_End 1000 and t_Ref 10 give a strain of 0.02 / 1.8 * 2 = 0.0222
                     ' times Layer_Thickness. A stored amount half of that gives a factor of 0.5.
                     Creep_Factor = 1
                     If Limit_Ss Then
                        Creep_Time = t_End(j1) - t_Start(j1)
                        If Creep_Time > t_Ref(j1) Then
                           Creep_Final = 0
                           Creep_Final = C_Alpha(j1) / One_Plus_e(j1) * Math.Log10(Creep_Time / t_Ref(j1)) * Layer_Thickness(j1)
                           If Creep_Final <> 0 Then Creep_Factor = xDeclare.ResultsInfo(k1).Value / Creep_Final
                        End If
                     End If
                     For tm = 1 To MeshInfo(0).T2
                        Creep_Time = MeshInfo(tm).T2 - t_Start(j1)
                        ' Creep appears only once the time since t_Start exceeds t_Ref.
                        ' Layer_Thickness is in mesh depth units. With the setting on, creep is
                        ' capped by the consolidation settlement at the same time.
                        If Creep_Time > t_Ref(j1) Then
                           Creep_Strain = C_Alpha(j1) / One_Plus_e(j1) * Math.Log10(Creep_Time / t_Ref(j1))
                           Creep_Strain *= Creep_Factor
                           Creep_T(j1, tm, Method) = Creep_Strain * Layer_Thickness(j1)
                           If Limit_Ss AndAlso Creep_T(j1, tm, Method) > Consolidation_T(j1, tm, Method) Then
                              Creep_T(j1, tm, Method) = Consolidation_T(j1, tm, Method)
                           End If
                        End If
                     Next tm
                  End If
               Next k1
               For tm = 1 To MeshInfo(0).T2
                  For Pro = M1 To M2
                     Creep_T(0, tm, Pro) += Creep_T(j1, tm, Pro)
                  Next Pro
               Next tm
            End If
         Next j1

         xDeclare.CalculationInfo(1).CalcID = 323
         For j1 = 0 To xDeclare.LayerInfo(0).Count
            xDeclare.CalculationInfo(1).GroupID = xDeclare.LayerInfo(j1).GroupID
            For tm = 1 To MeshInfo(0).T2
               xDeclare.CalculationInfo(1).MeshT = MeshInfo(tm).T2
               For Pro = M1 To M2
                  Cancel = frmProgress.Update_Progress(False)
                  If Creep_T(j1, tm, Pro) <> 0 Then
                     xDeclare.CalculationInfo(1).MethodID = Pro
                     xDeclare.CalculationInfo(1).Value = Creep_T(j1, tm, Pro)
                     xDeclare.cUser_Results.Set_Data_To_tResults(1)
                  End If
               Next Pro
            Next tm
         Next j1

         'Total settlement in time
         Dim Total_T(nL, nT2, 3) As Double
         ' The total at each time is immediate plus consolidation plus creep, and index 0 carries
         ' the sum over all layers.
         For j1 = 0 To xDeclare.LayerInfo(0).Count
            For tm = 1 To MeshInfo(0).T2
               For Pro = M1 To M2
                  Total_T(j1, tm, Pro) += Immediate_T(j1, tm, Pro)
                  Total_T(j1, tm, Pro) += Consolidation_T(j1, tm, Pro)
                  Total_T(j1, tm, Pro) += Creep_T(j1, tm, Pro)
               Next Pro
            Next tm
         Next j1

         xDeclare.CalculationInfo(1).CalcID = 324
         For j1 = 0 To xDeclare.LayerInfo(0).Count
            xDeclare.CalculationInfo(1).GroupID = xDeclare.LayerInfo(j1).GroupID
            For tm = 1 To MeshInfo(0).T2
               xDeclare.CalculationInfo(1).MeshT = MeshInfo(tm).T2
               For Pro = M1 To M2
                  Cancel = frmProgress.Update_Progress(False)
                  If Total_T(j1, tm, Pro) <> 0 Then
                     xDeclare.CalculationInfo(1).MethodID = Pro
                     xDeclare.CalculationInfo(1).Value = Total_T(j1, tm, Pro)
                     xDeclare.cUser_Results.Set_Data_To_tResults(1)
                  End If
               Next Pro
            Next tm
         Next j1

         'Degree of consolidation in time
         Dim Consolidation_Final(nL, 3) As Double
         Dim Degree_T(nL, nT2, 3) As Double
         ' The final consolidation adds only positive 314 amounts over all T1 times. Degree_T is
         ' Consolidation_T divided by it, so 0.03 out of 0.05 gives 0.6.
         For j1 = 1 To xDeclare.LayerInfo(0).Count
            Cancel = frmProgress.Update_Progress(False)
            If Layer_Thickness(j1) > 0 Then
               n = xDeclare.LayerInfo(j1).GroupID
               For T1_ID = 1 To MeshInfo(0).T1
                  ms = xDeclare.cUser_Results.Get_Layer_Compression_From_tResults(i, 314, n, MeshInfo(T1_ID).T1)
                  For k1 = 1 To ms
                     If xDeclare.ResultsInfo(k1).Value > 0 Then
                        Method = xDeclare.ResultsInfo(k1).MethodID
                        Consolidation_Final(j1, Method) += xDeclare.ResultsInfo(k1).Value
                     End If
                  Next k1
               Next T1_ID
               For Pro = M1 To M2
                  Consolidation_Final(0, Pro) += Consolidation_Final(j1, Pro)
               Next Pro
            End If
         Next j1

         For j1 = 0 To xDeclare.LayerInfo(0).Count
            For tm = 1 To MeshInfo(0).T2
               For Pro = M1 To M2
                  If Consolidation_Final(j1, Pro) <> 0 Then
                     Degree_T(j1, tm, Pro) = Consolidation_T(j1, tm, Pro) / Consolidation_Final(j1, Pro)
                  End If
               Next Pro
            Next tm
         Next j1

         xDeclare.CalculationInfo(1).CalcID = 325
         For j1 = 0 To xDeclare.LayerInfo(0).Count
            xDeclare.CalculationInfo(1).GroupID = xDeclare.LayerInfo(j1).GroupID
            For tm = 1 To MeshInfo(0).T2
               xDeclare.CalculationInfo(1).MeshT = MeshInfo(tm).T2
               For Pro = M1 To M2
                  Cancel = frmProgress.Update_Progress(False)
                  If Degree_T(j1, tm, Pro) <> 0 Then
                     xDeclare.CalculationInfo(1).MethodID = Pro
                     xDeclare.CalculationInfo(1).Value = Degree_T(j1, tm, Pro)
                     xDeclare.cUser_Results.Set_Data_To_tResults(1)
                  End If
               Next Pro
            Next tm
         Next j1

      Next i

   End Sub

   ''' <summary>
   ''' Loads the shape of a load or excavation into xDeclare.IntgInfo through the cMath routine for
   ''' that shape and returns the shape name. It returns an empty string when the entry is disabled
   ''' or its state text is neither value. Callers read IntgInfo immediately afterwards, because the
   ''' next call replaces it.
   ''' </summary>
   Private Function Integrate_Load_Excv(ByVal GroupID As Integer, ByVal DataInfoID As Integer, ByVal Full_Intg As Boolean, Optional ByVal T1_ID As Integer = 0) As String
      'Purpose: Return information pertaining to SURFACE load or excavation

      Dim Status As String
      Dim Shape As String = ""
      Integrate_Load_Excv = ""

      Dim Active As Boolean
      Dim Shape_VarID As Integer
      Dim Strength, Item_Name As String
      Dim Depth As Integer

      Status = xDeclare.cVariables.Get_Base_Variable(605, GroupID, 0, 1)
      Select Case Status
         Case kDisable
            Exit Function
         Case kEnable
            Shape_VarID = 0
            Active = True
            Item_Name = ""
            ' DataInfo type kgrp_Excv or kgrp_Load selects the shape variable and the level,
            ' which is scaled by 100000 like mesh depths. Any other type leaves Active False and
            ' returns an empty shape.
            Select Case DataInfo(DataInfoID).Type
               Case kgrp_Excv
                  Shape_VarID = 606
                  Depth = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(622, GroupID, 0, 1)) * 100000)
                  Item_Name = xDeclare.cVariables.Get_Base_Variable(601, GroupID, 0, 1)
               Case kgrp_Load
                  Shape_VarID = 607
                  Depth = CInt(CDbl(xDeclare.cVariables.Get_Base_Variable(623, GroupID, 0, 1)) * 100000)
                  Item_Name = xDeclare.cVariables.Get_Base_Variable(602, GroupID, 0, 1)
               Case Else
                  Active = False
            End Select

            Strength = ""
            ' The removed stress is soil stress minus pore pressure. Pore pressure is capped at
            ' the hydrostatic water pressure at that depth, and the result is floored at 0 and
            ' then negated. For example, soil stress 90 and pore 40 at depth 3, with hydrostatic
            ' 29.43, give -(90 - 29.43) = -60.57. Strength is set only when the level matches a
            ' mesh depth exactly.
            If Active And Shape_VarID = 606 Then
               If Full_Intg = True Then
                  Dim iz As Integer
                  Dim u, s As Double
                  'Find Z slice at the excavation depth to compute the stress removed
                  For iz = 1 To MeshInfo(0).Z
                     If MeshInfo(iz).Z = Depth Then
                        u = xDeclare.cUser_Results.Get_Pore_From_tResults(PoreT(T1_ID), MeshInfo(iz).Z)
                        s = MeshInfo(iz).Z * Water_Density * Gravity / 100000
                        If u > s Then u = s
                        s = Soil_Stress(iz) - u
                        If s < 0 Then s = 0
                        s = -s
                        Strength = CStr(s)
                        Exit For
                     End If
                  Next
               End If
            End If

            If Active = True Then
               GroupID = DataInfo(DataInfoID).GroupID
               ' Any unknown shape name resizes IntgInfo to indices (0..1, 0..4), which clears it,
               ' and the name is still returned.
               Shape = xDeclare.cVariables.Get_Base_Variable(Shape_VarID, GroupID, 0, 1)
               Select Case Shape
                  Case "Point"
                     xDeclare.cMath.Integrate_Point(GroupID, Depth, Full_Intg)
                  Case "Line"
                     xDeclare.cMath.Integrate_Line(GroupID, Depth, Full_Intg)
                  Case "Rectangle"
                     xDeclare.cMath.Integrate_Rectangle(GroupID, Depth, Strength, Full_Intg)
                  Case "Triangle"
                     xDeclare.cMath.Integrate_Polygon(GroupID, Depth, Strength, Full_Intg, 3)
                  Case "Circle"
                     xDeclare.cMath.Integrate_Circle(GroupID, Depth, Strength, Full_Intg)
                  Case "Polygon"
                     xDeclare.cMath.Integrate_Polygon(GroupID, Depth, Strength, Full_Intg, 4)
                  Case "Embankment - Symmetrical"
                     xDeclare.cMath.Integrate_Embankment_Full(GroupID, Depth, Full_Intg)
                  Case "Embankment - Half"
                     xDeclare.cMath.Integrate_Embankment_Half(GroupID, Depth, Full_Intg)
                  Case "Entire Site"
                     xDeclare.cMath.Integrate_Entire_Site(GroupID, Depth, Strength, Full_Intg)
                  Case Else
                     ReDim xDeclare.IntgInfo(1, 4)
               End Select
            End If
            Integrate_Load_Excv = Shape
         Case Else
            Exit Function
      End Select
   End Function

   ''' <summary>
   ''' Returns the vertical stress at plan point X, Y and depth Z under the shape currently in
   ''' IntgInfo. Elements 1 and 2 hold the Boussinesq-type influence sums and element 3 the 2:1
   ''' value; element 0 is unused. Footprint becomes True when the point lies inside a sub-area's
   ''' plan bounds.
   ''' </summary>
   Private Function zCalc_Shape_Stress(ByVal X As Integer, ByVal Y As Integer, ByVal Z As Integer, ByRef Footprint As Boolean, Optional ByVal iz As Integer = 0) As Double()
      '***********************************************************************************
      'Purpose: to determine the stress under a specific point Z
      'for all methods of analysis at point (X,Y)
      '***********************************************************************************
      Dim result(3) As Double

      Dim ij As Integer
      Dim Sx, Sy, x1, y1, k As Integer
      Dim qx, qy, Q_Boussinesq, Q_Westergaard, Q_2to1 As Double
      Footprint = False
      ' ij is the depth below the level of IntgInfo(1,0), in mesh units. For loads, points above
      ' that level return all zeros. Excavations, marked by iz greater than 0, are always
      ' evaluated.
      ij = Z - xDeclare.IntgInfo(1, 0).Z
      Dim Is_Excavation As Boolean = False
      Dim Not_Below_Level As Boolean = True
      'iz is nonzero only when called for excavations

      If iz > 0 Then Is_Excavation = True
      If ij > 0 Then Not_Below_Level = False
      If ((Is_Excavation = False) And (ij < 0)) Then
      Else
         ' Integer division by 100 turns hundred-thousandths into thousandths, the scale of X and
         ' Y; for example, 250000 becomes 2500.
         ij = ij \ 100
         Dim nInt As Integer
         If xDeclare.IntgInfo(0, 0).nInt > 0 Then
            For nInt = 1 To xDeclare.IntgInfo(0, 0).nInt
               If xDeclare.IntgInfo(nInt, 0).Qo <> 0 Then
                  'Check X position relative to the shape
                  If X < xDeclare.IntgInfo(nInt, 1).X Then
                     Sx = -1
                  ElseIf X > xDeclare.IntgInfo(nInt, 4).X Then
                     Sx = 1
                  Else
                     Sx = 0
                  End If
                  'Check Y position relative to the shape
                  If Y < xDeclare.IntgInfo(nInt, 1).Y Then
                     Sy = -1
                  ElseIf Y > xDeclare.IntgInfo(nInt, 2).Y Then
                     Sy = 1
                  Else
                     Sy = 0
                  End If

                  ' S holds the sign applied to each corner's influence. With the point inside,
                  ' all four corners are added; for points outside, some corners are subtracted.
                  Dim S() As Integer = {1, 1, 1, 1, 1}
                  'find offset terms required to compute influence for a shape
                  Select Case Sx
                     Case -1
                        Select Case Sy
                           Case -1
                              S(2) = -1
                              S(4) = -1
                           Case 0
                              S(1) = -1
                              S(2) = -1
                           Case 1
                              S(1) = -1
                              S(3) = -1
                        End Select
                     Case 0
                        Select Case Sy
                           Case -1
                              S(1) = -1
                              S(4) = -1
                           Case 0
                           Case 1
                              S(2) = -1
                              S(3) = -1
                        End Select
                     Case 1
                        Select Case Sy
                           Case -1
                              S(1) = -1
                              S(3) = -1
                           Case 0
                              S(3) = -1
                              S(4) = -1
                           Case 1
                              S(2) = -1
                              S(4) = -1
                        End Select

                  End Select
                  If Sx = 0 And Sy = 0 Then Footprint = True

                  ' Qo is copied into row 1 on every call, so the excavation cases below can zero
                  ' it without losing the entered value in row 0.
                  xDeclare.IntgInfo(nInt, 1).Qo = xDeclare.IntgInfo(nInt, 0).Qo
                  ' For an excavation at a depth not below its level, the sub-area intensity in
                  ' row 1 is cleared. Inside the footprint the depth becomes 0; outside it, the
                  ' depth becomes half the point's depth in thousandths.
                  If Is_Excavation = True Then
                     'If within footprint, do not calculate influence of footprint itself
                     If Footprint = True Then
                        If Not_Below_Level = True Then
                           xDeclare.IntgInfo(nInt, 1).Qo = 0
                           ij = 0
                        End If
                     Else
                        'For points outside footprint set ij to half of depth
                        If Not_Below_Level = True Then
                           xDeclare.IntgInfo(nInt, 1).Qo = 0
                           ij = Z \ 2 \ 100
                        End If
                     End If
                  End If

                  If ij > 0 Then
                     Dim x2, y2 As Double
                     x2 = 0
                     y2 = 0
                     ' Each corner's influence factors come back in qx and qy for the selected
                     ' methods. They are summed with the signs in S and then multiplied by the
                     ' intensity.
                     If Include_Boussinesq = True Or Include_Westergaard = True Then
                        For k = 1 To 4
                           x1 = Math.Abs(X - xDeclare.IntgInfo(nInt, k).X)
                           y1 = Math.Abs(Y - xDeclare.IntgInfo(nInt, k).Y)
                           Call xDeclare.cMath.zCalc_Influence_Factor_BW(xDeclare.Method_Analysis, x1, y1, ij, qx, qy)
                           'Sum all stresses from whole load
                           x2 = x2 + qx * S(k)
                           y2 = y2 + qy * S(k)
                        Next k
                     End If
                     Q_Boussinesq += xDeclare.IntgInfo(nInt, 1).Qo * x2
                     Q_Westergaard += xDeclare.IntgInfo(nInt, 1).Qo * y2

                     x2 = 0
                     ' The 2:1 value is computed once, for the first sub-area, using the intensity
                     ' in IntgInfo(0,0).
                     If Include_2to1 And nInt = 1 Then
                        Call xDeclare.cMath.zCalc_Influence_Factor_2To1(0, X, Y, ij, x2)
                        Q_2to1 = xDeclare.IntgInfo(0, 0).Qo * x2
                     End If
                  ElseIf (ij = 0) Then
                     'Stress due to surface load
                     If Footprint = True Then
                        If Include_Boussinesq = True Then Q_Boussinesq = xDeclare.IntgInfo(nInt, 1).Qo
                        If Include_Westergaard = True Then Q_Westergaard = xDeclare.IntgInfo(nInt, 1).Qo
                        If Include_2to1 = True Then Q_2to1 = xDeclare.IntgInfo(nInt, 1).Qo
                        Exit For
                     End If
                  End If

               End If
            Next nInt
         Else
            ' Without sub-areas (nInt 0, as for the entire site), the intensity applies at every
            ' depth reached here and Footprint is set. Excavation points not below their level get
            ' 0.
            Dim q As Double
            q = xDeclare.IntgInfo(1, 0).Qo
            If q <> 0 Then
               Footprint = True
               If Is_Excavation = True Then
                  If Not_Below_Level = True Then
                     q = 0
                  End If
               End If

               If Include_Boussinesq = True Then Q_Boussinesq = q
               If Include_Westergaard = True Then Q_Westergaard = q
               If Include_2to1 = True Then Q_2to1 = q
            End If

         End If

         result(1) = Q_Boussinesq
         result(2) = Q_Westergaard
         result(3) = Q_2to1
      End If
      Return result
   End Function

End Class
