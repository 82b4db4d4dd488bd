''' <summary>
''' Pairs the add-in's fixed base unit with the unit a workbook has selected, plus the conversion
''' factors convA and convB. They default to an empty string and zero.
''' </summary>
Friend Class clsUoM

    Public Base_UoM As String = ""
    Public Wbk_UoM As String = ""
    Public convA As Double = 0
    Public convB As Double = 0

End Class

Friend Class col_UOM
    Public Pressure As New clsUoM
    Public Mass_Flow As New clsUoM

    Private _TargetWbk As Microsoft.Office.Interop.Excel.Workbook
    Public ReadOnly Property TargetWbk As Microsoft.Office.Interop.Excel.Workbook
        Get
            Return _TargetWbk
        End Get
    End Property

    ''' <summary>
    ''' The base units are assigned before GetUoMfromWbk runs, so every workbook gets MPa and kg/s
    ''' as its base. The workbook's own values come from the named ranges uomP, P_convA, P_convB,
    ''' uomF, F_convA and F_convB.
    ''' </summary>
    Public Sub New(myWBK As Microsoft.Office.Interop.Excel.Workbook)
        ' Setup
        _TargetWbk = myWBK

        ' Set standard Base UoMs here
        Pressure.Base_UoM = "MPa"
        Mass_Flow.Base_UoM = "kg/s"

        'Retrieve Workbook UoMs
        Call GetUoMfromWbk()

    End Sub

    'Populate UOM objects with the selected UoM found in the current workbook
    Private Sub GetUoMfromWbk()

        ' Value2 is converted implicitly when it is assigned. An empty cell becomes 0 in a Double
        ' field, and a text factor cell raises a cast error.
        Pressure.Wbk_UoM = GetNmdRng("uomP").Value2
        Pressure.convA = GetNmdRng("P_convA").Value2
        Pressure.convB = GetNmdRng("P_convB").Value2

        Mass_Flow.Wbk_UoM = GetNmdRng("uomF").Value2
        Mass_Flow.convA = GetNmdRng("F_convA").Value2
        Mass_Flow.convB = GetNmdRng("F_convB").Value2

    End Sub

End Class
