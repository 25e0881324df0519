''' <summary>
''' The host's application object, set when the add-in is connected.
''' </summary>
Module Ckit
    Public swApplication As SolidWorks.Interop.sldworks.SldWorks
End Module
