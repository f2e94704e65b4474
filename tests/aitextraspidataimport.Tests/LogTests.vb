''' <summary>
''' Exercises the logging helpers against a fresh file under LogFolder. WriteLogDebug writes only
''' levels at or below DEBUG_LEVEL, WriteLog always writes, and the exception variant records the
''' inner message. Written lines also appear in the open progress window. The Finally block restores
''' DEBUG_LEVEL, ProgressForm and the log file, because other tests read these shared values.
''' </summary>
Public Class LogTests

    <Fact>
    Public Sub LogWritesLinesUpToTheDebugLevelAndShowsThemInTheProgressWindow()
        NewFolder()
        Dim logName As String = "aitextra-test-" & Guid.NewGuid().ToString("N") & ".log"
        Assert.True(SetLogFile(logName))
        Dim logPath As String = IO.Path.Combine(LogFolder, logName)
        ProgressForm = New frmProgress()
        ProgressForm.Show()
        Try
            DEBUG_LEVEL = 2
            WriteLogDebug(2, "level two")
            WriteLogDebug(3, "level three")
            WriteLog("always")
            WriteLogDebugWithException(1, "failed", New InvalidOperationException("the inner reason"))

            Dim text As String = IO.File.ReadAllText(logPath)
            Assert.Contains("level two", text)
            Assert.DoesNotContain("level three", text)
            Assert.Contains("always", text)
            Assert.Contains("the inner reason", text)
            Assert.Contains("level two", ProgressForm.txtLog.Text)
            Assert.False(ProgressForm.btnClose.Enabled)

            ' ClearLog empties the current file rather than deleting it, which is why ReadAllText
            ' still succeeds here.
            ClearLog()
            Assert.Equal("", IO.File.ReadAllText(logPath))

            ' A name under a folder that does not exist makes SetLogFile return False.
            Assert.False(SetLogFile("no-such-folder/" & logName))
        Finally
            DEBUG_LEVEL = 1
            ProgressForm.Close()
            ProgressForm = Nothing
            IO.File.Delete(logPath)
            SetLogFile("aitextra-tests.log")
        End Try
    End Sub

End Class
