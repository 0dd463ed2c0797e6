''' <summary>
''' The class the host creates. It hands the host the ribbon and passes the host's Application and
''' its events on to ThisAddInCode.
''' </summary>
Public Class ThisAddIn
    Private WithEvents Application As Outlook.Application
    Private ReadOnly m_ribbon As New SAPKalRibbon

    ''' <summary>
    ''' The host asks for the ribbon before Startup.
    ''' </summary>
    Public Function CreateRibbonExtensibilityObject() As IRibbonExtensibility
        Return m_ribbon
    End Function
    Public Sub Startup(ByVal MyApplication As Outlook.Application)
        Application = MyApplication
        ThisAddInCode.AddInStartup(Application, m_ribbon)
    End Sub
    Public Sub Shutdown()
        ThisAddInCode.AddInShutdown(Application)
    End Sub

    Private Sub Application_OptionsPagesAdd(ByVal Pages As Outlook.PropertyPages) Handles Application.OptionsPagesAdd
        ThisAddInCode.ApplicationOptionsPagesAdd(Application, Pages)
    End Sub
    Private Sub Application_Startup() Handles Application.Startup
        ThisAddInCode.ApplicationStartup(Application)
    End Sub
    Private Sub Application_Quit() Handles Application.Quit
        ThisAddInCode.ApplicationQuit(Application)
    End Sub
End Class
