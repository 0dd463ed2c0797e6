' Presents the add-in's options as an Outlook property page with four checkboxes backed by a
' Settings object. On Load, the page looks up its host site, builds Settings and copies its four
' flags into the checkboxes, then clears m_onLoad. From then on, each checkbox change calls
' SetDirty, which tells the site that the page's state changed. Apply writes the checkboxes back,
' saves, clears the dirty state and resets the add-in. The three buttons call ThisAddInCode
' directly and do not wait for Apply.
Imports Microsoft.Office.Interop.Outlook
Imports System.Reflection


<System.Runtime.InteropServices.ComVisible(True)> _
Public Class SAPKalPropertyPage
  Inherits System.Windows.Forms.UserControl
  Implements Microsoft.Office.Interop.Outlook.PropertyPage

  Private Const CLASS_NAME As String = "SAPKalPropertyPage"

  Public Sub New()
    InitializeComponent()
  End Sub
  Public Sub New(ByVal MyApplication As Microsoft.Office.Interop.Outlook.Application)
    InitializeComponent()

    Me.m_application = MyApplication
  End Sub

  Public Property MyApplication() As Microsoft.Office.Interop.Outlook.Application
    Get
      Return m_application
    End Get
    Set(ByVal Value As Microsoft.Office.Interop.Outlook.Application)
      m_application = Value
    End Set
  End Property

  ''' <summary>
  ''' True while the checkboxes differ from the last applied settings; only SetDirty and ClearDirty
  ''' change it.
  ''' </summary>
  Private m_isDirty As Boolean = False

  Private m_site As PropertyPageSite
  Private m_settings As Settings

  Private m_application As Microsoft.Office.Interop.Outlook.Application

  Public Sub Apply() Implements Microsoft.Office.Interop.Outlook.PropertyPage.Apply
    Try
      Call utils.Log("entering", CLASS_NAME, "Apply")
      ' m_settings is created only in Load, so an Apply before Load logs an error and saves
      ' nothing.
      If Not m_settings Is Nothing Then
        Me.m_settings.onStartup = Me.chkOnStart.Checked
        Me.m_settings.onChage = Me.chkOnChange.Checked
        Me.m_settings.onShutdown = Me.chkOnShutdown.Checked
        m_settings.showActionButtons = Me.chkManual.Checked
        Me.m_settings.SaveSettings()
        ' Saving comes first so that the dirty flag is cleared only for values that were written;
        ' Reset runs after the new settings are stored.
        Me.ClearDirty()
        Call ThisAddInCode.Reset()
      Else
        Call utils.Log(utils.LogLevel.ERR, "SAPKalPropertyPage.Applay: setttings object is nothing!")
      End If

    Finally
      Call utils.Log("leaving", CLASS_NAME, "Apply")
    End Try
  End Sub

  ''' <summary>
  ''' Stays True until Load has filled the checkboxes, so the CheckedChanged events raised by that
  ''' filling do not mark the page dirty.
  ''' </summary>
  Private m_onLoad As Boolean = True

  Public ReadOnly Property Dirty() As Boolean Implements Microsoft.Office.Interop.Outlook.PropertyPage.Dirty
    Get
      If (Me.m_onLoad) Then
        Return False
      Else
        Return m_isDirty
      End If
    End Get
  End Property

  Private Sub SetDirty()
    ' The site is notified only when the flag goes from False to True, so many clicks raise one
    ' OnStatusChange. Without a site (the stand-alone form), the flag never becomes True.
    If Not Me.m_onLoad And Not m_site Is Nothing And m_isDirty = False Then
      m_isDirty = True
      m_site.OnStatusChange()
    End If
  End Sub

  Private Sub ClearDirty()
    ' This mirrors SetDirty: it notifies only on a True-to-False transition, and with no site
    ' there is nothing to clear.
    If Not Me.m_onLoad And Not m_site Is Nothing And m_isDirty = True Then
      m_isDirty = False
      m_site.OnStatusChange()
    End If
  End Sub

  Public Sub GetPageInfo(ByRef HelpFile As String, ByRef HelpContext As Integer) Implements Microsoft.Office.Interop.Outlook.PropertyPage.GetPageInfo
    ' The path is relative. The form's Help button passes it on with context 0 as a topic id.
    HelpFile = "help\calsynce.htm"
    HelpContext = 0
  End Sub

  ''' <summary>
  ''' -518 is the standard OLE caption dispatch id, which the host reads for the tab title.
  ''' </summary>
  <System.Runtime.InteropServices.DispId(-518)> _
  Public ReadOnly Property Caption() As String Implements Microsoft.Office.Interop.Outlook.PropertyPage.Caption
    Get
      Return My.Resources.SAPKalOlAddin.PropertyPageHeader
    End Get
  End Property

  Private Sub SAPKalPropertyPage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim mi As MethodInfo
    Dim oleObject As Type

    ' The site comes through a non-public type inside System.Windows.Forms. Where no type has this
    ' name (Mono), the page has no site, as in the stand-alone dialog.
    oleObject = GetType(System.Windows.Forms.UserControl).Assembly.GetType("System.Windows.Forms.UnsafeNativeMethods+IOleObject")
    If oleObject IsNot Nothing Then
      mi = oleObject.GetMethod("GetClientSite")

      ' TryCast leaves m_site as Nothing when the client site is not a PropertyPageSite, which
      ' turns off dirty notification.
      Me.m_site = TryCast(mi.Invoke(Me, Nothing), PropertyPageSite)
    End If
    Me.m_settings = New Settings()
    If Not m_settings Is Nothing Then
      ' These four assignments must match the four written back in Apply, or values would be lost
      ' between load and save.
      Me.chkOnStart.Checked = Me.m_settings.onStartup
      Me.chkOnChange.Checked = Me.m_settings.onChage
      Me.chkOnShutdown.Checked = Me.m_settings.onShutdown
      Me.chkManual.Checked = m_settings.showActionButtons
    Else
      Call utils.Log(utils.LogLevel.ERR, "SAPKalPropertyPage_Load: settings are nothing")
    End If
    Me.m_onLoad = False
  End Sub

  ''' <summary>
  ''' All four checkbox handlers share SetDirty, so any change enables the host's Apply.
  ''' </summary>
  Private Sub chkOnStart_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOnStart.CheckedChanged
    Me.SetDirty()
  End Sub
  Private Sub chkOnShutdown_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOnShutdown.CheckedChanged
    Me.SetDirty()
  End Sub
  Private Sub chkOnChange_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOnChange.CheckedChanged
    Me.SetDirty()
  End Sub
  Private Sub chkManual_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkManual.CheckedChanged
    Me.SetDirty()
  End Sub

  ''' <summary>
  ''' These buttons act at once, whatever the dirty state is.
  ''' </summary>
  Private Sub btnInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo.Click
    Call ThisAddInCode.ShowInfo()
  End Sub

  Private Sub btnSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSettings.Click
    Call ThisAddInCode.ShowTools()
  End Sub

  Private Sub btnSync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSync.Click
    Call ThisAddInCode.SyncNow()
  End Sub
End Class
