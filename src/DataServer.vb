Imports System.IO
Imports System.IO.Pipes
Imports System.Threading

''' <summary>
''' Serves the sync client the calendar over a named pipe, one client after another, on a background
''' thread for as long as the add-in runs. Requests and answers are lines in the temp file's
''' "Key value" form, and every answer ends with an empty line: "EntryID id" gives that item's
''' fields (nothing when the ID no longer resolves), "Items" the EntryID of each calendar item.
''' </summary>
Public Class DataServer
    Private Const CLASS_NAME As String = "DataServer"

    ''' <summary>
    ''' Nothing until RunServer has started the server.
    ''' </summary>
    Public Shared PipeName As String

    Public Shared Sub RunServer()
        Try
            utils.Log("entering", CLASS_NAME, "RunServer")
            ' One server a process: a later start keeps the running one.
            If PipeName IsNot Nothing Then Exit Sub
            PipeName = "CalSyncData" & Process.GetCurrentProcess().Id
            Dim serverThread As New Thread(AddressOf Serve)
            serverThread.IsBackground = True
            serverThread.Start()
        Catch ex As Exception
            utils.sapError(ex, CLASS_NAME, "RunServer")
        Finally
            utils.Log("leaving", CLASS_NAME, "RunServer")
        End Try
    End Sub

    ''' <summary>
    ''' A failed connection is logged and the next client is waited for.
    ''' </summary>
    Private Shared Sub Serve()
        Dim pipe As NamedPipeServerStream = Nothing
        Do
            Dim client As NamedPipeServerStream = Nothing
            Try
                client = If(pipe, OpenPipe())
                pipe = Nothing
                client.WaitForConnection()
                ' The next client's pipe is opened before this one closes, so that a client that
                ' connects meanwhile waits for its turn instead of being turned away.
                pipe = OpenPipe()
                Dim reader As New StreamReader(client)
                Dim writer As New StreamWriter(client)
                writer.AutoFlush = True
                Dim request As String = reader.ReadLine()
                Do While request IsNot Nothing
                    Answer(request, writer)
                    request = reader.ReadLine()
                Loop
            Catch ex As ThreadAbortException
                ' The add-in's process is ending.
                Exit Do
            Catch ex As Exception
                utils.sapError(ex, CLASS_NAME, "Serve")
            Finally
                If client IsNot Nothing Then client.Dispose()
            End Try
        Loop
    End Sub

    Private Shared Function OpenPipe() As NamedPipeServerStream
        Return New NamedPipeServerStream(PipeName, PipeDirection.InOut, NamedPipeServerStream.MaxAllowedServerInstances)
    End Function

    Private Shared Sub Answer(ByVal request As String, ByVal writer As StreamWriter)
        Dim key As String = request.Split(" "c)(0)
        Select Case key
            Case "EntryID"
                Dim item As Object = Nothing
                Try
                    item = ThisAddInCode.m_ns.GetItemFromID(Mid(request, Len(key) + 2))
                Catch ex As Exception
                    utils.Log(LogLevel.INFO, "DataServer: " & ex.Message)
                End Try
                If item IsNot Nothing Then
                    writer.WriteLine("EntryID " & item.EntryID)
                    writer.WriteLine("Subject " & item.Subject)
                    writer.WriteLine("Start " & CDate(item.Start).ToString("s"))
                    writer.WriteLine("End " & CDate(item.End).ToString("s"))
                    writer.WriteLine("Location " & item.Location)
                End If
            Case "Items"
                For Each item As Object In ThisAddInCode.m_CalItems
                    writer.WriteLine("EntryID " & item.EntryID)
                Next
            Case Else
                utils.sapError("unknown request: " & request, CLASS_NAME, "Answer")
        End Select
        writer.WriteLine()
    End Sub
End Class
