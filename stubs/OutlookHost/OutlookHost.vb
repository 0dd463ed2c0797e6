' Stand-in for the host program (Outlook), which does not run here: only what the add-in needs of
' its host. It creates the stand-in Application with the Version given on its command line, loads
' the add-in (ThisAddIn) and, from Version 14 on, its ribbon, fires Startup, and then takes typed
' commands (HELP_TEXT) until "quit" or the end of its input.
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public Class Host
    Implements IRibbonUI

    Private Const HELP_TEXT As String = "commands: buttons | click <n> | items | new <subject> | change <n> <subject> | " &
        "select <n> [<n>...] | open <n> | delete <n> | options | form | press <control> | check <control> on|off | quit"

    Public ReadOnly Application As Outlook.Application
    Private ReadOnly m_addIn As New SAPKalOlAddIn.ThisAddIn
    Private ReadOnly m_ribbon As IRibbonExtensibility
    Private ReadOnly m_ribbonXml As XElement

    Public Sub New(ByVal version As String)
        Application = New Outlook.Application(version)
        For Each name In {"Standard", "Tools", "Help"}
            Application.ActiveExplorer.CommandBars.Add(name)
        Next
        If New Version(version).Major >= 14 Then
            m_ribbon = m_addIn.CreateRibbonExtensibilityObject()
            m_ribbonXml = XElement.Parse(m_ribbon.GetCustomUI("Microsoft.Outlook.Explorer"))
            Callback(m_ribbonXml, "onLoad", Me)
        End If
        m_addIn.Startup(Application)
        Application.RaiseStartup()
        Console.WriteLine("Outlook {0} with the add-in; {1}", version, HELP_TEXT)
    End Sub

    Private ReadOnly Property Calendar As Outlook.Items
        Get
            Return Application.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar).Items
        End Get
    End Property

    ''' <summary>
    ''' Runs one typed command. False once the host has quit.
    ''' </summary>
    Public Function Run(ByVal line As String) As Boolean
        Dim words = line.Trim().Split({" "c}, 2)
        Dim rest = If(words.Length > 1, words(1), "")
        Try
            Select Case words(0)
                Case ""
                Case "buttons"
                    Dim all = Buttons()
                    For i = 0 To all.Count - 1
                        Console.WriteLine("{0}. {1}", i + 1, all(i).Item1)
                    Next
                Case "click"
                    Buttons()(CInt(rest) - 1).Item2.Invoke()
                Case "items"
                    For i = 1 To Calendar.Count
                        Console.WriteLine("{0}. {1} {2:g} {3}", i, Calendar(i).Subject, Calendar(i).Start, Calendar(i).EntryID)
                    Next
                Case "new"
                    Dim item = Calendar.Add()
                    item.Subject = rest
                    item.Start = Date.Today.AddDays(1).AddHours(9)
                    item.End = item.Start.AddHours(1)
                    item.Save()
                    Console.WriteLine("made item {0}", Calendar.Count)
                Case "change"
                    Dim parts = rest.Split({" "c}, 2)
                    Calendar(CInt(parts(0))).Subject = parts(1)
                    Calendar(CInt(parts(0))).Save()
                Case "select"
                    Application.ActiveExplorer.Select(rest.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(n) CObj(Calendar(CInt(n)))).ToArray())
                Case "open"
                    Application.Inspectors.Add(Calendar(CInt(rest)))
                Case "delete"
                    Calendar(CInt(rest)).Delete()
                Case "options"
                    ShowOptionsDialog()
                Case "form"
                    ListControls(TopForm(), "")
                Case "press"
                    CType(FindControl(rest), Button).PerformClick()
                Case "check"
                    Dim parts = rest.Split(" "c)
                    CType(FindControl(parts(0)), CheckBox).Checked = (parts(1) = "on")
                Case "quit"
                    Quit()
                    Return False
                Case Else
                    Console.WriteLine("unknown command {0}; {1}", words(0), HELP_TEXT)
            End Select
        Catch ex As Exception
            Console.WriteLine("cannot run ""{0}"": {1}", line, ex.Message)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' The add-in's buttons that can be seen, each with what clicking it does: the command bars'
    ''' below Version 14, the ribbon's from 14 on.
    ''' </summary>
    Public Function Buttons() As List(Of Tuple(Of String, Action))
        Dim all As New List(Of Tuple(Of String, Action))
        If m_ribbonXml Is Nothing Then
            For Each bar In Application.ActiveExplorer.CommandBars
                For Each button As CommandBarButton In bar.Controls
                    all.Add(Tuple.Create(String.Format("{0} bar: ""{1}"" tooltip ""{2}"" {3}", bar.Name, button.Caption, button.TooltipText,
                                                       If(button.Picture Is Nothing, "", "picture " & button.Picture.Size.ToString())), CType(AddressOf button.Execute, Action)))
                Next
            Next
        Else
            For Each element In m_ribbonXml.Descendants().Where(Function(e) e.Name.LocalName = "button")
                Dim control As New RibbonControl(element)
                If Callback(element, "getVisible", control) Then
                    all.Add(Tuple.Create("ribbon: """ & CStr(Callback(element, "getLabel", control)) & """", CType(Sub() Callback(element, "onAction", control), Action)))
                End If
            Next
        End If
        Return all
    End Function

    ''' <summary>
    ''' Calls the add-in's method that the ribbon XML names in this attribute.
    ''' </summary>
    Private Function Callback(ByVal element As XElement, ByVal attribute As String, ByVal argument As Object) As Object
        Return CallByName(m_ribbon, element.Attribute(attribute).Value, CallType.Method, argument)
    End Function

    Public Sub Invalidate() Implements IRibbonUI.Invalidate
        Console.WriteLine("ribbon refreshed")
    End Sub

    Private Class RibbonControl
        Implements IRibbonControl
        Public ReadOnly Property Id As String Implements IRibbonControl.Id
        Public ReadOnly Property Tag As String Implements IRibbonControl.Tag
        Public Sub New(ByVal element As XElement)
            Id = element.Attribute("id").Value
            Tag = element.Attribute("tag").Value
        End Sub
    End Class

    ''' <summary>
    ''' The host's options dialog: a tab for each page that OptionsPagesAdd adds. OK and Apply call
    ''' each page's Apply.
    ''' </summary>
    Private Sub ShowOptionsDialog()
        Dim pages As New Outlook.PropertyPages
        Application.RaiseOptionsPagesAdd(pages)
        Using dialog As New Form With {.Name = "Options", .Text = "Options", .ClientSize = New Drawing.Size(440, 320)}
            Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
            For i = 0 To pages.Pages.Count - 1
                tabs.TabPages.Add(New TabPage(pages.Titles(i)))
                tabs.TabPages(i).Controls.Add(pages.Pages(i))
            Next
            Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 32}
            For Each name In {"Apply", "Cancel", "OK"}
                Dim button As New Button With {.Name = name, .Text = name}
                AddHandler button.Click, Sub()
                                             If name <> "Cancel" Then pages.Pages.ForEach(Sub(page) CType(page, Outlook.PropertyPage).Apply())
                                             If name <> "Apply" Then dialog.Close()
                                         End Sub
                bar.Controls.Add(button)
            Next
            dialog.Controls.Add(tabs)
            dialog.Controls.Add(bar)
            dialog.ShowDialog()
        End Using
    End Sub

    Private Function TopForm() As Form
        Return System.Windows.Forms.Application.OpenForms.Cast(Of Form).Last()
    End Function
    Private Function FindControl(ByVal name As String) As Control
        Return TopForm().Controls.Find(name, True).First()
    End Function
    Private Sub ListControls(ByVal parent As Control, ByVal indent As String)
        Console.WriteLine("{0}{1} ""{2}"" at {3} {4}{5}", indent, parent.Name, parent.Text, parent.Location, parent.Size,
                          If(TypeOf parent Is CheckBox, If(CType(parent, CheckBox).Checked, " [x]", " [ ]"), ""))
        For Each child As Control In parent.Controls
            ListControls(child, indent & "  ")
        Next
    End Sub

    ''' <summary>
    ''' As the host quits: its explorer closes, Quit is raised and the add-in is unloaded.
    ''' </summary>
    Private Sub Quit()
        Application.ActiveExplorer.Close()
        Application.RaiseQuit()
        m_addIn.Shutdown()
    End Sub
End Class

Module Program
    Private m_host As Host
    Private ReadOnly m_commands As New Concurrent.BlockingCollection(Of String)
    Private m_timer As System.Windows.Forms.Timer

    Sub Main(ByVal args() As String)
        m_host = New Host(If(args.Length > 0, args(0), "16.0.0.0"))
        Dim reader As New Thread(Sub()
                                     Dim line = Console.ReadLine()
                                     Do While line IsNot Nothing
                                         m_commands.Add(line)
                                         line = Console.ReadLine()
                                     Loop
                                     m_commands.Add("quit")
                                 End Sub)
        reader.IsBackground = True
        reader.Start()
        StartTimer()
        System.Windows.Forms.Application.Run()
        ' The host goes on a moment after Quit, so a client started then still reaches the data server.
        Thread.Sleep(3000)
    End Sub

    ''' <summary>
    ''' The commands run on this thread from a timer. A timer does not tick while its own Tick runs,
    ''' so each command's timer is first replaced: the new one ticks on in a dialog that the command
    ''' opens, and typed commands can work that dialog.
    ''' </summary>
    Private Sub StartTimer()
        m_timer = New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler m_timer.Tick, AddressOf RunNext
        m_timer.Start()
    End Sub
    Private Sub RunNext(ByVal sender As Object, ByVal e As EventArgs)
        Dim line As String = Nothing
        If Not m_commands.TryTake(line) Then Exit Sub
        CType(sender, System.Windows.Forms.Timer).Dispose()
        StartTimer()
        If Console.IsInputRedirected Then Console.WriteLine("> " & line)
        If Not m_host.Run(line) Then
            m_timer.Stop()
            System.Windows.Forms.Application.ExitThread()
        End If
    End Sub
End Module
