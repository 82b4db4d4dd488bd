Imports System.Math
''' <summary>
''' Classifies water states into IAPWS-IF97 regions 1 to 5, returning 0 outside the handled ranges.
''' Units are MPa, K, kJ/kg, kJ/(kg·K) and kg/m³. The boundary and backward equations at the end
''' give the 2–3 boundary and saturation limits the classifiers use.
''' </summary>
Module modRegions

    Public Function region_pT(ByVal P As Double, ByVal T As Double) As Integer
        Dim reg As Integer
        Dim PB23, Pvap As Double
        ' Region 5 is reached only below 10 MPa. T of exactly 1073.15 falls to the next branch,
        ' and T of exactly 273.15 returns 0.
        If (T > 1073.15) And (T < 2273.15) And (P > gc_Pmin) And (P < 10) Then ' 1b/5
            reg = 5
        ElseIf (T <= 1073.15) And (T > gc_TzeroC) And (P <= gc_Pmax) And (P > gc_Pmin) Then ' 1a,1b/2
            ' Above 623.15 K the B23 pressure separates region 2 from region 3. For example, T =
            ' 700 gives B23p_T of about 30.48, so P = 25 is region 2 and P = 40 is region 3.
            If (T > 623.15) Then ' 1a or 3 or 2
                PB23 = B23p_T(T)
                If (P > PB23) Then ' 1a or 3
                    reg = 3
                    If (T < gc_Tcrit) Then '1a or 4 or 3
                        Pvap = p4_T(T) 'vapor pressure
                        ' Saturation is treated as a band of 0.00001 MPa around the vapour
                        ' pressure, because an exact floating-point match would almost never
                        ' happen.
                        If (Abs(P - Pvap) < 0.00001) Then
                            reg = 4
                        End If
                    End If
                Else ' 2
                    reg = 2
                End If
            Else ' 1a or 4 or 2
                Pvap = p4_T(T) 'vapor pressure
                If (Abs(P - Pvap) < 0.00001) Then
                    reg = 4
                ElseIf (P > Pvap) Then
                    reg = 1
                Else
                    reg = 2
                End If
            End If
        Else
            reg = 0
        End If
        region_pT = reg
    End Function

    Public Function region_ph(ByVal P As Double, ByVal H As Double) As Integer
        Dim reg As Integer

        If (P < gc_Pmin) Or (P > gc_Pmax) Then ' not defined
            reg = 0
        ElseIf (H < 0.963 * P + 2.2) AndAlso (H < h1_pT(P, gc_TzeroC)) Then
            reg = 0
        ElseIf (P < 16.5292) Then ' 1 or 4 or 2 or 5
            Dim hBound, Ts, hvg, hlg, h5max As Double
            Ts = T4_p(P) ' saturation temp
            ' A cheap fit estimates saturated-liquid enthalpy. The exact h1_pT at the saturation
            ' temperature replaces it only when H is within 100 kJ/kg, where the choice of region
            ' could change.
            hlg = 109.6635 * Log(P) + 40.3481 * P + 734.58 ' h liquid with T saturation temp at p
            If (Abs(H - hlg) < 100) Then hlg = h1_pT(P, Ts)
            If (H <= hlg) Then ' region 1
                reg = 1
            Else
                hvg = 45.1768 * Log(P) - 20.158 * P + 2804.4 ' h vapour with T saturation temp at p
                ' The vapour side follows the same rule as the liquid side, using a 50 kJ/kg
                ' window before calling h2_pT.
                If (Abs(H - hvg) < 50) Then hvg = h2_pT(P, Ts)
                If (H < hvg) Then ' region 4
                    reg = 4
                Else
                    ' Below 4000 kJ/kg a vapour state is taken as region 2 without evaluating h2
                    ' at 1073.15 K.
                    If (H < 4000) Then
                        reg = 2
                    Else
                        hBound = h2_pT(P, 1073.15)
                        If (H <= hBound) Then ' region 2
                            reg = 2
                        ElseIf (P > 10) Then
                            reg = 0
                        Else
                            ' Region 5 is capped by its enthalpy at 2273.15 K, and the test just
                            ' above limits it to 10 MPa.
                            h5max = h5_pT(P, 2273.15)
                            If (H < h5max) Then
                                reg = 5
                            Else
                                reg = 0
                            End If
                        End If
                    End If
                End If
            End If
        Else ' 1 or 3 or 2 or 5
            Dim hBound, Psat As Double
            ' Above 16.5292 MPa, the 623.15 K enthalpy caps region 1 and the enthalpy at the B23
            ' temperature caps region 3. Between the two, p3sat_h decides between region 3
            ' (pressure above saturation) and region 4.
            hBound = h1_pT(P, 623.15)
            If (H < hBound) Then ' region 1
                reg = 1
            Else
                Dim TB23 As Double
                TB23 = B23T_p(P)
                hBound = h2_pT(P, TB23)
                If (H < hBound) Then ' region 3 or 4
                    Psat = p3sat_h(H)
                    If (P > Psat) Then
                        reg = 3
                    Else
                        reg = 4
                    End If
                Else
                    hBound = h2_pT(P, 1073.15)
                    If (H < hBound) Then
                        reg = 2
                    Else
                        reg = 0
                    End If
                End If
            End If
        End If
        region_ph = reg
    End Function

    Public Function region_ps(ByVal P As Double, ByVal S As Double) As Integer
        Dim reg As Integer
        Dim smin, smax As Double
        ' Region 5 (Gas or Vapour)
        smin = s5_pT(P, 2273.15)
        If (P < gc_Pmin) Or (P > gc_Pmax) Or (S < 0) Or (S > smin) Then
            reg = 0
        ElseIf (S > s2_pT(P, 1073.15)) Then ' 5 or 0
            If (P <= 10) Then
                reg = 5
            Else
                reg = 0
            End If
            ' Region 1, 2 or 3
        Else ' 1 or 2 or 3
            ' smax is the lowest region-2 entropy: at the B23 temperature above 16.529 MPa, and at
            ' saturation below it.
            If (P > 16.529) Then
                smax = s2_pT(P, B23T_p(P))
            Else
                smax = s2_pT(P, T4_p(P))
            End If
            If (S > smax) Then ' makes the calc faster for the normal case (not region 5)
                reg = 2
            Else
                smin = s1_pT(P, 623.15)
                ' Above 16.529 MPa, p3sat_s gives the saturation pressure for S, and a higher P
                ' means region 3. Below 16.529 MPa, the saturated-liquid entropy separates region
                ' 1 from region 4.
                If ((P > 16.529) And (S > smin)) Then ' 1 or 3
                    If (P > p3sat_s(S)) Then
                        reg = 3
                    Else
                        reg = 4
                    End If
                ElseIf ((P < 16.529) And (S > s1_pT(P, T4_p(P)))) Then
                    reg = 4
                Else
                    reg = 1
                End If
            End If
        End If
        region_ps = reg
    End Function

    ''' <summary>
    ''' Uses fixed entropy bands. In each band, h4_s is the lower limit of the single-phase regions,
    ''' and the 100 MPa isobar or a fitted polynomial is the upper limit. States outside these
    ''' limits keep reg = 0.
    ''' </summary>
    Public Function Region_hs(ByVal H As Double, ByVal S As Double) As Integer
        Dim reg As Integer
        Dim T, Tmin, v, hMax, hMin As Double

        reg = 0
        If Not (S < gc_Smin) Then
            ' hMin is a line through the origin. For example, S = 5 gives about 1365.7, and
            ' points under it with S below 9.155759395 return 0.
            hMin = S * -2500.9342078 / -9.15591355
            If Not (S < gc_Smax And H < hMin) Then
                If (S <= 3.77828134) Then ' region 4 base, 1 before or 3 before
                    If H < h4_s(S) Then
                        reg = 4
                    ElseIf (S < 3.397782955) Then
                        T = T1_ps(gc_Pmax, S)
                        hMax = h1_pT(gc_Pmax, T)
                        If H < hMax Then reg = 1
                    ElseIf H < hB13_s(S) Then
                        reg = 1
                    Else
                        T = T3_ps(gc_Pmax, S)
                        v = v3_ps(gc_Pmax, S)
                        hMax = h3_rhoT(1 / v, T)
                        If H < hMax Then reg = 3
                    End If
                ElseIf (S <= 4.41202148223476) Then ' region 4 base or 3 before
                    If H < h4_s(S) Then
                        reg = 4
                    Else
                        T = T3_ps(gc_Pmax, S)
                        v = v3_ps(gc_Pmax, S)
                        hMax = h3_rhoT(1 / v, T)
                        If H < hMax Then reg = 3
                    End If
                ElseIf (S <= 5.260578707) Then ' region 4 base, 3 before or 2 before
                    If H < h4_s(S) Then
                        reg = 4
                    ElseIf (S <= 5.048096828) Then
                        T = T3_ps(gc_Pmax, S)
                        v = v3_ps(gc_Pmax, S)
                        hMax = h3_rhoT(1 / v, T)
                        If H < hMax Then reg = 3
                    ElseIf (H > 2812.942061) Then ' normally region 2u
                        If (S > 5.09796573397125) Then
                            T = T2_ps(gc_Pmax, S)
                            hMax = h2_pT(gc_Pmax, T)
                            If (H < hMax) Then reg = 2
                        End If
                    ElseIf (H < 2563.592004) Then
                        reg = 3
                    ElseIf p2_hs(H, S) > B23p_T(TB23_hs(H, S)) Then
                        reg = 3
                    Else
                        reg = 2
                    End If
                ElseIf (S <= 11.9212156897728) Then ' region 4 base or 2 before
                    ' Beyond 9.155759395, h4_s is skipped, and region 2 lies between the enthalpy
                    ' at 0.000611 MPa and a quartic fit.
                    If (S > gc_Smax) Then
                        Tmin = T2_ps(0.000611, S)
                        hMin = h2_pT(0.000611, Tmin)
                        hMax = -0.07554022 * S ^ 4 + 3.341571 * S ^ 3 - 55.42151 * S ^ 2 + 408.515 * S + 3031.338
                        If (H > hMin And H < hMax) Then reg = 2
                    ElseIf (H < h4_s(S)) Then
                        reg = 4
                    Else
                        ' Below 6.04048367171238 the region-2 enthalpy at 100 MPa is the cap.
                        ' Above it, a quartic fit in S replaces that cap.
                        If S < 6.04048367171238 Then
                            T = T2_ps(gc_Pmax, S) ' temp for p = 100 MPa
                            hMax = h2_pT(gc_Pmax, T)
                        Else
                            hMax = -2.988734 * S ^ 4 + 121.4015 * S ^ 3 - 1805.15 * S ^ 2 + 11720.16 * S - 23998.33
                        End If
                        If (H < hMax) Then reg = 2
                    End If
                End If
            End If
        End If
        Region_hs = reg
    End Function

    ''' <summary>
    ''' Works in specific volume v = 1/rho. It steps outward through fixed volume limits and returns
    ''' the first region whose upper limit v does not exceed.
    ''' </summary>
    Public Function Region_prho(ByVal P As Double, ByVal rho As Double) As Integer
        Dim reg As Integer
        Dim v As Double

        reg = 0
        ' For an out-of-range pressure, Exit Function leaves the result at its default of 0.
        If (P < gc_Pmin) Or (P > gc_Pmax) Then Exit Function
        v = 1 / rho
        If (P < 16.5292) Then ' 1 or 4 or 2 or 5
            ' Below 16.5292 MPa the limits are, in order: liquid at 273.15 K, saturated liquid,
            ' saturated vapour, 1073.15 K, then region 5 up to 10 MPa.
            If (v < v1_pT(P, gc_TzeroC)) Then
                reg = 0
            ElseIf (v <= v1_pT(P, T4_p(P))) Then
                reg = 1
            ElseIf (v < v2_pT(P, T4_p(P))) Then
                reg = 4
            ElseIf (v <= v2_pT(P, 1073.15)) Then
                reg = 2
            ElseIf (P > 10) Then
                reg = 0
            ElseIf (v <= v5_pT(P, 2273.15)) Then
                reg = 5
            End If
            Region_prho = reg
            Exit Function
        End If
        ' 1 or 3 or 2 only
        If (v < v1_pT(P, gc_TzeroC)) Then
            reg = 0
        ElseIf (v < v1_pT(P, 623.15)) Then
            reg = 1
        ElseIf (v < v2_pT(P, B23T_p(P))) Then
            ' Above 22.06395 MPa there is no two-phase band, so everything between regions 1 and 2
            ' is region 3. Below it, the volumes at the saturated-liquid and saturated-vapour
            ' enthalpies mark off region 4.
            If (P > gc_Pcrit) Then
                reg = 3
            Else
                If v < v3_ph(P, h4L_p(P)) Or v > v3_ph(P, h4V_p(P)) Then
                    reg = 3
                Else
                    reg = 4
                End If
            End If
        ElseIf (v < v2_pT(P, 1073.15)) Then
            reg = 2
        End If
        Region_prho = reg
    End Function

    ''' <summary>
    ''' The B23 boundary pressure is a quadratic in T. For example, T = 623.15 gives about 16.529
    ''' MPa, the threshold the classifiers test against.
    ''' </summary>
    Public Function B23p_T(ByVal T As Double) As Double
        B23p_T = 348.05185628969 - 1.1671859879975 * T + 0.0010192970039326 * T * T
    End Function

    ''' <summary>
    ''' Solves the B23 quadratic for T. Callers pass only pressures above 16.5 MPa, where the
    ''' square-root argument is positive.
    ''' </summary>
    Public Function B23T_p(ByVal P As Double) As Double
        B23T_p = 572.54459862746 + ((P - 13.91883977887) / 0.0010192970039326) ^ 0.5
    End Function

    ''' <summary>
    ''' Sums n3(n)·(h/2600−1.02)^I1(n)·(h/2600−0.608)^I2(n) and scales the result by 22 MPa. All
    ''' three arrays must have the loop's 14 entries.
    ''' </summary>
    Public Function p3sat_h(ByVal H As Double) As Double
        Dim n As Integer
        Dim eta, eta_2, ps As Double
        Dim I1() As Integer = {0, 1, 1, 1, 1, 5, 7, 8, 14, 20, 22, 24, 28, 36}
        Dim I2() As Integer = {0, 1, 3, 4, 36, 3, 0, 24, 16, 16, 3, 18, 8, 24}
        Dim n3() As Double = {0.600073641753024, -9.36203654849857, 24.6590798594147, -107.014222858224, -9.15821315805768E+013, -8623.32011700662, -23.5837344740032, 2.52304969384128E+017, -3.89718771997719E+018, -3.33775713645296E+022, 3.56499469636328E+010, -1.48547544720641E+026, 3.30611514838798E+018, 8.13641294467829E+037}
        eta = H / 2600
        eta_2 = eta - 0.608
        eta = eta - 1.02
        ps = 0
        For n = 0 To 13
            ps = ps + n3(n) * eta ^ I1(n) * eta_2 ^ I2(n)
        Next n
        p3sat_h = ps * 22
    End Function

    ''' <summary>
    ''' Uses the same scheme as p3sat_h, with s/5.2, shifts of 1.03 and 0.699, and 10 terms.
    ''' </summary>
    Public Function p3sat_s(ByVal S As Double) As Double
        Dim n As Integer
        Dim sigma, sigma_2, ps As Double
        Dim I1() As Integer = {0, 1, 1, 4, 12, 12, 16, 24, 28, 32}
        Dim I2() As Integer = {0, 1, 32, 7, 4, 14, 36, 10, 0, 18}
        Dim n3() As Double = {0.639767553612785, -12.9727445396014, -2.24595125848403E+015, 1774667.41801846, 7170793495.71538, -3.78829107169011E+017, -9.55586736431328E+034, 1.87269814676188E+023, 1.19254746466473E+011, 1.10649277244882E+036}
        sigma = S / 5.2
        sigma_2 = sigma - 0.699
        sigma = sigma - 1.03
        ps = 0
        For n = 0 To 9
            ps = ps + n3(n) * sigma ^ I1(n) * sigma_2 ^ I2(n)
        Next n
        p3sat_s = ps * 22
    End Function


    ''' <summary>
    ''' Gives the enthalpy on the region 1–3 boundary from entropy. The negative I2 exponents divide
    ''' by the shifted sigma, and the sum is scaled by 1700 kJ/kg.
    ''' </summary>
    Public Function hB13_s(ByVal S As Double) As Double

        Dim n As Integer
        Dim sigma, sigma_2, hs As Double
        Dim I1() As Integer = {0, 1, 1, 3, 5, 6}
        Dim I2() As Integer = {0, -2, 2, -12, -4, -3}
        Dim n3() As Double = {0.913965547600543, -0.430944856041991E-4, 60.3235694765419, 1.17518273082168E-18, 0.220000904781292, -69.0815545851641}
        sigma = S / 3.8
        sigma_2 = sigma - 0.864
        sigma = sigma - 0.884
        hs = 0
        For n = 0 To 5
            hs = hs + n3(n) * sigma ^ I1(n) * sigma_2 ^ I2(n)
        Next n
        hB13_s = hs * 1700

    End Function

    ''' <summary>
    ''' Gives the B23 temperature from h and s over 25 terms, scaled by 900 K. ts holds the
    ''' running sum, and Region_hs passes the result to B23p_T.
    ''' </summary>
    Public Function TB23_hs(ByVal H As Double, ByVal S As Double) As Double
        Dim n As Integer
        Dim eta, sigma, ts As Double
        Dim I1() As Integer = {-12, -10, -8, -4, -3, -2, -2, -2, -2, 0, 1, 1, 1, 3, 3, 5, 6, 6, 8, 8, 8, 12, 12, 14, 14}
        Dim I2() As Integer = {10, 8, 3, 4, 3, -6, 2, 3, 4, 0, -3, -2, 10, -2, -1, -5, -6, -3, -8, -2, -1, -12, -1, -12, 1}
        Dim n4() As Double = {0.00062909626082981, -0.000823453502583165, 5.15446951519474E-08, -1.17565945784945, 3.48519684726192, -0.00000000000507837382408313, -2.84637670005479, -2.36092263939673, 6.01492324973779, 1.48039650824546, 0.000360075182221907, -0.0126700045009952, -1221843.32521413, 0.149276502463272, 0.698733471798484, -0.0252207040114321, 0.0147151930985213, -1.08618917681849, -0.000936875039816322, 81.9877897570217, -182.041861521835, 0.00000261907376402688, -29162.6417025961, 0.0000140660774926165, 7832370.62349385}
        sigma = S / 5.3 - 0.864
        eta = H / 3000 - 0.727
        ts = 0
        For n = 0 To 24
            ts = ts + n4(n) * eta ^ I1(n) * sigma ^ I2(n)
        Next n
        TB23_hs = ts * 900

    End Function

End Module
