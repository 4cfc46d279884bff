' Stand-in for the CodeBox control that MainWindow.xaml names: a TextBox with a list of
' Decorations. Only the members that Snippets uses.
Public Class CodeBox
    Inherits TextBox

    Public ReadOnly Property Decorations As New List(Of CodeBoxControl.Decorations.Decoration)
End Class
