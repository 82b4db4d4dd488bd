''' <summary>Steam/water properties (IAPWS-IF97 verification tables) and the turbine/compressor path on them.</summary>
Public Class SteamTests

    Private Shared Function F(n As String, ParamArray a() As Object) As Double
        Return CDbl(Host.Xl.Run(n, a))
    End Function

    ''' <summary>Equal to 1 part in 10^5 (the region-3 entropy goes through the backward v(p,h)).</summary>
    Private Shared Sub Rel(e As Double, v As Double)
        Assert.Equal(e, v, Math.Abs(e) * 0.00001)
    End Sub

    <Fact>
    Public Sub Properties_MatchIF97Tables_BackwardEquationsInvert_MinusOneOnBadInputOrNoLicence()
        Host.Licence(eLIC.Pro)
        ' IF97 Tables 5, 15, 33, 42, 35, 36: (p MPa, T K) -> h, s; region 3 from rho 500 kg/m3 at 650 K.
        For Each c In {(3.0, 300.0, 115.331273, 0.392294792), (0.0035, 300, 2549.91145, 8.52238967), (30, 700, 2631.49474, 5.17540298),
                       (25.5837018, 650, 1863.43019, 4.05427273), (0.5, 1500, 5219.76855, 9.65408875)}
            Rel(c.Item3, F("HPT_int", c.Item1, c.Item2))
            Rel(c.Item4, F("SPT_int", c.Item1, c.Item2))
            Assert.Equal(c.Item2, F("TPH_int", c.Item1, c.Item3), 0.025)
            ' The backward T(p,h), T(p,s) agree with the forward equations to 25 mK, so h to 0.15, s to 0.0005.
            Assert.Equal(c.Item3, F("HPS_int", c.Item1, c.Item4), 0.15)
            Assert.Equal(c.Item4, F("SPH_int", c.Item1, c.Item3), 0.0005)
        Next
        Rel(1 / 0.00100215168, F("rho_PT_int", 3, 300))
        Rel(500, F("rho_PT_int", 25.5837018, 650))
        Rel(1 / 1.3845509, F("rho_PH_int", 0.5, 5219.76855))
        Rel(372.755919, F("TsatP_int", 0.1))
        Rel(2.63889776, F("PsatT_int", 500))
        ' Two-phase: h = h' + x (h'' - h') at 1 MPa, and back.
        Dim hL = F("HsatPX_int", 1, 0), hV = F("HsatPX_int", 1, 1)
        Rel(hL + 0.25 * (hV - hL), F("HsatPX_int", 1, 0.25))
        Rel(0.25, F("XPH_int", 1, F("HsatPX_int", 1, 0.25)))
        Rel(F("HsatTX_int", F("TsatP_int", 1), 0.25), F("HsatPX_int", 1, 0.25))
        Assert.Equal(F("TsatP_int", 1), F("TPH_int", 1, hL + 1), 0.000001)
        ' Out of range: above the critical pressure, below the triple point, H of zero, P off the saturation line.
        For Each v In {F("TsatP_int", 23), F("PsatT_int", 273), F("HPT_int", 0.0001, 300), F("TPH_int", 1, 0), F("XPH_int", 30, 2000), F("HsatPX_int", 30, 0.5)}
            Assert.Equal(-1.0, v)
        Next
        Host.Licence(eLIC.None)
        Assert.Equal(-1.0, F("HPS_int", 3, 0.392294792))
    End Sub

    <Fact>
    Public Sub TurbineAndCompressor_WorkIsFlowTimesEnthalpyChange_IsentropicAtEff1()
        Host.Licence(eLIC.Lite)
        ' Rows: work, outlet H, outlet quality. 10 MPa 500 C to 0.1 MPa: steam tables give h 3375.1, s 6.5995,
        ' isentropic outlet x 0.8746, h 2391.9.
        Dim hIn = F("HPT_int", 10, 773.15)
        Dim t1 = DirectCast(Host.Xl.Run("Turbine_W1_int", "T1", 10.0, 10.0, hIn, 0.1, 1.0), Double(,))
        Dim t8 = DirectCast(Host.Xl.Run("Turbine_W1_int", "T1", 10.0, 10.0, hIn, 0.1, 0.8), Double(,))
        Assert.Equal(9832.0, t1(0, 0), 10.0)
        Assert.Equal(0.8746, t1(2, 0), 0.002)
        Rel(10 * (hIn - t1(1, 0)), t1(0, 0))
        Rel(F("SPH_int", 10, hIn), F("SPH_int", 0.1, t1(1, 0)))
        Rel(0.8 * t1(0, 0), t8(0, 0))
        Rel(hIn - t8(0, 0) / 10, t8(1, 0))
        ' 0.1 MPa 150 C (h 2776.6, s 7.6148) up to 0.5 MPa: isentropic h about 3156.
        hIn = F("HPT_int", 0.1, 423.15)
        Dim c1 = DirectCast(Host.Xl.Run("Compress_W1_int", "C1", 5.0, 0.1, hIn, 0.5, 1.0), Double(,))
        Dim c8 = DirectCast(Host.Xl.Run("Compress_W1_int", "C1", 5.0, 0.1, hIn, 0.5, 0.8), Double(,))
        Assert.Equal(5 * 379.7, c1(0, 0), 10.0)
        Rel(F("SPH_int", 0.1, hIn), F("SPH_int", 0.5, c1(1, 0)))
        Rel(c1(0, 0) / 0.8, c8(0, 0))
        Rel(hIn + c8(0, 0) / 5, c8(1, 0))
        Assert.Equal(1.0, c8(2, 0))
    End Sub

End Class
