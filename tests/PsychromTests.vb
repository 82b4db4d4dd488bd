''' <summary>Moist-air states (°C and Pa in, K out) against ASHRAE Fundamentals (Hyland–Wexler).</summary>
Public Class PsychromTests

    Private Shared Function F(n As String, ParamArray a() As Object) As Double
        Return CDbl(Host.Xl.Run(n, a))
    End Function

    <Fact>
    Public Sub State25C50pct_GivesAshraeValues_AndRoundTrips()
        Host.Licence(eLIC.Pro)
        Const P As Double = 101325
        Dim hr = F("HR_RH_int", 0.5, 25, P), tdew = F("Tdew_RH_int", 0.5, 25), twb = F("Twb_RH_int", 0.5, 25, P)
        ' ASHRAE: pws(25 °C) 3169 Pa, W 0.00988, dew point 13.9 °C, wet bulb 17.9 °C.
        Assert.Equal(3169.0, F("Pvap_sat_int", 25), 2.0)
        Assert.Equal(0.00988, hr, 0.00002)
        Assert.Equal(13.9 + 273.15, tdew, 0.05)
        Assert.Equal(17.9 + 273.15, twb, 0.1)
        Dim pv = F("Pvap_HR_int", hr, P)
        Assert.Equal(0.5 * F("Pvap_sat_int", 25), pv, 0.001)
        Assert.Equal(0.5, F("RH_Pvap_int", pv, 25))
        Assert.Equal(0.5, F("RH_HR_int", hr, 25, P), 0.00001)
        Assert.Equal(0.5, F("RH_Tdew_int", tdew - 273.15, 25), 0.002)
        Assert.Equal(0.5, F("RH_Twb_int", twb - 273.15, 25, P), 0.001)
        Assert.Equal(hr, F("HR_Twb_int", twb - 273.15, 25, P), 0.000002)
        Assert.Equal(tdew, F("Tdew_HR_int", hr, 25, P), 0.001)
        Assert.Equal(tdew, F("Tdew_Pvap_int", pv), 0.001)
        Assert.Equal(tdew, F("Tdew_Twb_int", twb - 273.15, 25, P), 0.01)
        Assert.Equal(twb, F("Twb_HR_int", hr, 25, P), 0.001)
        Assert.Equal(twb, F("Twb_Tdew_int", tdew - 273.15, 25, P), 0.03)
        Assert.Equal(0.01, F("HR_Rho_int", F("Rho_moistAir_int", 0.01, 298.15, P), 298.15, P), 0.0000001)
    End Sub

    <Fact>
    Public Sub IceBranch_MatchesPublishedPressures_AndCarriesIntoSubZeroHumidity()
        Host.Licence(eLIC.Pro)
        ' ASHRAE: over ice 259.90 Pa at -10 °C and 611.15 Pa at 0 °C, where water gives 611.2 Pa.
        Assert.Equal(259.9, F("Pvap_sat_int", -10), 0.05)
        Assert.Equal(611.15, F("Pvap_sat_int", 0), 0.05)
        Assert.Equal(F("Pvap_sat_int", 0.000001), F("Pvap_sat_int", 0), 0.1)
        ' 50 % RH at -10 °C: W = 0.621945 × 129.95 / (101325 - 129.95).
        Assert.Equal(0.00079868, F("HR_RH_int", 0.5, -10, 101325), 0.0000002)
        Assert.Equal(0.5, F("RH_HR_int", 0.00079868, -10, 101325), 0.0002)
        ' Wet bulb -2 °C under a dry bulb of 1 °C takes ASHRAE's form over ice.
        Dim pws = F("Pvap_sat_int", -2), ws = 0.621945 * pws / (101325 - pws)
        Assert.Equal(((2830 + 0.24 * 2) * ws - 1.006 * 3) / (2830 + 1.86 + 2.1 * 2), F("HR_Twb_int", -2, 1, 101325), 0.0000001)
    End Sub

End Class
