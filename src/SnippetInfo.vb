''' <summary>
''' One snippet. Every text starts as "", since the search and the commands read them without
''' checking for Nothing.
''' </summary>
Public Class SnippetInfo
    Inherits NotificationObject

    Private mName As String = ""
    Public Property Name As String
        Get
            Return mName
        End Get
        Set(value As String)
            mName = value
            ' Raised on every assignment, even when the value is unchanged, and the string must
            ' match the property's name or views bound to it will not refresh.
            RaisePropertyChanged("Name")
        End Set
    End Property

    Private mComment As String = ""
    Public Property Comment As String
        Get
            Return mComment
        End Get
        Set(value As String)
            mComment = value
            RaisePropertyChanged("Comment")
        End Set
    End Property

    ''' <summary>
    ''' Parameter names separated by commas, which the tests store as " x , y ,"; writing trims each
    ''' entry and drops the empty ones.
    ''' </summary>
    Private mParams As String = ""
    Public Property Params As String
        Get
            Return mParams
        End Get
        Set(value As String)
            mParams = value
            RaisePropertyChanged("Params")
        End Set
    End Property

    Private mSnippetType As String = ""
    Public Property SnippetType As String
        Get
            Return mSnippetType
        End Get
        Set(value As String)
            mSnippetType = value
            RaisePropertyChanged("SnippetType")
        End Set
    End Property

    Private mSnippetText As String = ""
    Public Property SnippetText As String
        Get
            Return mSnippetText
        End Get
        Set(value As String)
            mSnippetText = value
            RaisePropertyChanged("SnippetText")
        End Set
    End Property
End Class
