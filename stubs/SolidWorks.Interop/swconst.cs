// Stand-in for the SolidWorks constants interop assembly (SolidWorks.Interop.swconst): the enums the
// code names, with the members it uses. Values compared by the code follow the SolidWorks API.
namespace SolidWorks.Interop.swconst
{
    public enum swDocumentTypes_e { swDocNONE = 0, swDocPART = 1, swDocASSEMBLY = 2, swDocDRAWING = 3 }

    [System.Flags]
    public enum swOpenDocOptions_e { swOpenDocOptions_Silent = 1, swOpenDocOptions_ReadOnly = 2 }

    [System.Flags]
    public enum swSaveAsOptions_e { swSaveAsOptions_Silent = 1, swSaveAsOptions_Copy = 2, swSaveAsOptions_AvoidRebuildOnSave = 8 }

    public enum swSaveAsVersion_e { swSaveAsCurrentVersion = 0 }

    public enum swFileSaveTypes_e { swFileSave = 1, swFileSaveAs = 2, swFileSaveAsCopy = 3, swFileSaveAsCopyAndOpen = 4 }

    [System.Flags]
    public enum swFileLoadError_e { swGenericError = 1, swFileNotFoundError = 2, swInvalidFileTypeError = 1024 }

    [System.Flags]
    public enum swFileLoadWarning_e { swFileLoadWarning_AlreadyOpen = 128 }

    [System.Flags]
    public enum swFileSaveError_e { swGenericSaveError = 1, swReadOnlySaveError = 2, swFileNameEmpty = 4 }

    /// <summary>
    /// This stub's enum has no members, unlike the SolidWorks enum, which names its save warning
    /// flags; any warning value here can appear only as a bare integer.
    /// </summary>
    [System.Flags]
    public enum swFileSaveWarning_e { }

    public enum swActivateDocError_e { swGenericActivateError = 1 }

    public enum swBodyType_e { swAllBodies = -1, swSolidBody = 0 }

    public enum swDestroyNotifyType_e { swDestroyNotifyDestroy = 0 }

    public enum swWindowState_e { swWindowMaximized = 2 }

    public enum swEndConditions_e { swEndCondBlind = 0 }

    public enum swCustomInfoType_e { swCustomInfoUnknown = 0, swCustomInfoNumber = 3, swCustomInfoDouble = 5, swCustomInfoYesOrNo = 11, swCustomInfoText = 30, swCustomInfoDate = 64 }

    public enum swCustomPropertyAddOption_e { swCustomPropertyOnlyIfNew = 0, swCustomPropertyDeleteAndAdd = 1, swCustomPropertyReplaceValue = 2 }

    public enum swCustomInfoAddResult_e { swCustomInfoAddResult_AddedOrChanged = 0, swCustomInfoAddResult_GenericFail = 1, swCustomInfoAddResult_MismatchAgainstExistingType = 2 }

    public enum swCustomInfoGetResult_e { swCustomInfoGetResult_ResolvedValue = 1, swCustomInfoGetResult_NotPresent = 2 }

    [System.Flags]
    public enum swConfigurationOptions2_e { swConfigOption_SuppressByDefault = 4, swConfigOption_DontActivate = 128 }

    public enum swPersistReferencedObjectStates_e { swPersistReferencedObject_Ok = 0, swPersistReferencedObject_Deleted = 1 }

    public enum swAppNotify_e { swAppFileNewNotify2 = 12, swAppBeginTranslationNotify = 16, swAppEndTranslationNotify = 17, swAppDocumentLoadNotify2 = 18, swAppFileOpenPreNotify = 19, swAppFileOpenPostNotify = 20, swAppFileNewPreNotify = 23 }

    public enum swComponentReloadError_e { swReloadOkay = 0 }

    /// <summary>
    /// This and the other empty enums in this stub declare none of the members that the SolidWorks
    /// interop defines for them, so values of these types can exist here only as casts of plain
    /// integers.
    /// </summary>
    public enum swPrompForFilenameCause_e { }

    public enum swStandardViews_e { }

    public enum swTableAnnotationType_e { swTableAnnotation_General = 0 }

    public enum swTranslationNotifyOptions_e { }

    public enum swDwgPaperSizes_e { }

    public enum swSurfaceCutFeatureError_e { }

    public enum swUserPreferenceToggle_e { }

    public enum swUserPreferenceIntegerValue_e { }

    public enum swUserPreferenceDoubleValue_e { }

    public enum swUserPreferenceStringListValue_e { }

    public enum swUserPreferenceStringValue_e { swFileLocationsDocumentTemplates = 5, swDefaultTemplatePart = 8, swDefaultTemplateAssembly = 9, swDefaultTemplateDrawing = 10 }

    public enum swSelectType_e
    {
        swSelNOTHING = 0,
        swSelEDGES = 1,
        swSelFACES = 2,
        swSelVERTICES = 3,
        swSelDATUMPLANES = 4,
        swSelDATUMAXES = 5,
        swSelDATUMPOINTS = 6,
        swSelOLEITEMS = 7,
        swSelATTRIBUTES = 8,
        swSelSKETCHES = 9,
        swSelSKETCHSEGS = 10,
        swSelSKETCHPOINTS = 11,
        swSelDRAWINGVIEWS = 12,
        swSelGTOLS = 13,
        swSelDIMENSIONS = 14,
        swSelNOTES = 15,
        swSelSECTIONLINES = 16,
        swSelDETAILCIRCLES = 17,
        swSelSECTIONTEXT = 18,
        swSelSHEETS = 19,
        swSelCOMPONENTS = 20,
        swSelMATES = 21,
        swSelBODYFEATURES = 22,
        swSelREFCURVES = 23,
        swSelEXTSKETCHSEGS = 24,
        swSelEXTSKETCHPOINTS = 25,
        swSelHELIX = 26,
        swSelREFSURFACES = 27,
        swSelCENTERMARKS = 28,
        swSelINCONTEXTFEAT = 29,
        swSelMATEGROUP = 30,
        swSelBREAKLINES = 31,
        swSelINCONTEXTFEATS = 32,
        swSelMATEGROUPS = 33,
        swSelSKETCHTEXT = 34,
        swSelSFSYMBOLS = 35,
        swSelDATUMTAGS = 36,
        swSelCOMPPATTERN = 37,
        swSelWELDS = 38,
        swSelCTHREADS = 39,
        swSelDTMTARGS = 40,
        swSelPOINTREFS = 41,
        swSelDCABINETS = 42,
        swSelEXPLVIEWS = 43,
        swSelEXPLSTEPS = 44,
        swSelEXPLLINES = 45,
        swSelSILHOUETTES = 46,
        swSelCONFIGURATIONS = 47,
        swSelARROWS = 49,
        swSelZONES = 50,
        swSelREFEDGES = 51,
        swSelBOMS = 54,
        swSelEQNFOLDER = 55,
        swSelSKETCHHATCH = 56,
        swSelIMPORTFOLDER = 57,
        swSelVIEWERHYPERLINK = 58,
        swSelCUSTOMSYMBOLS = 60,
        swSelCOORDSYS = 61,
        swSelDATUMLINES = 62,
        swSelBOMTEMPS = 64,
        swSelROUTEPOINTS = 65,
        swSelCONNECTIONPOINTS = 66,
        swSelPOSGROUP = 68,
        swSelBROWSERITEM = 69,
        swSelFABRICATEDROUTE = 70,
        swSelSKETCHPOINTFEAT = 71,
        swSelLIGHTS = 73,
        swSelSURFACEBODIES = 75,
        swSelSOLIDBODIES = 76,
        swSelFRAMEPOINT = 77,
        swSelMANIPULATORS = 79,
        swSelPICTUREBODIES = 80,
        swSelLEADERS = 84,
        swSelDOWELSYMS = 86,
        swSelEXTSKETCHTEXT = 88,
        swSelBLOCKINST = 93,
        swSelFTRFOLDER = 94,
        swSelSKETCHREGION = 95,
        swSelSKETCHCONTOUR = 96,
        swSelBOMFEATURES = 97,
        swSelANNOTATIONTABLES = 98,
        swSelBLOCKDEF = 99,
        swSelCENTERMARKSYMS = 100,
        swSelSIMULATION = 101,
        swSelSIMELEMENT = 102,
        swSelCENTERLINES = 103,
        swSelHOLETABLEFEATS = 104,
        swSelHOLETABLEAXES = 105,
        swSelWELDMENT = 106,
        swSelSUBWELDFOLDER = 107,
        swSelREVISIONTABLE = 113,
        swSelSUBSKETCHINST = 114,
        swSelWELDMENTTABLEFEATS = 116,
        swSelBODYFOLDER = 118,
        swSelREVISIONTABLEFEAT = 119,
        swSelWELDBEADS = 122,
        swSelEMBEDLINKDOC = 123,
        swSelJOURNAL = 124,
        swSelDOCSFOLDER = 125,
        swSelCOMMENTSFOLDER = 126,
        swSelCOMMENT = 127,
        swSelCAMERAS = 136,
        swSelMATESUPPLEMENT = 138,
        swSelANNOTATIONVIEW = 139,
        swSelGENERALTABLEFEAT = 142,
        swSelWELDBEADS3 = 147,
        swSelSUBSKETCHDEF = 154
    }

    public enum swRefPlaneReferenceConstraints_e { swRefPlaneReferenceConstraint_Perpendicular = 2, swRefPlaneReferenceConstraint_Coincident = 4 }
}
