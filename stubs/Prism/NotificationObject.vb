' Stand-in for Prism 4's NotificationObject (Microsoft.Practices.Prism.ViewModel), which no package
' registry here serves: only the members that Snippets calls.
Public MustInherit Class NotificationObject
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub RaisePropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class
