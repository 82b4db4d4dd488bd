Option Strict On
Option Explicit On

Imports Microsoft.Office.Interop.Excel

Module modGlobals

    '======== Excel ========
    Public ReadOnly Property Application() As Application
        Get
            ' ExcelDnaUtil.Application returns an Object. The cast gives the other modules typed
            ' interop access, and each read fetches it afresh rather than caching it.
            Return CType(ExcelDna.Integration.ExcelDnaUtil.Application, Application)
        End Get
    End Property

    ''' <summary>
    ''' Numeric codes for project component kinds. Only the values listed here are defined.
    ''' </summary>
    Public Enum VBext_ComponentType
        vbext_ct_StdModule = 1 ' Standard module
        vbext_ct_ClassModule = 2 ' Class Module
        vbext_ct_MSForm = 3 ' Microsoft Form
        vbext_ct_ResFile = 4 ' Resource File (.RES)
        vbext_ct_VBForm = 5 ' Visual Basic Form (.FRM)
        vbext_ct_VBMDIForm = 6 ' Visual Basic MDI Form (.FRM)
        vbext_ct_PropPage = 7 ' Property Page (.PAG)
        vbext_ct_UserControl = 8 ' User Control (.CTL)
        vbext_ct_DocObject = 9 ' Document Object
        vbext_ct_RelatedDocument = 10 ' Microsoft Word document
        vbext_ct_ActiveXDesigner = 11
    End Enum

    '======== VERSION ========
    Public Const VersMajor As Int32 = 3
    ''' <summary>
    ''' VersMajor and VersMinor build the title in GetTitle, while versionAddIn holds the same
    ''' number separately, so the two must be changed together.
    ''' </summary>
    Public Const VersMinor As Int32 = 2
    ''' <summary>
    ''' Filled by GetWBversion from the active workbook's settings sheet as major plus minor/10,
    ''' e.g. 3 and 2 give 3.2. CheckVersion reads it.
    ''' </summary>
    Public versionWB As Single

    '======== FORMS ========
    Public myCalcLog As frmCalcLog 'This is instantiated once to show the calculations log.
    ''' <summary>
    ''' myCalcLog lives for the add-in's lifetime; myOptions is made anew each time Options opens.
    ''' myCalcLog must exist before any log call made while bShowLog is True, since AddErrorLog
    ''' and AddSqnceLog use it without a check.
    ''' </summary>
    Public myOptions As frmCalcOptions 'This is used to set user options.

    '======== SETTINGS ========
    Public Enum enumFuel
        ''' <summary>
        ''' Members start at 1, so 0 is not a valid fuel kind.
        ''' </summary>
        Gas = 1
        Liq = 2
        Solid = 3
    End Enum

    ''' <summary>
    ''' The code that reads the sheet hard-codes the same name, so a rename must change it there
    ''' too.
    ''' </summary>
    Public Const c_shtSettings As String = "shtBradaLio" 'The name of the hidden sheet where all user settings are stored.
    ''' <summary>
    ''' While False, AddErrorLog and AddSqnceLog do nothing at all, so logged errors are dropped.
    ''' </summary>
    Public bShowLog As Boolean = False 'When checked, all calculations that contain errors are displayed in log.
    Public bClearLog As Boolean = True 'When checked, log is emptied on executing a calculation. Otherwise it keeps adding lines.
    Public bVBA_alert As Boolean = True 'When checked, closing a workbook warns if its VBA project is not protected.
    Public bVertLayout As Boolean = True 'Vertical (True) or horizontal (False) layout of the unit-op tables that frmSetupRng sets up.
    Public bShowHelp As Boolean = False 'Used to decide on displaying help notes on worksheets.
    Public bShowHeadings As Boolean = True 'Used to decide on displaying table headings on worksheets.
    Public bCondFrmt As Boolean = True 'Used to decide on whether conditional formatting is applied to selected tables
    ''' <summary>
    ''' Compared with versionWB in CheckVersion; it must match VersMajor.VersMinor above.
    ''' </summary>
    Public versionAddIn As Single = 3.2 'changed on each significant upgrade of the code

    '======== COLORS ========
    Public vbBlack As Int64 = RGB(0, 0, 0)
    Public vbWhite As Int64 = RGB(255, 255, 255)
    ''' <summary>
    ''' VB's RGB packs red into the low byte: 54 + 96*256 + 146*65536 = 9592886. This is the number
    ''' Excel's Color properties take.
    ''' </summary>
    Public vbDarkBlue As Int64 = RGB(54, 96, 146) 'table headers
    Public vbLiteBlue As Int64 = RGB(218, 238, 243) 'sections intro line
    Public vbFontBlue As Int64 = RGB(0, 112, 192) 'for fields (not results) on worksheets
    Public vbLiteGrey As Int64 = RGB(240, 240, 240) 'to highlight values that are not to be considered
    Public vbBorderGrey As Int64 = RGB(191, 191, 191) 'a medium dark grey
    Public vbBlue As Int64 = RGB(0, 0, 255) 'input cells of fuel tables

    '======== SOME COMMON ERROR VALUES ========
    Public Const gc_errT As Int32 = -1 'Error in temperature function (below min or above max allowed temp for that P)
    ''' <summary>
    ''' Every error code is -1, so callers can test for failure but cannot tell from the value which
    ''' property failed.
    ''' </summary>
    Public Const gc_errTC As Int32 = -1 'Error in temperature function in Critical regions
    Public Const gc_errP As Int32 = -1 'Error in P function (below min or above max allowed P for that T) (also, if x > 1 with CoolProp)
    Public Const gc_errH As Int32 = -1 'Error in enthalpy function 
    Public Const gc_errS As Int32 = -1 'Error in entropy function 
    Public Const gc_errV As Int32 = -1 'Error in specific volume function 
    Public Const gc_errCp As Int32 = -1 'Error in Cp function 
    Public Const gc_errMu As Int32 = -1 'Error in viscosity function 
    Public Const gc_errX As Int32 = -1 'Error in vapour quality function 
    Public Const gc_errRho As Int32 = -1 'Error in density function 
    Public Const gc_errF As Int32 = -1 'Error in Reynolds number function

    '======== FLUID CONSTANTS FOR WATER/STEAM BASED ON IF-97 FORMULATION ========
    Public Const gc_R As Double = 0.461526 'Water molar gas constant [kJ/kg K]
    Public Const gc_Tcrit As Double = 647.096 'Water critical temperature [K]
    ''' <summary>
    ''' Adding this converts Celsius to Kelvin, e.g. 100 degC gives 373.15 K; gc_Tcrit is in Kelvin.
    ''' </summary>
    Public Const gc_TzeroC As Double = 273.15 'Kelvin scale zero (0 degC in K)
    Public Const gc_Smin As Double = -0.0001545495919 'Zero Entropy, minimum
    Public Const gc_Smax As Double = 9.155759395 'Maximum available Entropy
    Public Const gc_Hmin As Double = 0.0001 'Zero Enthalpy, minimum
    Public Const gc_Pmin As Double = 0.000611657 'Triple point pressure
    Public Const gc_Pcrit As Double = 22.06395 'Critical pressure
    ''' <summary>
    ''' The only integer among these limits; it widens to Double in comparisons.
    ''' </summary>
    Public Const gc_Pmax As Int32 = 100 'Maximum pressure


End Module
