' Stand-in for the host application's plug-in interface (AuthorIT.Extensibility). The host program is
' not rebuilt: this holds only the members that the plug-in and the host example call.
Namespace AuthorIT.Extensibility

    ''' <summary>Marks a class as a plug-in. The host asks nothing of it.</summary>
    Public Interface IPlugin
    End Interface

    Public Enum TargetForm
        Main
    End Enum

    ''' <summary>A toolbar button that a plug-in asks the host to show.</summary>
    Public Class ToolbarAddArgs
        Public Property PluginName As String
        Public Property TargetForm As TargetForm
        Public Property TargetGroupName As String
        Public Property TargetButtonName As String
        Public Property IconImage As System.Drawing.Image
        Public Property Tooltip As String
        Public Property OnClick As EventHandler(Of AuthoritEventArgs)
    End Class

    ''' <summary>What the host hands a plug-in when its button is clicked.</summary>
    Public Class AuthoritEventArgs
        Inherits EventArgs

        ''' <summary>The library file. Nothing for a SQL Server library.</summary>
        Public Property LibraryPath As String
        Public Property SqlServername As String
        Public Property SqlDatabase As String
        Public Property SqlUsername As String
        Public Property SqlPassword As String
        Public Property Username As String
        Public Property Password As String
        Public Property CurrentFolderId As Integer
        Public Property SelectedObjectIDs As New List(Of Integer)
    End Class

    Public Enum LibraryRefreshType
        Folder
    End Enum

    Public Class LibraryRefreshArgs
        Public Property Type As LibraryRefreshType
    End Class

    Public Enum RefreshType
        Add
    End Enum

    Public Class ObjectRefreshArgs
        Public Property Reason As RefreshType
    End Class

    ''' <summary>
    ''' The plug-in's way back into the host. The host reads the buttons that plug-ins registered
    ''' and hears each refresh that they ask for.
    ''' </summary>
    Public Class AitApplicationProxy
        Public ReadOnly Property ToolbarButtons As New List(Of ToolbarAddArgs)
        Public Event LibraryRefreshed As EventHandler(Of LibraryRefreshArgs)

        Public Sub AddPluginToToolbar(ByVal args As ToolbarAddArgs)
            ToolbarButtons.Add(args)
        End Sub

        Public Sub RefreshLibrary(ByVal args As LibraryRefreshArgs)
            RaiseEvent LibraryRefreshed(Me, args)
        End Sub
    End Class

End Namespace
