' Stand-in for the host application's API (AuthorIT.API): the application context, library
' configurations and the data objects that the services pass. The host program is not rebuilt: this
' holds only the members that the plug-in calls. A library is one XML file (see LibraryStore).
Namespace AuthorIT.API

    ''' <summary>Holds the configured libraries and the one that Login opened.</summary>
    Public Class ApplicationContext
        Friend ReadOnly Libraries As Configuration.LibraryConfigurationList
        Friend CurrentLibrary As Configuration.JetLibraryConfiguration

        Public Sub New(ByVal libraries As Configuration.LibraryConfigurationList)
            Me.Libraries = libraries
        End Sub

        Public Function GetServiceInstance(Of T As {Services.ServiceBase, New})() As T
            Dim service As New T
            service.Context = Me
            Return service
        End Function
    End Class

End Namespace

Namespace AuthorIT.API.Configuration

    Public MustInherit Class LibraryConfigurationBase
        Public Property LibraryAlias As String
    End Class

    ''' <summary>A file-based library: here, the library's XML file.</summary>
    Public Class JetLibraryConfiguration
        Inherits LibraryConfigurationBase
        Public Property Path As String

        Public Sub New(ByVal libraryAlias As String, ByVal path As String)
            Me.LibraryAlias = libraryAlias
            Me.Path = path
        End Sub
    End Class

    ''' <summary>A SQL Server library. There is no server here, so Login refuses it.</summary>
    Public Class SqlServerLibraryConfiguration
        Inherits LibraryConfigurationBase

        Public Sub New(ByVal libraryAlias As String, ByVal server As String, ByVal database As String, Optional ByVal username As String = Nothing, Optional ByVal password As String = Nothing)
            Me.LibraryAlias = libraryAlias
        End Sub
    End Class

    Public Class LibraryConfigurationList
        Inherits List(Of LibraryConfigurationBase)

        Public Sub New(ByVal ParamArray configurations() As LibraryConfigurationBase)
            MyBase.New(configurations)
        End Sub
    End Class

End Namespace

Namespace AuthorIT.API.Dto

    Public Enum LoginResult
        Success
        UnknownUser
        LibraryNotFound
        ServerUnavailable
    End Enum

    Public Class LoginResponse
        Public Property Result As LoginResult
        Public Property Message As String

        Public Overrides Function ToString() As String
            Return Result.ToString() & ": " & Message
        End Function
    End Class

    Public Class UserAccount
        Public Property UserId As Integer
        Public Property Name As String
    End Class

    Public Class Group
        Public Property GroupId As Integer
        Public Property Name As String
    End Class

    Public Class LibraryInformation
        Public Property Name As String
        Public Property Company As String
        Public Property Path As String
    End Class

    Public Enum ObjectType
        Topic = 2
        Hyperlink = 11
    End Enum

    Public Enum ObjectRelationship
        ''' <summary>Hyperlink objects that target a topic.</summary>
        TopicLink
    End Enum

    Public Class ObjectBrief
        Public Property ObjectId As Integer
        Public Property ObjectType As ObjectType
        Public Property Description As String
        Public Property BasedOnId As Integer
    End Class

    Public Class Topic
        Public Property ObjectId As Integer
        Public Property Description As String
        Public Property PrintHeading As String
        Public Property WebHeading As String
        Public Property HelpHeading As String
        Public Property FolderId As Integer
        Public Property BasedOnId As Integer
    End Class

    Public Class Hyperlink
        Public Property ObjectId As Integer
        Public Property Description As String
        Public Property FolderId As Integer
        Public Property TopicTargets As New List(Of Integer)
    End Class

    Public Enum StyleTypeFilter
        Paragraph
        Character
    End Enum

    Public Class StyleInfoItem
        Public Property Id As Integer
        Public Property Description As String
    End Class

End Namespace
