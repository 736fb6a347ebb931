' Checks the help registry entries under two HKLM keys, where each value name is a help file name
' and its data is the folder holding it. An "Invalid Help" event is logged when the folder is
' empty or when the combined path is reported missing. DoWork runs the scan, checking for a stop
' request before each value. Cancellation propagates, while any other error is logged and only
' skips that value or key.
Imports Microsoft.Win32

Public Class HelpRegistryReader
  Inherits RegistryConfigBase

#Region "Methods"

  Protected Overrides Sub DoWork()
    Me.ScanHelpFiles()
  End Sub

  Public Sub ScanHelpFiles()
    Dim helpFile As String = Nothing
    Dim folder As String = Nothing

    Me.SetStatus("Help: SOFTWARE\Microsoft\Windows\Help")
    Me.ThrowIfStopped()

    Try
      Dim valueNames As String() = Nothing
      Me.RootKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\Help")

      If (Me.RootKey IsNot Nothing) Then
        valueNames = Me.RootKey.GetValueNames()

        For Each helpFileName As String In valueNames
          Me.BasePath = helpFileName
          Me.SetStatus("Help: SOFTWARE\Microsoft\Windows\Help\" + Me.BasePath)
          Me.ThrowIfStopped()

          Try
            ' A value with no data returns the default "", which counts as invalid below. Data
            ' that CStr cannot convert throws, the inner catch logs it, and the loop moves on to
            ' the next value.
            folder = CStr(Me.RootKey.GetValue(Me.BasePath, ""))

            If (folder = "") Then
              Me.LogEvent("HKEY_LOCAL_MACHINE", "SOFTWARE\Microsoft\Windows\Help", Me.BasePath, "", "Invalid Help")
            Else
              ' Folder "C:\Help\" with name "a.hlp" gives "C:\Help\a.hlp", and folder "C:\Help"
              ' gets the separator added, giving the same path.
              If (folder.EndsWith("\") = True) Then
                helpFile = folder + Me.BasePath
              Else
                helpFile = folder + "\" + Me.BasePath
              End If

              If (GuidValidator.IsMissingPath(helpFile) = True) Then
                ' The raw folder from the registry is logged as the value data, not the combined
                ' file path.
                Me.LogEvent("HKEY_LOCAL_MACHINE", "SOFTWARE\Microsoft\Windows\Help", Me.BasePath, folder, "Invalid Help")
              End If
            End If

          Catch ex As CancelledException
            Throw
          Catch ex As Exception
            ErrorLogger.LogError(ex)
          End Try
        Next
      End If

    Catch ex As CancelledException
      Throw
    Catch ex As Exception
      ErrorLogger.LogError(ex)
    End Try

    ' This block still runs after a non-cancellation failure in the first key, because the catches
    ' above have already handled it.
    Try
      Dim valueNames As String() = Nothing
      Me.RootKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\Html Help")

      ' Return is enough when the key is absent, since this is the method's last step.
      If (Me.RootKey Is Nothing) Then Return Else valueNames = Me.RootKey.GetValueNames()

      For Each helpFileName As String In valueNames
        Me.BasePath = helpFileName
        Me.SetStatus("Help: SOFTWARE\Microsoft\Windows\Html Help\" + Me.BasePath)
        Me.ThrowIfStopped()

        Try
          folder = CStr(Me.RootKey.GetValue(Me.BasePath, ""))

          If (folder = "") Then
            Me.LogEvent("HKEY_LOCAL_MACHINE", "SOFTWARE\Microsoft\Windows\Html Help", Me.BasePath, "", "Invalid Help")
          Else
            If (folder.EndsWith("\") = True) Then
              helpFile = folder + Me.BasePath
            Else
              helpFile = folder + "\" + Me.BasePath
            End If

            If (GuidValidator.IsMissingPath(helpFile) = True) Then
              Me.LogEvent("HKEY_LOCAL_MACHINE", "SOFTWARE\Microsoft\Windows\Html Help", Me.BasePath, folder, "Invalid Help")
            End If
          End If

        Catch ex As CancelledException
          Throw
        Catch ex As Exception
          ErrorLogger.LogError(ex)
        End Try
      Next

    Catch ex As CancelledException
      Throw
    Catch ex As Exception
      ErrorLogger.LogError(ex)
    End Try
  End Sub

#End Region

End Class
