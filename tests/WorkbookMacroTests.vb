Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>The workbook macros and the workbook events.</summary>
Public Class WorkbookMacroTests

    ''' <summary>
    ''' Runs the named macro through Dialogs.Run, answering its dialogs with the given answers in
    ''' order, and returns the list of strings that Dialogs.Run collects, which the tests compare
    ''' with the expected messages.
    ''' </summary>
    Private Shared Function Run(strMacro As String, ParamArray answers() As Object) As List(Of String)
        Return Dialogs.Run(Sub() Host.Xl.Run(strMacro), answers)
    End Function

    <Fact>
    Public Sub WorkbookOpen_ReadsSettings_ChecksVersionAndConfiguration()
        Dim wb = Host.BradaLioBook()
        Dim sett = wb.Worksheets("shtBradaLio")
        ' The sheet values are the opposite of the globals set on the next line, so the asserts
        ' after the open show that both flags were read from the sheet.
        sett.Range("rngClearLog").Value2 = False : sett.Range("rngVBAalert").Value2 = True
        bClearLog = True : bVBA_alert = False
        Assert.Empty(Run("DO_on_WorkbookOpen"))
        Assert.False(bClearLog)
        Assert.True(bVBA_alert)

        ' A minor version of 3 makes the open report a later Toolkit version, and one OK answers
        ' that message.
        sett.Range("versMinor").Value2 = 3
        Assert.StartsWith("This workbook was created with a later version of the Toolkit: v3.3", Run("DO_on_WorkbookOpen", "OK").Single())
        Host.NewBook()
        ' The new book has no configuration, so the same message comes twice and needs two OK
        ' answers.
        Assert.Equal(Enumerable.Repeat("This workbook does not have the required BradaLio configuration.", 2), Run("DO_on_WorkbookOpen", "OK", "OK"))
    End Sub

    <Fact>
    Public Sub WorkbookClose_ProtectsAndHidesSheets_WarnsUnprotectedVBA()
        Dim wb = Host.BradaLioBook(eLIC.Pro)
        ' The added sheet gets this code name so that the close is expected to make it very
        ' hidden.
        Dim master = wb.Worksheets.Add() : master.CodeName = "shtBradaLio_Data"
        Dim calc = wb.Worksheets("Calc")
        bVBA_alert = True
        Assert.Equal({"VBA currently not protected!"}, Run("DO_on_WorkbookClose", "OK"))
        Assert.Equal(Excel.XlSheetVisibility.xlSheetVeryHidden, master.Visible)
        Assert.Equal(Excel.XlSheetVisibility.xlSheetHidden, calc.Visible)
        ' A wrong password throws COMException, while Host.AdminPW on the next line unprotects it,
        ' which shows the close protected Calc with the admin password.
        Assert.Throws(Of Runtime.InteropServices.COMException)(Sub() calc.Unprotect("Admin123"))
        calc.Unprotect(Host.AdminPW)
    End Sub

    <Fact>
    Public Sub AccessSheet_LocksAndHidesWithAdminPassword()
        Dim calc = Host.BradaLioBook().Worksheets("Calc")
        Host.Xl.Run("AccessSheet", "Calc", True, True)
        Assert.Equal(Excel.XlSheetVisibility.xlSheetHidden, calc.Visible)
        Assert.Throws(Of Runtime.InteropServices.COMException)(Sub() calc.Unprotect("Admin123"))
        calc.Unprotect(Host.AdminPW)
        ' Protection is only proven by the failed unprotect, and this check shows that the admin
        ' password fully removes it.
        Assert.False(calc.ProtectContents)
    End Sub

    <Fact>
    Public Sub RefreshUoMs_LoadsFactorsFromUoMSheet()
        Dim wb = Host.NewBook()
        Dim ws = wb.Worksheets.Add()
        ws.Name = "Units" : ws.CodeName = "shtFnX_UoMs"
        Dim r As Integer = 1
        ' Each letter is one quantity with three names in column A (unit, factor A, factor B), so
        ' r runs from 1 to 24.
        For Each q In "PTHFWQLR"
            ' bar, degC, kJ/kg, t/h, kW, kW, m, kg/m3: 1 bar = 0.1 MPa, T(K) = T(degC) + 273.15, 1 t/h = 1000/3600 kg/s.
            Dim a As Double = If(q = "P"c, 0.1, If(q = "F"c, 1000 / 3600, 1))
            ' The asserts below fit value times A plus B: 10 bar gives 1.0, 100 degC gives 373.15,
            ' and 3.6 t/h gives 1.0.
            For Each item In {("uom" & q, CObj("u")), (q & "_convA", a), (q & "_convB", If(q = "T"c, 273.15, 0.0))}
                ws.Range("A" & r).Value2 = item.Item2
                wb.Names.Add(item.Item1, ws.Range("A" & r)) : r += 1
            Next
        Next
        ' Before any refresh, a conversion runs the active workbook's Update_UoMs, which refreshes.
        wb.Macros("Update_UoMs") = Function(a) Host.Xl.Run("Refresh_UoMs")
        ' Clearing PconvA and the private shared MyWB field, through reflection, makes the first
        ' conversion find no cached factors.
        PconvA = 0 : GetType(modUoMs).GetField("MyWB", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
        ' That first conversion triggers the refresh, whose one dialog names the "Units" sheet.
        Assert.Equal({"Units"}, Dialogs.Run(Sub() Assert.Equal(1.0, toSI_P(10), 12), "OK"))
        Assert.Equal({"Units"}, Run("Refresh_UoMs", "OK"))
        Assert.Equal(1.0, toSI_P(10), 12)
        Assert.Equal(373.15, toSI_T(100), 12)
        Assert.Equal(1.0, toSI_F(3.6), 12)
    End Sub

    <Fact>
    Public Sub Events_NewWorkbookInvalidatesRibbon_OpenReadsUnitNames()
        Host.Start()
        Dim n As Integer = Host.UI.InvalidateCount
        Host.Xl.Workbooks.Add()
        Assert.True(Host.UI.InvalidateCount > n)
        ' Unit, factor A and factor B of pressure and of flow are read; the one named holds a
        ' constant, not a range.
        Dim names = {"uomP", "P_convA", "P_convB", "uomF", "F_convA", "F_convB"}
        Try
            ' Each pass makes a different one of these names a constant.
            For Each strBad In {"P_convB", "uomF", "F_convB"}
                Host.Xl.Workbooks.Loader = Sub(wb)
                                               For i = 0 To names.Length - 1
                                                   ' Every other name refers to cell A1 to A6 of the
                                                   ' first sheet.
                                                   If names(i) = strBad Then wb.Names.Add(names(i), "=0.5") Else wb.Names.Add(names(i), wb.Worksheets(1).Range("A" & i + 1))
                                               Next
                                           End Sub
                ' One message per hooked handler (each AutoOpen hooks one).
                Dim seen = Dialogs.Run(Sub() Host.Xl.Workbooks.Open("Units.xlsm"), "OK", "OK")
                ' Distinct folds the repeated messages, so every message must name only the
                ' constant one.
                Assert.Equal({"Named range not found: " & strBad}, seen.Distinct())
            Next
        Finally
            ' Clearing the loader keeps later opens from getting these names.
            Host.Xl.Workbooks.Loader = Nothing
        End Try
    End Sub

End Class
