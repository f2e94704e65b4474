Module Help

    ''' <summary>
    ''' Opens the help page in the system's web browser, at the anchor when one is given. A browser
    ''' that cannot be started is logged.
    ''' </summary>
    Public Sub LaunchHelp(ByVal HelpUrl As String, ByVal Anchor As String)
        If Anchor <> "" Then
            HelpUrl = HelpUrl & "#" & Anchor
        End If

        Try
            Process.Start(HelpUrl)
        Catch ex As Exception
            WriteLogDebugWithException(1, "ERROR: Could not open help page " & HelpUrl & ": " & ex.Message, ex)
        End Try
    End Sub

End Module
