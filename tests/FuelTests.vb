''' <summary>Fuel and combustion on the module's own worked examples (pure methane, API 30 oil).</summary>
Public Class FuelTests

    Private Shared Function R(n As String, ParamArray a() As Object) As Object
        Return Host.Xl.Run(n, a)
    End Function

    Private Shared Function CH4(x As Object) As Object()
        Dim c = Enumerable.Repeat(Of Object)(0.0, 20).ToArray()
        c(1) = x
        Return c
    End Function

    <Fact>
    Public Sub Methane_GivesMwLhvExhaustAndEfficiency_OilLhvAtApi30()
        Host.Licence(eLIC.Pro)
        Assert.Equal(16.0, R("GasFuel_MW_int", "G", CH4(1.0)))
        Assert.Equal(50009.0, CDbl(R("GasFuel_HeatVal_int", "G", CH4(1.0), True)), 0.001)
        ' Rows N2, CO2, O2, SO2, H2O, excess O2 ratio at 0.03 stack O2: 15.131, 2.75, 0.597, 0, 2.2568 (0.2983 / 2 mol).
        Dim ex = DirectCast(R("GasFuel_SpecExhst_int", "G", CH4(1.0), 0.03), Double(,))
        Dim expect = {15.131, 2.75, 0.597, 0, 2.2568, 0.1492}
        For i = 0 To 5 : Assert.Equal(expect(i), ex(i, 0), 0.001) : Next
        Dim air = CDbl(R("GasFuel_SpecAir_int", "G", CH4(1.0), 0.03))
        Assert.Equal(19.734, air, 0.001)
        ' Stack 200 °C, air at datum, forced draft: flue loss 3029.6 of 50009, leakage 1.5 %.
        Assert.Equal(0.92442, CDbl(R("Calc_FiringEff_int", "G", 50009.0, air, ex(0, 0), ex(1, 0), ex(4, 0), ex(3, 0), ex(2, 0), 288.15, 473.15, 0)), 0.00002)
        ' The standalone correlation's own example: air 15 °C, stack 200 °C, 3 % O2 give about 0.912.
        Assert.Equal(0.9123, CDbl(R("HtrEff_Estim_int", 288.15, 473.15, 0.03)), 0.0001)
        ' 17213 + 5.22 API - 0.5058 API², 2 % sulfur at 4370 BTU/lb, × 2.326.
        Assert.Equal(38759.3, CDbl(R("LiqFuel_LHV_int", "L", 11.8, 30.0, 0.02)), 0.1)
    End Sub

    <Fact>
    Public Sub CalcGasFuel_BlankCellsCountAsZero_BadFractionsLogErrors()
        Dim ws = Host.NewBook(eLIC.Pro).Worksheets(1)
        ws.Range("B2").Value2 = 1.0
        ' API 560 rows of CH4: AirReq 17.24, CO2 2.74, H2O 2.25, N2 13.25; 3 % dry O2, stack 200 °C:
        ' excess air 28.85 × 3 × (13.25/28 + 2.74/44) / 17.95, flue loss 4194.46.
        Dim expect = {0.901126, 2.581972, 50009, -1, 4194.463, 2.74}
        For Each comp In {ws.Range("B1:B20"), CObj(CH4(1.0))}
            Dim o = DirectCast(R("Calc_GasFuel_int", "H", comp, 288.15, 288.15, 0.0, 288.15, 0.03, 1, 473.15, 0), Double(,))
            For i = 0 To 5 : Assert.Equal(expect(i), o(i, 0), 0.001) : Next
        Next
        bShowLog = True
        myCalcLog.ClearLogs()
        Assert.Equal(-1.0, R("GasFuel_MW_int", "Fuel1", CH4(1.2)))
        Assert.Equal(-1.0, R("GasFuel_MW_int", "Fuel1", CH4(0.99)))
        ' The rejected composition gives no heat value or exhaust.
        Assert.Equal(-1.0, R("GasFuel_HeatVal_int", "Fuel1", CH4(0.99), True))
        Assert.Equal({-1.0, -1, -1, -1, -1, -1}, DirectCast(R("GasFuel_SpecExhst_int", "Fuel1", CH4(0.99), 0.03), Double(,)).Cast(Of Double)())
        bShowLog = False
        Dim errs = myCalcLog.dgvMesgs.Rows.Cast(Of DataGridViewRow)().Where(Function(x) x.Cells(1).Style.BackColor = Drawing.Color.Red)
        Assert.Equal({"Fuel1 Invalid fraction for CH4.", "Fuel1 Sum fuel fractions <> 1.", "Fuel1 Sum fuel fractions <> 1.", "Fuel1 Sum fuel fractions <> 1."}, errs.Select(Function(x) x.Cells(0).Value & " " & x.Cells(1).Value))
    End Sub

End Class
