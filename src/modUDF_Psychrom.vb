Imports ExcelDna.Integration

''' <summary>
''' Converts between moist-air state variables, so that any two of dry bulb, dew point, wet bulb,
''' relative humidity, humidity ratio and vapour pressure, together with total pressure, give the
''' rest. Most routes pass through two hubs: saturation pressure from Pvap_sat_int, and humidity
''' ratio from HR_Pvap_int and Pvap_HR_int. Wet bulb from humidity ratio is found by bisection over
''' HR_Twb_int. Dry-bulb, dew-point and wet-bulb inputs are in °C, temperatures returned are in
''' kelvin, and vapour pressures are in Pa. Every function first checks the shared g_bNoLicence
''' flag, and callers treat any negative result from a callee as failure and return -1.
''' </summary>
Public Module modUDF_Psychrom

#Region "Hidden functions used by other FU"

    ''' <summary>
    ''' Wet bulb in kelvin from dew point and dry bulb: the dew point becomes a humidity ratio, then
    ''' Twb_HR_int bisects for the wet bulb.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)>
    Function Twb_Tdew_int(Tdew As Double, T As Double, P As Double) As Double

        If g_bNoLicence Then Return -1

        ' Dry bulb within 0.001 of the dew point means saturated air, so the wet bulb equals T;
        ' this skips the bisection and returns kelvin to match Twb_HR_int.
        If Math.Abs(T - Tdew) < 0.001 Then Return T + gc_TzeroC
        Dim hr As Double = HR_Tdew_int(Tdew, P) ' Humidity ratio

        If hr < 0 Then Return -1

        Dim twb As Double = Twb_HR_int(hr, T, P)

        If twb <= 0 Then

            Return -1

        Else

            Return twb

        End If

    End Function

    ''' <summary>
    ''' Same route as Twb_Tdew_int, starting from RH as a fraction; RH above 0.999 counts as
    ''' saturated.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)>
    Function Twb_RH_int(RH As Double, T As Double, P As Double) As Double

        If g_bNoLicence Then Return -1

        If RH > 0.999 Then Return T + gc_TzeroC
        Dim hr As Double = HR_RH_int(RH, T, P)

        If hr < 0 Then Return -1

        Dim twb As Double = Twb_HR_int(hr, T, P)

        If twb < 0 Then

            Return -1

        Else

            Return twb

        End If

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function RH_Tdew_int(Tdew As Double, T As Double) As Double

        If g_bNoLicence Then Return -1

        ' RH is the ratio of saturation pressure at the dew point to that at the dry bulb, so a
        ' dew point above T gives a ratio over 1 and returns -1.
        Dim rh As Double = Pvap_sat_int(Tdew) / Pvap_sat_int(T)

        If rh < 0 Or rh > 1 Then

            Return -1

        Else

            Return rh

        End If

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function RH_Twb_int(Twb As Double, T As Double, P As Double) As Double

        If g_bNoLicence Then Return -1

        ' A negative humidity ratio is clamped to 0, so it yields the RH of dry air instead of an
        ' error.
        Dim rh As Double = RH_HR_int(Math.Max(HR_Twb_int(Twb, T, P), 0), T, P)

        If rh < 0 Or rh > 1 Then

            Return -1

        Else

            Return rh

        End If

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function Tdew_RH_int(RH As Double, T As Double) As Double

        If g_bNoLicence Then Return -1

        ' Saturated air has its dew point at the dry bulb, so T is returned in kelvin without
        ' inverting the vapour pressure.
        If RH > 0.999 Then Return T + gc_TzeroC
        Dim pvap As Double = Pvap_RH_int(RH, T)

        If pvap < 0 Then Return -1

        Dim tdew As Double = Tdew_Pvap_int(pvap)

        If tdew < 0 Then

            Return -1

        Else

            Return tdew

        End If

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function Tdew_Twb_int(Twb As Double, T As Double, P As Double) As Double

        If g_bNoLicence Then Return -1

        ' A wet bulb at or above the dry bulb, within 0.001, is treated as saturation, so the dew
        ' point equals T.
        If T - Twb < 0.001 Then Return T + gc_TzeroC
        Dim hr As Double = HR_Twb_int(Twb, T, P)
        If hr < 0 Then Return -1
        Dim tdew As Double = Tdew_HR_int(hr, T, P)

        If tdew < 0 Then

            Return -1

        Else

            Return tdew

        End If

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function Pvap_RH_int(RH As Double, T As Double) As Double

        If g_bNoLicence Then Return -1

        Dim pvapSat As Double = Pvap_sat_int(T)
        If pvapSat <= 0 Then Return -1

        Return RH * pvapSat

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function Pvap_Twb_int(Twb As Double, T As Double, P As Double) As Double

        If g_bNoLicence Then Return -1

        Dim pvapSat As Double = Pvap_sat_int(Twb)
        If pvapSat <= 0 Then Return -1

        ' Psychrometer equation: saturation pressure at the wet bulb minus a term proportional to
        ' total pressure and to the wet-bulb depression. E.g. Twb 15, T 20, P 101325 subtracts
        ' 101325 × 0.00066 × 1.01725 × 5 ≈ 340 Pa.
        Return pvapSat - P * (6.6 / 10000) * (1 + 0.00115 * Twb) * (T - Twb)

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function RH_Pvap_int(Pvap As Double, T As Double) As Double

        If g_bNoLicence Then Return -1

        Dim pvapSat As Double = Pvap_sat_int(T)
        If pvapSat <= 0 Then Return -1

        Dim rh As Double = Pvap / pvapSat
        ' Rounding to five decimals turns a round-off ratio such as 1.000004 into exactly 1, so it
        ' passes the rh > 1 checks in callers.
        Return Math.Round(rh * 100000) / 100000

    End Function

    ''' <summary>
    ''' Dew point in kelvin from vapour pressure in Pa, using a polynomial in the natural log of the
    ''' pressure in kPa.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)>
    Function Tdew_Pvap_int(Pvap As Double) As Double

        If g_bNoLicence Then Return -1

        ' Guards the logarithm below, which has no value at zero.
        If Pvap = 0 Then Return -1

        Dim Pvap_kPa As Double = Pvap / 1000 ' kPa
        Dim V As Double = Math.Log(Pvap_kPa)
        Dim Tdew As Double = (6.54 + V * (14.526 + V * (0.7389 + V * 0.09486))) + 0.4569 * Pvap_kPa ^ 0.1984

        ' The above-freezing polynomial is evaluated first, and its sign decides the branch, so
        ' results under 0 °C are recomputed with the below-freezing formula.
        If Tdew < 0 Then
            Tdew = 6.09 + V * (12.608 + V * 0.4959) ' A different, but continuous, calc for below 0°C
        ElseIf Tdew > 93 Then
            Return -1 ' Not yet have out-of-range functionality
        End If

        Return Tdew + gc_TzeroC

    End Function

    ''' <summary>
    ''' Wet bulb by bisection in °C, bracketed between the dew point (or -273.15 for dry air) and
    ''' the dry bulb; ThiC holds the upper bound and TloC the lower. HR_Twb_int rises with the trial
    ''' wet bulb, so a trial giving too much moisture lowers the upper bound. The loop stops once
    ''' the bracket is under 0.001, e.g. about 15 halvings for a 20 °C bracket.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)>
    Function Twb_HR_int(HR As Double, T As Double, P As Double) As Double

        If g_bNoLicence Then Return -1

        Dim ThiC As Double = T
        Dim TloC As Double
        If HR > 0 Then
            Dim TdewK As Double = Tdew_HR_int(HR, T, P)
            If TdewK < 0 Then Return -1
            TloC = TdewK - gc_TzeroC
        Else
            TloC = -gc_TzeroC
        End If
        Dim TrialTwb As Double = (TloC + ThiC) / 2
        While ThiC - TloC > 0.001
            If HR_Twb_int(TrialTwb, T, P) > HR Then
                ThiC = TrialTwb
            Else
                TloC = TrialTwb
            End If
            TrialTwb = (ThiC + TloC) / 2
        End While

        Return TrialTwb + gc_TzeroC

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function HR_Twb_int(Twb As Double, T As Double, P As Double) As Double

        If g_bNoLicence Then Return -1

        ' HRsat_wb is the saturation humidity ratio at the wet bulb, derived from the saturation
        ' pressure at Twb.
        Dim HRsat_wb As Double = HR_Pvap_int(Pvap_sat_int(Twb), P)
        Dim Denominator As Double
        Dim numerator As Double
        ' Coefficients switch on whether the wet bulb is at or below 0 °C, i.e. on ice; Denominator
        ' first holds the factor used in the numerator, then is reassigned to the real divisor.
        If Twb <= 0 Then
            Denominator = (2830 - 0.24 * Twb)
            numerator = (Denominator * HRsat_wb - (1.006 * (T - Twb)))
            Denominator = (2830 + 1.86 * T - 2.1 * Twb)
        Else
            Denominator = (2501 - 2.326 * Twb)
            numerator = (Denominator * HRsat_wb - (1.006 * (T - Twb)))
            Denominator = (2501 + 1.86 * T - 4.186 * Twb)
        End If

        ' Negative results are clamped to 0, so -1 only ever comes from the licence check.
        Return Math.Max(numerator / Denominator, 0)

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function HR_RH_int(RH As Double, T As Double, P As Double) As Double

        If g_bNoLicence Then Return -1

        Dim pvap As Double = Pvap_RH_int(RH, T)

        If pvap < 0 Then

            Return -1

        Else

            Dim hr As Double = HR_Pvap_int(pvap, P)

            If hr < 0 Then

                Return -1

            Else

                Return hr

            End If

        End If

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function RH_HR_int(HR As Double, T As Double, P As Double) As Double

        If g_bNoLicence Then Return -1

        Dim pvap As Double = Pvap_HR_int(HR, P)

        If pvap < 0 Then

            Return -1

        Else

            Dim rh As Double = RH_Pvap_int(pvap, T)

            If rh < 0 Then

                Return -1

            Else

                Return rh

            End If

        End If

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function HR_Tdew_int(Tdew As Double, P As Double) As Double

        If g_bNoLicence Then Return -1

        Dim Pvap As Double = Pvap_sat_int(Tdew)

        If Pvap <= 0 Then Return -1

        Dim hr As Double = HR_Pvap_int(Pvap, P)

        If hr < 0 Then

            Return -1

        Else

            Return hr

        End If

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function Tdew_HR_int(HR As Double, T As Double, P As Double) As Double

        If g_bNoLicence Then Return -1

        ' Goes through relative humidity: humidity ratio to vapour pressure to RH, then RH to dew
        ' point.
        Dim tdew As Double = Tdew_RH_int(RH_HR_int(HR, T, P), T)

        If tdew < 0 Then

            Return -1

        Else

            Return tdew

        End If

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function HR_Pvap_int(Pvap As Double, P As Double) As Double

        If g_bNoLicence Then Return -1

        ' Vapour-to-dry-air mass ratio, with 0.621945 the water-to-dry-air molar mass ratio. E.g.
        ' 2000 Pa at 101325 Pa gives 1243.89 / 99325 ≈ 0.01252; Pvap above P gives a negative
        ' value and -1.
        Dim hr As Double = 0.621945 * Pvap / (P - Pvap)

        If hr < 0 Then

            Return -1

        Else

            Return hr

        End If

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function Pvap_HR_int(HR As Double, P As Double) As Double

        If g_bNoLicence Then Return -1

        ' Inverse of HR_Pvap_int: HR 0.01252 at 101325 Pa returns about 2000 Pa.
        Dim Pvap As Double = P * HR / (0.621945 + HR)

        If Pvap < 0 Then

            Return -1

        Else

            Return Pvap

        End If

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function Pvap_sat_int(T As Double) As Double

        If g_bNoLicence Then Return -1

        ' The correlation works in kelvin, and a separate coefficient set applies at or below
        ' 273.15 K; the result is the saturation pressure in Pa.
        T += gc_TzeroC
        Dim lnResult As Double
        If T <= gc_TzeroC Then
            lnResult = (-5674.5359 / T) + 6.3925247 - (0.009677843 * T) + (0.00000062215701 * T * T)
            lnResult = lnResult + (0.0000000020747825 * T ^ 3) - (0.00000000000094840240 * T ^ 4) + (4.1635019 * Math.Log(T))
        Else
            lnResult = (-5800.2206 / T) + 1.3914993 - (0.048640239 * T) + (0.000041764768 * T * T)
            lnResult = lnResult - (0.000000014452093 * T ^ 3) + (6.5459673 * Math.Log(T))
        End If

        Return Math.Exp(lnResult)

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function PvapDefct_int(HR As Double, T As Double, P As Double) As Double

        If g_bNoLicence Then Return -1

        Dim RH As Double = RH_HR_int(HR, T, P)
        If RH < 0 Or RH > 1 Then Return -1
        Dim Pvap_sat As Double = Pvap_sat_int(T)
        If Pvap_sat < 0 Then Return -1

        ' Vapour pressure deficit: the saturation pressure not yet taken up, Psat × (1 − RH).
        Return Pvap_sat * (1 - RH)

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function DegrSat_HR_int(HR As Double, T As Double, P As Double) As Double

        If g_bNoLicence Then Return -1

        Dim Pvap_sat As Double = Pvap_sat_int(T)
        If Pvap_sat < 0 Then Return -1

        Dim HR_sat As Double = HR_Pvap_int(Pvap_sat, P)

        If HR_sat <= 0 Then

            Return -1

        Else

            ' Degree of saturation compares humidity ratios at the same T and P, whereas RH
            ' compares pressures.
            Return HR / HR_sat

        End If

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function H_moistAir_int(HR As Double, T As Double) As Double

        If g_bNoLicence Then Return -1

        ' Enthalpy per kg of dry air with T in °C: dry-air sensible heat plus vapour latent and
        ' sensible heat. E.g. HR 0.01, T 20 gives 20.12 + 25.38 ≈ 45.5.
        Return 1.006 * T + HR * (2501 + 1.86 * T)

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function Rho_moistAir_int(HR As Double, T As Double, P As Double) As Double

        If g_bNoLicence Then Return -1

        ' Ideal-gas form in which 1.607858 equals 1/0.621945 and accounts for the lighter vapour.
        ' E.g. HR 0, T 293.15, P 101325 gives about 1.204.
        Dim Denominator As Double = 287.042 * T * (1 + 1.607858 * HR) / P

        If Denominator <= 0 Then

            Return -1

        Else

            Return (1 + HR) / Denominator

        End If

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function HR_Rho_int(Rho As Double, T As Double, P As Double) As Double

        If g_bNoLicence Then Return -1

        ' Rho_moistAir_int solved for HR: with k = Rho·287.042·T/P, k·(1 + 1.607858·HR) = 1 + HR.
        Dim k As Double = Rho * 287.042 * T / P
        Dim HR As Double = (1 - k) / (k * 1.607858 - 1)

        ' A density above the dry-air value P/(287.042·T) makes HR negative and returns -1.
        If HR < 0 Then

            Return -1

        Else

            Return HR

        End If

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function atmP_Alt_int(Alt As Double) As Double

        If g_bNoLicence Then Return -1

        ' Standard-atmosphere pressure in Pa with altitude in metres: 0 m gives 101325, and 1000 m
        ' gives about 89875.
        Return 101325 * (1 - 0.0000225577 * Alt) ^ 5.2559

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function atmT_Alt_int(Alt As Double) As Double

        If g_bNoLicence Then Return -1

        ' Falls 6.5 K per 1000 m from 288.15 K at sea level.
        Return 288.15 - 0.0065 * Alt

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function P_SeaLevel_int(P_statn As Double, Altitude As Double, T As Double) As Double

        If g_bNoLicence Then Return -1

        ' Mean column temperature in kelvin: the station temperature plus half the lapse over the
        ' altitude.
        Dim Tave As Double = gc_TzeroC + T + 0.0065 * Altitude / 2

        ' Scale height R·T/g. With Altitude 1000 and T 15, Tave is 291.4 and H is about 8529, so
        ' the station pressure is multiplied by exp(1000/8529) ≈ 1.124.
        Dim H As Double = 287.055 * Tave / 9.807

        Dim P_sea As Double = P_statn * Math.Exp(Altitude / H)

        If P_sea <= 0 Then

            Return -1

        Else

            Return P_sea

        End If

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function P_Station_int(P_sea As Double, Altitude As Double, T As Double) As Double

        If g_bNoLicence Then Return -1

        ' A station pressure of 1 makes P_SeaLevel_int return just the factor exp(Altitude/H), so
        ' dividing by it reverses the reduction.
        Dim P_statn As Double = P_sea / P_SeaLevel_int(1, Altitude, T)

        If P_statn <= 0 Then

            Return -1

        Else

            Return P_statn

        End If

    End Function

#End Region

End Module
