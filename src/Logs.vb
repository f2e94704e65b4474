''' <summary>
''' The plug-in's log: one file in a per-user folder, LogFolder. Each line written also shows in the
''' progress window while it is open.
''' </summary>
Module Logs

    ''' <summary>
    ''' Lines logged at this level or below are written. The DebugLevel setting overrides it for a
    ''' run.
    ''' </summary>
    Public DEBUG_LEVEL As Integer = 1
    Public strLogFileName As String

    ''' <summary>
    ''' The per-user folder of the log files: under Mono, ~/.local/share/aitextra.
    ''' </summary>
    Public ReadOnly LogFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "aitextra")

    Private Function LogFilePath() As String
        IO.Directory.CreateDirectory(LogFolder)
        Return IO.Path.Combine(LogFolder, strLogFileName)
    End Function

    ''' <summary>
    ''' Makes the named file the log, and False when it cannot be created or written.
    ''' </summary>
    Public Function SetLogFile(ByVal LogFileName As String) As Boolean
        strLogFileName = LogFileName
        Try
            IO.File.AppendAllText(LogFilePath(), "")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub ClearLog()
        IO.File.WriteAllText(LogFilePath(), "")
    End Sub

    Public Sub WriteLog(ByVal LogText As String)
        Dim LogLine As String = Format(Now, "yyyy-MM-dd HH:mm:ss") & "  " & LogText

        IO.File.AppendAllText(LogFilePath(), LogLine & Environment.NewLine)
        If ProgressForm IsNot Nothing AndAlso ProgressForm.Visible Then
            ProgressForm.txtLog.AppendText(LogLine & Environment.NewLine)
        End If
    End Sub

    Public Sub WriteLogDebug(ByVal DebugLevel As Integer, ByVal LogText As String)
        If DebugLevel <= DEBUG_LEVEL Then
            WriteLog(LogText)
        End If
    End Sub

    Public Sub WriteLogDebugWithException(ByVal DebugLevel As Integer, ByVal LogText As String, ByVal ex As Exception)
        If DebugLevel <= DEBUG_LEVEL Then
            WriteLog(LogText & Environment.NewLine & ex.ToString())
        End If
    End Sub

End Module
