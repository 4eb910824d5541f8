' Stand-in for the CAD host's constants assembly (SolidWorks.Interop.swconst): only the
' enumerations and members that the add-in uses, with the host's values.
Namespace SolidWorks.Interop.swconst

    Public Enum swDocumentTypes_e
        swDocNONE = 0
        swDocPART = 1
        swDocASSEMBLY = 2
    End Enum

    Public Enum swSaveAsVersion_e
        swSaveAsCurrentVersion = 0
    End Enum

    Public Enum swSaveAsOptions_e
        swSaveAsOptions_Silent = 1
        swSaveAsOptions_Copy = 2
    End Enum

    Public Enum swOpenDocOptions_e
        swOpenDocOptions_Silent = 1
    End Enum

    Public Enum swCustomInfoType_e
        swCustomInfoUnknown = 0
        swCustomInfoNumber = 3
        swCustomInfoYesOrNo = 11
        swCustomInfoText = 30
        swCustomInfoDate = 64
    End Enum

    Public Enum swCustomPropertyAddOption_e
        swCustomPropertyOnlyIfNew = 0
        swCustomPropertyDeleteAndAdd = 1
    End Enum

    Public Enum swCustomInfoAddResult_e
        swCustomInfoAddResult_AddedOrChanged = 0
        swCustomInfoAddResult_GenericFail = 1
    End Enum

End Namespace
