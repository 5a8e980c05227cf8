namespace QuataRo.Tariscope.WebAdministration.Resources {
    public partial class Resource {
        
        public static string Delete => ResourceManager.GetString("Delete", resourceCulture);
        
        public static string DeleteAbonent => ResourceManager.GetString("DeleteAbonent", resourceCulture);
        
        public static string DeleteAbonentError => ResourceManager.GetString("DeleteAbonentError", resourceCulture);
        
        public static string DeleteAddressMessage => ResourceManager.GetString("DeleteAddressMessage", resourceCulture);
        
        public static string DeleteAll => ResourceManager.GetString("DeleteAll", resourceCulture);
        
        public static string DeleteAllCDRMsg => ResourceManager.GetString("DeleteAllCDRMsg", resourceCulture);
        
        public static string DeleteApiUserMessage => ResourceManager.GetString("DeleteApiUserMessage", resourceCulture);
        
        public static string DeleteAuxIDMsg => ResourceManager.GetString("DeleteAuxIDMsg", resourceCulture);
        
        public static string DeleteByPartsMsg => ResourceManager.GetString("DeleteByPartsMsg", resourceCulture);
        
        public static string DeleteCDRMsg => ResourceManager.GetString("DeleteCDRMsg", resourceCulture);
        
        public static string DeleteCodeMsg => ResourceManager.GetString("DeleteCodeMsg", resourceCulture);
        
        public static string DeleteContactMsg => ResourceManager.GetString("DeleteContactMsg", resourceCulture);
        
        public static string DeleteCredit => ResourceManager.GetString("DeleteCredit", resourceCulture);
        
        public static string DeleteDamageMsg => ResourceManager.GetString("DeleteDamageMsg", resourceCulture);
        
        public static string DeleteDepartment => ResourceManager.GetString("DeleteDepartment", resourceCulture);
        
        public static string DeleteDNPlan => ResourceManager.GetString("DeleteDNPlan", resourceCulture);
        
        public static string DeleteDocMsg => ResourceManager.GetString("DeleteDocMsg", resourceCulture);
        
        public static string DeleteDocType => ResourceManager.GetString("DeleteDocType", resourceCulture);
        
        public static string DeleteDocTypeError => ResourceManager.GetString("DeleteDocTypeError", resourceCulture);
        
        public static string DeleteElement => ResourceManager.GetString("DeleteElement", resourceCulture);
        
        public static string DeleteExtension => ResourceManager.GetString("DeleteExtension", resourceCulture);
        
        public static string DeleteExtensionError => ResourceManager.GetString("DeleteExtensionError", resourceCulture);
        
        public static string DeleteFieldMsg => ResourceManager.GetString("DeleteFieldMsg", resourceCulture);
        
        public static string DeleteFilesAfterProcessing => ResourceManager.GetString("DeleteFilesAfterProcessing", resourceCulture);
        
        public static string DeleteGroupAsk => ResourceManager.GetString("DeleteGroupAsk", resourceCulture);
        
        public static string DeleteInvoiceInfo => ResourceManager.GetString("DeleteInvoiceInfo", resourceCulture);
        
        public static string DeleteInvoiceInfoSingle => ResourceManager.GetString("DeleteInvoiceInfoSingle", resourceCulture);
        
        public static string DeleteItemMsg => ResourceManager.GetString("DeleteItemMsg", resourceCulture);
        
        public static string DeleteMonthChargeMsg => ResourceManager.GetString("DeleteMonthChargeMsg", resourceCulture);
        
        public static string DeleteMultyAbonents1 => ResourceManager.GetString("DeleteMultyAbonents1", resourceCulture);
        
        public static string DeleteMultyAbonents2 => ResourceManager.GetString("DeleteMultyAbonents2", resourceCulture);
        
        public static string deleteNodeConfirm => ResourceManager.GetString("deleteNodeConfirm", resourceCulture);
        
        public static string DeleteNodeMsg => ResourceManager.GetString("DeleteNodeMsg", resourceCulture);
        
        public static string DeleteObserverMsg => ResourceManager.GetString("DeleteObserverMsg", resourceCulture);
        
        public static string deletePBXConfirm => ResourceManager.GetString("deletePBXConfirm", resourceCulture);
        
        public static string DeletePersonalCost => ResourceManager.GetString("DeletePersonalCost", resourceCulture);
        
        public static string DeletePersonalCostError => ResourceManager.GetString("DeletePersonalCostError", resourceCulture);
        
        public static string DeletePlanFromHistory => ResourceManager.GetString("DeletePlanFromHistory", resourceCulture);
        
        public static string DeletePrefixMsg => ResourceManager.GetString("DeletePrefixMsg", resourceCulture);
        
        public static string DeleteRestricitonClassMsg => ResourceManager.GetString("DeleteRestricitonClassMsg", resourceCulture);
        
        public static string DeleteRestricitonGroupMsg => ResourceManager.GetString("DeleteRestricitonGroupMsg", resourceCulture);
        
        public static string DeleteSelectedDestinations => ResourceManager.GetString("DeleteSelectedDestinations", resourceCulture);
        
        public static string DeleteService => ResourceManager.GetString("DeleteService", resourceCulture);
        
        public static string DeleteServiceError => ResourceManager.GetString("DeleteServiceError", resourceCulture);
        
        public static string DeleteSpaces => ResourceManager.GetString("DeleteSpaces", resourceCulture);
        
        public static string DeleteUserMsg => ResourceManager.GetString("DeleteUserMsg", resourceCulture);
        
        public static string DeleteWidgetError => ResourceManager.GetString("DeleteWidgetError", resourceCulture);
        
        public static string DeleteWidgetMsg => ResourceManager.GetString("DeleteWidgetMsg", resourceCulture);
        
        public static string DeleteWorkOrderMsg => ResourceManager.GetString("DeleteWorkOrderMsg", resourceCulture);
        
        public static string DeleteYourSelfMsg => ResourceManager.GetString("DeleteYourSelfMsg", resourceCulture);
        
        public static string DeliveryType => ResourceManager.GetString("DeliveryType", resourceCulture);
        
        public static string DeliveryType_ByMail => ResourceManager.GetString("DeliveryType_ByMail", resourceCulture);
        
        public static string DeliveryType_Courier => ResourceManager.GetString("DeliveryType_Courier", resourceCulture);
        
        public static string DeliveryType_Email => ResourceManager.GetString("DeliveryType_Email", resourceCulture);
        
        public static string DeliveryType_NotDefined => ResourceManager.GetString("DeliveryType_NotDefined", resourceCulture);
        
        public static string DeliveryType_SelfPickup => ResourceManager.GetString("DeliveryType_SelfPickup", resourceCulture);
        
        public static string Department => ResourceManager.GetString("Department", resourceCulture);
        
        public static string DepartmentDeleteError => ResourceManager.GetString("DepartmentDeleteError", resourceCulture);
        
        public static string DepartmentEditTitle => ResourceManager.GetString("DepartmentEditTitle", resourceCulture);
        
        public static string DepartmentID => ResourceManager.GetString("DepartmentID", resourceCulture);
        
        public static string DepartmentIDFind => ResourceManager.GetString("DepartmentIDFind", resourceCulture);
        
        public static string DepartmentIDPlaceholder => ResourceManager.GetString("DepartmentIDPlaceholder", resourceCulture);
        
        public static string DependentChain => ResourceManager.GetString("DependentChain", resourceCulture);
        
        public static string DependentChainFeedback => ResourceManager.GetString("DependentChainFeedback", resourceCulture);
        
        public static string Description => ResourceManager.GetString("Description", resourceCulture);
        
        public static string DescriptionEmptyMsg => ResourceManager.GetString("DescriptionEmptyMsg", resourceCulture);
        
        public static string DesktopCPU => ResourceManager.GetString("DesktopCPU", resourceCulture);
        
        public static string DestinationAuto => ResourceManager.GetString("DestinationAuto", resourceCulture);
        
        public static string DestinationCodes => ResourceManager.GetString("DestinationCodes", resourceCulture);
        
        public static string DestinationCodesAll => ResourceManager.GetString("DestinationCodesAll", resourceCulture);
        
        public static string DestinationCodesCopy => ResourceManager.GetString("DestinationCodesCopy", resourceCulture);
        
        public static string DestinationCodesIncoming => ResourceManager.GetString("DestinationCodesIncoming", resourceCulture);
        
        public static string DestinationCodesMultipleEdits => ResourceManager.GetString("DestinationCodesMultipleEdits", resourceCulture);
        
        public static string DestinationCodesMultipleEditsBrak => ResourceManager.GetString("DestinationCodesMultipleEditsBrak", resourceCulture);
        
        public static string DestinationCodesMultipleEditsBrakPlaceholder => ResourceManager.GetString("DestinationCodesMultipleEditsBrakPlaceholder", resourceCulture);
        
        public static string DestinationCodesMultipleEditsDigits => ResourceManager.GetString("DestinationCodesMultipleEditsDigits", resourceCulture);
        
        public static string DestinationCodesMultipleEditsForAll => ResourceManager.GetString("DestinationCodesMultipleEditsForAll", resourceCulture);
        
        public static string DestinationCodesMultipleEditsReplaceFirst => ResourceManager.GetString("DestinationCodesMultipleEditsReplaceFirst", resourceCulture);
        
        public static string DestinationCodesNew => ResourceManager.GetString("DestinationCodesNew", resourceCulture);
        
        public static string DestinationCodesOutgoing => ResourceManager.GetString("DestinationCodesOutgoing", resourceCulture);
        
        public static string DestinationCodesOwner => ResourceManager.GetString("DestinationCodesOwner", resourceCulture);
        
        public static string DestinationCodesTable => ResourceManager.GetString("DestinationCodesTable", resourceCulture);
        
        public static string DestinationCodesTableCallType => ResourceManager.GetString("DestinationCodesTableCallType", resourceCulture);
        
        public static string DestinationCodesTableCategory => ResourceManager.GetString("DestinationCodesTableCategory", resourceCulture);
        
        public static string DestinationCodesTableDistance => ResourceManager.GetString("DestinationCodesTableDistance", resourceCulture);
        
        public static string DestinationCodesTableLat => ResourceManager.GetString("DestinationCodesTableLat", resourceCulture);
        
        public static string DestinationCodesTableLatPlaceholder => ResourceManager.GetString("DestinationCodesTableLatPlaceholder", resourceCulture);
        
        public static string DestinationCodesTableLong => ResourceManager.GetString("DestinationCodesTableLong", resourceCulture);
        
        public static string DestinationCodesTableLongPlaceholder => ResourceManager.GetString("DestinationCodesTableLongPlaceholder", resourceCulture);
        
        public static string DestinationCodesTableRate => ResourceManager.GetString("DestinationCodesTableRate", resourceCulture);
        
        public static string DestinationCodesUpdateDistance => ResourceManager.GetString("DestinationCodesUpdateDistance", resourceCulture);
        
        public static string DestinationErrorMessage1 => ResourceManager.GetString("DestinationErrorMessage1", resourceCulture);
        
        public static string DestinationErrorMessage2 => ResourceManager.GetString("DestinationErrorMessage2", resourceCulture);
        
        public static string DestinationErrorMessage3 => ResourceManager.GetString("DestinationErrorMessage3", resourceCulture);
        
        public static string DestinationExtension => ResourceManager.GetString("DestinationExtension", resourceCulture);
        
        public static string DestinationExternalnumber => ResourceManager.GetString("DestinationExternalnumber", resourceCulture);
        
        public static string DestinationGroup => ResourceManager.GetString("DestinationGroup", resourceCulture);
        
        public static string DestinationList => ResourceManager.GetString("DestinationList", resourceCulture);
        
        public static string DestinationSubscriber => ResourceManager.GetString("DestinationSubscriber", resourceCulture);
        
        public static string Details => ResourceManager.GetString("Details", resourceCulture);
        
        public static string Deviation => ResourceManager.GetString("Deviation", resourceCulture);
        
        public static string DeviationThreshold => ResourceManager.GetString("DeviationThreshold", resourceCulture);
        
        public static string DeviceSelection => ResourceManager.GetString("DeviceSelection", resourceCulture);
        
        public static string DeviceWizard => ResourceManager.GetString("DeviceWizard", resourceCulture);
        
        public static string DeviceWizard_IndexDesc => ResourceManager.GetString("DeviceWizard_IndexDesc", resourceCulture);
        
        public static string DeviceWizard_IndexTitle => ResourceManager.GetString("DeviceWizard_IndexTitle", resourceCulture);
        
        public static string DeviceWizard_Step0Desc => ResourceManager.GetString("DeviceWizard_Step0Desc", resourceCulture);
        
        public static string DeviceWizard_Step0Title => ResourceManager.GetString("DeviceWizard_Step0Title", resourceCulture);
        
        public static string DeviceWizard_Step1Desc => ResourceManager.GetString("DeviceWizard_Step1Desc", resourceCulture);
        
        public static string DeviceWizard_Step2Desc => ResourceManager.GetString("DeviceWizard_Step2Desc", resourceCulture);
        
        public static string DeviceWizard_Step3Desc => ResourceManager.GetString("DeviceWizard_Step3Desc", resourceCulture);
        
        public static string DeviceWizard_Step3Title => ResourceManager.GetString("DeviceWizard_Step3Title", resourceCulture);
        
        public static string DeviceWizard_Step4Desc => ResourceManager.GetString("DeviceWizard_Step4Desc", resourceCulture);
        
        public static string DeviceWizard_Step5Desc => ResourceManager.GetString("DeviceWizard_Step5Desc", resourceCulture);
        
        public static string DeviceWizard_Step6Desc => ResourceManager.GetString("DeviceWizard_Step6Desc", resourceCulture);
        
        public static string DeviceWizard_Step7Desc => ResourceManager.GetString("DeviceWizard_Step7Desc", resourceCulture);
        
        public static string DeviceWizardcongratulation => ResourceManager.GetString("DeviceWizardcongratulation", resourceCulture);
        
        public static string DeviceWizardCriticalError => ResourceManager.GetString("DeviceWizardCriticalError", resourceCulture);
        
        public static string DeviceWizardSummaryOption0 => ResourceManager.GetString("DeviceWizardSummaryOption0", resourceCulture);
        
        public static string DeviceWizardSummaryOption1 => ResourceManager.GetString("DeviceWizardSummaryOption1", resourceCulture);
        
        public static string DeviceWizardSummaryOption2 => ResourceManager.GetString("DeviceWizardSummaryOption2", resourceCulture);
        
        public static string DeviceWizardSummaryOption3 => ResourceManager.GetString("DeviceWizardSummaryOption3", resourceCulture);
        
        public static string DeviceWizardSummaryOption4 => ResourceManager.GetString("DeviceWizardSummaryOption4", resourceCulture);
        
        public static string DicDeleteMsg => ResourceManager.GetString("DicDeleteMsg", resourceCulture);
        
        public static string DicDeleteValueMsgPart1 => ResourceManager.GetString("DicDeleteValueMsgPart1", resourceCulture);
        
        public static string DicDeleteValueMsgPart2 => ResourceManager.GetString("DicDeleteValueMsgPart2", resourceCulture);
        
        public static string DicDeleteValueMsgPart3 => ResourceManager.GetString("DicDeleteValueMsgPart3", resourceCulture);
        
        public static string DicEmptyValue => ResourceManager.GetString("DicEmptyValue", resourceCulture);
        
        public static string DicNewTitle => ResourceManager.GetString("DicNewTitle", resourceCulture);
        
        public static string DicNewValueTitle => ResourceManager.GetString("DicNewValueTitle", resourceCulture);
        
        public static string DicRecordsNum => ResourceManager.GetString("DicRecordsNum", resourceCulture);
        
        public static string DicRenameTitle => ResourceManager.GetString("DicRenameTitle", resourceCulture);
        
        public static string DicSelectDic => ResourceManager.GetString("DicSelectDic", resourceCulture);
        
        public static string DicSingleDic => ResourceManager.GetString("DicSingleDic", resourceCulture);
        
        public static string DicTitle => ResourceManager.GetString("DicTitle", resourceCulture);
        
        public static string DicType => ResourceManager.GetString("DicType", resourceCulture);
        
        public static string DicValueDeleteMsg => ResourceManager.GetString("DicValueDeleteMsg", resourceCulture);
        
        public static string DicValuesTitle => ResourceManager.GetString("DicValuesTitle", resourceCulture);
        
        public static string DIDNumber => ResourceManager.GetString("DIDNumber", resourceCulture);
        
        public static string DirectionsPlaceholder => ResourceManager.GetString("DirectionsPlaceholder", resourceCulture);
        
        public static string Disabled => ResourceManager.GetString("Disabled", resourceCulture);
        
        public static string DisableTree => ResourceManager.GetString("DisableTree", resourceCulture);
        
        public static string DisconnectAbonent => ResourceManager.GetString("DisconnectAbonent", resourceCulture);
        
        public static string DisconnectAbonentMessage => ResourceManager.GetString("DisconnectAbonentMessage", resourceCulture);
        
        public static string DisconnectDate => ResourceManager.GetString("DisconnectDate", resourceCulture);
        
        public static string DiscountСode => ResourceManager.GetString("DiscountСode", resourceCulture);
        
        public static string DiscountСodePlaceholder => ResourceManager.GetString("DiscountСodePlaceholder", resourceCulture);
        
        public static string DisplayDurationType => ResourceManager.GetString("DisplayDurationType", resourceCulture);
        
        public static string DisplayDurationType_Minutes => ResourceManager.GetString("DisplayDurationType_Minutes", resourceCulture);
        
        public static string DisplayDurationType_Seconds => ResourceManager.GetString("DisplayDurationType_Seconds", resourceCulture);
        
        public static string DisplayDurationType_TMinutes => ResourceManager.GetString("DisplayDurationType_TMinutes", resourceCulture);
        
        public static string DisplayMode => ResourceManager.GetString("DisplayMode", resourceCulture);
        
        public static string DisplayMoneyType => ResourceManager.GetString("DisplayMoneyType", resourceCulture);
        
        public static string DisplayMoneyType_Thousands => ResourceManager.GetString("DisplayMoneyType_Thousands", resourceCulture);
        
        public static string DisplayMoneyType_Units => ResourceManager.GetString("DisplayMoneyType_Units", resourceCulture);
        
        public static string DistributedAtSublevels => ResourceManager.GetString("DistributedAtSublevels", resourceCulture);
        
        public static string DNDescriptiom => ResourceManager.GetString("DNDescriptiom", resourceCulture);
        
        public static string DNIPAlert => ResourceManager.GetString("DNIPAlert", resourceCulture);
        
        public static string DNNotFree => ResourceManager.GetString("DNNotFree", resourceCulture);
        
        public static string DNPlanesforcalltype => ResourceManager.GetString("DNPlanesforcalltype", resourceCulture);
        
        public static string DnPlans => ResourceManager.GetString("DnPlans", resourceCulture);
        
        public static string DNTelAlert => ResourceManager.GetString("DNTelAlert", resourceCulture);
        
        public static string DnTransfer => ResourceManager.GetString("DnTransfer", resourceCulture);
        
        public static string Document => ResourceManager.GetString("Document", resourceCulture);
        
        public static string Documentation => ResourceManager.GetString("Documentation", resourceCulture);
        
        public static string Documents => ResourceManager.GetString("Documents", resourceCulture);
        
        public static string DocumentTypes => ResourceManager.GetString("DocumentTypes", resourceCulture);
        
        public static string doNotOverride => ResourceManager.GetString("doNotOverride", resourceCulture);
        
        public static string DontForgetAdd => ResourceManager.GetString("DontForgetAdd", resourceCulture);
        
        public static string DontHaveAccessToAI => ResourceManager.GetString("DontHaveAccessToAI", resourceCulture);
        
        public static string DontHaveAccessToDashBoards => ResourceManager.GetString("DontHaveAccessToDashBoards", resourceCulture);
        
        public static string DontHaveAccessToObservers => ResourceManager.GetString("DontHaveAccessToObservers", resourceCulture);
        
        public static string DontHaveAccessToReport => ResourceManager.GetString("DontHaveAccessToReport", resourceCulture);
        
        public static string DontShowAgain => ResourceManager.GetString("DontShowAgain", resourceCulture);
        
        public static string DontStoreDownloadedFiles => ResourceManager.GetString("DontStoreDownloadedFiles", resourceCulture);
        
        public static string Down => ResourceManager.GetString("Down", resourceCulture);
        
        public static string Download => ResourceManager.GetString("Download", resourceCulture);
        
        public static string DownloadingLog => ResourceManager.GetString("DownloadingLog", resourceCulture);
        
        public static string DownloadLog => ResourceManager.GetString("DownloadLog", resourceCulture);
        
        public static string DownloadRemoteLog => ResourceManager.GetString("DownloadRemoteLog", resourceCulture);
        
        public static string DropCall => ResourceManager.GetString("DropCall", resourceCulture);
        
        public static string DropCallCostThreshold => ResourceManager.GetString("DropCallCostThreshold", resourceCulture);
        
        public static string DropCallDurationThreshold => ResourceManager.GetString("DropCallDurationThreshold", resourceCulture);
        
        public static string DropCallFromUnknownSubscriber => ResourceManager.GetString("DropCallFromUnknownSubscriber", resourceCulture);
        
        public static string DropCallRulesNumberPattern => ResourceManager.GetString("DropCallRulesNumberPattern", resourceCulture);
        
        public static string DropUnknownAuthCodes => ResourceManager.GetString("DropUnknownAuthCodes", resourceCulture);
        
        public static string DuplicateUserNameErrorMsg => ResourceManager.GetString("DuplicateUserNameErrorMsg", resourceCulture);
        
        public static string DurationLeft => ResourceManager.GetString("DurationLeft", resourceCulture);
        
        public static string DurationPlaceholder => ResourceManager.GetString("DurationPlaceholder", resourceCulture);
        
        public static string Edit => ResourceManager.GetString("Edit", resourceCulture);
        
        public static string EditAllowedDepts => ResourceManager.GetString("EditAllowedDepts", resourceCulture);
        
        public static string EditAlloweddevices => ResourceManager.GetString("EditAlloweddevices", resourceCulture);
        
        public static string EditAPIUser => ResourceManager.GetString("EditAPIUser", resourceCulture);
        
        public static string EditAuxID => ResourceManager.GetString("EditAuxID", resourceCulture);
        
        public static string EditContact => ResourceManager.GetString("EditContact", resourceCulture);
        
        public static string EditDepartmentHEad => ResourceManager.GetString("EditDepartmentHEad", resourceCulture);
        
        public static string EditDNPlane => ResourceManager.GetString("EditDNPlane", resourceCulture);
        
        public static string EditDocumentFile => ResourceManager.GetString("EditDocumentFile", resourceCulture);
        
        public static string EditExtension => ResourceManager.GetString("EditExtension", resourceCulture);
        
        public static string EditFileTypes => ResourceManager.GetString("EditFileTypes", resourceCulture);
        
        public static string EditGroup => ResourceManager.GetString("EditGroup", resourceCulture);
        
        public static string Editing => ResourceManager.GetString("Editing", resourceCulture);
        
        public static string Edition => ResourceManager.GetString("Edition", resourceCulture);
        
        public static string EditModifier => ResourceManager.GetString("EditModifier", resourceCulture);
        
        public static string EditPersonalCost => ResourceManager.GetString("EditPersonalCost", resourceCulture);
        
        public static string EditPhoneCode => ResourceManager.GetString("EditPhoneCode", resourceCulture);
        
        public static string EditPrefix => ResourceManager.GetString("EditPrefix", resourceCulture);
        
        public static string EditProfileBtn => ResourceManager.GetString("EditProfileBtn", resourceCulture);
        
        public static string EditRate => ResourceManager.GetString("EditRate", resourceCulture);
        
        public static string EditRateForCode => ResourceManager.GetString("EditRateForCode", resourceCulture);
        
        public static string EditRestriction => ResourceManager.GetString("EditRestriction", resourceCulture);
        
        public static string EditUserNamePasswordTip => ResourceManager.GetString("EditUserNamePasswordTip", resourceCulture);
        
        public static string ElapsedTime => ResourceManager.GetString("ElapsedTime", resourceCulture);
        
        public static string Email => ResourceManager.GetString("Email", resourceCulture);
        
        public static string EmailAlreadyExists => ResourceManager.GetString("EmailAlreadyExists", resourceCulture);
        
        public static string EmaileMessagesConfAlert => ResourceManager.GetString("EmaileMessagesConfAlert", resourceCulture);
        
        public static string EmailEmpty => ResourceManager.GetString("EmailEmpty", resourceCulture);
        
        public static string EmailError => ResourceManager.GetString("EmailError", resourceCulture);
        
        public static string EmailMessagesConfPort => ResourceManager.GetString("EmailMessagesConfPort", resourceCulture);
        
        public static string EmailMessagesConfPortPlaceholder => ResourceManager.GetString("EmailMessagesConfPortPlaceholder", resourceCulture);
        
        public static string EmailMessagesConfServer => ResourceManager.GetString("EmailMessagesConfServer", resourceCulture);
        
        public static string EmailMessagesConfServerPlaceholder => ResourceManager.GetString("EmailMessagesConfServerPlaceholder", resourceCulture);
        
        public static string EmailMessagesConfTitle => ResourceManager.GetString("EmailMessagesConfTitle", resourceCulture);
        
        public static string EmailSemicolon => ResourceManager.GetString("EmailSemicolon", resourceCulture);
        
        public static string Employee => ResourceManager.GetString("Employee", resourceCulture);
        
        public static string EmployeeDescription => ResourceManager.GetString("EmployeeDescription", resourceCulture);
        
        public static string EmployeeForbiddens => ResourceManager.GetString("EmployeeForbiddens", resourceCulture);
        
        public static string EmptyArguments => ResourceManager.GetString("EmptyArguments", resourceCulture);
        
        public static string EmptyCompanyName => ResourceManager.GetString("EmptyCompanyName", resourceCulture);
        
        public static string EmptyCountryCode => ResourceManager.GetString("EmptyCountryCode", resourceCulture);
    }
}
