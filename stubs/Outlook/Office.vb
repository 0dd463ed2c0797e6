' Stand-in for Office's shared object model (Microsoft.Office.Core), which neither runs nor is served
' here: only the command-bar and ribbon members that the add-in and the host stand-in call.

Namespace Microsoft.Office.Core

    Public Enum MsoButtonStyle
        msoButtonIcon = 1
        msoButtonCaption = 2
    End Enum

    Public Class CommandBars
        Inherits List(Of CommandBar)
        Public Shadows Function Add(ByVal Name As String) As CommandBar
            Dim bar As New CommandBar With {.Name = Name}
            MyBase.Add(bar)
            Return bar
        End Function
        ''' <summary>
        ''' By name, as the add-in looks its bars up; an unknown name throws.
        ''' </summary>
        Default Public Shadows ReadOnly Property Item(ByVal Index As Object) As CommandBar
            Get
                Return Me.First(Function(bar) bar.Name = CStr(Index))
            End Get
        End Property
    End Class

    Public Class CommandBar
        Public Property Name As String
        Public ReadOnly Property Controls As New CommandBarControls
    End Class

    Public Class CommandBarControls
        Implements IEnumerable
        Private ReadOnly m_controls As New List(Of CommandBarButton)

        Public Function Add() As CommandBarButton
            Dim button As New CommandBarButton(Me)
            m_controls.Add(button)
            Return button
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return m_controls.Count
            End Get
        End Property
        ''' <summary>
        ''' A copy, so a control can be deleted while they are enumerated.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_controls.ToArray().GetEnumerator()
        End Function
        Friend Sub Remove(ByVal button As CommandBarButton)
            m_controls.Remove(button)
        End Sub
    End Class

    Public Class CommandBarButton
        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)
        Private ReadOnly m_controls As CommandBarControls

        Friend Sub New(ByVal controls As CommandBarControls)
            m_controls = controls
        End Sub
        Public Property Tag As String
        Public Property Style As MsoButtonStyle
        Public Property BeginGroup As Boolean
        Public Property TooltipText As String
        Public Property Caption As String
        Public Property Picture As Object

        Public Sub Delete()
            m_controls.Remove(Me)
        End Sub
        ''' <summary>
        ''' Clicks the button.
        ''' </summary>
        Public Sub Execute()
            RaiseEvent Click(Me, False)
        End Sub
    End Class

    Public Interface IRibbonExtensibility
        Function GetCustomUI(ByVal RibbonID As String) As String
    End Interface

    Public Interface IRibbonUI
        Sub Invalidate()
    End Interface

    Public Interface IRibbonControl
        ReadOnly Property Id As String
        ReadOnly Property Tag As String
    End Interface

End Namespace
