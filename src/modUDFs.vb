Imports ExcelDna.Integration

Imports Microsoft.Office.Interop
Imports System.Windows.Forms
Module modUDFs

    ''' <summary>
    ''' Public Collection, 1-based, reachable from any code using this module.
    ''' </summary>
    Public colUDFs As New Collection

    Private Sub addUDF()

    End Sub
End Module
