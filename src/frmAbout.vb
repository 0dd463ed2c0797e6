''' <summary>
''' Shows the add-in's name and version, taken from its own assembly rather than the host's.
''' </summary>
Public NotInheritable Class frmAbout

    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim info As New ApplicationServices.AssemblyInfo(GetType(frmAbout).Assembly)
        Me.Text = String.Format("About {0}", info.Title)
        Me.lblProductName.Text = info.ProductName
        Me.lblVersion.Text = String.Format("Version {0}", info.Version.ToString)
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

End Class
