Option Explicit On
Option Infer Off

Imports System.Math
Imports ExcelDna.Integration

Public Module modUDF_Fuel
    ''' <summary>
    ''' Upper index, not a count. Loops run 0 To NrComps and so cover 20 gas components, which must
    ''' stay in the same order in GasComps, FuelProps and API560.
    ''' </summary>
    Friend Const NrComps As Integer = 19
    ''' <summary>
    ''' Also an upper index, so it covers the five names in FlueComps.
    ''' </summary>
    Friend Const NrFlueComps As Integer = 4
    ''' <summary>
    ''' Reference temperature in kelvin (288.15). Air and fuel inlet temperatures are subtracted
    ''' from it directly, so they must also be given in kelvin.
    ''' </summary>
    Friend Const Tdatum As Double = gc_TzeroC + 15    'T datum (SG32)
    ''' <summary>
    ''' Turns moles of air into mass. It is also used to turn the N2 found in flue gas back into an
    ''' air mass.
    ''' </summary>
    Private Const Air_MW As Double = 28.85          'mol wt [kg/kmol]
    ''' <summary>
    ''' Moles of N2 that come in with each mole of O2 taken from air. The excess-O2 formula's
    ''' denominator reaches zero at an O2 fraction of 1/(1+N2ratio), about 0.21.
    ''' </summary>
    Private Const N2ratio As Double = 3.7619047619047623
    ''' <summary>
    ''' Allowed deviation of the mole-fraction sum from 1. A sum of 0.996 passes and is
    ''' renormalised; 0.994 is rejected.
    ''' </summary>
    Private Const CompDiff As Double = 0.005

    'Member Components: Molecular Name, Molecular Weight, LHV, HHV, StoichO2req, StoichCO2req
    Friend GasComps = {"H2", "CH4", "C2", "C2=", "C3", "C3=", "nC4", "iC4", "nC4=", "iC4=",
                       "nC5", "iC5", "C6+", "NH3", "H2S", "CO", "CO2", "O2", "N2", "H2O"}

    ''' <summary>
    ''' Names in the order of rows 0 to 4 of the arrays returned by the exhaust functions. Row 5 of
    ''' those arrays holds excess O2 as a ratio to stoichiometric O2.
    ''' </summary>
    Friend FlueComps = {"N2", "CO2", "O2", "SO2", "H2O"}

    ''' <summary>
    ''' Columns as the code uses them: 0 is molecular weight, 1 and 2 are lower and higher heating
    ''' value per unit mass (weighted by x times MW), 3 is moles of O2 needed and 4 is moles of CO2
    ''' formed per mole of component. API560 instead holds per-mass air requirement, CO2, H2O and
    ''' N2, and is mass-weighted in Calc_GasFuel_int.
    ''' </summary>
    Friend FuelProps = {{2, 120.97, 142.11, 0.5, 0},
                        {16, 50.009, 55.53, 2, 1},
                        {30.1, 47.794, 51.92, 3.5, 2},
                        {28.1, 47.195, 50.33, 3, 2},
                        {44.1, 46.357, 50.235, 5, 3},
                        {42.1, 45.799, 48.958, 4.5, 3},
                        {58.1, 45.752, 49.21, 6.5, 4},
                        {58.1, 45.613, 49.096, 6.5, 4},
                        {56.1, 45.303, 48.471, 6, 4},
                        {56.1, 45.055, 48.238, 6, 4},
                        {72.1, 45.357, 49.026, 8, 5},
                        {72.1, 45.241, 48.948, 8, 5},
                        {93.4, 44.671, 48.221, 10.295, 6.53},
                        {17, 18.646, 22.562, 1.75, 0},
                        {34.1, 15.224, 16.508, 2, 0},
                        {28, 10.112, 10.112, 0.5, 1},
                        {44, 0, 0, 0, 1},
                        {32, 0, 0, 0, 0},
                        {28, 0, 0, 0, 0},
                        {18, 0, 0, 0, 0}}

    'RP 560
    Friend API560 = {{34.29, 0, 8.94, 26.36},
                     {17.24, 2.74, 2.25, 13.25},
                     {16.09, 2.93, 1.8, 12.37},
                     {14.79, 3.14, 1.28, 11.36},
                     {15.68, 2.99, 1.63, 12.05},
                     {14.79, 3.14, 1.28, 11.36},
                     {15.46, 3.03, 1.55, 11.88},
                     {15.46, 3.03, 1.55, 11.88},
                     {14.79, 3.14, 1.28, 11.36},
                     {14.79, 3.14, 1.28, 11.36},
                     {15.33, 3.05, 1.5, 11.78},
                     {15.33, 3.05, 1.5, 11.78},
                     {15.24, 3.06, 1.46, 11.71},
                     {6.1, 0, 1.59, 5.51},
                     {6.08, 1.88, 0.53, 4.68},
                     {2.47, 1.57, 0, 1.9},
                     {0, 1, 0, 0},
                     {-4.32, 0, 0, -3.32},
                     {0, 0, 0, 1},
                     {0, 0, 1, 0}}

    '================================================================================================================
    ' Composition as VBA array. Length of array is not checked. Missing or empty values in the Component
    ' array are set as zero
    '================================================================================================================
    <ExcelFunction(IsHidden:=True)>
    Public Function GasFuel_MW_int(FuelName As String,
                                   CompX() As Object) As Double
        ' Returns the mole-weighted molecular weight of CompX. It returns -1 when there is no
        ' licence, a fraction lies outside 0 to 1, the sum is off by more than CompDiff, or any
        ' runtime error occurs. Example: 0.9 CH4 and 0.1 C2 give 0.9*16 + 0.1*30.1 = 17.41.
        On Error GoTo ModErr

        If g_bNoLicence Then Return -1

        Dim i As System.Int32
        Dim MoleSum As Double = 0
        Dim MW As Double = 0

        For i = 0 To NrComps
            ' Blank worksheet cells arrive as ExcelEmpty. They are overwritten with 0 inside CompX
            ' itself, so callers that reuse the same array afterwards see zeros.
            If CompX(i).GetType() = ExcelEmpty.Value.GetType() Then CompX(i) = 0
            If CompX(i) < 0 Or CompX(i) > 1 Then
                AddErrorLog("Invalid fraction for " & GasComps(i) & ".", FuelName)
                GoTo ModErr
            Else
                MoleSum += CompX(i)
                MW += CompX(i) * FuelProps(i, 0)
            End If
        Next

        If Abs(MoleSum - 1) > CompDiff Then
            AddErrorLog("Sum fuel fractions <> 1.", FuelName)
            Return -1
        End If

        ' Dividing by the sum renormalises a slightly off total. For example, a sum of 0.996
        ' raises the weighted MW by about 0.4 percent.
        MW /= MoleSum
        AddSqnceLog("GasFuel_MW OK.", FuelName)
        Return MW

ModErr:
        Err.Clear()
        On Error GoTo 0
        Return -1
    End Function

    <ExcelFunction(IsHidden:=True)>
    Public Function GasFuel_HeatVal_int(FuelName As String,
                                        CompX() As Object,
                                        bLower As Boolean) As Double
        ' Heat value per unit mass: each component's mass (x times MW) times its per-mass heating
        ' value, summed, divided by the mixture MW and scaled by 1000. A composition that
        ' GasFuel_MW_int rejects returns -1, other errors +Infinity. Example for pure CH4, lower
        ' value: 1*16*50.009 = 800.144, divided by 16 and multiplied by 1000 gives 50009.
        On Error GoTo ModErr

        If g_bNoLicence Then Return -1

        Dim HV As Double = 0
        ' The mixture MW is the divisor below. This call also validates and logs the composition
        ' first.
        Dim MW As Double = GasFuel_MW_int(FuelName, CompX)
        If MW < 0 Then Return -1
        Dim MoleSum As Double = 0
        Dim i As System.Int32

        If bLower Then
            For i = 0 To NrComps
                If CompX(i).GetType() = ExcelEmpty.Value.GetType() Then CompX(i) = 0
                HV += CompX(i) * FuelProps(i, 0) * FuelProps(i, 1)
                MoleSum += CompX(i)
            Next
        Else
            For i = 0 To NrComps
                If CompX(i).GetType() = ExcelEmpty.Value.GetType() Then CompX(i) = 0
                HV += CompX(i) * FuelProps(i, 0) * FuelProps(i, 2)
                MoleSum += CompX(i)
            Next
        End If

        ' MW is renormalised by the mole sum, so the heat is as well.
        HV = HV / MoleSum / MW * 1000
        AddSqnceLog("GasFuel_HeatVal OK.", FuelName)
        Return HV

ModErr:
        Err.Clear()
        On Error GoTo 0
        Return Double.PositiveInfinity
    End Function


    <ExcelFunction(IsHidden:=True)>
    Public Function GasFuel_SpecAir_int(FuelName As String,
                                        CompX() As Object,
                                        Stk_O2_frac As Double) As Double
        ' Gives air mass per unit fuel mass, recovered from the N2 row of the exhaust array
        ' through SpecAir_from_N2out_int. No licence returns -1; a runtime error returns
        ' +Infinity.
        On Error GoTo ModErr

        If g_bNoLicence Then Return -1
        Dim SpecAir As Double
        Dim FlueComp As Double(,)

        ' If the exhaust calculation fails, its N2 row still holds -1, which
        ' SpecAir_from_N2out_int turns into about -1.30 rather than -1.
        FlueComp = GasFuel_SpecExhst_int(FuelName, CompX, Stk_O2_frac)
        SpecAir = SpecAir_from_N2out_int(FlueComp(0, 0))
        AddSqnceLog("GasFuel_SpecAir OK.", FuelName)
        Return SpecAir

ModErr:
        Err.Clear()
        On Error GoTo 0
        Return Double.PositiveInfinity
    End Function

    <ExcelFunction(IsHidden:=True)>
    Public Function GasFuel_SpecExhst_int(FuelName As String,
                                          CompX() As Object,
                                          Stk_O2_frac As Double) As Double(,)

        ' Six rows, all -1 until filled: masses of N2, CO2, O2, SO2 and H2O per unit fuel mass,
        ' then excess O2 over stoichiometric O2. Every early exit returns these -1 values.
        Dim FlueComp As Double(,) = {{-1}, {-1}, {-1}, {-1}, {-1}, {-1}}
        If g_bNoLicence Then Return FlueComp
        ' This range test runs before On Error, so a bad O2 fraction is only logged and the -1
        ' array is returned.
        If Stk_O2_frac < 0 Or Stk_O2_frac > 0.25 Then
            AddSqnceLog("Invalid Stack_O2.", FuelName)
            Return FlueComp
        End If

        On Error GoTo ModErr

        Dim MW_Fuel As Double = GasFuel_MW_int(FuelName, CompX)
        If MW_Fuel < 0 Then Return FlueComp
        Dim StoichO2 As Double = 0
        Dim StoichCO2 As Double = 0
        Dim i As System.Int32

        ' Sums moles of O2 needed and CO2 formed per mole of fuel, from FuelProps columns 3 and 4.
        ' CO2 already in the fuel is counted through its column-4 value of 1.
        For i = 0 To NrComps
            If CompX(i).GetType() = ExcelEmpty.Value.GetType() Then CompX(i) = 0
            StoichO2 = StoichO2 + CompX(i) * FuelProps(i, 3)
            StoichCO2 = StoichCO2 + CompX(i) * FuelProps(i, 4)
        Next

        ' Index 14 is H2S, and each mole of it forms one mole of SO2.
        Dim StoichSO2 As Double = CompX(14)
        ' Fractions above about 0.21 make the formula's denominator negative. ExcessO2 then comes
        ' out negative, the block below is skipped, and the -1 array is returned.
        Dim ExcessO2 As Double = GetExcessO2(Stk_O2_frac, StoichO2, StoichCO2, StoichSO2)

        If ExcessO2 >= 0 Then
            Dim TotalO2 As Double = ExcessO2 + StoichO2
            Dim N2 As Double = TotalO2 * N2ratio
            Dim TotalAir As Double = TotalO2 + N2
            ' Mass balance: flue mass per unit fuel mass equals the fuel itself (1) plus the air
            ' mass.
            Dim ExhMass As Double = 1 + TotalAir * Air_MW / MW_Fuel

            ' Dividing moles per mole of fuel by the fuel MW gives mass per unit fuel mass. N2
            ' already in the fuel (index 18) is added to the N2 from air.
            FlueComp(0, 0) = (N2 + CompX(18)) * 28 / MW_Fuel
            FlueComp(1, 0) = StoichCO2 * 44 / MW_Fuel
            FlueComp(2, 0) = ExcessO2 * 32 / MW_Fuel
            FlueComp(3, 0) = StoichSO2 * 64 / MW_Fuel
            If N2 > 0 Then
                ' Water is found by difference, so it also absorbs any fuel mass not assigned to
                ' N2, CO2, O2 or SO2. For pure CH4 at 0.03 stack O2: excess O2 is 0.2983 mol, N2
                ' 8.646 mol, and flue total 20.734. That gives N2 15.131, CO2 2.75 and O2 0.597,
                ' leaving 2.256 for H2O.
                FlueComp(4, 0) = ExhMass - FlueComp(0, 0) - FlueComp(1, 0) - FlueComp(2, 0) - FlueComp(3, 0)
                If FlueComp(4, 0) < 0 Then GoTo ModErr
            Else
                FlueComp(4, 0) = 0
            End If
            FlueComp(5, 0) = ExcessO2 / StoichO2
            AddSqnceLog("GasFuel_SpecExhst OK.", FuelName)
            Return FlueComp
        End If

ModErr:
        Err.Clear()
        On Error GoTo 0
        Return FlueComp
    End Function

    <ExcelFunction(IsHidden:=True)>
    Public Function LiqFuel_LHV_int(FuelName As String,
                                    WK As Double,
                                    API As Double,
                                    Frct_S As Double) As Double
        ' Liquid fuel LHV from WK and API gravity, using two correlations split at API 42. Example
        ' at API 30 with 0.02 sulfur: 17213 + 156.6 - 455.2 = 16914.4. The sulfur correction gives
        ' 16663.5, and multiplying by 2.326 gives about 38759.
        Dim LHV As Double = -1

        On Error GoTo ModErr

        If g_bNoLicence Then Return -1

        If API > 42 Then
            LHV = 8505.4 + 846.81 * WK + 114.92 * API + 0.12186 * API * API - 9.951 * WK * API
        Else
            LHV = 17213 + 5.22 * API - 0.5058 * API * API
        End If
        'sulfur content corection
        If Frct_S > 0 Then LHV = LHV * (1 - Frct_S) + 4370 * Frct_S
        'convert BTU/lb to kJ/kg
        LHV = LHV * 2.326
        AddSqnceLog("LiqFuel_LHV OK.", FuelName)
        Return LHV

ModErr:
        Err.Clear()
        On Error GoTo 0
        Return Double.PositiveInfinity
    End Function

    <ExcelFunction(IsHidden:=True)>
    Public Function LiqFuel_SpecAir_int(FuelName As String,
                                         WK As Double, API As Double,
                                         S_wtFrac As Double,
                                         Stk_O2_frac As Double) As Double
        Dim SpecAir As Double
        Dim FlueComp As Double(,)

        On Error GoTo ModErr

        If g_bNoLicence Then Return -1

        ' Row 0 of the returned array is N2. The air figure is derived from it alone.
        FlueComp = LiqFuel_SpecExhst_int(FuelName, WK, API, S_wtFrac, Stk_O2_frac)
        SpecAir = SpecAir_from_N2out_int(FlueComp(0, 0))
        AddSqnceLog("LiqFuel_SpecAir OK.", FuelName)
        Return SpecAir

ModErr:
        Err.Clear()
        On Error GoTo 0
        Return Double.PositiveInfinity
    End Function

    <ExcelFunction(IsHidden:=True)>
    Public Function LiqFuel_SpecExhst_int(FuelName As String,
                                          WK As Double,
                                          API As Double,
                                          S_wtFrac As Double,
                                          Stk_O2_frac As Double) As Double(,)
        Dim FlueComp As Double(,) = {{-1}, {-1}, {-1}, {-1}, {-1}, {-1}}

        If g_bNoLicence Then
            Return FlueComp

        ElseIf Stk_O2_frac < 0 Or Stk_O2_frac > 0.25 Then
            AddSqnceLog("Invalid Stack_O2.", FuelName)
            Return FlueComp

        End If

        'H content
        Dim SG As Double = SG_fromAPI_int(API)
        ' An API outside the range SG_fromAPI_int accepts leaves the -1 rows.
        If SG < 0 Then Return FlueComp
        ' Hydrogen weight fraction from SG and WK. Carbon is taken by difference, so the fuel is
        ' treated as carbon, hydrogen and sulfur only. Example: API 30 gives SG 0.8762, and with
        ' WK 11.8 the hydrogen fraction is (14 - 0.523 - 0.406)/100 = 0.1307.
        Dim H_wtFrac As Double = (14 - 20.77 * (SG - 0.851) + 0.58 * (WK - 12.5)) / 100
        FlueComp = CalcExhaust(1 - H_wtFrac - S_wtFrac, H_wtFrac, S_wtFrac, Stk_O2_frac)
        ' A negative water row marks a failed balance. The array is returned either way, so
        ' callers must test row 4 themselves.
        If FlueComp(4, 0) >= 0 Then
            AddSqnceLog("LiqFuel_SpecExhst OK.", FuelName)
        Else
            AddSqnceLog("LiqFuel_SpecExhst ERROR.", FuelName)
        End If
        Return FlueComp
    End Function

    <ExcelFunction(IsHidden:=True)>
    Public Function SolidFuel_SpecAir_int(FuelName As String,
                                          C_wtFrac As Double,
                                          H_wtFrac As Double,
                                          S_wtFrac As Double,
                                          Stk_O2_frac As Double) As Double
        Dim SpecAir As Double
        Dim FlueComp As Double(,)

        On Error GoTo ModErr

        If g_bNoLicence Then Return -1
        ' Same path as the liquid fuel, except that the C, H and S weight fractions come straight
        ' from the caller.
        FlueComp = SolidFuel_SpecExhst_int(FuelName, C_wtFrac, H_wtFrac, S_wtFrac, Stk_O2_frac)
        SpecAir = SpecAir_from_N2out_int(FlueComp(0, 0))
        AddSqnceLog("SolidFuel_SpecAir OK.", FuelName)
        Return SpecAir

ModErr:
        Err.Clear()
        On Error GoTo 0
        Return Double.PositiveInfinity
    End Function

    <ExcelFunction(IsHidden:=True)>
    Public Function SolidFuel_SpecExhst_int(FuelName As String,
                                            C_wtFrac As Double,
                                            H_wtFrac As Double,
                                            S_wtFrac As Double,
                                            Stk_O2_frac As Double) As Double(,)
        Dim FlueComp As Double(,) = {{-1}, {-1}, {-1}, {-1}, {-1}, {-1}}

        If g_bNoLicence Then
            Return FlueComp

        ElseIf Stk_O2_frac < 0 Or Stk_O2_frac > 0.25 Then
            AddSqnceLog("Invalid Stack_O2.", FuelName)
            Return FlueComp

        End If

        ' Whatever C+H+S falls short of 1 ends up in the water row, because water is found by
        ' difference.
        FlueComp = CalcExhaust(C_wtFrac, H_wtFrac, S_wtFrac, Stk_O2_frac)
        If FlueComp(4, 0) >= 0 Then
            AddSqnceLog("SolidFuel_SpecExhst_int OK.", FuelName)
        Else
            AddSqnceLog("SolidFuel_SpecExhst_int ERROR.", FuelName)
        End If
        Return FlueComp

    End Function


    <ExcelFunction(IsHidden:=True)>
    Public Function SpecAir_from_N2out_int(N2_wtFrac As Double) As Double
        ' Flue N2 mass divided by 28 gives moles of N2; dividing by 0.79 and multiplying by Air_MW
        ' gives an air mass. Example: 15.131/28/0.79*28.85 = 19.73, close to the 19.734 air mass
        ' in the CH4 case of GasFuel_SpecExhst_int.
        Return N2_wtFrac / 28 / 0.79 * Air_MW
    End Function


    <ExcelFunction(IsHidden:=True)>
    Public Function MolComp_LHV(nC As Double, nH As Double, nO As Double, nS As Double) As Double
        Return 0

    End Function

    <ExcelFunction(IsHidden:=True)>
    Public Function MolComp_SpecAir(nC As Double, nH As Double, nO As Double, nS As Double) As Double
        Return 0

    End Function

    <ExcelFunction(IsHidden:=True)>
    Public Function MolComp_SpecExhst(nC As Double, nH As Double, nO As Double, nS As Double) As Double
        Return 0

    End Function

    <ExcelFunction(IsHidden:=True)>
    Public Function API_fromSG_int(SG As Double) As Double
        ' Inverse of SG_fromAPI_int. An SG outside (0, 1.075] returns -1. Example: SG 0.876 gives
        ' 141.5/0.876 - 131.5 = 30.03.
        If SG > 0 And SG <= 1.075 Then
            Return (141.5 / SG - 131.5)
        Else
            Return -1
        End If
    End Function

    <ExcelFunction(IsHidden:=True)>
    Public Function SG_fromAPI_int(API As Double) As Double
        ' An API outside the open range 0 to 100 returns -1 instead of a gravity.
        If API > 0 And API < 100 Then
            Return 141.5 / (API + 131.5)
        Else
            Return -1
        End If
    End Function

    Private Function GetExcessO2(Stk_O2_frac As Double, StoichO2 As Double, StoichCO2 As Double, StoichSO2 As Double) As Double
        ' Solves for the excess O2 moles E that make O2 equal Stk_O2_frac of a flue made of CO2,
        ' SO2, N2 and O2 only, with water excluded. The relation f = E / (CO2 + SO2 + N2ratio*S +
        ' E*(1+N2ratio)) is rearranged for E.
        GetExcessO2 = Stk_O2_frac * (StoichCO2 + StoichSO2 + N2ratio * StoichO2) / (1 - Stk_O2_frac * (1 + N2ratio))
    End Function

    Private Function CalcExhaust(C_wtFrac As Double, H_wtFrac As Double, S_wtFrac As Double, Stk_O2_frac As Double) As Double(,)
        ' Works on a basis of 1000 mass units of fuel. Weight fractions divided by molecular
        ' weights and multiplied by 1000 give moles, and the divisions by 1000 below bring results
        ' back to mass per unit fuel mass. The rows match those of GasFuel_SpecExhst_int.
        Dim FlueComp As Double(,) = {{-1}, {-1}, {-1}, {-1}, {-1}, {-1}}

        Dim StoichH2O As Double = H_wtFrac / 2 * 1000
        Dim StoichCO2 As Double = C_wtFrac / 12 * 1000
        Dim StoichSO2 As Double = S_wtFrac / 32 * 1000
        ' Each mole of H2 (StoichH2O) needs half a mole of O2; each mole of C or S needs one.
        Dim StoichO2 As Double = StoichH2O / 2 + StoichCO2 + StoichSO2

        Dim ExcessO2 As Double = GetExcessO2(Stk_O2_frac, StoichO2, StoichCO2, StoichSO2)
        ' Stack O2 above about 0.21 cannot be reached; the -1 rows are returned.
        If ExcessO2 < 0 Then Return FlueComp
        Dim TotalO2 As Double = StoichO2 + ExcessO2
        Dim N2 As Double = TotalO2 * N2ratio
        Dim TotalAir As Double = TotalO2 + N2
        Dim ExhMass As Double = 1 + TotalAir * Air_MW / 1000

        FlueComp(0, 0) = N2 * 28 / 1000
        FlueComp(1, 0) = StoichCO2 * 44 / 1000
        FlueComp(2, 0) = ExcessO2 * 32 / 1000
        FlueComp(3, 0) = StoichSO2 * 64 / 1000
        FlueComp(4, 0) = ExhMass - FlueComp(0, 0) - FlueComp(1, 0) - FlueComp(2, 0) - FlueComp(3, 0)
        FlueComp(5, 0) = ExcessO2 / StoichO2

        CalcExhaust = FlueComp

    End Function

    '================================================================================================================
    ' Heater Efficiency Estimation - standalone model
    '================================================================================================================
    <ExcelFunction(IsHidden:=True)>
    Public Function HtrEff_Estim_int(Air_T As Double,
                                     Stk_T As Double,
                                     Stk_O2 As Double) As Double
        ' Standalone correlation. Efficiency is quadratic in stack O2, and each of the three
        ' coefficients depends linearly on stack temperature with air-temperature terms. Inputs
        ' are in kelvin and O2 is a fraction. Example: air 288.15 K, stack 473.15 K and O2 0.03
        ' give C3 about -340.0, C2 -18.74, C1 92.10, and a result of about 0.912.
        Dim Air_TC As Double,
            Stk_TC As Double,
            C1 As Double,
            C2 As Double,
            C3 As Double,
            Result As Double

        If g_bNoLicence Then Return -1

        'K to C
        Air_TC = Air_T - gc_TzeroC
        Stk_TC = Stk_T - gc_TzeroC

        If Air_TC < -30 Or Air_TC > 150 Then
            AddErrorLog("Invalid air temperature.", "HtrEff_Estim")
            Return -1
        End If
        If Stk_TC < 120 Or Stk_TC > 600 Then
            AddErrorLog("Invalid stack temperature.", "HtrEff_Estim")
            Return -1
        End If
        If Stk_O2 < 0 Or Stk_O2 > 0.25 Then
            AddErrorLog("Invalid stack O2 content.", "HtrEff_Estim")
            Return -1
        End If

        C3 = (-0.000417755 * Air_TC + -1.83601) * Stk_TC + (2.32888 * Air_TC + -6.52012)
        C2 = (0.0000379397 * Air_TC + -0.102677) * Stk_TC + (0.116094 * Air_TC + -0.0591875)
        C1 = (-0.000000605344 * Air_TC + -0.0435583) * Stk_TC + (0.0448402 * Air_TC + 100.142)

        Result = (C3 * Stk_O2 ^ 2 + C2 * Stk_O2 + C1) / 100

        ' Results outside 0 to 1 return -1 without a log entry.
        If Result < 0 Or Result > 1 Then
            Return -1
        Else
            Return Result
        End If
    End Function
    '================================================================================================================
    'Primary Transfer Section
    '================================================================================================================
    <ExcelFunction(IsHidden:=True)>
    Public Function HgasT_O2_int(T As Double) As Double

        ' Enthalpy linear in the temperature above 0 C, valid only strictly between 273.15 K and
        ' 1273.15 K. Outside that range it logs and returns -1, and the CO2 and N2 versions below
        ' behave the same way. Example: 473.15 K gives 0.994368*200 + 237.05 = 435.92.
        If g_bNoLicence Then Return -1

        If T > gc_TzeroC And T < (gc_TzeroC + 1000) Then
            Return (0.994367909 * (T - gc_TzeroC) + 237.0482613)
        Else
            AddErrorLog("Invalid temperature.", "HgasT_O2")
            Return -1
        End If
    End Function

    <ExcelFunction(IsHidden:=True)>
    Public Function HgasT_CO2_int(T As Double) As Double

        If g_bNoLicence Then Return -1

        If T > gc_TzeroC And T < (gc_TzeroC + 1000) Then
            Return (1.057176576 * (T - gc_TzeroC) + 458.0387346)
        Else
            AddErrorLog("Invalid temperature.", "HgasT_CO2")
            Return -1
        End If
    End Function

    <ExcelFunction(IsHidden:=True)>
    Public Function HgasT_N2_int(T As Double) As Double

        If g_bNoLicence Then Return -1

        If T > gc_TzeroC And T < (gc_TzeroC + 1000) Then
            Return (1.071948502 * (T - gc_TzeroC) + 277.9519373)
        Else
            AddErrorLog("Invalid temperature.", "HgasT_N2")
            Return -1
        End If
    End Function

    <ExcelFunction(IsHidden:=True)>
    Public Function Calc_FiringEff_int(HtrName As String,
                                       LHV_fuel As Double,
                                       specAirIN As Double,
                                       specN2 As Double,
                                       specCO2 As Double,
                                       specH2O As Double,
                                       specSO2 As Double,
                                       specO2 As Double,
                                       T_air_in As Double,
                                       T_stack As Double,
                                       DraftType As Integer) As Double
        Dim Q_gas_exit As Double,
            Q_unacc As Double,
            Q_air_leakage As Double,
            Q_supply As Double,
            Eff_Firing As Double
        Dim fCO2 As Double,
            fN2 As Double,
            fO2 As Double,
            fH2O As Double,
            fSO2 As Double,
            Tstack_sq As Double

        ' Each of specN2 to specO2 weights a per-species enthalpy that is quadratic in stack
        ' temperature in C. T_air_in is in kelvin, measured against Tdatum.
        Eff_Firing = -1

        If g_bNoLicence Then Return -1

        Try
            ' Converts to C for the enthalpy fits; below 20 C the function logs and returns -1.
            ' Example: 473.15 K gives 200 C, where fN2 = 3.669 + 176.66 - 20.7 = 159.63.
            T_stack -= gc_TzeroC

            If T_stack < 20 Then
                AddSqnceLog("T_stack LOW", HtrName)
                Return -1
            End If

            Tstack_sq = T_stack ^ 2

            fCO2 = 0.0001874 * Tstack_sq + 0.611 * T_stack - 18.39              'CO2
            fH2O = 0.00008949 * Tstack_sq + 0.5089 * T_stack - 12.18            'H2O
            fN2 = 0.00009172 * Tstack_sq + 0.8833 * T_stack - 20.7              'N2
            fO2 = 0.0001413 * Tstack_sq + 0.9084 * T_stack - 23.21              'O2
            fSO2 = 0.0001644 * Tstack_sq + 0.652 * T_stack - 19.41              'SO2

            'Q data source Table 12.1 Perry 7th Ed
            Q_gas_exit = fCO2 * specCO2 + fH2O * specH2O + fN2 * specN2 + fO2 * specO2 + fSO2 * specSO2
            'air sensible heat above Tdatum (x 1.1)
            Q_unacc = specAirIN * (T_air_in - Tdatum) * 1.1
            ' DraftType 1 charges 2.5 percent of LHV as leakage loss; every other value charges
            ' 1.5 percent.
            If DraftType = 1 Then
                Q_air_leakage = LHV_fuel * 0.025
            Else
                Q_air_leakage = LHV_fuel * 0.015
            End If
            ' Heat in is fuel LHV plus air sensible heat. Efficiency is what remains after flue
            ' and leakage losses, as a fraction of that heat in, and results outside 0 to 1 are
            ' logged and return -1.
            Q_supply = LHV_fuel + Q_unacc
            'efficiency based % of fuel
            Eff_Firing = (Q_supply - Q_gas_exit - Q_air_leakage) / Q_supply

            If Eff_Firing < 0 Then
                AddSqnceLog("Efficiency < 0.", HtrName)
                Return -1
            End If
            If Eff_Firing > 1 Then
                AddSqnceLog("Efficiency > 1.", HtrName)
                Return -1
            End If

            AddSqnceLog("FiringEffic OK.", HtrName)
            Return Eff_Firing

        Catch ex As Exception
            Err.Clear()
            Return -1
        End Try

    End Function

    <ExcelFunction(IsHidden:=True)>
    Public Function Calc_GasFuel_int(HtrName As String,
                                         CompX() As Object,
                                         T_fuel As Double,
                                         T_amb As Double,
                                         HR_amb As Double,
                                         T_air_in As Double,
                                         O2_stack As Double,
                                         O2_dry As Integer,
                                         T_stack As Double,
                                         DraftType As Integer) As Double(,)
        ' Rows written below: 0 firing efficiency, 1 excess air mass, 2 LHV, 4 flue heat loss, 5
        ' flue CO2. Any row not written, and every row on error, stays at -1.
        Dim Output As Double(,) = {{-1}, {-1}, {-1}, {-1}, {-1}, {-1}}
        Dim FuelProp(NrComps) As Double
        Dim Eff_Firing As Double,
            LHV_fuel As Double,
            AirReq As Double
        Dim FuelMW As Double,
            FlueCO2 As Double,
            FlueH2O As Double,
            FlueN2 As Double

        If g_bNoLicence Then Return Output

        'check for dry gas O2 reading
        If O2_stack < 0 Or O2_stack > 0.25 Then
            ' An out-of-range O2 is only logged; the calculation still runs with that value.
            AddSqnceLog("Invalid Stack_O2.", HtrName)
        End If

        On Error GoTo ExitFn

        FuelMW = 0
        LHV_fuel = 0
        AirReq = 0
        FlueH2O = 0
        FlueN2 = 0

        ' FuelProp(i) is the component's mass per mole of fuel. Weighting per-mass properties by
        ' it and dividing by FuelMW gives mass-averaged values. Example for pure CH4: FuelMW 16,
        ' LHV 50009, AirReq 17.24, FlueCO2 2.74, FlueH2O 2.25, FlueN2 13.25.
        For i As Integer = 0 To NrComps
            If CompX(i).GetType() = ExcelEmpty.Value.GetType() Then CompX(i) = 0
            FuelProp(i) = CompX(i) * FuelProps(i, 0)
            FuelMW += FuelProp(i)
            LHV_fuel += FuelProp(i) * FuelProps(i, 1) * 1000
            AirReq += FuelProp(i) * API560(i, 0)
            FlueCO2 += FuelProp(i) * API560(i, 1)
            FlueH2O += FuelProp(i) * API560(i, 2)
            FlueN2 += FuelProp(i) * API560(i, 3)
        Next

        LHV_fuel /= FuelMW
        AirReq /= FuelMW
        FlueCO2 /= FuelMW
        FlueH2O /= FuelMW
        FlueN2 /= FuelMW

        ' Water carried in with the stoichiometric air, equal to AirReq*HR/(1-HR), so HR_amb acts
        ' as water per unit moist-air mass. Example: AirReq 17.24 and HR_amb 0.01 give 0.174.
        Dim AirH2O As Double = AirReq / (1 - HR_amb) - AirReq
        Dim WetH2O As Double = FlueH2O + AirH2O
        Dim AirH2O_corr As Double
        Dim WetH2O_corr As Double

        ' With O2_dry = 1 the water terms drop out of the excess-air formula; any other value
        ' keeps them.
        If O2_dry = 1 Then
            AirH2O_corr = 0
            WetH2O_corr = 0
        Else
            AirH2O_corr = AirH2O
            WetH2O_corr = WetH2O
        End If

        ' Excess air mass per unit fuel mass from stack O2 in percent. The flue moles in the
        ' numerator are N2, CO2 and, when the water terms are kept, water.
        Dim XsAir As Double = Air_MW * O2_stack * 100 * (FlueN2 / 28 + FlueCO2 / 44 + WetH2O_corr / 18) / (20.95 - O2_stack * 100 * (1.6028 * AirH2O_corr / AirReq + 1))
        Dim XsAir_frac As Double = XsAir / AirReq

        Dim TotalAir As Double = AirReq + XsAir
        ' Adds water from the humidity of the excess air, scaled by the excess ratio, to the
        ' combustion water and stoichiometric-air water.
        Dim SpecWetExh As Double = XsAir_frac * AirH2O + WetH2O

        T_stack -= gc_TzeroC

        Dim H_CO2 As Double = 0.000167 * T_stack ^ 2 + 0.9602 * T_stack - 26.57
        Dim H_H2O As Double = 0.000344 * T_stack ^ 2 + 1.8207 * T_stack - 43.244
        Dim H_N2 As Double = 1.1147 * T_stack - 34.309
        Dim H_XsAir As Double = 1.1 * T_stack - 37.8

        ' Flue loss is the sum of species enthalpy times mass. Excess air is counted as one stream
        ' rather than split into O2 and N2.
        Dim Specflue As Double = H_CO2 * FlueCO2 + H_H2O * SpecWetExh + H_N2 * FlueN2 + H_XsAir * XsAir

        Dim Q_air_in As Double = TotalAir * (T_air_in - Tdatum) * 1.1
        Dim Q_leakge As Double
        If DraftType = 1 Then
            Q_leakge = LHV_fuel * 0.025
        Else
            Q_leakge = LHV_fuel * 0.015
        End If
        ' Fuel sensible heat above Tdatum, added to LHV and air preheat in the supply.
        Dim Q_fuel As Double = (T_fuel - Tdatum) * 2.2                 '2.2 = average heat capacity of fuel gas
        Dim Q_supply As Double = LHV_fuel + Q_air_in + Q_fuel

        ' Efficiency is returned as computed, with no range test.
        Eff_Firing = (Q_supply - Specflue - Q_leakge) / Q_supply

        Output(0, 0) = Eff_Firing
        Output(1, 0) = XsAir
        Output(2, 0) = LHV_fuel
        Output(4, 0) = Specflue
        Output(5, 0) = FlueCO2

        AddSqnceLog("Calc_GasFuel OK.", HtrName)

        Return Output

ExitFn:
        ' Any runtime error logs ERROR and returns the -1 array.
        Err.Clear()
        AddSqnceLog("Calc_GasFuel ERROR.", HtrName)
        On Error GoTo 0
        Return Output

    End Function

End Module
