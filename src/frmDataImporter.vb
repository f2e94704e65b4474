' Runs a four-step wizard that collects the settings for importing an Excel workbook or Access
' database and returns them in MergeParams. The Next and Back buttons call UpdateWizard, which
' moves CurrentPanel between the panel constants. It only moves forward when the validation
' function for the current panel succeeds. Each validation also prepares the next step: the first
' sets SourceType and the label nouns, the second backs up the file, opens the DataImporterDB
' connection and loads the table names, and the third builds the mapping-table list. FinishWizard
' then closes the connection, fills MergeParams, saves the choices to My.Settings and hides the
' form with DialogResult OK.
Imports System.ComponentModel
Imports System.IO
Imports AuthorIT.API
Imports AuthorIT.Extensibility

Public Class frmDataImporter

#Region "Public Member Variables"

    '   Panels
    Private CurrentPanel As String
    ''' <summary>
    ''' These strings are both the wizard states that UpdateWizard switches on and the step heading
    ''' it copies into lblStep, so editing one changes the visible heading as well as the
    ''' comparison.
    ''' </summary>
    Private Const PANEL_WELCOME As String = "1. Welcome"
    Private Const PANEL_SELECT_SOURCE As String = "2. Data source"
    Private Const PANEL_IMPORT_TABLE As String = "3. Import settings"
    Private Const PANEL_MAPPING As String = "4. Author-it mapping"

    '   Source Types
    Public Const SOURCE_EXCEL As String = "EXCEL"
    Public Const SOURCE_ACCDB As String = "ACE.OLEDB.12.0"
    Public Const SOURCE_SQLSERVER As String = "SQLSERVER"

    '   Nouns for the selected source type
    Private SourceTypeNoun = "Workbook"
    Private TableNoun = "Worksheet"
    Private FieldNoun = "Column"

    '   Public Variables
    Public MergeParams As Dictionary(Of String, String)


    '   Private Variables
    Private SourceType As String
    ''' <summary>
    ''' GetTableNames fills this in ValidatePanelSelectSource. Keys are the display names and values
    ''' are what the combos return as SelectedValue. ValidatePanelImportTable reuses it to build the
    ''' mapping-table list.
    ''' </summary>
    Private SourceTables As Dictionary(Of String, String)       'Collection of tables in source database
    Private ImportTableColumns As Dictionary(Of String, String) 'Columns in selected import table
    Private ValidSourceTypes As Dictionary(Of String, String)   'Supported (for import) types of sources
    ''' <summary>
    ''' This is the path the user picked, not the backup. The connection and MergeSource both point
    ''' at this original file, and the backup copy is left untouched.
    ''' </summary>
    Private WorkingFileName As String

#End Region

#Region "Panel Control Events"

    '   Select the source file
    Private Sub btnSelectSource_Click(sender As Object, e As EventArgs) Handles btnSelectSource.Click
        ' The chosen path is only picked up in the FileOk handler, so cancelling the dialog leaves
        ' txtSource as it was.
        dlgOpenSource.ShowDialog()
    End Sub

    Private Sub dlgOpenSource_FileOk(sender As Object, e As CancelEventArgs) Handles dlgOpenSource.FileOk
        ' The folder is saved at once, not at finish, so the next Load opens the dialog there even
        ' if this wizard is cancelled.
        txtSource.Text = dlgOpenSource.FileName

        '   Set the file path
        My.Settings.DefSourceDirectory = Path.GetDirectoryName(dlgOpenSource.FileName())
        My.Settings.Save()

    End Sub


    '	Purpose:	Initialization
    Private Sub frmDataImporter_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '   Set Plugin Name
        Me.Text = APP_NAME
        lblPluginName.Text = APP_NAME_SHORT


        ' The clear-defaults button is only offered when DEBUG_LEVEL is above 1.
        If (DEBUG_LEVEL > 1) Then
            btnClearDefaults.Visible = True
        Else
            btnClearDefaults.Visible = False
        End If

        '   Reposition the panels
        PanelImportTable.Left = 10
        PanelImportTable.Top = 120

        PanelMappings.Left = 10
        PanelMappings.Top = 120

        PanelWelcome.Left = 10
        PanelWelcome.Top = 120

        PanelSelectSource.Left = 10
        PanelSelectSource.Top = 120

        WriteLogDebug(1, "Starting import...")

        '   Turn off all but cover (welcome) panel
        UpdateWizard("Reset")

        SourceTables = New Dictionary(Of String, String)
        MergeParams = New Dictionary(Of String, String)

        ' Keys are the text shown in the combo and values are the SOURCE_ constants. Bound through
        ' a BindingSource, each item is a KeyValuePair, which is why DisplayMember is "Key" and
        ' ValueMember is "Value".
        ValidSourceTypes = New Dictionary(Of String, String)
        With ValidSourceTypes
            .Add("Excel Spreadsheet (*.xls, *.xlsx)", SOURCE_EXCEL)
            .Add("Access Database (*.mdb, *.accdb)", SOURCE_ACCDB)
        End With
        ' The data source is detached before Items.Clear, because WinForms does not allow Items to
        ' be changed while a combo is data-bound. The same sequence is repeated for every combo in
        ' this form.
        cmbSourceType.DataSource = Nothing
        cmbSourceType.Items.Clear()
        cmbSourceType.DisplayMember = "Key"
        cmbSourceType.ValueMember = "Value"
        cmbSourceType.DataSource = New BindingSource(ValidSourceTypes, Nothing)
        cmbSourceType.SelectedValue = My.Settings.DefObjectMappingTable
        txtAuthorItBoilerplateTopic.Text = My.Settings.DefBoilerplateTopicID

        '   Set the last used type
        cmbSourceType.SelectedValue = My.Settings.DefSourceType

        '	Set the Excel file path to open
        dlgOpenSource.InitialDirectory = My.Settings.DefSourceDirectory
        txtSource.Text = My.Settings.DefSource
    End Sub

    '   Purpose:	Displays the current wizard panel according to the given Action; 
    '               shows the current panel and hides the others.
    Private Sub UpdateWizard(ByVal Action As String)
        ' Action is "Reset", "Next" or "Back". A failed validation leaves through Exit Sub before
        ' the visibility refresh, so the current panel and buttons stay unchanged. For example, on
        ' the import settings panel a successful Next moves CurrentPanel to the mapping panel and
        ' the Next button becomes "Finish".
        WriteLogDebug(5, "Updating wizard...")

        '   Check for a reset
        If (Action = "Reset") Then
            CurrentPanel = PANEL_WELCOME
        End If

        '   Determine the next panel
        Select Case CurrentPanel

            '   Welcome panel
            Case PANEL_WELCOME
                ' Back on the first panel keeps the welcome panel; the Back button is also
                ' disabled there.
                If (Action = "Back") Then
                    CurrentPanel = PANEL_WELCOME
                End If

                If (Action = "Next") Then
                    '   Make sure the user selected a source type
                    If (ValidatePanelSourceType()) Then
                        CurrentPanel = PANEL_SELECT_SOURCE
                    Else
                        Exit Sub
                    End If
                End If


            '   Select Source panel
            Case PANEL_SELECT_SOURCE
                If (Action = "Back") Then
                    CurrentPanel = PANEL_WELCOME
                End If

                If (Action = "Next") Then
                    '   Make sure the file exists and that the Excel stuff is working (before going on)
                    If (ValidatePanelSelectSource()) Then
                        CurrentPanel = PANEL_IMPORT_TABLE
                    Else
                        Exit Sub
                    End If
                End If


            '	Import Source
            Case PANEL_IMPORT_TABLE
                If (Action = "Back") Then
                    CurrentPanel = PANEL_SELECT_SOURCE
                End If

                If (Action = "Next") Then
                    '   Make sure the import settings are valid (before going on)
                    If (ValidatePanelImportTable()) Then
                        CurrentPanel = PANEL_MAPPING
                    Else
                        Exit Sub
                    End If
                End If


            '	Mapping 
            Case PANEL_MAPPING
                If (Action = "Back") Then
                    CurrentPanel = PANEL_IMPORT_TABLE
                End If

                If (Action = "Next") Then
                    ' CurrentPanel stays on mapping. After FinishWizard hides the form, execution
                    ' still falls through to the refresh below, which leaves the mapping panel
                    ' selected.
                    CurrentPanel = PANEL_MAPPING
                    If (ValidatePanelMapping()) Then
                        FinishWizard()
                    Else
                        Exit Sub
                    End If
                End If
        End Select

        '   Show the current panel and hide the others
        WriteLogDebug(5, "Displaying panel: " + CurrentPanel)
        ' Each flag is a comparison with CurrentPanel, so exactly one panel is visible for any of
        ' the four states.
        PanelWelcome.Visible = (CurrentPanel = PANEL_WELCOME)
        PanelSelectSource.Visible = (CurrentPanel = PANEL_SELECT_SOURCE)
        PanelImportTable.Visible = (CurrentPanel = PANEL_IMPORT_TABLE)
        PanelMappings.Visible = (CurrentPanel = PANEL_MAPPING)

        '   Select the the correct proceed button text
        Select Case CurrentPanel

            '   Welcome panel
            Case PANEL_WELCOME
                btnBack.Enabled = False
                btnNext.Enabled = True
                btnNext.Text = "Next >"

            Case PANEL_SELECT_SOURCE
                btnBack.Enabled = True
                btnNext.Enabled = True
                btnNext.Text = "Next >"

            Case PANEL_IMPORT_TABLE
                btnBack.Enabled = True
                btnNext.Enabled = True
                btnNext.Text = "Next >"

            Case PANEL_MAPPING
                btnBack.Enabled = True
                btnNext.Enabled = True
                btnNext.Text = "Finish"
        End Select

        '   Make the step heading user friendly
        lblStep.Text = CurrentPanel
    End Sub

    '   Purpose:	Proceeds to the next panel
    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        UpdateWizard("Next")
    End Sub

    '   Purpose:	Returns to the previous panel.
    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        UpdateWizard("Back")
    End Sub

    '   Purpose:	Cancels the entire Wizard.
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' The connection opened in ValidatePanelSelectSource is closed before the form closes with
        ' DialogResult Cancel. MergeParams is left empty in that case.
        DataImporterDB.CloseConnection()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

#End Region

#Region "Validations"

    '   Purpose:	Ensures that the validity of the Source Type Options panel has been met
    Public Function ValidatePanelSourceType() As Boolean
        WriteLogDebug(4, "Start ValidatePanelSourceType")

        ' The function name serves as the return variable. It starts True and is only set False on
        ' a failed check.
        ValidatePanelSourceType = True

        '   Is a source type selected?
        If (cmbSourceType.SelectedValue = "") Then
            ValidatePanelSourceType = False
            MsgBox("Please select a source type.", MsgBoxStyle.Critical, APP_NAME_SHORT)
        Else
            SourceType = cmbSourceType.SelectedValue
            WriteLogDebug(2, "Selected source type: " + SourceType)

            '   Set Source File Type Filder
            Select Case SourceType
                Case SOURCE_EXCEL
                    dlgOpenSource.Filter = "Excel files|*.xls;*.xlsx"

                    '   Nouns for the labels
                    SourceTypeNoun = "Workbook"
                    TableNoun = "Worksheet"
                    FieldNoun = "Column"

                Case SOURCE_ACCDB
                    dlgOpenSource.Filter = "Access files|*.mdb;*.accdb"

                    '   Nouns for the labels
                    SourceTypeNoun = "Database"
                    TableNoun = "Table"
                    FieldNoun = "Field"
            End Select

            '   Update the labels to reflect the source type selected so far
            lblSelectSource.Text = "Select " & SourceTypeNoun & " to Import:"
            lblImportTable.Text = "Import " & TableNoun & ":"
            lblMappingTable.Text = "Author-it Object Mapping " & TableNoun & ":"
            lblIDField.Text = "Internal ID " & FieldNoun & ":"

            WriteLogDebug(4, "End ValidatePanelSourceType")
        End If
    End Function


    '   Purpose:	Ensures that Make sure the file exists and that the Excel stuff is working (before going on)
    Public Function ValidatePanelSelectSource() As Boolean
        ValidatePanelSelectSource = True

        If (Not My.Computer.FileSystem.FileExists(txtSource.Text)) Then
            ValidatePanelSelectSource = False
            MsgBox("File does not exist. Please select an valid file.", MsgBoxStyle.Critical, APP_NAME_SHORT)
        Else

            '   Make a backup copy of the file
            WorkingFileName = txtSource.Text

            Dim intCounter As Integer = 1
            ' The backup goes beside the original with a counter before the extension. For
            ' example, C:\data\Parts.xlsx gives C:\data\Parts_backup_1.xlsx, or
            ' Parts_backup_2.xlsx if that name is taken, and so on.
            Dim strBackupFileName As String = Path.GetDirectoryName(txtSource.Text) + "\" + Path.GetFileNameWithoutExtension(txtSource.Text) + "_backup_" & intCounter & Path.GetExtension(txtSource.Text)

            While My.Computer.FileSystem.FileExists(strBackupFileName)
                intCounter = intCounter + 1
                strBackupFileName = Path.GetDirectoryName(txtSource.Text) + "\" + Path.GetFileNameWithoutExtension(txtSource.Text) + "_backup_" & intCounter & Path.GetExtension(txtSource.Text)
            End While

            WriteLogDebug(1, "Backing up file to: " + strBackupFileName)
            ' The loop above already picked an unused name, so the overwrite flag normally has
            ' nothing to replace.
            My.Computer.FileSystem.CopyFile(txtSource.Text, strBackupFileName, True)

            ' The connection string is built from WorkingFileName, the original file, not the
            ' backup.
            Select Case SourceType

                '   Open connection
                Case SOURCE_EXCEL
                    If (Not DataImporterDB.SetExcelConnectionString(WorkingFileName)) Then
                        ValidatePanelSelectSource = False
                        MsgBox("Working Excel file does not exist. Please select an Excel file.", MsgBoxStyle.Critical, APP_NAME_SHORT)
                        Exit Function
                    End If
                Case SOURCE_ACCDB
                    If (Not DataImporterDB.SetACE_OLEDB_12_0ConnectionString(WorkingFileName)) Then
                        ValidatePanelSelectSource = False
                        MsgBox("Working Access file does not exist. Please select an Excel file.", MsgBoxStyle.Critical, APP_NAME_SHORT)
                        Exit Function
                    End If
                Case SOURCE_SQLSERVER
                    If (Not DataImporterDB.SetSQLServerConnectionString(WorkingFileName)) Then
                        ValidatePanelSelectSource = False
                        MsgBox("Working SQL Server Database does not exist or cannot be accessed.", MsgBoxStyle.Critical, APP_NAME_SHORT)
                        Exit Function
                    End If
            End Select

            '   Reopen connection
            WriteLogDebug(2, "Closing connection.")
            ' Closing first replaces any connection left open by an earlier pass through this
            ' panel before opening the new one.
            DataImporterDB.CloseConnection()

            If (Not DataImporterDB.OpenConnection()) Then
                MsgBox("ERROR: Could not connect to " & SourceTypeNoun & ". ", MsgBoxStyle.Critical, APP_NAME_SHORT)
                ValidatePanelSelectSource = False
                Exit Function
            Else
                '   Write source info to log
                DataImporterDB.WriteConnectionInfoToLog()
            End If

            '   Get the tables
            If (Not DataImporterDB.GetTableNames(SourceTables, SourceType)) Then
                MsgBox("ERROR: Could not get " & TableNoun & " names. ", MsgBoxStyle.Critical, APP_NAME_SHORT)
                ValidatePanelSelectSource = False
                Exit Function
            End If

            cmbImportTable.DataSource = Nothing
            cmbImportTable.Items.Clear()
            cmbImportTable.DisplayMember = "Key"
            cmbImportTable.ValueMember = "Value"
            cmbImportTable.DataSource = New BindingSource(SourceTables, Nothing)
            ' Binding and selecting here raise cmbImportTable_SelectedIndexChanged, which loads
            ' the ID column list. That is how cmbIDColumn is filled before the import settings
            ' panel is shown.
            cmbImportTable.SelectedValue = My.Settings.DefImportTable
        End If
    End Function

    '   Purpose:	Ensures that the validity of the Import Settings panel has been met
    Public Function ValidatePanelImportTable() As Boolean
        ' Checks run in order: import table, ID column, non-empty template, integer parse, then
        ' value at least 1. The first failure shows its message and returns False. For example,
        ' "abc" fails the parse, "0" parses but fails the minimum, and "12" passes.
        ValidatePanelImportTable = True

        '   Import Table
        If (cmbImportTable.SelectedValue = "") Then
            ValidatePanelImportTable = False
            MsgBox("Please select a worksheet to import.", MsgBoxStyle.Critical, APP_NAME_SHORT)
            Exit Function

        Else
            '   ID Column
            If (cmbIDColumn.SelectedValue = "") Then
                ValidatePanelImportTable = False
                MsgBox("Please select a column to group by.", MsgBoxStyle.Critical, APP_NAME_SHORT)
                Exit Function

            Else

                '   Is the boilerplate template set?
                If (txtAuthorItBoilerplateTopic.Text = "") Then
                    ValidatePanelImportTable = False
                    MsgBox("Please enter an Author-it Topic Template.", MsgBoxStyle.Critical, APP_NAME_SHORT)
                    Exit Function

                Else
                    '   Is the boilerplate template a number?
                    Dim intBoilerPlateTopic As Integer
                    If (Not Integer.TryParse(txtAuthorItBoilerplateTopic.Text, intBoilerPlateTopic)) Then
                        ValidatePanelImportTable = False
                        MsgBox("Please enter a valid Author-it Topic object code for the boilerplate topic (that is, greater than 0).", MsgBoxStyle.Critical, APP_NAME_SHORT)
                        Exit Function
                    Else
                        If (Not Integer.TryParse(txtAuthorItBoilerplateTopic.Text, intBoilerPlateTopic)) Then
                            ValidatePanelImportTable = False
                            MsgBox("Please enter a valid Author-it Topic object code for the boilerplate topic (that is, greater than 0).", MsgBoxStyle.Critical, APP_NAME_SHORT)
                            Exit Function
                        Else
                            If (intBoilerPlateTopic < 1) Then
                                ValidatePanelImportTable = False
                                MsgBox("Please enter a valid Author-it Topic object code for the boilerplate topic (that is, greater than 0).", MsgBoxStyle.Critical, APP_NAME_SHORT)
                                Exit Function

                            Else
                                ' The mapping list is every source table except the one whose key
                                ' matches the import combo's display text, so the imported table
                                ' cannot also be chosen as the mapping table. For example, sheets
                                ' Data, Mapping and Notes with Data imported leave Mapping and
                                ' Notes.
                                Dim tblWithoutImp As New Dictionary(Of String, String)
                                cmbAuthorITMappingWorksheet.DataSource = Nothing
                                cmbAuthorITMappingWorksheet.Items.Clear()
                                For Each kvp As KeyValuePair(Of String, String) In SourceTables
                                    If kvp.Key <> cmbImportTable.Text Then
                                        tblWithoutImp.Add(kvp.Key, kvp.Value)
                                    End If
                                Next
                                cmbAuthorITMappingWorksheet.DisplayMember = "Key"
                                cmbAuthorITMappingWorksheet.ValueMember = "Value"
                                cmbAuthorITMappingWorksheet.DataSource = New BindingSource(tblWithoutImp, Nothing)
                                cmbAuthorITMappingWorksheet.SelectedValue = My.Settings.DefObjectMappingTable
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function

    '   Purpose:	Ensures that the validity of the Mapping panel has been met
    Public Function ValidatePanelMapping() As Boolean
        ' Answering No to the confirmation returns False without a message, so UpdateWizard stays
        ' on the mapping panel and the user can change the choice.
        ValidatePanelMapping = True

        '   Is the Mapping table selected?
        If (cmbAuthorITMappingWorksheet.SelectedValue = "") Then
            ValidatePanelMapping = False
            MsgBox("Please select an Author-it Object Mapping Worksheet.", MsgBoxStyle.Critical, APP_NAME_SHORT)
            Exit Function

        Else
            If (MsgBox("Import this " & SourceTypeNoun & "?", MsgBoxStyle.YesNo, APP_NAME_SHORT) = MsgBoxResult.No) Then
                ValidatePanelMapping = False
                Exit Function
            End If
        End If
    End Function

#End Region

#Region "Finish"

    '   Purpose:	Finish the progress from the wizard
    Public Sub FinishWizard()

        '   Close the connectin string
        DataImporterDB.CloseConnection()

        ' MergeImportTable and MergeMappingTable take the combo values, but MergeIDColumn takes
        ' cmbIDColumn's display text. DefIDColumn below saves its SelectedValue instead.
        MergeParams.Add("MergeSourceType", SourceType)
        MergeParams.Add("MergeSource", WorkingFileName)
        MergeParams.Add("MergeImportTable", cmbImportTable.SelectedValue)
        MergeParams.Add("MergeMappingTable", cmbAuthorITMappingWorksheet.SelectedValue)
        MergeParams.Add("MergeIDColumn", cmbIDColumn.Text)
        MergeParams.Add("MergeTemplateObject1", txtAuthorItBoilerplateTopic.Text)

        '   Save settings
        With My.Settings
            .DefBoilerplateTopicID = txtAuthorItBoilerplateTopic.Text
            .DefIDColumn = cmbIDColumn.SelectedValue
            .DefImportTable = cmbImportTable.SelectedValue
            .DefObjectMappingTable = cmbAuthorITMappingWorksheet.SelectedValue
            .DefSource = txtSource.Text
            .DefSourceType = cmbSourceType.SelectedValue
            .Save()
        End With

        ' Hide rather than Close keeps the form and MergeParams available after the caller's
        ' dialog call returns OK.
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

#End Region


#Region "Control Events"

    ''' <summary>
    ''' Each change of import table reloads the ID column choices. An empty selection just clears
    ''' cmbIDColumn and returns.
    ''' </summary>
    Private Sub cmbImportTable_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbImportTable.SelectedIndexChanged
        WriteLogDebug(2, "...in cmbImportTable_SelectedIndexChanged. Import table set to: " & cmbImportTable.SelectedValue)
        If (cmbImportTable.SelectedValue = "") Then
            WriteLogDebug(4, "No table selected. Exiting.")
            cmbIDColumn.DataSource = Nothing
            cmbIDColumn.Items.Clear()
            Exit Sub
        End If

        ImportTableColumns = New Dictionary(Of String, String)
        ' If the column lookup fails, a message is shown but the dictionary is still bound below,
        ' whatever it holds.
        If (Not DataImporterDB.GetColumnNames(cmbImportTable.SelectedValue, "ID", "", ImportTableColumns)) Then
            MsgBox("ERROR: Could not get column names.", MsgBoxStyle.Critical, APP_NAME_SHORT)
        End If

        WriteLogDebug(4, "Back in cmbTable_SelectedIndexChanged.")
        cmbIDColumn.DataSource = Nothing
        cmbIDColumn.Items.Clear()
        cmbIDColumn.DisplayMember = "Key"
        cmbIDColumn.ValueMember = "Value"
        cmbIDColumn.DataSource = New BindingSource(ImportTableColumns, Nothing)
        cmbIDColumn.SelectedValue = My.Settings.DefIDColumn
        WriteLogDebug(4, "End of cmbTable_SelectedIndexChanged.")
    End Sub

    ''' <summary>
    ''' Scans the items from index 0 and returns the index of the first one equal to DefaultValue,
    ''' or -1 when none matches or the combo is empty.
    ''' </summary>
    Function GetDefaultItemIndex(ByRef ComboBox As ComboBox, ByVal DefaultValue As String) As Integer

        Dim i As Integer
        GetDefaultItemIndex = -1

        WriteLogDebug(4, "Total Count: " & ComboBox.Items.Count)
        For i = 0 To ComboBox.Items.Count - 1

            WriteLogDebug(4, " .... " & i)
            WriteLogDebug(4, "Found Deafult. Default Value: " & DefaultValue & " =  This value: " & (ComboBox.ValueMember(i)))
            If ComboBox.Items(i) = DefaultValue Then
                WriteLogDebug(4, "Found Deafult. Default Value: " & DefaultValue & " =  This value: " & ComboBox.Items(i))
                GetDefaultItemIndex = i
                Exit For
            End If
        Next

    End Function


    Private Sub cmbSourceType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSourceType.SelectedIndexChanged
        ' This handler also fires when the combo is bound or set in code. That is why
        ' frmDataImporter_Load restores txtSource last.
        txtSource.Text = ""
    End Sub

    Private Sub lnkHelp_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkHelp.LinkClicked
        Help.LaunchHelp(CommonSysVars.HELP_URL & "plugin_data_importer.htm", "")
    End Sub

    ''' <summary>
    ''' Blanks all six saved defaults at once. The controls on the open form keep their values; only
    ''' the next Load sees the cleared settings.
    ''' </summary>
    Private Sub btnClearDefaults_Click(sender As Object, e As EventArgs) Handles btnClearDefaults.Click
        With My.Settings
            .DefBoilerplateTopicID = ""
            .DefIDColumn = ""
            .DefImportTable = ""
            .DefObjectMappingTable = ""
            .DefSource = ""
            .DefSourceType = ""
            .Save()
        End With
    End Sub

    Private Sub txtImportSettingsInfo_TextChanged(sender As Object, e As EventArgs) Handles txtImportSettingsInfo.TextChanged

    End Sub

    Private Sub lnkMoreInfo_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkMoreInfo.LinkClicked
        Help.LaunchHelp(CommonSysVars.HELP_URL & "664.htm", "")
    End Sub

#End Region

End Class
