''' <summary>
''' The view model's jobs, called as MainWindow calls them. gSnippets and its data file are shared,
''' so the tests stand in one class and never run in parallel.
''' </summary>
Public Class MainWindowViewModelTests

    ''' <summary>
    ''' Without a data file, loading starts an empty list, so each test begins with no saved
    ''' snippets.
    ''' </summary>
    Public Sub New()
        File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Snippets.xml"))
    End Sub

    ' What the edit fields and 保存 do for a new snippet.
    Private Shared Function AddSnippet(vm As MainWindowViewModel, name As String, comment As String, type As String) As SnippetInfo
        ' NewCommand puts a blank snippet in SelectedSnippet; the fields are filled on that object
        ' and SaveCommand stores it, so the returned object is the one in the list.
        vm.NewCommand()
        Dim s = vm.SelectedSnippet
        s.Name = name
        s.Comment = comment
        s.SnippetType = type
        vm.SaveCommand()
        Return s
    End Function

    ''' <summary>
    ''' Joins the names with commas so a list and its order are checked in one assert.
    ''' </summary>
    Private Shared Function Names(list As IEnumerable(Of SnippetInfo)) As String
        Return String.Join(",", list.Select(Function(s) s.Name))
    End Function

    ''' <summary>
    ''' Opens a snippet that is in no list, so the text commands act on it without touching the data
    ''' file.
    ''' </summary>
    Private Shared Function Opened(text As String, params As String) As MainWindowViewModel
        Dim vm As New MainWindowViewModel
        vm.SelectionChangedCommand(New SnippetInfo With {.SnippetText = text, .Params = params})
        Return vm
    End Function

    <Fact>
    Public Sub StartLoadsWhatWasSaved()
        Assert.Empty(New MainWindowViewModel().SnippetList)
        Dim first As New MainWindowViewModel
        AddSnippet(first, "Loop", "for each", "VB")
        AddSnippet(first, "Plain", "", "")

        ' A fresh view model loads what the first one saved; each type is listed once, here with
        ' "" before "VB", and nothing is opened.
        Dim vm As New MainWindowViewModel
        Assert.Equal("Loop,Plain", Names(vm.SnippetList))
        Assert.Equal({"", "VB"}, vm.SnippetTypeList)
        Assert.Equal("", vm.SelectedSnippet.Name)
        Assert.False(vm.IsEdit)
    End Sub

    <Fact>
    Public Sub SaveAddsNewEvenWhileSearchingAndSavesOpenedInPlace()
        Dim vm As New MainWindowViewModel
        vm.SearchCommand("nothing", "")
        ' Saving a new snippet appends it even though the search before matched nothing, and a new
        ' blank snippet takes its place.
        Dim s = AddSnippet(vm, "Loop", "for", "")
        Assert.Equal("Loop", Names(vm.SnippetList))
        Assert.NotSame(s, vm.SelectedSnippet)

        vm.SelectionChangedCommand(s)
        s.Comment = "for each"
        ' Saving an opened snippet rewrites it in place; Single below fails if a second copy was
        ' added.
        vm.SaveCommand()

        Dim again As New MainWindowViewModel
        Assert.Equal("for each", again.SnippetList.Single.Comment)
        Assert.False(vm.IsEdit)
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheSearchedSnippetFromListAndFile()
        Dim vm As New MainWindowViewModel
        AddSnippet(vm, "Keep", "", "")
        AddSnippet(vm, "Drop", "", "")
        vm.SearchCommand("drop", "")
        vm.SelectionChangedCommand(vm.SnippetList.Single)
        vm.DeleteCommand()

        Assert.Equal("Keep", Names(vm.SnippetList))
        Assert.Equal("Keep", Names(New MainWindowViewModel().SnippetList))
    End Sub

    <Fact>
    Public Sub OpenShowsTheClickedSnippetAndIgnoresNoRow()
        Dim vm As New MainWindowViewModel
        Dim s = AddSnippet(vm, "Loop", "", "")
        vm.SelectionChangedCommand(s)
        vm.SelectionChangedCommand(Nothing)
        Assert.Same(s, vm.SelectedSnippet)
        Assert.True(vm.IsEdit)
    End Sub

    <Fact>
    Public Sub SearchMatchesNameOrCommentIgnoringCaseWithinTheType()
        Dim vm As New MainWindowViewModel
        AddSnippet(vm, "ReadFile", "", "IO")
        AddSnippet(vm, "Loop", "reads lines", "IO")
        AddSnippet(vm, "Reader", "", "")

        ' "READ" finds ReadFile by its name and Loop by its comment "reads lines"; Reader is left
        ' out because its type is not IO.
        vm.SearchCommand("READ", "IO")
        Assert.Equal("ReadFile,Loop", Names(vm.SnippetList))
        ' An empty type matches only snippets whose type is empty, not every type.
        vm.SearchCommand("read", "")
        Assert.Equal("Reader", Names(vm.SnippetList))
        vm.SelectionChangedCommand(vm.SnippetList.Single)
        ' Searching narrows the snippets but not the type list.
        Assert.Equal({"", "IO"}, vm.SnippetTypeList)
    End Sub

    <Fact>
    Public Sub ExactSearchMatchesTheWholeNameIgnoringCase()
        Dim vm As New MainWindowViewModel
        AddSnippet(vm, "Loop", "", "VB")
        AddSnippet(vm, "LoopAll", "", "VB")

        vm.SearchFullCommand("loop", "VB")
        Assert.Equal("Loop", Names(vm.SnippetList))
        ' LoopAll does not match, and with type "" nothing does, since both are VB.
        vm.SearchFullCommand("loop", "")
        Assert.Empty(vm.SnippetList)
    End Sub

    <Fact>
    Public Sub ReplaceMarksTheSelectionAndRebuildsTheParameters()
        Dim vm = Opened("Dim x = y + @y@", "")
        ' Start 4 and length 1 pick the x after "Dim "; the lone y stays plain, and Params is
        ' rebuilt as " name ," for each marked name.
        vm.ReplaceCommand("x", 4, 1)
        Assert.Equal("Dim @x@ = y + @y@", vm.SelectedSnippet.SnippetText)
        Assert.Equal(" x , y ,", vm.SelectedSnippet.Params)
    End Sub

    <Fact>
    Public Sub ReplaceAllWrapsEveryOtherOccurrenceOnce()
        Dim vm = Opened("x = @x@ + x", " x ,")
        ' Plain x's are wrapped, while @x@ is kept as it is and not wrapped twice.
        vm.ReplaceAllCommand("x")
        Assert.Equal("@x@ = @x@ + @x@", vm.SelectedSnippet.SnippetText)
    End Sub

    <Fact>
    Public Sub DeleteAllUnmarksTheParameter()
        Dim vm = Opened("@x@ + @y@", " x , y ,")
        vm.DeleteAllCommand("x")
        Assert.Equal("x + @y@", vm.SelectedSnippet.SnippetText)
        Assert.Equal(" y ,", vm.SelectedSnippet.Params)
    End Sub

    <Fact>
    Public Sub RenameChangesCodeAndParameters()
        Dim vm = Opened("@x@ + @y@", " x , y ,")
        ' The old name is passed as it stands in Params, spaces included, and the new one bare.
        vm.RenameCommand(" x ", "z")
        Assert.Equal("@z@ + @y@", vm.SelectedSnippet.SnippetText)
        Assert.Equal(" z , y ,", vm.SelectedSnippet.Params)
    End Sub

    <Fact>
    Public Sub CodeEditsReachTheOpenSnippet()
        Dim vm = Opened("", "")
        vm.SnippetTextChangedCommand("Dim a")
        Assert.Equal("Dim a", vm.SelectedSnippet.SnippetText)
    End Sub

    <Fact>
    Public Sub WriteGivesAVisualStudioSnippetFile()
        Dim vm = Opened("Dim @x@ = @y@", " x , y ,")
        vm.SelectedSnippet.Name = "dimx"
        vm.SelectedSnippet.Comment = "declares x"
        ' Writing saves to SnippetPath, so it is set first.
        gSnippets.SnippetPath = Path.Combine(Path.GetTempPath(), "tempSnippet.snippet")
        vm.WriteCommand()

        ' The written elements are looked up under this namespace.
        Dim ns As XNamespace = "http://schemas.microsoft.com/VisualStudio/2005/CodeSnippet"
        Dim doc = XDocument.Load(gSnippets.SnippetPath)
        Assert.Equal("dimx", doc.Descendants(ns + "Title").Single.Value)
        Assert.Equal("dimx", doc.Descendants(ns + "Shortcut").Single.Value)
        Assert.Equal("declares x", doc.Descendants(ns + "Description").Single.Value)
        ' Literals come from Params trimmed, with the empty entry after the last comma dropped.
        Assert.Equal({"x", "y"}, doc.Descendants(ns + "Literal").Select(Function(l) l.Element(ns + "ID").Value))
        Assert.Equal("Dim $x$ = $y$", doc.Descendants(ns + "Code").Single.Value)
    End Sub
End Class
