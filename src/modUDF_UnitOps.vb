Imports ExcelDna.Integration
''' <summary>
''' Computes steady-state mass and energy balances for steam-system equipment. Each piece is a
''' hidden Excel worksheet function that returns either one Double or a one-column Double array,
''' which Excel spills down a range. Every function follows the same path. It presets its outputs to
''' -1, or to zero in Header_int, Header_int_OLD and PwrFctCorx_int. It stops early when
''' CantCalculate(Name) is true and shows the wait cursor on myCalcLog when bShowLog is set. It then
''' checks inputs, logging each rejection through AddErrorLog under Name, and fills missing states
''' from the steam-property routines (TsatP_int, HPT_int, HsatPX_int, XPH_int, TPH_int, SPH_int,
''' HPS_int, Hout_isentr). Finally it applies the balance and records success with AddSqnceLog. Any
''' runtime error jumps to a trailing label that clears Err and returns the preset result, and an
''' enthalpy argument of zero or below generally means the function should supply a value itself.
''' </summary>
Public Module modUDF_UnitOps
    '***********************************************************************************
    '  Functions related to desuperheater
    '***********************************************************************************
    ' Desuperheating calcs (X, mass basis)
    ' F_in * H_i + F_wtr * H_wtr = (F_in + F_wtr) * H_f
    ' F_wtr = F_in * (H_i - H_f) / (H_f - H_wtr)
    <ExcelFunction(IsHidden:=True)>
    Public Function Desup_F_out_int(ByVal Name As String, F_in As Double, P_in As Double, H_in As Double, P_out As Double, T_out As Double, H_wtr As Double, H_out As Double) As Double(,)
        'F_out - outlet flow rate and flow of water added
        Dim F_wtr As Double, aOut_int(1, 0) As Double
        ' Both rows start at -1, the value every early exit and the error handler hand back, so a
        ' caller can tell failure from a computed flow; on success row 0 becomes the outlet steam
        ' flow and row 1 the water added.
        aOut_int(0, 0) = -1
        aOut_int(1, 0) = -1
        ' CantCalculate is consulted before anything else, so when it is true nothing is logged
        ' and the -1 pair comes straight back.
        If CantCalculate(Name) Then Return aOut_int
        If bShowLog Then myCalcLog.UseWaitCursor = True
        ' From here on any runtime error in a property call or in the arithmetic lands at L1.
        On Error GoTo L1
        ' Desuperheating here follows a pressure letdown, so an outlet pressure equal to or above
        ' the inlet is refused.
        If P_out >= P_in Then
            AddErrorLog("P_out must be lower than P_in.", Name)
            Return aOut_int
        End If
        ' The 0.1 margin puts the lowest accepted outlet temperature just above saturation; a
        ' non-positive result is taken by the next check as a failed lookup at P_out.
        Dim Tsat_out As Double = TsatP_int(P_out) + 0.1
        If Tsat_out <= 0 Then
            AddErrorLog("Invalid outlet pressure.", Name)
            Return aOut_int
        End If
        ' The comparison is exact, so any other value, however close, is used as given and must
        ' clear the saturation check below.
        If T_out = gc_TzeroC Then T_out = Tsat_out 'default case if temp is not specified (superheat = enough to avoid condensation)
        If T_out < Tsat_out Then
            AddErrorLog("T_out must be above T_sat.", Name)
            Return aOut_int
        End If
        ' A positive H_out argument is used directly and only zero or below is computed from P_out
        ' and T_out, though T_out is still checked against saturation above either way.
        If H_out <= 0 Then
            H_out = HPT_int(P_out, T_out)
            If H_out <= 0 Then
                AddErrorLog("Invalid outlet conditions.", Name)
                GoTo L1
            End If
        End If
        ' Only an exact zero triggers the default; a negative H_in passes through unchanged.
        If H_in = 0 Then H_in = HsatPX_int(P_in, 1) + 300 'default condition if no H_in is given
        ' An outlet enthalpy above the inlet would need heat added rather than water, so it is
        ' stopped before the balance.
        If H_out > H_in Then
            AddErrorLog("T_out too high for this P_out.", Name)
            Return aOut_int
        End If
        ' Example: F_in = 100, H_in = 3000, H_out = 2800, H_wtr = 400 give F_wtr = 100 × 200 /
        ' 2400 = 8.333 and an outlet of 108.333, and 100×3000 + 8.333×400 equals 108.333×2800.
        ' Water hotter than H_out turns the denominator negative, which the next check rejects.
        F_wtr = F_in * (H_in - H_out) / (H_out - H_wtr)
        If F_wtr < 0 Then
            AddErrorLog("Negative water flow calculated.", Name)
            Return aOut_int
        End If
        aOut_int(0, 0) = F_in + F_wtr
        aOut_int(1, 0) = F_wtr
        AddSqnceLog("Desup_F_out OK.", Name)
        Return aOut_int
' Shared error exit: Err.Clear and On Error GoTo 0 reset error handling before the still-preset -1
' pair is returned.
L1:
        Err.Clear()
        On Error GoTo 0
        Return aOut_int
    End Function


    ''' <summary>
    ''' Same checks and defaults as Desup_F_out_int, but the known flow is the outlet: F_out×H_out =
    ''' (F_out − F_wtr)×H_in + F_wtr×H_wtr gives the water, and the inlet steam is what remains.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)>
    Public Function Desup_F_in_int(ByVal Name As String, P_in As Double, H_in As Double, F_out As Double, P_out As Double, T_out As Double, H_wtr As Double, H_out As Double) As Double(,)
        'Inlet steam flow rate and flow of water added
        Dim F_wtr As Double, aOut_int(1, 0) As Double
        aOut_int(0, 0) = -1
        aOut_int(1, 0) = -1
        If CantCalculate(Name) Then Return aOut_int
        If bShowLog Then myCalcLog.UseWaitCursor = True
        On Error GoTo L1
        If P_out >= P_in Then
            AddErrorLog("P_out must be lower than P_in.", Name)
            Return aOut_int
        End If
        Dim Tsat_out As Double = TsatP_int(P_out) + 0.1
        If Tsat_out <= 0 Then
            AddErrorLog("Invalid outlet pressure.", Name)
            Return aOut_int
        End If
        If T_out = gc_TzeroC Then T_out = Tsat_out 'default case if temp is not specified (superheat = enough to avoid condensation)
        If T_out < Tsat_out Then
            AddErrorLog("T_out must be above T_sat.", Name)
            Return aOut_int
        End If
        If H_out <= 0 Then
            H_out = HPT_int(P_out, T_out)
            If H_out <= 0 Then
                AddErrorLog("Invalid outlet conditions.", Name)
                GoTo L1
            End If
        End If
        If H_in = 0 Then H_in = HsatPX_int(P_in, 1) + 300 'default condition if no H_in is given
        If H_out > H_in Then
            AddErrorLog("T_out too high for this P_out.", Name)
            Return aOut_int
        End If
        ' Example with the states used for Desup_F_out_int: F_out = 108.333, H_in = 3000, H_out =
        ' 2800, H_wtr = 400 give F_wtr = 108.333 × 200 / 2600 = 8.333 and an inlet of 100, so the
        ' two functions invert each other.
        F_wtr = F_out * (H_in - H_out) / (H_in - H_wtr)
        If F_wtr < 0 Then
            AddErrorLog("Negative water flow calculated.", Name)
            Return aOut_int
        End If
        ' Row 0 is the inlet steam flow and row 1 the water.
        aOut_int(0, 0) = F_out - F_wtr
        aOut_int(1, 0) = F_wtr
        AddSqnceLog("Desup_F_in OK.", Name)
        Return aOut_int
L1:
        Err.Clear()
        On Error GoTo 0
        Return aOut_int
    End Function

    ''' <summary>
    ''' Sizes the desuperheater from the water flow: the inlet steam this much water can cool from
    ''' H_in to H_out. Unlike the two functions above, T_out has no 273.15 default and H_in no zero
    ''' default, so both must be supplied.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)>
    Public Function Desup_F_wtr_int(ByVal Name As String, P_in As Double, H_in As Double, F_wtr As Double, H_wtr As Double, P_out As Double, T_out As Double, H_out As Double) As Double(,)
        'any incoming water temperature - H_out is low grade steam
        Dim F_expansion As Double, aOut_int(1, 0) As Double

        aOut_int(0, 0) = -1
        aOut_int(1, 0) = -1
        If CantCalculate(Name) Then Return aOut_int
        If bShowLog Then myCalcLog.UseWaitCursor = True
        On Error GoTo L1
        If P_out >= P_in Then
            AddErrorLog("P_out must be lower than P_in.", Name)
            Return aOut_int
        End If
        Dim Tsat_out As Double = TsatP_int(P_out) + 0.1
        If Tsat_out <= 0 Then
            AddErrorLog("Invalid outlet pressure.", Name)
            Return aOut_int
        End If
        If T_out < Tsat_out Then
            AddErrorLog("T_out must be above T_sat.", Name)
            Return aOut_int
        End If
        If H_out <= 0 Then
            H_out = HPT_int(P_out, T_out)
            If H_out <= 0 Then
                AddErrorLog("Invalid outlet conditions.", Name)
                GoTo L1
            End If
        End If
        If H_out > H_in Then
            AddErrorLog("T_out too high for this P_out.", Name)
            Return aOut_int
        End If
        ' Heat the steam gives up, F_expansion×(H_in − H_out), equals heat the water takes,
        ' F_wtr×(H_out − H_wtr). Example: F_wtr = 8.333, H_wtr = 400, H_out = 2800, H_in = 3000
        ' give 8.333 × 2400 / 200 = 100, the same case as above.
        F_expansion = F_wtr * (H_out - H_wtr) / (H_in - H_out)
        If F_expansion < 0 Then
            AddErrorLog("Negative inlet steam flow calculated.", Name)
            Return aOut_int
        End If
        ' Row 0 is the inlet steam and row 1 the combined outlet flow.
        aOut_int(0, 0) = F_expansion
        aOut_int(1, 0) = F_expansion + F_wtr
        AddSqnceLog("Desup_from_F_wtr OK.", Name)
        Return aOut_int
L1:
        Err.Clear()
        On Error GoTo 0
        Return aOut_int
    End Function
    '***********************************************************************************
    '  Functions related to flash and liquid/gas separator
    '***********************************************************************************
    <ExcelFunction(IsHidden:=True)>
    Public Function LD_T_out_int(ByVal Name As String, P_in As Double, H_in As Double, P_out As Double) As Double
        ' Letdown at constant enthalpy: the outlet temperature is the temperature at P_out that
        ' has the unchanged inlet enthalpy.
        If CantCalculate(Name) Then Return -1
        If bShowLog Then myCalcLog.UseWaitCursor = True
        On Error GoTo L0
        If P_out >= P_in Then
            AddErrorLog("P_out must be lower than P_in.", Name)
            Return -1
        End If
        ' No saturation lookup is made; the value is whatever TPH_int returns for P_out and H_in,
        ' and a non-positive result counts as failure.
        Dim T_out As Double = TPH_int(P_out, H_in)
        If T_out <= 0 Then
            AddErrorLog("Failed to calculate T_out.", Name)
            Return -1
        End If
        LD_T_out_int = T_out
        AddSqnceLog("LD_T_out OK.", Name)
        Exit Function
L0:
        Err.Clear()
        On Error GoTo 0
        Return -1
    End Function
    '***********************************************************************************
    '  Functions related to turbines
    '***********************************************************************************
    <ExcelFunction(IsHidden:=True)>
    Public Function Turbine_W1_int(ByVal Name As String, F_in As Double, P_in As Double, H_in As Double, P_out As Double, Eff As Double) As Double(,)
        ' Shaft work of an expansion at a given isentropic efficiency; the three rows are work,
        ' outlet enthalpy and outlet quality, all preset to -1.
        Dim aOut_int(2, 0) As Double, W_out As Double, H_out As Double, Qual_out As Double
        aOut_int(0, 0) = -1
        aOut_int(1, 0) = -1
        aOut_int(2, 0) = -1
        If CantCalculate(Name) Then Return aOut_int
        If bShowLog Then myCalcLog.UseWaitCursor = True
        On Error GoTo L0
        If F_in < 0 Then
            AddErrorLog("Negative inlet flow.", Name)
            Return aOut_int
        End If
        If P_out >= P_in Then
            AddErrorLog("P_out must be lower than P_in.", Name)
            Return aOut_int
        End If
        ' Zero is the only value replaced, so a negative or above-one efficiency still fails the
        ' next check.
        If Eff = 0 Then Eff = 0.5 'This is a big assumption!!! If not making any steam, set eff > 0 for boiler calc. and dimension output.
        If Eff <= 0 Or Eff > 1 Then
            AddErrorLog("Invalid isentropic efficiency.", Name)
            Return aOut_int
        End If
        If H_in = 0 Then H_in = HsatPX_int(P_in, 1) + 300 'default condition if no H_in is given
        Dim Delta_H_ent As Double = 0
        ' Delta_H_ent is zeroed, passed in and read after the call, and the work below is built on
        ' that value; the final True is what the expansion functions pass, while Compress_W1_int
        ' passes False.
        H_out = Hout_isentr(P_in, H_in, P_out, Eff, Delta_H_ent, True)
        If H_out <= 0 Then
            AddErrorLog("Error in Hout_isentr.", Name)
            Return aOut_int
        End If
        ' Any quality outside 0 to 1 is treated as a failed property call.
        Qual_out = XPH_int(P_out, H_out)
        If Qual_out < 0 Or Qual_out > 1 Then
            AddErrorLog("Error in XPH_int.", Name)
            Return aOut_int
        End If
        ' Example: F_in = 10 and Delta_H_ent = 200 give W_out = 2000, in the caller's flow units
        ' times enthalpy units.
        W_out = F_in * Delta_H_ent
        If W_out < 0 Then
            AddErrorLog("Negative shaftwork calculated.", Name)
            Return aOut_int
        End If
        aOut_int(0, 0) = W_out
        aOut_int(1, 0) = H_out
        aOut_int(2, 0) = Qual_out
        AddSqnceLog("Turbine_W1 OK.", Name)
        Return aOut_int
L0:
        Err.Clear()
        On Error GoTo 0
        Return aOut_int
    End Function
    ''' <summary>
    ''' Inverse of Turbine_W1_int: from the shaft work it finds the steam flow, with the same
    ''' efficiency default and the same three-row layout, flow first.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)>
    Public Function Turbine_F1_int(ByVal Name As String, W_out As Double, P_in As Double, H_in As Double, P_out As Double, Eff As Double) As Double(,)
        Dim F_in As Double, H_out As Double, Qual_out As Double, aOut_int(2, 0) As Double
        aOut_int(0, 0) = -1
        aOut_int(1, 0) = -1
        aOut_int(2, 0) = -1
        If CantCalculate(Name) Then Return aOut_int
        If bShowLog Then myCalcLog.UseWaitCursor = True
        On Error GoTo L1
        If W_out < 0 Then
            AddErrorLog("Invalid shaftwork value.", Name)
            Return aOut_int
        End If
        If P_out >= P_in Then
            AddErrorLog("P_out must be lower than P_in.", Name)
            Return aOut_int
        End If
        If Eff = 0 Then Eff = 0.5 'This is a big assumption!!! If not making any steam, set eff > 0 for boiler calc. and dimension output.
        If Eff <= 0 Or Eff > 1 Then
            AddErrorLog("Invalid isentropic efficiency.", Name)
            Return aOut_int
        End If
        If H_in = 0 Then H_in = HsatPX_int(P_in, 1) + 300 'default condition if no H_in is given
        Dim Delta_H_ent As Double = 0
        H_out = Hout_isentr(P_in, H_in, P_out, Eff, Delta_H_ent, True)
        If H_out <= 0 Then
            AddErrorLog("Error in Hout_isentr.", Name)
            Return aOut_int
        End If
        ' Zero work is answered directly with zero flow, so it never reaches the division or the
        ' small-drop check.
        If W_out = 0 Then
            F_in = 0
        Else
            ' A drop below 1e-10 is sent to the handler, which returns the -1 rows. Example: W_out
            ' = 2000 over Delta_H_ent = 200 gives F_in = 10, matching Turbine_W1_int.
            If Delta_H_ent < 1 / 10000000000 Then
                AddErrorLog("Enthalpy drop too small.", Name)
                GoTo L1
            End If
            F_in = W_out / Delta_H_ent
        End If
        Qual_out = XPH_int(P_out, H_out)
        If Qual_out < 0 Or Qual_out > 1 Then
            AddErrorLog("Error in XPH_int.", Name)
            Return aOut_int
        End If
        aOut_int(0, 0) = F_in
        aOut_int(1, 0) = H_out
        aOut_int(2, 0) = Qual_out
        AddSqnceLog("Turbine_F1 OK.", Name)
        Return aOut_int
L1:
        Err.Clear()
        On Error GoTo 0
        Return aOut_int
    End Function
    ''' <summary>
    ''' Back-calculates isentropic efficiency from a known flow and work; the rows are efficiency,
    ''' outlet enthalpy and quality.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)>
    Public Function Turb_Effic2_int(ByVal Name As String, F_in As Double, P_in As Double, H_in As Double, P_out As Double, W_out As Double) As Double(,)
        Dim Effic As Double, H_out As Double, Qual_out As Double, H_out_ideal As Double, aOut_int(2, 0) As Double

        aOut_int(0, 0) = -1
        aOut_int(1, 0) = -1
        aOut_int(2, 0) = -1
        If CantCalculate(Name) Then Return aOut_int
        If bShowLog Then myCalcLog.UseWaitCursor = True
        On Error GoTo L1
        If F_in < 0 Then
            AddErrorLog("Invalid inlet flow value.", Name)
            Return aOut_int
        End If
        If W_out < 0 Then
            AddErrorLog("Invalid shaftwork value.", Name)
            Return aOut_int
        End If
        If P_out >= P_in Then
            AddErrorLog("P_out must be lower than P_in.", Name)
            Return aOut_int
        End If
        If H_in = 0 Then H_in = HsatPX_int(P_in, 1) + 300 'default condition if no H_in is given
        Dim Delta_H_ent As Double = 0
        ' Called at efficiency 1 only to obtain the ideal drop in Delta_H_ent; H_out_ideal receives the
        ' returned enthalpy and is used solely to detect failure.
        H_out_ideal = Hout_isentr(P_in, H_in, P_out, 1, Delta_H_ent, True)
        If H_out_ideal <= 0 Then
            AddErrorLog("Error in Hout_isentr.", Name)
            Return aOut_int
        End If
        If F_in > 0 Then
            If Delta_H_ent < 1 / 10000000000 Then
                AddErrorLog("Enthalpy drop too small.", Name)
                GoTo L1
            End If
            ' Efficiency is actual specific work over the ideal drop. Example: W_out = 1500, F_in
            ' = 10, Delta_H_ent = 300 give 1500/10/300 = 0.5, and the second Hout_isentr call then
            ' gives the outlet at that efficiency.
            Effic = W_out / F_in / Delta_H_ent
            If Effic > 1 Then
                AddErrorLog("Infeasible efficiency calculated.", Name)
                Return aOut_int
            End If
            H_out = Hout_isentr(P_in, H_in, P_out, Effic, Delta_H_ent, True)
        Else
            Effic = 0 'No error, just no flow anyway
            ' With no flow the outlet is taken at the inlet enthalpy, so the quality below is
            ' evaluated at P_out with H_in.
            H_out = H_in
        End If
        Qual_out = XPH_int(P_out, H_out)
        If Qual_out < 0 Or Qual_out > 1 Then
            AddErrorLog("Error in XPH_int.", Name)
            Return aOut_int
        End If
        aOut_int(0, 0) = Effic
        aOut_int(1, 0) = H_out
        aOut_int(2, 0) = Qual_out
        AddSqnceLog("Turb_Effic2 OK.", Name)
        Return aOut_int
L1:
        Err.Clear()
        On Error GoTo 0
        Return aOut_int
    End Function
    <ExcelFunction(IsHidden:=True)>
    Public Function Turb_Effic1_int(ByVal Name As String, P_in As Double, H_in As Double, P_out As Double, T_out As Double) As Double
        ' Efficiency from known inlet and outlet states: actual drop H_in − H_out over the ideal
        ' drop to P_out; H_in is used as given, with no zero default.
        Dim Delta_H_ent As Double, H_out As Double, Effic As Double
        If CantCalculate(Name) Then Return -1
        If bShowLog Then myCalcLog.UseWaitCursor = True
        On Error GoTo L0
        If P_out >= P_in Then
            AddErrorLog("P_out must be lower than P_in.", Name)
            Return -1
        End If
        H_out = HPT_int(P_out, T_out)
        If H_out <= 0 Then
            AddErrorLog("Invalid outlet conditions.", Name)
            Return -1
        End If
        ' The returned enthalpy is only checked for failure; the ideal drop arrives through
        ' Delta_H_ent.
        If Hout_isentr(P_in, H_in, P_out, 1, Delta_H_ent, True) <= 0 Then
            AddErrorLog("Error in Hout_isentr.", Name)
            Return -1
        End If
        If Delta_H_ent < 1 / 10000000000 Then
            AddErrorLog("Enthalpy drop too small.", Name)
            Return -1
        End If
        ' Example: H_in = 3200, H_out = 3000 and an ideal drop of 250 give 200/250 = 0.8; a value
        ' outside 0 to 1 cannot come from this inlet state and is rejected.
        Effic = (H_in - H_out) / Delta_H_ent
        If Effic < 0 Or Effic > 1 Then
            AddErrorLog("Infeasible efficiency calculated.", Name)
            Return -1
        End If
        Turb_Effic1_int = Effic
        AddSqnceLog("Turb_Effic1 OK.", Name)
        Exit Function
L0:
        Err.Clear()
        On Error GoTo 0
        Return -1
    End Function

    '***********************************************************************************
    '  Functions related to pumps, compressors and fans
    '***********************************************************************************
    <ExcelFunction(IsHidden:=True)>
    Public Function Compress_W1_int(ByVal Name As String, F_in As Double, P_in As Double, H_in As Double, P_out As Double, Eff As Double) As Double(,)
        ' Counterpart of Turbine_W1_int for raising pressure, with the same defaults, checks and
        ' three rows; P_out equal to P_in is accepted here.
        Dim aOut_int(2, 0) As Double, W_out As Double, H_out As Double, Qual_out As Double
        aOut_int(0, 0) = -1
        aOut_int(1, 0) = -1
        aOut_int(2, 0) = -1
        If CantCalculate(Name) Then Return aOut_int
        If bShowLog Then myCalcLog.UseWaitCursor = True
        On Error GoTo L0
        If F_in < 0 Then
            AddErrorLog("Negative inlet flow.", Name)
            Return aOut_int
        End If
        If P_out < P_in Then
            AddErrorLog("P_out must NOT be lower than P_in.", Name)
            Return aOut_int
        End If
        If Eff = 0 Then Eff = 0.5 'This is a big assumption! If not making any steam, dimension the output and set Eff > 0 for boiler calc.
        If Eff <= 0 Or Eff > 1 Then
            AddErrorLog("Invalid isentropic efficiency.", Name)
            Return aOut_int
        End If
        If H_in = 0 Then H_in = HsatPX_int(P_in, 1) + 300 'default condition if no H_in is given
        Dim Delta_H_ent As Double = 0
        H_out = Hout_isentr(P_in, H_in, P_out, Eff, Delta_H_ent, False)
        If H_out <= 0 Then
            AddErrorLog("Error in Hout_isentr.", Name)
            Return aOut_int
        End If
        Qual_out = XPH_int(P_out, H_out)
        If Qual_out < 0 Or Qual_out > 1 Then
            AddErrorLog("Error in XPH_int.", Name)
            Return aOut_int
        End If
        ' With a non-negative flow, a negative product can only come from a negative Delta_H_ent,
        ' and that case is rejected.
        W_out = F_in * Delta_H_ent
        If W_out < 0 Then
            AddErrorLog("Negative shaftwork calculated.", Name)
            Return aOut_int
        End If
        aOut_int(0, 0) = W_out
        aOut_int(1, 0) = H_out
        aOut_int(2, 0) = Qual_out
        AddSqnceLog("Compress_W1 OK.", Name)
        Return aOut_int
L0:
        Err.Clear()
        On Error GoTo 0
        Return aOut_int
    End Function
    '***********************************************************************************
    '   Functions related to flash drums
    '***********************************************************************************
    <ExcelFunction(IsHidden:=True)>
    Public Function Flash_F_vap_int(ByVal Name As String, F_in As Double, H_in As Double, P_out As Double) As Double
        ' Vapour leaving a flash drum is the feed times its quality at P_out. Example: F_in = 50
        ' at quality 0.1 gives 5, leaving 45 as liquid.
        If CantCalculate(Name) Then Return -1
        If bShowLog Then myCalcLog.UseWaitCursor = True
        On Error GoTo L0
        If F_in < 0 Then
            AddErrorLog("Negative inlet flow.", Name)
            Return -1
        End If
        ' The feed enthalpy is carried unchanged to P_out, so no heat enters or leaves the drum in
        ' this model.
        Dim Qual_out As Double = XPH_int(P_out, H_in)
        If Qual_out < 0 Or Qual_out > 1 Then
            AddErrorLog("Error in XPH_int.", Name)
            Return -1
        End If
        Flash_F_vap_int = Qual_out * F_in
        AddSqnceLog("Flash_F_vap OK.", Name)
        Exit Function
L0:
        Err.Clear()
        On Error GoTo 0
        Return -1
    End Function

    <ExcelFunction(IsHidden:=True)>
    Public Function Flash_F_in_int(ByVal Name As String, F_liq_out As Double, H_in As Double, P_out As Double) As Double
        ' Reverses Flash_F_vap_int to give the feed that leaves a given liquid flow. Example:
        ' F_liq_out = 45 at quality 0.1 gives 45/0.9 = 50.
        If CantCalculate(Name) Then Return -1
        If bShowLog Then myCalcLog.UseWaitCursor = True
        On Error GoTo L0
        If F_liq_out < 0 Then
            AddErrorLog("Negative outlet flow.", Name)
            Return -1
        End If
        Dim Qual_out As Double = XPH_int(P_out, H_in)
        If Qual_out < 0 Or Qual_out > 1 Then
            AddErrorLog("Error in XPH_int.", Name)
            Return -1
        End If
        ' Quality exactly 1 would leave no liquid and a zero divisor below, so it is stopped here.
        If Qual_out = 1 Then
            AddErrorLog("No liquid outlet at this pressure.", Name)
            Return -1
        End If
        Flash_F_in_int = F_liq_out / (1 - Qual_out)
        AddSqnceLog("Flash_F_in OK.", Name)
        Exit Function
L0:
        Err.Clear()
        On Error GoTo 0
        Return -1
    End Function

    '***********************************************************************************
    '   Functions related to deaerators
    '***********************************************************************************
    <ExcelFunction(IsHidden:=True)>
    Public Function Deaerator_int(ByVal Name As String, F_bfw As Double, F_cnd As Double, H_cnd As Double, H_mu As Double, F_vnt As Double, H_stm As Double, P_out As Double, Q_prht As Double, H_bfw As Double, H_vnt As Double) As Double(,)
        ' Deaerator balance: steam, returned condensate and make-up enter, boiler feedwater and
        ' vent leave, and Q_prht is added as heat; the rows are steam, make-up and the temperature
        ' of the condensate and make-up mix.
        Dim F_mu As Double, F_stm As Double, F_mix As Double, H_mix As Double, T_mix As Double, aOut_int(2, 0) As Double
        aOut_int(0, 0) = -1
        aOut_int(1, 0) = -1
        aOut_int(2, 0) = -1
        If CantCalculate(Name) Then Return aOut_int
        If bShowLog Then myCalcLog.UseWaitCursor = True
        On Error GoTo L0
        If F_bfw < 0 Then
            AddErrorLog("Negative boiler water requirement.", Name)
            Return aOut_int
        End If
        If F_cnd < 0 Then
            AddErrorLog("Negative condensate return.", Name)
            Return aOut_int
        End If
        ' Default outlet states are saturated liquid for the feedwater and saturated vapour for
        ' the vent, both at the deaerator pressure.
        If H_bfw <= 0 Then H_bfw = HsatPX_int(P_out, 0)
        If H_vnt <= 0 Then H_vnt = HsatPX_int(P_out, 1)
        ' Largest condensate return that balances with zero make-up, which is the make-up formula
        ' below with F_mu set to 0; more condensate would need negative make-up.
        Dim F_cnd_max As Double = (F_vnt * (H_stm - H_vnt) + F_bfw * (H_stm - H_bfw) + Q_prht) / (H_stm - H_cnd)
        If F_cnd > F_cnd_max Then
            AddErrorLog("Excessive condensate return.", Name)
            Return aOut_int
        End If
        ' Putting the mass balance F_stm = F_bfw + F_vnt − F_cnd − F_mu into the energy balance
        ' leaves F_mu as the only unknown. Example: F_bfw = 100, F_vnt = 1, F_cnd = 50, H_stm =
        ' 2800, H_bfw = 500, H_vnt = 2700, H_cnd = 400, H_mu = 100, Q_prht = 0 give F_mu = (100 +
        ' 230000 − 120000)/2700 = 40.78 and F_stm = 10.22.
        F_mu = (F_vnt * (H_stm - H_vnt) + F_bfw * (H_stm - H_bfw) - F_cnd * (H_stm - H_cnd) + Q_prht) / (H_stm - H_mu)
        If F_mu < 0 Then
            AddErrorLog("Negative make-up calculated.", Name)
            Return aOut_int
        End If
        F_stm = F_bfw + F_vnt - F_cnd - F_mu
        If F_stm < 0 Then
            AddErrorLog("Negative steam requirement.", Name)
            Return aOut_int
        End If
        F_mix = F_cnd + F_mu
        ' Q_prht goes into the condensate and make-up stream, so the reported temperature is after
        ' that heating, taken at the deaerator pressure.
        H_mix = (F_cnd * H_cnd + F_mu * H_mu + Q_prht) / F_mix
        T_mix = TPH_int(P_out, H_mix)
        If T_mix <= 0 Then
            AddErrorLog("Invalid mixed inlet enthalpy.", Name)
            Return aOut_int
        End If
        aOut_int(0, 0) = F_stm
        aOut_int(1, 0) = F_mu
        aOut_int(2, 0) = T_mix
        AddSqnceLog("Deaerator OK.", Name)
        Return aOut_int
L0:
        Err.Clear()
        On Error GoTo 0
        Return aOut_int
    End Function
    '***********************************************************************************
    ' Functions related to boilers and other waste heat recovery steam generaators
    ' Connecting to plants not yet defined
    '***********************************************************************************
    <ExcelFunction(IsHidden:=True)>
    Public Function Boiler_int(ByVal Name As String, F_stm As Double, P_stm As Double, T_stm As Double, H_bfw As Double, X_bd As Double, Eff As Double, H_stm As Double, H_bd As Double) As Double(,)
        ' Fired boiler: from the steam make and the blowdown fraction it returns feedwater,
        ' blowdown, fuel heat and heat lost, in that order.
        Dim F_bfw As Double, Q_loss As Double, F_bd As Double, Q_fuel As Double, aOut_int(3, 0) As Double

        aOut_int(0, 0) = -1
        aOut_int(1, 0) = -1
        aOut_int(2, 0) = -1
        aOut_int(3, 0) = -1
        If CantCalculate(Name) Then Return aOut_int
        If bShowLog Then myCalcLog.UseWaitCursor = True
        On Error GoTo L1
        If F_stm < 0 Then
            AddErrorLog("Negative steam requirement.", Name)
            Return aOut_int
        End If
        ' Zero efficiency passes only with zero steam, the one case where fuel duty is not divided
        ' by it.
        If Eff < 0 Or Eff > 1 Or (Eff = 0 And F_stm > 0) Then
            AddErrorLog("Invalid firing efficiency.", Name)
            Return aOut_int
        End If
        ' Blowdown is limited to at most half of the feedwater.
        If X_bd < 0 Or X_bd > 0.5 Then
            AddErrorLog("Invalid blowdown fraction.", Name)
            Return aOut_int
        End If
        If H_stm <= 0 Then
            H_stm = HPT_int(P_stm, T_stm)
            If H_stm <= 0 Then
                AddErrorLog("Invalid outlet conditions.", Name)
                GoTo L1
            End If
        End If
        If H_bd <= 0 Then H_bd = HsatPX_int(P_stm, 0)
        ' X_bd is a fraction of the feedwater, so feed = steam / (1 − X_bd). Example: F_stm = 90
        ' with X_bd = 0.1 gives 100 feed and 10 blowdown.
        F_bfw = F_stm / (1 - X_bd)
        F_bd = F_bfw - F_stm
        Q_fuel = 0
        ' Fuel heat is the enthalpy the steam and blowdown gain over the feedwater, divided by
        ' efficiency; with zero steam it stays 0.
        If F_stm > 0 Then Q_fuel = (F_stm * H_stm + F_bd * H_bd - F_bfw * H_bfw) / Eff
        If Q_fuel < 0 Then
            AddErrorLog("Negative fuel duty calculated.", Name)
            Return aOut_int
        End If
        ' The loss is the share of fuel heat not taken up, so Q_fuel − Q_loss is the heat
        ' absorbed.
        Q_loss = Q_fuel * (1 - Eff)
        aOut_int(0, 0) = F_bfw
        aOut_int(1, 0) = F_bd
        aOut_int(2, 0) = Q_fuel
        aOut_int(3, 0) = Q_loss
        AddSqnceLog("Boiler OK.", Name)
        Return aOut_int
L1:
        Err.Clear()
        On Error GoTo 0
        Return aOut_int
    End Function
    <ExcelFunction(IsHidden:=True)>
    Public Function WHB_int(ByVal Name As String, Q_wh As Double, P_stm As Double, T_stm As Double, H_bfw As Double, X_bd As Double, H_stm As Double, H_bd As Double) As Double(,)
        ' Waste-heat boiler: the steam a given heat duty can raise, with blowdown; the rows are
        ' steam, feedwater and blowdown.
        Dim F_stm As Double, F_bd As Double, F_bfw As Double, aOut_int(2, 0) As Double

        aOut_int(0, 0) = -1
        aOut_int(1, 0) = -1
        aOut_int(2, 0) = -1
        If CantCalculate(Name) Then Return aOut_int
        If bShowLog Then myCalcLog.UseWaitCursor = True
        On Error GoTo L1
        If Q_wh < 0 Then
            AddErrorLog("Negative waste-heat duty.", Name)
            Return aOut_int
        End If
        If X_bd < 0 Or X_bd > 0.5 Then
            AddErrorLog("Invalid blowdown fraction.", Name)
            Return aOut_int
        End If
        If H_stm <= 0 Then
            H_stm = HPT_int(P_stm, T_stm)
            If H_stm <= 0 Then
                AddErrorLog("Invalid outlet conditions.", Name)
                GoTo L1
            End If
        End If
        If H_bd <= 0 Then H_bd = HsatPX_int(P_stm, 0)
        ' Here F_bd is blowdown per unit of steam, X_bd/(1 − X_bd), and becomes a flow only when
        ' multiplied by F_stm below; X_bd = 0.1 gives 0.1111.
        F_bd = X_bd / (1 - X_bd)
        ' The duty is split between raising steam and heating blowdown to H_bd. Example: Q_wh =
        ' 10000, H_stm = 2800, H_bfw = 500, H_bd = 1000, X_bd = 0.1 give 10000/(2300 + 0.1111×500)
        ' = 4.245 steam, 4.717 feedwater and 0.472 blowdown, 10% of the feed as in Boiler_int.
        F_stm = Q_wh / (H_stm - H_bfw + F_bd * (H_bd - H_bfw))
        If F_stm < 0 Then 'something is not right
            AddErrorLog("Negative steam flow calculated.", Name)
            Return aOut_int
        End If
        F_bfw = F_bd * F_stm + F_stm
        aOut_int(0, 0) = F_stm
        aOut_int(1, 0) = F_bfw
        aOut_int(2, 0) = F_bd * F_stm
        AddSqnceLog("WHB OK.", Name)
        Return aOut_int
L1:
        Err.Clear()
        On Error GoTo 0
        Return aOut_int
    End Function
    '***********************************************************************************
    '   Generic steam user
    '***********************************************************************************
    <ExcelFunction(IsHidden:=True)>
    Public Function FQPH_int(ByVal Name As String, Q_stm As Double, P_stm As Double, H_stm As Double, H_cnd As Double) As Double
        ' Steam a generic user needs when it condenses steam from H_stm to H_cnd to deliver Q_stm.
        ' Example: Q_stm = 1000 with 2800 − 700 gives 0.476. H_stm must be given; only the
        ' condensate defaults, to saturated liquid at P_stm.
        Dim FQPH As Double
        If CantCalculate(Name) Then Return -1
        If bShowLog Then myCalcLog.UseWaitCursor = True
        On Error GoTo L0
        If Q_stm < 0 Then
            AddErrorLog("Negative steam duty.", Name)
            Return -1
        End If
        If P_stm <= 0 Then
            AddErrorLog("Invalid steam pressure.", Name)
            Return -1
        End If
        If H_stm <= 0 Then
            AddErrorLog("Invalid steam enthalpy.", Name)
            Return -1
        End If
        If H_cnd <= 0 Then H_cnd = HsatPX_int(P_stm, 0)
        FQPH = Q_stm / (H_stm - H_cnd)
        ' A condensate enthalpy above the steam enthalpy makes the flow negative and is rejected
        ' here.
        If FQPH < 0 Then
            AddErrorLog("Negative steam requirement.", Name)
            Return -1
        End If
        FQPH_int = FQPH
        AddSqnceLog("Steam User OK.", Name)
        Exit Function
L0:
        Err.Clear()
        On Error GoTo 0
        Return -1
    End Function

    '***********************************************************************************
    '   Steam headers and networks
    '***********************************************************************************
    <ExcelFunction(IsHidden:=True)>
    Public Function Header_int(ByVal Name As String, P_hdr As Double, F_in As Double, Q_in As Double, F_out As Double, Q_loss As Double, T_spec As Double) As Double(,)
        ' Header balance at P_hdr: from inlet flow and heat less losses it finds the inlet
        ' enthalpy, the part that is liquid at header pressure and the steam vented or drawn. The
        ' rows are vented flow, enthalpy, temperature, liquid and extra heat for T_spec. The rows
        ' are not preset, so every failure returns zeros, and no wait cursor is set.
        Dim aOut_int(4, 0) As Double, F_vented As Double,
    H_gen As Double, Q_gen As Double, X_prht As Double, Q_prht As Double, H_prht As Double,
     T_prht As Double
        If CantCalculate(Name) Then Return aOut_int
        On Error GoTo L1
        If F_in < 0 Or F_out < 0 Then
            AddErrorLog("Negative steam flow.", Name)
            Return aOut_int
        End If
        If P_hdr <= 0 Then
            AddErrorLog("Invalid header pressure.", Name)
            Return aOut_int
        End If
        If Q_in <= 0 Then
            AddErrorLog("Inlet heat load must be > 0.", Name)
            Return aOut_int
        End If
        'properties at header pressure
        Dim T_hdr As Double = TsatP_int(P_hdr) + 0.001
        Dim H_vap As Double = HsatPX_int(P_hdr, 1)
        Dim H_liq As Double
        H_liq = HsatPX_int(P_hdr, 0)

        'PRHT-condensate of inlet and prht-specified steam
        Q_gen = Q_in - Q_loss
        Q_prht = 0 'initialize
        T_prht = 0 'initialize
        H_gen = 0 'initialize
        ' T_hdr carries a 0.001 margin over saturation, so that is the lowest T_spec accepted.
        If T_spec > 0 Then
            If T_spec < T_hdr Then
                AddErrorLog("T_spec must be > T_sat.", Name)
                GoTo L1
            End If
            H_prht = HPT_int(P_hdr, T_spec)
            T_prht = T_spec
            ' With T_spec the enthalpy is fixed by pressure and temperature, and Q_prht is what
            ' remains of the net heat Q_gen, after losses, once F_in is brought to it; it is negative
            ' when Q_gen falls short.
            Q_prht = Q_gen - H_prht * F_in
        ElseIf F_in > 0 Then
            ' Without T_spec the enthalpy is net heat per unit flow. Example: Q_in = 300000,
            ' Q_loss = 20000, F_in = 100 give H_prht = 2800.
            H_prht = Q_gen / F_in
        Else 'zero flow and no T_spec
            Q_gen = 0
            H_prht = 0
        End If

        'vent/flash that may happen
        X_prht = F_in * (1 - XPH_int(P_hdr, H_prht)) 'x_prht > 0, then no steam is vented, vented to pressure uncontrolled, pressure may rise
        ' Example: with F_in = 100, F_out = 90 and X_prht = 5 this gives 100 − 90 − 5 = 5.
        F_vented = F_in - F_out - X_prht 'If < 0, then this value is the net flow of steam to header. If > 0, then steam is vented.
        ' When liquid is present, the reported state is set to saturated vapour at T_hdr,
        ' replacing any values that came from T_spec.
        If X_prht > 0 Then
            H_prht = H_vap 'If > 0, then Q_gen may need to be adjusted up or down. This in turn will adjust H_prht and P_hdr
            T_prht = T_hdr 'If > 0, then Q_prht is adjusted so that Q_prht + Q_gen = total heat
        ElseIf T_prht = 0 AndAlso H_prht > 0 Then
            ' Only a state fixed neither by T_spec nor by saturation gets its temperature from
            ' TPH_int; with zero enthalpy T_prht stays 0.
            T_prht = TPH_int(P_hdr, H_prht)
        End If
        aOut_int(0, 0) = F_vented
        aOut_int(1, 0) = H_prht
        aOut_int(2, 0) = T_prht
        aOut_int(3, 0) = X_prht
        aOut_int(4, 0) = Q_prht
        AddSqnceLog("Header OK.", Name)
        Return aOut_int
L1:
        Err.Clear()
        On Error GoTo 0
        Return aOut_int
    End Function
    ''' <summary>
    ''' Header model with controlled desuperheating and flash. The rows are condensate make-up,
    ''' surplus vapour, liquid flow, desuperheating water and header enthalpy. Only the last row is
    ''' preset to -1, so early failures return zeros in rows 0 to 3.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)>
    Public Function Header_int_OLD(ByVal Name As String, F_in As Double, Q_in As Double, H_vi As Double, F_out As Double, P_hdr As Double, Q_loss As Double, T_ctl As Double, H_wtr As Double) As Double(,)
        Dim H_in_excess As Double, F_wtr As Double, X_in As Double, F_liq As Double
        Dim aOut_int(4, 0) As Double
        aOut_int(4, 0) = -1
        If CantCalculate(Name) Then Return aOut_int
        On Error GoTo L2
        If F_in < 0 Or F_out < 0 Then
            AddErrorLog("Negative steam flow.", Name)
            Return aOut_int
        End If
        If P_hdr <= 0 Then
            AddErrorLog("Invalid header pressure.", Name)
            Return aOut_int
        End If
        If Q_in < 0 Or H_vi <= 0 Then
            AddErrorLog("Invalid input(s).", Name)
            Return aOut_int
        End If
        Dim H_hdr_set As Double
        'properties at header pressure
        Dim T_set As Double = TsatP_int(P_hdr) + 0.001 'P_hdr property calcs seem to be unstable at some pressures
        Dim H_vap As Double = HsatPX_int(P_hdr, 1)
        Dim H_liq As Double = HsatPX_int(P_hdr, 0)
        Dim Q_gen As Double = Q_in - Q_loss
        Dim H_gen As Double

        ' With no inlet flow H_vi stands in for the generated enthalpy; otherwise net heat per
        ' unit flow is used.
        If F_in = 0 Then
            H_gen = H_vi
        Else
            H_gen = Q_gen / F_in
        End If
        Dim H_v As Double, H_a As Double, H_b As Double, H_c As Double 'coefficients in quadratic formula
        Dim F_cond As Double 'Condensate make-up in opt case
        'Controlled desuperheating, if no T_ctl, moves to flash
        If T_ctl > 0 Then
            ' The desuperheating water must be given and must lie below saturated vapour at header
            ' pressure.
            If H_wtr <= 0 Or H_wtr > H_vap Then
                AddErrorLog("Invalid desuperheating water enthalpy.", Name)
                GoTo L2
            End If
            If T_ctl < T_set Then
                AddErrorLog("Control temperature must be above T_sat.", Name)
                GoTo L2
            End If
            H_hdr_set = HPT_int(P_hdr, T_ctl)
            If H_hdr_set > H_gen And H_hdr_set > H_vi Then
                AddErrorLog("Infeasible header conditions (P and/or T).", Name)
                GoTo L2
            End If

            ' Water that cools the generated heat to the setpoint, from Q_gen + W×H_wtr = (F_in +
            ' W)×H_hdr_set. Example: Q_gen = 300000, F_in = 100, H_hdr_set = 2900, H_wtr = 400
            ' give W = 10000/2500 = 4.
            F_wtr = (Q_gen - F_in * H_hdr_set) / (H_hdr_set - H_wtr)

            'If controland flow rate, S=F_in + F_wtr
            If F_in + F_wtr >= F_out Then 'no need for flash
                ' When inlet plus water already covers F_out, the surplus goes to X_in, and the
                ' jump to L0 keeps H_hdr_set at the setpoint enthalpy.
                X_in = F_in + F_wtr - F_out
                GoTo L0
            End If
            'If control and incomplete flow rate, compute make-up condensate to meet S & h_hdr_set

            'Coefficients in quadratic formula for H_cond having a positive solution
            Dim FHT_hdr_set As Double = F_out * H_hdr_set
            ' Otherwise the shortfall is covered by make-up at H_vi as well as water; the water is
            ' the positive root of a quadratic from the heat balance at the setpoint, and the
            ' make-up is what remains of F_out.
            H_v = H_wtr - H_vi
            H_a = Q_gen + H_vi * (2 * F_out - F_in) - H_wtr * F_out - FHT_hdr_set
            H_b = F_out * (FHT_hdr_set - Q_gen + H_vi * (F_in - F_out))
            H_c = Math.Sqrt(H_a * H_a - 4 * H_v * H_b)
            F_wtr = (-H_a + H_c) / (2 * H_v)
            ' A negative root means the setpoint cannot be held: the water is zeroed and execution
            ' falls through to the flash calculation below rather than returning.
            If F_wtr < 0 Then
                AddErrorLog("Unable to meet control temperature.", Name)
                F_wtr = 0
            Else
                F_cond = F_out - F_in - F_wtr
                GoTo L0
            End If
        End If
        F_liq = F_in * (1 - XPH_int(P_hdr, H_gen))
        ' The liquid in the inlet at header pressure is computed first; if the remaining vapour
        ' covers F_out, the surplus vapour is X_in and no make-up is computed.
        If F_in - F_liq >= F_out Then 'case no flash steam
            X_in = F_in - F_out - F_liq
        Else 'There is flash steam (exclusive of controlled desuperheating) or vapor to PRHT
            'Iteration
            F_liq = 1
            ' The start values 1 and 0 differ by more than the 1e-4 tolerance, so the loop always
            ' runs at least once.
            Dim F_liq_pre As Double = 0 'previous iteration PRHT condensate load
            H_v = 2 * H_vi
            H_a = Q_gen + H_vi * (F_in - F_out)
            H_b = Q_gen * (F_in - F_out)
            H_c = Math.Sqrt(H_a * H_a - 2 * H_v * H_b)
            ' F_cond_min, the positive root of a second quadratic, is the make-up used on passes
            ' where no liquid has yet been found.
            Dim F_cond_min As Double = (-H_a + H_c) / H_v
            ' Each pass takes the last liquid flow and sizes the H_vi make-up so that vapour F_out
            ' and that liquid at saturation balance the heat. It then remixes to a new H_gen and
            ' recomputes the liquid from its quality, stopping when two successive liquid flows
            ' agree within 1e-4.
            Do While Math.Abs(F_liq - F_liq_pre) > 1 / 10000
                F_liq = F_liq_pre
                If F_liq > 0 Then
                    F_cond = (F_out * H_vap + F_liq * H_liq - Q_gen) / H_vi
                Else
                    F_cond = F_cond_min
                End If
                H_gen = (Q_gen + F_cond * H_vi) / (F_in + F_cond)
                F_liq_pre = (F_in + F_cond) * (1 - XPH_int(P_hdr, H_gen))
            Loop
        End If
        ' The header enthalpy is saturated vapour when liquid remains and the mixed enthalpy
        ' otherwise; the controlled-desuperheating jumps to L0 skip this step.
        If F_liq > 0 Then
            H_hdr_set = H_vap
        Else
            H_hdr_set = H_gen
        End If
L0:
        aOut_int(0, 0) = F_cond
        aOut_int(1, 0) = X_in
        aOut_int(2, 0) = F_liq
        aOut_int(3, 0) = F_wtr
        aOut_int(4, 0) = H_hdr_set
        AddSqnceLog("Header OK.", Name)
        Return aOut_int
L2:
        Err.Clear()
        On Error GoTo 0
        Return aOut_int
    End Function

    '***********************************************************************************
    '  Calculation of pump work and exit enthalpy (pump water shaft work directly in shaftwork distribution)
    '  VB enabled (cubic spline coefficients). 
    '***********************************************************************************
    <ExcelFunction(IsHidden:=True)>
    Public Function Pump_H_int(ByVal Name As String, P_in As Double, H_in As Double, P_out As Double, Eff As Double) As Double
        'S_in - entropy at P_in and H_in, used for the isentropic compression to P_out
        Dim S_in As Double
        ' Pump outlet enthalpy: SPH_int gives the inlet entropy, HPS_int the isentropic enthalpy
        ' at P_out, and the rise is divided by efficiency. Example: H_in = 400 and an isentropic
        ' outlet of 405 at Eff = 0.5 give 410. Unlike the turbine functions, Eff = 0 is rejected
        ' rather than defaulted, and P_out = P_in is allowed.
        If CantCalculate(Name) Then Return -1
        If bShowLog Then myCalcLog.UseWaitCursor = True
        On Error GoTo L0
        If P_out < P_in Then
            AddErrorLog("P_out must be higher than P_in.", Name)
            Return -1
        End If
        If Eff <= 0 Or Eff > 1 Then
            AddErrorLog("Invalid isentropic efficiency.", Name)
            Return -1
        End If
        'On the liquid side
        S_in = SPH_int(P_in, H_in)
        Pump_H_int = H_in + (HPS_int(P_out, S_in) - H_in) / Eff 'H_out
        AddSqnceLog("Pump_H OK.", Name)
        Exit Function
L0:
        Err.Clear()
        On Error GoTo 0
        Return -1
    End Function
    '************************************************************************
    ' Power Factor Correction Calculations - for cost evaluation 
    ' See excel file "PwrFct_Calcs.xlsm"
    '************************************************************************
    <ExcelFunction(IsHidden:=True)>
    Public Function PwrFctCorx_int(ByVal Name As String, PwrAbs As Double, Pwr_price As Double, PeakDmnd1 As Double, DmndChrg As Double, PF1 As Double, PF2 As Double, PFcrit As Double, PFC_price As Double, PFCmaint_cost As Double) As Double(,)
        ' Power-factor correction economics. The eight rows are power loss, power saved, energy
        ' cost saved per running hour, corrected peak demand, annual net savings, reactive power
        ' to add, its cost and simple payback. The rows are not preset, so they stay 0 on failure
        ' and whenever the guard below is false.
        Dim PwrLoss As Double, PwrSaved As Double, PeakDmnd2 As Double, EnergySaved As Double, PFC_savings As Double,
    QPFC As Double, PFC_cost As Double, PayBack As Double, aOut_int(7, 0) As Double
        If CantCalculate(Name) Then Return aOut_int
        If bShowLog Then myCalcLog.UseWaitCursor = True
        On Error GoTo L0

        ' Results are computed only when correction raises a positive PF1; otherwise zero rows are
        ' returned and success is still logged. Example: PwrAbs = 1000, PF1 = 0.8, PF2 = 0.95 give
        ' a loss of 1000 × (1.25 − 1.0526) = 197.4.
        If PF1 > 0 And PF2 > PF1 Then
            'Annual power losses due to low power factor
            PwrLoss = PwrAbs * (1 / PF1 - 1 / PF2)
            'Annual power saved if PF is improved to a level higher than PFcrit (this (PFcrit) is typically 0.95)
            PwrSaved = 0
            If PFcrit > PF1 Then 'only if PFcrit > PF1 there is such a saving
                ' The saving is capped at PFcrit: with PFcrit = 0.95 and the same inputs it is
                ' 1000 × 0.95 × (1.25 − 1.0526) = 187.5, and a PF2 below PFcrit is used in its
                ' place.
                PwrSaved = PwrAbs * PFcrit * (1 / PF1 - 1 / Math.Min(PFcrit, PF2))
            End If
            EnergySaved = PwrSaved * Pwr_price
            ' PeakDmnd2 holds the peak demand scaled by PF1/PF2, the demand after correction, and
            ' the saving counted below is PeakDmnd1 − PeakDmnd2; a peak of 500 going from 0.8 to
            ' 0.95 gives 421.05, a reduction of 78.95.
            PeakDmnd2 = PF1 / PF2 * PeakDmnd1
            PFC_savings = EnergySaved * 8760 + DmndChrg * (PeakDmnd1 - PeakDmnd2) * 12 - PFCmaint_cost
            'If DmndChrg = 10500000$/kW-10yrs and PeakDmnd1 - PeakDmnd2 = 100kW => MaxSavings = $10.5M/yr (8760hr running assumed)

            If PFC_savings > 0 Then
                'Reactive power to be added to improve PF to desired value
                Dim dTanPhi As Double
                ' The reactive power needed is real power times the change in tan φ. Example:
                ' tan(acos 0.8) = 0.75 and tan(acos 0.95) = 0.3287, so PwrAbs = 1000 needs 421.3.
                dTanPhi = Math.Tan(Math.Acos(PF1)) - Math.Tan(Math.Acos(PF2)) 'tan(acos(x) = SQRT(1-x*x)/x
                QPFC = PwrAbs * dTanPhi
                'PFC cost
                PFC_cost = QPFC * PFC_price
                ' Payback is correction cost over annual net savings; when savings are not
                ' positive, QPFC, PFC_cost and PayBack stay 0.
                PayBack = PFC_cost / PFC_savings
            End If
            aOut_int(0, 0) = PwrLoss
            aOut_int(1, 0) = PwrSaved
            aOut_int(2, 0) = EnergySaved
            aOut_int(3, 0) = PeakDmnd2
            aOut_int(4, 0) = PFC_savings
            aOut_int(5, 0) = QPFC
            aOut_int(6, 0) = PFC_cost
            aOut_int(7, 0) = PayBack
        End If
        AddSqnceLog("PwrFct_Correct OK.", Name)
        Return aOut_int
L0:
        Err.Clear()
        On Error GoTo 0
        Return aOut_int
    End Function

End Module
