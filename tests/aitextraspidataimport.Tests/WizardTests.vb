''' <summary>
''' Drives frmDataImporter through its four panels with Next. Each panel must refuse bad input with
''' a single message box and stay put. Picking a workbook backs it up and lists its sheets, and
''' finishing fills MergeParams and saves the choices as My.Settings defaults. A second wizard
''' reloads those defaults, clears them and cancels.
''' </summary>
Public Class WizardTests

    ''' <summary>
    ''' Items are key-value pairs in a BindingSource, where the key is the sheet name without $.
    ''' Sorting the keys keeps assertions independent of the source's listing order.
    ''' </summary>
    Private Shared Function Keys(ByVal comboBox As ComboBox) As IEnumerable(Of String)
        Return CType(comboBox.DataSource, BindingSource).Cast(Of KeyValuePair(Of String, String))().Select(Function(item) item.Key).OrderBy(Function(key) key)
    End Function

    <Fact>
    Public Sub WizardValidatesEachPanelInTurnAndFinishesWithTheMergeParametersSavedAsDefaults()
        Dim folder As String = NewFolder()
        Dim workbook As String = MakePartsWorkbook(folder)
        ' Notes has no $ suffix and is never among the sheets offered later.
        MakeTable(workbook, "Notes", {"Text"})
        ClearPluginSettings()

        Using wizard As New frmDataImporter()
            wizard.Show()
            Assert.Equal("1. Welcome", wizard.lblStep.Text)
            ' Pressing Next before choosing a source type shows one box and stays on the welcome
            ' panel.
            Assert.Equal(1, AnsweringMessageBoxes(DialogResult.OK, Sub() wizard.btnNext.PerformClick()))
            Assert.Equal("1. Welcome", wizard.lblStep.Text)

            ' The database type changes the source label. Back then returns to step 1 to choose
            ' Excel instead.
            wizard.cmbSourceType.SelectedValue = frmDataImporter.SOURCE_ACCDB
            wizard.btnNext.PerformClick()
            Assert.Equal("Select Database to Import:", wizard.lblSelectSource.Text)
            wizard.btnBack.PerformClick()
            wizard.cmbSourceType.SelectedValue = frmDataImporter.SOURCE_EXCEL
            wizard.btnNext.PerformClick()
            Assert.Equal("2. Data source", wizard.lblStep.Text)
            Assert.Equal("Select Workbook to Import:", wizard.lblSelectSource.Text)

            wizard.txtSource.Text = IO.Path.Combine(folder, "missing.xlsx")
            Assert.Equal(1, AnsweringMessageBoxes(DialogResult.OK, Sub() wizard.btnNext.PerformClick()))
            Assert.Equal("2. Data source", wizard.lblStep.Text)
            wizard.txtSource.Text = workbook
            wizard.btnNext.PerformClick()
            Assert.Equal("3. Import settings", wizard.lblStep.Text)
            ' Accepting the workbook writes a numbered backup beside it before its sheets are
            ' listed.
            Assert.True(IO.File.Exists(IO.Path.Combine(folder, "parts_backup_1.xlsx")))
            Assert.Equal({"Mapping", "Parts"}, Keys(wizard.cmbImportTable))

            wizard.cmbImportTable.SelectedValue = "Parts$"
            Assert.Equal({"ID", "Maker", "Name", "Note", "PartNo"}, Keys(wizard.cmbIDColumn))
            wizard.cmbIDColumn.SelectedValue = "ID"
            ' Empty, non-numeric and zero topic ids each show one box and keep the wizard on step
            ' 3.
            For Each refused As String In {"", "abc", "0"}
                wizard.txtAuthorItBoilerplateTopic.Text = refused
                Assert.Equal(1, AnsweringMessageBoxes(DialogResult.OK, Sub() wizard.btnNext.PerformClick()))
                Assert.Equal("3. Import settings", wizard.lblStep.Text)
            Next
            wizard.txtAuthorItBoilerplateTopic.Text = "100"
            wizard.btnNext.PerformClick()
            Assert.Equal("4. Author-it mapping", wizard.lblStep.Text)
            ' The mapping list leaves out Parts, the sheet already chosen for import.
            Assert.Equal({"Mapping"}, Keys(wizard.cmbAuthorITMappingWorksheet))

            wizard.cmbAuthorITMappingWorksheet.SelectedValue = "Mapping$"
            ' The last Next asks for confirmation. No keeps the wizard open without a result, and
            ' Yes closes it with OK.
            Assert.Equal(1, AnsweringMessageBoxes(DialogResult.No, Sub() wizard.btnNext.PerformClick()))
            Assert.Equal(DialogResult.None, wizard.DialogResult)
            Assert.Equal(1, AnsweringMessageBoxes(DialogResult.Yes, Sub() wizard.btnNext.PerformClick()))
            Assert.Equal(DialogResult.OK, wizard.DialogResult)

            Assert.Equal(frmDataImporter.SOURCE_EXCEL, wizard.MergeParams("MergeSourceType"))
            Assert.Equal(workbook, wizard.MergeParams("MergeSource"))
            Assert.Equal("Parts$", wizard.MergeParams("MergeImportTable"))
            Assert.Equal("Mapping$", wizard.MergeParams("MergeMappingTable"))
            Assert.Equal("ID", wizard.MergeParams("MergeIDColumn"))
            Assert.Equal("100", wizard.MergeParams("MergeTemplateObject1"))
        End Using
        Assert.Equal("Parts$", My.Settings.DefImportTable)
        Assert.Equal("Mapping$", My.Settings.DefObjectMappingTable)

        DEBUG_LEVEL = 2
        Try
            Using wizard As New frmDataImporter()
                wizard.Show()
                Assert.Equal(frmDataImporter.SOURCE_EXCEL, wizard.cmbSourceType.SelectedValue)
                Assert.Equal(workbook, wizard.txtSource.Text)
                Assert.Equal("100", wizard.txtAuthorItBoilerplateTopic.Text)

                ' Clearing defaults empties My.Settings at once rather than when the wizard
                ' closes.
                wizard.btnClearDefaults.PerformClick()
                Assert.Equal("", My.Settings.DefSource)
                wizard.btnCancel.PerformClick()
                Assert.Equal(DialogResult.Cancel, wizard.DialogResult)
            End Using
        Finally
            DEBUG_LEVEL = 1
        End Try
    End Sub

End Class
