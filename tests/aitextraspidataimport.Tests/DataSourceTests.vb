''' <summary>The data source layer on a workbook and on a database, through the ODBC stand-in.</summary>
Public Class DataSourceTests

    ''' <summary>
    ''' Runs the workbook path end to end on one open connection: set the connection string, open,
    ''' then list, read, resolve and map, with the connection closed in Finally.
    ''' </summary>
    <Fact>
    Public Sub WorkbookListsSheetsColumnsAndIdsAndKeepsTheMapping()
        Dim folder As String = NewFolder()
        Dim workbook As String = MakePartsWorkbook(folder)
        MakeTable(workbook, "Notes", {"Text"})
        ' A text ID column that the driver reports as VARCHAR, holding an ID that looks like a number.
        Using connection As New Data.Odbc.OdbcConnection("Driver={Microsoft Excel Driver (*.xls, *.xlsx, *.xlsm, *.xlsb)};DBQ=" & workbook)
            connection.Open()
            Run(connection, "CREATE TABLE [Codes$] ([ID] VARCHAR(255), [Name] VARCHAR(255))")
            Run(connection, "INSERT INTO [Codes$] VALUES (?, ?)", "007", "Pump")
        End Using

        ' A path to a file that does not exist gives False, and the next call, with the real
        ' workbook, must still succeed.
        Assert.False(DataImporterDB.SetExcelConnectionString(IO.Path.Combine(folder, "missing.xlsx")))
        Assert.True(DataImporterDB.SetExcelConnectionString(workbook))
        Assert.True(DataImporterDB.OpenConnection())
        Try
            Dim sheets As New Dictionary(Of String, String)
            Assert.True(DataImporterDB.GetTableNames(sheets, frmDataImporter.SOURCE_EXCEL))
            ' Keys are the sheet names without the trailing $, sorted so that the driver's listing
            ' order does not matter; each value is the $ form that later calls pass as the table
            ' name.
            Assert.Equal({"Codes", "Mapping", "Parts"}, sheets.Keys.OrderBy(Function(k) k))
            Assert.Equal("Parts$", sheets("Parts"))

            Dim columns As New Dictionary(Of String, String)
            Dim idColumn As String = ""
            ' Asked for ID, GetColumnNames puts the matched column name in idColumn; Keys is
            ' compared unsorted, so the sheet's column order must be kept.
            Assert.True(DataImporterDB.GetColumnNames("Parts$", "ID", idColumn, columns))
            Assert.Equal({"ID", "Name", "Maker", "PartNo", "Note"}, columns.Keys)
            Assert.Equal("ID", idColumn)

            Dim ids As New Dictionary(Of String, String)
            Assert.True(DataImporterDB.GetIDs("Parts$", "ID", ids))
            Assert.Equal({"P1", "P2"}, ids.Keys)

            Dim description As String = ""
            ' The row whose ID is the text 007 supplies Name = Pump, so the template [[Name]] part
            ' resolves to Pump part.
            Assert.True(DataImporterDB.ResolveTemplateHeadings(Nothing, "Codes$", "ID", "007", New Dictionary(Of String, String) From {{"Name", "Name"}}, "[[Name]] part", description))
            Assert.Equal("Pump part", description)

            ' -1 means P1 has no mapping yet; the third UpdateMapping must replace P1's 101 with
            ' 103 and leave P2 at 102.
            Assert.Equal(-1, DataImporterDB.GetAuthorITID("Mapping$", "P1"))
            Assert.True(DataImporterDB.UpdateMapping("Mapping$", "P1", 101))
            Assert.True(DataImporterDB.UpdateMapping("Mapping$", "P2", 102))
            Assert.True(DataImporterDB.UpdateMapping("Mapping$", "P1", 103))
            Assert.Equal(103, DataImporterDB.GetAuthorITID("Mapping$", "P1"))
            Assert.Equal(102, DataImporterDB.GetAuthorITID("Mapping$", "P2"))
        Finally
            ' DataImporterDB is called through its name, so its connection outlives the test;
            ' Finally closes it even after a failed assertion.
            DataImporterDB.CloseConnection()
        End Try
    End Sub

    <Fact>
    Public Sub DatabaseListsEveryTableUnderItsOwnName()
        Dim folder As String = NewFolder()
        Dim database As String = IO.Path.Combine(folder, "parts.accdb")
        MakeTable(database, "Parts", {"PartID", "Name"}, {"7", "Pump"})
        MakeTable(database, "Mapping", {"InternalID", "AuthorITID"})

        Assert.False(DataImporterDB.SetACE_OLEDB_12_0ConnectionString(IO.Path.Combine(folder, "missing.accdb")))
        Assert.True(DataImporterDB.SetACE_OLEDB_12_0ConnectionString(database))
        Assert.True(DataImporterDB.OpenConnection())
        Try
            Dim tables As New Dictionary(Of String, String)
            Assert.True(DataImporterDB.GetTableNames(tables, frmDataImporter.SOURCE_ACCDB))
            ' A database table keeps its own name as both key and value, with no $.
            Assert.Equal({"Mapping", "Parts"}, tables.Keys.OrderBy(Function(k) k))
            Assert.Equal("Parts", tables("Parts"))

            Dim columns As New Dictionary(Of String, String)
            Dim idColumn As String = ""
            ' Asked for ID, the table's PartID column is taken as the ID column.
            Assert.True(DataImporterDB.GetColumnNames("Parts", "ID", idColumn, columns))
            Assert.Equal("PartID", idColumn)
        Finally
            DataImporterDB.CloseConnection()
        End Try
    End Sub

End Class
