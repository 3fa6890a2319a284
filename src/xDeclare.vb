Imports C1.Win.C1FlexGrid
Imports System.Globalization

''' <summary>
''' Holds the program's global state in one module. It keeps a single shared instance of every
''' window and service class, the record layouts those services fill, the arrays that hold them, and
''' integer keys for menu items, toolbar buttons, forms, stored input variables, calculation results
''' and settings. Every member is Friend and module-level, so input forms, analysis code and output
''' windows all read and write the same arrays and flags directly. The As New objects are created
''' when the module is first used. The bare arrays and cUser_Data stay Nothing until other code
''' allocates or assigns them. The constant families are separate key spaces whose values overlap,
''' so a number only means something together with the family it came from.
''' </summary>
Module xDeclare

    'PROGRAM COMPONENTS
    Friend frmImages As New frmImages
    Friend frmTreeGrid As New frmTreeGrid
    ''' <summary>
    ''' When one As New line declares several names, VB.NET gives each name its own instance. So
    ''' frmPreferences and frmInfo are two separate frmInput objects, and the same holds for the
    ''' multi-name lines below.
    ''' </summary>
    Friend frmPreferences, frmInfo As New frmInput
    Friend frmLayer, frmPore, frmExcv, frmLoad As New frmInput
    Friend frmSettings As New frmInput
    Friend frmMeshXY, frmMeshZ As New frmInput
    Friend frmCad As New frmCad
    Friend frmChart As New frmChart
    Friend frmProgress As New frmProgress
    ''' <summary>
    ''' These are eight distinct frmOutput instances, one per result view, each matched by a kfrm
    ''' key further down.
    ''' </summary>
    Friend frmStressEff As New frmOutput
    Friend frmStressTotal As New frmOutput
    Friend frmStressComp As New frmOutput
    Friend frmSettlTotal As New frmOutput
    Friend frmSettlDiff As New frmOutput
    Friend frmSettlComp As New frmOutput
    Friend frmSettlLayer As New frmOutput
    Friend frmSettlTime As New frmOutput

    ''' <summary>
    ''' The service objects are built together when the module is first touched. Their constructors
    ''' therefore run before any of them is used through these fields.
    ''' </summary>
    Friend cFile_Action As New clsFile_Action
    Friend cDatabase As New clsDatabase
    Friend cApplication_Data As New clsApplication_Data
    Friend cUser_Defaults As New clsUser_Defaults
    ''' <summary>
    ''' Unlike its neighbours this field has no New, so it holds Nothing until assigned elsewhere.
    ''' Any member call on it before then throws a NullReferenceException.
    ''' </summary>
    Friend cUser_Data As clsUser_Data
    Friend cUser_Results As New clsUser_Results
    Friend cVariables As New clsVariables
    Friend cToolbar As New clsToolBars
    Friend cMainMenu As New clsMainMenu
    Friend cStatusbar As New clsStatusBar
    Friend cForm_Action As New clsForm_Action
    Friend cActivation As New clsActivation
    Friend cData_Action As New clsData_Action
    Friend cHelp_Action As New clsHelp_Action
    Friend cSoil_Action As New clsSoil_Action
    Friend cPore_Action As New clsPore_Action
    Friend cLoad_Action As New clsLoad_Action
    Friend cMesh_Action As New clsMesh_Action
    Friend cRTF As New clsRTF
    Friend cOutput_Options As New clsOutput_Options
    Friend cAnalysis As New clsAnalysis
    Friend cSettlement As New clsSettlement
    Friend cMath As New clsMath
    Friend cPrinting As New clsPrinting
    Friend cCad As New clsCad
    ''' <summary>
    ''' This is a Structure, so elements of ToolButtonInfo are copied on assignment. Change a button
    ''' through ToolButtonInfo(i).Field; editing a local copy leaves the array unchanged.
    ''' </summary>
    Friend Structure StrToolButtonInfo
        Dim Count As Integer
        Dim ID As Integer
        Dim Rank As Integer
        Dim ToolbarID As Integer
        Dim Style As Integer
        Dim Text As String
        Dim Name As String
        Dim ImageID As Integer
        Dim Mode As String
        Dim ToolTipText As String
        Dim Enabled As Boolean
        Dim [Checked] As Boolean
        Dim Visible As Boolean
    End Structure
    ''' <summary>
    ''' It has the same layout as the toolbar record, except Level replaces ToolbarID and it adds a
    ''' shortcut both as a numeric code and as display text.
    ''' </summary>
    Friend Structure strMenuInfo
        Dim Count As Integer
        Dim ID As Integer
        Dim Rank As Integer
        Dim Level As Integer
        Dim Style As Integer
        Dim Text As String
        Dim Name As String
        Dim ImageID As Integer
        Dim Mode As String
        Dim ToolTipText As String
        Dim Enabled As Boolean
        Dim [Checked] As Boolean
        Dim ShortCutCode As Integer
        Dim ShortCutText As String
        Dim Visible As Boolean

    End Structure

    'Program Preference Information Level 20
    Friend Const mnuExport_All_Results = 20
    ''' <summary>
    ''' The menu keys are not contiguous, for example 22 then 26, and 33 then 35. A new key must
    ''' pick an unused number within this family.
    ''' </summary>
    Friend Const mnuExport_Results = 21
    Friend Const mnuExport_Chart = 22
    'Program Preference Information Level 26
    Friend Const mnuPrint = 26

    'Program Preference Information Level 30
    Friend Const mnuData = 29
    Friend Const mnuEdit = 30
    Friend Const mnuPrevious = 32
    Friend Const mnuNext = 33
    Friend Const mnuAdd = 35
    Friend Const mnuDelete = 36
    Friend Const mnuCopy = 38
    Friend Const mnuPaste = 39
    Friend Const mnuMoveUp = 41
    Friend Const mnuMoveDn = 42
    Friend Const mnuExpand = 44
    Friend Const mnuCollapse = 45

    'Program Preference Information Level 50
    Friend Const mnuResults = 50
    ''' <summary>
    ''' In this results block each menu key equals its toolbar counterpart plus 36, for example
    ''' mnuStress_Eff 51 and btnStress_Eff 15. That offset does not hold for the editing keys, where
    ''' mnuEdit is 30 but btnEdit is 27.
    ''' </summary>
    Friend Const mnuStress_Eff = 51
    Friend Const mnuStress_Total = 52
    Friend Const mnuStress_Comp = 53
    Friend Const mnuSettl_Total = 55
    Friend Const mnuSettl_Diff = 56
    Friend Const mnuSettl_Comp = 57
    Friend Const mnuSettl_Layer = 58
    Friend Const mnuSettl_Time = 59
    Friend Const mnuChart_Results = 61

    'Toolbar Button Constants
    Friend Const btnPrint = 6
    Friend Const btnAnalyze = 13
    Friend Const btnStress_Eff = 15
    Friend Const btnStress_Total = 16
    Friend Const btnStress_Comp = 17
    Friend Const btnSettl_Total = 19
    Friend Const btnSettl_Diff = 20
    Friend Const btnSettl_Comp = 21
    Friend Const btnSettl_Layer = 22
    Friend Const btnSettl_Time = 23
    Friend Const btnChart_Results = 25
    Friend Const btnEdit = 27
    Friend Const btnPrevious = 29
    Friend Const btnNext = 30
    Friend Const btnAdd = 32
    Friend Const btnDelete = 33
    Friend Const btnCopy = 35
    Friend Const btnPaste = 36
    Friend Const btnMoveUp = 38
    Friend Const btnMoveDn = 39
    ''' <summary>
    ''' The combo box keys share the btn numbering and take odd values from 43 to 55. They must not
    ''' collide with any button value.
    ''' </summary>
    Friend Const cboMethod = 43
    Friend Const cboLayer = 45
    Friend Const cboGroup = 47
    Friend Const cboXY1 = 49
    Friend Const cboXY2 = 51
    Friend Const cboPeriod1 = 53
    Friend Const cboPeriod2 = 55

    'Form Constants
    Friend Const kfrmMain = 1
    ''' <summary>
    ''' Form keys do not follow declaration order. kfrmStressComp is 32 and kfrmStressTotal is 33,
    ''' although the form fields are declared Eff, Total, Comp, so map forms by key rather than by
    ''' position.
    ''' </summary>
    Friend Const kfrmTreeGrid = 2
    Friend Const kfrmPreferences = 3
    Friend Const kfrmInfo = 4
    Friend Const kfrmSettings = 5
    Friend Const kfrmLayer = 6
    Friend Const kfrmPore = 8
    Friend Const kfrmExcv = 9
    Friend Const kfrmLoad = 10
    Friend Const kfrmMeshXY = 12
    Friend Const kfrmMeshZ = 13
    Friend Const kfrmCad = 28
    Friend Const kfrmChart = 29
    Friend Const kfrmProgress = 30
    Friend Const kfrmStressEff = 31
    Friend Const kfrmStressComp = 32
    Friend Const kfrmStressTotal = 33
    Friend Const kfrmSettlTotal = 34
    Friend Const kfrmSettlDiff = 35
    Friend Const kfrmSettlComp = 36
    Friend Const kfrmSettlLayer = 37
    Friend Const kfrmSettlTime = 38

    'Program Preference Information Level 100
    Friend Structure StrTreeInfo
        ''' <summary>
        ''' One tree node record. Level and GroupID place the node, while Expand, Disable and Edit
        ''' are per-node display flags.
        ''' </summary>
        Dim Count As Integer
        Dim ID As Integer
        Dim Name As String
        Dim Text As String
        Dim Level As Integer
        Dim GroupID As Integer
        Dim Mode As String
        Dim Expand As Boolean
        Dim Disable As Boolean
        Dim ImageID As Integer
        Dim Edit As Boolean
    End Structure

    'Input information for each tree/level 112
    Friend Structure strInputInfo
        ''' <summary>
        ''' It carries up to eight variable keys (VarID1 to VarID8) for one input entry, with
        ''' ArrayRef and Level alongside. Unused slots keep the Integer default 0.
        ''' </summary>
        Dim Count As Integer
        Dim Level As Integer
        Dim ArrayRef As Integer
        Dim VarID1 As Integer
        Dim VarID2 As Integer
        Dim VarID3 As Integer
        Dim VarID4 As Integer
        Dim VarID5 As Integer
        Dim VarID6 As Integer
        Dim VarID7 As Integer
        Dim VarID8 As Integer
    End Structure

    'Output information for each tree/level 112
    Friend Structure strOutputInfo
        ''' <summary>
        ''' It places one output value in a grid: Row plus a column span from Col1 to Col2, tied to
        ''' a variable, a result and a unit key.
        ''' </summary>
        Dim Count As Integer
        Dim Row As Integer
        Dim Col1 As Integer
        Dim Col2 As Integer
        Dim VarID As Integer
        Dim ResultID As Integer
        Dim UnitID As Integer
        Dim Text As String
        Dim Style As Integer
    End Structure

    'Program General Information Level 300
    Friend Structure strUnitsInfo
        ''' <summary>
        ''' It gives each unit a base range (BaseMin to BaseMax) and base precision. SI and US each
        ''' carry their own precision and conversion factor, and US has separate soft and hard
        ''' factors.
        ''' </summary>
        Dim Count As Integer
        Dim UnitID As Integer
        Dim Description As String
        Dim BaseUnit As String
        Dim BaseMin As Double
        Dim BaseMax As Double
        Dim BasePrecision As Integer
        Dim Rounding As Integer
        Dim SIUnit As String
        Dim SIPrecision As Integer
        Dim SIConversion As Double
        Dim USUnit As String
        Dim USPrecision As Integer
        Dim USSoftConversion As Double
        Dim USHardConversion As Double
    End Structure

    'Program General Information Level 301
    Friend Structure strVariablesInfo
        ''' <summary>
        ''' DefValue is kept as text whatever VarType says, so a numeric default has to be converted
        ''' from a string before use.
        ''' </summary>
        Dim VarID As Integer
        Dim LabelID As Integer
        Dim Rank As Integer
        Dim Name As String
        Dim Definition As String
        Dim Description As String
        Dim Mode As String
        Dim VarType As Integer
        Dim DefValue As String
        Dim UnitID As Integer
        Dim ListID As Integer
        Dim Editable As Boolean
        Dim Style As Integer
        Dim Visible As Boolean
    End Structure
    ''' <summary>
    ''' A whole list is kept in the single List string, with Count stored next to it.
    ''' </summary>
    Friend Structure strListInfo
        Dim ID As Integer
        Dim List As String
        Dim Count As Integer
    End Structure
    ''' <summary>
    ''' Progress is reported as Count between Minimum and Maximum. Cancel is a flag that a running
    ''' process can check.
    ''' </summary>
    Friend Structure strProgressInfo
        Dim Process As String
        Dim Minimum As Integer
        Dim Maximum As Integer
        Dim Count As Integer
        Dim Cancel As Boolean
    End Structure
    Friend Structure strDesignUnits
        Dim ID As Integer
        Dim Name As String
    End Structure

    'Program Number Constants
    Friend Const kDefaults_Dataset = 0
    Friend Const kData_Dataset = 1

    ''' <summary>
    ''' The unit systems are identified by exact text. Comparisons against these names must match
    ''' case and spacing, including the space in the US name.
    ''' </summary>
    Friend Const kUnits_SI As String = "SI"
    Friend Const kUnits_US As String = "Customary US"
    Friend Const kUnits_BASE As String = "Base"

    ''' <summary>
    ''' These are the data type codes 0 to 4, from label to memo.
    ''' </summary>
    Friend Const kType_Label = 0
    Friend Const kType_Int32 = 1
    Friend Const kType_Double = 2
    Friend Const kType_String = 3
    Friend Const kType_Memo = 4

    ''' <summary>
    ''' Both LayerInfo and LayerLabel use this layout. Thickness and the top and bottom depths are
    ''' stored as separate fields.
    ''' </summary>
    Friend Structure strLayerInfo
        Dim Count As Integer
        Dim GroupID As Integer
        Dim Name As String
        Dim Text As String
        Dim Thickness As Double
        Dim Depth_Top As Double
        Dim Depth_Bot As Double
        Dim Method As String 'optional and non-database
    End Structure

    Friend Structure strPrintInfo
        Dim Form As String
        Dim Topic As String
        Dim Export As String
    End Structure
    ''' <summary>
    ''' Each element holds one Double, keyed by calculation, group, XY point, Z and T mesh indices
    ''' and method. CalculationInfo and ResultsInfo both use this layout.
    ''' </summary>
    Friend Structure strCalculationInfo
        Dim CalcID As Integer
        Dim GroupID As Integer
        Dim XYID As Integer
        Dim MeshZ As Integer
        Dim MeshT As Integer
        Dim MethodID As Integer
        Dim Value As Double
    End Structure

    ''' <summary>
    ''' One record per group, linking a GroupID to a CalcID, a Period and its layer count nLayer.
    ''' </summary>
    Friend Structure strGroupInfo
        Dim Count As Integer
        Dim Text As String
        Dim GroupID As Integer
        Dim CalcID As Integer
        Dim Period As Integer
        Dim nLayer As Integer
    End Structure
    ''' <summary>
    ''' The coordinate and size fields here are Integer; only Qo holds a fractional value.
    ''' </summary>
    Friend Structure strIntgInfo
        Dim nInt As Integer
        Dim nXY As Integer
        Dim X As Integer
        Dim Y As Integer
        Dim Z As Integer
        Dim W As Integer
        Dim L As Integer
        Dim R As Integer
        Dim Qo As Double
    End Structure
    ''' <summary>
    ''' The drawing record repeats the coordinate fields of strIntgInfo and adds Xtop and Ytop, but
    ''' has no load value.
    ''' </summary>
    Friend Structure strDrwgInfo
        Dim nXY As Integer
        Dim X As Integer
        Dim Y As Integer
        Dim Z As Integer
        Dim W As Integer
        Dim L As Integer
        Dim Xtop As Integer
        Dim Ytop As Integer
        Dim R As Integer
    End Structure

    'Program General Information Level 300
    Friend ToolButtonInfo() As StrToolButtonInfo
    Friend MenuInfo() As strMenuInfo
    Friend TreeInfo() As StrTreeInfo
    ''' <summary>
    ''' VB bounds are inclusive, so InputInfo holds 32 by 76 elements and OutputInfo below holds 41
    ''' by 76.
    ''' </summary>
    Friend InputInfo(31, 75) As strInputInfo
    Friend OutputInfo(40, 75) As strOutputInfo
    Friend VariableInfo() As strVariablesInfo
    ''' <summary>
    ''' This array holds 2001 entries, indices 0 through 2000. Any index into it must stay in that
    ''' range.
    ''' </summary>
    Friend RevVarID(2000) As Integer
    Friend UnitsInfo() As strUnitsInfo
    Friend ListInfo() As strListInfo
    Friend LayerInfo() As strLayerInfo
    Friend PrintInfo As strPrintInfo
    Friend Progress() As strProgressInfo
    Friend LayerLabel() As strLayerInfo
    Friend CalculationInfo() As strCalculationInfo
    Friend ResultsInfo() As strCalculationInfo
    ''' <summary>
    ''' The method names sit at indices 1 to 3, matching kCalc_Boussinesq, kCalc_Westergaard and
    ''' kCalc_2To1. For example, Method_Info(kCalc_Westergaard) gives "Westergaard".
    ''' </summary>
    Friend Method_Info() As String = {"", "Boussinesq", "Westergaard", "2:1 Distribution"}
    ''' <summary>
    ''' There are four slots, 0 to 3, the same bounds as Method_Info.
    ''' </summary>
    Friend Method_List(3) As String
    Friend Method_Analysis As Integer
    Friend Initializing_Output As Boolean = False
    Friend Calc_Time_Settle As Boolean = False
    Friend Coord_X() As Integer
    Friend Coord_Y() As Integer
    Friend Coord_Z() As Integer
    Friend Coord_T1() As Integer
    Friend Coord_T2() As Integer
    Friend Coord_L() As String
    ''' <summary>
    ''' It starts as a 2 by 2 string array, indices 0 and 1 in each dimension, as IntgInfo and
    ''' DrwgInfo start with bound 1.
    ''' </summary>
    Friend Results(1, 1) As String
    Friend GroupInfo() As strGroupInfo
    Friend IntgInfo(1, 1) As strIntgInfo
    Friend DrwgInfo(1) As strDrwgInfo

    'Program General Information Level 500
    Friend Design_Units As strDesignUnits
    ''' <summary>
    ''' The Boolean markers start False. Analysis_Marker is a Double, not a flag, and starts at 0.
    ''' </summary>
    Friend Save_Marker As Boolean = False
    Friend Analysis_Marker As Double
    Friend Result_Marker As Boolean = False
    Friend Site_Plan_Marker As Boolean = False
    ''' <summary>
    ''' An untyped ArrayList holds Object elements, so each form taken from it must be cast back to
    ''' its form type.
    ''' </summary>
    Friend All_Forms As New ArrayList

    'Program General Information Level 100
    Friend Application_Release_Date As Long = 0 'changing this will require a completely new install of UNISETTLE
    Friend Application_Mode As String = ""
    ''' <summary>
    ''' These are bare file names with no folder. The path fields below start empty and have to be
    ''' set before the two are combined.
    ''' </summary>
    Friend New_Data_File As String = "New Data.Data"
    Friend Temp_Data_File As String = "Temp Data.tmp"
    Friend Copy_Data_Sound As String = "Copy.wav"
    Friend Paste_Data_Sound As String = "Paste.wav"
    Friend Application_Data_Path As String = ""
    Friend New_Data_Path As String = ""
    Friend User_Defaults_Path As String = ""
    Friend User_Data_Path As String = ""
    Friend User_Results_Path As String = ""
    Friend User_Culture As String = ""

    'Database Number Constant
    Friend DB_App_Name As String = "UniSettle 4.0"
    ''' <summary>
    ''' These five arrays are parallel and must keep one order: 0 Application Data, 1 User Defaults,
    ''' 2 User Data, 3 User Results. Only index 3 is marked True in DB_Reset_File.
    ''' </summary>
    Friend DB_Name() As String = {"Application Data", "User Defaults", "User Data", "User Results"}
    Friend DB_File_Name() As String = {"Application.Data", "User Defaults.Data", "User Data.Data", "User Results.Data"}
    Friend DB_Reset_File() As Boolean = {False, False, False, True}
    ''' <summary>
    ''' The maximum and minimum versions per database sit at the same index as the names. User Data,
    ''' at index 2, is the only entry whose two values differ (2 and 1).
    ''' </summary>
    Friend DB_Max_Version() As Integer = {8, 2, 2, 2}
    Friend DB_Min_Version() As Integer = {8, 2, 1, 2}

    ''' <summary>
    ''' The general settings keys run from 3 to 19 out of numeric order, for example kDesign_Units
    ''' 10 is declared after kPeriod_Validation 19.
    ''' </summary>
    Friend Const kDB_Version = 3
    Friend Const kRelease_Version = 5
    Friend Const kDemo_Switch = 13
    Friend Const kPeriod_Validation = 19
    Friend Const kDesign_Units = 10
    Friend Const kProj_Folder = 11
    Friend Const kNext_GroupID = 12

    'Program General Information Level 200
    Friend Const kActivation_Info = 14
    Friend Const kCulture_Info = 15
    ''' <summary>
    ''' CurrentCulture and the two format strings are Nothing until assigned.
    ''' </summary>
    Friend CurrentCulture As CultureInfo
    Friend Numerical_Format As String
    Friend Decimal_Separator As String
    ''' <summary>
    ''' Page setup keys take 40 to 47 and window layout keys take 50 to 57.
    ''' </summary>
    Friend Const kLeft_Margin = 40
    Friend Const kRight_Margin = 41
    Friend Const kTop_Margin = 42
    Friend Const kBot_Margin = 43
    Friend Const kLandscape = 44
    Friend Const kPrinter_Name = 45
    Friend Const kPaper_Name = 46
    Friend Const kPaper_Source = 47
    Friend Const kForm_Width = 50
    Friend Const kForm_Height = 51
    Friend Const kForm_Left = 52
    Friend Const kForm_Top = 53
    Friend Const kForm_State = 54
    Friend Const kShow_About = 55
    Friend Const kNum_Format = 56
    Friend Const kShow_Recent = 57

    'Program General Information Level 270
    Friend Const kCad_Load = 60
    Friend Const kCad_Load_Name = 61
    Friend Const kCad_Load_XY = 62
    Friend Const kCad_Excv = 63
    Friend Const kCad_Excv_Name = 64
    Friend Const kCad_Excv_XY = 65
    Friend Const kCad_Mesh = 66
    Friend Const kCad_Mesh_XY = 67
    Friend Const kCad_Origin = 68
    Friend Const kChart_Quadrant = 75
    Friend Const kChart_Series = 76
    Friend Const kChart_Points = 77

    'General Number Constant Level 101
    'Browser Panel Constants
    Friend Const kProj_Name = 101
    Friend Const kProj_Number = 102
    Friend Const kProj_Description = 103
    Friend Const kProj_Date = 104
    Friend Const kProj_Address = 105
    Friend Const Client_Name = 107
    Friend Const Client_Contact = 108
    Friend Const Client_Address = 109
    Friend Const kWater_Density = 126
    Friend Const kGravity = 127
    Friend Const kStress_Distribution = 131
    Friend Const kLimit_Ss = 132
    Friend Const kTime_Scale = 137
    Friend Const kDrain_Diam = 141
    Friend Const kDrain_Zone = 142
    Friend Const kDrain_Period = 143

    'Layer Panel Constants 200
    Friend Const kLayer_Name = 201
    Friend Const kLayer_Thickness = 203
    Friend Const kLayer_Depth_top = 204
    Friend Const kLayer_Depth_bot = 205
    Friend Const kLayer_Display = 206
    Friend Const kLayer_Density_top = 207
    Friend Const kLayer_Density_bot = 208
    Friend Const kLayer_e0_top = 209
    Friend Const kLayer_e0_bot = 210
    Friend Const kLayer_Label = 211

    'Options Panel Constants 330
    Friend Const kOpt_Layer = 350
    Friend Const kOpt_Method = 351
    Friend Const kOpt_Group = 352
    Friend Const kOpt_XY1 = 353
    Friend Const kOpt_XY2 = 354
    Friend Const kOpt_T1 = 355
    Friend Const kOpt_T2 = 356

    'Pore Panel Constants 400
    Friend Const kPore_Name_Initial = 501
    Friend Const kPore_Name = 503
    Friend Const kPore_Type = 507
    Friend Const kPore_GWT = 511
    Friend Const kPore_Array_Count = 516
    Friend Const kPore_Depth = 517
    Friend Const kPore_Height = 518
    Friend Const kPore_Pressure = 519
    Friend Const kPore_Period_Ini = 525
    Friend Const kPore_Period = 526

    'Load Panel Constants 600
    Friend Const kExcv_Name = 601
    Friend Const kLoad_Name = 602
    Friend Const kLoad_Period = 604
    Friend Const kLoad_Status = 605
    Friend Const kExcv_Shape = 606
    Friend Const kLoad_Shape = 607
    Friend Const kLoad_Add_XY = 608
    Friend Const kLoad_dX_Steps = 616
    Friend Const kLoad_dY_Steps = 617
    Friend Const kLoad_dL_Steps = 618
    Friend Const kExcv_Z = 622
    Friend Const kLoad_Z = 623
    Friend Const kLoad_W = 624
    Friend Const kLoad_Bb = 625
    Friend Const kLoad_Bt = 626
    Friend Const kLoad_L = 627
    Friend Const kLoad_Bh = 628
    Friend Const kLoad_Radius = 629
    Friend Const kLoad_Area = 630
    Friend Const kLoad_P = 631
    Friend Const kLoad_Ppr = 632
    Friend Const kLoad_Plr = 633
    Friend Const kLoad_Density = 634
    Friend Const kLoad_Pprcst = 635
    Friend Const kLoad_XY_Array_Count = 640
    Friend Const kLoad_Point_X = 641
    Friend Const kLoad_Point_Y = 642
    Friend Const kLoad_Line_X = 643
    Friend Const kLoad_Line_Y = 644
    Friend Const kLoad_Surface_X = 645
    Friend Const kLoad_Surface_Y = 646
    Friend Const kLoad_Embk_X = 647
    Friend Const kLoad_Embk_Y = 648

    'Soil Panel Constants
    Friend Const kLayer_Method = 701
    Friend Const kLayer_Janbu_j = 702
    Friend Const kLayer_Response = 703
    Friend Const kLayer_Preconsolidation = 704
    Friend Const kLayer_OCR_top = 705
    Friend Const kLayer_OCR_bot = 706
    Friend Const kLayer_Margin_top = 707
    Friend Const kLayer_Margin_bot = 708
    Friend Const kLayer_mi_top = 709
    Friend Const kLayer_mi_bot = 710
    Friend Const kLayer_mir_top = 740
    Friend Const kLayer_mir_bot = 741
    Friend Const kLayer_mc_top = 711
    Friend Const kLayer_mc_bot = 712
    Friend Const kLayer_mr_top = 713
    Friend Const kLayer_mr_bot = 714
    Friend Const kLayer_Ei_top = 715
    Friend Const kLayer_Ei_bot = 716
    Friend Const kLayer_Eir_top = 742
    Friend Const kLayer_Eir_bot = 743
    Friend Const kLayer_Ec_top = 717
    Friend Const kLayer_Ec_bot = 718
    Friend Const kLayer_Er_top = 719
    Friend Const kLayer_Er_bot = 720
    Friend Const kLayer_Index_Cc_top = 723
    Friend Const kLayer_Index_Cc_bot = 724
    Friend Const kLayer_Index_Ccr_top = 725
    Friend Const kLayer_Index_Ccr_bot = 726
    Friend Const kLayer_Drainage_Hdr = 751
    Friend Const kLayer_Cv = 752
    Friend Const kLayer_tv90 = 753
    Friend Const kLayer_Cx = 754
    Friend Const kLayer_tx1 = 755
    Friend Const kLayer_Cvr = 756
    Friend Const kLayer_tx90 = 757
    Friend Const kLayer_txr = 758
    Friend Const kLayer_Ch = 762
    Friend Const kLayer_Chr = 763
    Friend Const kLayer_th90 = 764
    Friend Const kLayer_Drainage_Type = 765

    'Mesh Panel Constants
    Friend Const kSite_X1 = 901
    Friend Const kSite_Y1 = 902
    Friend Const kSite_X2 = 903
    Friend Const kSite_Y2 = 904
    Friend Const kMesh_X_Step = 906
    Friend Const kMesh_Y_Step = 907
    Friend Const kMesh_XY_Array_Count = 911
    Friend Const kMesh_X = 912
    Friend Const kMesh_Y = 913
    Friend Const kMesh_XY_Name = 914
    Friend Const kMesh_XY_State = 915
    Friend Const kMesh_Z_Step = 921
    Friend Const kMesh_Z_Array_Count = 923
    Friend Const kMesh_Z = 924
    Friend Const kMesh_Z_Name = 925

    'Data Action Constants
    Friend Const kCalc_MeshXY = 950 'Level 325
    Friend Const kCalc_MeshZ = 951 'Level 326
    Friend Const kCalc_Time = 952
    Friend Const kCalc_Stress = 955
    Friend Const kCalc_Settl_Incr = 956
    Friend Const kCalc_Settl_Total = 957
    Friend Const kCalc_Settl_Uavg = 958 'Level 329
    Friend Const kCalc_Comp_Ratio = 959
    Friend Const kCalc_XY1 = 960
    Friend Const kCalc_Method_XY1 = 961
    Friend Const kCalc_XY2 = 962
    Friend Const kCalc_Method_XY2 = 963
    Friend Const kCalc_T1_Long = 964
    Friend Const kCalc_T2_Long = 965
    Friend Const kCalc_Group_XY1 = 968 'Level 330
    Friend Const kCalc_Stress_Comp_XY1 = 969
    Friend Const kCalc_Settl_Comp_XY1 = 970
    Friend Const kCalc_Method = 971
    Friend Const kCalc_Layer_Method_XY1 = 972 'Level 345

    'Analysis Method Constant
    Friend Const kCalc_Boussinesq = 1
    Friend Const kCalc_Westergaard = 2
    Friend Const kCalc_2To1 = 3
    Friend Const kCalc_All_Methods = 123
    ''' <summary>
    ''' Result codes group by hundreds: 100 to 104 for stress parts, 200 to 203 for combined
    ''' stresses, and 300 to 325 for settlements, with 316 unused.
    ''' </summary>
    Friend Const kCalc_Layer_Stress = 100
    Friend Const kCalc_Soil_Stress = 101
    Friend Const kCalc_Pore_Stress = 102
    Friend Const kCalc_Load_Stress = 103
    Friend Const kCalc_Excv_Stress = 104
    Friend Const kCalc_Total_Stress = 200
    Friend Const kCalc_Pore_Pressure = 201
    Friend Const kCalc_Effective_Stress = 202
    Friend Const kCalc_Preconsolidation_Stress = 203
    Friend Const kCalc_Incr_Settlement = 300
    Friend Const kCalc_Incr_si = 301
    Friend Const kCalc_Incr_sc = 302
    Friend Const kCalc_Incr_ss = 303
    Friend Const kCalc_Incr_st = 304
    Friend Const kCalc_Incr_S = 305
    Friend Const kCalc_Total_Incr = 306
    Friend Const kCalc_Final_Settl = 307
    Friend Const kCalc_Final_si = 308
    Friend Const kCalc_Final_sc = 309
    Friend Const kCalc_Final_ss = 310
    Friend Const kCalc_Final_S = 311
    Friend Const kCalc_Layer_Settlement = 312
    Friend Const kCalc_Layer_si = 313
    Friend Const kCalc_Layer_sc = 314
    Friend Const kCalc_Layer_ss = 315
    Friend Const kCalc_Layer_Compression = 317
    Friend Const kCalc_TotLayer_si = 318
    Friend Const kCalc_TotLayer_sc = 319
    Friend Const kCalc_TotLayer_ss = 320
    Friend Const kCalc_Layer_Comp_si = 321
    Friend Const kCalc_Layer_Comp_sc = 322
    Friend Const kCalc_Layer_Comp_ss = 323
    Friend Const kCalc_Layer_Comp_st = 324
    Friend Const kCalc_Layer_Comp_Uavg = 325
    ''' <summary>
    ''' This is the layer limit, 25.
    ''' </summary>
    Friend Const kMaxLayers = 25

    'Conversion Constant
    Friend Const kConvert_To_Base = 1
    Friend Const kConvert_To_User = 2
    Friend Const kRef_Stress = 100
    ''' <summary>
    ''' The time bounds are whole numbers, so kTime_Final stays an Integer like kTime_Initial.
    ''' </summary>
    Friend Const kTime_Initial = 0
    Friend Const kTime_Final = 3650001
    Friend Const kTv90_Factor = 0.848

    'Temp Array And Coordinate Pointing Constant Level 401-440
    Friend Const kGroup_Info = 100
    Friend Const kGroup_Settings = 110
    Friend Const kGroup_Soil_Profile = 120
    Friend Const kGroup_Pore_Profile = 130
    Friend Const kGroup_Initial_Pore = 131
    Friend Const kGroup_Loads = 140
    Friend Const kGroup_Excavations = 150
    Friend Const kGroup_MeshXY = 401
    Friend Const kGroup_MeshZ = 402
    Friend Const kGroup_MeshT = 403
    ''' <summary>
    ''' kFact_Z is 100 times kFact_XY.
    ''' </summary>
    Friend Const kFact_XY = 1000
    Friend Const kFact_Z = 100000

End Module
