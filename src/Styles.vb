Imports System.Xml

Module Styles

   ''' <summary>
   ''' Finds paragraph elements (StyleType "PARA") or character elements (any other value) whose id
   ''' equals FindStyle and whose text matches FindText. It then sets their id to ReplaceStyle or,
   ''' for character styles with RemoveStyle, unwraps them. With PerformReplace False it only sets
   ''' StyleFound, returning at the first match without assigning strOutputTopicText. Exceptions are
   ''' shown in a message box and not rethrown, which leaves strOutputTopicText unchanged.
   ''' </summary>
   Sub FindAndReplaceStyles(ByVal PerformReplace As Boolean, ByVal strInputTopicText As String, ByRef strOutputTopicText As String, ByVal StyleType As String, ByVal FindStyle As String, ByVal RemoveStyle As Boolean, ByVal ReplaceStyle As String, ByVal FindText As String, ByVal ExactMatch As Boolean, ByVal MatchCase As Boolean, ByRef StyleFound As Boolean, ByRef ReplaceCount As Integer)
      Try
         ' Assume no style is found, and set to true when found.
         StyleFound = False

         ' If removal is checked, set the style to blank.
         If RemoveStyle = True Then
            ReplaceStyle = ""
         End If

         Logs.WriteLogDebug(3, "Inside Styles.ReplaceStyles()")
         Logs.WriteLogDebug(3, "Style Type: " + StyleType)
         Logs.WriteLogDebug(3, "Input XML: " + strInputTopicText)
         Logs.WriteLogDebug(3, "Finding Style:" + FindStyle)
         Logs.WriteLogDebug(3, "Replacing with Style: " + ReplaceStyle)
         Logs.WriteLogDebug(3, "Match Text: " + FindText)
         Logs.WriteLogDebug(3, "Exact Match: " + CStr(ExactMatch))
         Logs.WriteLogDebug(3, "Match Case: " + CStr(MatchCase))
      
         ' Create XML DOM
         Dim XMLDoc As New XmlDocument
         Dim XMLns As New XmlNamespaceManager(XMLDoc.NameTable)
         LoadXMLstring(strInputTopicText, XMLDoc, XMLns)

         ' Select the nodes in the XML with the style attribute in them
         Dim TextXPath As String
         ' FindStyle goes inside a double-quoted XPath literal, so a value containing a double
         ' quote makes SelectNodes throw.
         If StyleType = "PARA" Then
            TextXPath = "Text//p[@id = " + Chr(34) + FindStyle + Chr(34) + "]"
         Else
            TextXPath = "Text//cs[@id = " + Chr(34) + FindStyle + Chr(34) + "]"
         End If
         Logs.WriteLogDebug(2, "Find String: " + TextXPath)
         Dim TextNodes As XmlNodeList = XMLDoc.SelectNodes(TextXPath, XMLns)

         Dim iTotalNodes As Integer = TextNodes.Count()
         Logs.WriteLogDebug(3, "Processing " + iTotalNodes.ToString + " items with style...")
         Dim i As Integer = 1
         ReplaceCount = 0
         Dim OldTotalNodes As Long = -1

         ' Loop through the XML nodes of interest...
         While iTotalNodes <> OldTotalNodes
            OldTotalNodes = iTotalNodes
            i = 1
            For Each TextNode As XmlNode In TextNodes
               Logs.WriteLogDebug(12, "    TextNode.InnerText.ToString: " + TextNode.InnerText)
               ' Get the InnerText of the XML node
               Dim NodeMatchText As Boolean
               ' An empty FindText matches every node with the style.
               If FindText <> "" Then
                  ' Check to see if Find Text matches in Node InnerText
                  If ExactMatch = True Then
                     ' Find Exacy Text match
                     If MatchCase = True Then
                        ' Find exact, match case match.
                        If StrComp(TextNode.InnerText, FindText, CompareMethod.Binary) = 0 Then
                           NodeMatchText = True
                        Else
                           NodeMatchText = False
                        End If
                     Else
                        ' Find exact, not case-sensitive
                        If StrComp(TextNode.InnerText, FindText, CompareMethod.Text) = 0 Then
                           NodeMatchText = True
                        Else
                           NodeMatchText = False
                        End If
                     End If
                  Else
                     ' Containing match
                     If MatchCase = True Then
                        ' Match case, containing match
                        If InStr(TextNode.InnerText, FindText, CompareMethod.Binary) > 0 Then
                           NodeMatchText = True
                        Else
                           NodeMatchText = False
                        End If
                     Else
                        ' Not case-sensitive, containing match
                        If InStr(TextNode.InnerText, FindText, CompareMethod.Text) > 0 Then
                           NodeMatchText = True
                        Else
                           NodeMatchText = False
                        End If
                     End If
                  End If
               Else
                  ' Match blank text - default to true
                  NodeMatchText = True
               End If

               ' If existance check-only, return flag and exit sub.
               If NodeMatchText = True And PerformReplace = False Then
                  Logs.WriteLogDebug(2, "Style found, but not replacing. Exiting sub.")
                  StyleFound = True
                  Exit Sub
               End If

               ' If desired style and text are found, replace it or remove it.
               If NodeMatchText = True Then

                  ' Set the flag to true to indicate that the style has been found.
                  StyleFound = True

                  ' For paragraph styles, removal goes to the branch below and sets the id to an
                  ' empty string.
                  If StyleType = "CHAR" And ReplaceStyle = "" Then
                     ' Replace a character style with nothing - remove the style.
                     Dim myPrevNode As XmlNode = TextNode.ParentNode
                     If Not myPrevNode Is Nothing Then

                        ' Capture the current text value
                        Dim strCharStyleText As String = TextNode.InnerXml
                        Logs.WriteLogDebug(2, "Char Style Text: " + strCharStyleText)

                        ' Replace the old character style text with the plain text
                        Logs.WriteLogDebug(2, "PrevNode - PrevNode.InnerXML: " + myPrevNode.InnerXml)
                        ' The unwrap is a string replace on the parent's InnerXml. It only takes
                        ' effect when the element serializes as exactly this text, with id as its
                        ' only attribute. Every identical span in that parent is unwrapped at
                        ' once, and each one is counted by the length it took away.
                        Dim strFindText As String = "<cs id=" + Chr(34) + FindStyle + Chr(34) + ">" + strCharStyleText + "</cs>"
                        Logs.WriteLogDebug(2, "Replace Match: '" + strFindText + "'")
                        Dim strReplaceText As String = Replace(myPrevNode.InnerXml, strFindText, strCharStyleText)
                        Logs.WriteLogDebug(2, "Replace Text:                 " + strReplaceText)
                        ReplaceCount = ReplaceCount + (Len(myPrevNode.InnerXml) - Len(strReplaceText)) \ (Len(strFindText) - Len(strCharStyleText))
                        myPrevNode.InnerXml = strReplaceText
                     Else
                        Logs.WriteLogDebug(2, "ERROR: PrevNode is NOTHING")
                     End If

                  Else
                     ' Replace the style with the replacement style.
                     TextNode.Attributes("id").Value = ReplaceStyle
                     ReplaceCount = ReplaceCount + 1
                  End If

               End If
               i = i + 1
            Next
            TextNodes = XMLDoc.SelectNodes(TextXPath, XMLns)
            iTotalNodes = TextNodes.Count()
         End While

         Logs.WriteLogDebug(2, ReplaceCount.ToString + " styles replaced.")


         ' Return string
         strOutputTopicText = XMLDoc.OuterXml
         Logs.WriteLogDebug(3, "Output XML: " + strOutputTopicText)

         ' Release references to memory
         TextNodes = Nothing

      Catch ex As Exception
         MsgBox("Plugin error: " + ex.Message, MsgBoxStyle.Exclamation, sysvars.APP_NAME)
      End Try

   End Sub


   ''' <summary>
   ''' Adds every paragraph and character style to the dictionaries passed in. Dictionary.Add throws
   ''' on a key already present, so they should start empty. The order of CharStyles matters,
   ''' because ApplyCharacterStyles uses its first key as the fallback style.
   ''' </summary>
   Public Sub GetStyles(ByRef styleService As AuthorIT.API.Services.Style, ParaStyles As Dictionary(Of Integer, String), ByRef CharStyles As Dictionary(Of Integer, String), ByRef TestMode As Boolean)

      ' Get the list of available styles
      Dim ParaStyleList As IList(Of AuthorIT.API.Dto.StyleInfoItem) = styleService.GetStyleList(AuthorIT.API.Dto.StyleTypeFilter.Paragraph)
      For Each Style As AuthorIT.API.Dto.StyleInfoItem In ParaStyleList
         Logs.WriteLogDebug(2, "    Paragraph Style: " + Style.Description + " (" + Style.Id.ToString + ")")
         ParaStyles.Add(Style.Id, Style.Description)
      Next

      Dim CharStyleList As IList(Of AuthorIT.API.Dto.StyleInfoItem) = styleService.GetStyleList(AuthorIT.API.Dto.StyleTypeFilter.Character)
      For Each Style As AuthorIT.API.Dto.StyleInfoItem In CharStyleList
         Logs.WriteLogDebug(2, "    Character Style: " + Style.Description + " (" + Style.Id.ToString + ")")
         CharStyles.Add(Style.Id, Style.Description)
      Next

      Logs.WriteLogDebug(1, "Finished loading styles.")

   End Sub

End Module
