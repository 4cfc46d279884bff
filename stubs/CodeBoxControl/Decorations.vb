' Stand-in for the CodeBox control's decorations. Only the members that Snippets uses.
Namespace Decorations

    Public Enum EDecorationType
        TextColor
        Hilight
    End Enum

    Public MustInherit Class Decoration
        Public Property Brush As Brush
        Public Property DecorationType As EDecorationType = EDecorationType.TextColor
    End Class

    Public Class RegexDecoration
        Inherits Decoration
        Public Property RegexString As String
    End Class

    Public Class MultiRegexWordDecoration
        Inherits Decoration
        Public ReadOnly Property Words As New List(Of String)
    End Class

End Namespace
