' Stand-in for the SolidWorks interop assemblies (SolidWorks.Interop.swpublished): the interface
' that an add-in class implements and the host calls.
Namespace SolidWorks.Interop.swpublished
    Public Interface ISwAddin
        Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean
        Function DisconnectFromSW() As Boolean
    End Interface
End Namespace
