''' <summary>
''' Serves as the base for threaded registry scans: derived scanners test subkeys with IsEmptyKey
''' and HasNoValues and turn findings into RegistryItem reports through LogEvent. Both key tests
''' lock on the RegistryConfigBase type, so they run one at a time across every instance and
''' subclass. Both also turn any failure except CancelledException into a logged False. LogEvent
''' keeps a per-instance call counter checked against GetDelay before anything is reported.
''' </summary>
Public MustInherit Class RegistryConfigBase
    Inherits ThreadedJob(Of RegistryItem)

#Region "Attributes"

    Protected BasePath As String
    Protected ValueData As String
    Protected RootKey As Microsoft.Win32.RegistryKey

#End Region

#Region "Classes"

#Region "Construction"
    Protected Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' True only when the subkey exists, has no subkeys and holds nothing but an empty or absent
    ''' default value; e.g. a key whose only value is a default of "" gives True, while a missing
    ''' subkey or one named value gives False.
    ''' </summary>
    Protected Function IsEmptyKey(ByVal key As Microsoft.Win32.RegistryKey, ByVal subKeyPath As String) As Boolean

        SyncLock GetType(RegistryConfigBase)
            Try

                Using subKey As Microsoft.Win32.RegistryKey = key.OpenSubKey(subKeyPath, False)
                    If subKey IsNot Nothing Then
                        If subKey.SubKeyCount <> 0 Then Return False
                        ' A key can have only one default value, so two or more values always
                        ' include a named one and the key cannot be empty.
                        If subKey.ValueCount >= 2 Then Return False
                        ' The fallback "" makes a missing default value and an empty one compare
                        ' alike.
                        If Not subKey.GetValue("", "") = "" Then Return False

                        Dim valueNames As String() = subKey.GetValueNames
                        For Each name As String In valueNames
                            If name <> "" Then
                                Return False
                            End If
                        Next

                        Return True
                    End If
                End Using

            Catch ex As CancelledException
                Throw
            Catch ex As Exception
                ErrorLogger.LogError(ex)
            End Try
        End SyncLock

        ' Reached when the subkey does not exist or after a logged error.
        Return False

    End Function

    ''' <summary>
    ''' Ignores subkeys, unlike IsEmptyKey: True when the subkey exists and has neither named values
    ''' nor any default value.
    ''' </summary>
    Protected Function HasNoValues(ByVal key As Microsoft.Win32.RegistryKey, ByVal subKeyPath As String) As Boolean

        SyncLock GetType(RegistryConfigBase)
            Try

                Using subKey As Microsoft.Win32.RegistryKey = key.OpenSubKey(subKeyPath, False)
                    If subKey Is Nothing Then Return False

                    If subKey.ValueCount >= 2 Then Return False
                    ' Unlike IsEmptyKey, any default value here, even an empty string, counts as data.
                    If subKey.GetValue("", Nothing) IsNot Nothing Then Return False

                    Dim valueNames As String() = subKey.GetValueNames
                    For Each name As String In valueNames
                        If name <> "" Then
                            Return False
                        End If
                    Next

                    Return True
                End Using

            Catch ex As CancelledException
                Throw
            Catch ex As Exception
                ErrorLogger.LogError(ex)
            End Try
        End SyncLock

        Return False

    End Function

    Protected Sub LogEvent(ByVal keyPath As String, ByVal entryName As String, ByVal title As String, ByVal details As String, ByVal category As String)
        LogEvent(keyPath, entryName, title, details, category, Nothing)
    End Sub

    ''' <summary>
    ''' Each call first bumps the counter; once it exceeds GetDelay, the counter resets to zero and
    ''' a CancelledException marked as cancelled is thrown instead of reporting. Entries failing
    ''' KeyValidator.IsReportable are then dropped, and accepted ones are marked and passed to
    ''' Report.
    ''' </summary>
    Protected Sub LogEvent(ByVal keyPath As String, ByVal entryName As String, ByVal title As String, ByVal details As String, ByVal category As String, ByVal data As String)

        callCount += 1
        If callCount > GetDelay() Then
            callCount = 0
            Dim cancel As New CancelledException()
            cancel.SetCancelled(True)
            Throw cancel
        End If

        Dim item As New RegistryItem(keyPath, entryName, title, details, category, data)

        If Not KeyValidator.IsReportable(keyPath, entryName) Then Exit Sub

        item.Marked = True
        Me.Report(item)

    End Sub

#End Region

#Region "Randomness"

    ''' <summary>
    ''' Seeded from the current millisecond, so instances created within the same millisecond draw
    ''' the same sequence.
    ''' </summary>
    Private ReadOnly rng As New Random(DateTime.Now.Millisecond)

    Private delay As Integer
    Public Function GetDelay() As Integer

        ' Chosen once per instance: rng.Next(25) yields 0 to 24, so delay is 20 to 44 and never
        ' zero again after the first call.
        If delay = 0 Then
            delay = 20 + rng.Next(25)
        End If

        Return delay

    End Function

#End Region

#End Region

#Region "Variables"

    Private callCount As Integer

#End Region

End Class
