' ========================================  CODE  ========================================

Imports Microsoft.Office.Interop.Excel
Imports ExcelDna.Integration

''' <summary>
''' Converts one cell's value between the workbook's current unit (rows of the named range
''' CurrentUoMs) and another unit listed in the named range &lt;Category&gt;_conv, then writes a
''' formula that references the source cell and the workbook's named factor cells.
''' </summary>
Public Class frmConvertUoM

    Private rngSrce As String
    Private valSrce As Double
    Private rngTrgt As Microsoft.Office.Interop.Excel.Range
    Private valTrgt As Double
    Private strFormula As String
    Private Category As String
    Private CatRange As String

    Private CrntUoM As String
    Private OtherUoM As String

    Private rngCrntUoMs As Microsoft.Office.Interop.Excel.Range

    ''' <summary>
    ''' True means the source is in the chosen other unit and the result is in the workbook unit.
    ''' False reverses the direction.
    ''' </summary>
    Private bTO_wbk As Boolean

    Private Sub frmConvertUoM_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.Text = "Convert Unit of Measure"

        ' Every later lookup depends on this range. Column 1 holds the category names that must
        ' match the list below.
        rngCrntUoMs = modGnrl.GetNmdRng("CurrentUoMs")

        With Me.lstCategory.Items
            .Add("Pressure")
            .Add("Temperature")
            .Add("Enthalpy")
            .Add("Mass_Flow")
            .Add("Power")
            .Add("Heat_Duty")
            .Add("Distance")
            .Add("Density")
            .Add("Volume_Flow")
        End With

        ' Setting Checked in code does not raise the Click event, so the direction flag has to be
        ' set by hand as well.
        Me.optButton1.Checked = True
        bTO_wbk = True

        Me.btnSetSrce.Select()

    End Sub

    Public Sub GetAddress(bSource As Boolean)

        Dim rng As Microsoft.Office.Interop.Excel.Range
        Dim myPrompt As String

        If bSource Then
            myPrompt = "Select the source value:"
        Else
            myPrompt = "Select where the result should be placed:"
        End If

        On Error Resume Next
        ' Show the Input box
        rng = TryCast(Application.InputBox(myPrompt, , , , , , , 8), Global.Microsoft.Office.Interop.Excel.Range)
        If IsNothing(rng) Then ' User cancels the input box
            Exit Sub
        End If
        On Error GoTo CatchError

        If rng Is Nothing Then
            ' Extremely unlikely
            MsgBox("Selection was canceled.", MsgBoxStyle.Information, "BradaLio UoM")
            Exit Sub
        End If

        With rng
            If .Count = 1 Then
                If bSource Then
                    valSrce = CDbl(.Value2)
                    Me.txtOriginal.Text = Format(valSrce, "##0.00")
                    ' The source is kept as sheet-qualified relative A1 text so that it can be
                    ' placed directly into the formula text built by ConvertValue. The sheet name
                    ' is quoted, so names with spaces or punctuation stay valid.
                    rngSrce = "'" & Replace(.Parent.Name, "'", "''") & "'!" & .Address(False, False, XlReferenceStyle.xlA1)
                    Me.txtResult.Text = ""
                Else
                    rngTrgt = rng
                    ' Choosing a target pastes immediately. No separate confirm step follows.
                    Call PasteToWorkbook()
                End If
            Else
                ' selection of only one cell allowed
                MsgBox("Please, select only one cell.", MsgBoxStyle.Exclamation, "BradaLio UoM")
            End If
        End With
        Exit Sub

CatchError:
        ' E.g. a source cell holding text, which CDbl cannot convert.
        MsgBox(Err.Description, MsgBoxStyle.Exclamation, "BradaLio UoM")

    End Sub

    Public Sub PasteToWorkbook()

        If IsNothing(rngTrgt) Then
            MsgBox("Invalid range.", MsgBoxStyle.Exclamation, "BradaLio UoM")
            Err.Clear()
            Exit Sub
        End If

        On Error GoTo CatchError

        With rngTrgt
            .Worksheet.Activate()
            .Select()
            .Activate()
            ' Both the target cell and the cell to its right must be empty, because the right-hand
            ' cell receives the unit label.
            If IsNothing(.Value) And IsNothing(.Offset(0, 1).Value) Then
                .Formula = strFormula
                If bTO_wbk Then
                    ' In TO mode the label is a formula pointing at the workbook's named unit
                    ' cell, so it changes when that unit changes. In FROM mode it is fixed text.
                    .Offset(0, 1).Formula = "=" & CrntUoM
                Else
                    .Offset(0, 1).Value = OtherUoM
                End If
            Else
                MsgBox("Target range not empty.", MsgBoxStyle.Exclamation, "BradaLio UoM")
            End If
        End With

        ' Reached after a paste and also after the not-empty warning, so the dialog closes in both
        ' cases.
        Me.Close()
        Exit Sub

CatchError:
        MsgBox(Err.Description, MsgBoxStyle.Exclamation, "BradaLio UoM")
        Exit Sub

    End Sub

    Public Sub ConvertValue()

        Dim OtherOffset As Double
        Dim CurrentConvFctr As Double ' to SI units
        Dim CurrentOffset As Double
        Dim OtherConvFctr As Double

        Dim rowMatch As Integer
        Dim crntAlias As String
        Dim crntOffsetAlias As String

        Dim SrchRng As Microsoft.Office.Interop.Excel.Range
        SrchRng = CType(rngCrntUoMs.Columns(1), Global.Microsoft.Office.Interop.Excel.Range)

        On Error GoTo CatchError
        ' Match returns a 1-based row. The offsets below subtract 1 to reach that row from the
        ' first cell, and they read the defined names of columns 2 to 4.
        rowMatch = CInt(Application.WorksheetFunction.Match(Category, SrchRng, 0))
        On Error GoTo NextError
        CrntUoM = rngCrntUoMs.Cells(1, 1).Offset(rowMatch - 1, 1).Name.Name ' UoM for current conversion
        ' VLookupSafe returns text when the lookup fails. CDbl then fails on that text and control
        ' jumps to NextError.
        CurrentConvFctr = CDbl(VLookupSafe(Category, "CurrentUoMs", 3)) ' factor to convert to SI, for this category of UoM
        ' This value divides the result in TO mode, so zero is rejected before the formula is
        ' built.
        If CurrentConvFctr = 0 Then
            MsgBox("Invalid conversion factor.", MsgBoxStyle.Exclamation, "BradaLio UoM")
            Exit Sub
        End If
        crntAlias = rngCrntUoMs.Cells(1, 1).Offset(rowMatch - 1, 2).Name.Name
        CurrentOffset = CDbl(VLookupSafe(Category, "CurrentUoMs", 4)) ' offset of the current unit
        crntOffsetAlias = rngCrntUoMs.Cells(1, 1).Offset(rowMatch - 1, 3).Name.Name

        ' Column 2 of the category table is the multiplier for the other unit and column 3 is its
        ' additive offset. A zero multiplier would make FROM mode divide by zero.
        OtherConvFctr = CDbl(VLookupSafe(OtherUoM, CatRange, 2))
        If OtherConvFctr = 0 Then
            MsgBox("Invalid conversion factor.", MsgBoxStyle.Exclamation, "BradaLio UoM")
            Exit Sub
        End If
        OtherOffset = CDbl(VLookupSafe(OtherUoM, CatRange, 3))

        If bTO_wbk Then
            ' Example with OtherConvFctr=2, valSrce=10, OtherOffset=5, CurrentOffset=1 and
            ' CurrentConvFctr=4: (20+5-1)/4 gives 6. The FROM branch applied to 6 gives
            ' (24+1-5)/2, which is 10, so the two directions are inverses.
            valTrgt = (((OtherConvFctr * valSrce) + OtherOffset) - CurrentOffset) / CurrentConvFctr
            ' The other unit's factors are written into the formula as literals at full precision,
            ' with a "." decimal point as Excel reads them. The workbook factors stay as names, so
            ' the formula follows any later edits to them.
            strFormula = "=((" & Trim(Str(OtherConvFctr)) & " * " & rngSrce & " + " & Trim(Str(OtherOffset)) & ") - " & crntOffsetAlias & ") / " & crntAlias
        Else
            valTrgt = ((CurrentConvFctr * valSrce) + CurrentOffset - OtherOffset) / OtherConvFctr
            strFormula = "=((" & crntAlias & " * " & rngSrce & " + " & crntOffsetAlias & ") - " & Trim(Str(OtherOffset)) & ") / " & Trim(Str(OtherConvFctr))
        End If
        Me.txtResult.Text = Format(valTrgt, "##0.00")

        Exit Sub

CatchError:
        MsgBox("Unable to match UoM")
        Exit Sub

NextError:
        MsgBox("Unknown error in ConvertValue")
        Exit Sub

    End Sub

    Function VLookupSafe(myVal As String, RangeName As String, ColNr As Integer) As Object

        Dim myrange As Microsoft.Office.Interop.Excel.Range
        myrange = GetNmdRng(RangeName)

        ' Application.VLookup returns an error value instead of throwing, which IsError then
        ' detects.
        Dim varValue As Object = Application.VLookup(myVal, myrange, ColNr, False)
        If IsError(varValue) Then
            VLookupSafe = "Not Found"
        Else
            VLookupSafe = varValue
        End If

    End Function

    ' Algorithm:
    ' To => Base units
    ' From <= Base units

    ' Tin = (((OtherConvFctr * Valin) + OtherOffset) - CurrentOffset) / CurrentConvFctr
    ' Valout = ((CurrentConvFctr * Tin) + CurrentOffset - OtherOffset) / OtherConvFctr


    Private Sub lstCategory_SelectedValueChanged(sender As Object, e As EventArgs) Handles lstCategory.SelectedValueChanged

        Dim AllOtherUoMs, rngMatch As Microsoft.Office.Interop.Excel.Range

        Category = lstCategory.Text
        ' Each category's table must be a named range whose name is the category text followed by
        ' _conv.
        CatRange = Category & "_conv"

        rngMatch = GetNmdRng(CatRange)
        AllOtherUoMs = CType(rngMatch.Columns(1), Global.Microsoft.Office.Interop.Excel.Range)

        With Me.lstUoM
            .Items.Clear()
            On Error Resume Next
            Dim i As Integer
            For i = 1 To AllOtherUoMs.Rows.Count
                ' Errors are ignored from here to the On Error GoTo 0 line, so an empty or
                ' unreadable table leaves the list short or empty without any message.
                .Items.Add(CType(AllOtherUoMs.Cells(i, 1), Global.Microsoft.Office.Interop.Excel.Range).Value2)
            Next
            ' Selecting the first entry raises lstUoM_SelectedValueChanged, which sets OtherUoM
            ' and runs ConvertValue.
            .SelectedIndex = 0
            On Error GoTo 0
        End With

        Me.btnSetSrce.Select()

        lblKnownUoM.Text = CStr(VLookupSafe(Category, "CurrentUoMs", 2)) ' name of the current UoM
        Me.txtResult.Text = ""

    End Sub

    Private Sub btnSetSrce_Click(sender As Object, e As EventArgs) Handles btnSetSrce.Click
        Call GetAddress(True)
        ' This runs even when the selection was cancelled, in which case it recomputes from the
        ' previous source value.
        Call ConvertValue()
    End Sub

    Private Sub btnSetTrgt_Click(sender As Object, e As EventArgs) Handles btnSetTrgt.Click
        Call GetAddress(False)
    End Sub

    Private Sub lstUoM_SelectedValueChanged(sender As Object, e As EventArgs) Handles lstUoM.SelectedValueChanged
        OtherUoM = lstUoM.Text
        Call ConvertValue()
        Me.btnSetTrgt.Select()
    End Sub

    Private Sub optButton1_Click(sender As Object, e As EventArgs) Handles optButton1.Click
        bTO_wbk = True
        ' The unit list moves next to the value it describes: next to the original in TO mode,
        ' next to the result in FROM mode. The workbook unit label takes the other row.
        lstUoM.Top = txtOriginal.Top
        lblKnownUoM.Top = txtResult.Top + 2
        lblKnownUoM.Text = CStr(VLookupSafe(Category, "CurrentUoMs", 2)) ' name of the current UoM
        Call ConvertValue()
        Me.btnSetTrgt.Select()
    End Sub

    Private Sub optButton2_Click(sender As Object, e As EventArgs) Handles optButton2.Click
        bTO_wbk = False
        lstUoM.Top = txtResult.Top
        lblKnownUoM.Top = txtOriginal.Top + 2
        lblKnownUoM.Text = CStr(VLookupSafe(Category, "CurrentUoMs", 2)) ' name of the current UoM
        Call ConvertValue()
        Me.btnSetTrgt.Select()
    End Sub

End Class
' ========================================  CODE  ========================================
