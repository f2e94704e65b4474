Module CommonAuthorITProcs

#Region " Get Library Information "

    ''' <summary>
    ''' Counts every account the service returns, whether or not it belongs to a group.
    ''' </summary>
    Public Function GetNumberOfUsers(ByRef applicationContext As AuthorIT.API.ApplicationContext) As Integer
        Dim userService As AuthorIT.API.Services.UserAccount
        userService = applicationContext.GetServiceInstance(Of AuthorIT.API.Services.UserAccount)()

        Dim userList As List(Of AuthorIT.API.Dto.UserAccount)

        userList = userService.GetUsers()

        Return userList.Count()
    End Function

    ''' <summary>
    ''' Each user is counted once, however many groups list them. Users who are in no group are not
    ''' counted.
    ''' </summary>
    Public Function GetNumberOfActiveUsers(ByRef applicationContext As AuthorIT.API.ApplicationContext) As Integer
        ' Users listed in the General tab are per-library; users listed in the
        ' server admin are actually groups in Windows/2000 terminology.  This 
        ' function just returns the number of USERS in all the groups and 
        ' subgroups.  GROUPS only have other groups in them.

        Dim userService As AuthorIT.API.Services.UserAccount
        userService = applicationContext.GetServiceInstance(Of AuthorIT.API.Services.UserAccount)()

        ' Use a dictionary to merge users from different groups.
        ' This saves having to iterate through groups which have similar
        ' users.
        Dim result As New Dictionary(Of Integer, String)

        Dim groupList As List(Of AuthorIT.API.Dto.Group)
        Dim userList As List(Of AuthorIT.API.Dto.UserAccount)

        groupList = userService.GetGroups()

        For Each group As AuthorIT.API.Dto.Group In groupList
            Logs.WriteLogDebug(3, "Users in group: " & group.Name)
            userList = userService.GetGroupMembers(group.GroupId)

            For Each user As AuthorIT.API.Dto.UserAccount In userList
                Logs.WriteLogDebug(3, "    " & user.Name & " (" & user.UserId & ")")
                ' The dictionary is keyed by UserId, so a second group listing the same user
                ' changes nothing.
                If Not result.ContainsKey(user.UserId) Then
                    result.Add(user.UserId, user.Name)
                    Logs.WriteLogDebug(3, "     ... added")
                End If
            Next
        Next

        userService = Nothing
        ' Return count of merged result
        ' This is the count of distinct user IDs. For example, users 7 and 9 in group A and user 7
        ' again in group B give 2.
        Return result.Count
    End Function

    ''' <summary>
    ''' Each of these getters makes its own GetInformation call, so reading several fields repeats
    ''' the call.
    ''' </summary>
    Public Function GetCompanyName(ByRef applicationContext As AuthorIT.API.ApplicationContext) As String
        Dim libraryService As AuthorIT.API.Services.Library
        libraryService = applicationContext.GetServiceInstance(Of AuthorIT.API.Services.Library)()

        Dim libraryInfo As AuthorIT.API.Dto.LibraryInformation

        libraryInfo = libraryService.GetInformation()

        Return libraryInfo.Company
    End Function

    Public Function GetLibraryPath(ByRef applicationContext As AuthorIT.API.ApplicationContext) As String
        Dim libraryService As AuthorIT.API.Services.Library
        libraryService = applicationContext.GetServiceInstance(Of AuthorIT.API.Services.Library)()

        Dim libraryInfo As AuthorIT.API.Dto.LibraryInformation

        libraryInfo = libraryService.GetInformation()

        Return libraryInfo.Path
    End Function

    Public Function GetLibraryName(ByRef applicationContext As AuthorIT.API.ApplicationContext) As String
        Dim libraryService As AuthorIT.API.Services.Library
        libraryService = applicationContext.GetServiceInstance(Of AuthorIT.API.Services.Library)()

        Dim libraryInfo As AuthorIT.API.Dto.LibraryInformation

        libraryInfo = libraryService.GetInformation()

        Return libraryInfo.Name
    End Function

    ''' <summary>
    ''' The licence is looked for in the folder above the library path. For example,
    ''' C:\Libs\Docs.adb gives C:\Libs.
    ''' </summary>
    Public Function GetLicenceFolder(ByRef applicationContext As AuthorIT.API.ApplicationContext) As String
        Dim libPath As String
        Dim libParentPath As String

        ' The cloud build ignores the library path and uses the Z: drive itself as the folder.
        If CLOUD_VERSION Then
            libPath = "Z:"
            Logs.WriteLogDebug(2, "Library Path Name: " & libPath)
            libParentPath = libPath
        Else
            libPath = GetLibraryPath(applicationContext)
            Logs.WriteLogDebug(2, "Library Path Name: " & libPath)

            libParentPath = My.Computer.FileSystem.GetParentPath(libPath)
        End If
        Logs.WriteLogDebug(2, "Licence Path: " & libParentPath)

        Return libParentPath
    End Function
#End Region

End Module
