' Orders tools by Title text, ignoring case, under the current culture.
Imports System.Globalization


Friend Class ToolNameComparer
  Implements IComparer(Of ITool)

  Public Function Compare(ByVal x As ITool, ByVal y As ITool) As Integer Implements IComparer(Of ITool).Compare
    ' Each item must be a NamedItem, or DirectCast throws.
    Return StringComparer.Create(CultureInfo.CurrentCulture, True).Compare(DirectCast(x, NamedItem).Title(), DirectCast(y, NamedItem).Title())
  End Function

End Class
