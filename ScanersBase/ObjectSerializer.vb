Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Turns a serializable object, such as UnselectedItems with its lists of keys per item type, into
''' text (Base64 of its binary form) and back.
''' </summary>
Friend NotInheritable Class ObjectSerializer

    Public Shared Function Serialize(ByVal value As Object) As String
        Using stream As New MemoryStream()
            Dim formatter As New BinaryFormatter()
            formatter.Serialize(stream, value)
            Return Convert.ToBase64String(stream.ToArray())
        End Using
    End Function

    Public Shared Function Deserialize(ByVal text As String) As Object
        Using stream As New MemoryStream(Convert.FromBase64String(text))
            Dim formatter As New BinaryFormatter()
            Return formatter.Deserialize(stream)
        End Using
    End Function

End Class
