Imports System.Data.Odbc
Imports AuthorIT.API

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: a folder of their own, libraries and workbooks made there, a login as the
''' host makes it, and a timer that answers the message boxes that a run shows.
''' </summary>
Module TestSupport

    Public Const TemplateTopicId As Integer = 100

    ''' <summary>A new empty folder, with the ODBC metadata handler registered and the log set.</summary>
    Function NewFolder() As String
        Static registered As Boolean
        If Not registered Then
            OdbcMetaDataResource.Register()
            registered = True
        End If
        Assert.True(SetLogFile("aitextra-tests.log"))

        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "aitextraspi-tests", Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' A library file: user 1 "author" in group 1, the paragraph styles Heading 1 (1) and Body Text
    ''' (2), the character styles Emphasis (20) and Code (21), the template topic 100 with this
    ''' description and text, and the extra XML given.
    ''' </summary>
    Function MakeLibrary(ByVal folder As String, ByVal templateDescription As String, ByVal templateText As String, Optional ByVal extraXml As String = "") As String
        Dim library As New XmlDocument
        library.LoadXml("<Library Name=""Test Library"" Company=""Test Company"">" &
            "<User Id=""1"" Name=""author"" /><Group Id=""1"" Name=""Authors""><Member UserId=""1"" /></Group>" &
            "<Style Id=""1"" Type=""Paragraph"" Description=""Heading 1"" /><Style Id=""2"" Type=""Paragraph"" Description=""Body Text"" />" &
            "<Style Id=""20"" Type=""Character"" Description=""Emphasis"" /><Style Id=""21"" Type=""Character"" Description=""Code"" />" &
            "<Topic Id=""" & TemplateTopicId & """ FolderId=""1"" BasedOnId=""7"" Description="""" PrintHeading="""" WebHeading="""" HelpHeading="""">" &
            templateText & "</Topic>" & extraXml & "</Library>")
        library.DocumentElement.SelectSingleNode("Topic").Attributes("Description").Value = templateDescription

        Dim path As String = IO.Path.Combine(folder, "library.xml")
        library.Save(path)
        Return path
    End Function

    ''' <summary>
    ''' Adds a table to an SQLite workbook or database through the ODBC stand-in, making the file
    ''' when it does not exist. A Nothing value is NULL.
    ''' </summary>
    Sub MakeTable(ByVal path As String, ByVal table As String, ByVal columns() As String, ByVal ParamArray rows As String()())
        Using connection As New OdbcConnection("Driver={Microsoft Access Driver (*.mdb, *.accdb)};Dbq=" & path & ";")
            connection.Open()
            Run(connection, "CREATE TABLE [" & table & "] ([" & String.Join("] TEXT, [", columns) & "] TEXT)")
            For Each row As String() In rows
                Run(connection, "INSERT INTO [" & table & "] VALUES (" & String.Join(", ", row.Select(Function(v) "?")) & ")", row)
            Next
        End Using
    End Sub

    ''' <summary>Runs one statement on the workbook or database, with its values as parameters.</summary>
    Sub Run(ByVal connection As OdbcConnection, ByVal sql As String, ByVal ParamArray values() As String)
        Using command As New OdbcCommand(sql, connection)
            For Each value As String In values
                command.Parameters.AddWithValue("?", If(CObj(value), DBNull.Value))
            Next
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The parts workbook that most tests import: P1 has two rows, P2 one.</summary>
    Function MakePartsWorkbook(ByVal folder As String) As String
        Dim path As String = IO.Path.Combine(folder, "parts.xlsx")
        MakeTable(path, "Parts$", {"ID", "Name", "Maker", "PartNo", "Note"},
                  {"P1", "Pump", "Acme & Sons", "P1-A", Nothing},
                  {"P1", "Pump", "Acme & Sons", "P1-B", Nothing},
                  {"P2", "Valve", "Brass Works", "P2-A", "Keep dry."})
        MakeTable(path, "Mapping$", {"InternalID", "AuthorITID"})
        Return path
    End Function

    ''' <summary>Logs in to the library as the plug-in does, under the alias MainLibrary.</summary>
    Function Login(ByVal libraryPath As String) As ApplicationContext
        Dim context As New ApplicationContext(New Configuration.LibraryConfigurationList(New Configuration.JetLibraryConfiguration("MainLibrary", libraryPath)))
        Assert.Equal(Dto.LoginResult.Success, context.GetServiceInstance(Of Services.Authentication)().Login("MainLibrary", "author", "").Result)
        Return context
    End Function

    ''' <summary>The library's topics other than the template, by description.</summary>
    Function ImportedTopics(ByVal libraryPath As String) As Dictionary(Of String, XmlElement)
        Dim library As New XmlDocument
        library.Load(libraryPath)
        Return library.SelectNodes("/Library/Topic[@Id != '" & TemplateTopicId & "']").Cast(Of XmlElement)().ToDictionary(Function(t) t.GetAttribute("Description"))
    End Function

    ''' <summary>
    ''' Runs the action while a timer answers each message box that it shows, and returns their
    ''' number. A timer does not tick while its own tick waits, so a box shown from another timer's
    ''' tick is answered too.
    ''' </summary>
    Function AnsweringMessageBoxes(ByVal answer As DialogResult, ByVal action As Action) As Integer
        Dim answered As New HashSet(Of Form)
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f.GetType().Name = "MessageBoxForm").ToList()
                        If answered.Add(box) Then box.DialogResult = answer
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return answered.Count
    End Function

End Module
