Imports AuthorIT.Extensibility

''' <summary>The plug-in as its host starts it: the toolbar button and its click.</summary>
Public Class PluginTests

    ''' <summary>
    ''' Has no Embed, Ref or link placeholders, so only field merging and the repeated block are
    ''' under test.
    ''' </summary>
    Private Const Template As String = "<Text><p id=""2"">[[Name]] by [[Maker]]</p><p id=""2"">{{ForEachRecord}}</p><p id=""2"">Part [[PartNo]]</p><p id=""2"">{{/ForEachRecord}}</p></Text>"

    ''' <summary>
    ''' Clicks the plug-in's button as the host does, while a timer of its own clicks the wizard's
    ''' Next. Returns the number of message boxes, each answered Yes.
    ''' </summary>
    Private Shared Function Click(ByVal proxy As AitApplicationProxy, ByVal library As String, ByVal username As String, ByRef wizardShown As Boolean) As Integer
        ' A lambda cannot use a ByRef parameter. The tick therefore sets this local, which is
        ' copied to wizardShown after the click returns.
        Dim shown As Boolean
        ' Every 150 ms this timer clicks Next on any visible wizard, so each panel advances with
        ' the values already filled. Message boxes are answered by the separate timer inside
        ' AnsweringMessageBoxes.
        Using nextTimer As New Timer With {.Interval = 150}
            AddHandler nextTimer.Tick,
                Sub()
                    For Each wizard As frmDataImporter In Application.OpenForms.OfType(Of frmDataImporter)().Where(Function(f) f.Visible).ToList()
                        shown = True
                        wizard.btnNext.PerformClick()
                    Next
                End Sub
            nextTimer.Start()
            ' The click returns only when the run ends. Both timers tick inside the modal loops it
            ' opens, and folder 5 is passed as the current folder that receives the topics.
            Click = AnsweringMessageBoxes(DialogResult.Yes,
                Sub() proxy.ToolbarButtons.Single().OnClick.Invoke(proxy, New AuthoritEventArgs With {.LibraryPath = library, .Username = username, .Password = "", .CurrentFolderId = 5}))
        End Using
        wizardShown = shown
    End Function

    <Fact>
    Public Sub ConstructorRegistersTheDataImporterButtonOnTheMainForm()
        Dim proxy As New AitApplicationProxy
        Dim plugin As New aitextrap_dataimport(proxy)

        Dim button As ToolbarAddArgs = Assert.Single(proxy.ToolbarButtons)
        Assert.Equal(TargetForm.Main, button.TargetForm)
        Assert.Equal("Data Importer", button.TargetButtonName)
        Assert.Equal(New Drawing.Size(32, 32), button.IconImage.Size)
        Assert.NotNull(button.OnClick)
    End Sub

    <Fact>
    Public Sub ClickImportsTheWorkbookWithTheSavedDefaultsAndRefreshesTheFolder()
        Dim folder As String = NewFolder()
        Dim library As String = MakeLibrary(folder, "[[Name]]", Template)
        Dim workbook As String = MakePartsWorkbook(folder)
        Dim proxy As New AitApplicationProxy
        Dim plugin As New aitextrap_dataimport(proxy)
        ' These saved defaults fill the wizard's panels. My.Settings is shared, so
        ' ClearPluginSettings resets them once the click is done.
        With My.Settings
            .DefSourceType = frmDataImporter.SOURCE_EXCEL
            .DefSource = workbook
            .DefImportTable = "Parts$"
            .DefIDColumn = "ID"
            .DefBoilerplateTopicID = "100"
            .DefObjectMappingTable = "Mapping$"
        End With
        Dim refreshed As Boolean
        AddHandler proxy.LibraryRefreshed, Sub(sender, e) refreshed = (e.Type = LibraryRefreshType.Folder)
        Dim wizardShown As Boolean

        ' Deleting the plug-in's own log first shows that this click wrote the start message.
        IO.File.Delete(IO.Path.Combine(LogFolder, "aitextra_dataimport.log"))
        ' The Yes of "Import this Workbook?" and the OK of "Data Importer has finished."
        Assert.Equal(2, Click(proxy, library, "author", wizardShown))
        ' The run leaves the global progress window open, and it is closed so later tests start
        ' without it.
        ProgressForm.Close()
        ClearPluginSettings()

        Assert.True(refreshed)
        Dim pump As XmlElement = ImportedTopics(library)("Pump (P1)")
        Assert.Equal("5", pump.GetAttribute("FolderId"))
        Assert.Contains("<p id=""2"">Part P1-A</p><p id=""2"">Part P1-B</p>", pump.InnerXml)
        Assert.Contains("Starting Data Importer...", IO.File.ReadAllText(IO.Path.Combine(LogFolder, "aitextra_dataimport.log")))
    End Sub

    <Fact>
    Public Sub ClickByAUserTheLibraryDoesNotListOnlySaysItCannotConnect()
        Dim library As String = MakeLibrary(NewFolder(), "[[Name]]", Template)
        Dim before As String = IO.File.ReadAllText(library)
        Dim proxy As New AitApplicationProxy
        Dim plugin As New aitextrap_dataimport(proxy)
        Dim wizardShown As Boolean

        ' "stranger" cannot log in. Exactly one box is shown, no wizard opens, and the library
        ' file is unchanged.
        Assert.Equal(1, Click(proxy, library, "stranger", wizardShown))
        Assert.False(wizardShown)
        Assert.Equal(before, IO.File.ReadAllText(library))
    End Sub

End Class
