' Stand-in for Outlook's object model (Microsoft.Office.Interop.Outlook), which neither runs nor is
' served here. Only the members that the add-in and the host stand-in (stubs/OutlookHost) call, as a
' small in-memory model: one explorer, the inspectors, and a calendar whose items raise their events.
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlDefaultFolders
        olFolderCalendar = 9
    End Enum

    Public Class Application
        Public Event OptionsPagesAdd(ByVal Pages As PropertyPages)
        Public Event Startup()
        Public Event Quit()

        Public ReadOnly Property Version As String
        Public ReadOnly Property Explorers As New Explorers
        Public ReadOnly Property Inspectors As New Inspectors
        Private ReadOnly m_ns As New [NameSpace]

        Public Sub New(ByVal Version As String)
            Me.Version = Version
            Explorers.Add(New Explorer)
        End Sub
        Public Function ActiveExplorer() As Explorer
            Return Explorers(1)
        End Function
        ''' <summary>
        ''' The last inspector opened, Nothing while none is open.
        ''' </summary>
        Public Function ActiveInspector() As Inspector
            Return Inspectors.LastOrDefault()
        End Function
        Public Function GetNamespace(ByVal Type As String) As [NameSpace]
            Return m_ns
        End Function

        ' The host raises these when it starts, builds its options dialog and quits.
        Public Sub RaiseStartup()
            RaiseEvent Startup()
        End Sub
        Public Sub RaiseOptionsPagesAdd(ByVal Pages As PropertyPages)
            RaiseEvent OptionsPagesAdd(Pages)
        End Sub
        Public Sub RaiseQuit()
            RaiseEvent Quit()
        End Sub
    End Class

    ''' <summary>
    ''' 1-based, as in Outlook.
    ''' </summary>
    Public Class Explorers
        Inherits List(Of Explorer)
        Default Public Shadows ReadOnly Property Item(ByVal Index As Integer) As Explorer
            Get
                Return MyBase.Item(Index - 1)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The add-in reads the command bars through this event interface, so it carries them here.
    ''' </summary>
    Public Interface ExplorerEvents_10_Event
        Event Close()
        ReadOnly Property CommandBars As CommandBars
    End Interface

    Public Class Explorer
        Implements ExplorerEvents_10_Event
        Public Event SelectionChange()
        Public Event ExplorerClose() Implements ExplorerEvents_10_Event.Close

        Public ReadOnly Property Selection As New Selection
        Public ReadOnly Property CommandBars As New CommandBars Implements ExplorerEvents_10_Event.CommandBars

        ''' <summary>
        ''' Replaces the selection, as a click in the item list does.
        ''' </summary>
        Public Sub [Select](ByVal ParamArray Items() As Object)
            Selection.Clear()
            Selection.AddRange(Items)
            RaiseEvent SelectionChange()
        End Sub
        Public Sub Close()
            RaiseEvent ExplorerClose()
        End Sub
    End Class

    Public Class Selection
        Inherits List(Of Object)
    End Class

    Public Class Inspector
        Public ReadOnly Property CurrentItem As Object
        Public Sub New(ByVal Item As Object)
            CurrentItem = Item
        End Sub
    End Class

    Public Class Inspectors
        Inherits List(Of Inspector)
        Public Event NewInspector(ByVal Inspector As Inspector)

        ''' <summary>
        ''' Opens the item; the new inspector is in the list when NewInspector is raised.
        ''' </summary>
        Public Shadows Function Add(ByVal Item As Object) As Inspector
            Dim inspector As New Inspector(Item)
            MyBase.Add(inspector)
            RaiseEvent NewInspector(inspector)
            Return inspector
        End Function
    End Class

    Public Class [NameSpace]
        Private ReadOnly m_calendar As New MAPIFolder

        ''' <summary>
        ''' The calendar is the one folder of this model.
        ''' </summary>
        Public Function GetDefaultFolder(ByVal FolderType As OlDefaultFolders) As MAPIFolder
            Return m_calendar
        End Function
        Public Function GetItemFromID(ByVal EntryIDItem As String, Optional ByVal EntryIDStore As Object = Nothing) As Object
            For Each item As AppointmentItem In m_calendar.Items
                If item.EntryID = EntryIDItem Then Return item
            Next
            Throw New System.Runtime.InteropServices.COMException("The item could not be found: " & EntryIDItem)
        End Function
    End Class

    Public Class MAPIFolder
        Public ReadOnly Property Items As New Items
    End Class

    Public Class Items
        Implements IEnumerable
        Public Event ItemAdd(ByVal Item As Object)
        Public Event ItemChange(ByVal Item As Object)
        Public Event ItemRemove()
        Private ReadOnly m_items As New List(Of AppointmentItem)

        ''' <summary>
        ''' A new item belongs to the folder once it is saved.
        ''' </summary>
        Public Function Add() As AppointmentItem
            Return New AppointmentItem(Me)
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return m_items.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal Index As Integer) As AppointmentItem
            Get
                Return m_items(Index - 1)
            End Get
        End Property
        ''' <summary>
        ''' A copy, so the add-in's data server thread can read while the host changes the folder.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            SyncLock m_items
                Return m_items.ToArray().GetEnumerator()
            End SyncLock
        End Function

        Friend Sub Saved(ByVal Item As AppointmentItem, ByVal isNew As Boolean)
            If isNew Then
                SyncLock m_items
                    m_items.Add(Item)
                End SyncLock
                RaiseEvent ItemAdd(Item)
            Else
                RaiseEvent ItemChange(Item)
            End If
        End Sub
        Friend Sub Deleted(ByVal Item As AppointmentItem)
            SyncLock m_items
                m_items.Remove(Item)
            End SyncLock
            RaiseEvent ItemRemove()
        End Sub
    End Class

    Public Class AppointmentItem
        Private ReadOnly m_folderItems As Items

        Friend Sub New(ByVal folderItems As Items)
            m_folderItems = folderItems
        End Sub
        ''' <summary>
        ''' Given on the first Save.
        ''' </summary>
        Public ReadOnly Property EntryID As String
        Public Property Subject As String
        Public Property Start As Date
        Public Property [End] As Date
        Public Property Location As String

        Public Sub Save()
            Dim isNew = _EntryID Is Nothing
            If isNew Then _EntryID = Guid.NewGuid().ToString("N").ToUpperInvariant()
            m_folderItems.Saved(Me, isNew)
        End Sub
        Public Sub Delete()
            m_folderItems.Deleted(Me)
        End Sub
    End Class

    Public Interface PropertyPage
        Sub Apply()
        ReadOnly Property Dirty As Boolean
        Sub GetPageInfo(ByRef HelpFile As String, ByRef HelpContext As Integer)
        ReadOnly Property Caption As String
    End Interface

    ''' <summary>
    ''' What a page tells its host; the host stand-in offers its pages no site.
    ''' </summary>
    Public Interface PropertyPageSite
        Sub OnStatusChange()
    End Interface

    ''' <summary>
    ''' The pages of the host's options dialog, each with its tab title.
    ''' </summary>
    Public Class PropertyPages
        Public ReadOnly Pages As New List(Of Object)
        Public ReadOnly Titles As New List(Of String)
        Public Sub Add(ByVal Page As Object, ByVal Title As String)
            Pages.Add(Page)
            Titles.Add(Title)
        End Sub
    End Class

End Namespace
