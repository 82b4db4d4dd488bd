''' <summary>Unit-op balances on hand-checkable cases, and each op's error row in the calc log.</summary>
Public Class UnitOpTests

    Private Shared Function Res(n As String, ParamArray x() As Object) As Double()
        Dim r = Host.Xl.Run(n, x)
        Return If(TypeOf r Is Double(,), DirectCast(r, Double(,)).Cast(Of Double)().ToArray(), {CDbl(r)})
    End Function

    Private Shared Sub Eq(e() As Double, n As String, ParamArray a() As Object)
        Dim r = Res(n, a)
        For i = 0 To e.Length - 1 : Assert.Equal(e(i), r(i), 0.001) : Next
    End Sub

    Private Shared Sub Init()
        Host.Licence(eLIC.Lite)
        bShowLog = True
        myCalcLog.ClearLogs()
    End Sub

    ''' <summary>Asserts the calc log's red rows, as "unit op: message", and stops logging.</summary>
    Private Shared Sub Logged(ParamArray e() As String)
        bShowLog = False
        Dim red = myCalcLog.dgvMesgs.Rows.Cast(Of DataGridViewRow)().Where(Function(x) x.Cells(1).Style.BackColor = Drawing.Color.Red)
        Assert.Equal(e, red.Select(Function(x) x.Cells(0).Value & ": " & x.Cells(1).Value))
    End Sub

    <Fact>
    Public Sub Desuperheaters_BalanceWaterAndSteam_LetdownKeepsEnthalpy()
        Init()
        ' 100 at 3000 cooled to 2800 with water at 400: 100 × 200 / 2400 = 8.333 water, 108.333 out.
        Dim o = Res("Desup_F_out_int", "DS", 100.0, 4.0, 3000.0, 1.0, 273.15, 400.0, 2800.0)
        Assert.Equal(100 * 3000 + o(1) * 400, o(0) * 2800, 0.001)
        Eq({325 / 3, 25 / 3}, "Desup_F_out_int", "DS", 100.0, 4.0, 3000.0, 1.0, 273.15, 400.0, 2800.0)
        Eq({100, 25 / 3}, "Desup_F_in_int", "DS", 4.0, 3000.0, 325 / 3, 1.0, 273.15, 400.0, 2800.0)
        Eq({100, 325 / 3}, "Desup_F_wtr_int", "DS", 4.0, 3000.0, 25 / 3, 400.0, 1.0, 460.0, 2800.0)
        ' Steam tables: 1 MPa, 300 °C has h 3051.6.
        Assert.Equal(573.15, Res("LD_T_out_int", "LD", 4.0, 3051.6, 1.0)(0), 0.1)
        Eq({-1, -1}, "Desup_F_out_int", "DS", 100.0, 1.0, 3000.0, 4.0, 273.15, 400.0, 2800.0)
        Eq({-1, -1}, "Desup_F_in_int", "DS", 4.0, 2700.0, 100.0, 1.0, 273.15, 400.0, 2800.0)
        Eq({-1, -1}, "Desup_F_wtr_int", "DS", 4.0, 3000.0, 8.0, 400.0, 1.0, 400.0, 2800.0)
        Eq({-1}, "LD_T_out_int", "LD", 1.0, 3000.0, 4.0)
        Logged("DS: P_out must be lower than P_in.", "DS: T_out too high for this P_out.", "DS: T_out must be above T_sat.", "LD: P_out must be lower than P_in.")
    End Sub

    <Fact>
    Public Sub FlashAndDeaerator_BalanceMassAndEnergy()
        Init()
        ' 0.1 MPa: h' 417.51, h' + 0.1 h'' - h' = 643.26, so a tenth of the feed flashes.
        Assert.Equal(5, Res("Flash_F_vap_int", "FL", 50.0, 643.26, 0.1)(0), 0.01)
        Assert.Equal(50, Res("Flash_F_in_int", "FL", 45.0, 643.26, 0.1)(0), 0.01)
        ' Make-up (100 + 230000 - 120000) / 2700; steam 100 + 1 - 50 - make-up; mix at 265.24 is 63.36 °C.
        Dim o = Res("Deaerator_int", "DA", 100.0, 50.0, 400.0, 100.0, 1.0, 2800.0, 0.2, 0.0, 500.0, 2700.0)
        Assert.Equal(10.2222, o(0), 0.001)
        Assert.Equal(40.7778, o(1), 0.001)
        Assert.Equal(336.51, o(2), 0.1)
        Eq({-1}, "Flash_F_vap_int", "FL", -1.0, 643.26, 0.1)
        Eq({-1}, "Flash_F_in_int", "FL", 45.0, 3000.0, 0.1)
        Eq({-1, -1, -1}, "Deaerator_int", "DA", 100.0, 200.0, 400.0, 100.0, 1.0, 2800.0, 0.2, 0.0, 500.0, 2700.0)
        Logged("FL: Negative inlet flow.", "FL: No liquid outlet at this pressure.", "DA: Excessive condensate return.")
    End Sub

    <Fact>
    Public Sub BoilersUserAndHeader_BalanceHeatAndBlowdown()
        Init()
        ' 90 steam at 2800 with 10 % blowdown at 1000 from feed at 500, 80 % efficient: 212000 / 0.8.
        Eq({100, 10, 265000, 53000}, "Boiler_int", "B", 90.0, 4.0, 673.15, 500.0, 0.1, 0.8, 2800.0, 1000.0)
        ' 10000 / (2300 + 500 / 9) steam; feed = steam / 0.9.
        Eq({4.24528, 4.71698, 0.4717}, "WHB_int", "W", 10000.0, 4.0, 673.15, 500.0, 0.1, 2800.0, 1000.0)
        Eq({1000 / 2100}, "FQPH_int", "U", 1000.0, 1.0, 2800.0, 700.0)
        ' 100 in with 300000 - 20000: 2800 per unit, superheated at 1 MPa, so 100 - 90 vents.
        Dim o = Res("Header_int", "H", 1.0, 100.0, 300000.0, 90.0, 20000.0, 0.0)
        Assert.Equal({10, 2800, 0, 0}, {o(0), o(1), o(3), o(4)})
        Assert.Equal(2800, CDbl(Host.Xl.Run("HPT_int", 1.0, o(2))), 0.01)
        ' Held at 300 °C: the net 280000 less what brings the inlet to h(1 MPa, 300 °C).
        o = Res("Header_int", "H", 1.0, 100.0, 300000.0, 90.0, 20000.0, 573.15)
        Assert.Equal(280000 - 100 * o(1), o(4), 0.001)
        Eq({-1, -1, -1, -1}, "Boiler_int", "B", 90.0, 4.0, 673.15, 500.0, 0.6, 0.8, 2800.0, 1000.0)
        Eq({-1, -1, -1}, "WHB_int", "W", -1.0, 4.0, 673.15, 500.0, 0.1, 2800.0, 1000.0)
        Eq({-1}, "FQPH_int", "U", 1000.0, 1.0, 0.0, 700.0)
        Eq({0, 0, 0, 0, 0}, "Header_int", "H", 1.0, 100.0, 0.0, 90.0, 0.0, 0.0)
        Logged("B: Invalid blowdown fraction.", "W: Negative waste-heat duty.", "U: Invalid steam enthalpy.", "H: Inlet heat load must be > 0.")
    End Sub

    <Fact>
    Public Sub PumpAndPowerFactor_HandValues_ErrorsLogged()
        Init()
        ' Water 20 °C from 0.1 to 10 MPa: v dP = 0.0009995 × 9900 = 9.895 kJ/kg, doubled at Eff 0.5; the
        ' backward T(p,h) in SPH_int may be 25 mK (0.1 kJ/kg) off.
        Assert.Equal(84 + 2 * 9.895, Res("Pump_H_int", "P", 0.1, 84.0, 10.0, 0.5)(0), 0.25)
        ' 1000 kW from PF 0.8 to 0.95 (critical 0.95), 500 kW peak, 0.1 per kWh, 10 per kW-month, 50 per kvar.
        Eq({197.3684, 187.5, 18.75, 421.0526, 173723.684, 421.3159, 21065.795, 0.12126},
           "PwrFctCorx_int", "PF", 1000.0, 0.1, 500.0, 10.0, 0.8, 0.95, 0.95, 50.0, 0.0)
        Eq({-1}, "Pump_H_int", "P", 10.0, 84.0, 0.1, 0.5)
        Host.Licence(eLIC.None)
        Eq(New Double(7) {}, "PwrFctCorx_int", "PF", 1000.0, 0.1, 500.0, 10.0, 0.8, 0.95, 0.95, 50.0, 0.0)
        Logged("P: P_out must be higher than P_in.", "PF: Function unavailable.")
    End Sub

End Class
