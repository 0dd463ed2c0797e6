Imports Microsoft.Win32
Imports System.IO

''' <summary>
''' The add-in's options, kept in the registry under HKEY_CURRENT_USER. Every option is on until it
''' has been saved otherwise.
''' </summary>
Public Class Settings
    Private Const CLASS_NAME As String = "Settings"
    Private Const REGISTRY_KEY As String = "HKEY_CURRENT_USER\Software\SAPKalOlAddIn"
    ''' <summary>
    ''' The sync client's file name beside this add-in's assembly, used when no ClientPath is saved.
    ''' </summary>
    Private Const CLIENT_FILE_NAME As String = "SyncClient.exe"

    Public onStartup As Boolean
    Public onChage As Boolean
    Public onShutdown As Boolean
    Public showActionButtons As Boolean
    Private m_clientPath As String

    Public Sub New()
        LoadSettings()
    End Sub

    ''' <summary>
    ''' The sync client program, quoted for a command line when asked: the saved ClientPath, else
    ''' the client beside this add-in's assembly.
    ''' </summary>
    Default Public ReadOnly Property ClientPath(ByVal quoted As Boolean) As String
        Get
            Dim program As String = m_clientPath
            If Len(program) = 0 Then
                program = Path.Combine(Path.GetDirectoryName(GetType(Settings).Assembly.Location), CLIENT_FILE_NAME)
            End If
            If quoted Then
                Return Chr(34) & program & Chr(34)
            End If
            Return program
        End Get
    End Property

    Public Sub LoadSettings()
        Try
            utils.Log("entering", CLASS_NAME, "LoadSettings")
            onStartup = ReadFlag("onStartup")
            onChage = ReadFlag("onChange")
            onShutdown = ReadFlag("onShutdown")
            showActionButtons = ReadFlag("showActionButtons")
            m_clientPath = Registry.GetValue(REGISTRY_KEY, "ClientPath", "")
        Catch ex As Exception
            utils.sapError(ex, CLASS_NAME, "LoadSettings")
        Finally
            utils.Log("leaving", CLASS_NAME, "LoadSettings")
        End Try
    End Sub

    Public Sub SaveSettings()
        Try
            utils.Log("entering", CLASS_NAME, "SaveSettings")
            Registry.SetValue(REGISTRY_KEY, "onStartup", If(onStartup, 1, 0))
            Registry.SetValue(REGISTRY_KEY, "onChange", If(onChage, 1, 0))
            Registry.SetValue(REGISTRY_KEY, "onShutdown", If(onShutdown, 1, 0))
            Registry.SetValue(REGISTRY_KEY, "showActionButtons", If(showActionButtons, 1, 0))
        Catch ex As Exception
            utils.sapError(ex, CLASS_NAME, "SaveSettings")
        Finally
            utils.Log("leaving", CLASS_NAME, "SaveSettings")
        End Try
    End Sub

    ''' <summary>
    ''' GetValue gives Nothing while the key does not exist yet, and the default while only the
    ''' value is missing.
    ''' </summary>
    Private Function ReadFlag(ByVal name As String) As Boolean
        Return CInt(If(Registry.GetValue(REGISTRY_KEY, name, 1), 1)) <> 0
    End Function
End Class
