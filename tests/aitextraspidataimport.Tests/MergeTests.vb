Imports System.Reflection
Imports AuthorIT.API
Imports AuthorIT.Extensibility

''' <summary>The plug-in's PerformMerge on a library file and a workbook that each test makes.</summary>
Public Class MergeTests

    ''' <summary>
    ''' Every paragraph uses style 2. The template covers each placeholder kind the merge handles:
    ''' plain fields, a ForEachRecord block repeated for each row sharing an ID, an embedded topic,
    ''' a topic reference, a hyperlink by id, and character styles by id, where 99 names no style in
    ''' the library.
    ''' </summary>
    Private Const Template As String = "<Text><p id=""2"">[[Name]] by [[Maker]]</p>" &
        "<p id=""2"">{{ForEachRecord}}</p><p id=""2"">Part [[PartNo]]</p><p id=""2"">{{/ForEachRecord}}</p>" &
        "<p id=""2"">[[Note]]</p><p id=""2"">[[Embed:P2]]</p>" &
        "<p id=""2"">See [[Ref:P2:the valve]], [[HLink:50:the web page]], [[cs:21]]code[[/cs]] and [[cs:99]]more[[/cs]].</p></Text>"
    ''' <summary>
    ''' Hyperlink 50 already exists, so [[HLink:50:...]] points at it and no new link object is
    ''' created for it.
    ''' </summary>
    Private Const WebLink As String = "<Hyperlink Id=""50"" FolderId=""1"" Description=""Web page"" />"
    ''' <summary>
    ''' This paragraph is placed first in the text of a topic generated under a trial licence.
    ''' </summary>
    Private Const Trial As String = "<p id=""2"">Created with TRIAL version of Author-it Extras Plug-in - Data Importer - https://www.plugin-vendor.example/</p>"

    ''' <summary>The plug-in as DataImport leaves it after login and the licence check.</summary>
    Private Shared Function NewPlugin(ByVal context As ApplicationContext) As aitextrap_dataimport
        Dim plugin As New aitextrap_dataimport(New AitApplicationProxy)
        ' AitAuth is private, so reflection sets it. The plug-in then holds the authentication it
        ' would have after DataImport's login, without the wizard running.
        GetType(aitextrap_dataimport).GetField("AitAuth", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(plugin,
            New AuthoritAuthentication(context, context.GetServiceInstance(Of Services.Authentication)(), "MainLibrary", "author", ""))
        ' The licence is read with the settings key from the library's licence folder. In these
        ' test libraries it comes out as a trial, as the first test asserts.
        plugin.ApplicationLicence = New Licence(My.Settings.Key, CommonAuthorITProcs.GetLicenceFolder(context))
        ' CheckLicence must succeed before a merge. One user in one group is within the trial
        ' limit.
        Assert.True(plugin.CheckLicence(context, plugin.ApplicationLicence))
        Return plugin
    End Function

    ''' <summary>Reads the template topic and merges the workbook into folder 5, as DataImport does.</summary>
    Private Shared Function Import(ByVal context As ApplicationContext, ByVal plugin As aitextrap_dataimport, ByVal workbook As String) As Boolean
        Dim objects As Services.ObjectCommon = context.GetServiceInstance(Of Services.ObjectCommon)()
        Dim topics As Services.Topic = context.GetServiceInstance(Of Services.Topic)()
        Dim description As String = "", text As String = "", basedOnId As Integer
        ' The $ suffix names an Excel worksheet as an ODBC table. MergeIDColumn groups rows, so
        ' P1's two rows become one topic.
        Dim mergeParams As New Dictionary(Of String, String) From {{"MergeImportTable", "Parts$"}, {"MergeMappingTable", "Mapping$"}, {"MergeIDColumn", "ID"}}

        ' Fills description, text and basedOnId from topic 100 by reference. They then go
        ' unchanged into PerformMerge.
        Assert.True(plugin.GetTemplateTopicText(objects, topics, TemplateTopicId, description, text, basedOnId))
        ' AndAlso skips OpenConnection if the connection string is refused. DataImporterDB is
        ' shared, so Finally closes it even when PerformMerge throws, and no open connection is
        ' left behind.
        Assert.True(DataImporterDB.SetExcelConnectionString(workbook) AndAlso DataImporterDB.OpenConnection())
        Try
            ' The 5 is the target folder, which matches the FolderId asserted on the new topics.
            Return plugin.PerformMerge(objects, context.GetServiceInstance(Of Services.Style)(), context.GetServiceInstance(Of Services.Hyperlink)(), topics, 5, mergeParams, description, text, basedOnId)
        Finally
            DataImporterDB.CloseConnection()
        End Try
    End Function

    <Fact>
    Public Sub FirstImportCreatesTheTopicsMappingAndTextAndTheNextUpdatesThem()
        Dim folder As String = NewFolder()
        Dim library As String = MakeLibrary(folder, "[[Name]] part", Template, WebLink)
        Dim workbook As String = MakePartsWorkbook(folder)
        Dim context As ApplicationContext = Login(library)
        Dim plugin As aitextrap_dataimport = NewPlugin(context)

        Assert.True(plugin.ApplicationLicence.IsTrial)
        ' The mapping sheet starts empty, so each ID gets a newly created topic.
        Assert.True(Import(context, plugin, workbook))

        Dim topics As Dictionary(Of String, XmlElement) = ImportedTopics(library)
        ' Each description is the template description "[[Name]] part" merged, plus the ID in
        ' parentheses. New objects take ids 101 and 102, then 103 for the hyperlink the reference
        ' needs.
        Assert.Equal({"Pump part (P1)", "Valve part (P2)"}, topics.Keys)
        Dim pump As XmlElement = topics("Pump part (P1)")
        ' The topic keeps the template's BasedOnId of 7. All three headings get the merged
        ' description without the ID suffix.
        Assert.Equal({"101", "5", "7", "Pump part", "Pump part", "Pump part"},
                     {"Id", "FolderId", "BasedOnId", "PrintHeading", "WebHeading", "HelpHeading"}.Select(Function(a) pump.GetAttribute(a)))
        Assert.True(DataImporterDB.OpenConnection())
        ' The import writes the ID-to-object-id pairs back into Mapping$. The next run reads them
        ' to update topics instead of creating them.
        Assert.Equal(101, DataImporterDB.GetAuthorITID("Mapping$", "P1"))
        Assert.Equal(102, DataImporterDB.GetAuthorITID("Mapping$", "P2"))
        DataImporterDB.CloseConnection()

        ' The valve's link goes through the hyperlink object 103 that the import made for it.
        Assert.Equal("<Text>" & Trial & "<p id=""2"">Pump by Acme &amp; Sons</p><p id=""2"">Part P1-A</p><p id=""2"">Part P1-B</p>" &
                     "<p id=""2""><tref id=""102"" /></p><p id=""2"">See <href id=""103"">the valve</href>, <href id=""50"">the web page</href>, " &
                     "<cs id=""21"">code</cs> and <cs id=""20"">more</cs>.</p></Text>", pump.SelectSingleNode("Text").OuterXml)
        ' In the expected pump text, the NULL Note leaves no paragraph and [[Embed:P2]] became a
        ' tref to topic 102. The unknown style 99 became 20.
        Assert.Contains("<p id=""2"">Keep dry.</p>", topics("Valve part (P2)").InnerXml)
        ' Hyperlink 103 targets the valve topic, 102.
        Assert.Equal("102", pump.OwnerDocument.SelectSingleNode("/Library/Hyperlink[@Id='103']/Target/@TopicId").Value)

        ' Edits the source row through ODBC directly, as a user changing the workbook would.
        Using connection As New Data.Odbc.OdbcConnection("Driver={Microsoft Excel Driver (*.xls, *.xlsx, *.xlsm, *.xlsb)};DBQ=" & workbook)
            connection.Open()
            Run(connection, "UPDATE [Parts$] SET [Name] = ? WHERE [ID] = ?", "Big pump", "P1")
        End Using
        ' The second run finds P1 in Mapping$, so topic 101 is renamed and rewritten in place.
        Assert.True(Import(context, plugin, workbook))

        topics = ImportedTopics(library)
        Assert.Equal({"Big pump part (P1)", "Valve part (P2)"}, topics.Keys)
        Assert.Equal("101", topics("Big pump part (P1)").GetAttribute("Id"))
        Assert.Contains("<p id=""2"">Big pump by Acme &amp; Sons</p>", topics("Big pump part (P1)").InnerXml)
        ' Only hyperlinks 50 and 103 exist, so the update added no further link object for the
        ' reference.
        Assert.Equal(2, topics.Values.First().OwnerDocument.SelectNodes("/Library/Hyperlink").Count)
    End Sub

    <Fact>
    Public Sub MergeStopsOnATemplateThatIsEmptyOrHasAPlaceholderInACharacterStyle()
        ' The first template puts a placeholder inside a character style, and the second has no
        ' content. Either makes PerformMerge return False before any topic is written.
        For Each badTemplate As String In {"<Text><p id=""2""><cs id=""20"">[[Ref:P2:the valve]]</cs></p></Text>", "<Text />"}
            Dim folder As String = NewFolder()
            Dim library As String = MakeLibrary(folder, "[[Name]]", badTemplate, WebLink)
            Dim context As ApplicationContext = Login(library)
            Dim plugin As aitextrap_dataimport = NewPlugin(context)

            Assert.False(Import(context, plugin, MakePartsWorkbook(folder)))
            Assert.Empty(ImportedTopics(library))
            ' Id 50 is a hyperlink, not a topic, so reading it as a template fails.
            Assert.False(plugin.GetTemplateTopicText(context.GetServiceInstance(Of Services.ObjectCommon)(), context.GetServiceInstance(Of Services.Topic)(), 50, "", "", 0))
        Next
    End Sub

    <Fact>
    Public Sub TokenIsRefreshedOnlyOnceAMinuteHasPassed()
        Dim context As ApplicationContext = Login(MakeLibrary(NewFolder(), "", "<Text />"))
        Dim authentication As New AuthoritAuthentication(context, context.GetServiceInstance(Of Services.Authentication)(), "MainLibrary", "author", "")
        ' ReAuthenticateIfNecessary leaves RunningTimer unchanged while less than a minute has
        ' passed.
        Dim started As DateTime = authentication.RunningTimer

        authentication.ReAuthenticateIfNecessary(Nothing)
        Assert.Equal(started, authentication.RunningTimer)

        ' Backdating the private field by 61 seconds makes a refresh due. The refresh resets the
        ' timer to the present, which is no earlier than started.
        GetType(AuthoritAuthentication).GetField("_RunningTimer", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(authentication, started.AddSeconds(-61))
        authentication.ReAuthenticateIfNecessary(Nothing)
        Assert.True(authentication.RunningTimer >= started)
    End Sub

End Class
