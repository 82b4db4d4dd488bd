Imports Microsoft.Office.Interop
''' <summary>
''' The dialog reads and writes the shared flags bVertLayout, bShowHelp, bShowHeadings and
''' bCondFrmt, so the choices made here carry over to the next time it opens.
''' </summary>
Public Class frmSetupRng

    ''' <summary>
    ''' This holds the workbook name that qualifies every Application.Run macro call, in the form
    ''' 'Name'!Macro.
    ''' </summary>
    Private strWbName As String
#Disable Warning IDE1006 ' Nettstil navngivning
    ''' <summary>
    ''' The caller must set this before the form loads, because Load builds the title and the counts
    ''' from it.
    ''' </summary>
    Public UnitOpType As String
#Enable Warning IDE1006 ' Nettstil navngivning
#Disable Warning IDE0044 ' Legg til skrivebeskyttet modifiserer
    Public nrParams As Integer
#Enable Warning IDE0044 ' Legg til skrivebeskyttet modifiserer
#Disable Warning IDE0044 ' Legg til skrivebeskyttet modifiserer
    Public nrExtras As Integer
#Enable Warning IDE0044 ' Legg til skrivebeskyttet modifiserer
#Disable Warning IDE0044 ' Legg til skrivebeskyttet modifiserer
    Public nrResults As Integer
#Enable Warning IDE0044 ' Legg til skrivebeskyttet modifiserer
    Private rngTopLeft As Excel.Range
    ''' <summary>
    ''' Nothing here means there is no usable area, and cmdSetUp_Click refuses to proceed.
    ''' </summary>
    Private rngFULL As Excel.Range
    Private nrCols As Integer
    Private nrRows As Integer

    Private Sub FormLoad() Handles MyBase.Load
        GetWbkName(strWbName, False)
        Me.Text = "Create " & UnitOpType
        GetUnitOpDetails()
        DoGetRng()
        ' If the user cancels the first range prompt, the dialog closes before it is ever shown.
        If IsNothing(rngTopLeft) Then
            Me.Close()
            Exit Sub
        End If
        If Not XLvGT_2010() Then bCondFrmt = False : chkCondFormat.Enabled = False
        ' Only optButton1 is read from the flag; the other option is set to its opposite so
        ' exactly one stays checked.
        optButton1.Checked = bVertLayout : optButton2.Checked = Not optButton1.Checked
        chkShowHelp.Checked = bShowHelp : chkCondFormat.Checked = bCondFrmt
        ' This runs again so the labels reflect the check boxes restored just above.
        UpdateFULLrange()
    End Sub

    Private Sub GetUnitOpDetails()
        Dim bOK As Boolean
        bOK = False
        Try
            nrParams = Application.Run("'" & strWbName & "'!QueryNrParams", UnitOpType)
            nrExtras = Application.Run("'" & strWbName & "'!QueryNrExtras", UnitOpType)
            nrResults = Application.Run("'" & strWbName & "'!QueryNrResults", UnitOpType)
            ' The type counts as known only if it has parameters or results. Any exception from
            ' the macros also leaves bOK False, although counts already returned stay assigned.
            bOK = (nrParams + nrResults) > 0
        Catch
        End Try
        If Not bOK Then MsgBox("Unrecognised UnitOp type", vbExclamation)
    End Sub


    Private Sub SetDefltMsg()
        With lblMsg
            .Text = "Select top-left of range" : .ForeColor = Color.Black
        End With
    End Sub

    Private Sub DoGetRng()
        ' Type:=8 makes InputBox return a Range. On Cancel it returns False, which TryCast turns
        ' into Nothing.
        rngTopLeft = TryCast(Application.InputBox("Select top-left of range:", Type:=8,
                                           Default:=Application.ActiveCell.Address(, , Excel.XlReferenceStyle.xlA1)), Excel.Range)
        ' A cancelled prompt also drops the area picked before, so Set up cannot use it.
        If IsNothing(rngTopLeft) Then rngFULL = Nothing : SetDefltMsg() : Exit Sub
        UpdateFULLrange()
        ' If CountA fails, rngFULL is cleared, so Set up is blocked until a range is picked again.
        On Error GoTo NotEmpty
        If Application.WorksheetFunction.CountA(rngFULL) > 0 Then
            MsgBox("Required area not empty.", vbExclamation, "BradaLio Warning")
            lblMsg.Text = "Range not empty."
        Else
            lblMsg.Text = "Range OK"
        End If
        ' This brings the dialog back to the front after the Excel prompt.
        Me.Activate()
        Exit Sub
NotEmpty:
        Err.Clear() : rngFULL = Nothing
        btnGetRng.Select()
        SetDefltMsg()
    End Sub


    Private Sub UpdateFULLrange()
        If IsNothing(rngTopLeft) Then Exit Sub

        Dim extra As Integer
        extra = 0
        ' These three types need two more cells along the model's length.
        If UnitOpType = "Flash_F_vap" Or UnitOpType = "Flash_F_in" Or UnitOpType = "Pump" Then extra = 2

        With rngTopLeft
            ' The sheet is activated first because the Select call at the end works only on the
            ' active sheet.
            .Worksheet.Activate() : .Activate()
            If bVertLayout Then
                If bShowHelp Then
                    nrCols = 4
                Else
                    nrCols = 3
                End If
                ' Example: with Pump, 5 params, 1 extra and 4 results, vertical with help gives 4
                ' columns and 12 rows, so a start at B2 yields B2:E13.
                nrRows = nrParams + nrExtras + nrResults + extra
            Else
                nrCols = nrParams + nrExtras + nrResults + extra
                If bShowHeadings Then
                    nrRows = 3
                Else
                    nrRows = 1
                End If
            End If
            lblCols.Text = "Cols:   " & CStr(nrCols)
            lblRows.Text = "Rows: " & CStr(nrRows)

            rngFULL = Application.Range(rngTopLeft, .Offset(nrRows - 1, nrCols - 1))
        End With
        If IsNothing(rngFULL) Then
            SetDefltMsg() : Exit Sub
        End If
        rngFULL.Select()
    End Sub

    Private Sub btnGetRng_Click(sender As Object, e As EventArgs) Handles btnGetRng.Click
        DoGetRng()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub optButton1_Click(sender As Object, e As EventArgs) Handles optButton1.Click
        bVertLayout = True
        ' Switching layout always turns help off. Horizontal also disables the box, since its
        ' column count ignores bShowHelp.
        chkShowHelp.Checked = False : chkShowHelp.Enabled = True : bShowHelp = False
        UpdateFULLrange()
        btnGetRng.Select() 'this removes the focus from the clicked radio button
    End Sub

    Private Sub optButton2_Click(sender As Object, e As EventArgs) Handles optButton2.Click
        bVertLayout = False
        chkShowHelp.Checked = False : chkShowHelp.Enabled = False : bShowHelp = False
        UpdateFULLrange()
        btnGetRng.Select() 'this removes the focus from the clicked radio button
    End Sub

    Private Sub chkShowHelp_Click(sender As Object, e As EventArgs) Handles chkShowHelp.Click
        bShowHelp = chkShowHelp.Checked
        UpdateFULLrange()
        btnGetRng.Select() 'this removes the focus from the clicked check box
    End Sub

    Private Sub chkCondFormat_Click(sender As Object, e As EventArgs) Handles chkCondFormat.Click
        ' Conditional formatting does not change the area size, so the range is not recomputed.
        bCondFrmt = chkCondFormat.Checked
        btnGetRng.Select() 'this removes the focus from the clicked check box
    End Sub


    Private Sub cmdSetUp_Click(sender As Object, e As EventArgs) Handles cmdSetUp.Click
        If IsNothing(rngFULL) Then
            MsgBox("Select a valid range.", vbInformation, "BradaLio Info") : btnGetRng.Select() : Exit Sub
        End If
        ' A non-empty area only raised a warning earlier; here its contents and formats are wiped
        ' before the macro runs.
        rngFULL.Clear()
        ' If the macro raises an error, its message is shown and the dialog stays open.
        On Error GoTo errCreate

        Application.Run("'" & strWbName & "'!Create_UnitOp", UnitOpType, rngTopLeft,
                          bVertLayout, bShowHeadings, bShowHelp, bCondFrmt)
        Me.Close()
        Exit Sub
errCreate:
        MsgBox(Err.Description, vbExclamation, "BradaLio Warning")
    End Sub

End Class
