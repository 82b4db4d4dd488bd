Imports System.Threading.Thread

''' <summary>
''' Excel-DNA calls Start when the add-in loads. It hooks the workbook events, initialises the
''' licence, shows frmAbout as a splash, recalculates everything and prepares the calculation log.
''' </summary>
Public Class AutoOpen
    Implements ExcelDna.Integration.IExcelAddIn

    ''' <summary>
    ''' Held in a field rather than a local, so the event-handling object stays referenced while the
    ''' add-in is loaded.
    ''' </summary>
    Dim applicationEvents As EventTest

    Public Sub Start() Implements ExcelDna.Integration.IExcelAddIn.AutoOpen

        'Add the workbook event hooks
        applicationEvents = New EventTest()

        Dim void As String = Application.UserName

        If bLic_Testing Then MsgBox("Before Init_License")

        ' Must run before the splash, because frmAbout reads LicenseType and g_bInTrial when it is
        ' activated.
        Call Init_LicenseFunc()

        If (bLic_Testing) Then MsgBox("After Init_License")

        Dim myAbout As New frmAbout
        myAbout.lblVersion.Text = GetTitle()
        myAbout.Show()
        myAbout.Refresh()
        ' Blocks Excel's thread for 2000 ms. The earlier Refresh paints the form so it shows
        ' during the wait.
        Sleep(2000) ' mS
        myAbout.Close()

        If (bLic_Testing) Then MsgBox("Before CalcFull")

        ' Recalculates every formula in all open workbooks.
        Application.CalculateFull()

        ' Instantiate Calc Log window here

        myCalcLog = New frmCalcLog
        With myCalcLog

            With .dgvMesgs
                ' The columns hold the unit operation, the message text, and a narrow 5-pixel
                ' third column.
                .ColumnCount = 3
                .RowHeadersWidth = 25 ' sufficient to show one line Excel Rows
                .Columns(0).Name = "Unit Op."
                .Columns(0).Width = 75
                .Columns(1).Name = "Message"
                .Columns(1).Width = 240
                .Columns(2).Name = " "
                .Columns(2).Width = 5
            End With

            .lblError.Visible = False

        End With

        ' The log form is created and configured here but not shown, and logging starts switched
        ' off.
        bShowLog = False

    End Sub

    Sub AutoClose() Implements ExcelDna.Integration.IExcelAddIn.AutoClose

    End Sub

End Class
