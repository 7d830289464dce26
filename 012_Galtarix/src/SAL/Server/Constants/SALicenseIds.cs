/*
 * Gives each license kind the server recognises a fixed integer and groups those integers into
 * numeric bands, with the edges of each band marked by Min and Max members. A value can be
 * classified by comparing it against those markers: for example, 100 through 499 is the volume
 * band and 500 through 2000 is the system band. Every member has an explicit initializer, so
 * declaration order never affects any value. Several marker members share a value with a real
 * license, which matters whenever a value is turned back into a name.
 */
namespace Galtarix.SAL.Server.Constants
{
    public enum SALicenseIds
    {
        /// <summary>
        /// Declared first but valued at 10000, so it lies numerically inside the 8000 to 12999 span
        /// bounded by MinVolumeLicAddOn and MaxVolumeLicAddOn; a plain range test on those bounds
        /// would count it.
        /// </summary>
        StringResourceBase = 10000,
        /// <summary>
        /// At -1 it sits below every Min marker, all of which are zero or greater, so no band test
        /// accepts it.
        /// </summary>
        Invalid = -1,
        /// <summary>
        /// Zero is the default of any enum, so an unassigned field or a default(SALicenseIds) reads
        /// as Evaluation rather than Invalid.
        /// </summary>
        Evaluation = 0,
        ScanImport = 10,
        Workstation = 11,
        CustomModule = 12,
        WVSBatchServer = 13,
        RicochetServer = 14,
        Enterprise = 15,
        ACIServer = 16,
        StandAlone = 17,
        Temp = 18,
        PDFImageText = 19,
        RicochetServerStation = 20,
        ScanImportLimited = 21,
        QC = 22,
        QCCompute = 23,
        ScanApp = 24,
        CollectionServer = 25,
        CollectionConnections = 26,
        VRS4PlusDesktop = 27,
        VRS4PlusWorkgroupDepartmental = 28,
        VRS4PlusProduction = 29,
        Enhanced_Bar_Code = 30,
        ACIServerRemoteSite = 31,
        RemoteStation = 32,
        ScanQC = 33,
        ScanCompute = 34,
        Validation = 35,
        Interactive = 36,
        Concurrent = 37,

        /// <summary>
        /// Station entries continue from 50 up to 99, just below MinVolumeLic, so the whole run
        /// stays outside the volume band that starts at 100.
        /// </summary>
        DOKuStarValidationStation = 50,
        KPSGDocumentSplitterStation = 51,
        KPSGDocumentMergeStation = 52,
        KPSGCharRepairStation = 53,
        KPSGInContextValidationStation = 54,
        KPSGBatchExportStation = 55,
        KPSGMohoClassifyStation = 56,
        KPSGMohoClassifyReviewStation = 57,
        KPSGReportingModuleStation = 58,
        KPSGAutoImportStation = 59,
        KPSGDocSeparatorStation = 60,
        INDICIUSDocReviewStation = 61,
        INDICIUSCorrectionStation = 62,
        INDICIUSCompletionStation = 63,
        INDICIUSVerificationStation = 64,
        INDICIUSAddressValidationStation = 65,
        INDICIUSBankDetailValidationStation = 66,
        INDICIUSStatsReporterStation = 67,
        AdboeFPStation = 68,
        AdboeFIUStation = 69,
        AR4ERPStation = 70,
        KCIC1FaxServStation = 71,
        KCIC2FaxServStation = 72,
        KCIC3FaxServStation = 73,
        KCIC4FaxServStation = 74,
        KCIC5FaxServStation = 75,
        KCIC6FaxServStation = 76,
        KCIC8FaxServStation = 78,
        KFSDevice = 79,
        KFSWebClient = 80,
        MarkViewConcurrentUser = 81,
        AdvisorConcurrentUser = 82,
        KFSDeviceCanon = 83,
        KMKCSChannelLink = 84,
        RemoteSiteExpirationDays = 85,
        KCIC_EDocsEmailIntegration = 86,
        KCIC_EDocsFaxServerIntegration = 87,
        KCIC_EDocsFoIPIntegration = 88,
        KCIC_EDocsFileInterface = 89,
        KCIC_EDocsWebServiceInterface = 90,
        KCIC_EDocsVRS = 91,
        KFSMobileDevice = 92,
        KFSMobileDevice_Concurrent = 93,
        KFSMobileAppPublishing = 94,
        GaltarixWebCaptureNetSdk = 95,
        GaltarixWebCaptureNetServer = 96,
        GaltarixWebCaptureJavaSdk = 97,
        GaltarixWebCaptureJavaServer = 98,
        TotalAgilityConcurrentFullUser = 99,

        /// <summary>
        /// Shares the value 100 with ScanImportVolume, so converting 100 back to a name may give
        /// either one; Enum.ToString does not guarantee which name it returns when two members
        /// share a value.
        /// </summary>
        MinVolumeLic = 100,

        ScanImportVolume = 100,
        RicochetVolume = 101,
        WVSVolume = 102,
        ACISVolume = 103,
        PDFImageTextVolume = 104,
        EDocVolume = 105,
        TotalAgilityVolume = 106,
        TotalAgilityReserveVolume = 107,
        TotalAgility_TransformationPageCount = 108,
        TotalAgility_TransformationPageCountReserve = 109,
        GaltarixMobileIDCapture_DeviceAndServer_Extraction = 110,
        GaltarixMobileIDCapture_IDVerification = 111,
        GaltarixMobileIDCapture_FacialRecognition = 112,

        /// <summary>
        /// Starts a separate run at 150 that is still inside the volume band, because only
        /// MinVolumeLic and MaxVolumeLic define that band.
        /// </summary>
        HorizonVolume = 150,

        DOKuStarClassifyVolume = 151,
        DOKuStar1FieldVolume = 152,
        DOKuStar3FieldVolume = 153,
        DOKuStar6FieldVolume = 154,
        DOKuStar10FieldVolume = 155,
        DOKuStarUnlimitedIndexFieldsVolume = 156,
        DOKuStarTablesVolume = 157,
        DOKuStarFuzzyDBVolume = 158,
        DOKuStarHandprintVolume = 159,
        DOKuStarAddressVolume = 160,
        DOKuStarInvoiceDataVolume = 161,
        DOKuStarInvoiceLineItemsVolume = 162,
        KPSGStandardReportingVolume = 163,
        KPSGAdvancedReportingVolume = 164,
        KPSGWebReportingVolume = 165,
        Adobe2DBarcodeVolume = 166,
        INDICIUSFixFormProcessVolume = 167,
        INDICIUSFreeFormClassVolume = 168,
        INDICIUSAdvancedClassVolume = 169,
        INDICIUSStandardDocSepVolume = 170,
        INDICIUSAdvancedDocSepVolume = 171,
        INDICIUSFreeFormProcessVolume = 172,
        INDICIUSAddVotingStdVolume = 173,
        INDICIUSAddVotingProVolume = 174,
        INDICIUSFullPageOCRVolume = 175,
        INDICIUSPostalAddrValidVolume = 176,
        INDICIUSBankDetailValidVolume = 177,
        INDICIUSCheckReadingVolume = 178,
        INDICIUSCursiveRecogVolume = 179,
        INDICIUSScriptedExportVolume = 180,
        AXPPageCount = 181,
        AR4ERPLight = 182,
        AR4ERPQueue = 183,
        AR4ERPFull = 184,
        KTMFreeFormExtraction = 185,
        KTMProfessional = 186,
        IRISArabicOCR = 187,
        IRISChineseOCR = 188,
        MediaDriveOCR = 189,
        GloryOCR = 190,
        AdditionalOCR = 191,
        BISVolume = 192,
        ETransactionsVolume = 193,
        InvoiceExtractionSolutionVolume = 194,
        KTMDocumentReviewVolume = 195,
        KTMVerificationVolume = 196,
        A2iAFieldReader = 197,        
        PDFCompressionVolume = 198,
        A2iACheckReader = 199,
        A2iADocumentReader = 200,        
        KTMArabicOCR = 201,
        KTMInvoiceAddOn = 202,
        KTMPOTableMatching = 203,
        KTMFreeformExtractionExcInvoice = 204,
        ERPConnectorSAPCompatible = 205,
        ERPConnectorInvoiceCenterSAPCompatible = 206,
        KTMMedicalClaims = 207,
        KTTPageCount = 208,
        KTM5FieldsExtractionVolume = 209,
        KTMUnlimitedFieldsExtractionVolume = 210,
        KIC_AdvEmailFaxMsgCnt = 211,
        KMCaptureScanImport = 212,
        KTMMortgageAddOnVolume = 213,
        Galtarix_Mobile_ID_Capture = 214,
        GaltarixClarity = 215,
        GaltarixMobilCreditandDebitCardFramework = 216,

        /// <summary>
        /// These three values in the 400s still fall under MaxVolumeLic (499), so a volume range
        /// test includes them.
        /// </summary>
        DESConcurrentUser = 401,
        DESInput = 402,
        DESDestination = 403,

        /// <summary>
        /// Inclusive upper edge of the volume band, one below MinSystemLic, so 499 is volume and
        /// 500 is system.
        /// </summary>
        MaxVolumeLic = 499,

        /// <summary>
        /// Equal to SQLServerDeployment; a lookup by value of 500 may yield either name.
        /// </summary>
        MinSystemLic = 500,

        SQLServerDeployment = 500,
        ACIRemoteSite = 501,
        Rel_Documentum = 502,
        Rel_FileNetImageServices = 503,
        Rel_FileNetContentServices = 504,
        Rel_Hummingbird = 505,
        Rel_ContentManager = 506,
        Rel_SharePoint = 507,
        Rel_OpenTextLiveLink = 508,
        AscentRecruit = 509,
        Rel_ContentManagerISeries = 510,
        Rel_FileNetContentManager = 511,
        DalrifenAdobe = 512,
        KPSGReportsViewer = 513,
        INDICIUSEvaluation = 514,
        SoftwareBasedLicensing = 515,
        AdobeLiveCycle = 516,
        StandardEdition = 517,
        StandardEditionUpgrade = 518,
        AXPGeneralBase = 520,
        AXPInvoiceBase = 521,
        AXPUnlimitedFields = 522,
        AXPGeneralExtraction = 523,
        AXPInvoiceExtraction = 524,
        AXPTableExtraction = 525,
        AXPValidationModule = 526,
        AXPAdditionalOCR = 527,
        AXPCJKOCR = 528,
        AscentFax = 529,
        AscentConfirmation = 530,
        BackupLicense = 531,
        KTMFormsBase = 532,
        Monitor = 533,
        KTMCorrection = 534,
        KTMWebServer = 535,
        RecoStarOCR = 536,
        KTM_BPA_Base = 537,
        FullBackup = 538,
        KFSSystem = 539,
        KFSEnterprise = 540,
        KTTSystemLicense = 541,
        MarkViewServer = 542,
        MarkViewAP = 543,
        MarkViewExpenseManagement = 544,
        MarkViewDocumentLibrary = 545,
        MarkViewHierarchyTool = 546,
        MarkViewProcurement = 547,
        MarkViewAccountsReceivable = 548,
        MarkViewGeneralLedger = 549,
        MarkViewAsstManagement = 550,
        MarkViewProjectReBilling = 551,
        MarkViewSelfServiceInvoice = 552,
        MarkViewAPAdvisor = 553,
        KETModule = 554,
        KMKTMConsole = 555,
        KMKCSConsole = 556,
        KMVRSEliteConsole = 557,
        GaltarixReporting = 558,
        GaltarixExportConnectorForPegaRulesProcessCommander = 559,
        KTMForForms = 561,
        KTMMortgageAddOn = 562,
        KMFrontOfficeServerConsole = 563,
        GaltarixMedicalClaimsAddOn = 564,
        GaltarixMobileServices = 565,
        GaltarixWebCaptureEnterpriseJava = 566,
        GaltarixWebCaptureEnterpriseNet = 567,
        GaltarixMobileCaptureForDriverLicenses = 568,
        TotalAgilityLimitedUser = 569,

        /// <summary>
        /// Marks a 570 to 599 sub-band nested inside the system band, so a value here also passes
        /// the MinSystemLic to MaxSystemLic test.
        /// </summary>
        MinOldVerSysLic = 570,
        MaxOldVerSysLic = 599,

        /// <summary>
        /// The legacy product entries follow base plus ten times the major version: 1000 + 7 * 10
        /// gives Capture7 = 1070, and the same rule gives 1080 and 1090.
        /// </summary>
        BaseVersionSysLic = 1000,
        MinVersionSystemLic = 1070,
        Capture7 = 1070,
        Capture8 = 1080,
        Capture9 = 1090,
        MaxLegacyVersionSystemLic = 1099,

        /// <summary>
        /// The post-10 entries restart at 1300 and step by ten: 1300 + (11 - 10) * 10 gives
        /// Capture11 = 1310. No member has a value from 1100 through 1299.
        /// </summary>
        BaseVersionSysLicPost10 = 1300,
        MinVersionSystemLicPost10 = 1300,
        MaxVersionSystemLicPost10 = 1499,
        Capture10 = 1300,
        Capture11 = 1310,
        Capture12 = 1320,
        /// <summary>
        /// Resolves to 1310, so Capture12 (1320) compares greater than the current version while
        /// still lying within MaxVersionSystemLicPost10.
        /// </summary>
        CurrVersionSystemLic = Capture11,

        /// <summary>
        /// Equals MaxVersionSystemLicPost10, so the span from MinVersionSystemLic (1070) to 1499
        /// covers both the legacy and the post-10 entries.
        /// </summary>
        MaxVersionSystemLic = 1499,

        /// <summary>
        /// Upper edge of the system band; all the version entries up to 1499 fall inside it.
        /// </summary>
        MaxSystemLic = 2000,

        /// <summary>
        /// Shares 3000 with KPSGVRSServerStation, the first feature add-on.
        /// </summary>
        MinFeatureLicAddOn = 3000,

        KPSGVRSServerStation = 3000,
        TotalAgilityConcurrentFullUserReserve = 3001,

        /// <summary>
        /// DES at 7001 belongs to the feature add-on band, apart from the DES-prefixed entries at
        /// 401 to 403 in the volume band.
        /// </summary>
        DES = 7001,

        MaxFeatureLicAddOn = 7999,

        /// <summary>
        /// Volume add-on band runs from 8000 to 12999; no named license is declared inside it.
        /// </summary>
        MinVolumeLicAddOn = 8000,

        MaxVolumeLicAddOn = 12999,

        /// <summary>
        /// Shares 13000 with KPSGAutoImportPro; the system add-on entries here run up to 13012,
        /// well under MaxSystemLicAddOn.
        /// </summary>
        MinSystemLicAddOn = 13000,

        KPSGAutoImportPro = 13000,
        GaltarixRealTimeTransformation = 13001,
        TotalAgilityOnPremiseMultiTenancy = 13002,
        GaltarixMobileIdCaptureSaaS = 13003,
        Virtualization_Support = 13004,
        BillPayGermany = 13005,
        GaltarixAnalyticsForMobileSDK = 13006,
        GaltarixAnalyticsForRemoteDepositCapture = 13007,
        GaltarixAnalyticsForMobileBillPay = 13008,
        GaltarixAnalyticsForMobileID = 13009,
        GaltarixMobileCreditDebitCardFramework = 13010,
        GaltarixAnalyticsForMobile = 13011,
        GaltarixAnalyticsForCreditAndDebitCard = 13012,

        MaxSystemLicAddOn = 17999,
        /// <summary>
        /// An alias for 7999, so it compares equal to MaxFeatureLicAddOn, and either name may
        /// appear when that value is printed.
        /// </summary>
        MaxEquivalentLic = MaxFeatureLicAddOn,
    }
}
