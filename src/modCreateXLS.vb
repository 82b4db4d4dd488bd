Option Strict On
Option Explicit On

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Module modCreateXLS

    ''' <summary>
    ''' nType picks one of nine workbooks stored as resources. The first Select sets the suggested
    ''' name, extension and filter. After the user picks a path, the second Select writes the
    ''' matching bytes there, and the new file is opened in Excel.
    ''' </summary>
    Public Sub CreateTemplate(nType As Int32)
        Dim bNeedPW As Boolean = False
        Dim strND As String = ""
        Dim strExt As String = ".xlsm"
        ' SaveFileDialog filters use the form "description|pattern".
        Dim strFT As String = "Macro-enabled Workbook (*.xlsm*)|*.xlsm"

        Select Case nType
            Case 1 : strND = "BradaLio_Template.xlsm"
            ' Only the trending workbook is a plain .xlsx, so its extension and filter replace the
            ' macro-enabled defaults.
            Case 2 : strND = "BradaLio_Trending.xlsx" : strExt = ".xlsx" : strFT = "Excel Workbook (*.xlsx*)|*.xlsx"
            Case 3 : strND = "BradaLio_SteamPricing.xlsm"
            Case 4 : strND = "BradaLio_PinchTool.xlsm"
            Case 5 : strND = "BradaLio_FiredHeaters.xlsm"
            Case 6 : strND = "BradaLio_R-curves.xlsm"
            Case 7 : strND = "BradaLio_CoolTwr.xlsm"
            Case 8 : strND = "BradaLio_EconCalcs.xlsm"
            Case 9 : strND = "BradaLio_SampleModel.xlsm"
            Case Else : MsgBox("Unrecognised file type.", MsgBoxStyle.Exclamation)
        End Select

        If bNeedPW Then
            If InputBox("Enter MASTER password:", "Create BradaLio workbook") <> "<MASTER_PASSWORD>" Then
                MsgBox("Password incorrect.", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
        End If

        Dim dlgSave As New SaveFileDialog
        dlgSave.FileName = strND
        dlgSave.DefaultExt = strExt
        dlgSave.Filter = strFT

        ' Cancelling the dialog leaves the method without writing anything.
        If dlgSave.ShowDialog = DialogResult.OK Then
            strND = dlgSave.FileName
            dlgSave = Nothing

            Try
                ' FileMode.Create replaces any existing file at the chosen path.
                Dim FS As New IO.FileStream(strND, IO.FileMode.Create, IO.FileAccess.Write)
                Dim WB As New IO.BinaryWriter(FS)
                Dim bOK As Boolean = True

                ' This Select must stay in step with the one above: each case number writes the
                ' resource whose name matches the file name suggested for it.
                Select Case nType
                    Case 1 : WB.Write(My.Resources.BradaLio_Template, 0, My.Resources.BradaLio_Template.Length)
                    Case 2 : WB.Write(My.Resources.BradaLio_Trending, 0, My.Resources.BradaLio_Trending.Length)
                    Case 3 : WB.Write(My.Resources.BradaLio_SteamPricing, 0, My.Resources.BradaLio_SteamPricing.Length)
                    Case 4 : WB.Write(My.Resources.BradaLio_PinchTool, 0, My.Resources.BradaLio_PinchTool.Length)
                    Case 5 : WB.Write(My.Resources.BradaLio_FiredHeaters, 0, My.Resources.BradaLio_FiredHeaters.Length)
                    Case 6 : WB.Write(My.Resources.BradaLio_R_curves, 0, My.Resources.BradaLio_R_curves.Length)
                    Case 7 : WB.Write(My.Resources.BradaLio_CoolTwr, 0, My.Resources.BradaLio_CoolTwr.Length)
                    Case 8 : WB.Write(My.Resources.BradaLio_EconCalcs, 0, My.Resources.BradaLio_EconCalcs.Length)
                    Case 9 : WB.Write(My.Resources.BradaLio_SampleModel, 0, My.Resources.BradaLio_SampleModel.Length)
                    Case Else : bOK = False
                End Select

                ' Writer and stream are closed before Workbooks.Open, so the file is complete and
                ' no longer held for writing when Excel opens it.
                WB.Close() : WB = Nothing
                FS.Close() : FS = Nothing

                If bOK Then
                    With modGlobals.Application
                        .Visible = True
                        .Workbooks.Open(strND)
                        ' Opening a workbook through automation does not run its Auto_Open macros,
                        ' so they are triggered here.
                        .ActiveWorkbook.RunAutoMacros(XlRunAutoMacro.xlAutoOpen)
                    End With
                End If

                If Not bOK Then
                    MsgBox("Error while creating requested file.", MsgBoxStyle.Exclamation)
                End If
            Catch ex As Exception
                ' Any failure while writing or opening, such as a folder without write access,
                ' ends in this one generic message.
                MsgBox("Unable to create requested file.", MsgBoxStyle.Exclamation)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Pastes whatever is on the clipboard as the logo, so the caller must first copy an image.
    ''' Returns False only when the INTRO sheet is missing; otherwise True, even if the
    ''' settings-sheet part fails.
    ''' </summary>
    Public Function InjectLogo() As Boolean

        InjectLogo = False
        Dim wsINTRO As Excel.Worksheet = Nothing
        'Find the INTRO sheet
        Try
            wsINTRO = CType(modGlobals.Application.ActiveWorkbook.Worksheets("INTRO"), Worksheet)
        Catch ex As Exception
            MsgBox("Cannot find INTRO sheet.", MsgBoxStyle.Exclamation)
            Exit Function
        End Try

        ' The same password is used both to unprotect the sheet and to protect it again
        ' afterwards.
        Dim strPW As String = GetAdminPW()
        With wsINTRO
            'Try to unprotect the sheet
            Try
                ' A failed unprotect is ignored, for example on a sheet that is already
                ' unprotected, and the paste below still runs.
                .Unprotect(strPW)
            Catch ex As Exception
            End Try
            'Copy/Paste the logo
            .Paste()
            'Adjust size
            With .Shapes.Item(.Shapes.Count)
                ' Scaling by 1 relative to the original size undoes any earlier resizing. With the
                ' aspect ratio then locked, setting Height to 40 also scales the width.
                .ScaleWidth(1, MsoTriState.msoTrue)
                .ScaleHeight(1, MsoTriState.msoTrue)
                .LockAspectRatio = MsoTriState.msoTrue
                .Height = 40
                'The position
                .Top = CSng(wsINTRO.Range("I1").Top)
                .Left = CSng(wsINTRO.Range("I1").Left)
            End With
            'Protect
            .Protect(strPW)
        End With
        wsINTRO = Nothing

        'Find the shtBradaLio page
        Try
            ' Any error in this block, such as a missing sheet or a failed paste, is swallowed, so
            ' the function still returns True.
            wsINTRO = CType(modGlobals.Application.ActiveWorkbook.Worksheets("shtBradaLio"), Worksheet)
            'Make visible
            With wsINTRO
                ' Excel cannot paste onto a very hidden sheet, so it is shown first. It is then
                ' hidden again, which keeps it off Excel's Unhide list.
                .Visible = XlSheetVisibility.xlSheetVisible
                .Paste(.Range("D4"))
                'Adjust width and height
                With .Shapes.Item(.Shapes.Count)
                    .LockAspectRatio = MsoTriState.msoTrue
                    ' The width is fixed at 300 with the aspect ratio locked, and a tall image is
                    ' then capped at 300 high; e.g. 300x450 becomes 200x300.
                    .Width = 300
                    If .Height > 300 Then
                        .Height = 300
                    End If
                End With
                'Make veryhidden
                .Visible = XlSheetVisibility.xlSheetVeryHidden
            End With
            wsINTRO = Nothing
        Catch ex As Exception
            ' The settings sheet is not left visible after a failed paste.
            If wsINTRO IsNot Nothing Then wsINTRO.Visible = XlSheetVisibility.xlSheetVeryHidden
        End Try

        'Final tidy-up
        System.Windows.Forms.Clipboard.Clear()

        ' Reached whether or not the settings-sheet paste succeeded. The clipboard was cleared
        ' just before, so the logo is not left there for a later paste.
        Return True
    End Function

End Module
