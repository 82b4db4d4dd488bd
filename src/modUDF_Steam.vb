Imports ExcelDna.Integration

''' <summary>
''' Gives worksheets water and steam properties by guarding inputs and dispatching to modIAPWS,
''' modRegions and mod_Funcs_Int. Each function checks g_bNoLicence and lower pressure or
''' temperature bounds. It then either picks an IAPWS-IF97 region with region_ph or region_pT and
''' calls that region's formula, or calls a combined routine. Two-phase values are blended from
''' saturated liquid and vapour by quality X. A rejected input, an unhandled region, an out-of-range
''' result or a runtime error caught by On Error all give -1.
''' </summary>
Public Module modUDF_Steam

#Region "Worksht. Functions (hidden)"

    Private Const c_SteamCat As String = "BradaLio Steam/Water properties"

    <ExcelFunction(IsHidden:=True)>
    Function TsatP_int(P As Double) As Double
        ' Outside the two pressure bounds tested here the result is -1.
        If g_bNoLicence Or P < 0.000611657 Or P > 22.06495 Then
            TsatP_int = -1
        Else
            TsatP_int = modIAPWS.T4_p(P)
        End If
    End Function

    <ExcelFunction(IsHidden:=True)>
    Function TPH_int(P As Double, H As Double) As Double
        ' Temperature from pressure and enthalpy
        Dim x As Double

        If g_bNoLicence Or P < 0.000611657 Or H < 0.0001 Then

            TPH_int = -1

        Else

            ' In region 4 temperature depends only on pressure, so T4_p is used and H is ignored.
            Select Case modRegions.region_ph(P, H)

                Case 1

                    x = modIAPWS.T1_ph(P, H)

                Case 2

                    x = modIAPWS.T2_ph(P, H)

                Case 3

                    x = modIAPWS.T3_ph(P, H)

                Case 4

                    x = modIAPWS.T4_p(P)

                Case 5

                    x = modIAPWS.T5_ph(P, H)

                Case Else

                    TPH_int = -1

                    Exit Function

            End Select

            ' Temperatures at or below 273.15 become -1, even when a region formula produced them.
            If x <= gc_TzeroC Then

                TPH_int = -1

            Else

                TPH_int = x

            End If

        End If

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function PsatT_int(T As Double) As Double
        ' Vapor pressure from temperature
        If g_bNoLicence Or T <= 273.15 Or T > 647.096 Then
            PsatT_int = -1
        Else
            PsatT_int = modIAPWS.p4_T(T)
        End If
    End Function

    <ExcelFunction(IsHidden:=True)>
    Function HPT_int(P As Double, T As Double) As Double
        ' Enthalpy from pressure and temperature
        Dim x As Double

        If g_bNoLicence Or P < 0.000611657 Or T <= 273.15 Then

            HPT_int = -1

        Else

            ' Region 4 has no case here, so a pair that region_pT places in region 4 falls to Case
            ' Else and returns -1.
            Select Case modRegions.region_pT(P, T)

                Case 1

                    x = modIAPWS.h1_pT(P, T)

                Case 2

                    x = modIAPWS.h2_pT(P, T)

                Case 3

                    x = modIAPWS.h3_pT(P, T)

                Case 5

                    x = modIAPWS.h5_pT(P, T)

                Case Else

                    HPT_int = -1

                    Exit Function

            End Select

            ' Enthalpies below 0.0001 are treated as out of range.
            If x < gc_Hmin Then

                HPT_int = -1

            Else

                HPT_int = x

            End If

        End If

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function HsatTX_int(T As Double,
                        X As Double) As Double
        ' Saturated enthalpy from temperature and steam quality

        If g_bNoLicence Then Return -1

        ' Runtime errors in the property calls jump to L1, which clears the error and returns -1.
        On Error GoTo L1
        ' A negative quality is rejected like a failed property call.
        If X < 0 Then GoTo L1

        Dim Hliq As Double = 0
        Dim Hvap As Double = 0

        ' X weights liquid by 1 − X and vapour by X; X = 1 skips the liquid call and X = 0 the
        ' vapour call. E.g. X 0.25 gives 0.75 × Hliq + 0.25 × Hvap.
        If X < 1.0 Then

            Hliq = (1 - X) * HliqT(T)
            ' A negative weighted term takes the same failure path as a runtime error.
            If Hliq < 0 Then GoTo L1

        End If

        If X > 0 Then

            Hvap = X * HvapT(T)
            If Hvap < 0 Then GoTo L1

        End If

        Return Hvap + Hliq

L1:

        Err.Clear()

        On Error GoTo 0

        Return -1

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function HsatPX_int(P As Double,
          X As Double) As Double
        ' Saturated enthalpy from pressure and steam quality

        If g_bNoLicence Then Return -1

        On Error GoTo L1
        ' A negative quality is rejected like a failed property call.
        If X < 0 Then GoTo L1

        Dim Hliq As Double = 0
        Dim Hvap As Double = 0

        ' Same quality blend as HsatTX_int, with saturated values looked up by pressure.
        If X < 1.0 Then

            Hliq = (1 - X) * HliqP(P)
            If Hliq < 0 Then GoTo L1

        End If

        If X > 0 Then

            Hvap = X * HvapP(P)
            If Hvap < 0 Then GoTo L1

        End If

        Return Hvap + Hliq

L1:

        Err.Clear()

        On Error GoTo 0

        Return -1

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function XPH_int(P As Double,
        H As Double) As Double
        ' Steam quality from pressure and enthalpy

        If g_bNoLicence Then Return -1

        On Error GoTo L0

        ' Any runtime error raised by x4_ph becomes -1.
        Return modIAPWS.x4_ph(P, H)

L0:

        Err.Clear()

        On Error GoTo 0

        Return -1

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function SsatPX_int(P As Double,
          X As Double) As Double
        ' Saturated entropy from pressure and quality

        If g_bNoLicence Then Return -1

        On Error GoTo L1

        Dim Sliq As Double = 0
        Dim Svap As Double = 0

        If X < 1.0 Then

            Sliq = (1 - X) * SliqP(P)
            ' Entropy terms must be strictly positive, whereas the enthalpy blends accept zero.
            If Sliq <= 0 Then GoTo L1

        End If

        If X > 0 Then

            Svap = X * SvapP(P)
            If Svap <= 0 Then GoTo L1

        End If

        Return Svap + Sliq

L1:

        Err.Clear()

        On Error GoTo 0

        Return -1

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function HPS_int(P As Double, S As Double) As Double
        ' Enthalpy from pressure and entropy

        If g_bNoLicence Then Return -1

        On Error GoTo L0

        Return mod_Funcs_Int.h_ps(P, S)

L0:

        Err.Clear()

        On Error GoTo 0

        Return -1

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function SPH_int(P As Double, H As Double) As Double
        ' Entropy from pressure and enthalpy

        If g_bNoLicence Then Return -1

        On Error GoTo L0

        Return mod_Funcs_Int.s_ph(P, H)

L0:

        Err.Clear()

        On Error GoTo 0

        Return -1

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function SPT_int(P As Double, T As Double) As Double
        ' Entropy from temperature and pressure
        Dim x As Double

        If g_bNoLicence Then

            SPT_int = -1

        ElseIf P < gc_Pmin Or T <= gc_TzeroC Then

            SPT_int = -1

        Else

            Select Case modRegions.region_pT(P, T)

                Case 1

                    x = modIAPWS.s1_pT(P, T)

                Case 2

                    x = modIAPWS.s2_pT(P, T)

                Case 3

                    ' Region 3 entropy needs density, so enthalpy comes from P and T, specific
                    ' volume from P and that enthalpy, and density is its reciprocal.
                    x = modIAPWS.s3_rhoT(1 / modIAPWS.v3_ph(P, modIAPWS.h3_pT(P, T)), T)

                Case 5

                    x = modIAPWS.s5_pT(P, T)

                Case Else

                    SPT_int = -1

                    Exit Function

            End Select

            ' Only entropies below this small negative bound are rejected, so values at or just
            ' under zero pass.
            If x < gc_Smin Then

                SPT_int = -1

            Else

                SPT_int = x

            End If

        End If

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function rho_PT_int(P As Double, T As Double) As Double
        ' Density from temperature and pressure

        If g_bNoLicence Then Return -1

        On Error GoTo L0

        If P < gc_Pmin Or T <= gc_TzeroC Then Return -1

        ' Density is the reciprocal of the specific volume from v_PT.
        Return 1 / mod_Funcs_Int.v_PT(P, T)

L0:

        Err.Clear()

        On Error GoTo 0

        Return -1

    End Function

    <ExcelFunction(IsHidden:=True)>
    Function rho_PH_int(P As Double, H As Double) As Double
        ' Density from pressure and enthalpy

        If g_bNoLicence Then Return -1

        On Error GoTo L0

        If P < gc_Pmin Then Return -1

        ' Only pressure is bounds-checked here; H goes to v_PH as given.
        Return 1 / mod_Funcs_Int.v_PH(P, H)

L0:

        Err.Clear()

        On Error GoTo 0

        Return -1

    End Function

#End Region

End Module
