Imports ExcelDna.Integration
Imports Microsoft.Office.Interop
Imports VBIDE = Microsoft.Vbe.Interop

''' <summary>
''' Each public sub here is a hidden Excel-DNA command for the add-in's menu. Most are gated by the
''' active workbook through the shared helpers GetWbkName and BradaLio_TRUE. Others are gated by
''' licence or template state through IsAvailable, g_bInTrial and IsPRO_Template.
''' </summary>
Public Module modMenuCalls

    <ExcelFunction(IsHidden:=True)>
    Public Sub ShowAbout()

        Dim formAbout As New frmAbout
        ' The label is filled in before ShowDialog because the modal call does not return until
        ' the About form is closed.
        formAbout.lblVersion.Text = GetTitle()

        formAbout.ShowDialog()

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub ShowHelpDialog()

        Dim formHelpReader As New frmHelpReader

        formHelpReader.ShowDialog()

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub ShowFeedback()

        bShowLog = True
        ' myCalcLog is not created here, so the same log window is reused on every call. Show
        ' opens it modeless, so Excel stays usable while the log is open, unlike the ShowDialog
        ' calls elsewhere in this module.
        myCalcLog.Show()

        Exit Sub

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub ConvertUoM()

        Dim strWbkName As String = ""

        'Template disallowed
        '-------------------
        If IsPRO_Template() Then
            MsgBox("Only available in workbooks derived from the 'general-modelling' template.", vbExclamation, "Convert UoM")
            Exit Sub
        End If

        'Get wbk name
        '------------
        If Not GetWbkName(strWbkName, False) Then Exit Sub 'Don't show message; handled below

        'Force reload from disk (don't use Application memory)
        '--------------
        GetWBversion()

        ' Only workbooks whose version is above 3.1 use the add-in's own frmConvertUoM. For
        ' example, 3.2 opens the dialog, while 3.1 or lower falls through to the workbook's own
        ' ShowConvertUoM macro. The Exit Sub keeps the legacy path from also running.
        If versionWB > 3.1 Then

            Dim dlgConvertUoM = New frmConvertUoM

            dlgConvertUoM.ShowDialog()

            Exit Sub

        End If

        '...legacy below...
        '...having trouble running ShowConvertUoM @ workbook from Addin, so using "full name" hack...

        'Display ConvertUoM in particular workbook
        '-----------------------------------------
        Dim strEntryPoint As String

        ' Application.Run needs the macro qualified by its workbook. With a FullName of "Book1"
        ' the entry point becomes "'Book1'!ShowConvertUoM", and the single quotes keep names with
        ' spaces or path characters intact.
        strEntryPoint = "'" & strWbkName & "'!" & "ShowConvertUoM"

        Try 'With Error traps enabled, any error here is handled in the Catch statement

            ' Any failure, including a workbook that has no such macro, lands in the Catch and is
            ' reported as a failed launch instead of raising into Excel.
            Application.Run(strEntryPoint)

        Catch
            MsgBox("Failed to run the UoM Conversion tool.", MsgBoxStyle.Exclamation, "Convert UoM")
            Exit Sub
        End Try

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub GoToWebsite(Optional str_Page As String = "")

        Dim strURL As String = "https://www.steam-models.example/"

        ' str_Page is appended directly with no separator added, so the page text must already fit
        ' onto the end of the base address. An empty str_Page opens the base address alone.
        Dim strFullURL As String = strURL
        If str_Page <> "" Then strFullURL = strFullURL & str_Page

        Dim ps As New ProcessStartInfo

        Try ' Relative page addresses

            With ps
                .FileName = strFullURL
                ' UseShellExecute lets Windows open the address in the default browser instead of
                ' treating it as a program path.
                .UseShellExecute = True
            End With
            System.Diagnostics.Process.Start(ps)

        Catch

            ' If starting the full address throws, the user is told and the bare base address is
            ' opened instead.
            MsgBox("Page not found.", MsgBoxStyle.Exclamation, "Go to website")
            With ps
                .FileName = strURL
                .UseShellExecute = True
            End With
            System.Diagnostics.Process.Start(ps)

        End Try

        Exit Sub

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub ShowOptions()

        Dim strWbkName As String = ""

        ' GetWbkName is called with its default bMsg of True, so a missing workbook is reported
        ' inside it before this command ends.
        If Not GetWbkName(strWbkName) Then
            Exit Sub 'Messages handled internally in this Function
        End If

        ' myOptions receives a fresh frmCalcOptions on every call, replacing any form it held
        ' before. IsBradaLio must be assigned before ShowDialog, because the modal call blocks
        ' until the form closes.
        myOptions = New frmCalcOptions
        ' The check runs quietly (bShowMsg False), so a workbook that is not BradaLio still gets
        ' the options dialog, with IsBradaLio telling the form which case it is in.
        myOptions.IsBradaLio = BradaLio_TRUE(strWbkName, False)
        myOptions.Enabled = True
        myOptions.ShowDialog()

        Exit Sub

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub CheckBradaLio()

        Dim strWbkName As String = ""
        ' strWbkName starts empty and is filled by reference inside BradaLio_TRUE, so the success
        ' message can show the workbook's full name. Failures are reported inside BradaLio_TRUE
        ' because bShowMsg is True.
        If BradaLio_TRUE(strWbkName, True) Then
            MsgBox(strWbkName & " appears to be a valid BradaLio workbook.", MsgBoxStyle.Information, "Check workbook")
        End If

    End Sub

    ''' <summary>
    ''' Decides whether the active workbook is a BradaLio model by running that workbook's own
    ''' Run_BradaLio_check macro and converting its result with CBool. strWbName is returned by
    ''' reference as the active workbook's FullName so callers can reuse it. The result is True only
    ''' when the macro runs and returns a true value. A missing macro or any error gives False plus,
    ''' when bShowMsg is set, a "NOT valid" message. A macro that runs and returns False gives False
    ''' with no message.
    ''' </summary>
    Friend Function BradaLio_TRUE(ByRef strWbName As String,
                            bShowMsg As Boolean
                            ) As Boolean

        ' Setting the return value to False first means every early Exit Function reports the
        ' workbook as not valid.
        BradaLio_TRUE = False

        'Check wb name
        '-------------
        If Not GetWbkName(strWbName, bShowMsg) Then
            Exit Function 'Messages handled internally for each case
        End If

        'Check if workbook is BradaLio-sanctioned
        '-------------------------------------
        Dim strEntryPoint As String
        strEntryPoint = "'" & strWbName & "'!" & "Run_BradaLio_check"

        Try 'With Error traps enabled, any error here is handled in the Catch statement
            ' CBool on the value returned by Application.Run also throws for text that is not a
            ' Boolean, so such a result ends in the Catch and counts as invalid.
            If CBool(Application.Run(strEntryPoint)) Then
                BradaLio_TRUE = True
            End If
        Catch

            If bShowMsg Then
                MsgBox(strWbName & " is NOT a valid BradaLio workbook.", MsgBoxStyle.Exclamation, "Check workbook")
            End If

        End Try

        Exit Function

    End Function

    ''' <summary>
    ''' Returns True with the active workbook's FullName in strName. It returns False with strName
    ''' empty when reading that name fails, as happens when no workbook is open and ActiveWorkbook
    ''' is Nothing. bMsg only controls whether the failure is announced; ConvertUoM passes False to
    ''' stay silent.
    ''' </summary>
    Friend Function GetWbkName(ByRef strName As String,
                            Optional ByVal bMsg As Boolean = True
                            ) As Boolean

        ' Clearing strName first guarantees that callers never see a stale name after a False
        ' return.
        strName = ""

        Try 'With Error traps enabled, any error here is handled in the Catch statement
            strName = Application.ActiveWorkbook.FullName
        Catch
            If bMsg Then
                MsgBox("No open workbooks detected.", MsgBoxStyle.Exclamation, "Check workbook")
            End If
            GetWbkName = False
            Exit Function
        End Try

        GetWbkName = True
        Exit Function

    End Function

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddGasFuelTable()

        ' The three fuel wrappers differ only in the enumFuel value, which AddFuelTable turns into
        ' the table layout and its formulas.
        AddFuelTable(modGlobals.enumFuel.Gas)

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddLiqFuelTable()

        AddFuelTable(modGlobals.enumFuel.Liq)

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddSolidFuelTable()

        AddFuelTable(modGlobals.enumFuel.Solid)

    End Sub

    ''' <summary>
    ''' Adds a conditional format to column 1 of row offset nRow, counted from the active cell
    ''' rather than from a passed range. AddFuelTable must therefore keep its table's top-left cell
    ''' active while calling this. The rule turns the font blue whenever the cell holds no formula,
    ''' so typed inputs stand out from calculated values.
    ''' </summary>
    Private Sub SetCondFormat(nRow As Integer)

        Dim strFormula As String
        Dim rng As Excel.Range

        rng = Application.ActiveCell.Offset(nRow, 1)

        ' Address() gives an absolute address such as "$C$5". A relative one would be read from
        ' the active cell, not from this cell, and the rule would test a shifted cell.
        strFormula = "=NOT(ISFORMULA(" & rng.Address() & "))"

        rng.FormatConditions.Add(Type:=Excel.XlFormatConditionType.xlExpression, Formula1:=strFormula)
        ' The newly added rule is the last in the collection, so its index equals Count; earlier
        ' rules on the cell are left untouched.
        rng.FormatConditions(rng.FormatConditions.Count).Font.Color = vbBlue

        rng = Nothing

        Exit Sub

    End Sub

    ''' <summary>
    ''' Builds a fuel combustion table below a cell the user picks. Rows are written top-down with
    ''' nI as the running row offset from rngMaster: column 0 holds labels, column 1 values and
    ''' column 2 units. Each formula uses R1C1 offsets measured from its own row, so formulas hit
    ''' the right cells only while the row order stays exactly as written. Inserting or removing a
    ''' row means recounting every R[-n] below it. The last row is offset 42 for gas, 20 for liquid
    ''' and 22 for solid.
    ''' </summary>
    Private Sub AddFuelTable(FuelType As modGlobals.enumFuel)

        Dim nI As Integer
        Dim nLastRow As Integer
        Dim rngMaster As Excel.Range
        Dim nComps As Integer
        Dim strLHVCell As String
        Dim strValCol As String
        Dim strTemp As String
        Dim nRow As Integer

        'Must not be 'Lite'
        If Not IsAvailable("This Fuel Table", eLIC.Full) Then Exit Sub

        'Do not add in workbooks other than BradaLio-sanctioned (checked internally)
        '------------------------------------------------------------------------
        Dim strWbkName As String = ""
        Dim bWB As Boolean = GetWbkName(strWbkName, True) 'Msgs handled internally

        'WbkName given for subsequent handling if CheckBradaLio(strWbkName)
        If Not bWB Then
            Exit Sub
        Else
            ' The check runs quietly so this routine can show its own fuel-table wording. A
            ' missing workbook was already reported by GetWbkName on the line above.
            If Not BradaLio_TRUE(strWbkName, False) Then 'Show Msg below if false
                MsgBox("You may only add Fuel tables to a valid BradaLio workbook.", vbExclamation, "Add fuel table")
                Exit Sub
            End If
        End If

        nComps = 0
        strTemp = ""

        'Cannot add Fuel table in protected sheets
        '-----------------------------------------
        If Application.ActiveSheet.ProtectContents Then
            MsgBox("You may not add Fuel tables to a protected sheet.", vbExclamation, "Protected Sheet")
            Exit Sub
        End If

        ' nLastRow equals the offset of each fuel's last table row. The emptiness check below
        ' covers offsets 0 to nLastRow across three columns, so these values must stay in step
        ' with the layout.
        Select Case FuelType
            Case modGlobals.enumFuel.Gas
                nLastRow = 42
            Case modGlobals.enumFuel.Liq
                nLastRow = 20
            Case modGlobals.enumFuel.Solid
                nLastRow = 22
        End Select

        ' Type 8 makes Excel return a Range. Cancel returns False instead, which TryCast turns
        ' into Nothing, ending the command.
        rngMaster = TryCast(Application.InputBox("Select top-left of range:", Default:=Application.ActiveCell.Address, Type:=8), Excel.Range)
        If rngMaster Is Nothing Then Exit Sub

        Dim rng As Excel.Range = Application.Range(rngMaster.Offset(0, 0), rngMaster.Offset(nLastRow, 2))
        ' Selecting the block also makes its top-left cell, rngMaster, the active cell, which is
        ' the cell SetCondFormat offsets from.
        rng.Select()

        ' CountA counts every non-blank cell in the three-column block. Any count above zero asks
        ' first, and answering Yes writes straight over the existing contents.
        Select Case Application.WorksheetFunction.CountA(rng)
            Case 0 '...selected range is empty, carry on...

            Case Else 'selected range is not empty
                'Attempt to overwrite?
                If MsgBox("Required area not empty.  Continue?", vbExclamation + vbYesNo, "BradaLio Warning") = MsgBoxResult.No Then
                    Exit Sub
                End If

        End Select

        rngMaster.Value2 = "Fuel Name"
        rngMaster.Interior.Color = vbLiteGrey

        rngMaster.Offset(0, 1).HorizontalAlignment = XlHAlign.xlHAlignRight

        ' The value cell in row 0 takes the fuel name, so it gets the same blue-for-input rule as
        ' the data rows.
        SetCondFormat(0)
        Application.Range(rngMaster.Offset(0, 0), rngMaster.Offset(0, 1)).BorderAround(, Excel.XlBorderWeight.xlThin, , vbBlack)

        nI = 1

        ' The first rows differ by fuel. Gas has a header at offset 1 and 20 component rows at 2
        ' to 21. Liquid has WatsonK, API and S at 1 to 3. Solid has an LHV input at 1 and C, H and
        ' S weight fractions at 2 to 4.
        If FuelType = modGlobals.enumFuel.Gas Then

            nComps = modUDF_Fuel.NrComps

            'Add Components Table
            rngMaster.Offset(nI, 0).Value2 = "Component"
            rngMaster.Offset(nI, 1).Value2 = "Mol.Frac."
            rngMaster.Offset(nI, 1).HorizontalAlignment = XlHAlign.xlHAlignRight
            Application.Range(rngMaster.Offset(nI, 0), rngMaster.Offset(nI, 1)).BorderAround(, Excel.XlBorderWeight.xlThin, , vbBlack)
            nI += 1

            ' With nComps at 19 the loop runs from 2 to 21, and nRow - nI indexes GasComps from 0
            ' to 19, so that array must hold at least 20 entries.
            For nRow = nI To nI + nComps

                With rngMaster.Offset(nRow, 0)
                    .Value2 = modUDF_Fuel.GasComps(nRow - nI)
                    .Interior.Color = vbLiteGrey
                End With

                rngMaster.Offset(nRow, 1).NumberFormat = "0.000"

                SetCondFormat(nRow)

            Next

            Application.Range(rngMaster.Offset(nI, 0), rngMaster.Offset(nI + nComps, 1)).BorderAround(, Excel.XlBorderWeight.xlThin, , vbBlack)

        ElseIf FuelType = modGlobals.enumFuel.Liq Then

            nComps = 3

            With rngMaster.Offset(nI, 0)
                .Value2 = "WatsonK"
                .Interior.Color = vbLiteGrey
            End With

            rngMaster.Offset(nI, 1).NumberFormat = "0.000"

            SetCondFormat(nI)
            nI += 1

            With rngMaster.Offset(nI, 0)
                .Value2 = "API"
                .Interior.Color = vbLiteGrey
            End With

            rngMaster.Offset(nI, 1).NumberFormat = "0.000"

            SetCondFormat(nI)
            nI += 1

            With rngMaster.Offset(nI, 0)
                .Value2 = "S [kg/kg]"
                .Interior.Color = vbLiteGrey
            End With

            rngMaster.Offset(nI, 1).NumberFormat = "0.000"

            SetCondFormat(nI)

            Application.Range(rngMaster.Offset(1, 0), rngMaster.Offset(nI, 1)).BorderAround(, Excel.XlBorderWeight.xlThin, , vbBlack)

        ElseIf FuelType = modGlobals.enumFuel.Solid Then

            nComps = 4

            With rngMaster.Offset(nI, 0)
                ' The label is itself a formula, so it follows the workbook's uomH value instead
                ' of fixing a unit when the table is built.
                .Value2 = "=""LHV ["" & uomH & ""]"""
                .Interior.Color = vbLiteGrey
            End With

            rngMaster.Offset(nI, 1).NumberFormat = "0.000"

            SetCondFormat(nI)
            nI += 1

            With rngMaster.Offset(nI, 0)
                .Value2 = "C wt_frac"
                .Interior.Color = vbLiteGrey
            End With

            rngMaster.Offset(nI, 1).NumberFormat = "0.000"

            SetCondFormat(nI)
            nI += 1

            With rngMaster.Offset(nI, 0)
                .Value2 = "H wt_frac"
                .Interior.Color = vbLiteGrey
            End With

            rngMaster.Offset(nI, 1).NumberFormat = "0.000"

            SetCondFormat(nI)
            nI += 1

            With rngMaster.Offset(nI, 0)
                .Value2 = "S wt_frac"
                .Interior.Color = vbLiteGrey
            End With

            rngMaster.Offset(nI, 1).NumberFormat = "0.000"
            SetCondFormat(nI)

            Application.Range(rngMaster.Offset(1, 0), rngMaster.Offset(nI, 1)).BorderAround(, Excel.XlBorderWeight.xlThin, , vbBlack)

        End If

        If FuelType = modGlobals.enumFuel.Gas Then
            ' After a VB For loop the counter is one past its last value, so nRow is 22 here and
            ' the Sum row sits directly below the 20 components.
            nI = nRow
            rngMaster.Offset(nI, 0).Value2 = "Sum"
            rngMaster.Offset(nI, 0).HorizontalAlignment = XlHAlign.xlHAlignRight
            ' Str puts a leading space before a positive number, which Trim strips. With nComps at
            ' 19 this builds =SUM(R[-20]C[0]:R[-1]C[0]), adding the fractions at offsets 2 to 21.
            strTemp = "=SUM(R[-" & Trim(Str(nComps + 1)) & "]C[0]:R[-1]C[0])"
            rngMaster.Offset(nI, 1).FormulaR1C1 = strTemp
            rngMaster.Offset(nI, 1).NumberFormat = "0.000"
            Application.Range(rngMaster.Offset(nI, 0), rngMaster.Offset(nI, 1)).BorderAround(, Excel.XlBorderWeight.xlThin, , vbBlack)

        ElseIf FuelType = modGlobals.enumFuel.Solid Then

            nI += 1
            rngMaster.Offset(nI, 0).Value2 = "Sum"
            rngMaster.Offset(nI, 0).HorizontalAlignment = XlHAlign.xlHAlignRight
            ' From the Sum row at offset 5 this adds offsets 2 to 4, the C, H and S weight
            ' fractions, leaving out the LHV input at offset 1.
            strTemp = "=SUM(R[-3]C[0]:R[-1]C[0])"
            rngMaster.Offset(nI, 1).FormulaR1C1 = strTemp
            rngMaster.Offset(nI, 1).NumberFormat = "0.000"
            Application.Range(rngMaster.Offset(nI, 0), rngMaster.Offset(nI, 1)).BorderAround(, Excel.XlBorderWeight.xlThin, , vbBlack)

        End If

        If FuelType = modGlobals.enumFuel.Gas Then

            nI += 1
            rngMaster.Offset(nI, 0).Value2 = "MolW"
            ' From MolW at offset 23, R[-23] reaches the fuel name value in row 0, and R[-21] to
            ' R[-2] reach the component fractions at offsets 2 to 21. The HHV and LHV formulas
            ' below widen these offsets by 2 and 3 to reach the same cells from lower rows.
            strTemp = "=GasFuel_MW(R[-23]C[0],R[-21]C[0]:R[-2]C[0])"
            rngMaster.Offset(nI, 1).FormulaR1C1 = strTemp
            rngMaster.Offset(nI, 1).NumberFormat = "#.0"

            nI += 1
            rngMaster.Offset(nI, 0).Value2 = "Density"
            rngMaster.Offset(nI, 0).AddComment("Assuming ideal gas")
            ' Divides the MolW value directly above by 22.71 and labels the result kg/Nm3; the
            ' cell note records the ideal-gas basis.
            strTemp = "=R[-1]C[0]/22.71"
            rngMaster.Offset(nI, 1).FormulaR1C1 = strTemp
            rngMaster.Offset(nI, 1).NumberFormat = "0.000"
            rngMaster.Offset(nI, 2).Value2 = "kg/Nm3"

            nI += 1
            rngMaster.Offset(nI, 0).Value2 = "HHV"
            strTemp = "=GasFuel_HHV(R[-25]C[0],R[-23]C[0]:R[-4]C[0])"
            rngMaster.Offset(nI, 1).FormulaR1C1 = strTemp
            rngMaster.Offset(nI, 1).NumberFormat = "#,##0"
            rngMaster.Offset(nI, 2).Formula = "=uomH"

        End If

        ' The LHV row falls at offset 26 for gas, 4 for liquid and 6 for solid.
        nI += 1
        rngMaster.Offset(nI, 0).Value2 = "LHV"

        If FuelType = modGlobals.enumFuel.Gas Then
            strTemp = "=GasFuel_LHV(R[-26]C[0],R[-24]C[0]:R[-5]C[0])"
        ElseIf FuelType = modGlobals.enumFuel.Liq Then
            ' From offset 4, R[-4] to R[-1] pass the fuel name and the WatsonK, API and S values
            ' at offsets 0 to 3.
            strTemp = "=LiqFuel_LHV(R[-4]C[0], R[-3]C[0], R[-2]C[0], R[-1]C[0])"
        ElseIf FuelType = modGlobals.enumFuel.Solid Then
            ' For solids the LHV is not calculated. With nComps at 4 this becomes =R[-5]C[0],
            ' copying the LHV typed at offset 1.
            strTemp = "=R[-" & Trim(Str(nComps + 1)) & "]C[0]"
        End If

        rngMaster.Offset(nI, 1).FormulaR1C1 = strTemp
        rngMaster.Offset(nI, 1).NumberFormat = "#,##0"
        rngMaster.Offset(nI, 2).Formula = "=uomH"

        ' strValCol is the absolute R1C1 column of the value cells, and strLHVCell is the
        ' absolute address of the LHV value. With rngMaster at B5 and a gas table, strValCol is C3
        ' and strLHVCell is R31C3.
        strValCol = "C" & Trim(Str(rngMaster.Column + 1))
        strLHVCell = "R" & Trim(Str(rngMaster.Offset(nI, 0).Row)) & strValCol

        If FuelType = modGlobals.enumFuel.Gas Then
            ' For gas the box spans offsets 23 to 26 (MolW, Density, HHV, LHV); the other fuels
            ' box only the LHV row.
            Application.Range(rngMaster.Offset(nI - 3, 0), rngMaster.Offset(nI, 2)).BorderAround(, Excel.XlBorderWeight.xlThin, , vbBlack)
        Else
            Application.Range(rngMaster.Offset(nI, 0), rngMaster.Offset(nI, 2)).BorderAround(, Excel.XlBorderWeight.xlThin, , vbBlack)
        End If

        ' Skipping two rows leaves one blank row before the heater block. The heater rows then
        ' occupy offsets 28 to 32 for gas, 6 to 10 for liquid and 8 to 12 for solid.
        nI += 2

        With rngMaster.Offset(nI, 0)
            .Value2 = "Heater Name"
            .Interior.Color = vbLiteGrey
        End With

        SetCondFormat(nI)

        Application.Range(rngMaster.Offset(nI, 0), rngMaster.Offset(nI, 2)).BorderAround(, Excel.XlBorderWeight.xlThin, , vbBlack)

        nI += 1

        With rngMaster.Offset(nI, 0)
            .Value2 = "Draft Type"
            .AddComment("0 = Natural" & vbCrLf & "1 = Balanced")
            .Interior.Color = vbLiteGrey
        End With

        rngMaster.Offset(nI, 1).NumberFormat = "0"
        rngMaster.Offset(nI, 2).Value2 = "[0/1]"
        SetCondFormat(nI)

        nI += 1

        With rngMaster.Offset(nI, 0)
            .Value2 = "Air_T"
            .AddComment("Combustion air temperature" & vbCrLf & "(after EXternal preheating, if any)")
            .Interior.Color = vbLiteGrey
        End With

        rngMaster.Offset(nI, 1).NumberFormat = "##0.0"
        rngMaster.Offset(nI, 2).Value2 = "=uomT"
        SetCondFormat(nI)

        nI += 1

        With rngMaster.Offset(nI, 0)
            .Value2 = "Stack_T"
            .Interior.Color = vbLiteGrey
        End With

        rngMaster.Offset(nI, 1).NumberFormat = "##0.0"
        rngMaster.Offset(nI, 2).Value2 = "=uomT"
        SetCondFormat(nI)

        nI += 1

        With rngMaster.Offset(nI, 0)
            .Value2 = "Stack_O2"
            .AddComment("on DRY basis")
            .Interior.Color = vbLiteGrey
        End With

        rngMaster.Offset(nI, 1).NumberFormat = "0.0%"
        rngMaster.Offset(nI, 2).Value2 = "[mol%]"
        SetCondFormat(nI)

        Application.Range(rngMaster.Offset(nI - 3, 0), rngMaster.Offset(nI, 2)).BorderAround(, Excel.XlBorderWeight.xlThin, , vbBlack)

        ' These strings hold absolute R1C1 references to the fuel composition and end in ", " so
        ' the next argument can follow directly. strRange covers offsets 2 to 21 (gas components),
        ' strLiqRefs covers offsets 1 to 3 (WatsonK, API, S) and strSolidRefs covers offsets 2 to
        ' 4 (C, H, S). With rngMaster at B5, strRange is "R7C3:R26C3, ". All three are built for
        ' every fuel, but each formula uses only the one matching its fuel.
        Dim strRange As String = "R" & Trim(Str(rngMaster.Row + 2)) & strValCol & ":" &
                               "R" & Trim(Str(rngMaster.Row + modUDF_Fuel.NrComps + 2)) & strValCol & ", "

        Dim strLiqRefs As String = "R" & Trim(Str(rngMaster.Row + 1)) & strValCol & ", " &
                "R" & Trim(Str(rngMaster.Row + 2)) & strValCol & ", " &
                "R" & Trim(Str(rngMaster.Row + 3)) & strValCol & ", "

        Dim strSolidRefs As String = "R" & Trim(Str(rngMaster.Row + 2)) & strValCol & ", " &
                "R" & Trim(Str(rngMaster.Row + 3)) & strValCol & ", " &
                "R" & Trim(Str(rngMaster.Row + 4)) & strValCol & ", "

        nI += 1
        With rngMaster.Offset(nI, 0)
            .Value2 = "Spec.Air"
            .Interior.Color = vbLiteGrey
        End With
        If FuelType = modGlobals.enumFuel.Gas Then
            ' From the Spec.Air row, R[-2] is the Stack_T value and R[-1] the Stack_O2 value, with
            ' the composition references placed between them.
            strTemp = "=GasFuel_SpecAir(R[-2]C[0], " & strRange & "R[-1]C[0])"
        ElseIf FuelType = modGlobals.enumFuel.Liq Then
            strTemp = "=LiqFuel_SpecAir(R[-2]C[0], " & strLiqRefs & "R[-1]C[0])"
        ElseIf FuelType = modGlobals.enumFuel.Solid Then
            strTemp = "=SolidFuel_SpecAir(R[-2]C[0], " & strSolidRefs & "R[-1]C[0])"
        End If
        rngMaster.Offset(nI, 1).FormulaR1C1 = strTemp
        rngMaster.Offset(nI, 1).NumberFormat = "0.00"
        rngMaster.Offset(nI, 2).Value2 = "[kg/kg]"

        nI += 1
        With rngMaster.Offset(nI, 0)
            .Value2 = "Excess_O2"
            .Interior.Color = vbLiteGrey
        End With
        If FuelType = modGlobals.enumFuel.Gas Then
            ' From the Excess_O2 row, R[-6] is the Heater Name value and R[-2] the Stack_O2 value.
            strTemp = "=GasFuel_ExcessO2(R[-6]C[0], " & strRange & "R[-2]C[0])"
        ElseIf FuelType = modGlobals.enumFuel.Liq Then
            strTemp = "=LiqFuel_ExcessO2(R[-6]C[0], " & strLiqRefs & "R[-2]C[0])"
        ElseIf FuelType = modGlobals.enumFuel.Solid Then
            strTemp = "=SolidFuel_ExcessO2(R[-6]C[0], " & strSolidRefs & "R[-2]C[0])"
        End If
        rngMaster.Offset(nI, 1).FormulaR1C1 = strTemp
        rngMaster.Offset(nI, 1).NumberFormat = "0.0%"
        Application.Range(rngMaster.Offset(nI - 1, 0), rngMaster.Offset(nI, 2)).BorderAround(, Excel.XlBorderWeight.xlThin, , vbBlack)

        nI += 1
        rngMaster.Offset(nI, 0).Value2 = "Emissions"
        rngMaster.Offset(nI, 1).Value2 = "kg/kg fuel"
        rngMaster.Offset(nI, 1).HorizontalAlignment = XlHAlign.xlHAlignRight

        nI += 1
        ' Five flue-gas rows take their labels from FlueComps(0) to FlueComps(4); their values
        ' come from the single array formula written below.
        For nRow = 0 To modUDF_Fuel.NrFlueComps
            With rngMaster.Offset(nI + nRow, 0)
                .Value2 = modUDF_Fuel.FlueComps(nRow)
                .Interior.Color = vbLiteGrey
            End With
            rngMaster.Offset(nI + nRow, 1).NumberFormat = "0.00"
        Next

        If FuelType = modGlobals.enumFuel.Gas Then
            strTemp = "=GasFuel_SpecExhst(R[-5]C[0], " & strRange & "R[-4]C[0])"
        ElseIf FuelType = modGlobals.enumFuel.Liq Then
            strTemp = "=LiqFuel_SpecExhst(R[-5]C[0], " & strLiqRefs & "R[-4]C[0])"
        ElseIf FuelType = modGlobals.enumFuel.Solid Then
            strTemp = "=SolidFuel_SpecExhst(R[-5]C[0], " & strSolidRefs & "R[-4]C[0])"
        End If
        ' Setting FormulaArray on the five-cell block creates one array formula, and its R1C1
        ' offsets count from the block's first cell. R[-5] and R[-4] therefore reach Stack_T and
        ' Stack_O2, at offsets 31 and 32 for gas.
        Application.Range(rngMaster.Offset(nI, 1), rngMaster.Offset(nI + 4, 1)).FormulaArray = strTemp
        Application.Range(rngMaster.Offset(nI, 0), rngMaster.Offset(nI + 4, 1)).BorderAround(, Excel.XlBorderWeight.xlThin, , vbBlack)

        nI = nI + 5
        rngMaster.Offset(nI, 0).Value2 = "Firing Efficiency"

        nI += 1
        With rngMaster.Offset(nI, 0)
            .Value2 = "Therm. Effic."
            .Interior.Color = vbLiteGrey
        End With

        ' From the Therm. Effic. row (offset 42 for gas), R[-14] is Heater Name, R[-13] Draft
        ' Type, R[-12] Air_T, R[-11] Stack_T and R[-9] Spec.Air. R[-6] to R[-2] are the five
        ' flue-gas values, and strLHVCell supplies the LHV by absolute address.
        strTemp = "=FiringEffic(R[-14]C[0]," & strLHVCell & ",R[-12]C[0],R[-9]C[0],R[-6]C[0],R[-5]C[0],R[-4]C[0],R[-3]C[0],R[-2]C[0],R[-11]C[0],R[-13]C[0])"
        rngMaster.Offset(nI, 1).FormulaR1C1 = strTemp
        rngMaster.Offset(nI, 1).NumberFormat = "0.0%"
        Application.Range(rngMaster.Offset(nI, 0), rngMaster.Offset(nI, 1)).BorderAround(, Excel.XlBorderWeight.xlThin, , vbBlack)

        rngMaster = Nothing

        Exit Sub

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddBoiler()

        ' Each unit-op wrapper forwards a fixed type string. The string, not the method name,
        ' reaches the setup form or the workbook macro; for example, AddPFCcalc sends
        ' PwrFct_Correct.
        AddUnitOpModel("Boiler")

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddWHB()

        AddUnitOpModel("WHB")

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddDeaerator()

        AddUnitOpModel("Deaerator")

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddTurbine_W1()

        AddUnitOpModel("Turbine_W1")

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddTurbine_F1()

        AddUnitOpModel("Turbine_F1")

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddCompressor_W1()

        AddUnitOpModel("Compressor_W1")

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddTurb_Effic2()

        AddUnitOpModel("Turb_Effic2")

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddTurb_Effic1()

        AddUnitOpModel("Turb_Effic1")

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddLD_T_out()

        AddUnitOpModel("LD_T_out")

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddDesup_F_out()

        AddUnitOpModel("Desup_F_out")

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddDesup_F_in()

        AddUnitOpModel("Desup_F_in")

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddDesup_from_F_wtr()

        AddUnitOpModel("Desup_from_F_wtr")

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddPump()

        AddUnitOpModel("Pump")

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddFlash_F_vap()

        AddUnitOpModel("Flash_F_vap")

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddFlash_F_in()

        AddUnitOpModel("Flash_F_in")

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddFQPH()

        AddUnitOpModel("FQPH")

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub AddPFCcalc()

        AddUnitOpModel("PwrFct_Correct")

    End Sub

    ''' <summary>
    ''' Inserts a unit-operation model of type strType into the active sheet. It first runs the same
    ''' licence, workbook, BradaLio and protection checks as AddFuelTable, in that order, and the
    ''' first failing check ends the command with its message. Workbooks above version 3.1 get the
    ''' add-in's frmSetupRng, with UnitOpType set before the dialog opens. Older ones have strType
    ''' passed to their own SetUpRange macro.
    ''' </summary>
    <ExcelFunction(IsHidden:=True)>
    Private Sub AddUnitOpModel(strType As String)

        'Must not be 'Lite'
        If Not IsAvailable("This UnitOp model", eLIC.Full) Then Exit Sub

        Dim strWbkName As String = ""

        'Do not add in workbooks other than BradaLio-sanctioned (checked internally)
        '------------------------------------------------------------------------
        If Not GetWbkName(strWbkName, True) Then Exit Sub 'Msg handled internally

        'WbkName given for subsequent handling of CheckBradaLio values
        If Not BradaLio_TRUE(strWbkName, False) Then
            MsgBox("You may only add UnitOp models to a valid BradaLio workbook.", vbExclamation, "Add unit op")
            Exit Sub
        End If


        'Cannot add UnitOp models in Protected sheets
        '--------------------------------------------
        If Application.ActiveSheet.ProtectContents Then
            MsgBox("You may not add UnitOp models to a Protected sheet.", vbExclamation, "Protected Sheet")
            Exit Sub
        End If

        'Force reload from disk (don't use Application memory)
        '--------------
        GetWBversion()
        ' For example, a workbook version of 3.2 opens frmSetupRng, while 3.1 or lower reaches the
        ' workbook's SetUpRange macro below.
        If versionWB > 3.1 Then
            Dim frmSetupUnitOp As New frmSetupRng With {
                .UnitOpType = strType
            }
            frmSetupUnitOp.ShowDialog()
            Exit Sub
        End If
        '...legacy below...

        'Run_SetUpRange
        '--------------

        Application.Run("'" & strWbkName & "'!SetUpRange", strType)

        Exit Sub

    End Sub

    'Add Trend table
    <ExcelFunction(IsHidden:=True)>
    Public Sub AddTrendTable()

        Dim bAddModFilter As Boolean

        ' Trial mode is checked before any workbook lookup, so a trial user gets only the trial
        ' message.
        If g_bInTrial Then
            MsgBox("This functionality is not available in TRIAL mode.", MsgBoxStyle.Exclamation, "Trial Mode")
            Exit Sub
        End If

        Dim strWBkName As String = ""
        If Not GetWbkName(strWBkName, True) Then
            Exit Sub 'Messages handled internally in this Function
        End If

        If IsPRO_Template() Then
            MsgBox("Not possible in PRO templates.", vbExclamation, "Add Trend table")
            Exit Sub
        End If

        ' wkbk is used for the NmdRngs lookup and the VBA project, while the new sheets are added
        ' through Application.Worksheets, that is, to whichever workbook is active.
        Dim wkbk As Excel.Workbook = Application.ActiveWorkbook

        'Check existence of "NmdRngs" sheet
        'Create it if not existing
        Dim wshObj As Excel.Worksheet
        Const strShtName As String = "NmdRngs"

        Try
            ' Indexing Worksheets by a missing name throws, so the Catch doubles as the
            ' create-if-absent branch. An existing NmdRngs sheet is used as it is, and the named
            ' lists it must hold are taken to be present.
            wshObj = wkbk.Worksheets(strShtName)
        Catch

            ' The lists written here feed the trend sheet's validation drop-downs through the
            ' names rngDataTypes, rngErrorHndl, rngMinBndHndl and rngMaxBndHndl. rngBINtext pairs
            ' OPEN with 1 and CLOSED or Close with 0.
            Dim wshBlank As Excel.Worksheet = Application.Worksheets.Add

            wshBlank.Name = strShtName

            'Customise wshBlank accordingly...

            With wshBlank

                'Add settings to new "NmdRngs" sheet
                '---------------------------------

                'Header
                '------

                .Range("D2").Value2 = "Description"
                .Range("D2").Font.Bold = True
                .Range("B3").Value2 = "Data Types"
                .Range("B3").Font.Bold = True

                ' The third argument of each Names.Add call in this block is Visible, so these
                ' workbook names are created hidden.
                .Range("B4").Value2 = "NUM"
                .Range("D4").Value2 = "Numerical"

                .Range("B5").Value2 = "BIN"
                .Range("D5").Value2 = "Binary"

                .Range("B6").Value2 = "TXT"
                .Range("D6").Value2 = "Textual"

                'Shade
                .Range("B4:B6").Interior.Color = vbLiteBlue

                'Create Name
                Application.ActiveWorkbook.Names.Add("rngDataTypes", wshBlank.Range("B4:B6"), False)

                'Common values
                '-------------

                .Range("B8").Value2 = "Error handling"
                .Range("B8").Font.Bold = True
                .Range("B9").Value2 = "L G V"
                .Range("D9").Value2 = "Use …"

                .Range("B10").Value2 = "ZERO"
                .Range("D10").Value2 = "Set to …"

                .Range("B11").Value2 = "Safe Value"
                .Range("D11").Value2 = "Use …"

                'Shade
                .Range("B9:B11").Interior.Color = vbLiteGrey

                'Create Name
                Application.ActiveWorkbook.Names.Add("rngErrorHndl", wshBlank.Range("B9:B11"), False)

                'Min bound values
                '----------------

                .Range("B13").Value2 = "IF val < MIN"
                .Range("B13").Font.Bold = True

                .Range("B14").Value2 = "MIN bound"
                .Range("D14").Value2 = "Set to …"

                .Range("B15").Value2 = "ZERO"
                .Range("D15").Value2 = "Set to …"

                .Range("B16").Value2 = "ERROR"
                .Range("D16").Value2 = "Treat as …"

                'Shade
                .Range("B14:B16").Interior.Color = vbLiteBlue

                'Create Name
                Application.ActiveWorkbook.Names.Add("rngMinBndHndl", wshBlank.Range("B14:B16"), False)

                'Max bound values
                '----------------

                .Range("B18").Value2 = "IF val > MAX"
                .Range("B18").Font.Bold = True

                .Range("B19").Value2 = "MAX bound"
                .Range("D19").Value2 = "Set to …"

                .Range("B20").Value2 = "ERROR"
                .Range("D20").Value2 = "Treat as …"

                'Shade
                .Range("B19:B20").Interior.Color = vbLiteGrey

                'Create Name
                Application.ActiveWorkbook.Names.Add("rngMaxBndHndl", wshBlank.Range("B19:B20"), False)

                'Binary Text
                '-----------

                .Range("B22").Value2 = "Binary Text"
                .Range("B22").Font.Bold = True
                .Range("C22").Value2 = "Translate to:"

                .Range("B23").Value2 = "OPEN"
                .Range("C23").Value2 = "1"
                .Range("B24").Value2 = "CLOSED"
                .Range("C24").Value2 = "0"

                .Range("B25").Value2 = "Close"
                .Range("C25").Value2 = "0"

                'Shade
                .Range("B23:C25").Interior.Color = vbLiteBlue

                'Create Name
                Application.ActiveWorkbook.Names.Add("rngBINtext", wshBlank.Range("B23:C25"), False)

                'Final formatting
                '----------------
                .Range("B:B").ColumnWidth = 14
                .Range("C:C").ColumnWidth = 3
                .Range("D:D").ColumnWidth = 14

            End With

            wshBlank = Nothing

        End Try

        'Check VBA Module = modFilterVal
        bAddModFilter = True
        ' The name comparison ignores case, so an existing module named ModFilterVal also counts
        ' and no second copy is added. Reading VBProject requires Excel's trust setting for access
        ' to the VBA project object model; without it the user is told, and the trend sheet is
        ' still added.
        Try
            For Each objVBC As VBIDE.VBComponent In wkbk.VBProject.VBComponents
                If objVBC.Name.Equals("modFilterVal", StringComparison.OrdinalIgnoreCase) Then
                    bAddModFilter = False
                    Exit For
                End If
            Next
            If bAddModFilter Then

                Dim vbmNew As VBIDE.VBComponent = wkbk.VBProject.VBComponents.Add(VBIDE.vbext_ComponentType.vbext_ct_StdModule)
                vbmNew.Name = "modFilterVal"
                ' The module's whole source comes from the add-in's FilterVal_Txt resource and is
                ' inserted with a single AddFromString call.
                Dim strFilterVal As String = My.Resources.FilterVal_Txt
                vbmNew.CodeModule.AddFromString(strFilterVal)

            End If
        Catch ex As Exception
            MsgBox("The VBA module modFilterVal could not be added:" & vbCrLf & ex.Message, vbExclamation, "Add Trend table")
        End Try

        'Add template sheet
        '------------------
        Dim wshTrendTable As Excel.Worksheet = Application.Worksheets.Add

        'Column shading
        '--------------

        With wshTrendTable

            'Width methodology
            '-----------------

            .Range("A:A").ColumnWidth = 19 'Timestamp plus small buffer
            .Range("B:B").ColumnWidth = 19 'Tagname plus small buffer
            .Range("C:D").ColumnWidth = 12
            .Range("E:E").ColumnWidth = 28

            'Row heights
            '-----------

            .Range("12:13").RowHeight = 26 'double height

            .Range("12:12").VerticalAlignment = XlVAlign.xlVAlignCenter
            .Range("12:12").HorizontalAlignment = XlHAlign.xlHAlignRight

            'm-table
            'Shade all defaults / inputs
            '---------------------------

            .Range("A1:E13").Interior.Color = vbLiteGrey

            'Items
            '-----

            Dim rngLabels As Excel.Range = .Range("A1:A11")
            ' Colours are applied in layers. A1:E13 is made grey first, then labels dark blue, then
            ' C1:D13 light blue, then the row-12 headings dark blue, and then D1:D11 grey again, so
            ' only column C stays an input in rows 1 to 11. B12 is recoloured last so the interval
            ' cell reads as an input inside the heading row.
            rngLabels.Interior.Color = vbDarkBlue
            rngLabels.Font.Color = vbWhite
            rngLabels.Font.Bold = True

            Dim rngInputs As Excel.Range = .Range("C1:D13")
            rngInputs.Interior.Color = vbLiteBlue
            rngInputs.Font.Color = vbFontBlue
            rngInputs.HorizontalAlignment = XlHAlign.xlHAlignRight

            Dim rngHeadings As Excel.Range = .Range("A12:E12")
            rngHeadings.Interior.Color = vbDarkBlue
            rngHeadings.Font.Color = vbWhite
            rngHeadings.Font.Bold = True

            Dim rngTreated As Excel.Range = .Range("D1:D11")
            rngTreated.Interior.Color = vbLiteGrey
            rngTreated.Font.Color = vbBlack
            rngTreated.HorizontalAlignment = XlHAlign.xlHAlignLeft

            Dim rngTagFields As Excel.Range = .Range("B1:B11")
            rngTagFields.Interior.Color = vbLiteGrey
            rngTagFields.HorizontalAlignment = XlHAlign.xlHAlignRight

            ' Rows 1 to 11 describe one tag: labels in column B, settings typed in column C, and
            ' derived or unit text in column D.
            .Range("B1").Value2 = "Tag Name"
            .Range("B1").Font.Bold = True

            .Range("B2").Value2 = "Description"
            .Range("B3").Value2 = "Data Type"

            .Range("B4").Value2 = "Min"
            .Range("B4").Font.Bold = True
            .Range("B5").Value2 = "If < Min, set…"

            .Range("B6").Value2 = "Max"
            .Range("B6").Font.Bold = True
            .Range("B7").Value2 = "If > Max, set…"

            .Range("B8").Value2 = "If ERROR, use"
            .Range("B9").Value2 = "Safe value"
            .Range("B9").Font.Bold = True
            .Range("B10").Value2 = "Offset"
            .Range("B11").Value2 = "Factor"

            ' B12, next to this label, holds the interval in days and is referenced as $B$12 by
            ' the timestamp formulas in rows 14 and 15.
            .Range("A12").Value2 = "Interval [days]  "
            .Range("C12").Value2 = "RAW"
            .Range("D12").Value2 = "TREATED"
            .Range("E12").Value2 = "Comment"

            ' The leading spaces push UoM to the right on the first line. Together with the
            ' diagonal border, the cell works as a corner header, with units across and timestamps
            ' down.
            .Range("A13").Value2 = "                       UoM" & vbCrLf &
                                  "Time Stamp"

            With .Range("A13").Borders(Excel.XlBordersIndex.xlDiagonalDown)
                .LineStyle = XlLineStyle.xlContinuous
                .Weight = XlBorderWeight.xlThin
            End With

            With .Range("C1:E11").Borders(Excel.XlBordersIndex.xlInsideHorizontal)
                .LineStyle = XlLineStyle.xlContinuous
                .Weight = XlBorderWeight.xlThin
                .Color = modGlobals.vbBorderGrey
            End With

            'Top - left
            '----------

            With .Range("B9:E9").Borders(Excel.XlBordersIndex.xlEdgeBottom)
                .LineStyle = XlLineStyle.xlContinuous
                .Weight = XlBorderWeight.xlThin
            End With

            With .Range("B12:E12")

                'Top
                With .Borders(Excel.XlBordersIndex.xlEdgeTop)
                    .LineStyle = XlLineStyle.xlContinuous
                    .Weight = XlBorderWeight.xlThin
                End With

                'Bottom
                With .Borders(Excel.XlBordersIndex.xlEdgeBottom)
                    .LineStyle = XlLineStyle.xlContinuous
                    .Weight = XlBorderWeight.xlThin
                End With

            End With

            With .Range("B13:E13").Borders(Excel.XlBordersIndex.xlEdgeBottom)
                .LineStyle = XlLineStyle.xlContinuous
                .Weight = XlBorderWeight.xlThin
            End With

            With .Range("C1:C15").Borders(Excel.XlBordersIndex.xlEdgeLeft)
                .LineStyle = XlLineStyle.xlContinuous
                .Weight = XlBorderWeight.xlThin
            End With

            'Data Types
            '----------

            .Range("D4").Formula = "=C13"
            .Range("D6").Formula = "=C13"
            .Range("D9").Formula = "=C13"

            'UoMs
            '----

            .Range("D10").Formula = "=D13"

            ' Builds a unit label for the factor from both units. With the initial C13 of UoM_1
            ' and D13 of UoM_2, D11 shows [UoM_2] / [UoM_1].
            .Range("D11").Formula = "=""["" & D13 & ""] / ["" & C13 & ""]"""

            'm-table
            'm-timerange section
            '-------------------

            .Range("A14:B15").NumberFormat = "dd-mm-yy hh:mm:ss"
            ' A14 is the start time typed by the user. B14 adds the interval, and each next row
            ' starts where the previous one ended, so with B12 at 1 the two rows cover two
            ' consecutive days from A14.
            .Range("A14").Value2 = 0
            .Range("A14").Interior.Color = vbLiteBlue
            .Range("A14").Font.Color = vbFontBlue
            .Range("A14").Font.Color = vbFontBlue
            .Range("B14").Formula = "=A14+$B$12"

            .Range("A15").Formula = "=B14"
            ' The FilterValue array formulas that follow span columns D and E of each row. Each
            ' takes that row's raw value from column C and the tag settings in C3 to C11, whose
            ' row is locked so the settings stay fixed when rows are copied down.
            .Range("B15").Formula = "=A15+$B$12"

            'm-data conversion for row 14
            '----------------------------

            .Range("D14:E14").FormulaArray = "=FilterValue(C14,C$3,C$4,C$5,C$6,C$7,C$8,C$9,C$10,C$11)"

            'm-data conversion for row 15
            '----------------------------

            .Range("D15:E15").FormulaArray = "=FilterValue(C15,C$3,C$4,C$5,C$6,C$7,C$8,C$9,C$10,C$11)"

            'm-UoMs
            '------

            With .Range("C13")

                .Value2 = "UoM_1"
                .VerticalAlignment = XlVAlign.xlVAlignCenter

            End With

            With .Range("D13")

                .Value2 = "UoM_2"
                .VerticalAlignment = XlVAlign.xlVAlignCenter

            End With

            'Data entry
            '----------

            With .Range("C3").Validation

                ' C3 accepts only the entries listed in rngDataTypes. C5, C7 and C8 below follow
                ' the same pattern with the bound-handling and error-handling lists from NmdRngs.
                .Add(Type:=Excel.XlDVType.xlValidateList, Formula1:="=rngDataTypes")
                .IgnoreBlank = False

            End With

            With .Range("C5").Validation

                .Add(Type:=Excel.XlDVType.xlValidateList, Formula1:="=rngMinBndHndl")
                .IgnoreBlank = False

            End With

            With .Range("C7").Validation

                .Add(Type:=Excel.XlDVType.xlValidateList, Formula1:="=rngMaxBndHndl")
                .IgnoreBlank = False

            End With

            With .Range("C8").Validation

                .Add(Type:=Excel.XlDVType.xlValidateList, Formula1:="=rngErrorHndl")
                .IgnoreBlank = False

            End With

            With .Range("B12")

                .Interior.Color = vbLiteBlue
                .Font.Color = vbFontBlue

                .HorizontalAlignment = XlHAlign.xlHAlignLeft

            End With

        End With

        wkbk = Nothing

        Exit Sub

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub CreateModel()

        ' CreateModel and CreateTrend reach CreateTemplate with no licence or trial check here,
        ' unlike the other template commands.
        CreateTemplate(1)

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub CreateTrend()

        CreateTemplate(2)

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub CreatePricingTool()

        'Must be PRO licence
        '-------------------
        If Not IsAvailable("The Steam Pricing tool", eLIC.Pro) Then Exit Sub

        ' Each PRO template command returns before CreateTemplate whenever IsAvailable refuses the
        ' Pro level; the number passed selects the template inside CreateTemplate.
        CreateTemplate(3)

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub CreatePinchTool()

        'Must be PRO licence
        '-------------------
        If Not IsAvailable("The Pinch Analysis template", eLIC.Pro) Then Exit Sub

        CreateTemplate(4)

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub CreateHeatersTool()

        'Must be PRO licence
        '-------------------
        If Not IsAvailable("The Heaters Analysis template", eLIC.Pro) Then Exit Sub

        CreateTemplate(5)

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub CreateRcurveTool()

        'Must be PRO licence
        '-------------------
        If Not IsAvailable("The R-curve Analysis template", eLIC.Pro) Then Exit Sub

        CreateTemplate(6)

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub CreateCoolTwrTool()

        'Must be PRO licence
        '-------------------
        If Not IsAvailable("The Cooling Tower Rating template", eLIC.Pro) Then Exit Sub

        CreateTemplate(7)

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub CreateEconCalcsTool()

        'Must be PRO version
        '-------------------
        If g_bInTrial Then

            ' Among the template commands only this one rejects trial mode before the licence
            ' check, so a trial user sees the trial message rather than a licence one.
            MsgBox("This functionality is not available in TRIAL mode.", MsgBoxStyle.Exclamation, "Trial Mode")
            Exit Sub

        End If

        'Must be PRO licence
        '-------------------
        If Not IsAvailable("The Economic Calcs template", eLIC.Pro) Then Exit Sub

        CreateTemplate(8)

    End Sub


    <ExcelFunction(IsHidden:=True)>
    Public Sub OpenSample()

        'Must be FULL licence
        '--------------------
        If Not IsAvailable("The sample steam model", eLIC.Full) Then Exit Sub

        ' The sample model is gated at the Full level rather than Pro, so a Full licence is enough
        ' to open it.
        CreateTemplate(9)

    End Sub

End Module
