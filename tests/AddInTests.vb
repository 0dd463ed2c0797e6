Imports System.IO.Pipes

Public Class AddInTests
    Inherits AddInTestBase
    Implements IClassFixture(Of TestRun)

    <Fact>
    Public Sub CommandBarButtonsAreAddedOnceAndRemovedOnUnload()
        ' Hosts with version 12 are expected to get command bar buttons; the tests that expect
        ' ribbon buttons use 16.0.0.0.
        Dim host = StartHost("12.0.0.6680")
        Dim bars = host.Application.ActiveExplorer.CommandBars
        ' A button left over from an earlier session is replaced, not duplicated.
        bars("Standard").Controls.Add().Tag = "sapsync"
        ThisAddInCode.Reset()

        ' Single throws if the Standard bar holds anything but one button, so a leftover control
        ' kept beside a new one fails here.
        Dim sync = bars("Standard").Controls.Cast(Of CommandBarButton).Single()
        Assert.Equal("Synchronize calendar now", sync.TooltipText)
        Assert.Equal(New Size(16, 16), CType(sync.Picture, Image).Size)
        Assert.Equal({"Calendar sync info"}, bars("Help").Controls.Cast(Of CommandBarButton).Select(Function(b) b.Caption))
        Assert.Equal({"Calendar sync tools", "Calendar sync options"}, bars("Tools").Controls.Cast(Of CommandBarButton).Select(Function(b) b.Caption))

        ' Quitting must leave no button in any bar or ribbon.
        host.Run("quit")
        Assert.Empty(host.Buttons())
    End Sub

    <Fact>
    Public Sub RibbonButtonsShowWhileActionButtonsAreOn()
        Dim host = StartHost("16.0.0.0")
        ' Labels keeps the host's order, so this checks both the labels and their order.
        Assert.Equal({"ribbon: ""Synchronize calendar now""", "ribbon: ""Calendar sync info""", "ribbon: ""Calendar sync tools""", "ribbon: ""Calendar sync options"""}, Labels(host))
        Assert.All(host.Application.ActiveExplorer.CommandBars, Sub(bar) Assert.Equal(0, bar.Controls.Count))

        ' The fourth argument turns showActionButtons off; after Reset, no ribbon button may
        ' remain.
        SaveSettings(False, False, False, False)
        ThisAddInCode.Reset()
        Assert.Empty(host.Buttons())
    End Sub

    <Fact>
    Public Sub SyncAndToolsButtonsStartTheClient()
        Dim host = StartHost("16.0.0.0")
        ' Both clicks must start the client exactly once, each with its own switch and the
        ' CalSyncData pipe name.
        Dim mark = LogLength()
        Click(host, "Synchronize calendar now")
        Click(host, "Calendar sync tools")
        Assert.Equal(1, CallsFrom(mark, "SyncClient.exe /SyncNow /DataServer=CalSyncData"))
        Assert.Equal(1, CallsFrom(mark, "SyncClient.exe /Config /DataServer=CalSyncData"))
    End Sub

    <Fact>
    Public Sub InfoOpensTheAboutDialogCentred()
        Dim host = StartHost("16.0.0.0")
        Dim shown As Form = Nothing, version As String = ""
        ' Pressing OK from inside the timer's tick closes the modal dialog, which lets Click
        ' return.
        WorkDialog(Sub() Click(host, "Calendar sync info"),
                   Sub(dialog)
                       shown = dialog
                       version = Find(Of Label)(dialog, "lblVersion").Text
                       Press(dialog, "OKButton")
                   End Sub)
        Assert.IsType(Of frmAbout)(shown)
        Assert.Equal(FormStartPosition.CenterScreen, shown.StartPosition)
        Assert.Equal("Version " & GetType(frmAbout).Assembly.GetName().Version.ToString(), version)
        Assert.Empty(Application.OpenForms)
    End Sub

    <Fact>
    Public Sub OptionsDialogSavesOnApplyAndOkButNotOnCancel()
        ' onChange on, and buttons on by default, give the expected {False, True, False, True} in
        ' CheckBoxes' order: start, change, shutdown, manual.
        Dim host = StartHost("12.0.0.6680", onChange:=True)
        Dim shown As Boolean() = Nothing, savedOnApply As Boolean
        WorkDialog(Sub() Click(host, "Calendar sync options"),
                   Sub(dialog)
                       shown = CheckBoxes(dialog)
                       Find(Of CheckBox)(dialog, "chkOnChange").Checked = False
                       Press(dialog, "cmdCancel")
                   End Sub)
        Assert.Equal({False, True, False, True}, shown)
        ' Cancel must leave the saved onChage value True.
        Assert.True(New Settings().onChage)

        WorkDialog(Sub() Click(host, "Calendar sync options"),
                   Sub(dialog)
                       Find(Of CheckBox)(dialog, "chkOnStart").Checked = True
                       Press(dialog, "cmdApply")
                       ' Read inside the dialog's loop: Apply must save onStartup while the dialog
                       ' stays open.
                       savedOnApply = New Settings().onStartup And dialog.Visible
                       Find(Of CheckBox)(dialog, "chkOnChange").Checked = False
                       Press(dialog, "cmdHelp")
                       Press(dialog, "cmdOK")
                   End Sub)
        Assert.True(savedOnApply)
        Assert.False(New Settings().onChage)
        ' The Help button is pressed above; this only checks that the help page exists beside the
        ' test binaries.
        Assert.True(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "help", "calsynce.htm")))
    End Sub

    <Fact>
    Public Sub HostOptionsPageShowsAndAppliesTheSettings()
        Dim host = StartHost("12.0.0.6680", onStartup:=True)
        Dim title As String = "", shown As Boolean() = Nothing
        ' The host's own options dialog shows the add-in's page as its first tab.
        WorkDialog(Sub() host.Run("options"),
                   Sub(dialog)
                       title = dialog.Controls.OfType(Of TabControl).Single().TabPages(0).Text
                       shown = CheckBoxes(dialog)
                       Find(Of CheckBox)(dialog, "chkManual").Checked = False
                       Press(dialog, "OK")
                   End Sub)
        Assert.Equal("Calendar Sync", title)
        Assert.Equal(title, New SAPKalPropertyPage().Caption)
        ' onStartup set and buttons left at their default give {True, False, False, True}.
        Assert.Equal({True, False, False, True}, shown)
        Assert.False(New Settings().showActionButtons)
        ' Unchecking manual and pressing the host's OK must save showActionButtons False and
        ' remove the buttons at once.
        Assert.Empty(host.Buttons())
    End Sub

    <Fact>
    Public Sub NewAndChangedItemsAreSyncedWithTheirDataWhileOnChangeIsSet()
        Dim host = StartHost("16.0.0.0", onChange:=True)
        ' A fresh GUID keeps ClientReport, which takes the last matching line of a shared log,
        ' from matching a report left by an earlier run.
        Dim subject = "Dentist " & Guid.NewGuid().ToString()
        host.Run("new " & subject)
        ' The quotes match the way Describe quotes the subject in the client's report.
        Assert.NotNull(ClientReport("OnCreate", """" & subject & """"))
        host.Run("change 1 " & subject & " moved")
        Assert.NotNull(ClientReport("OnChange", """" & subject & " moved"""))

        SaveSettings(False, False, False, True)
        ThisAddInCode.Reset()
        Dim mark = LogLength()
        host.Run("new Lunch")
        host.Run("change 2 Late lunch")
        ' With onChage off, neither a new item nor a change may start the client.
        Assert.Equal(0, CallsFrom(mark, "CallClient"))
    End Sub

    <Fact>
    Public Sub DeletedSelectedOrOpenItemsAreCheckedOnce()
        Dim host = StartHost("16.0.0.0", onChange:=True)
        host.Run("new Selected")
        host.Run("new Opened")
        host.Run("select 1")
        host.Run("open 2")
        ' The selected item is the one deleted next, so the client's lookup of this id must find
        ' nothing.
        Dim id = host.Application.ActiveExplorer.Selection(0).EntryID
        Dim mark = LogLength()
        host.Run("delete 1")
        Assert.Equal(1, CallsFrom(mark, "/CheckifDeleted /TempFile="))
        Assert.NotNull(ClientReport("CheckifDeleted", "item " & id & " no longer resolves"))
        host.Run("delete 1")
        ' Each delete is checked once, so the count from the same mark rises from 1 to 2.
        Assert.Equal(2, CallsFrom(mark, "/CheckifDeleted /TempFile="))
    End Sub

    <Fact>
    Public Sub StartupAndQuitStartTheClientOnlyWhenSet()
        ' The mark comes before StartHost because the startup call is logged while the host is
        ' constructed.
        Dim mark = LogLength()
        StartHost("16.0.0.0", onStartup:=True, onShutdown:=True).Run("quit")
        Assert.Equal(1, CallsFrom(mark, "/Startup /DataServer="))
        Assert.Equal(1, CallsFrom(mark, "/Shutdown /DataServer="))

        mark = LogLength()
        StartHost("16.0.0.0").Run("quit")
        Assert.Equal(0, CallsFrom(mark, "CallClient"))
    End Sub

    <Fact>
    Public Sub DataServerAnswersItemsAndFields()
        Dim host = StartHost("16.0.0.0")
        host.Run("new Meeting")
        ' Items is indexed from 1, so this is the only calendar item.
        Dim id As String = host.Application.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar).Items(1).EntryID
        Using pipe As New NamedPipeClientStream(".", DataServer.PipeName, PipeDirection.InOut)
            pipe.Connect(5000)
            Dim server As New SyncClient.DataServerConnection(pipe)
            ' Items answers one EntryID line per calendar item.
            Assert.Equal({"EntryID " & id}, server.Ask("Items"))
            Dim fields = server.Ask("EntryID " & id)
            Assert.Equal({"EntryID " & id, "Subject Meeting"}, fields.Take(2))
            ' An item's answer is five lines: EntryID, Subject, then Start, End and Location.
            Assert.Equal({"Start", "End", "Location"}, fields.Skip(2).Select(Function(f) f.Split(" "c)(0)))
            ' An unknown id or an unknown request gets an empty answer, yet the connection keeps
            ' serving, as the full answer below shows.
            Assert.Empty(server.Ask("EntryID 0000"))
            Assert.Empty(server.Ask("Nonsense"))
            Assert.Equal(5, server.Ask("EntryID " & id).Count)
        End Using
    End Sub

    <Fact>
    Public Sub SettingsAreKeptAndNameTheClient()
        SaveSettings(True, False, True, False)
        Dim settings As New Settings
        Assert.Equal({True, False, True, False}, {settings.onStartup, settings.onChage, settings.onShutdown, settings.showActionButtons})
        Dim beside = Path.Combine(Path.GetDirectoryName(GetType(Settings).Assembly.Location), "SyncClient.exe")
        Dim key = "HKEY_CURRENT_USER\Software\SAPKalOlAddIn"
        ' The current ClientPath is kept and put back in Finally, even when an assertion fails.
        Dim before = Microsoft.Win32.Registry.GetValue(key, "ClientPath", "")
        Try
            Microsoft.Win32.Registry.SetValue(key, "ClientPath", "")
            settings.LoadSettings()
            ' With an empty ClientPath, the client path is SyncClient.exe in the add-in assembly's
            ' folder.
            Assert.Equal(beside, settings(False))
            Microsoft.Win32.Registry.SetValue(key, "ClientPath", "/opt/client/CalClient.exe")
            settings.LoadSettings()
            Assert.Equal("/opt/client/CalClient.exe", settings(False))
        Finally
            Microsoft.Win32.Registry.SetValue(key, "ClientPath", before)
        End Try
    End Sub

    <Fact>
    Public Sub TraceLogIsSavedAndBegunAnewPastItsLimit()
        Dim mark = LogLength()
        ' 520 lines of 1,000 characters pass the 512,000-byte limit, so the log must be saved
        ' aside and begun anew during the loop.
        For i = 1 To 520
            utils.Log(utils.LogLevel.INFO, New String("x"c, 1000))
        Next
        Assert.True(LogLength() < mark + 512000)
        Assert.True(New FileInfo(Path.Combine(Path.GetTempPath(), "calsyncaddin-saved.log")).Length > 512000)
    End Sub
End Class
