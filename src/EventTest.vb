Public Class EventTest
    ''' <summary>
    ''' WithEvents lets the Handles clauses below bind to this Excel instance. Assigning the field
    ''' again moves every handler to the new object.
    ''' </summary>
    Private WithEvents Application As Microsoft.Office.Interop.Excel.Application

    Public Sub New()
        Application = ExcelDna.Integration.ExcelDnaUtil.Application
    End Sub

    Private Sub Application_NewWorkbook(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook) Handles Application.NewWorkbook
        ' Makes the ribbon re-query its controls when a new workbook is created.
        ' clsRibbon.myRibbonUI must already be set when this runs.
        Call clsRibbon.myRibbonUI.Invalidate()
    End Sub

    Private Sub Application_WorkbookOpen(Wb As Microsoft.Office.Interop.Excel.Workbook) Handles Application.WorkbookOpen
        ' Constructing col_UOM is enough to read the opened workbook's pressure and flow unit
        ' ranges.
        Dim myUoM As New col_UOM(Wb)
    End Sub

    Private Sub Application_WorkbookClose() Handles Application.WorkbookBeforeClose

    End Sub

End Class
