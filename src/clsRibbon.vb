Imports System.Xml.Linq
Imports ExcelDna.Integration
Imports ExcelDna.Integration.CustomUI

''' <summary>
''' Builds a custom Excel ribbon tab and answers Office's callbacks for it, so Excel-DNA exposes it
''' as a COM-visible ExcelRibbon. When Office asks for the ribbon, GetCustomUI returns the tab's
''' XML, which names the callback methods Office will call by name. On load Office calls
''' RibbonInitialize, and the IRibbonUI it passes is kept in a Shared field so any code can later
''' force the tab to re-query its state. After that, Office calls the getEnabled callbacks to decide
''' which buttons can be clicked. Every clickable item uses onAction="RunTagMacro", the ExcelRibbon
''' base-class handler that runs the macro named in the clicked control's tag.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class clsRibbon
    Inherits ExcelDna.Integration.CustomUI.ExcelRibbon
    ' Create the IRibbonUI object that we can use to invalidate the control state
    Public Shared myRibbonUI As IRibbonUI

    ''' <summary>
    ''' The onLoad callback named in the XML, which Office calls once when the tab loads. It keeps
    ''' the ribbon handle that Invalidate calls elsewhere depend on; until this has run, myRibbonUI
    ''' is Nothing.
    ''' </summary>
    Public Sub RibbonInitialize(ribbon As IRibbonUI)
        ' Initialise the Ribbon and refresh the state
        myRibbonUI = ribbon
        ' Marks every control as stale, so Office calls the getEnabled callbacks again the next
        ' time it draws them, instead of reusing states cached before the handle was stored.
        myRibbonUI.Invalidate()
        ' Placed after the handle is stored and the ribbon invalidated, so those steps always run.
        ' From here to End Sub any runtime error moves on to the next statement, so a failure
        ' reading or writing EnableEvents cannot make the onLoad callback fail.
        On Error Resume Next
        ' Makes sure Excel event handling is on when the ribbon loads. It writes the property only
        ' when it is currently False and leaves it untouched when it is already True.
        If Application.EnableEvents = False Then Application.EnableEvents = True
    End Sub

    ''' <summary>
    ''' The getEnabled callback of TemplateButton2, the main part of the PRO template split button.
    ''' It ignores Control and has no condition, so that button is always enabled and
    ''' re-invalidating the ribbon never changes it.
    ''' </summary>
    Public Function CheckPROlicence(Control As IRibbonControl) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The getEnabled callback shared by the Show Calc.Log button, the UnitOp and Combustion split
    ''' buttons and Convert UoM. Office calls it once for each of those controls whenever they are
    ''' redrawn after an invalidation. So a single Invalidate can run BradaLio_TRUE, and possibly
    ''' CheckIfPROneeded, up to four times in a row. Any change to these calls is therefore repeated
    ''' per control.
    ''' </summary>
    Public Function CheckEvmefenXwbk(Control As IRibbonControl) As Boolean
        ' A Boolean starts as False, so result only becomes True through the assignment below.
        Dim result As Boolean
        ' The arguments are the same constants on every call, and Control is not used. So all four
        ' controls bound to this callback always get the same answer for the same workbook state.
        result = BradaLio_TRUE("", False)
        ' CheckIfPROneeded runs only when the check passed, and before the value is returned. Any
        ' work it does therefore happens as a side effect of Office drawing the tab, not of a user
        ' click.
        If result Then CheckIfPROneeded()
        ' True enables the control and False greys it out. The value is returned unchanged whether
        ' or not CheckIfPROneeded ran.
        Return result
    End Function

    ''' <summary>
    ''' The getEnabled callback for Check Workbook, Tools + Options and Trends Table. These need a
    ''' weaker condition than the callback above, so they can be enabled while the Calc.Log, UnitOp,
    ''' combustion and UoM controls are still greyed out.
    ''' </summary>
    Public Function CheckWbkOpen(Control As IRibbonControl) As Boolean
        ' The result of GetWbkName, called with fixed arguments, is used directly as the enabled
        ' state. Control is ignored, so all three bound controls always get the same answer
        ' together.
        Return GetWbkName("", False)
    End Function

    ''' <summary>
    ''' Excel-DNA calls this override to get the ribbon XML for Office. RibbonID is not read, so the
    ''' same tab definition is returned whatever ribbon ID is requested.
    ''' </summary>
    Public Overrides Function GetCustomUI(RibbonID As String) As String
        ' A VB XML literal in the Office 2006/01 customUI schema. startFromScratch="false" keeps
        ' Excel's built-in tabs, and insertAfterMso="TabView" places this tab right after View.
        ' Each onLoad, getEnabled and onAction value must exactly match the name of a public
        ' callback, and each tag must be a macro name that RunTagMacro can run. Control ids must
        ' be unique, because Office rejects the whole customUI if an id repeats. Items with no
        ' getEnabled, such as the template menu entries, Help and Visit Website, are always
        ' enabled. The main parts of the split buttons have no onAction, so clicking them runs
        ' nothing and only their menu entries act.
        Dim customUI As XElement =
            <customUI xmlns="http://schemas.microsoft.com/office/2006/01/customui"
                  onLoad="RibbonInitialize">
            <ribbon startFromScratch="false">
                <tabs>
                    <tab id="BradaLio"
                         label="Evmefen Consult"
                         keytip="Q"
                         insertAfterMso="TabView">
                        <group id="BradaLio_Steam" label="Utility System Modelling">
                            <splitButton id="TemplateSplit_Gnrl" size="large">
                                <button id="TemplateButton1"
                                        imageMso="ChartShowData"
                                        label="Open Template"
                                        screentip="Create a new workbook from template"/>
                                <menu id="TemplateMenu1">
                                    <button id="Model" label="... for general modelling" onAction="RunTagMacro" tag="CreateModel" screentip="The starting point for free-hand modelling" imageMso="AccountingFormatMenu"/>
                                    <button id="Trending" label="... for data trending" onAction="RunTagMacro" tag="CreateTrend" screentip="For convenient data trending" imageMso="AccountingFormatMenu"/>
                                </menu>
                            </splitButton>
                            <splitButton id="TemplateSplit_PRO" size="large">
                                <button id="TemplateButton2"
                                        imageMso="ChartShowData"
                                        label="Open PRO Template"
                                        getEnabled="CheckPROlicence"
                                        screentip="Create a new workbook from a PRO template"/>
                                <menu id="TemplateMenu2">
                                    <button id="Pricing" label="... for steam pricing" onAction="RunTagMacro" tag="CreatePricingTool" screentip="For realistic pricing of steam and condensate" imageMso="AccountingFormatMenu"/>
                                    <button id="Pinch" label="... for Pinch analysis" onAction="RunTagMacro" tag="CreatePinchTool" screentip="For calculating basic Pinch analysis targets" imageMso="AccountingFormatMenu"/>
                                    <button id="FiredHeaters" label="... for fired heaters" onAction="RunTagMacro" tag="CreateHeatersTool" screentip="For analysing efficiency and emissions of fired heaters" imageMso="AccountingFormatMenu"/>
                                    <button id="R_curves" label="... for R-curve analysis" onAction="RunTagMacro" tag="CreateRcurveTool" screentip="For analysing efficiency of Co-Gen configurations" imageMso="AccountingFormatMenu"/>
                                    <button id="CoolTower" label="... for cooling towers" onAction="RunTagMacro" tag="CreateCoolTwrTool" screentip="For evaluating performance of cooling towers" imageMso="AccountingFormatMenu"/>
                                    <button id="EconCalcs" label="... for economic calcs" onAction="RunTagMacro" tag="CreateEconCalcsTool" screentip="For determining NPV, etc." imageMso="AccountingFormatMenu"/>
                                </menu>
                            </splitButton>
                            <separator id="separator1"/>
                            <button id="CheckBradaLio"
                                    label="&amp;Check Workbook"
                                    getEnabled="CheckWbkOpen"
                                    onAction="RunTagMacro"
                                    tag="CheckBradaLio"
                                    screentip="Check this is a valid BradaLio workbook"
                                    size="large"
                                    imageMso="FileCompatibilityChecker"/>
                            <button id="Options"
                                    label="Tools + &amp;Options"
                                    getEnabled="CheckWbkOpen"
                                    onAction="RunTagMacro"
                                    tag="ShowOptions"
                                    screentip="Access to various workbook tools and options"
                                    size="large"
                                    imageMso="ComAddInsDialog"/>
                            <button id="Feedback"
                                    label="&amp;Show Calc.Log"
                                    getEnabled="CheckEvmefenXwbk"
                                    onAction="RunTagMacro"
                                    tag="ShowFeedback"
                                    screentip="Show calculation feedback window"
                                    size="large"
                                    imageMso="WatchWindow"/>
                            <separator id="separator2"/>
                            <splitButton id="UnitOpSplit"
                                         size="large"
                                         getEnabled="CheckEvmefenXwbk">
                                <button id="UnitOpButton"
                                        imageMso="ControlsGallery"
                                        label="UnitOp Models"/>
                                <menu id="UnitOpMenu">
                                    <menu id="SteamGen_SUB" label="Steam Generator">
                                        <button id="Boiler"
                                                    label="Fired Boiler"
                                                    onAction="RunTagMacro"
                                                    tag="AddBoiler"
                                                    screentip="Create Boiler model"
                                                    imageMso="GroupPivotTableGroup"/>
                                        <button id="WHB"
                                                    label="Waste-heat Boiler"
                                                    onAction="RunTagMacro"
                                                    tag="AddWHB"
                                                    screentip="Create waste-heat boiler"
                                                    imageMso="GroupPivotTableGroup"/>
                                    </menu>
                                    <button id="Deaerator"
                                            label="Deaerator"
                                            onAction="RunTagMacro"
                                            tag="AddDeaerator"
                                            screentip="Create Deaerator model"
                                            imageMso="GroupPivotTableGroup"/>
                                    <menu id="Desup_SUB" label="Desuperheater">
                                        <button id="Desup1"
                                                label="Desup_F_out"
                                                onAction="RunTagMacro"
                                                tag="AddDesup_F_out"
                                                screentip="Calc. outlet and water flow"
                                                imageMso="GroupPivotTableGroup"/>
                                        <button id="Desup2"
                                                label="Desup_F_in"
                                                onAction="RunTagMacro"
                                                tag="AddDesup_F_in"
                                                screentip="Calc. inlet and water flow"
                                                imageMso="GroupPivotTableGroup"/>
                                        <button id="Desup3"
                                                label="Desup_from_F_wtr"
                                                onAction="RunTagMacro"
                                                tag="AddDesup_from_F_wtr"
                                                screentip="Calc. from injection water flow"
                                                imageMso="GroupPivotTableGroup"/>
                                    </menu>
                                    <button id="Letdown"
                                            label="Letdown"
                                            onAction="RunTagMacro"
                                            tag="AddLD_T_out"
                                            screentip="Calc. outlet temperature"
                                            imageMso="GroupPivotTableGroup"/>
                                    <menu id="Flash_SUB" label="Flash Vessel">
                                        <button id="Flash1"
                                                label="Flash_F_vap"
                                                onAction="RunTagMacro"
                                                tag="AddFlash_F_vap"
                                                screentip="Calc. outlet vapour flow"
                                                imageMso="GroupPivotTableGroup"/>
                                        <button id="Flash2"
                                                label="Flash_F_in"
                                                onAction="RunTagMacro"
                                                tag="AddFlash_F_in"
                                                screentip="Calc. inlet water flow"
                                                imageMso="GroupPivotTableGroup"/>
                                    </menu>
                                    <menu id="Turb_SUB" label="Turbine">
                                        <button id="Turb1"
                                                label="Turbine_W1"
                                                onAction="RunTagMacro"
                                                tag="AddTurbine_W1"
                                                screentip="Calc. shaftwork from steam flow"
                                                imageMso="GroupPivotTableGroup"/>
                                        <button id="Turb2"
                                                label="Turbine_F1"
                                                onAction="RunTagMacro"
                                                tag="AddTurbine_F1"
                                                screentip="Calc. steam flow from shaftwork"
                                                imageMso="GroupPivotTableGroup"/>
                                        <button id="Turb3"
                                                label="Turb_Effic1"
                                                onAction="RunTagMacro"
                                                tag="AddTurb_Effic1"
                                                screentip="Calc. efficiency from outlet conditions"
                                                imageMso="GroupPivotTableGroup"/>
                                        <button id="Turb4"
                                                label="Turb_Effic2"
                                                onAction="RunTagMacro"
                                                tag="AddTurb_Effic2"
                                                screentip="Calc. efficiency from flow and shaftwork"
                                                imageMso="GroupPivotTableGroup"/>
                                    </menu>
                                    <button id="Compressor"
                                            label="Steam Compressor"
                                            onAction="RunTagMacro"
                                            tag="AddCompressor_W1"
                                            screentip="Calc. shaftwork for steam compressor"
                                            imageMso="GroupPivotTableGroup"/>
                                    <button id="Pump"
                                            label="Pump"
                                            onAction="RunTagMacro"
                                            tag="AddPump"
                                            screentip="Calc. shaftwork from water flow"
                                            imageMso="GroupPivotTableGroup"/>
                                    <button id="FQPH"
                                            label="FQPH"
                                            onAction="RunTagMacro"
                                            tag="AddFQPH"
                                            screentip="Calc. steam flow from duty"
                                            imageMso="GroupPivotTableGroup"/>
                                    <button id="PwrFctCorx"
                                            label="Pwr Fct Mng"
                                            onAction="RunTagMacro"
                                            tag="AddPFCcalc"
                                            screentip="Calc. benefit of Power Factor Correction"
                                            imageMso="GroupPivotTableGroup"/>
                                </menu>
                            </splitButton>
                            <splitButton id="FuelSplit"
                                         size="large"
                                         getEnabled="CheckEvmefenXwbk">
                                <button id="FuelButton"
                                        imageMso="AdpDiagramAddTable"
                                        label="Combustion Models"
                                        screentip="Add a table for fuel data and combustion calculations"/>
                                <menu id="FuelMenu">
                                    <button id="GasFuelTable"
                                            label="... for GAS fuel"
                                            onAction="RunTagMacro"
                                            tag="AddGasFuelTable"
                                            screentip="Create calc table for GAS fuel"
                                            imageMso="AccountingFormatMenu"/>
                                    <button id="LiqFuelTable"
                                            label="... for LIQUID fuel"
                                            onAction="RunTagMacro"
                                            tag="AddLiqFuelTable"
                                            screentip="Create calc table for LIQUID fuel"
                                            imageMso="AccountingFormatMenu"/>
                                    <button id="SolidFuelTable"
                                            label="... for SOLID fuel"
                                            onAction="RunTagMacro"
                                            tag="AddSolidFuelTable"
                                            screentip="Create calc table for SOLID fuel"
                                            imageMso="AccountingFormatMenu"/>
                                </menu>
                            </splitButton>
                            <button id="ConvertUoM"
                                    label="Convert &amp;UoM"
                                    getEnabled="CheckEvmefenXwbk"
                                    onAction="RunTagMacro"
                                    tag="ConvertUoM"
                                    screentip="Convert value to different unit of measure"
                                    size="large"
                                    imageMso="DesignMode"/>
                            <button id="AddTrendTable"
                                    label="&amp;Trends Table"
                                    getEnabled="CheckWbkOpen"
                                    onAction="RunTagMacro"
                                    tag="AddTrendTable"
                                    screentip="Add worksheet+macro for trending filtered historian data"
                                    size="large"
                                    imageMso="DatabaseQueryNew"/>
                            <separator id="separator3"/>
                            <splitButton id="HelpSplit"
                                         size="large">
                                <button id="HelpButton"
                                        imageMso="About"
                                        label="&amp;Help"/>
                                <menu id="HelpMenu">
                                    <button id="Help"
                                            label="Read Help"
                                            onAction="RunTagMacro"
                                            tag="ShowHelpDialog"
                                            screentip="Access help document"/>
                                    <button id="Sample"
                                            label="Sample steam model"
                                            onAction="RunTagMacro"
                                            tag="OpenSample"
                                            screentip="Open a steam model sample file"/>
                                    <button id="About"
                                            label="About"
                                            onAction="RunTagMacro"
                                            tag="ShowAbout"
                                            screentip="About BradaLio Steam"/>
                                </menu>
                            </splitButton>
                            <button id="GoToWebsite"
                                    label="&amp;Visit Website"
                                    onAction="RunTagMacro"
                                    tag="GoToWebsite"
                                    screentip="Go to www.steamtools.example"
                                    size="large"
                                    imageMso="HelpGettingStarted"/>
                        </group>
                    </tab>
                </tabs>
            </ribbon>
        </customUI>
        ' Turns the literal into the markup string Office parses. The xmlns written on the root is
        ' the default namespace of every nested element in the literal, so the serialized XML
        ' keeps the customUI namespace Office requires. If the markup breaks the schema, Office
        ' does not show the tab.
        Return customUI.ToString
    End Function

End Class
