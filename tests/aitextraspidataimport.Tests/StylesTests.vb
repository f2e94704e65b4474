''' <summary>
''' Runs Styles.FindAndReplaceStyles on one topic's XML in three ways. Paragraph style 1 becomes 2
''' only in the paragraph matching "Change", character style 20 is removed with its text kept, and
''' an id absent from the text reports not found. The found flag, count and output are ByRef
''' results.
''' </summary>
Public Class StylesTests

    Private Const TopicText As String = "<Text><p id=""1"">Keep me</p><p id=""1"">Change me</p><p id=""2"">A <cs id=""20"">bold</cs> <cs id=""21"">word</cs></p></Text>"

    <Fact>
    Public Sub FindAndReplaceStylesReplacesAParagraphStyleAndRemovesACharacterStyle()
        NewFolder()
        Dim output As String = ""
        Dim found As Boolean
        Dim count As Integer

        Styles.FindAndReplaceStyles(True, TopicText, output, "PARA", "1", False, "2", "Change", False, True, found, count)
        Assert.True(found)
        Assert.Equal(1, count)
        Assert.Equal("<Text><p id=""1"">Keep me</p><p id=""2"">Change me</p><p id=""2"">A <cs id=""20"">bold</cs> <cs id=""21"">word</cs></p></Text>", output)

        Styles.FindAndReplaceStyles(True, TopicText, output, "CHAR", "20", True, "", "", False, False, found, count)
        Assert.True(found)
        Assert.Equal("<Text><p id=""1"">Keep me</p><p id=""1"">Change me</p><p id=""2"">A bold <cs id=""21"">word</cs></p></Text>", output)

        Styles.FindAndReplaceStyles(False, TopicText, output, "CHAR", "22", True, "", "", False, False, found, count)
        Assert.False(found)
    End Sub

End Class
