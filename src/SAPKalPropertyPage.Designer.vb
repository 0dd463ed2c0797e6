<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class SAPKalPropertyPage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SAPKalPropertyPage))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gbSyncEvent = New System.Windows.Forms.GroupBox()
        Me.chkOnChange = New System.Windows.Forms.CheckBox()
        Me.chkOnShutdown = New System.Windows.Forms.CheckBox()
        Me.chkOnStart = New System.Windows.Forms.CheckBox()
        Me.chkManual = New System.Windows.Forms.CheckBox()
        Me.btnSync = New System.Windows.Forms.Button()
        Me.btnSettings = New System.Windows.Forms.Button()
        Me.btnInfo = New System.Windows.Forms.Button()
        Me.gbSyncEvent.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'gbSyncEvent
        '
        resources.ApplyResources(Me.gbSyncEvent, "gbSyncEvent")
        Me.gbSyncEvent.Controls.Add(Me.chkOnChange)
        Me.gbSyncEvent.Controls.Add(Me.chkOnShutdown)
        Me.gbSyncEvent.Controls.Add(Me.chkOnStart)
        Me.gbSyncEvent.Name = "gbSyncEvent"
        Me.gbSyncEvent.TabStop = False
        '
        'chkOnChange
        '
        resources.ApplyResources(Me.chkOnChange, "chkOnChange")
        Me.chkOnChange.Name = "chkOnChange"
        Me.chkOnChange.UseVisualStyleBackColor = True
        '
        'chkOnShutdown
        '
        resources.ApplyResources(Me.chkOnShutdown, "chkOnShutdown")
        Me.chkOnShutdown.Name = "chkOnShutdown"
        Me.chkOnShutdown.UseVisualStyleBackColor = True
        '
        'chkOnStart
        '
        resources.ApplyResources(Me.chkOnStart, "chkOnStart")
        Me.chkOnStart.Name = "chkOnStart"
        Me.chkOnStart.UseVisualStyleBackColor = True
        '
        'chkManual
        '
        resources.ApplyResources(Me.chkManual, "chkManual")
        Me.chkManual.Name = "chkManual"
        Me.chkManual.UseVisualStyleBackColor = True
        '
        'btnSync
        '
        resources.ApplyResources(Me.btnSync, "btnSync")
        Me.btnSync.Name = "btnSync"
        Me.btnSync.UseVisualStyleBackColor = True
        '
        'btnSettings
        '
        resources.ApplyResources(Me.btnSettings, "btnSettings")
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.UseVisualStyleBackColor = True
        '
        'btnInfo
        '
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.UseVisualStyleBackColor = True
        '
        'SAPKalPropertyPage
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnInfo)
        Me.Controls.Add(Me.btnSettings)
        Me.Controls.Add(Me.btnSync)
        Me.Controls.Add(Me.chkManual)
        Me.Controls.Add(Me.gbSyncEvent)
        Me.Controls.Add(Me.Label1)
        Me.Name = "SAPKalPropertyPage"
        Me.gbSyncEvent.ResumeLayout(False)
        Me.gbSyncEvent.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents gbSyncEvent As System.Windows.Forms.GroupBox
  Friend WithEvents chkOnChange As System.Windows.Forms.CheckBox
  Friend WithEvents chkOnShutdown As System.Windows.Forms.CheckBox
  Friend WithEvents chkOnStart As System.Windows.Forms.CheckBox
  Friend WithEvents chkManual As System.Windows.Forms.CheckBox
  Friend WithEvents btnSync As System.Windows.Forms.Button
  Friend WithEvents btnSettings As System.Windows.Forms.Button
  Friend WithEvents btnInfo As System.Windows.Forms.Button
End Class
