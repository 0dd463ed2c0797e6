' Stand-in for the sync client program that the add-in starts (CallClient); it syncs nothing. It
' reads its switches and the temp file, asks the add-in's data server for the item (or, without a
' temp file, for the calendar's items) and reports what it would sync, on its output and in
' calsyncclient.log in the temp folder.
Imports System.IO
Imports System.IO.Pipes

Public Module SyncClient
    Sub Main(ByVal args() As String)
        Dim action As String = "", tempFile As String = Nothing, pipeName As String = Nothing
        For Each arg In args
            Dim parts = arg.Split({"="c}, 2)
            Select Case parts(0)
                Case "/TempFile"
                    tempFile = parts(1).Trim(Chr(34))
                Case "/DataServer"
                    pipeName = parts(1)
                Case Else
                    action = arg.TrimStart("/"c)
            End Select
        Next
        Dim report As String
        Try
            Using pipe As New NamedPipeClientStream(".", pipeName, PipeDirection.InOut)
                pipe.Connect(5000)
                Dim server As New DataServerConnection(pipe)
                If tempFile IsNot Nothing Then
                    Dim lines = File.ReadAllLines(tempFile)
                    report = "store " & Value(lines, "StoreID") & ", " & server.Describe(Value(lines, "EntryID"))
                Else
                    Dim ids = server.Ask("Items")
                    report = "calendar, " & ids.Count & " items: " & String.Join("; ", ids.Select(Function(id) server.Describe(Value({id}, "EntryID"))))
                End If
            End Using
        Catch ex As Exception
            report = "data server not reachable: " & ex.Message
        End Try
        Dim line = action & ": " & report
        Console.WriteLine("SyncClient " & line)
        File.AppendAllText(Path.Combine(Path.GetTempPath(), "calsyncclient.log"), line & Environment.NewLine)
    End Sub

    ''' <summary>
    ''' The value of the first "Key value" line with this key, Nothing when there is none.
    ''' </summary>
    Function Value(ByVal lines As IEnumerable(Of String), ByVal key As String) As String
        Dim found = lines.FirstOrDefault(Function(l) l.StartsWith(key & " "))
        Return If(found Is Nothing, Nothing, found.Substring(key.Length + 1))
    End Function

    Class DataServerConnection
        Private ReadOnly m_reader As StreamReader
        Private ReadOnly m_writer As StreamWriter

        Sub New(ByVal pipe As Stream)
            m_reader = New StreamReader(pipe)
            m_writer = New StreamWriter(pipe) With {.AutoFlush = True}
        End Sub
        ''' <summary>
        ''' The answer's lines, up to the empty line that ends it.
        ''' </summary>
        Function Ask(ByVal request As String) As List(Of String)
            m_writer.WriteLine(request)
            Dim answer As New List(Of String)
            Dim line = m_reader.ReadLine()
            Do While Len(line) > 0
                answer.Add(line)
                line = m_reader.ReadLine()
            Loop
            Return answer
        End Function
        Function Describe(ByVal entryID As String) As String
            Dim fields = Ask("EntryID " & entryID)
            If fields.Count = 0 Then Return "item " & entryID & " no longer resolves"
            Return String.Format("item {0} ""{1}"" {2} to {3}", entryID, Value(fields, "Subject"), Value(fields, "Start"), Value(fields, "End"))
        End Function
    End Class
End Module
