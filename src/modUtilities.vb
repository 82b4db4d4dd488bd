Imports ExcelDna.Integration
Imports Microsoft.Office.Interop.Excel

''' <summary>
''' Holds hidden Excel-DNA entry points that the workbook calls on F9, on open and close, when
''' locking sheets and when refreshing units. DO_on_WorkbookOpen reads bClearLog and bVBA_alert from
''' the shtBradaLio settings sheet. HandleF9_int and DO_on_WorkbookClose later act on those two flags.
''' Both the open and close handlers end by invalidating the ribbon so that its controls are queried
''' again.
''' </summary>
Public Module modUtilities

#Region "F9 key pressed"
    <ExcelFunction(IsHidden:=True)>
    Function HandleF9_int() As Integer
        ' bClearLog is set in DO_on_WorkbookOpen. An error while clearing goes to L0.
        On Error GoTo L0
        If bClearLog Then myCalcLog.ClearLogs()

        Return 1

L0:     ' clearing the calc log failed
        MsgBox("This workbook has no BradaLio Settings sheet, yet.", MsgBoxStyle.Exclamation)
        Return 0

    End Function
#End Region

#Region "Workbook actions"
    <ExcelFunction(IsHidden:=True)>
    Public Sub DO_on_WorkbookOpen()

        ' Sheet protection is lowered only when both checks pass.
        If CheckHardDrive() Then
            If Not IsPRO_Template() Then
                SetOtherProtection(False)
            End If
        End If

        On Error GoTo L0
        CheckVersion()
        CheckIfPROneeded()

        Dim myWS As Worksheet
        ' Looking up the sheet by name raises an error when the sheet is absent, which jumps to
        ' L0.
        myWS = Application.ActiveWorkbook.Worksheets("shtBradaLio") ' error if no settings file
        bClearLog = CBool(myWS.Range("rngClearLog").Value2)
        ' From here on, errors are ignored. A missing rngVBAalert leaves bVBA_alert unchanged, and
        ' the ribbon is still invalidated.
        On Error Resume Next
        bVBA_alert = CBool(myWS.Range("rngVBAalert").Value2)

        clsRibbon.myRibbonUI.Invalidate()

        ' Returns early so that the missing-configuration message runs only after an error.
        Return

L0:     ' the initialization sheet "shtBradaLio" does not exist
        ' The flags go back to their defaults, not those of a workbook opened before.
        bClearLog = True : bVBA_alert = True
        MsgBox("This workbook does not have the required BradaLio configuration.", MsgBoxStyle.Exclamation, "Workbook open")

    End Sub

    <ExcelFunction(IsHidden:=True)>
    Public Sub DO_on_WorkbookClose()

        SetMasterProtection(True)
        SetOtherProtection(True)
        ' Runs while bVBA_alert is True: its default, the workbook's rngVBAalert, or the
        ' Options setting.
        If bVBA_alert Then CheckVBA_locked()
        clsRibbon.myRibbonUI.Invalidate()

    End Sub
#End Region

#Region "Lock sheets"
    <ExcelFunction(IsHidden:=True)>
    Public Sub AccessSheet(strSheet As String, bLock As Boolean, bHide As Boolean)

        ' Any failure, including failing to get the password, is silently swallowed.
        Try
            Dim mypword As String = GetAdminPW()
            SetLock(strSheet, bLock, bHide, mypword)
        Catch
        End Try

    End Sub
#End Region

#Region "Re-calc UoM conversions"
    <ExcelFunction(IsHidden:=True)>
    Public Sub Refresh_UoMs()
        Refresh_UoMs_int()
    End Sub
#End Region

End Module
