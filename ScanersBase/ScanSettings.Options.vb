''' <summary>
''' TempFileCleaner reads the options by letter: a to r are the fields of ScanOptions in their
''' order of declaration.
''' </summary>
Partial Public NotInheritable Class ScanSettings

    Partial Structure ScanOptions

        ReadOnly Property e() As ArrayList
            Get
                Return TempFilePatterns
            End Get
        End Property

        ReadOnly Property g() As Boolean
            Get
                Return ScanInvalidShortcuts
            End Get
        End Property

        ReadOnly Property h() As Boolean
            Get
                Return ScanInvalidStartMenu
            End Get
        End Property

        ReadOnly Property i() As Boolean
            Get
                Return ScanFileHistory
            End Get
        End Property

        ReadOnly Property j() As Boolean
            Get
                Return ScanInvalidProgramFiles
            End Get
        End Property

        ReadOnly Property k() As Boolean
            Get
                Return ScanQuick
            End Get
        End Property

        ReadOnly Property l() As Boolean
            Get
                Return ScanForTempFiles
            End Get
        End Property

        ReadOnly Property m() As Boolean
            Get
                Return ScanEmptyFolders
            End Get
        End Property

        ReadOnly Property n() As Boolean
            Get
                Return ScanInvalidShortcutTargets
            End Get
        End Property

        ReadOnly Property p() As ArrayList
            Get
                Return ExcludedDirectories
            End Get
        End Property

        ReadOnly Property q() As Boolean
            Get
                Return ScanLargeFiles
            End Get
        End Property

        ReadOnly Property r() As Boolean
            Get
                Return IsInitialized
            End Get
        End Property

    End Structure

End Class
