' Stand-in for the ODBC schema metadata that Mono's System.Data lacks. Its embedded resource
' System.Data.Odbc.OdbcMetaData.xml is missing, so OdbcConnection.GetSchema throws. Mono raises
' AppDomain.ResourceResolve for that name, and this assembly, which embeds its own small metadata
' under it, answers. A program registers the handler when it starts.
Public Module OdbcMetaDataResource

    Private Const MetaDataResourceName As String = "System.Data.Odbc.OdbcMetaData.xml"

    Public Sub Register()
        AddHandler AppDomain.CurrentDomain.ResourceResolve, AddressOf Resolve
    End Sub

    Private Function Resolve(ByVal sender As Object, ByVal args As ResolveEventArgs) As Reflection.Assembly
        If args.Name = MetaDataResourceName Then
            Return GetType(OdbcMetaDataResource).Assembly
        End If
        Return Nothing
    End Function

End Module
