''' <summary>
''' Plain data holder with three read-write properties, each backed by a private field: a type label
''' string, a text string and a Boolean flag. Nothing here validates or acts on them, so the strings
''' start as Nothing and the flag as False.
''' </summary>
Public Class TextFragment

    Private pFragmentType As String

    Property FragmentType() As String
        Get
            Return pFragmentType
        End Get
        Set(ByVal value As String)
            pFragmentType = value
        End Set
    End Property

    Private pText As String

    Property Text() As String
        Get
            Return pText
        End Get
        Set(ByVal value As String)
            pText = value
        End Set
    End Property

    Private pDeleteIfResolvedToBlank As Boolean

    Property DeleteIfResolvedToBlank() As Boolean
        Get
            Return pDeleteIfResolvedToBlank
        End Get
        Set(ByVal value As Boolean)
            pDeleteIfResolvedToBlank = value
        End Set
    End Property

End Class
