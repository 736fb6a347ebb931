''' <summary>
''' An entry listed by name (Title); Describe gives its description, Run runs it.
''' </summary>
Public MustInherit Class NamedItem
    Public MustOverride Function Title() As String
    Public MustOverride Function Describe() As String
    Public MustOverride Sub Run()
End Class
