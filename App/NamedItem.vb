''' <summary>
''' An entry listed by name (a); Describe gives its description, Run runs it.
''' </summary>
Public MustInherit Class NamedItem
    Public MustOverride Function a() As String
    Public MustOverride Function Describe() As String
    Public MustOverride Sub Run()
End Class
