Imports AuthorIT.Extensibility
Imports AuthorIT.API
Imports AuthorIT.API.Dto
Imports System.Windows.Forms
Imports System.Drawing
''' <summary>
''' Plug-in entry point. The constructor registers a Main-form toolbar button, and its click runs
''' DataImport against the library the host passes in.
''' </summary>
Public Class aitextrap_dataimport
    Implements IPlugin

    ' Private class variables
    Private AitAuth As AuthoritAuthentication
    ''' <summary>
    ''' Held as a field so the per-row token checks in PerformMerge can reach it.
    ''' </summary>
    Private response As AuthorIT.API.Dto.LoginResponse

    Public ApplicationLicence As Licence

    Public TRIAL_LIMIT = 5
    ''' <summary>
    ''' Style caches keyed by style ID. They live as long as this plug-in instance, so styles added
    ''' to the library after the first run are not seen.
    ''' </summary>
    Public ParaStyles As Dictionary(Of Integer, String)
    Public CharStyles As Dictionary(Of Integer, String)

    Public Sub New(ByVal Proxy As AitApplicationProxy)

        ' Store a reference to the proxy
        _proxy = Proxy

        ' This just copies old Settings from the previous version
        ' and is of no use to you.
        UpgradeSettings()

        ' Author-it automatically created the application log files
        ' for you if you supply a name for it.  Put a unique name in 
        ' quotes here (e.g. the name of your plug-in).
        strLogFileName = "aitextra.log"

        Dim toolbarArgs As New ToolbarAddArgs

        'populate it with relevant values
        toolbarArgs.PluginName = "Data Importer"
        toolbarArgs.TargetForm = TargetForm.Main
        toolbarArgs.TargetGroupName = "All Documents"
        toolbarArgs.TargetButtonName = "Data Importer"
        toolbarArgs.IconImage = My.Resources.data_importer_32x32
        toolbarArgs.Tooltip = "Import data from an Excel file into Author-it"
        toolbarArgs.OnClick = AddressOf clickHandlerDataImport

        'add it to the Main form's toolbar custom popup item
        _proxy.AddPluginToToolbar(toolbarArgs)

        ' These start empty so that the first PerformMerge sees Count 0 and loads them.
        ParaStyles = New Dictionary(Of Integer, String)
        CharStyles = New Dictionary(Of Integer, String)

    End Sub
    ''' <summary>
    ''' A non-null LibraryPath means a file-based Jet library. Otherwise SQL Server is used, with a
    ''' SQL login when a username is given and without credentials when it is empty.
    ''' </summary>
    Private Function CreateLibraryConfig(libraryAlias As String, e As AuthoritEventArgs) As AuthorIT.API.Configuration.LibraryConfigurationBase
        If e.LibraryPath IsNot Nothing Then
            Return New AuthorIT.API.Configuration.JetLibraryConfiguration(libraryAlias, e.LibraryPath)
        ElseIf Not String.IsNullOrEmpty(e.SqlUsername) Then
            Return New AuthorIT.API.Configuration.SqlServerLibraryConfiguration(libraryAlias, e.SqlServername, e.SqlDatabase, e.SqlUsername, e.SqlPassword)
        Else
            Return New AuthorIT.API.Configuration.SqlServerLibraryConfiguration(libraryAlias, e.SqlServername, e.SqlDatabase)
        End If
    End Function

    Private Function GetObjectSummary(item As ObjectBrief) As String
        Return String.Format("'{0}' ({1})", item.Description, item.ObjectId)
    End Function

    ''' <summary>
    ''' Refreshes the current folder view so that topics created by the merge show without reopening
    ''' it.
    ''' </summary>
    Private Sub RefreshFolder()
        Dim r As New LibraryRefreshArgs()
        r.Type = LibraryRefreshType.Folder

        _proxy.RefreshLibrary(r)
    End Sub


    Private Sub clickHandlerDataImport(ByVal sender As Object, ByVal e As AuthoritEventArgs)
        DataImport(sender, e)
    End Sub
    Private Sub DataImport(ByVal sender As Object, ByVal e As AuthoritEventArgs)

        Dim accountService As AuthorIT.API.Services.Authentication = Nothing

        ' The alias only names the configuration inside this context; Login below must pass the
        ' same string.
        Dim LibraryAlias = "MainLibrary"

        ' Use API instead of proxy to get stuff.
        ' The connection must be made by this API object.
        Dim libraryConfigs As New AuthorIT.API.Configuration.LibraryConfigurationList(CreateLibraryConfig(LibraryAlias, e))
        Dim applicationContext As New AuthorIT.API.ApplicationContext(libraryConfigs)

        'Get Login Detail
        accountService = applicationContext.GetServiceInstance(Of AuthorIT.API.Services.Authentication)()

        Dim dlgDataImporter As New frmDataImporter()
        Dim MergeParams As Dictionary(Of String, String)
        Dim CurrentFolderID As Integer
        Dim libraryService As AuthorIT.API.Services.Library          ' the main library components
        Dim objectService As AuthorIT.API.Services.ObjectCommon      ' the main object services
        Dim topicService As AuthorIT.API.Services.Topic
        Dim hyperlinkService As AuthorIT.API.Services.Hyperlink
        Dim styleService As AuthorIT.API.Services.Style
        Dim TemplateText, TemplateDescription As String
        Dim TemplateBasedOnID As Integer

        ' Every exit from this block, including the early Return and Exit Sub lines, runs the
        ' Finally and logs out.
        Try
            ' Sort out debugging level.  Overridden in Settings
            ' Blank = default to DEBUG_LEVEL
            If My.Settings.DebugLevel <> "" Then
                DEBUG_LEVEL = My.Settings.DebugLevel
            End If

            'Now Login to the library
            response = accountService.Login(LibraryAlias, e.Username, e.Password)

            ' A failed login shows the result and stops before any form or log file is set up.
            If response.Result <> AuthorIT.API.Dto.LoginResult.Success Then
                MsgBox("Cannot connect: " & response.ToString(), MsgBoxStyle.Exclamation, "Plugin Error")
                Return
            End If

            ' Token management code
            AitAuth = New AuthoritAuthentication(applicationContext, accountService, LibraryAlias, e.Username, e.Password)

            libraryService = applicationContext.GetServiceInstance(Of AuthorIT.API.Services.Library)()
            objectService = applicationContext.GetServiceInstance(Of AuthorIT.API.Services.ObjectCommon)()
            topicService = applicationContext.GetServiceInstance(Of AuthorIT.API.Services.Topic)()
            hyperlinkService = applicationContext.GetServiceInstance(Of AuthorIT.API.Services.Hyperlink)()
            styleService = applicationContext.GetServiceInstance(Of AuthorIT.API.Services.Style)()


            ProgressForm = New frmProgress()
            HelpForm = New frmHelp()

            ' If this fails, the run stops before the progress form is shown.
            If Not SetLogFile("aitextra_dataimport.log") Then
                MsgBox("Could not set up log file.", MsgBoxStyle.Exclamation, "Plugin Error")
                Exit Sub
            End If

            ' ClearLog empties the file on each run; otherwise a separator line marks where this
            ' run starts.
            If My.Settings.ClearLogFile Then
                ClearLog()
            Else
                WriteLogDebug(1, "=======================================================================================")
            End If


            ProgressForm.Show()

            'Normal execution starts here
            'Check that the Plug-in info is OK
            If Not LogPluginInformation() Then

                'Display some warning here.  
                MsgBox("ERROR: Plug-in checks failed. " _
                    , MsgBoxStyle.Exclamation, APP_NAME)

                'The calling procedure might also have some other things 
                'to do here, like close threads.
                ProgressForm.btnClose.Enabled = True
                ' The progress form stays open with Close enabled, so the user can read why the
                ' run stopped.
                Exit Sub
            End If

            'Check the licence
            ApplicationLicence = New Licence(My.Settings.Key, CommonAuthorITProcs.GetLicenceFolder(applicationContext))
            ' The licence is read from the folder above the library, using the key from settings.
            ' The result is also kept for the trial flag passed to ResolveTemplateText.
            If Not CheckLicence(applicationContext, ApplicationLicence) Then

                WriteLogDebug(1, "ERROR: Invalid Licence")
                MsgBox("ERROR: Invalid Licence" _
                        , MsgBoxStyle.Exclamation, APP_NAME)
                ProgressForm.btnClose.Enabled = True
                Exit Sub
            End If

            WriteLogDebug(1, "Starting Data Importer...")

            WriteLogDebug(1, "Library Name: " & libraryService.GetInformation.Name)
            WriteLogDebug(1, "Library Path: " & libraryService.GetInformation.Path)

            ' Get information about all the SELECTED objects in the 
            ' current folder.
            objectService.GetObjectBriefs(e.SelectedObjectIDs)

            DataImporterDB.ListDataType()

            'Get Spreadsheet Details
            If dlgDataImporter.ShowDialog = Windows.Forms.DialogResult.OK Then

                ' The dialog fills these keys. A missing key throws KeyNotFoundException, which
                ' the outer Catch reports.
                MergeParams = dlgDataImporter.MergeParams

                WriteLogDebug(1, "Import Parameters:")
                WriteLogDebug(1, "             Source Type: " & MergeParams.Item("MergeSourceType"))
                WriteLogDebug(1, "                  Source: " & MergeParams.Item("MergeSource"))
                WriteLogDebug(1, "            Import Table: " & MergeParams.Item("MergeImportTable"))
                WriteLogDebug(1, "           Mapping Table: " & MergeParams.Item("MergeMappingTable"))
                WriteLogDebug(1, "               ID Column: " & MergeParams.Item("MergeIDColumn"))
                WriteLogDebug(1, "    Boilerplate Topic ID: " & MergeParams.Item("MergeTemplateObject1"))

                ' New topics are created in the folder that was current when the button was
                ' clicked.
                CurrentFolderID = e.CurrentFolderId

                '   Steps for processing:
                '   (1) Get Template Topic and sub-topics (text senstences in the form [x]Text[x] and text image in the form <[z]> -- hyperlinks can be included - in the form [[y]]Text for hyperlink[[y]]
                '   (2) Get list of IDs and Description/Heading format from Data Source:
                '       For each ID:
                '           Create topic if it is not in the Mapping table. If in the mapping table, just update the Description/Headings.
                '   (3) Get text fragments and update topic.
                '           Trap where the ID is not in the mapping table.

                ' Get the boilerplate/template topic -- this ID must be set in the dialog above
                '       The template topic text is converted to XML and all the hyperlinks, etc is converted to text fragments
                '           and added to a dictonary of text fragments with the items "[x]Text[x]" -- where "x" is a unique digit and "Text[x]" is the actual text phrase.
                TemplateText = ""
                TemplateDescription = ""
                ' The template ID is stored as a string and converted to Integer on this call. A
                ' non-numeric value throws into the outer Catch.
                If GetTemplateTopicText(objectService, topicService, dlgDataImporter.MergeParams.Item("MergeTemplateObject1"), TemplateDescription, TemplateText, TemplateBasedOnID) = False Then
                    WriteLog("ERROR: Error getting template topic text.")
                Else
                    WriteLogDebug(3, "Template Topic XML:")
                    WriteLogDebug(3, TemplateText)

                    'Connect to data source
                    If Not DataImporterDB.OpenConnection() Then
                        WriteLog("ERROR: Could not connect to data source.")

                    ' Perform the actual merge.
                    ElseIf Not PerformMerge(objectService, styleService, hyperlinkService, topicService, CurrentFolderID, MergeParams, TemplateDescription, TemplateText, TemplateBasedOnID) Then
                        WriteLog("ERROR: Error creating merged topics.")
                    Else
                        ' Refreshing the folder happens only when the merge reports success. The
                        ' connection is also closed in Finally, whatever the outcome.
                        DataImporterDB.CloseConnection()

                        'Refresh screen to show new objects.
                        RefreshFolder()

                        ShowFinishDialog("Data Importer has finished.")
                    End If
                End If
            Else
                WriteLogDebug(1, "Data Importer cancelled. No objects updated.")

            End If

            WriteLogDebug(1, "Finished.")

            ProgressForm.Refresh()
            ProgressForm.btnClose.Enabled = True

            ProgressForm.btnClose.Enabled = True

        Catch ex As Exception
            ' Any error ends the run with a message; the Logout in Finally still runs.
            MsgBox("Plugin error: " & ex.Message, MsgBoxStyle.Exclamation, APP_NAME)
        Finally

            ' This step registers the library usage.
            accountService.Logout()
            DataImporterDB.CloseConnection()
            dlgDataImporter.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' A licence is good for its own company while the library's active users are within its
    ''' number of users. A trial is good while they are within TRIAL_LIMIT.
    ''' </summary>
    Function CheckLicence(ByRef applicationContext As AuthorIT.API.ApplicationContext, ByVal licence As Licence) As Boolean
        Dim ActiveUsers As Integer = CommonAuthorITProcs.GetNumberOfActiveUsers(applicationContext)
        Dim CompanyName As String = CommonAuthorITProcs.GetCompanyName(applicationContext)

        WriteLogDebug(2, "Active users: " & ActiveUsers)
        If licence.IsTrial Then
            If ActiveUsers > TRIAL_LIMIT Then
                WriteLogDebug(1, "ERROR: The trial allows " & TRIAL_LIMIT & " active users; the library has " & ActiveUsers & ".")
                Return False
            End If
            WriteLogDebug(1, "TRIAL version: each topic is marked as created with the trial version.")
        ElseIf licence.CompanyName <> CompanyName Then
            WriteLogDebug(1, "ERROR: The licence is for " & licence.CompanyName & ", not for " & CompanyName & ".")
            Return False
        ElseIf ActiveUsers > licence.NumberOfUsers Then
            WriteLogDebug(1, "ERROR: The licence allows " & licence.NumberOfUsers & " active users; the library has " & ActiveUsers & ".")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The outputs are set only when the ID exists and is a topic. On False they keep whatever the
    ''' caller passed in.
    ''' </summary>
    Function GetTemplateTopicText(objectService As AuthorIT.API.Services.ObjectCommon, topicService As AuthorIT.API.Services.Topic, TopicID As Integer, ByRef TemplateDescription As String, ByRef TemplateTopicText As String, ByRef TemplateBasedOnID As Integer) As Boolean
        Dim ThisSuccess As Boolean

        ThisSuccess = True

        Dim topicBrief As ObjectBrief

        If Not objectService.CheckExists(TopicID) Then
            WriteLogDebug(1, "ERROR: Template Topic does not exist: " & TopicID)
            ThisSuccess = False
        Else
            topicBrief = objectService.GetObjectBrief(TopicID)
            If topicBrief.ObjectType <> AuthorIT.API.Dto.ObjectType.Topic Then
                WriteLogDebug(1, "ERROR: Specificed object code is not a topic: " & TopicID)
                ThisSuccess = False

            Else
                TemplateDescription = topicBrief.Description
                ' The text comes back as XML, and the fragment markers are looked for in this XML.
                TemplateTopicText = topicService.GetTopicTextXml(TopicID)
                TemplateBasedOnID = topicBrief.BasedOnId
            End If
        End If

        Return ThisSuccess
    End Function

    ''' <summary>
    ''' Makes two passes over the same IDs. The first gives every row a topic and a mapping entry;
    ''' the second resolves and saves the text. The second pass reads the mapping table, so all
    ''' mappings exist before any text is resolved. Returns False only when a setup step fails or an
    ''' exception escapes the passes; per-row failures are only logged.
    ''' </summary>
    Function PerformMerge(ByRef objectServices As AuthorIT.API.Services.ObjectCommon,
                          ByRef styleService As AuthorIT.API.Services.Style,
                          ByRef hyperlinkService As AuthorIT.API.Services.Hyperlink,
                          ByRef topicService As AuthorIT.API.Services.Topic,
                          ByRef CurrentFolderID As Integer,
                          ByRef MergeParams As Dictionary(Of String, String),
                          TemplateDescription As String,
                          TemplateTopicText As String,
                          TemplateBasedOnID As Integer) As Boolean

        ' Performs the actual work of creating the merged topic or topics
        ' in Author-it.
        Dim ThisSuccess As Boolean


        ThisSuccess = True ' Set to False when an error occurrs
        Dim AuthoritID As Integer
        Dim NewTopic As AuthorIT.API.Dto.Topic
        Dim RefreshArgs As New AuthorIT.Extensibility.ObjectRefreshArgs
        Dim DataTopicDescription As String = ""
        Dim DataTopicText As String = ""

        Dim DefaultIDColumn As String = ""
        Dim SourceIDs As New Dictionary(Of String, String)  ' Setup as (New String, String)
        Dim ColumnNames As New Dictionary(Of String, String)  ' Setup as (New String, String)
        Dim TemplateFragments As New Dictionary(Of Integer, TextFragment)
        Dim ThisKey As String
        Dim DefaultParaStyleID As Integer
        Dim x As Integer

        'Read text fragments from template topic text.
        If Not DataImporter.GetTextFragmentsFromTopicText(TemplateTopicText, TemplateFragments) Then
            WriteLogDebug(1, "ERROR: Error getting text fragments from template topic text.")
            ThisSuccess = False
            ' Each setup failure returns at once, before any topic is touched.
            PerformMerge = ThisSuccess
            Exit Function
        End If
        WriteLogDebug(3, "Text Fragment Count: " & TemplateFragments.Count)

        'Get Worksheet column names
        If DataImporterDB.GetColumnNames(MergeParams.Item("MergeImportTable"), "ID", DefaultIDColumn, ColumnNames) = False Then
            WriteLog("ERROR: Could not get column names.")
            ThisSuccess = False
            PerformMerge = ThisSuccess
            Exit Function
        End If

        'Get Ids from Work sheet or Table
        If DataImporterDB.GetIDs(MergeParams.Item("MergeImportTable"), MergeParams.Item("MergeIDColumn"), SourceIDs) = False Then
            MsgBox("ERROR: Could not get IDs.")
            ThisSuccess = False
            PerformMerge = ThisSuccess
            Exit Function
        End If
        ' Cache the styles list.  This must be done
        ' to get round having to lock / unlock the styles table
        ' every time we merge new text.  It's ok because it is
        ' gettting the same styles from the same library every time,
        ' so no style code numbers can change.

        'Geta List of styles. (only if not already loaded)
        If ParaStyles.Count <= 0 Then
            Styles.GetStyles(styleService, ParaStyles, CharStyles, False)
        Else
            WriteLogDebug(1, "INFORMATION: Using cached styles. If you have added or removed styles since last running the plug-in, please close and re-open Author-it.")
        End If

        'Get a default para style code
        DefaultParaStyleID = -1
        ' The first key in enumeration order is the fallback, and a style named "Body Text"
        ' replaces it. With no styles the value stays -1.
        For Each x In ParaStyles.Keys
            If DefaultParaStyleID < 0 Then DefaultParaStyleID = x
            If ParaStyles(x) = "Body Text" Then
                DefaultParaStyleID = x
            End If
        Next
        WriteLogDebug(2, "Default Para Style: " & DefaultParaStyleID)

        'Go through each ID and create the topic in Author-it
        Try
            WriteLogDebug(1, "Pre-processing topics (creating missing topics and updating description/headings):")
            ' Pass 1 writes headings and descriptions only; topic text is written in pass 2.
            For Each ThisKey In SourceIDs.Keys
                WriteLogDebug(1, "    Processing ID: " & ThisKey)


                ' Get the description and hadings using these 4 steps:
                '   (1) Get column headers (column name - Data Type) - Done Above
                '   (2) Set the selected column defined for the document heading with the name in [# ] - where # is the number of the column in the sheet.  [# ] columns should be all capital letters, read only and cannot be change without deleting the template and rebuilding. They are set when the template is added to the source.
                '   (3) Set a column to be the template column name (template text is the same as the related column name)
                '   (4) When the merge is done, the template text will be replaced in the topic, however the column name text also needs to be updated. This text is not visible and is just stored as a book mark in the text.
                DataImporterDB.ResolveTemplateHeadings(objectServices, MergeParams.Item("MergeImportTable"), MergeParams.Item("MergeIDColumn"), ThisKey, ColumnNames, TemplateDescription, DataTopicDescription)

                ' When the returned ID is not an existing object, the row goes to the create
                ' branch.
                AuthoritID = DataImporterDB.GetAuthorITID(MergeParams.Item("MergeMappingTable"), ThisKey)
                WriteLogDebug(2, "Mapped Author-it Object ('-1' that it is not an existing Author-it object): " & AuthoritID)

                If objectServices.CheckExists(AuthoritID) Then
                    'Topic exists and can be updated.
                    WriteLogDebug(1, "        Updating Author-it Object: " & AuthoritID)

                    NewTopic = topicService.Get(AuthoritID)

                    WriteLogDebug(3, "        ThisTopic.Description: " & NewTopic.Description)
                    ' The row ID is appended to the description only. For example, heading "Pump"
                    ' for ID 42 gives description "Pump (42)" and headings "Pump".
                    NewTopic.Description = DataTopicDescription & " (" & ThisKey & ")"

                    NewTopic.PrintHeading = DataTopicDescription
                    NewTopic.WebHeading = DataTopicDescription
                    NewTopic.HelpHeading = DataTopicDescription

                    WriteLogDebug(3, "        About to update.")
                    Try
                        topicService.Update(NewTopic)
                        WriteLogDebug(3, "        .... Topic saved.")
                    Catch ex As Exception
                        WriteLogDebug(1, "ERROR: Could not update topic " & NewTopic.ObjectId & ": " & ex.Message)
                    End Try

                Else
                    ' Just need to Create the topic.

                    NewTopic = New AuthorIT.API.Dto.Topic()
                    NewTopic.Description = DataTopicDescription & " (" & ThisKey & ")"
                    NewTopic.PrintHeading = DataTopicDescription
                    NewTopic.WebHeading = DataTopicDescription
                    NewTopic.HelpHeading = DataTopicDescription
                    NewTopic.FolderId = CurrentFolderID
                    ' Created topics get the template's BasedOnId and go into the folder that was
                    ' current at click time.
                    NewTopic.BasedOnId = TemplateBasedOnID
                    Try
                        NewTopic = topicService.Create(NewTopic)
                        WriteLogDebug(1, "        Author-it Topic Created: " & NewTopic.ObjectId)
                        ' The mapping is stored only after Create succeeds. If Create throws, the
                        ' row stays unmapped and pass 2 logs that its topic does not exist.
                        DataImporterDB.UpdateMapping(MergeParams.Item("MergeMappingTable"), ThisKey, NewTopic.ObjectId)
                    Catch ex As Exception
                        WriteLogDebug(1, "ERROR: Could not create topic for internal ID " & ThisKey & ": " & ex.Message)
                    End Try

                    RefreshArgs.Reason = AuthorIT.Extensibility.RefreshType.Add

                End If

                ' DoEvents keeps the progress form repainting between rows, which also lets other
                ' UI events run mid-merge.
                Application.DoEvents()
                ' Checked once per row in each pass, so a long import refreshes the token as it
                ' goes.
                AitAuth.ReAuthenticateIfNecessary(response)

            Next

            WriteLogDebug(1, "Updating topics:")

            ' By now every row that could be created has a mapping entry.
            For Each ThisKey In SourceIDs.Keys
                WriteLogDebug(1, "    Processing ID: " & ThisKey)

                ' Now we have to go through the fragments.  
                If DataImporterDB.ResolveTemplateText(objectServices, hyperlinkService, CharStyles, MergeParams.Item("MergeImportTable"), MergeParams.Item("MergeIDColumn"), ThisKey, ColumnNames, TemplateFragments, MergeParams.Item("MergeMappingTable"), DataTopicText, CurrentFolderID, ApplicationLicence.IsTrial, DefaultParaStyleID) Then

                    WriteLogDebug(3, "====================")
                    WriteLogDebug(3, "Resolved Topic: " & DataTopicText)
                    WriteLogDebug(3, "====================")

                    ' Read again because pass 1 may have just added this mapping.
                    AuthoritID = DataImporterDB.GetAuthorITID(MergeParams.Item("MergeMappingTable"), ThisKey)
                    WriteLogDebug(2, "Mapped Author-it Object ('-1' that it is not an existing Author-it object): " & AuthoritID)

                    If objectServices.CheckExists(AuthoritID) Then

                        'Topic exists and can be updated.
                        WriteLogDebug(1, "        Updating Author-it Object: " & AuthoritID)
                        WriteLogDebug(3, "        XML: " & DataTopicText)

                        NewTopic = topicService.Get(AuthoritID)

                        Try
                            topicService.SaveTopicTextFromXml(NewTopic.ObjectId, DataTopicText)

                            WriteLogDebug(3, "    .... Topic XML saved.")
                        Catch ex As Exception
                            WriteLogDebug(1, "ERROR: Could not update topic " & NewTopic.ObjectId & ": " & ex.Message)
                        End Try

                        ' "[[" is the hyperlink placeholder marker from the template, so any left
                        ' over means a placeholder was not resolved. This only warns; the save
                        ' above is not undone.
                        If InStr(NewTopic.Description, "[[", CompareMethod.Text) > 0 Or InStr(DataTopicText, "[[", CompareMethod.Text) > 0 Then
                            WriteLogDebug(1, "WARNING: Unresolved placeholder in topic: " & NewTopic.ObjectId & " (that is, the string '[[' exists in the topic description or topic text.")
                        End If
                    Else

                        WriteLogDebug(1, "ERROR: Topic does not exist. It should have been created already.")
                    End If
                End If

                Application.DoEvents()
                AitAuth.ReAuthenticateIfNecessary(response)
            Next


        Catch ex As Exception
            ' An exception that escapes a row stops both passes. Topics already created or saved
            ' are left as they are.
            WriteLogDebug(1, "ERROR: Could not create/udpate topic: " & ex.Message)
            ThisSuccess = False
        End Try

        PerformMerge = ThisSuccess
    End Function

    ' PlugIn Name Proxy
    Private _proxy As AitApplicationProxy
End Class
