Imports System.Xml

Module CommonProcs

    ''' <summary>
    ''' The windows of a run. The log writes each line to ProgressForm while it is open.
    ''' </summary>
    Public ProgressForm As frmProgress
    Public HelpForm As frmHelp

    Public Sub ShowFinishDialog(ByVal Message As String)
        MsgBox(Message, MsgBoxStyle.Information, APP_NAME)
    End Sub

    ''' <summary>
    ''' Carries the saved settings over from a previous version of the plug-in.
    ''' </summary>
    Public Sub UpgradeSettings()
        My.Settings.Upgrade()
    End Sub

    ''' <summary>
    ''' Writes the plug-in's name, versions and contact details to the log. False when that fails.
    ''' </summary>
    Public Function LogPluginInformation() As Boolean
        Try
            WriteLog(APP_NAME & " " & PLUGIN_VERSION & " (base " & BASE_VERSION & ", built " & Format(BUILD_DATE, "yyyy-MM-dd") & ")")
            WriteLog("For Author-it " & AIT_VERSION & " (" & AIT_ITIL_VERSION & ")")
            WriteLog(COPYRIGHT & " - " & WEBSITE & " - " & EMAIL)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub LoadXMLstring(ByVal XMLText As String, ByRef XMLDoc As XmlDocument, ByRef XMLns As XmlNamespaceManager)
        ' As elsewhere in the plug-in, a space between two elements is text and is kept.
        XMLDoc.PreserveWhitespace = True
        XMLDoc.LoadXml(XMLText)
    End Sub

End Module
