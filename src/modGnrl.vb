Option Explicit On

Imports ExcelDna.Integration
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices

''' <summary>
''' Option Strict is off in this file, so Value2 and Application.Run results are late-bound Objects
''' converted at run time.
''' </summary>
Module modGnrl

    '======== MACROS ========
    Public Declare Function SetFocus Lib "user32" (ByVal hWnd As Integer) As Integer

    '======= CHECK ON LICENSEs/MODULES DUE TO EXCEL VERSION ========
    Public Function XLvGT_2010() As Boolean
        ' Application.Version is a string such as "14.0"; CLng gives 14, which is above 13, so the
        ' function returns True.
        XLvGT_2010 = False
        If CLng(modGlobals.Application.Version) > 13 Then
            XLvGT_2010 = True
        End If
    End Function

    ''' <summary>
    ''' Licence levels are compared with &lt;, so lower eLIC values mean less access. Too low a
    ''' level shows a message box and returns False.
    ''' </summary>
    Public Function IsAvailable(strFeature As String, Optional MinimumLicense As eLIC = eLIC.Full) As Boolean
        If LicenseType < MinimumLicense Then
            MsgBox(strFeature & " is not available for your licence type.", MsgBoxStyle.Exclamation, "BradaLio Toolkit")
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Meant for calculation paths: instead of a message box it writes to the calc log, and it
    ''' returns True when the caller should stop.
    ''' </summary>
    Public Function CantCalculate(strFunctionName As String) As Boolean
        If LicenseType < VBA_eLIC Then
            AddErrorLog("Function unavailable.", strFunctionName)
            Return True
        Else
            Return False
        End If

    End Function

    '======== CALC LOG ========
    Public Sub AddErrorLog(strMesg As String, strUOname As String)
        'Add an error message in the log about a specific Unit Operation
        If modGlobals.bShowLog Then
            ' When more than 250 rows exist, the oldest row is dropped before adding, so the grid
            ' stays at about 251 rows.
            With modGlobals.myCalcLog
                ' The array order must match the grid columns: unit operation, message, status.
                Dim aro() As String = {strUOname, strMesg, "ERROR"}
                With .dgvMesgs
                    If .RowCount > 250 Then .Rows.RemoveAt(0) 'Erase first row. Should never happen ideally.

                    .Rows.Add((aro))
                    ' RowCount - 1 is the row just added. Only its Message cell is coloured white
                    ' on red, which marks it as an error.
                    .Rows.Item(.RowCount - 1).Cells("Message").Style.ForeColor = Color.White
                    .Rows.Item(.RowCount - 1).Cells("Message").Style.BackColor = Color.Red
                    .FirstDisplayedScrollingRowIndex = .RowCount - 1 'Scroll to bottom
                    .Refresh()
                End With

                ' Show is modeless, so Excel stays usable while the log window is open.
                .Show()
            End With
            'If parent form gets focus, send call log back to front in order to be able to see it
            modGnrl.SetFocus(ExcelDnaUtil.WindowHandle.ToInt32)
        End If
    End Sub

    ''' <summary>
    ''' Works like AddErrorLog, but the status column is empty, no colour is applied, and the wait
    ''' cursor is shown while the grid updates.
    ''' </summary>
    Public Sub AddSqnceLog(strMesg As String, strUOname As String)
        'Add a message in the log about a specific Unit Operation
        If modGlobals.bShowLog Then
            With modGlobals.myCalcLog
                .UseWaitCursor = True

                Dim aro() As String = {strUOname, strMesg, ""}
                With .dgvMesgs
                    If .RowCount > 250 Then .Rows.RemoveAt(0) 'Erase first row. Should never happen ideally.

                    .Rows.Add((aro))
                    .FirstDisplayedScrollingRowIndex = .RowCount - 1 'Scroll to bottom
                End With

                .Show()
                ' The cursor is reset only here, so an exception between these lines would leave
                ' the wait cursor on.
                .UseWaitCursor = False
            End With

            'If parent form gets focus, send call log back to front in order to be able to see it
            modGnrl.SetFocus(CInt(ExcelDnaUtil.WindowHandle))
        End If
    End Sub

    '======== TITLE/VERSION ========
    Public Function GetTitle() As String
        ' Str puts a leading space before non-negative numbers, which Trim removes, giving e.g.
        ' "BradaLio Toolkit v3.2".
        Return "BradaLio Toolkit v" & Trim(Str(modGlobals.VersMajor)) & "." & Trim(Str(modGlobals.VersMinor))
    End Function

    Public Function CheckVersion() As Boolean
        'Code returns True when the WB version matches the Add-in version or the later is updated

        CheckVersion = True
        ' Any error in GetWBversion, such as a missing settings sheet or named range, jumps to
        ' ExitHere, which returns False with a message.
        On Error GoTo ExitHere
        GetWBversion()
        ' With the add-in at 3.2, a 3.3 workbook gives the message and False; a 3.2 or 3.1
        ' workbook returns True silently.
        If versionAddIn <= versionWB Then
            If versionAddIn < versionWB Then
                MsgBox("This workbook was created with a later version of the Toolkit: v" & Format(versionWB, "0.0") & vbCrLf & vbCrLf & _
                       "Please, download the latest version of the add-in from the website.", _
                       MsgBoxStyle.Exclamation, "Check Version")
                Return False
            End If
        End If
        ' Needed so the normal path does not fall through into the error label.
        Exit Function

ExitHere:
        CheckVersion = False
        MsgBox("This workbook does not have the required BradaLio configuration.",
               MsgBoxStyle.Exclamation, "Check Version")
    End Function

    Public Sub GetWBversion()
        With modGlobals.Application.ActiveWorkbook.Worksheets("shtBradaLio")
            ' The minor number is read as a tenth, so versMajor 3 and versMinor 2 give 3.2.
            versionWB = .Range("versMajor").Value2 + .Range("versMinor").Value2 / 10
        End With
    End Sub

    '======== PRO TEMPLATE ========
    Public Sub CheckIfPROneeded()
        Dim bEnd As Boolean = False
        ' And binds before Or in VB, so the add-in is disabled when the workbook needs PRO and the
        ' licence is below Pro.
        If IsPRO_Template And LicenseType < eLIC.Pro Or bEnd Then
            Disable_Addin("A PRO license is needed for this workbook. Please, close and restart Excel.")
        End If
    End Sub

    ''' <summary>
    ''' Reads the rngGood flag first and falls back to the workbook's own AllGood macro. Any error,
    ''' such as a missing sheet, name or macro, leaves the result False.
    ''' </summary>
    Public Function IsPRO_Template() As Boolean
        IsPRO_Template = False
        Dim wbName As String = ""
        Try
            If modGlobals.Application.ActiveWorkbook.Worksheets("shtBradaLio").Range("rngGood").Value2 = 1 Then
                Return True '1 = PRO, 0 = STD, -1 = FREE
            ElseIf GetWbkName(wbName, True) Then 'ultimate check if there is a about named 'rngGood' in case it is accidentally deleted
                ' Quoting the workbook name in the Run reference lets names with spaces work, e.g.
                ' 'My Book.xlsm'!AllGood.
                If modGlobals.Application.Run("'" & wbName & "'!AllGood") Then Return True
            End If


        Catch ex As Exception
        End Try
    End Function

    '======== NAMES ========
    Public Function GetNmdRng(strName As String) As Range

        Dim rName As Name = modGlobals.Application.ActiveWorkbook.Names.Item(strName)
        Try
            ' RefersToRange throws when the name holds a constant or formula rather than a range,
            ' e.g. =0.5. In that case Nothing is returned after the message.
            GetNmdRng = rName.RefersToRange
        Catch ex As Exception
            GetNmdRng = Nothing
            MsgBox("Named range not found: " & strName, MsgBoxStyle.Exclamation, "BradaLio GetRange")
        End Try

    End Function


End Module
