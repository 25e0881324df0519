' Stand-in for the SolidWorks interop assemblies (SolidWorks.Interop.swconst): only the names that
' the add-in and the stand-in use; the values are the stand-in's own.
Namespace SolidWorks.Interop.swconst
    Public Enum swSelectType_e
        swSelEDGES
        swSelSKETCHSEGS
        swSelSKETCHPOINTS
        swSelDRAWINGVIEWS
        swSelDIMENSIONS
        swSelEXTSKETCHSEGS
    End Enum

    Public Enum swSketchSegments_e
        swSketchLINE
    End Enum

    Public Enum swDocumentTypes_e
        swDocPART
        swDocASSEMBLY
        swDocDRAWING
    End Enum
End Namespace
