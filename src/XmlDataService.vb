''' <summary>
''' The saved snippets and the folder that 写入 writes to, kept together in one XML data file
''' beside the program.
''' </summary>
Public Class SnippetData
    Public Property SnippetList As New List(Of SnippetInfo)
    Public Property SnippetPath As String
End Class

Public Module XmlDataService
    Public gSnippets As New SnippetData

    Private ReadOnly DataFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Snippets.xml")
    Private ReadOnly Serializer As New XmlSerializer(GetType(SnippetData))

    ' With no data file yet, an empty list is started.
    Public Sub LoadSnippets()
        If Not File.Exists(DataFile) Then
            gSnippets = New SnippetData
            Exit Sub
        End If
        Using reader = File.OpenRead(DataFile)
            gSnippets = Serializer.Deserialize(reader)
        End Using
    End Sub

    Public Sub SaveSnippets()
        Using writer = File.Create(DataFile)
            Serializer.Serialize(writer, gSnippets)
        End Using
    End Sub
End Module
