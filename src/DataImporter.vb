Imports System.Text.RegularExpressions
Imports System.Xml

Module DataImporter

   ''' <summary>
   ''' Splits the topic XML into fragments numbered in document order from 1. Each top-level element
   ''' under Text becomes a Single fragment. Elements between a {{ForEachRecord}} paragraph and a
   ''' {{/ForEachRecord}} paragraph are joined into one Repeat fragment, and the token paragraphs
   ''' themselves are not kept. Returns False for an empty template or for a placeholder inside a
   ''' character style.
   ''' </summary>
   Function GetTextFragmentsFromTopicText(ByRef TemplateTopicText As String, ByRef TemplateTextFragments As Dictionary(Of Integer, TextFragment)) As Boolean
      Dim IsTemplateValid As Boolean = True

      ' Set return values
      TemplateTextFragments.Clear()

      ' Create and setup XML DOM
      Dim XMLDoc As New XmlDocument
      Dim nsmgr As New XmlNamespaceManager(XMLDoc.NameTable)
      ' Whitespace-only text nodes inside paragraphs are kept, so each fragment's OuterXml keeps
      ' its spacing. LoadXml throws on malformed text, and that is not caught here.
      XMLDoc.PreserveWhitespace = True
      XMLDoc.LoadXml(TemplateTopicText)

      ' Get object collection from XML
      Dim ChildNode As XmlNode
      Dim ChildNodes As XmlNodeList
      Dim xpath As String
      ' Only element children are selected, so whitespace between paragraphs never becomes a
      ' fragment.
      xpath = "Text/*"
      Logs.WriteLogDebug(2, "XML Find String: " + xpath)
      ChildNodes = XMLDoc.SelectNodes(xpath)

      Dim FragmentNumber As Integer
      If ChildNodes.Count > 0 Then

         ' Walk the topic XML and create text fragments.
         Dim HasRepeatTokenStarted As Boolean = False
         FragmentNumber = 1
         Dim RepeatText As String = ""
         Dim TextFragment As TextFragment


         Dim GrandChildNodes As XmlNodeList
         Dim GrandChildNode As XmlNode
         ' A paragraph holding both tokens counts as a start token, because the start test runs
         ' first.
         For Each ChildNode In ChildNodes
            Logs.WriteLogDebug(3, "Node XML: " + ChildNode.OuterXml)

            ' Walk the XML looking for ForEachRecord tokens.
            If InStr(ChildNode.InnerText, "{{ForEachRecord}}", CompareMethod.Text) > 0 Then
               ' If Start token, set the paragraph start flag to true
               HasRepeatTokenStarted = True

            ElseIf InStr(ChildNode.InnerText, "{{/ForEachRecord}}", CompareMethod.Text) > 0 Then
               ' If End token, set the paragraph start flag to false.
               HasRepeatTokenStarted = False

               ' The Repeat fragment takes the next number, so it stays in order between the
               ' Single fragments around it. If no end token follows a start token, the collected
               ' text is added to no fragment.
               TextFragment = New TextFragment
               TextFragment.FragmentType = "Repeat"
               TextFragment.Text = RepeatText
               TextFragment.DeleteIfResolvedToBlank = True
               TemplateTextFragments.Add(FragmentNumber, TextFragment)
               FragmentNumber = FragmentNumber + 1
               RepeatText = ""

               ' Process the child nodes

            Else
               ' If this is a grandchild node with a character style applied to a placeholder, return False and log an error.
               GrandChildNodes = ChildNode.ChildNodes
               Logs.WriteLogDebug(3, "Number of child nodes: " + GrandChildNodes.Count.ToString)

               For Each GrandChildNode In GrandChildNodes
                  ' CompareMethod.Text makes the placeholder test case-insensitive. Only direct
                  ' children of the paragraph are checked.
                  If GrandChildNode.Name = "cs" AndAlso (InStr(GrandChildNode.InnerText, "[[Embed:", CompareMethod.Text) > 0 Or InStr(GrandChildNode.InnerText, "[[Ref:", CompareMethod.Text) > 0 Or InStr(GrandChildNode.InnerText, "[[HLink:", CompareMethod.Text) > 0 Or InStr(GrandChildNode.InnerText, "[[cs:", CompareMethod.Text) > 0) Then
                     ' The current grand-child node contains a character style that overlaps a placeholder
                     Logs.WriteLogDebug(1, "ERROR: Placeholder has character style applied. Remove character styles and re-import.")
                     Logs.WriteLogDebug(1, "       Paragraph Text: " + ChildNode.InnerXml)
                     IsTemplateValid = False
                     ' Exit Function returns the function's default value, False. Fragments added
                     ' before this paragraph stay in the dictionary.
                     Exit Function
                  End If
               Next

               If HasRepeatTokenStarted Then
                  ' Accumulating topic text for a repeat block...
                  RepeatText = RepeatText + ChildNode.OuterXml
               Else
                  ' If none of the above, create a single fragment record.
                  TextFragment = New TextFragment
                  TextFragment.FragmentType = "Single"
                  TextFragment.Text = ChildNode.OuterXml
                  ' A paragraph that is already empty in the template is kept even when it
                  ' resolves blank, so deliberate blank lines survive. Paragraphs with text are
                  ' dropped if they resolve to nothing.
                  If ChildNode.InnerText = "" Then
                     TextFragment.DeleteIfResolvedToBlank = False
                  Else
                     TextFragment.DeleteIfResolvedToBlank = True
                  End If
                  TemplateTextFragments.Add(FragmentNumber, TextFragment)
                  FragmentNumber = FragmentNumber + 1
                  RepeatText = ""
               End If
            End If
         Next
      Else
         ' No child nodes - empty template?
         Logs.WriteLogDebug(1, "WARNING: Empty template topic.")
         IsTemplateValid = False
      End If

      For Each FragmentNumber In TemplateTextFragments.Keys
         Logs.WriteLogDebug(3, TemplateTextFragments(FragmentNumber).FragmentType + ": " + TemplateTextFragments(FragmentNumber).Text)
         Logs.WriteLogDebug(3, "Delete if blank? " + TemplateTextFragments(FragmentNumber).DeleteIfResolvedToBlank.ToString)
      Next

      XMLDoc = Nothing

      Return IsTemplateValid

   End Function

   ''' <summary>
   ''' Replaces each [[Embed:ID]] whose ID maps to an existing topic with a tref tag. Example:
   ''' [[Embed:intro]] mapped to 512 becomes &lt;tref id="512" /&gt;. Tokens whose ID is unmapped,
   ''' missing from the library, or not a topic stay in the text unchanged.
   ''' </summary>
   Function ResolveEmbeddedTopics(ByRef objectService As AuthorIT.API.Services.ObjectCommon, ByRef MergeMappingTable As String, ByRef TopicText As String) As String

      Dim strReturnText As String

      strReturnText = TopicText

      ' Create embed tokens
      Dim pattern As String = "\[\[Embed:(.*?)\]\]"
      Logs.WriteLogDebug(3, "Pattern String: " + pattern)
      ' The lazy group stops at the first "]]". Without RegexOptions.Singleline, a token split by
      ' a line break does not match.
      Dim matches As MatchCollection = Regex.Matches(strReturnText, pattern, RegexOptions.IgnoreCase)

      Logs.WriteLogDebug(3, "Number of matches: " + matches.Count.ToString)

      ' Identify the list of embedded topics
      Dim dictEmbeddedTopics As New Dictionary(Of String, String)
      Dim InternalTopicID As String
      Dim matchInternalTopicID As Match
      Dim myAuthorITTopicID As Integer
      For Each matchInternalTopicID In matches
         InternalTopicID = matchInternalTopicID.Groups(1).Value
         ' Each distinct ID is looked up once. Key comparison here is case-sensitive.
         If Not dictEmbeddedTopics.ContainsKey(InternalTopicID) Then
            dictEmbeddedTopics.Add(InternalTopicID, InternalTopicID)
            Logs.WriteLogDebug(2, "    Embedded Topic: " + InternalTopicID)
         End If
      Next

      ' Repace embed tokens with topic embed tags
      Dim FindText As String
      Dim ReplaceText As String
      For Each InternalTopicID In dictEmbeddedTopics.Keys
         ' Get the Author-it ID for the mapped internal topic ID
         myAuthorITTopicID = GetAuthorITID(MergeMappingTable, InternalTopicID)
         If myAuthorITTopicID > 0 Then

            If objectService.CheckExists(myAuthorITTopicID) Then
               If objectService.GetObjectBrief(myAuthorITTopicID).ObjectType = AuthorIT.API.Dto.ObjectType.Topic Then
                  ' Create a new embed tag
                  FindText = "[[Embed:" + InternalTopicID + "]]"
                  ReplaceText = "<tref id=" + Chr(34) + myAuthorITTopicID.ToString + Chr(34) + " />"
                  ' This replace ignores case and covers every occurrence, so IDs that differ only
                  ' in case are all replaced by whichever is processed first.
                  strReturnText = Replace(strReturnText, FindText, ReplaceText, 1, -1, CompareMethod.Text)
                  Logs.WriteLogDebug(2, "Embedding topic: " + myAuthorITTopicID.ToString)
               Else
                  Logs.WriteLogDebug(1, "WARNING: Mapped Author-it object is not a topic: " + myAuthorITTopicID.ToString)
               End If
            Else
               Logs.WriteLogDebug(1, "WARNING: Mapped Author-it object does not exist in library: " + myAuthorITTopicID.ToString)
            End If
         Else
            Logs.WriteLogDebug(1, "WARNING: Could not resolve mapping for internal ID: " + InternalTopicID)
         End If
      Next

      Return strReturnText
   End Function

   ''' <summary>
   ''' Turns [[Ref:ID:link text]] into an href to a link object for the mapped topic, reused or
   ''' created in CurrentFolderID. Example: [[Ref:T42:See setup]], with T42 mapped to topic 900 and
   ''' link object 1234, gives &lt;href id="1234"&gt;See setup&lt;/href&gt;.
   ''' </summary>
   Function ResolveInternalLinks(ByRef objectService As AuthorIT.API.Services.ObjectCommon, ByRef hyperlinkService As AuthorIT.API.Services.Hyperlink, ByRef MergeMappingTable As String, ByRef TopicText As String, ByRef CurrentFolderID As Integer) As String

      Dim strReturnText As String

      strReturnText = TopicText

      ' Create hyperlink tokens for cross-references
      Dim pattern As String = "\[\[Ref:(.*?):(.*?)\]\]"
      Logs.WriteLogDebug(3, "Pattern String: " + pattern)
      ' Group 1 ends at the first colon, so IDs cannot contain ":" while link text can.
      Dim matches As MatchCollection = Regex.Matches(strReturnText, pattern, RegexOptions.IgnoreCase)

      Logs.WriteLogDebug(3, "Number of matches: " + matches.Count.ToString)

      ' Identify the list of topics linked to 
      Dim dictHyperlinkedTopics As New Dictionary(Of String, String)
      Dim InternalTopicID As String
      Dim matchInternalTopicID As Match
      Dim myAuthorITTopicID As Integer
      For Each matchInternalTopicID In matches
         InternalTopicID = matchInternalTopicID.Groups(1).Value
         If Not dictHyperlinkedTopics.ContainsKey(InternalTopicID) Then
            dictHyperlinkedTopics.Add(InternalTopicID, InternalTopicID)
            Logs.WriteLogDebug(2, "    Link to Topic: " + InternalTopicID)
         End If
      Next

      ' Repace hyperlink tokens with topic <href> tags
      For Each InternalTopicID In dictHyperlinkedTopics.Keys

         ' Get the Author-it ID for the mapped internal topic ID
         myAuthorITTopicID = GetAuthorITID(MergeMappingTable, InternalTopicID)
         If myAuthorITTopicID > 0 Then
            If objectService.CheckExists(myAuthorITTopicID) Then

               Dim TargetTopicObjectBrief As AuthorIT.API.Dto.ObjectBrief = objectService.GetObjectBrief(myAuthorITTopicID)
               If TargetTopicObjectBrief.ObjectType = AuthorIT.API.Dto.ObjectType.Topic Then

                  ' Create a link object for the target topic, using the description of the target topic
                  Dim myHyperlinkObjectID As Integer = GetHyperlinkObjectForTopic(objectService, hyperlinkService, TargetTopicObjectBrief, CurrentFolderID)
                  Logs.WriteLogDebug(2, "Creating a link to target topic " + TargetTopicObjectBrief.ObjectId.ToString + " using link object " + myHyperlinkObjectID.ToString)

                  ' Substitute in the hyperlink reference string. With no link object (0) the
                  ' token stays, and the unresolved placeholder is reported.
                  If myHyperlinkObjectID > 0 Then
                     pattern = "\[\[Ref:" + Regex.Escape(InternalTopicID) + ":(.*?)\]\]"
                     Logs.WriteLogDebug(3, "    Pattern String: " + pattern)
                     strReturnText = Regex.Replace(strReturnText, pattern, "<href id=" + Chr(34) + myHyperlinkObjectID.ToString + Chr(34) + ">${1}</href>", RegexOptions.IgnoreCase)
                  End If

               Else
                  Logs.WriteLogDebug(1, "WARNING: Mapped Author-it object is not a topic: " + myAuthorITTopicID.ToString)
               End If

            Else
               Logs.WriteLogDebug(1, "WARNING: Mapped Author-it object does not exist in library: " + myAuthorITTopicID.ToString)
            End If
         Else
            Logs.WriteLogDebug(1, "WARNING: Could not resolve mapping for internal ID: " + InternalTopicID)
         End If
      Next

      Return strReturnText
   End Function

   ''' <summary>
   ''' Works like ResolveInternalLinks, but the token already names a hyperlink object, so nothing
   ''' is created. Example: [[HLink:77:Help]] becomes &lt;href id="77"&gt;Help&lt;/href&gt; when 77
   ''' exists and is of type 11.
   ''' </summary>
   Function ResolveAuthorITLinks(ByRef objectService As AuthorIT.API.Services.ObjectCommon, ByRef hyperlinkService As AuthorIT.API.Services.Hyperlink, ByRef MergeMappingTable As String, ByRef TopicText As String, ByRef CurrentFolderID As Integer) As String
      ' This function converts a string containing internal Author-it links using hyperlink object IDs directly into <href> tags

      Dim strReturnText As String

      strReturnText = TopicText

      ' Create hyperlink tokens for cross-references
      Dim pattern As String = "\[\[HLink:(.*?):(.*?)\]\]"
      Logs.WriteLogDebug(3, "Pattern String: " + pattern)
      Dim matches As MatchCollection = Regex.Matches(strReturnText, pattern, RegexOptions.IgnoreCase)

      Logs.WriteLogDebug(3, "Number of matches: " + matches.Count.ToString)

      ' Identify the list of hyperlink objects linked to 
      Dim varHyperlinkID As Integer
      Dim matchHyperlinkObjectID As Match
      Dim dictHyperlinkObjectIDs As New Dictionary(Of String, String)
      For Each matchHyperlinkObjectID In matches

         ' Non-numeric IDs are logged, and their tokens stay in the text.
         If IsNumeric(matchHyperlinkObjectID.Groups(1).Value) Then
            varHyperlinkID = matchHyperlinkObjectID.Groups(1).Value
            ' The Integer ID is stored as a string key and is converted back to Integer in the
            ' loop below.
            If Not dictHyperlinkObjectIDs.ContainsKey(varHyperlinkID) Then
               dictHyperlinkObjectIDs.Add(varHyperlinkID, varHyperlinkID)
               Logs.WriteLogDebug(2, "    Hyperlink Object ID: " + varHyperlinkID.ToString)
            End If
         Else
            Logs.WriteLogDebug(1, "WARNING: Not a valid hyperlink object ID: " + matchHyperlinkObjectID.Groups(1).Value)
         End If
      Next

      ' Repace hyperlink tokens with topic <href> tags
      For Each varHyperlinkID In dictHyperlinkObjectIDs.Keys

         ' Check to ensure this is an actual hyperlink object ID
         If varHyperlinkID > 0 Then

            If objectService.CheckExists(varHyperlinkID) Then

               ' Type 11 is a hyperlink object.
               If objectService.GetObjectBrief(varHyperlinkID).ObjectType = 11 Then
                  Logs.WriteLogDebug(2, "Creating a link using link object " + varHyperlinkID.ToString)

                  ' Substitute in the hyperlink reference string
                  pattern = "\[\[HLink:" + varHyperlinkID.ToString + ":(.*?)\]\]"
                  Logs.WriteLogDebug(3, "    Pattern String: " + pattern)
                  strReturnText = Regex.Replace(strReturnText, pattern, "<href id=" + Chr(34) + varHyperlinkID.ToString + Chr(34) + ">${1}</href>", RegexOptions.IgnoreCase)

               Else
                  Logs.WriteLogDebug(1, "WARNING: Author-it object is not a hyperlink object: " + varHyperlinkID.ToString)
               End If
            Else
               Logs.WriteLogDebug(1, "WARNING: Author-it object does not exist in library: " + varHyperlinkID.ToString)
            End If

         Else
            Logs.WriteLogDebug(1, "WARNING: Not a valid hyperlink object ID: " + varHyperlinkID.ToString)
         End If
      Next

      Return strReturnText
   End Function

   ''' <summary>
   ''' Converts [[cs:ID]]text[[/cs]] into &lt;cs id="ID"&gt;text&lt;/cs&gt;. IDs found in CharStyles
   ''' keep their own ID. Every other token, including one with a non-numeric ID, gets the first key
   ''' of CharStyles. Text with no tokens is returned unchanged.
   ''' </summary>
   Function ApplyCharacterStyles(ByRef objectService As AuthorIT.API.Services.ObjectCommon, ByRef CharStyles As Dictionary(Of Integer, String), ByRef TopicText As String) As String
      Dim strReturnText As String

      strReturnText = TopicText

      ' Create topic format tokens
      Dim pattern As String = "\[\[CS:(.*?)\]\](.*?)\[\[/cs\]\]"
      Logs.WriteLogDebug(3, "Pattern String: " + pattern)
      Dim matches As MatchCollection = Regex.Matches(strReturnText, pattern, RegexOptions.IgnoreCase)
      Dim styleMatch As Match
      Dim intCharStyleID As Integer

      Logs.WriteLogDebug(3, "Number of matches: " + matches.Count.ToString)

      ' Identify the list of character style IDs we need to resolve
      If matches.Count >= 1 Then

         ' Resolve the set of distinct styles
         Dim dictStyleIDs As New Dictionary(Of String, String)
         For Each styleMatch In matches
            If IsNumeric(styleMatch.Groups(1).Value) Then
               intCharStyleID = styleMatch.Groups(1).Value
               If CharStyles.ContainsKey(intCharStyleID) Then
                  If Not dictStyleIDs.ContainsKey(intCharStyleID) Then
                     dictStyleIDs.Add(intCharStyleID, intCharStyleID)
                     Logs.WriteLogDebug(2, "    Style: " + intCharStyleID.ToString)
                  End If
               Else
                  Logs.WriteLogDebug(1, "WARNING: Not a valid character style object ID: " + intCharStyleID.ToString)
               End If
            Else
               Logs.WriteLogDebug(1, "WARNING: Not a valid style object ID: " + styleMatch.Groups(1).Value)
            End If
         Next

         ' Replace the custom topic tags with standard <cs> tags
         For Each intCharStyleID In dictStyleIDs.Keys
            Logs.WriteLogDebug(2, "Applying character style: " + intCharStyleID.ToString)
            pattern = "\[\[cs:" + intCharStyleID.ToString + "\]\](.*?)\[\[/cs\]\]"
            Logs.WriteLogDebug(3, "    Pattern String: " + pattern)
            strReturnText = Regex.Replace(strReturnText, pattern, "<cs id=" + Chr(34) + intCharStyleID.ToString + Chr(34) + ">${1}</cs>", RegexOptions.IgnoreCase)
         Next

         ' Any unmatched tokens, apply the first character style
         Logs.WriteLogDebug(2, "Applying default character style to unresolved styles: " + CharStyles.First.Key.ToString)
         pattern = "\[\[cs:.*?\]\](.*?)\[\[/cs\]\]"
         Logs.WriteLogDebug(3, "    Pattern String: " + pattern)
         ' CharStyles.First throws if CharStyles is empty; this line is reached only when at least
         ' one token matched. Example: with CharStyles keys 5 then 9, [[cs:9]]x[[/cs]] becomes <cs
         ' id="9">x</cs>, and [[cs:77]]y[[/cs]] becomes <cs id="5">y</cs>.
         strReturnText = Regex.Replace(strReturnText, pattern, "<cs id=" + Chr(34) + CharStyles.First.Key.ToString + Chr(34) + ">${1}</cs>", RegexOptions.IgnoreCase)


      End If


      Return strReturnText
   End Function

   ''' <summary>
   ''' Returns the ID of a hyperlink object that targets the topic. This is the first type 11 object
   ''' related through TopicLink, or a new one named after the topic's description and placed in
   ''' CurrentFolderID. Reuse avoids a new link object for every reference to the same topic.
   ''' </summary>
   Function GetHyperlinkObjectForTopic(ByRef objectService As AuthorIT.API.Services.ObjectCommon, ByRef hyperlinkService As AuthorIT.API.Services.Hyperlink, ByRef TargetTopicObject As AuthorIT.API.Dto.ObjectBrief, ByRef CurrentFolderID As Integer) As Integer

      Dim lstRelatedObjects As List(Of AuthorIT.API.Dto.ObjectBrief) = objectService.GetRelated(TargetTopicObject.ObjectId, AuthorIT.API.Dto.ObjectRelationship.TopicLink)
      Dim objRelatedObject As AuthorIT.API.Dto.ObjectBrief
      Dim objLinkObject As AuthorIT.API.Dto.ObjectBrief = Nothing
      Dim bolHyperlinkFound As Boolean = False
      Dim intLinkObjectID As Integer

      ' Check the target topic to see if we've already created a hyperlink object for this target topic
      For Each objRelatedObject In lstRelatedObjects
         Logs.WriteLogDebug(4, "    Related Object: " + objRelatedObject.ObjectId.ToString + ", Object Type: " + CStr(objRelatedObject.ObjectType))
         If objRelatedObject.ObjectType = 11 Then
            objLinkObject = objRelatedObject
            bolHyperlinkFound = True
            Exit For
         End If
      Next
      If bolHyperlinkFound Then
         ' If an existing hyperlink object found, use that as the <href> target
         Logs.WriteLogDebug(2, "Hyperlink object found for target topic " + TargetTopicObject.ObjectId.ToString + ": " + objLinkObject.ObjectId.ToString)
         intLinkObjectID = objLinkObject.ObjectId
      Else
         ' If a hyperlink object doesn't exist, create it.
         ' Set up target objects array
         Logs.WriteLogDebug(2, "Hyperlink object not found for target topic " + TargetTopicObject.ObjectId.ToString)
         Dim TargetObjects As New List(Of Integer)
         TargetObjects.Add(TargetTopicObject.ObjectId)

         ' Create the new link object
         Dim myHyperlinkObject As New AuthorIT.API.Dto.Hyperlink
         myHyperlinkObject.Description = TargetTopicObject.Description
         myHyperlinkObject.TopicTargets = TargetObjects
         myHyperlinkObject.FolderId = CurrentFolderID

         ' A failed Create is logged and not rethrown. The ID is then read from the object that
         ' was sent.
         Try
            myHyperlinkObject = hyperlinkService.Create(myHyperlinkObject)
            Logs.WriteLogDebug(2, "    Hyperlink object created: " + myHyperlinkObject.ObjectId.ToString)
         Catch ex As Exception
            Logs.WriteLogDebug(1, "ERROR: Could not create hyperlink object for target topic " + TargetTopicObject.ObjectId.ToString + ": " + ex.Message)
         End Try

         ' Use the newly created hyperlink object as the href target
         intLinkObjectID = myHyperlinkObject.ObjectId
      End If
      Return intLinkObjectID

   End Function

End Module
