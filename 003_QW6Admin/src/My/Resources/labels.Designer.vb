Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "18.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class labels

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("QW6Admin.labels", GetType(labels).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property AuditLogsTooltip() As String
            Get
                Return ResourceManager.GetString("AuditLogsTooltip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AutomaticScriptUpdateDialogMessage() As String
            Get
                Return ResourceManager.GetString("AutomaticScriptUpdateDialogMessage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AutomaticScriptUpdateDialogTitle() As String
            Get
                Return ResourceManager.GetString("AutomaticScriptUpdateDialogTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CloneAppToolTip() As String
            Get
                Return ResourceManager.GetString("CloneAppToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConfirmDeleteApplicationDataMessage() As String
            Get
                Return ResourceManager.GetString("ConfirmDeleteApplicationDataMessage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConfirmDeleteApplicationMessage() As String
            Get
                Return ResourceManager.GetString("ConfirmDeleteApplicationMessage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConfirmSaveUpgradeMessage() As String
            Get
                Return ResourceManager.GetString("ConfirmSaveUpgradeMessage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DeleteApplicationMessage() As String
            Get
                Return ResourceManager.GetString("DeleteApplicationMessage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DeleteApplicationOption1() As String
            Get
                Return ResourceManager.GetString("DeleteApplicationOption1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DeleteApplicationOption2() As String
            Get
                Return ResourceManager.GetString("DeleteApplicationOption2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DeleteApplicationOption3() As String
            Get
                Return ResourceManager.GetString("DeleteApplicationOption3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DirectoryFileToolTip() As String
            Get
                Return ResourceManager.GetString("DirectoryFileToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EditGlobalScriptToolTip() As String
            Get
                Return ResourceManager.GetString("EditGlobalScriptToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ExistingFileNameSaveApplicationDialog() As String
            Get
                Return ResourceManager.GetString("ExistingFileNameSaveApplicationDialog", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldAnnotationDescription() As String
            Get
                Return ResourceManager.GetString("FieldAnnotationDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldAnnotationDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldAnnotationDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldAverageCountDescription() As String
            Get
                Return ResourceManager.GetString("FieldAverageCountDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldAvgCountDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldAvgCountDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldCalculationDescription() As String
            Get
                Return ResourceManager.GetString("FieldCalculationDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldCalculationDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldCalculationDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldCategoryDescription() As String
            Get
                Return ResourceManager.GetString("FieldCategoryDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldCategoryDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldCategoryDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldCompDataDescription() As String
            Get
                Return ResourceManager.GetString("FieldCompDataDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldCompDataDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldCompDataDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldCrossReferenceDescription() As String
            Get
                Return ResourceManager.GetString("FieldCrossReferenceDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldCrossReferenceDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldCrossReferenceDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldDecimalsDescription() As String
            Get
                Return ResourceManager.GetString("FieldDecimalsDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldDecimalsDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldDecimalsDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldDisplayLengthDescription() As String
            Get
                Return ResourceManager.GetString("FieldDisplayLengthDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldDisplayLengthDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldDisplayLengthDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldHelpFileDescription() As String
            Get
                Return ResourceManager.GetString("FieldHelpFileDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldHelpFileDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldHelpFileDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldInputFileDescription() As String
            Get
                Return ResourceManager.GetString("FieldInputFileDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldInputFileDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldInputFileDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldLengthDescription() As String
            Get
                Return ResourceManager.GetString("FieldLengthDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldLengthDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldLengthDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldLimitMethodDescription() As String
            Get
                Return ResourceManager.GetString("FieldLimitMethodDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldLimitMethodDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldLimitMethodDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldLockVarDescription() As String
            Get
                Return ResourceManager.GetString("FieldLockVarDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldLockVarDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldLockVarDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldLookupFieldDescription() As String
            Get
                Return ResourceManager.GetString("FieldLookupFieldDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldLookupFieldDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldLookupFieldDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldLowerControlDescription() As String
            Get
                Return ResourceManager.GetString("FieldLowerControlDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldLowerControlDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldLowerControlDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldLowerSpecDescription() As String
            Get
                Return ResourceManager.GetString("FieldLowerSpecDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldLowerSpecDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldLowerSpecDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldLowerWarningDescription() As String
            Get
                Return ResourceManager.GetString("FieldLowerWarningDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldLowerWarningDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldLowerWarningDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldMaximumValueDescription() As String
            Get
                Return ResourceManager.GetString("FieldMaximumValueDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldMaxValueDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldMaxValueDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldMinimumValueDescription() As String
            Get
                Return ResourceManager.GetString("FieldMinimumValueDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldMinValueDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldMinValueDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldNameDescription() As String
            Get
                Return ResourceManager.GetString("FieldNameDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldNameDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldNameDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldOutputFileDescription() As String
            Get
                Return ResourceManager.GetString("FieldOutputFileDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldOutputFileDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldOutputFileDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldPopupFileDescription() As String
            Get
                Return ResourceManager.GetString("FieldPopupFileDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldPopupFileDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldPopupFileDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldPopupKeyDescription() As String
            Get
                Return ResourceManager.GetString("FieldPopupKeyDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldPopupKeyDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldPopupKeyDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldPropertiesDescription() As String
            Get
                Return ResourceManager.GetString("FieldPropertiesDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldPropertiesDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldPropertiesDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldProtectedDescription() As String
            Get
                Return ResourceManager.GetString("FieldProtectedDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldProtectedDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldProtectedDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldRangeFieldDescription() As String
            Get
                Return ResourceManager.GetString("FieldRangeFieldDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldRangeFieldDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldRangeFieldDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldReportTypeDescription() As String
            Get
                Return ResourceManager.GetString("FieldReportTypeDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldReportTypeDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldReportTypeDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldRequiredDescription() As String
            Get
                Return ResourceManager.GetString("FieldRequiredDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldRequiredDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldRequiredDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldRulesDescription() As String
            Get
                Return ResourceManager.GetString("FieldRulesDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldRulesDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldRulesDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldSampleDescription() As String
            Get
                Return ResourceManager.GetString("FieldSampleDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldSampleDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldSampleDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldTargetDescription() As String
            Get
                Return ResourceManager.GetString("FieldTargetDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldTargetDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldTargetDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldTargetMethodDescription() As String
            Get
                Return ResourceManager.GetString("FieldTargetMethodDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldTargetMethodDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldTargetMethodDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldTypeDescription() As String
            Get
                Return ResourceManager.GetString("FieldTypeDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldTypeDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldTypeDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldUnitsDescription() As String
            Get
                Return ResourceManager.GetString("FieldUnitsDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldUnitsDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldUnitsDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldUpperCaseDescription() As String
            Get
                Return ResourceManager.GetString("FieldUpperCaseDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldUpperCaseDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldUpperCaseDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldUpperControlDescription() As String
            Get
                Return ResourceManager.GetString("FieldUpperControlDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldUpperControlDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldUpperControlDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldUpperSpecDescription() As String
            Get
                Return ResourceManager.GetString("FieldUpperSpecDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldUpperSpecDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldUpperSpecDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldUpperWarningDescription() As String
            Get
                Return ResourceManager.GetString("FieldUpperWarningDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldUpperWarningDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldUpperWarningDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldVarNoDescription() As String
            Get
                Return ResourceManager.GetString("FieldVarNoDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldVarNoDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldVarNoDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldXAxis2DisplayName() As String
            Get
                Return ResourceManager.GetString("FieldXAxis2DisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldXAxisDescription() As String
            Get
                Return ResourceManager.GetString("FieldXAxisDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FieldXAxisDisplayName() As String
            Get
                Return ResourceManager.GetString("FieldXAxisDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ImportVariablesDialogCaption() As String
            Get
                Return ResourceManager.GetString("ImportVariablesDialogCaption", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ManagePopupsToolTip() As String
            Get
                Return ResourceManager.GetString("ManagePopupsToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ManageRulesToolTip() As String
            Get
                Return ResourceManager.GetString("ManageRulesToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ManageStatsToolTip() As String
            Get
                Return ResourceManager.GetString("ManageStatsToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ManageUnitsToolTip() As String
            Get
                Return ResourceManager.GetString("ManageUnitsToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MoveButtonText() As String
            Get
                Return ResourceManager.GetString("MoveButtonText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MoveDialogHeader() As String
            Get
                Return ResourceManager.GetString("MoveDialogHeader", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MoveDialogTitle() As String
            Get
                Return ResourceManager.GetString("MoveDialogTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NewAppToolTip() As String
            Get
                Return ResourceManager.GetString("NewAppToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OpenAppToolTip() As String
            Get
                Return ResourceManager.GetString("OpenAppToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QueryServerTooltip() As String
            Get
                Return ResourceManager.GetString("QueryServerTooltip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QW6Documenter() As String
            Get
                Return ResourceManager.GetString("QW6Documenter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWArchive() As String
            Get
                Return ResourceManager.GetString("QWArchive", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWArchiveToolTip() As String
            Get
                Return ResourceManager.GetString("QWArchiveToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWBackupToolTip() As String
            Get
                Return ResourceManager.GetString("QWBackupToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWBatchCheckToolTip() As String
            Get
                Return ResourceManager.GetString("QWBatchCheckToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWBatchMoveToolTip() As String
            Get
                Return ResourceManager.GetString("QWBatchMoveToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWCheckToolTip() As String
            Get
                Return ResourceManager.GetString("QWCheckToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWDebugTooltip() As String
            Get
                Return ResourceManager.GetString("QWDebugTooltip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWFilePackToolTip() As String
            Get
                Return ResourceManager.GetString("QWFilePackToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWMergeToolTip() As String
            Get
                Return ResourceManager.GetString("QWMergeToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWRestore() As String
            Get
                Return ResourceManager.GetString("QWRestore", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWRestoreToolTip() As String
            Get
                Return ResourceManager.GetString("QWRestoreToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWRS232Admin() As String
            Get
                Return ResourceManager.GetString("QWRS232Admin", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWSchedulerToolTip() As String
            Get
                Return ResourceManager.GetString("QWSchedulerToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWSecurityAdmin() As String
            Get
                Return ResourceManager.GetString("QWSecurityAdmin", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWSpecManagerTooltip() As String
            Get
                Return ResourceManager.GetString("QWSpecManagerTooltip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWSqlWizardToolTip() As String
            Get
                Return ResourceManager.GetString("QWSqlWizardToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWSumStatToolTip() As String
            Get
                Return ResourceManager.GetString("QWSumStatToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWTestIOToolTip() As String
            Get
                Return ResourceManager.GetString("QWTestIOToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWUtilitiesToolTip() As String
            Get
                Return ResourceManager.GetString("QWUtilitiesToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWVersionToolTip() As String
            Get
                Return ResourceManager.GetString("QWVersionTooltip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property QWXLTOQWToolTip() As String
            Get
                Return ResourceManager.GetString("QWXLTOQWToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SaveAsButtonText() As String
            Get
                Return ResourceManager.GetString("SaveAsButtonText", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SaveAsDialogHeader() As String
            Get
                Return ResourceManager.GetString("SaveAsDialogHeader", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SaveAsDialogTitle() As String
            Get
                Return ResourceManager.GetString("SaveAsDialogTitle", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SaveAsDialogWarning() As String
            Get
                Return ResourceManager.GetString("SaveAsDialogWarning", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SaveAsWarning() As String
            Get
                Return ResourceManager.GetString("SaveAsWarning", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SaveQW5ApplicationToQW6DialogMessage() As String
            Get
                Return ResourceManager.GetString("SaveQW5ApplicationToQW6DialogMessage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SecuritUserNameDescription() As String
            Get
                Return ResourceManager.GetString("SecuritUserNameDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SecurityFullNameDescription() As String
            Get
                Return ResourceManager.GetString("SecurityFullNameDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SecurityFullNameDisplayName() As String
            Get
                Return ResourceManager.GetString("SecurityFullNameDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SecurityUserNameDisplayName() As String
            Get
                Return ResourceManager.GetString("SecurityUserNameDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SharedConfigToolTip() As String
            Get
                Return ResourceManager.GetString("SharedConfigToolTip", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ShowHelpPanelDescription() As String
            Get
                Return ResourceManager.GetString("ShowHelpPanelDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ShowHelpPanelDisplayName() As String
            Get
                Return ResourceManager.GetString("ShowHelpPanelDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ShowReferencesDescription() As String
            Get
                Return ResourceManager.GetString("ShowReferencesDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ShowReferencesDisplayName() As String
            Get
                Return ResourceManager.GetString("ShowReferencesDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StartFullScreenDescription() As String
            Get
                Return ResourceManager.GetString("StartFullScreenDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property StartFullScreenDisplayName() As String
            Get
                Return ResourceManager.GetString("StartFullScreenDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAnnotation1Description() As String
            Get
                Return ResourceManager.GetString("TemplateAnnotation1Description", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAnnotation1DisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateAnnotation1DisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAnnotation2Description() As String
            Get
                Return ResourceManager.GetString("TemplateAnnotation2Description", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAnnotation2DisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateAnnotation2DisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrDowntimeDescription() As String
            Get
                Return ResourceManager.GetString("TemplateAttrDowntimeDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrDowntimeDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateAttrDowntimeDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrFreqDescDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateAttrFreqDescDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrFreqTextDescription() As String
            Get
                Return ResourceManager.GetString("TemplateAttrFreqTextDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrIntervalDescDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateAttrIntervalDescDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrIntervalDescription() As String
            Get
                Return ResourceManager.GetString("TemplateAttrIntervalDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrIntervalDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateAttrIntervalDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrIntervalTextDescription() As String
            Get
                Return ResourceManager.GetString("TemplateAttrIntervalTextDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrIntervalTimeDescription() As String
            Get
                Return ResourceManager.GetString("TemplateAttrIntervalTimeDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrIntervalTimeDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateAttrIntervalTimeDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrNormalDescDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateAttrNormalDescDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrNormalDescription() As String
            Get
                Return ResourceManager.GetString("TemplateAttrNormalDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrNormalDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateAttrNormalDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrNormalTextDescription() As String
            Get
                Return ResourceManager.GetString("TemplateAttrNormalTextDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrUnitsDescDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateAttrUnitsDescDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrUnitsDescription() As String
            Get
                Return ResourceManager.GetString("TemplateAttrUnitsDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrUnitsDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateAttrUnitsDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrUnitsTextDescription() As String
            Get
                Return ResourceManager.GetString("TemplateAttrUnitsTextDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrWeightDescDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateAttrWeightDescDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrWeightDescription() As String
            Get
                Return ResourceManager.GetString("TemplateAttrWeightDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrWeightDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateAttrWeightDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAttrWeightTextDescription() As String
            Get
                Return ResourceManager.GetString("TemplateAttrWeightTextDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAutoNumberDescription() As String
            Get
                Return ResourceManager.GetString("TemplateAutoNumberDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateAutoNumberDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateAutoNumberDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateCellEditModeDescription() As String
            Get
                Return ResourceManager.GetString("TemplateCellEditModeDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateCellEditModeDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateCellEditModeDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateCommandTextDescription() As String
            Get
                Return ResourceManager.GetString("TemplateCommandTextDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateCommandTextDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateCommandTextDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateConnectionStringDescription() As String
            Get
                Return ResourceManager.GetString("TemplateConnectionStringDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateConnectionStringDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateConnectionStringDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateFileDescription() As String
            Get
                Return ResourceManager.GetString("TemplateFileDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateFileDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateFileDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateHelpFileDescription() As String
            Get
                Return ResourceManager.GetString("TemplateHelpFileDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateHelpFileDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateHelpFileDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateHistoryDescription() As String
            Get
                Return ResourceManager.GetString("TemplateHistoryDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateHistoryDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateHistoryDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateLimitMaxDescription() As String
            Get
                Return ResourceManager.GetString("TemplateLimitMaxDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateLimitMaxDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateLimitMaxDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateLimitMinDescription() As String
            Get
                Return ResourceManager.GetString("TemplateLimitMinDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateLimitMinDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateLimitMinDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateLimitPercentDescription() As String
            Get
                Return ResourceManager.GetString("TemplateLimitPercentDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateLimitPercentDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateLimitPercentDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateLockVarDescription() As String
            Get
                Return ResourceManager.GetString("TemplateLockVarDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateLockVarDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateLockVarDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateLogFileDescription() As String
            Get
                Return ResourceManager.GetString("TemplateLogFileDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateLogFileDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateLogFileDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplatePostProcess() As String
            Get
                Return ResourceManager.GetString("TemplatePostProcess", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplatePostProcessDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplatePostProcessDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplatePreProcessDescription() As String
            Get
                Return ResourceManager.GetString("TemplatePreProcessDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplatePreProcessDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplatePreProcessDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateRecalculateAlarmsOnEditDescription() As String
            Get
                Return ResourceManager.GetString("TemplateRecalculateAlarmsOnEditDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateRecalculateAlarmsOnEditDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateRecalculateAlarmsOnEditDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateRecordIdentifierVariableDescription() As String
            Get
                Return ResourceManager.GetString("TemplateRecordIdentifierVariableDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateRecordIdentifierVariableDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateRecordIdentifierVariableDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateScreensDescription() As String
            Get
                Return ResourceManager.GetString("TemplateScreensDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateScreensDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateScreensDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateSecurityFieldDescription() As String
            Get
                Return ResourceManager.GetString("TemplateSecurityFieldDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateSecurityFieldDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateSecurityFieldDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateSecurityLevelDescription() As String
            Get
                Return ResourceManager.GetString("TemplateSecurityLevelDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateSecurityLevelDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateSecurityLevelDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateTitleDescription() As String
            Get
                Return ResourceManager.GetString("TemplateTitleDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateTitleDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateTitleDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateVersionDescription() As String
            Get
                Return ResourceManager.GetString("TemplateVersionDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateVersionDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateVersionDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateXAxisDescription() As String
            Get
                Return ResourceManager.GetString("TemplateXAxisDescription", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TemplateXAxisDisplayName() As String
            Get
                Return ResourceManager.GetString("TemplateXAxisDisplayName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TransactionLogChangedMessage() As String
            Get
                Return ResourceManager.GetString("TransactionLogChangedMessage", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
