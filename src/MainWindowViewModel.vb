Imports System
Imports Microsoft.Practices.Prism.ViewModel
Imports System.Collections.ObjectModel
Imports System.Text.RegularExpressions

Public Class MainWindowViewModel
    Inherits NotificationObject
    ''' <summary>
    ''' Raised after every rebuild of SnippetTypeList, once the property change has been announced.
    ''' </summary>
    Public Event OnSnippetTypeListChanged()

    Public Sub New()
        ' Loads the stored snippets before anything else, because every other command reads
        ' XmlDataService.gSnippets.
        InitCommand()
    End Sub

#Region "Property"
    Private mSnippetList As List(Of SnippetInfo)
    ''' <summary>
    ''' Holds either the stored list object itself or a new filtered list from a search. Changes
    ''' inside the list raise no notification; only assigning the property does.
    ''' </summary>
    Public Property SnippetList As List(Of SnippetInfo)
        Get
            Return mSnippetList
        End Get
        Set(value As List(Of SnippetInfo))
            mSnippetList = value
            RaisePropertyChanged("SnippetList")
        End Set
    End Property

    Private mSnippetTypeList As New ObservableCollection(Of String)
    Public Property SnippetTypeList As ObservableCollection(Of String)
        Get
            Return mSnippetTypeList
        End Get
        Set(value As ObservableCollection(Of String))
            mSnippetTypeList = value
            RaisePropertyChanged("SnippetTypeList")
        End Set
    End Property

    Private mSelectedSnippet As SnippetInfo
    ''' <summary>
    ''' Setting this also rebuilds SnippetTypeList before SelectedSnippet is announced, so the type
    ''' list is current when the view reacts.
    ''' </summary>
    Public Property SelectedSnippet As SnippetInfo
        Get
            Return mSelectedSnippet
        End Get
        Set(value As SnippetInfo)
            mSelectedSnippet = value
            ' This rebuilds the type list from the saved snippets, not from a search result.
            RefrashTypeList()
            RaisePropertyChanged("SelectedSnippet")
        End Set
    End Property

    Private mIsEdit As Boolean = False
    ''' <summary>
    ''' True when SelectedSnippet is an item already in the stored list; false for a new snippet not
    ''' yet added.
    ''' </summary>
    Public Property IsEdit As Boolean
        Get
            Return mIsEdit
        End Get
        Set(value As Boolean)
            mIsEdit = value
            RaisePropertyChanged("IsEdit")
        End Set
    End Property
#End Region
    Public Sub InitCommand()
        XmlDataService.LoadSnippets()
        SnippetList = XmlDataService.gSnippets.SnippetList
        ' The NewCommand call that follows rebuilds the type list again through the
        ' SelectedSnippet setter.
        RefrashTypeList()
        NewCommand()
    End Sub


    Public Sub NewCommand()
        ' The blank snippet is only added to the stored list when SaveCommand runs.
        SelectedSnippet = New SnippetInfo
        IsEdit = False
    End Sub

    ''' <summary>
    ''' When IsEdit is set, the snippet is already in the list and was edited in place. Refresh
    ''' afterwards always starts a new, unsaved snippet.
    ''' </summary>
    Public Sub SaveCommand()
        If IsEdit Then

        Else
            XmlDataService.gSnippets.SnippetList.Add(SelectedSnippet)
            IsEdit = True
        End If
        ' Writes the whole stored list, so an edited snippet is persisted by this one call even
        ' though nothing is added.
        XmlDataService.SaveSnippets()

        Refresh()
    End Sub

    Public Sub DeleteCommand()
        ' If the selection was never saved, Remove finds nothing and the list is unchanged, but it
        ' is still saved and refreshed.
        XmlDataService.gSnippets.SnippetList.Remove(SelectedSnippet)
        XmlDataService.SaveSnippets()
        Refresh()
    End Sub

    Public Sub SelectionChangedCommand(ByVal item As SnippetInfo)
        ' A Nothing item leaves the current selection and IsEdit as they were.
        If item Is Nothing Then
            Exit Sub
        End If
        SelectedSnippet = item
        IsEdit = True
    End Sub

    Public Sub WriteCommand()
        Dim write As New TextDataService
        write.CreateTempSnippet(SelectedSnippet)
    End Sub

    ' 完全符合搜索
    Public Sub SearchFullCommand(searchStr As String, searchType As String)
        ' Names are compared case-insensitively, while the type must match exactly; the "" entry
        ' in SnippetTypeList matches only snippets whose type is empty.
        SnippetList = XmlDataService.gSnippets.SnippetList.FindAll(Function(s) s.Name.ToLower = searchStr.ToLower And s.SnippetType = searchType)
    End Sub
    ' 模糊搜索 搜索名和描述
    Public Sub SearchCommand(searchStr As String, searchType As String)
        ' Or and And evaluate both sides, so Name and Comment must not be Nothing.
        SnippetList = XmlDataService.gSnippets.SnippetList.FindAll(Function(s) (s.Name.ToLower.Contains(searchStr.ToLower) Or s.Comment.ToLower.Contains(searchStr.ToLower)) And s.SnippetType = searchType)
    End Sub
    Public Sub ReplaceAllCommand(param As String)
        Dim str As String = SelectedSnippet.SnippetText
        ' 将所有已经被@包括的字段改为#!!!#
        str = Regex.Replace(str, "@" & param & "@", "#!!!#")

        '将所有相关字段都用@@包括起来

        str = Regex.Replace(str, param, "@" & param & "@")

        '将已经处理过后带#!!!#的字段(@@包括)改为只有一个@包括
        SelectedSnippet.SnippetText = Regex.Replace(str, "#!!!#", "@" & param & "@")
    End Sub
    Public Sub DeleteAllCommand(param As String)
        ' Unwraps every @param@ back to plain text. The Params entry is removed by matching the "
        ' name ," form that GetParam writes: " a , b ," with param "a" becomes " b ,".
        SelectedSnippet.SnippetText = SelectedSnippet.SnippetText.Replace( _
                                                                       "@" & param & "@", param)
        SelectedSnippet.Params = SelectedSnippet.Params.Replace(" " & param & " ,", "")
    End Sub

    ' 替换命令 现在只允许被包括后的参数
    Public Sub ReplaceCommand(param As String, pos As Integer, len As Integer)
        ' pos and len select the span in the current text. The same span is replaced with @param@,
        ' so text "int count" with pos 4, len 5 and param "count" becomes "int @count@". A span
        ' beyond the text makes Remove throw.
        SelectedSnippet.SnippetText = SelectedSnippet.SnippetText.Remove(pos, len)
        SelectedSnippet.SnippetText = SelectedSnippet.SnippetText.Insert(pos, "@" & param & "@")
        ' Params is rebuilt from the new text rather than appended to.
        GetParam()

    End Sub
    ' 对所有包括的参数改名
    Public Sub RenameCommand(param As String, newParam As String)
        ' Params is changed by plain substring replacement, so a new name that overlaps an
        ' existing one in either direction is rejected before anything is changed.
        If SelectedSnippet.Params.Contains(newParam) Then
            MsgBox("在参数中存在或者部分存在新参数", , "通知")
            Exit Sub
        End If
        ' Entries carry surrounding spaces, and the trailing comma leaves an empty last entry, so
        ' each one is trimmed and empty ones are skipped.
        Dim ss As String() = SelectedSnippet.Params.Split(",".ToCharArray)
        For Each s As String In ss
            If newParam.Contains(s.Trim()) And s.Trim.Length > 0 Then
                MsgBox("在新参数中存在或者部分存在现有参数", , "通知")
                Exit Sub
            End If
        Next
        ' The text uses the trimmed param, while the Params replacement below uses param as given
        ' and pads the new name with spaces.
        SelectedSnippet.SnippetText = SelectedSnippet.SnippetText.Replace("@" & param.Trim() & "@", "@" & newParam & "@")
        SelectedSnippet.Params = SelectedSnippet.Params.Replace(param, " " & newParam & " ")
    End Sub
    ''' <summary>
    ''' Writes the backing field, so no change notification is raised and the type list is not
    ''' rebuilt.
    ''' </summary>
    Public Sub SnippetTextChangedCommand(ByVal s As String)
        mSelectedSnippet.SnippetText = s

    End Sub

    ' 刷新所有的DataService中的Snippet列表.
    Private Sub Refresh()
        ' Clearing the list first makes the view see a new value even though the same list is
        ' assigned back. Assigning the full list also undoes any search filter.
        SnippetList = Nothing
        SnippetList = XmlDataService.gSnippets.SnippetList
        RefrashTypeList()
        NewCommand()
    End Sub

    ' 为了得到所有的已经有的SnippetType
    Public Sub RefrashTypeList()
        ' Each distinct type is listed once, in first-seen order: types "A", "B", "A" give "",
        ' "A", "B". An empty type adds no second "".
        Dim temp As New ObservableCollection(Of String)
        ' The empty first entry lets a search match snippets whose type is empty.
        temp.Add("")
        For Each s In XmlDataService.gSnippets.SnippetList
            If Not temp.Contains(s.SnippetType) Then
                temp.Add(s.SnippetType)
            End If
        Next
        ' A new collection is assigned instead of editing the old one, so the view receives a
        ' property change.
        SnippetTypeList = temp
        RaiseEvent OnSnippetTypeListChanged()
    End Sub

    ' 取得所有可能的所有的关键字.
    Private KeyWords As String() = {"AddHandler", "AddressOf", "AndAlso", "Alias", "And", "Ansi", "As", "Assembly", "Auto", _
                        "Boolean", "ByRef", "Byte", "ByVal", "Call", "Case", "Catch", "CBool", "CByte", "CChar", _
                        "CDate", "CDec", "CDbl", "Char", "CInt", "Class", "CLng", "CObj", "Const", "CShort", _
                        "CSng", "CStr", "CType", "Date", "Decimal", "Declare", "Default", "Delegate", "Dim", "DirectCast", _
                        "Do", "Double", "Each", "Else", "ElseIf", "End", "Enum", "Erase", "Error", "Event", _
                        "Exit", "False", "Finally", "For", "Friend", "Function", "Get", "GetType", "GoTo", "Handles", _
                        "If", "Implements", "Imports", "In", "Inherits", "Integer", "Interface", "Is", "Let", "Lib", _
                        "Like", "Long", "Loop", "Me", "Mod", "Module", "MustInherit", "MustOverride", "MyBase", "MyClass", _
                        "Namespace", "New", "Next", "Not", "Nothing", "NotInheritable", "NotOverridable", "Object", "On", "Option", _
                        "Optional", "Or", "OrElse", "Overloads", "Overridable", "Overrides", "ParamArray", "Preserve", "Private", "Property", _
                        "Protected", "Public", "RaiseEvent", "ReadOnly", "ReDim", "RemoveHandler", "Resume", "Return", "Select", "Set", _
                        "Shadows", "Shared", "Short", "Single", "Static", "Step", "Stop", "String", "Structure", "Sub", _
                        "SyncLock", "Then", "Throw", "To", "True", "Try", "TypeOf", "Unicode", "Until", "Variant", _
                        "When", "While", "With", "WithEvents", "WriteOnly", "Xor", "#", "Region"}

    Public Function GetBlueKeyWords() As IEnumerable(Of String)
        ' Returns the array field itself, not a copy.
        Return KeyWords
    End Function

    Private Sub GetParam()
        ' \w+ accepts only letters, digits and underscores between the @ signs, so a marker
        ' containing spaces or punctuation is not found.
        Dim matchs = Regex.Matches(SelectedSnippet.SnippetText, "@\w+@", _
                                   RegexOptions.Compiled Or RegexOptions.IgnorePatternWhitespace)
        SelectedSnippet.Params = ""
        For Each m As Match In matchs
            ' Duplicates are skipped by checking for " name " in what has been built so far: "@a@
            ' + @b@ + @a@" gives " a , b ,".
            If Not SelectedSnippet.Params.Contains(m.ToString.Replace("@", " ")) Then
                SelectedSnippet.Params &= m.ToString.Replace("@", " ") & ","

            End If
        Next
    End Sub

End Class
