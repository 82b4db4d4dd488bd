Imports Microsoft.Office.Interop
Imports System.Windows.Forms
''' <summary>
''' Handles sheet protection and disk-serial checks on the active workbook. The admin password and
''' the allowed-serial list are read from named ranges on fnx_Settings, and master-level calls use
''' strGrandMasterPW. SetOtherProtection and SetMasterProtection both pass each sheet through
''' SetLock.
''' </summary>
Module modProtect

    Public Const strProtect As String = "Protect sheets..."
    Public Const strUnlock As String = "Unlock sheets..."
    Public Const strGrandMasterPW As String = "<MASTER_PASSWORD>"

    ''' <summary>
    ''' Returns True only when a disk's WMI SerialNumber exactly equals a cell in the first column
    ''' of HD_Serial_Nrs. Any failure, such as a missing sheet or range or a WMI error, is swallowed
    ''' and yields False.
    ''' </summary>
    Public Function CheckHardDrive() As Boolean

        Dim bOK As Boolean = False

        Try

            Dim strSN As String = ""
            Dim objWMIService As Management.ManagementObjectSearcher = New Management.ManagementObjectSearcher("select * from Win32_DiskDrive")
            Dim objItems As Management.ManagementObjectCollection = objWMIService.Get()

            ' Value2 of a multi-cell range is a 1-based 2-D array, so rows run from 1 to UBound
            ' and only column 1 is compared.
            Dim myControl As Object(,) = CType(Application.ActiveWorkbook.Worksheets("fnx_Settings"), Excel.Worksheet).Range("HD_Serial_Nrs").Value2

            Dim n As Integer = 0
            Dim bOK_Hard As Boolean = False
            ' The inner Exit For leaves only the serial loop, so the flag check below is what
            ' stops the drive loop at the first match.
            For Each Item In objItems
                strSN = Item("SerialNumber")
                For n = 1 To UBound(myControl)
                    If strSN = myControl(n, 1) Then
                        bOK_Hard = True
                        Exit For
                    End If
                Next
                If bOK_Hard = True Then
                    Exit For
                End If
            Next

            bOK = bOK_Hard

        Catch ex As Exception

        End Try

        Return bOK

    End Function
    ''' <summary>
    ''' Offers only the first drive that WMI returns, because the Exit Sub at the end of the loop
    ''' body runs on every path. Choosing Cancel writes nothing.
    ''' </summary>
    Public Sub ShowHD_SerialNr()

        Dim strSN As String = ""
        Dim objWMIService As Management.ManagementObjectSearcher = New Management.ManagementObjectSearcher("select * from Win32_DiskDrive")
        Dim objItems As Management.ManagementObjectCollection = objWMIService.Get()

        For Each Item In objItems
            strSN = Item("SerialNumber")
            If MsgBox("HD Serial Nr: " & strSN & vbCrLf & vbCrLf & "Press OK to paste into active cell.", MsgBoxStyle.OkCancel + MsgBoxStyle.Information, "BradaLio Admin") = MsgBoxResult.Ok Then
                If Application.ActiveSheet.ProtectContents Then
                    MsgBox("Worksheet is protected", vbExclamation, "BradaLio Admin")
                    Exit Sub
                Else
                    With Application.ActiveCell
                        Dim msgRes As MsgBoxResult = MsgBoxResult.Yes
                        ' A non-empty cell needs a Yes before it is overwritten. An empty cell is
                        ' written without asking.
                        If Len(.Text) > 0 Then msgRes = MsgBox("Cell not empty. Paste anyway?", vbYesNo + vbQuestion, "BradaLio Admin")
                        If msgRes = MsgBoxResult.Yes Then .Value2 = strSN
                    End With
                End If
            End If
            Exit Sub
        Next Item

    End Sub
    ''' <summary>
    ''' Each sheet that passes the filter goes to SetLock with lock off and the master password, so
    ''' it is unprotected and, when bVeryHide is True, made very hidden. Sheets that are already
    ''' very hidden are skipped.
    ''' </summary>
    Public Sub SetMasterProtection(bVeryHide As Boolean)

        Dim ws As Excel.Worksheet
        For Each ws In Application.ActiveWorkbook.Worksheets
            If Left(ws.CodeName, 12) = "shtBradaLio_" Then
                If ws.Visible <> Excel.XlSheetVisibility.xlSheetVeryHidden Then
                    SetLock(ws.Name, False, bVeryHide, strGrandMasterPW)
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' When bProtect is True, a sheet is locked if its name is listed in rng_AdminLock and hidden
    ''' if it is listed in rng_AdminHide, both under the admin password. When bProtect is False,
    ''' both flags stay off, so every sheet is unprotected and made visible.
    ''' </summary>
    Public Sub SetOtherProtection(bProtect As Boolean)

        If LicenseType < 10 Then Exit Sub

        Dim strAdminPW As String
        Dim myHide As Object(,)
        Dim myLock As Object(,)
        With CType(Application.ActiveWorkbook.Worksheets("fnx_Settings").Range("rng_AdminHide"), Excel.Range)
            myHide = .Value2
            ' The admin password sits two rows above the first cell of rng_AdminHide, which is the
            ' same cell GetAdminPW reads.
            strAdminPW = .Cells(1, 1).Offset(-2, 0).Value2
        End With
        With CType(Application.ActiveWorkbook.Worksheets("fnx_Settings").Range("rng_AdminLock"), Excel.Range)
            myLock = .Value2
        End With

        Dim bProt As Boolean
        Dim bHide As Boolean
        Dim n As Integer
        Dim ws As Excel.Worksheet

        For Each ws In Application.Worksheets
            If Left(ws.CodeName, 12) <> "shtBradaLio_" Then
                bProt = False
                bHide = False
                If bProtect Then
                    For n = 1 To UBound(myLock)
                        If ws.Name = myLock(n, 1) Then
                            bProt = True
                            Exit For
                        End If
                    Next
                    For n = 1 To UBound(myHide)
                        If ws.Name = myHide(n, 1) Then
                            bHide = True
                            Exit For
                        End If
                    Next
                End If
                SetLock(ws.Name, bProt, bHide, strAdminPW)
            End If
        Next

        'Also protect the main sheet after all other protection is set
        ws = Application.ActiveWorkbook.Worksheets("shtBradaLio")
        ' The main sheet is unprotected with the master password so ProtectStatus can record the
        ' requested state, and then it is protected again.
        With ws
            .Unprotect(strGrandMasterPW)
            ' Because errors resume, a missing ProtectStatus range does not stop the Protect call
            ' that follows.
            On Error Resume Next 'Range might be gone
            .Range("ProtectStatus").Value2 = bProtect
            .Protect(strGrandMasterPW)
        End With

    End Sub
    ''' <summary>
    ''' Applies one lock state and one visibility to the named sheet. Any error, such as a wrong
    ''' password or an unknown sheet name, is ignored and leaves the sheet as far as it got.
    ''' </summary>
    Public Sub SetLock(strSheet As String, bLock As Boolean, bHide As Boolean, strPW As String)

        Try
            With Application.ActiveWorkbook.Worksheets(strSheet)
                If bLock Then
                    ' A sheet that is already protected is not protected again, so it keeps
                    ' whatever password it had.
                    If Not .ProtectContents Then
                        .EnableOutlining = True
                        ' UserInterfaceOnly lets code keep editing the sheet while users cannot.
                        ' EnableOutlining keeps group expand and collapse usable under protection.
                        .Protect(strPW, UserInterfaceOnly:=True)
                    End If
                Else
                    If .ProtectContents Then
                        .Unprotect(strPW)
                    End If
                End If

                If bHide Then
                    ' Only the master password makes a sheet very hidden, which Excel's own Unhide
                    ' command cannot reverse. Any other password gives an ordinary hidden sheet.
                    If strPW = modProtect.strGrandMasterPW Then
                        If .Visible <> modXLenums.XlSheetVisibility.xlSheetVeryHidden Then .Visible = modXLenums.XlSheetVisibility.xlSheetVeryHidden
                    Else
                        If .Visible <> modXLenums.XlSheetVisibility.xlSheetHidden Then .Visible = modXLenums.XlSheetVisibility.xlSheetHidden
                    End If
                Else
                    .Visible = modXLenums.XlSheetVisibility.xlSheetVisible
                End If
            End With
        Catch
        End Try

    End Sub
    Public Sub CheckVBA_locked()

        If Application.ActiveWorkbook.VBProject.Protection = False Then
            MsgBox("VBA currently not protected!", vbExclamation, "SECURITY WARNING")
        End If

    End Sub
    ''' <summary>
    ''' Falls back to a fixed default string when the settings sheet or range cannot be read.
    ''' </summary>
    Public Function GetAdminPW() As String

        Try
            GetAdminPW = Application.ActiveWorkbook.Worksheets("fnx_Settings").Range("rng_AdminHide").Cells(1, 1).Offset(-2, 0).Value2
        Catch
            GetAdminPW = "Admin123"
        End Try

    End Function

End Module
