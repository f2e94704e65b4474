' Keeps one module-wide ODBC connection through which the importer reads its source tables and a
' mapping table from source IDs to AuthorIT object IDs. A caller sets ConnectionString with one of
' the Set...ConnectionString functions, then calls OpenConnection; each query function starts with
' IsConnected, which also reopens the connection once QueryCount reaches MaxQueriesBeforeReopen.
' Schema lookups list tables, columns and column types, and the type code decides how
' SQLEscapeFieldValue writes a merge ID into a query. The resolve functions read one merge ID's
' rows and fill [[Field]] placeholders, and UpdateMapping and GetAuthorITID write and read mapping
' rows keyed by InternalID.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Odbc

Module DataImporterDB

    ''' <summary>
    ''' Filled by a Set...ConnectionString function and read by OpenConnection each time it builds a
    ''' connection, including the automatic reopen inside IsConnected.
    ''' </summary>
    Private ConnectionString As String
    ''' <summary>
    ''' The one shared connection. It stays Nothing until OpenConnection first runs, and each
    ''' OpenConnection replaces it with a new object.
    ''' </summary>
    Private DBConnection As OdbcConnection
    ''' <summary>
    ''' Reassigned for every statement, so it only ever holds the most recent command.
    ''' </summary>
    Private DBCommand As OdbcCommand
    ''' <summary>
    ''' Counts statements run since the last successful Open. Only counted statements matter here;
    ''' the schema reads in GetTableNames, GetColumnNames and GetFieldDataType are not counted.
    ''' </summary>
    Private QueryCount As Integer

    ''' <summary>
    ''' With 400, the IsConnected call that comes after the 400th counted statement closes and
    ''' reopens the connection before the caller runs its next one.
    ''' </summary>
    Const MaxQueriesBeforeReopen As Integer = 400

#Region "Connection Handling"
    ''' <summary>
    ''' Returns False and leaves any earlier ConnectionString in place when the file is missing, so
    ''' a later OpenConnection would reuse the old source.
    ''' </summary>
    Public Function SetExcelConnectionString(ByVal ExcelFileName As String) As Boolean
        Dim IsOK As Boolean = True

        If My.Computer.FileSystem.FileExists(ExcelFileName) = False Then
            IsOK = False

            Logs.WriteLogDebug(1, "ERROR: Excel file does not exist.")
        Else
            ' HDR=YES makes the first sheet row supply the column names that GetColumnNames
            ' reports. ReadOnly=0 opens the workbook for writing, which the INSERT and UPDATE
            ' statements in UpdateMapping need when they run against it.
            ConnectionString = "Driver={Microsoft Excel Driver (*.xls, *.xlsx, *.xlsm, *.xlsb)};DBQ=" & ExcelFileName & ";Extended Properties=""HDR=YES"";ReadOnly=0;MAXSCANROWS=0;"
            Logs.WriteLogDebug(3, "Connection String: " & ConnectionString)
        End If

        Return IsOK
    End Function

    ''' <summary>
    ''' Same contract as the Excel variant: it returns False and keeps the previous string when the
    ''' file does not exist. On success it does not log the string.
    ''' </summary>
    Public Function SetACE_OLEDB_12_0ConnectionString(ByVal FileName As String) As Boolean
        Dim IsOK As Boolean = True

        If My.Computer.FileSystem.FileExists(FileName) = False Then
            IsOK = False

            Logs.WriteLogDebug(1, "ERROR: Access file does not exist.")
        Else
            ConnectionString = "Driver={Microsoft Access Driver (*.mdb, *.accdb)};Dbq=" & FileName & ";Uid=Admin;Pwd=;"
        End If

        Return IsOK
    End Function

    ''' <summary>
    ''' Always returns True. The string it builds is fixed, uses Windows authentication through
    ''' Trusted_Connection, and turns on multiple active result sets.
    ''' </summary>
    Public Function SetSQLServerConnectionString(ByVal FileName As String) As Boolean
        Logs.WriteLogDebug(1, "INSIDE SetSQLServer...")

        Dim IsOK As Boolean = True

        ConnectionString = "Driver={SQL Server Native Client 10.0};" & _
                    "Server=dbhost.example\SQLEXPRESS;" & _
                    "Database=parts_list;" & _
                    "Trusted_Connection=yes;" & _
                    "MARS_Connection=yes"
        Logs.WriteLogDebug(3, "SQL Connection String: " & ConnectionString)

        Return IsOK
    End Function

    ''' <summary>
    ''' Call only after OpenConnection has succeeded, because the connection's ServerVersion can
    ''' only be read while the connection is open.
    ''' </summary>
    Public Sub WriteConnectionInfoToLog()
        'This sub writes out the current ODBC connections to the log file
        Logs.WriteLogDebug(2, "Driver: " & DBConnection.Driver)
        Logs.WriteLogDebug(2, "Server Version: " & DBConnection.ServerVersion)
        Logs.WriteLogDebug(2, "Connection String: " & DBConnection.ConnectionString)
    End Sub

    'Connect to data source using the ConnectionString
    Public Function OpenConnection() As Boolean
        Dim IsOK As Boolean = True

        Try
            ' A new object is created on every call. If Open then throws, DBConnection already
            ' refers to this closed object, so IsConnected reports not connected rather than
            ' reusing the old connection.
            DBConnection = New OdbcConnection(ConnectionString)
            Logs.WriteLogDebug(3, "Opening connection.")
            DBConnection.Open()
            Logs.WriteLogDebug(3, "Opened.")
            ' The count is reset only after a successful Open. A failed reopen therefore leaves it
            ' at or above the limit, and the next IsConnected call tries to reopen again.
            QueryCount = 0
        Catch ex As Exception
            Logs.WriteLogDebug(1, "ERROR: Could not connect to data source: " & ex.Message)
            Logs.WriteLogDebug(2, "Connection String: " & ConnectionString)
            IsOK = False
        End Try

        Return IsOK
    End Function

    ''' <summary>
    ''' Always returns True. DBConnection is not set back to Nothing, so a later IsConnected decides
    ''' by the disposed object's Closed state.
    ''' </summary>
    Public Function CloseConnection() As Boolean
        Dim IsOK As Boolean = True

        If DBConnection IsNot Nothing Then
            DBConnection.Close()
            DBConnection.Dispose()
        End If

        Return IsOK
    End Function

    ''' <summary>
    ''' Every query function calls this first, so this is where the periodic reopen happens. It must
    ''' run only after OpenConnection has been called at least once, because the log line reads
    ''' DBConnection.State before any Nothing test.
    ''' </summary>
    Public Function IsConnected() As Boolean
        Dim IsOK As Boolean = True

        Logs.WriteLogDebug(3, "Connection State: " & DBConnection.State.ToString)

        'Reopen the connection after a number of queries so that connections can remain usable
        If QueryCount >= MaxQueriesBeforeReopen Then
            Logs.WriteLogDebug(2, "INFORMATION: Number of queries (" & QueryCount & ") exceeds max number of queries (" & MaxQueriesBeforeReopen & "). Resetting connection.")

            CloseConnection()
            OpenConnection()
        End If

        ' Any state other than Closed, such as Open or Connecting, counts as connected.
        If DBConnection Is Nothing Then
            IsOK = False
        ElseIf ConnectionState.Closed = DBConnection.State Then
            IsOK = False
        Else
            IsOK = True
        End If

        Return IsOK
    End Function
#End Region

#Region "Get Tables and Column Names"
    ''' <summary>
    ''' Fills TableNames with friendly name to raw schema TABLE_NAME. For SourceType "EXCEL", quotes
    ''' are stripped and only names ending in $ are kept, with the $ dropped from the key. For
    ''' example, the schema name 'Parts List$' gives the key Parts List and keeps 'Parts List$' as
    ''' the value. For any other SourceType, every schema row is accepted under its unquoted name.
    ''' </summary>
    Public Function GetTableNames(ByRef TableNames As Dictionary(Of String, String), ByVal SourceType As String) As Boolean
        Dim IsOK As Boolean = True

        If IsConnected() = False Then
            Logs.WriteLogDebug(1, "ERROR: Not connected to data source.")

            IsOK = False
        Else
            Try
                'Get the schema and use it for a tables list.
                Dim tables As DataTable = DBConnection.GetSchema("Tables")
                Dim CleanTableName As String
                Dim FriendlyTableName As String
                Dim GoodTableName As Boolean

                Logs.WriteLogDebug(2, "Loading tables...")
                ' The dictionary is cleared only after GetSchema has succeeded, so a schema
                ' failure returns False with the earlier contents left in place.
                TableNames.Clear()

                For Each dr As DataRow In tables.Rows
                    GoodTableName = True
                    CleanTableName = Replace(dr("TABLE_NAME"), "'", "")

                    If SourceType = "EXCEL" Then
                        ' Mid with only a start of Len(s) returns the last character.
                        If Mid(CleanTableName, Len(CleanTableName)) = "$" Then
                            GoodTableName = True
                        Else
                            GoodTableName = False
                            Logs.WriteLogDebug(2, "Not adding table - does not end in $: " & CleanTableName)
                        End If

                        ' The key is computed even for rejected names, but only rows with
                        ' GoodTableName set are added.
                        FriendlyTableName = Mid(CleanTableName, 1, Len(CleanTableName) - 1)

                    Else
                        FriendlyTableName = Mid(CleanTableName, 1, Len(CleanTableName))
                    End If

                    Logs.WriteLogDebug(3, "        Table Name: " & dr("TABLE_NAME"))
                    Logs.WriteLogDebug(3, "        Clean Table Name: " & CleanTableName)
                    Logs.WriteLogDebug(3, "        Friendly Table Name: " & FriendlyTableName)

                    ' The first spelling wins. For example, 'Sheet1$' and Sheet1$ both give the
                    ' key Sheet1, so only the first one the schema lists is kept.
                    If TableNames.ContainsKey(FriendlyTableName) Then
                        Logs.WriteLogDebug(3, "    Table has already been added: " & dr("TABLE_NAME"))
                    Else
                        If GoodTableName Then
                            Logs.WriteLogDebug(3, "    Adding table: " & dr("TABLE_NAME"))
                            TableNames.Add(FriendlyTableName, dr("TABLE_NAME"))
                        End If
                    End If
                Next

            Catch ex As Exception
                Logs.WriteLogDebug(1, "ERROR: Could not get tables names: " & ex.Message)

                IsOK = False
            End Try
        End If

        Return IsOK
    End Function

    Public Function GetColumnNames(ByRef TableName As String, ByRef MatchColumn As String, ByRef DefaultColumn As String, ByRef ColumnNames As Dictionary(Of String, String)) As Boolean
        Logs.WriteLogDebug(4, "Inside GetColumnNames for table: " & TableName)
        ' ColumnNames is cleared before the connection check, so on any failure it comes back
        ' empty or partly filled. TableName must match the schema's TABLE_NAME as stored, which
        ' for Excel is the value from GetTableNames, not its key.
        Dim IsOK As Boolean = True

        'Clear the collection before starting
        ColumnNames.Clear()

        If IsConnected() = False Then
            Logs.WriteLogDebug(1, "ERROR: Not connected to data source.")

            IsOK = False
        Else
            Logs.WriteLogDebug(2, "Loading columns for table: " & TableName)

            Try
                'Get the Columns schema using a DataTable.
                Dim Columns As DataTable = DBConnection.GetSchema("Columns")

                ' A blank name leaves through Exit Try with IsOK still True, so the caller gets
                ' True with an empty ColumnNames.
                If TableName = "" Then
                    Logs.WriteLogDebug(2, "Table name is blank. Exiting function.")
                    Exit Try
                End If
                ' The Columns schema covers every table, so the whole list is scanned for each
                ' call. A column name listed twice makes Add throw, and the catch returns False
                ' with a partial dictionary.
                For Each dr As DataRow In Columns.Rows
                    If dr("TABLE_NAME") = TableName Then
                        Logs.WriteLogDebug(3, "     Adding Column: " & dr("COLUMN_NAME"))
                        ColumnNames.Add(dr("COLUMN_NAME"), dr("COLUMN_NAME"))

                        ' DefaultColumn is only set when it is blank on entry, and then to the
                        ' first column whose upper-cased name contains MatchColumn. MatchColumn
                        ' therefore has to be given in upper case. For example, "ID" matches
                        ' PartId because it becomes PARTID. An empty MatchColumn makes InStr
                        ' return 1, so the first column is chosen.
                        If DefaultColumn = "" And InStr(UCase(dr("COLUMN_NAME")), MatchColumn) Then
                            DefaultColumn = dr("COLUMN_NAME")
                        End If
                    End If
                Next
            Catch ex As Exception
                Logs.WriteLogDebug(1, "ERROR: Could not get column names for table " & TableName & ": " & ex.Message)

                IsOK = False
            End Try
        End If

        Return IsOK
    End Function

    ''' <summary>
    ''' DataType keeps its incoming value when no schema row matches, and the function still returns
    ''' True. If several rows match, the last one scanned wins.
    ''' </summary>
    Public Function GetFieldDataType(ByRef TableName As String, ByRef FieldName As String, ByRef DataType As Integer) As Boolean
        Dim IsOK As Boolean = True

        Logs.WriteLogDebug(4, "Inside GetFieldDataType for table: " & TableName & " field " & FieldName)

        If IsConnected() = False Then
            Logs.WriteLogDebug(1, "ERROR: Not connected to data source.")

            IsOK = False
        Else
            Logs.WriteLogDebug(2, "Getting data type for Table " & TableName & " and field " & FieldName)

            Try
                'Get the Columns schema using a DataTable.
                Dim Columns As DataTable = DBConnection.GetSchema("Columns")

                If TableName = "" Then
                    Logs.WriteLogDebug(2, "Table name is blank. Exiting function.")
                    Exit Try
                End If
                For Each dr As DataRow In Columns.Rows
                    If dr("TABLE_NAME") = TableName And dr("COLUMN_NAME") = FieldName Then
                        Logs.WriteLogDebug(3, "     Column: " & dr("COLUMN_NAME") & " Date Type: " & dr("DATA_TYPE"))
                        ' This is the schema's DATA_TYPE code, which SQLEscapeFieldValue uses to
                        ' choose between quoting and a numeric literal.
                        DataType = dr("DATA_TYPE")
                    End If
                Next
            Catch ex As Exception
                Logs.WriteLogDebug(1, "ERROR: Could not get data type for table " & TableName & " and Field Name " & FieldName & ": " & ex.Message)

                IsOK = False
            End Try
        End If

        Return IsOK
    End Function

#End Region

#Region "Get IDs"
    ''' <summary>
    ''' GROUP BY returns each distinct ID value once. Both the key and the value are the value's
    ''' text form.
    ''' </summary>
    Public Function GetIDs(ByRef TableName As String, ByRef IDColumnName As String, ByRef IDs As Dictionary(Of String, String)) As Boolean
        Dim IsOK As Boolean = True

        If IsConnected() = False Then
            Logs.WriteLogDebug(1, "ERROR: Not connected to data source.")

            IsOK = False
        Else
            Try
                'Build the query to get the IDs
                Dim sql As String = "SELECT [" & IDColumnName & "] from [" & TableName & "] GROUP BY [" & IDColumnName & "]"

                Logs.WriteLogDebug(4, "Query Count: " & QueryCount)
                ' Table and column names are wrapped in square brackets, so names with spaces such
                ' as Part No work.
                DBCommand = New OdbcCommand(sql, DBConnection)
                Using dr As OdbcDataReader = DBCommand.ExecuteReader(CommandBehavior.Default)
                    ' Counted only after ExecuteReader returns. IDs is cleared only after that, so
                    ' a failed query leaves the previous IDs untouched.
                    QueryCount += 1

                    IDs.Clear()
                    Logs.WriteLogDebug(3, "Getting IDs:")

                    While dr.Read()
                        Logs.WriteLogDebug(3, dr.GetValue(0).ToString)

                        'Make sure the ID is not blank
                        If Trim(dr.GetValue(0).ToString) <> "" Then
                            ' The Trim is used only for the blank test, so the stored ID keeps its
                            ' surrounding spaces; for example, " 42" is stored as " 42".
                            IDs.Add(dr.GetValue(0).ToString, dr.GetValue(0).ToString)
                        Else
                            Logs.WriteLogDebug(2, IDColumnName & " field has no value. Not adding to list of IDs to process.")
                        End If
                    End While
                End Using
            Catch ex As Exception
                Logs.WriteLogDebug(1, "ERROR: Could not get ID values for table " & TableName & " and column " & IDColumnName & ": " & ex.Message)

                IsOK = False
            End Try
        End If

        Return IsOK
    End Function

#End Region

#Region "Resolve Topic Headings"
    ''' <summary>
    ''' Reads the row for ID and replaces each [[Field]] in TemplateDescription, where FieldNames
    ''' keys serve both as column names and as placeholder names. For example, "[[Name]] - [[Code]]"
    ''' with Name Bolt and Code NULL becomes "Bolt - ". TopicDescription is blanked first, so a
    ''' failure before the query leaves it empty.
    ''' </summary>
    Public Function ResolveTemplateHeadings(ByRef objectService As AuthorIT.API.Services.ObjectCommon, ByRef TableName As String, ByRef MergeIDColumnName As String, ByRef ID As String, ByRef FieldNames As Dictionary(Of String, String), ByVal TemplateDescription As String, ByRef TopicDescription As String) As Boolean
        Dim IsOK As Boolean = True

        'Build a query to resolve the template description and assign it to the new topic

        TopicDescription = ""

        If IsConnected() = False Then
            Logs.WriteLogDebug(1, "ERROR: Not connected to data source.")

            IsOK = False
        Else
            Try
                ' SQLEscapeFieldValue quotes or leaves numeric the ID according to the merge
                ' column's type, so the comparison matches that column's kind.
                Dim sql As String = "SELECT " & SQLFieldString(FieldNames) & " FROM [" & TableName & "] WHERE [" & _
                        MergeIDColumnName & "] = " & SQLEscapeFieldValue(TableName, MergeIDColumnName, ID)

                Logs.WriteLogDebug(3, "SQL: " & sql)
                Logs.WriteLogDebug(4, "Query Count: " & QueryCount)
                DBCommand = New OdbcCommand(sql, DBConnection)
                Using dr As OdbcDataReader = DBCommand.ExecuteReader(CommandBehavior.Default)
                    QueryCount += 1
                    Dim CurrentField As String
                    Dim CurrentFieldValue As String

                    'Initialize the TopicDescription with the template description
                    TopicDescription = TemplateDescription

                    ' Only the first returned row is used. If no row matches, reading a field
                    ' below throws, and the function returns False with TopicDescription still
                    ' holding the unresolved template.
                    dr.Read()
                    'For each field name - replace the the corresponding data field name in TopicDescription with the data value from the data
                    For Each CurrentField In FieldNames.Keys
                        If IsDBNull(dr(CurrentField)) Then
                            CurrentFieldValue = ""
                        Else
                            ' Values go in as they are, without the XML escaping that
                            ' ResolveTemplateText applies.
                            CurrentFieldValue = dr(CurrentField)
                        End If

                        TopicDescription = Replace(TopicDescription, "[[" & CurrentField & "]]", CurrentFieldValue)
                    Next
                    Logs.WriteLogDebug(3, "Resolved description: " & TopicDescription)
                End Using

            Catch ex As Exception
                Logs.WriteLogDebug(1, "ERROR: Could not resolve headings for ID: " & ID & ": " & ex.Message)

                IsOK = False
            End Try
        End If

        Return IsOK
    End Function

#End Region

#Region "Resolve Template Text and Fragments"
    Public Function ResolveTemplateText( _
            ByRef objectService As AuthorIT.API.Services.ObjectCommon, _
            ByRef hyperlinkService As AuthorIT.API.Services.Hyperlink, _
            ByRef CharStyles As Dictionary(Of Integer, String), _
            ByRef TableName As String, _
            ByRef MergeIDColumnName As String, _
            ByRef ID As String, _
            ByRef FieldNames As Dictionary(Of String, String), _
            ByRef TemplateFragments As Dictionary(Of Integer, TextFragment), _
            ByRef MergeMappingTable As String, _
            ByRef TopicText As String, _
            ByRef CurrentFolderID As Integer, _
            ByRef IsTrial As Boolean, _
            ByRef DefaultParaStyleID As Integer) As Boolean
        ' Builds one topic body for ID from the template fragments. The pipeline is: query the
        ' rows, resolve fragments per row, join them, remove empty tables, run the DataImporter
        ' passes, add the optional trial note, and wrap the result in a Text element.
        Dim IsOK As Boolean = True

        'Build a query using FieldNames that will give a single row from which all of the text field values are queried
        'resolve all [[fields]] in the TemplateFragments and build the text

        TopicText = ""

        Dim xmlDoc As New Xml.XmlDocument()
        Dim xmlNsMan As New Xml.XmlNamespaceManager(xmlDoc.NameTable)

        xmlDoc.PreserveWhitespace = True

        If IsConnected() = False Then
            Logs.WriteLogDebug(1, "ERROR: Not connected to data source.")

            IsOK = False
        Else
            'Create a dictionary of non-resolved fragments for each sequence number
            Dim ResolvedFragments As New Dictionary(Of Integer, String)
            Dim SeqNumber As Integer

            ' Every fragment gets a slot, so a fragment that never resolves still contributes an
            ' empty string. The join later follows the order in which the keys are enumerated, not
            ' a numeric sort.
            For Each SeqNumber In TemplateFragments.Keys
                ResolvedFragments.Add(SeqNumber, "")
            Next

            Try
                'Get the record of data
                Dim sql As String = "SELECT " & SQLFieldString(FieldNames) & " FROM [" & TableName & "] WHERE [" & _
                        MergeIDColumnName & "] = " & SQLEscapeFieldValue(TableName, MergeIDColumnName, ID)

                Logs.WriteLogDebug(3, "SQL: " & sql)
                Logs.WriteLogDebug(4, "Query Count: " & QueryCount)
                DBCommand = New OdbcCommand(sql, DBConnection)
                ' Unlike the headings query, all matching rows are used here.
                Dim dr As OdbcDataReader = DBCommand.ExecuteReader(CommandBehavior.Default)
                QueryCount += 1

                Dim CurrentField As String
                Dim CurrentFieldValue As String
                Dim ResolvedFragment As String
                Dim FirstRecord As Boolean

                ' A Single fragment is resolved only from the first row; a Repeat fragment is
                ' resolved for every row and appended. For example, with 3 rows, Single fragment 1
                ' is filled once and Repeat fragment 2 appears three times in a row. Any other
                ' FragmentType, and every fragment when no row matches, stays empty.
                FirstRecord = True
                'Loop through all data records build a resolved topicText of all of the records
                While dr.Read()
                    'For each fragment - replace the placeholders for the data value with the current record data value
                    For Each SeqNumber In TemplateFragments.Keys
                        'Only replace the data if this a repeating fragment or if this is the first record of data fragment
                        If TemplateFragments(SeqNumber).FragmentType = "Repeat" Or (TemplateFragments(SeqNumber).FragmentType = "Single" And FirstRecord) Then
                            'Init the Resolved fragment with the current Template fragment
                            ResolvedFragment = TemplateFragments(SeqNumber).Text

                            'For each field name - replace the the corresponding data field name in ResolvedFragment with the data value from the data
                            For Each CurrentField In FieldNames.Keys
                                Logs.WriteLogDebug(9, "Field: " & CurrentField & "; Field Value: " & dr(CurrentField))

                                If IsDBNull(dr(CurrentField)) Then
                                    CurrentFieldValue = ""
                                Else
                                    ' SecurityElement.Escape turns <, >, &, " and ' into entities,
                                    ' so a value cannot break the XML that is parsed below. For
                                    ' example, A & B becomes A &amp; B.
                                    CurrentFieldValue = System.Security.SecurityElement.Escape(dr(CurrentField))
                                End If

                                ' The length is measured after escaping, and each & grows from 1
                                ' to 5 characters. A 247-character value containing two &
                                ' therefore reaches 255 and is logged, while a truncated
                                ' 255-character value with one & becomes 259 and is not.
                                If Len(CurrentFieldValue) = 255 Then
                                    Logs.WriteLogDebug(1, "ERROR: Field text is exactly 255 characters long - it may have been truncated (or is could be a coindicence. See " & CommonSysVars.HELP_URL & "748.htm: " & CurrentFieldValue)
                                End If

                                ' Placeholders that match no field name, such as the [[Embed:...]]
                                ' and [[Ref:...]] markers handled later, are left in place for the
                                ' later passes.
                                ResolvedFragment = Replace(ResolvedFragment, "[[" & CurrentField & "]]", CurrentFieldValue)
                            Next
                            Logs.WriteLogDebug(3, "Resolved text fragment: " & ResolvedFragment)


                            'If flag is set where TemplateFragments finds an empty paragraph, it will be removed here
                            If TemplateFragments(SeqNumber).DeleteIfResolvedToBlank Then
                                'test to see if any blank paragraphs that are flagged for removal actually are in this text
                                Logs.WriteLogDebug(3, "Testing to see if blank paragraphs should be deleted...")

                                ' A single Text root lets a fragment made of several sibling
                                ' elements load as one document. LoadXml throws on text that is
                                ' not well-formed, and that ends the whole function with False.
                                Dim XMLToTest As String = "<Text>" & ResolvedFragment & "</Text>"

                                xmlDoc.LoadXml(XMLToTest)

                                ' From the document node, Text//p selects p elements at any depth
                                ' under the Text root, including those inside table cells.
                                Dim FindXMLNodeString As String = "Text//p"
                                Logs.WriteLogDebug(2, "XML Find String: " & FindXMLNodeString)
                                Dim XMLelemList As Xml.XmlNodeList
                                XMLelemList = xmlDoc.SelectNodes(FindXMLNodeString)

                                Logs.WriteLogDebug(3, "XML: " & ResolvedFragment)
                                Logs.WriteLogDebug(3, "InnerText: " & xmlDoc.InnerText)

                                Dim xmlnode As Xml.XmlNode

                                ' The list is copied first, because SelectNodes reads it
                                ' lazily and a removal would skip the nodes after it.
                                For Each xmlnode In XMLelemList.Cast(Of Xml.XmlNode)().ToList()
                                    ' InnerText must be exactly empty. With PreserveWhitespace
                                    ' set, a paragraph holding only a space keeps that text and is
                                    ' not removed; for example, <p></p> is removed but <p> </p>
                                    ' stays.
                                    If xmlnode.InnerText = "" And TemplateFragments(SeqNumber).DeleteIfResolvedToBlank Then
                                        Logs.WriteLogDebug(3, "Fragment resolved to empty text. Not including in output: " & xmlnode.OuterXml)
                                        Logs.WriteLogDebug(5, "Parent node: " & xmlnode.ParentNode.Name)

                                        If xmlnode.ParentNode.Name = "td" Then
                                            'If the table cell consists only of this empty paragraph, keep it so that the table is not removed
                                            Logs.WriteLogDebug(5, "Table cell number of paras: " & xmlnode.ParentNode.ChildNodes.Count)
                                            ' ChildNodes also counts whitespace nodes kept by
                                            ' PreserveWhitespace. <td><p/></td> keeps its only
                                            ' paragraph, while <td><p>x</p><p/></td> and <td>
                                            ' <p/></td> both lose the empty one.
                                            If xmlnode.ParentNode.ChildNodes.Count > 1 Then
                                                Logs.WriteLogDebug(5, "Deleting para: " & xmlnode.ParentNode.ChildNodes.Count)
                                                xmlnode.ParentNode.RemoveChild(xmlnode)
                                            End If
                                        Else
                                            xmlnode.ParentNode.RemoveChild(xmlnode)
                                        End If

                                    End If
                                Next


                                ' The Text wrapper is the first child because the string starts
                                ' with it, so InnerXml gives the cleaned fragment without the
                                ' wrapper.
                                ResolvedFragment = xmlDoc.FirstChild.InnerXml
                                Logs.WriteLogDebug(3, "After removing empty paras: " & ResolvedFragment)


                            End If

                            'Now concatenate the resolved fragment with the final resovled text fragment
                            ResolvedFragments(SeqNumber) = ResolvedFragments(SeqNumber) & ResolvedFragment
                            ' Clears the document after every resolved fragment, whether or not it
                            ' was tested.
                            xmlDoc.RemoveAll()
                        End If
                    Next

                    ' Set only after all fragments have seen the first row, so each Single
                    ' fragment is filled from that same row.
                    FirstRecord = False
                End While

                dr.Close()
                dr = Nothing

                'Appending the resolved fragmets to the final topic text
                Logs.WriteLogDebug(3, "Building topic text from fragments...")


                ' Repeat output follows its Single fragment only if its key comes later in the
                ' enumeration.
                For Each SeqNumber In ResolvedFragments.Keys
                    TopicText += ResolvedFragments(SeqNumber)
                Next

                'Test for blank tables and remove them if found
                '**************************************************************************************
                Logs.WriteLogDebug(2, "Testing to see if empty tables should be deleted...")

                ' A second parse over the whole joined text finds tables that no single fragment
                ' could see as empty, such as a table spread across several fragments.
                Dim XMLToTestTables As String = "<Text>" & TopicText & "</Text>"

                xmlDoc.LoadXml(XMLToTestTables)

                Dim FindXMLNodeStringTables As String = "Text//table"
                Logs.WriteLogDebug(3, "XML Find String: " & FindXMLNodeStringTables)
                Dim XMLelemListTables As Xml.XmlNodeList
                XMLelemListTables = xmlDoc.SelectNodes(FindXMLNodeStringTables)

                Logs.WriteLogDebug(3, "XML: " & XMLToTestTables)
                Logs.WriteLogDebug(3, "InnerText: " & xmlDoc.InnerText)

                Dim xmlnodeTable As Xml.XmlNode

                ' Copied first, as for the paragraphs above.
                For Each xmlnodeTable In XMLelemListTables.Cast(Of Xml.XmlNode)().ToList()
                    ' Cells that kept a lone empty paragraph contribute no text, so a table made
                    ' only of such cells is dropped. Cells holding whitespace give non-empty
                    ' InnerText and keep their table.
                    If xmlnodeTable.InnerText = "" Then
                        Logs.WriteLogDebug(2, "Empty table Not including in output: " & xmlnodeTable.OuterXml)

                        xmlnodeTable.ParentNode.RemoveChild(xmlnodeTable)
                    End If
                Next

                'Now set the topictext to the blank table removals
                TopicText = xmlDoc.FirstChild.InnerXml
                '**************************************************************************************

                'Now, expand all embedded topics
                Logs.WriteLogDebug(2, "Resolving embedded topics... [[Embed:nnn]]")
                ' These passes run after the empty-paragraph and empty-table removal, so text they
                ' insert is never checked for emptiness.
                TopicText = DataImporter.ResolveEmbeddedTopics(objectService, MergeMappingTable, TopicText)

                'Now, expand all links
                Logs.WriteLogDebug(2, "Resolving internal links to other items... [[Ref:nnn:link text]]")
                TopicText = DataImporter.ResolveInternalLinks(objectService, hyperlinkService, MergeMappingTable, TopicText, CurrentFolderID)

                Logs.WriteLogDebug(2, "Resolving Author-it links... [[HLink:Author-it Object ID:link text]]")
                TopicText = DataImporter.ResolveAuthorITLinks(objectService, hyperlinkService, MergeMappingTable, TopicText, CurrentFolderID)

                'Now do character styles
                Logs.WriteLogDebug(2, "Applying character styles... [[cs:Author-it Object ID]]...[[/cs]]")
                TopicText = DataImporter.ApplyCharacterStyles(objectService, CharStyles, TopicText)

                'Now, if the topic being created is a trial version, add a note at the top of the topic
                If IsTrial Then
                    ' The note is added after all passes, so none of them alter it. It uses
                    ' DefaultParaStyleID as the paragraph's id attribute.
                    TopicText = "<p id=""" & CStr(DefaultParaStyleID) & """>Created with TRIAL version of " & _
                     sysvars.APP_NAME & " - " & _
                     CommonSysVars.WEBSITE & _
                     "</p>" & TopicText
                End If

                'Convert the TopicText to XML format
                TopicText = "<Text>" & TopicText & "</Text>"

                ' Callers get the wrapped form only on success. After a failure, TopicText may be
                ' empty or may hold intermediate unwrapped text.
                xmlDoc = Nothing

            Catch ex As Exception
                Logs.WriteLogDebug(1, "ERROR: Could not resolve text for ID: " & ID & ": " & ex.Message)

                IsOK = False
            End Try
        End If

        Return IsOK
    End Function

#End Region

#Region "DB Support Functions"
    'Produce a SQL-escaped list of field names to query
    Private Function SQLFieldString(ByRef Fields As Dictionary(Of String, String)) As String
        ' Joins the keys as bracketed, comma-separated names; for example, Name and Part No give
        ' "[Name], [Part No]". An empty dictionary gives "", which leaves a SELECT with no columns
        ' that the driver rejects, and the caller then returns False.
        Dim SQLString As String = ""

        For Each FieldName As String In Fields.Keys
            If SQLString <> "" Then
                SQLString += ", "
            End If

            SQLString += "[" & FieldName & "]"
        Next

        Return SQLString
    End Function

    ''' <summary>
    ''' Inserts or updates the mapping row keyed by InternalID; the table needs InternalID and
    ''' AuthorITID columns. The ID goes in as a positional ? parameter, for which ODBC ignores the
    ''' parameter name. Nothing becomes an empty string. A call runs two statements, so it adds 2 to
    ''' QueryCount.
    ''' </summary>
    Public Function UpdateMapping(ByVal TableName As String, ByVal ID As String, ByVal AuthorITObjectID As Integer) As Boolean
        Dim IsOK As Boolean = True

        If IsConnected() = False Then
            Logs.WriteLogDebug(1, "ERROR: Not connected to data source.")

            IsOK = False
        Else
            Try
                Dim RecordCount As Integer
                Dim sql As String = "SELECT COUNT(*) FROM [" & TableName & "] WHERE [InternalID] = ?"

                Logs.WriteLogDebug(3, "SQL: " & sql)
                Logs.WriteLogDebug(4, "Query Count: " & QueryCount)
                DBCommand = New OdbcCommand(sql, DBConnection)
                DBCommand.Parameters.AddWithValue("@InternalID", If(ID, ""))
                RecordCount = Convert.ToInt32(DBCommand.ExecuteScalar())
                QueryCount += 1

                Logs.WriteLogDebug(2, "UpdateMapping RecordCount: " & RecordCount)

                ' When several rows share the ID, the UPDATE changes all of them.
                If RecordCount > 0 Then
                    Logs.WriteLogDebug(2, "    Updating existing mapping record.")

                    ' The object ID is written as a quoted literal; for example, 1234 becomes
                    ' '1234'.
                    sql = "UPDATE [" & TableName & "] SET [AuthorITID] = '" & CStr(AuthorITObjectID) & "' WHERE InternalID=?"
                    Logs.WriteLogDebug(3, "SQL: " & sql)
                    Logs.WriteLogDebug(4, "Query Count: " & QueryCount)
                    DBCommand = New OdbcCommand(sql, DBConnection)
                    DBCommand.Parameters.AddWithValue("@InternalID", If(ID, ""))
                    DBCommand.ExecuteNonQuery()
                    QueryCount += 1
                Else
                    Logs.WriteLogDebug(2, "    Creating new mapping record.")

                    sql = "INSERT INTO [" & TableName & "] ([InternalID], [AuthorITID]) VALUES (?, '" & CStr(AuthorITObjectID) & "')"
                    Logs.WriteLogDebug(3, "SQL: " & sql)
                    Logs.WriteLogDebug(4, "Query Count: " & QueryCount)
                    DBCommand = New OdbcCommand(sql, DBConnection)
                    DBCommand.Parameters.AddWithValue("@InternalID", If(ID, ""))
                    DBCommand.ExecuteNonQuery()
                    QueryCount += 1
                End If
            Catch ex As Exception
                Logs.WriteLogDebug(1, "ERROR: Could not write mapping information to " & TableName & ": " & ex.Message)

                IsOK = False
            End Try
        End If

        Return IsOK
    End Function

    ''' <summary>
    ''' Returns -1 when not connected, when no row has the ID, or when a query fails.
    ''' </summary>
    Public Function GetAuthorITID(ByVal TableName As String, ByVal ID As String) As Integer
        Dim AuthorITID As Integer = -1

        If IsConnected() = False Then
            Logs.WriteLogDebug(1, "ERROR: Not connected to data source.")
        Else
            Try
                Dim sql As String = "SELECT COUNT(*) FROM [" & TableName & "] WHERE [InternalID] = ?"

                Logs.WriteLogDebug(3, "SQL: " & sql)
                Logs.WriteLogDebug(4, "Query Count: " & QueryCount)
                DBCommand = New OdbcCommand(sql, DBConnection)
                DBCommand.Parameters.AddWithValue("@InternalID", If(ID, ""))
                ' The COUNT is a separate statement, so a found ID costs two counted statements.
                Dim RecordCount As Integer = Convert.ToInt32(DBCommand.ExecuteScalar())
                QueryCount += 1

                If RecordCount > 0 Then
                    sql = "SELECT [AuthorITID] FROM [" & TableName & "] WHERE [InternalID] = ?"
                    Logs.WriteLogDebug(3, "SQL: " & sql)
                    Logs.WriteLogDebug(4, "Query Count: " & QueryCount)
                    DBCommand = New OdbcCommand(sql, DBConnection)
                    DBCommand.Parameters.AddWithValue("@InternalID", If(ID, ""))
                    ' ExecuteScalar gives the first row's AuthorITID. A NULL there makes
                    ' Convert.ToInt32 throw, and the catch leaves the result at -1; text such as
                    ' '1234' converts to 1234.
                    AuthorITID = Convert.ToInt32(DBCommand.ExecuteScalar())
                    QueryCount += 1

                    Logs.WriteLogDebug(3, "Author-it ID for object " & ID & " is " & AuthorITID)
                Else
                    Logs.WriteLogDebug(3, "Author-it ID not listed for object " & ID)
                End If
            Catch ex As Exception
                Logs.WriteLogDebug(1, "ERROR: Could not execute query to find Author-it ID from " & TableName & ": " & ex.Message)
            End Try
        End If

        Return AuthorITID
    End Function

    ''' <summary>
    ''' Each call rereads the full Columns schema through GetFieldDataType, which also runs
    ''' IsConnected. For example, O'Neil is written as 'O''Neil', and a numeric column given 12.50
    ''' gets 12.50 unquoted.
    ''' </summary>
    Public Function SQLEscapeFieldValue(ByRef TableName As String, ByRef IDFieldName As String, ByRef IDValue As String) As String
        Dim DataType As Integer
        Dim EscapedValue As String = ""

        ' A False result here only means an exception in the schema lookup. If no schema row
        ' matches, GetFieldDataType still returns True and DataType keeps its default 0, which is
        ' quoted.
        If GetFieldDataType(TableName, IDFieldName, DataType) = False Then
            Logs.WriteLogDebug(1, "ERROR: Could not get datatype.")
            EscapedValue = "'" & Replace(IDValue, "'", "''") & "'"
        Else
            ' DATA_TYPE is the driver's ODBC SQL type code, not a DbType: SQL_CHAR (1) and
            ' SQL_VARCHAR (12) are text, and the long and wide text types are negative.
            Select Case DataType
                Case 0, 1, 12, Is < 0
                    EscapedValue = "'" & Replace(IDValue, "'", "''") & "'"
                Case Else
                    Dim NumericValue As Decimal
                    ' Float accepts surrounding spaces, a sign, a decimal point and an exponent,
                    ' but not thousands separators. So 1e3 becomes 1000, while 1,000 or A12 falls
                    ' back to a quoted string.
                    If Decimal.TryParse(IDValue, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, NumericValue) Then
                        EscapedValue = NumericValue.ToString(Globalization.CultureInfo.InvariantCulture)
                    Else
                        EscapedValue = "'" & Replace(IDValue, "'", "''") & "'"
                    End If
            End Select

            ' Logged only when the schema lookup succeeded.
            Logs.WriteLogDebug(3, "Data type: " & DataType)
        End If

        Return EscapedValue
    End Function

    ''' <summary>
    ''' This logs the numeric code of each DbType. The code that SQLEscapeFieldValue logs is an ODBC
    ''' SQL type code, not one of these.
    ''' </summary>
    Public Sub ListDataType()
        ' Writes only to the log at level 4; each enum value is shown as its number.
        Logs.WriteLogDebug(4, "Data Types:")
        Logs.WriteLogDebug(4, "    AnsiString = " & DbType.AnsiString)
        Logs.WriteLogDebug(4, "    AnsiStringFixedLength = " & DbType.AnsiStringFixedLength)
        Logs.WriteLogDebug(4, "    Binary = " & DbType.Binary)
        Logs.WriteLogDebug(4, "    Boolean = " & DbType.Boolean)
        Logs.WriteLogDebug(4, "    Byte = " & DbType.Byte)
        Logs.WriteLogDebug(4, "    Currency = " & DbType.Currency)
        Logs.WriteLogDebug(4, "    Date = " & DbType.Date)
        Logs.WriteLogDebug(4, "    DateTime = " & DbType.DateTime)
        Logs.WriteLogDebug(4, "    DateTime2 = " & DbType.DateTime2)
        Logs.WriteLogDebug(4, "    DateTimeOffset = " & DbType.DateTimeOffset)
        Logs.WriteLogDebug(4, "    Decimal = " & DbType.Decimal)
        Logs.WriteLogDebug(4, "    Double = " & DbType.Double)
        Logs.WriteLogDebug(4, "    Guid = " & DbType.Guid)
        Logs.WriteLogDebug(4, "    Int16 = " & DbType.Int16)
        Logs.WriteLogDebug(4, "    Int32 = " & DbType.Int32)
        Logs.WriteLogDebug(4, "    Int64 = " & DbType.Int64)
        Logs.WriteLogDebug(4, "    Object = " & DbType.Object)
        Logs.WriteLogDebug(4, "    SByte = " & DbType.SByte)
        Logs.WriteLogDebug(4, "    Single = " & DbType.Single)
        Logs.WriteLogDebug(4, "    String = " & DbType.String)
        Logs.WriteLogDebug(4, "    StringFixedLength = " & DbType.StringFixedLength)
        Logs.WriteLogDebug(4, "    Time = " & DbType.Time)
        Logs.WriteLogDebug(4, "    UInt16 = " & DbType.UInt16)
        Logs.WriteLogDebug(4, "    UInt32 = " & DbType.UInt32)
        Logs.WriteLogDebug(4, "    UInt64 = " & DbType.UInt64)
        Logs.WriteLogDebug(4, "    VarNumeric = " & DbType.VarNumeric)
        Logs.WriteLogDebug(4, "    Xml = " & DbType.Xml)
    End Sub

#End Region
End Module
