Imports AuthorIT.Extensibility

''' <summary>
''' Does the host application's part in starting the plug-in, and no more: it creates the plug-in
''' with a proxy, shows the toolbar buttons that the plug-in registered and runs a button's OnClick
''' for the library, user and current folder given on the command line.
''' </summary>
Module Host

    Sub Main(ByVal args() As String)
        If args.Length <> 4 Then
            Console.Error.WriteLine("Usage: Host.exe LIBRARY_FILE USERNAME PASSWORD CURRENT_FOLDER_ID")
            Environment.Exit(2)
        End If
        Dim libraryPath As String = IO.Path.GetFullPath(args(0))

        OdbcMetaDataResource.Register()
        Application.EnableVisualStyles()

        Dim proxy As New AitApplicationProxy
        Dim plugin As New aitextraspi_dataimport.aitextrap_dataimport(proxy)

        Dim window As New Form With {.Text = "Host application - " & libraryPath, .ClientSize = New Size(520, 160)}
        Dim toolbar As New ToolStrip With {.ImageScalingSize = New Size(32, 32)}
        Dim status As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .Text = "Folder " & args(3) & " is open."}

        For Each button As ToolbarAddArgs In proxy.ToolbarButtons
            Dim item As New ToolStripButton(button.TargetButtonName, button.IconImage) With {
                .Name = button.PluginName, .ToolTipText = button.Tooltip, .TextImageRelation = TextImageRelation.ImageAboveText}
            Dim clicked As ToolbarAddArgs = button
            AddHandler item.Click, Sub(sender, e) clicked.OnClick.Invoke(sender, New AuthoritEventArgs With {
                .LibraryPath = libraryPath, .Username = args(1), .Password = args(2), .CurrentFolderId = CInt(args(3))})
            toolbar.Items.Add(item)
        Next
        AddHandler proxy.LibraryRefreshed, Sub(sender, e) status.Text = "Folder " & args(3) & " was refreshed at " & Format(Now, "HH:mm:ss") & "."

        window.Controls.Add(status)
        window.Controls.Add(toolbar)
        Application.Run(window)
    End Sub

End Module
