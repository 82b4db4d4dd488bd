Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Loads linear unit conversion factors from the active workbook and uses them to convert values to
''' and from SI units. Refresh_UoMs_int finds the sheet whose code name is shtFnX_UoMs. It reads a
''' unit label, a multiplier A and an offset B for each quantity from named ranges on that sheet,
''' and stores them in the shared module fields. Each toSI_ function returns A * x + B, and each
''' fromSI_ function reverses it with (y - B) / A. Refresh must therefore run before any conversion,
''' because until then every factor is 0. GetUoM_int turns a parameter type into its unit label and
''' a matching cell formula.
''' </summary>
Module modUoMs

    ''' <summary>
    ''' GetUoM_int has no branch for Frac, Dens or None, so these types return False.
    ''' </summary>
    Enum enumParamTypes
        Pres = 1
        Temp = 2
        Enth = 3
        Entr = 4
        Flow = 5
        Frac = 6
        Duty = 7
        Powr = 8
        Dist = 9
        Dens = 10
        None = 11
    End Enum

    Public Const nUoM_P = 1, nUoM_T = 2, nUoM_H = 3, nUoM_F = 4, nUoM_E = 5, nUoM_Q = 6, nUoM_L = 7
    ''' <summary>
    ''' Set only by Refresh_UoMs_int. Until then the labels are Nothing and the factors are 0, so a
    ''' toSI_ function without a guard returns 0 for any input.
    ''' </summary>
    Public str_uomP As String, PconvA As Double, PconvB As Double
    Public str_uomT As String, TconvA As Double, TconvB As Double
    Public str_uomH As String, HconvA As Double, HconvB As Double
    Public str_uomF As String, FconvA As Double, FconvB As Double
    Public str_uomQ As String, QconvA As Double, QconvB As Double
    Public str_uomW As String, WconvA As Double, WconvB As Double
    Public str_uomL As String, LconvA As Double, LconvB As Double
    Public str_uomR As String, RconvA As Double, RconvB As Double
    ''' <summary>
    ''' Entropy is never read from the sheet, so its unit is fixed here and it has no conversion
    ''' factors.
    ''' </summary>
    Public Const str_uomS As String = "kJ/kg/K"

    ''' <summary>
    ''' Holds the workbook name captured by Refresh_UoMs_int, so that RUN_Update_UoMs can call a
    ''' macro in that same workbook later.
    ''' </summary>
    Private MyWB As String

    Public Sub Refresh_UoMs_int() ' does not set UoMs, just conversion factors!!!

        Dim wbToCalc As Workbook, wsToCalc As Worksheet, bContinue As Boolean

        bContinue = False
        wbToCalc = Application.ActiveWorkbook
        MyWB = wbToCalc.Name
        wsToCalc = wbToCalc.Sheets(1) ' support legacy
        ' Matches on CodeName rather than the tab name, so renaming the tab does not stop the
        ' sheet being found. On a match, wsToCalc keeps the matching sheet after Exit For.
        For Each wsToCalc In wbToCalc.Worksheets
            If wsToCalc.CodeName = "shtFnX_UoMs" Then
                bContinue = True
                Exit For
            End If
        Next wsToCalc
        wbToCalc = Nothing

        If Not bContinue Then
            MsgBox("Workbook appears corrupted.", MsgBoxStyle.Exclamation, "BradaLio Add-in")
            Exit Sub
        End If

        Dim myWS As Worksheet = wsToCalc
        MsgBox(myWS.Name)

        Try
            ' An empty cell gives Nothing and is caught here. If the name P_convA does not exist,
            ' Range throws, and the Catch block stops the refresh before any field changes.
            If String.IsNullOrEmpty(myWS.Range("P_convA").Value2) Then
                MsgBox("Problem with UoM conversion data", MsgBoxStyle.Exclamation, "BradaLio Add-in")
                Exit Sub
            End If
        Catch
            MsgBox("Error in Refresh_UoMs", MsgBoxStyle.Exclamation, "BradaLio Add-in")
            Exit Sub
        End Try

        str_uomP = myWS.Range("uomP").Value2
        PconvA = myWS.Range("P_convA").Value2
        ' This only warns. Loading goes on and the value is stored as read, the same for every
        ' quantity below.
        If PconvA <= 0 Then MsgBox("Conversion factor for Pressure must be > 0!", MsgBoxStyle.Exclamation, "UoM error")
        PconvB = myWS.Range("P_convB").Value2
        str_uomT = myWS.Range("uomT").Value2
        TconvA = myWS.Range("T_convA").Value2
        If TconvA <= 0 Then MsgBox("Conversion factor for Temperature must be > 0!", MsgBoxStyle.Exclamation, "UoM error")
        TconvB = myWS.Range("T_convB").Value2
        str_uomH = myWS.Range("uomH").Value2
        HconvA = myWS.Range("H_convA").Value2
        If HconvA <= 0 Then MsgBox("Conversion factor for Enthalpy must be > 0!", MsgBoxStyle.Exclamation, "UoM error")
        HconvB = myWS.Range("H_convB").Value2
        str_uomF = myWS.Range("uomF").Value2
        FconvA = myWS.Range("F_convA").Value2
        If FconvA <= 0 Then MsgBox("Conversion factor for Mass Flow must be > 0!", MsgBoxStyle.Exclamation, "UoM error")
        FconvB = myWS.Range("F_convB").Value2
        str_uomW = myWS.Range("uomW").Value2
        WconvA = myWS.Range("W_convA").Value2
        If WconvA <= 0 Then MsgBox("Conversion factor for Power must be > 0!", MsgBoxStyle.Exclamation, "UoM error")
        WconvB = myWS.Range("W_convB").Value2
        str_uomQ = myWS.Range("uomQ").Value2
        QconvA = myWS.Range("Q_convA").Value2
        If QconvA <= 0 Then MsgBox("Conversion factor for Heat Duty must be > 0!", MsgBoxStyle.Exclamation, "UoM error")
        QconvB = myWS.Range("Q_convB").Value2
        str_uomL = myWS.Range("uomL").Value2
        LconvA = myWS.Range("L_convA").Value2
        If LconvA <= 0 Then MsgBox("Conversion factor for Distance must be > 0!", MsgBoxStyle.Exclamation, "UoM error")
        LconvB = myWS.Range("L_convB").Value2
        str_uomR = myWS.Range("uomR").Value2
        RconvA = myWS.Range("R_convA").Value2
        If RconvA <= 0 Then MsgBox("Conversion factor for Density must be > 0!", MsgBoxStyle.Exclamation, "UoM error")
        RconvB = myWS.Range("R_convB").Value2
        myWS = Nothing

    End Sub

    Private Sub RUN_Update_UoMs()
        ' The workbook name is wrapped in single quotes so that names containing spaces still
        ' resolve in Application.Run.
        ' Before the first refresh no name is held yet, so the macro of the active workbook runs.
        If String.IsNullOrEmpty(MyWB) Then MyWB = Application.ActiveWorkbook.Name
        Application.Run("'" & MyWB & "'!Update_UoMs")
    End Sub

#Region "Basic SI Units"
    Public Function toSI_P(ByVal Ins As Double) As Double
        ' PconvA is 0 before the first refresh, so the workbook macro Update_UoMs is run first.
        ' Only the pressure and temperature toSI_ functions have this guard. For example, PconvA =
        ' 0.1 and PconvB = 0 give 5 → 0.5.
        If PconvA = 0 Then RUN_Update_UoMs()
        toSI_P = PconvA * Ins + PconvB
    End Function
    Public Function fromSI_P(ByVal Ins As Double) As Double
        ' This is the inverse of toSI_P. With the same factors, 0.5 → (0.5 - 0) / 0.1 = 5. It has
        ' no reload guard.
        fromSI_P = ((Ins - PconvB) / PconvA)
    End Function

    Public Function toPascal(ByVal Ins As Double) As Double
        If PconvA = 0 Then RUN_Update_UoMs()
        ' Converts to the SI pressure first and then scales by 1e6. For example, 5 → 0.5 MPa →
        ' 500000 Pa when PconvA = 0.1.
        toPascal = (PconvA * Ins + PconvB) * 1000000 'from MPa to Pa
    End Function
    Public Function fromPascal(ByVal Ins As Double) As Double
        ' Scales Pa back down to MPa before reversing the linear factors. For example, 500000 →
        ' 0.5 → 5.
        fromPascal = (Ins / 1000000 - PconvB) / PconvA   ' from Pa
    End Function

    Public Function toSI_T(ByVal Ins As Double) As Double
        If TconvA = 0 Then RUN_Update_UoMs()
        ' The result is in K, as toDegC shows. For example, TconvA = 1 and TconvB = 273.15 give 25
        ' → 298.15.
        toSI_T = TconvA * Ins + TconvB
    End Function
    Public Function fromSI_T(ByVal Ins As Double) As Double
        fromSI_T = ((Ins - TconvB) / TconvA)
    End Function

    Public Function toDegC(ByVal Ins As Double) As Double
        If TconvA = 0 Then RUN_Update_UoMs()
        ' Goes through K and subtracts 273.15. With the factors above, 25 → 298.15 → 25.
        toDegC = TconvA * Ins + TconvB - gc_TzeroC ' degC
    End Function
    Public Function fromDegC(ByVal Ins As Double) As Double
        ' Adds 273.15 to get K before reversing the factors.
        fromDegC = ((Ins + gc_TzeroC - TconvB) / TconvA)   ' from degC
    End Function

    Public Function toSI_H(ByVal Ins As Double) As Double
        toSI_H = HconvA * Ins + HconvB
    End Function
    Public Function fromSI_H(ByVal Ins As Double) As Double
        fromSI_H = ((Ins - HconvB) / HconvA)
    End Function

    Public Function toSI_Q(ByVal Ins As Double) As Double
        toSI_Q = QconvA * Ins + QconvB
    End Function
    Public Function fromSI_Q(ByVal Ins As Double) As Double
        fromSI_Q = ((Ins - QconvB) / QconvA)
    End Function

    Public Function toSI_W(ByVal Ins As Double) As Double
        toSI_W = WconvA * Ins + WconvB
    End Function
    Public Function fromSI_W(ByVal Ins As Double) As Double
        fromSI_W = ((Ins - WconvB) / WconvA)
    End Function

    Public Function toSI_F(ByVal Ins As Double) As Double
        toSI_F = FconvA * Ins + FconvB
    End Function
    Public Function fromSI_F(ByVal Ins As Double) As Double
        fromSI_F = ((Ins - FconvB) / FconvA)
    End Function

    Public Function toSI_L(ByVal Ins As Double) As Double
        toSI_L = LconvA * Ins + LconvB
    End Function
    Public Function fromSI_L(ByVal Ins As Double) As Double
        fromSI_L = ((Ins - LconvB) / LconvA)
    End Function

    Public Function toSI_R(ByVal Ins As Double) As Double
        toSI_R = RconvA * Ins + RconvB
    End Function
    Public Function fromSI_R(ByVal Ins As Double) As Double
        fromSI_R = ((Ins - RconvB) / RconvA)
    End Function
#End Region

    ''' <summary>
    ''' Returns the unit label and a formula for a cell. The formula refers to the named range, so
    ''' the cell keeps showing the workbook's current label. Both outputs are cleared first, so an
    ''' unmatched type returns False with empty strings.
    ''' </summary>
    Friend Function GetUoM_int(ByVal ParamType As enumParamTypes, ByRef UoM As String, ByRef UoM_frml As String) As Boolean

        UoM = "" : UoM_frml = ""
        GetUoM_int = True

        If ParamType = enumParamTypes.Duty Then
            UoM = modUoMs.str_uomQ
            UoM_frml = "=uomQ"
        ElseIf ParamType = enumParamTypes.Enth Then
            UoM = modUoMs.str_uomH
            UoM_frml = "=uomH"
        ElseIf ParamType = enumParamTypes.Entr Then
            UoM = modUoMs.str_uomS
            ' There is no named range for entropy, so the formula text is just the fixed label.
            UoM_frml = UoM
        ElseIf ParamType = enumParamTypes.Flow Then
            UoM = modUoMs.str_uomF
            UoM_frml = "=uomF"
        ElseIf ParamType = enumParamTypes.Pres Then
            UoM = modUoMs.str_uomP
            UoM_frml = "=uomP"
        ElseIf ParamType = enumParamTypes.Temp Then
            UoM = modUoMs.str_uomT
            UoM_frml = "=uomT"
        ElseIf ParamType = enumParamTypes.Powr Then
            UoM = modUoMs.str_uomW
            UoM_frml = "=uomW"
        ElseIf ParamType = enumParamTypes.Dist Then
            UoM = modUoMs.str_uomL
            UoM_frml = "=uomL"
        Else
            GetUoM_int = False
        End If

    End Function

End Module
