''' <summary>
''' Writes a snippet out as a Visual Studio code snippet file.
''' </summary>
Public Class TextDataService

    ' The name is the title and the shortcut, the comment the description, each parameter a literal
    ' with its name as default, and each @name@ in the code becomes $name$.
    Public Sub CreateTempSnippet(ByVal snippet As SnippetInfo)
        Dim params = From p In snippet.Params.Split(",".ToCharArray) Where p.Trim.Length > 0 Select p.Trim
        Dim doc = <?xml version="1.0" encoding="utf-8"?>
                  <CodeSnippets>
                      <CodeSnippet Format="1.0.0">
                          <Header>
                              <Title><%= snippet.Name %></Title>
                              <Shortcut><%= snippet.Name %></Shortcut>
                              <Description><%= snippet.Comment %></Description>
                          </Header>
                          <Snippet>
                              <Declarations>
                                  <%= From p In params Select <Literal><ID><%= p %></ID><Default><%= p %></Default></Literal> %>
                              </Declarations>
                              <Code Language="VB"><%= New XCData(snippet.SnippetText.Replace("@", "$")) %></Code>
                          </Snippet>
                      </CodeSnippet>
                  </CodeSnippets>
        doc.Save(gSnippets.SnippetPath)
    End Sub
End Class
