Imports System.IO
Imports ExcelDna.Integration
Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The dialog reads and writes Excel state directly through Application and the active workbook.
''' The settings checkboxes apply each change at once, while most tool buttons hide the dialog
''' before prompting and close it afterwards. IsBradaLio must be set before the form is shown,
''' because FormLoad and SetProtect both branch on it.
''' </summary>
Public Class frmCalcOptions

    'Called by ribbon button to check which type of workbook
    Public IsBradaLio As Boolean

    ''' <summary>
    ''' Brings every control in line with the current Excel and add-in state. Setting Checked in
    ''' code raises no Click, so loading never writes anything back to Excel or the settings sheet;
    ''' only user clicks reach the handlers below.
    ''' </summary>
    Private Sub FormLoad() Handles MyBase.Load

        ' Calculation mode
        If Application.Calculation = XlCalculation.xlCalculationManual Then
            chkManualCalc.Checked = True
        Else
            chkManualCalc.Checked = False
        End If
        ' Allow iterations
        chkAllowIter.Checked = Application.Iteration
        ' Calculate before save
        chkCalcBeforeSave.Checked = Application.CalculateBeforeSave
        ' Clear calc logs
        chkClearLog.Checked = bClearLog

        If IsBradaLio Then
            btnProtect.ForeColor = Color.Black
            ' ProtectStatus True means the sheets are currently protected, so the button offers to
            ' unlock them. SetProtect later chooses its branch by comparing this exact caption
            ' text, so the two strings must stay identical.
            If Application.ActiveWorkbook.Worksheets("shtBradaLio").Range("ProtectStatus").Value2 = True Then
                btnProtect.Text = "Unlock sheets..."
            Else
                btnProtect.Text = "Protect sheets..."
            End If
        Else
            ' For other workbooks the button is greyed and relabelled, and SetProtect returns at
            ' once because IsBradaLio is False.
            btnProtect.ForeColor = Color.Gray
            btnProtect.Text = "[Not a BradaLio workbook]"
            chkClearLog.Enabled = False
        End If

        'Warn on Save if VBA unprotected
        chkVBAalert.Checked = bVBA_alert

        '***LICENSING

        Dim licensePurchasing As Boolean = False

        ' First, make sure we get a valid status message, even if UNSPECIFIED status.
        Try
            ' GetLicenseStatus fills licensePurchasing by reference. If it throws, the label keeps
            ' its designer text and the Extend Trial button stays hidden.
            lblStatusMsg.Text = GetLicenseStatus(licensePurchasing)
        Catch
            licensePurchasing = False
        End Try

        ' Toggle which buttons on the Licensing Form should be visible.
        btnLic_Trial.Visible = licensePurchasing
        ' Deactivate and Verify, with their captions, are shown only outside the trial period.
        btnLic_Deact.Visible = Not g_bInTrial
        Label3.Visible = Not g_bInTrial
        btnLic_Verify.Visible = Not g_bInTrial
        Label4.Visible = Not g_bInTrial

        ' Toggle HD serial feature based on the licence type
        btnHD_serial.Enabled = (LicenseType = eLIC.Pro)
        ' Toggle protect/unprotect feature
        btnProtect.Enabled = (LicenseType = eLIC.Pro)
    End Sub
#Region "CALC SETTINGS"

    ''' <summary>
    ''' By the time Click fires the box has already toggled, so Checked holds the new state; the
    ''' same holds for the other checkbox handlers below.
    ''' </summary>
    Private Sub chk_ManCalcClick(sender As Object, e As EventArgs) Handles chkManualCalc.Click
        With Application
            If chkManualCalc.Checked = True Then
                .Calculation = XlCalculation.xlCalculationManual
            Else
                .Calculation = XlCalculation.xlCalculationAutomatic
            End If
        End With
    End Sub

    Private Sub chk_CalcBeforeSave(sender As Object, e As EventArgs) Handles chkCalcBeforeSave.Click
        Application.CalculateBeforeSave = chkCalcBeforeSave.Checked
    End Sub

    Private Sub chk_AllowIter(sender As Object, e As EventArgs) Handles chkAllowIter.Click
        Application.Iteration = chkAllowIter.Checked
    End Sub

    Private Sub chk_VBA_alert(sender As Object, e As EventArgs) Handles chkVBAalert.Click
        Dim wsF As Worksheet

        ' The global flag changes before the sheet is touched, so it takes effect for this session
        ' even when the workbook has no settings sheet.
        bVBA_alert = chkVBAalert.Checked

        ' errH0 only covers finding and unprotecting the sheet.
        On Error GoTo errH0
        wsF = Application.ActiveWorkbook.Worksheets("shtBradaLio")
        wsF.Unprotect(strGrandMasterPW)
        ' From here on errors are ignored, so a failed write or re-protect shows no message.
        On Error Resume Next
        wsF.Range("rngVBAalert").Value2 = bVBA_alert
        wsF.Protect(strGrandMasterPW)

        Exit Sub
errH0:
        MsgBox("This workbook has no BradaLio Settings.", vbExclamation)
    End Sub

    Private Sub chk_ClearLog(sender As Object, e As EventArgs) Handles chkClearLog.Click
        bClearLog = chkClearLog.Checked

        ' Any failure in the unprotect, write and protect sequence jumps to the message, including
        ' a missing sheet; bClearLog has already been updated by then.
        On Error GoTo errH
        With CType(Application.ActiveWorkbook.Worksheets("shtBradaLio"), Worksheet)
            .Unprotect(strGrandMasterPW)
            .Range("rngClearLog").Value2 = bClearLog
            .Protect(strGrandMasterPW)
        End With
        Exit Sub
errH:
        MsgBox("This workbook has no BradaLio Settings.", vbExclamation)
    End Sub
#End Region

#Region "TOOLS"

    Private Sub Get_HD_Serial(sender As Object, e As EventArgs) Handles btnHD_serial.Click

        ' The dialog is hidden while the serial number is shown and closed once ShowHD_SerialNr
        ' returns.
        Me.Hide()

        ShowHD_SerialNr()

        Me.Close()
    End Sub

    Private Sub Find_Links(sender As Object, e As EventArgs) Handles btnFindLinks.Click

        Dim FirstAddress As String = ""
        Dim FoundAddress As String = ""
        Dim sHyperLink As String = ""
        Dim iStart As Integer = 0
        Dim iEnd As Integer = 0
        Dim res As MsgBoxResult

        Dim bNoLinksFound As Boolean = True

        Me.Hide()

        ' Each sheet is searched on its own. A Yes or Cancel answer ends the whole method at once.
        For Each ws As Excel.Worksheet In Application.ActiveWorkbook.Worksheets
            FoundAddress = ""
            ' Search by formula contents for ".xl" i.e., link to another file
            Try
                ' Searches formulas for a partial, case-insensitive match, starting after A1 so
                ' that A1 is checked last. When nothing matches, Find returns Nothing, reading
                ' Address throws, and the empty Catch leaves FoundAddress blank.
                FoundAddress = ws.Cells.Find(".xl", ws.Range("A1"), XlFindLookIn.xlFormulas, XlLookAt.xlPart,
                                XlSearchOrder.xlByRows, XlSearchDirection.xlNext, False, , False).Address
            Catch
            End Try

            If Len(FoundAddress) > 0 Then
                FirstAddress = FoundAddress ' Take note of the first hit
                Do
                    If Strings.Left(ws.Range(FoundAddress).Formula, 1) = "=" Then  ' A maybe link...
                        bNoLinksFound = False
                        ' Try to extract something useful to help identify the search target
                        sHyperLink = ws.Range(FoundAddress).FormulaLocal
                        ' Pulls the file name from between brackets. For
                        ' ='C:\[Budget.xlsx]Sheet1'!A1, "[" is at 6 so iStart is 7, "]" is at 18,
                        ' and Mid(s, 7, 11) gives Budget.xlsx. With no "[", iStart is 1 and the
                        ' whole formula is shown.
                        iStart = InStr(1, sHyperLink, "[", vbBinaryCompare) + 1
                        If iStart > 1 Then
                            iEnd = InStr(iStart, sHyperLink, "]", vbBinaryCompare)
                            If iEnd > iStart Then
                                sHyperLink = Mid(sHyperLink, iStart, iEnd - iStart)
                            End If
                        End If
                        ' Show a pop-up with respective links.
                        res = MsgBox("Link to " & sHyperLink & vbCrLf &
                            "found in cell: " & FoundAddress & vbCrLf &
                            "on sheet: " & ws.Name & vbCrLf & vbCrLf &
                            "Go to address?" & vbCrLf & vbCrLf &
                            "No = Go to next link.", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, "FIND LINK")
                        Select Case res
                            Case MsgBoxResult.Yes       ' Select the current cell
                                ws.Select()
                                ws.Range(FoundAddress).Activate()
                                Exit Sub
                            Case MsgBoxResult.No        ' Don't select
                                bNoLinksFound = True    ' Keeps track of when there are no useful links.
                            Case MsgBoxResult.Cancel    ' Cancel: stop searching
                                Exit Sub
                        End Select
                    End If
                    ' FindNext wraps round the sheet, so the loop ends once it comes back to the
                    ' first hit's address.
                    FoundAddress = ws.Cells.FindNext(ws.Range(FoundAddress)).Address
                Loop Until Len(FoundAddress) = 0 Or FoundAddress = FirstAddress
            Else
                res = vbCancel
            End If

        Next

        If bNoLinksFound Then MsgBox("No (more) links found.", vbInformation, "FIND LINK")

        Me.Close()

    End Sub

    ' The master password is read from the settings sheet rather than kept in code
    Private Sub SetProtect(sender As Object, e As EventArgs) Handles btnProtect.Click

        Dim PW_Admin As String
        Dim adm As String

        If Not IsBradaLio Then Exit Sub

        Dim bAdminUnprotect As Boolean = False
        Dim bUnprotectSheets As Boolean = False

        'unlock sheet protection
        If btnProtect.Text = "Unlock sheets..." Then
            ' Always asks for the (master) password.
            Dim rngAdmin As Excel.Range: rngAdmin = Application.ActiveWorkbook.Worksheets("fnx_Settings").Range("rng_AdminHide")
            ' rng_AdminHide anchors a small block. The hint sits one row above its first cell and
            ' the expected password two rows above, so that layout must be kept on the settings
            ' sheet.
            Dim cell As Object: cell = rngAdmin.Cells(1, 1)
            adm = cell.Offset(-1, 0).Value2
            PW_Admin = InputBox("HINT: " & adm, "Enter password")

            ' The typed text is compared with the cell value. Any mismatch, including Cancel,
            ' shows the message and leaves protection unchanged.
            Select Case PW_Admin
                Case cell.Offset(-2, 0).Value2
                    bAdminUnprotect = True
                Case Else
                    MsgBox("MASTER password not recognised.", vbExclamation, "Worksheet protection")
                    Exit Sub    ' Cancels if a wrong password is entered
            End Select
            cell = Nothing

            'UNPROTECT WB and SHEETS
            If bAdminUnprotect Or bUnprotectSheets Then
                ' After a correct password the other sheets are unprotected and the caption flips,
                ' so the next click takes the protect branch.
                SetOtherProtection(False)
                btnProtect.Text = "Protect sheets..."
            End If

        Else    'protect sheets since already unlocked

            ' Master sheets
            SetMasterProtection(True)
            ' The rest
            SetOtherProtection(True)
            ' Master sheets are unprotected and very hidden before the rest are protected. The
            ' caption is restored so the next click asks for the password again.
            btnProtect.Text = "Unlock sheets..."

        End If

        ' Errors are ignored so a workbook without an INTRO sheet still finishes quietly.
        On Error Resume Next
        Application.ActiveWorkbook.Sheets("INTRO").Select()
    End Sub

    Private Sub StripWorkbook(sender As Object, e As EventArgs) Handles btnStripWB.Click

        Dim autoSaveStatus As Boolean

        Dim resp As MsgBoxResult

        Me.Hide()

        resp = MsgBox("Are you sure you want to strip this workbook of macros?" & vbCrLf _
                      & "(You can then choose which sheets to neuter, i.e., turn into 'Values Only')" & vbCrLf & vbCrLf _
                      & "Note also that 'Hidden' sheets will become 'VeryHidden'.", vbCritical + vbYesNo + vbQuestion,
                      "Prepare workbook for sharing.")
        ' Only Yes and No are offered, so only Yes goes on to strip the workbook.
        If resp <> MsgBoxResult.No Then

            With Application.ActiveWorkbook
                Dim fnx_Name As String = .FullName
                ' Finds the extension dot by searching from five characters before the end. For
                ' C:\Models\Plan.xlsm (length 19) the search starts at 14, finds "." at 15, and
                ' the new name is C:\Models\Plan_Stripped.xlsx. A workbook never saved, e.g. Book1,
                ' has no extension; the search then starts at 1 and finds the "." added at the end.
                Dim dotPos As Integer = InStr(Math.Max(1, Len(fnx_Name) - 5), fnx_Name & ".", ".")
                fnx_Name = Strings.Left(fnx_Name, dotPos - 1) & "_Stripped.xlsx"
                ' SAVE AS XLSX
                On Error GoTo errSave
                ' Saving as xlOpenXMLWorkbook writes the file without its VBA project and points
                ' the open workbook at the new file. Every later change and the final Save
                ' therefore land in the copy, not the original. The fifth argument marks the file
                ' read-only recommended. Any failure jumps to errSave and skips all stripping.
                .SaveAs(fnx_Name, XlFileFormat.xlOpenXMLWorkbook, , , True, , XlSaveAsAccessMode.xlNoChange, , True)
                On Error GoTo 0
                ' Turn off AutoSave. Keep track of original status and revert upon completion.
                autoSaveStatus = .AutoSaveOn
                ' AutoSave is turned off so the edits below are not saved piece by piece. The
                ' original setting is restored before the final Save.
                If .AutoSaveOn Then .AutoSaveOn = False

                Dim lastws As Excel.Worksheet = Nothing
                Dim bIsProtected As Boolean = False
                Dim PW_Admin As String = ""

                ' The same password unprotects and re-protects each neutered sheet, so sheets that
                ' were protected stay protected.
                PW_Admin = GetAdminPW()
                ' Check every sheet type
                For Each lastws In .Worksheets
                    With lastws
                        Select Case .Type
                            Case XlSheetType.xlWorksheet
                                ' Hidden sheets become VeryHidden
                                If .Visible = XlSheetVisibility.xlSheetHidden Then .Visible = XlSheetVisibility.xlSheetVeryHidden
                                ' Only visible sheets are offered. Very hidden ones, including
                                ' those just converted, are kept unchanged.
                                If .Visible = XlSheetVisibility.xlSheetVisible Then
                                    .Select()
                                    ' Ask per worksheet if it is to be stripped
                                    resp = MsgBox("Neuter this sheet?", vbQuestion + vbYesNo, "Strip workbook")
                                Else
                                    resp = vbNo
                                End If
                                If resp = MsgBoxResult.Yes Then
                                    bIsProtected = .ProtectContents
                                    If bIsProtected Then .Unprotect(PW_Admin)
                                    ' Copying all cells and pasting only values over them replaces
                                    ' every formula with its current result while leaving formats
                                    ' in place.
                                    .Cells.Select()
                                    Application.Selection.Copy()
                                    .Range("A1").PasteSpecial(Excel.XlPasteType.xlPasteValues, XlPasteSpecialOperation.xlPasteSpecialOperationNone)
                                    .Range("A1").Select()
                                    If bIsProtected Then .Protect(PW_Admin)
                                End If
                        End Select
                    End With
                Next
                On Error Resume Next
                .Sheets("INTRO").Select()
                If .AutoSaveOn <> autoSaveStatus Then .AutoSaveOn = autoSaveStatus
                ' Writes to the _Stripped.xlsx path set by SaveAs.
                .Save()   ' Save as xlsx
                MsgBox("Task completed", vbInformation, "Strip workbook")

            End With
        End If
        Me.Close()
        Exit Sub
        ' Save as errors
errSave:
        ' Saving a workbook under a new format is interrupted,
        '    likely due to a forbidden character or an invalid file name.
        MsgBox(Err.Description, vbExclamation, "Strip workbook")

        Me.Close()

    End Sub
#End Region

#Region "LICENSING"
    Private Sub btnLic_Deact_Click(sender As Object, e As EventArgs) Handles btnLic_Deact.Click
        Lic_Deactivate()
    End Sub

    Private Sub btnLic_Purch_Click(sender As Object, e As EventArgs) Handles btnLic_Purch.Click
        GoToWebsite("software")
    End Sub

    ''' <summary>
    ''' Invoke needs a delegate in order to run CheckIfActivated.
    ''' </summary>
    Private Delegate Sub IsActivatedDelegate()

    ''' <summary>
    ''' Exited is raised on a worker thread, so Invoke moves CheckIfActivated onto the form's UI
    ''' thread. The handler is detached first so it runs once per launched process.
    ''' </summary>
    Private Sub p_Exited(sender As Object, e As EventArgs)
        RemoveHandler CType(sender, Process).Exited, AddressOf p_Exited
        ' Checks whether the software has been activated after the activation tool closes
        Me.Invoke(New IsActivatedDelegate(AddressOf CheckIfActivated))
    End Sub

    Private Sub btnLic_Verify_Click(sender As Object, e As EventArgs) Handles btnLic_Verify.Click
        Verify_Licence()
    End Sub

    Private Sub btnLic_Trial_Click(sender As Object, e As EventArgs) Handles btnLic_Trial.Click
        ' Cancel or a blank entry skips ExtendTrial.
        Dim resp As String = InputBox("Request and then enter an extension code:", "BradaLio Licensing")
        If Len(resp) > 0 Then ExtendTrial(resp)
    End Sub

    Private Sub btnLic_Act_Click(sender As Object, e As EventArgs) Handles btnLic_Act.Click
        ' The activation tool and its XML file are expected beside the loaded .xll, whose path
        ' Excel-DNA reports.
        Dim folder As String = Path.GetDirectoryName(ExcelDnaUtil.XllPath)
        Dim xmlFilePath As String = Path.Combine(folder, "English_ALT.xml")
        Dim activate_exe As New Process()

        activate_exe.StartInfo.FileName = Path.Combine(folder, "TurboActivate.exe")

        If bLic_Testing Then MsgBox("File name: " & activate_exe.StartInfo.FileName)
        ' The path is quoted so that a folder with spaces reaches the tool as one argument.
        activate_exe.StartInfo.Arguments = """" & xmlFilePath & """"
        ' Without EnableRaisingEvents the Exited event never fires, and activation is never
        ' rechecked.
        activate_exe.EnableRaisingEvents = True
        AddHandler activate_exe.Exited, AddressOf p_Exited
        ' Start returns at once, so the dialog stays responsive and the activation check waits for
        ' p_Exited.
        activate_exe.Start()

    End Sub
#End Region

End Class
