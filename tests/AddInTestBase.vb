Imports System.Threading

''' <summary>
''' Starts the add-in in the host stand-in with chosen settings, and reads what it did from its trace
''' log, from the sync client's report and from the dialogs it opens.
''' </summary>
Public MustInherit Class AddInTestBase
    Protected Shared ReadOnly LogFile As String = Path.Combine(Path.GetTempPath(), "calsyncaddin.log")
    Private Shared ReadOnly ClientLogFile As String = Path.Combine(Path.GetTempPath(), "calsyncclient.log")

    Protected Shared Sub SaveSettings(ByVal onStartup As Boolean, ByVal onChange As Boolean, ByVal onShutdown As Boolean, ByVal buttons As Boolean)
        Dim settings As New Settings With {.onStartup = onStartup, .onChage = onChange, .onShutdown = onShutdown, .showActionButtons = buttons}
        settings.SaveSettings()
    End Sub
    Protected Shared Function StartHost(ByVal version As String, Optional ByVal onStartup As Boolean = False, Optional ByVal onChange As Boolean = False,
                                        Optional ByVal onShutdown As Boolean = False, Optional ByVal buttons As Boolean = True) As OutlookHost.Host
        SaveSettings(onStartup, onChange, onShutdown, buttons)
        Return New OutlookHost.Host(version)
    End Function

    Protected Shared Function Labels(ByVal host As OutlookHost.Host) As IEnumerable(Of String)
        Return host.Buttons().Select(Function(b) b.Item1)
    End Function
    Protected Shared Sub Click(ByVal host As OutlookHost.Host, ByVal label As String)
        host.Buttons().Single(Function(b) b.Item1.Contains(label)).Item2.Invoke()
    End Sub

    Protected Shared Function LogLength() As Long
        Return New FileInfo(LogFile).Length
    End Function
    Protected Shared Function LogFrom(ByVal start As Long) As String
        Using stream As New FileStream(LogFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            stream.Position = Math.Min(start, stream.Length)
            Return New StreamReader(stream).ReadToEnd()
        End Using
    End Function
    Protected Shared Function CallsFrom(ByVal start As Long, ByVal switch As String) As Integer
        Return LogFrom(start).Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.Contains("CallClient ") And l.Contains(switch))
    End Function

    ''' <summary>
    ''' The sync client's report of this action that holds this text, waited for up to 20 seconds.
    ''' </summary>
    Protected Shared Function ClientReport(ByVal action As String, ByVal text As String) As String
        For i = 1 To 200
            If File.Exists(ClientLogFile) Then
                Dim line = File.ReadAllLines(ClientLogFile).LastOrDefault(Function(l) l.StartsWith(action & ": ") And l.Contains(text))
                If line IsNot Nothing Then Return line
            End If
            Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs open, and works the dialog that it shows from a timer that ticks in the dialog's modal
    ''' loop. What fails there closes the dialog and fails the test.
    ''' </summary>
    Protected Shared Sub WorkDialog(ByVal open As Action, ByVal work As Action(Of Form))
        Dim failure As Exception = Nothing
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim dialog = Application.OpenForms.Cast(Of Form).LastOrDefault()
                                   If dialog Is Nothing Then Return
                                   timer.Dispose()
                                   Try
                                       work(dialog)
                                   Catch ex As Exception
                                       failure = ex
                                       dialog.Close()
                                   End Try
                               End Sub
        timer.Start()
        open()
        timer.Dispose()
        If failure IsNot Nothing Then Throw failure
    End Sub
    Protected Shared Function Find(Of T As Control)(ByVal dialog As Form, ByVal name As String) As T
        Return CType(dialog.Controls.Find(name, True).Single(), T)
    End Function
    Protected Shared Sub Press(ByVal dialog As Form, ByVal name As String)
        Find(Of Button)(dialog, name).PerformClick()
    End Sub
    Protected Shared Function CheckBoxes(ByVal dialog As Form) As Boolean()
        Return {"chkOnStart", "chkOnChange", "chkOnShutdown", "chkManual"}.Select(Function(n) Find(Of CheckBox)(dialog, n).Checked).ToArray()
    End Function
End Class

''' <summary>
''' Turns the trace log on before the add-in's first log line, which would otherwise turn it off for
''' good, and puts back the options that were saved before the tests ran.
''' </summary>
Public Class TestRun
    Implements IDisposable
    Private ReadOnly m_saved As Settings

    Public Sub New()
        Environment.SetEnvironmentVariable("CALSYNC_TRACE", "1")
        m_saved = New Settings
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        m_saved.SaveSettings()
    End Sub
End Class
