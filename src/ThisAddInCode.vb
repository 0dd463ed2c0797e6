' Connects a SAP calendar-sync client to Outlook. AddInStartup stores the application, loads
' Settings, refreshes the ribbon, starts DataServer, hooks the default calendar's Items, Explorer
' and Inspectors events, and adds classic command bar buttons on Outlook versions below 14.
' Calendar item events, button clicks and ribbon calls all end in CallClient, which starts the
' external client with a slash action and, for item events, a temp file naming the item. The
' shared collections m_selectedItems and m_inspectorItems hold entry IDs of calendar items
' currently selected or open, so that after an ItemRemove event the deleted item can be found by
' lookup. AddInStartup must run first, because every handler reads the shared settings or
' collections it creates.
Imports System.Resources
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports SAPKalOlAddIn.utils
Imports System.IO

Public Class ThisAddInCode

    ''' <summary>
    ''' Class name passed to every entering, leaving and error log call in this class.
    ''' </summary>
    Private Const CLASS_NAME As String = "ThisAddIn"
    ''' <summary>
    ''' Tag values mark the add-in's own command bar controls, so CleanupControls can find and
    ''' delete them by tag alone.
    ''' </summary>
    Private Const TAG_CALSYNC_BUTTON As String = "sapsync"
    Private Const TAG_CALSYNC_TOOLS_BUTTON As String = "calsynctools"
    Private Const TAG_CALSYNC_INFO_BUTTON As String = "calsyncinfo"
    Private Const TAG_CALSYNC_OPTIONS_BUTTON As String = "calsyncoptions"

    Private Shared optionPage As Outlook.PropertyPage

    Private Shared WithEvents m_Explorer As Outlook.Explorer
    Private Shared WithEvents m_ActiveExplorer As Outlook.ExplorerEvents_10_Event
    Private Shared WithEvents m_Calendar As Outlook.MAPIFolder
    Public Shared WithEvents m_CalItems As Outlook.Items
    Public Shared WithEvents m_Inspector As Outlook.Inspector
    Public Shared WithEvents m_Inspectors As Outlook.Inspectors
    Public Shared WithEvents m_ns As Outlook.NameSpace
    Private Shared WithEvents m_SyncButton As CommandBarButton
    Private Shared WithEvents m_SyncToolsButton As CommandBarButton
    Private Shared WithEvents m_InfoButton As CommandBarButton
    Private Shared WithEvents m_OptionsToolsButton As CommandBarButton
    Private Shared m_application As Outlook.Application
    Private Shared m_settings As Settings
    ''' <summary>
    ''' Command bar names, tooltip and captions are read from this resource set by the RESKEY_
    ''' constants below rather than written in code.
    ''' </summary>
    Private Shared m_resmanager As ResourceManager = New ResourceManager("SAPKalOlAddIn.SAPKalOlAddin", GetType(ThisAddIn).Assembly)
    Private Shared m_lastCreated As String
    Private Shared m_inspectorItems As Collection
    Private Shared m_selectedItems As Collection
    Private Shared m_ribbon As SAPKalRibbon
    
    ''' <summary>
    ''' Resource keys; the three bar-name keys must resolve to the exact names the CommandBars
    ''' collection uses, or the lookups in AddCalSyncCommandButtons fail.
    ''' </summary>
    Const RESKEY_STANDARDBAR_NAME As String = "StandardBarName"
    Const RESKEY_TOOLBAR_NAME As String = "ToolBarName"
    Const RESKEY_HELPBAR_NAME As String = "HelpBarName"
    Const RESKEY_SYNCBUTTON_TOOLTIP As String = "SyncButtonToolTip"
    Const RESKEY_SYNCINFO_CAPTION As String = "SyncInfoCaption"
    Const RESKEY_SYNCTOOLSMENU_CAPTION As String = "SyncToolsMenuCaption"
    Const RESKEY_PROPERTYPAGE_HEADER As String = "PropertyPageHeader"
    Const RESKEY_OPTIONSTOOLSMENU_CAPTION As String = "OptionsToolsMenuCaption"

    ''' <summary>
    ''' Buttons are removed before the log is closed, so the removal's own log lines are still
    ''' written; a failure while closing the log is ignored.
    ''' </summary>
    Public Shared Sub AddInShutdown(ByVal MyApplication As Outlook.Application)
        m_application = MyApplication
        utils.Log(LogLevel.INFO, ">>>> SAP CalSync Outlook-Add-In Shutdown")
        RemoveCalSyncCommandButtons()
        Try
            utils.CloseLog()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Settings are created before the ribbon is given them, so its Refresh reads loaded values; a
    ''' ribbon failure is logged and startup continues.
    ''' </summary>
    Public Shared Sub AddInStartup(ByVal MyApplication As Outlook.Application, ribbon As SAPKalRibbon)
        m_application = MyApplication
        m_ribbon = ribbon
        utils.Log(LogLevel.INFO, ">>>> SAP CalSync Outlook-Add-In Startup")
        m_Inspector = m_application.ActiveInspector
        m_ActiveExplorer = m_application.ActiveExplorer
        m_settings = New Settings
        utils.Log(LogLevel.INFO, "Settings loaded")
        Try
            If m_ribbon IsNot Nothing Then
                m_ribbon.Settings = m_settings
                m_ribbon.Refresh()
            End If
        Catch ex As Exception
            utils.Log(LogLevel.ERR, "Failed to update ribbon: " + ex.Message)
        End Try

        ' Started before GetCalendar hooks the item events; CallClient appends DataServer.PipeName
        ' only when it is non-empty.
        DataServer.RunServer()

        GetCalendar()
        AddCalSyncCommandButtons()

        ' Both entry ID sets start empty here; the inspector, selection and remove handlers all
        ' read or change them.
        m_inspectorItems = New Collection
        m_selectedItems = New Collection
    End Sub
    ''' <summary>
    ''' Reloads values into the same Settings object the ribbon was given at startup, so Refresh
    ''' sees the new values without a new assignment; the buttons are then rebuilt to match
    ''' showActionButtons.
    ''' </summary>
    Public Shared Sub Reset()
        Try
            utils.Log("entering", CLASS_NAME, "Reset")
            m_settings.LoadSettings()
            If m_ribbon IsNot Nothing Then
                m_ribbon.Refresh()
            End If
            AddCalSyncCommandButtons()
        Catch ex As Exception
            utils.Log(LogLevel.ERR, "Reset: " & ex.Message)
        Finally
            utils.Log("leaving", CLASS_NAME, "Reset")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every control on the bar whose Tag equals the given tag, including ones not held in
    ''' the shared button fields, such as ones left on the bar before this call. Controls are late
    ''' bound as Object, and an error on one control is swallowed so the loop goes on to the rest.
    ''' </summary>
    Private Shared Sub CleanupControls(ByRef cb As CommandBar, tag As String)
        For Each tbbt As Object In cb.Controls
            Try
                If tbbt.Tag = tag Then
                    tbbt.Delete()
                End If
            Catch ex As Exception

            End Try
        Next
    End Sub
    ''' <summary>
    ''' Outlook 14 and later use the ribbon, so nothing is built there; below that, old buttons are
    ''' removed and the tagged controls swept before new ones are added, so repeated calls from
    ''' Reset never duplicate buttons.
    ''' </summary>
    Private Shared Sub AddCalSyncCommandButtons()
        Try
            utils.Log("entering", CLASS_NAME, "AddCalSyncCommandButtons")

            Dim ver = New System.Version(m_application.Version)
            If ver.Major >= 14 Then
                Exit Sub
            End If

            RemoveCalSyncCommandButtons()
            Dim cbs As CommandBars = m_ActiveExplorer.CommandBars
            ' A bar name missing from the resources or from CommandBars throws here, and the Catch
            ' below logs it, leaving no buttons.
            Dim cbStandard As CommandBar = cbs.Item(m_resmanager.GetString(RESKEY_STANDARDBAR_NAME))
            Dim cbTool As CommandBar = cbs.Item(m_resmanager.GetString(RESKEY_TOOLBAR_NAME))
            Dim cbHelp As CommandBar = cbs.Item(m_resmanager.GetString(RESKEY_HELPBAR_NAME))

            CleanupControls(cbStandard, TAG_CALSYNC_BUTTON)
            CleanupControls(cbHelp, TAG_CALSYNC_INFO_BUTTON)
            CleanupControls(cbTool, TAG_CALSYNC_TOOLS_BUTTON)
            CleanupControls(cbTool, TAG_CALSYNC_OPTIONS_BUTTON)

            ' With showActionButtons off, the sweep above has already cleared the bars, so turning
            ' the option off and calling Reset hides the buttons.
            If m_settings.showActionButtons Then

                If ver.Major < 14 Then
                    m_SyncButton = cbStandard.Controls.Add
                    m_SyncButton.Tag = TAG_CALSYNC_BUTTON
                    m_SyncButton.Style = MsoButtonStyle.msoButtonIcon
                    m_SyncButton.BeginGroup = True 'material trennen von anderen Buttons
                    m_SyncButton.TooltipText = m_resmanager.GetString(RESKEY_SYNCBUTTON_TOOLTIP)
                    m_SyncButton.Picture = ConvertImage.getImage()
                End If

                m_InfoButton = cbHelp.Controls.Add
                m_InfoButton.Tag = TAG_CALSYNC_INFO_BUTTON
                m_InfoButton.Style = MsoButtonStyle.msoButtonCaption
                m_InfoButton.BeginGroup = True
                m_InfoButton.Caption = m_resmanager.GetString(RESKEY_SYNCINFO_CAPTION)

                m_SyncToolsButton = cbTool.Controls.Add
                m_SyncToolsButton.Tag = TAG_CALSYNC_TOOLS_BUTTON
                m_SyncToolsButton.Style = MsoButtonStyle.msoButtonCaption
                m_SyncToolsButton.BeginGroup = True
                m_SyncToolsButton.Caption = m_resmanager.GetString(RESKEY_SYNCTOOLSMENU_CAPTION)

                m_OptionsToolsButton = cbTool.Controls.Add
                m_OptionsToolsButton.Tag = TAG_CALSYNC_OPTIONS_BUTTON
                m_OptionsToolsButton.Style = MsoButtonStyle.msoButtonCaption
                m_OptionsToolsButton.Caption = m_resmanager.GetString(RESKEY_OPTIONSTOOLSMENU_CAPTION)

            End If
        Catch ex As Exception
            utils.Log(LogLevel.ERR, "AddIn.AddCalSyncCommandButtons: " & ex.Message)
        Finally
            utils.Log("leaving", CLASS_NAME, "AddCalSyncCommandButtons")
        End Try

    End Sub
    ''' <summary>
    ''' ByRef lets this clear the shared field itself, so a second call for the same field does
    ''' nothing; a failed Delete is logged and the field keeps its reference.
    ''' </summary>
    Private Shared Sub RemoveCalSyncCommandButton(ByRef button As CommandBarButton)
        Try
            If button IsNot Nothing Then
                button.Delete()
                button = Nothing
            End If
        Catch ex As Exception
            utils.Log(LogLevel.ERR, "Failed to remove command button: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Each of the four buttons is removed in its own guarded call, so one failing deletion does
    ''' not stop the others.
    ''' </summary>
    Public Shared Sub RemoveCalSyncCommandButtons()
        Try
            utils.Log("entering", CLASS_NAME, "RemoveCalSyncCommandButtons")
            RemoveCalSyncCommandButton(m_SyncButton)
            RemoveCalSyncCommandButton(m_InfoButton)
            RemoveCalSyncCommandButton(m_SyncToolsButton)
            RemoveCalSyncCommandButton(m_OptionsToolsButton)
        Catch ex As Exception
            utils.Log(LogLevel.ERR, "AddIn.RemoveCalSyncCommandButtons: " & ex.Message)
        Finally
            utils.Log("leaving", CLASS_NAME, "RemoveCalSyncCommandButtons")
        End Try
    End Sub
    ''' <summary>
    ''' Adds the add-in's page to Outlook's options dialog under the header text from the resources.
    ''' </summary>
    Public Shared Sub ApplicationOptionsPagesAdd(ByVal MyApplication As Outlook.Application, ByVal Pages As Outlook.PropertyPages)
        Try
            utils.Log("entering", CLASS_NAME, "ApplicationOptionsPagesAdd")
            m_application = MyApplication
            Dim optionsPage As New SAPKalPropertyPage(m_application)
            optionsPage.Visible = True
            Pages.Add(optionsPage, m_resmanager.GetString(RESKEY_PROPERTYPAGE_HEADER))
        Catch ex As Exception
            utils.sapError(ex, CLASS_NAME, "ApplicationOptionsPagesAdd")
        Finally
            utils.Log("leaving", CLASS_NAME, "ApplicationOptionsPagesAdd")
        End Try
    End Sub
    ''' <summary>
    ''' If the namespace is Nothing the error is logged and the GetDefaultFolder call then throws
    ''' into the Catch, so m_Calendar and m_CalItems stay unset and no calendar item events are
    ''' hooked.
    ''' </summary>
    Private Shared Sub GetCalendar()
        Try
            utils.Log("entering", CLASS_NAME, "GetCalendar")
            m_ns = m_application.GetNamespace("MAPI")
            If m_ns Is Nothing Then
                utils.Log(LogLevel.ERR, "AddIn.GetCalendar: namespace is nothing!")
            End If
            m_Inspectors = m_application.Inspectors
            m_Calendar = m_ns.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderCalendar)
            If m_Calendar Is Nothing Then
                utils.Log(LogLevel.ERR, "AddIn.GetCalendar: calendar is nothing!")
            End If
            ' Only the first explorer is watched for selection changes.
            m_Explorer = m_application.Explorers(1)
            m_CalItems = m_Calendar.Items
        Catch ex As Exception
            utils.sapError(ex, CLASS_NAME, "GetCalendar")
        Finally
            utils.Log("leaving", CLASS_NAME, "GetCalendar")
        End Try
    End Sub
    ''' <summary>
    ''' Closing the watched explorer removes the buttons it carried.
    ''' </summary>
    Private Shared Sub m_ActiveExplorer_Close() Handles m_ActiveExplorer.Close
        Try
            utils.Log("entering", CLASS_NAME, "m_ActiveExplorer_Close")
            RemoveCalSyncCommandButtons()
        Finally
            utils.Log("leaving", CLASS_NAME, "m_ActiveExplorer_Close")
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the inspector set from every open inspector, not only the new one; IDs already in
    ''' the selection set are skipped, and the Contains check also keeps Add from throwing on a
    ''' duplicate key.
    ''' </summary>
    Private Shared Sub m_Inspectors_NewInspector() Handles m_Inspectors.NewInspector
        Try
            utils.Log("entering", CLASS_NAME, "m_Inspectors_NewInspector")
            ' Cleared first so items whose inspectors were closed drop out of the set.
            m_inspectorItems.Clear()
            For Each inspector As Outlook.Inspector In m_application.Inspectors
                Dim item = inspector.CurrentItem
                ' Each ID is stored with itself as key, which is what lets Contains test for it.
                If isCalendarItem(item) And Not m_selectedItems.Contains(inspector.CurrentItem.EntryID) And Not m_inspectorItems.Contains(inspector.CurrentItem.EntryID) Then
                    m_inspectorItems.Add(inspector.CurrentItem.EntryID, inspector.CurrentItem.EntryID)
                End If
            Next
        Catch ex As Exception
            utils.sapError(ex, CLASS_NAME, "m_Inspectors_NewInspector")
        Finally
            utils.Log("leaving", CLASS_NAME, "m_Inspectors_NewInspector")
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the selection set from the explorer's current selection; IDs already held for open
    ''' inspectors are skipped, so neither handler adds an ID the other set holds.
    ''' </summary>
    Private Shared Sub m_Explorer_SelectionChange() Handles m_Explorer.SelectionChange
        Try
            utils.Log("entering", CLASS_NAME, "m_Explorer_SelectionChange")
            ' An empty selection leaves the previous set untouched, so those IDs stay available to
            ' RemoveItems.
            If m_Explorer.Selection.Count = 0 Then
                Exit Sub
            End If
            m_selectedItems.Clear()
            For Each item As Object In m_Explorer.Selection
                If isCalendarItem(item) And Not m_inspectorItems.Contains(item.EntryID) And Not m_selectedItems.Contains(item.EntryID) Then
                    m_selectedItems.Add(item.EntryID, item.EntryID)
                End If
            Next
        Catch ex As Exception
            utils.sapError(ex, CLASS_NAME, "m_Explorer_SelectionChange")
        Finally
            utils.Log("leaving", CLASS_NAME, "m_Explorer_SelectionChange")
        End Try
    End Sub
    ''' <summary>
    ''' The onChage setting gates item creation as well as change and removal; when it is off
    ''' nothing is logged or sent.
    ''' </summary>
    Private Shared Sub m_CalItems_ItemAdd(ByVal Item As Object) Handles m_CalItems.ItemAdd
        If m_settings.onChage Then
            Try
                utils.Log("entering", CLASS_NAME, "m_CalItems_ItemAdd")
                ' The new item's entry ID is kept here before the client is called with the
                ' OnCreate action.
                m_lastCreated = Item.EntryID
                startItemSync(Item, "OnCreate")
            Catch ex As Exception
                utils.sapError(ex, CLASS_NAME, "m_CalItems_ItemAdd")
            Finally
                utils.Log("leaving", CLASS_NAME, "m_CalItems_ItemAdd")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Each change of a calendar item starts one client process with the OnChange action, provided
    ''' onChage is set.
    ''' </summary>
    Private Shared Sub m_CalItems_ItemChange(ByVal Item As Object) Handles m_CalItems.ItemChange

        Try
            utils.Log("entering", CLASS_NAME, "m_CalItems_ItemChange")
            If Not m_settings.onChage Then Exit Sub
            startItemSync(Item, "OnChange")
        Catch ex As Exception
            utils.sapError(ex, CLASS_NAME, "m_CalItems_ItemChange")
        Finally
            utils.Log("leaving", CLASS_NAME, "m_CalItems_ItemChange")
        End Try
    End Sub
    ''' <summary>
    ''' ItemRemove gives no item, so each tracked ID in both sets is looked up to find which one no
    ''' longer resolves.
    ''' </summary>
    Private Shared Sub m_CalItems_ItemRemove() Handles m_CalItems.ItemRemove
        Try
            utils.Log("entering", CLASS_NAME, "m_CalItems_ItemRemove")
            If Not m_settings.onChage Then Exit Sub
            RemoveItems(m_selectedItems)
            RemoveItems(m_inspectorItems)
        Catch ex As Exception
            utils.sapError(ex, CLASS_NAME, "m_CalItems_ItemRemove")
        Finally
            utils.Log("leaving", CLASS_NAME, "m_CalItems_ItemRemove")
        End Try
    End Sub
    ''' <summary>
    ''' For each ID that no longer resolves, the client gets the CheckifDeleted action with a temp
    ''' file naming that ID, and the ID leaves the set; IDs that still resolve stay.
    ''' </summary>
    Private Shared Sub RemoveItems(itemIDs As Collection)
        For Each itemId As String In itemIDs
            If itemDeleted(itemId) Then
                startItemSyncByEntryId(itemId, "CheckifDeleted")
                itemIDs.Remove(itemId)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Only when onShutdown is set is the client told Shutdown and the log closed; otherwise the
    ''' log stays open here.
    ''' </summary>
    Public Shared Sub ApplicationQuit(ByVal MyApplication As Outlook.Application)
        m_application = MyApplication
        If m_settings.onShutdown Then
            Try
                utils.Log("entering", CLASS_NAME, "ApplicationQuit")
                CallClient("Shutdown")
            Catch ex As Exception
                utils.sapError(ex, CLASS_NAME, "ApplicationQuit")
            Finally
                utils.Log("leaving", CLASS_NAME, "ApplicationQuit")
            End Try
            Try
                utils.CloseLog()
            Catch
            End Try
        End If
    End Sub
    ''' <summary>
    ''' The application argument is not read; this depends on m_settings already existing, so it
    ''' must follow AddInStartup.
    ''' </summary>
    Public Shared Sub ApplicationStartup(ByVal application As Outlook.Application)
        If m_settings.onStartup Then
            Try
                utils.Log("entering", CLASS_NAME, "ApplicationStartup")
                CallClient("Startup")
            Catch ex As Exception
                utils.sapError(ex, CLASS_NAME, "ApplicationStartup")
            Finally
                utils.Log("leaving", CLASS_NAME, "ApplicationStartup")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Sends SyncNow with no temp file; the button click and any other caller share this path and
    ''' its error reporting.
    ''' </summary>
    Public Shared Sub SyncNow()
        Try
            utils.Log("entering", CLASS_NAME, "SyncNow")
            CallClient("SyncNow")
        Catch ex As Exception
            utils.sapError(ex, CLASS_NAME, "SyncNow")
        Finally
            utils.Log("leaving", CLASS_NAME, "SyncNow")
        End Try
    End Sub
    Private Shared Sub m_SyncButton_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles m_SyncButton.Click
        SyncNow()
    End Sub
    ''' <summary>
    ''' The About form is shown modally and disposed in the inner Finally even if ShowDialog throws;
    ''' a Dispose error is swallowed, other errors reach sapError.
    ''' </summary>
    Public Shared Sub ShowInfo()
        Dim frm As frmAbout = Nothing
        Try
            utils.Log("entering", CLASS_NAME, "ShowInfo")
            Try
                frm = New frmAbout
                frm.StartPosition = Windows.Forms.FormStartPosition.CenterScreen
                frm.ShowDialog()
            Finally
                If Not IsNothing(frm) Then
                    Try
                        frm.Dispose()
                    Catch
                    End Try
                End If
            End Try
        Catch ex As Exception
            utils.sapError(ex, CLASS_NAME, "ShowInfo")
        Finally
            utils.Log("leaving", CLASS_NAME, "ShowInfo")
        End Try
    End Sub
    Private Shared Sub m_InfoButton_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles m_InfoButton.Click
        ShowInfo()
    End Sub
    ''' <summary>
    ''' The tools entry does not open a local form; it starts the client with the Config action.
    ''' </summary>
    Public Shared Sub ShowTools()
        Try
            utils.Log("entering", CLASS_NAME, "ShowTools")
            CallClient("Config")
        Catch ex As Exception
            utils.sapError(ex, CLASS_NAME, "ShowTools")
        Finally
            utils.Log("leaving", CLASS_NAME, "ShowTools")
        End Try
    End Sub
    Private Shared Sub m_SyncToolsButton_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles m_SyncToolsButton.Click
        ShowTools()
    End Sub
    ''' <summary>
    ''' Same modal show-and-dispose pattern as ShowInfo; the form gets the application before it is
    ''' shown.
    ''' </summary>
    Public Shared Sub ShowOptions()
        Dim frmOptions As SAPKalPropertyPageForm = Nothing
        Try
            utils.Log("entering", CLASS_NAME, "ShowOptions")
            Try
                frmOptions = New SAPKalPropertyPageForm
                frmOptions.MyApplication = m_application
                frmOptions.StartPosition = Windows.Forms.FormStartPosition.CenterScreen
                frmOptions.ShowDialog()
            Finally
                If Not IsNothing(frmOptions) Then
                    Try
                        frmOptions.Dispose()
                    Catch
                    End Try
                End If
            End Try
        Catch ex As Exception
            utils.sapError(ex, CLASS_NAME, "ShowOptions")
        Finally
            utils.Log("leaving", CLASS_NAME, "ShowOptions")
        End Try
    End Sub
    Private Shared Sub m_OptionsToolsButton_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean) Handles m_OptionsToolsButton.Click
        ShowOptions()
    End Sub
    ''' <summary>
    ''' The cast to AppointmentItem throws for any other item type, and that error is only logged.
    ''' Both writeTempFile arguments are the entry ID. For action OnChange the client is started
    ''' with /OnChange /TempFile= followed by the quoted temp path.
    ''' </summary>
    Private Shared Sub startItemSync(ByVal Item As Object, ByVal action As String)
        Dim appItem As Outlook.AppointmentItem = Nothing
        Dim filename As String = ""
        Try
            appItem = Item
            filename = writeTempFile(appItem.EntryID, appItem.EntryID)
            CallClient(action, filename)
        Catch ex As Exception
            utils.Log(LogLevel.ERR, "AddIn.startItemSync: " + ex.Message + ". Filename = """ + filename + """; Aktion = " + action)
        End Try
    End Sub
    ''' <summary>
    ''' Used when only the ID is left, as after a deletion, where no item object can be read.
    ''' </summary>
    Private Shared Sub startItemSyncByEntryId(ByVal EntryId As String, ByVal action As String)
        Dim filename As String = ""
        Try
            filename = writeTempFile(EntryId, EntryId)
            CallClient(action, filename)
        Catch ex As Exception
            utils.Log(LogLevel.ERR, "AddIn.startItemSyncByEntryId: " + ex.Message + ". Filename = """ + filename + """; Aktion = " + action)
        End Try


    End Sub

    ''' <summary>
    ''' GetTempFileName creates a new empty file with a unique name, which is opened for writing and
    ''' given two lines, StoreID then EntryID, each a label, one space and the value. On a write
    ''' failure the path is still returned, so the caller starts the client with that file; if
    ''' GetTempFileName itself fails, Nothing is returned.
    ''' </summary>
    Private Shared Function writeTempFile(EntryID As String, StoreID As String) As String
        Dim filename As String = Nothing
        Dim fileStream As FileStream = Nothing
        Dim streamWriter As StreamWriter = Nothing
        Try
            filename = Path.GetTempFileName()
            fileStream = New FileStream(filename, FileMode.OpenOrCreate, FileAccess.Write)
            streamWriter = New StreamWriter(fileStream)
            streamWriter.WriteLine("StoreID " + StoreID)
            streamWriter.WriteLine("EntryID " + EntryID)
        Catch ex As Exception
            utils.Log(LogLevel.ERR, "AddIn.writeTempFile: " + ex.Message + ". Filename = " + filename)
        Finally
            ' Closing the writer flushes the two lines; closing the stream after it does no harm.
            If streamWriter IsNot Nothing Then
                streamWriter.Close()
            End If
            If fileStream IsNot Nothing Then
                fileStream.Close()
            End If
        End Try
        Return filename
    End Function
    ''' <summary>
    ''' Only AppointmentItem counts; every other Outlook item type gives False.
    ''' </summary>
    Private Shared Function isCalendarItem(ByRef Item As Object) As Boolean
        Return TypeOf (Item) Is Outlook.AppointmentItem
    End Function
    ''' <summary>
    ''' Any error from GetItemFromID counts as deleted, not only a missing item; a lookup that
    ''' succeeds returns False.
    ''' </summary>
    Private Shared Function itemDeleted(ByRef EntryId As String) As Boolean
        On Error GoTo Deleted
        m_ns.GetItemFromID(EntryId)
        Return False
Deleted:
        Return True
    End Function
    ''' <summary>
    ''' Builds the command line from the action, e.g. SyncNow with PipeName p1 gives /SyncNow
    ''' /DataServer=p1, and an empty PipeName gives /SyncNow alone. The program started is the value
    ''' m_settings(False) returns; a Process.Start failure is not caught here and reaches the
    ''' caller's Catch.
    ''' </summary>
    Public Shared Sub CallClient(ByVal strAction As String)
        Dim cmdLine As String
        cmdLine = "/" + strAction
        If Len(DataServer.PipeName) > 0 Then
            cmdLine = String.Concat(cmdLine, " /DataServer=" + DataServer.PipeName)
        End If
        utils.Log(utils.LogLevel.INFO, "CallClient " + m_settings(False) + " " + cmdLine)
        Process.Start(m_settings(False), cmdLine)
    End Sub
    ''' <summary>
    ''' The temp path is wrapped in Chr(34) quotes so a path with spaces stays one argument; e.g.
    ''' OnCreate with PipeName p1 gives /OnCreate /TempFile= followed by the quoted path, then
    ''' /DataServer=p1.
    ''' </summary>
    Public Shared Sub CallClient(ByVal strAction As String, ByVal strTempFileName As String)
        Dim cmdLine As String
        cmdLine = "/" & strAction & " /TempFile=" & Chr(34) & strTempFileName & Chr(34)
        If Len(DataServer.PipeName) > 0 Then
            cmdLine = String.Concat(cmdLine, " /DataServer=" + DataServer.PipeName)
        End If
        utils.Log(utils.LogLevel.INFO, "CallClient " + m_settings(False) + " " + cmdLine)
        Process.Start(m_settings(False), cmdLine)
    End Sub
End Class
