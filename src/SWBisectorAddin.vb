''' <summary>
''' The add-in class that SolidWorks creates and connects. Its one menu item runs CreateBisector on
''' the active document.
''' </summary>
<ComVisible(True), Guid("0609cac5-a3e9-40da-95d7-85ff5091c08b")>
Public Class SWBisectorAddin
    Implements ISwAddin

    Private Const ToolName As String = "二等分線作成"
    Private Const MenuCallback As String = "OnCreateBisector"
    ' The module also takes selections in drawing views, so drawings get the menu item too.
    Private Shared ReadOnly DocTypes() As Integer = {swDocumentTypes_e.swDocPART, swDocumentTypes_e.swDocASSEMBLY, swDocumentTypes_e.swDocDRAWING}

    Public Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean Implements ISwAddin.ConnectToSW
        Ckit.swApplication = ThisSW
        DlgTitle = ToolName
        Ckit.swApplication.SetAddinCallbackInfo2(0, Me, Cookie)
        For Each docType As Integer In DocTypes
            Ckit.swApplication.AddMenuItem5(docType, Cookie, ToolName, -1, MenuCallback, "", ToolName, Nothing)
        Next
        Return True
    End Function

    ''' <summary>The menu item's callback.</summary>
    Public Sub OnCreateBisector()
        CreateBisector(Ckit.swApplication.ActiveDoc)
    End Sub

    Public Function DisconnectFromSW() As Boolean Implements ISwAddin.DisconnectFromSW
        For Each docType As Integer In DocTypes
            Ckit.swApplication.RemoveMenu(docType, ToolName, MenuCallback)
        Next
        Ckit.swApplication = Nothing
        Return True
    End Function

    ' regasm /codebase calls these, so that SolidWorks lists the add-in and loads it at start.
    <ComRegisterFunction()>
    Public Shared Sub RegisterFunction(ByVal t As Type)
        Using addin As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\SolidWorks\Addins\{" & t.GUID.ToString() & "}")
            addin.SetValue(Nothing, 0)
            addin.SetValue("Title", ToolName)
            addin.SetValue("Description", ToolName)
        End Using
        Using startup As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\SolidWorks\AddInsStartup\{" & t.GUID.ToString() & "}")
            startup.SetValue(Nothing, 1)
        End Using
    End Sub

    <ComUnregisterFunction()>
    Public Shared Sub UnregisterFunction(ByVal t As Type)
        Registry.LocalMachine.DeleteSubKey("SOFTWARE\SolidWorks\Addins\{" & t.GUID.ToString() & "}", False)
        Registry.CurrentUser.DeleteSubKey("Software\SolidWorks\AddInsStartup\{" & t.GUID.ToString() & "}", False)
    End Sub
End Class
