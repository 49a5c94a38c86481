Namespace Global.StrikeRisk.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Public Class CoreStrings
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("CoreStrings", GetType(CoreStrings).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Public Shared ReadOnly Property _ProjectViewModel_CopyOf() As String
            Get
                Return ResourceManager.GetString("_ProjectViewModel_CopyOf", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AboutView_BCS() As String
            Get
                Return ResourceManager.GetString("AboutView_BCS", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AboutView_Copyright() As String
            Get
                Return ResourceManager.GetString("AboutView_Copyright", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AboutView_CopyrightText() As String
            Get
                Return ResourceManager.GetString("AboutView_CopyrightText", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AboutView_Fluent_Ribbon() As String
            Get
                Return ResourceManager.GetString("AboutView_Fluent_Ribbon", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AboutView_EvdeliaStrikeRisk() As String
            Get
                Return ResourceManager.GetString("AboutView_EvdeliaStrikeRisk", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AboutView_License() As String
            Get
                Return ResourceManager.GetString("AboutView_License", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AboutView_LicensePrompt() As String
            Get
                Return ResourceManager.GetString("AboutView_LicensePrompt", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AboutView_Microsoft() As String
            Get
                Return ResourceManager.GetString("AboutView_Microsoft", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AboutView_OK() As String
            Get
                Return ResourceManager.GetString("AboutView_OK", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AboutView_Prism() As String
            Get
                Return ResourceManager.GetString("AboutView_Prism", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AboutView_Standard() As String
            Get
                Return ResourceManager.GetString("AboutView_Standard", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AboutView_Title() As String
            Get
                Return ResourceManager.GetString("AboutView_Title", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AboutView_Undo() As String
            Get
                Return ResourceManager.GetString("AboutView_Undo", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AboutView_Version() As String
            Get
                Return ResourceManager.GetString("AboutView_Version", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AboutView_VersionHistory() As String
            Get
                Return ResourceManager.GetString("AboutView_VersionHistory", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AboutView_Warning() As String
            Get
                Return ResourceManager.GetString("AboutView_Warning", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property AboutView_WPF_Toolkit() As String
            Get
                Return ResourceManager.GetString("AboutView_WPF_Toolkit", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Apply() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Apply", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_c() As String
            Get
                Return ResourceManager.GetString("CalculatorView_c", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Close() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Close", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_ct() As String
            Get
                Return ResourceManager.GetString("CalculatorView_ct", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Definition_0() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Definition_0", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Definition_1() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Definition_1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Definition_2() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Definition_2", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Definition_3() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Definition_3", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Definition_4() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Definition_4", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Definition_5() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Definition_5", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Definition_6() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Definition_6", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Definition_7() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Definition_7", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Definition_8() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Definition_8", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Equation_0() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Equation_0", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Equation_1() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Equation_1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Equation_2() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Equation_2", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Equation_3() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Equation_3", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Lf1() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Lf1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Lf2() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Lf2", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Lf3() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Lf3", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Lo1() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Lo1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Lo2() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Lo2", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_LossDefinition() As String
            Get
                Return ResourceManager.GetString("CalculatorView_LossDefinition", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_LossDescription() As String
            Get
                Return ResourceManager.GetString("CalculatorView_LossDescription", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_LossDescription_0() As String
            Get
                Return ResourceManager.GetString("CalculatorView_LossDescription_0", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_LossDescription_1() As String
            Get
                Return ResourceManager.GetString("CalculatorView_LossDescription_1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_LossDescription_2() As String
            Get
                Return ResourceManager.GetString("CalculatorView_LossDescription_2", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_LossDescription_3() As String
            Get
                Return ResourceManager.GetString("CalculatorView_LossDescription_3", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_LossDescription_4() As String
            Get
                Return ResourceManager.GetString("CalculatorView_LossDescription_4", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_LossDescription_5() As String
            Get
                Return ResourceManager.GetString("CalculatorView_LossDescription_5", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_LossEquation() As String
            Get
                Return ResourceManager.GetString("CalculatorView_LossEquation", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Lt1() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Lt1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_LX() As String
            Get
                Return ResourceManager.GetString("CalculatorView_LX", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_np() As String
            Get
                Return ResourceManager.GetString("CalculatorView_np", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_nt() As String
            Get
                Return ResourceManager.GetString("CalculatorView_nt", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_Reset() As String
            Get
                Return ResourceManager.GetString("CalculatorView_Reset", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_t() As String
            Get
                Return ResourceManager.GetString("CalculatorView_t", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CalculatorView_tp() As String
            Get
                Return ResourceManager.GetString("CalculatorView_tp", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CaseListView_Case() As String
            Get
                Return ResourceManager.GetString("CaseListView_Case", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CaseView_Environment() As String
            Get
                Return ResourceManager.GetString("CaseView_Environment", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CaseView_Financial() As String
            Get
                Return ResourceManager.GetString("CaseView_Financial", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CaseView_General() As String
            Get
                Return ResourceManager.GetString("CaseView_General", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CaseView_Lines() As String
            Get
                Return ResourceManager.GetString("CaseView_Lines", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CaseView_Protection() As String
            Get
                Return ResourceManager.GetString("CaseView_Protection", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CaseView_Structures() As String
            Get
                Return ResourceManager.GetString("CaseView_Structures", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CaseView_Zones() As String
            Get
                Return ResourceManager.GetString("CaseView_Zones", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CoreViewModel_ErrorOpeningCaption() As String
            Get
                Return ResourceManager.GetString("CoreViewModel_ErrorOpeningCaption", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CoreViewModel_ErrorOpeningMessage() As String
            Get
                Return ResourceManager.GetString("CoreViewModel_ErrorOpeningMessage", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CoreViewModel_FileNotFoundCaption() As String
            Get
                Return ResourceManager.GetString("CoreViewModel_FileNotFoundCaption", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CoreViewModel_FileNotFoundMessage() As String
            Get
                Return ResourceManager.GetString("CoreViewModel_FileNotFoundMessage", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property CoreViewModel_Project() As String
            Get
                Return ResourceManager.GetString("CoreViewModel_Project", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property DetailsViewModel_Line() As String
            Get
                Return ResourceManager.GetString("DetailsViewModel_Line", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property DetailsViewModel_PropertyName() As String
            Get
                Return ResourceManager.GetString("DetailsViewModel_PropertyName", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property DetailsViewModel_Risk() As String
            Get
                Return ResourceManager.GetString("DetailsViewModel_Risk", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property DetailsViewModel_Total() As String
            Get
                Return ResourceManager.GetString("DetailsViewModel_Total", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property DetailsViewModel_Zone() As String
            Get
                Return ResourceManager.GetString("DetailsViewModel_Zone", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EnvironmentView_Cdb() As String
            Get
                Return ResourceManager.GetString("EnvironmentView_Cdb", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EnvironmentView_Ce() As String
            Get
                Return ResourceManager.GetString("EnvironmentView_Ce", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EnvironmentView_FlashDensity() As String
            Get
                Return ResourceManager.GetString("EnvironmentView_FlashDensity", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EnvironmentView_Location() As String
            Get
                Return ResourceManager.GetString("EnvironmentView_Location", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EnvironmentView_Ng() As String
            Get
                Return ResourceManager.GetString("EnvironmentView_Ng", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EnvironmentView_ServiceLineDensity() As String
            Get
                Return ResourceManager.GetString("EnvironmentView_ServiceLineDensity", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EnvironmentView_SoilResistivity() As String
            Get
                Return ResourceManager.GetString("EnvironmentView_SoilResistivity", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property EnvironmentView_SoilResistivity_ToolTip() As String
            Get
                Return ResourceManager.GetString("EnvironmentView_SoilResistivity_ToolTip", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FinancialView_AmortizationRate() As String
            Get
                Return ResourceManager.GetString("FinancialView_AmortizationRate", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FinancialView_AnnualCostOfProtection() As String
            Get
                Return ResourceManager.GetString("FinancialView_AnnualCostOfProtection", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FinancialView_AnnualSaving() As String
            Get
                Return ResourceManager.GetString("FinancialView_AnnualSaving", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FinancialView_CostOfLoss() As String
            Get
                Return ResourceManager.GetString("FinancialView_CostOfLoss", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FinancialView_CostOfProtection() As String
            Get
                Return ResourceManager.GetString("FinancialView_CostOfProtection", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FinancialView_CostOfResidualLoss() As String
            Get
                Return ResourceManager.GetString("FinancialView_CostOfResidualLoss", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FinancialView_InterestRate() As String
            Get
                Return ResourceManager.GetString("FinancialView_InterestRate", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FinancialView_LinkToUnprotectedCase() As String
            Get
                Return ResourceManager.GetString("FinancialView_LinkToUnprotectedCase", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property FinancialView_MaintenanceRate() As String
            Get
                Return ResourceManager.GetString("FinancialView_MaintenanceRate", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property GeneralView_CaseName() As String
            Get
                Return ResourceManager.GetString("GeneralView_CaseName", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property GeneralView_CaseNotes() As String
            Get
                Return ResourceManager.GetString("GeneralView_CaseNotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property GeneralView_CaseTitle() As String
            Get
                Return ResourceManager.GetString("GeneralView_CaseTitle", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property GeneralView_Created() As String
            Get
                Return ResourceManager.GetString("GeneralView_Created", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property GeneralView_Modified() As String
            Get
                Return ResourceManager.GetString("GeneralView_Modified", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property GeneralView_RiskOfLossOfCulturalHeritage() As String
            Get
                Return ResourceManager.GetString("GeneralView_RiskOfLossOfCulturalHeritage", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property GeneralView_RiskOfLossOfEconomicValue() As String
            Get
                Return ResourceManager.GetString("GeneralView_RiskOfLossOfEconomicValue", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property GeneralView_RiskOfLossOfHumanLife() As String
            Get
                Return ResourceManager.GetString("GeneralView_RiskOfLossOfHumanLife", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property GeneralView_RiskOfLossOfServiceToThePublic() As String
            Get
                Return ResourceManager.GetString("GeneralView_RiskOfLossOfServiceToThePublic", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property GeneralView_RisksToBeConsidered() As String
            Get
                Return ResourceManager.GetString("GeneralView_RisksToBeConsidered", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property GeneralView_Standard() As String
            Get
                Return ResourceManager.GetString("GeneralView_Standard", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property HomeView_OpenOtherProjects() As String
            Get
                Return ResourceManager.GetString("HomeView_OpenOtherProjects", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property HomeView_StrikeRisk() As String
            Get
                Return ResourceManager.GetString("HomeView_StrikeRisk", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoView_Add_a_calculation_reference() As String
            Get
                Return ResourceManager.GetString("InfoView_Add_a_calculation_reference", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoView_Add_a_name() As String
            Get
                Return ResourceManager.GetString("InfoView_Add_a_name", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoView_Add_a_reference() As String
            Get
                Return ResourceManager.GetString("InfoView_Add_a_reference", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoView_Add_an_address() As String
            Get
                Return ResourceManager.GetString("InfoView_Add_an_address", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoView_Add_an_author() As String
            Get
                Return ResourceManager.GetString("InfoView_Add_an_author", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoView_Add_calculation_notes() As String
            Get
                Return ResourceManager.GetString("InfoView_Add_calculation_notes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoView_Add_client_details() As String
            Get
                Return ResourceManager.GetString("InfoView_Add_client_details", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoView_CalculationNotes() As String
            Get
                Return ResourceManager.GetString("InfoView_CalculationNotes", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoView_CalculationReference() As String
            Get
                Return ResourceManager.GetString("InfoView_CalculationReference", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoView_Created() As String
            Get
                Return ResourceManager.GetString("InfoView_Created", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoView_Modified() As String
            Get
                Return ResourceManager.GetString("InfoView_Modified", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoView_Not_saved_yet() As String
            Get
                Return ResourceManager.GetString("InfoView_Not_saved_yet", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoView_ProjectAddress() As String
            Get
                Return ResourceManager.GetString("InfoView_ProjectAddress", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoView_ProjectAuthor() As String
            Get
                Return ResourceManager.GetString("InfoView_ProjectAuthor", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoView_ProjectClient() As String
            Get
                Return ResourceManager.GetString("InfoView_ProjectClient", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoView_ProjectName() As String
            Get
                Return ResourceManager.GetString("InfoView_ProjectName", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoView_ProjectReference() As String
            Get
                Return ResourceManager.GetString("InfoView_ProjectReference", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoView_Size() As String
            Get
                Return ResourceManager.GetString("InfoView_Size", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property InfoViewModel_NotSavedYet() As String
            Get
                Return ResourceManager.GetString("InfoViewModel_NotSavedYet", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineSectionView_Ca() As String
            Get
                Return ResourceManager.GetString("LineSectionView_Ca", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineSectionView_Ct() As String
            Get
                Return ResourceManager.GetString("LineSectionView_Ct", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineSectionView_HeightOfLine() As String
            Get
                Return ResourceManager.GetString("LineSectionView_HeightOfLine", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineSectionView_LengthOfLine() As String
            Get
                Return ResourceManager.GetString("LineSectionView_LengthOfLine", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineSectionView_LengthOfLine_ToolTip() As String
            Get
                Return ResourceManager.GetString("LineSectionView_LengthOfLine_ToolTip", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineSectionView_PresenceOfHVLVTransformer() As String
            Get
                Return ResourceManager.GetString("LineSectionView_PresenceOfHVLVTransformer", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineSectionView_SectionIdentification() As String
            Get
                Return ResourceManager.GetString("LineSectionView_SectionIdentification", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineSectionView_TypeOfServiceToTheStructure() As String
            Get
                Return ResourceManager.GetString("LineSectionView_TypeOfServiceToTheStructure", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineSectionViewModel_Section() As String
            Get
                Return ResourceManager.GetString("LineSectionViewModel_Section", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LinesViewModel_L() As String
            Get
                Return ResourceManager.GetString("LinesViewModel_L", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_Cdc() As String
            Get
                Return ResourceManager.GetString("LineView_Cdc", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_CLD() As String
            Get
                Return ResourceManager.GetString("LineView_CLD", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_CLI() As String
            Get
                Return ResourceManager.GetString("LineView_CLI", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_ConnectedEquipmentWithstand() As String
            Get
                Return ResourceManager.GetString("LineView_ConnectedEquipmentWithstand", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_ConnectedRemoteStructure() As String
            Get
                Return ResourceManager.GetString("LineView_ConnectedRemoteStructure", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_ConnectedRemoteStructureToolTip() As String
            Get
                Return ResourceManager.GetString("LineView_ConnectedRemoteStructureToolTip", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_CoordinatedSPDSet() As String
            Get
                Return ResourceManager.GetString("LineView_CoordinatedSPDSet", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_CostOfProtection() As String
            Get
                Return ResourceManager.GetString("LineView_CostOfProtection", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_IncomingLineShielding() As String
            Get
                Return ResourceManager.GetString("LineView_IncomingLineShielding", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_IncomingLineType() As String
            Get
                Return ResourceManager.GetString("LineView_IncomingLineType", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_InternalWiringType() As String
            Get
                Return ResourceManager.GetString("LineView_InternalWiringType", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_KS3() As String
            Get
                Return ResourceManager.GetString("LineView_KS3", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_LineIdentification() As String
            Get
                Return ResourceManager.GetString("LineView_LineIdentification", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_LocationRelativeToSurroundings() As String
            Get
                Return ResourceManager.GetString("LineView_LocationRelativeToSurroundings", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_None() As String
            Get
                Return ResourceManager.GetString("LineView_None", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_PLD() As String
            Get
                Return ResourceManager.GetString("LineView_PLD", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_PLI() As String
            Get
                Return ResourceManager.GetString("LineView_PLI", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_PSPDc() As String
            Get
                Return ResourceManager.GetString("LineView_PSPDc", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_PSPDe() As String
            Get
                Return ResourceManager.GetString("LineView_PSPDe", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_ServiceEntranceSPD() As String
            Get
                Return ResourceManager.GetString("LineView_ServiceEntranceSPD", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_ShieldingGroundingAndIsolation() As String
            Get
                Return ResourceManager.GetString("LineView_ShieldingGroundingAndIsolation", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineView_UW() As String
            Get
                Return ResourceManager.GetString("LineView_UW", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineViewModel_Line() As String
            Get
                Return ResourceManager.GetString("LineViewModel_Line", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property LineViewModel_LS() As String
            Get
                Return ResourceManager.GetString("LineViewModel_LS", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property MeshCalculatorView_Apply() As String
            Get
                Return ResourceManager.GetString("MeshCalculatorView_Apply", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property MeshCalculatorView_MeshWidth() As String
            Get
                Return ResourceManager.GetString("MeshCalculatorView_MeshWidth", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ModelFactory_L1() As String
            Get
                Return ResourceManager.GetString("ModelFactory_L1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ModelFactory_LS1() As String
            Get
                Return ResourceManager.GetString("ModelFactory_LS1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ModelFactory_OriginalCase() As String
            Get
                Return ResourceManager.GetString("ModelFactory_OriginalCase", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ModelFactory_PrimaryStructure() As String
            Get
                Return ResourceManager.GetString("ModelFactory_PrimaryStructure", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ModelFactory_Z1() As String
            Get
                Return ResourceManager.GetString("ModelFactory_Z1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property NewView_New() As String
            Get
                Return ResourceManager.GetString("NewView_New", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OpenFileDialogFilter() As String
            Get
                Return ResourceManager.GetString("OpenFileDialogFilter", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OpenFileDialogTitle() As String
            Get
                Return ResourceManager.GetString("OpenFileDialogTitle", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OpenView_Open() As String
            Get
                Return ResourceManager.GetString("OpenView_Open", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OptionsView_Browse() As String
            Get
                Return ResourceManager.GetString("OptionsView_Browse", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OptionsView_Cancel() As String
            Get
                Return ResourceManager.GetString("OptionsView_Cancel", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OptionsView_General() As String
            Get
                Return ResourceManager.GetString("OptionsView_General", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OptionsView_GeneralOptions() As String
            Get
                Return ResourceManager.GetString("OptionsView_GeneralOptions", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OptionsView_LargeLogoFile() As String
            Get
                Return ResourceManager.GetString("OptionsView_LargeLogoFile", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OptionsView_LogoFile() As String
            Get
                Return ResourceManager.GetString("OptionsView_LogoFile", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OptionsView_NetworkLicenseSettings() As String
            Get
                Return ResourceManager.GetString("OptionsView_NetworkLicenseSettings", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OptionsView_OK() As String
            Get
                Return ResourceManager.GetString("OptionsView_OK", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OptionsView_ReportOptions() As String
            Get
                Return ResourceManager.GetString("OptionsView_ReportOptions", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OptionsViewModel_BrowseLogoFilter() As String
            Get
                Return ResourceManager.GetString("OptionsViewModel_BrowseLogoFilter", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property OptionsViewModel_BrowseLogoTitle() As String
            Get
                Return ResourceManager.GetString("OptionsViewModel_BrowseLogoTitle", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProjectViewModel_Case() As String
            Get
                Return ResourceManager.GetString("ProjectViewModel_Case", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProjectViewModel_Save() As String
            Get
                Return ResourceManager.GetString("ProjectViewModel_Save", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProjectViewModel_SaveChanges() As String
            Get
                Return ResourceManager.GetString("ProjectViewModel_SaveChanges", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionView_CostOfProtection() As String
            Get
                Return ResourceManager.GetString("ProtectionView_CostOfProtection", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionView_LightningProtectionSystem() As String
            Get
                Return ResourceManager.GetString("ProtectionView_LightningProtectionSystem", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionView_PB() As String
            Get
                Return ResourceManager.GetString("ProtectionView_PB", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionViewModel_RemoveSPDs() As String
            Get
                Return ResourceManager.GetString("ProtectionViewModel_RemoveSPDs", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionViewModel_StrikeRiskConfirmationRequest() As String
            Get
                Return ResourceManager.GetString("ProtectionViewModel_StrikeRiskConfirmationRequest", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_CostOfProtection() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_CostOfProtection", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_EffectiveSoilEquipotentialization() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_EffectiveSoilEquipotentialization", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_InsulationOfExposedConductor() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_InsulationOfExposedConductor", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_None() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_None", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_PA() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_PA", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_PA1() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_PA1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_PAb() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_PAb", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_PAc() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_PAc", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_PAd() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_PAd", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_PAe() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_PAe", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_PhysicalRestrictions() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_PhysicalRestrictions", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_PTA() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_PTA", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_PTA1() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_PTA1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_PTAb() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_PTAb", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_PTAc() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_PTAc", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_PTAd() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_PTAd", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_PTAe() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_PTAe", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_PTU() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_PTU", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_PTU1() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_PTU1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_PTUb() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_PTUb", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_PTUc() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_PTUc", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_PTUd() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_PTUd", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneView_WarningNotices() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneView_WarningNotices", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ProtectionZoneViewModel_Zone() As String
            Get
                Return ResourceManager.GetString("ProtectionZoneViewModel_Zone", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property RecentDocumentsView_RecentProjects() As String
            Get
                Return ResourceManager.GetString("RecentDocumentsView_RecentProjects", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property RecentDocumentsView_SampleProjects() As String
            Get
                Return ResourceManager.GetString("RecentDocumentsView_SampleProjects", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ReportErrorView_Oops() As String
            Get
                Return ResourceManager.GetString("ReportErrorView_Oops", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SaveFileDialogFilter() As String
            Get
                Return ResourceManager.GetString("SaveFileDialogFilter", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SaveFileDialogTitle() As String
            Get
                Return ResourceManager.GetString("SaveFileDialogTitle", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StrikeRisk_Options() As String
            Get
                Return ResourceManager.GetString("StrikeRisk_Options", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructuresView_EnterKS1Value() As String
            Get
                Return ResourceManager.GetString("StructuresView_EnterKS1Value", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructuresView_KS1() As String
            Get
                Return ResourceManager.GetString("StructuresView_KS1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructuresView_MeshCalculator() As String
            Get
                Return ResourceManager.GetString("StructuresView_MeshCalculator", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructuresView_PrimaryStructure() As String
            Get
                Return ResourceManager.GetString("StructuresView_PrimaryStructure", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructuresView_PrimaryStructureToolTip() As String
            Get
                Return ResourceManager.GetString("StructuresView_PrimaryStructureToolTip", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructuresView_ShieldAtStructureBoundary() As String
            Get
                Return ResourceManager.GetString("StructuresView_ShieldAtStructureBoundary", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructuresViewModel_S() As String
            Get
                Return ResourceManager.GetString("StructuresViewModel_S", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructureView_Cda() As String
            Get
                Return ResourceManager.GetString("StructureView_Cda", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructureView_CollectionArea() As String
            Get
                Return ResourceManager.GetString("StructureView_CollectionArea", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructureView_CollectionArea_ToolTip() As String
            Get
                Return ResourceManager.GetString("StructureView_CollectionArea_ToolTip", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructureView_CollectionAreaOfSurroundingGround() As String
            Get
                Return ResourceManager.GetString("StructureView_CollectionAreaOfSurroundingGround", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructureView_CollectionAreaOfSurroundingGround_250_ToolTip() As String
            Get
                Return ResourceManager.GetString("StructureView_CollectionAreaOfSurroundingGround_250_ToolTip", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructureView_CollectionAreaOfSurroundingGround_500_ToolTip() As String
            Get
                Return ResourceManager.GetString("StructureView_CollectionAreaOfSurroundingGround_500_ToolTip", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructureView_Diameter() As String
            Get
                Return ResourceManager.GetString("StructureView_Diameter", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructureView_Guidelines() As String
            Get
                Return ResourceManager.GetString("StructureView_Guidelines", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructureView_Height() As String
            Get
                Return ResourceManager.GetString("StructureView_Height", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructureView_HeightToEaves() As String
            Get
                Return ResourceManager.GetString("StructureView_HeightToEaves", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructureView_HeightToRidge() As String
            Get
                Return ResourceManager.GetString("StructureView_HeightToRidge", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructureView_Length() As String
            Get
                Return ResourceManager.GetString("StructureView_Length", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructureView_LocationRelativeToSurroundings() As String
            Get
                Return ResourceManager.GetString("StructureView_LocationRelativeToSurroundings", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructureView_StructureIdentification() As String
            Get
                Return ResourceManager.GetString("StructureView_StructureIdentification", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructureView_StructureShape() As String
            Get
                Return ResourceManager.GetString("StructureView_StructureShape", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructureView_Width() As String
            Get
                Return ResourceManager.GetString("StructureView_Width", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property StructureViewModel_Structure() As String
            Get
                Return ResourceManager.GetString("StructureViewModel_Structure", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SummaryView_CalculatedRisk() As String
            Get
                Return ResourceManager.GetString("SummaryView_CalculatedRisk", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SummaryView_DirectStrikeRisk() As String
            Get
                Return ResourceManager.GetString("SummaryView_DirectStrikeRisk", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SummaryView_Equals() As String
            Get
                Return ResourceManager.GetString("SummaryView_Equals", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SummaryView_IndirecStrikeRisk() As String
            Get
                Return ResourceManager.GetString("SummaryView_IndirecStrikeRisk", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SummaryView_Plus() As String
            Get
                Return ResourceManager.GetString("SummaryView_Plus", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SummaryView_R1() As String
            Get
                Return ResourceManager.GetString("SummaryView_R1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SummaryView_R2() As String
            Get
                Return ResourceManager.GetString("SummaryView_R2", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SummaryView_R3() As String
            Get
                Return ResourceManager.GetString("SummaryView_R3", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SummaryView_R4() As String
            Get
                Return ResourceManager.GetString("SummaryView_R4", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SummaryView_RiskOfLossOfCulturalHeritage() As String
            Get
                Return ResourceManager.GetString("SummaryView_RiskOfLossOfCulturalHeritage", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SummaryView_RiskOfLossOfEconomicValue() As String
            Get
                Return ResourceManager.GetString("SummaryView_RiskOfLossOfEconomicValue", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SummaryView_RiskOfLossOfHumanLife() As String
            Get
                Return ResourceManager.GetString("SummaryView_RiskOfLossOfHumanLife", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SummaryView_RiskOfLossOfServiceToThePublic() As String
            Get
                Return ResourceManager.GetString("SummaryView_RiskOfLossOfServiceToThePublic", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property SummaryView_TolerableRisk() As String
            Get
                Return ResourceManager.GetString("SummaryView_TolerableRisk", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TemplatesView_SR_STANDARD_0_ScreenTip() As String
            Get
                Return ResourceManager.GetString("TemplatesView_SR_STANDARD_0_ScreenTip", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TemplatesView_SR_STANDARD_0_ScreenTip_Title() As String
            Get
                Return ResourceManager.GetString("TemplatesView_SR_STANDARD_0_ScreenTip_Title", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TemplatesView_SR_STANDARD_1_ScreenTip() As String
            Get
                Return ResourceManager.GetString("TemplatesView_SR_STANDARD_1_ScreenTip", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TemplatesView_SR_STANDARD_1_ScreenTip_Title() As String
            Get
                Return ResourceManager.GetString("TemplatesView_SR_STANDARD_1_ScreenTip_Title", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TemplatesView_SR_STANDARD_2_ScreenTip() As String
            Get
                Return ResourceManager.GetString("TemplatesView_SR_STANDARD_2_ScreenTip", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TemplatesView_SR_STANDARD_2_ScreenTip_Title() As String
            Get
                Return ResourceManager.GetString("TemplatesView_SR_STANDARD_2_ScreenTip_Title", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TemplatesView_SR_STANDARD_3_ScreenTip() As String
            Get
                Return ResourceManager.GetString("TemplatesView_SR_STANDARD_3_ScreenTip", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TemplatesView_SR_STANDARD_3_ScreenTip_Title() As String
            Get
                Return ResourceManager.GetString("TemplatesView_SR_STANDARD_3_ScreenTip_Title", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TemplatesView_SR_STANDARD_4_ScreenTip() As String
            Get
                Return ResourceManager.GetString("TemplatesView_SR_STANDARD_4_ScreenTip", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property TemplatesView_SR_STANDARD_4_ScreenTip_Title() As String
            Get
                Return ResourceManager.GetString("TemplatesView_SR_STANDARD_4_ScreenTip_Title", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneCostView_ca() As String
            Get
                Return ResourceManager.GetString("ZoneCostView_ca", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneCostView_cb() As String
            Get
                Return ResourceManager.GetString("ZoneCostView_cb", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneCostView_cc() As String
            Get
                Return ResourceManager.GetString("ZoneCostView_cc", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneCostView_CostOfAnimals() As String
            Get
                Return ResourceManager.GetString("ZoneCostView_CostOfAnimals", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneCostView_CostOfBuilding() As String
            Get
                Return ResourceManager.GetString("ZoneCostView_CostOfBuilding", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneCostView_CostOfContents() As String
            Get
                Return ResourceManager.GetString("ZoneCostView_CostOfContents", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneCostView_CostOfInternalSystems() As String
            Get
                Return ResourceManager.GetString("ZoneCostView_CostOfInternalSystems", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneCostView_cs() As String
            Get
                Return ResourceManager.GetString("ZoneCostView_cs", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneCostView_ct() As String
            Get
                Return ResourceManager.GetString("ZoneCostView_ct", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneCostView_TotalValue() As String
            Get
                Return ResourceManager.GetString("ZoneCostView_TotalValue", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_Apply() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_Apply", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_Calculator() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_Calculator", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_DaysPerWeek() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_DaysPerWeek", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_DueToFireOrPhysicalDamage() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_DueToFireOrPhysicalDamage", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_DueToOvervoltage() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_DueToOvervoltage", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_DueToSpecialHazard() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_DueToSpecialHazard", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_DueToStepAndTouchVoltage() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_DueToStepAndTouchVoltage", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_HoursOfPresencePerYear() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_HoursOfPresencePerYear", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_HoursPerDay() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_HoursPerDay", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_hZ1() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_hZ1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_Lf1() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_Lf1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_Lo1() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_Lo1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_Lt1() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_Lt1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_nt() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_nt", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_NumberOfPersonsInTheZone() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_NumberOfPersonsInTheZone", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_nz() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_nz", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_TotalNumberOfPersonsInTheStructure() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_TotalNumberOfPersonsInTheStructure", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_tz() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_tz", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL1View_WeeksPerYear() As String
            Get
                Return ResourceManager.GetString("ZoneL1View_WeeksPerYear", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL2View_DueToFireOrPhysicalDamage() As String
            Get
                Return ResourceManager.GetString("ZoneL2View_DueToFireOrPhysicalDamage", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL2View_DueToOvervoltage() As String
            Get
                Return ResourceManager.GetString("ZoneL2View_DueToOvervoltage", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL2View_Lf2() As String
            Get
                Return ResourceManager.GetString("ZoneL2View_Lf2", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL2View_Lo2() As String
            Get
                Return ResourceManager.GetString("ZoneL2View_Lo2", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL2View_nt() As String
            Get
                Return ResourceManager.GetString("ZoneL2View_nt", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL2View_nz() As String
            Get
                Return ResourceManager.GetString("ZoneL2View_nz", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL2View_SingleZoneText() As String
            Get
                Return ResourceManager.GetString("ZoneL2View_SingleZoneText", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL2View_TotalUsersServedByTheStructure() As String
            Get
                Return ResourceManager.GetString("ZoneL2View_TotalUsersServedByTheStructure", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL2View_TreatStructureAsASingleZone() As String
            Get
                Return ResourceManager.GetString("ZoneL2View_TreatStructureAsASingleZone", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL2View_UsersServedByTheZone() As String
            Get
                Return ResourceManager.GetString("ZoneL2View_UsersServedByTheZone", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL3View_ct() As String
            Get
                Return ResourceManager.GetString("ZoneL3View_ct", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL3View_cz() As String
            Get
                Return ResourceManager.GetString("ZoneL3View_cz", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL3View_DueToFireOrPhysicalDamage() As String
            Get
                Return ResourceManager.GetString("ZoneL3View_DueToFireOrPhysicalDamage", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL3View_Lf3() As String
            Get
                Return ResourceManager.GetString("ZoneL3View_Lf3", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL3View_SingleZoneText() As String
            Get
                Return ResourceManager.GetString("ZoneL3View_SingleZoneText", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL3View_TotalValueOfBuildingAndContent() As String
            Get
                Return ResourceManager.GetString("ZoneL3View_TotalValueOfBuildingAndContent", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL3View_TreatStructureAsASingleZone() As String
            Get
                Return ResourceManager.GetString("ZoneL3View_TreatStructureAsASingleZone", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL3View_ValueOfHeritageInTheZone() As String
            Get
                Return ResourceManager.GetString("ZoneL3View_ValueOfHeritageInTheZone", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL4View_DueToFireOrPhysicalDamage() As String
            Get
                Return ResourceManager.GetString("ZoneL4View_DueToFireOrPhysicalDamage", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL4View_DueToOvervoltage() As String
            Get
                Return ResourceManager.GetString("ZoneL4View_DueToOvervoltage", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL4View_DueToSpecialHazard() As String
            Get
                Return ResourceManager.GetString("ZoneL4View_DueToSpecialHazard", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL4View_DueToStepAndTouchVoltage() As String
            Get
                Return ResourceManager.GetString("ZoneL4View_DueToStepAndTouchVoltage", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL4View_hZ4() As String
            Get
                Return ResourceManager.GetString("ZoneL4View_hZ4", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL4View_Lf4() As String
            Get
                Return ResourceManager.GetString("ZoneL4View_Lf4", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL4View_Lo4() As String
            Get
                Return ResourceManager.GetString("ZoneL4View_Lo4", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneL4View_Lt4() As String
            Get
                Return ResourceManager.GetString("ZoneL4View_Lt4", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZonesViewModel_Z() As String
            Get
                Return ResourceManager.GetString("ZonesViewModel_Z", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneView_CostOfProtection() As String
            Get
                Return ResourceManager.GetString("ZoneView_CostOfProtection", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneView_FireProtectionSystem() As String
            Get
                Return ResourceManager.GetString("ZoneView_FireProtectionSystem", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneView_KS2() As String
            Get
                Return ResourceManager.GetString("ZoneView_KS2", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneView_L1() As String
            Get
                Return ResourceManager.GetString("ZoneView_L1", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneView_L2() As String
            Get
                Return ResourceManager.GetString("ZoneView_L2", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneView_L3() As String
            Get
                Return ResourceManager.GetString("ZoneView_L3", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneView_L4() As String
            Get
                Return ResourceManager.GetString("ZoneView_L4", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneView_MeshCalculator() As String
            Get
                Return ResourceManager.GetString("ZoneView_MeshCalculator", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneView_ra() As String
            Get
                Return ResourceManager.GetString("ZoneView_ra", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneView_rf() As String
            Get
                Return ResourceManager.GetString("ZoneView_rf", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneView_RiskOfFireOrPhysicalDamage() As String
            Get
                Return ResourceManager.GetString("ZoneView_RiskOfFireOrPhysicalDamage", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneView_rp() As String
            Get
                Return ResourceManager.GetString("ZoneView_rp", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneView_ru() As String
            Get
                Return ResourceManager.GetString("ZoneView_ru", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneView_ShieldAtZoneBoundary() As String
            Get
                Return ResourceManager.GetString("ZoneView_ShieldAtZoneBoundary", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneView_TypeOfSoilOrFloor() As String
            Get
                Return ResourceManager.GetString("ZoneView_TypeOfSoilOrFloor", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneView_ZoneIdentification() As String
            Get
                Return ResourceManager.GetString("ZoneView_ZoneIdentification", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneView_ZoneLocation() As String
            Get
                Return ResourceManager.GetString("ZoneView_ZoneLocation", resourceCulture)
            End Get
        End Property
        
        Public Shared ReadOnly Property ZoneViewModel_Zone() As String
            Get
                Return ResourceManager.GetString("ZoneViewModel_Zone", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
