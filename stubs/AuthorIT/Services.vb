' Stand-in for the host application's API services (AuthorIT.API.Services). The host program is not
' rebuilt: these answer from the library's XML file and write every change back to it at once.
'
' The library file:
'   <Library Name="..." Company="...">
'     <User Id="1" Name="author" />
'     <Group Id="1" Name="Authors"><Member UserId="1" /></Group>
'     <Style Id="1" Type="Paragraph" Description="Body Text" />      (Type Paragraph or Character)
'     <Topic Id="100" FolderId="1" BasedOnId="0" Description="..." PrintHeading="..."
'            WebHeading="..." HelpHeading="..."><Text>...</Text></Topic>
'     <Hyperlink Id="101" FolderId="1" Description="..."><Target TopicId="100" /></Hyperlink>
'   </Library>
Namespace AuthorIT.API.Services

    Public MustInherit Class ServiceBase
        Friend Context As ApplicationContext

        Protected ReadOnly Property LibraryPath As String
            Get
                If Context.CurrentLibrary Is Nothing Then Throw New InvalidOperationException("Not logged in to a library.")
                Return Context.CurrentLibrary.Path
            End Get
        End Property

        Protected Function LoadLibrary() As XmlDocument
            Dim doc As New XmlDocument
            doc.PreserveWhitespace = True
            doc.Load(LibraryPath)
            Return doc
        End Function

        Protected Sub SaveLibrary(ByVal doc As XmlDocument)
            doc.Save(LibraryPath)
        End Sub

        ''' <summary>The topic or hyperlink object with this id, or Nothing.</summary>
        Protected Shared Function FindObject(ByVal doc As XmlDocument, ByVal objectId As Integer) As XmlElement
            Return CType(doc.SelectSingleNode("/Library/*[(self::Topic or self::Hyperlink) and @Id='" & objectId & "']"), XmlElement)
        End Function

        Protected Shared Function GetObject(ByVal doc As XmlDocument, ByVal objectId As Integer, ByVal kind As String) As XmlElement
            Dim element As XmlElement = FindObject(doc, objectId)
            If element Is Nothing OrElse element.Name <> kind Then
                Throw New ArgumentException(kind & " " & objectId & " does not exist in the library.")
            End If
            Return element
        End Function

        ''' <summary>A new topic or hyperlink object in the library, under the next free object id.</summary>
        Protected Shared Function AddObject(ByVal doc As XmlDocument, ByVal kind As String) As XmlElement
            Dim highest As Integer = 0
            For Each existing As XmlElement In doc.SelectNodes("/Library/*[self::Topic or self::Hyperlink]")
                highest = Math.Max(highest, CInt(existing.GetAttribute("Id")))
            Next
            Dim element As XmlElement = doc.CreateElement(kind)
            element.SetAttribute("Id", (highest + 1).ToString())
            doc.DocumentElement.AppendChild(element)
            Return element
        End Function

        Protected Shared Function IntegerAttribute(ByVal element As XmlElement, ByVal name As String) As Integer
            Dim value As String = element.GetAttribute(name)
            Return If(value = "", 0, CInt(value))
        End Function
    End Class

    Public Class Authentication
        Inherits ServiceBase

        ''' <summary>
        ''' Opens the library for a user that its file lists. Sign-in is not rebuilt, so the password
        ''' is not checked.
        ''' </summary>
        Public Function Login(ByVal libraryAlias As String, ByVal username As String, ByVal password As String) As Dto.LoginResponse
            Dim response As New Dto.LoginResponse With {.Result = Dto.LoginResult.Success, .Message = "Logged in."}
            Dim config As Configuration.LibraryConfigurationBase = Context.Libraries.Find(Function(c) c.LibraryAlias = libraryAlias)
            Dim library As Configuration.JetLibraryConfiguration = TryCast(config, Configuration.JetLibraryConfiguration)

            If config Is Nothing Then
                response.Result = Dto.LoginResult.LibraryNotFound
                response.Message = "No library is configured as " & libraryAlias & "."
            ElseIf library Is Nothing Then
                response.Result = Dto.LoginResult.ServerUnavailable
                response.Message = "There is no SQL Server here."
            ElseIf Not IO.File.Exists(library.Path) Then
                response.Result = Dto.LoginResult.LibraryNotFound
                response.Message = "The library file does not exist: " & library.Path
            Else
                Context.CurrentLibrary = library
                If Not LoadLibrary().SelectNodes("/Library/User").Cast(Of XmlElement)().Any(Function(u) u.GetAttribute("Name") = username) Then
                    Context.CurrentLibrary = Nothing
                    response.Result = Dto.LoginResult.UnknownUser
                    response.Message = "The library has no user " & username & "."
                End If
            End If
            Return response
        End Function

        Public Sub RefreshToken()
        End Sub

        Public Sub Logout()
            Context.CurrentLibrary = Nothing
        End Sub
    End Class

    Public Class UserAccount
        Inherits ServiceBase

        Public Function GetUsers() As List(Of Dto.UserAccount)
            Return ReadUsers(LoadLibrary().SelectNodes("/Library/User"))
        End Function

        Public Function GetGroups() As List(Of Dto.Group)
            Dim groups As New List(Of Dto.Group)
            For Each element As XmlElement In LoadLibrary().SelectNodes("/Library/Group")
                groups.Add(New Dto.Group With {.GroupId = IntegerAttribute(element, "Id"), .Name = element.GetAttribute("Name")})
            Next
            Return groups
        End Function

        Public Function GetGroupMembers(ByVal groupId As Integer) As List(Of Dto.UserAccount)
            Return ReadUsers(LoadLibrary().SelectNodes("/Library/User[@Id = /Library/Group[@Id='" & groupId & "']/Member/@UserId]"))
        End Function

        Private Shared Function ReadUsers(ByVal elements As XmlNodeList) As List(Of Dto.UserAccount)
            Dim users As New List(Of Dto.UserAccount)
            For Each element As XmlElement In elements
                users.Add(New Dto.UserAccount With {.UserId = IntegerAttribute(element, "Id"), .Name = element.GetAttribute("Name")})
            Next
            Return users
        End Function
    End Class

    Public Class Library
        Inherits ServiceBase

        Public Function GetInformation() As Dto.LibraryInformation
            Dim root As XmlElement = LoadLibrary().DocumentElement
            Return New Dto.LibraryInformation With {.Name = root.GetAttribute("Name"), .Company = root.GetAttribute("Company"), .Path = LibraryPath}
        End Function
    End Class

    Public Class ObjectCommon
        Inherits ServiceBase

        Public Function CheckExists(ByVal objectId As Integer) As Boolean
            Return FindObject(LoadLibrary(), objectId) IsNot Nothing
        End Function

        Public Function GetObjectBrief(ByVal objectId As Integer) As Dto.ObjectBrief
            Dim element As XmlElement = FindObject(LoadLibrary(), objectId)
            If element Is Nothing Then Throw New ArgumentException("Object " & objectId & " does not exist in the library.")
            Return Brief(element)
        End Function

        ''' <summary>The briefs of the objects that exist; other ids are passed over.</summary>
        Public Function GetObjectBriefs(ByVal objectIds As List(Of Integer)) As List(Of Dto.ObjectBrief)
            Dim doc As XmlDocument = LoadLibrary()
            Dim briefs As New List(Of Dto.ObjectBrief)
            For Each objectId As Integer In objectIds
                Dim element As XmlElement = FindObject(doc, objectId)
                If element IsNot Nothing Then briefs.Add(Brief(element))
            Next
            Return briefs
        End Function

        ''' <summary>TopicLink: the hyperlink objects that target the topic.</summary>
        Public Function GetRelated(ByVal objectId As Integer, ByVal relationship As Dto.ObjectRelationship) As List(Of Dto.ObjectBrief)
            Dim related As New List(Of Dto.ObjectBrief)
            For Each element As XmlElement In LoadLibrary().SelectNodes("/Library/Hyperlink[Target/@TopicId='" & objectId & "']")
                related.Add(Brief(element))
            Next
            Return related
        End Function

        Private Shared Function Brief(ByVal element As XmlElement) As Dto.ObjectBrief
            Return New Dto.ObjectBrief With {
                .ObjectId = IntegerAttribute(element, "Id"),
                .ObjectType = If(element.Name = "Topic", Dto.ObjectType.Topic, Dto.ObjectType.Hyperlink),
                .Description = element.GetAttribute("Description"),
                .BasedOnId = IntegerAttribute(element, "BasedOnId")}
        End Function
    End Class

    Public Class Topic
        Inherits ServiceBase

        Public Function [Get](ByVal objectId As Integer) As Dto.Topic
            Dim element As XmlElement = GetObject(LoadLibrary(), objectId, "Topic")
            Return New Dto.Topic With {
                .ObjectId = objectId,
                .Description = element.GetAttribute("Description"),
                .PrintHeading = element.GetAttribute("PrintHeading"),
                .WebHeading = element.GetAttribute("WebHeading"),
                .HelpHeading = element.GetAttribute("HelpHeading"),
                .FolderId = IntegerAttribute(element, "FolderId"),
                .BasedOnId = IntegerAttribute(element, "BasedOnId")}
        End Function

        ''' <summary>Adds the topic, with empty text.</summary>
        Public Function Create(ByVal topic As Dto.Topic) As Dto.Topic
            Dim doc As XmlDocument = LoadLibrary()
            Dim element As XmlElement = AddObject(doc, "Topic")
            topic.ObjectId = IntegerAttribute(element, "Id")
            element.AppendChild(doc.CreateElement("Text"))
            WriteTopic(element, topic)
            SaveLibrary(doc)
            Return topic
        End Function

        Public Sub Update(ByVal topic As Dto.Topic)
            Dim doc As XmlDocument = LoadLibrary()
            WriteTopic(GetObject(doc, topic.ObjectId, "Topic"), topic)
            SaveLibrary(doc)
        End Sub

        Public Function GetTopicTextXml(ByVal objectId As Integer) As String
            Dim text As XmlNode = GetObject(LoadLibrary(), objectId, "Topic").SelectSingleNode("Text")
            Return If(text Is Nothing, "<Text />", text.OuterXml)
        End Function

        ''' <summary>Replaces the topic's text with the XML given, whose root must be Text.</summary>
        Public Sub SaveTopicTextFromXml(ByVal objectId As Integer, ByVal xml As String)
            Dim doc As XmlDocument = LoadLibrary()
            Dim element As XmlElement = GetObject(doc, objectId, "Topic")
            Dim text As New XmlDocument
            text.PreserveWhitespace = True
            text.LoadXml(xml)
            If text.DocumentElement.Name <> "Text" Then Throw New ArgumentException("The topic text's root is not Text.")
            For Each old As XmlNode In element.SelectNodes("Text")
                element.RemoveChild(old)
            Next
            element.AppendChild(doc.ImportNode(text.DocumentElement, True))
            SaveLibrary(doc)
        End Sub

        Private Shared Sub WriteTopic(ByVal element As XmlElement, ByVal topic As Dto.Topic)
            element.SetAttribute("FolderId", topic.FolderId.ToString())
            element.SetAttribute("BasedOnId", topic.BasedOnId.ToString())
            element.SetAttribute("Description", topic.Description)
            element.SetAttribute("PrintHeading", topic.PrintHeading)
            element.SetAttribute("WebHeading", topic.WebHeading)
            element.SetAttribute("HelpHeading", topic.HelpHeading)
        End Sub
    End Class

    Public Class Hyperlink
        Inherits ServiceBase

        ''' <summary>Adds the hyperlink object.</summary>
        Public Function Create(ByVal hyperlink As Dto.Hyperlink) As Dto.Hyperlink
            Dim doc As XmlDocument = LoadLibrary()
            Dim element As XmlElement = AddObject(doc, "Hyperlink")
            hyperlink.ObjectId = IntegerAttribute(element, "Id")
            element.SetAttribute("FolderId", hyperlink.FolderId.ToString())
            element.SetAttribute("Description", hyperlink.Description)
            For Each topicId As Integer In hyperlink.TopicTargets
                Dim target As XmlElement = doc.CreateElement("Target")
                target.SetAttribute("TopicId", topicId.ToString())
                element.AppendChild(target)
            Next
            SaveLibrary(doc)
            Return hyperlink
        End Function
    End Class

    Public Class Style
        Inherits ServiceBase

        Public Function GetStyleList(ByVal filter As Dto.StyleTypeFilter) As List(Of Dto.StyleInfoItem)
            Dim styles As New List(Of Dto.StyleInfoItem)
            For Each element As XmlElement In LoadLibrary().SelectNodes("/Library/Style[@Type='" & filter.ToString() & "']")
                styles.Add(New Dto.StyleInfoItem With {.Id = IntegerAttribute(element, "Id"), .Description = element.GetAttribute("Description")})
            Next
            Return styles
        End Function
    End Class

End Namespace
