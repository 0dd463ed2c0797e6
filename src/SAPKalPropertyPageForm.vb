''' <summary>
''' Hosts the same property page control in an ordinary dialog with OK, Cancel, Apply and Help
''' buttons. OK and Apply both call the page's Apply, and OK closes only if Apply does not throw.
''' Cancel closes without applying, so checkbox changes made since the last Apply are dropped. Help
''' takes the help file and context from the page's GetPageInfo. Each handler logs entry and exit
''' and sends exceptions to utils.sapError.
''' </summary>
Public Class SAPKalPropertyPageForm
  Private Const CLASS_NAME As String = "SAPKalPropertyPageForm"

  ''' <summary>
  ''' The form keeps no application reference of its own and forwards to the hosted control.
  ''' </summary>
  Public Property MyApplication() As Microsoft.Office.Interop.Outlook.Application
    Get
      Return Me.ctlSapKalPropertyPage.MyApplication
    End Get
    Set(ByVal Value As Microsoft.Office.Interop.Outlook.Application)
      Me.ctlSapKalPropertyPage.MyApplication = Value
    End Set
  End Property

  Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
    Try
      Call utils.Log("entering", CLASS_NAME, "cmdOK_Click")
      ' The inner catch keeps the dialog open when Apply fails. The outer catch covers failures in
      ' the logging call.
      Try
        Me.ctlSapKalPropertyPage.Apply()
        Me.Close()
      Catch ex As Exception
        Call utils.sapError(ex, CLASS_NAME, "cmdOK_Click")
      End Try
    Catch ex As Exception
      Call utils.sapError(ex, CLASS_NAME, "cmdOK_Click")
    Finally
      Call utils.Log("leaving", CLASS_NAME, "cmdOK_Click")
    End Try
  End Sub

  Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
    Try
      Call utils.Log("entering", CLASS_NAME, "cmdCancel_Click")
      Me.Close()
    Catch ex As Exception
      Call utils.sapError(ex, CLASS_NAME, "cmdCancel_Click")
    Finally
      Call utils.Log("leaving", CLASS_NAME, "cmdCancel_Click")
    End Try
  End Sub

  Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click
    Try
      Call utils.Log("entering", CLASS_NAME, "cmdApply_Click")
      Me.ctlSapKalPropertyPage.Apply()
    Catch ex As Exception
      Call utils.sapError(ex, CLASS_NAME, "cmdApply_Click")
    Finally
      Call utils.Log("leaving", CLASS_NAME, "cmdApply_Click")
    End Try
  End Sub

  Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
    Dim helpFile As String = ""
    Dim helpContext As Integer
    Try
      Call utils.Log("entering", CLASS_NAME, "cmdHelp_Click")
      Me.ctlSapKalPropertyPage.GetPageInfo(helpFile, helpContext)
      ' The context from GetPageInfo is used as a topic id, which is 0 for this page.
      System.Windows.Forms.Help.ShowHelp(Me, helpFile, System.Windows.Forms.HelpNavigator.TopicId, helpContext)
    Catch ex As Exception
      Call utils.sapError(ex, CLASS_NAME, "cmdHelp_Click")
    Finally
      Call utils.Log("leaving", CLASS_NAME, "cmdHelp_Click")
    End Try
  End Sub

  Private Sub SAPKalPropertyPageForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try
      Call utils.Log("entering", CLASS_NAME, "SAPKalPropertyPageForm_Load")
      ' Copies the form's background color so that the hosted page matches its dialog.
      Me.ctlSapKalPropertyPage.BackColor = Me.BackColor
    Catch ex As Exception
      Call utils.sapError(ex, CLASS_NAME, "SAPKalPropertyPageForm_Load")
    Finally
      Call utils.Log("leaving", CLASS_NAME, "SAPKalPropertyPageForm_Load")
    End Try
  End Sub

End Class
