''' <summary>
''' Combined steam/water property routines built on modIAPWS and modRegions: the region is picked
''' from the inputs and the matching IF97 equation is used. Unhandled inputs return -1.
''' </summary>
Module mod_Funcs_Int

    ''' <summary>Saturated liquid (bVap False) or vapour entropy at P; -1 out of range.</summary>
    Private Function s4_p(ByVal P As Double, ByVal bVap As Boolean) As Double
        Dim Ts As Double
        If P < gc_Pmin Or P > gc_Pcrit Then Return -1
        Ts = T4_p(P)
        If Ts <= 623.15 Then Return If(bVap, s2_pT(P, Ts), s1_pT(P, Ts))
        Return s3_rhoT(rho3_pT(P, Ts, Not bVap), Ts)
    End Function

    ''' <summary>Region 5 temperature with s5_pT(P, T) = S, by Newton iteration.</summary>
    Private Function T5_ps(ByVal P As Double, ByVal S As Double) As Double
        Dim T As Double = 1500, dT As Double, i As Integer
        For i = 1 To 50
            dT = (s5_pT(P, T) - S) / ((s5_pT(P, T + 0.01) - s5_pT(P, T)) / 0.01)
            T -= dT
            If Math.Abs(dT) < 0.0000001 Then Exit For
        Next i
        Return T
    End Function

    ''' <summary>Enthalpy from pressure and entropy.</summary>
    Public Function h_ps(ByVal P As Double, ByVal S As Double) As Double
        Dim sL, sV, hL As Double
        Select Case region_ps(P, S)
            Case 1 : Return h1_pT(P, T1_ps(P, S))
            Case 2 : Return h2_pT(P, T2_ps(P, S))
            Case 3 : Return h3_rhoT(1 / v3_ps(P, S), T3_ps(P, S))
            Case 4
                sL = SliqP(P) : sV = SvapP(P) : hL = HliqP(P)
                If hL < 0 Then Return -1
                Return hL + (S - sL) / (sV - sL) * (HvapP(P) - hL)
            Case 5 : Return h5_pT(P, T5_ps(P, S))
            Case Else : Return -1
        End Select
    End Function

    ''' <summary>Entropy from pressure and enthalpy.</summary>
    Public Function s_ph(ByVal P As Double, ByVal H As Double) As Double
        Dim hL, hV, sL As Double
        Select Case region_ph(P, H)
            Case 1 : Return s1_pT(P, T1_ph(P, H))
            Case 2 : Return s2_pT(P, T2_ph(P, H))
            Case 3 : Return s3_rhoT(1 / v3_ph(P, H), T3_ph(P, H))
            Case 4
                hL = HliqP(P) : hV = HvapP(P) : sL = SliqP(P)
                If hL < 0 Then Return -1
                Return sL + (H - hL) / (hV - hL) * (SvapP(P) - sL)
            Case 5 : Return s5_pT(P, T5_ph(P, H))
            Case Else : Return -1
        End Select
    End Function

    ''' <summary>Specific volume from pressure and temperature; -1 on the saturation line or out of range.</summary>
    Public Function v_PT(ByVal P As Double, ByVal T As Double) As Double
        Select Case region_pT(P, T)
            Case 1 : Return v1_pT(P, T)
            Case 2 : Return v2_pT(P, T)
            Case 3 : Return 1 / rho3_pT(P, T)
            Case 5 : Return v5_pT(P, T)
            Case Else : Return -1
        End Select
    End Function

    ''' <summary>Specific volume from pressure and enthalpy.</summary>
    Public Function v_PH(ByVal P As Double, ByVal H As Double) As Double
        Dim Ts, hL, hV, vL, vV As Double
        Select Case region_ph(P, H)
            Case 1 : Return v1_pT(P, T1_ph(P, H))
            Case 2 : Return v2_pT(P, T2_ph(P, H))
            Case 3 : Return v3_ph(P, H)
            Case 4
                Ts = T4_p(P) : hL = h4L_p(P) : hV = h4V_p(P)
                If hL < 0 Or hV < 0 Then Return -1
                If Ts <= 623.15 Then
                    vL = v1_pT(P, Ts) : vV = v2_pT(P, Ts)
                Else
                    vL = 1 / rho3_pT(P, Ts, True) : vV = 1 / rho3_pT(P, Ts, False)
                End If
                Return vL + (H - hL) / (hV - hL) * (vV - vL)
            Case 5 : Return v5_pT(P, T5_ph(P, H))
            Case Else : Return -1
        End Select
    End Function

    ''' <summary>Saturated liquid enthalpy at temperature T; -1 out of range.</summary>
    Public Function HliqT(ByVal T As Double) As Double
        If T < gc_TzeroC Or T > gc_Tcrit Then Return -1
        If T <= 623.15 Then Return h1_pT(p4_T(T), T)
        Return h4L_p(p4_T(T))
    End Function

    ''' <summary>Saturated vapour enthalpy at temperature T; -1 out of range.</summary>
    Public Function HvapT(ByVal T As Double) As Double
        If T < gc_TzeroC Or T > gc_Tcrit Then Return -1
        If T <= 623.15 Then Return h2_pT(p4_T(T), T)
        Return h4V_p(p4_T(T))
    End Function

    ''' <summary>Saturated liquid enthalpy at pressure P; -1 out of range.</summary>
    Public Function HliqP(ByVal P As Double) As Double
        Return h4L_p(P)
    End Function

    ''' <summary>Saturated vapour enthalpy at pressure P; -1 out of range.</summary>
    Public Function HvapP(ByVal P As Double) As Double
        Return h4V_p(P)
    End Function

    ''' <summary>Saturated liquid entropy at pressure P; -1 out of range.</summary>
    Public Function SliqP(ByVal P As Double) As Double
        Return s4_p(P, False)
    End Function

    ''' <summary>Saturated vapour entropy at pressure P; -1 out of range.</summary>
    Public Function SvapP(ByVal P As Double) As Double
        Return s4_p(P, True)
    End Function

    ''' <summary>
    ''' Outlet enthalpy of an expansion (bExpansion) or compression from P_in, H_in to P_out at isentropic
    ''' efficiency Eff. Delta_H_ent returns the actual enthalpy change |H_out - H_in|; -1 on failure.
    ''' </summary>
    Public Function Hout_isentr(ByVal P_in As Double, ByVal H_in As Double, ByVal P_out As Double, ByVal Eff As Double, ByRef Delta_H_ent As Double, ByVal bExpansion As Boolean) As Double
        Dim S_in, H_is, dH As Double
        Delta_H_ent = 0
        If Eff < 0 Or (Eff = 0 And Not bExpansion) Then Return -1
        S_in = s_ph(P_in, H_in)
        If S_in < gc_Smin Then Return -1
        H_is = If(P_out = P_in, H_in, h_ps(P_out, S_in))
        If H_is <= 0 Then Return -1
        dH = Math.Max(If(bExpansion, H_in - H_is, H_is - H_in), 0)
        If bExpansion Then
            Delta_H_ent = Eff * dH
            Return H_in - Delta_H_ent
        Else
            Delta_H_ent = dH / Eff
            Return H_in + Delta_H_ent
        End If
    End Function

End Module
