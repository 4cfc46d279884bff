' Stand-in for the CodeBox control's decorations: each finds its ranges in the text by a regular
' expression, and CodeBox paints them with its Brush. Only the members that Snippets uses.
Namespace Decorations

    Public Enum EDecorationType
        TextColor
        Hilight
    End Enum

    Public MustInherit Class Decoration
        Public Property Brush As Brush
        Public Property DecorationType As EDecorationType = EDecorationType.TextColor

        Protected MustOverride ReadOnly Property Pattern As String

        Friend Function Matches(text As String) As MatchCollection
            Return Regex.Matches(text, Pattern)
        End Function
    End Class

    Public Class RegexDecoration
        Inherits Decoration
        Public Property RegexString As String

        Protected Overrides ReadOnly Property Pattern As String
            Get
                Return RegexString
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Finds each of Words where it stands as a whole word.
    ''' </summary>
    Public Class MultiRegexWordDecoration
        Inherits Decoration
        Public ReadOnly Property Words As New List(Of String)

        Protected Overrides ReadOnly Property Pattern As String
            Get
                Return "(?<!\w)(" & String.Join("|", Words) & ")(?!\w)"
            End Get
        End Property
    End Class

End Namespace
