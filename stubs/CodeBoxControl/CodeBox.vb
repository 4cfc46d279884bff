' Stand-in for the CodeBox control that MainWindow.xaml names: a TextBox that draws its own text
' with its Decorations applied. Only the members that Snippets uses.
Public Class CodeBox
    Inherits TextBox

    Public ReadOnly Property Decorations As New List(Of CodeBoxControl.Decorations.Decoration)

    Public Sub New()
        ' The TextBox's own text and background are made transparent, so that only what OnRender
        ' draws beneath them shows; the caret keeps a visible colour.
        Foreground = Brushes.Transparent
        Background = Brushes.Transparent
        CaretBrush = Brushes.Black
        MyBase.AddHandler(ScrollViewer.ScrollChangedEvent, New ScrollChangedEventHandler(Sub(sender, e) InvalidateVisual()))
    End Sub

    Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
        MyBase.OnTextChanged(e)
        InvalidateVisual()
    End Sub

    Protected Overrides Sub OnRender(dc As DrawingContext)
        dc.DrawRectangle(Brushes.White, Nothing, New Rect(RenderSize))
        ' The first character's place already follows the padding and the scroll offset.
        Dim first As Rect = GetRectFromCharacterIndex(0)
        If String.IsNullOrEmpty(Text) OrElse first.IsEmpty Then
            Return
        End If
        Dim ft As New FormattedText(Text, CultureInfo.CurrentCulture, FlowDirection, _
                                    New Typeface(FontFamily, FontStyle, FontWeight, FontStretch), _
                                    FontSize, Brushes.Black, VisualTreeHelper.GetDpi(Me).PixelsPerDip)
        dc.PushClip(New RectangleGeometry(New Rect(RenderSize)))
        For Each d In Decorations
            For Each m As Match In d.Matches(Text)
                If d.DecorationType = CodeBoxControl.Decorations.EDecorationType.Hilight Then
                    dc.DrawGeometry(d.Brush, Nothing, ft.BuildHighlightGeometry(first.TopLeft, m.Index, m.Length))
                Else
                    ft.SetForegroundBrush(d.Brush, m.Index, m.Length)
                End If
            Next
        Next
        dc.DrawText(ft, first.TopLeft)
        dc.Pop()
    End Sub
End Class
