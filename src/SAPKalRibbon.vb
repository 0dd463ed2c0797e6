''' <summary>
''' The ribbon that hosts from version 14 on show instead of the command bar buttons. The host calls
''' back the methods that the XML names; each control's tag is the resource key of its label.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class SAPKalRibbon
    Implements IRibbonExtensibility

    Private m_ribbon As IRibbonUI

    ''' <summary>
    ''' The buttons are visible while these settings' showActionButtons is set.
    ''' </summary>
    Public Property Settings As Settings

    Public Function GetCustomUI(ByVal ribbonID As String) As String Implements IRibbonExtensibility.GetCustomUI
        Return <customUI xmlns="http://schemas.microsoft.com/office/2009/07/customui" onLoad="Ribbon_Load">
                   <ribbon>
                       <tabs>
                           <tab idMso="TabAddIns">
                               <group id="grpCalSync" tag="PropertyPageHeader" getLabel="GetLabel">
                                   <button id="btnSync" tag="SyncButtonToolTip" getLabel="GetLabel" getVisible="GetVisible" onAction="OnAction"/>
                                   <button id="btnInfo" tag="SyncInfoCaption" getLabel="GetLabel" getVisible="GetVisible" onAction="OnAction"/>
                                   <button id="btnTools" tag="SyncToolsMenuCaption" getLabel="GetLabel" getVisible="GetVisible" onAction="OnAction"/>
                                   <button id="btnOptions" tag="OptionsToolsMenuCaption" getLabel="GetLabel" getVisible="GetVisible" onAction="OnAction"/>
                               </group>
                           </tab>
                       </tabs>
                   </ribbon>
               </customUI>.ToString()
    End Function

    Public Sub Ribbon_Load(ByVal ribbonUI As IRibbonUI)
        m_ribbon = ribbonUI
    End Sub

    ''' <summary>
    ''' Makes the host ask for every label and visibility again. Before the ribbon is loaded there is
    ''' nothing to refresh.
    ''' </summary>
    Public Sub Refresh()
        If m_ribbon IsNot Nothing Then
            m_ribbon.Invalidate()
        End If
    End Sub

    Public Function GetLabel(ByVal control As IRibbonControl) As String
        Return My.Resources.SAPKalOlAddin.ResourceManager.GetString(control.Tag)
    End Function

    Public Function GetVisible(ByVal control As IRibbonControl) As Boolean
        Return Settings IsNot Nothing AndAlso Settings.showActionButtons
    End Function

    Public Sub OnAction(ByVal control As IRibbonControl)
        Select Case control.Id
            Case "btnSync"
                ThisAddInCode.SyncNow()
            Case "btnInfo"
                ThisAddInCode.ShowInfo()
            Case "btnTools"
                ThisAddInCode.ShowTools()
            Case "btnOptions"
                ThisAddInCode.ShowOptions()
        End Select
    End Sub
End Class
