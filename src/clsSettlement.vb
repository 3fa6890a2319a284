Public Class clsSettlement

	''' <summary>
	''' Group whose parameters are currently loaded into the fields below. Calc_All_Settlements
	''' reloads only when the requested GroupID differs from it.
	''' </summary>
	Private Last_GroupID As Integer

	''' <summary>
	''' When true, each parameter varies linearly through the layer: value = Top + (Depth_m -
	''' Top_Depth) * Slope. When false, Bot copies Top and Slope is 0, so the top value is used at
	''' every depth.
	''' </summary>
	Private Interpolate As Boolean
	Private Top_Depth As Double
	Private Bot_Depth As Double
	Private Thickness As Double
	Private Method As Integer

	Private jj As Double
	Private Top_mi As Double, Bot_mi As Double, Slope_mi As Double
	Private Top_mir As Double, Bot_mir As Double, Slope_mir As Double
	Private Top_mc As Double, Bot_mc As Double, Slope_mc As Double
	Private Top_mr As Double, Bot_mr As Double, Slope_mr As Double
	Private Top_Ei As Double, Bot_Ei As Double, Slope_Ei As Double
	Private Top_Eir As Double, Bot_Eir As Double, Slope_Eir As Double
	Private Top_Ec As Double, Bot_Ec As Double, Slope_Ec As Double
	Private Top_Er As Double, Bot_Er As Double, Slope_Er As Double
	Private Top_e0 As Double, Bot_e0 As Double, Slope_e0 As Double
	Private Top_Cc As Double, Bot_Cc As Double
	Private Top_Ccr As Double, Bot_Ccr As Double
	Private Top_CR As Double, Bot_CR As Double, Slope_CR As Double
	Private Top_RR As Double, Bot_RR As Double, Slope_RR As Double

	Private Cx As Double
	Private Tx1 As Double
	Private Tx90 As Double
	Private Txr As Double
	Private T_Alpha As Double

	Private Const kJanbu As Integer = 1
	Private Const kConv_Non_Linear As Integer = 2
	Private Const kConv_Linear As Integer = 3

	''' <summary>
	''' Setting the cache key to -1 makes the next Calc_All_Settlements call reload parameters for
	''' any group ID other than -1.
	''' </summary>
	Friend Sub Initialize_Layer_Parameters()

		Last_GroupID = -1

	End Sub

	''' <summary>
	''' Loads every parameter the selected method needs into the shared fields and precomputes the
	''' depth slopes. Fields for methods not selected keep their previous values. If neither method
	''' text matches, Method stays 0: immediate strain then uses the E branch, and consolidation
	''' strain is always 0.
	''' </summary>
	Private Sub Get_Layers_Parameters(ByVal GroupID As Integer)

		Dim InterpolationType As String
		Dim CalcMethod As String

		Method = 0

		Interpolate = False
		InterpolationType = cVariables.Get_Base_Variable(kLayer_Display, GroupID, 0, 1)
		If InterpolationType = "Interpolate between top and bottom" Then Interpolate = True

		Top_Depth = cVariables.Get_Base_Variable(kLayer_Depth_top, GroupID, 0, 1)
		Bot_Depth = cVariables.Get_Base_Variable(kLayer_Depth_bot, GroupID, 0, 1)
		Thickness = cVariables.Get_Base_Variable(kLayer_Thickness, GroupID, 0, 1)

		CalcMethod = cVariables.Get_Base_Variable(kLayer_Method, GroupID, 0, 1)
		If CalcMethod = "Janbu j and modulus number" Then
			Method = kJanbu
		ElseIf CalcMethod = "Conventional E, e0, Cc, Cr" Then
			Method = kConv_Non_Linear
			If cVariables.Get_Base_Variable(kLayer_Response, GroupID, 0, 1) = "Linear" Then Method = kConv_Linear
		End If

		If Method = kJanbu Then
			' The j exponent is read as text and converted, so a non-numeric entry throws here.
			jj = CDbl(cVariables.Get_Base_Variable(kLayer_Janbu_j, GroupID, 0, 1))
		End If

		If Method = kJanbu Then
			Top_mi = cVariables.Get_Base_Variable(kLayer_mi_top, GroupID, 0, 1)
			If Interpolate Then
				Bot_mi = cVariables.Get_Base_Variable(kLayer_mi_bot, GroupID, 0, 1)
				' Slope per unit depth, for example Top_mi 20 and Bot_mi 40 over Thickness 10
				' gives 2, so at 2.5 below the top the modulus number is 25.
				Slope_mi = (Bot_mi - Top_mi) / Thickness
			Else
				Bot_mi = Top_mi
				Slope_mi = 0
			End If
		End If

		If Method = kJanbu Then
			Top_mir = cVariables.Get_Base_Variable(kLayer_mir_top, GroupID, 0, 1)
			If Interpolate Then
				Bot_mir = cVariables.Get_Base_Variable(kLayer_mir_bot, GroupID, 0, 1)
				Slope_mir = (Bot_mir - Top_mir) / Thickness
			Else
				Bot_mir = Top_mir
				Slope_mir = 0
			End If
		End If

		If Method = kJanbu Then
			Top_mc = cVariables.Get_Base_Variable(kLayer_mc_top, GroupID, 0, 1)
			If Interpolate Then
				Bot_mc = cVariables.Get_Base_Variable(kLayer_mc_bot, GroupID, 0, 1)
				Slope_mc = (Bot_mc - Top_mc) / Thickness
			Else
				Bot_mc = Top_mc
				Slope_mc = 0
			End If
		End If

		If Method = kJanbu Then
			Top_mr = cVariables.Get_Base_Variable(kLayer_mr_top, GroupID, 0, 1)
			If Interpolate Then
				Bot_mr = cVariables.Get_Base_Variable(kLayer_mr_bot, GroupID, 0, 1)
				Slope_mr = (Bot_mr - Top_mr) / Thickness
			Else
				Bot_mr = Top_mr
				Slope_mr = 0
			End If
		End If

		If Method <> kJanbu Then
			Top_Ei = cVariables.Get_Base_Variable(kLayer_Ei_top, GroupID, 0, 1)
			If Interpolate Then
				Bot_Ei = cVariables.Get_Base_Variable(kLayer_Ei_bot, GroupID, 0, 1)
				Slope_Ei = (Bot_Ei - Top_Ei) / Thickness
			Else
				Bot_Ei = Top_Ei
				Slope_Ei = 0
			End If
		End If

		If Method <> kJanbu Then

			Top_Eir = cVariables.Get_Base_Variable(kLayer_Eir_top, GroupID, 0, 1)
			If Interpolate Then
				Bot_Eir = cVariables.Get_Base_Variable(kLayer_Eir_bot, GroupID, 0, 1)
				Slope_Eir = (Bot_Eir - Top_Eir) / Thickness
			Else
				Bot_Eir = Top_Eir
				Slope_Eir = 0
			End If
		End If

		If Method = kConv_Linear Then
			Top_Ec = cVariables.Get_Base_Variable(kLayer_Ec_top, GroupID, 0, 1)
			If Interpolate Then
				Bot_Ec = cVariables.Get_Base_Variable(kLayer_Ec_bot, GroupID, 0, 1)
				Slope_Ec = (Bot_Ec - Top_Ec) / Thickness
			Else
				Bot_Ec = Top_Ec
				Slope_Ec = 0
			End If
		End If

		If Method = kConv_Linear Then
			Top_Er = cVariables.Get_Base_Variable(kLayer_Er_top, GroupID, 0, 1)
			If Interpolate Then
				Bot_Er = cVariables.Get_Base_Variable(kLayer_Er_bot, GroupID, 0, 1)
				Slope_Er = (Bot_Er - Top_Er) / Thickness
			Else
				Bot_Er = Top_Er
				Slope_Er = 0
			End If
		End If

		Top_e0 = cVariables.Get_Base_Variable(kLayer_e0_top, GroupID, 0, 1)
		If Interpolate Then
			Bot_e0 = cVariables.Get_Base_Variable(kLayer_e0_bot, GroupID, 0, 1)
			Slope_e0 = (Bot_e0 - Top_e0) / Thickness
		Else
			Bot_e0 = Top_e0
			Slope_e0 = 0
		End If

		' Cc is read at both ends, but what gets interpolated is CR = Cc/(1+e0), so each end uses
		' its own e0. Example: Cc 0.3 and e0 0.5 give CR 0.2. This requires e0 to be loaded first.
		If Method = kConv_Non_Linear Then
			Top_Cc = cVariables.Get_Base_Variable(kLayer_Index_Cc_top, GroupID, 0, 1)
			Bot_Cc = cVariables.Get_Base_Variable(kLayer_Index_Cc_bot, GroupID, 0, 1)
			If Interpolate Then
				Top_CR = Top_Cc / (1 + Top_e0)
				Bot_CR = Bot_Cc / (1 + Bot_e0)
				Slope_CR = (Bot_CR - Top_CR) / Thickness
			Else
				' Without interpolation the bottom index is forced equal to the top one, so
				' validation effectively compares top values only.
				Bot_Cc = Top_Cc
				Top_CR = Top_Cc / (1 + Top_e0)
				Bot_CR = Top_CR
				Slope_CR = 0
			End If
		End If

		If Method = kConv_Non_Linear Then
			Top_Ccr = cVariables.Get_Base_Variable(kLayer_Index_Ccr_top, GroupID, 0, 1)
			Bot_Ccr = cVariables.Get_Base_Variable(kLayer_Index_Ccr_bot, GroupID, 0, 1)
			If Interpolate Then
				Top_RR = Top_Ccr / (1 + Top_e0)
				Bot_RR = Bot_Ccr / (1 + Bot_e0)
				Slope_RR = (Bot_RR - Top_RR) / Thickness
			Else
				Bot_Ccr = Top_Ccr
				Top_RR = Top_Ccr / (1 + Top_e0)
				Bot_RR = Top_RR
				Slope_RR = 0
			End If
		End If

		Cx = cVariables.Get_Base_Variable(kLayer_Cx, GroupID, 0, 1)
		Tx1 = cVariables.Get_Base_Variable(kLayer_tx1, GroupID, 0, 1)
		Tx90 = cVariables.Get_Base_Variable(kLayer_tx90, GroupID, 0, 1)
		Txr = cVariables.Get_Base_Variable(kLayer_txr, GroupID, 0, 1)

		' Clamping keeps Tx90 and Txr positive so the secondary log ratio has a positive divisor.
		' T_Alpha is the elapsed span from Tx1 to Txr.
		If Tx1 < 0 Then Tx1 = 0
		If Tx90 <= 0 Then Tx90 = 1
		If Txr <= 0 Then Txr = 1
		T_Alpha = Txr - Tx1


		Last_GroupID = GroupID

	End Sub

	''' <summary>
	''' Returns an array whose slots 1 to 3 hold immediate, consolidation and secondary strain, each
	''' times dDepth. Slot 0 is unused. Stresses are normalised first so the log-based formulas
	''' never see zero or negative values.
	''' </summary>
	Friend Function Calc_All_Settlements(ByVal GroupID As Integer, ByVal Depth_m As Double, _
		ByVal IES As Double, ByVal PCS As Double, ByVal FES As Double, _
		ByVal dDepth As Integer, ByVal Time As Integer) As Double()

		Dim rVal(3) As Double
		Dim rValMult(4) As Double

		If GroupID <> Last_GroupID Then Get_Layers_Parameters(GroupID)

		' Negative stresses are shifted to zero while keeping FES - IES unchanged. For example,
		' IES -5 and FES 20 become 0 and 25, then the zero rule below makes them 0.001 and 25.001.
		If IES < 0 Then
			FES = FES - IES
			IES = 0
		End If
		If FES < 0 Then
			IES = IES - FES
			FES = 0
		End If
		If IES = 0 Then
			IES = 0.001
			FES = FES + 0.001
		End If
		If FES = 0 Then
			FES = 0.001
			IES = IES + 0.001
		End If
		' PCS is clamped into the loading range. When unloading (FES < IES) it ends up equal to
		' FES, but the unloading branches never use PCS.
		If PCS < IES Then PCS = IES
		If PCS > FES Then PCS = FES


		Dim DeltaStress As Double

		DeltaStress = FES - IES

		' With equal stresses both immediate and consolidation strain stay 0.
		If DeltaStress <> 0 Then

			rVal(1) = Calc_Strain_Immediate_si(Depth_m, IES, FES, PCS)
			rVal(2) = Calc_Strain_Consolidation_sc(Depth_m, IES, FES, PCS)

		End If

		' Secondary strain is added only when Time equals this exact value; any other Time leaves
		' slot 3 at 0.
		If Time = kTime_Final Then
			rVal(3) = Calc_Strain_Secondary_ss(Depth_m)
		End If

		rValMult(1) = rVal(1) * dDepth
		rValMult(2) = rVal(2) * dDepth
		rValMult(3) = rVal(3) * dDepth
		Calc_All_Settlements = rValMult


	End Function

	''' <summary>
	''' Splits the load at PCS: the part above PCS uses the virgin modulus (mi or Ei) and the part
	''' below uses the recompression modulus (mir or Eir). Unloading yields negative strain through
	''' the recompression modulus only.
	''' </summary>
	Private Function Calc_Strain_Immediate_si(ByVal Depth_m As Double, _
		ByVal IES As Double, ByVal FES As Double, ByVal PCS As Double) As Double


		Dim rVal As Double = 0
		Dim EPS As Integer = 100000
		Dim Z_eff As Double
		Dim mi As Double
		Dim mir As Double
		Dim Ei As Double
		Dim Eir As Double

		Z_eff = Depth_m - Top_Depth   ' note this is effective depth, not true depth

		If Method = kJanbu Then
			mi = Top_mi
			mir = Top_mir
			If Interpolate = True Then
				mi = Z_eff * Slope_mi + Top_mi
				mir = Z_eff * Slope_mir + Top_mir
			End If

			If FES > IES Then
				' Example: IES 50, PCS 80, FES 120, mi 100, mir 300 give 40/100/100000 +
				' 30/300/100000 = 5e-6. A non-positive modulus drops its term.
				If mi > 0 Then rVal = ((FES - PCS) / mi) / EPS
				If mir > 0 Then rVal = rVal + ((PCS - IES) / mir) / EPS

			ElseIf FES < IES Then
				If mir > 0 Then rVal = ((FES - IES) / mir) / EPS
			Else
				rVal = 0
			End If
		Else
			Ei = Top_Ei
			Eir = Top_Eir
			If Interpolate = True Then
				Ei = Z_eff * Slope_Ei + Top_Ei
				Eir = Z_eff * Slope_Eir + Top_Eir
			End If
			If FES > IES Then
				If Ei > 0 Then rVal = (FES - PCS) / Ei
				If Eir > 0 Then rVal = rVal + (PCS - IES) / Eir
			ElseIf FES < IES Then
				If Eir > 0 Then rVal = (FES - IES) / Eir
			Else
				rVal = 0
			End If
		End If

		Calc_Strain_Immediate_si = rVal
	End Function

	Private Function Calc_Strain_Consolidation_sc(ByVal Depth_m As Double, _
		ByVal IES As Double, ByVal FES As Double, ByVal PCS As Double) As Double


		Dim rVal As Double = 0
		Dim EPS As Integer = 100000
		Dim Z_eff As Double

		Dim mc As Double
		Dim mr As Double
		Dim Ec As Double
		Dim Er As Double
		Dim CR As Double
		Dim RR As Double

		Z_eff = Depth_m - Top_Depth   ' note this is effective depth, not true depth

		If Method = kJanbu Then
			mc = Top_mc
			mr = Top_mr
			If Interpolate = True Then
				mc = Z_eff * Slope_mc + Top_mc
				mr = Z_eff * Slope_mr + Top_mr
			End If

			' Select Case on a Double matches only exactly 0 or 1. Any other j uses the general
			' power form.
			Select Case jj
				Case 0    ' j = 0
					If FES > IES Then
						' With j = 0 the strain is logarithmic in stress. IES must be positive,
						' which the 0.001 floor in Calc_All_Settlements ensures.
						If mc > 0 Then rVal = Math.Log(FES / PCS) / mc
						If mr > 0 Then rVal = rVal + Math.Log(PCS / IES) / mr

					ElseIf FES < IES Then
						If mr > 0 Then rVal = Math.Log(FES / IES) / mr
					Else
						rVal = 0
					End If

				Case 1    ' j = 1
					If FES > IES Then
						If mc > 0 Then rVal = ((FES - PCS) / mc) / EPS
						If mr > 0 Then rVal = rVal + ((PCS - IES) / mr) / EPS

					ElseIf FES < IES Then
						If mr > 0 Then rVal = ((FES - IES) / mr) / EPS
					Else
						rVal = 0
					End If

				Case Else

					If FES > IES Then
						' Stresses are scaled by EPS before raising to j. Example: j 0.5, mc 10,
						' PCS = IES = 25000, FES 100000 give (1 - 0.5)/(10*0.5) = 0.1.
						If mc > 0 Then rVal = ((FES / EPS) ^ jj - (PCS / EPS) ^ jj) / (mc * jj)
						If mr > 0 Then rVal = rVal + ((PCS / EPS) ^ jj - (IES / EPS) ^ jj) / (mr * jj)
					ElseIf FES < IES Then
						If mr > 0 Then rVal = ((FES / EPS) ^ jj - (IES / EPS) ^ jj) / (mr * jj)
					Else
						rVal = 0
					End If
			End Select
		End If

		' Same split at PCS as the immediate E branch, using the consolidation moduli Ec and Er.
		If Method = kConv_Linear Then
			Ec = Top_Ec
			Er = Top_Er
			If Interpolate = True Then
				Ec = Z_eff * Slope_Ec + Top_Ec
				Er = Z_eff * Slope_Er + Top_Er
			End If
			If FES > IES Then
				If Ec > 0 Then rVal = (FES - PCS) / Ec
				If Er > 0 Then rVal = rVal + (PCS - IES) / Er
			ElseIf FES < IES Then
				If Er > 0 Then rVal = (FES - IES) / Er
			Else
				rVal = 0
			End If
		End If

		If Method = kConv_Non_Linear Then
			CR = Top_CR
			RR = Top_RR
			If Interpolate = True Then
				CR = Z_eff * Slope_CR + Top_CR
				RR = Z_eff * Slope_RR + Top_RR
			End If

			If FES > IES Then
				' Example: CR 0.2, RR 0.02, IES 50, PCS 100, FES 200 give 0.2*log10(2) +
				' 0.02*log10(2), about 0.0662.
				rVal = CR * Math.Log10(FES / PCS)
				rVal = rVal + RR * Math.Log10(PCS / IES)
			ElseIf FES < IES Then
				rVal = RR * Math.Log10(FES / IES)
			Else
				rVal = 0
			End If
		End If


		Calc_Strain_Consolidation_sc = rVal
	End Function

	''' <summary>
	''' Uses e0 at the given depth. Stays 0 unless Cx is positive and the span T_Alpha exceeds Tx90.
	''' Example: Cx 0.02, e0 1, T_Alpha 100, Tx90 10 give 0.01*log10(10) = 0.01.
	''' </summary>
	Private Function Calc_Strain_Secondary_ss(ByVal Depth_m As Double) As Double
		Dim rVal As Double = 0

		Dim Z_eff As Double
		Dim e0 As Double

		Z_eff = Depth_m - Top_Depth   ' note this is effective depth, not true depth

		e0 = Top_e0
		If Interpolate = True Then
			e0 = Z_eff * Slope_e0 + Top_e0
		End If


		If (Cx > 0) And (T_Alpha > Tx90) Then
			rVal = (Cx / (1 + e0)) * Math.Log10(T_Alpha / Tx90)
		End If


		Calc_Strain_Secondary_ss = rVal
	End Function


	''' <summary>
	''' Returns an empty string when the parameters are consistent or Thickness is not positive;
	''' otherwise it returns a message naming the layer. Each failing check replaces rString rather
	''' than appending, so only the last failure's message is returned.
	''' </summary>
	Friend Function Validate_Settlement_Parameters(ByVal GroupID As Integer) As String

		Dim ErrString As String
		Dim LayerName As String

		Dim rString As String = ""

		LayerName = ""

		' Loads directly rather than through the cache, which also updates Last_GroupID for later
		' Calc_All_Settlements calls.
		Get_Layers_Parameters(GroupID)
		If Thickness <= 0 Then Return ""
		LayerName = "'" & cVariables.Get_Base_Variable(kLayer_Name, GroupID, 0, 1) & "'"

		ErrString = "Invalid compressibility parameters in layer " & LayerName & ".  "

		If Method = kJanbu Then
			' Top and bottom pairs are checked separately, so an interpolated layer must satisfy
			' the ordering at both ends.
			If Top_mir < Top_mi Or Bot_mir < Bot_mi Then
				rString = ErrString
				rString = rString & "The immediate recompression modulus number can't be smaller than the compression modulus number.  "
				rString = rString & "Revise soil parameters before proceding."
			End If
		End If

		If Method = kJanbu Then
			If (Top_mr < Top_mc) Or (Bot_mr < Bot_mc) Then
				rString = ErrString
				rString = rString & "The recompression modulus number can't be smaller than the virgin modulus number.  "
				rString = rString & "Revise soil parameters before proceding."
			End If
		End If

		If Method = kConv_Linear Then
			If (Top_Er < Top_Ec) Or (Bot_Er < Bot_Ec) Then
				rString = ErrString
				rString = rString & "The recompression modulus can't be smaller than the compression modulus.  "
				rString = rString & "Revise soil parameters before proceding."
			End If
		End If

		If Method <> kJanbu Then
			If (Top_Eir < Top_Ei) Or (Bot_Eir < Bot_Ei) Then
				rString = ErrString
				rString = rString & "The immediate recompression modulus can't be smaller than the compression modulus.  "
				rString = rString & "Revise soil parameters before proceding."
			End If
		End If

		If Method = kConv_Non_Linear Then
			' Index checks run the opposite way to the modulus checks: recompression must not
			' exceed compression.
			If (Top_Ccr > Top_Cc) Or (Bot_Ccr > Bot_Cc) Then
				rString = ErrString
				rString = rString & "The recompression index can't be larger than the compression index.  "
				rString = rString & "Revise soil parameters before proceding."
			End If
		End If

		Validate_Settlement_Parameters = rString

	End Function

End Class
