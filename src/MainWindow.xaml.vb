' Code-behind for a snippet-editing window that forwards button clicks, search input, grid
' selection and editor text to a MainWindowViewModel, which the window also uses as its
' DataContext. The constructor creates the view model before InitCodeBox, because syntax
' highlighting loads its keyword list from that view model. A parameter list box snaps each click
' to one comma-separated token. That token decides whether the bulk delete, replace and rename
' buttons are enabled, and it is the name passed to those commands.
Imports System.Windows
Imports System.Windows.Controls
Imports CodeBoxControl
Imports CodeBoxControl.Decorations
Imports System.Windows.Media

Public Class MainWindow
    Private WithEvents vm As MainWindowViewModel

    ''' <summary>
    ''' Holds the raw, untrimmed selection from the parameter box, kept current by its
    ''' SelectionChanged handler and used as the old name on rename.
    ''' </summary>
    Private ParamSelection As String = ""

    Public Sub New()
        InitializeComponent()
        vm = New MainWindowViewModel

        Me.DataContext = vm
        InitCodeBox()
        'Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub btnNew_Click(sender As Object, e As RoutedEventArgs) Handles btnNew.Click
        vm.NewCommand()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As RoutedEventArgs) Handles btnSave.Click
        ' Moving focus off the editors first lets any binding that updates on lost focus push its
        ' value before saving.
        btnDelete.Focus()
        vm.SaveCommand()
        MsgBox("保存成功", MsgBoxStyle.OkOnly)
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As RoutedEventArgs) Handles btnDelete.Click
        vm.DeleteCommand()
    End Sub

    Private Sub btnReplaceAll_Click(sender As Object, e As RoutedEventArgs) Handles btnReplaceAll.Click
        vm.ReplaceAllCommand(tbParams.SelectedText.Trim)
    End Sub


    Private Sub btnDeleteAll_Click(sender As Object, e As RoutedEventArgs) Handles btnDeleteAll.Click
        vm.DeleteAllCommand(tbParams.SelectedText.Trim)
    End Sub

    Private Sub btnReplace_Click(sender As Object, e As RoutedEventArgs) Handles btnReplace.Click
        vm.ReplaceCommand(tbCode.SelectedText, tbCode.SelectionStart, tbCode.SelectionLength)
    End Sub


    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        vm.WriteCommand()
    End Sub

    Private Sub tbSearch_TextChanged(sender As Object, e As TextChangedEventArgs) Handles tbSearch.TextChanged
        ' A semicolon switches to the full search; every semicolon is removed before the text is
        ' passed.
        If tbSearch.Text.Contains(";") Then
            vm.SearchFullCommand(tbSearch.Text.Replace(";", ""), cbSearchType.Text)
        Else
            vm.SearchCommand(tbSearch.Text, cbSearchType.Text)
        End If
    End Sub

    Private Sub cbSearchType_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If tbSearch.Text.Contains(";") Then
            ' SelectedValue is read because the combo's Text may not yet reflect the new selection
            ' while this event runs.
            vm.SearchFullCommand(tbSearch.Text.Replace(";", ""), cbSearchType.SelectedValue)
        Else
            vm.SearchCommand(tbSearch.Text, cbSearchType.SelectedValue)
        End If
    End Sub

    Private Sub dg_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles dg.MouseUp
        If dg.SelectedItems.Count > 0 Then
            vm.SelectionChangedCommand(dg.SelectedItem)
        End If
    End Sub

    Private Sub btnRename_Click(sender As Object, e As RoutedEventArgs) Handles btnRename.Click
        Dim strTitle As String = InputBox("请输入新的标签名", "新的标签")
        ' InputBox returns an empty string on cancel, so cancelling and entering nothing both
        ' abort the rename.
        If strTitle.Length = 0 Then
            Return
        End If
        vm.RenameCommand(ParamSelection, strTitle)
    End Sub


    Private Sub tbParams_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles tbParams.PreviewMouseLeftButtonUp
        ' Expands the caret to the enclosing token: for "ab,cde,f" with the caret at 4, "ab" gives
        ' 0 to 3 (no match), then "cde" gives 3 to 7, selecting start 3 and length 3. A caret at 3
        ' already satisfies the first token's test, so "ab" is picked.
        Dim arrParams() As String = tbParams.Text.Split(",".ToCharArray())
        Dim intStart As Integer = 0
        Dim intCursor As Integer = 0
        For Each s As String In arrParams
            intStart = intCursor
            intCursor += s.Length + 1
            If intStart <= tbParams.SelectionStart And intCursor >= tbParams.SelectionStart Then
                tbParams.SelectionStart = intStart
                ' The minus one drops the comma counted into intCursor.
                tbParams.SelectionLength = intCursor - intStart - 1
                Exit For
            End If
        Next
    End Sub

    Private Sub tbParams_SelectionChanged(sender As Object, e As RoutedEventArgs) Handles tbParams.SelectionChanged
        ' The three bulk buttons stay disabled until some parameter text is selected.
        btnDeleteAll.IsEnabled = tbParams.SelectionLength > 0
        btnReplaceAll.IsEnabled = tbParams.SelectionLength > 0
        btnRename.IsEnabled = tbParams.SelectionLength > 0
        ParamSelection = tbParams.SelectedText
    End Sub

    Private Sub tbCode_TextChanged(sender As Object, e As TextChangedEventArgs) Handles tbCode.TextChanged
        ' Every edit sends the whole editor text, not just the change.
        vm.SnippetTextChangedCommand(tbCode.Text)
    End Sub

    Private Sub tbCode_SelectionChanged(sender As Object, e As RoutedEventArgs) Handles tbCode.SelectionChanged
        btnReplace.IsEnabled = tbCode.SelectionLength > 0
    End Sub


    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        ' Clearing the search box raises its TextChanged, which reruns the search with both fields
        ' empty.
        cbSearchType.Text = ""
        tbSearch.Text = ""
    End Sub

    Private Sub InitCodeBox()

        tbCode.Decorations.Clear()

        Dim wordDecoration = New MultiRegexWordDecoration() With {.Brush = New SolidColorBrush(Colors.Blue)}
        wordDecoration.Words.AddRange(vm.GetBlueKeyWords())
        tbCode.Decorations.Add(wordDecoration)


        ' The lazy match colours two strings on one line separately, an empty "" pair too.
        Dim decorationString = New RegexDecoration() With {.Brush = Brushes.IndianRed, .RegexString = """.*?"""}
        tbCode.Decorations.Add(decorationString)

        Dim decorationComment = New RegexDecoration() With {.Brush = Brushes.Green, .RegexString = "'.*"}
        tbCode.Decorations.Add(decorationComment)

        ' The lazy "@.+?@" highlights "@a@ @b@" as two parameters. It needs at least one character
        ' between the signs, so "@@" is not highlighted.
        Dim decorationParams = New RegexDecoration() With {.DecorationType = EDecorationType.Hilight, .Brush = Brushes.WhiteSmoke, .RegexString = "@.+?@"}
        tbCode.Decorations.Add(decorationParams)
    End Sub

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' Places the window against the bottom-right of the work area: for a 1920-wide area and a
        ' 400-wide window, Left is 1520.
        Me.Left = SystemParameters.WorkArea.Width - Me.Width
        Me.Top = SystemParameters.WorkArea.Height - Me.Height

    End Sub

    Private Sub tbPath_Click(sender As Object, e As RoutedEventArgs)
        ' Whatever folder is entered gets the fixed file name appended; on cancel only the
        ' backslash and that name remain.
        gSnippets.SnippetPath = InputBox("请输入我的代码段文件夹。", "", "d:\Users\someone\Documents\Visual Studio 2010\Code Snippets\Visual Basic\My Code Snippets") & "\tempSnippet.snippet"
    End Sub

End Class
