' Writes timestamped, level-tagged trace lines to a log file in the temp folder, but only when the
' CALSYNC_TRACE environment variable is set to something other than "0". Each Log call first runs
' InitLog, which checks the variable, opens the shared writer and rotates an oversized file, then
' WriteLine writes through that writer. Once the variable is found unset, nolog stays true and
' later Log calls skip all work.
Imports System.IO
Module utils
    Private Const CALSYNC_TRACE = "CALSYNC_TRACE"
    Private Const CURRENT_LOG_FILE_NAME = "calsyncaddin.log"
    Private Const SAVED_LOG_FILE_NAME = "calsyncaddin-saved.log"
    Private mobjLogWriter As StreamWriter
    ''' <summary>
    ''' Size limit in bytes (500 × 1024) above which the current log is rotated.
    ''' </summary>
    Private Const MAX_LENGTH As Long = 512000
    Private nolog As Boolean = False

    Public Enum LogLevel
        INFO
        WARN
        ERR
    End Enum
    ''' <summary>
    ''' Indexed directly by LogLevel (INFO=0, WARN=1, ERR=2), so its order must match the enum.
    ''' </summary>
    Dim LevelText() As String = {"INFO:  ", "WARN:  ", "ERROR: "}
    Public Sub sapError(ByVal ex As System.Exception, ModuleName As String, ProcName As String)
        Log(LogLevel.ERR, ModuleName & "." & ProcName + ": " + ex.Message)
    End Sub
    Public Sub sapError(ByVal strMsg As String, ModuleName As String, ProcName As String)
        Log(LogLevel.ERR, ModuleName & "." & ProcName + ": " + strMsg)
    End Sub
    Public Sub Log(ByVal strMsg As String, ModuleName As String, ProcName As String)
        Log(LogLevel.INFO, ModuleName & "." & ProcName + ": " + strMsg)
    End Sub
    Public Sub Log(ByVal level As LogLevel, ByVal strMsg As String)
        If Not nolog Then
            InitLog()
            WriteLine(level, strMsg)
        End If
    End Sub

    Public Sub InitLog()
        Dim envValue As String = Environment.GetEnvironmentVariable(CALSYNC_TRACE)
        ' An unset variable has length 0, and the value "0" turns tracing off.
        If Len(envValue) > 0 AndAlso envValue <> "0" Then
            nolog = False
            Try
                Dim objLogFile As FileInfo
                objLogFile = New FileInfo(Path.Combine(Path.GetTempPath(), CURRENT_LOG_FILE_NAME))
                If Not IsNothing(objLogFile) Then
                    ' Rotation runs only when a writer is already open. A 600000-byte file exceeds
                    ' 512000, so it is closed, copied over the saved log, deleted and recreated by
                    ' the recursive InitLog.
                    If objLogFile.Exists AndAlso Not IsNothing(mobjLogWriter) Then
                        If objLogFile.Length > MAX_LENGTH Then
                            CloseLog()

                            Try
                                objLogFile.CopyTo(Path.Combine(Path.GetTempPath(), SAVED_LOG_FILE_NAME), True)
                                objLogFile.Delete()
                            Catch
                            End Try
                            InitLog()
                        End If
                    End If
                    If objLogFile.Exists Then
                        mobjLogWriter = objLogFile.AppendText
                    Else
                        mobjLogWriter = objLogFile.CreateText
                    End If
                    ' Every line reaches disk at once, so the file's Length reflects what was
                    ' written.
                    mobjLogWriter.AutoFlush = True
                End If
            Catch ex As Exception
            End Try
        Else
            nolog = True
        End If
    End Sub
    Public Sub CloseLog()
        If Not IsNothing(mobjLogWriter) Then
            Try
                mobjLogWriter.Close()
            Catch
            End Try
            Try
                mobjLogWriter.Dispose()
            Catch
            End Try
            ' Clearing the field makes WriteLine a no-op until InitLog opens a new writer.
            mobjLogWriter = Nothing
        End If
    End Sub
    Private Sub WriteLine(ByVal level As LogLevel, ByVal strMsg As String)
        If Not IsNothing(mobjLogWriter) Then
            mobjLogWriter.WriteLine(Now.ToString("yyyy-MM-dd HH:mm:ss ") + LevelText(level) + strMsg)
        End If
    End Sub
End Module
