' Keeps, per item type, the keys of items the user has excluded from selection, and persists them
' in excls.exc under a given directory through ObjectSerializer. A single shared instance is
' loaded from that file on the first GetInstance call, or created empty when loading fails, and
' SaveInstance writes it back.
Imports System.IO

<Serializable()> _
Public Class UnselectedItems
    Private ReadOnly appDataDir As String
    Private Shared instance As UnselectedItems

    Private items As Dictionary(Of Type, Dictionary(Of String, Boolean))


    Private Sub New(ByVal directory As String)
        Me.appDataDir = directory
        Me.items = New Dictionary(Of Type, Dictionary(Of String, Boolean))
    End Sub

    Public Shared Function GetInstance(ByVal directory As String) As UnselectedItems

        ' deserialize assigns instance itself on success; once instance is set, later calls return
        ' it and ignore the directory argument.
        If instance Is Nothing AndAlso Not UnselectedItems.deserialize(directory) Then
            instance = New UnselectedItems(directory)
        End If
        Return instance
    End Function

    Public Sub SetExcluded(ByVal itemType As Type, ByVal key As String, ByVal excluded As Boolean)
        If Not Me.items.ContainsKey(itemType) Then
            Me.items(itemType) = New Dictionary(Of String, Boolean)
        End If
        If excluded Then
            ' Only True is ever stored; clearing an exclusion removes the key, so the saved data
            ' lists excluded keys only.
            Me.items(itemType)(key) = True
        Else
            Me.items(itemType).Remove(key)
        End If
    End Sub

    Public Function IsExcluded(ByVal itemType As Type, ByVal key As String) As Boolean
        Dim keys As Dictionary(Of String, Boolean)

        If Not Me.items.ContainsKey(itemType) Then
            Return False
        End If
        keys = Me.items(itemType)
        If keys.ContainsKey(key) Then
            Return keys(key)
        End If
        Return False
    End Function

    Private Shared Function deserialize(ByVal directory As String) As Boolean
        Dim reader As StreamReader
        Dim content As String
        Try
            ' A missing or unreadable file is logged and reported as False, which makes
            ' GetInstance start with an empty set.
            reader = New StreamReader((directory & "\excls.exc"))
            Try
                content = reader.ReadToEnd
                instance = CType(ObjectSerializer.Deserialize(content), UnselectedItems)
                Return True
            Finally
                If reader IsNot Nothing Then
                    reader.Dispose()
                End If
            End Try
        Catch ex As Exception
            ErrorLogger.LogError(ex)
            Return False
        End Try
    End Function

    Public Sub Save()
        Dim writer As StreamWriter

        Try
            If Not UnselectedItems.instance Is Nothing Then
                ' Overwrites the file, since append is False. Because the constructor is private,
                ' Me is in practice the shared instance that is written.
                writer = New StreamWriter(Me.appDataDir & "\excls.exc", False)
                Try
                    writer.Write(ObjectSerializer.Serialize(UnselectedItems.instance))
                Finally
                    If writer IsNot Nothing Then
                        writer.Dispose()
                    End If
                End Try
            End If
        Catch ex As Exception
            ErrorLogger.LogError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the shared instance, when one was made; the program calls this as it shuts down.
    ''' </summary>
    Public Shared Sub SaveInstance()
        If instance IsNot Nothing Then
            instance.Save()
        End If
    End Sub

End Class
