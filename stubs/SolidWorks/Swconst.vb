' Stand-in for SolidWorks.Interop.swconst, the constants of the SolidWorks API: only the values that
' EvriLin uses, with the numbers of the real API.
Namespace SolidWorks.Interop.swconst

    Public Enum swDocumentTypes_e
        swDocNONE = 0
        swDocPART = 1
        swDocASSEMBLY = 2
        swDocDRAWING = 3
    End Enum

    Public Enum swCommandItemType_e
        swMenuItem = 1
        swToolbarItem = 2
    End Enum

    Public Enum swSetValueInConfiguration_e
        swSetValue_InThisConfiguration = 1
    End Enum

End Namespace
