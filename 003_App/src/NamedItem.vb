''' <summary>
''' An entry listed by name: a the name, b its description, c runs it.
''' </summary>
Public MustInherit Class NamedItem
    Public MustOverride Function a() As String
    Public MustOverride Function b() As String
    Public MustOverride Sub c()
End Class
